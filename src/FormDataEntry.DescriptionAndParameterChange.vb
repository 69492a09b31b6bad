Partial Friend Class FormDataEntry
	Inherits System.Windows.Forms.Form
	
	' Common data entry variables.
	
	' Variables to display and return the dialog results.
	
	' Variable to specify an indiviual data entry fields.

	''' <summary>
	''' Drives the plan description page as a two-step state machine. SETUPPAGE1 builds the page and
	''' waits; PROCESSRESPONSE1 handles the button that was clicked. NextStep holds which step runs
	''' on the next call.
	''' </summary>
	Private Function DataEntryForDescription() As DataEntryAction
		Dim PromptType As String
		Dim LeftColumnWidth As Integer
		Dim FieldNumber As Integer

		Select Case NextStep
			Case DataEntryStep.SETUPPAGE1
				' Set the help text.
				DataEntryRichTextBox.Rtf = My.Resources.HelpSummary1
				' Set the title bar message on this form.
				Me.Text = "Forecaster Data Entry - Plan Description"
				' Remove controls if re-using this form.
				RemoveDataEntryControls(Panel1)
				' Set the label prompt.
				LeftColumnWidth = 20
				PromptType = "Enter a description of this Forecaster plan."
				LabelPrompt = CreateLabel(Panel1, PromptType, LeftColumnWidth, 30, Panel1.Width - 60, System.Drawing.ContentAlignment.TopLeft)
				' Set up the panel that contains the data entry fields.
				Panel2 = CreatePanel2(Panel1, LabelPrompt)
				LeftColumnWidth = 7
				
				' Initialize the data entry field definitions.
				ReDim DataEntryFieldDefArray(50)
				' The array has room for 51 definitions (indices 0 to 50). Before layout it is cut
				' down to FieldNumber + 1 entries so LayoutControls sees only the fields defined
				' here. Defining more than 51 fields would overflow the array before the trim.
				FieldNumber = 0
				' Index 0 is a hidden integer field that has no label and no edit test. The save
				' code skips it and reads the title from index 1, so the two must keep this order.
				DataEntryFieldDefArray(FieldNumber).FieldAsInteger = 2
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPESPACER
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDNONE
				
				' Configure the text box for plan description.
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldHasFocus = True
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Plan's Descriptive Text:"
				' The title is loaded from item 1 of ParametersCollection and written back to the
				' same item when saved.
				DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ParametersCollection.Item(1).Title
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEPLANDESCRIPTION
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDTEXT + FIELDREQUIRED
				
				' Clean up to save the array
				ReDim Preserve DataEntryFieldDefArray(FieldNumber)
				' Call the subroutine to lay out the optional controls.
				LayoutControls(Panel2, LeftColumnWidth, DataEntryFieldDefArray)
				
				' Set the button and other control properties to match this data entry step.
				Me.FinishToolStripButton.Enabled = True
				Me.CancelToolStripButton.Enabled = True
				Me.BackToolStripButton.Enabled = False
				Me.MoreToolStripButton.Enabled = False
				Me.ToolStrip1.Enabled = True
				' Request handle button clicks (and enter key clicks).
				NextStep = DataEntryStep.PROCESSRESPONSE1
				' DataEntryActionCode is read only after a button is clicked and this function is
				' called again in PROCESSRESPONSE1.
				DataEntryForDescription = DataEntryAction.WAITFORBUTTON
				
			Case DataEntryStep.PROCESSRESPONSE1
				' The user clicked a button.
				Select Case DataEntryActionCode
					' Button codes used in this form: 2 is Cancel, 3 is Back, 4 is More and 5 is
					' Finish.
					Case 2
						' Cancel clicked, exit without changes.
						' Return Dialog Editing Result:
						DataEntryForDescription = DataEntryAction.CANCELLED
						
					' Both More and Finish validate and save. They differ only in the step that
					' follows.
					Case 4, 5
						' Check that all the data entered passes edit tests.
						If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
							' Error condition. Stay on this page.
							NextStep = DataEntryStep.PROCESSRESPONSE1
							DataEntryForDescription = DataEntryAction.WAITFORBUTTON
							' Leaving here skips the save below, so data that fails the edit tests
							' never reaches ParametersCollection.
							Exit Function
						End If
						' Initialize field counter.
						FieldNumber = 0
						' Save the new values
						FieldNumber = FieldNumber + 1
						' Index 1 must match the position of the text box defined in SETUPPAGE1.
						ParametersCollection.Item(1).Title = DataEntryFieldDefArray(FieldNumber).FieldAsString
						
						Select Case DataEntryActionCode
							' Sets the next step to SETUPPAGE2 and returns RECURSIVE so the caller
							' runs the next step.
							Case 4
								' Call the recursive method to step to next item.
								NextStep = DataEntryStep.SETUPPAGE2
								DataEntryForDescription = DataEntryAction.RECURSIVE
							Case 5
								' Disconnect out of data entry, process any changes.
								DataEntryForDescription = DataEntryAction.FINISHED
						End Select

				End Select
		End Select

	End Function
	
	''' <summary>
	''' Drives the parameter change pages. Page 1 holds the year, earnings rate, tax rates,
	''' description and the disabled flag. Page 2 holds the global parameters and can only be
	''' reached through More, which is enabled only when the grandparent is "params".
	''' </summary>
	Private Function DataEntryForParameterChange() As DataEntryAction
		Dim PromptType As String
		Dim LeftColumnWidth As Integer
		Dim FieldNumber As Integer
		' The two flags are recomputed on every call. Setup and save each count field indices from
		' them, so both must see the same values or the save reads the wrong fields.
		Dim AnAccountFlag As Boolean = False
		Dim AGASAccountFlag As Boolean = False
		Dim ActualPlanTitle As String
		
		' Check if object is an account or annuity.
		Select Case myObject.Parent.Parent.ObjectType
			' For these grandparent types the instruction applies to one asset, and the prompt
			' names that asset.
			Case "annuity", "account", "insurance", "ira",
				 "pension"
				AnAccountFlag = True
		End Select
		' If this is a parameter instruction, we are associating with assets as well.
		If myObject.Parent.Parent.ObjectType = "params" Or AnAccountFlag = True Then
			' The earnings rate and capital gains fields appear only for "params" and the account
			' types above. Every other parent gets neither field, and both values are forced to
			' -1.
			AGASAccountFlag = True
		End If

		Select Case NextStep
			Case DataEntryStep.SETUPPAGE1
				' Set the help text.
				DataEntryRichTextBox.Rtf = My.Resources.HelpParameterChanges01
				' Set the title bar message on this form.
				Me.Text = "Forecaster Data Entry - ParameterChange Data"
				
				' A negative effective year marks an instruction that has not been filled in yet.
				If myObject.ParmChangeEffectiveYear < 0 Then
					' This is an empty instruction, set the flag.
					InitialEmptyForm = True
				Else
					' This is an edit / update instruction.
					InitialEmptyForm = False
				End If
				
				' Remove controls if re-using this form.
				RemoveDataEntryControls(Panel1)
				
				' Make the form bigger to fit more information.
				Me.Height = CInt(640 * ScalePercentageVertical)
				Panel1.Height += 170
				
				' Set the help message text.
				LeftColumnWidth = 20
				' The grandparent's title is used both as the asset name in the account prompt and
				' as the plan name in the final sentence.
				ActualPlanTitle = myObject.Parent.Parent.Title
				PromptType = "A parameter change instruction allows you to specify a new value for certain parameters used"
				PromptType &= " in the calculation of your plan. This lets you vary parameters such as income tax in specific"
				PromptType &= " years to match your estimates for the future."
				PromptType &= " These changes are active from the specified date onward, unless"
				PromptType &= " overridden by a subsequent instruction."
				If AnAccountFlag Then
					PromptType &= vbCrLf & vbCrLf
					PromptType &= "The parameters entered on this page are"
					PromptType &= " only applied to the asset: " & ActualPlanTitle & "."
				Else
					PromptType &= vbCrLf & vbCrLf
					PromptType &= "The parameters entered on this page are"
					PromptType &= " applied GLOBALLY to ALL assets."
				End If
				PromptType &= vbCrLf & vbCrLf
				PromptType &= "Enter data for the parameter changes for """ & ActualPlanTitle & """ plan."
				PromptType &= " All the parameter changes are optional. Enter data only for the parameters you desire to change."
				LabelPrompt = CreateLabel(Panel1, PromptType, LeftColumnWidth, 30, Panel1.Width - 60, System.Drawing.ContentAlignment.TopLeft)
				' Set up the panel that contains the data entry fields.
				Panel2 = CreatePanel2(Panel1, LabelPrompt)
				LeftColumnWidth = 7
				
				' Initialize the data entry field definitions.
				ReDim DataEntryFieldDefArray(50)
				' Page 1 field order: year; earnings rate (only if AGASAccountFlag); federal rate;
				' state rate; capital gains rate (only if AGASAccountFlag); hidden integer;
				' description; disabled checkbox. The save code in PROCESSRESPONSE1 walks this
				' same order under the same conditions.
				FieldNumber = 0
				
				'***********************************************************************************************************************************
				'***** Configure the text box for the effective year of the parameter change.
				'***********************************************************************************************************************************
				DataEntryFieldDefArray(FieldNumber).FieldHasFocus = True
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Start Year For Parameter Change:"
				' Only a positive year is shown. Zero and negative values leave the box blank.
				If myObject.ParmChangeEffectiveYear > 0 Then
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = CStr(myObject.ParmChangeEffectiveYear)
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPENUMBER
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPARMCHANGESTARTYEAR

				'***********************************************************************************************************************************
				'***** Configure the optional text box for rate of return on earnings from principal for every account.
				'***********************************************************************************************************************************
				If AGASAccountFlag Then
					FieldNumber = FieldNumber + 1
					If AnAccountFlag Then
						DataEntryFieldDefArray(FieldNumber).FieldLabel = "Earnings Rate For This Account:"
					Else
						DataEntryFieldDefArray(FieldNumber).FieldLabel = "Earnings Rate For All Accounts:"
					End If
					' A negative rate means "not set" and shows a blank box. Zero counts as a real
					' rate and is shown as a percentage.
					If myObject.ParmChangeEarningsRate >= 0 Then
						DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatPercent(myObject.ParmChangeEarningsRate)
					Else
						DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
					End If
					DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEPERCENT
					DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPERCENT
				Else
					' The effective date is used on financial items, but just setting to "off" here in case of coding error.
					' the "not used" value for not involved financial items.
					myObject.ParmChangeEarningsRate = -1
				End If

				'***********************************************************************************************************************************
				'***** Configure the text box for effective federal tax rate.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Effective Federal Tax Rate:"
				If myObject.ParmChangeFederalIncomeTax >= 0 Then
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatPercent(myObject.ParmChangeFederalIncomeTax)
				Else
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEPERCENT
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPERCENT
				
				'***********************************************************************************************************************************
				'***** Configure the text box for effective State tax rate.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Effective State Tax Rate:"
				If myObject.ParmChangeStateIncomeTax >= 0 Then
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatPercent(myObject.ParmChangeStateIncomeTax)
				Else
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEPERCENT
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPERCENT
								
				'***********************************************************************************************************************************
				'***** Configure the optional text box for annual investment gains tax.
				'***********************************************************************************************************************************
				If AGASAccountFlag Then
					FieldNumber = FieldNumber + 1
					DataEntryFieldDefArray(FieldNumber).FieldLabel = "Capital Gains Tax Rate:"
					If myObject.ParmChangeCapitalGainsTax >= 0 Then
						DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatPercent(myObject.ParmChangeCapitalGainsTax)
					Else
						DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
					End If
					DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEPERCENT
					DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPERCENT
				Else
					myObject.ParmChangeCapitalGainsTax = -1
				End If

				'***********************************************************************************************************************************
				'***** Configure the hidden integer data field that forces a parameter instruction to run (when enabled).
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				' This hidden field sits between the rates and the description. The save code
				' steps over it with an extra increment, so removing it would shift every later
				' index.
				DataEntryFieldDefArray(FieldNumber).FieldAsInteger = 1
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPESPACER
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDNONE
				
				'***********************************************************************************************************************************
				'***** Set up the physical label and textbox on the form for the description input.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Description:"
				DataEntryFieldDefArray(FieldNumber).FieldInitialValue = myObject.Description
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEDESCRIPTION
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDTEXT

				'***********************************************************************************************************************************
				'***** Set up the checkbox to disable this instruction.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Instruction Disabled:"
				' CStr of a Boolean gives "True" or "False", which becomes the checkbox's initial
				' state.
				DataEntryFieldDefArray(FieldNumber).FieldInitialValue = CStr(myObject.IgnoreNow)
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPECHECK
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDCHECK
				' After all the fields are defined, We know the sizes of the labels and input fields on Panel2.
				ReDim Preserve DataEntryFieldDefArray(FieldNumber)
				
				' Call the subroutine to lay out the optional controls.
				LayoutControls(Panel2, LeftColumnWidth, DataEntryFieldDefArray)
				
				' Set the button and other control properties to match this data entry step.
				Me.FinishToolStripButton.Enabled = True
				Me.CancelToolStripButton.Enabled = True
				Me.BackToolStripButton.Enabled = False
				' Only "params" instructions can open page 2. For any other parent, the page-2
				' parameters are set to -1 so they are stored as "not set".
				If myObject.Parent.Parent.ObjectType = "params" Then
					Me.MoreToolStripButton.Enabled = True
				Else
					' Not an individual parameter change, don't want more info.
					Me.MoreToolStripButton.Enabled = False
					' Record the "not set here" values to prevent objects changes when writing the XML file.
					myObject.ParmChangeInflationRate = -1
					myObject.ParmChangeLivingExpenseChangeDelta = -1
					myObject.ParmChangeLivingExpenseChangeFactor = -1
					' This runs after the capital gains field has already taken its initial value.
					' Account instructions therefore still show the stored rate, and the entered
					' rate is written back on save. Moving this reset above the field setup would
					' blank that box.
					myObject.ParmChangeCapitalGainsTax = -1
					myObject.ParmChangeIndividualYearlyGiftTaxExclusion = -1
					myObject.ParmChangeUnifiedCreditTaxExemption = -1
					myObject.ParmChangeYearlyGiftExclusionIndexRate = -1
					myObject.ParmChangeUnifiedCreditExemptionIndexRate = -1
					myObject.ParmChangeExcessEstateTaxRate = -1
					myObject.ParmChangeExcessGiftTaxRate = -1
				End If
				Me.ToolStrip1.Enabled = True
				' Request handle button clicks (and enter key clicks).
				NextStep = DataEntryStep.PROCESSRESPONSE1
				DataEntryForParameterChange = DataEntryAction.WAITFORBUTTON
				
			Case DataEntryStep.PROCESSRESPONSE1
				' The user clicked a button.
				Select Case DataEntryActionCode
					Case 2
						' Cancel clicked, exit without changes.
						' Return Dialog Editing Result:
						DataEntryForParameterChange = DataEntryAction.CANCELLED
						
					' Indices are rebuilt in the same order and under the same flag conditions as
					' in SETUPPAGE1.
					Case 4, 5
						' Check that all the data entered passes edit tests.
						If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
							' Error condition. Stay on this page.
							NextStep = DataEntryStep.PROCESSRESPONSE1
							DataEntryForParameterChange = DataEntryAction.WAITFORBUTTON
							Exit Function
						End If

						' Initialize field counter.
						FieldNumber = 0
						' Save the new values if any were entered.
						' Year of the parameter change.
						myObject.ParmChangeEffectiveYear = DataEntryFieldDefArray(FieldNumber).FieldAsInteger
						' Without the earnings field, the federal rate sits at index 1 instead of
						' 2, so this check must match the one used during setup.
						If AGASAccountFlag = True Then
							FieldNumber = FieldNumber + 1
							' Array 2 Earnings rate for this account.
							myObject.ParmChangeEarningsRate = CDec(DataEntryFieldDefArray(FieldNumber).FieldAsSingle)
						End If
						FieldNumber = FieldNumber + 1
						' Array 4 Federal tax rate used.
						myObject.ParmChangeFederalIncomeTax = CDec(DataEntryFieldDefArray(FieldNumber).FieldAsSingle)
						FieldNumber = FieldNumber + 1
						' Array 5 State tax rate used.
						myObject.ParmChangeStateIncomeTax = CDec(DataEntryFieldDefArray(FieldNumber).FieldAsSingle)
						If AGASAccountFlag = True Then
							FieldNumber = FieldNumber + 1
							' Array 6 Annual Taxable Capital gains earnings tax rate.
							myObject.ParmChangeCapitalGainsTax = CDec(DataEntryFieldDefArray(FieldNumber).FieldAsSingle)
						End If
						' Array 8 (skipped and not requested of the uesr) = hidden force calculate field.
						FieldNumber = FieldNumber + 1
						' The first increment lands on the hidden integer field; this second one
						' reaches the description.
						FieldNumber = FieldNumber + 1
						' Array 10 User's description of the change.
						myObject.Description = DataEntryFieldDefArray(FieldNumber).FieldAsString
						FieldNumber = FieldNumber + 1
						' Array 11 Instruction Disabled
						myObject.IgnoreNow = DataEntryFieldDefArray(FieldNumber).FieldAsBoolean
						
						Select Case DataEntryActionCode
							' More does not run ParameterChangeDataError. That check runs only
							' when Finish is clicked.
							Case 4
								' Call the recursive method to step to next item.
								NextStep = DataEntryStep.SETUPPAGE2
								DataEntryForParameterChange = DataEntryAction.RECURSIVE
								
							' Finish also runs ParameterChangeDataError over the whole object
							' before returning FINISHED. If it fails, the page stays open in
							' PROCESSRESPONSE1. The values already copied to myObject above stay
							' in place.
							Case 5
								' Disconnect out of data entry, process any changes.
								' Check the data entered to prevent an inconsistant saved status.
								If ParameterChangeDataError(myObject, False) Then
									' Print a generic data error message in a message box.
									NextStep = DataEntryStep.PROCESSRESPONSE1
									DataEntryForParameterChange = DataEntryAction.WAITFORBUTTON
								Else
									DataEntryForParameterChange = DataEntryAction.FINISHED
								End If
						End Select

				End Select

			' Page 2 reuses the form and panel sizes set by page 1. Only the controls inside
			' Panel1 are rebuilt.
			Case DataEntryStep.SETUPPAGE2
				' Add additional data entry fields.
				' Remove controls if re-using this form.
				RemoveDataEntryControls(Panel1)
				
				' Set the help message text.
				LeftColumnWidth = 20
				PromptType = ""
				PromptType &= "The parameters entered on this page are"
				PromptType &= " GLOBALLY used during the calculation of the plan results."
				PromptType &= vbCrLf & vbCrLf
				PromptType &= " All the parameter changes are optional. Enter data only for the parameters you desire to change."
				PromptType &= vbCrLf & vbCrLf
				LabelPrompt = CreateLabel(Panel1, PromptType, LeftColumnWidth, 30, Panel1.Width - 60, System.Drawing.ContentAlignment.TopLeft)

				' Set up the panel that contains the data entry fields.
				Panel2 = CreatePanel2(Panel1, LabelPrompt)
				LeftColumnWidth = 7
				
				' Initialize the data entry field definitions.
				ReDim DataEntryFieldDefArray(50)
				' Page 2 field order: 0 inflation, 1 hidden, 2 expense delta, 3 expense factor, 4
				' hidden, 5 gift exclusion, 6 gift index rate, 7 unified exemption, 8 unified
				' index rate, 9 hidden, 10 estate rate, 11 gift rate. PROCESSRESPONSE2 reads the
				' same indices.
				FieldNumber = 0

				'***********************************************************************************************************************************
				'***** Configure the optional text box for annual inflation.
				'***********************************************************************************************************************************
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Cost Of Living Adjustment Percentage:" & vbCrLf &
																 "     (Inflation Rate)"
				If myObject.ParmChangeInflationRate >= 0 Then
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatPercent(myObject.ParmChangeInflationRate)
				Else
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEPERCENT
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPERCENT
				
				'***********************************************************************************************************************************
				'***** Configure the hidden integer data field that forces a calculation during edit checks.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldAsInteger = 1
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPESPACER
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDNONE

				'***********************************************************************************************************************************
				'***** Configure the optional text box for living expense change.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Change Living Expenses By This Amount:" & vbCrLf &
																 "(Use A Change Value, Like +/- 10,000)"
				' -1 marks an unset delta. A positive delta gets a leading "+", so 10000 shows as
				' "+10,000". A delta below -1 is shown as is. A delta of 0 sets no initial value,
				' so it appears blank just like an unset one.
				If myObject.ParmChangeLivingExpenseChangeDelta <> -1 Then
					If myObject.ParmChangeLivingExpenseChangeDelta > 0 Then
						DataEntryFieldDefArray(FieldNumber).FieldInitialValue = "+" & FormatDollars(
								myObject.ParmChangeLivingExpenseChangeDelta, "###,###,###,##0")
					ElseIf myObject.ParmChangeLivingExpenseChangeDelta < -1 Then
						DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatDollars(
								myObject.ParmChangeLivingExpenseChangeDelta, "###,###,###,##0")
					End If
				Else
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPENUMBER
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDMONEYPLUSMINUS


				'***********************************************************************************************************************************
				'***** Configure the optional text box for living expense change.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Change Living Expenses By This Factor:" & vbCrLf &
																 "(Use A Percentage, Like -10% Or +5%)"
				' The factor is stored as a multiplier, and a negative value means "not set". A
				' factor of 1.05 is shown as the percentage of 0.05. A factor of 0.90 is shown as
				' "-" followed by the percentage of 0.10.
				If myObject.ParmChangeLivingExpenseChangeFactor >= 0 Then
					If myObject.ParmChangeLivingExpenseChangeFactor >= 1 Then
						DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatPercent(
								myObject.ParmChangeLivingExpenseChangeFactor - 1)
					Else
						DataEntryFieldDefArray(FieldNumber).FieldInitialValue = "-" & FormatPercent(
								1 - myObject.ParmChangeLivingExpenseChangeFactor)
					End If
				Else
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEPERCENT
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPERCENTPLUSMINUS

				'***********************************************************************************************************************************
				'***** Configure the hidden integer data field that reminds the program to update the year tipping point.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldAsInteger = 1
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPESPACER
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDNONE

				'***********************************************************************************************************************************
				'***** Configure the optional text box for individual yearly gift tax exclusion.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Individual Yearly Gift Tax Exclusion:"
				If myObject.ParmChangeIndividualYearlyGiftTaxExclusion >= 0 Then
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatDollars(
							myObject.ParmChangeIndividualYearlyGiftTaxExclusion, "###,###,###,##0")
				Else
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPENUMBER
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPARMCHANGEMONEY

				'***********************************************************************************************************************************
				'***** Configure the optional text box for inflation index rate of yearly gift exclusion.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "If Yearly Gift Exclusion Is Indexed, Enter Annual Rate:"
				' From here on, index rates, the unified exemption and the estate and gift rates
				' are shown only when above 0. A stored 0 therefore appears blank, the same as -1.
				If myObject.ParmChangeYearlyGiftExclusionIndexRate > 0 Then
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatPercent(
							myObject.ParmChangeYearlyGiftExclusionIndexRate)
				Else
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEPERCENT
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPERCENT

				'***********************************************************************************************************************************
				'***** Configure the optional text box for unified estate and lifetime gift tax exemption.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				' In a Windows Forms label, "&&" displays a single ampersand instead of marking a
				' mnemonic.
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Unified Estate && Lifetime Gift Tax Exemption:"
				If myObject.ParmChangeUnifiedCreditTaxExemption > 0 Then
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatDollars(
							myObject.ParmChangeUnifiedCreditTaxExemption, "###,###,###,##0")
				Else
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPENUMBER
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPARMCHANGEMONEY

				'***********************************************************************************************************************************
				'***** Configure the optional text box for inflation index rate of unified exemption.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "If Unified Exemption Is Indexed, Enter Annual Rate:"
				If myObject.ParmChangeUnifiedCreditExemptionIndexRate > 0 Then
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatPercent(
							myObject.ParmChangeUnifiedCreditExemptionIndexRate)
				Else
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEPERCENT
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPERCENT

				'***********************************************************************************************************************************
				'***** Configure the hidden integer data field that reminds the program to update the year tipping point.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldAsInteger = 1
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPESPACER
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDNONE

				'***********************************************************************************************************************************
				'***** Configure the optional text box for excess estate tax rate.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Excess Estate Tax Rate:"
				If myObject.ParmChangeExcessEstateTaxRate > 0 Then
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue =
																	 FormatPercent(myObject.ParmChangeExcessEstateTaxRate)
				Else
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEPERCENT
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPERCENT

				'***********************************************************************************************************************************
				'***** Configure the optional text box for excess gift tax rate.
				'***********************************************************************************************************************************
				FieldNumber = FieldNumber + 1
				DataEntryFieldDefArray(FieldNumber).FieldLabel = "Excess Gift Tax Rate:"
				If myObject.ParmChangeExcessGiftTaxRate > 0 Then
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = FormatPercent(myObject.ParmChangeExcessGiftTaxRate)
				Else
					DataEntryFieldDefArray(FieldNumber).FieldInitialValue = ""
				End If
				DataEntryFieldDefArray(FieldNumber).FieldType = FIELDTYPEPERCENT
				DataEntryFieldDefArray(FieldNumber).FieldEditTest = FIELDPERCENT
				
				' After all the fields are defined, We know the sizes of the labels and input fields on Panel2.
				ReDim Preserve DataEntryFieldDefArray(FieldNumber)
				' Call the subroutine to lay out the optional controls.
				LayoutControls(Panel2, LeftColumnWidth, DataEntryFieldDefArray)
				
				' Set the button and other control properties to match this data entry step.
				Me.FinishToolStripButton.Enabled = True
				Me.CancelToolStripButton.Enabled = True
				Me.BackToolStripButton.Enabled = True
				Me.MoreToolStripButton.Enabled = False
				Me.ToolStrip1.Enabled = True
				' Request handle button clicks (and enter key clicks).
				NextStep = DataEntryStep.PROCESSRESPONSE2
				DataEntryForParameterChange = DataEntryAction.WAITFORBUTTON
				
			Case DataEntryStep.PROCESSRESPONSE2
				' The user clicked a button.
				Select Case DataEntryActionCode
					Case 2
						' Cancel clicked, exit without changes.
						' Return Dialog Editing Result:
						DataEntryForParameterChange = DataEntryAction.CANCELLED
					' Back neither validates nor saves page 2. SETUPPAGE1 rebuilds its fields from
					' myObject, so page-1 values saved before More reappear, and unsaved page-2
					' entries are lost.
					Case 3
						' Back clicked, return to the first page.
						NextStep = DataEntryStep.SETUPPAGE1
						DataEntryForParameterChange = DataEntryAction.RECURSIVE
					' The same rule as on page 1 applies: nothing is copied to myObject unless
					' every field passes its edit test.
					Case 4, 5

						' Check that all the data entered passes edit tests.
						If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
							' Error condition. Stay on this page.
							NextStep = DataEntryStep.PROCESSRESPONSE2
							DataEntryForParameterChange = DataEntryAction.WAITFORBUTTON
							Exit Function
						End If
						' Initialize field counter.
						FieldNumber = 0
						' Save the new values.
						' Array 12 Annual Inflation rate.
						myObject.ParmChangeInflationRate = CDec(DataEntryFieldDefArray(FieldNumber).FieldAsSingle)
						' Skips the hidden integer at index 1.
						FieldNumber = FieldNumber + 1
						' Array 14 Force Calculate.
						FieldNumber = FieldNumber + 1
						' Array 15  Annual delta increase (or decrease) in living expenses.
						myObject.ParmChangeLivingExpenseChangeDelta = DataEntryFieldDefArray(FieldNumber).FieldAsCurrency
						FieldNumber = FieldNumber + 1
						' Array 16  Annual percentage increase (or decrease) in living expenses.
						myObject.ParmChangeLivingExpenseChangeFactor = CDec(DataEntryFieldDefArray(FieldNumber).FieldAsSingle)
						' Skips the hidden integer at index 4.
						FieldNumber = FieldNumber + 1
						' Array 17 (skipped) Force calculate during edit checks.
						FieldNumber = FieldNumber + 1
						' Array 18 Individual yearly gift tax exclusion.
						myObject.ParmChangeIndividualYearlyGiftTaxExclusion = DataEntryFieldDefArray(FieldNumber).FieldAsCurrency
						FieldNumber = FieldNumber + 1
						' Array 19 Yearly gift tax exclusion index rate.
						myObject.ParmChangeYearlyGiftExclusionIndexRate = CDec(DataEntryFieldDefArray(FieldNumber).FieldAsSingle)
						FieldNumber = FieldNumber + 1
						' Array 20 Current lifetime gift and unified estate tax exemption.
						myObject.ParmChangeUnifiedCreditTaxExemption = DataEntryFieldDefArray(FieldNumber).FieldAsCurrency
						FieldNumber = FieldNumber + 1
						' Array 21 Unified credit index rate.
						myObject.ParmChangeUnifiedCreditExemptionIndexRate = CDec(DataEntryFieldDefArray(FieldNumber).FieldAsSingle)
						' Skips the hidden integer at index 9.
						FieldNumber = FieldNumber + 1
						' Array 22 (skipped) (Integer used to recalculate tipping point).
						FieldNumber = FieldNumber + 1
						' Array 23 Top Tax Rate On Estate Assets Over Unified Credit Exemption Amount after all exemptions.
						myObject.ParmChangeExcessEstateTaxRate = CDec(DataEntryFieldDefArray(FieldNumber).FieldAsSingle)
						FieldNumber = FieldNumber + 1
						' Array 24 Top Tax Rate On Excess Gifts Over Unified Credit Exemption Amount after all exemptions.
						myObject.ParmChangeExcessGiftTaxRate = CDec(DataEntryFieldDefArray(FieldNumber).FieldAsSingle)

						Select Case DataEntryActionCode
							' Moves on to SETUPPAGE3 through the caller, in the same way page 1
							' moves to page 2.
							Case 4
								' Call the recursive method to step to next item. Force a call to ourselves.
								NextStep = DataEntryStep.SETUPPAGE3
								DataEntryForParameterChange = DataEntryAction.RECURSIVE

							' Finish applies the same whole-object check as on page 1. If it
							' fails, the page stays open in PROCESSRESPONSE2.
							Case 5
								' Disconnect out of data entry, process any changes.
								' Check the data entered to prevent an inconsistant saved status.
								If ParameterChangeDataError(myObject, False) Then
									' Print a generic data error message in a message box.
									NextStep = DataEntryStep.PROCESSRESPONSE2
									DataEntryForParameterChange = DataEntryAction.WAITFORBUTTON
								Else
									DataEntryForParameterChange = DataEntryAction.FINISHED
								End If
						End Select

				End Select
		End Select

	End Function
	
End Class
