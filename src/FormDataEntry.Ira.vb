' Runs a two-page wizard that edits one retirement-account object, myObject, through the form's
' shared field-definition array and panels. Each call runs the step named by NextStep. A setup
' step builds DataEntryFieldDefArray, lays out controls, points NextStep at its matching process
' step and returns WAITFORBUTTON. A process step reads DataEntryActionCode, validates, copies
' values back into myObject by array position and then returns CANCELLED, FINISHED, WAITFORBUTTON,
' or RECURSIVE after changing NextStep. The position of each field in a setup step and in its
' process step must stay in the same order. Rate properties use -1 to mean "not specified".
Partial Friend Class FormDataEntry
  Inherits System.Windows.Forms.Form

#Region "Windows Form Designer generated code "

#End Region

  ''' <summary>
  ''' Returns the action the caller should take next: WAITFORBUTTON after a page is built or
  ''' validation fails, RECURSIVE when NextStep now names a page that must be set up at once, and
  ''' CANCELLED or FINISHED when the wizard ends. If a button code arrives that a step does not
  ''' handle, the function exits without assigning a result, so the default value of DataEntryAction
  ''' is returned.
  ''' </summary>
  Private Function DataEntryForIra() As DataEntryAction
#Region "for IRA, 401K"
    Dim PromptString As String
    Dim FieldTypeCode As Integer
    Dim DataCellIndex As Integer

    Select Case NextStep
      Case DataEntryStep.SETUPPAGE1
        DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpIras1
#Region "initialization"
        Me.Text = "Forecaster Data Entry - IRA-401(k) Data"
#End Region

#Region "Set defaults for new empty object"
        ' An empty title marks a new object. Every rate is set to the -1 "not specified" value,
        ' and page 3 shows -1 as an empty cell rather than a number.
        If Len(myObject.Title) = 0 Then
          InitialEmptyForm = True
          myObject.SingleLifeExpectancyPayoutOption = True
          myObject.RecalculationLifeExpectancyCalculation = True
          myObject.SpecificROIForThisAccount = -1 ' indicate initially not specified
          myObject.SpecificSDForThisAccountROI = -1 ' indicate initially not specified
          myObject.SpecificFedTaxRateForThisAccount = -1 ' indicate initially not specified
          myObject.SpecificStateTaxRateForThisAccount = -1 ' indicate initially not specified
          myObject.UserSpecifiedFedTaxRate = -1 ' indicate initially not specified
          myObject.UserSpecifiedStateTaxRate = -1 ' indicate initially not specified
        Else
          ' existing object
          InitialEmptyForm = False
          If myObject.RothIRA = False AndAlso myObject.Roth401kPlan = False Then
            myObject.UserSpecifiedFedTaxRate = myObject.SpecificFedTaxRateForThisAccount
            myObject.UserSpecifiedStateTaxRate = myObject.SpecificStateTaxRateForThisAccount
          End If
        End If
#End Region

#Region "layout fields to enter"
        Call RemoveDataEntryControls(Panel1)
        ' The form height scales with the display factor, for example 640 × 1.25 = 800 pixels. The
        ' panel grows by a fixed 170 pixels that does not scale.
        Me.Height = CInt(640.0F * ScalePercentageVertical)
        Panel1.Height += 170

        FieldTypeCode = 12
        PromptString = "IRA and other retirement plans have special rules regarding distributions and taxes. For example: "
        PromptString = PromptString & " A 457 plan is like a 401(k) but not subject to an early withdrawal penalty tax."
        PromptString = PromptString & " A 401(k) plan is normally transferred in whole to an IRA account when you retire."
        PromptString = PromptString & " (Specify a transfer instructions in order for Forecaster to show this.)"
        PromptString = PromptString & " Roth 401(k)s are transferred to Roth IRAs."
        PromptString = PromptString & " Roth IRAs do not have minimum distribution requirements."
        PromptString = PromptString & vbCrLf
        PromptString = PromptString & vbCrLf
        PromptString = PromptString & " For traditional IRAs, minimum distribution withdrawals start automatically in the year you are 70½."
        PromptString = PromptString & " Withdrawals normally start after age 59½  after any tax-normal accounts are exhausted."
        PromptString = PromptString & " Earlier withdrawals before age 59½, if needed to fund living expenses, will be done with penalty tax."

        LabelPrompt = CreateLabel(Panel1, PromptString, FieldTypeCode, 5 + 5 + 20, Panel1.Width - 60, ContentAlignment.TopLeft)

        Panel2 = CreatePanel2(Panel1, LabelPrompt)

        FieldTypeCode = 7 ' text box data entry
        ReDim DataEntryFieldDefArray(50)

        DataCellIndex = 0
        DataEntryFieldDefArray(DataCellIndex).FieldHasFocus = True
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "IRA Or Other Plan Title:"
        DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = myObject.Title
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPETEXT
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest = FIELDTITLE + FIELDREQUIRED

        DataCellIndex += 1 ' move to next data cell in entry form
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "Owner:"
        DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = myObject.Owner
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPECOMBO
        DataEntryFieldDefArray(DataCellIndex).FieldFillListOption = FILLLISTPERSONS
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
          = FIELDOWNER + FIELDREQUIRED

        DataCellIndex += 1
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "Starting Value:"
        ' A zero or negative amount leaves the initial value unset, so the cell opens empty
        ' instead of showing 0.
        If myObject.StartingValue > Decimal.Zero Then _
        DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = FormatDollars(myObject.StartingValue, "###,###,###,##0")
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPENUMBER
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
          = FIELDMONEY

        DataCellIndex += 1
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "Cost Basis For This" & vbNewLine & "Traditional IRA, If Any: "
        If myObject.CostBasis > Decimal.Zero Then _
        DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = FormatDollars(myObject.CostBasis, "###,###,###,##0")
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPENUMBER
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
          = FIELDMONEY

        DataCellIndex += 1
        DataEntryFieldDefArray(DataCellIndex).FieldAsInteger = 1 ' is a separator
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPESPACER
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest = FIELDNONE

        DataCellIndex += 1
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "This Is A Traditional IRA:"
        ' Indices 5–9 are option fields for the plan type. The traditional option is preselected
        ' only when none of the other four flags is set. It has no property of its own: on
        ' read-back, index 5 is skipped and a traditional IRA is implied when all four flags are
        ' False.
        If myObject.RothIRA = False _
          AndAlso myObject.Normal401kPlan = False _
          AndAlso myObject.Roth401kPlan = False _
          AndAlso myObject.Normal457Plan = False Then _
        DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = "1" ' if true
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPEOPTION
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
          = FIELDOPTION

        DataCellIndex += 1
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "This Is A Roth IRA:"
        If myObject.RothIRA = True Then DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = "1" ' if true
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPEOPTION
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
          = FIELDOPTION

        DataCellIndex += 1
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "This Is A 401(k) Account:"
        If myObject.Normal401kPlan = True Then DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = "1" ' if true
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPEOPTION
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
          = FIELDOPTION

        DataCellIndex += 1
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "This Is A Roth 401(k) Account:"
        If myObject.Roth401kPlan = True Then DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = "1" ' if true
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPEOPTION
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
          = FIELDOPTION

        DataCellIndex += 1
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "This Is A 457 Account:"
        If myObject.Normal457Plan = True Then DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = "1" ' if true
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPEOPTION
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
          = FIELDOPTION

        DataCellIndex += 1
        DataEntryFieldDefArray(DataCellIndex).FieldAsInteger = 1 ' is a separator
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPESPACER
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest = FIELDNONE

        DataCellIndex += 1
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "Description:"
        DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = myObject.Description
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPEDESCRIPTION
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
          = FIELDTEXT ' add any text or no text

        ' ReDim Preserve keeps indices 0 through DataCellIndex (here 11), which leaves twelve
        ' elements.
        ReDim Preserve DataEntryFieldDefArray(DataCellIndex)
        Call LayOutControls(Panel2, FieldTypeCode, DataEntryFieldDefArray)
#End Region
        Me.FinishToolStripButton.Enabled = True ' always ok to bail out and save
        Me.CancelToolStripButton.Enabled = True ' always ok to cancel without saving
        Me.BackToolStripButton.Enabled = False
        Me.MoreToolStripButton.Enabled = False
        Me.ToolStrip1.Enabled = True
        ' NextStep is set before returning, so the next call, made after a toolbar button, handles
        ' page 1's input even when Finish is pressed.
        NextStep = DataEntryStep.PROCESSRESPONSE1 ' in case user hits finish button

        DataEntryForIra = DataEntryAction.WAITFORBUTTON
        Exit Function

      Case DataEntryStep.PROCESSRESPONSE1
        Select Case DataEntryActionCode

          Case DataEntryAction.CancelButton
            DataEntryForIra = DataEntryAction.CANCELLED
            Exit Function

          ' More and Finish fall through to validation and saving. Back is disabled on this page,
          ' and any other code leaves the step without changes.
          Case DataEntryAction.MoreButton, DataEntryAction.FinishButton

          Case Else
            Exit Function
        End Select
        ' A False result keeps the user on page 1, and nothing has been copied into myObject yet.
        If TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
          ' field with error will have focus
          NextStep = DataEntryStep.PROCESSRESPONSE1 ' in case user hits finish button
          DataEntryForIra = DataEntryAction.WAITFORBUTTON
          Exit Function
        End If

#Region "get data"
        ' Values are read back by the positions used at layout: 0 title, 1 owner, 2 starting
        ' value, 3 cost basis, 6–9 plan flags, 11 description. The three increments in a row skip
        ' spacer 4 and the traditional option at 5. The double increment skips spacer 10.
        DataCellIndex = 0
        myObject.Title = DataEntryFieldDefArray(DataCellIndex).FieldAsString
        DataCellIndex += 1
        myObject.Owner = DataEntryFieldDefArray(DataCellIndex).FieldAsString
        DataCellIndex += 1
        myObject.StartingValue = DataEntryFieldDefArray(DataCellIndex).FieldAsCurrency
        DataCellIndex += 1
        myObject.CostBasis = DataEntryFieldDefArray(DataCellIndex).FieldAsCurrency
        ' Each save resets the adjusted cost basis to the entered cost basis.
        myObject.AdjustedCostBasis = myObject.CostBasis
        DataCellIndex += 1
        DataCellIndex += 1
        DataCellIndex += 1
        myObject.RothIRA = DataEntryFieldDefArray(DataCellIndex).FieldAsBoolean
        DataCellIndex += 1
        myObject.Normal401kPlan = DataEntryFieldDefArray(DataCellIndex).FieldAsBoolean
        DataCellIndex += 1
        myObject.Roth401kPlan = DataEntryFieldDefArray(DataCellIndex).FieldAsBoolean
        DataCellIndex += 1
        myObject.Normal457Plan = DataEntryFieldDefArray(DataCellIndex).FieldAsBoolean
        DataCellIndex += 1
        DataCellIndex += 1
        myObject.Description = DataEntryFieldDefArray(DataCellIndex).FieldAsString
        ' Only traditional IRA and 401(k) accounts may carry a cost basis. For example, a Roth IRA
        ' with a basis of 5,000 shows the message and stays on the page. The fields above have
        ' already been copied into myObject at this point, even though the page stays open.
        If myObject.CostBasis > Decimal.Zero Then ' only these have cost basis
          If myObject.RothIRA = True OrElse myObject.Roth401kPlan = True _
              OrElse myObject.Normal457Plan = True _
          Then ' nope, sorry
            Call ShowMsgBox("You have mistakenly specified a cost basis for a Roth account or a 457 account.", vbExclamation, "Forecaster", MessageBoxButtons.OK)
            NextStep = DataEntryStep.PROCESSRESPONSE1 ' in case user hits finish button
            DataEntryForIra = DataEntryAction.WAITFORBUTTON
            Exit Function

          End If
        End If
        ' A basis above the starting value, such as 12,000 against 10,000, needs confirmation. Yes
        ' continues saving, and No returns to the page.
        If myObject.CostBasis > Decimal.Zero AndAlso myObject.CostBasis > myObject.StartingValue Then
          If ShowMsgBox("You have specified a cost basis greater than the starting value." & vbNewLine _
              & "Is this correct?",
            vbExclamation, "Forecaster", MessageBoxButtons.YesNo) = vbNo Then
            NextStep = DataEntryStep.PROCESSRESPONSE1 ' in case user hits finish button
            DataEntryForIra = DataEntryAction.WAITFORBUTTON
            Exit Function
          End If
        End If

        ' Roth accounts always get 0 tax rates. Other accounts take back the user's rates from the
        ' UserSpecified copies. As a result, switching an account from Roth back to traditional
        ' restores the earlier rates, or -1 if none were ever entered.
        If myObject.RothIRA = True OrElse myObject.Roth401kPlan = True Then
          myObject.SpecificFedTaxRateForThisAccount = 0 ' never tax for these, even though user may have specified some value earlier when button was clicked
          myObject.SpecificStateTaxRateForThisAccount = 0
        Else ' usual IRA
          myObject.SpecificFedTaxRateForThisAccount = myObject.UserSpecifiedFedTaxRate
          myObject.SpecificStateTaxRateForThisAccount = myObject.UserSpecifiedStateTaxRate
        End If
#End Region ' get data

        ' More moves to page 3 by returning RECURSIVE, so the caller runs the SETUPPAGE3 step
        ' immediately. Finish ends the wizard with page 1's data saved.
        Select Case DataEntryActionCode
          Case DataEntryAction.MoreButton
            NextStep = DataEntryStep.SETUPPAGE3
            DataEntryForIra = DataEntryAction.RECURSIVE
            Exit Function
          Case DataEntryAction.FinishButton
            DataEntryForIra = DataEntryAction.FINISHED
            Exit Function
        End Select

      Case DataEntryStep.SETUPPAGE3
        DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpIras3
#Region "set controls"
        Call RemoveDataEntryControls(Panel1)

        FieldTypeCode = 20

        ' The account title entered on page 1 is quoted inside the prompt, using doubled quote
        ' characters.
        PromptString = "Enter more information about your account """ & myObject.Title & """."

        PromptString = PromptString & vbNewLine & vbNewLine
        PromptString = PromptString _
          & "You will be asked to estimate the yearly earnings percentage rate for all your investment accounts. This is the plan's global earnings rate " _
          & "that will be applied to each account, unless you indicate differently."

        PromptString = PromptString & vbNewLine & vbNewLine
        PromptString = PromptString _
          & "If the earnings rate in this retirement plan account is different than the global earnings rate, indicate this specific rate below."
        PromptString = PromptString _
          & " If the standard deviation of this earnings rate is different than the global value, indicate this specific value below."

        PromptString = PromptString & vbNewLine & vbNewLine
        PromptString = PromptString _
          & "You also will be asked to estimate the effective income tax rate for all your investment accounts. This is the plan's global tax rate " _
          & "that will be applied to each account, unless you indicate differently."
        PromptString = PromptString & vbNewLine & vbNewLine
        PromptString = PromptString _
          & "If the tax rate for distributions from this IRA account is different than the global tax rate, indicate this specific rate below."
        PromptString = PromptString & vbNewLine

        LabelPrompt = CreateLabel(Panel1, PromptString, FieldTypeCode, 5 + 5 + 20, Panel1.Width - 60, ContentAlignment.TopLeft)

        Panel2 = CreatePanel2(Panel1, LabelPrompt)

        FieldTypeCode = 7

        ReDim DataEntryFieldDefArray(50)
        DataCellIndex = 0
        DataEntryFieldDefArray(DataCellIndex).FieldHasFocus = True
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "Specific Earnings Percentage Rate:"
        ' The -1 value set for new objects appears as an empty cell. Any other value is shown
        ' formatted as a percent.
        If myObject.SpecificROIForThisAccount = -1 Then
          DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = ""
        Else
          DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = FormatPercent(myObject.SpecificROIForThisAccount)
        End If
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPEPERCENT
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
          = FIELDPERCENT

        DataCellIndex += 1 ' move to next data cell in entry form
        DataEntryFieldDefArray(DataCellIndex).FieldLabel = "Specific Earnings Standard Deviation:"
        ' The deviation is shown only when both it and the earnings rate are specified. If the
        ' earnings rate is -1, the cell opens empty even when a deviation is stored.
        If myObject.SpecificROIForThisAccount = -1 Or myObject.SpecificSDForThisAccountROI = -1 Then
          ' if no initial value, show empty cell in entry form
          DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = ""
        Else
          DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = FormatPercent(myObject.SpecificSDForThisAccountROI)
        End If
        DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPEPERCENT
        DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
          = FIELDPERCENT

        ' only if type is not roth IRA, since no taxes for roth
        If myObject.RothIRA = True OrElse myObject.Roth401kPlan = True Then
          myObject.SpecificFedTaxRateForThisAccount = 0 ' never tax for these, even though user may have specified some value earlier when button was clicked
          myObject.SpecificStateTaxRateForThisAccount = 0
        Else ' usual IRA
          DataCellIndex += 1
          DataEntryFieldDefArray(DataCellIndex).FieldLabel = "Specific Federal Income Tax Rate:"
          If myObject.SpecificFedTaxRateForThisAccount = -1 Then
            DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = ""
          Else
            DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = FormatPercent(myObject.SpecificFedTaxRateForThisAccount)
          End If
          DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPEPERCENT
          DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
            = FIELDPERCENT

          DataCellIndex += 1
          DataEntryFieldDefArray(DataCellIndex).FieldLabel = "Specific State Income Tax Rate:"
          If myObject.SpecificStateTaxRateForThisAccount = -1 Then
            DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = ""
          Else
            DataEntryFieldDefArray(DataCellIndex).FieldInitialValue = FormatPercent(myObject.SpecificStateTaxRateForThisAccount)
          End If
          DataEntryFieldDefArray(DataCellIndex).FieldType = FIELDTYPEPERCENT
          DataEntryFieldDefArray(DataCellIndex).FieldEditTest _
            = FIELDPERCENT
        End If

        ReDim Preserve DataEntryFieldDefArray(DataCellIndex)
        Call LayOutControls(Panel2, FieldTypeCode, DataEntryFieldDefArray)

#End Region ' controls
        Me.FinishToolStripButton.Enabled = True ' always ok to finish up from here
        Me.CancelToolStripButton.Enabled = True ' always ok to cancel without saving
        ' Back is enabled only on this page. It returns to page 1 without saving what was typed
        ' here.
        Me.BackToolStripButton.Enabled = True
        Me.MoreToolStripButton.Enabled = False
        Me.ToolStrip1.Enabled = True
        NextStep = DataEntryStep.PROCESSRESPONSE3

        DataEntryForIra = DataEntryAction.WAITFORBUTTON
        Exit Function

      Case DataEntryStep.PROCESSRESPONSE3
        Select Case DataEntryActionCode

          Case DataEntryAction.CancelButton
            DataEntryForIra = DataEntryAction.CANCELLED
            Exit Function

          ' Returning RECURSIVE with NextStep set to SETUPPAGE1 makes the caller rebuild page 1
          ' from myObject. Page 1's data was already saved when More was pressed.
          Case DataEntryAction.BackButton
            ' ignore input on this page
            NextStep = DataEntryStep.SETUPPAGE1
            DataEntryForIra = DataEntryAction.RECURSIVE
            Exit Function

          Case DataEntryAction.FinishButton, DataEntryAction.MoreButton

          Case Else
            Exit Function
        End Select

        ' As on page 1, a validation failure leaves myObject unchanged for this page and waits for
        ' another button.
        If TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
          ' field with error will have focus
          NextStep = DataEntryStep.PROCESSRESPONSE3 ' in case user hits finish button
          DataEntryForIra = DataEntryAction.WAITFORBUTTON
          Exit Function
        End If

        ' A negative earnings value together with a non-negative deviation is rejected. For
        ' example, an earnings value of -1 with a deviation of 0.02 shows the message. Both values
        ' are converted to Decimal before comparing, and And evaluates both sides.
        If CDec(DataEntryFieldDefArray(0).FieldAsSingle) < 0 _
          And CDec(DataEntryFieldDefArray(1).FieldAsSingle) >= 0 _
        Then
          Call ShowMsgBox("You mistakenly have specified a standard deviation without a corresponding specific earnings rate.", vbExclamation, "Forecaster", MessageBoxButtons.OK)
          NextStep = DataEntryStep.PROCESSRESPONSE3 ' in case user hits finish button
          DataEntryForIra = DataEntryAction.WAITFORBUTTON
          Exit Function
        End If

#Region "get data"
        DataCellIndex = 0
        ' Values are stored exactly as read, so the -1 "not specified" convention depends on what
        ' the field holds when its cell is left empty.
        myObject.SpecificROIForThisAccount = DataEntryFieldDefArray(DataCellIndex).FieldAsSingle
        DataCellIndex += 1
        myObject.SpecificSDForThisAccountROI = DataEntryFieldDefArray(DataCellIndex).FieldAsSingle

        ' The tax cells exist only for non-Roth accounts, so the indices read here must follow the
        ' same Roth test used at layout.
        If myObject.RothIRA = True OrElse myObject.Roth401kPlan = True Then
          ' don't have these cells on panel
        Else ' normal IRA
          DataCellIndex += 1
          myObject.SpecificFedTaxRateForThisAccount = DataEntryFieldDefArray(DataCellIndex).FieldAsSingle
          myObject.UserSpecifiedFedTaxRate = myObject.SpecificFedTaxRateForThisAccount
          DataCellIndex += 1
          myObject.SpecificStateTaxRateForThisAccount = DataEntryFieldDefArray(DataCellIndex).FieldAsSingle
          myObject.UserSpecifiedStateTaxRate = myObject.SpecificStateTaxRateForThisAccount
        End If
#End Region

        ' Page 3 is the last page, so both More and Finish end the wizard with FINISHED.
        Select Case DataEntryActionCode
          Case DataEntryAction.MoreButton, DataEntryAction.FinishButton
            DataEntryForIra = DataEntryAction.FINISHED
            Exit Function
        End Select

    End Select
#End Region

  End Function

End Class
