' Runs the person page of a step-driven data-entry form. On the setup step it picks prompt and
' help text from how many principals exist, builds a field-definition array, lays it out inside a
' nested panel and waits for a toolbar button. On the response step it validates the entries,
' copies them back into myObject and rejects a non-principal marked as a fund source or given an
' expense reduction. NextStep carries the state from one call to the next. DataEntryFieldDefArray
' is shared by both steps, so the field order written during setup must match the order read back.
#Region "Imports"

Imports System.Deployment.Application

#End Region
Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

#Region "Private data"

#End Region

#Region "Data entry - person"

    ''' <summary>
    ''' Each call handles the step named by NextStep. Every WAITFORBUTTON return first sets NextStep
    ''' to PROCESSRESPONSE1, so the following call handles the button press and never rebuilds the
    ''' page.
    ''' </summary>
    Private Function DataEntryForPerson() As DataEntryAction

        Dim Prompt As String
        Dim YPos As Integer
        Dim FieldCount As Integer
        Dim Height As Integer
        Dim Counter As Integer

        Select Case NextStep

            Case DataEntryStep.SETUPPAGE1
                Me.Text = "Forecaster Data Entry - Person Data"
                ' An empty Title marks a new person, and only then are principals counted and
                ' defaults set. For example, with 0 or 1 principals already present, a new person
                ' starts as a spouse and a fund source; with 2 or more, those flags keep their
                ' current values. An existing person reuses the PrincipalCount already stored on
                ' myObject.
                If Len(myObject.Title) = 0 Then
                    InitialEmptyForm = True
                    myObject.PrincipalCount = CountPrincipals(False)
                    If myObject.PrincipalCount < 2 Then
                        myObject.IsASpouse = True
                        myObject.IsASourceOfPayoutFunds = True
                    End If
                Else
                    ' InitialEmptyForm later keeps the birth date field blank for a new person, so
                    ' an unset BirthDate is not shown as a formatted date.
                    InitialEmptyForm = False
                End If
                myObject.OwnerDetailsObject = Nothing
                RemoveDataEntryControls(Panel1)
                ' PROMPTS
                YPos = 20
                ' A count of 0 asks for the first principal and 1 asks for a spouse; both use the
                ' same help text. A count of 2 or more asks for any other person and shows
                ' different help.
                If myObject.PrincipalCount = 0 Then
                    Prompt = "Please identify a principal person of the forecast."
                    Prompt = Prompt & vbCrLf & vbCrLf
                    Prompt = Prompt & "A principal person is one whose accounts can be used as sources of yearly living expenses, and whose estate will be passed on to a spouse or other heirs."
                    DataEntryRichTextBox.Rtf = My.Resources.HelpPersons1
                ElseIf myObject.PrincipalCount = 1 Then
                    Prompt = "If there is a spouse, please identify the second principal person of the forecast. If there is no spouse, you may identify an heir or a beneficiary."
                    Prompt = Prompt & vbCrLf & vbCrLf
                    Prompt = Prompt & "A second principal person is one whose accounts also can be used as sources of yearly living expenses, and whose estate can be passed on to the other principal without estate taxes."
                    DataEntryRichTextBox.Rtf = My.Resources.HelpPersons1
                Else
                    Prompt = "Please identify another person involved in the forecast."
                    Prompt = Prompt & vbCrLf & vbCrLf
                    Prompt = Prompt & "You may identify an heir or a beneficiary."
                    DataEntryRichTextBox.Rtf = My.Resources.HelpPersons2
                End If
                Prompt = Prompt & vbCrLf
                ' The label spans the panel width less 30 pixels on each side. Panel2 is created
                ' relative to the label, and the fields are placed inside Panel2, so YPos restarts
                ' at 7 in Panel2's own coordinates.
                LabelPrompt = CreateLabel(Panel1, Prompt, YPos, 30, Panel1.Width - 60, ContentAlignment.TopLeft)
                Height = LabelPrompt.Height
                YPos = YPos + Height + 7
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                YPos = 7
                ' DATA ENTRY FIELDS
                ReDim DataEntryFieldDefArray(50)
                FieldCount = 0
                ' Indices are 0 name, 1 birth date and 2 life expectancy. When fewer than two
                ' principals exist, indices 3 to 6 hold the spouse, fund-source and disabled
                ' checkboxes and the reduction percentage, followed by the spacer and the
                ' description.
                DataEntryFieldDefArray(FieldCount).FieldHasFocus = True
                DataEntryFieldDefArray(FieldCount).FieldLabel = "Person's Name:"
                DataEntryFieldDefArray(FieldCount).FieldInitialValue = myObject.Title
                DataEntryFieldDefArray(FieldCount).FieldType = FIELDTYPETEXT
                DataEntryFieldDefArray(FieldCount).FieldEditTest = FIELDTITLE + FIELDREQUIRED
                FieldCount = FieldCount + 1
                DataEntryFieldDefArray(FieldCount).FieldLabel = "Birth Date:"
                If Not InitialEmptyForm Then DataEntryFieldDefArray(FieldCount).FieldInitialValue = Format(myObject.BirthDate, "MMM d yyyy")
                DataEntryFieldDefArray(FieldCount).FieldType = FIELDTYPEDATE
                DataEntryFieldDefArray(FieldCount).FieldEditTest = FIELDDATE + FIELDREQUIRED
                FieldCount = FieldCount + 1
                DataEntryFieldDefArray(FieldCount).FieldLabel = "Age At End Of Life Expectancy:"
                ' The three format sections are positive, negative (empty, so the positive format
                ' is used) and zero. Digits other than 0 print literally, so 0 displays as "85"
                ' and 92 displays as "92". A negative value fails the guard and leaves the field
                ' blank.
                If myObject.LifeExpectancy >= 0 Then DataEntryFieldDefArray(FieldCount).FieldInitialValue = Format(myObject.LifeExpectancy, "###;;85")
                DataEntryFieldDefArray(FieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(FieldCount).FieldEditTest = FIELDAGE + FIELDREQUIRED
                ' The same PrincipalCount < 2 test is repeated when values are read back, which
                ' keeps the read indices aligned with these written positions.
                If myObject.PrincipalCount < 2 Then
                    FieldCount = FieldCount + 1
                    DataEntryFieldDefArray(FieldCount).FieldLabel = "This Person Is A Principal (Spouse):"
                    If myObject.IsASpouse Then DataEntryFieldDefArray(FieldCount).FieldInitialValue = "True"
                    DataEntryFieldDefArray(FieldCount).FieldType = FIELDTYPECHECK
                    DataEntryFieldDefArray(FieldCount).FieldEditTest = FIELDCHECK
                    FieldCount = FieldCount + 1
                    DataEntryFieldDefArray(FieldCount).FieldLabel = "Is A Source Of Expense Funds:"
                    If myObject.IsASourceOfPayoutFunds Then DataEntryFieldDefArray(FieldCount).FieldInitialValue = "True"
                    DataEntryFieldDefArray(FieldCount).FieldType = FIELDTYPECHECK
                    DataEntryFieldDefArray(FieldCount).FieldEditTest = FIELDCHECK
                    FieldCount = FieldCount + 1
                    DataEntryFieldDefArray(FieldCount).FieldLabel = "Is Totally And Permanently Disabled:"
                    If myObject.IsDisabled Then DataEntryFieldDefArray(FieldCount).FieldInitialValue = "True"
                    DataEntryFieldDefArray(FieldCount).FieldType = FIELDTYPECHECK
                    DataEntryFieldDefArray(FieldCount).FieldEditTest = FIELDCHECK
                    FieldCount = FieldCount + 1
                    DataEntryFieldDefArray(FieldCount).FieldLabel = "At Death, Reduce Total Retirement Expenses By This Percentage:"
                    ' A negative rate is treated as unset and shown as an empty field instead of a
                    ' negative percentage.
                    If myObject.ExpensesReductionRate >= 0 Then
                        DataEntryFieldDefArray(FieldCount).FieldInitialValue = FormatPercent(myObject.ExpensesReductionRate)
                    Else
                        DataEntryFieldDefArray(FieldCount).FieldInitialValue = ""
                    End If
                    DataEntryFieldDefArray(FieldCount).FieldType = FIELDTYPEPERCENT
                    DataEntryFieldDefArray(FieldCount).FieldEditTest = FIELDPERCENT
                End If
                FieldCount = FieldCount + 1
                DataEntryFieldDefArray(FieldCount).FieldAsInteger = 1
                ' The spacer takes an array slot like any other field, so the read-back code must
                ' step over it to reach the description.
                DataEntryFieldDefArray(FieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(FieldCount).FieldEditTest = FIELDNONE
                FieldCount = FieldCount + 1
                DataEntryFieldDefArray(FieldCount).FieldLabel = "Description:"
                DataEntryFieldDefArray(FieldCount).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(FieldCount).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(FieldCount).FieldEditTest = FIELDTEXT
                ReDim Preserve DataEntryFieldDefArray(FieldCount)
                LayOutControls(Panel2, YPos, DataEntryFieldDefArray)
                ' Finish and Cancel are the only active buttons because the person entry has a
                ' single page, with no Back or More.
                Me.FinishToolStripButton.Enabled = True
                Me.CancelToolStripButton.Enabled = True
                Me.BackToolStripButton.Enabled = False
                Me.MoreToolStripButton.Enabled = False
                Me.ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE1
                Return DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1
                ' Code 2 cancels at once. Code 5 validates the entries and, if they pass, stores
                ' them.
                Select Case DataEntryActionCode
                    Case 2
                        Return DataEntryAction.CANCELLED
                    Case 5
                        ' If validation fails, the step stays at PROCESSRESPONSE1 and the same
                        ' controls remain on screen for correction.
                        If Not TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) Then
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            Return DataEntryAction.WAITFORBUTTON
                        Else
                            Counter = 0
                            myObject.Title = DataEntryFieldDefArray(Counter).FieldAsString
                            Counter = Counter + 1
                            myObject.BirthDate = DataEntryFieldDefArray(Counter).FieldAsDate
                            Counter = Counter + 1
                            ' The FieldAs* values read here are taken as filled by TestDataEntered
                            ' during the successful validation just above.
                            myObject.LifeExpectancy = DataEntryFieldDefArray(Counter).FieldAsInteger
                            If myObject.PrincipalCount < 2 Then
                                Counter = Counter + 1
                                myObject.IsASpouse = DataEntryFieldDefArray(Counter).FieldAsBoolean
                                Counter = Counter + 1
                                myObject.IsASourceOfPayoutFunds = DataEntryFieldDefArray(Counter).FieldAsBoolean
                                Counter = Counter + 1
                                myObject.IsDisabled = DataEntryFieldDefArray(Counter).FieldAsBoolean
                                Counter = Counter + 1
                                myObject.ExpensesReductionRate = DataEntryFieldDefArray(Counter).FieldAsSingle
                            End If
                            ' The first increment moves onto the spacer and the second onto the
                            ' description. With the principal fields that is 6 to 7 to 8; without
                            ' them it is 2 to 3 to 4.
                            Counter = Counter + 1
                            Counter = Counter + 1
                            myObject.Description = DataEntryFieldDefArray(Counter).FieldAsString
                            ' These rules are checked after the values are already written into
                            ' myObject, so a rejected entry leaves the object holding the edited
                            ' values while the page waits. When the principal fields were hidden,
                            ' the checks use the flags myObject already had.
                            If myObject.IsASourceOfPayoutFunds And Not myObject.IsASpouse Then
                                ShowMsgBox("You mistakenly have specified a person as a source of expense funds who is not a principal. Only principals can be sources of funds for your plan.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                Return DataEntryAction.WAITFORBUTTON
                            ElseIf myObject.ExpensesReductionRate > 0 And Not myObject.IsASpouse Then
                                ShowMsgBox("You mistakenly have specified a reduction of expense funds at the death of a person who is not a principal. Only principals extract expenses from your plan.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                                NextStep = DataEntryStep.PROCESSRESPONSE1
                                Return DataEntryAction.WAITFORBUTTON
                            Else
                                Return DataEntryAction.FINISHED
                            End If
                        End If
                End Select

        End Select

    End Function

#End Region

End Class
