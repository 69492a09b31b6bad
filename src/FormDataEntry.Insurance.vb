' Runs a three-page wizard that creates or edits an insurance policy held in myObject, one step
' per call, chosen by the shared NextStep value. Each SETUPPAGE step fills DataEntryFieldDefArray
' with field definitions and lays them out in Panel2. It then sets the toolbar buttons, points
' NextStep at the matching PROCESSRESPONSE step and returns WAITFORBUTTON. Each PROCESSRESPONSE
' step reads DataEntryActionCode and checks the input with TestDataEntered, then copies values
' back into myObject by the same array indexes the setup step used. It ends by returning CANCELLED
' or FINISHED, or by moving NextStep to another setup page and returning RECURSIVE. Setup and
' process for one page must therefore list their fields in the same order.
Imports System.Math
Imports System.Drawing.Printing
Imports System.Globalization.CultureInfo

Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The returned DataEntryAction tells the caller what to do next: wait for a toolbar button,
    ''' run the step now held in NextStep (RECURSIVE), or end the entry as finished or cancelled.
    ''' </summary>
    Private Function DataEntryForInsurance() As DataEntryAction
        Dim DataEntryMsg As String
        Dim ControlCursor As Integer
        Select Case NextStep
            Case DataEntryStep.SETUPPAGE1 'first page
                DataEntryRichTextBox.Rtf = My.Resources.HelpInsurances1

                Me.Text = "Forecaster Data Entry - Insurance Data"
                ' The prompt label starts 30 pixels from the left and is Panel1.Width minus 60
                ' wide, so it keeps a 30-pixel margin on each side; for a 600-pixel panel the
                ' label is 540 wide.
                Const LeftColumnWidth As Integer = 30
                ' An empty title is taken to mean a new policy, so defaults are set here before
                ' the fields are built. A value of -1 in the specific rate, deviation and tax
                ' fields means no account-specific value, and page 3 shows such a value as a blank
                ' field.
                If Len(myObject.Title) = 0 Then 'new insurnace policy?
                    InitialEmptyForm = True
                    myObject.StraightLifePolicy = True
                    myObject.SpecificROIForThisAccount = -1
                    myObject.SpecificSDForThisAccountROI = -1
                    myObject.SpecificFedTaxRateForThisAccount = -1
                    myObject.SpecificStateTaxRateForThisAccount = -1
                Else
                    InitialEmptyForm = False
                End If
                RemoveDataEntryControls(Panel1)
                Dim ControlTop As Integer = 20
                DataEntryMsg = "An insurance policy can have a special significance in your retirement planning."
                DataEntryMsg += vbCrLf
                DataEntryMsg += "It can be owned by a third party outside your estate so that your estate taxes are minimized."
                DataEntryMsg += vbCrLf & vbCrLf
                DataEntryMsg += "Enter information about your retirement plan insurance policy."
                DataEntryMsg += vbCrLf
                DataEntryMsg += "Please indicate below the type of insurance policy this is."
                DataEntryMsg += vbCrLf
                'Create the label that prompts the user
                LabelPrompt = CreateLabel(Panel1, DataEntryMsg, ControlTop, LeftColumnWidth,
                                           Panel1.Width - (2 * LeftColumnWidth), ContentAlignment.TopLeft)
                Dim y2 As Integer = LabelPrompt.Height

                ' The field controls go into Panel2, which is created against the prompt label.
                ' ControlTop is reset to 7 because from here on it is measured inside Panel2, not
                ' Panel1.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                'is used to describe all the properties and attributes for each data-entry field
                ReDim DataEntryFieldDefArray(50)
                ControlTop = 7
                ControlCursor = 0

                ' The title field gets the initial focus, and FIELDREQUIRED makes TestDataEntered
                ' reject an empty title.
                DataEntryFieldDefArray(ControlCursor).FieldHasFocus = True
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Insurance Policy's Title:"
                DataEntryFieldDefArray(ControlCursor).FieldInitialValue = myObject.Title
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPETEXT
                DataEntryFieldDefArray(ControlCursor).FieldEditTest =
                    FIELDTITLE + FIELDREQUIRED

                ControlCursor += 1
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Owner:"
                DataEntryFieldDefArray(ControlCursor).FieldInitialValue = myObject.Owner
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPECOMBO
                ' The owner list uses a different fill option from the insured person list below,
                ' so the two combos can offer different choices.
                DataEntryFieldDefArray(ControlCursor).FieldFillListOption = FILLLISTALLFORINSURANCE
                DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDOWNER +
                    FIELDREQUIRED

                ControlCursor += 1
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Insured Person:"
                DataEntryFieldDefArray(ControlCursor).FieldInitialValue = myObject.InsuredPerson
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(ControlCursor).FieldFillListOption = FILLLISTPERSONS
                DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDINSURED +
                    FIELDREQUIRED

                ControlCursor += 1
                ' A spacer entry takes index 3 only to add vertical space. It holds no data and is
                ' skipped when values are read back.
                DataEntryFieldDefArray(ControlCursor).FieldAsInteger = 1
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDNONE

                ControlCursor += 1
                ' The three policy types sit at indexes 4, 5 and 6 as option fields. CStr turns
                ' each Boolean into its text form as the starting value, and each is read back as
                ' a Boolean.
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Straight Life Policy:"
                DataEntryFieldDefArray(ControlCursor).FieldInitialValue = CStr(myObject.StraightLifePolicy)
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDOPTION

                ControlCursor += 1
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Second-To-Die Policy:"
                DataEntryFieldDefArray(ControlCursor).FieldInitialValue = CStr(myObject.SecondToDiePolicy)
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDOPTION

                ControlCursor += 1
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Variable Policy:"
                DataEntryFieldDefArray(ControlCursor).FieldInitialValue = CStr(myObject.VariablePolicy)
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDOPTION

                ControlCursor += 1
                ' A second spacer takes index 7, so the description ends at index 8 and page 1 has
                ' nine entries in all.
                DataEntryFieldDefArray(ControlCursor).FieldAsInteger = 1
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDNONE

                ControlCursor += 1
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Description:"
                DataEntryFieldDefArray(ControlCursor).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDTEXT

                ReDim Preserve DataEntryFieldDefArray(ControlCursor) 'trim off unused entries

                LayOutControls(Panel2, ControlTop, DataEntryFieldDefArray)

                ' Finish stays disabled until a benefit amount exists, and also while a
                ' second-to-die policy has no joint insured person. Both of these are entered on
                ' page 2. For a new policy BenefitAmount is 0, so the user must go through More
                ' first.
                If myObject.BenefitAmount = 0 OrElse (myObject.SecondToDiePolicy AndAlso (myObject.JointInsuredPerson Is Nothing OrElse Len(myObject.JointInsuredPerson) = 0)) Then
                    FinishToolStripButton.Enabled = False
                Else
                    FinishToolStripButton.Enabled = True
                End If
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' Setting NextStep before waiting ensures that the button click is handled by
                ' PROCESSRESPONSE1 on the next call.
                NextStep = DataEntryStep.PROCESSRESPONSE1
                Return DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1 'process choice
                'processing the information entered in first page for insurance policy
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        Return DataEntryAction.CANCELLED
                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton 'more or finish button clicked)
                        'fill object and report errors
                        If TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            Return DataEntryAction.WAITFORBUTTON

                        End If
                        ' Values are read back by the index positions used when the page was
                        ' built: 0 title, 1 owner, 2 insured, 4 to 6 policy types, 8 description.
                        ' Adding or moving a field in the setup step means changing these
                        ' increments to match.
                        ControlCursor = 0
                        myObject.Title = DataEntryFieldDefArray(ControlCursor).FieldAsString

                        ControlCursor += 1
                        myObject.Owner = DataEntryFieldDefArray(ControlCursor).FieldAsString

                        ControlCursor += 1
                        myObject.InsuredPerson = DataEntryFieldDefArray(ControlCursor).FieldAsString

                        ControlCursor += 1 'skip field number 3
                        ControlCursor += 1
                        myObject.StraightLifePolicy = DataEntryFieldDefArray(ControlCursor).FieldAsBoolean

                        ControlCursor += 1
                        myObject.SecondToDiePolicy = DataEntryFieldDefArray(ControlCursor).FieldAsBoolean

                        ControlCursor += 1
                        myObject.VariablePolicy = DataEntryFieldDefArray(ControlCursor).FieldAsBoolean

                        ControlCursor += 1 'skip field number 7
                        ControlCursor += 1
                        myObject.Description = DataEntryFieldDefArray(ControlCursor).FieldAsString

                        ' myObject is already updated at this point, so the values entered on page
                        ' 1 are kept whichever button was pressed.
                        Select Case DataEntryActionCode
                            Case DataEntryAction.MoreButton 'more button clicked
                                NextStep = DataEntryStep.SETUPPAGE2
                                Return DataEntryAction.RECURSIVE
                            Case DataEntryAction.FinishButton 'done button clicked
                                ' On Finish the second-to-die rule is checked against the updated
                                ' object. If the check fails, NextStep keeps PROCESSRESPONSE1 and
                                ' the page waits for another click instead of finishing.
                                If Not TestSecondToDieInsurance(myObject) Then
                                    NextStep = NextStep
                                    Return DataEntryAction.WAITFORBUTTON
                                End If
                                Return DataEntryAction.FINISHED
                        End Select
                End Select

            ' Page 2 asks for the amounts, and for the joint insured person only when the policy
            ' is second-to-die. Its prompt repeats the policy title and explains why that extra
            ' field appears.
            Case DataEntryStep.SETUPPAGE2
                'Second page of information for insurance policy
                DataEntryRichTextBox.Rtf = My.Resources.HelpInsurances2

                RemoveDataEntryControls(Panel1)
                Dim ControlTop As Integer = 20
                DataEntryMsg = _
                    "Enter more information about insurance policy """ & myObject.Title & """."
                DataEntryMsg += vbCrLf & _
                    "The premium amount is the yearly payment amount."
                If myObject.SecondToDiePolicy Then
                    DataEntryMsg += vbCrLf & vbCrLf
                    DataEntryMsg += "A ""Second-To-Die Policy"" needs a joint insured person, normally the other spouse."
                End If
                DataEntryMsg += vbCrLf
                Const LeftColumnWidth As Integer = 30
                'Create the label that prompts the user
                LabelPrompt = CreateLabel(Panel1, DataEntryMsg, ControlTop, LeftColumnWidth, Panel1.Width - (2 * LeftColumnWidth), ContentAlignment.TopLeft)
                Dim y2 As Integer = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                'Panel2 is used to describe all the properties and attributes for each data-entry field
                ReDim DataEntryFieldDefArray(50)
                ControlTop = 7
                ControlCursor = 0

                ' The joint insured field comes first only for second-to-die policies, so every
                ' later index shifts by one. For example, a second-to-die variable policy has 0
                ' joint, 1 benefit, 2 premium and 3 cash value. A plain policy has 0 benefit and 1
                ' premium.
                If myObject.SecondToDiePolicy Then
                    DataEntryFieldDefArray(ControlCursor).FieldLabel = "Joint Insured Person:"
                    DataEntryFieldDefArray(ControlCursor).FieldInitialValue = myObject.JointInsuredPerson
                    DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPECOMBO
                    DataEntryFieldDefArray(ControlCursor).FieldFillListOption = FILLLISTPERSONS
                    DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELD2NDINSURED +
                                                    FIELDREQUIRED
                    ControlCursor += 1
                End If
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Benefit Amount:"
                ' A zero amount leaves the initial value unset, so the field starts blank instead
                ' of showing 0. The same holds for premium and cash value below.
                If myObject.BenefitAmount > 0 Then
                    DataEntryFieldDefArray(ControlCursor).FieldInitialValue = FormatDollars(myObject.BenefitAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPENUMBER
                ' Only the benefit amount is required on this page; the premium and cash value may
                ' be left empty.
                DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDMONEY + FIELDREQUIRED

                ControlCursor += 1
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Premium Amount:"
                If myObject.PremiumAmount > 0 Then
                    DataEntryFieldDefArray(ControlCursor).FieldInitialValue = FormatDollars(myObject.PremiumAmount, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDMONEY
                ' The cash value field is added only for variable policies, as the last entry on
                ' the page.
                If myObject.VariablePolicy Then
                    ControlCursor += 1
                    DataEntryFieldDefArray(ControlCursor).FieldLabel = "Present Cash Value Of Variable Policy:"
                    If myObject.StartingValue > 0 Then
                        DataEntryFieldDefArray(ControlCursor).FieldInitialValue = FormatDollars(myObject.StartingValue, "###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDMONEY
                End If

                ReDim Preserve DataEntryFieldDefArray(ControlCursor) 'trim off unused entries

                LayOutControls(Panel2, ControlTop, DataEntryFieldDefArray)

                ' Finish is always enabled on page 2, and More is turned off here.
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE2
                Return DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE2 'process choice
                'processing the information entered in second page of information for insurance policy
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        Return DataEntryAction.CANCELLED

                    Case DataEntryAction.BackButton 'back button clicked
                        ' Back returns to page 1 without validating or saving this page. Page 1 is
                        ' rebuilt from myObject, so any unsaved entries on page 2 are dropped.
                        NextStep = DataEntryStep.SETUPPAGE1
                        Return DataEntryAction.RECURSIVE

                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton 'more or finish button clicked)
                        'fill object and report errors
                        If TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE2
                            Return DataEntryAction.WAITFORBUTTON

                        End If
                        ' This mirrors the optional layout built in SETUPPAGE2. The joint insured
                        ' is read only for second-to-die policies, and the cursor moves only when
                        ' it was present, so the benefit comes from index 0 or index 1.
                        ControlCursor = 0
                        If myObject.SecondToDiePolicy Then
                            myObject.JointInsuredPerson = DataEntryFieldDefArray(ControlCursor).FieldAsString
                            ControlCursor += 1
                        End If

                        myObject.BenefitAmount = DataEntryFieldDefArray(ControlCursor).FieldAsCurrency

                        ControlCursor += 1
                        myObject.PremiumAmount = DataEntryFieldDefArray(ControlCursor).FieldAsCurrency

                        If myObject.VariablePolicy Then
                            ControlCursor += 1
                            myObject.StartingValue = DataEntryFieldDefArray(ControlCursor).FieldAsCurrency
                        End If
                        ' The second-to-die check runs after the joint insured person has been
                        ' copied, so it sees this page's value. If it fails, NextStep keeps
                        ' PROCESSRESPONSE2.
                        If Not TestSecondToDieInsurance(myObject) Then
                            NextStep = NextStep
                            Return DataEntryAction.WAITFORBUTTON
                        End If
                        Select Case DataEntryActionCode
                            Case DataEntryAction.MoreButton 'more button clicked
                                NextStep = DataEntryStep.SETUPPAGE3
                                Return DataEntryAction.RECURSIVE
                            Case DataEntryAction.FinishButton 'done button clicked
                                Return DataEntryAction.FINISHED
                        End Select
                End Select

            ' Page 3 holds the cash value and the account-specific earnings rate and standard
            ' deviation that override the plan-wide values.
            Case DataEntryStep.SETUPPAGE3 'third page
                'Third page of information for insurance policy
                DataEntryRichTextBox.Rtf = My.Resources.HelpInsurances3
                RemoveDataEntryControls(Panel1)
                Dim ControlTop As Integer = 20
                DataEntryMsg = _
                    "Enter more information about Insurance account """ & myObject.Title & """."
                DataEntryMsg += vbCrLf & vbCrLf
                DataEntryMsg += "You will be asked to estimate the yearly earnings percentage rate and standard deviation for all your investment accounts. These are the plan's global values that will be applied to each account, unless you indicate differently here."
                DataEntryMsg += vbCrLf & vbCrLf
                DataEntryMsg += "If the earnings rate in this insurance account is different than the global earnings rate, indicate this specific rate below."
                DataEntryMsg += " If the standard deviation of this earnings rate is different than the global value, indicate this specific value below."
                DataEntryMsg += vbCrLf
                Const LeftColumnWidth As Integer = 30
                'Create the label that prompts the user
                LabelPrompt = CreateLabel(Panel1, DataEntryMsg, ControlTop, LeftColumnWidth, Panel1.Width - (2 * LeftColumnWidth), ContentAlignment.TopLeft)
                Dim y2 As Integer = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'Panel2 is used to describe all the properties and attributes for each data-entry field
                ReDim DataEntryFieldDefArray(50)
                ControlTop = 7
                ControlCursor = 0

                ' Unlike page 2, this page shows the cash value field at index 0 whatever the
                ' policy type, so indexes 1 and 2 are always the rate and the deviation.
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Present Cash Value Of Variable Policy:"
                If myObject.StartingValue > 0 Then
                    DataEntryFieldDefArray(ControlCursor).FieldInitialValue = FormatDollars(myObject.StartingValue, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(ControlCursor).FieldEditTest = FIELDMONEY

                ControlCursor += 1
                ' Focus goes to the earnings rate, not to the cash value field above it.
                DataEntryFieldDefArray(ControlCursor).FieldHasFocus = True
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Specific Earnings Percentage Rate:"
                ' The -1 marker for no specific rate is shown as an empty field, not as a
                ' percentage.
                If myObject.SpecificROIForThisAccount = -1 Then
                    DataEntryFieldDefArray(ControlCursor).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(ControlCursor).FieldInitialValue = FormatPercent(myObject.SpecificROIForThisAccount)
                End If
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(ControlCursor).FieldEditTest =
                    FIELDPERCENT

                ControlCursor += 1
                DataEntryFieldDefArray(ControlCursor).FieldLabel = "Specific Earnings Standard Deviation:"
                ' The deviation is shown only when both values are set. A deviation stored without
                ' a specific rate also starts blank, which matches the rule checked when the page
                ' is processed.
                If myObject.SpecificROIForThisAccount = -1 Or myObject.SpecificSDForThisAccountROI = -1 Then
                    DataEntryFieldDefArray(ControlCursor).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(ControlCursor).FieldInitialValue = FormatPercent(myObject.SpecificSDForThisAccountROI)
                End If
                DataEntryFieldDefArray(ControlCursor).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(ControlCursor).FieldEditTest =
                    FIELDPERCENT

                ReDim Preserve DataEntryFieldDefArray(ControlCursor) 'trim off unused entries

                LayOutControls(Panel2, ControlTop, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE3
                Return DataEntryAction.WAITFORBUTTON
            Case DataEntryStep.PROCESSRESPONSE3

                ' Cancel and Back are handled as on page 2, and Back goes to SETUPPAGE2. Back does
                ' not save this page's values.
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        Return DataEntryAction.CANCELLED

                    Case DataEntryAction.BackButton 'back button clicked
                        NextStep = DataEntryStep.SETUPPAGE2
                        Return DataEntryAction.RECURSIVE

                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton 'more or finish button clicked)
                        'fill object and report errors
                        If TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE3
                            Return DataEntryAction.WAITFORBUTTON
                        End If
                        'check for specific earnings without specific sd
                        Dim ROI As Decimal = CType(DataEntryFieldDefArray(1).FieldAsSingle, Decimal)
                        Dim sd As Decimal = CType(DataEntryFieldDefArray(2).FieldAsSingle, Decimal)
                        ' A negative rate is treated as no specific rate. For example, a rate read
                        ' as -1 with a deviation of 2.5 gives sd >= 0 And ROI < 0, so the message
                        ' is shown and the page waits instead of saving.
                        If sd >= 0 And ROI < 0 Then
                            ShowMsgBox("You mistakenly have specified a standard deviation without a corresponding specific earnings rate.", vbExclamation, "Forecaster", MessageBoxButtons.OK)
                            NextStep = DataEntryStep.PROCESSRESPONSE3
                            Return DataEntryAction.WAITFORBUTTON
                        End If

                        ' The values are copied only after both checks pass, so a rejected page
                        ' leaves myObject's cash value and specific rates unchanged.
                        ControlCursor = 0
                        myObject.StartingValue = DataEntryFieldDefArray(ControlCursor).FieldAsCurrency

                        ControlCursor += 1
                        myObject.SpecificROIForThisAccount = CType(DataEntryFieldDefArray(ControlCursor).FieldAsSingle, Decimal)

                        ControlCursor += 1
                        myObject.SpecificSDForThisAccountROI = CType(DataEntryFieldDefArray(ControlCursor).FieldAsSingle, Decimal)
                        ' There is no fourth page, so More and Finish both end the entry here.
                        Return DataEntryAction.FINISHED
                End Select
        End Select
    End Function
End Class
