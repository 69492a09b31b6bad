' Runs the plan-parameter pages as a step machine: each call reads NextStep, and either builds a
' page and returns WAITFORBUTTON with NextStep set to the matching PROCESS step, or handles the
' button held in DataEntryActionCode and returns CANCELLED, FINISHED, WAITFORBUTTON or RECURSIVE
' with NextStep pointing at another SETUP step. The pages go in order: plan assumptions, tax law
' items, shortfall source ranking, surplus destination, Monte Carlo parameters (designer controls
' on Panel3), and withdrawal rules. Values pass from a setup step to its process step through
' DataEntryFieldDefArray, and are stored into myObject. InitialEmptyForm, set on the first page,
' decides what every Cancel resets.
Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form


    'Second routine involved in data entry, edit, and changes
    'Chooses the action to take, based on which step the program is at in entry
    'sets up the next Gui screen, and awaits user response
    'According to user actions, may set flags for error conditions
    '            move forward and backward in screens, repeat the current screen, and finish

    Private Function DataEntryForParameters() As DataEntryAction
        ' The value handed back to the caller; branches such as Case Else and page 1's Back never
        ' assign it, so those paths return the enum's zero value.
        Dim DataEntry As DataEntryAction
        Dim DataOK As Boolean
        ' counters is reused as a layout number: 20 when placing each page's prompt label, then 7
        ' when spacing the generated fields.
        Dim StringT As String, IntegerI As Integer, counters As Integer
        Dim PanelY As Integer
        ' Setup steps build a page and stop to wait; process steps act on the button pressed and
        ' may chain into another setup step by returning RECURSIVE.
        Select Case NextStep 'Determine which part of plan parameters to show first/next
            Case DataEntryStep.SETUPPAGE1
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpParameters1
                Text = "Forecaster Data Entry - Plan Parameters"
                ' A payout start year of zero or less marks a record with no parameters yet; the
                ' -1 values act as "not entered", and the field setup below shows a blank for them
                ' because it only fills values that are zero or more (or above zero for years).
                If myObject.PlanPayoutStartYear <= 0 Then 'empty form, set defaults
                    myObject.PlanYearlyBuyingPower = -1
                    myObject.CostOfLivingAdjustment = -1
                    ' The calculation start year is the one page-1 field that starts filled on a
                    ' new record, with the current year.
                    myObject.PlanCalculationStartYear = Year(Now)
                    myObject.PlanPayoutStartYear = -1
                    myObject.YourEstimatedROI = -1
                    myObject.YourFederalTaxRate = -1
                    myObject.YourStateTaxRate = -1
                    ' The tax law items start from the form's default members, the same values
                    ' that the tax law page lists as "The Default Values".
                    myObject.CapitalGainsTax = CapitalGainsTax
                    myObject.IndividualYearlyGiftTaxExclusion = YearlyGiftLimit
                    myObject.UnifiedCreditTaxExemption = UnifiedCreditTaxExemption
                    myObject.ExcessEstateTaxRate = EstateTaxRate
                    myObject.ExcessGiftTaxRate = GiftTaxRate
                    ' Every Cancel branch reads this flag and, when it is True, sets
                    ' PlanCalculationStartYear back to -1.
                    InitialEmptyForm = True
                Else
                    InitialEmptyForm = False 'Existing parameters
                End If
                ' Removes the previous page's generated controls before the new prompt and fields
                ' are added.
                RemoveDataEntryControls(Panel1)
                ' The window height comes from a base of 620 scaled by the vertical factor, e.g.
                ' 620 × 1.25 = 775.
                Height = CInt(620.0! * ScalePercentageVertical)
                Panel1.Height += 80
                counters = 20
                StringT = "You must make several assumptions concerning future events for your retirement plan." _
                 & " And you must indicate several parameters concerning your plan." _
                 & " Enter your assumptions and parameters for the retirement plan now." _
                 & " All figures are on an annual basis." & vbCrLf
                ' The prompt label is placed with counters (20) and 30, and made 60 pixels
                ' narrower than Panel1.
                LabelPrompt = CreateLabel(Panel1, StringT, counters,
                                       30,
                                       Panel1.Width - 60, ContentAlignment.TopLeft)
                PanelY = LabelPrompt.Height
                ' Panel2 is created against the prompt label and hosts the generated field
                ' controls for this page.
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                'Create controls for the Panel
                counters = 7 'Common separation
                ' The array is oversized to 51 entries while fields are added, then trimmed to the
                ' last used index, so the layout and the checks see only the eight defined fields.
                ReDim DataEntryFieldDefArray(50)
                IntegerI = 0
                'Set Field labels, Initial Values, and Data Type for each prompt 
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Calculation Start Year:"
                ' Years are shown only when above zero, so the -1 default leaves the payout year
                ' blank for the user to fill.
                If myObject.PlanCalculationStartYear > 0 Then DataEntryFieldDefArray(IntegerI).FieldInitialValue = CStr(myObject.PlanCalculationStartYear)
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPENUMBER
                ' Edit tests are combined by adding the flag constants, here a year test plus the
                ' required marker.
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDYEAR + FIELDREQUIRED
                IntegerI += 1
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Estimated Living Expenses (Excluding Taxes) " & vbCrLf & "At Start Of Calculations:"
                ' Money uses a test of zero or more, so a stored 0 shows as a formatted zero while
                ' the -1 default shows blank.
                If myObject.PlanYearlyBuyingPower >= 0 Then DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatDollars(myObject.PlanYearlyBuyingPower, DOLLARS)
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDMONEY + FIELDREQUIRED
                IntegerI += 1
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Retirement Payout Start Year:"
                If myObject.PlanPayoutStartYear > 0 Then DataEntryFieldDefArray(IntegerI).FieldInitialValue = CStr(myObject.PlanPayoutStartYear)
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDYEAR + FIELDREQUIRED
                IntegerI += 1
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Cost Of Living Adjustment Percentage:"
                ' Each rate either shows its formatted percent or is set explicitly to an empty
                ' string when it still holds -1.
                If myObject.CostOfLivingAdjustment >= 0 Then
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatPercent(myObject.CostOfLivingAdjustment)
                Else
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDPERCENT + FIELDREQUIRED
                IntegerI += 1
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Earnings Rate For All Accounts:"
                If myObject.YourEstimatedROI >= 0 Then
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatPercent(myObject.YourEstimatedROI)
                Else
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDPERCENT + FIELDREQUIRED
                IntegerI += 1
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Effective Federal Tax Rate:"
                If myObject.YourFederalTaxRate >= 0 Then
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatPercent(myObject.YourFederalTaxRate)
                Else
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDPERCENT + FIELDREQUIRED
                IntegerI += 1
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Effective State Tax Rate:"
                If myObject.YourStateTaxRate >= 0 Then
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatPercent(myObject.YourStateTaxRate)
                Else
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPEPERCENT
                ' The state tax rate is the only page-1 rate field without FIELDREQUIRED added to
                ' its edit test.
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDPERCENT
                IntegerI += 1
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Parameters' Description:"
                ' The description is copied as is, with no sentinel test, and only the text edit
                ' test applies.
                DataEntryFieldDefArray(IntegerI).FieldInitialValue = myObject.Description
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPEDESCRIPTION
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDTEXT
                ' ReDim Preserve trims the array to index 7, keeping the eight filled entries.
                ReDim Preserve DataEntryFieldDefArray(IntegerI)
                ' LayOutControls builds one labelled control per entry in Panel2, spaced by
                ' counters.
                LayOutControls(Panel2, counters, DataEntryFieldDefArray)
                'Set tool buttons
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                ' This is the first page, so Back is disabled while Finish is allowed straight
                ' away.
                BackToolStripButton.Enabled = False
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' Returning WAITFORBUTTON with NextStep at PROCESSRESPONSE1 means the next call,
                ' made with a button code, runs the checks and storage for this page.
                NextStep = DataEntryStep.PROCESSRESPONSE1
                DataEntry = DataEntryAction.WAITFORBUTTON
            Case DataEntryStep.PROCESSRESPONSE1
                ' DataEntryActionCode holds the toolbar action that produced this call.
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        DataEntry = DataEntryAction.CANCELLED
                        ' For a new record the calculation year is put back to -1; for an existing
                        ' one the stored values are left as they are.
                        If InitialEmptyForm Then myObject.PlanCalculationStartYear = -1
                    ' Back is disabled when this page is built, so this case takes no action.
                    Case DataEntryAction.BackButton
                    Case DataEntryAction.FinishButton, DataEntryAction.MoreButton
                        'don't go to next page if data entered is not all correct
                        DataOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If Not DataOK Then 'One or more errors in data entry
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            DataEntry = DataEntryAction.WAITFORBUTTON
                            ' Exit Select leaves the inner button Select, skipping all storage
                            ' below.
                            Exit Select
                        End If

                        ' Both years are checked from the entries before anything is stored in
                        ' myObject, and the page stays open holding them. Equal years pass; only
                        ' a payout year earlier than the calculation year is refused.
                        If DataEntryFieldDefArray(0).FieldAsInteger > DataEntryFieldDefArray(2).FieldAsInteger Then
                            ' E.g. calculation year 2030 with payout year 2028 shows this message,
                            ' while 2030 and 2030 continue.
                            ShowMsgBox("Your ""Retirement Payout Start Year"" is earlier " _
                               & "than your ""Calculation Start Year"". Retirement payouts are " _
                               & "not begun until the calculation start year." & vbCrLf _
                               & "Please correct this mistake.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            DataEntry = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If
                        'Assign data entry values to DB object after editing
                        'Go to next step
                        myObject.ParameterDataEditChange = False
                        IntegerI = 0
                        Dim IntegerValue As Integer = DataEntryFieldDefArray(IntegerI).FieldAsInteger
                        ' The year is written only when it differs; CShort narrows it to a Short,
                        ' and a value outside -32768 to 32767 would throw OverflowException.
                        If myObject.PlanCalculationStartYear <> IntegerValue Then
                            myObject.ParameterDataEditChange = True
                            myObject.PlanCalculationStartYear = CShort(IntegerValue)
                        End If
                        IntegerI += 1
                        ' Money fields come back as Decimal through FieldAsCurrency; the value is
                        ' stored every time, and only the flag depends on the comparison.
                        Dim DecimalD As Decimal = DataEntryFieldDefArray(IntegerI).FieldAsCurrency
                        If Not (myObject.PlanYearlyBuyingPower = DecimalD) Then myObject.ParameterDataEditChange = True
                        myObject.PlanYearlyBuyingPower = DecimalD
                        IntegerI += 1
                        IntegerValue = DataEntryFieldDefArray(IntegerI).FieldAsInteger
                        If myObject.PlanPayoutStartYear <> IntegerValue Then myObject.ParameterDataEditChange = True
                        ' The payout year is narrowed with CShort as well, and stored whether or
                        ' not it changed.
                        myObject.PlanPayoutStartYear = CShort(IntegerValue)

                        IntegerI += 1
                        ' Rates pass through Single before Decimal, so they keep about seven
                        ' significant digits, e.g. 0.035 becomes Decimal 0.035.
                        myObject.CostOfLivingAdjustment = CDec(CSng(DataEntryFieldDefArray(IntegerI).FieldAsSingle))
                        IntegerI += 1
                        DecimalD = CDec(CSng(DataEntryFieldDefArray(IntegerI).FieldAsSingle))
                        If Not (myObject.YourEstimatedROI = DecimalD) Then myObject.ParameterDataEditChange = True
                        myObject.YourEstimatedROI = DecimalD
                        IntegerI += 1
                        DecimalD = CDec(CSng(DataEntryFieldDefArray(IntegerI).FieldAsSingle))
                        If Not (myObject.YourFederalTaxRate = DecimalD) Then myObject.ParameterDataEditChange = True
                        myObject.YourFederalTaxRate = DecimalD
                        IntegerI += 1
                        DecimalD = CDec(CSng(DataEntryFieldDefArray(IntegerI).FieldAsSingle))
                        If Not (myObject.YourStateTaxRate = DecimalD) Then myObject.ParameterDataEditChange = True
                        myObject.YourStateTaxRate = DecimalD
                        'always use edit as data entered is always saved at end of a run
                        IntegerI += 1
                        ' The description is written only when the text differs, and that
                        ' difference also sets the change flag.
                        If Not (myObject.Description = DataEntryFieldDefArray(IntegerI).FieldAsString) Then
                            myObject.ParameterDataEditChange = True
                            myObject.Description = DataEntryFieldDefArray(IntegerI).FieldAsString
                        End If
                        'Test for editing the Parameters data
                        If Not ParameterChangeDataError(myObject, True) Then

                            Select Case DataEntryActionCode
                                Case DataEntryAction.FinishButton 'Finish
                                    DataEntry = DataEntryAction.FINISHED
                                Case DataEntryAction.MoreButton 'More
                                    ' PendingSpecifiedPayoutSequence is captured here and read on
                                    ' the ranking page as one of the reasons to use the advanced
                                    ' display.
                                    myObject.PendingSpecifiedPayoutSequence = myObject.IsSpecifiedPayoutSequence
                                    ' Called with True on the way forward and with False when Back
                                    ' is pressed on the ranking page, so the two calls pair around
                                    ' a visit to that page.
                                    BackupAndRestoreAssignedRankings(True)
                                    ' More leads to the tax law page.
                                    NextStep = DataEntryStep.SETUPPAGE1A
                                    DataEntry = DataEntryAction.RECURSIVE
                            End Select

                        Else
                            NextStep = DataEntryStep.PROCESSRESPONSE1
                            DataEntry = DataEntryAction.WAITFORBUTTON
                        End If
                End Select
            Case DataEntryStep.SETUPPAGE1A
                DataEntryRichTextBox.Rtf = My.Resources.helpparameters1A
                RemoveDataEntryControls(Panel1)
                counters = 20
                ' The prompt lists the form's default tax values, not the plan's current ones, so
                ' the user can compare them with the fields below.
                StringT = "These are the tax law items used in your plan."
                StringT &= vbCrLf & vbCrLf & "Please click the ""Help"" tab above to see a more complete explaination." & vbCrLf & vbCrLf
                StringT &= "The Default Values:" & vbCrLf
                StringT &= "The long term capital gains tax rate: " + FormatPercent(CapitalGainsTax) & vbCrLf
                StringT &= "The excess estate tax rate: " + FormatPercent(EstateTaxRate) & vbCrLf
                StringT &= "The excess gift tax rate: " + FormatPercent(GiftTaxRate) & vbCrLf
                StringT &= "The individual yearly gift tax exclusion: " + FormatDollars(YearlyGiftLimit, DOLLARS) & vbCrLf
                StringT &= "The unified credit tax exemption: " + FormatDollars(UnifiedCreditTaxExemption, DOLLARS) & vbCrLf
                ' The prompt notes that values entered here take effect from the start of the
                ' plan.
                StringT &= "You can enter any changed values here to be in effect from the start of your plan." & vbCrLf
                StringT &= "You can use a Parameter Change instruction to change an item's value in any future year." & vbCrLf
                LabelPrompt = CreateLabel(Panel1, StringT, counters,
                                       30,
                                       Panel1.Width - 60, ContentAlignment.TopLeft)
                PanelY = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                'Create controls for the Panel
                counters = 7 'Common separation
                ' Seven fields, indices 0 to 6, read back in this order: capital gains, estate
                ' rate, gift rate, gift exclusion, exclusion index rate, unified exemption,
                ' exemption index rate.
                ReDim DataEntryFieldDefArray(50)
                IntegerI = 0
                ' Focus goes to the first tax field; page 1 sets no focus flag.
                DataEntryFieldDefArray(IntegerI).FieldHasFocus = True
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Capital Gains Tax Rate:"
                ' These fields use a test of above zero, so a stored rate of exactly 0 shows
                ' blank, unlike the page-1 rates.
                If myObject.CapitalGainsTax > 0 Then DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatPercent(myObject.CapitalGainsTax) Else DataEntryFieldDefArray(IntegerI).FieldInitialValue = ""
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDPERCENT + FIELDREQUIRED
                IntegerI += 1
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Excess Estate Tax Rate:"
                If myObject.ExcessEstateTaxRate > 0 Then DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatPercent(myObject.ExcessEstateTaxRate) Else DataEntryFieldDefArray(IntegerI).FieldInitialValue = ""
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDPERCENT + FIELDREQUIRED
                IntegerI += 1
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Excess Gift Tax Rate:"
                If myObject.ExcessGiftTaxRate > 0 Then DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatPercent(myObject.ExcessGiftTaxRate) Else DataEntryFieldDefArray(IntegerI).FieldInitialValue = ""
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDPERCENT + FIELDREQUIRED
                IntegerI += 1
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Individual Yearly Gift Tax Exclusion:"
                If myObject.IndividualYearlyGiftTaxExclusion > 0 Then
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatDollars(myObject.IndividualYearlyGiftTaxExclusion, DOLLARS)
                Else
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDMONEY + FIELDREQUIRED
                IntegerI += 1
                ' The index rates are optional (no FIELDREQUIRED); zero shows as blank.
                DataEntryFieldDefArray(IntegerI).FieldLabel = "If Yearly Gift Exclusion Is Indexed, Enter Annual Rate:"
                If myObject.YearlyGiftExclusionIndexRate > 0 Then DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatPercent(myObject.YearlyGiftExclusionIndexRate) Else DataEntryFieldDefArray(IntegerI).FieldInitialValue = ""
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDPERCENT
                IntegerI += 1
                ' In a WinForms label with mnemonics on, "&&" displays as a single ampersand.
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Unified Estate && Lifetime Gift Tax Exemption:"
                If myObject.UnifiedCreditTaxExemption > 0 Then
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatDollars(myObject.UnifiedCreditTaxExemption, DOLLARS)
                Else
                    DataEntryFieldDefArray(IntegerI).FieldInitialValue = ""
                End If
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPENUMBER
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDMONEY + FIELDREQUIRED
                IntegerI += 1
                DataEntryFieldDefArray(IntegerI).FieldLabel = "If Unified Exemption Is Indexed, Enter Annual Rate:"
                If myObject.UnifiedCreditExemptionIndexRate > 0 Then DataEntryFieldDefArray(IntegerI).FieldInitialValue = FormatPercent(myObject.UnifiedCreditExemptionIndexRate) Else DataEntryFieldDefArray(IntegerI).FieldInitialValue = ""
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(IntegerI).FieldEditTest = FIELDPERCENT
                ' Trims the array to index 6, the last field added.
                ReDim Preserve DataEntryFieldDefArray(IntegerI)
                LayOutControls(Panel2, counters, DataEntryFieldDefArray)
                'Set tool buttons
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                ' Back is enabled here; it returns to page 1.
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE1A
                DataEntry = DataEntryAction.WAITFORBUTTON
            Case DataEntryStep.PROCESSRESPONSE1A
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        DataEntry = DataEntryAction.CANCELLED
                        ' Cancel discards this page's entries; the reset depends on
                        ' InitialEmptyForm as on every page.
                        If InitialEmptyForm Then myObject.PlanCalculationStartYear = -1
                    Case DataEntryAction.BackButton
                        ' Back rebuilds page 1 from myObject; entries on this page are not stored
                        ' on the way back.
                        NextStep = DataEntryStep.SETUPPAGE1
                        DataEntry = DataEntryAction.RECURSIVE
                    Case DataEntryAction.FinishButton, DataEntryAction.MoreButton
                        'don't go to next page if data entered is not all correct
                        DataOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        ' Failed checks keep this page open with NextStep unchanged.
                        If Not DataOK Then 'One or more errors in data entry
                            NextStep = DataEntryStep.PROCESSRESPONSE1A
                            DataEntry = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If
                        'Assign data entry values to DB object after editing
                        'Go to next step
                        IntegerI = 0
                        ' Each rate is converted through Single to Decimal, as on page 1.
                        Dim DecimalD As Decimal = CDec(CSng(DataEntryFieldDefArray(IntegerI).FieldAsSingle))
                        If Not (myObject.CapitalGainsTax = DecimalD) Then myObject.ParameterDataEditChange = True
                        myObject.CapitalGainsTax = DecimalD
                        IntegerI += 1
                        DecimalD = CDec(CSng(DataEntryFieldDefArray(IntegerI).FieldAsSingle))
                        If Not (myObject.ExcessEstateTaxRate = DecimalD) Then myObject.ParameterDataEditChange = True
                        myObject.ExcessEstateTaxRate = DecimalD
                        IntegerI += 1
                        DecimalD = CDec(CSng(DataEntryFieldDefArray(IntegerI).FieldAsSingle))
                        If Not (myObject.ExcessGiftTaxRate = DecimalD) Then myObject.ParameterDataEditChange = True
                        myObject.ExcessGiftTaxRate = DecimalD
                        IntegerI += 1
                        ' The gift exclusion and unified exemption are money fields read as
                        ' Decimal through FieldAsCurrency.
                        DecimalD = DataEntryFieldDefArray(IntegerI).FieldAsCurrency
                        If Not (myObject.IndividualYearlyGiftTaxExclusion = DecimalD) Then myObject.ParameterDataEditChange = True
                        myObject.IndividualYearlyGiftTaxExclusion = DecimalD
                        IntegerI += 1
                        DecimalD = CDec(CSng(DataEntryFieldDefArray(IntegerI).FieldAsSingle))
                        If Not (myObject.YearlyGiftExclusionIndexRate = DecimalD) Then myObject.ParameterDataEditChange = True
                        myObject.YearlyGiftExclusionIndexRate = DecimalD
                        IntegerI += 1
                        DecimalD = DataEntryFieldDefArray(IntegerI).FieldAsCurrency
                        If Not (myObject.UnifiedCreditTaxExemption = DecimalD) Then myObject.ParameterDataEditChange = True
                        myObject.UnifiedCreditTaxExemption = DecimalD
                        IntegerI += 1
                        DecimalD = CDec(CSng(DataEntryFieldDefArray(IntegerI).FieldAsSingle))
                        If Not (myObject.UnifiedCreditExemptionIndexRate = DecimalD) Then myObject.ParameterDataEditChange = True
                        myObject.UnifiedCreditExemptionIndexRate = DecimalD

                        ' No ParameterChangeDataError call is made for the tax page; Finish ends
                        ' entry and More moves on to the ranking page.
                        Select Case DataEntryActionCode
                            Case DataEntryAction.FinishButton
                                DataEntry = DataEntryAction.FINISHED
                            Case DataEntryAction.MoreButton
                                NextStep = DataEntryStep.SETUPPAGE2
                                DataEntry = DataEntryAction.RECURSIVE
                        End Select
                    ' Any other action code leaves DataEntry unassigned.
                    Case Else 'other invalid responses
                End Select
            Case DataEntryStep.SETUPPAGE2
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpParameters2
                RemoveDataEntryControls(Panel1)
                ' The ranking page builds its prompt in one of two ways, depending on whether any
                ' account can cover a shortfall.
                counters = 20
                StringT = ""
                StringT &= "When all the specified and required withdrawals do not provide"
                StringT = StringT & " enough funds for specified expenses, then additional funds"
                StringT = StringT & " will be withdrawn from eligible accounts to make up the shortfall."
                StringT = StringT & " The accounts will be accessed in either a default or assigned sequence as specified by you."
                StringT = StringT & vbCrLf & vbCrLf & "Click the ""Help"" tab above for more information."
                ' With no default ranking entries there is nothing to rank, so only the
                ' explanation is shown and no Panel2 or grid is created; the added blank lines
                ' push that text down the panel.
                If SourceRankDefaultDictionary.Count = 0 Then
                    StringT = StringT & vbCrLf & vbCrLf & vbCrLf & vbCrLf
                    StringT = StringT & vbCrLf & vbCrLf & vbCrLf & vbCrLf & "There are no accounts eligible for shortfall payouts available in this plan."
                    StringT = StringT & vbCrLf & vbCrLf & "So there is no window displayed here to view or change account source rankings."
                    LabelPrompt = CreateLabel(Panel1, StringT, counters,
                                           30,
                                           Panel1.Width - 60, ContentAlignment.TopLeft)
                    PanelY = LabelPrompt.Height
                Else 'Allow source ranking according to user response
                    ' The clearing happens before the update, so a rebuild of this page, such as
                    ' after ApplyRanks, does not run the update again unless pages 1 or 1A set the
                    ' flag once more.
                    If myObject.ParameterDataEditChange Then 'This occurred with rare parameter edit changesset flag to false
                        myObject.ParameterDataEditChange = False ' in case it was true, as we are about to handle the sourceranking
                        SourceRankChangeUpdate()
                    End If
                    ' Advanced display is used when it was already on, or when there is more than
                    ' one assigned or default ranking, or the pending specified-sequence flag is
                    ' set; e.g. one default year and nothing assigned gives the simple display,
                    ' while two default years give the advanced one.
                    If AdvancedDisplayOfSourceRanking OrElse
                    SourceRankAssignedDictionary.Count > 1 OrElse
                     SourceRankDefaultDictionary.Count > 1 _
                     OrElse myObject.PendingSpecifiedPayoutSequence Then
                        ' The flag is set True so later rebuilds stay in advanced mode until Back
                        ' clears it.
                        AdvancedDisplayOfSourceRanking = True
                        StringT = StringT & vbCrLf & vbCrLf & "Your plan's shortfall collection " _
                  & "sequence is selected by the radio buttons below." _
                  & vbCrLf
                        LabelPrompt = CreateLabel(Panel1, StringT, counters,
                                           30,
                                           Panel1.Width - 60, ContentAlignment.TopLeft)
                        PanelY = LabelPrompt.Height
                        Panel2 = CreatePanel2(Panel1, LabelPrompt)
                        ' In advanced mode the Assign button and its separator are hidden; the
                        ' simple mode below shows them.
                        AssignSequenceToolStripButton.Visible = False
                        ToolStripSeparator1.Visible = False
                        ' The advanced grid shows rankings by year in Panel2.
                        ShowYearlySourceRankArrayListsGrid(Panel2)
                    Else 'One assigned collection sequence for all years
                        StringT = StringT & vbCrLf & vbCrLf & "You are using the default " _
                    & "sequence shown here. There are no changes in other years." _
                    & vbCrLf
                        StringT = StringT & "Click the ""Advanced"" button to " _
                            & "assign your own rankings." & vbCrLf
                        LabelPrompt = CreateLabel(Panel1, StringT, counters,
                                           30,
                                           Panel1.Width - 60, ContentAlignment.TopLeft)
                        PanelY = LabelPrompt.Height
                        Panel2 = CreatePanel2(Panel1, LabelPrompt)
                        AssignSequenceToolStripButton.Visible = True
                        ToolStripSeparator1.Visible = True
                        ' The simple grid shows one ranking list, keyed by the first entry of
                        ' SourceRankDefaultYearsArrayList converted to Integer.
                        ShowOneSourceRankArrayListGrid(Panel2, SourceRankDefaultDictionary(CInt(SourceRankDefaultYearsArrayList(0))), True)
                    End If
                End If
                'Set tool buttons
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                MoreToolStripButton.Enabled = True
                ToolStrip1.Enabled = True
                ' All four navigation buttons are enabled on this page.
                NextStep = DataEntryStep.PROCESSRESPONSE2
                DataEntry = DataEntryAction.WAITFORBUTTON
            Case DataEntryStep.PROCESSRESPONSE2
                ' The same dictionary test as in setup chooses the mode, so the buttons are
                ' handled to match the page that was shown.
                If SourceRankDefaultDictionary.Count = 0 Then
                    Select Case DataEntryActionCode
                        Case DataEntryAction.CancelButton
                            If InitialEmptyForm Then myObject.PlanCalculationStartYear = -1
                            DataEntry = DataEntryAction.CANCELLED
                        Case DataEntryAction.BackButton
                            ' With nothing to rank, Back goes straight to page 1, not to the tax
                            ' page.
                            NextStep = DataEntryStep.SETUPPAGE1
                            DataEntry = DataEntryAction.RECURSIVE
                        Case DataEntryAction.FinishButton
                            DataEntry = DataEntryAction.FINISHED
                        Case DataEntryAction.MoreButton
                            ' More goes on to the surplus destination page.
                            NextStep = DataEntryStep.SETUPPAGE3
                            DataEntry = DataEntryAction.RECURSIVE
                    End Select
                Else 'Checkboxes were displayed
                    Select Case DataEntryActionCode
                        Case DataEntryAction.CancelButton
                            ' The ranking buttons are hidden on Cancel so they do not stay on the
                            ' toolbar after this page.
                            AssignSequenceToolStripButton.Visible = False
                            DefaultSequenceToolStripButton.Visible = False
                            If InitialEmptyForm Then myObject.PlanCalculationStartYear = -1
                            DataEntry = DataEntryAction.CANCELLED
                        Case DataEntryAction.BackButton
                            ' Restores the saved rankings with False and backs out ranking edits,
                            ' then clears the advanced flag so a later visit chooses its display
                            ' afresh.
                            BackupAndRestoreAssignedRankings(False)
                            BackOutSourceRankEditChanges() 'set up for next iteration
                            AssignSequenceToolStripButton.Visible = False
                            DefaultSequenceToolStripButton.Visible = False
                            ToolStripSeparator1.Visible = False
                            AdvancedDisplayOfSourceRanking = False
                            NextStep = DataEntryStep.SETUPPAGE1A
                            DataEntry = DataEntryAction.RECURSIVE
                        ' ApplyRanks forces the advanced display and rebuilds this page in that
                        ' mode.
                        Case DataEntryAction.ApplyRanks ' switch to other initial mode
                            AdvancedDisplayOfSourceRanking = True
                            NextStep = DataEntryStep.SETUPPAGE2
                            DataEntry = DataEntryAction.RECURSIVE
                        Case DataEntryAction.FinishButton
                            ' Finish and More both hide the ranking buttons before leaving the
                            ' page.
                            AssignSequenceToolStripButton.Visible = False
                            DefaultSequenceToolStripButton.Visible = False
                            ToolStripSeparator1.Visible = False
                            DataEntry = DataEntryAction.FINISHED
                        Case DataEntryAction.MoreButton
                            AssignSequenceToolStripButton.Visible = False
                            DefaultSequenceToolStripButton.Visible = False
                            ToolStripSeparator1.Visible = False
                            NextStep = DataEntryStep.SETUPPAGE3
                            DataEntry = DataEntryAction.RECURSIVE
                    End Select
                End If
            Case DataEntryStep.SETUPPAGE3
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpParameters3
                ' The surplus page has one field, a combo box of destination accounts.
                RemoveDataEntryControls(Panel1)
                counters = 20
                ' The prompt asks the user to choose the account that receives any surplus.
                StringT = "If you have" _
                     & " accounts such as IRAs" _
                     & " with required minimum distributions," _
                     & " or pension or annuity payments," _
                     & " or other external income sources," _
                    & " it is possible that the funds available for your yearly retirement expenses will be more than is required to meet" _
                    & " your specified Buying Power amount. In this case, Forecaster will show that the" _
                    & " surplus amount is transferred into another of your accounts, after neccessary taxes are deducted." _
                    & vbCrLf & vbCrLf _
                    & "Please select the account that you wish to receive this surplus." _
                    & vbCrLf
                LabelPrompt = CreateLabel(Panel1, StringT, counters,
                                       30,
                                       Panel1.Width - 60, ContentAlignment.TopLeft)
                PanelY = LabelPrompt.Height
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                'Create controls for the Panel
                counters = 7 'Common separation
                ' After the single field is added the array is trimmed to index 0.
                ReDim DataEntryFieldDefArray(50)
                IntegerI = 0
                DataEntryFieldDefArray(IntegerI).FieldHasFocus = True
                DataEntryFieldDefArray(IntegerI).FieldLabel = "Surplus Payout Destination Account:"
                ' The combo starts at the stored destination title; FILLLISTACCOUNTSDESTINATIONS
                ' selects the list used to fill it.
                DataEntryFieldDefArray(IntegerI).FieldInitialValue = myObject.SurplusPayoutDestinationTitle
                DataEntryFieldDefArray(IntegerI).FieldType = FIELDTYPECOMBO
                DataEntryFieldDefArray(IntegerI).FieldFillListOption = FILLLISTACCOUNTSDESTINATIONS
                ReDim Preserve DataEntryFieldDefArray(IntegerI)
                LayOutControls(Panel2, counters, DataEntryFieldDefArray)
                'Set tool buttons
                FinishToolStripButton.Enabled = True
                CancelToolStripButton.Enabled = True
                BackToolStripButton.Enabled = True
                ' Only Finish, Cancel and Back are enabled on this page.
                MoreToolStripButton.Enabled = False
                ToolStrip1.Enabled = True
                NextStep = DataEntryStep.PROCESSRESPONSE3
                DataEntry = DataEntryAction.WAITFORBUTTON
            ' Checks and storage for the surplus destination page.
            Case DataEntryStep.PROCESSRESPONSE3

                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        DataEntry = DataEntryAction.CANCELLED
                        If InitialEmptyForm Then myObject.PlanCalculationStartYear = -1
                    Case DataEntryAction.BackButton
                        NextStep = DataEntryStep.SETUPPAGE2
                        DataEntry = DataEntryAction.RECURSIVE
                    Case DataEntryAction.FinishButton, DataEntryAction.MoreButton
                        'don't go to next page if data entered is not all correct
                        DataOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        If Not DataOK Then 'One or more errors in data entry
                            NextStep = DataEntryStep.PROCESSRESPONSE3
                            DataEntry = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If

                        'Assign data entry values to DB object after editing once
                        IntegerI = 0
                        ' The destination is read straight from the control's text rather than a
                        ' FieldAs value, and the change flag is set when it differs.
                        If myObject.SurplusPayoutDestinationTitle <> DataEntryFieldDefArray(IntegerI).FieldControl.text Then myObject.ParameterDataEditChange = True
                        myObject.SurplusPayoutDestinationTitle = CStr(DataEntryFieldDefArray(IntegerI).FieldControl.text)
                        Select Case DataEntryActionCode
                            Case DataEntryAction.FinishButton
                                DataEntry = DataEntryAction.FINISHED
                            Case DataEntryAction.MoreButton
                                ' More moves on to the Monte Carlo page.
                                NextStep = DataEntryStep.SETUPPAGE4
                                DataEntry = DataEntryAction.RECURSIVE
                        End Select
                    Case Else 'other invalid responses
                End Select
            ' Also reached directly through SETUPMONTECARLOPAGE; both use the designer controls on
            ' Panel3 instead of generated fields, so Panel1 is hidden.
            Case DataEntryStep.SETUPPAGE4, DataEntryStep.SETUPMONTECARLOPAGE
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.HelpParameters4
                Text = "Forecaster Data Entry - Monte Carlo Simulation Parameters"
                RemoveDataEntryControls(Panel1)
                Panel1.Visible = False
                Panel3.Visible = True
                ' Designer positions are scaled once: text boxes and the listed controls get X ×
                ' horizontal factor and height × vertical factor, e.g. X 200 at 1.25 becomes 250,
                ' and dpiAdjustement stops a second visit from moving them again.
                If Not dpiAdjustement AndAlso ScalePercentageHorizontal <> 1.0 Then
                    ' t is declared without a type, so its Location is set late bound on each text
                    ' box in Panel3.
                    Dim t
                    For Each t In Panel3.Controls
                        If TypeOf (t) Is TextBox Then
                            ' The Double product is converted implicitly to Integer for the Point,
                            ' e.g. 201 × 1.25 = 251.25 becomes 251.
                            t.Location = New Point(t.Location.X * ScalePercentageHorizontal,
                                                   t.Location.Y)
                        End If
                    Next
                    McsStartingvalue.Location = New Point(McsStartingvalue.Location.X * ScalePercentageHorizontal, McsStartingvalue.Location.Y)
                    McsTargetValue.Location = New Point(McsTargetValue.Location.X * ScalePercentageHorizontal, McsTargetValue.Location.Y)
                    McsStartingvalue.Size = New Size(McsStartingvalue.Size.Width, McsStartingvalue.Size.Height * ScalePercentageVertical)
                    McsTargetValue.Size = New Size(McsTargetValue.Size.Width, McsTargetValue.Size.Height * ScalePercentageVertical)
                    'some labels also change but appear to be ok

                    McsRunTime.Location = New Point(McsRunTime.Location.X * ScalePercentageHorizontal, McsRunTime.Location.Y)
                    McsRunTime.Size = New Size(McsRunTime.Size.Width, McsRunTime.Size.Height * ScalePercentageVertical)

                    ' The positive-number label is scaled in both width and height, unlike the
                    ' text boxes, whose widths are kept.
                    LabelUsePositiveNumber.Location = New Point(LabelUsePositiveNumber.Location.X * ScalePercentageHorizontal, LabelUsePositiveNumber.Location.Y)
                    LabelUsePositiveNumber.Size = New Size(LabelUsePositiveNumber.Size.Width * ScalePercentageHorizontal, LabelUsePositiveNumber.Size.Height * ScalePercentageVertical)
                    dpiAdjustement = True
                End If
                ' IgnoreChangeEvent stays True while the fields are filled in code and is set back
                ' to False at the end of this setup.
                IgnoreChangeEvent = True
                Label1.Text = "The Monte Carlo Simulation Parameters"
                Label41.Text = "Plan values as determined from the calculation with averages"
                Label40.Text = "Global standard deviations for ROI and COLA rates"

                ' The expense budget shows the same PlanYearlyBuyingPower as page 1, and saving
                ' this page writes it back.
                If myObject.PlanYearlyBuyingPower >= 0 Then McsExpensebudget.Text = FormatDollars(myObject.PlanYearlyBuyingPower, DOLLARS)
                ' The starting value is computed from current balances through
                ' GetTotalInvestmentBalance; it is not read back when the page is saved.
                McsStartingvalue.Text = FormatDollars(GetTotalInvestmentBalance(), DOLLARS)
                McsROI68variance.Text = FormatPercent(myObject.ROIsd)
                ' The 95% fields show twice the stored standard deviation, e.g. ROIsd 0.08 shows
                ' 8% and 16%; only the 68% fields are stored on save.
                McsROI95variance.Text = FormatPercent(2 * myObject.ROIsd)
                McsCOLA68variance.Text = FormatPercent(myObject.COLAsd)
                McsCOLA95variance.Text = FormatPercent(2 * myObject.COLAsd)
                ColaForIndexes.Checked = myObject.ColaForIndexes
                ' Seed and trials stay as they were when negative; otherwise they are shown in
                ' general format.
                If myObject.Seed >= 0 Then McsSeed.Text = Format(myObject.Seed, "")
                If myObject.Trials >= 0 Then McsTrials.Text = Format(myObject.Trials, "")

                TrialTimeLength = MonteCarloTime
                StringT = ""
                McsRunTime.Text = ""
                CancelToolStripButton.Enabled = True
                ' The incoming step is tested before NextStep is overwritten: the direct Monte
                ' Carlo entry shows the target field, hides the navigation buttons, shows the
                ' Monte Carlo button, and waits in PROCESSMONTECARLORESPONSE.
                If NextStep = DataEntryStep.SETUPMONTECARLOPAGE Then
                    ' A negative target shows blank.
                    If m_MonteCarloTarget >= 0 Then
                        McsTargetValue.Text = FormatDollars(m_MonteCarloTarget, DOLLARS)
                    Else
                        McsTargetValue.Text = ""
                    End If
                    McsTargetValueLabel.Visible = True
                    McsTargetValue.Visible = True
                    FinishToolStripButton.Visible = False
                    BackToolStripButton.Visible = False
                    MoreToolStripButton.Visible = False
                    ToolStripSeparator1.Visible = True
                    MonteCarloToolStripButton.Visible = True
                    NextStep = DataEntryStep.PROCESSMONTECARLORESPONSE
                Else
                    'Set tool buttons
                    FinishToolStripButton.Enabled = True
                    BackToolStripButton.Enabled = True
                    MoreToolStripButton.Enabled = False
                    NextStep = DataEntryStep.PROCESSRESPONSE4
                End If
                ToolStrip1.Enabled = True
                IgnoreChangeEvent = False
                ' The window height is set from a base of 610 scaled by the vertical factor.
                Height = CInt(610.0! * ScalePercentageVertical)

                DataEntry = DataEntryAction.WAITFORBUTTON

            Case DataEntryStep.PROCESSRESPONSE4, DataEntryStep.PROCESSMONTECARLORESPONSE
                ' SomeFieldChanged is cleared on each response to this page.
                SomeFieldChanged = False
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        ' Only the direct Monte Carlo entry changed the toolbar, so only it calls
                        ' ResetDefaultControlProperties on Cancel.
                        If NextStep = DataEntryStep.PROCESSMONTECARLORESPONSE Then ResetDefaultControlProperties()
                        If InitialEmptyForm Then myObject.PlanCalculationStartYear = -1
                        DataEntry = DataEntryAction.CANCELLED
                    Case DataEntryAction.BackButton
                        ' Back swaps the panels back, restores the parameters title, and sets a
                        ' height from a base of 540 before rebuilding the surplus page.
                        Panel3.Visible = False
                        Panel1.Visible = True
                        Text = "Forecaster Data Entry - Plan Parameters"
                        NextStep = DataEntryStep.SETUPPAGE3
                        Height = CInt(540.0! * ScalePercentageVertical)
                        DataEntry = DataEntryAction.RECURSIVE
                    Case DataEntryAction.FinishButton, DataEntryAction.MoreButton
                        'don't go to next page if data entered is not all correct
                        TestCurrencyString(McsExpensebudget, DataOK)
                        If DataOK Then TestPercentEntry(McsROI68variance, DataOK, False)
                        If DataOK Then TestPercentEntry(McsROI95variance, DataOK, False)
                        If DataOK Then TestPercentEntry(McsCOLA68variance, DataOK, False)
                        If DataOK Then TestPercentEntry(McsCOLA95variance, DataOK, False)
                        If DataOK Then TestInteger(McsSeed, DataOK)
                        If DataOK Then TestInteger(McsTrials, DataOK)
                        ' The variance and trial checks run only for the direct Monte Carlo entry.
                        If DataOK AndAlso NextStep = DataEntryStep.PROCESSMONTECARLORESPONSE Then
                            DataOK = TestVariances(McsROI68variance, McsROI95variance,
                                                           McsCOLA68variance, McsCOLA95variance)
                            If DataOK Then TestTrialValue(McsTrials.Text, DataOK)
                        End If
                        ' On failure NextStep keeps whichever process step was active, and the
                        ' page waits again.
                        If Not DataOK Then 'One or more errors in data entry
                            NextStep = NextStep
                            DataEntry = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        Else 'All data entered is OK
                            ' The comparison's result is not used; the stored values are written
                            ' whether they changed or not.
                            If Not (myObject.PlanYearlyBuyingPower = ConvertCurrencyString(McsExpensebudget.Text, DataOK, False)) Then
                            End If
                            myObject.ColaForIndexes = ColaForIndexes.Checked
                            ' This overwrites the living expenses entered on page 1 with the
                            ' budget field's value.
                            myObject.PlanYearlyBuyingPower = ConvertCurrencyString(McsExpensebudget.Text, DataOK, False)
                            ' Only the 68% values become ROIsd and COLAsd; the 95% fields are
                            ' shown again as twice these on the next visit.
                            myObject.ROIsd = ConvertPercentString(McsROI68variance.Text, DataOK)
                            myObject.COLAsd = ConvertPercentString(McsCOLA68variance.Text, DataOK)
                            ' The seed and trials text passed TestInteger, and is converted with
                            ' CInt.
                            myObject.Seed = CInt(McsSeed.Text)
                            myObject.Trials = CInt(McsTrials.Text)
                            ' The direct Monte Carlo entry finishes at once after restoring the
                            ' default control properties.
                            If NextStep = DataEntryStep.PROCESSMONTECARLORESPONSE Then 'to allow adjustment
                                ResetDefaultControlProperties()
                                DataEntry = DataEntryAction.FINISHED
                            Else
                                Select Case DataEntryActionCode
                                    Case DataEntryAction.MoreButton
                                        ' Within the sequence, More leads to the withdrawal rules
                                        ' page.
                                        NextStep = DataEntryStep.SETUPPAGE5
                                        DataEntry = DataEntryAction.RECURSIVE
                                    Case DataEntryAction.FinishButton
                                        DataEntry = DataEntryAction.FINISHED
                                End Select
                            End If
                        End If
                    Case Else 'other invalid responses
                End Select

            ' SETUPDECISIONRULESPAGE opens this page alone to run the withdrawal rules simulation,
            ' as SETUPMONTECARLOPAGE does for page 4. SETUPPAGE5 is the same page within the
            ' parameter sequence.
            Case DataEntryStep.SETUPPAGE5, DataEntryStep.SETUPDECISIONRULESPAGE
                ' Also reached directly through SETUPDECISIONRULESPAGE; Panel3 is hidden and
                ' Panel1 shown again because the previous page used Panel3.
                DataEntryRichTextBox.Rtf = My.Resources.MyResources.helpdecisionrulesdataentry
                Text = "Forecaster Data Entry - Withdrawal Rules Simulation Parameters"
                RemoveDataEntryControls(Panel1)
                Panel3.Visible = False
                Panel1.Visible = True
                counters = 20
                ' The profile name is appended directly after the colon, with no space added.
                StringT = "These are the withdrawal rules of your plan's profile:" & myObject.DecisionRulesProfile & "." _
                 & " A blank ""Exceeds"" or ""Falls"" rate applies its rule every year." & vbCrLf
                LabelPrompt = CreateLabel(Panel1, StringT, counters,
                                       30,
                                       Panel1.Width - 60, ContentAlignment.TopLeft)
                Panel2 = CreatePanel2(Panel1, LabelPrompt)
                ' The fields use the common separation of 7.
                counters = 7 'Common separation
                ' Indexes here must match the read-back order in PROCESSDECISIONRULESRESPONSE.
                ReDim DataEntryFieldDefArray(7)
                ' Focus goes to the success rate field.
                DataEntryFieldDefArray(0).FieldHasFocus = True
                DataEntryFieldDefArray(0).FieldLabel = "Required Success Rate:"
                DataEntryFieldDefArray(0).FieldInitialValue = FormatPercent(myObject.DecisionRulesSuccessRate)
                DataEntryFieldDefArray(0).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(0).FieldEditTest = FIELDPERCENT + FIELDREQUIRED
                DataEntryFieldDefArray(1).FieldLabel = "Cut When The Withdrawal Rate Exceeds The First Year's By:"
                ' Exceeds and Falls show blank when negative; Cut and Raise are always shown,
                ' since they are required.
                If myObject.DecisionRulesExceeds >= 0 Then DataEntryFieldDefArray(1).FieldInitialValue = FormatPercent(myObject.DecisionRulesExceeds)
                DataEntryFieldDefArray(1).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(1).FieldEditTest = FIELDPERCENT
                DataEntryFieldDefArray(2).FieldLabel = "Cut The Withdrawal Rate By:"
                DataEntryFieldDefArray(2).FieldInitialValue = FormatPercent(myObject.DecisionRulesCut)
                DataEntryFieldDefArray(2).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(2).FieldEditTest = FIELDPERCENT + FIELDREQUIRED
                DataEntryFieldDefArray(3).FieldLabel = "Raise When The Withdrawal Rate Falls Below The First Year's By:"
                If myObject.DecisionRulesFall >= 0 Then DataEntryFieldDefArray(3).FieldInitialValue = FormatPercent(myObject.DecisionRulesFall)
                DataEntryFieldDefArray(3).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(3).FieldEditTest = FIELDPERCENT
                DataEntryFieldDefArray(4).FieldLabel = "Raise The Withdrawal Rate By:"
                DataEntryFieldDefArray(4).FieldInitialValue = FormatPercent(myObject.DecisionRulesRaise)
                DataEntryFieldDefArray(4).FieldType = FIELDTYPEPERCENT
                DataEntryFieldDefArray(4).FieldEditTest = FIELDPERCENT + FIELDREQUIRED
                DataEntryFieldDefArray(5).FieldLabel = "Capital Preservation Rule (Cuts):"
                ' Check fields start from CStr of the Boolean, i.e. "True" or "False".
                DataEntryFieldDefArray(5).FieldInitialValue = CStr(myObject.PreservationEnabled)
                DataEntryFieldDefArray(5).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(5).FieldEditTest = FIELDCHECK
                DataEntryFieldDefArray(6).FieldLabel = "Prosperity Rule (Raises):"
                DataEntryFieldDefArray(6).FieldInitialValue = CStr(myObject.ProsperityEnabled)
                DataEntryFieldDefArray(6).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(6).FieldEditTest = FIELDCHECK
                DataEntryFieldDefArray(7).FieldLabel = "Modified Withdrawal Rule (Freezes):"
                DataEntryFieldDefArray(7).FieldInitialValue = CStr(myObject.FreezingEnabled)
                DataEntryFieldDefArray(7).FieldType = FIELDTYPECHECK
                DataEntryFieldDefArray(7).FieldEditTest = FIELDCHECK
                LayOutControls(Panel2, counters, DataEntryFieldDefArray)
                CancelToolStripButton.Enabled = True
                ' The direct entry hides navigation, shows the Decision Rules button, and waits in
                ' PROCESSDECISIONRULESRESPONSE; the in-sequence page enables only Finish and Back.
                If NextStep = DataEntryStep.SETUPDECISIONRULESPAGE Then
                    FinishToolStripButton.Visible = False
                    BackToolStripButton.Visible = False
                    MoreToolStripButton.Visible = False
                    ToolStripSeparator1.Visible = True
                    DecisionRulesToolStripButton.Visible = True
                    NextStep = DataEntryStep.PROCESSDECISIONRULESRESPONSE
                Else
                    FinishToolStripButton.Enabled = True
                    BackToolStripButton.Enabled = True
                    MoreToolStripButton.Enabled = False
                    NextStep = DataEntryStep.PROCESSRESPONSE5
                End If
                ToolStrip1.Enabled = True
                DataEntry = DataEntryAction.WAITFORBUTTON
            ' Both entries share this handling; Finish and More both end data entry.
            Case DataEntryStep.PROCESSRESPONSE5, DataEntryStep.PROCESSDECISIONRULESRESPONSE
                Select Case DataEntryActionCode
                    Case DataEntryAction.CancelButton
                        ' Cancel follows the same reset rule as the other pages.
                        If InitialEmptyForm Then myObject.PlanCalculationStartYear = -1
                        DataEntry = DataEntryAction.CANCELLED
                    Case DataEntryAction.BackButton
                        ' Back returns to the Monte Carlo page, whose setup shows Panel3 again.
                        NextStep = DataEntryStep.SETUPPAGE4
                        DataEntry = DataEntryAction.RECURSIVE
                    Case DataEntryAction.FinishButton, DataEntryAction.MoreButton
                        'don't go to next page if data entered is not all correct
                        DataOK = TestDataEntered(myObject, DataEntryFieldDefArray, -1, -1)
                        ' NextStep is not reassigned, so it still holds the process step set when
                        ' the page was built, and the page waits again.
                        If Not DataOK Then 'One or more errors in data entry
                            DataEntry = DataEntryAction.WAITFORBUTTON
                            Exit Select
                        End If
                        ' A blank Exceeds or Falls rate is stored as -1, the "every year" setting.
                        myObject.DecisionRulesSuccessRate = DataEntryFieldDefArray(0).FieldAsDecimal
                        myObject.DecisionRulesExceeds = DataEntryFieldDefArray(1).FieldAsDecimal
                        myObject.DecisionRulesCut = DataEntryFieldDefArray(2).FieldAsDecimal
                        myObject.DecisionRulesFall = DataEntryFieldDefArray(3).FieldAsDecimal
                        myObject.DecisionRulesRaise = DataEntryFieldDefArray(4).FieldAsDecimal
                        myObject.PreservationEnabled = DataEntryFieldDefArray(5).FieldAsBoolean
                        myObject.ProsperityEnabled = DataEntryFieldDefArray(6).FieldAsBoolean
                        myObject.FreezingEnabled = DataEntryFieldDefArray(7).FieldAsBoolean
                        ' There is no page after this one, so every valid response finishes entry.
                        DataEntry = DataEntryAction.FINISHED
                    Case Else 'other invalid responses
                End Select
        End Select
        ' The caller acts on this code, together with the NextStep left by whichever branch ran.
        Return DataEntry
    End Function
End Class
