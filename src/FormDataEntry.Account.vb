' Runs a multi-page wizard that creates or edits the asset account held in myObject, handling one
' step per call, with NextStep choosing whether a page is built or a button response is processed.
' A SETUPPAGE step clears Panel1, loads a help text and a prompt, fills DataEntryFieldDefArray
' with field definitions and lays them out. The matching PROCESSRESPONSE step validates that same
' array with TestDataEntered and copies the values back by position, so a page's build code and
' read code must list its fields in the same order. Page 1 holds the title, owners and trust kind;
' page 2 holds tax treatment; page 3 holds the realized-gain split and cost basis; page 4 holds
' withdrawal rules; page 5 holds a cost basis. Page 3 is used only when the long-term gain option
' is chosen on page 2, and while page 2 is shown a handler on that option keeps Finish disabled.
Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' The result tells the caller how to go on: WAITFORBUTTON after a page is built or input is
    ''' rejected, RECURSIVE after NextStep has been moved to another setup step, CANCELLED on
    ''' Cancel, and FINISHED when the entry is complete. Button codes that no case handles leave the
    ''' result at its default value.
    ''' </summary>
    Private Function DataEntryForAccount() As DataEntryAction

        ' Holds TestDataEntered's verdict. False keeps the current page up so the user can correct
        ' it.
        Dim DoneSaving As Boolean
        Dim FontSize As Integer
        Dim Prompt As String = ""
        Dim Index As Integer
        ' Position of the long-term gain option on page 2, kept so its control can be handed to
        ' the Finish handler after layout.
        Dim IndexRealizedGain As Integer
        Dim ProblemMessage As String
        ' Page 3's allocation shares. Unset or negative values are clamped to zero before the
        ' shares are checked and summed.
        Dim RGDividend As Decimal
        Dim RGLongTerm As Decimal
        Dim RGTaxFree As Decimal
        Dim RGTaxNormal As Decimal


        ' NextStep keeps its value between calls. Each setup step leaves it on its PROCESSRESPONSE
        ' partner, and each response step moves it forward or back, or leaves it unchanged so the
        ' same page is retried.
        Select Case NextStep

            Case DataEntryStep.SETUPPAGE1
                DataEntryRichTextBox.Rtf = My.Resources.HelpAccounts1
                Text = "Forecaster Data Entry - Account Data"
                ShowTaxNormalDeferred = False
                ' Len returns 0 for Nothing as well as for an empty string, so an object without a
                ' title counts as a new entry. InitialEmptyForm later decides whether withdrawal
                ' defaults are filled in.
                If (Len(myObject.Title) = 0) Then
                    '   no title means we are entering a new item, not ivestigating an existing item
                    InitialEmptyForm = True
                Else
                    '   an existing tem was found
                    InitialEmptyForm = False
                    ' ShowTaxNormalDeferred is decided only here and keeps its value while pages 2
                    ' to 5 are shown, so page 2's build code and read code always see the same
                    ' number of fields. New entries never get the deferred option.
                    If (myObject.TaxNormalDeferred) Then
                        '   this column/field is unused unless the item in question has a balance that has been deferred for taxes
                        '   as in the case of IRAs, pensions, and annuities.
                        ShowTaxNormalDeferred = True
                    End If
                End If
                ' Controls from the page shown before are removed first, so returning to this page
                ' through Back starts from an empty panel.
                RemoveDataEntryControls(Panel1)
                FontSize = 20
                Prompt = ""
                Prompt = Prompt & " An asset account is any account that is not an annuity, an insurance, an IRA, or a pension."
                Prompt = Prompt & " It can be a brokerage account, real estate, municipal bonds, mutual funds, or any other asset that you can liquidate, bequeath, transfer, or spend."
                Prompt = Prompt & vbCrLf & vbCrLf &
                                  " It also can be a joint trust or an irrevocable trust set up to minimize estate taxes."
                Prompt = Prompt & vbCrLf

                Dim TextHeight1 As Integer = 30
                LabelPrompt = CreateLabel(Panel1, Prompt, FontSize, TextHeight1, Panel1.Width - 60, ContentAlignment.TopLeft)
                TextHeight1 = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                FontSize = 7
                ' Fifty-one slots leave room while fields are added one by one. The ReDim Preserve
                ' after the last field trims the array so that its upper bound equals the last
                ' index used.
                ReDim DataEntryFieldDefArray(50)

                Index = 0
                ' Only the first field of this page asks for focus.
                DataEntryFieldDefArray(Index).FieldHasFocus = True
                DataEntryFieldDefArray(Index).FieldLabel = "Asset Account's Title:"
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.Title
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPETEXT
                ' Edit-test codes are combined by addition. The title must pass both the title
                ' check and the required check, while the joint owner below has no required check
                ' and may stay empty.
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDTITLE + FIELDREQUIRED

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Owner:"
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.InitialOwner
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(Index).FieldFillListOption = FILLLISTALLOWNER
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOWNER + FIELDREQUIRED

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Joint Owner:"
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.InitialJointOwner
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(Index).FieldFillListOption = FILLLISTALLOWNER
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOWNER

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Starting Value:"
                ' A starting value of zero or less leaves the field blank instead of showing 0.
                If (myObject.StartingValue > 0) Then DataEntryFieldDefArray(Index).FieldInitialValue = FormatDollars(myObject.StartingValue, "###,###,###,##0")
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDMONEY

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldAsInteger = 1
                ' Positions matter here. The response code skips this spacer by bare index
                ' increments, so adding or removing a field on this page means adjusting those
                ' increments too.
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPESPACER                         '   field #4
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDNONE

                Index = Index + 1                                                               '   field #5
                DataEntryFieldDefArray(Index).FieldLabel = "Normal Account Or Trust (The Default):"
                ' The default option starts checked exactly when neither trust flag is set. For
                ' example, JointTrustTerminating False and IrrevocableTrust False give "True" here
                ' and "False" for the two trust options below.
                DataEntryFieldDefArray(Index).FieldInitialValue =
                    CStr(Not (myObject.JointTrustTerminating Or myObject.IrrevocableTrust))
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Joint Trust (Terminates At Death Of One Owner):"
                DataEntryFieldDefArray(Index).FieldInitialValue = CStr(myObject.JointTrustTerminating)
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION

                Index = Index + 1                                                               '   field #7
                ' Passed to TestDataEntered when this page's response is processed. The later
                ' pages pass -1 in that position.
                IrrevocableTrustIndex = Index
                DataEntryFieldDefArray(Index).FieldLabel = "Irrevocable Trust (Third Party Owner Ok):"
                DataEntryFieldDefArray(Index).FieldInitialValue = CStr(myObject.IrrevocableTrust)
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldAsInteger = 1
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPESPACER
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDNONE

                Index = Index + 1                                                               '   field #9
                DataEntryFieldDefArray(Index).FieldLabel = "Description:"
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDTEXT

                ' After trimming, the array holds indexes 0 to 9 (ten entries, spacers included)
                ' for LayOutControls.
                ReDim Preserve DataEntryFieldDefArray(Index)
                LayOutControls(Panel2, FontSize, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                ' Back is off because this is the first page.
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' The next call, made with a button code, lands in PROCESSRESPONSE1, which reads
                ' this same array.
                NextStep = DataEntryStep.PROCESSRESPONSE1
                DataEntryForAccount = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE1
                Select Case DataEntryActionCode
                    ' More and Finish fall through to validation. Cancel ends the wizard. Any
                    ' other code leaves NextStep unchanged, so the page stays as it is.
                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton
                    Case DataEntryAction.CancelButton
                        DataEntryForAccount = DataEntryAction.CANCELLED
                        Exit Function
                    Case Else
                        Exit Function
                End Select
                ' Only this page passes IrrevocableTrustIndex; every other page passes -1 for both
                ' extra arguments.
                DoneSaving = TestDataEntered(myObject, DataEntryFieldDefArray,
                                                     IrrevocableTrustIndex, -1)
                If (Not DoneSaving) Then
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    DataEntryForAccount = DataEntryAction.WAITFORBUTTON
                    ' Exit Select here leaves the outer step Select, so the function returns
                    ' WAITFORBUTTON with page 1 still showing.
                    Exit Select
                End If

                ' Values are read in the order the page was built: 0 title, 1 owner, 2 joint
                ' owner, 3 starting value, 4 spacer, 5 to 7 trust options, 8 spacer, 9
                ' description.
                Index = 0
                myObject.Title = DataEntryFieldDefArray(Index).FieldAsString

                Index = Index + 1
                myObject.InitialOwner = DataEntryFieldDefArray(Index).FieldAsString
                ' Owner and JointOwner start out equal to the initial owners entered on this page.
                myObject.Owner = myObject.InitialOwner

                Index = Index + 1
                myObject.InitialJointOwner = DataEntryFieldDefArray(Index).FieldAsString
                myObject.JointOwner = myObject.InitialJointOwner

                Index = Index + 1
                myObject.StartingValue = DataEntryFieldDefArray(Index).FieldAsCurrency

                ' Skips index 4 (spacer) and index 5 (default option). The default option needs no
                ' stored value because it is the case where both trust flags read below are False.
                Index = Index + 1
                Index = Index + 1
                Index = Index + 1
                myObject.JointTrustTerminating = DataEntryFieldDefArray(Index).FieldAsBoolean

                Index = Index + 1
                myObject.IrrevocableTrust = DataEntryFieldDefArray(Index).FieldAsBoolean

                ' Skips the spacer at index 8 to reach the description.
                Index = Index + 1
                Index = Index + 1
                myObject.Description = DataEntryFieldDefArray(Index).FieldAsString

                '   test that the owner or joint owner is not the account itself
                If (myObject.Owner = myObject.Title OrElse
                    myObject.JointOwner = myObject.Title) Then
                    ' Names are compared as plain strings against the title. For example, a title
                    ' of "Family Fund" with "Family Fund" chosen as owner or joint owner shows
                    ' this message and keeps page 1 up.
                    ShowMsgBox("The owner or joint owner can not be this account currently being edited.",
                               MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    NextStep = DataEntryStep.PROCESSRESPONSE1
                    DataEntryForAccount = DataEntryAction.WAITFORBUTTON
                    Exit Select
                End If

                '   test if joint owner is third party (not permitted)
                If (Len(myObject.InitialJointOwner) > 0) Then
                    ' The test runs only when a joint owner is named, so "Third Party" is still
                    ' accepted as a sole owner, as the irrevocable trust option's label allows.
                    If (myObject.InitialOwner = "Third Party" OrElse
                        myObject.InitialJointOwner = "Third Party") Then
                        ShowMsgBox("Joint owners must be persons, not a third party.",
                                    MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                        NextStep = DataEntryStep.PROCESSRESPONSE1
                        DataEntryForAccount = DataEntryAction.WAITFORBUTTON
                        Exit Select
                    End If
                End If

                If (myObject.JointTrustTerminating) Then
                    '   test if joint owner must be specified
                    If (Len(myObject.InitialJointOwner) = 0) Then
                        ShowMsgBox("You did not specify a joint owner. A joint trust needs a joint owner.",
                                        MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                        NextStep = DataEntryStep.PROCESSRESPONSE1
                        DataEntryForAccount = DataEntryAction.WAITFORBUTTON
                        Exit Select
                    End If
                End If

                ' Existing accounts keep their saved withdrawal choices, and
                ' WithdrawalsForPlanPayoutNotAllowed is not touched here. The same block repeats
                ' after page 2, so the defaults are set whichever page's Finish completes a new
                ' entry.
                If (InitialEmptyForm) Then
                    '   if we are creating a new asset, initialize the defaults
                    If (myObject.IrrevocableTrust) Then
                        myObject.WithdrawalsForPlanPayoutAsSpecified = True
                        myObject.WithdrawalsForPlanPayoutAreUnrestricted = False
                    Else
                        myObject.WithdrawalsForPlanPayoutAsSpecified = False
                        myObject.WithdrawalsForPlanPayoutAreUnrestricted = True
                    End If
                End If

                ' Finish on page 1 completes the entry with whatever tax and withdrawal settings
                ' myObject already holds. More moves on to page 2.
                Select Case DataEntryActionCode
                    Case DataEntryAction.MoreButton
                        NextStep = DataEntryStep.SETUPPAGE2
                        DataEntryForAccount = DataEntryAction.RECURSIVE
                        Exit Select
                    Case DataEntryAction.FinishButton
                        DataEntryForAccount = DataEntryAction.FINISHED
                    Case Else
                        Exit Select
                End Select

            Case DataEntryStep.SETUPPAGE2
                DataEntryRichTextBox.Rtf = My.Resources.HelpAccounts2
                RemoveDataEntryControls(Panel1)
                FontSize = 20
                ' Each doubled quote inside the literals produces one quote character, so the
                ' title appears in quotes within the prompt.
                Prompt = "Enter more information about asset account" & " """ & myObject.Title & """."
                Prompt = Prompt & vbCrLf & vbCrLf & "Please indicate below the tax treatment of this account."
                Prompt = Prompt & vbCrLf

                Dim TextHeight1 As Integer = 30
                LabelPrompt = CreateLabel(Panel1, Prompt, FontSize, TextHeight1, Panel1.Width - 60, ContentAlignment.TopLeft)
                TextHeight1 = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                FontSize = 7

                ReDim DataEntryFieldDefArray(50)
                '   radio button pairs

                Index = 0
                DataEntryFieldDefArray(Index).FieldLabel = "Tax Normal - Short-Term Gains (default):"
                ' Boolean properties are assigned to the text field and become "True" or "False",
                ' the same form that page 1 builds with CStr.
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.TaxNormal
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION

                Index = Index + 1
                ' Captured before the optional deferred option is added, so this index is always
                ' 1.
                IndexRealizedGain = Index
                DataEntryFieldDefArray(Index).FieldLabel = "Tax Normal - Long-Term Capital Gain:"
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.TaxNormalLongTermRealizedGains
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION

                ' The deferred option shifts every later field by one index. PROCESSRESPONSE2
                ' tests ShowTaxNormalDeferred in the same way to stay aligned.
                If (ShowTaxNormalDeferred) Then
                    Index = Index + 1
                    DataEntryFieldDefArray(Index).FieldLabel = "Tax Normal - Deferred Taxes:"
                    DataEntryFieldDefArray(Index).FieldInitialValue = myObject.TaxNormalDeferred
                    DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                    DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION
                End If

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Tax Exempt Federal:"
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.TaxExemptFed
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Tax Exempt State:"
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.TaxExemptState
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Tax Exempt Federal And State:"
                ' When both exemptions are set, only the combined option starts checked and the
                ' two single options are forced off, so just one option of the group appears
                ' selected. Index-1 is the state option and Index-2 is the federal option.
                If (myObject.TaxExemptFed And myObject.TaxExemptState) Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = "True"
                    DataEntryFieldDefArray(Index - 1).FieldInitialValue = "False"
                    DataEntryFieldDefArray(Index - 2).FieldInitialValue = "False"
                End If
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION

                ReDim Preserve DataEntryFieldDefArray(Index)
                LayOutControls(Panel2, FontSize, DataEntryFieldDefArray)
                '   activate radio button pair event handlers

                ActivateRadioButtonEventHandler(DataEntryFieldDefArray(IndexRealizedGain).FieldControl, FinishToolStripButton)

                ' The Finish handler is attached after LayOutControls so that FieldControl exists.
                ' Finish is not enabled in this button block because the handler sets it from the
                ' option's checked state.
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE2
                DataEntryForAccount = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE2
                ' The handler is dropped before any button is processed, so leaving page 2 in any
                ' direction does not keep it attached to the removed controls.
                DeactivateRadioButtonEventHandler()
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        DataEntryForAccount = DataEntryAction.CANCELLED
                    Case DataEntryAction.BackButton
                        NextStep = DataEntryStep.SETUPPAGE1
                        DataEntryForAccount = DataEntryAction.RECURSIVE
                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton
                        DoneSaving = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If (Not DoneSaving) Then
                            NextStep = DataEntryStep.PROCESSRESPONSE2
                            DataEntryForAccount = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If
                        Index = 0
                        ' The read order mirrors the build: normal, long-term, the optional
                        ' deferred option, federal, state, combined.
                        myObject.TaxNormal = DataEntryFieldDefArray(Index).FieldAsBoolean

                        Index = Index + 1
                        myObject.TaxNormalLongTermRealizedGains = DataEntryFieldDefArray(Index).FieldAsBoolean

                        If (ShowTaxNormalDeferred) Then
                            Index = Index + 1
                            myObject.TaxNormalDeferred = DataEntryFieldDefArray(Index).FieldAsBoolean
                        End If

                        Index = Index + 1
                        myObject.TaxExemptFed = DataEntryFieldDefArray(Index).FieldAsBoolean

                        Index = Index + 1
                        myObject.TaxExemptState = DataEntryFieldDefArray(Index).FieldAsBoolean

                        Index = Index + 1
                        ' The combined option sets both flags. For example, the single options
                        ' first read as False, and then both become True here.
                        If (DataEntryFieldDefArray(Index).FieldAsBoolean) Then
                            myObject.TaxExemptFed = True
                            myObject.TaxExemptState = True
                        End If

                        '   due to there being 2 screens, don't permit completion here
                        If (myObject.TaxNormalLongTermRealizedGains AndAlso DataEntryActionCode = DataEntryAction.FinishButton) Then
                            ShowMsgBox("Can't finish until the next screen is completed.",
                                MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                            ' Turning Finish into More sends the user to page 3 instead of
                            ' completing, because the long-term choice needs the realized-gain
                            ' split entered there.
                            DataEntryActionCode = DataEntryAction.MoreButton
                        End If

                        ' Repeats page 1's defaulting so a new account still gets withdrawal flags
                        ' when Finish on page 2 completes it.
                        If (InitialEmptyForm) Then
                            '   if we are creating a new asset, initialize the defaults
                            If (myObject.IrrevocableTrust) Then
                                myObject.WithdrawalsForPlanPayoutAsSpecified = True
                                myObject.WithdrawalsForPlanPayoutAreUnrestricted = False
                            Else
                                myObject.WithdrawalsForPlanPayoutAsSpecified = False
                                myObject.WithdrawalsForPlanPayoutAreUnrestricted = True
                            End If
                        End If

                        Select Case DataEntryActionCode
                            Case DataEntryAction.MoreButton
                                ' Without the long-term choice, page 3 is skipped. Back on page 4
                                ' makes the same test, so the user returns to the page they came
                                ' from.
                                If (myObject.TaxNormalLongTermRealizedGains) Then
                                    NextStep = DataEntryStep.SETUPPAGE3
                                Else
                                    NextStep = DataEntryStep.SETUPPAGE4
                                End If
                                DataEntryForAccount = DataEntryAction.RECURSIVE
                            Case DataEntryAction.FinishButton
                                DataEntryForAccount = DataEntryAction.FINISHED
                            Case Else
                                Exit Select
                        End Select
                End Select

            Case DataEntryStep.SETUPPAGE3
                DataEntryRichTextBox.Rtf = My.Resources.helpaccountscustom
                RemoveDataEntryControls(Panel1)
                FontSize = 20
                ' Prompt still holds the empty string from its declaration, because this step
                ' never clears it before appending.
                Prompt = Prompt & "Please indicate below what part of the yearly investment gain is a distributed realized gain. "
                Prompt = Prompt & "and what part of the realized gain is qualified dividend income, long-term gain income, and tax-free income. "
                Prompt = Prompt & "Any remaining part is considered ordinary income . "
                Prompt = Prompt & "Dividends and long-term gain amounts are combined, and the total is taxed at the capital gain tax rate. "
                Prompt = Prompt & "You can change the account's capital gain tax rate to produce the correct net tax amount from the combined amounts. "
                Prompt = Prompt & vbCrLf & vbCrLf & "The resulting after-tax income can be kept in the account with an increase in the adjusted cost basis, "
                Prompt = Prompt & "or it can be removed through the use of withdrawal instructions or transfer instructions."

                Dim TextHeight1 As Integer = 30
                LabelPrompt = CreateLabel(Panel1, Prompt, FontSize, TextHeight1, Panel1.Width - 60, ContentAlignment.TopLeft)
                TextHeight1 = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                FontSize = 7
                ReDim DataEntryFieldDefArray(50)

                Index = 0
                DataEntryFieldDefArray(Index).FieldLabel = "Percentage Of Gain That Is Realized Gain:"
                ' A value of -1 marks an unset percentage and is shown as an empty field instead
                ' of a negative percent.
                If (myObject.RealizedGainPercentage = -1) Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(Index).FieldInitialValue = FormatPercent(myObject.RealizedGainPercentage)
                End If

                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDPERCENT

                Index = Index + 1
                ' A section head carries its text in FieldInitialValue and has no label or edit
                ' test. The response code skips it by index.
                DataEntryFieldDefArray(Index).FieldInitialValue = "Enter below the percentages of the realized gain that are to be allocated" & vbCrLf &
                                                                  "to qualified dividends, long-term gain, tax-free gain, and ordinary income."
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPESECTIONHEAD

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Percentage That Is A Qualified Dividend:"
                If (myObject.RealizedGainDividendPercentage = -1) Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(Index).FieldInitialValue = FormatPercent(myObject.RealizedGainDividendPercentage)
                End If

                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDPERCENT

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Percentage That Is A Long-Term Gain:"
                If (myObject.RealizedGainLongTermPercentage = -1) Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(Index).FieldInitialValue = FormatPercent(myObject.RealizedGainLongTermPercentage)
                End If

                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDPERCENT

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Percentage That Is A Tax-Free Gain:"
                If (myObject.RealizedGainTaxFreePercentage = -1) Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(Index).FieldInitialValue = FormatPercent(myObject.RealizedGainTaxFreePercentage)
                End If

                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDPERCENT

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Percentage That Is Ordinary Income:"
                If (myObject.RealizedGainTaxNormalPercentage = -1) Then
                    DataEntryFieldDefArray(Index).FieldInitialValue = ""
                Else
                    DataEntryFieldDefArray(Index).FieldInitialValue = FormatPercent(myObject.RealizedGainTaxNormalPercentage)
                End If

                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDPERCENT

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldInitialValue = "The cost basis may be different than the starting value. Enter the correct amount."
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPESECTIONHEAD

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Cost Basis For This Asset:"
                ' This is the same cost basis that page 5 offers; both write into CostBasis.
                If (myObject.CostBasis > 0) Then DataEntryFieldDefArray(Index).FieldInitialValue = FormatDollars(myObject.CostBasis, "###,###,###,##0")
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDMONEY

                ' The upper bound is 7: realized share at 0, a heading at 1, four allocations at 2
                ' to 5, a heading at 6 and the cost basis at 7.
                ReDim Preserve DataEntryFieldDefArray(Index)
                LayOutControls(Panel2, FontSize, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE3
                DataEntryForAccount = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE3
                ' Cleared on each call so that a message from an earlier attempt cannot block this
                ' one.
                ProblemMessage = ""
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        DataEntryForAccount = DataEntryAction.CANCELLED
                    Case DataEntryAction.BackButton
                        NextStep = DataEntryStep.SETUPPAGE2
                        DataEntryForAccount = DataEntryAction.RECURSIVE
                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton
                        DoneSaving = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If (Not DoneSaving) Then
                            NextStep = DataEntryStep.PROCESSRESPONSE3
                            DataEntryForAccount = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If

                        Index = 0
                        ' Percent fields are read as Single and converted to Decimal for storage.
                        myObject.RealizedGainPercentage = CDec(DataEntryFieldDefArray(Index).FieldAsSingle)

                        ' Skips the section head at index 1.
                        Index = Index + 1
                        Index = Index + 1
                        myObject.RealizedGainDividendPercentage = CDec(DataEntryFieldDefArray(Index).FieldAsSingle)

                        Index = Index + 1
                        myObject.RealizedGainLongTermPercentage = CDec(DataEntryFieldDefArray(Index).FieldAsSingle)

                        Index = Index + 1
                        myObject.RealizedGainTaxFreePercentage = CDec(DataEntryFieldDefArray(Index).FieldAsSingle)

                        Index = Index + 1
                        myObject.RealizedGainTaxNormalPercentage = CDec(DataEntryFieldDefArray(Index).FieldAsSingle)

                        ' Skips the section head at index 6 to reach the cost basis at index 7.
                        Index = Index + 1
                        Index = Index + 1
                        myObject.CostBasis = DataEntryFieldDefArray(Index).FieldAsCurrency
                        ' Saving a cost basis resets the adjusted cost basis to the same amount,
                        ' replacing any earlier adjustment.
                        myObject.AdjustedCostBasis = myObject.CostBasis

                        ' Only a positive basis above the starting value asks for confirmation. No
                        ' keeps page 3 up; Yes continues. For a starting value of 10,000, a basis
                        ' of 12,000 raises the question, while a basis of 0 skips it.
                        If (myObject.CostBasis > 0 AndAlso
                            myObject.CostBasis > myObject.StartingValue) Then
                            If (ShowMsgBox("You have specified a cost basis greater than the starting value." &
                                           vbCrLf & "Is this correct?",
                                           MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.YesNo) = MsgBoxResult.No) Then
                                NextStep = DataEntryStep.PROCESSRESPONSE3
                                DataEntryForAccount = DataEntryAction.WAITFORBUTTON
                                Exit Select
                            End If
                        End If

                        ' Starting from zero means negative values, including the -1 unset marker,
                        ' count as nothing in the checks below.
                        RGDividend = 0.0
                        RGLongTerm = 0.0
                        RGTaxFree = 0.0
                        RGTaxNormal = 0.0
                        If (myObject.RealizedGainDividendPercentage > 0) Then
                            RGDividend = myObject.RealizedGainDividendPercentage
                        End If
                        If (myObject.RealizedGainLongTermPercentage > 0) Then
                            RGLongTerm = myObject.RealizedGainLongTermPercentage
                        End If
                        If (myObject.RealizedGainTaxFreePercentage > 0) Then
                            RGTaxFree = myObject.RealizedGainTaxFreePercentage
                        End If
                        If (myObject.RealizedGainTaxNormalPercentage > 0) Then
                            RGTaxNormal = myObject.RealizedGainTaxNormalPercentage
                        End If
                        ' Allocations without a realized share are refused. For example, a
                        ' realized share of 0 with a dividend share of 0.3 produces the first
                        ' message.
                        If (myObject.RealizedGainPercentage <= 0) Then
                            If (RGDividend > 0 OrElse RGLongTerm > 0 OrElse RGTaxFree > 0 OrElse RGTaxNormal > 0) Then
                                ProblemMessage = "You have mistakenly specified allocations of the realized gain, but without specifying any realized gain." &
                                                 " Please change your specification."
                            End If
                        End If

                        ' The four shares must add up to exactly 1 as a Decimal. For example,
                        ' 0.25, 0.5, 0 and 0.25 pass, while 0.25, 0.5, 0 and 0.2 (total 0.95) are
                        ' refused. This check and the one above test opposite ranges of
                        ' RealizedGainPercentage, so at most one message is set.
                        If (myObject.RealizedGainPercentage > 0 AndAlso 1D <> (RGDividend + RGLongTerm + RGTaxFree + RGTaxNormal)) Then
                            '   test that the specified amounts add up to 100%
                            ProblemMessage = "You have mistakenly specified allocations of the realized gain which do not add up to 100%." &
                                        " Please change your specification."
                        End If

                        ' Any problem keeps page 3 up with its entries. The values already copied
                        ' into myObject stay there until the next attempt overwrites them.
                        If (ProblemMessage.Length > 0) Then
                            ShowMsgBox(ProblemMessage, MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                            NextStep = DataEntryStep.PROCESSRESPONSE3
                            DataEntryForAccount = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If

                        Select Case DataEntryActionCode
                            Case DataEntryAction.MoreButton
                                ' More on page 3 always continues to page 4.
                                NextStep = DataEntryStep.SETUPPAGE4
                                DataEntryForAccount = DataEntryAction.RECURSIVE
                            Case DataEntryAction.FinishButton
                                DataEntryForAccount = DataEntryAction.FINISHED
                            Case Else
                                Exit Select
                        End Select
                End Select

            Case DataEntryStep.SETUPPAGE4
                DataEntryRichTextBox.Rtf = My.Resources.HelpAccounts3
                RemoveDataEntryControls(Panel1)
                FontSize = 20
                Prompt = "Enter more information about asset account" & " """ & myObject.Title & """."
                Prompt = Prompt & vbCrLf & vbCrLf & "Please indicate below any special instructions for withdrawals for living expenses from this account."
                Prompt = Prompt & vbCrLf

                Dim TextHeight1 As Integer = 30
                LabelPrompt = CreateLabel(Panel1, Prompt, FontSize, TextHeight1, Panel1.Width - 60, ContentAlignment.TopLeft)
                TextHeight1 = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                FontSize = 7
                ReDim DataEntryFieldDefArray(50)

                Index = 0
                ' The three withdrawal options form one group. For new accounts, their starting
                ' states come from the defaults set after page 1 or page 2.
                DataEntryFieldDefArray(Index).FieldLabel = "Withdrawals Are Unrestricted (default):"
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.WithdrawalsForPlanPayoutAreUnrestricted
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Withdrawals Only As Specified:"
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.WithdrawalsForPlanPayoutAsSpecified
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION

                Index = Index + 1
                DataEntryFieldDefArray(Index).FieldLabel = "Withdrawals Are Not Allowed:"
                DataEntryFieldDefArray(Index).FieldInitialValue = myObject.WithdrawalsForPlanPayoutNotAllowed
                DataEntryFieldDefArray(Index).FieldType = FIELDTYPEOPTION
                DataEntryFieldDefArray(Index).FieldEditTest = FIELDOPTION

                ' With the long-term choice, the yearly-spend check box is not offered and the
                ' flag is forced to False. The read code skips that index under the same test.
                If (myObject.TaxNormalLongTermRealizedGains) Then
                    myObject.TotalBalanceIsSpentYearly = False
                Else
                    Index = Index + 1
                    DataEntryFieldDefArray(Index).FieldLabel = "Total Balance Is Used Up Yearly:"
                    DataEntryFieldDefArray(Index).FieldInitialValue = myObject.TotalBalanceIsSpentYearly
                    DataEntryFieldDefArray(Index).FieldType = FIELDTYPECHECK
                    DataEntryFieldDefArray(Index).FieldEditTest = FIELDCHECK
                End If

                ReDim Preserve DataEntryFieldDefArray(Index)
                LayOutControls(Panel2, FontSize, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                ' More is off on this page, so only Finish, Back and Cancel are enabled.
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE4
                DataEntryForAccount = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE4
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        DataEntryForAccount = DataEntryAction.CANCELLED
                    Case DataEntryAction.BackButton
                        ' Back retraces the route taken from page 2, which depends on the same
                        ' long-term flag.
                        If (myObject.TaxNormalLongTermRealizedGains) Then
                            NextStep = DataEntryStep.SETUPPAGE3
                        Else
                            NextStep = DataEntryStep.SETUPPAGE2
                        End If
                        DataEntryForAccount = DataEntryAction.RECURSIVE
                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton
                        DoneSaving = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If (Not DoneSaving) Then
                            NextStep = DataEntryStep.PROCESSRESPONSE4
                            DataEntryForAccount = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If

                        Index = 0
                        myObject.WithdrawalsForPlanPayoutAreUnrestricted = DataEntryFieldDefArray(Index).FieldAsBoolean

                        Index = Index + 1
                        myObject.WithdrawalsForPlanPayoutAsSpecified = DataEntryFieldDefArray(Index).FieldAsBoolean

                        Index = Index + 1
                        myObject.WithdrawalsForPlanPayoutNotAllowed = DataEntryFieldDefArray(Index).FieldAsBoolean

                        If (Not myObject.TaxNormalLongTermRealizedGains) Then
                            Index = Index + 1
                            myObject.TotalBalanceIsSpentYearly = DataEntryFieldDefArray(Index).FieldAsBoolean
                        End If

                        Select Case DataEntryActionCode
                            Case DataEntryAction.MoreButton
                                NextStep = DataEntryStep.SETUPPAGE5
                                DataEntryForAccount = DataEntryAction.RECURSIVE
                            Case DataEntryAction.FinishButton
                                DataEntryForAccount = DataEntryAction.FINISHED
                            Case Else
                                Exit Select
                        End Select
                End Select

            Case DataEntryStep.SETUPPAGE5
                DataEntryRichTextBox.Rtf = My.Resources.HelpAccounts4
                RemoveDataEntryControls(Panel1)
                FontSize = 20

                Prompt = ""
                ' The cost basis wording appears only with the long-term choice; otherwise the
                ' prompt consists of line breaks alone.
                If (myObject.TaxNormalLongTermRealizedGains) Then
                    Prompt = Prompt & "The cost basis may be different than the starting value. Enter the correct amount."
                    Prompt = Prompt & vbCrLf & vbCrLf
                End If

                If (myObject.TaxNormalLongTermRealizedGains) Then Prompt = Prompt & vbCrLf & vbCrLf
                Prompt = Prompt & vbCrLf
                Dim TextHeight1 As Integer = 30
                LabelPrompt = CreateLabel(Panel1, Prompt, FontSize, TextHeight1, Panel1.Width - 60, ContentAlignment.TopLeft)
                TextHeight1 = LabelPrompt.Height

                Panel2 = CreatePanel2(Panel1, LabelPrompt)

                FontSize = 7
                ReDim DataEntryFieldDefArray(50)

                Index = 0
                DataEntryFieldDefArray(Index).FieldHasFocus = True
                ' Without the long-term choice, element 0 carries only the focus flag and no field
                ' type.
                If (myObject.TaxNormalLongTermRealizedGains) Then
                    DataEntryFieldDefArray(Index).FieldLabel = "Cost Basis For This Asset:"
                    If (myObject.CostBasis > 0) Then DataEntryFieldDefArray(Index).FieldInitialValue = FormatDollars(myObject.CostBasis, "###,###,###,##0")
                    DataEntryFieldDefArray(Index).FieldType = FIELDTYPENUMBER
                    DataEntryFieldDefArray(Index).FieldEditTest = FIELDMONEY
                End If

                ' The array is trimmed to a single element either way.
                ReDim Preserve DataEntryFieldDefArray(Index)
                LayOutControls(Panel2, FontSize, DataEntryFieldDefArray)

                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE5
                DataEntryForAccount = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE5
                ' Unlike the other response steps, this one returns from inside the button Select.
                ' A code other than the four buttons returns without changing NextStep.
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        DataEntryForAccount = DataEntryAction.CANCELLED
                        Exit Function
                    Case DataEntryAction.BackButton
                        NextStep = DataEntryStep.SETUPPAGE4
                        DataEntryForAccount = DataEntryAction.RECURSIVE
                        Exit Function
                    Case DataEntryAction.MoreButton, DataEntryAction.FinishButton
                        Exit Select
                    Case Else
                        Exit Function
                End Select

                DoneSaving = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                If (Not DoneSaving) Then
                    NextStep = DataEntryStep.PROCESSRESPONSE5
                    DataEntryForAccount = DataEntryAction.WAITFORBUTTON
                    Exit Select
                End If

                Index = 0
                ' The cost basis is read only when the page actually built that field.
                If (myObject.TaxNormalLongTermRealizedGains = True) Then
                    myObject.CostBasis = DataEntryFieldDefArray(Index).FieldAsCurrency
                    myObject.AdjustedCostBasis = myObject.CostBasis
                    If (myObject.CostBasis > 0 AndAlso
                        myObject.CostBasis > myObject.StartingValue) Then
                        If (ShowMsgBox("You have specified a cost basis greater than the starting value." &
                                       vbCrLf & "Is this correct?",
                                       MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.YesNo) = MsgBoxResult.No) Then
                            NextStep = DataEntryStep.PROCESSRESPONSE5
                            DataEntryForAccount = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If
                    End If
                End If
                ' On this last page, More and Finish both complete the entry once the checks pass.
                DataEntryForAccount = DataEntryAction.FINISHED

        End Select
    End Function


    ''' <summary>
    ''' The "Tax Normal - Long-Term Capital Gain" radio button of account page 2 and the Finish
    ''' button it controls, held only while page 2 is up.
    ''' </summary>
    Private RealizedGainRadioButton As RadioButton
    Private RealizedGainFinishButton As ToolStripButton

    ''' <summary>
    ''' Keeps Finish disabled while the long-term gain choice is checked, because that choice needs
    ''' page 3. The state is applied once now and again on every change of the radio button.
    ''' </summary>
    Private Sub ActivateRadioButtonEventHandler(FieldControl As Object, FinishButton As ToolStripButton)
        ' Any earlier subscription is removed first, so rebuilding page 2 through Back from page 3
        ' or page 4 does not stack handlers on the option.
        DeactivateRadioButtonEventHandler()
        ' TryCast yields Nothing when the control is not a RadioButton, which makes the guard
        ' below return without attaching a handler.
        RealizedGainRadioButton = TryCast(FieldControl, RadioButton)
        RealizedGainFinishButton = FinishButton
        If RealizedGainRadioButton Is Nothing OrElse RealizedGainFinishButton Is Nothing Then Return
        AddHandler RealizedGainRadioButton.CheckedChanged, AddressOf RealizedGainRadioButton_CheckedChanged
        ' For an account saved with the long-term choice, the option starts checked, and this call
        ' disables Finish before the user clicks anything.
        RealizedGainRadioButton_CheckedChanged(RealizedGainRadioButton, EventArgs.Empty)
    End Sub

    ''' <summary>
    ''' Removes the handler added by ActivateRadioButtonEventHandler and clears both references.
    ''' Finish keeps whatever state it had.
    ''' </summary>
    Private Sub DeactivateRadioButtonEventHandler()
        If RealizedGainRadioButton IsNot Nothing Then
            ' AddressOf on the same method produces a matching delegate, so RemoveHandler detaches
            ' the handler that was added earlier.
            RemoveHandler RealizedGainRadioButton.CheckedChanged, AddressOf RealizedGainRadioButton_CheckedChanged
        End If
        RealizedGainRadioButton = Nothing
        RealizedGainFinishButton = Nothing
    End Sub

    ''' <summary>
    ''' The sender is ignored and the stored option is read instead. A checked option disables
    ''' Finish; once it becomes unchecked, Finish is enabled again.
    ''' </summary>
    Private Sub RealizedGainRadioButton_CheckedChanged(sender As Object, e As EventArgs)
        ' Guards against an event that arrives after DeactivateRadioButtonEventHandler has cleared
        ' both references.
        If RealizedGainRadioButton IsNot Nothing AndAlso RealizedGainFinishButton IsNot Nothing Then
            RealizedGainFinishButton.Enabled = Not RealizedGainRadioButton.Checked
        End If
    End Sub

End Class
