' Collects two kinds of account instruction through a two-step page: beneficiaries and deposits.
' Each routine is driven by NextStep. In SETUPPAGE1 it writes the help text and prompt, fills
' DataEntryFieldDefArray with field definitions in a fixed order, lays out the controls, sets
' NextStep to PROCESSRESPONSE1 and returns WAITFORBUTTON. On the next call it reads
' DataEntryActionCode, validates the entries and copies the fields back into myObject by position,
' using the same order and the same conditions as the build. Any rejection leaves NextStep at
' PROCESSRESPONSE1, so the page stays open until the input passes or the user cancels.
Option Explicit On
Imports System.Windows.Forms
Imports System.ComponentModel
Imports System.Drawing

Partial Friend Class FormDataEntry
  Inherits System.Windows.Forms.Form

#Region "Beneficiaries"

  ''' <summary>
  ''' Builds or processes the beneficiary page for myObject, depending on NextStep. In
  ''' contingent-annuitant mode it shows only the name, description and disabled flag; otherwise it
  ''' also shows an amount, a percentage and a sweep flag. Any other action code than Cancel, Finish
  ''' or Back falls out of the inner Select, and the function returns the default value of
  ''' DataEntryAction.
  ''' </summary>
  Private Function DataEntryForBeneficiary() As DataEntryAction

    Dim PromptString As String
    Dim YBase, FieldIndex As Integer

    Select Case NextStep

      Case DataEntryStep.SETUPPAGE1

        DataEntryRichTextBox.Rtf = My.Resources.HelpBeneficiaries1
        Text = "Forecaster Data Entry - Beneficiary Data"

        ' An empty beneficiary name marks the form as a new, blank entry; any existing name marks
        ' it as an edit.
        If Len(myObject.BeneficiaryName) = 0 Then
          InitialEmptyForm = True
        Else
          InitialEmptyForm = False
        End If

        RemoveDataEntryControls(Panel1)
        YBase = 20


        ' The payout option of the owning account, two Parent levels up, chooses both the prompt
        ' text and the set of fields built below.
        If myObject.Parent.Parent.ContingentAnnuitantPayoutOption Then
          PromptString = "You can name one beneficiary for a contingent payout pension or annuity." _
                       & " This should be the name of your spouse." _
                       & vbCrLf & vbCrLf _
                       & " The beneficiary is allocated an amount according to the percentage in the pension or annuity," _
                       & " and this income is put directly into the funds collected to fund the living expenses." _
                       & vbCrLf & vbCrLf _
                       & "Enter information about a beneficiary for this account." _
                       & vbCrLf
        Else
          PromptString = "You can name one or more beneficiaries for your accounts." _
                       & " For your spouse, this should be the name of an account owned by your spouse." _
                       & vbCrLf & vbCrLf _
                       & " Specify a percentage or an amount for each beneficiary." _
                       & " Each beneficiary is allocated a share of the bequeath according to the percentage or amount indicated, unless the money is exhausted." _
                       & vbCrLf & vbCrLf _
                       & "Enter information about a beneficiary for this account." _
                       & vbCrLf
        End If

        ' The label sits 30 pixels from the left and is 60 narrower than Panel1, leaving 30 on
        ' each side; Panel2 is created below it, so the field layout restarts at YBase 7 inside
        ' Panel2.
        LabelPrompt = CreateLabel(Panel1, PromptString, YBase, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
        YBase = YBase + LabelPrompt.Height
        Panel2 = CreatePanel2(Panel1, LabelPrompt)
        YBase = 7
        ' The array is sized for 51 entries while it is being filled, then trimmed to the entries
        ' actually used.
        ReDim DataEntryFieldDefArray(50)
        FieldIndex = 0
        With DataEntryFieldDefArray(FieldIndex)
          .FieldHasFocus = True
          .FieldLabel = "Beneficiary:"
          .FieldInitialValue = myObject.BeneficiaryName
          .FieldType = FIELDTYPECOMBO
          .FieldFillListOption = FILLLISTALL
          ' The edit-test flags are combined by addition, so the name is checked both as a
          ' beneficiary and as a required field.
          .FieldEditTest = FIELDBENEFICIARY + FIELDREQUIRED
        End With
        ' These three fields exist only outside contingent mode. Non-contingent layout: 0 name, 1
        ' amount, 2 percent, 3 sweep, 4 spacer, 5 description, 6 disabled. Contingent layout: 0
        ' name, 1 spacer, 2 description, 3 disabled.
        If Not myObject.Parent.Parent.ContingentAnnuitantPayoutOption Then
          FieldIndex += 1
          DataEntryFieldDefArray(FieldIndex).FieldLabel = "Beneficiary's Amount:"
          ' A zero amount leaves the field blank rather than showing 0; the percentage below does
          ' the same.
          If myObject.BeneficiaryAmount > 0 Then DataEntryFieldDefArray(FieldIndex).FieldInitialValue = FormatDollars(myObject.BeneficiaryAmount, "###,###,###,##0")
          DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPENUMBER
          DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDMONEY
          FieldIndex += 1
          DataEntryFieldDefArray(FieldIndex).FieldLabel = "Beneficiary's Percentage:"
          If myObject.BeneficiaryPercent > 0 Then
            DataEntryFieldDefArray(FieldIndex).FieldInitialValue = FormatPercent(myObject.BeneficiaryPercent)
          Else
            DataEntryFieldDefArray(FieldIndex).FieldInitialValue = ""
          End If
          DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPEPERCENT
          DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDPERCENT
          FieldIndex += 1
          DataEntryFieldDefArray(FieldIndex).FieldLabel = "Sweep Balance To Pay All Remaining:"
          If myObject.SweepBalance Then DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "1"
          DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
          DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK
        End If
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldAsInteger = 1
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPESPACER
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDNONE
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldLabel = "Description:"
        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = myObject.Description
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPEDESCRIPTION
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDTEXT
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldLabel = "Instruction Disabled:"
        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = myObject.IgnoreNow
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK
        ' Trims the array to FieldIndex+1 entries, for example 7 in non-contingent mode, so
        ' LayOutControls sees only the definitions built here.
        ReDim Preserve DataEntryFieldDefArray(FieldIndex)
        LayOutControls(Panel2, YBase, DataEntryFieldDefArray)
        FinishToolStripButton.Enabled = True
        CancelToolStripButton.Enabled = True
        ' Back and More are disabled on this single page, but the response step still treats Back
        ' the same as Finish.
        BackToolStripButton.Enabled = False
        MoreToolStripButton.Enabled = False
        ToolStrip1.Enabled = True
        NextStep = DataEntryStep.PROCESSRESPONSE1
        Return DataEntryAction.WAITFORBUTTON

      Case DataEntryStep.PROCESSRESPONSE1

        Select Case DataEntryActionCode

          Case DataEntryAction.CancelButton

            Return DataEntryAction.CANCELLED

          Case DataEntryAction.FinishButton, DataEntryAction.BackButton

            ' If the entered data fails the checks, the page stays open and nothing is copied into
            ' myObject.
            If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
              NextStep = DataEntryStep.PROCESSRESPONSE1
              Return DataEntryAction.WAITFORBUTTON
            End If
            FieldIndex = 0
            ' Reading back must follow the build order exactly; the same payout-option test below
            ' moves the indices the same way.
            myObject.BeneficiaryName = DataEntryFieldDefArray(FieldIndex).FieldAsString

            If myObject.Parent.Parent.ContingentAnnuitantPayoutOption Then
              ' In contingent mode the check rejects the entry when the parent collection holds
              ' more than one item. The name and the other values have already been written to
              ' myObject by then.
              If myObject.Parent.Count > 1 Then
                ShowMsgBox("You have mistakenly specified two beneficiaries. Please specify only one.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                NextStep = DataEntryStep.PROCESSRESPONSE1
                Return DataEntryAction.WAITFORBUTTON
              End If
              ' Contingent payouts carry no amount, percentage or sweep, so these are cleared
              ' rather than left from an earlier edit.
              myObject.BeneficiaryAmount = 0
              myObject.BeneficiaryPercent = 0
              myObject.SweepBalance = False
            Else
              FieldIndex += 1
              myObject.BeneficiaryAmount = DataEntryFieldDefArray(FieldIndex).FieldAsCurrency
              FieldIndex += 1
              myObject.BeneficiaryPercent = DataEntryFieldDefArray(FieldIndex).FieldAsSingle
              FieldIndex += 1
              myObject.SweepBalance = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean
            End If

            ' Steps over the spacer entry, which holds no data.
            FieldIndex += 1   'skip void
            FieldIndex += 1
            myObject.Description = DataEntryFieldDefArray(FieldIndex).FieldAsString
            FieldIndex += 1
            myObject.IgnoreNow = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean
            ' The non-contingent checks require exactly one payment method. For example, sweep off
            ' with a percentage of 50 and an amount of 0 passes; sweep on with an amount of 5,000
            ' is rejected as multiple payments; a percentage and an amount both above zero are
            ' rejected; all three empty is rejected as no payment.
            If Not myObject.Parent.Parent.ContingentAnnuitantPayoutOption Then
              If Not myObject.SweepBalance AndAlso myObject.BeneficiaryPercent <= 0 AndAlso myObject.BeneficiaryAmount <= 0 Then
                ShowMsgBox("You have mistakenly specified no payment for this beneficiary. Please specify one.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                NextStep = DataEntryStep.PROCESSRESPONSE1
                Return DataEntryAction.WAITFORBUTTON
              End If
              If myObject.SweepBalance Then
                If myObject.BeneficiaryPercent > 0 OrElse myObject.BeneficiaryAmount > 0 Then
                  ShowMsgBox("You have mistakenly specified multiple payments for this beneficiary. Please specify one only.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                  NextStep = DataEntryStep.PROCESSRESPONSE1
                  Return DataEntryAction.WAITFORBUTTON
                End If
              End If
              If myObject.BeneficiaryPercent > 0 AndAlso myObject.BeneficiaryAmount > 0 Then
                ShowMsgBox("You have mistakenly specified both a percentage amount and a dollar amount for this beneficiary. Please specify one only.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                NextStep = DataEntryStep.PROCESSRESPONSE1
                Return DataEntryAction.WAITFORBUTTON
              End If
            End If

            ' A beneficiary whose name equals the owning account's title would be the account
            ' itself, so it is refused in both modes.
            If myObject.BeneficiaryName = myObject.Parent.Parent.Title Then
              ShowMsgBox("You have mistakenly specified the beneficiary for this asset to be the asset itself. Please pick another beneficiary.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
              NextStep = DataEntryStep.PROCESSRESPONSE1
              Return DataEntryAction.WAITFORBUTTON
            End If
            ' Reaching here means every check passed and myObject already holds the new values.
            Return DataEntryAction.FINISHED

        End Select

    End Select

  End Function

#End Region

#Region "Deposits"

  ''' <summary>
  ''' Builds or processes the deposit page for myObject in the same two steps as the beneficiary
  ''' page. A cost-basis checkbox appears only for certain IRA accounts, and the three indexing
  ''' fields are checked against each other before the entry is accepted.
  ''' </summary>
  Private Function DataEntryForDeposit() As DataEntryAction

    Dim PromptString As String
    Dim FieldIndex, YBase As Integer

    Select Case NextStep

      Case DataEntryStep.SETUPPAGE1

        DataEntryRichTextBox.Rtf = My.Resources.HelpDeposits1
        Text = "Forecaster Data Entry - Deposit Data"

        ' A zero deposit amount marks a new entry, and its start year is preset to the plan
        ' calculation start year so that field opens filled in.
        If myObject.DepositAmount = 0 Then
          InitialEmptyForm = True
          myObject.DepositStartYear = ObjectRoutines.Parameters.PlanCalculationStartYear
        Else
          InitialEmptyForm = False
        End If

        RemoveDataEntryControls(Panel1)
        ' The form height is set to 580 scaled by the vertical screen factor. Panel1 grows by 40
        ' from its current height to make room for the longer field list.
        Height = CInt(580.0F * ScalePercentageVertical)
        Panel1.Height += 40
        YBase = 20
        PromptString = "Deposits are new money from sources outside the accounts in your retirement plan." _
                     & " In other words, they are not transfers from another of your accounts." _
                     & " Deposits cause an increase in the amount of money in your plan." _
                     & " Deposits can be delayed by setting the start year to the future." _
                     & " Indexing optionally starts now and adjusts the later starting value, or starts when the deposit starts." _
                     & vbCrLf & vbCrLf _
                     & "Enter information about this deposit into your account." _
                     & " All figures are on an annual basis." _
                     & vbCrLf
        LabelPrompt = CreateLabel(Panel1, PromptString, YBase, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
        YBase = YBase + LabelPrompt.Height
        Panel2 = CreatePanel2(Panel1, LabelPrompt)
        YBase = 7
        ReDim DataEntryFieldDefArray(50)
        FieldIndex = 0
        With DataEntryFieldDefArray(FieldIndex)
          .FieldHasFocus = True
          .FieldLabel = "Deposit Amount:"
          ' The amount is both money and required; a zero amount shows as an empty field.
          If myObject.DepositAmount > 0 Then .FieldInitialValue = FormatDollars(myObject.DepositAmount, "###,###,###,##0")
          .FieldType = FIELDTYPENUMBER
          .FieldEditTest = FIELDMONEY + FIELDREQUIRED
        End With
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldLabel = "Deposit Start Year:"
        If myObject.DepositStartYear > 0 Then DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.DepositStartYear)
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPENUMBER
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDSTARTYEAR
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldLabel = "Deposit Duration Years:"
        If myObject.DepositPeriodYears > 0 Then DataEntryFieldDefArray(FieldIndex).FieldInitialValue = CStr(myObject.DepositPeriodYears)
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPENUMBER
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDPERIOD
        With myObject.Parent.Parent
          ' The cost-basis checkbox is added only for accounts of type "ira" that are not Roth
          ' IRA, Roth 401k or 457 plans. The same test in the response step decides whether index
          ' 3 is read, so the two tests must stay identical.
          If .ObjectType = "ira" AndAlso Not (.RothIRA OrElse .Roth401kPlan OrElse .Normal457Plan) Then
            FieldIndex += 1
            DataEntryFieldDefArray(FieldIndex).FieldLabel = "This Is An After-Tax Contribution," &
                                                          vbCrLf & "       Adding To Cost Basis:"
            DataEntryFieldDefArray(FieldIndex).FieldInitialValue = myObject.DepositAddsToCostBasis
            DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
            DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK
          End If
        End With
        ' Without the cost-basis field the layout is: 0 amount, 1 start year, 2 duration, 3
        ' spacer, 4 rate, 5 COLA, 6 indexing start, 7 spacer, 8 description, 9 disabled. With it,
        ' every entry from the spacer onward moves up by one.
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldAsInteger = 1
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPESPACER
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDNONE
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldLabel = "The Deposit Is Indexed Using This Rate:"
        If myObject.IndexRate > 0 Then
          DataEntryFieldDefArray(FieldIndex).FieldInitialValue = FormatPercent(myObject.IndexRate)
        Else
          DataEntryFieldDefArray(FieldIndex).FieldInitialValue = ""
        End If
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPEPERCENT
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDPERCENT
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldLabel = "The Deposit Is Indexed Using Plan's COLA Rate:"
        ' The COLA box is prefilled only when the flag is set; otherwise it starts empty.
        If myObject.IndexedByCola Then
          DataEntryFieldDefArray(FieldIndex).FieldInitialValue = myObject.IndexedByCola
        Else
          DataEntryFieldDefArray(FieldIndex).FieldInitialValue = ""
        End If
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldLabel = "Select Your Desired Indexing Start Year:"
        ' The indexing-start enum maps to the combo's display text. Any value other than the three
        ' handled here leaves the combo empty.
        If myObject.IndexStartYear = IndexingStartYear.INSTRUCTIONSTARTYEAR Then
          DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "Deposit Start Year"
        ElseIf myObject.IndexStartYear = IndexingStartYear.PLANSTARTYEAR Then
          DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "Plan Start Year"
        ElseIf myObject.IndexStartYear = IndexingStartYear.NOTSELECTED Then
          DataEntryFieldDefArray(FieldIndex).FieldInitialValue = "Make a selection"
        Else
          DataEntryFieldDefArray(FieldIndex).FieldInitialValue = ""
        End If
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECOMBO
        DataEntryFieldDefArray(FieldIndex).FieldFillListOption = FILLLISTINDEXINGDEPOSIT
        ' The owning account's title is passed to the list fill as an exception alongside the
        ' indexing list option.
        DataEntryFieldDefArray(FieldIndex).FieldFillListException = myObject.ParentTitle
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDINDEXINGSTARTYEAR
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldAsInteger = 1
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPESPACER
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDNONE
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldLabel = "Description:"
        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = myObject.Description
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPEDESCRIPTION
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDTEXT
        FieldIndex += 1
        DataEntryFieldDefArray(FieldIndex).FieldLabel = "Instruction Disabled:"
        DataEntryFieldDefArray(FieldIndex).FieldInitialValue = myObject.IgnoreNow
        DataEntryFieldDefArray(FieldIndex).FieldType = FIELDTYPECHECK
        DataEntryFieldDefArray(FieldIndex).FieldEditTest = FIELDCHECK
        ' Trims the array to 10 entries, or 11 when the cost-basis field was added.
        ReDim Preserve DataEntryFieldDefArray(FieldIndex)
        LayOutControls(Panel2, YBase, DataEntryFieldDefArray)
        FinishToolStripButton.Enabled = True
        CancelToolStripButton.Enabled = True
        BackToolStripButton.Enabled = False
        MoreToolStripButton.Enabled = False
        ToolStrip1.Enabled = True
        NextStep = DataEntryStep.PROCESSRESPONSE1
        Return DataEntryAction.WAITFORBUTTON

      Case DataEntryStep.PROCESSRESPONSE1
        Select Case DataEntryActionCode

          Case DataEntryAction.CancelButton

            Return DataEntryAction.CANCELLED

          Case DataEntryAction.FinishButton, DataEntryAction.BackButton

            ' Failed field checks keep the page waiting, with myObject unchanged.
            If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
              NextStep = DataEntryStep.PROCESSRESPONSE1
              Return DataEntryAction.WAITFORBUTTON
            End If
            FieldIndex = 0
            myObject.DepositAmount = DataEntryFieldDefArray(FieldIndex).FieldAsCurrency
            FieldIndex += 1
            myObject.DepositStartYear = DataEntryFieldDefArray(FieldIndex).FieldAsInteger
            FieldIndex += 1
            myObject.DepositPeriodYears = DataEntryFieldDefArray(FieldIndex).FieldAsInteger
            ' This repeats the IRA test from the setup step, so the index moves only when the
            ' cost-basis field was actually built.
            With myObject.Parent.Parent
              If .ObjectType = "ira" AndAlso Not (.RothIRA OrElse .Roth401kPlan OrElse .Normal457Plan) Then
                FieldIndex += 1
                myObject.DepositAddsToCostBasis = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean
              End If
            End With
            ' Steps over the spacer before the indexing fields.
            FieldIndex += 1   'skip void
            FieldIndex += 1
            myObject.IndexRate = DataEntryFieldDefArray(FieldIndex).FieldAsSingle
            FieldIndex += 1
            myObject.IndexedByCola = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean
            ' A fixed rate and COLA indexing cannot both apply. For example, a rate of 3% with
            ' COLA checked is rejected, while a rate of 0 with COLA checked passes. Both values
            ' are already stored in myObject when the message appears.
            If myObject.IndexRate > 0 And myObject.IndexedByCola Then
              ShowMsgBox("You mistakenly have specified both indexing with COLA and also a specified indexing rate.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
              NextStep = DataEntryStep.PROCESSRESPONSE1
              Return DataEntryAction.WAITFORBUTTON
            End If
            Dim SpecifiedStartYear As String
            FieldIndex += 1
            SpecifiedStartYear = DataEntryFieldDefArray(FieldIndex).FieldAsString
            ' Maps the combo text back to the enum using the same literal strings as the setup
            ' step, so a change to one set of strings needs the same change in the other. Any text
            ' other than the first two, including "Deposit Start Year", becomes
            ' INSTRUCTIONSTARTYEAR.
            If SpecifiedStartYear = "Make a selection" Then
              myObject.IndexStartYear = IndexingStartYear.NOTSELECTED
            ElseIf SpecifiedStartYear = "Plan Start Year" Then
              myObject.IndexStartYear = IndexingStartYear.PLANSTARTYEAR
            Else
              myObject.IndexStartYear = IndexingStartYear.INSTRUCTIONSTARTYEAR
            End If
            ' Steps over the second spacer before the description.
            FieldIndex += 1   'skip void
            FieldIndex += 1
            myObject.Description = DataEntryFieldDefArray(FieldIndex).FieldAsString
            FieldIndex += 1
            myObject.IgnoreNow = DataEntryFieldDefArray(FieldIndex).FieldAsBoolean
            ' Unlike the beneficiary page, no check ties the amount, start year and duration
            ' together here beyond what TestDataEntered applies per field.
            Return DataEntryAction.FINISHED

        End Select

    End Select

  End Function

#End Region

End Class
