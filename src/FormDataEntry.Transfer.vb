' Runs a two-page wizard that edits one transfer instruction (myObject) through a state machine
' driven by NextStep. Each setup step fills DataEntryFieldDefArray in a fixed order, lays out the
' controls, enables the toolbar buttons, points NextStep at its matching process step and returns
' WAITFORBUTTON. Each process step checks DataEntryActionCode, runs TestDataEntered, reads the
' fields back by the same index sequence, and applies cross-field rules. It then returns FINISHED,
' CANCELLED, WAITFORBUTTON, or RECURSIVE after choosing the next step. The setup and readback
' indices must stay in step, including the conditional fields, because both sides walk the array
' with the same counter i.
Option Strict Off
Option Explicit On

Imports ChartFX.WinForms
Imports System.Drawing.Printing
Imports Garsaria.Constants
Imports Garsaria.ModuleMDITaxWare
Imports Garsaria.FormPrintPreview
Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Handles one call of the wizard loop: the branch is chosen by NextStep, and the caller acts
    ''' on the returned DataEntryAction, calling back in when RECURSIVE is returned or after a
    ''' toolbar button sets DataEntryActionCode.
    ''' </summary>
    Private Function DataEntryForTransfer() As DataEntryAction

        Dim MyResponseNum As Integer
        Dim PromptString As String
        ' The grandparent of the instruction is the plan item the money comes from; its type
        ' decides which optional fields appear, and its Title is compared to the chosen
        ' destination.
        Dim xThisPlanItem As PlanItem = myObject.Parent.Parent
        Dim i As Integer

        Select Case NextStep

            Case DataEntryStep.SETUPPAGE1
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpTransfers1
                Text = "Forecaster Data Entry - Transfer Data"
                ' An empty destination title is treated as a brand-new instruction. It gets
                ' defaults: it starts in the plan's first calculation year, tax is paid from the
                ' distribution itself, and the specific tax rate is -1, which page 2 shows as a
                ' blank field.
                If Len(myObject.DestinationTitle) = 0 Then
                    InitialEmptyForm = True
                    myObject.TransferStartYear = Parameters.PlanCalculationStartYear
                    myObject.IRATaxFromIRAFundsOption = True
                    myObject.IRATaxSpecifiedTaxRate = -1
                Else
                    InitialEmptyForm = False
                End If
                ' Clears the previous page's controls before rebuilding, then enlarges the form
                ' and panel so the longer page 1 field list fits.
                RemoveDataEntryControls(Panel1)
                Me.Height = 710 * ScalePercentageVertical
                Panel1.Height += 170
                MyResponseNum = 12
                PromptString = "You can add instructions for transfers from this account into another account." &
                    " Specify a percentage or an amount for each transfer." &
                    " Dollar amounts can be delivery amounts where withdrawals are increased to cover taxes due," &
                    " or else withdrawal amounts where deliveries are reduced by taxes due." &
                    " Another option is to transfer all the income only." &
                    " To activate transfers periodically use the yearly cycle parameter." &
                    " The transfer will be active once each cycle, beginning with the start year." &
                    " Tranfers can be delayed by setting the start year to the future." &
                    " Indexing optionally starts now and adjusts the later starting value, or starts when the transfer starts." &
                    " All figures are on an annual basis."
                LabelPrompt = CreateLabel(Panel1, PromptString, MyResponseNum,
                        30,
                        Panel1.Width - 60,
                        ContentAlignment.TopLeft)
                Dim ymax As Integer = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                MyResponseNum = 2
                ' Sizes the array generously so fields can be appended with i += 1 without bounds
                ' checks; it is trimmed to the used length after the last field.
                ReDim DataEntryFieldDefArray(50)
                i = 0
                ' The destination combo is index 0 and gets the initial focus; it is required, so
                ' TestDataEntered rejects a blank destination.
                DataEntryFieldDefArray(i).FieldHasFocus = True
                DataEntryFieldDefArray(i).FieldLabel = "Destination Title:"
                DataEntryFieldDefArray(i).FieldInitialValue = myObject.DestinationTitle
                DataEntryFieldDefArray(i).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(i).FieldFillListOption = FILLLISTACCOUNTSDESTINATIONS
                DataEntryFieldDefArray(i).FieldFillListException =
                        myObject.ParentTitle
                DataEntryFieldDefArray(i).FieldEditTest = FIELDDESTINATION +
                        FIELDREQUIRED

                ' The realized-gain-only option exists only for sources of type "account". For any
                ' other source the flag is also forced False, so a stale True cannot trip the
                ' amount-conflict checks during processing.
                If xThisPlanItem.ObjectType = "account" Then
                    TransferIncomeOnlyAllowed = True
                Else
                    TransferIncomeOnlyAllowed = False
                    myObject.TransferIncomeOnly = False
                End If
                ' Because this field is conditional, every later index shifts by one when it is
                ' present; the readback in the response step tests TransferIncomeOnlyAllowed the
                ' same way to stay aligned.
                If TransferIncomeOnlyAllowed Then
                    i += 1
                    DataEntryFieldDefArray(i).FieldLabel = "Withdraw Realized Gain Only:"
                    If myObject.TransferIncomeOnly Then
                        DataEntryFieldDefArray(i).FieldInitialValue = "1"
                    End If
                    DataEntryFieldDefArray(i).FieldType = FIELDTYPECHECK
                    DataEntryFieldDefArray(i).FieldEditTest = FIELDCHECK
                End If
                i += 1
                DataEntryFieldDefArray(i).FieldLabel = "Withdraw This Amount Only:"
                ' Zero or negative stored amounts leave the field blank instead of showing 0, so
                ' an unused amount type reads back as no amount.
                If myObject.TransferWithdrawalAmount > 0 Then
                    DataEntryFieldDefArray(i).FieldInitialValue =
                        FormatDollars(myObject.TransferWithdrawalAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(i).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(i).FieldEditTest = FIELDMONEY
                i += 1
                DataEntryFieldDefArray(i).FieldLabel = "Withdraw Enough To Deliver This Amount:"
                If myObject.TransferDeliveryAmount > 0 Then
                    DataEntryFieldDefArray(i).FieldInitialValue =
                            FormatDollars(myObject.TransferDeliveryAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(i).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(i).FieldEditTest = FIELDMONEY
                i += 1
                DataEntryFieldDefArray(i).FieldLabel = "Withdraw This Percentage:"
                If myObject.TransferPercent > 0 Then
                    DataEntryFieldDefArray(i).FieldInitialValue =
                            FormatPercent(myObject.TransferPercent)
                Else
                    DataEntryFieldDefArray(i).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(i).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(i).FieldEditTest = FIELDPERCENT
                i += 1
                DataEntryFieldDefArray(i).FieldLabel = "Sweep Balance To Withdraw All Remaining:"
                ' Check fields are seeded with "1" when set; when SweepBalance is False the
                ' initial value is left unset, which the layout treats as unchecked.
                If myObject.SweepBalance Then DataEntryFieldDefArray(i).FieldInitialValue = "1"
                DataEntryFieldDefArray(i).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(i).FieldEditTest = FIELDCHECK
                i += 1
                ' A start year of 0 shows blank; for new instructions it was already seeded with
                ' the plan start year above.
                DataEntryFieldDefArray(i).FieldLabel = "Transfer Start Year:"
                If myObject.TransferStartYear > 0 Then
                    DataEntryFieldDefArray(i).FieldInitialValue = CStr(myObject.TransferStartYear)
                End If
                DataEntryFieldDefArray(i).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(i).FieldEditTest = FIELDSTARTYEAR
                i += 1
                DataEntryFieldDefArray(i).FieldLabel = "Transfer Duration Years:"
                If myObject.TransferPeriodYears > 0 Then
                    DataEntryFieldDefArray(i).FieldInitialValue = CStr(myObject.TransferPeriodYears)
                End If
                DataEntryFieldDefArray(i).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(i).FieldEditTest = FIELDPERIOD
                i += 1
                ' The cycle value Y means the transfer fires in the start year and then every Y
                ' years after; blank or 0 means no cycling.
                DataEntryFieldDefArray(i).FieldLabel = "Transfer Cycle Years:  Y =" & vbNewLine & "( Active every Y years )  "
                If myObject.InstructionCycleYears > 0 Then
                    DataEntryFieldDefArray(i).FieldInitialValue =
                            myObject.InstructionCycleYears
                End If
                DataEntryFieldDefArray(i).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(i).FieldEditTest = FIELDPERIOD
                ' A traditional IRA source (not Roth IRA, Roth 401k or 457) gets a single
                ' penalty-free checkbox in place of the three indexing fields. Field counts
                ' therefore differ: a traditional IRA source has 12 fields (indices 0–11), while
                ' an "account" source has 15 (0–14), with the income-only box at 1 and indexing at
                ' 9–11.
                If xThisPlanItem.ObjectType = "ira" AndAlso Not xThisPlanItem.RothIRA AndAlso Not xThisPlanItem.Roth401kPlan AndAlso Not xThisPlanItem.Normal457Plan Then
                    i += 1
                    DataEntryFieldDefArray(i).FieldLabel = "Special Early Distribution With No Penalty Tax:" & vbNewLine &
                            "      (e.g. IRS 72( t)/(q) Distribution)"
                    DataEntryFieldDefArray(i).FieldInitialValue = myObject.DistributionHasNoPenaltyTax
                    DataEntryFieldDefArray(i).FieldType = FIELDTYPECHECK
                    DataEntryFieldDefArray(i).FieldEditTest = FIELDCHECK
                Else
                    i += 1
                    DataEntryFieldDefArray(i).FieldLabel = "The Transfer Is Indexed Using This Rate:"
                    If myObject.IndexRate > 0 Then
                        DataEntryFieldDefArray(i).FieldInitialValue =
                            FormatPercent(myObject.IndexRate)
                    Else
                        DataEntryFieldDefArray(i).FieldInitialValue = ""
                    End If
                    DataEntryFieldDefArray(i).FieldType = FIELDTYPEPERCENT
                    DataEntryFieldDefArray(i).FieldEditTest = FIELDPERCENT
                    i += 1
                    DataEntryFieldDefArray(i).FieldLabel = "The Transfer Is Indexed Using Plan's COLA Rate:"
                    If myObject.IndexedByCola Then
                        DataEntryFieldDefArray(i).FieldInitialValue = myObject.IndexedByCola
                    Else
                        DataEntryFieldDefArray(i).FieldInitialValue = ""
                    End If
                    DataEntryFieldDefArray(i).FieldType = FIELDTYPECHECK
                    DataEntryFieldDefArray(i).FieldEditTest = FIELDCHECK
                    i += 1
                    DataEntryFieldDefArray(i).FieldLabel = "Select Your Desired Indexing Start Year:"
                    ' Maps the stored enum to the combo text. Any enum value not listed shows
                    ' blank, and the blank text reads back as INSTRUCTIONSTARTYEAR, because only
                    ' the two other texts are matched explicitly.
                    If myObject.IndexStartYear = IndexingStartYear.INSTRUCTIONSTARTYEAR Then
                        DataEntryFieldDefArray(i).FieldInitialValue = "Transfer Start Year"
                    ElseIf myObject.IndexStartYear = IndexingStartYear.PLANSTARTYEAR Then
                        DataEntryFieldDefArray(i).FieldInitialValue = "Plan Start Year"
                    ElseIf myObject.IndexStartYear = IndexingStartYear.NOTSELECTED Then
                        DataEntryFieldDefArray(i).FieldInitialValue = "Make a selection"
                    Else
                        DataEntryFieldDefArray(i).FieldInitialValue = ""
                    End If
                    DataEntryFieldDefArray(i).FieldType = FIELDTYPECOMBO
                    DataEntryFieldDefArray(i).FieldFillListOption = FILLLISTINDEXINGTRANSFER
                    DataEntryFieldDefArray(i).FieldFillListException =
                        myObject.ParentTitle
                    DataEntryFieldDefArray(i).FieldEditTest = FIELDINDEXINGSTARTYEAR
                End If
                i += 1
                ' Checked means this instruction runs before the year's earnings are added to the
                ' source; unchecked keeps the default of transferring afterwards.
                DataEntryFieldDefArray(i).FieldLabel = "Transfer Before Year's Earnings Are Calculated:" & vbNewLine &
                   "   (Default: Transfer After Earnings Are Added)"
                DataEntryFieldDefArray(i).FieldInitialValue = myObject.DoTransferBeforeEarningsCalc
                DataEntryFieldDefArray(i).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(i).FieldEditTest = FIELDCHECK
                i += 1
                DataEntryFieldDefArray(i).FieldLabel = "Description:"
                DataEntryFieldDefArray(i).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(i).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(i).FieldEditTest = FIELDTEXT
                i += 1
                DataEntryFieldDefArray(i).FieldLabel = "Instruction Disabled:"
                DataEntryFieldDefArray(i).FieldInitialValue = myObject.IgnoreNow
                DataEntryFieldDefArray(i).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(i).FieldEditTest = FIELDCHECK
                ' Trims the array to exactly i + 1 entries so LayOutControls builds one control
                ' per defined field and none for the unused spare slots.
                ReDim Preserve DataEntryFieldDefArray(i)
                LayOutControls(Panel2, MyResponseNum, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                ' More leads to the IRA tax page, so it is enabled only for the same traditional
                ' IRA sources that showed the penalty checkbox.
                If xThisPlanItem.ObjectType = "ira" AndAlso Not xThisPlanItem.RothIRA AndAlso Not xThisPlanItem.Roth401kPlan AndAlso Not xThisPlanItem.Normal457Plan Then
                    MoreToolStripButton.Enabled = True ' We collect additional information about distributions from a traditional IRA.
                Else
                    MoreToolStripButton.Enabled = False
                End If
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE1
                Return DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1
                Dim Msg As String = ""
                ' Only Cancel (2), More (4) and Finish (5) are acted on here. Any other code
                ' returns Nothing, which for this enum return type is its zero value, and NextStep
                ' is left unchanged.
                Select Case DataEntryActionCode
                    Case 2 'Cancel
                        Return DataEntryAction.CANCELLED
                    Case 4 ' More
                    Case 5 ' Finish
                    Case Else
                        Return Nothing
                End Select
                ' Field-level validation failing keeps the wizard on page 1 so the user can
                ' correct the entry; nothing is copied into myObject yet.
                If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    Return DataEntryAction.WAITFORBUTTON
                End If
                Dim savestr As String
                i = 0
                ' Reads fields back in exactly the setup order. Values are written into myObject
                ' before the cross-field rules below run, so a rejected response still leaves the
                ' object holding the new entries while the page stays open.
                myObject.DestinationTitle = DataEntryFieldDefArray(i).FieldAsString
                If TransferIncomeOnlyAllowed Then
                    i += 1
                    myObject.TransferIncomeOnly = DataEntryFieldDefArray(i).FieldAsBoolean
                End If
                i += 1
                myObject.TransferWithdrawalAmount = DataEntryFieldDefArray(i).FieldAsCurrency
                i += 1
                myObject.TransferDeliveryAmount = DataEntryFieldDefArray(i).FieldAsCurrency
                i += 1
                myObject.TransferPercent = DataEntryFieldDefArray(i).FieldAsSingle
                i += 1
                myObject.SweepBalance = DataEntryFieldDefArray(i).FieldAsBoolean
                i += 1
                myObject.TransferStartYear = DataEntryFieldDefArray(i).FieldAsInteger
                i += 1
                myObject.TransferPeriodYears = DataEntryFieldDefArray(i).FieldAsInteger
                i += 1
                myObject.InstructionCycleYears = DataEntryFieldDefArray(i).FieldAsInteger

                ' Same traditional IRA test as the setup step, so the readback takes the one
                ' penalty field or the three indexing fields to match what was laid out. On the
                ' IRA path IndexRate and IndexedByCola keep their stored values and still feed the
                ' indexing check below.
                If xThisPlanItem.ObjectType = "ira" AndAlso Not xThisPlanItem.RothIRA AndAlso Not xThisPlanItem.Roth401kPlan AndAlso Not xThisPlanItem.Normal457Plan Then
                    i += 1
                    myObject.DistributionHasNoPenaltyTax = DataEntryFieldDefArray(i).FieldAsBoolean
                Else
                    i += 1
                    myObject.IndexRate = DataEntryFieldDefArray(i).FieldAsSingle
                    i += 1
                    myObject.IndexedByCola = DataEntryFieldDefArray(i).FieldAsBoolean
                    ' Each rule below assigns Msg instead of appending, so when several rules fail
                    ' only the last failing rule's message is shown.
                    If myObject.IndexRate > 0 And myObject.IndexedByCola Then
                        Msg = "You mistakenly have specified both indexing with COLA and also a specified indexing rate."
                    End If
                    i += 1
                    savestr = DataEntryFieldDefArray(i).FieldAsString
                    ' Reverses the combo text mapping; anything other than the two listed texts,
                    ' including blank, becomes INSTRUCTIONSTARTYEAR.
                    If savestr = "Make a selection" Then
                        myObject.IndexStartYear = IndexingStartYear.NOTSELECTED
                    ElseIf savestr = "Plan Start Year" Then
                        myObject.IndexStartYear = IndexingStartYear.PLANSTARTYEAR
                    Else
                        myObject.IndexStartYear = IndexingStartYear.INSTRUCTIONSTARTYEAR
                    End If
                End If

                i += 1
                myObject.DoTransferBeforeEarningsCalc = DataEntryFieldDefArray(i).FieldAsBoolean
                i += 1
                myObject.Description = DataEntryFieldDefArray(i).FieldAsString
                i += 1
                myObject.IgnoreNow = DataEntryFieldDefArray(i).FieldAsBoolean
                ' At least one way of sizing the transfer must be chosen: income only, sweep, a
                ' percentage, a delivery amount or a withdrawal amount.
                If Not myObject.TransferIncomeOnly And
                        Not myObject.SweepBalance And
                        myObject.TransferPercent <= 0 And
                        myObject.TransferDeliveryAmount <= 0 And
                        myObject.TransferWithdrawalAmount <= 0 Then
                    Msg = "You have not specified a transfer of any amount for this transfer. Please specify one."
                End If
                ' Income-only, sweep, percentage and dollar amounts are mutually exclusive; these
                ' checks enforce that pairwise, ending with the two dollar kinds against each
                ' other.
                If myObject.TransferIncomeOnly And
                        (myObject.SweepBalance Or
                        myObject.TransferPercent > 0 Or
                        myObject.TransferDeliveryAmount > 0 Or
                        myObject.TransferWithdrawalAmount > 0) Then
                    Msg = "You have mistakenly specified a transfer of income only together with another amount for this transfer. Please specify one only."
                End If
                If myObject.SweepBalance And
                        (myObject.TransferPercent > 0 Or
                        myObject.TransferDeliveryAmount > 0 Or
                        myObject.TransferWithdrawalAmount > 0) Then
                    Msg = "You have mistakenly specified a sweep balance transfer together with another amount for this transfer. Please specify one only."
                End If
                If myObject.TransferPercent > 0 And
                        (myObject.TransferDeliveryAmount > 0 Or
                        myObject.TransferWithdrawalAmount > 0) Then
                    Msg = "You have mistakenly specified both a percentage amount and a dollar amount for this transfer. Please specify one only."
                End If
                ' Indexing by a rate or by COLA is allowed only when the transfer is a fixed
                ' dollar amount, either withdrawal or delivery.
                If (myObject.IndexRate > 0 Or myObject.IndexedByCola) And
                        Not (myObject.TransferWithdrawalAmount > 0 Or
                        myObject.TransferDeliveryAmount > 0) Then
                    Msg = "You have mistakenly specified an index rate for this transfer, but indexed transfers must be specifed as ""Withdraw This Amount Only"" or ""Withdraw Enough To Deliver This Amount"". Please correct your choices."
                End If
                If myObject.TransferDeliveryAmount > 0 And
                        myObject.TransferWithdrawalAmount > 0 Then
                    Msg = "You have mistakenly specified two dollar amounts for this transfer. Please specify one only."
                End If
                ' Rejects a destination equal to the source plan item's own title.
                If myObject.DestinationTitle = xThisPlanItem.Title Then
                    Msg = "You have mistakenly specified the destination for this transfer to be the same as its source. Please pick another destination."
                End If
                Dim itrxstartyear As Integer
                Dim itrxendyear As Integer
                Dim iperiodyears As Integer
                ' Works out the effective active span. A missing start year falls back to the plan
                ' start year, and a missing duration runs to the plan start year plus
                ' FindLongestLifePeriod's result, with the period counted inclusively.
                If myObject.TransferStartYear > 0 Then
                    itrxstartyear = myObject.TransferStartYear
                Else
                    itrxstartyear = Parameters.PlanCalculationStartYear
                End If
                If myObject.TransferPeriodYears > 0 Then
                    itrxendyear = itrxstartyear + myObject.TransferPeriodYears - 1
                    iperiodyears = myObject.TransferPeriodYears
                Else
                    itrxendyear = Parameters.PlanCalculationStartYear + FindLongestLifePeriod(Parameters.PlanCalculationStartYear)
                    iperiodyears = itrxendyear - itrxstartyear + 1
                End If
                ' With an explicit duration, the cycle must land on the final year: for a duration
                ' of 10, end minus start is 9, so a cycle of 3 passes (9 Mod 3 = 0) and a cycle of
                ' 4 fails (9 Mod 4 = 1).
                If myObject.InstructionCycleYears > 0 AndAlso
                        myObject.TransferPeriodYears > 0 AndAlso
                        ((itrxendyear - itrxstartyear) Mod myObject.InstructionCycleYears <> 0) Then
                    Msg = "You have mistakenly specified a cycle that does not trigger a transfer in the instruction's last year."
                    Msg &= vbNewLine & vbNewLine
                    Msg &= "Note that a duration of " & myObject.TransferPeriodYears & " years only gives " &
                            myObject.TransferPeriodYears - 1 & " years after the first year. This is not a multiple of a cycle of " &
                            myObject.InstructionCycleYears & " years."
                    Msg &= vbNewLine & vbNewLine
                    Msg &= "Please correct."
                ElseIf myObject.InstructionCycleYears > 0 AndAlso iperiodyears < myObject.InstructionCycleYears Then
                    Msg = "You have mistakenly specified a cycle greater than the duration of this instruction. Please correct."
                End If

                ' Any rule failure shows its message and waits on page 1 again, leaving NextStep
                ' pointing at this step.
                If Msg.Length > 0 Then
                    ShowMsgBox(Msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    Return DataEntryAction.WAITFORBUTTON
                End If

                ' Both More and Finish reach this point only after every rule has passed.
                Select Case DataEntryActionCode
                    Case 4 ' More
                        ' Looks up the destination by title; a Nothing result skips the IRA-to-IRA
                        ' shortcut and goes to the tax page.
                        Dim xdestplanitem As PlanItem = ReturnNamedObject(myObject.DestinationTitle)
                        ' A traditional IRA to traditional IRA move owes no tax, so page 2 is
                        ' skipped. OK finishes the instruction, while Cancel rebuilds page 1
                        ' through a RECURSIVE return.
                        If Not xdestplanitem Is Nothing AndAlso
                                xdestplanitem.ObjectType = "ira" AndAlso
                                Not xdestplanitem.RothIRA AndAlso
                                Not xdestplanitem.Roth401kPlan AndAlso
                                Not xdestplanitem.Normal457Plan Then
                            ' check between traditional IRA and traditional IRA - no tax due
                            If vbCancel = MyMsgBox("There is no tax due for this distribution" & vbNewLine &
                                    "from one traditional IRA to another." & vbNewLine & vbNewLine &
                                    "You are finished with the transfer specification.",
                                    MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OKCancel) Then
                                NextStep = DataEntryStep.SETUPPAGE1
                                Return DataEntryAction.RECURSIVE
                            Else
                                Return DataEntryAction.FINISHED
                            End If
                        End If
                        ' Any other destination continues to the IRA tax page by rebuilding the
                        ' form through a RECURSIVE return.
                        NextStep = DataEntryStep.SETUPPAGE2
                        Return DataEntryAction.RECURSIVE
                    Case 5 ' Finish
                        ' Finishing from page 1 with a delivery amount requires tax to be paid
                        ' from the distribution. The test applies to any source type; new
                        ' instructions pass because that option defaults to True at setup.
                        If myObject.TransferDeliveryAmount > 0 And Not myObject.IRATaxFromIRAFundsOption Then
                            Msg = "You have mistakenly specified ""Withdraw Enough To Deliver This Amount"", without " &
                                "specifying ""Pay from the distribution's amount"" on the next page. " &
                                "Please select ""Pay from the distribution's amount"" if that is your intent. Else " &
                                "specify ""Withdraw This Amount Only"" which will result in the desired amount being delivered since you show the tax being paid elsewhere on the next page."
                            ShowMsgBox(Msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            Return DataEntryAction.WAITFORBUTTON
                        End If
                        Return DataEntryAction.FINISHED
                End Select

            ' Page 2 collects how income tax on a traditional IRA distribution is paid; its help
            ' text, prompt and fields replace page 1's controls.
            Case DataEntryStep.SETUPPAGE2
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpIras2
                RemoveDataEntryControls(Panel1)
                MyResponseNum = 20
                PromptString = "Enter more information about this distribution from a traditional IRA account."
                PromptString &= vbNewLine & vbNewLine
                ' this is the destination
                Dim xPlanItem As PlanItem = ReturnNamedObject(myObject.DestinationTitle)
                ' The prompt wording depends on whether the destination is a Roth IRA or Roth
                ' 401k, where the transfer is described as a conversion rollover.
                If xPlanItem.RothIRA OrElse
                        xPlanItem.Roth401kPlan Then
                    PromptString &= " When a Roth IRA account is funded by a transfer from a traditional IRA" &
                            " (a conversion rollover), then income tax will be due on the distributed amount." &
                            " You can pay the tax from either the distributed amount" &
                            " (thereby reducing the converted funds), or from other sources."
                Else
                    PromptString &= " An IRA distribution will have income tax due on the distributed amount." &
                            " You can pay the tax from either the distributed amount or from other sources."
                End If
                PromptString &= vbNewLine & vbNewLine
                PromptString &= " Tax consequences from a large distribution might best be modeled using the marginal tax rate for the resulting bracket."
                PromptString &= vbNewLine & vbNewLine
                PromptString &= " Indicate below the source of a required income tax payment."
                PromptString &= vbNewLine & vbNewLine
                PromptString &= " If the tax rate for this IRA distribution is different than the source account's tax rate, indicate the specific rate below, else leave blank."
                PromptString &= vbNewLine & vbNewLine
                PromptString &= vbNewLine
                PromptString &= "For any tax due:"
                LabelPrompt = CreateLabel(Panel1, PromptString, MyResponseNum,
                        30,
                        Panel1.Width - 60,
                        ContentAlignment.TopLeft)
                Dim ymax As Integer = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                MyResponseNum = 7
                ReDim DataEntryFieldDefArray(50)
                i = 0
                ' The first three fields are option choices for where the tax comes from; they are
                ' read back as booleans at indices 0–2.
                DataEntryFieldDefArray(i).FieldLabel = "Pay from outside source, no accounts reduced:"
                DataEntryFieldDefArray(i).FieldInitialValue = myObject.IRATaxFromOtherSourceOption
                DataEntryFieldDefArray(i).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(i).FieldEditTest = FIELDOPTION
                i += 1
                DataEntryFieldDefArray(i).FieldLabel = "Pay from the distribution's amount:"
                DataEntryFieldDefArray(i).FieldInitialValue = myObject.IRATaxFromIRAFundsOption
                DataEntryFieldDefArray(i).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(i).FieldEditTest = FIELDOPTION
                i += 1
                DataEntryFieldDefArray(i).FieldLabel = "Pay from the account selected below:"
                DataEntryFieldDefArray(i).FieldInitialValue =
                        myObject.IRATaxFromSelectedAccountOption
                DataEntryFieldDefArray(i).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(i).FieldEditTest = FIELDOPTION
                i += 1
                ' The Pay From combo holds the source account title used when the third option is
                ' chosen; it is not marked required, so its emptiness is checked in the response
                ' step.
                DataEntryFieldDefArray(i).FieldHasFocus = False
                DataEntryFieldDefArray(i).FieldLabel = "Pay From:"
                DataEntryFieldDefArray(i).FieldInitialValue =
                        myObject.IRATaxSourceTitle
                DataEntryFieldDefArray(i).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(i).FieldFillListOption = FILLLISTACCOUNTS
                DataEntryFieldDefArray(i).FieldEditTest = FIELDDESTINATION
                ' A spacer entry takes index 4 with no stored value; the response step skips this
                ' index with an extra i += 1.
                i += 1
                DataEntryFieldDefArray(i).FieldAsInteger = 1
                DataEntryFieldDefArray(i).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(i).FieldEditTest = FIELDNONE
                i += 1
                DataEntryFieldDefArray(i).FieldHasFocus = False
                DataEntryFieldDefArray(i).FieldLabel = "Use This Specific Tax Rate:"
                ' A negative stored rate means none was given and shows blank, matching the -1
                ' seeded for new instructions.
                If myObject.IRATaxSpecifiedTaxRate < 0 Then
                    DataEntryFieldDefArray(i).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(i).FieldInitialValue =
                            FormatPercent(myObject.IRATaxSpecifiedTaxRate)
                End If
                DataEntryFieldDefArray(i).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(i).FieldEditTest = FIELDPERCENT
                ReDim Preserve DataEntryFieldDefArray(i)
                LayOutControls(Panel2, MyResponseNum, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                ' Back is enabled here and arrives as action code 3, which rebuilds page 1; More
                ' is disabled on this page.
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE2
                Return DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE2
                Dim Msg As String
                ' Code 3 (Back) returns to page 1 without reading or validating any page 2 field.
                Select Case DataEntryActionCode
                    Case 2 'Cancel
                        Return DataEntryAction.CANCELLED
                    Case 3
                        NextStep = DataEntryStep.SETUPPAGE1
                        Return DataEntryAction.RECURSIVE
                    Case 4
                    Case 5
                    Case Else
                        Return Nothing
                End Select

                ' Field-level validation failing keeps page 2 open without copying any values into
                ' myObject.
                If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
                    NextStep = DataEntryStep.PROCESSRESPONSE2
                    Return DataEntryAction.WAITFORBUTTON
                End If

                i = 0
                myObject.IRATaxFromOtherSourceOption = DataEntryFieldDefArray(i).FieldAsBoolean
                i += 1
                myObject.IRATaxFromIRAFundsOption = DataEntryFieldDefArray(i).FieldAsBoolean
                i += 1
                myObject.IRATaxFromSelectedAccountOption =
                        DataEntryFieldDefArray(i).FieldAsBoolean
                i += 1
                myObject.IRATaxSourceTitle = DataEntryFieldDefArray(i).FieldAsString
                i += 1 ' don't record plus button setting
                i += 1
                ' Index 5 is the specific tax rate, read after skipping the spacer at index 4.
                myObject.IRATaxSpecifiedTaxRate = DataEntryFieldDefArray(i).FieldAsSingle
                ' Choosing the selected-account option requires a source account title.
                If Len(myObject.IRATaxSourceTitle) = 0 AndAlso
                        myObject.IRATaxFromSelectedAccountOption Then
                    ShowMsgBox("You mistakenly have not specified which of your plan's accounts is the source of the income tax due.",
                            MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.PROCESSRESPONSE2
                    Return DataEntryAction.WAITFORBUTTON
                End If
                ' A rate may be given only when tax comes from the distribution or a selected
                ' account; with the outside-source option any rate above 0 is rejected, while 0
                ' passes.
                If Not myObject.IRATaxFromIRAFundsOption AndAlso
                        Not myObject.IRATaxFromSelectedAccountOption AndAlso
                        myObject.IRATaxSpecifiedTaxRate > 0 Then
                    ShowMsgBox("You mistakenly have specified an income tax rate, but you indicate that tax is paid from an outside source, so a tax rate should not be entered.",
                            MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.PROCESSRESPONSE2
                    Return DataEntryAction.WAITFORBUTTON
                End If
                ' if transfer amount specified is a delivery and tax is not paid from this distribution ...
                If myObject.TransferDeliveryAmount > 0 And Not myObject.IRATaxFromIRAFundsOption Then
                    ' Same rule as the Finish check on page 1, but the message points the user
                    ' back to the prior window because the option is on this page.
                    Msg = "" &
                            "You have mistakenly specified ""Withdraw Enough To Deliver This Amount"", without " &
                            "specifying ""Pay from the distribution's amount"". " &
                            "Please select ""Pay from the distribution's amount"" if that is your intent. Else " &
                            "go back to the prior window and specify ""Withdraw This Amount Only"" which will result " &
                            "in the desired amount being delivered since you show the tax being paid elsewhere."
                    ShowMsgBox(Msg,
                            MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.PROCESSRESPONSE2
                    Return DataEntryAction.WAITFORBUTTON
                End If
                ' After all page 2 rules pass, Finish (5) completes the instruction; More (4) sets
                ' NextStep to SETUPPAGE3 and asks for a RECURSIVE call.
                Select Case DataEntryActionCode
                    Case 4
                        NextStep = DataEntryStep.SETUPPAGE3
                        Return DataEntryAction.RECURSIVE
                    Case 5
                        Return DataEntryAction.FINISHED
                End Select

        End Select
        ' Reached when no inner case returned, for example an unmatched action code in a response
        ' step or a NextStep value this method does not handle; Nothing gives the enum's zero
        ' value.
        Return Nothing

    End Function

End Class
