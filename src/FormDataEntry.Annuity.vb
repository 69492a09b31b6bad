' Runs the annuity data-entry wizard on the shared data-entry form as a step machine driven by
' NextStep and DataEntryActionCode. Each SETUPPAGE step clears Panel1, builds a prompt label and a
' field-definition array, and lays the fields out in Panel2. It then sets NextStep to the matching
' PROCESSRESPONSE step and returns WAITFORBUTTON. Each PROCESSRESPONSE step validates the same
' array through TestDataEntered, copies fields into myObject by fixed index, and picks the next
' page. Variable annuities go from page 1 straight to page 3, while other annuities pass through
' page 2 to choose an income option. The field order written on a page must match the index order
' read back from it, because both sides share DataEntryFieldDefArray.
Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

#Region "Annuities Data Entry Routines"

    ''' <summary>
    ''' Builds or answers one page per call, depending on NextStep, which persists between calls. A
    ''' setup step always leaves NextStep pointing at its response step, so the next call with a
    ''' button code lands there. A response step either stays on its page by returning
    ''' WAITFORBUTTON, or sets NextStep to a setup step and returns RECURSIVE. It can also end entry
    ''' with CANCELLED or FINISHED. J indexes DataEntryFieldDefArray when building and reading
    ''' fields, and S is the vertical position handed to the layout helpers.
    ''' </summary>
    Private Function DataEntryForAnnuity() As DataEntryAction

        '-------------------------------------------------------------------------------------
        'purpose:   Enter the data for a Annuity
        'output:    returns the next action to be performed
        '-------------------------------------------------------------------------------------

        Dim J As Integer
        Dim S As Integer
        Dim MsgText As String

        Select Case NextStep

            Case DataEntryStep.SETUPPAGE1

                ' Page 1 always shows the general annuity help, whatever the annuity kind.
                DataEntryRichTextBox.Rtf = My.Resources.HelpAnnuities1
                Text = "Forecaster Data Entry - Annuity Data"

                ' An empty title marks a record that has never been entered, so only then are the
                ' per-account defaults seeded. A record being edited keeps its stored values.
                If Len(myObject.Title) = 0 Then
                    InitialEmptyForm = True
                    'These values are unique to this instance of the form
                    myObject.SingleLifeAnnuityPolicy = True 'default
                    ' -1 is the "no account-specific value" marker; page 4 shows an empty field
                    ' for any of these four properties while it holds -1.
                    myObject.SpecificROIForThisAccount = -1
                    myObject.SpecificSDForThisAccountROI = -1
                    myObject.SpecificFedTaxRateForThisAccount = -1
                    myObject.SpecificStateTaxRateForThisAccount = -1

                Else
                    InitialEmptyForm = False
                End If

                'delete any old controls 
                RemoveDataEntryControls(Panel1)

                'create the top prompt
                S = 20
                MsgText = "Enter information about an annuity account of the retirement plan." & vbNewLine
                LabelPrompt = CreateLabel(Panel1, MsgText, S, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'create this panel in the middle of panel1
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'create the array of control definitions to be displayed
                S = 7   'vertical bias
                ' The array gets 51 spare slots (0 to 50), and the ReDim Preserve after the last
                ' field trims it to exactly the fields used.
                ReDim DataEntryFieldDefArray(50)
                J = 0

                ' The index order set here is the contract the MoreButton branch below relies on:
                ' 0 title, 1 owner, 2 joint owner, 3 spacer, 4 variable check box, 5 spacer, 6
                ' description.
                DataEntryFieldDefArray(J).FieldHasFocus = True
                DataEntryFieldDefArray(J).FieldLabel = "Annuity's Title:"
                DataEntryFieldDefArray(J).FieldInitialValue = myObject.Title
                DataEntryFieldDefArray(J).FieldType = FIELDTYPETEXT
                DataEntryFieldDefArray(J).FieldEditTest = FIELDTITLE + FIELDREQUIRED
                J += 1

                DataEntryFieldDefArray(J).FieldLabel = "Owner:"
                DataEntryFieldDefArray(J).FieldInitialValue = myObject.InitialOwner
                DataEntryFieldDefArray(J).FieldType = FIELDTYPECOMBO
                ' Both owner combos are filled from the same person list, and the joint owner is
                ' optional because it lacks FIELDREQUIRED.
                DataEntryFieldDefArray(J).FieldFillListOption = FILLLISTPERSONS 'exclude blank option
                DataEntryFieldDefArray(J).FieldEditTest = FIELDOWNER + FIELDREQUIRED  'this person can't be a joint owner
                J += 1

                DataEntryFieldDefArray(J).FieldLabel = "Joint Owner:"
                DataEntryFieldDefArray(J).FieldInitialValue = myObject.InitialJointOwner
                DataEntryFieldDefArray(J).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(J).FieldFillListOption = FILLLISTPERSONS 'exclude blank option
                DataEntryFieldDefArray(J).FieldEditTest = FIELDOWNER  'this person must exist if not blank
                J += 1

                ' A spacer takes an index slot like any real field, which is why the read-back
                ' code skips indexes 3 and 5.
                DataEntryFieldDefArray(J).FieldAsInteger = 1
                DataEntryFieldDefArray(J).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(J).FieldEditTest = FIELDNONE
                J += 1

                DataEntryFieldDefArray(J).FieldLabel = "This Is A Variable Annuity:"
                ' The check box starts ticked only when the stored flag is True; otherwise its
                ' initial value is left as assigned by the fresh ReDim.
                If myObject.VariableAnnuity Then DataEntryFieldDefArray(J).FieldInitialValue = "1"
                DataEntryFieldDefArray(J).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(J).FieldEditTest = FIELDCHECK
                J += 1

                DataEntryFieldDefArray(J).FieldAsInteger = 1
                DataEntryFieldDefArray(J).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(J).FieldEditTest = FIELDNONE
                J += 1

                DataEntryFieldDefArray(J).FieldLabel = "Description:"
                DataEntryFieldDefArray(J).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(J).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(J).FieldEditTest = FIELDTEXT
                ' J is not incremented after the last field, so it equals the last used index;
                ' here J = 6 keeps indexes 0 to 6, seven entries.
                ReDim Preserve DataEntryFieldDefArray(J)
                LayOutControls(Panel2, S, DataEntryFieldDefArray)

                ' On the first page there is nothing to go back to and nothing to finish, so only
                ' Cancel and More are live.
                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE1
                Return DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1

                ' DataEntryActionCode carries the toolbar button that caused this call.
                Select Case DataEntryActionCode

                    Case DataEntryAction.CancelButton

                        Return DataEntryAction.CANCELLED

                    Case DataEntryAction.BackButton

                    Case DataEntryAction.MoreButton

                        ' When validation fails the page and its controls stay as they are, and
                        ' NextStep is restated so the next button press is handled here again.
                        If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            Return DataEntryAction.WAITFORBUTTON

                        Else
                            'Save the fields to myActiveRecord.
                            J = 0
                            ' Reads back in build order: J goes 0, 1, 2, then jumps by 2 to 4 for
                            ' the check box, then by 2 to 6 for the description.
                            myObject.Title = DataEntryFieldDefArray(J).FieldAsString
                            J += 1
                            myObject.InitialOwner = DataEntryFieldDefArray(J).FieldAsString
                            ' The entered owners become both the initial and the current owners of
                            ' the account.
                            myObject.Owner = myObject.InitialOwner
                            J += 1
                            myObject.InitialJointOwner = DataEntryFieldDefArray(J).FieldAsString
                            myObject.JointOwner = myObject.InitialJointOwner
                            J += 2
                            ' Only a change of annuity kind triggers the reset, so re-saving page
                            ' 1 without toggling the box keeps all later-page values.
                            If myObject.VariableAnnuity <> DataEntryFieldDefArray(J).FieldAsBoolean Then
                                myObject.VariableAnnuity = DataEntryFieldDefArray(J).FieldAsBoolean
                                'So clear some values
                                myObject.StartingValue = -1
                                myObject.StartingContributionValue = -1
                                myObject.AnnuityCommencementYear = -1
                                myObject.AnnuitizationInterestRate = -1
                                'So reset some values
                                myObject.SingleLifeAnnuityPolicy = True
                                myObject.TermCertainAnnuityPolicy = False
                                myObject.ContingentAnnuitantPolicy = False
                                myObject.SingleLifeAnnuityAmount = -1
                                myObject.TermCertainPeriod = -1
                                myObject.TermCertainAmount = -1
                                myObject.ContingentAnnuitantLifeAnnuityAmount = -1
                                myObject.ContingentBeneficiaryPercentage = -1

                            End If
                            ' Keeps NormalAnnuity as the exact opposite of VariableAnnuity after
                            ' every save of page 1.
                            myObject.NormalAnnuity = Not myObject.VariableAnnuity

                            J += 2
                            myObject.Description = DataEntryFieldDefArray(J).FieldAsString

                            'now check for incompatible joint accounts
                            If Len(myObject.InitialJointOwner) > 0 Then
                                If myObject.InitialOwner = "Third Party" Or
                                   myObject.InitialJointOwner = "Third Party" Then
                                    'no thrid party allowed as joint owner
                                    ShowMsgBox("Joint owners must be persons, not a third party.", vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                    'go back to this step
                                    NextStep = DataEntryStep.PROCESSRESPONSE1
                                    Return DataEntryAction.WAITFORBUTTON
                                End If
                            End If


                            ' Only the MoreButton arm routes onward: variable annuities skip the
                            ' income-option page and go to page 3, and all others go to page 2.
                            Select Case DataEntryActionCode
                                Case DataEntryAction.BackButton
                                Case DataEntryAction.MoreButton
                                    If myObject.VariableAnnuity Then
                                        NextStep = DataEntryStep.SETUPPAGE3
                                    Else
                                        NextStep = DataEntryStep.SETUPPAGE2
                                    End If
                                    Return DataEntryAction.RECURSIVE
                                Case DataEntryAction.FinishButton
                            End Select

                        End If

                End Select

            ' Reached only for non-variable annuities; it chooses the income option and records
            ' the purchase cost and start year.
            Case DataEntryStep.SETUPPAGE2

                DataEntryRichTextBox.Rtf = My.Resources.HelpAnnuities2

                'delete any old controls 
                RemoveDataEntryControls(Panel1)

                S = 20
                MsgText = "Enter more information about annuity account """ & myObject.Title & """." & vbNewLine & vbNewLine
                MsgText &= "Please indicate below the annuity income option that you selected." & vbNewLine
                LabelPrompt = CreateLabel(Panel1, MsgText, S, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'create this panel in the middle of panel1
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'create the array of control definitions to be displayed
                S = 7   'vertical bias
                ReDim DataEntryFieldDefArray(50)
                J = 0

                DataEntryFieldDefArray(J).FieldLabel = "Single Life Annuity Policy:"
                ' Option fields get "True" or "False" from CStr, so the stored policy flag decides
                ' which option starts selected.
                DataEntryFieldDefArray(J).FieldInitialValue = CStr(myObject.SingleLifeAnnuityPolicy)
                DataEntryFieldDefArray(J).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(J).FieldEditTest = FIELDOPTION
                J += 1

                DataEntryFieldDefArray(J).FieldLabel = "Term Certain Annuity Policy:"
                DataEntryFieldDefArray(J).FieldInitialValue = CStr(myObject.TermCertainAnnuityPolicy)
                DataEntryFieldDefArray(J).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(J).FieldEditTest = FIELDOPTION
                J += 1

                DataEntryFieldDefArray(J).FieldLabel = "Contingent Annuitant Policy:"
                DataEntryFieldDefArray(J).FieldInitialValue = CStr(myObject.ContingentAnnuitantPolicy)
                DataEntryFieldDefArray(J).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(J).FieldEditTest = FIELDOPTION
                J += 1

                DataEntryFieldDefArray(J).FieldLabel = "Purchase Cost Of Annuity:"
                ' Only a positive stored value is shown, so the -1 set for a new or reset record
                ' leaves the field empty for the user to fill.
                If myObject.StartingContributionValue > 0 Then
                    DataEntryFieldDefArray(J).FieldInitialValue = FormatDollars(myObject.StartingContributionValue, "###,###,###,##0")
                End If
                DataEntryFieldDefArray(J).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(J).FieldEditTest = FIELDMONEY + FIELDREQUIRED
                J += 1

                DataEntryFieldDefArray(J).FieldLabel = "Annuity Commencement Year:"
                If myObject.AnnuityCommencementYear > 0 Then
                    DataEntryFieldDefArray(J).FieldInitialValue = CStr(myObject.AnnuityCommencementYear)
                End If
                DataEntryFieldDefArray(J).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(J).FieldEditTest = FIELDYEAR + FIELDREQUIRED
                ' Five fields, indexes 0 to 4, with J = 4 at the trim.
                ReDim Preserve DataEntryFieldDefArray(J)
                LayOutControls(Panel2, S, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False
                CancelToolStripButton.Enabled = True
                ' Back is live from here on, since page 1 precedes this page.
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE2
                Return DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE2

                Select Case DataEntryActionCode

                    Case DataEntryAction.CancelButton
                        Return DataEntryAction.CANCELLED

                    Case DataEntryAction.BackButton
                        ' Going back does not save this page's entries; page 1 is rebuilt from
                        ' myObject.
                        NextStep = DataEntryStep.SETUPPAGE1
                        Return DataEntryAction.RECURSIVE

                    Case DataEntryAction.MoreButton
                        If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
                            NextStep = DataEntryStep.PROCESSRESPONSE2
                            Return DataEntryAction.WAITFORBUTTON
                        Else
                            'Save the fields to myActiveRecord.
                            J = 0
                            ' Indexes 0 to 2 are the three policy options, 3 is the purchase cost
                            ' and 4 is the start year, matching the build order above.
                            myObject.SingleLifeAnnuityPolicy = DataEntryFieldDefArray(J).FieldAsBoolean
                            J += 1
                            myObject.TermCertainAnnuityPolicy = DataEntryFieldDefArray(J).FieldAsBoolean
                            J += 1
                            myObject.ContingentAnnuitantPolicy = DataEntryFieldDefArray(J).FieldAsBoolean
                            J += 1
                            ' The purchase cost is kept in StartingContributionValue, the same
                            ' property the variable-annuity branch of page 3 edits as the
                            ' contribution value.
                            myObject.StartingContributionValue = DataEntryFieldDefArray(J).FieldAsCurrency
                            J += 1
                            myObject.AnnuityCommencementYear = DataEntryFieldDefArray(J).FieldAsInteger

                            ' Page 3 uses the option flags just saved to decide which detail
                            ' fields to ask for.
                            NextStep = DataEntryStep.SETUPPAGE3
                            Return DataEntryAction.RECURSIVE
                        End If

                End Select

            Case DataEntryStep.SETUPPAGE3

                ' The help text follows the annuity kind, since page 3 asks different questions
                ' for each.
                If myObject.VariableAnnuity Then
                    DataEntryRichTextBox.Rtf = My.Resources.helpannuitiesvariables3
                Else
                    DataEntryRichTextBox.Rtf = My.Resources.HelpAnnuities3
                End If

                'delete any old controls 
                RemoveDataEntryControls(Panel1)

                S = 20
                MsgText = "Enter more information about annuity account """ & myObject.Title & """." & vbNewLine & vbNewLine
                MsgText &= "Please indicate below the details about the annuity income option that you selected." & vbNewLine
                LabelPrompt = CreateLabel(Panel1, MsgText, S, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'create this panel in the middle of panel1
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'create the array of control definitions to be displayed
                S = 7   'vertical bias
                ReDim DataEntryFieldDefArray(50)


                'The type of annuity account defines what is askde here
                Select Case True
                    ' Select Case True takes the first branch whose value is True. A variable
                    ' annuity therefore gets its own fields even though SingleLifeAnnuityPolicy is
                    ' also True after a reset, and among the option flags single life wins over
                    ' term certain and contingent.
                    Case myObject.VariableAnnuity

                        J = 0
                        DataEntryFieldDefArray(J).FieldHasFocus = True
                        DataEntryFieldDefArray(J).FieldLabel = "Starting Total Value Of Account:"
                        If myObject.StartingValue > 0 Then
                            DataEntryFieldDefArray(J).FieldInitialValue = FormatDollars(myObject.StartingValue, "###,###,###,##0")
                        End If
                        DataEntryFieldDefArray(J).FieldType = FIELDTYPENUMBER
                        ' For variable annuities every field on this page is optional; none
                        ' carries FIELDREQUIRED.
                        DataEntryFieldDefArray(J).FieldEditTest = FIELDMONEY
                        J += 1

                        DataEntryFieldDefArray(J).FieldLabel = "Starting Value Of Your Contributions:"
                        If myObject.StartingContributionValue > 0 Then
                            DataEntryFieldDefArray(J).FieldInitialValue = FormatDollars(myObject.StartingContributionValue, "###,###,###,##0")
                        End If
                        DataEntryFieldDefArray(J).FieldType = FIELDTYPENUMBER
                        DataEntryFieldDefArray(J).FieldEditTest = FIELDMONEY
                        J += 1

                        DataEntryFieldDefArray(J).FieldLabel = "Annuity Commencement Year (If Any):"
                        If myObject.AnnuityCommencementYear > 0 Then
                            DataEntryFieldDefArray(J).FieldInitialValue = CStr(myObject.AnnuityCommencementYear)
                        End If
                        DataEntryFieldDefArray(J).FieldType = FIELDTYPENUMBER
                        DataEntryFieldDefArray(J).FieldEditTest = FIELDYEAR
                        J += 1

                        DataEntryFieldDefArray(J).FieldLabel = "Assumed Annuitization Interest Rate:"
                        If myObject.AnnuitizationInterestRate > 0 Then
                            DataEntryFieldDefArray(J).FieldInitialValue = FormatPercent(myObject.AnnuitizationInterestRate)
                        End If
                        DataEntryFieldDefArray(J).FieldType = FIELDTYPEPERCENT
                        ' J stays at 3 here, so the trim below keeps four fields.
                        DataEntryFieldDefArray(J).FieldEditTest = FIELDPERCENT

                    ' Each income option asks only for its own amounts; single life has one field,
                    ' leaving J = 0.
                    Case myObject.SingleLifeAnnuityPolicy

                        J = 0
                        DataEntryFieldDefArray(J).FieldHasFocus = True
                        DataEntryFieldDefArray(J).FieldLabel = "Single Life Annuity Amount:"
                        If myObject.SingleLifeAnnuityAmount > 0 Then
                            DataEntryFieldDefArray(J).FieldInitialValue = FormatDollars(myObject.SingleLifeAnnuityAmount, "###,###,###,##0")
                        End If
                        DataEntryFieldDefArray(J).FieldType = FIELDTYPENUMBER
                        DataEntryFieldDefArray(J).FieldEditTest = FIELDMONEY + FIELDREQUIRED

                    Case myObject.TermCertainAnnuityPolicy

                        J = 0
                        DataEntryFieldDefArray(J).FieldHasFocus = True
                        DataEntryFieldDefArray(J).FieldLabel = "Term Certain Period:"
                        If myObject.TermCertainPeriod > 0 Then
                            ' Format with no pattern renders the stored period as plain digits.
                            DataEntryFieldDefArray(J).FieldInitialValue = Format(myObject.TermCertainPeriod)
                        End If
                        DataEntryFieldDefArray(J).FieldType = FIELDTYPENUMBER
                        DataEntryFieldDefArray(J).FieldEditTest = FIELDPERIOD + FIELDREQUIRED
                        J += 1

                        DataEntryFieldDefArray(J).FieldLabel = "Term Certain Annuity Amount:"
                        If myObject.TermCertainAmount > 0 Then
                            DataEntryFieldDefArray(J).FieldInitialValue = FormatDollars(myObject.TermCertainAmount, "###,###,###,##0")
                        End If
                        DataEntryFieldDefArray(J).FieldType = FIELDTYPENUMBER
                        DataEntryFieldDefArray(J).FieldEditTest = FIELDMONEY + FIELDREQUIRED

                    Case myObject.ContingentAnnuitantPolicy

                        J = 0
                        DataEntryFieldDefArray(J).FieldHasFocus = True
                        DataEntryFieldDefArray(J).FieldLabel = "Contingent Policy Life Annuity Amount:"
                        If myObject.ContingentAnnuitantLifeAnnuityAmount > 0 Then
                            DataEntryFieldDefArray(J).FieldInitialValue = FormatDollars(myObject.ContingentAnnuitantLifeAnnuityAmount, "###,###,###,##0")
                        End If
                        DataEntryFieldDefArray(J).FieldType = FIELDTYPENUMBER
                        DataEntryFieldDefArray(J).FieldEditTest = FIELDMONEY + FIELDREQUIRED
                        J += 1

                        DataEntryFieldDefArray(J).FieldLabel = "Contingent Beneficiary Percentage:"
                        If myObject.ContingentBeneficiaryPercentage > 0 Then
                            DataEntryFieldDefArray(J).FieldInitialValue = FormatPercent(myObject.ContingentBeneficiaryPercentage)
                        Else
                            ' The else branch sets the field to an explicit empty string rather
                            ' than relying on a freshly dimensioned slot.
                            DataEntryFieldDefArray(J).FieldInitialValue = ""
                        End If
                        DataEntryFieldDefArray(J).FieldType = FIELDTYPEPERCENT
                        DataEntryFieldDefArray(J).FieldEditTest = FIELDPERCENT + FIELDREQUIRED

                End Select

                ' The trim size follows the branch taken: variable J = 3 gives 4 fields, single
                ' life J = 0 gives 1, and term certain or contingent J = 1 gives 2.
                ReDim Preserve DataEntryFieldDefArray(J)
                LayOutControls(Panel2, S, DataEntryFieldDefArray)

                ' This page can end data entry, so Finish is enabled and More is turned off.
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE3
                Return DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE3

                Select Case DataEntryActionCode

                    Case DataEntryAction.CancelButton
                        Return DataEntryAction.CANCELLED

                    Case DataEntryAction.BackButton
                        ' Back mirrors the forward route: variable annuities came straight from
                        ' page 1, others from page 2.
                        If myObject.VariableAnnuity Then
                            NextStep = DataEntryStep.SETUPPAGE1
                        Else
                            NextStep = DataEntryStep.SETUPPAGE2
                        End If
                        Return DataEntryAction.RECURSIVE

                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton
                        ' More and Finish share validation and saving; only the final Select Case
                        ' below separates them.
                        If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
                            NextStep = DataEntryStep.PROCESSRESPONSE3
                            Return DataEntryAction.WAITFORBUTTON
                        Else
                            'Save the fields to myActiveRecord.
                            Select Case True
                                ' Uses the same Select Case True order as the setup branch, so the
                                ' branch read here matches the fields laid out on the page.
                                Case myObject.VariableAnnuity

                                    J = 0
                                    myObject.StartingValue = DataEntryFieldDefArray(J).FieldAsCurrency
                                    J += 1
                                    myObject.StartingContributionValue = DataEntryFieldDefArray(J).FieldAsCurrency
                                    J += 1
                                    myObject.AnnuityCommencementYear = DataEntryFieldDefArray(J).FieldAsInteger
                                    J += 1
                                    myObject.AnnuitizationInterestRate = DataEntryFieldDefArray(J).FieldAsSingle
                                    'check for anomalies
                                    If myObject.AnnuityCommencementYear > 0 Then
                                        'check for interest rate
                                        If myObject.AnnuitizationInterestRate <= 0 Then
                                            ' A commencement year with no positive rate is
                                            ' refused. For example, year 2030 with the rate read
                                            ' as 0 or -1 shows this message and keeps the page
                                            ' open, although the four values are already stored in
                                            ' myObject.
                                            MsgText = "You have specified that your variable annuity is annuitized "
                                            MsgText &= "in " & Format(myObject.AnnuityCommencementYear) & ", but you "
                                            MsgText &= "have mistakenly not specified the interest rate for Forecaster to use when "
                                            MsgText &= "calculating the annuity payments. Please specify the assumed interest rate to use."
                                            ShowMsgBox(MsgText, vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                            NextStep = DataEntryStep.PROCESSRESPONSE3
                                            Return DataEntryAction.WAITFORBUTTON
                                        End If
                                    End If

                                Case myObject.SingleLifeAnnuityPolicy

                                    J = 0
                                    ' Each option branch stores only its own amounts; the other
                                    ' options' amounts are left as they were.
                                    myObject.SingleLifeAnnuityAmount = DataEntryFieldDefArray(J).FieldAsCurrency

                                Case myObject.TermCertainAnnuityPolicy

                                    J = 0
                                    myObject.TermCertainPeriod = DataEntryFieldDefArray(J).FieldAsInteger
                                    J += 1
                                    myObject.TermCertainAmount = DataEntryFieldDefArray(J).FieldAsCurrency

                                Case myObject.ContingentAnnuitantPolicy

                                    J = 0
                                    myObject.ContingentAnnuitantLifeAnnuityAmount = DataEntryFieldDefArray(J).FieldAsCurrency
                                    J += 1
                                    myObject.ContingentBeneficiaryPercentage = DataEntryFieldDefArray(J).FieldAsSingle

                            End Select

                            ' Finish ends the wizard here, while a More action leads to the
                            ' account-specific rate page.
                            Select Case DataEntryActionCode
                                Case DataEntryAction.BackButton
                                Case DataEntryAction.MoreButton
                                    NextStep = DataEntryStep.SETUPPAGE4
                                    Return DataEntryAction.RECURSIVE
                                Case DataEntryAction.FinishButton
                                    Return DataEntryAction.FINISHED
                            End Select

                        End If

                End Select

            Case DataEntryStep.SETUPPAGE4


                ' Page 4 overrides the plan's global rates for this one account.
                DataEntryRichTextBox.Rtf = My.Resources.HelpAnnuities4

                'delete any old controls 
                RemoveDataEntryControls(Panel1)

                S = 20
                MsgText = "Enter more information about annuity account """ & myObject.Title & """."
                ' The earnings-rate paragraphs appear only for variable annuities, matching the
                ' two extra fields added below for them.
                If myObject.VariableAnnuity Then
                    MsgText &= vbNewLine & vbNewLine
                    MsgText &= "You will be asked to estimate the yearly earnings percentage rate and standard deviation for " &
                               "all your investment accounts. These are the plan's global values that will be applied to each account, unless you indicate differently here."
                    MsgText &= vbNewLine & vbNewLine
                    MsgText &= "If the earnings rate in this annuity account is different than the global earnings rate, indicate " &
                               "this specific rate below. If the standard deviation of this earnings rate is different than the global value, indicate this specific value below."
                End If
                MsgText &= vbNewLine & vbNewLine
                MsgText &= "You will be asked to estimate the effective income tax rate for all your investment accounts. " &
                           "This is the plan's global tax rate that will be applied to each account, unless you indicate differently."
                MsgText &= vbNewLine & vbNewLine
                MsgText &= "If the tax rate for this annuity account is different than the global tax rate, indicate this specific rate below."
                MsgText &= vbNewLine
                LabelPrompt = CreateLabel(Panel1, MsgText, S, 30, Panel1.Width - 60, ContentAlignment.TopLeft)

                'create this panel in the middle of panel1
                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                'create the array of control definitions to be displayed
                S = 7   'vertical bias
                ReDim DataEntryFieldDefArray(50)
                J = 0

                ' The two earnings fields come first when present, which shifts the tax fields. A
                ' variable annuity has the federal rate at index 2 and state at 3; any other
                ' annuity has them at 0 and 1.
                If myObject.VariableAnnuity Then
                    DataEntryFieldDefArray(J).FieldHasFocus = True
                    DataEntryFieldDefArray(J).FieldLabel = "Specific Earnings Percentage Rate:"
                    If myObject.SpecificROIForThisAccount = -1 Then
                        DataEntryFieldDefArray(J).FieldInitialValue = ""
                    Else
                        DataEntryFieldDefArray(J).FieldInitialValue = FormatPercent(myObject.SpecificROIForThisAccount)
                    End If
                    DataEntryFieldDefArray(J).FieldType = FIELDTYPEPERCENT
                    DataEntryFieldDefArray(J).FieldEditTest = FIELDPERCENT
                    J += 1

                    DataEntryFieldDefArray(J).FieldLabel = "Specific Earnings Standard Deviation:"
                    ' The deviation is shown only when both it and the specific rate are set, so a
                    ' deviation with no rate starts empty.
                    If myObject.SpecificROIForThisAccount = -1 Or myObject.SpecificSDForThisAccountROI = -1 Then
                        DataEntryFieldDefArray(J).FieldInitialValue = ""
                    Else
                        DataEntryFieldDefArray(J).FieldInitialValue = FormatPercent(myObject.SpecificSDForThisAccountROI)
                    End If
                    DataEntryFieldDefArray(J).FieldType = FIELDTYPEPERCENT
                    DataEntryFieldDefArray(J).FieldEditTest = FIELDPERCENT
                    J += 1
                End If

                DataEntryFieldDefArray(J).FieldLabel = "Specific Federal Income Tax Rate:"
                If myObject.SpecificFedTaxRateForThisAccount = -1 Then
                    DataEntryFieldDefArray(J).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(J).FieldInitialValue = FormatPercent(myObject.SpecificFedTaxRateForThisAccount)
                End If
                DataEntryFieldDefArray(J).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(J).FieldEditTest = FIELDPERCENT
                J += 1

                DataEntryFieldDefArray(J).FieldLabel = "Specific State Income Tax Rate:"
                If myObject.SpecificStateTaxRateForThisAccount = -1 Then
                    DataEntryFieldDefArray(J).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(J).FieldInitialValue = FormatPercent(myObject.SpecificStateTaxRateForThisAccount)
                End If
                DataEntryFieldDefArray(J).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(J).FieldEditTest = FIELDPERCENT
                ' J ends at 3 for a variable annuity and at 1 otherwise, giving four or two
                ' fields.
                ReDim Preserve DataEntryFieldDefArray(J)
                LayOutControls(Panel2, S, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE4
                Return DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE4

                Select Case DataEntryActionCode

                    Case DataEntryAction.CancelButton
                        Return DataEntryAction.CANCELLED

                    Case DataEntryAction.BackButton
                        ' Back to page 3 discards this page's entries; page 3 is rebuilt from
                        ' myObject.
                        NextStep = DataEntryStep.SETUPPAGE3
                        Return DataEntryAction.RECURSIVE

                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton
                        If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
                            NextStep = DataEntryStep.PROCESSRESPONSE4
                            Return DataEntryAction.WAITFORBUTTON
                        Else

                            'Save the fields to myActiveRecord.
                            J = 0
                            ' J starts at 0, and the variable branch advances it by 2 so the tax
                            ' reads below land on the right indexes in both layouts.
                            If myObject.VariableAnnuity Then
                                'Test for inconsistencies
                                Dim X As Decimal = DataEntryFieldDefArray(0).FieldAsSingle
                                ' Indexes 0 and 1 are the specific rate and deviation, valid here
                                ' only because this branch runs for variable annuities.
                                Dim y As Decimal = DataEntryFieldDefArray(1).FieldAsSingle
                                ' A negative rate counts as absent and a non-negative deviation as
                                ' present. With X = -1 and y = 0.02 the message appears, while X =
                                ' 0.05 with y = -1 passes.
                                If y >= 0 And X < 0 Then
                                    MsgText = "You mistakenly have specified a standard deviation without a corresponding specific earnings rate."
                                    ShowMsgBox(MsgText, vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                    NextStep = DataEntryStep.PROCESSRESPONSE4
                                    Return DataEntryAction.WAITFORBUTTON

                                End If
                                ' The earnings values are stored only after the consistency check
                                ' passes, so a rejected page leaves the previous values in
                                ' myObject.
                                myObject.SpecificROIForThisAccount = DataEntryFieldDefArray(J).FieldAsSingle
                                J += 1
                                myObject.SpecificSDForThisAccountROI = DataEntryFieldDefArray(J).FieldAsSingle
                                J += 1
                            End If

                            ' Federal and state rates are read at J and J + 1, that is 0 and 1 or
                            ' 2 and 3 depending on the annuity kind.
                            myObject.SpecificFedTaxRateForThisAccount = DataEntryFieldDefArray(J).FieldAsSingle
                            J += 1
                            myObject.SpecificStateTaxRateForThisAccount = DataEntryFieldDefArray(J).FieldAsSingle

                            ' More and Finish both end the wizard here, since there is no later
                            ' page.
                            Return DataEntryAction.FINISHED

                        End If

                End Select

        End Select

    End Function


#End Region

End Class
