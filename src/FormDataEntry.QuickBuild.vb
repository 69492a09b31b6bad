' Runs a nine-page quick plan wizard as a state machine driven by NextStep. Each SETUPPAGE step
' loads a help text, builds a prompt label and a list of field definitions in
' DataEntryFieldDefArray, lays them out, sets NextStep to its own PROCESSRESPONSE step and returns
' WAITFORBUTTON. Each PROCESSRESPONSE step reads DataEntryActionCode, validates the fields with
' TestDataEntered and copies the values back into myObject by array index. It then cancels,
' finishes, or points NextStep at the previous or next setup step and returns RECURSIVE. The setup
' and response halves of a page must agree on every index, including the spacer and section-head
' slots that the response code steps over. myObject.IsMarried, written on page one, decides on
' later pages whether spouse slots exist and whether they are read; the ControlChars import lets
' CrLf be written unqualified.
Imports Microsoft.VisualBasic.ControlChars

Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Does one step per call. NextStep and DataEntryActionCode are form-level state read on entry,
    ''' and NextStep is written before most returns so that the next call continues from where this
    ''' one stopped. In a PROCESSRESPONSE step, an action code that matches no branch assigns no
    ''' result. The function then returns the default value of DataEntryAction and leaves NextStep
    ''' as it was, so the same response step runs again on the next call.
    ''' </summary>
    Private Function DataEntryForQuickBuild() As DataEntryAction
        ' Running index into DataEntryFieldDefArray. In a setup step it ends as the last used
        ' index, which then becomes the array's upper bound. In a response step it is advanced
        ' over the same slots so that it lands on each input field in turn.
        Dim lFieldCount As Integer
        Dim lLabelHeight As Integer
        ' Vertical offset passed first to CreateLabel for the prompt, as 20 in Panel1, and then to
        ' LayoutControls. It is reset to 7 for fields laid out inside Panel2. Page four keeps 20
        ' because it lays fields directly into Panel1.
        Dim lColumnTopSpacing As Integer
        Dim lPromptString As String

        ' Each setup step always hands over to its matching response step. A response step either
        ' redisplays itself on failed validation, moves to an adjacent setup step, or ends the
        ' wizard with CANCELLED or FINISHED.
        Select Case NextStep                                    'set up screen for required action

            Case DataEntryStep.SETUPPAGE1
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild1       'highlight appropriate section of Users Guide
                ' Only page one sets the window caption. Every later page, including one reached
                ' by going back, keeps this caption.
                Me.Text = "Forecaster Data Entry - Quick Plan Data"
                ' Every setup step calls this first, before creating its label or fields, so
                ' controls of the page shown before are dealt with before the new page is built.
                ModuleDataEntryRoutines.RemoveDataEntryControls(Panel1)
                lColumnTopSpacing = 20
                ' The prompt is built piece by piece. Each CrLf pair leaves a blank line between
                ' paragraphs, and the single CrLf at the end adds one more line to the label.
                lPromptString = "Quickly Build A Plan For Your Retirement Forecast"
                lPromptString = lPromptString & CrLf & CrLf
                lPromptString = lPromptString & "Plan your retirement spending to make sure your wealth provides for your desired life style."
                lPromptString = lPromptString & CrLf & CrLf
                lPromptString = lPromptString & "Test your expectations here. Plot your retirement cashflow. " & "Your assumptions are used with the financial data you enter " & "in the following pages to calculate your retirement forecast." & " Can you fund your desired retirement life style and not run out of money too soon, or not leave too much after you die?"
                lPromptString = lPromptString & CrLf & CrLf
                lPromptString = lPromptString & "Start here and continue with each screen to enter the neccessay " & "information for your retirement forecast. The resulting plan will get you started with your analysis. " & "You can always add more detail later."
                lPromptString = lPromptString & CrLf & CrLf
                lPromptString = lPromptString & "This screen asks if you are married. If you are, you will be " & "asked for your spouse's information as well as your own."
                lPromptString = lPromptString & crlf
                ' The label starts at offset 20 from the top and 30 from the left, with a width 60
                ' less than Panel1. For an 800 pixel wide panel that gives 740. The returned label
                ' is kept in LabelPrompt because CreatePanel2 needs it next.
                LabelPrompt = ModuleDataEntryRoutines.CreateLabel(Panel1,lPromptString,lcolumntopspacing,30,Panel1.width-60,ContentAlignment.TopLeft)
                lLabelHeight = LabelPrompt.Height
                ' Fields for this page go into the panel that CreatePanel2 builds from Panel1 and
                ' the prompt label. That is why the top offset drops from 20 to 7 right after this
                ' call.
                Panel2 = ModuleDataEntryRoutines.CreatePanel2(Panel1,labelprompt)
                lColumnTopSpacing = 7

                ' ReDim without Preserve replaces the array, so no definition from the previous
                ' page survives and every slot starts with default values. A page that needed an
                ' index above 50 would raise IndexOutOfRangeException before the shrink below.
                ReDim DataEntryFieldDefArray(50)        'set array to maximum number of fields on screen     (change this if more than 50 fields are required)
                ' Page one uses five slots: 0 payout year, 1 spacer, 2 married check, 3 spacer and
                ' 4 plan description. PROCESSRESPONSE1 reads slots 0, 2 and 4 and depends on this
                ' exact order.
                lFieldCount = 0

                ' Each page sets FieldHasFocus on exactly one entry, the first input field. On
                ' pages that open with a section head or spacer, this is slot 1 or 2 rather than
                ' 0.
                DataEntryFieldDefArray(lFieldCount).FieldHasFocus = True
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Retirement Payout Start Year:"
                ' A stored year of zero or less leaves FieldInitialValue unset, so the field opens
                ' blank instead of showing 0.
                If myObject.Parameters.PlanPayoutStartYear > 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = CStr(MyObject.Parameters.PlanPayoutStartYear)
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                ' Checks are combined by adding the edit-test constants, here a year test plus a
                ' required test. Optional fields elsewhere carry the single constant without
                ' FIELDREQUIRED.
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDYEAR + FIELDREQUIRED
                lFieldCount = lFieldCount + 1                    'then add key field
                ' A spacer has no label, only a FieldAsInteger value, the FIELDTYPESPACER type and
                ' the FIELDNONE edit test. It still occupies an index, and the response code must
                ' skip that index.
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 1
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "I Am Married:"
                ' The check opens ticked only when IsMarried is True, with the string "True" as
                ' its initial value. Otherwise the initial value stays at its default.
                If myObject.IsMarried = True Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "True"
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDCHECK
                lFieldCount = lFieldCount + 1                    'then add key field
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 1
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Plan's Description:"
                ' The description is read from, and later written back to, item 1 of
                ' ObjectRoutines.ParametersCollection, not myObject.Parameters. The payout year
                ' above and below goes through myObject.Parameters instead.
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ObjectRoutines.ParametersCollection.ITem(1).Title
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDTEXT
                ' Shrinks the array to lFieldCount + 1 entries, upper bound 4 on this page.
                ' LayoutControls and TestDataEntered therefore receive only the slots that were
                ' filled in.
                ReDim Preserve DataEntryFieldDefArray(lFieldCount)    'just leave what has been filled in
                ' The controls are built from these definitions. After TestDataEntered has run,
                ' the response step reads FieldAsInteger, FieldAsBoolean and FieldAsString from
                ' these same entries.
                ModuleDataEntryRoutines.LayoutControls(Panel2,lcolumntopspacing,DataEntryFieldDefArray)

                ' Back is disabled on this page only, and PROCESSRESPONSE1 has no branch for code
                ' 3. Finish stays disabled on every page except the summary page.
                FinishToolStripButton.Enabled = False                'just leave as is
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                ' Setting NextStep before returning WAITFORBUTTON makes the next call, made once
                ' an action code is set, handle the response to this page rather than rebuild it.
                NextStep = DataEntryStep.PROCESSRESPONSE1
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1

                ' Code 2 cancels without saving anything from this page. Codes 4 and 5 validate
                ' and save, then either move on or finish. Code 3 has no branch here, unlike on
                ' every later page.
                Select Case DataEntryActionCode                                            'process response
                    Case 2
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED

                    Case 4, 5
                        ' Every page passes -1, -1 here. On failure nothing is copied into
                        ' myObject and no setup step runs, so the controls stay on screen with
                        ' what was typed, and the same response step handles the next action.
                        If ModuleDataEntryRoutines.TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE1              '   if test fails, then redisplay 
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                            Exit Function
                        End If

                        lFieldCount = 0                                                        'if test succeeds, save results and continue
                         ' CShort raises OverflowException for values outside -32768 to 32767. A
                         ' year such as 2035 converts, so this line relies on the value having
                         ' passed TestDataEntered.
                         MyObject.Parameters.PlanPayoutStartYear = CShort(DataEntryFieldDefArray(lFieldCount).FieldAsInteger)

                        ' The two increments skip spacer slot 1 and land on the married check at
                        ' slot 2. Adding or removing a definition in SETUPPAGE1 needs the matching
                        ' change in these increments.
                        lFieldCount = lFieldCount + 1  'go to next field
                        lFieldCount = lFieldCount + 1  'go to next field
                        ' Within this method IsMarried is written only here. Every later page uses
                        ' the same flag both to add spouse slots and to read them back, so the two
                        ' sides stay in step.
                        MyObject.IsMarried = DataEntryFieldDefArray(lFieldCount).FieldAsBoolean

                        lFieldCount = lFieldCount + 1  'go to next field
                        lFieldCount = lFieldCount + 1  'go to next field
                        ' Slot 4, reached by skipping spacer slot 3, holds the plan description
                        ' typed on this page.
                        ObjectRoutines.ParametersCollection.ITem(1).Title = DataEntryFieldDefArray(lFieldCount).FieldAsString

                        ' Saving has already happened, so moving on with 4 and finishing with 5
                        ' both keep this page's entries.
                        Select Case DataEntryActionCode
                            Case 4
                                NextStep = DataEntryStep.SETUPPAGE2
                                ' With NextStep set to SETUPPAGE2 and RECURSIVE returned, the next
                                ' call builds page two straight away rather than waiting for
                                ' input.
                                DataEntryForQuickBuild = DataEntryAction.RECURSIVE        '   and setup for the next Step
                            Case 5
                                DataEntryForQuickBuild = DataEntryAction.FINISHED
                        End Select
                End Select

            Case DataEntryStep.SETUPPAGE2
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild2       'highlight appropriate section of Users Guide
                ModuleDataEntryRoutines.RemoveDataEntryControls(Panel1)
                lColumnTopSpacing = 20
                ' The married prompt uses the plural wording. The single prompt gets two extra
                ' CrLf, and both then get one more, so an unmarried prompt ends with three line
                ' breaks and a married one with one.
                If myObject.IsMarried = True Then
                    lPromptString = "Please identify the principal persons of the forecast."
                Else
                    lPromptString = "Please identify the principal person of the forecast."
                    lPromptString = lPromptString & crlf 
                    lPromptString = lPromptString & CrLf
                End If
                lPromptString = lPromptString & CrLf
                LabelPrompt = ModuleDataEntryRoutines.CreateLabel(Panel1,lPromptString,lcolumntopspacing,30,Panel1.width-60,ContentAlignment.TopLeft)
                lLabelHeight = LabelPrompt.Height
                Panel2 = ModuleDataEntryRoutines.CreatePanel2(Panel1,labelprompt)
                lColumnTopSpacing = 7

               ' As on page one, the fresh ReDim clears the previous page's definitions, including
               ' page one's married check and description.
               ReDim DataEntryFieldDefArray(50)        'set array to maximum number of fields on screen     (change this if more than 50 fields are required)
                lFieldCount = 0

                ' Slots are 0 your name, 1 your birth date and 2 your life expectancy. Only when
                ' married they continue with 3 spacer, 4 spouse name, 5 spouse birth date and 6
                ' spouse life expectancy, so the upper bound is 2 or 6.
                DataEntryFieldDefArray(lFieldCount).FieldHasFocus = True
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Your Name:"
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = myObject.Person1.Title
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPETEXT
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDTITLE + FIELDREQUIRED

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Your Birth Date:"
                ' A birth date on or before the date literal leaves the field blank. This also
                ' covers an unset Date, whose default value lies in year 1.
                If myObject.Person1.BirthDate > #1/1/1900# Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = Format$(myObject.Person1.BirthDate, "MMM d yyyy")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPEDATE
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDDATE + FIELDREQUIRED

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Your Age At End Of Life Expectancy:"
                If myObject.Person1.LifeExpectancy >= 0 Then
                    ' The three-section format writes a positive age as plain digits and uses the
                    ' literal 85 for zero, so a stored 0 is offered as 85 and 78 as 78. Negative
                    ' ages never reach the format because of the test above.
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = Format$(myObject.Person1.LifeExpectancy, "###;;85")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDAGE + FIELDREQUIRED

                ' The spouse block adds four slots, so the response step must test the same
                ' IsMarried value before reading past slot 2.
                If myObject.IsMarried = True Then
                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 2
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldLabel = "Spouse's Name:"
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = myObject.Person2.Title
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPETEXT
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDTITLE + FIELDREQUIRED

                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldLabel = "Spouse's Birth Date:"
                    If myObject.Person2.BirthDate > #1/1/1900# Then
                        DataEntryFieldDefArray(lFieldCount).FieldInitialValue = Format$(myObject.Person2.BirthDate, "MMM d yyyy")
                    End If
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPEDATE
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDDATE + FIELDREQUIRED

                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldLabel = "Spouse's Age At End Of Life Expectancy:"
                    If myObject.Person2.LifeExpectancy >= 0 Then
                        DataEntryFieldDefArray(lFieldCount).FieldInitialValue = Format$(myObject.Person2.LifeExpectancy, "###;;85")
                    End If
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDAGE + FIELDREQUIRED
                End If

                ' Upper bound is 2 for a single person and 6 when married, and TestDataEntered
                ' sees only that many entries.
                ReDim Preserve DataEntryFieldDefArray(lFieldCount)    'just leave what has been filled in
                ModuleDataEntryRoutines.LayoutControls(Panel2,lcolumntopspacing,DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False                'just leave as is
                CancelToolStripButton.Enabled = True
                ' From page two on, Back is enabled and each response step handles code 3 by going
                ' to the previous setup step.
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE2
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE2

                Select Case DataEntryActionCode                                            'process response
                    Case 2
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED

                    ' Going back saves nothing from this page. Page one is rebuilt from myObject,
                    ' so anything typed here since the last save is not carried back.
                    Case 3
                        NextStep = DataEntryStep.SETUPPAGE1
                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE

                    Case 4, 5
                        If ModuleDataEntryRoutines.TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE2                '   if test fails, then redisplay 
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                            Exit Function
                        End If

                        ' Your name, birth date and life expectancy sit in consecutive slots 0, 1
                        ' and 2, so single increments are enough here.
                        lFieldCount = 0                                                        'if test succeeds, save results and continue
                        myObject.Person1.Title = DataEntryFieldDefArray(lFieldCount).FieldAsString

                        lFieldCount = lFieldCount + 1
                        myObject.Person1.BirthDate = DataEntryFieldDefArray(lFieldCount).FieldAsDate

                        lFieldCount = lFieldCount + 1
                        ' Life expectancy is stored as a Short through CShort, with the same range
                        ' limit as the years.
                        myObject.Person1.LifeExpectancy = CShort(DataEntryFieldDefArray(lFieldCount).FieldAsInteger)

                        If myObject.IsMarried = True Then

                            ' Two increments skip spacer slot 3 and reach the spouse name at slot
                            ' 4. This holds only because IsMarried has not changed since
                            ' SETUPPAGE2 built the array.
                            lFieldCount = lFieldCount + 1
                            lFieldCount = lFieldCount + 1
                            myObject.Person2.Title = DataEntryFieldDefArray(lFieldCount).FieldAsString
                            ' Names are compared with = after both have already been stored. By
                            ' this point your birth date and life expectancy are saved, while the
                            ' spouse's birth date and life expectancy are not.
                            If myObject.Person1.Title = myObject.Person2.Title Then
                                ' The message quotes the spouse name and that field's label, taken
                                ' from the current slot 4 definition.
                                Call ModuleSubRoutines.ShowMsgBox("You mistakenly have entered the name """ & myObject.Person2.Title & """ for field """ & DataEntryFieldDefArray(lFieldCount).FieldLabel & """, but that name is a duplicate of the other.  " & vbNewLine & "Please change your entry.", vbOKOnly+vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                ' On a duplicate both titles are emptied and the step waits again.
                                ' Nothing is rebuilt, so the fields keep the duplicate text until
                                ' it is changed and submitted again.
                                myObject.Person1.Title = ""
                                myObject.Person2.Title = ""
                                NextStep = DataEntryStep.PROCESSRESPONSE2
                                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                                Exit Function
                            End If

                            lFieldCount = lFieldCount + 1
                            myObject.Person2.BirthDate = DataEntryFieldDefArray(lFieldCount).FieldAsDate

                            lFieldCount = lFieldCount + 1
                            myObject.Person2.LifeExpectancy = CShort(DataEntryFieldDefArray(lFieldCount).FieldAsInteger)

                        End If

                        ' Reached only when the names differ or the person is single; saving is
                        ' already complete for every slot of this page.
                        Select Case DataEntryActionCode
                            Case 4
                                NextStep = DataEntryStep.SETUPPAGE3
                                DataEntryForQuickBuild = DataEntryAction.RECURSIVE        '   and setup for the next Step
                            Case 5
                                DataEntryForQuickBuild = DataEntryAction.FINISHED
                        End Select

                End Select

            Case DataEntryStep.SETUPPAGE3
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild3       'highlight appropriate section of Users Guide
                ModuleDataEntryRoutines.RemoveDataEntryControls(Panel1)
                lColumnTopSpacing = 20
                ' This prompt is a single paragraph with no trailing CrLf, unlike the other pages'
                ' prompts.
                lPromptString = "Enter your assumptions about your retirement expenses here. Your expense assumptions are used with the financial data you enter " & "in the other pages to calculate your retirement forecast."
                LabelPrompt = ModuleDataEntryRoutines.CreateLabel(Panel1,lPromptString,lcolumntopspacing,30,Panel1.width-60,ContentAlignment.TopLeft)
                lLabelHeight = LabelPrompt.Height
                Panel2 = ModuleDataEntryRoutines.CreatePanel2(Panel1,labelprompt)
                lColumnTopSpacing = 7

                ReDim DataEntryFieldDefArray(50)        'set array to maximum number of fields on screen     (change this if more than 50 fields are required)
                ' Slots are 0 spacer, 1 section head, 2 yearly life style amount, 3 spacer, 4
                ' section head, 5 fixed expense amount and 6 years of fixed expenses, so the upper
                ' bound is 6.
                lFieldCount = 0

                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 2
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                ' A section head carries its text in FieldInitialValue and has no label or edit
                ' test.
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Enter below the net, after-tax, cash-in-hand, amount you need for your retirement life style expenses. " & "This amount will be adjusted upwards yearly to compensate for the inflation rate you assume."
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldHasFocus = True                'set focus on first input field
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Yearly dollars needed for retirement life style:"
                ' A zero life style amount is still prefilled through FormatDollars. The fixed
                ' expense amount and its years below are prefilled only when greater than zero.
                If myObject.Parameters.PlanYearlyBuyingPower >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.Parameters.PlanYearlyBuyingPower,"###,###,###,##0")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY + FIELDREQUIRED

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 2
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Enter below the net, after-tax, amount needed for any fixed expenses."
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Yearly dollars needed for fixed expenses:"
                If myObject.CostInstruction.PayinAmount > 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.CostInstruction.PayinAmount,"###,###,###,##0")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                ' Carries FIELDMONEY without FIELDREQUIRED, unlike the life style amount, so the
                ' page's only required field is slot 2.
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Number of years fixed expenses are needed:"
                If myObject.CostInstruction.PayinPeriodYears > 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = CStr(MyObject.CostInstruction.PayinPeriodYears)
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                ' The number of years is checked with FIELDAGE, the same test as the life
                ' expectancy ages on page two.
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDAGE

                ReDim Preserve DataEntryFieldDefArray(lFieldCount)    'just leave what has been filled in
                ModuleDataEntryRoutines.LayoutControls(Panel2,lColumnTopSpacing,DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False                'just leave as is
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE3
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE3

                Select Case DataEntryActionCode                                            'process response
                    Case 2
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED

                    ' Going back clears both names before page two is rebuilt, so its name fields
                    ' open empty. Nothing typed on this page is saved.
                    Case 3
                        myObject.Person1.Title = ""
                        myObject.Person2.Title = ""
                        NextStep = DataEntryStep.SETUPPAGE2
                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE

                    Case 4, 5
                        If ModuleDataEntryRoutines.TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE3                '   if test fails, then redisplay 
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                            Exit Function
                        End If

                        ' Counting starts at 0, but slot 0 is a spacer and slot 1 a section head.
                        ' Two increments reach the life style amount at slot 2, three more skip
                        ' slots 3 and 4 to reach slot 5, and one more reaches the years at slot 6.
                        lFieldCount = 0                                                        'if test succeeds, save results and continue

                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        myObject.Parameters.PlanYearlyBuyingPower = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency

                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        ' The fixed expense amount goes into CostInstruction.PayinAmount, the same
                        ' property that setup tested with > 0 for its prefill.
                        myObject.CostInstruction.PayinAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency

                        lFieldCount = lFieldCount + 1
                        ' The years go through CShort like every other whole-number field on these
                        ' pages.
                        myObject.CostInstruction.PayinPeriodYears = CShort(DataEntryFieldDefArray(lFieldCount).FieldAsInteger)

                        Select Case DataEntryActionCode
                            Case 4
                                NextStep = DataEntryStep.SETUPPAGE4
                                DataEntryForQuickBuild = DataEntryAction.RECURSIVE        '   and setup for the next Step
                            Case 5
                                DataEntryForQuickBuild = DataEntryAction.FINISHED
                        End Select

                End Select

            Case DataEntryStep.SETUPPAGE4
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild4       'highlight appropriate section of Users Guide
                ModuleDataEntryRoutines.RemoveDataEntryControls(Panel1)
                lColumnTopSpacing = 20
                ' Page four has no prompt label. Panel2 is pointed at Panel1 itself and the offset
                ' stays at 20, so the fields start near the top of Panel1.
                Panel2 = Panel1

                ReDim DataEntryFieldDefArray(50)        'set array to maximum number of fields on screen     (change this if more than 50 fields are required)
                ' Slots are 0 section head, 1 earnings rate, 2 spacer, 3 section head, 4 inflation
                ' rate, 5 spacer, 6 section head and 7 tax rate. PROCESSRESPONSE4 reads slots 1, 4
                ' and 7.
                lFieldCount = 0

                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Enter below the annual rate of return that is used to calculate the before-tax earnings in each of your different investment accounts."
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldHasFocus = True
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Estimated annual earnings rate for investments:"
                ' A negative rate gets an explicitly empty initial value; otherwise FormatPercent
                ' supplies the text. Zero counts as a valid rate and is shown.
                If myObject.Parameters.YourEstimatedROI >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleSubRoutines.FormatPercent(myObject.Parameters.YourEstimatedROI)
                Else
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ""
                End If
                ' Percent fields are typed FIELDTYPEPERCENT, and all three are required on this
                ' page.
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDPERCENT + FIELDREQUIRED

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 1
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Enter below the inflation rate used to adjust the amount of your yearly retirement life style expenses."
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Estimated yearly rate of inflation:"
                If myObject.Parameters.CostOfLivingAdjustment >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleSubRoutines.FormatPercent(myObject.Parameters.CostOfLivingAdjustment)
                Else
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDPERCENT + FIELDREQUIRED

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 1
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Enter below your effective tax rate, not your marginal rate, after retirement."
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Effective tax rate after retirement:"
                If myObject.Parameters.YourFederalTaxRate >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleSubRoutines.FormatPercent(myObject.Parameters.YourFederalTaxRate)
                Else
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDPERCENT + FIELDREQUIRED

                ReDim Preserve DataEntryFieldDefArray(lFieldCount)    'just leave what has been filled in
                ModuleDataEntryRoutines.LayoutControls(Panel2,lColumnTopSpacing,DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False                'just leave as is
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE4
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE4

                Select Case DataEntryActionCode                                            'process response
                    Case 2
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED

                    Case 3
                        NextStep = DataEntryStep.SETUPPAGE3
                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE

                    Case 4, 5
                        If ModuleDataEntryRoutines.TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE4                '   if test fails, then redisplay 
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                            Exit Function
                        End If

                        ' Each jump of three skips a spacer and a section head, so the reads land
                        ' on slots 1, 4 and 7, matching SETUPPAGE4.
                        lFieldCount = 0                                                        'if test succeeds, save results and continue

                        lFieldCount = lFieldCount + 1
                        ' Rates come back through FieldAsSingle, while the money fields on other
                        ' pages use FieldAsCurrency and whole numbers use FieldAsInteger.
                        myObject.Parameters.YourEstimatedROI = DataEntryFieldDefArray(lFieldCount).FieldAsSingle

                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        myObject.Parameters.CostOfLivingAdjustment = DataEntryFieldDefArray(lFieldCount).FieldAsSingle

                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        ' The effective tax rate lands in Parameters.YourFederalTaxRate, the same
                        ' property that setup formatted for the prefill.
                        myObject.Parameters.YourFederalTaxRate = DataEntryFieldDefArray(lFieldCount).FieldAsSingle

                        Select Case DataEntryActionCode
                            Case 4
                                ' Page five follows; going back from there returns to SETUPPAGE4,
                                ' which rebuilds this page from the values just saved.
                                NextStep = DataEntryStep.SETUPPAGE5
                                DataEntryForQuickBuild = DataEntryAction.RECURSIVE        '   and setup for the next Step
                            Case 5
                                DataEntryForQuickBuild = DataEntryAction.FINISHED
                        End Select

                End Select

            Case DataEntryStep.SETUPPAGE5
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild5       'highlight appropriate section of Users Guide
                ModuleDataEntryRoutines.RemoveDataEntryControls(Panel1)
                lColumnTopSpacing = 20
                lPromptString = "This page gets information about your tax-normal financial assets."
                lPromptString = lPromptString & crlf 
                LabelPrompt = ModuleDataEntryRoutines.CreateLabel(Panel1,lPromptString,lcolumntopspacing,30,Panel1.width-60,ContentAlignment.TopLeft)
                lLabelHeight = LabelPrompt.Height
                Panel2 = ModuleDataEntryRoutines.CreatePanel2(Panel1,labelprompt)
                lColumnTopSpacing = 7

                ReDim DataEntryFieldDefArray(50)        'set array to maximum number of fields on screen     (change this if more than 50 fields are required)
                ' Slots are 0 section head, 1 current value, 2 spacer, 3 section head, 4 yearly
                ' savings, 5 spacer, 6 section head, 7 windfall amount and 8 windfall year. The
                ' upper bound is 8, and the response reads slots 1, 4, 7 and 8.
                lFieldCount = 0

                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "All of your accounts and all of your spouse's accounts are combined in to one joint " & "account for the purposes of this forecast. These are not your IRA or 401(k) accounts. " & "This is the sum of all your tax-normal investment accounts, brokerage accounts, and money market accounts."
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldHasFocus = True
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Current value of all tax-normal accounts:"
                ' The starting value is prefilled only when above zero, while both deposit amounts
                ' below are also prefilled when zero. None of this page's fields carries
                ' FIELDREQUIRED.
                If myObject.NormalAccount.StartingValue > 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.NormalAccount.StartingValue,"###,###,###,##0")
                Else
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 1
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Enter here the savings you are adding to your tax-normal accounts until retirement. " & "These are not your IRA or 401(k) savings. " & "Enter the amount you are saving each year until retirement payout starts."
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Yearly savings to these accounts:"
                If myObject.Deposit1Instruction.DepositAmount >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.Deposit1Instruction.DepositAmount,"###,###,###,##0")
                Else
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 1
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "If you sell your house, you may have money available to add to your investment " & "accounts. Or you may have knowledge of some other windfall amount becoming available. " & "Enter the net after-tax income amount."
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Lump sum windfall:"
                If myObject.Deposit2Instruction.DepositAmount >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.Deposit2Instruction.DepositAmount,"###,###,###,##0")
                Else
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "Year windfall obtained:"
                ' The windfall year is prefilled only when positive and is checked with FIELDYEAR
                ' alone, so unlike the payout year it is optional.
                If myObject.Deposit2Instruction.DepositStartYear > 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = CStr(MyObject.Deposit2Instruction.DepositStartYear)
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDYEAR

                ReDim Preserve DataEntryFieldDefArray(lFieldCount)    'just leave what has been filled in
                ModuleDataEntryRoutines.LayoutControls(Panel2,lColumnTopSpacing,DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False                'just leave as is
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE5
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE5

                Select Case DataEntryActionCode                                            'process response
                    Case 2
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED

                    Case 3
                        ' Going back saves nothing from this page and rebuilds page four from
                        ' myObject.
                        NextStep = DataEntryStep.SETUPPAGE4
                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE

                    Case 4, 5
                        If ModuleDataEntryRoutines.TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE5                '   if test fails, then redisplay 
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                            Exit Function
                        End If

                        lFieldCount = 0                                                        'if test succeeds, save results and continue

                        ' One increment skips section head slot 0 and reaches the current value at
                        ' slot 1.
                        lFieldCount = lFieldCount + 1
                        myObject.NormalAccount.StartingValue = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency

                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        myObject.Deposit1Instruction.DepositAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency

                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        ' After skipping spacer 5 and section head 6, slot 7 holds the windfall
                        ' amount, stored in Deposit2Instruction.
                        myObject.Deposit2Instruction.DepositAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency

                        lFieldCount = lFieldCount + 1
                        ' Slot 8 follows directly, and the year is stored next to the amount in
                        ' the same instruction after CShort conversion.
                        myObject.Deposit2Instruction.DepositStartYear = CShort(DataEntryFieldDefArray(lFieldCount).FieldAsInteger)

                        Select Case DataEntryActionCode
                            Case 4
                                NextStep = DataEntryStep.SETUPPAGE6
                                DataEntryForQuickBuild = DataEntryAction.RECURSIVE        '   and setup for the next Step
                            Case 5
                                DataEntryForQuickBuild = DataEntryAction.FINISHED
                        End Select

                End Select

            Case DataEntryStep.SETUPPAGE6
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild6       'highlight appropriate section of Users Guide
                ModuleDataEntryRoutines.RemoveDataEntryControls(Panel1)
                lColumnTopSpacing = 20
                lPromptString = "This screen gets information about your IRA assets."
                lPromptString = lPromptString & crlf 
                LabelPrompt = ModuleDataEntryRoutines.CreateLabel(Panel1,lPromptString,lcolumntopspacing,30,Panel1.width-60,ContentAlignment.TopLeft)
                lLabelHeight = LabelPrompt.Height
                Panel2 = ModuleDataEntryRoutines.CreatePanel2(Panel1,labelprompt)
                lColumnTopSpacing = 7

                ReDim DataEntryFieldDefArray(50)        'set array to maximum number of fields on screen     (change this if more than 50 fields are required)
                ' Four groups, each a section head followed by your field and, when married, a
                ' spouse field, with spacers between groups. A single person gets slots 0 head, 1
                ' you, 2 spacer, 3 head, 4 you, 5 spacer, 6 head, 7 you, 8 spacer, 9 head and 10
                ' you. Married, each your field is followed by a spouse slot, so the inputs sit at
                ' 1-2, 5-6, 9-10 and 13-14.
                lFieldCount = 0

                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Current value of all traditional IRA accounts:"
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldHasFocus = True
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "You:"
                ' Uses >= 0, so a zero starting value is prefilled. A negative one leaves the
                ' field at its default.
                If myObject.NormalIra1Account.StartingValue >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.NormalIra1Account.StartingValue,"###,###,###,##0")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                If myObject.IsMarried = True Then
                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldLabel = "Spouse:"
                    If myObject.NormalIra2Account.StartingValue >= 0 Then
                        DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.NormalIra2Account.StartingValue,"###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                End If

                lFieldCount = lFieldCount + 1
                ' Spacers on the IRA, 401(k) and benefits pages carry FieldAsInteger 0, where
                ' earlier pages use 1 or 2.
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 0
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Yearly amount of traditional IRA contributions until retirement:"
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "You:"
                If myObject.DepositNormalIra1Instruction.DepositAmount >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.DepositNormalIra1Instruction.DepositAmount,"###,###,###,##0")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                If myObject.IsMarried = True Then
                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldLabel = "Spouse:"
                    If myObject.DepositNormalIra2Instruction.DepositAmount >= 0 Then
                        DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.DepositNormalIra2Instruction.DepositAmount,"###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                End If

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 0
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Current value of all Roth IRA accounts:"
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "You:"
                If myObject.RothIra1Account.StartingValue >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.RothIra1Account.StartingValue,"###,###,###,##0")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                If myObject.IsMarried = True Then
                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldLabel = "Spouse:"
                    If myObject.RothIra2Account.StartingValue >= 0 Then
                        DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.RothIra2Account.StartingValue,"###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                End If

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 0
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Yearly amount of Roth IRA contributions until retirement:"
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "You:"
                If myObject.DepositRothIra1Instruction.DepositAmount >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.DepositRothIra1Instruction.DepositAmount,"###,###,###,##0")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                If myObject.IsMarried = True Then
                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldLabel = "Spouse:"
                    If myObject.DepositRothIra2Instruction.DepositAmount >= 0 Then
                        DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.DepositRothIra2Instruction.DepositAmount,"###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                End If

                ReDim Preserve DataEntryFieldDefArray(lFieldCount)    'just leave what has been filled in
                ModuleDataEntryRoutines.LayoutControls(Panel2,lColumnTopSpacing,DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False                'just leave as is
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE6
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE6

                Select Case DataEntryActionCode                                            'process response
                    Case 2
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED

                    Case 3
                        NextStep = DataEntryStep.SETUPPAGE5
                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE

                    Case 4, 5
                        If ModuleDataEntryRoutines.TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE6                '   if test fails, then redisplay 
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                            Exit Function
                        End If

                        ' Each jump of three skips the spacer and section head between groups. The
                        ' increment inside each If adds the spouse slot only when IsMarried is
                        ' True, mirroring the setup.
                        lFieldCount = 0                                                        'if test succeeds, save results and continue

                        ' Traced through: married reads slots 1, 2, 5, 6, 9, 10, 13 and 14; single
                        ' reads slots 1, 4, 7 and 10. This matches the layout SETUPPAGE6 built
                        ' with the same flag.
                        lFieldCount = lFieldCount + 1
                        myObject.NormalIra1Account.StartingValue = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        If myObject.IsMarried = True Then
                            lFieldCount = lFieldCount + 1
                            myObject.NormalIra2Account.StartingValue = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        End If

                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        myObject.DepositNormalIra1Instruction.DepositAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        If myObject.IsMarried = True Then
                            lFieldCount = lFieldCount + 1
                            myObject.DepositNormalIra2Instruction.DepositAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        End If

                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        myObject.RothIra1Account.StartingValue = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        If myObject.IsMarried = True Then
                            lFieldCount = lFieldCount + 1
                            myObject.RothIra2Account.StartingValue = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        End If

                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        myObject.DepositRothIra1Instruction.DepositAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        If myObject.IsMarried = True Then
                            lFieldCount = lFieldCount + 1
                            myObject.DepositRothIra2Instruction.DepositAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        End If


                        ' Every IRA amount is already stored before branching, so finishing here
                        ' keeps this page.
                        Select Case DataEntryActionCode
                            Case 4
                                NextStep = DataEntryStep.SETUPPAGE7
                                DataEntryForQuickBuild = DataEntryAction.RECURSIVE        '   and setup for the next Step
                            Case 5
                                DataEntryForQuickBuild = DataEntryAction.FINISHED
                        End Select

                End Select

            Case DataEntryStep.SETUPPAGE7
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild7       'highlight appropriate section of Users Guide
                ModuleDataEntryRoutines.RemoveDataEntryControls(Panel1)
                lColumnTopSpacing = 20
                lPromptString = "This screen gets information about your 401(k) plan assets."
                lPromptString = lPromptString & crlf 
                LabelPrompt = ModuleDataEntryRoutines.CreateLabel(Panel1,lPromptString,lcolumntopspacing,30,Panel1.width-60,ContentAlignment.TopLeft)
                lLabelHeight = LabelPrompt.Height
                Panel2 = ModuleDataEntryRoutines.CreatePanel2(Panel1,labelprompt)
                lColumnTopSpacing = 7

                ReDim DataEntryFieldDefArray(50)        'set array to maximum number of fields on screen     (change this if more than 50 fields are required)
                ' Same pattern as the IRA page with two groups. A single person gets slots 0 head,
                ' 1 you, 2 spacer, 3 head and 4 you. Married, the slots are 1 you, 2 spouse, 3
                ' spacer, 4 head, 5 you and 6 spouse.
                lFieldCount = 0

                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Current value of all 401(k) accounts:"
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldHasFocus = True
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "You:"
                If myObject.a401k1Account.StartingValue >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.a401k1Account.StartingValue,"###,###,###,##0")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                If myObject.IsMarried = True Then
                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldLabel = "Spouse:"
                    If myObject.a401k2Account.StartingValue >= 0 Then
                        DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.a401k2Account.StartingValue,"###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                End If

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 0
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Yearly amount of 401(k) contributions until retirement:"
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "You:"
                If myObject.Deposit401k1Instruction.DepositAmount >= 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.Deposit401k1Instruction.DepositAmount,"###,###,###,##0")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                If myObject.IsMarried = True Then
                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldLabel = "Spouse:"
                    If myObject.Deposit401k2Instruction.DepositAmount >= 0 Then
                        DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.Deposit401k2Instruction.DepositAmount,"###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                End If

                ReDim Preserve DataEntryFieldDefArray(lFieldCount)    'just leave what has been filled in
                ModuleDataEntryRoutines.LayoutControls(Panel2,lColumnTopSpacing,DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False                'just leave as is
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE7
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE7

                Select Case DataEntryActionCode                                            'process response
                    Case 2
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED

                    Case 3
                        NextStep = DataEntryStep.SETUPPAGE6
                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE

                    Case 4, 5
                        If ModuleDataEntryRoutines.TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE7                '   if test fails, then redisplay 
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                            Exit Function
                        End If

                        lFieldCount = 0                                                        'if test succeeds, save results and continue

                        ' Reads slot 1 and, when married, slot 2. The jump of three then reaches
                        ' slot 4 for a single person or slot 5 when married, followed by the
                        ' spouse at slot 6.
                        lFieldCount = lFieldCount + 1
                        myObject.a401k1Account.StartingValue = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        If myObject.IsMarried = True Then
                            lFieldCount = lFieldCount + 1
                            myObject.a401k2Account.StartingValue = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        End If

                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        myObject.Deposit401k1Instruction.DepositAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        If myObject.IsMarried = True Then
                            lFieldCount = lFieldCount + 1
                            myObject.Deposit401k2Instruction.DepositAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        End If

                        Select Case DataEntryActionCode
                            Case 4
                                NextStep = DataEntryStep.SETUPPAGE8
                                DataEntryForQuickBuild = DataEntryAction.RECURSIVE        '   and setup for the next Step
                            Case 5
                                DataEntryForQuickBuild = DataEntryAction.FINISHED
                        End Select

                End Select

            Case DataEntryStep.SETUPPAGE8
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild8       'highlight appropriate section of Users Guide
                ModuleDataEntryRoutines.RemoveDataEntryControls(Panel1)
                lColumnTopSpacing = 20
                lPromptString = "This screen gets information about benefits paid to you after retirement."
                lPromptString = lPromptString & crlf 
                LabelPrompt = ModuleDataEntryRoutines.CreateLabel(Panel1,lPromptString,lcolumntopspacing,30,Panel1.width-60,ContentAlignment.TopLeft)
                lLabelHeight = LabelPrompt.Height
                Panel2 = ModuleDataEntryRoutines.CreatePanel2(Panel1,labelprompt)
                lColumnTopSpacing = 7

                ReDim DataEntryFieldDefArray(50)        'set array to maximum number of fields on screen     (change this if more than 50 fields are required)
                lFieldCount = 0

                ' Same two-group layout as the 401(k) page, with social security amounts in the
                ' first group and pension amounts in the second.
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Yearly social security benefit at age 65:"
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldHasFocus = True
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "You:"
                ' Uses > 0 here, so a zero benefit leaves the field blank, unlike the >= 0 tests
                ' on the IRA and 401(k) pages.
                If myObject.PensionSS1Account.ContingentAnnuitantLifeAnnuityAmount > 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.PensionSS1Account.ContingentAnnuitantLifeAnnuityAmount,"###,###,###,##0")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                If myObject.IsMarried = True Then
                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldLabel = "Spouse:"
                    If myObject.PensionSS2Account.ContingentAnnuitantLifeAnnuityAmount > 0 Then
                        DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.PensionSS2Account.ContingentAnnuitantLifeAnnuityAmount,"###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                End If

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldAsInteger = 0
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDNONE

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldInitialValue = "Yearly pension benefit at age 65:"
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPESECTIONHEAD

                lFieldCount = lFieldCount + 1
                DataEntryFieldDefArray(lFieldCount).FieldLabel = "You:"
                ' The pension prefill reads SingleLifeAnnuityAmount, while the social security
                ' prefill above reads ContingentAnnuitantLifeAnnuityAmount.
                If myObject.Pension1Account.SingleLifeAnnuityAmount > 0 Then
                    DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.Pension1Account.SingleLifeAnnuityAmount,"###,###,###,##0")
                End If
                DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                If myObject.IsMarried = True Then
                    lFieldCount = lFieldCount + 1
                    DataEntryFieldDefArray(lFieldCount).FieldLabel = "Spouse:"
                    If myObject.Pension2Account.SingleLifeAnnuityAmount > 0 Then
                        DataEntryFieldDefArray(lFieldCount).FieldInitialValue = ModuleDataSubRoutines.FormatDollars(myObject.Pension2Account.SingleLifeAnnuityAmount,"###,###,###,##0")
                    End If
                    DataEntryFieldDefArray(lFieldCount).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(lFieldCount).FieldEditTest = FIELDMONEY
                End If

                ReDim Preserve DataEntryFieldDefArray(lFieldCount)    'just leave what has been filled in
                ModuleDataEntryRoutines.LayoutControls(Panel2,lColumnTopSpacing,DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = False                'just leave as is
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE8
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE8

                Select Case DataEntryActionCode                                            'process response
                    Case 2
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED

                    Case 3
                        NextStep = DataEntryStep.SETUPPAGE7
                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE

                    Case 4, 5
                        If ModuleDataEntryRoutines.TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1) = False Then
                            NextStep = DataEntryStep.PROCESSRESPONSE8                '   if test fails, then redisplay 
                            DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON
                            Exit Function
                        End If

                        lFieldCount = 0                                                        'if test succeeds, save results and continue

                        lFieldCount = lFieldCount + 1
                        myObject.PensionSS1Account.ContingentAnnuitantLifeAnnuityAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        ' Saving a social security amount also sets all three payout flags,
                        ' leaving exactly one True: the contingent annuitant option whose amount
                        ' was just written.
                        myObject.PensionSS1Account.TermCertainPayoutOption = False
                        myObject.PensionSS1Account.ContingentAnnuitantPayoutOption = True
                        myObject.PensionSS1Account.SingleLifeAnnuityPayoutOption = False
                        If myObject.IsMarried = True Then
                            lFieldCount = lFieldCount + 1
                            myObject.PensionSS2Account.ContingentAnnuitantLifeAnnuityAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                            myObject.PensionSS2Account.TermCertainPayoutOption = False
                            myObject.PensionSS2Account.ContingentAnnuitantPayoutOption = True
                            myObject.PensionSS2Account.SingleLifeAnnuityPayoutOption = False
                        End If

                        ' The jump of three from slot 1 or 2 skips the spacer and section head and
                        ' reaches your pension slot at 4 or 5.
                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        lFieldCount = lFieldCount + 1
                        myObject.Pension1Account.SingleLifeAnnuityAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                        ' The pension accounts get the single life option as their only True flag,
                        ' matching the SingleLifeAnnuityAmount just written.
                        myObject.Pension1Account.TermCertainPayoutOption = False
                        myObject.Pension1Account.ContingentAnnuitantPayoutOption = False
                        myObject.Pension1Account.SingleLifeAnnuityPayoutOption = True
                        If myObject.IsMarried = True Then
                            lFieldCount = lFieldCount + 1
                            myObject.Pension2Account.SingleLifeAnnuityAmount = DataEntryFieldDefArray(lFieldCount).FieldAsCurrency
                            myObject.Pension2Account.TermCertainPayoutOption = False
                            myObject.Pension2Account.ContingentAnnuitantPayoutOption = False
                            myObject.Pension2Account.SingleLifeAnnuityPayoutOption = True
                        End If


                        Select Case DataEntryActionCode
                            Case 4
                                NextStep = DataEntryStep.SETUPPAGE9
                                DataEntryForQuickBuild = DataEntryAction.RECURSIVE        '   and setup for the next Step
                            Case 5
                                DataEntryForQuickBuild = DataEntryAction.FINISHED
                        End Select

                End Select

            Case DataEntryStep.SETUPPAGE9
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpQuickbuild9       'highlight appropriate section of Users Guide
                ModuleDataEntryRoutines.RemoveDataEntryControls(Panel1)
                lColumnTopSpacing = 20
                ' The summary page shows data and takes no input. Its prompt points to the back
                ' path as the way to edit.
                lPromptString = "This screen shows a summary of the financial information you entered. To make changes, use the back button to " & "return to the associated screen to edit your data."
                lPromptString = lPromptString & crlf
                LabelPrompt = ModuleDataEntryRoutines.CreateLabel(Panel1,lPromptString,lcolumntopspacing,30,Panel1.width-60,ContentAlignment.TopLeft)
                lLabelHeight = LabelPrompt.Height
                Panel2 = ModuleDataEntryRoutines.CreatePanel2(Panel1,labelprompt)
                lColumnTopSpacing = 7

                ' This page builds no field definitions. DataEntryFieldDefArray keeps page eight's
                ' entries, and PROCESSRESPONSE9 never reads them.
                DataGridView2 = ModuleDataEntryRoutines.CreateDataGridView(Panel2,lcolumntopspacing)

                ' The grid's selection, resize and column-width events are routed to the form's
                ' DataGridView2 handlers.
                AddHandler DataGridView2.SelectionChanged, AddressOf DataGridView2_SelectionChanged
                AddHandler DataGridView2.Resize, AddressOf DataGridView2_Resize
                AddHandler DataGridView2.ColumnWidthChanged, AddressOf DataGridView2_ColumnWidthChanged

                With DataGridView2
                    ' Clearing the column count before adding the two columns gives the grid
                    ' exactly an item column and a value column.
                    .ColumnCount = 0
                    .Columns.Add("ItemCol", " Item")
                    .Columns.Add("ValueCol", " Value")
                    .AllowUserToAddRows = False
                    .AllowUserToDeleteRows = False
                    .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
                    .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                    ' EditProgrammatically together with ReadOnly keeps the summary from being
                    ' changed in place, so nothing on this page needs saving.
                    .EditMode = DataGridViewEditMode.EditProgrammatically                'Do not let user edit in place
                    .ReadOnly = True
                    .RowHeadersVisible = False
                End With

                ' Column widths are sized only when the form is not minimized.
                If Me.WindowState <> FormWindowState.Minimized Then
                    Call DisplayManager.ResizeColWidths(DataGridView2)
                End If

                ' The grid is filled by the PopulateOutlineGrid of the parameters item, then by
                ' that of ObjectRoutines.Summary, in that order.
                Call ObjectRoutines.ParametersCollection.ITem(1).PopulateOutlineGrid(DataGridView2, True)
                Call ObjectRoutines.Summary.PopulateOutlineGrid(DataGridView2, True)

                ' The summary is the only page with Finish enabled and More disabled.
                FinishToolStripButton.Enabled = True                'just leave as is
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True

                NextStep = DataEntryStep.PROCESSRESPONSE9
                DataEntryForQuickBuild = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE9

                ' Only codes 2, 3 and 5 are handled. With no input fields there is no validation
                ' or save before finishing, and any other code leaves the result at its default.
                Select Case DataEntryActionCode                                            'process response
                    Case 2
                        DataEntryForQuickBuild = DataEntryAction.CANCELLED

                    Case 3
                        ' Going back rebuilds page eight from the benefit amounts and payout flags
                        ' saved in myObject.
                        NextStep = DataEntryStep.SETUPPAGE8
                        DataEntryForQuickBuild = DataEntryAction.RECURSIVE

                    Case 5
                        DataEntryForQuickBuild = DataEntryAction.FINISHED
                End Select

        End Select
    End Function

End Class
