''' <summary>
''' Builds and checks the planner's data-entry screens. A caller describes each field in an array of
''' DataEntryFieldDefType. LayOutControls turns that array into labels and controls stacked down a
''' Panel and stores each control back into its array element. TestDataEntered later reads those
''' same controls, checks required and typed values, and writes the converted results into the
''' FieldAs* members. The FieldEditTest code chooses both the control width and the validation rule,
''' with FIELDREQUIRED added on top to make a field mandatory; money and percent text is parsed
''' through ScrubNumber, ConvertCurrencyString and ConvertPercentString, whose 0 and -1 results act
''' as markers for bad or blank input.
''' </summary>
Module ModuleDataEntryRoutines
    '
    ' Module Routines for Data Entry
    '
    Public Const CAPTIONPREFIX As String = "Forecaster Data Entry"
    ''' <summary>
    ''' Client width of the data-entry form; the plan-description box is sized from it and
    ''' MeasureDisplayStringWidth uses it as the width of its scratch bitmap.
    ''' </summary>
    Public Const FORMWIDTH As Integer = 500
    ''' <summary>
    ''' Default form height; the FORMHEIGHT* constants that follow give taller heights for screens
    ''' that lay out more fields.
    ''' </summary>
    Public Const FORMHEIGHT As Integer = 540
    Public Const FORMHEIGHTDEPOSIT As Integer = 580
    Public Const FORMHEIGHTPENSION As Integer = 560
    Public Const FORMHEIGHTWITHDRAW As Integer = 660
	Public Const FORMHEIGHTPARAMS As Integer = 620
	Public Const FORMHEIGHTXFER As Integer = 710
	Public Const FORMHEIGHTCOST As Integer = 660
	Public Const FORMHEIGHTIRA As Integer = 640
    Public Const FORMHEIGHTBIG As Integer = 610
    Public Const TOPMARGIN As Integer = 20
    ''' <summary>
    ''' Left edge of the layout: labels start at 10 + LABELPADDING = 15 and the control column at 10
    ''' + CONTROLPADDING = 260.
    ''' </summary>
    Public Const LEFTMARGIN As Integer = 10
    Public Const INTROPADDING As Integer = 20
    Public Const LABELPADDING As Integer = 5
    Public Const LABELGAP As Integer = 5
    ''' <summary>
    ''' Declared as a variable rather than Const, so other code can change the split between the
    ''' label column and the control column before a layout.
    ''' </summary>
    Public CONTROLPADDING As Integer = 250
    ''' <summary>
    ''' Width allowed for the box of a check box or radio button; LayOutControls puts the right edge
    ''' of those auto-sized controls at 10 + 250 + 15 = 275, so their caption runs leftward into the
    ''' label column.
    ''' </summary>
    Public Const CHECKWIDTH As Integer = 15
    ''' <summary>
    ''' Vertical gap added below every row, section heading and spacer.
    ''' </summary>
    Public Const ELEMENTSPACING As Integer = 7
    ''' <summary>
    ''' Height of one blank line for a FIELDTYPESPACER entry; the spacer's FieldAsInteger gives the
    ''' number of lines.
    ''' </summary>
    Public Const BLANKLINEHEIGHT As Integer = 12
    Public Const DATAENTRYFIELDDEFARRAYSIZE As Integer = 50
    ''' <summary>
    ''' Control widths: CHARWIDTH for text and combos, NUMBERWIDTH for dates and plain numbers,
    ''' PERCENTWIDTH for percents, and AGEWIDTH for age, rank, priority and state code.
    ''' </summary>
    Public Const CHARWIDTH As Integer = 140
    Public Const NUMBERWIDTH As Integer = 80
    Public Const PERCENTWIDTH As Integer = 55
    Public Const AGEWIDTH As Integer = 35
    ''' <summary>
    ''' MeasureDisplayStringWidth reuses this value as the height of its scratch bitmap.
    ''' </summary>
    Public Const IMAGELEFTMARGIN As Integer = 100
    Public Const DATAENTRYELEMENTSPACING As Integer = 20
    'Fill List Options
    Public Const FILLLISTPERSONS As Integer = 1
    ''' <summary>
    ''' Values for FieldFillListOption. LayOutControls maps each one either to a FillListWithNames
    ''' call or to a fixed two-item list for the indexing options; FILLLISTALLOWNER and
    ''' FILLLISTALLFORINSURANCE produce identical lists.
    ''' </summary>
    Public Const FILLLISTACCOUNTS As Integer = 2
    Public Const FILLLISTACCOUNTSDESTINATIONS As Integer = 3
    Public Const FILLLISTACCOUNTSNOIRAS As Integer = 4
    Public Const FILLLISTACCOUNTSNOIRASNOPENSIONS As Integer = 5
    Public Const FILLLISTALL As Integer = 6
    Public Const FILLLISTALLOWNER As Integer = 7
    Public Const FILLLISTALLFORINSURANCE As Integer = 8
    Public Const FILLLISTASSETCLASSES As Integer = 9
    Public Const FILLLISTINDEXINGTRANSFER As Integer = 10
    Public Const FILLLISTINDEXINGWITHDRAWAL As Integer = 11
    Public Const FILLLISTINDEXINGDEPOSIT As Integer = 12
    Public Const FILLLISTINDEXINGCOST As Integer = 13
    'Page fields as defined
    Public Const FIELDTYPETEXT As Integer = 1
    ''' <summary>
    ''' Values for FieldType. Spacer, section head, combo, check and option each get their own
    ''' layout, and every other type becomes a TextBox whose width depends on the type and on the
    ''' edit code.
    ''' </summary>
    Public Const FIELDTYPECOMBO As Integer = 2
    Public Const FIELDTYPECHECK As Integer = 3
    Public Const FIELDTYPEOPTION As Integer = 4
    Public Const FIELDTYPEDATE As Integer = 5
    Public Const FIELDTYPEYEAR As Integer = 6
    Public Const FIELDTYPEPERCENT As Integer = 7
    Public Const FIELDTYPENUMBER As Integer = 8
    Public Const FIELDTYPESPACER As Integer = 9
    Public Const FIELDTYPESECTIONHEAD As Integer = 10
    Public Const FIELDTYPEDESCRIPTION As Integer = 11
    Public Const FIELDTYPEPLANDESCRIPTION As Integer = 12
    'FieldEdit Definitions, Add 128 to require a field
    Public Const FIELDNONE As Integer = 0
    ''' <summary>
    ''' Added to an edit code to make the field mandatory. Both LayOutControls and TestDataEntered
    ''' subtract it only when the total is above 128, so 133 means a required FIELDMONEY (5).
    ''' </summary>
    Public Const FIELDREQUIRED As Integer = 128
    ''' <summary>
    ''' Edit codes for FieldEditTest. TestDataEntered chooses its missing-value message and its
    ''' conversion by this code, independently of FieldType.
    ''' </summary>
    Public Const FIELDDATE As Integer = 1
    Public Const FIELDTEXT As Integer = 2
    Public Const FIELDYEAR As Integer = 3
    Public Const FIELDPERCENT As Integer = 4
    Public Const FIELDMONEY As Integer = 5
    Public Const FIELDPRIORITY As Integer = 6
    Public Const FIELDAGE As Integer = 7
    Public Const FIELDOWNER As Integer = 8
    Public Const FIELDOPTION As Integer = 9
    Public Const FIELDCHECK As Integer = 10
    Public Const FIELDPERIOD As Integer = 11
    Public Const FIELDSTATECODE As Integer = 12
    Public Const FIELDDESTINATION As Integer = 13
    Public Const FIELDBENEFICIARY As Integer = 14
    Public Const FIELDINSURED As Integer = 15
    Public Const FIELD2NDINSURED As Integer = 16
    Public Const FIELDRANK As Integer = 17
    Public Const FIELDSTARTYEAR As Integer = 18
    Public Const FIELDPARMCHANGEMONEY As Integer = 19
    Public Const FIELDPERCENTPLUSMINUS As Integer = 20
    Public Const FIELDMONEYPLUSMINUS As Integer = 21
    Public Const FIELDPARMCHANGESTARTYEAR As Integer = 22
    Public Const FIELDTITLE As Integer = 23
    Public Const FIELDASSETCLASS As Integer = 24
    Public Const FIELDINDEXINGSTARTYEAR As Integer = 25

    ''' <summary>
    ''' When True, SyncNumerics treats its call as coming from a keystroke: it tolerates partial
    ''' entries such as "." and copies the formatted value into its target box.
    ''' </summary>
    Friend SomeFieldChanged As Boolean
    ''' <summary>
    ''' Set by SyncNumerics only around its own writes to Target.Text, so change handlers that test
    ''' it can tell those writes apart from user typing.
    ''' </summary>
    Friend IgnoreChangeEvent As Boolean

    '
    Public Sub RemoveDataEntryControls(Panel As Panel)
        'Panel is Panel1 where the controls were created
        'called to remove controls before creating new ones or
        'before Unloading datascreen form or subform
        With Panel
            ' Always removes the control at index 0, because each Remove shifts the remaining
            ' controls down until the collection is empty.
            While .Controls.Count > 0
                Panel.Controls.Remove(Panel.Controls(0))
            End While
            .Refresh()
        End With
    End Sub
    '
    Friend Function LayOutControls(ContainerObject As Panel,
                                       NextTop As Integer,
                                       FieldDefArray() As DataEntryFieldDefType
                                       ) As Integer
        'the caller will create a panel with AutoScroll set to false
        'then will call this routine to add controls to it. The Panel
        'will have a height that can be just filled and be scrollable

        'Purpose:   This routine manages the layout task. The objective is to
        '           define fields to be used in the User Data Entry Form,
        '           specifically text labels and their corresponding data
        '           entry controls. Each label (caption) and control is put
        '           into the form's Panel and positioned in a vertical fashion
        '           in the order of the FieldDefArray.

        'NOTE:  Further down are code CASE blocks that are modifiable
        '       to add new Field Types:
        'SYNTAX: CASE ... add the label

        Dim Index As Integer
        ' Height of the label just created; it is compared with the control's height to find the
        ' row height.
        Dim TextHeight As Integer = 0
        Dim LabelText As String
        ' Top of the next row; each case computes it, and it is copied into NextTop at the bottom
        ' of the loop.
        Dim NextTopOfGoodRoom As Integer
        Dim FieldEditTestLocal As Integer
        ' Starts at 0 and goes up once per input control; labels get no tab stop, so the tab order
        ' follows the array order.
        Dim TabIndexOrder As Integer
        Dim IsMultiline As Boolean = False
        Dim IsPlanDescription As Boolean = False
        Dim FieldWidth As Integer
        '
        '
        '
        '       LayOutControls Main Routine
        '
        '
        '
        'loop through the dataentryfields and display
        For Index = 0 To UBound(FieldDefArray)
            ' Removes the required flag to get the plain edit code, which is used here only to
            ' choose text-box widths.
            If FieldDefArray(Index).FieldEditTest > FIELDREQUIRED Then
                FieldEditTestLocal = FieldDefArray(Index).FieldEditTest - FIELDREQUIRED
            Else
                FieldEditTestLocal = FieldDefArray(Index).FieldEditTest
            End If
            LabelText = FieldDefArray(Index).FieldLabel

            ' Reset for each entry so that a spacer, which creates no label, does not inherit the
            ' previous row's label height.
            TextHeight = 0
            Select Case FieldDefArray(Index).FieldType
                Case FIELDTYPESPACER
                    ' A spacer only moves the layout down: with FieldAsInteger 2 the next row
                    ' starts 2*12 + 7 = 31 pixels lower.
                    NextTopOfGoodRoom = NextTop + (FieldDefArray(Index).FieldAsInteger * BLANKLINEHEIGHT) + ELEMENTSPACING
                Case FIELDTYPESECTIONHEAD
                    Dim theHeadLine As String = FieldDefArray(Index).FieldInitialValue
                    ' Heading text comes from FieldInitialValue, not FieldLabel. It starts 30
                    ' pixels in and is as wide as the panel less 60, and its measured height sets
                    ' the row.
                    TextHeight = CreateLabel(ContainerObject, theHeadLine, NextTop, LEFTMARGIN + 20,
                        ContainerObject.Width - 60, ContentAlignment.TopLeft).Height
                    NextTopOfGoodRoom = NextTop + TextHeight + ELEMENTSPACING
                Case FIELDTYPECOMBO
                    Dim cbo As New ComboBox
                    ' Storing the control in the element is how TestDataEntered finds it later;
                    ' the element lives in the caller's array, so the caller sees the stored
                    ' control too.
                    FieldDefArray(Index).FieldControl = cbo
                    With cbo
                        .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                        .Location = New Point(LEFTMARGIN + CONTROLPADDING, NextTop)
                        ' The combo is widened by one scroll-bar width so the drop-down arrow does
                        ' not take space from the CHARWIDTH text area.
                        .Width = CHARWIDTH + SystemInformation.VerticalScrollBarWidth
                        .TabIndex = TabIndexOrder
                        TabIndexOrder = TabIndexOrder + 1
                        'determine type of list to use
                        If FieldDefArray(Index).FieldFillListOption = FILLLISTALL Then
                            ' FillListWithNames flags are, in order: accounts, insurances,
                            ' annuities, IRAs, pensions, persons, Third Party, and optionally
                            ' asset classes. For example, FILLLISTACCOUNTS gives accounts,
                            ' insurances, annuities and Third Party.
                            FillListWithNames(cbo, True, True, True, True, True, True, False)
                        ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTALLOWNER Then
                            FillListWithNames(cbo, True, False, False, False, False, True, True)
                        ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTALLFORINSURANCE Then
                            FillListWithNames(cbo, True, False, False, False, False, True, True)
						ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTACCOUNTS Then
							FillListWithNames(cbo, True, True, True, False, False, False, True)
                        ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTACCOUNTSDESTINATIONS Then
                            FillListWithNames(cbo, True, True, True, True, False, False, False)
                        ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTACCOUNTSNOIRAS Then
                            FillListWithNames(cbo, True, True, True, False, True, False, False)
                        ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTACCOUNTSNOIRASNOPENSIONS Then
                            FillListWithNames(cbo, True, True, True, False, False, False, False)
                        ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTPERSONS Then
                            FillListWithNames(cbo, False, False, False, False, False, True, False)
                        ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTASSETCLASSES Then
                            FillListWithNames(cbo, False, False, False, False, False, False, False, True)
                        ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTINDEXINGTRANSFER Then
                            ' The indexing options offer two fixed choices; TestDataEntered later
                            ' requires the combo text to match one of them.
                            cbo.Items.Clear()
                            cbo.Items.Add("Transfer Start Year")
                            cbo.Items.Add("Plan Start Year")
                        ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTINDEXINGDEPOSIT Then
                            cbo.Items.Clear()
                            cbo.Items.Add("Deposit Start Year")
                            cbo.Items.Add("Plan Start Year")
                        ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTINDEXINGWITHDRAWAL Then
                            cbo.Items.Clear()
                            cbo.Items.Add("Withdrawal Start Year")
                            cbo.Items.Add("Plan Start Year")
                        ElseIf FieldDefArray(Index).FieldFillListOption = FILLLISTINDEXINGCOST Then
                            cbo.Items.Clear()
                            cbo.Items.Add("Cost Start Year")
                            cbo.Items.Add("Plan Start Year")
                        End If
                        ' Drops the item being edited from its own list. The exception is then
                        ' cleared, so a later layout of the same array does not trim again.
                        If Len(FieldDefArray(Index).FieldFillListException) > 0 Then
                            TrimListOfExcludedName(cbo, FieldDefArray(Index).FieldFillListException)
                            FieldDefArray(Index).FieldFillListException = ""
                        End If
                        Dim ItemMatchFound As Boolean
                        Dim J As Integer
                        ' The initial value is shown only if it matches a listed item. A non-empty
                        ' value with no match shows the "Make a selection" prompt, which
                        ' TestDataEntered treats as blank.
                        If .Items.Count > 0 Then 'if items exist and filedefarray .fieldtext is one of them, then use it
                            ItemMatchFound = False
                            For J = 0 To .Items.Count - 1
                                If .Items(J) = FieldDefArray(Index).FieldInitialValue Then
                                    ItemMatchFound = True
                                End If
                            Next
                            If ItemMatchFound Then
                                .Text = FieldDefArray(Index).FieldInitialValue
                            Else
                                If Len(FieldDefArray(Index).FieldInitialValue) > 0 Then
                                    .Text = "Make a selection"
                                Else
                                    .Text = ""
                                End If
                            End If
                        Else
                            .Text = ""
                        End If
                        .Visible = True
                        ContainerObject.Controls.Add(cbo)
                        ' The label sits in the left column at x = 15, 240 pixels wide (250 - 5 -
                        ' 5), right-aligned against the control column.
                        TextHeight = CreateLabel(ContainerObject, LabelText, NextTop, LEFTMARGIN + LABELPADDING,
                            CONTROLPADDING - LABELPADDING - LABELGAP, ContentAlignment.TopRight).Height
                        ' Row height is the taller of the label and the control, so a caption that
                        ' wraps onto several lines pushes the next row below its last line.
                        If TextHeight > .Height Then
                            NextTopOfGoodRoom = NextTop + TextHeight + ELEMENTSPACING
                        Else
                            NextTopOfGoodRoom = NextTop + .Height + ELEMENTSPACING
                        End If
                        If FieldDefArray(Index).FieldHasFocus Then
                            .Focus()
                        End If
                        .SelectionStart = 0
                        .SelectionLength = 0
                    End With
                Case FIELDTYPECHECK
                    Dim check As New CheckBox
                    FieldDefArray(Index).FieldControl = check
                    With check
                        .AutoSize = True
                        .CheckAlign = ContentAlignment.MiddleRight
                        ' Nothing, or an empty string (which VB compares equal to Nothing), leaves
                        ' the box unchecked. Any other initial text must convert to Boolean, such
                        ' as "True" or "False".
                        If FieldDefArray(Index).FieldInitialValue = Nothing Then
                            .Checked = False
                        Else
                            .Checked = FieldDefArray(Index).FieldInitialValue
                        End If
                        ' The caption goes on the control itself instead of a separate label, and
                        ' CheckAlign places the box to the right of the caption.
                        .Text = LabelText

                        .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                        .TabIndex = TabIndexOrder
                        TabIndexOrder = TabIndexOrder + 1
                        .Visible = True
                        ContainerObject.Controls.Add(check)
                        NextTopOfGoodRoom = NextTop + .Height + ELEMENTSPACING
                        ' Uses the auto-sized Width so that the box's right edge lands at 275
                        ' whatever the caption length, lining the box up with the control column.
                        .Location = New Point(LEFTMARGIN + CONTROLPADDING + CHECKWIDTH - .Width, NextTop)
                        If FieldDefArray(Index).FieldHasFocus Then .Focus()
                    End With

                ' Radio buttons are laid out the same way as check boxes, and all of them are
                ' added to the one panel, so WinForms treats every option on that panel as a
                ' single group.
                Case FIELDTYPEOPTION
                    Dim opt As New RadioButton
                    FieldDefArray(Index).FieldControl = opt
                    With opt
                        .AutoSize = True
                        .CheckAlign = ContentAlignment.MiddleRight
                        If FieldDefArray(Index).FieldInitialValue = Nothing Then
                            .Checked = False
                        Else
                            .Checked = FieldDefArray(Index).FieldInitialValue
                        End If
                        .Text = LabelText
                        .Anchor = AnchorStyles.Top Or AnchorStyles.Left
                        .TabIndex = TabIndexOrder
                        TabIndexOrder = TabIndexOrder + 1
                        .Visible = True
                        ContainerObject.Controls.Add(opt)
                        NextTopOfGoodRoom = NextTop + .Height + ELEMENTSPACING
                        .Location = New Point(LEFTMARGIN + CONTROLPADDING + CHECKWIDTH - .Width, NextTop)
                        If FieldDefArray(Index).FieldHasFocus Then .Focus()
                    End With
                Case Else  'FieldDefArray(Index).FieldType=1 text or 5 date or 8 number or punt
                    ' Reset for each field, because only the two description cases set these
                    ' flags.
                    IsMultiline = False
                    IsPlanDescription = False
                    Dim txt As New TextBox
                    txt.Location = New Point(LEFTMARGIN + CONTROLPADDING, NextTop)
                    ' Width, height and multiline are chosen by FieldType; for text, date and
                    ' number fields the edit code also matters.
                    Select Case FieldDefArray(Index).FieldType
                        Case FIELDTYPETEXT
                            If FieldEditTestLocal = FIELDSTATECODE Then
                                FieldWidth = AGEWIDTH
                            Else
                                FieldWidth = CHARWIDTH
                            End If
                        Case FIELDTYPEDESCRIPTION
                            IsMultiline = True
                            FieldWidth = CHARWIDTH + SystemInformation.VerticalScrollBarWidth
                            ' A description box is 2.5 single-line heights tall with a vertical
                            ' scroll bar, and widened by the scroll bar so the text area stays
                            ' CHARWIDTH.
                            txt.Height = txt.Height * 2.5
                            txt.ScrollBars = ScrollBars.Vertical
                        Case FIELDTYPEPLANDESCRIPTION
                            IsMultiline = True
                            ' The plan description spans nearly the whole form (500 - 60 - scroll
                            ' bar) starting at x = 30, and is five lines tall.
                            FieldWidth = FORMWIDTH - 60 - SystemInformation.VerticalScrollBarWidth
							txt.Location = New Point(30, NextTop)
							txt.Height = txt.Height * 5
                            txt.ScrollBars = ScrollBars.Vertical
                            IsPlanDescription = True
                        Case FIELDTYPEDATE, FIELDTYPENUMBER
                            ' Age, rank and priority get the narrow AGEWIDTH; all other dates and
                            ' numbers get NUMBERWIDTH.
                            If FieldEditTestLocal = FIELDAGE Or FieldEditTestLocal = FIELDRANK Then
                                FieldWidth = AGEWIDTH
                            ElseIf FieldEditTestLocal = FIELDPRIORITY Then
                                FieldWidth = AGEWIDTH
                            Else
                                FieldWidth = NUMBERWIDTH
                            End If
                        Case FIELDTYPEPERCENT
                            FieldWidth = PERCENTWIDTH
                        Case FIELDTYPEYEAR
                        Case FIELDTYPESPACER
                        Case FIELDTYPESECTIONHEAD
                        Case Else
                            'can program for other types using other cases
                    End Select

                    FieldDefArray(Index).FieldControl = txt
                    ' Every text-like field starts from FieldInitialValue exactly as given; any
                    ' formatting must already be in that string.
                    txt.Text = FieldDefArray(Index).FieldInitialValue
                    txt.Anchor = AnchorStyles.Top Or AnchorStyles.Left
                    txt.TabIndex = TabIndexOrder
                    TabIndexOrder = TabIndexOrder + 1
                    txt.Visible = True
                    txt.Multiline = IsMultiline
                    ContainerObject.Controls.Add(txt)
                    txt.Width = FieldWidth
                    ' The plan description gets no caption, so no label is created and its row
                    ' height is just its own height.
                    If IsPlanDescription Then
                        NextTopOfGoodRoom = NextTop + txt.Height + ELEMENTSPACING
                    Else
                        TextHeight = CreateLabel(ContainerObject, LabelText, NextTop, LEFTMARGIN + LABELPADDING,
                        CONTROLPADDING - LABELPADDING - LABELGAP, ContentAlignment.TopRight).Height
                        If TextHeight > txt.Height Then
                            NextTopOfGoodRoom = NextTop + TextHeight + ELEMENTSPACING
                        Else
                            NextTopOfGoodRoom = NextTop + txt.Height + ELEMENTSPACING
                        End If
                    End If
                    If FieldDefArray(Index).FieldHasFocus Then
                        txt.Focus()
                        txt.SelectionStart = 0
                        txt.SelectionLength = 0
                    End If
            End Select
            NextTop = NextTopOfGoodRoom
        Next
        ' Leaves 15 + 7 = 22 pixels below the last row.
        NextTop = NextTop + 15 + ELEMENTSPACING
        'and by drawing a box around the panel in case we needed to scroll, draw that box now
        If ContainerObject.VerticalScroll.Visible Then
            ' The border and a blank label after the last row are added only when the panel shows
            ' a vertical scroll bar, so scrolling to the end leaves a gap below the last field.
            ContainerObject.BorderStyle = BorderStyle.FixedSingle
            'and then create a blank line
            Dim blank As New Label
            blank.Height = ELEMENTSPACING
            blank.Location = New Point(LEFTMARGIN + CONTROLPADDING, NextTop)
            blank.Text = ""
            ContainerObject.Controls.Add(blank)
        End If
        ' Returns the running top after all rows, starting from the NextTop the caller passed in,
        ' so the caller can place or size what follows.
        LayOutControls = NextTop
    End Function
    '
	Friend Function TestDataEntered(ByVal myObject As PlanItem,
		FieldDefArray() As DataEntryFieldDefType,
		Optional ByVal theIrrevocableTrustIndex As Integer = -1,
		Optional ByVal theWithdrawIncomeOnlyIndex As Integer = -1) As Boolean
		' Checks every field laid out by LayOutControls in array order and stops at the first
		' problem, showing one message box and returning False. True means every field passed and
		' its FieldAs* members hold the converted values. The optional indexes point at the
		' irrevocable-trust and withdraw-income-only check boxes in the same array, or are -1 when
		' the screen has none.
		Const ERRORMSG2 As String = "You mistakenly have omitted the "
		Const ERRORMSG3 As String = " in the "
		Const ERRORMSG4 As String = " field." & vbCrLf & "Please enter this necessary data."
		Dim ErrMsg As String = ""
		Dim JIndex As Integer
		Dim FieldEditTestLocal As Integer
		Dim FieldNeeded As Boolean
		Dim CheckBoxLocal As Boolean
		Dim ErrorFieldName As String
		Dim ErrColon As Integer
		Dim FieldName As String
		Dim FieldTextValueLocal As Decimal
		Dim InputFraction As Decimal
		Dim IsValidPercent As Boolean
		Dim IsValid As Boolean
		'
		Dim theAccountOwnerIsRequiredIndex As Integer
		' These support the two cross-field rules: whether the owner message adds the Third Party
		' hint, and whether a blank amount is allowed because withdraw-income-only is checked.
		Dim theWithdrawIsRequiredIndex As Integer
		Dim theAccountOwnerNeeded As Boolean
		' The error handler in force is whichever On Error GoTo ran most recently, and it carries
		' over from one field to the next, so a case that converts input should set its own
		' handler first.
		Dim theWithdrawalNeeded As Boolean
		'
		On Error GoTo TestDataEnteredError
		'
		For JIndex = 0 To UBound(FieldDefArray)
			' Check boxes, options, spacers and headings get an empty FieldName, so the required
			' test cannot fail them; their values are read in the second Select instead.
			If FieldDefArray(JIndex).FieldType = FIELDTYPEOPTION Or FieldDefArray(JIndex).FieldType = FIELDTYPECHECK _
				Or FieldDefArray(JIndex).FieldType = FIELDTYPESPACER _
				Or FieldDefArray(JIndex).FieldType = FIELDTYPESECTIONHEAD Then
				FieldName = "" 'no data, don't examine further
			ElseIf FieldDefArray(JIndex).FieldType = FIELDTYPECOMBO Then
				' FieldControl is an Object, so .text and .Checked are late-bound calls on
				' whatever control LayOutControls stored.
				FieldName = FieldDefArray(JIndex).FieldControl.text
				' The combo prompt counts as no choice: it is wiped from the control and treated
				' as blank, so a required combo left on the prompt fails.
				If FieldName = "Make a selection" Then
					FieldDefArray(JIndex).FieldControl.text = ""
					FieldName = ""
				End If
			Else
				FieldName = FieldDefArray(JIndex).FieldControl.text
			End If
			' Same flag removal as in LayOutControls; FieldNeeded is what drives the missing-value
			' branch below.
			If FieldDefArray(JIndex).FieldEditTest > FIELDREQUIRED Then
				FieldNeeded = True
				FieldEditTestLocal = FieldDefArray(JIndex).FieldEditTest - FIELDREQUIRED
			Else
				FieldNeeded = False
				FieldEditTestLocal = FieldDefArray(JIndex).FieldEditTest
			End If
			' The field is required and blank, and each edit code picks its own message. Codes
			' with no branch here, such as FIELDOPTION, fall through to NextField.
			If FieldNeeded And (Len(FieldName) = 0) Then 'missing field
				' Insured prompts jump straight to ShowMessage, skipping the "For the field
				' labeled" prefix.
				If FieldEditTestLocal = FIELDINSURED Then
					ErrMsg = "Please select the insured person."
					GoTo ShowMessage
				ElseIf FieldEditTestLocal = FIELD2NDINSURED Then
					ErrMsg = "Please select the second insured person."
					GoTo ShowMessage
					'Start: 020610a
				ElseIf FieldEditTestLocal = FIELDTITLE Then
					ErrorFieldName = "title"
					GoTo ShowFieldError
					'End: 020610a
				ElseIf FieldEditTestLocal = FIELDPERIOD Then '20090411 d
					ErrorFieldName = "period"
					GoTo ShowFieldError
				ElseIf FieldEditTestLocal = FIELDTEXT Then
					ErrorFieldName = "text"
					GoTo ShowFieldError
				ElseIf FieldEditTestLocal = FIELDOWNER Then
					' The Third Party hint is added only when a trust index was given, the object
					' is an "account" and the box at that index is checked. Every path reaches the
					' same owner message.
					theAccountOwnerNeeded = False
					If theIrrevocableTrustIndex <> -1 Then
						theAccountOwnerIsRequiredIndex = theIrrevocableTrustIndex
						If myObject.ObjectType = "account" Then
							If CBool(FieldDefArray(theAccountOwnerIsRequiredIndex).FieldControl.Checked) = True Then
								theAccountOwnerNeeded = True
								GoTo ShowTheRealError
							Else
								GoTo ShowTheRealError
							End If
						Else
							GoTo ShowTheRealError
						End If
					Else
						GoTo ShowTheRealError
					End If
ShowTheRealError:
					ErrMsg = "Please select an account owner."
					If theAccountOwnerNeeded = True Then
						ErrMsg = ErrMsg & vbCrLf & "(Use ""Third Party"" if owned outside your estate.)"
						GoTo ShowMessage
					Else
						GoTo ShowMessage
					End If
					'
				ElseIf FieldEditTestLocal = FIELDYEAR Or FieldEditTestLocal = FIELDSTARTYEAR Or FieldEditTestLocal = FIELDPARMCHANGESTARTYEAR Then
					'
					ErrorFieldName = "year"
					GoTo ShowFieldError
					'
				ElseIf FieldEditTestLocal = FIELDDATE Then
					ErrorFieldName = "date"
					GoTo ShowFieldError
					'
				ElseIf FieldEditTestLocal = FIELDPERCENT Then
					ErrorFieldName = "percentage"
					GoTo ShowFieldError
				ElseIf FieldEditTestLocal = FIELDMONEY Then 'money
					' A blank required amount passes when the object is a withdrawal and its
					' withdraw-income-only box is checked. Otherwise the message names only the
					' amount for params, summary, insurance and annuity objects, and both choices
					' for all others.
					theWithdrawIsRequiredIndex = False
					theWithdrawalNeeded = False
					If theWithdrawIncomeOnlyIndex <> -1 Then
						theWithdrawIsRequiredIndex = theWithdrawIncomeOnlyIndex
						If myObject.ObjectType = "withdrawal" Then
							If CBool(FieldDefArray(theWithdrawIsRequiredIndex).FieldControl.Checked) = True Then
								theWithdrawalNeeded = True
							End If
						End If
					End If
					If theWithdrawalNeeded = False Then
						If myObject.ObjectType = "params" _
							Or myObject.ObjectType = "summary" _
							Or myObject.ObjectType = "insurance" _
							Or myObject.ObjectType = "annuity" Then
							ErrorFieldName = "amount"
							GoTo ShowFieldError
						Else
							ErrorFieldName = "checkmark for ""Withdraw Income Only"", or the amount"
							GoTo ShowFieldError
						End If
					Else
						GoTo NextField
					End If
				ElseIf FieldEditTestLocal = FIELDPRIORITY Then
					ErrorFieldName = "priority"
					GoTo ShowFieldError
				ElseIf FieldEditTestLocal = FIELDAGE Then
					ErrorFieldName = "age"
					GoTo ShowFieldError
				ElseIf FieldEditTestLocal = FIELDRANK Then
					ErrorFieldName = "sequence number"
					GoTo ShowFieldError
				ElseIf FieldEditTestLocal = FIELDSTATECODE Then
					ErrorFieldName = "state code"
					GoTo ShowFieldError
				ElseIf FieldEditTestLocal = FIELDDESTINATION Then
					ErrorFieldName = "destination"
					GoTo ShowFieldError
				ElseIf FieldEditTestLocal = FIELDBENEFICIARY Then
					ErrorFieldName = "beneficiary"
					GoTo ShowFieldError
				Else
					GoTo NextField
				End If
			Else
				Select Case FieldEditTestLocal 'field needed but missing is tested above, here just err check
					Case FIELDTITLE
						' The title is stored before the uniqueness test, so FieldAsString holds
						' the typed text even when the test fails.
						FieldDefArray(JIndex).FieldAsString = FieldName
						If TitleIsUnique(myObject, FieldName) = False Then
							GoTo ShowFieldError1
						End If

					' Combo text the user edited must still equal the display text of one item. A
					' blank passes here, because the required test already ran above.
					Case FIELDDESTINATION, FIELDBENEFICIARY, FIELDINDEXINGSTARTYEAR
						Dim theCombo As ComboBox
						Dim FoundMatch As Boolean
						Dim JJ As Integer
						theCombo = FieldDefArray(JIndex).FieldControl
						FoundMatch = False
						With theCombo
							For JJ = 0 To .Items.Count - 1
								If .GetItemText(.Items(JJ)) = FieldName Or FieldName = "" Then
									FoundMatch = True
									Exit For
								End If
							Next
						End With
						If Not (FoundMatch) Then
							GoTo ShowSelectionError
						Else
							FieldDefArray(JIndex).FieldAsString = FieldName
						End If
					Case FIELDTEXT, FIELDSTATECODE, FIELDASSETCLASS
						FieldDefArray(JIndex).FieldAsString = FieldName
					Case FIELDOWNER, FIELD2NDINSURED, FIELDINSURED
						FieldDefArray(JIndex).FieldAsString = FieldName
					Case FIELDYEAR, FIELDSTARTYEAR, FIELDPARMCHANGESTARTYEAR  'may be blank or zero
						If Len(FieldName) > 0 Then
							On Error GoTo TestDataEnteredError '020610a
							' CInt rounds a fractional year and raises on non-numeric text; that
							' error lands in TestDataEnteredError, which returns False without a
							' message.
							FieldTextValueLocal = CInt(FieldName)
							If FieldEditTestLocal = FIELDSTARTYEAR Or FieldEditTestLocal = FIELDPARMCHANGESTARTYEAR Then
								' A leading minus on a start year marks the object to be ignored,
								' so "-2030" is stored as 2030 with IgnoreNow set. Accepted years
								' run from 1951 to 2399.
								If FieldTextValueLocal < 0 Then
									FieldTextValueLocal = Math.Abs(FieldTextValueLocal)
									myObject.IgnoreNow = True
								End If
							End If
							FieldDefArray(JIndex).FieldAsInteger = FieldTextValueLocal '0122101
							If FieldDefArray(JIndex).FieldAsInteger <= 1950 Or FieldDefArray(JIndex).FieldAsInteger >= 2400 Then
								GoTo ShowFieldError2
							End If
						Else
							' A blank parameter-change start year is stored as -1, which
							' ParameterChangeDataError reports as a missing effective year.
							If FieldEditTestLocal = FIELDPARMCHANGESTARTYEAR Then
								FieldDefArray(JIndex).FieldAsInteger = -1
							End If
						End If
					Case FIELDDATE
						If Len(FieldName) > 0 Then
							On Error GoTo TestDataEnteredError5
							' CDate parses with the current culture's formats. Text it cannot
							' parse goes to TestDataEnteredError5, and dates before 1800 are
							' refused.
							FieldDefArray(JIndex).FieldAsDate = CDate(FieldName)
							If FieldDefArray(JIndex).FieldAsDate < #1/1/1800# Then
								GoTo ShowFieldError4
							End If
						End If
					Case FIELDPERCENT
						'InputPercent = D.D% only, NNN% is invalid
						On Error GoTo PercentErrorHandler
						' ConvertPercentString returns a fraction: "12.5%" becomes 0.125 and a
						' plain "20" becomes 0.2. A blank returns -1 with IsValidPercent True, so
						' a blank optional percent is stored as -1.
						InputFraction = ConvertPercentString(FieldName, IsValidPercent)
						If IsValidPercent Then
							FieldDefArray(JIndex).FieldAsSingle = InputFraction
							FieldDefArray(JIndex).FieldAsDecimal = InputFraction
						Else
							GoTo PercentErrorHandler
						End If
					Case FIELDPERCENTPLUSMINUS 'allow negative values here for parameter change screen
						Dim NegFlag As Boolean
						Dim theFirstOne As String
						On Error GoTo PercentErrorHandler
						NegFlag = False
						' A leading minus is removed before conversion and remembered, and the
						' result is stored as a growth factor around 1.
						FieldName = FieldName.Trim
						theFirstOne = Left(FieldName, 1)
						If theFirstOne = "-" Then
							NegFlag = True
							FieldName = Right(FieldName, FieldName.Length - 1)
						End If
						InputFraction = ConvertPercentString(FieldName, IsValidPercent)
						If IsValidPercent Then
							' A reduction over 100% is refused, since 1 minus it would fall below
							' zero: "-150%" gives 1.5 and is rejected.
							If CDbl(InputFraction) > 1 And NegFlag = True Then
								GoTo ErrorMsgExceeds100Percent
							End If
							' A blank keeps -1, "-5%" becomes 1 - 0.05 = 0.95, and "5%" becomes
							' 1.05.
							If InputFraction = -1 Then 'means left blank
							ElseIf NegFlag Then
								InputFraction = 1 - InputFraction
							Else
								InputFraction = 1 + InputFraction
							End If

							FieldDefArray(JIndex).FieldAsSingle = InputFraction
							FieldDefArray(JIndex).FieldAsDecimal = InputFraction
						Else
							GoTo PercentErrorHandler
						End If
					Case FIELDMONEY
						' For a withdrawal, a checked withdraw-income-only box together with a
						' typed amount is refused, and the message names both labels.
						If theWithdrawIncomeOnlyIndex <> -1 Then
							theWithdrawIsRequiredIndex = theWithdrawIncomeOnlyIndex
							If myObject.ObjectType = "withdrawal" Then
								If CBool(FieldDefArray(theWithdrawIsRequiredIndex).FieldControl.Checked) = True _
									And FieldName.Length > 0 Then
									ErrMsg = _
										"You mistakenly have specified both the """ &
										FieldDefArray(JIndex).FieldLabel & """ field and the """ _
										& FieldDefArray(theWithdrawIsRequiredIndex).FieldLabel & """ field."
									GoTo AlertUserAndExit
								Else
								End If
							End If
						End If
						On Error GoTo BadFieldEntered

						' ConvertCurrencyString fails with 0 for unreadable text and -1 for
						' out-of-range values. A blank converts to 0 successfully, so an optional
						' blank amount is stored as 0.
						FieldTextValueLocal = ConvertCurrencyString(FieldName, IsValid)
						If IsValid = False Then
							If FieldTextValueLocal = 0 Then
								GoTo BadFieldEntered
							ElseIf FieldTextValueLocal < 0 Then 'one cent negatives are allowed
								GoTo ShowFieldError2
							End If
						End If
						' Stored as whole dollars; for example, "$1,234.56" is stored as 1235.
						FieldDefArray(JIndex).FieldAsCurrency = Math.Round(FieldTextValueLocal, 0)
					Case FIELDMONEYPLUSMINUS
						'allow negatives between 0 and -100
						If Len(FieldName) = 0 Then
							' A blank is stored as -1, the "no change" marker that
							' ParameterChangeDataError tests for.
							FieldDefArray(JIndex).FieldAsCurrency = -1
							Exit Select
						End If
						On Error GoTo BadFieldEntered
						Dim FirstChar As String
						FirstChar = Mid(FieldName, 1, 1)
						' A leading "+" is dropped so a positive change can be typed explicitly;
						' negatives get through because AllowNegative is passed as True.
						If FirstChar = "+" Then
							FieldName = Mid(FieldName, 2, Len(FieldName) - 1)
						End If
						FieldTextValueLocal = ConvertCurrencyString(FieldName, IsValid, True)
						If IsValid = False Then
							If FieldTextValueLocal = 0 Then
								GoTo BadFieldEntered
							ElseIf FieldTextValueLocal > -100 And FieldTextValueLocal < 0 Then 'small negatives are disallowed
								GoTo ShowFieldError2
							End If
						End If
						FieldTextValueLocal = Math.Round(FieldTextValueLocal, 0)
						' After rounding, negatives from -1 to -99 are refused, so "-250" is
						' stored as -250 while "-50" is rejected. A result of 0 is stored as -1,
						' the same as a blank.
						If FieldTextValueLocal > -100 AndAlso _
							FieldTextValueLocal < 0 Then
							GoTo ShowFieldError3
							'Start: 20081204 e
						ElseIf FieldTextValueLocal = 0 Then 'placeholder for value as 0 changed to -1
							FieldTextValueLocal = -1
							'End: 20081204 e
						End If
						FieldDefArray(JIndex).FieldAsCurrency = FieldTextValueLocal
					Case FIELDPARMCHANGEMONEY
						If Len(FieldName) = 0 Then
							FieldDefArray(JIndex).FieldAsCurrency = -1
							Exit Select
						End If
						On Error GoTo BadFieldEntered
						' Same rule as above that a blank is stored as -1, but here negatives are
						' out of range and rejected.
						FieldTextValueLocal = ConvertCurrencyString(FieldName, IsValid)
						If IsValid = False Then
							If FieldTextValueLocal = 0 Then
								GoTo BadFieldEntered
							ElseIf FieldTextValueLocal < 0 Then
								GoTo ShowFieldError2
							End If
						End If
						FieldDefArray(JIndex).FieldAsCurrency = Math.Round(FieldTextValueLocal, 0)
					Case FIELDPRIORITY
						If Len(FieldName) > 0 Then
							On Error GoTo BadFieldEntered
							' Priorities must be from 1 to 100; non-numeric text raises into
							' BadFieldEntered.
							FieldDefArray(JIndex).FieldAsInteger = CInt(FieldName)
							If FieldDefArray(JIndex).FieldAsInteger <= 0 _
								Or FieldDefArray(JIndex).FieldAsInteger > 100 Then
								GoTo ShowFieldError2
							End If
						End If
					Case FIELDAGE, FIELDRANK
						If Len(FieldName) > 0 Then
							On Error GoTo BadFieldEntered
							' Ages and ranks, like periods below, must be from 1 to 199.
							FieldDefArray(JIndex).FieldAsInteger = CInt(FieldName)
							If FieldDefArray(JIndex).FieldAsInteger <= 0 _
								Or FieldDefArray(JIndex).FieldAsInteger >= 200 Then
								GoTo ShowFieldError2
							End If
						End If
					Case FIELDPERIOD
						If Len(FieldName) > 0 Then
							On Error GoTo BadFieldEntered
							FieldDefArray(JIndex).FieldAsInteger = CInt(FieldName)
							If FieldDefArray(JIndex).FieldAsInteger <= 0 _
								Or FieldDefArray(JIndex).FieldAsInteger >= 200 Then
								GoTo ShowFieldError2
							End If
						End If
					Case FIELDCHECK
						' Check and option values are read whether or not the field is required,
						' since their FieldName was set empty above.
						CheckBoxLocal = CBool(FieldDefArray(JIndex).FieldControl.Checked)
						'true means the box has a check in it
						FieldDefArray(JIndex).FieldAsBoolean = CheckBoxLocal
					Case FIELDOPTION
						CheckBoxLocal = CBool(FieldDefArray(JIndex).FieldControl.Checked)
						'true means the box has a check in it
						FieldDefArray(JIndex).FieldAsBoolean = CheckBoxLocal
						'
					Case Else
						'
				End Select
			End If
' Jump target for fields that need no further checks.
NextField:
		Next
		' Reached only when every field has passed.
		TestDataEntered = True
		'
		Exit Function
		'
ShowSelectionError:
		' A selection error shows its own message without the label prefix and returns at once.
		ShowMsgBox("You have edited your selected value at" & vbCrLf & """" _
			& FieldDefArray(JIndex).FieldLabel & """, " & vbCrLf _
			& "but the result is not a valid entry." & vbCrLf _
			& "Please make your selection again.", vbExclamation, "Forecaster", MessageBoxButtons.OK)
		TestDataEntered = False
		Exit Function
' Runtime errors caught here return False without showing any message.
TestDataEnteredError:
		ErrorFieldName = ""
		GoTo ErrorReset
' Builds "You mistakenly have omitted the <name> in the <label> field", adding for percents that a
' zero is allowed, then goes on to the common prefix.
ShowFieldError:
		ErrMsg = ERRORMSG2 & ErrorFieldName & ERRORMSG3 _
			& FieldDefArray(JIndex).FieldLabel & ERRORMSG4
		If FieldEditTestLocal = FIELDPERCENT Then
			ErrMsg = ErrMsg & " A zero is allowed, if that is your intent."
		End If
		GoTo AlertUserAndExit
ShowFieldError1:
		ErrMsg = _
			"You mistakenly have entered the name """ & FieldName _
			& """ for field """ & FieldDefArray(JIndex).FieldLabel _
			& """, but that name is a duplicate of another." & vbCrLf & "Please change your entry."
		GoTo AlertUserAndExit
ShowFieldError2:
		ErrMsg = _
		"You mistakenly have entered an unreasonable data value in the  """ _
		 & FieldDefArray(JIndex).FieldLabel _
		 & """ field." & vbCrLf & "Please change your entry."
		GoTo AlertUserAndExit
ShowFieldError3:
		ErrMsg = _
"You mistakenly have entered a too small negative dollar" & vbCrLf & "value (between 0 And -100) in the  """ _
	 & FieldDefArray(JIndex).FieldLabel _
	 & """ field." & vbCrLf & "Please change your entry."
		GoTo AlertUserAndExit
ShowFieldError4:
		ErrMsg = """" & FieldDefArray(JIndex).FieldControl.text _
		& """ is not a reasonable date value."
		GoTo AlertUserAndExit

TestDataEnteredError5:

		ErrMsg = "You mistakenly have entered a date value, " _
		& """" & FieldDefArray(JIndex).FieldControl.text & """" _
		& ", that is not correctly formatted for a date value." & vbCrLf & "Please change your entry to the" _
		& " correct format, yyyy.mm.dd, or yyyymmdd."
		GoTo AlertUserAndExit
BadFieldEntered:
		ErrMsg = "You mistakenly have entered a money value, " _
			& """" & FieldDefArray(JIndex).FieldControl.text & """" _
			& ", that is not correctly formatted for a money value. It must be a number between 1 and 1,000,000,000."
		GoTo AlertUserAndExit
PercentErrorHandler:
		ErrMsg = "You mistakenly have entered a percent value, " _
			& """" & FieldDefArray(JIndex).FieldControl.text & """" & " " _
			& BadPercentEntryErrorMsgText()
		GoTo AlertUserAndExit
' Sets the message and falls straight into AlertUserAndExit without a GoTo.
ErrorMsgExceeds100Percent:
		ErrMsg = "the percentage factor of " _
			& """" & FieldDefArray(JIndex).FieldControl.text _
			& """" & " " & " exceeds -100%. Please reduce."
AlertUserAndExit:
		' Prefixes the field's label, cut at its first colon; a label "Amount:" yields "For the
		' field labeled "Amount", ...".
		ErrColon = InStr(FieldDefArray(JIndex).FieldLabel, ":")
		If ErrColon > 0 Then
			ErrorFieldName = Left(FieldDefArray(JIndex).FieldLabel, ErrColon - 1)
		Else
			ErrorFieldName = FieldDefArray(JIndex).FieldLabel
		End If
		ErrMsg = "For the field labeled """ & ErrorFieldName & """, " & ErrMsg
' Reached by fall-through from the prefix step, or directly by the insured and owner prompts,
' which show without a prefix.
ShowMessage:
		ShowMsgBox(ErrMsg, vbExclamation, "Forecaster", MessageBoxButtons.OK)
		'Start: 020610a
		FieldName = ""
		'End: 020610a
ErrorReset:
		' Every error path except the selection error ends here and returns False.
		TestDataEntered = False

	End Function
    '
    Friend Sub TestTrialValue(Number As String, ByRef Success As Boolean)
        'evaluates return value from input box to validate trial value
        'and is called from the GoButton handler in salespanels
        On Error GoTo NotAGoodTrialCount
        ' CInt raises on non-numeric text, which jumps to the prompt just as a count under 40
        ' does. So "25" and "abc" both ask the user, while "1000" passes without a prompt.
        If CInt(Number) >= 40 Then
            Success = True
            Return
        End If
NotAGoodTrialCount:
        If String.IsNullOrEmpty(Number) Then
            Number = "-blank-"
        End If
        Dim itsOK As Integer = ShowMsgBox("""" & Number & """" _
                        & " is not a large enough" _
                        & " trial value for a valid simulation." & vbCrLf _
                        & "Continue anyway?",
                        vbQuestion, "Forecaster", MessageBoxButtons.OKCancel)
        ' OK accepts the low value anyway; Cancel sets Success to False so the caller can stop.
        If itsOK = vbOK Then
            Success = True
        Else
            Success = False
        End If
    End Sub
    '
    Friend Function TestVariances(Source1 As TextBox,
                                           Source2 As TextBox,
                                           Source3 As TextBox,
                                           Source4 As Textbox
                                           ) As Boolean
        Dim InputFraction As Decimal
        Dim IsValid As Boolean
        InputFraction = 0
        ' Sums the four fractions; each call overwrites IsValid, so only the sum is used. A blank
        ' box contributes -1 to the sum and unreadable text contributes 0.
        InputFraction = InputFraction + ConvertPercentString(Source1.Text, IsValid)
        InputFraction = InputFraction + ConvertPercentString(Source2.Text, IsValid)
        InputFraction = InputFraction + ConvertPercentString(Source3.Text, IsValid)
        InputFraction = InputFraction + ConvertPercentString(Source4.Text, IsValid)
        ' Variance counts as present when the sum is positive or TestAllForSpecificSDForAccountROI
        ' returns True; AllVariancesZero records the outcome for other code.
        If InputFraction > 0 OrElse  TestAllForSpecificSDForAccountROI() Then
            AllVariancesZero = False
            TestVariances = True
        Else
            '
            AllVariancesZero = True
            ' With no variance the user decides; OK returns True while AllVariancesZero stays
            ' True.
            Dim itsOK As Integer = ShowMsgBox("Your ROI variations and COLA variations are all 0%." & vbCrLf _
                                               & "This will not produce a valid simulation." & vbCrLf _
                                               & "Continue anyway?",
                                              vbQuestion, "Forecaster", MessageBoxButtons.OKCancel)
            If itsOK = vbOK Then
                TestVariances = True
            Else
                TestVariances = False
            End If
        End If
    End Function
    '
    Friend Function TestInteger(Source As TextBox,
                                    ByRef Success As Boolean) As String
        'special routine for initialresidentstate on singleoptions form
        'validates whether the number can be expressed as an integer
        'and returns the integer value as a string
        Dim Msg As String
        Dim NumData As String
        On Error GoTo ErrorHandler
        Dim FixedValue As Integer
        Dim StringValue As String

        NumData = Source.Text
        ' CInt rounds, so "3.6" returns "4" with Success True. Non-numeric text jumps to the
        ' handler, which returns the original text (or -blank-) with Success False.
        FixedValue = CInt(NumData)
        StringValue = Format(FixedValue, "")
        Success = True
        Return StringValue
ErrorHandler:
        ' Msg stays empty when the box has no Tag; otherwise the Tag serves as the field name in
        ' the message.
        If Len(Source.Tag) > 0 Then
            Msg = " in the field for """ & Source.Tag & """"
        End If
        If String.IsNullOrEmpty(NumData) Then
            NumData = "-blank-"
        End If

        ShowMsgBox("""" & NumData & """" & Msg _
                        & " is not a valid number. Please enter a " _
                        & "new number.",
                         vbExclamation, "Forecaster", MessageBoxButtons.OK)
        Success = False
        Return NumData
    End Function
    '
    Friend Sub TestCurrencyString(Source As TextBox, ByRef Success As Boolean)
        Dim ErrMsg As String = ""
        Dim theValue As Decimal
		' Only Success matters to the caller; the converted value is discarded, and the message
		' names the Tag as the field when there is one.
		theValue = ConvertCurrencyString(Source.Text, Success)
        If Success = False Then
            If Len(Source.Tag) > 0 Then
                ErrMsg = " in the field for """ & Source.Tag & """"
            End If
            ShowMsgBox("You mistakenly have entered a money value, " _
                    & """" & Source.Text & """" & ErrMsg _
                    & ", that is not correctly formatted for a money value. It must be" _
                & " a number between 1 and 1,000,000,000. " _
                    & "Please enter a new number.",
                vbExclamation, "Forecaster", MessageBoxButtons.OK)
        End If
    End Sub
    '
    Friend Sub TestPercentString(Source As String, ByRef Success As Boolean)
        Dim theValue As Decimal
        ' Sets Success without any message. A blank string reports Success True, because
        ' ConvertPercentString returns -1 for it without failing.
        theValue = ConvertPercentString(Source, Success)
    End Sub
	Friend Sub TestPercentEntry(Source As TextBox, ByRef Success As Boolean, Optional AllowBlank As Boolean = False)
		'parm checking doesn't have a dialog but does have to blank the data entry box
		If AllowBlank And Source.Text.Length = 0 Then
			' A blank is accepted only when AllowBlank is True; any other text goes through
			' SyncNumerics.
			Success = True
			Exit Sub
		End If
		' Source is passed as its own target, so the box is checked and reformatted in place.
		Success = SyncNumerics(Source, Source)
	End Sub
	Friend Function SyncNumerics(ByRef Target As TextBox, Source As TextBox,
		Optional Factor As Decimal = 1) As Boolean
		'target is object to receive formatted 0.0% values
		'source is object containing typed value 
		'syncs the value between target formatted value and source typed value
		'the reason for needing to pass source and target is that source is only formatted on the form
		'but target could also be formatted on the PersonLifeEvent form.
		'****************************************************
		Dim InputFraction As Decimal
		Dim IsValid As Boolean
		Dim tempString As String
		Dim prob As String
		'************************
		prob = ""
		Dim SelectLocation As Long
		Dim SelectLength As Long
		'************************************
		SelectLocation = Source.SelectionStart
		' The caret and selection are saved so they can be restored after the text is rewritten.
		' While typing, a lone "." or ".%" with the caret after the dot is left alone so the user
		' can go on typing digits.
		SelectLength = Source.SelectionLength
		'************************
		If SelectLocation = 1 _
			And (Source.Text = "." Or Source.Text = ".%") _
			And SomeFieldChanged Then 'desire is to temporarily allow this
			Return True
		ElseIf JustTypedTrailingZeroInFractionPart(SelectLocation, Source.Text) Then
			Return True
		End If
		'*******************************************************
		InputFraction = ConvertPercentString(Source.Text, IsValid)
		' -1 means blank or a leading %. While typing, the caret moves to position 1 and the
		' function falls out to ErrorReset, returning False without a message; otherwise the text
		' is treated as invalid.
		If InputFraction = -1 Then
			If SomeFieldChanged Then
				'Source is in partial edit mode at start of keypress only
				Source.SelectionStart = 1
				GoTo ErrorReset
			Else
				IsValid = False
			End If
		End If
		If Not IsValid Then
			' While typing, the target shows "?" so it does not keep a formatted value that no
			' longer matches the source.
			If SomeFieldChanged Then
				IgnoreChangeEvent = True
				Target.Text = "?"
				IgnoreChangeEvent = False
			End If
			If Len(Source.Tag) > 0 Then
				prob = " in the field for """ & Source.Tag & """"
			End If
			Dim tempstring2 As String
			If InputFraction = -1 Then
				tempstring2 = "You mistakenly have entered a blank value"
			Else
				tempstring2 = "You mistakenly have entered a percent value, " _
					& """" & Source.Text & """"
			End If
			tempstring2 = tempstring2 & prob & ", that " _
				& BadPercentEntryErrorMsgText() & " " _
				& "Please enter a new number."
			ShowMsgBox(tempstring2, vbExclamation, "Forecaster", MessageBoxButtons.OK)
			' The caret goes back where the user left it before returning False.
			Source.SelectionStart = SelectLocation
			Return False
		End If
		'***************************************************************8
		If SomeFieldChanged Then
			' The target gets the fraction times Factor, formatted by FormatPercent; with the
			' default Factor of 1 it mirrors the source. The write is skipped when the text
			' already matches.
			tempString = FormatPercent(InputFraction * Factor)
			If Target.Text <> tempString Then
				IgnoreChangeEvent = True
				Target.Text = tempString
				IgnoreChangeEvent = False
			End If
		End If
		' Mid at SelectLocation reads the character just left of the caret. If that character is
		' ".", the source keeps its raw text so the user can type the fraction digits; otherwise,
		' including when the caret is at 0, the source is rewritten in formatted form.
		If SelectLocation > 0 Then
			If Mid(Source.Text, SelectLocation, 1) <> "." Then
				Source.Text = FormatPercent(InputFraction)
			End If
		Else
			Source.Text = FormatPercent(InputFraction)
		End If
		' Rewriting Text moves the caret, so it is restored to the saved position.
		Source.SelectionStart = SelectLocation
		Return True
ErrorReset:
    End Function
    '
    Friend Function ConvertCurrencyString(DataText As String,
                                          ByRef Success As Boolean,
                                          Optional AllowNegative As Boolean = False) As Decimal
        '
        'return 0 if not a number, -1 if out of range
        'calling routine will use the global value for the exception messages
        '
        Dim MaxCurrencyValue As Double = 1000000000.0R 'for measuring yearly values
        Dim MinCurrencyValue As Double
        Dim TD As Double
        Dim newvalue As Double
        'accepts c$nnn.dd and returns decimal string format
        'doesn't notice if the input value is too big for decimal format
        'later will change type in data file itself and defined object type to double
        'to prevent numeric overflow. Then if can't convert, will notice 0 value

        'also has code in it to ensure that positive values less than 1 penny will not be 0
        '
        On Error GoTo ErrorHandler
        ' Only AllowNegative allows values down to -1,000,000,000; otherwise the range runs from 0
        ' up to, but not including, 1,000,000,000.
        If AllowNegative = True Then
            MinCurrencyValue = -MaxCurrencyValue
        Else
            MinCurrencyValue = 0.00D
        End If
        ' ScrubNumber returns 0 for text it cannot read. A 0 from anything other than blank, "0"
        ' or "$0" is therefore treated as unreadable and returns 0 with Success False, while blank
        ' text passes and converts to 0.
        TD = ScrubNumber(DataText)
        If TD = 0 And Len(DataText) > 0 And DataText <> "0" And DataText <> "$0" Then
            GoTo ErrorHandler
        End If
        ' Math.Round defaults to banker's rounding, so 2.5 becomes 2 and 3.5 becomes 4.
        newvalue = Math.Round(TD, 0)
        ' An out-of-range value, or a positive amount that rounds to 0 such as "0.4", returns -1
        ' with Success False, so callers can tell it apart from unreadable text.
        If Not (MinCurrencyValue <= TD And TD < MaxCurrencyValue) OrElse (TD > 0 And newvalue = 0) Then
            ConvertCurrencyString = -1
            GoTo ErrorReset
        End If
        ' For example, "$1,234.56" gives 1235 with Success True.
        ConvertCurrencyString = CDec(newvalue)
        Success = True '020768d
        Exit Function
ErrorHandler:
        ConvertCurrencyString = 0
ErrorReset:
        Success = False '020768d

    End Function
    '
    Friend Function ScrubNumber(NumText As String,
                    Optional ByVal ScrubRadix As Double = 10.0R,
                    Optional ByVal ScrubStrict As Boolean = True) As Double

        ' Reads a number out of loosely typed text by keeping digits, one decimal point and a
        ' minus sign, and returns it as a Double. With a radix other than 10, the fractional
        ' digits are reinterpreted afterwards.
        Dim StLen As Integer
        Dim I As Integer
        Dim ChrText As String = ""
        Dim FloatFlag As Integer = 0
        Dim OutStr As String = ""
        ' Trim outer spaces.
        Dim DigitFlag As Integer = 0
        Dim CharFlag As Integer = 0
        Dim SignFlag As Integer = 0
        Dim NumTrailer As Double
        Dim NumInt As Double
        Dim RadixFlag As Integer = 0

        NumText = Trim(NumText)
        ' Get length of string.
        StLen = Len(NumText)
        ' Extract Text characters one at a time, keeping signs and digits only.
        If ScrubRadix <> 10 Then RadixFlag = -1
        For I = 1 To StLen

            ChrText = Mid(NumText, I, 1)
            ' Before testing, "(" counts as a minus sign and "^" as a decimal point.
            If ChrText = "(" Then ChrText = "-" '020768a
            If ChrText = "^" Then ChrText = "." '060772a
            ' A minus is kept only as the first kept character or as the very last character, and
            ' only the first "." is kept; for example, "$-1,250.5" keeps "-1250.5".
            If (ChrText >= "0" And ChrText <= "9") _
                Or (ChrText = "-" And CharFlag = 0) _
                Or (ChrText = "." And FloatFlag = 0) _
                Or (ChrText = "-" And I = StLen And SignFlag = 0) Then
                OutStr = OutStr & ChrText
                If ChrText >= "0" And ChrText <= "9" Then DigitFlag = -1
                If ChrText = "." Then FloatFlag = -1
                If ChrText = "-" Then SignFlag = -1
                CharFlag = -1

            Else

                ' In strict mode, which is the default, any character other than %, $ and comma
                ' makes the whole result 0, so "12a" returns 0. In lenient mode such characters
                ' are simply skipped.
                If ScrubStrict Then
                    If ChrText <> "%" And ChrText <> "$" And ChrText <> "," Then
                        OutStr = "0"
                        Exit For
                    End If
                End If
            End If
        Next

        ' Text with no digits at all, such as "-" or ".", also returns 0.
        If OutStr = "" Or DigitFlag = 0 Then
            OutStr = "0" '
        End If
        'the following deals with the target radix <> decimal case
        ScrubNumber = CDbl(OutStr) 'will be the value without any fraction so far
        ' A radix below 10 becomes tenths and a two-digit radix becomes hundredths, and the
        ' fractional part is divided by that. With radix 12, "5.06" gives 5 + 0.06/0.12 = 5.5;
        ' with radix 4, "2.2" gives 2 + 0.2/0.4 = 2.5.
        If RadixFlag = -1 And ScrubNumber <> 0 Then
            'we are converting from a radix such as 12, to a decimal value
            If ScrubRadix < 10 Then ScrubRadix = ScrubRadix / 10
            If ScrubRadix > 10 And ScrubRadix < 100 Then ScrubRadix = ScrubRadix / 100

            NumInt = Fix(ScrubNumber)
            NumTrailer = ScrubNumber - NumInt
            NumTrailer = NumTrailer / ScrubRadix
            ScrubNumber = NumTrailer + NumInt

        End If
        Return ScrubNumber
    End Function
    '
    Private Function JustTypedTrailingZeroInFractionPart(SelectPosition As Long, DataText As String) As Boolean
        ' Returns True when the caret is at or past the decimal point and the digits after it,
        ' ignoring a trailing %, end in 0. For "12.50%" with the caret at 5, the fraction part is
        ' "50", so the result is True.
        Dim ConstructText As String = DataText
        Dim PercentPosition As Integer = InStr(DataText, "%")
        Dim DecPosition As Integer = InStr(DataText, ".")
        ' Blank text or a leading % never counts.
        If PercentPosition = 1 Or Len(Trim(DataText)) = 0 Then Return False
        If DecPosition = 0 OrElse _
            SelectPosition < DecPosition Then Return False

        ' A "." with nothing after it returns False.
        If DecPosition = PercentPosition Or DecPosition = DataText.Length Then Return False
        If PercentPosition > 0 Then 'remove %
            ConstructText = Left(ConstructText, PercentPosition - 1)
        End If

        If DecPosition = ConstructText.Length Then Return False
        ' Keeps only the characters after the decimal point.
        ConstructText = Right(ConstructText, ConstructText.Length - DecPosition)
        'has at least format .D or D.D and if last digit is 0 return true
        If Not ConstructText.EndsWith("0") Then Return False
        Return True
    End Function
    '
    Friend Function ConvertPercentString(DataText As String, ByRef Success As Boolean) As Decimal
        'designed to accept string formatted 0.0% or .00% or 12.0% etc
        '0 is not podded so we have to look for the % sign to figure format
        'returns a decimal fraction calculated from the formatted string
        'if the string looks like a fraction or a percent it just returns the converted fraction
        '
        Try
            Dim AmStrTemp As Decimal
            Dim ResultFraction As Decimal
            ' The position of the % sign decides the parse: absent, first, or later.
            Dim PctChrPos As Integer = InStr(DataText, "%")
            ' Blank text or a leading % yields -1 and still reports Success True; callers treat -1
            ' as "left blank".
            If PctChrPos = 1 Or Len(Trim(DataText)) = 0 Then
                ResultFraction = -1D
            Else
                'In form d.dd% so only the leading numbers are used
                If PctChrPos > 1 Then
                    ' Only the text before the first % is converted, so "12.5%" gives 0.125.
                    AmStrTemp = CDec(Left(DataText, PctChrPos - 1))
                    ResultFraction = AmStrTemp / 100
                ElseIf DataText = "0" Then
                    'is a numerical 0 passed as "0", assume not a percentage but a number
                    ResultFraction = 0D
                Else
                    'If no % sign then input factor should be >= 1 like 20 for 20% or 1.2 for 120%
                    'also if we just obtained a fraction from a fraction then leave it alone
                    AmStrTemp = CDec(DataText)
                    ' Without a % the number is still read as a percent, so "20" gives 0.2. Any
                    ' value below 1 other than "0", such as "0.5", raises and fails.
                    If AmStrTemp < 1 Then Err.Raise(vbObjectError + 3333)
                    ResultFraction = AmStrTemp / 100
                End If
                ' Negative results fail, so "-5%" is refused here; callers that allow a minus
                ' strip it off before calling.
                If ResultFraction < 0 Then Err.Raise(vbObjectError + 3333)
            End If
            ConvertPercentString = ResultFraction
            Success = True
        Catch
            ' Any conversion error, including text CDec cannot read, lands here; the function then
            ' returns 0 with Success False.
            Success = False
        End Try

    End Function
    '
	Public Sub FillListWithNames(List1 As ComboBox,
									 IncludeAccounts As Boolean,
									 IncludeInsurances As Boolean,
									 IncludeAnnuities As Boolean,
									 IncludeIRAs As Boolean,
									 IncludePensions As Boolean,
									 IncludePersons As Boolean,
									 IncludeThirdParty As Boolean,
									 Optional ListAssetClasses As Boolean = False)

		' When InDevEnv() returns False, errors are ignored and cleared at the end, so a failing
		' source leaves a partial list instead of stopping the layout.
		If Not InDevEnv() Then
			On Error Resume Next
		End If

        ' The list is rebuilt from scratch on every call, with Third Party first when requested.
        List1.Items.Clear() 'rewrite list
        If IncludeThirdParty = True Then
            List1.Items.Add("Third Party")
        End If
        With List1
            Dim theCollected As PlanItem
            ' Sources are appended in a fixed order: persons, accounts, IRAs, annuities, pensions,
            ' insurances, then asset class names, whatever the order of the parameters.
            If IncludePersons = True Then
                theCollected = Persons
                CheckObjectsForListAdditions(List1, theCollected)
            End If
            If IncludeAccounts = True Then 'non IRA
                theCollected = Accounts
                CheckObjectsForListAdditions(List1, theCollected)
			End If
			If IncludeIRAs = True Then
				theCollected = IRAs
				CheckObjectsForListAdditions(List1, theCollected)
			End If
			If IncludeAnnuities = True Then
				theCollected = Annuities
				CheckObjectsForListAdditions(List1, theCollected)
			End If
			If IncludePensions = True Then
				theCollected = Pensions
				CheckObjectsForListAdditions(List1, theCollected)
			End If
			If IncludeInsurances = True Then
                theCollected = Insurances
                CheckObjectsForListAdditions(List1, theCollected)
            End If
        End With
        If ListAssetClasses = True Then
            Dim K As Integer
            ' Adds every entry of MarketSimulation.AssetClassNames, from index 0 through its upper
            ' bound.
            For K = 0 To MarketSimulation.AssetClassNames.GetUpperBound(0)
                List1.Items.Add(MarketSimulation.AssetClassNames(K))
            Next
        End If
        If Err.Number <> 0 Then Err.Clear()

    End Sub
    '
    Private Sub CheckObjectsForListAdditions(List1 As ComboBox, Coll As PlanItem)
        'used by FillListWithNames function
		Dim k As String
        ' Adds each item's Title, skipping untitled items; a title appearing in more than one
        ' collection is added each time.
        For Each Item As PlanItem In Coll.theCollection
            k = Item.Title
            If Len(k) > 0 Then
                List1.Items.Add(k)
            End If
        Next
        ' Setting the parameter to Nothing affects only this method's copy of the reference.
        Coll = Nothing
    End Sub
    '
    Public Sub TrimListOfExcludedName(Combo1 As ComboBox, ExcludedName As String)
        Dim I As Integer
        ' Walks backwards so that removing an item does not shift the ones still to be checked;
        ' every item equal to the name is removed.
        For I = Combo1.Items.Count - 1 To 0 Step -1
            If Combo1.Items(I) = ExcludedName Then
                Combo1.Items.Remove(Combo1.Items(I))
            End If
        Next
    End Sub
    '
    Public Function ParameterChangeDataError(myObject As PlanItem,
                                             Optional GlobalParametersChanged As Boolean = False) As Boolean
        'created to bring together code that tested whether the parameter change data was in error or not
        'run at time of data change so errormessage is at variance with current usage (data is entered non-chronologically)
        'in addition it was tiny and yet needed nearly identical code in 2 or 3 places (formdataparmchange and datecheck)
        'returns true when parameter change fields have problems
        Const LIVINGEXPENSEERRORMESSAGE1 As String = "There is a parameter change instruction with a negative" & vbCrLf _
                        & """Change Living Expenses By This Amount"" value which" & vbCrLf _
                        & "is larger than the current living expenses amount." & vbCrLf _
                        & "Please enter a new value, or cancel."
        Const LIVINGEXPENSEERRORMESSAGE2 As String = "There are two or more parameter change instructions with negative" & vbCrLf _
                        & """Change Living Expenses By This Amount"" values which" & vbCrLf _
                        & "add up to more than the current living expenses amount." & vbCrLf _
                        & "Please enter new values, or cancel."
        Const LIVINGEXPENSEERRORMESSAGE3 As String = "You have a value for the field" & vbCrLf _
                        & """Change Living Expenses By This Amount"" which" & vbCrLf _
                        & "is larger than the beginning living expenses amount." & vbCrLf _
                        & "Please enter a smaller value, or cancel."
        Const LIVINGEXPENSEERRORMESSAGE4 As String = "There are two or more parameter change instructions with " & vbCrLf _
                        & """Change Living Expenses By This Amount"" negative values" & vbCrLf _
                        & "adding up to more than the beginning living expenses amount." & vbCrLf _
                        & "Please enter smaller values, or cancel."
        Const LIVINGEXPENSEERRORMESSAGE5 As String = "You entered a value for both " & vbCrLf _
                        & """Change Living Expenses By This Amount"" and" & vbCrLf _
                        & """Change Living Expenses By This Factor""." & vbCrLf & vbCrLf _
                        & "Please enter only one value, or cancel."
        ' The last effective year that had a living-expense change while walking the sorted list;
        ' it starts at 0.
        Dim YearOfLivingExpenseChange As Integer
        ' Running total of living-expense deltas, checked against the buying power after each
        ' addition.
        Dim theLivingExpenseChangeDeltaToBeTotaled As Decimal = 0.0R
        'test if two or more items add up to less than 0
        'go through all parameter changes and check if less twice in a row
        '
        If GlobalParametersChanged Then 'older
            ' Global mode checks myObject's whole collection against myObject's own buying power
            ' and returns False if no limit is crossed, skipping the item checks below. Empty (-1)
            ' and IgnoreNow items are skipped; with 40,000 and deltas of -25,000 and -20,000, each
            ' passes alone but the total of -45,000 shows the second message.
            If myObject.ParmChanges.Count > 0 Then
                For Each thePCItem As PlanItem In myObject.ParmChanges.theCollection
                    If thePCItem.ParmChangeLivingExpenseChangeDelta <> -1 Then 'as opposed to empty
                        If thePCItem.IgnoreNow = False Then
                            If myObject.PlanYearlyBuyingPower + thePCItem.ParmChangeLivingExpenseChangeDelta < 0 Then
                                ShowMsgBox(LIVINGEXPENSEERRORMESSAGE1, vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                Return True
                            End If
                            theLivingExpenseChangeDeltaToBeTotaled = theLivingExpenseChangeDeltaToBeTotaled _
                                + thePCItem.ParmChangeLivingExpenseChangeDelta
                            If myObject.PlanYearlyBuyingPower + theLivingExpenseChangeDeltaToBeTotaled < 0 Then
                                ShowMsgBox(LIVINGEXPENSEERRORMESSAGE2, vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                Return True
                            End If
                        End If
                    End If
                Next
            End If
            Return False
        End If
        'checks for individual fields as well as if collection totality is ok
        '
        If myObject.ParmChangeEffectiveYear < 0 Then
            ' A negative effective year means the field was left blank, which TestDataEntered
            ' stores as -1.
            ShowMsgBox("You forgot to enter the effective year of the parameter change." & vbCrLf _
                        & "Please enter a year, or cancel.", vbExclamation, "Forecaster", MessageBoxButtons.OK)
            Return True
        ElseIf myObject.ParmChangeEffectiveYear < Parameters.PlanCalculationStartYear Then
            'Start: 20081214 d
            ShowMsgBox("The start year for parameter change can not be earlier than the plan's calculation start year of " _
                       & Parameters.PlanCalculationStartYear.ToString, vbExclamation, "Forecaster", MessageBoxButtons.OK)
            'End 20081214 d
            Return True
        End If
        ' Each parameter field uses a marker for "not entered": negative for most, -1 for the
        ' delta, and zero or less for the two tax-rate and two index-rate fields. When all are
        ' unset and no reset is requested, the change is empty.
        If myObject.ParmChangeEarningsRate < 0 _
            AndAlso myObject.ParmChangeFederalIncomeTax < 0 _
            AndAlso myObject.ParmChangeStateIncomeTax < 0 _
            AndAlso myObject.ParmChangeCapitalGainsTax < 0 _
            AndAlso myObject.ParmChangeInflationRate < 0 _
            AndAlso myObject.ParmChangeLifeTimeGiftTaxExclusion < 0 _
            AndAlso myObject.ParmChangeIndividualYearlyGiftTaxExclusion < 0 _
            AndAlso myObject.ParmChangeLivingExpenseChangeDelta = -1 _
            AndAlso myObject.ParmChangeLivingExpenseChangeFactor < 0 _
            AndAlso myObject.ParmChangeUnifiedCreditTaxExemption < 0 _
            AndAlso myObject.ParmChangeExcessEstateTaxRate <= 0 _
            AndAlso myObject.ParmChangeExcessGiftTaxRate <= 0 _
            AndAlso myObject.ParmChangeYearlyGiftExclusionIndexRate <= 0 _
            AndAlso myObject.ParmChangeUnifiedCreditExemptionIndexRate <= 0 _
            AndAlso Not myObject.ParmChangeReset Then
            ShowMsgBox("You must enter a value for at least one item." & vbCrLf _
                    & "Please enter a value, or cancel.", vbExclamation,
                    "Forecaster", MessageBoxButtons.OK)
            Return True
        End If
        ' A single delta is checked against the buying power of ParametersCollection.Item(1). The
        ' running total then uses myObject.Parent.Parent's buying power and its ParmChanges,
        ' skipping empty and ignored items.
        If myObject.ParmChangeLivingExpenseChangeDelta <> -1 Then 'value has been entered
            If myObject.IgnoreNow = False Then
                If ParametersCollection.Item(1).PlanYearlyBuyingPower + myObject.ParmChangeLivingExpenseChangeDelta < 0 Then
                    ShowMsgBox(LIVINGEXPENSEERRORMESSAGE3, vbExclamation, "Forecaster", MessageBoxButtons.OK)
                    Return True
                End If
                For Each thePCItem As PlanItem In myObject.Parent.Parent.ParmChanges.theCollection
                    If thePCItem.ParmChangeLivingExpenseChangeDelta <> -1 Then
                        If thePCItem.IgnoreNow = False Then
                            theLivingExpenseChangeDeltaToBeTotaled = theLivingExpenseChangeDeltaToBeTotaled + thePCItem.ParmChangeLivingExpenseChangeDelta
                            If myObject.Parent.Parent.PlanYearlyBuyingPower + theLivingExpenseChangeDeltaToBeTotaled < 0 Then
                                ShowMsgBox(LIVINGEXPENSEERRORMESSAGE4, vbExclamation, "Forecaster", MessageBoxButtons.OK)
                                Return True
                            End If
                        End If

                    End If
                Next
            End If
        End If
        ' A delta and a factor cannot both be given; a factor of 0 or more counts as entered.
        If myObject.ParmChangeLivingExpenseChangeDelta <> -1 _
            AndAlso myObject.ParmChangeLivingExpenseChangeFactor >= 0 Then
            ShowMsgBox(LIVINGEXPENSEERRORMESSAGE5, vbExclamation, "Forecaster", MessageBoxButtons.OK)
            Return True
        End If
        'test if two living expense change categories in one year
        '
        Dim theSortedArray As New ArrayList
        Dim J As Integer
        Dim thePCI As PlanItem

        ' Copies the items into an ArrayList and sorts them with CurrentSortTarget set to
        ' PARAMETERCHANGEDATE, resetting it to NOTARGET afterwards.
        For Each thePCItem As PlanItem In myObject.Parent.Parent.ParmChanges.theCollection
            theSortedArray.Add(thePCItem)
        Next
        CurrentSortTarget = SortTarget.PARAMETERCHANGEDATE
        theSortedArray.Sort()
        CurrentSortTarget = SortTarget.NOTARGET 'return to default
        ' After sorting by effective year, items with a positive factor or a positive delta in the
        ' same year sit next to each other, so comparing with the last such year finds duplicates.
        ' For example, a factor change and a delta change both in 2030 are refused; negative
        ' deltas are not counted here.
        For J = 0 To theSortedArray.Count - 1
            thePCI = theSortedArray.Item(J)
            If thePCI.ParmChangeLivingExpenseChangeFactor > 0 Then
                If YearOfLivingExpenseChange = thePCI.ParmChangeEffectiveYear Then
                    ShowMsgBox("There is more than one Parameter Change instruction to change living expenses" _
                                    & " in " & YearOfLivingExpenseChange.ToString & _
                                    ". Please revise so that there is only one for any year.",
                                    vbExclamation, "Forecaster", MessageBoxButtons.OK)
                    Return True
                Else
                    YearOfLivingExpenseChange = thePCI.ParmChangeEffectiveYear
                End If
            End If
            If thePCI.ParmChangeLivingExpenseChangeDelta > 0 Then
                If YearOfLivingExpenseChange = thePCI.ParmChangeEffectiveYear Then
                    ShowMsgBox("There is more than one Parameter Change instruction to change living expenses" _
                                    & " in " & YearOfLivingExpenseChange.ToString & _
                                    ". Please revise so that there is only one for any year.",
                                    vbExclamation, "Forecaster", MessageBoxButtons.OK)
                    Return True
                Else
                    YearOfLivingExpenseChange = thePCI.ParmChangeEffectiveYear
                End If
            End If
        Next
        '
        Return False
    End Function
    '
	Public Function CreateDataGridView(ContainerObject As Panel, NextTop As Integer) As DataGridView

		' Fills the panel's width from NextTop down to the panel's bottom edge, anchored top-left.
		Dim NewControlObject As New DataGridView

        With NewControlObject
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
            .Left = 0
            .Top = NextTop
            .Width = ContainerObject.Width
            .Height = ContainerObject.Height - .Top

            ContainerObject.Controls.Add(NewControlObject)
        End With
        Return NewControlObject
    End Function
    ''' <summary>
    ''' Adds an auto-scrolling panel directly below PriorObject, filling the rest of
    ''' ContainerObject. PriorObject is late-bound, so it needs top and height members.
    ''' </summary>
    Function CreatePanel2(ContainerObject As Panel, PriorObject As Object) As Panel

        Dim NewControlObject As New Panel

        With NewControlObject
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
            .Left = 0
            .Top = PriorObject.top + PriorObject.height
            .Width = ContainerObject.Width
            .Height = ContainerObject.Height - .Top
            .AutoScroll = True
            ContainerObject.Controls.Add(NewControlObject)
        End With
        Return NewControlObject
    End Function
    '
    Function CreateLabel(ContainerObject As Panel,
                            Caption As String, LabelTop As Integer, LabelLeft As Integer, LabelWidth As Integer,
                            Align As System.Drawing.ContentAlignment) As Label
        Dim NewControlObject As New Label

        Dim CaptionSize As New SizeF
        ' The height comes from MeasureStringSizeF at the fixed width, so a caption that wraps
        ' gets a taller label; callers read the returned label's Height to size their row.
        CaptionSize = MeasureStringSizeF(Caption, ContainerObject.Font, LabelWidth)
        With NewControlObject

            ' Font and back colour are copied from the panel, so the label is measured with the
            ' same font it is drawn in.
            .Font = ContainerObject.Font
            .BackColor = ContainerObject.BackColor
            .Anchor = AnchorStyles.Top Or AnchorStyles.Left
            .Location = New System.Drawing.Point(LabelLeft, LabelTop)
            .Size = New Size(LabelWidth, CaptionSize.Height)
            .Text = Caption
            .TextAlign = Align
            .Visible = True

            ContainerObject.Controls.Add(NewControlObject)
        End With

        Return NewControlObject

    End Function
    '
    Public Function MeasureStringSizeF(text As String, font As Font, desWidth As Integer) As SizeF
        ' Counts wrapped lines by growing a prefix one character at a time until it is wider than
        ' desWidth. It then breaks at the prefix's last space, or at the overflowing character
        ' when there is no space, and continues with the rest of the text.
        Dim s As String = text 'original string
        Dim newString As String = ""
        Dim startIndex As Integer = 1
        Dim drawnLength As Integer = 0
        Dim lineNos As Integer = 0
        ' The bitmap exists only to provide a Graphics object for measuring.
        Dim aBitmap As New Bitmap(2 * desWidth, desWidth)
        Dim aGraphic As Graphics = Graphics.FromImage(aBitmap)
        Dim actualSize As New SizeF
        Dim calculatedSize As New SizeF

        calculatedSize = aGraphic.MeasureString(text, font)
        ' Text that fits within desWidth counts as one line.
        If calculatedSize.Width > desWidth Then
            While s.Length > 0
                ' When the remaining text runs out without overflowing, that final partial line is
                ' counted.
                If startIndex > s.Length Then
                    lineNos = lineNos + 1
                    Exit While
                End If
                newString = s.Substring(0, startIndex)
                actualSize = aGraphic.MeasureString(newString, font)
                If CInt(actualSize.Width) > desWidth Then
                    drawnLength = newString.LastIndexOf(" ")
                    If drawnLength > 0 Then
                        s = s.Substring(drawnLength + 1, s.Length - (drawnLength + 1))
                        lineNos = lineNos + 1
                        ' startIndex is reset to 0 and then raised to 1 at the bottom of the loop,
                        ' so the next line starts measuring from one character.
                        startIndex = 0
                    Else
                        s = s.Substring(startIndex, s.Length - startIndex)
                        lineNos = lineNos + 1
                        startIndex = 0
                    End If
                End If
                startIndex = startIndex + 1
            End While
        Else
            lineNos = 1
        End If


        ' Each CR-LF pair adds one line on top of the wrap count.
        For I As Integer = 0 To text.Length - 2 'deals with the PlanDescription Field only
            If text.Substring(I, 2) = vbCrLf Then lineNos += 1
        Next

        ' Line height is taken from the first character's measured height. The result is desWidth
        ' wide and lineNos lines tall, so three lines of 15 px give 45.
        actualSize = aGraphic.MeasureString(text.Substring(0, 1), font)
        MeasureStringSizeF = New SizeF(desWidth, lineNos * actualSize.Height)
        aGraphic.Dispose()
        aBitmap.Dispose()

    End Function
    '
    Public Function MeasureDisplayStringWidth(ByVal text As string, ByVal font As System.Drawing.Font) As Integer
        'For WINXP and below
        'Measures the length of the string and returns the width
        'FORMWIDTH is the maximum width of a string
        Dim MaxWidth As Integer = FORMWIDTH
        ' The bitmap only supplies a Graphics object; IMAGELEFTMARGIN is reused as its height.
        Dim MaxHeight As Integer = IMAGELEFTMARGIN
        Dim bitmapObj As New Bitmap(MaxWidth, MaxHeight)
        Dim graphicsObj As Graphics = Graphics.FromImage(bitmapObj)
        Dim strFormat As New StringFormat()
        ' A 1000 by 1000 layout rectangle lets a string wider than the form be measured on a
        ' single line.
        Dim rectF As New RectangleF(0, 0, 1000, 1000)
        Dim ranges() As CharacterRange = {New CharacterRange(0, text.Length)}
        ' Set up string format object.
        strFormat.SetMeasurableCharacterRanges(ranges)
        'returns left,top,width, and height but we just want width
        ' Measure string.
        rectF = graphicsObj.MeasureCharacterRanges(text, font, rectF, strFormat)(0).GetBounds(graphicsObj)
        strFormat.Dispose()
        graphicsObj.Dispose()
        bitmapObj.Dispose()
        ' Returns the right edge of the measured character range plus one pixel, rounded to an
        ' Integer.
        Return rectF.Right + 1  ' use 1 for pixels wide this way
    End Function
    '
    Friend Structure DataEntryFieldDefType
        'Modify this structure to hold additional info in a field
        'used to dimension an array that will have lots of info
        'about the controls laid out on the dataentry screens
        Friend FieldHasFocus As Boolean
        ''' <summary>
        ''' Caption for the label, or for check boxes and options the control's own text;
        ''' TestDataEntered cuts it at its first colon in messages.
        ''' </summary>
        Friend FieldLabel As String
        ''' <summary>
        ''' Starting text for the control. For check boxes and options it must convert to Boolean,
        ''' and for section heads it is the heading text.
        ''' </summary>
        Friend FieldInitialValue As String
        Friend FieldType As Integer '1=text,2=Combo,3=Checkbox,4=Option,5=Date,6=Year,7=percent,8=Number,9=blankline,10=sectionhead
        Friend FieldEditTest As Integer '1=date,2=text,3=year,4=percent,5=money, etc.
        'NOTE: Add 128 to make the field required
        Friend FieldControl As Object ' as object so can test to check name of field
        Friend FieldFillListOption As Integer ' used to define type of list to fill when combolist
        Friend FieldFillListException As String 'used to trim a list of the element being edited
        'following are conversions of user input after validation during pressing of SAVE Button
        Friend FieldAsCurrency As Decimal
        Friend FieldAsDate As Date
        ''' <summary>
        ''' Years, ages, ranks, priorities and periods; for a spacer, the caller sets it to the
        ''' number of blank lines before layout.
        ''' </summary>
        Friend FieldAsInteger As Integer
        Friend FieldAsDouble As Double
        ''' <summary>
        ''' Percent fields store the same fraction in both FieldAsSingle and FieldAsDecimal.
        ''' </summary>
        Friend FieldAsSingle As Single
        Friend FieldAsString As String
        Friend FieldAsBoolean As Boolean
        Friend FieldAsDecimal As Decimal
    End Structure
    '
End Module
