' Drives two single-page data-entry dialogs: one for a cost instruction (DataEntryForPayin) and
' one for a withdrawal instruction (DataEntryForPayout). Each function runs as a small state
' machine keyed on the shared NextStep field. On the SETUPPAGE1 call it fills
' DataEntryFieldDefArray with field definitions from myObject, lays out the controls, enables the
' toolbar and returns WAITFORBUTTON. On the following PROCESSRESPONSE1 call it reads
' DataEntryActionCode, reads the fields back in exactly the order they were defined, copies them
' into myObject and validates them. It then returns FINISHED or CANCELLED, or WAITFORBUTTON so the
' user can correct the page.
Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

#End Region

    '=======================================================================================
    'FORM THAT LETS USER ENTER DATA FOR PLAN OF A FUND FOR FUND AN ACCOUNT
    '=======================================================================================
#Region "Form that allows use to enter data"

    ''' <summary>
    ''' Builds and then processes the cost page. It is called once per step, and NextStep carries
    ''' the position between calls. Field positions in DataEntryFieldDefArray are fixed by the order
    ''' of setup, so the read-back in PROCESSRESPONSE1 must step FieldIndex through the same
    ''' sequence, spacers included. If a field is added, removed or reordered in one half, the other
    ''' half must change to match, or values land in the wrong properties.
    ''' </summary>
    Private Function DataEntryForPayin() As DataEntryAction

        Dim Prompt As String
        Dim TopSkip As Integer
        Dim PayinEndPeriod As Integer
        Dim ErrorMsg As String = ""

        ' If NextStep matches neither case, no branch runs, and the function ends returning the
        ' enum's default value.
        Select Case NextStep

            Case DataEntryStep.SETUPPAGE1

                DataEntryRichTextBox.Rtf = My.Resources.HelpCosts1
                Text = "Forecaster Data Entry - Cost Data"

                ' A zero amount is treated as a new, unfilled cost. Its start year is then preset
                ' so that the start-year field shows the plan's calculation start year instead of
                ' a blank.
                If myObject.PayinAmount = 0 Then
                    InitialEmptyForm = True
                    'preset the default values
                    myObject.PayinStartYear = Parameters.PlanCalculationStartYear
                Else
                    InitialEmptyForm = False
                End If

                RemoveDataEntryControls(Panel1)         'remove any old Data Entry Controls
                ' The form height is scaled by the vertical scale factor, so 660 at a factor of
                ' 1.5 gives 990. Panel1 then gets a further 120 pixels for this page's longer
                ' field list.
                Height = CInt(660.0F * ScalePercentageVertical)
                Panel1.Height += 120

                TopSkip = 20
                Prompt = "Costs are expenses covered by funding from the amount collected for your yearly expenses."
                Prompt &= " The amount collected is increased beyond your living expenses by the amount needed to cover all costs."
                Prompt &= " Use costs to cover special purpose expenses by setting up a special account"
                Prompt &= " and specifing the yearly payments and duration as a cost instruction for the account."
                Prompt &= " To activate costs periodically use the yearly cycle parameter."
                Prompt &= " The cost will be active once each cycle, beginning with the start year."
                Prompt &= " Costs can be delayed by setting the start year to the future."
                Prompt &= " Indexing optionally starts now and adjusts the later starting value, or starts when the cost starts."
                Prompt &= ControlChars.CrLf & ControlChars.CrLf
                Prompt &= "Enter information about this cost for your account."
                Prompt &= " All figures are on an annual basis."

                'add the label to the Panel1
                LabelPrompt = CreateLabel(Panel1, Prompt, TopSkip, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                PayinEndPeriod = LabelPrompt.Height

                'add container Panel2
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                TopSkip = 7
                ' Room for 51 definitions is reserved up front. The array is trimmed to the
                ' entries actually used before layout.
                ReDim DataEntryFieldDefArray(50)
                Dim FieldIndex As Integer = 0

                'paid at the beginning before return----------------
                DataEntryFieldDefArray(FieldIndex).FieldHasFocus = True
                ' The amount is the only field here tested as required money. It also gets the
                ' initial focus, and it is prefilled only when positive, so a new cost shows an
                ' empty box.
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Amount Of Cost: "
                If myObject.PayinAmount > 0 Then DataEntryFieldDefArray(FieldIndex).FieldInitialValue = FormatDollars(myObject.PayinAmount, "###,###,###,##0")
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDMONEY + FIELDREQUIRED

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Start Year Of Cost:"
                ' A start year of zero or less leaves the field blank. On a new form this is
                ' normally nonzero because of the preset above.
                If myObject.PayinStartYear > 0 Then DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.PayinStartYear)
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDSTARTYEAR

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Cost Duration Years:"
                If myObject.PayinPeriodYears > 0 Then DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.PayinPeriodYears)
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDPERIOD

                FieldIndex += 1
                ' The label spans two lines, so the layout row for this field is taller than the
                ' single-line labels.
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Cost Cycle Years:  Y =" & ControlChars.CrLf & _
                                                              "( Active every Y years )  "
                If myObject.InstructionCycleYears > 0 Then DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.InstructionCycleYears)
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDPERIOD

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldAsInteger = 1   'skip if not indexing
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDNONE

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "The Cost Is Indexed Using This Rate:"
                ' A zero or negative rate shows as an empty box, so the user sees no rate, not
                ' "0%".
                If myObject.IndexRate > 0 Then
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = FormatPercent(myObject.IndexRate)
                Else
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDPERCENT

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "The Cost Is Indexed Using Plan's COLA Rate:"
                If myObject.IndexedByCola Then
                    ' The checkbox is given the Boolean's string form only when it is True, and an
                    ' empty string otherwise.
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.IndexedByCola)
                Else
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Select Your Desired Indexing Start Year:"
                ' The stored enum is turned into the combo text the list uses. The read-back maps
                ' that text back, so these strings must stay identical to the ones tested in
                ' PROCESSRESPONSE1 and to the entries supplied by the fill list. An unrecognised
                ' enum value leaves the combo empty.
                If myObject.IndexStartYear = IndexingStartYear.INSTRUCTIONSTARTYEAR Then
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "Cost Start Year"
                ElseIf myObject.IndexStartYear = IndexingStartYear.PLANSTARTYEAR Then
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "Plan Start Year"
                ElseIf myObject.IndexStartYear = IndexingStartYear.NOTSELECTED Then
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "Make a selection"
                Else
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(FieldIndex).FieldFillListOption = FILLLISTINDEXINGCOST
                DataEntryFieldDefArray(FieldIndex).FieldFillListException = myObject.ParentTitle 'this cost item (not used)
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDINDEXINGSTARTYEAR 'required list entry

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldAsInteger = 1   'min lines of Description
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDNONE

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Description:"
                DataEntryFieldDefArray(FieldIndex).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDTEXT

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Instruction Disabled:"
                DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.IgnoreNow)
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK

                ' The array is shrunk to FieldIndex + 1 entries, which is 11 here (0 to 10), so
                ' LayOutControls and TestDataEntered see only defined fields.
                ReDim Preserve DataEntryFieldDefArray(FieldIndex)

                'layout the controls in panel2 based on control array
                LayOutControls(Panel2, TopSkip, DataEntryFieldDefArray)

                ' This is a one-page dialog, so Back and More stay disabled and only Finish or
                ' Cancel can end it.
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                'move to next step
                NextStep = DataEntryStep.PROCESSRESPONSE1
                ' Control returns to the caller, which waits for a toolbar button and then calls
                ' this function again with DataEntryActionCode set.
                Return DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1

                'get the data entry response
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        ' Cancel leaves before any field is read, so myObject keeps whatever
                        ' values it held when the button was pressed.
                        Return DataEntryAction.CANCELLED
                    ' Finish and More share an empty branch and fall through to the checks below.
                    Case DataEntryAction.FinishButton, DataEntryAction.MoreButton
                    Case Else
                        ' Any other action code exits with the enum's default value and leaves
                        ' NextStep unchanged.
                        Exit Function
                End Select

                'test all fields are entered
                If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
                    ' Setting NextStep again keeps the dialog on the same response step, so the
                    ' next button press re-runs this processing with the user's corrections.
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    Return DataEntryAction.WAITFORBUTTON
                End If

                ' From here the fields are written into myObject before the cross-field checks
                ' run. A rejected attempt therefore leaves the entered values on the object.
                Dim FieldIndex As Integer = 0
                'get the response fields
                myObject.PayinAmount = DataEntryFieldDefArray(FieldIndex).FieldAsCurrency

                FieldIndex += 1
                ' FieldAsInteger is narrowed to Short, and Visual Basic raises an
                ' OverflowException for values outside -32768 to 32767.
                myObject.PayinStartYear = CType(DataEntryFieldDefArray(FieldIndex).FieldAsInteger, Short)

                FieldIndex += 1
                myObject.PayinPeriodYears = CType(DataEntryFieldDefArray(FieldIndex).FieldAsInteger, Short)

                FieldIndex += 1
                myObject.InstructionCycleYears = DataEntryFieldDefArray(FieldIndex).FieldAsInteger

                ' The spacer at index 4 holds no user value, but it still uses a slot, so the
                ' index must step over it.
                FieldIndex += 1  'skip if not indexing

                FieldIndex += 1
                ' The percent field is read as Single and converted to Decimal. For example, 0.03
                ' is stored as the Decimal nearest that Single.
                myObject.IndexRate = CDec(DataEntryFieldDefArray(FieldIndex).FieldAsSingle)

                FieldIndex += 1
                myObject.IndexedByCola = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean

                ' A fixed rate and COLA indexing are mutually exclusive. With a rate of 0.02 and
                ' the COLA box ticked, the user gets this message and stays on the page.
                If myObject.IndexRate > 0 And myObject.IndexedByCola Then
                    ShowMsgBox("You mistakenly have specified both indexing with COLA and also a specified indexing rate.", _
                               MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, _
                               "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    Return DataEntryAction.WAITFORBUTTON
                End If

                FieldIndex += 1
                ' Only the two exact texts are told apart. Any other text, including "Cost Start
                ' Year" or an empty combo, is stored as INSTRUCTIONSTARTYEAR.
                Select Case DataEntryFieldDefArray(FieldIndex).FieldAsString
                    Case "Make a selection"
                        myObject.IndexStartYear = IndexingStartYear.NOTSELECTED
                    Case "Plan Start Year"
                        myObject.IndexStartYear = IndexingStartYear.PLANSTARTYEAR
                    Case Else
                        myObject.IndexStartYear = IndexingStartYear.INSTRUCTIONSTARTYEAR
                End Select

                FieldIndex += 1 'min lines of Description

                FieldIndex += 1
                myObject.Description = DataEntryFieldDefArray(FieldIndex).FieldAsString

                FieldIndex += 1
                myObject.IgnoreNow = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean

                'validate results-----------------------------------------------------
                Dim InstructionStartYear As Integer
                ' The later checks need a concrete first year, so an unset start year falls back
                ' to the plan's calculation start year.
                If myObject.PayinStartYear > 0 Then
                    InstructionStartYear = myObject.PayinStartYear
                Else
                    InstructionStartYear = Parameters.PlanCalculationStartYear
                End If

                Dim InstructionLastYear As Integer
                Dim InstructionDurationYears As Integer
                If myObject.PayinPeriodYears > 0 Then        'if user specified duration
                    ' With an explicit duration the last active year is inclusive. For example,
                    ' start 2025 with 5 years gives 2025 + 5 - 1 = 2029, and a duration of 5.
                    InstructionLastYear = InstructionStartYear + myObject.PayinPeriodYears - 1
                    InstructionDurationYears = myObject.PayinPeriodYears
                Else                                         'if user did not specify duration
                    ' With no duration the cost runs to the year FindLongestLifePeriod gives from
                    ' the plan start. For example, a plan start of 2020 and a result of 30 give a
                    ' last year of 2050; a start of 2025 then gives 2050 - 2025 + 1 = 26 years.
                    InstructionLastYear = Parameters.PlanCalculationStartYear + FindLongestLifePeriod(Parameters.PlanCalculationStartYear)
                    InstructionDurationYears = InstructionLastYear - InstructionStartYear + 1
                End If

                ' The cycle must land on the final year, and this is checked only when an explicit
                ' duration was given. For example, 5 years from 2025 spans 4 years after the
                ' first: a cycle of 2 (4 mod 2 = 0) passes, but a cycle of 3 (4 mod 3 = 1) is
                ' rejected.
                If myObject.InstructionCycleYears > 0 AndAlso myObject.PayinPeriodYears > 0 AndAlso _
                  (InstructionLastYear - InstructionStartYear) Mod myObject.InstructionCycleYears <> 0 Then
                    ErrorMsg = "You have mistakenly specified a cycle that does not trigger a Cost in the instruction's last year."
                    ErrorMsg &= ControlChars.CrLf & ControlChars.CrLf
                    ErrorMsg &= "Note that a duration of " & myObject.PayinPeriodYears & " years only gives " & myObject.PayinPeriodYears - 1 & " years after the first year. This is not a multiple of a cycle of " & myObject.InstructionCycleYears & " years."
                    ErrorMsg &= ControlChars.CrLf & ControlChars.CrLf
                    ErrorMsg &= "Please correct."

                ElseIf myObject.InstructionCycleYears > 0 AndAlso InstructionDurationYears < myObject.InstructionCycleYears Then
                    ' Reached when the first test passed or did not apply, for example an explicit
                    ' duration of 1 (span 0, so 0 mod 2 = 0) with a cycle of 2, or a derived
                    ' duration shorter than the cycle.
                    ErrorMsg = "You have mistakenly specified a cycle greater than the duration of this instruction. Please correct."
                End If

                ' Both cycle checks feed one message, so at most one error is shown per Finish
                ' press. An empty ErrorMsg means the input is accepted.
                If ErrorMsg.Length > 0 Then
                    ShowMsgBox(ErrorMsg, _
                               MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, _
                               "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    Return DataEntryAction.WAITFORBUTTON
                End If

                'return exit
                Return DataEntryAction.FINISHED


        End Select                  'actions are caught by calling procedures: cancel, finish, next, back

    End Function
    ''' <summary>
    ''' Builds and then processes the withdrawal page, using the same two-step NextStep scheme as
    ''' the cost page. The field list depends on the owning account: a traditional IRA gets a
    ''' penalty-free distribution checkbox where other accounts get three indexing fields. Setup and
    ''' read-back both apply the same account test, so their field indices stay aligned.
    ''' </summary>
    Private Function DataEntryForPayout() As DataEntryAction

        Dim Prompt As String
        Dim TopSkip As Integer
        Dim WithdrawlPeriodLine As Integer

        'pick up the pointer to the portfolio treenode we are working on

        Dim MyProperties As PlanItem = myObject.Parent.Parent

        ' MyProperties is taken from myObject's grandparent on every call, before the step is
        ' chosen, so the IRA test gives the same answer in setup and in processing as long as the
        ' account is unchanged.
        Select Case NextStep

            Case DataEntryStep.SETUPPAGE1

                'load Help
                DataEntryRichTextBox.Rtf = My.Resources.HelpWithdrawals1

                Text = "Forecaster Data Entry - Withdrawal Data"

                ' A start year of zero or less marks a new withdrawal. It is preset to the plan's
                ' calculation start year so that the start-year field is prefilled.
                If myObject.PayoutStartYear <= 0 Then   'if this is our first time here
                    InitialEmptyForm = True
                    myObject.PayoutStartYear = Parameters.PlanCalculationStartYear
                Else
                    InitialEmptyForm = False
                End If

                RemoveDataEntryControls(Panel1)         'remove any old Data Entry Controls
                Height = CInt(660.0F * ScalePercentageVertical)
                Panel1.Height += 120

                TopSkip = 20
                Prompt = "Specific withdrawals from an account can be used as part of the total amount collected for your yearly living expenses."
                Prompt &= " The amount collected from other accounts is decreased by the amount specifically withdrawn by this instruction."
                Prompt &= " Normally, this instruction is not needed, as your living expenses are collected automatically from all ellgible accounts."
                Prompt &= " Use this to cover special payments that you want to include in the amount collected for your total yearly living expenses."
                Prompt &= " Withdrawals can be delayed by setting the start year to the future."
                Prompt &= " Indexing optionally starts now and adjusts the later starting value, or starts when the withdrawal starts."
                Prompt &= ControlChars.CrLf & ControlChars.CrLf
                Prompt &= "Enter information about this withdrawal from your account."
                Prompt &= " All figures are on an annual basis."

                'add the label to the Panel1
                LabelPrompt = CreateLabel(Panel1, Prompt, TopSkip, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                WithdrawlPeriodLine = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                ' A smaller top gap than the cost page leaves room for this page's extra amount
                ' options.
                TopSkip = 2     'skip two lines
                ReDim DataEntryFieldDefArray(50)
                Dim FieldIndex As Integer = 0

                ' The position of the realized-gain checkbox is kept in a form field so that it
                ' can be passed to TestDataEntered during processing.
                WithdrawIncomeOnlyIndex = FieldIndex
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Withdraw Realized Gain Only:"
                If myObject.PayoutIncomeOnly Then
                    ' The checkbox is primed with "1" when set, and left without an initial value
                    ' when clear.
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "1"
                End If
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldHasFocus = True
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Amount To Withdraw:"
                If myObject.PayoutAmount > 0 Then DataEntryFieldDefArray(FieldIndex).FieldInitialValue = FormatDollars(myObject.PayoutAmount, "###,###,###,##0")
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPENUMBER
                ' The amount is not required here, unlike on the cost page, because a percentage,
                ' sweep or realized-gain withdrawal can replace it. The checks after read-back
                ' enforce that exactly one kind is chosen.
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDMONEY

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Withdraw This Percentage:"
                If myObject.PayoutPercent > 0 Then
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = FormatPercent(myObject.PayoutPercent)
                Else
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDPERCENT

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Sweep Balance To Take All Remaining:"
                If myObject.SweepBalance Then
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "1"
                End If
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Withdrawal Start Year:"
                If myObject.PayoutStartYear > 0 Then DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.PayoutStartYear)
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDSTARTYEAR

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Withdrawal Duration Years:"
                If myObject.PayoutPeriodYears > 0 Then DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.PayoutPeriodYears)
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDPERIOD

                ' A plain IRA (type "ira" that is not flagged as Roth IRA, Roth 401k or 457 plan)
                ' gets one checkbox at index 6, which gives 10 fields in all. Every other account
                ' gets rate, COLA and start-year fields at 6 to 8, which gives 12.
                If MyProperties.ObjectType = "ira" AndAlso Not MyProperties.RothIRA _
                                                    AndAlso Not MyProperties.Roth401kPlan _
                                                    AndAlso Not MyProperties.Normal457Plan Then
                    FieldIndex += 1
                    DataEntryFieldDefArray(FieldIndex).FieldLabel = "Special Early Distribution With No Penalty Tax:" & _
                    ControlChars.CrLf & "      (e.g. IRS 72( t)/(q) Distribution)"
                    DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.DistributionHasNoPenaltyTax)
                    DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
                    DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK

                Else
                    ' Non-IRA accounts offer indexing. In the IRA layout, IndexRate, IndexedByCola
                    ' and IndexStartYear are never read back, so they keep the values the object
                    ' already held.
                    FieldIndex += 1
                    DataEntryFieldDefArray(FieldIndex).FieldLabel = "The Withdrawal Is Indexed Using This Rate:"
                    If myObject.IndexRate > 0 Then
                        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = FormatPercent(myObject.IndexRate)
                    Else
                        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = ""
                    End If
                    DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPEPERCENT
                    DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDPERCENT

                    FieldIndex += 1
                    DataEntryFieldDefArray(FieldIndex).FieldLabel = "The Withdrawal Is Indexed Using Plan's COLA Rate:"
                    If myObject.IndexedByCola Then
                        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.IndexedByCola)
                    Else
                        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = ""
                    End If
                    DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
                    DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK

                    FieldIndex += 1
                    DataEntryFieldDefArray(FieldIndex).FieldLabel = "Select Your Desired Indexing Start Year:"
                    If myObject.IndexStartYear = IndexingStartYear.INSTRUCTIONSTARTYEAR Then
                        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "Withdrawal Start Year"
                    ElseIf myObject.IndexStartYear = IndexingStartYear.PLANSTARTYEAR Then
                        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "Plan Start Year"
                    ElseIf myObject.IndexStartYear = IndexingStartYear.NOTSELECTED Then
                        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "Make a selection"
                    Else
                        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = ""
                    End If
                    DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECOMBO
                    ' A different fill-list option from the cost page supplies the combo entries.
                    ' They must include the texts mapped on read-back.
                    DataEntryFieldDefArray(FieldIndex).FieldFillListOption = FILLLISTINDEXINGWITHDRAWAL
                    DataEntryFieldDefArray(FieldIndex).FieldFillListException = myObject.ParentTitle 'this withdraw item (not used)
                    DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDINDEXINGSTARTYEAR 'required list entry
                End If

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldAsInteger = 1   'min lines of Description
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDNONE

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Description:"
                DataEntryFieldDefArray(FieldIndex).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDTEXT

                FieldIndex += 1
                DataEntryFieldDefArray(FieldIndex).FieldLabel = "Instruction Disabled:"
                DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.IgnoreNow)
                DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK

                ' The array is shrunk to the entries used: indices 0 to 9 for the IRA layout or 0
                ' to 11 otherwise.
                ReDim Preserve DataEntryFieldDefArray(FieldIndex)
                'layout the controls in panel2 based on control array
                LayOutControls(Panel2, TopSkip, DataEntryFieldDefArray)

                ' Single page: only Finish or Cancel can close it.
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                'move to next step
                NextStep = DataEntryStep.PROCESSRESPONSE1
                Return DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1

                'get the data entry response
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        Return DataEntryAction.CANCELLED
                    Case DataEntryAction.FinishButton, DataEntryAction.MoreButton
                    Case Else
                        Exit Function
                End Select

                'test all fields are entered
                If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, WithdrawIncomeOnlyIndex) Then
                    ' On failure the page stays open on the response step for correction. Unlike
                    ' the cost page, TestDataEntered also receives the realized-gain checkbox
                    ' index here.
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    Return DataEntryAction.WAITFORBUTTON
                End If

                ' The read-back follows the setup order: 0 realized gain, 1 amount, 2 percent, 3
                ' sweep, 4 start year, 5 duration, and then the account-dependent fields.
                Dim FieldIndex As Integer = 0
                'get the response fields

                myObject.PayoutIncomeOnly = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean
                FieldIndex += 1
                myObject.PayoutAmount = DataEntryFieldDefArray(FieldIndex).FieldAsCurrency
                FieldIndex += 1
                myObject.PayoutPercent = CDec(DataEntryFieldDefArray(FieldIndex).FieldAsSingle)
                FieldIndex += 1
                myObject.SweepBalance = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean

                FieldIndex += 1
                myObject.PayoutStartYear = CType(DataEntryFieldDefArray(FieldIndex).FieldAsInteger, Short)

                FieldIndex += 1
                myObject.PayoutPeriodYears = CType(DataEntryFieldDefArray(FieldIndex).FieldAsInteger, Short)

                ' This test must match the one used in setup, or the indexing fields would be read
                ' from the checkbox slot and the description from the wrong index.
                If MyProperties.ObjectType = "ira" AndAlso Not MyProperties.RothIRA _
                                                    AndAlso Not MyProperties.Roth401kPlan _
                                                    AndAlso Not MyProperties.Normal457Plan Then
                    FieldIndex += 1
                    myObject.DistributionHasNoPenaltyTax = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean
                Else
                    FieldIndex += 1
                    myObject.IndexRate = CDec(DataEntryFieldDefArray(FieldIndex).FieldAsSingle)
                    FieldIndex += 1
                    myObject.IndexedByCola = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean

                    ' As on the cost page, a fixed rate together with COLA is rejected before the
                    ' combo is read.
                    If myObject.IndexRate > 0 And myObject.IndexedByCola Then
                        ShowMsgBox("You mistakenly have specified both indexing with COLA and also a specified indexing rate.", _
                                   MsgBoxStyle.ApplicationModal + MsgBoxStyle.Exclamation, _
                                   "Forecaster", MessageBoxButtons.OK)
                        NextStep = DataEntryStep.PROCESSRESPONSE1
                        Return DataEntryAction.WAITFORBUTTON
                    End If

                    FieldIndex += 1
                    Select Case DataEntryFieldDefArray(FieldIndex).FieldAsString
                        Case "Make a selection"
                            myObject.IndexStartYear = IndexingStartYear.NOTSELECTED
                        Case "Plan Start Year"
                            myObject.IndexStartYear = IndexingStartYear.PLANSTARTYEAR
                        Case Else
                            myObject.IndexStartYear = IndexingStartYear.INSTRUCTIONSTARTYEAR
                    End Select

                End If

                ' The spacer slot is skipped first, and then the description and disabled flag are
                ' read from the last two indices.
                FieldIndex += 1     'min lines of Description
                FieldIndex += 1
                myObject.Description = DataEntryFieldDefArray(FieldIndex).FieldAsString
                FieldIndex += 1
                myObject.IgnoreNow = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean

                'validate results 
                If myObject.PayoutStartYear <= 0 Then
                    ' The start year is preset on a new form, so this mainly catches a user
                    ' clearing it or entering zero.
                    ShowMsgBox("You have mistakenly specified a withdrawal without a start year. Please specify a year.", _
                                           MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, _
                                           "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    Return DataEntryAction.WAITFORBUTTON
                End If

                ' The checks below enforce that exactly one withdrawal kind is chosen. A sweep
                ' takes everything, so it allows no percentage, realized-gain flag or fixed
                ' amount.
                If myObject.SweepBalance Then
                    If myObject.PayoutPercent > 0 OrElse myObject.PayoutIncomeOnly OrElse myObject.PayoutAmount > 0 Then
                        ShowMsgBox("You have mistakenly specified multiple withdrawals. Please specify one only.", _
                                   MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, _
                                   "Forecaster", MessageBoxButtons.OK)
                        NextStep = DataEntryStep.PROCESSRESPONSE1
                        Return DataEntryAction.WAITFORBUTTON
                    End If
                End If
                ' A percentage excludes both the realized-gain flag and a fixed amount. For
                ' example, 4% with an amount of 1,000 stops here.
                If myObject.PayoutPercent > 0 Then
                    If myObject.PayoutIncomeOnly OrElse myObject.PayoutAmount > 0 Then
                        ShowMsgBox("You have mistakenly specified both a percentage amount and another amount for this withdrawal. Please specify one only.", _
                                   MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, _
                                   "Forecaster", MessageBoxButtons.OK)
                        NextStep = DataEntryStep.PROCESSRESPONSE1
                        Return DataEntryAction.WAITFORBUTTON

                    End If
                End If
                ' Realized gain only and a fixed amount are mutually exclusive. By this point
                ' sweep and percentage have been ruled out for these combinations.
                If myObject.PayoutIncomeOnly And myObject.PayoutAmount > 0 Then
                    ShowMsgBox("You have mistakenly specified a withdrawal of income only together with specified amount for this withdrawal. Please specify one only.", _
                               MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, _
                               "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    Return DataEntryAction.WAITFORBUTTON

                End If
                ' None of the four kinds is set, for example an amount of 0 with no percentage and
                ' neither checkbox ticked.
                If Not myObject.SweepBalance AndAlso Not myObject.PayoutIncomeOnly _
                   AndAlso myObject.PayoutAmount <= 0 AndAlso myObject.PayoutPercent <= 0 Then
                    ShowMsgBox("You have not specified any withdrawal. Please specify one.", _
                               MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, _
                               "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    Return DataEntryAction.WAITFORBUTTON

                End If
                ' Indexing applies only to a fixed amount, so a rate or COLA with a percentage,
                ' sweep or realized-gain withdrawal is rejected. In the IRA layout this tests the
                ' values the object already held.
                If (myObject.IndexRate > 0 Or myObject.IndexedByCola) And myObject.PayoutAmount <= 0 Then
                    ShowMsgBox("You have mistakenly specified an index rate for this withdrawal, but indexed withdrawals must be specifed as ""Amount To Withdraw"". Please corrent your choices.", _
                               MsgBoxStyle.Exclamation + MsgBoxStyle.ApplicationModal, _
                               "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    Return DataEntryAction.WAITFORBUTTON
                End If
                'return exit
                Return DataEntryAction.FINISHED


        End Select                  'actions are caught by calling procedures: cancel, finish, next, back

    End Function

#End Region

End Class
