' Drives a multi-page data-entry wizard for one pension, Social Security or other-income record
' held in myObject, one step per call of DataEntryForPension. The step run is chosen by NextStep.
' Each setup step clears Panel1, builds a prompt label and a list of field definitions in
' DataEntryFieldDefArray, and lays the controls out in Panel2. It then sets NextStep to the
' matching process step and returns WAITFORBUTTON. Each process step reads DataEntryActionCode and
' validates the fields with TestDataEntered. It then copies them into myObject by position and
' either picks the next setup step and returns RECURSIVE, or returns FINISHED or CANCELLED. The
' order in which a process step reads fields must match the order in which its setup step built
' them.
Partial Class FormDataEntry
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs the single step named by NextStep and returns what the caller should do next. Every
    ''' branch that moves the wizard on also sets NextStep, so the following call continues from
    ''' there. Page 1 routes to page 2 (pension), page 5 (Social Security) or page 3 (other income).
    ''' Page 2 routes to page 3, and page 3 routes to page 4.
    ''' </summary>
    Private Function DataEntryForPension() As DataEntryAction

        ' Result handed back to the caller: WAITFORBUTTON after a page is built or a validation
        ' fails, RECURSIVE to run the new NextStep, FINISHED or CANCELLED to end entry.
        Dim NextAction As DataEntryAction
        Dim LabelPromptHeight As Integer
        ' Running position in DataEntryFieldDefArray. Setup steps advance it once per field they
        ' define, and process steps advance it the same number of times, spacer entries included,
        ' so each read lands on the field built at that position.
        Dim n As Integer
        Dim LabelPromptText As String
        Dim DataEntryPadding As Integer

        ' NextStep is kept between calls, so this dispatch resumes the wizard where the previous
        ' call left it.
        Select Case NextStep

            ' ****************
            ' Pension Setup Page 1
            ' ****************

            Case DataEntryStep.SETUPPAGE1

                ' Loads the help pane with the text for this page; each setup step replaces it
                ' with its own resource.
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpPensions1

                Text = "Forecaster Data Entry - Pension Or Other Income Data"

                ' An empty title marks a record that has never been entered. Defaults are seeded
                ' here before the fields are filled from myObject. -1 in the tax rates and the
                ' index rate means no specific value, which pages 4 and 5 show as a blank field.
                If Len(myObject.Title) = 0 Then

                    InitialEmptyForm = True

                    myObject.SingleLifeAnnuityPayoutOption = True
                    myObject.SpecificFedTaxRateForThisAccount = -1.0@
                    myObject.SpecificStateTaxRateForThisAccount = -1.0@
                    myObject.IndexRate = -1.0@
                    myObject.IndexContinues = True

                Else

                    InitialEmptyForm = False

                End If

                ' Removes the controls left by whatever page was shown before, so a return here
                ' through Back rebuilds the page from scratch.
                RemoveDataEntryControls(Panel1)

                ' Only page 1 resizes the form, scaling a base height of 560 by the vertical scale
                ' factor.
                Height = CInt(560 * ScalePercentageVertical)

                Panel1.Height += 20

                LabelPromptHeight = 20

                LabelPromptText = "A pension is a deferred payment account that provides payouts with special rules regarding distributions and taxes."
                LabelPromptText += " An other-income source provides payouts that are treated as tax normal payments."
                LabelPromptText += vbCrLf & vbCrLf
                LabelPromptText += "Both pension and other-income payouts are used to meet your specified living expenses. If these payouts exceed the amount required, the surplus amount is transferred into another of your accounts as specified in the Parameters data entry window."
                LabelPromptText += vbCrLf & vbCrLf
                LabelPromptText += "Enter information about pension or other-income payments."
                LabelPromptText += vbCrLf

                ' The label is created at a fixed starting height of 20. Its actual height is read
                ' back afterwards because the wrapped text decides how tall it becomes.
                LabelPrompt = CreateLabel(Panel1, LabelPromptText, LabelPromptHeight, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                LabelPromptHeight = LabelPrompt.Height

                ' The field panel is created relative to the prompt label, so the fields start
                ' below however tall the prompt turned out.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                DataEntryPadding = 7

                ' Allocates room for up to 51 definitions; the array is trimmed to the entries
                ' actually used once the page's fields are defined.
                ReDim DataEntryFieldDefArray(0 To 50)

                n = 0

                ' Puts the cursor in Title when the page opens.
                DataEntryFieldDefArray(n).FieldHasFocus = True
                DataEntryFieldDefArray(n).FieldLabel = "Title:"
                DataEntryFieldDefArray(n).FieldInitialValue = myObject.Title
                DataEntryFieldDefArray(n).FieldType = FIELDTYPETEXT
                DataEntryFieldDefArray(n).FieldEditTest = FIELDTITLE + FIELDREQUIRED

                n += 1  ' Next Field

                DataEntryFieldDefArray(n).FieldLabel = "Owner:"
                DataEntryFieldDefArray(n).FieldInitialValue = myObject.Owner
                DataEntryFieldDefArray(n).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(n).FieldFillListOption = FILLLISTPERSONS
                DataEntryFieldDefArray(n).FieldEditTest = FIELDOWNER + FIELDREQUIRED

                n += 1  ' Next Field

                DataEntryFieldDefArray(n).FieldLabel = "Payment Start Year:"
                ' A year of zero or less is shown blank, so the required-field test makes the user
                ' enter one.
                If myObject.PensionStartYear > 0 Then
                    DataEntryFieldDefArray(n).FieldInitialValue = CStr(myObject.PensionStartYear)
                End If
                DataEntryFieldDefArray(n).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(n).FieldEditTest = FIELDYEAR + FIELDREQUIRED

                n += 1  ' Next Field

                DataEntryFieldDefArray(n).FieldLabel = "Payment Amount:"
                ' Shows whichever of the three stored amounts is positive, checked in the order
                ' single life, term certain, contingent. For example, TermCertainAmount 1200 with
                ' the others at 0 shows "1,200".
                If myObject.SingleLifeAnnuityAmount > 0 Then
                    DataEntryFieldDefArray(n).FieldInitialValue = FormatDollars(myObject.SingleLifeAnnuityAmount, "###,###,###,##0")
                ElseIf myObject.TermCertainAmount > 0 Then
                    DataEntryFieldDefArray(n).FieldInitialValue = FormatDollars(myObject.TermCertainAmount, "###,###,###,##0")
                ElseIf myObject.ContingentAnnuitantLifeAnnuityAmount > 0 Then
                    DataEntryFieldDefArray(n).FieldInitialValue = FormatDollars(myObject.ContingentAnnuitantLifeAnnuityAmount, "###,###,###,##0")
                End If

                DataEntryFieldDefArray(n).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(n).FieldEditTest = FIELDMONEY + FIELDREQUIRED

                n += 1  ' Next Field

                DataEntryFieldDefArray(n).FieldLabel = "Payments Are Pension Receipts:"
                ' These three options form the payment-type choice. Pension is selected when
                ' neither other income nor Social Security is set. For example, OtherIncome True
                ' gives the initial values "False", "False" and "True" for the three entries.
                DataEntryFieldDefArray(n).FieldInitialValue = CStr((Not myObject.OtherIncome) And (Not myObject.SocialSecurityBenefit))
                DataEntryFieldDefArray(n).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(n).FieldEditTest = FIELDOPTION

                n += 1  ' Next Field

                DataEntryFieldDefArray(n).FieldLabel = "Payments Are Social Security Receipts:"
                DataEntryFieldDefArray(n).FieldInitialValue = CStr(myObject.SocialSecurityBenefit)
                DataEntryFieldDefArray(n).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(n).FieldEditTest = FIELDOPTION

                n += 1  ' Next Field

                DataEntryFieldDefArray(n).FieldLabel = "Payments Are Other Income Receipts:"
                DataEntryFieldDefArray(n).FieldInitialValue = CStr(myObject.OtherIncome)
                DataEntryFieldDefArray(n).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(n).FieldEditTest = FIELDOPTION

                n += 1  ' Next Field

                DataEntryFieldDefArray(n).FieldLabel = "Description:"
                DataEntryFieldDefArray(n).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(n).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(n).FieldEditTest = FIELDTEXT

                ' Shrinks the array to exactly n + 1 definitions, so LayOutControls and
                ' TestDataEntered see only the fields defined above.
                ReDim Preserve DataEntryFieldDefArray(0 To n)

                ' Creates the input controls in Panel2 from the definitions; the process step
                ' later reads the entered values back through the same array.
                LayOutControls(Panel2, DataEntryPadding, DataEntryFieldDefArray)

                ' Back has nowhere to go from the first page, and Finish is off so the user must
                ' continue to a later page with More.
                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = True

                ToolStrip1.Enabled = True

                ' The next call, made after a toolbar button is pressed, processes this page's
                ' answers.
                NextStep = DataEntryStep.PROCESSRESPONSE1

                NextAction = DataEntryAction.WAITFORBUTTON

            ' ****************
            ' Pension Process Response Page 1
            ' ****************

            Case DataEntryStep.PROCESSRESPONSE1

                ' DataEntryActionCode holds the toolbar button that caused this call.
                Select Case DataEntryActionCode

                    Case DataEntryAction.CancelButton

                        NextAction = DataEntryAction.CANCELLED

                    ' More and Finish are treated alike here; either one saves the page and routes
                    ' on by payment type.
                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton

                        ' On a validation failure nothing is saved and the same page stays up
                        ' waiting for another button.
                        If TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            NextAction = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If

                        ' Both flags start False and are set from the payment type stored before
                        ' this page's answers are applied. The blocks further down compare them
                        ' with the new choice to detect a change of type.
                        Dim OtherIncome As Boolean = False
                        Dim SSBenefit As Boolean = False

                        ' Fields are read in the order page 1 defined them: title, owner, year,
                        ' amount, then the three type options and the description.
                        n = 0

                        myObject.Title = DataEntryFieldDefArray(n).FieldAsString

                        n += 1  ' Next Field

                        myObject.Owner = DataEntryFieldDefArray(n).FieldAsString

                        n += 1  ' Next Field

                        ' The year field is narrowed to Short to match the stored start year.
                        myObject.PensionStartYear = CShort(DataEntryFieldDefArray(n).FieldAsInteger)

                        n += 1  ' Next Field

                        ' All three amounts are cleared so that only the one matching the current
                        ' payout option holds the entered amount.
                        myObject.TermCertainAmount = 0D
                        myObject.ContingentAnnuitantLifeAnnuityAmount = 0D
                        myObject.SingleLifeAnnuityAmount = 0D

                        ' PensionSaveAmount keeps the entered amount on its own, so later steps
                        ' can move it to whichever amount field matches the option finally chosen.
                        myObject.PensionSaveAmount = DataEntryFieldDefArray(n).FieldAsCurrency

                        ' This chain still sees the old OtherIncome and SocialSecurityBenefit
                        ' values, because the type options have not been read yet. It records the
                        ' old type in the local flags and files the amount under the old payout
                        ' option.
                        If myObject.OtherIncome Then
                            OtherIncome = True
                            myObject.TermCertainAmount = myObject.PensionSaveAmount
                            myObject.TermCertainPayoutOption = False
                            myObject.ContingentAnnuitantPayoutOption = False
                            myObject.SingleLifeAnnuityPayoutOption = False
                        ElseIf myObject.SocialSecurityBenefit Then
                            SSBenefit = True
                            myObject.ContingentAnnuitantLifeAnnuityAmount = myObject.PensionSaveAmount
                            myObject.TermCertainPayoutOption = False
                            myObject.ContingentAnnuitantPayoutOption = True
                            myObject.SingleLifeAnnuityPayoutOption = False
                        ElseIf myObject.TermCertainPayoutOption Then
                            myObject.TermCertainAmount = myObject.PensionSaveAmount
                        ElseIf myObject.ContingentAnnuitantPayoutOption Then
                            myObject.ContingentAnnuitantLifeAnnuityAmount = myObject.PensionSaveAmount
                        ElseIf myObject.SingleLifeAnnuityPayoutOption Then
                            myObject.SingleLifeAnnuityAmount = myObject.PensionSaveAmount
                        End If

                        ' Steps past the amount field.
                        n += 1  ' Next Field

                        ' Steps past the pension option without reading it; pension is implied
                        ' when the other two options are both False.
                        n += 1  ' Pension Payments Are Pension Receipts

                        myObject.SocialSecurityBenefit = DataEntryFieldDefArray(n).FieldAsBoolean

                        n += 1  ' Next Field

                        myObject.OtherIncome = DataEntryFieldDefArray(n).FieldAsBoolean

                        n += 1  ' Next Field

                        myObject.Description = DataEntryFieldDefArray(n).FieldAsString

                        ' The new type is Social Security. The whole amount moves to the
                        ' contingent-annuitant amount with that payout option forced on, and both
                        ' specific tax rates are reset to -1.
                        If myObject.SocialSecurityBenefit Then

                            SSBenefit = True
                            myObject.TermCertainAmount = 0D
                            myObject.ContingentAnnuitantLifeAnnuityAmount = myObject.PensionSaveAmount
                            myObject.SingleLifeAnnuityAmount = 0D
                            myObject.TermCertainPayoutOption = False
                            myObject.ContingentAnnuitantPayoutOption = True
                            myObject.SingleLifeAnnuityPayoutOption = False
                            myObject.SpecificFedTaxRateForThisAccount = -1.0@
                            myObject.SpecificStateTaxRateForThisAccount = -1.0@

                        ElseIf SSBenefit Then

                            SSBenefit = False
                            myObject.IndexRate = -1.0@
                            myObject.IndexContinues = False
                            myObject.ContingentAnnuitantLifeAnnuityAmount = 0D
                            myObject.ContingentAnnuitantPayoutOption = False
                            If Not myObject.OtherIncome Then
                                myObject.SingleLifeAnnuityPayoutOption = True
                                myObject.SingleLifeAnnuityAmount = myObject.PensionSaveAmount
                            End If

                        End If

                        ' The new type is other income. All three payout options are turned off
                        ' and the amount is kept in TermCertainAmount. The tax rates are reset
                        ' only when the record was not other income before, so a repeat visit
                        ' keeps rates entered on page 4.
                        If myObject.OtherIncome Then

                            If OtherIncome = False Then
                                myObject.SpecificFedTaxRateForThisAccount = -1.0@
                                myObject.SpecificStateTaxRateForThisAccount = -1.0@
                            End If

                            OtherIncome = True
                            myObject.TermCertainPayoutOption = False
                            myObject.ContingentAnnuitantPayoutOption = False
                            myObject.SingleLifeAnnuityPayoutOption = False
                            myObject.TermCertainAmount = myObject.PensionSaveAmount
                            myObject.ContingentAnnuitantLifeAnnuityAmount = 0D
                            myObject.SingleLifeAnnuityAmount = 0D
                            myObject.IndexRate = -1.0@
                            myObject.IndexContinues = False

                        ElseIf OtherIncome Then

                            OtherIncome = False
                            myObject.SpecificFedTaxRateForThisAccount = -1.0@
                            myObject.SpecificStateTaxRateForThisAccount = -1.0@

                            If Not myObject.SocialSecurityBenefit Then
                                myObject.SingleLifeAnnuityPayoutOption = True
                                myObject.SingleLifeAnnuityAmount = myObject.PensionSaveAmount
                            End If

                        End If

                        ' Worked case: a record stored as Social Security is changed to other
                        ' income. The first chain sets SSBenefit and puts the amount in the
                        ' contingent amount. The Social Security block then clears it, and the
                        ' other-income block resets the tax rates and moves the amount to
                        ' TermCertainAmount. Routing then sends the record to page 3.
                        NextStep = DataEntryStep.SETUPPAGE2

                        If myObject.SocialSecurityBenefit Then
                            NextStep = DataEntryStep.SETUPPAGE5
                        End If

                        ' Checked after Social Security, so other income decides the page if both
                        ' flags are set.
                        If myObject.OtherIncome Then
                            NextStep = DataEntryStep.SETUPPAGE3
                        End If

                        ' The caller runs the step just stored in NextStep.
                        NextAction = DataEntryAction.RECURSIVE

                End Select

            ' ****************
            ' Pension Setup Page 2
            ' ****************

            Case DataEntryStep.SETUPPAGE2

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpPensions2

                RemoveDataEntryControls(Panel1)

                LabelPromptHeight = 20

                ' The prompt quotes the record's title entered on page 1.
                LabelPromptText = "Enter more information about Pension account """ & myObject.Title & """."
                LabelPromptText += vbCrLf & vbCrLf
                LabelPromptText += "Please indicate below the Pension income option that you selected."
                LabelPromptText += vbCrLf

                LabelPrompt = CreateLabel(Panel1, LabelPromptText, LabelPromptHeight, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                LabelPromptHeight = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                DataEntryPadding = 7

                ReDim DataEntryFieldDefArray(0 To 50)

                n = 0

                ' Each option starts from the payout flag stored on myObject, which page 1 may
                ' have just reset.
                DataEntryFieldDefArray(n).FieldLabel = "Single Life Pension Option:"
                DataEntryFieldDefArray(n).FieldInitialValue = CStr(myObject.SingleLifeAnnuityPayoutOption)
                DataEntryFieldDefArray(n).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(n).FieldEditTest = FIELDOPTION

                n += 1  ' Next Field

                DataEntryFieldDefArray(n).FieldLabel = "Term Certain Pension Option:"
                DataEntryFieldDefArray(n).FieldInitialValue = CStr(myObject.TermCertainPayoutOption)
                DataEntryFieldDefArray(n).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(n).FieldEditTest = FIELDOPTION

                n += 1  ' Next Field

                DataEntryFieldDefArray(n).FieldLabel = "Contingent Annuitant Pension Option:"
                DataEntryFieldDefArray(n).FieldInitialValue = CStr(myObject.ContingentAnnuitantPayoutOption)
                DataEntryFieldDefArray(n).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(n).FieldEditTest = FIELDOPTION

                ReDim Preserve DataEntryFieldDefArray(0 To n)

                LayOutControls(Panel2, DataEntryPadding, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                ' Back is enabled here, unlike page 1, and returns to page 1.
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True

                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE2

                NextAction = DataEntryAction.WAITFORBUTTON

            ' ****************
            ' Pension Process Response Page 2
            ' ****************

            Case DataEntryStep.PROCESSRESPONSE2

                Select Case DataEntryActionCode

                    Case DataEntryAction.CancelButton

                        NextAction = DataEntryAction.CANCELLED

                    ' Going back does not save this page's choices.
                    Case DataEntryAction.BackButton

                        NextStep = DataEntryStep.SETUPPAGE1
                        NextAction = DataEntryAction.RECURSIVE

                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton

                        If TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE2
                            NextAction = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If

                        n = 0

                        ' The three option values are read in the order they were built: single
                        ' life, term certain, contingent.
                        myObject.SingleLifeAnnuityPayoutOption = DataEntryFieldDefArray(n).FieldAsBoolean

                        n += 1  ' Next Field

                        myObject.TermCertainPayoutOption = DataEntryFieldDefArray(n).FieldAsBoolean

                        n += 1  ' Next Field

                        myObject.ContingentAnnuitantPayoutOption = DataEntryFieldDefArray(n).FieldAsBoolean

                        ' The amounts are cleared and the saved amount is re-filed under the
                        ' chosen option.
                        myObject.TermCertainAmount = 0D
                        myObject.ContingentAnnuitantLifeAnnuityAmount = 0D
                        myObject.SingleLifeAnnuityAmount = 0D

                        ' Term certain takes precedence over contingent, and single life is the
                        ' fallback when neither is set. IndexContinues is cleared for every option
                        ' except contingent, the only one whose page 3 asks whether indexing
                        ' continues for a beneficiary.
                        If myObject.TermCertainPayoutOption Then
                            myObject.TermCertainAmount = myObject.PensionSaveAmount
                            myObject.IndexContinues = False
                        ElseIf myObject.ContingentAnnuitantPayoutOption Then
                            myObject.ContingentAnnuitantLifeAnnuityAmount = myObject.PensionSaveAmount
                        Else
                            myObject.SingleLifeAnnuityAmount = myObject.PensionSaveAmount
                            myObject.IndexContinues = False
                        End If

                        ' More goes on to page 3; Finish ends entry with this page's choices
                        ' already stored.
                        Select Case DataEntryActionCode

                            Case DataEntryAction.MoreButton

                                NextStep = DataEntryStep.SETUPPAGE3
                                NextAction = DataEntryAction.RECURSIVE

                            Case DataEntryAction.FinishButton

                                NextAction = DataEntryAction.FINISHED

                        End Select

                End Select

            ' ****************
            ' Pension Setup Page 3
            ' ****************

            Case DataEntryStep.SETUPPAGE3

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpPensions3

                RemoveDataEntryControls(Panel1)

                LabelPromptHeight = 20

                ' Other income gets its own wording, since it has no pension option to refer to.
                If myObject.OtherIncome Then

                    LabelPromptText = "Enter more information about the other income """ & myObject.Title & """."
                    LabelPromptText += vbCrLf & vbCrLf
                    LabelPromptText += "Please indicate below the final detail about the other income."

                Else

                    LabelPromptText = "Enter more information about Pension account """ & myObject.Title & """."
                    LabelPromptText += vbCrLf & vbCrLf
                    LabelPromptText += "Please indicate below the final detail about the pension option that you selected."

                End If

                LabelPromptText += vbCrLf

                LabelPrompt = CreateLabel(Panel1, LabelPromptText, LabelPromptHeight, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                LabelPromptHeight = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                DataEntryPadding = 7

                ' The page's fields are chosen by the same Select Case True as in
                ' PROCESSRESPONSE3, which must stay in the same order or reads land on the wrong
                ' fields.
                ReDim DataEntryFieldDefArray(0 To 50)

                ' Select Case True runs the first Case whose flag is True, in the order single
                ' life, term certain or other income, contingent. Page 1 turns every payout option
                ' off for other income, so that record lands in the second Case.
                Select Case True

                    Case myObject.SingleLifeAnnuityPayoutOption

                        n = 0

                        DataEntryFieldDefArray(n).FieldLabel = "Pension Is Indexed Using This Rate:"
                        ' A rate of zero or the -1 marker is shown blank.
                        If myObject.IndexRate > 0D Then
                            DataEntryFieldDefArray(n).FieldInitialValue = FormatPercent(myObject.IndexRate)
                        Else
                            DataEntryFieldDefArray(n).FieldInitialValue = ""
                        End If
                        DataEntryFieldDefArray(n).FieldType = FIELDTYPEPERCENT
                        DataEntryFieldDefArray(n).FieldEditTest = FIELDPERCENT

                        n += 1  ' Next Field

                        DataEntryFieldDefArray(n).FieldLabel = "Pension Is Indexed Using Plan's COLA Rate:"
                        ' The COLA box starts checked only when COLA indexing is already stored.
                        If myObject.IndexedByCola Then
                            DataEntryFieldDefArray(n).FieldInitialValue = CStr(myObject.IndexedByCola)
                        Else
                            DataEntryFieldDefArray(n).FieldInitialValue = ""
                        End If
                        DataEntryFieldDefArray(n).FieldType = FIELDTYPECHECK
                        DataEntryFieldDefArray(n).FieldEditTest = FIELDCHECK

                    Case myObject.TermCertainPayoutOption, myObject.OtherIncome

                        n = 0

                        ' Term certain and other income share a single period field; only the
                        ' label differs.
                        If myObject.OtherIncome Then
                            DataEntryFieldDefArray(n).FieldLabel = "Other Income Period:"
                        Else
                            DataEntryFieldDefArray(n).FieldLabel = "Term Certain Period:"
                        End If
                        DataEntryFieldDefArray(n).FieldInitialValue = Format(myObject.TermCertainPeriod, "####")
                        DataEntryFieldDefArray(n).FieldType = FIELDTYPENUMBER
                        DataEntryFieldDefArray(n).FieldEditTest = FIELDPERIOD + FIELDREQUIRED

                        ' Other income asks only for the period; pensions also get a spacer and
                        ' the two indexing fields.
                        If Not myObject.OtherIncome Then

                            n += 1  ' Next Field

                            ' The spacer takes a position in the array, which PROCESSRESPONSE3
                            ' steps over.
                            DataEntryFieldDefArray(n).FieldAsInteger = 2
                            DataEntryFieldDefArray(n).FieldType = FIELDTYPESPACER
                            DataEntryFieldDefArray(n).FieldEditTest = FIELDNONE

                            n += 1  ' Next Field

                            DataEntryFieldDefArray(n).FieldLabel = "Pension Is Indexed Using This Rate:"
                            If myObject.IndexRate > 0D Then
                                DataEntryFieldDefArray(n).FieldInitialValue = FormatPercent(myObject.IndexRate)
                            Else
                                DataEntryFieldDefArray(n).FieldInitialValue = ""
                            End If
                            DataEntryFieldDefArray(n).FieldType = FIELDTYPEPERCENT
                            DataEntryFieldDefArray(n).FieldEditTest = FIELDPERCENT

                            n += 1  ' Next Field

                            DataEntryFieldDefArray(n).FieldLabel = "Pension Is Indexed Using Plan's COLA Rate:"
                            If myObject.IndexedByCola Then
                                DataEntryFieldDefArray(n).FieldInitialValue = CStr(myObject.IndexedByCola)
                            Else
                                DataEntryFieldDefArray(n).FieldInitialValue = ""
                            End If
                            DataEntryFieldDefArray(n).FieldType = FIELDTYPECHECK
                            DataEntryFieldDefArray(n).FieldEditTest = FIELDCHECK

                        End If

                    ' The contingent layout uses positions 0 to 4: beneficiary percentage, spacer,
                    ' index rate, COLA box, indexing continues.
                    Case myObject.ContingentAnnuitantPayoutOption

                        n = 0

                        DataEntryFieldDefArray(n).FieldLabel = "Contingent Beneficiary Percentage:"
                        If myObject.ContingentBeneficiaryPercentage > 0D Then
                            DataEntryFieldDefArray(n).FieldInitialValue = FormatPercent(myObject.ContingentBeneficiaryPercentage)
                        Else
                            DataEntryFieldDefArray(n).FieldInitialValue = ""
                        End If
                        DataEntryFieldDefArray(n).FieldType = FIELDTYPEPERCENT
                        DataEntryFieldDefArray(n).FieldEditTest = FIELDPERCENT

                        n += 1  ' Next Field

                        DataEntryFieldDefArray(n).FieldAsInteger = 2
                        DataEntryFieldDefArray(n).FieldType = FIELDTYPESPACER
                        DataEntryFieldDefArray(n).FieldEditTest = FIELDNONE

                        n += 1  ' Next Field

                        DataEntryFieldDefArray(n).FieldLabel = "Pension Is Indexed Using This Rate:"
                        If myObject.IndexRate > 0D Then
                            DataEntryFieldDefArray(n).FieldInitialValue = FormatPercent(myObject.IndexRate)
                        Else
                            DataEntryFieldDefArray(n).FieldInitialValue = ""
                        End If
                        DataEntryFieldDefArray(n).FieldType = FIELDTYPEPERCENT
                        DataEntryFieldDefArray(n).FieldEditTest = FIELDPERCENT

                        n += 1  ' Next Field

                        DataEntryFieldDefArray(n).FieldLabel = "Pension Is Indexed Using Plan's COLA Rate:"
                        If myObject.IndexedByCola Then
                            DataEntryFieldDefArray(n).FieldInitialValue = CStr(myObject.IndexedByCola)
                        Else
                            DataEntryFieldDefArray(n).FieldInitialValue = ""
                        End If
                        DataEntryFieldDefArray(n).FieldType = FIELDTYPECHECK
                        DataEntryFieldDefArray(n).FieldEditTest = FIELDCHECK

                        n += 1  ' Next Field

                        DataEntryFieldDefArray(n).FieldLabel = "Indexing Continues For Beneficiary:"
                        ' "1" is the initial value used to check this box.
                        If myObject.IndexContinues Then
                            DataEntryFieldDefArray(n).FieldInitialValue = "1"
                        End If
                        DataEntryFieldDefArray(n).FieldType = FIELDTYPECHECK
                        DataEntryFieldDefArray(n).FieldEditTest = FIELDCHECK

                End Select

                ' Trims the array to the fields defined by whichever Case ran.
                ReDim Preserve DataEntryFieldDefArray(0 To n)

                LayOutControls(Panel2, DataEntryPadding, DataEntryFieldDefArray)

                ' Finish is enabled here so entry can end on this page; More is off.
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE3

                NextAction = DataEntryAction.WAITFORBUTTON

            ' ****************
            ' Pension Process Response Page 3
            ' ****************

            Case DataEntryStep.PROCESSRESPONSE3

                Select Case DataEntryActionCode

                    Case DataEntryAction.CancelButton

                        NextAction = DataEntryAction.CANCELLED

                    Case DataEntryAction.BackButton

                        ' Other income skips page 2 on the way in, so Back returns it to page 1.
                        If myObject.OtherIncome Then
                            NextStep = DataEntryStep.SETUPPAGE1
                        Else
                            NextStep = DataEntryStep.SETUPPAGE2
                        End If
                        NextAction = DataEntryAction.RECURSIVE

                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton

                        ' Failing validation leaves the page up with nothing saved.
                        If TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE3
                            NextAction = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If

                        ' Same Case order as SETUPPAGE3, so each branch reads the positions that
                        ' branch built.
                        Select Case True

                            Case myObject.SingleLifeAnnuityPayoutOption

                                n = 0

                                ' The percent field's value is converted from Single to Decimal
                                ' for storage.
                                myObject.IndexRate = Convert.ToDecimal(DataEntryFieldDefArray(n).FieldAsSingle)

                                n += 1  ' Next Field

                                myObject.IndexedByCola = DataEntryFieldDefArray(n).FieldAsBoolean

                                ' A positive rate and COLA together are rejected. Both values are
                                ' already written to myObject at this point, and the page stays up
                                ' for correction.
                                If myObject.IndexRate > 0D And myObject.IndexedByCola Then

                                    ShowMsgBox("You mistakenly have specified both indexing with COLA and also a specified indexing rate.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                                    NextStep = DataEntryStep.PROCESSRESPONSE3
                                    NextAction = DataEntryAction.WAITFORBUTTON
                                    Return NextAction

                                End If

                            ' The period is at position 0. For pensions the next two steps skip
                            ' the spacer to reach the index rate at 2 and the COLA box at 3.
                            Case myObject.TermCertainPayoutOption, myObject.OtherIncome

                                n = 0

                                myObject.TermCertainPeriod = CShort(DataEntryFieldDefArray(n).FieldAsInteger)

                                If Not myObject.OtherIncome Then

                                    n += 1  ' Next Field

                                    n += 1  ' Next Field

                                    myObject.IndexRate = Convert.ToDecimal(DataEntryFieldDefArray(n).FieldAsSingle)

                                    n += 1  ' Next Field

                                    myObject.IndexedByCola = DataEntryFieldDefArray(n).FieldAsBoolean

                                    If myObject.IndexRate > 0D And myObject.IndexedByCola Then

                                        ShowMsgBox("You mistakenly have specified both indexing with COLA and also a specified indexing rate.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                                        NextStep = DataEntryStep.PROCESSRESPONSE3
                                        NextAction = DataEntryAction.WAITFORBUTTON
                                        Return NextAction

                                    End If

                                End If

                            Case myObject.ContingentAnnuitantPayoutOption

                                n = 0

                                ' The percentage is at position 0; two steps skip the spacer to
                                ' reach the index rate at 2.
                                myObject.ContingentBeneficiaryPercentage = Convert.ToDecimal(DataEntryFieldDefArray(n).FieldAsSingle)

                                n += 1  ' Next Field

                                n += 1  ' Next Field

                                myObject.IndexRate = Convert.ToDecimal(DataEntryFieldDefArray(n).FieldAsSingle)

                                n += 1  ' Next Field

                                myObject.IndexedByCola = DataEntryFieldDefArray(n).FieldAsBoolean

                                If myObject.IndexRate > 0D And myObject.IndexedByCola Then

                                    ShowMsgBox("You mistakenly have specified both indexing with COLA and also a specified indexing rate.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                                    NextStep = DataEntryStep.PROCESSRESPONSE3
                                    NextAction = DataEntryAction.WAITFORBUTTON
                                    Return NextAction

                                End If

                                ' Steps to the indexing-continues box at position 4.
                                n += 1  ' Next Field

                                myObject.IndexContinues = DataEntryFieldDefArray(n).FieldAsBoolean

                                ' Continued indexing needs something to index by. For example, a
                                ' rate of 0 with COLA unchecked and the box checked is rejected,
                                ' while the same box with COLA checked passes.
                                If myObject.IndexContinues AndAlso myObject.IndexRate <= 0D AndAlso Not myObject.IndexedByCola Then

                                    ShowMsgBox("You mistakenly have specified that indexing continues without a corresponding indexing rate.", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
                                    NextStep = DataEntryStep.PROCESSRESPONSE3
                                    NextAction = DataEntryAction.WAITFORBUTTON
                                    Return NextAction

                                End If

                        End Select

                        ' More goes on to the tax page; Finish ends entry.
                        Select Case DataEntryActionCode

                            Case DataEntryAction.MoreButton

                                NextStep = DataEntryStep.SETUPPAGE4
                                NextAction = DataEntryAction.RECURSIVE

                            Case DataEntryAction.FinishButton

                                NextAction = DataEntryAction.FINISHED

                        End Select

                End Select

            ' ****************
            ' Pension Setup Page 4
            ' ****************

            Case DataEntryStep.SETUPPAGE4

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpPensions4

                RemoveDataEntryControls(Panel1)

                LabelPromptHeight = 20

                If myObject.OtherIncome Then
                    LabelPromptText = "Enter more information about other income """ & myObject.Title & """."
                Else
                    LabelPromptText = "Enter more information about pension account """ & myObject.Title & """."
                End If
                LabelPromptText += vbCrLf & vbCrLf
                ' This page sets per-account rates that differ from the plan's global rate; the -1
                ' marker means the global rate applies.
                LabelPromptText += "You will be asked to estimate the effective income tax rate for all your accounts. This is the plan's global tax rate that will be applied to each account, unless you indicate differently."
                LabelPromptText += vbCrLf & vbCrLf
                LabelPromptText += "If the tax rate for this payment is different than the global tax rate, indicate this specific rate below."
                LabelPromptText += vbCrLf

                LabelPrompt = CreateLabel(Panel1, LabelPromptText, LabelPromptHeight, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                LabelPromptHeight = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                DataEntryPadding = 7

                ReDim DataEntryFieldDefArray(0 To 50)

                n = 0

                DataEntryFieldDefArray(n).FieldHasFocus = True
                DataEntryFieldDefArray(n).FieldLabel = "Specific Federal Income Tax Rate:"
                ' -1 means no specific rate and is shown as a blank field.
                If myObject.SpecificFedTaxRateForThisAccount = -1D Then
                    DataEntryFieldDefArray(n).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(n).FieldInitialValue = FormatPercent(myObject.SpecificFedTaxRateForThisAccount)
                End If
                DataEntryFieldDefArray(n).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(n).FieldEditTest = FIELDPERCENT

                n += 1  ' Next Field

                DataEntryFieldDefArray(n).FieldHasFocus = True
                DataEntryFieldDefArray(n).FieldLabel = "Specific State Income Tax Rate:"
                If myObject.SpecificStateTaxRateForThisAccount = -1D Then
                    DataEntryFieldDefArray(n).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(n).FieldInitialValue = FormatPercent(myObject.SpecificStateTaxRateForThisAccount)
                End If
                DataEntryFieldDefArray(n).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(n).FieldEditTest = FIELDPERCENT

                ' Trims the array to the two rate fields defined above.
                ReDim Preserve DataEntryFieldDefArray(0 To n)

                LayOutControls(Panel2, DataEntryPadding, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE4

                NextAction = DataEntryAction.WAITFORBUTTON

            ' ****************
            ' Pension Process Response Page 4
            ' ****************

            Case DataEntryStep.PROCESSRESPONSE4

                Select Case DataEntryActionCode

                    Case DataEntryAction.CancelButton

                        NextAction = DataEntryAction.CANCELLED

                    Case DataEntryAction.BackButton

                        ' Records that used the page 3 layouts for other income, term certain or
                        ' contingent go back to page 3; other records go back to page 2.
                        If myObject.OtherIncome Or myObject.TermCertainPayoutOption Or myObject.ContingentAnnuitantPayoutOption Then
                            NextStep = DataEntryStep.SETUPPAGE3
                        Else
                            NextStep = DataEntryStep.SETUPPAGE2
                        End If
                        NextAction = DataEntryAction.RECURSIVE

                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton

                        If TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE4
                            NextAction = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If

                        n = 0

                        ' Federal rate at position 0, state rate at position 1.
                        myObject.SpecificFedTaxRateForThisAccount = Convert.ToDecimal(DataEntryFieldDefArray(n).FieldAsSingle)

                        n += 1  ' Next Field

                        myObject.SpecificStateTaxRateForThisAccount = Convert.ToDecimal(DataEntryFieldDefArray(n).FieldAsSingle)

                        ' The tax page is the last one, so More and Finish both end entry.
                        NextAction = DataEntryAction.FINISHED

                End Select

            ' ****************
            ' Pension Data Entry Setup Page 5
            ' ****************

            Case DataEntryStep.SETUPPAGE5

                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpPensions5

                RemoveDataEntryControls(Panel1)

                LabelPromptHeight = 20

                ' Page 1 routes Social Security records here instead of pages 2 to 4.
                LabelPromptText = "Enter the more information about Social Security pension account """ & myObject.Title & """."
                LabelPromptText += vbCrLf & vbCrLf
                LabelPromptText += "This Is a Social Security benefit, and is indexed by the Cost Of Living Adjustment Rate In the plan parameters, unless specified differently below."
                LabelPromptText += vbCrLf

                LabelPrompt = CreateLabel(Panel1, LabelPromptText, LabelPromptHeight, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                LabelPromptHeight = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                DataEntryPadding = 7

                ReDim DataEntryFieldDefArray(0 To 50)

                n = 0

                DataEntryFieldDefArray(n).FieldLabel = "If not indexed by COLA, enter rate. Zero allowed.:"
                ' Unlike the pension pages, a zero rate is shown here, because zero is accepted as
                ' a real rate. Only a negative value, such as -1, is blank.
                If myObject.IndexRate >= 0D Then
                    DataEntryFieldDefArray(n).FieldInitialValue = FormatPercent(myObject.IndexRate)
                Else
                    DataEntryFieldDefArray(n).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(n).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(n).FieldEditTest = FIELDPERCENT

                n += 1  ' Next Field

                ' The spacer sits at position 1, which PROCESSRESPONSE5 skips.
                DataEntryFieldDefArray(n).FieldAsInteger = 1
                DataEntryFieldDefArray(n).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(n).FieldEditTest = FIELDNONE

                n += 1  ' Next Field

                DataEntryFieldDefArray(n).FieldLabel = "Survivor benefit percentage:"
                If myObject.ContingentBeneficiaryPercentage >= 0D Then
                    DataEntryFieldDefArray(n).FieldInitialValue = FormatPercent(myObject.ContingentBeneficiaryPercentage)
                Else
                    DataEntryFieldDefArray(n).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(n).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(n).FieldEditTest = FIELDPERCENT

                ' Social Security indexing is set to continue for the survivor as soon as this
                ' page is built, before any answer is processed.
                myObject.IndexContinues = True

                ReDim Preserve DataEntryFieldDefArray(0 To n)

                LayOutControls(Panel2, DataEntryPadding, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                ' The next call reads the rate and survivor percentage from this page.
                NextStep = DataEntryStep.PROCESSRESPONSE5

                NextAction = DataEntryAction.WAITFORBUTTON

            ' ****************
            ' Setup #5 Process Response
            ' ****************

            Case DataEntryStep.PROCESSRESPONSE5

                Select Case DataEntryActionCode

                    Case DataEntryAction.CancelButton

                        NextAction = DataEntryAction.CANCELLED

                    Case DataEntryAction.BackButton

                        ' Back goes straight to page 1, since Social Security records skip pages 2
                        ' to 4.
                        NextStep = DataEntryStep.SETUPPAGE1
                        NextAction = DataEntryAction.RECURSIVE

                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton

                        If TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE5
                            NextAction = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If

                        n = 0

                        ' A rate of zero or more is stored as given and turns COLA indexing off. A
                        ' negative value is stored as -1 with COLA on, so -0.5 becomes -1 and COLA
                        ' is used.
                        myObject.IndexRate = Convert.ToDecimal(DataEntryFieldDefArray(n).FieldAsSingle)

                        If myObject.IndexRate >= 0.0@ Then
                            myObject.IndexedByCola = False
                        Else
                            myObject.IndexRate = -1.0@
                            myObject.IndexedByCola = True
                        End If

                        n += 1  ' Next Field

                        ' Skips the spacer at position 1 to reach the survivor percentage at
                        ' position 2.
                        n += 1  ' Ignore heading

                        myObject.ContingentBeneficiaryPercentage = Convert.ToDecimal(DataEntryFieldDefArray(n).FieldAsSingle)

                        ' This page ends entry for Social Security records.
                        NextAction = DataEntryAction.FINISHED

                End Select

        End Select

        ' Returns the action chosen by the branch that ran.
        Return NextAction

    End Function

End Class
