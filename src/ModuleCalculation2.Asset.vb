' Runs one asset account through a yearly plan simulation one step at a time, with the step picked
' by an integer transaction code. Code 1 resets the account and the plan-wide trust totals. Within
' a year, code 2 sets rates and checks for deaths, code 16 books earnings and tax, and the payin,
' deposit, transfer, payout and shortfall codes add to the yearly totals. Code 3 then closes the
' year from those totals and rolls the balance forward, code 5 trims the record arrays at the end,
' and code 6 feeds module-level ROI averages. State is shared through fields on the PlanItem,
' through module-level totals and flags, and through the ByRef payout balance and target that the
' caller passes from account to account.
Partial Module ModuleCalculation2
    ''' <summary>
    ''' The result is zero for every code except 51, 52 and 55, and those return the collected
    ''' amount only when SwitchToReturnWithAmount is True. Exit Function and Return 0 both leave the
    ''' Decimal default of zero. CurrentPayOutBalance is ByRef, so amounts collected here raise the
    ''' caller's running payout balance, and the next account it passes them to sees the new value.
    ''' </summary>
    Private Function AssetAcctCalc(ByRef AcctObject As PlanItem, ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal,
                               ByVal TransferInAmount As Decimal, Optional ByVal SwitchToReturnWithAmount As Boolean = False) As Decimal
        'This routine makes all balance calculations and remembers all values for an asset account.
        '
        'TransferInAmount holds the transfer amount that comes from another account in this asset account. This is a receipt here.
        Dim CollectedAmount As Decimal
        Dim CurrentBalance As Decimal
        ' Starts at zero on every call. Code 16 adds the dividend, long-term and short-term taxes
        ' into it, so it only holds this call's tax.
        Dim TaxAmount As Decimal
        Dim NetEarnings As Decimal
        ' Used only as a temporary while Owner and JointOwner are exchanged.
        Dim OwnerBeingTargetForDeath As String
        With AcctObject
            ' Code 21 stores the payout year in AccountIsDormantInYear. From the following year
            ' on, every code except 1 (reset) and 5 (final trim) leaves with zero. In the dormant
            ' year itself the test is false, so the rest of that year's steps still run. For
            ' example, with dormant year Y, a code 16 call in year Y still books earnings, but in
            ' year Y+1 it does nothing.
            If (.AccountIsDormantInYear > 0 AndAlso .AccountIsDormantInYear < CurrentYear) AndAlso (TransCode <> 1 AndAlso TransCode <> 5) Then Exit Function
            '
            If CurrentYear = 2021 Then CurrentYear = CurrentYear
            If CurrentYear = 2022 Then CurrentYear = CurrentYear
            ' This is set before the Select, so it holds the current step even when a case exits
            ' early.
            .TransactionCode = TransCode
            'TransCode = 1 means run plan initialize step
            'TransCode = 2 means run plan earnings step
            'TransCode = 12 means collect payins
            '
            Select Case TransCode
                Case 1 'Initialize all return values
                    ModuleParameterChange.MergeParamChangeDictionaries(AcctObject) 'Merge this accounts general param change dictionary and param change dictionary with GLobals ParamaterChangeDictionary
                    .OwnerDetailsObject = Nothing
                    'NOTE the cost basis in this account object contains the starting basis from last system run. If you change this it will permanently.
                    'change whatever you put in here. The value of .StartingValue) is the real starting value, so use this for the initial startup.
                    .Owner = .InitialOwner
                    .JointOwner = .InitialJointOwner
                    ' Clearing the dormant year lets every code pass the early exit at the top of
                    ' the method again.
                    .AccountIsDormantInYear = 0
                    .OwnerDied = False
                    .OwnerDeathYear = 0
                    .JointOwnerDied = False
                    .JointOwnerDeathYear = 0
                    .DeathNoticeRecieved = False
                    .MissingBeneficiary = False
                    .MultipleBeneficiary = False
                    .NotPersonContingentBeneficiary = False
                    .TransferError = False
                    .BeneficiaryError = False
                    .PayinError = False
                    .PayoutError = False
                    .TaxRateError = False
                    .ContributionError = False
                    .WithdrawalError = False
                    .ReceiveTransferError = False
                    .SendTransferError = False
                    .DepositError = False
                    ' Codes 16 and 26 add to AdjustedCostBasis, never to CostBasis, so CostBasis
                    ' keeps the figure loaded with the account from one run to the next.
                    .AdjustedCostBasis = .CostBasis
                    .YearsStartingBalance = .StartingValue
                    ' A negative starting value is floored at zero, so the balance formula in
                    ' codes 3, 16, 60 and 65 never starts below zero.
                    If .YearsStartingBalance < 0 Then .YearsStartingBalance = 0D
                    ' Nothing in this method clears these module-level totals. They accumulate
                    ' across every irrevocable-trust account that is initialized, and code 5 adds
                    ' each trust's final value to the matching final total.
                    If .IrrevocableTrust Then
                        ' The trust basis starts as the sum of the trusts' starting values and then
                        ' grows by each transfer received in step 26.
                        OverAllIrrevocableTrustStartValue += .YearsStartingBalance
                        OverAllIrrevocableTrustBasis += .YearsStartingBalance
                    End If
                    '
                    .ReDimGraphLabelText(0)
                    .ReDimYearlyData(0)
                    .ReDimYearEndRecords(0)
                    .YearEndRecordCount = 0
                    .ReDimTransactionRecords(0)
                    .TransactionRecordCount = 0
                    .ClearErrorLog()
                    ' Validation runs after the error log is cleared, so only this run's findings
                    ' are kept. A third-party owner error only sets the module-level
                    ' CalculationCancelled flag; this method itself carries on.
                    TestAssetAccountSpecifications(CurrentYear, AcctObject) 'Sends account to a routine that checks for invalid account specs.
                    If ThirdPartyOwnerError(AcctObject) Then
                        CalculationCancelled = True 'Found error cancel plan
                    End If

                Case 2 'Compute earnings for this account
                    ' Rates are refreshed every year. The tax rate and base ROI come from this
                    ' year's parameter data. Then Monte Carlo, market simulation and decision-rule
                    ' modes each overwrite ROIForThisAccount in that order, so when several flags
                    ' are set the last one applied wins. Code 16 computes earnings from the
                    ' resulting rate.
                    .ParamData = GetThisYearsParamData(CurrentYear, AcctObject)
                    .TaxRateForThisAccount = GetPlanTaxRate(.ParamData)
                    .ROIForThisAccount = .ParamData.EarningsRate 'Get normal sized ROI for this asset account
                    If RunningMonteCarlo Then
                        .ROIForThisAccount = GetRandomizedRate(CurrentYear, AcctObject.Title, .ROIForThisAccount, False)
                    End If

                    If RunningMarketSim Then
                        .ROIForThisAccount = GetMarketSimulationROI(CurrentYear, AcctObject)
                    End If

                    If RunningDecisionRules Then
                        .ROIForThisAccount = GetDecisionRulesROI(CurrentYear, AcctObject)
                    End If

                    ' NetRealizedGain must be zeroed because code 16 only adds to it with +=.
                    ' InitializeYearlyVariables is called here and again at the end of code 3.
                    CollectedAmount = 0D
                    .NetRealizedGain = 0D
                    InitializeYearlyVariables(AcctObject)
                    'NOTE added
                    If (Not .OwnerDied) AndAlso (Len(.JointOwner) > 0) AndAlso (Not .JointOwnerDied) Then
                        If TestForPersonDeath(.JointOwner, CurrentYear, AcctObject, False) Then
                            If .JointTrustTerminating Then
                                OwnerBeingTargetForDeath = .JointOwner
                                .JointOwner = .Owner
                                .Owner = OwnerBeingTargetForDeath
                                .OwnerDied = True
                                .OwnerDeathYear = CInt(CurrentYear)
                            Else
                                If Not .JointOwnerDied Then
                                    .JointOwnerDied = True
                                    .JointOwnerDeathYear = CInt(CurrentYear)
                                    .LogJointOwnerDeath = True
                                End If
                            End If
                        End If
                    End If
                    '
                    If .OwnerDied Then Return 0 'Do nothing if owner is dead already
                    ' Every branch that finds a death stores the current year as OwnerDeathYear.
                    ' Code 3 logs the death in that year, and code 21 pays beneficiaries in the
                    ' year after it. Only the non-terminating case with a living joint owner
                    ' requests the ownership switch, and code 3 carries it out.
                    .OwnerDied = TestForPersonDeath(.Owner, CurrentYear, AcctObject, False)
                    If .OwnerDied Then 'Set switches for account indication
                        If Len(.JointOwner) = 0 Then  'Owner owns everything alone
                            .OwnerDeathYear = CInt(CurrentYear)
                        Else 'Joint owner exists
                            If .JointTrustTerminating Then 'Party owner dies and the trust distributes all held assets to the younger
                                .OwnerDeathYear = CInt(CurrentYear) 'person and the plan runs a trust as that person
                            Else
                                'Older owner dies and ownership turns to the younger person who is the joint owner
                                .OwnerDeathYear = CInt(CurrentYear)
                                If Not .JointOwnerDied Then .SwitchToJointOwner = True
                            End If
                        End If
                    End If

                Case 3 'Check for person death and account taken over by the joint owner which is younger
                    ' Comparing with the current year makes the owner death entry appear once, in
                    ' the year code 2 recorded it.
                    If .OwnerDeathYear = CurrentYear Then LogOwnerDeath(CurrentYear, AcctObject, "")
                    'NOTE added, following if block
                    If .LogJointOwnerDeath Then
                        .LogJointOwnerDeath = False
                        LogOwnerDeath(CurrentYear, AcctObject, .JointOwner)
                        'If we log the joint owner death then set .DeathNoticeRecieved to False. The account is not notified that the
                        'the joint owner died as the owner is in control. When the owner dies then the account is going to
                        'start to watch for the joint owner death
                        .DeathNoticeRecieved = False 'This is checked when the joint is dying. If it is true than a warning is given.
                    End If
                    ' The survivor becomes Owner. The deceased's death flag and year move to the
                    ' joint fields, and OwnerDied is cleared. As a result, the death tests in code
                    ' 2 in later years run against the survivor, and the account keeps running
                    ' instead of returning early.
                    If .SwitchToJointOwner Then 'Switch ownership to joint owner
                        .SwitchToJointOwner = False
                        OwnerBeingTargetForDeath = .JointOwner
                        .JointOwner = .Owner
                        .Owner = OwnerBeingTargetForDeath
                        .JointOwnerDied = .OwnerDied
                        .JointOwnerDeathYear = .OwnerDeathYear
                        .OwnerDeathYear = 0
                        .OwnerDied = False
                        .DeathNoticeRecieved = False 'Don't send death messages anymore. Look to the joint owner for the notice.
                    End If
                    'Calculate current asset account balance
                    .YearsEndingBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
                    If .YearsEndingBalance < 0 Then .YearsEndingBalance = 0D
                    If .TotalBalanceIsSpentYearly Then .YearsEndingBalance = 0D
                    '
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- YEAR END NUMBERS")
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Years Starting Balance = " & FormatDollars(.YearsStartingBalance, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Years Gross Earnings = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Years Net Earnings = " & FormatDollars(.YearsNetEarnings, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Years Receipts = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Years Tax Payments = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Years Transfers = " & FormatDollars(.YearsTransfers, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Years Retiree Payout = " & FormatDollars(.YearsNetPayout, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Years Ending Balance = " & FormatDollars(.YearsEndingBalance, "###,###,###,##0"))
                    If .AdjustedCostBasis > 0D Then
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Years Ending Cost Basis = " & FormatDollars(.AdjustedCostBasis, "###,###,###,##0"))
                    End If

                    '
                    .YearEndRecordCount += 1
                    If .YearEndRecordCount > .UboundGraphLabelText Then .ReDimGraphLabelText(.YearEndRecordCount + 20)
                    If .YearEndRecordCount > .UboundYearlyData Then .ReDimYearlyData(.YearEndRecordCount + 20)
                    If .YearEndRecordCount > .UboundYearEndRecords Then .ReDimYearEndRecords(.YearEndRecordCount + 20)
                    If .YearEndRecordCount = 1 Then 'Post headings
                        Dim Temp1 As String = ""
                        Dim Temp2 As String = ""
                        ' The heading for the earnings column and the heading for the payout
                        ' column depend on the account type and on whether the account is a payout
                        ' source.
                        If .TaxNormalLongTermRealizedGains Then Temp1 = "Asset Gain" Else Temp1 = "Earnings"
                        If .AccountIsSourceOfPayoutFunds Then Temp2 = "Retiree Payout" Else Temp2 = "Payout To Self"
                        .PostYearEndRecords(0, "Year" & ControlChars.Tab & _
                                       "Start" & " Balance" & ControlChars.Tab & _
                                       Temp1 & ControlChars.Tab & _
                                       "Receipts" & ControlChars.Tab & _
                                       "Tax Payments" & ControlChars.Tab & _
                                       "Transfers Out" & ControlChars.Tab & _
                                       Temp2 & ControlChars.Tab & _
                                       "End Balance")
                    End If
                    .PostYearEndRecords(.YearEndRecordCount, Format(CurrentYear, "") & ControlChars.Tab & _
                                            Format(.YearsStartingBalance, "###,###,###,##0") & ControlChars.Tab & _
                                            Format(.YearsIncome, "###,###,###,##0") & ControlChars.Tab & _
                                            Format(.YearsReceipts, "###,###,###,##0") & ControlChars.Tab & _
                                            Format(.YearsTaxPayments, "###,###,###,##0") & ControlChars.Tab & _
                                            Format(.YearsTransfers, "###,###,###,##0") & ControlChars.Tab & _
                                            Format(.YearsNetPayout, "###,###,###,##0") & ControlChars.Tab & _
                                            Format(.YearsEndingBalance, "###,###,###,##0"))
                    ' The yearly data groups inflows (income plus receipts) and outflows (taxes,
                    ' transfers and payout) as two values, next to the payout and the two
                    ' balances.
                    .PostYearlyData(.YearEndRecordCount, CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
                    .PostGraphLabelText(.YearEndRecordCount, Format(CurrentYear, ""))
                    ' There are three posting forms. Accounts spent in full each year also count
                    ' receipts among the outflows, because their ending balance is zero. Non-trust
                    ' accounts whose owner detail marks a spouse post their full figures. All
                    ' other accounts, including every irrevocable trust, post only their payout,
                    ' with zero balances and zero inflow.
                    If .TotalBalanceIsSpentYearly Then
                        PlanResults.PostResultRecord(CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts,
                                           .YearsReceipts + .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
                        If .YearsReceipts > 0D Then
                            .LogJournalEntry(CurrentYear, .YearsReceipts, "Withdrawn and spent this year")
                        End If
                        '
                    ElseIf (Not .IrrevocableTrust) AndAlso ReturnOwnerDetailObject(AcctObject, True).OwnerIsASpouse Then
                        PlanResults.PostResultRecord(CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts,
                                           .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
                    Else
                        PlanResults.PostResultRecord(CurrentYear, 0D, 0D,
                                               .YearsNetPayout, .YearsNetPayout, 0D)
                    End If
                    ' The ending balance becomes next year's starting balance. Both this and the
                    ' call after it must follow every post above, because those posts read this
                    ' year's totals.
                    .YearsStartingBalance = .YearsEndingBalance
                    InitializeYearlyVariables(AcctObject)

                Case 5 'Collect net estate values for entire plan owner and trim the record arrays
                    ' After the last code 3, YearsStartingBalance holds the final ending balance,
                    ' so this adds each trust's final value. Trusts spent in full each year are
                    ' left out.
                    If .IrrevocableTrust AndAlso Not .TotalBalanceIsSpentYearly Then OverAllIrrevocableTrustFinalValue += .YearsStartingBalance
                    ' The arrays are trimmed to exactly the record counts, which drops the 20-slot
                    ' margin left by code 3.
                    .ReDimGraphLabelText(.YearEndRecordCount)
                    .ReDimYearlyData(.YearEndRecordCount)
                    .ReDimYearEndRecords(.YearEndRecordCount)
                    .ReDimTransactionRecords(.TransactionRecordCount)

                Case 6 'Make averages taking raw data from monte carlo runs and extracting average asset ROI %
                    ' Each average is kept as a running mean: multiply the stored mean by its
                    ' count, add this account's ROI, raise the count, then divide and round to
                    ' three places. For example, a mean of 0.05 over 2 accounts plus a new ROI of
                    ' 0.08 gives (0.10 + 0.08) / 3 = 0.06. The counters and means are module-level
                    ' and are not reset here.
                    If Not .IrrevocableTrust Then
                        AssetROI = AssetROI * AssetCount
                        AssetROI += .ROIForThisAccount
                        AssetCount += 1
                        AssetROI = System.Math.Round(AssetROI / AssetCount, 3)
                    End If
                    ' The long-term and tax-free averages take only unrestricted, non-trust
                    ' accounts. An account that has the long-term gain flag and is also tax-exempt
                    ' is counted in both averages.
                    If .TaxNormalLongTermRealizedGains AndAlso .WithdrawalsForPlanPayoutAreUnrestricted AndAlso Not .IrrevocableTrust Then
                        AssetLongTermROI = AssetLongTermROI * AssetLongTermCount
                        AssetLongTermROI += .ROIForThisAccount
                        AssetLongTermCount += 1
                        AssetLongTermROI = System.Math.Round(AssetLongTermROI / AssetLongTermCount, 3)
                    End If
                    If (.TaxExemptFed OrElse .TaxExemptState) AndAlso .WithdrawalsForPlanPayoutAreUnrestricted AndAlso Not .IrrevocableTrust Then
                        AssetTaxFreeROI = AssetTaxFreeROI * AssetTaxFreeCount
                        AssetTaxFreeROI += .ROIForThisAccount
                        AssetTaxFreeCount += 1
                        AssetTaxFreeROI = System.Math.Round(AssetTaxFreeROI / AssetTaxFreeCount, 3)
                    End If

                Case 12 'Collects payins
                    ' Codes 12 and 62 both call CollectPayins and pass the code through, so the
                    ' helper receives which step is running. The amount is kept locally and is not
                    ' returned.
                    CollectedAmount = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)

                Case 15 'collects funds from annual deposit accounts
                    CollectedAmount = CollectDeposits(15, CurrentYear, AcctObject)

                Case 16 'collects interest from account
                    ' Earnings are based on the balance as it stands when this step runs, so
                    ' receipts, taxes, transfers and payouts already booked this year change the
                    ' base. For example, 100,000 at an ROI of 0.06 earns 6,000. When
                    ' AddThisYearRoi is False (the first plan year), a fraction of 0.5 gives
                    ' 3,000.
                    If Not OwnerAlive(CurrentYear, AcctObject) Then Return 0 'Person dead do nothing more
                    CurrentBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
                    If AddThisYearRoi Then
                        CollectedAmount = System.Math.Round(CurrentBalance * .ROIForThisAccount, 0)
                    Else
                        CollectedAmount = System.Math.Round(FractionalPartOfFirstYearCalculated * CurrentBalance * .ROIForThisAccount, 0)
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- First plan year only gets " & FormatPercent(FractionalPartOfFirstYearCalculated) & " fraction part of earnings")
                    End If
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Current balance = " & FormatDollars(CurrentBalance, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Current ROI rate = " & FormatPercent(.ROIForThisAccount))

                    ' For accounts taxed on long-term gains, the whole growth goes into
                    ' YearsIncome, but tax is charged only on the realized share, through its
                    ' dividend, long-term and short-term slices. The unrealized part of the growth
                    ' is not taxed.
                    If .TaxNormalLongTermRealizedGains Then
                        'Calculate realized gain based on current years value. This is not the standard tax on realized gains. Only collected in the account using the formula
                        'here.
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Long-term asset gain = " & FormatDollars(CollectedAmount, "###,###,###,##0"))
                        Dim RealizedGain As Decimal = 0D 'The realized gain is split into 4 parts
                        ' For example, growth of 6,000 with a realized percentage of 0.4 gives
                        ' 2,400 realized. Dividend 0.25 gives 600, long-term 0.5 gives 1,200 and
                        ' tax-free 0.1 gives 240. Short-term takes the remainder, 360, which also
                        ' absorbs rounding. If the three percentages add up to more than one, the
                        ' remainder is negative and the short-term block is skipped.
                        If .RealizedGainPercentage > 0 Then RealizedGain = System.Math.Round(.RealizedGainPercentage * CollectedAmount, 0)
                        If RealizedGain > 0D Then
                            ModuleTraceFile.Trace(CurrentYear, .Title & "- Realized gain = " & FormatDollars(RealizedGain, "###,###,###,##0"))
                            Dim DividendRealizedGain As Decimal = 0D
                            Dim LongTermRealizedGain As Decimal = 0D
                            Dim TaxFreeRealizedGain As Decimal = 0D
                            Dim ShortTermRealizedGain As Decimal = 0D
                            If .RealizedGainDividendPercentage > 0 Then DividendRealizedGain = System.Math.Round(.RealizedGainDividendPercentage * RealizedGain, 0)
                            If .RealizedGainLongTermPercentage > 0 Then LongTermRealizedGain = System.Math.Round(.RealizedGainLongTermPercentage * RealizedGain, 0)
                            If .RealizedGainTaxFreePercentage > 0 Then TaxFreeRealizedGain = System.Math.Round(.RealizedGainTaxFreePercentage * RealizedGain, 0)
                            ShortTermRealizedGain = RealizedGain - DividendRealizedGain - LongTermRealizedGain - TaxFreeRealizedGain
                            ' Each taxed slice adds its after-tax amount to NetRealizedGain and
                            ' its tax to TaxAmount, and journals both figures. For example, a 600
                            ' dividend taxed at 0.15 gives 90 of tax and 510 net. The tax-free
                            ' slice is added in full with no tax.
                            If DividendRealizedGain > 0D Then
                                Dim DividendTaxRate As Decimal = GetDividendTaxRate(CurrentYear, AcctObject)
                                Dim AmountOfTax As Decimal = System.Math.Round(DividendRealizedGain * DividendTaxRate, 0)
                                .NetRealizedGain += DividendRealizedGain - AmountOfTax
                                TaxAmount += AmountOfTax 'Add to total tax amount
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Dividend income = " & FormatDollars(DividendRealizedGain, "###,###,###,##0"))
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Current dividend tax rate = " & FormatPercent(DividendTaxRate))
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Net dividend = " & FormatDollars(DividendRealizedGain - AmountOfTax, "###,###,###,##0"))
                                .LogJournalEntry(CurrentYear, DividendRealizedGain, "Dividend received")
                                .LogJournalEntry(CurrentYear, AmountOfTax, "Tax payment due for dividend")
                            End If
                            If LongTermRealizedGain > 0D Then
                                Dim AmountOfTax As Decimal
                                Dim LongTermTaxRate As Decimal = GetLongTermTaxRate(CurrentYear, AcctObject, True)
                                AmountOfTax = System.Math.Round(LongTermRealizedGain * LongTermTaxRate, 0)
                                .NetRealizedGain += LongTermRealizedGain - AmountOfTax
                                TaxAmount += AmountOfTax 'Add to total tax amount
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Long-term realized gain = " & FormatDollars(LongTermRealizedGain, "###,###,###,##0"))
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Current long-term tax rate = " & FormatPercent(LongTermTaxRate))
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Net long-term realized gain = " & FormatDollars(LongTermRealizedGain - AmountOfTax, "###,###,###,##0"))
                                .LogJournalEntry(CurrentYear, LongTermRealizedGain, "Long-term realized gain")
                                .LogJournalEntry(CurrentYear, AmountOfTax, "Tax payment due for Long-term realized gain")
                            End If
                            If TaxFreeRealizedGain > 0D Then
                                .NetRealizedGain += TaxFreeRealizedGain
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Tax-free realized gain = " & FormatDollars(TaxFreeRealizedGain, "###,###,###,##0"))
                                .LogJournalEntry(CurrentYear, TaxFreeRealizedGain, "Tax-free realized gain")
                            End If
                            If ShortTermRealizedGain > 0D Then
                                Dim AmountOfTax As Decimal
                                Dim ShortTermTaxRate As Decimal = GetOrdinaryIncomeTaxRate(CurrentYear, AcctObject, False, True)
                                AmountOfTax = System.Math.Round(ShortTermRealizedGain * ShortTermTaxRate, 0)
                                .NetRealizedGain += ShortTermRealizedGain - AmountOfTax
                                TaxAmount += AmountOfTax 'Add to total tax amount
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Short-term realized gain = " & FormatDollars(ShortTermRealizedGain, "###,###,###,##0"))
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Current short-term tax rate = " & FormatPercent(ShortTermTaxRate))
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Net short-term realized gain = " & FormatDollars(ShortTermRealizedGain - AmountOfTax, "###,###,###,##0"))
                                .LogJournalEntry(CurrentYear, ShortTermRealizedGain, "Short-term realized gain")
                                .LogJournalEntry(CurrentYear, AmountOfTax, "Tax payment due for short-term realized gain")
                            End If
                            ModuleTraceFile.Trace(CurrentYear, .Title & "- Total after-tax realized gain = " & FormatDollars(.NetRealizedGain, "###,###,###,##0"))
                            'Now modify cost basis for realized gain if not selling all assets from this account in the current year.
                            Dim PayoutAmount As Decimal = CollectPayouts(70, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject)
                            Dim TransferAmount As Decimal = PayOutAllTransfers(70, CurrentYear, AcctObject)
                            If PayoutAmount <= 0 AndAlso TransferAmount <= 0 Then
                                .AdjustedCostBasis += .NetRealizedGain
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Adjusted cost basis increase = " & FormatDollars(.NetRealizedGain, "###,###,###,##0"))
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- New cost basis = " & FormatDollars(.AdjustedCostBasis, "###,###,###,##0"))
                            Else
                                .AdjustedCostBasis += 0
                            End If
                            '
                        Else 'no realized gain
                            .AdjustedCostBasis += 0D
                            TaxAmount += 0D
                        End If
                    Else 'Asset is taxed as normal earnings
                        ' The rate shown in the trace comes from GetOrdinaryIncomeTaxRate. The tax
                        ' actually charged comes from GetTaxAmountOnIncome on the full collected
                        ' amount.
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Earned income = " & FormatDollars(CollectedAmount, "###,###,###,##0"))
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Current income tax rate = " & FormatPercent(GetOrdinaryIncomeTaxRate(CurrentYear, AcctObject, False, False)))
                        TaxAmount = GetTaxAmountOnIncome(CurrentYear, CollectedAmount, AcctObject)
                    End If
                    ' Net earnings are collected less tax; for example, 6,000 less 700 is 5,300.
                    ' The yearly totals use +=, and each running-total trace line prints only when
                    ' an earlier call this year has already added to that total.
                    NetEarnings = CollectedAmount - TaxAmount
                    .YearsIncome += CollectedAmount
                    .YearsTaxPayments += TaxAmount
                    .YearsNetEarnings += NetEarnings
                    If .TaxNormalLongTermRealizedGains Then
                        If .YearsIncome > CollectedAmount Then ModuleTraceFile.Trace(CurrentYear, .Title & "- Before-tax growth running total = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Tax amount = " & FormatDollars(TaxAmount, "###,###,###,##0"))
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Net growth = " & FormatDollars(NetEarnings, "###,###,###,##0"))
                        If .YearsNetEarnings > NetEarnings Then ModuleTraceFile.Trace(CurrentYear, .Title & "- Net growth running total = " & FormatDollars(.YearsNetEarnings, "###,###,###,##0"))
                    Else
                        If .YearsIncome > CollectedAmount Then ModuleTraceFile.Trace(CurrentYear, .Title & "- Earnings running total = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Tax amount = " & FormatDollars(TaxAmount, "###,###,###,##0"))
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Net earnings = " & FormatDollars(NetEarnings, "###,###,###,##0"))
                        If .YearsNetEarnings > NetEarnings Then ModuleTraceFile.Trace(CurrentYear, .Title & "- Net earnings running total = " & FormatDollars(.YearsNetEarnings, "###,###,###,##0"))
                    End If
                    If .YearsTaxPayments > TaxAmount Then ModuleTraceFile.Trace(CurrentYear, .Title & "- Taxes running total = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- New balance = " & FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout, "###,###,###,##0"))

                Case 21 'pays out balance to person collection of listed beneficiaries
                    ' The payout runs only once the owner is not alive, and only in the year right
                    ' after OwnerDeathYear. The amount paid is this year's starting balance, which
                    ' code 26 raises when transfers arrive later. Setting the dormant year makes
                    ' the check at the top skip this account in every later year.
                    If OwnerAlive(CurrentYear, AcctObject) Then Return 0 'Person alive do nothing more
                    If .OwnerDeathYear + 1 <> CurrentYear Then Return 0 'Dead in prior year so run this step
                    .CurrentBeneficialOwner = .Owner
                    .TotalBeneficiaryAmount = .YearsStartingBalance
                    PayOutAllBeneficiaries(TransCode, CurrentYear, AcctObject)
                    .AccountIsDormantInYear = CInt(CurrentYear)

                Case 22, 24 'Pay out all transfers in the current year if there are any
                    ' Codes 22 and 24 are handled alike. Both set CurrentBeneficialOwner to Owner
                    ' before PayOutAllTransfers, which receives the code.
                    .CurrentBeneficialOwner = .Owner
                    PayOutAllTransfers(TransCode, CurrentYear, AcctObject)

                Case 26 'Receive transfers into this asset account from others
                    ' Only positive transfers are booked. TotalBeneficiaryAmount is raised only
                    ' when it is already positive, which is after code 21 has set it, so money
                    ' arriving after a beneficiary payout adds to the beneficiaries' total.
                    ' Long-term gain accounts add the full transfer to AdjustedCostBasis, and
                    ' trusts add it to the plan-wide trust basis.
                    If TransferInAmount > 0D Then
                        .YearsReceipts += TransferInAmount
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Received transfer = " & FormatDollars(TransferInAmount, "###,###,###,##0"))
                        If .YearsReceipts > TransferInAmount Then ModuleTraceFile.Trace(CurrentYear, .Title & "- Receipts running total = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
                        If .TotalBeneficiaryAmount > 0 Then .TotalBeneficiaryAmount += TransferInAmount 'NOTE added to hold the transfer amount into the account so beneficiary gets correct payout
                        If .TaxNormalLongTermRealizedGains Then 'Add to asset accounts adjusted cost basis
                            .AdjustedCostBasis += TransferInAmount
                            ModuleTraceFile.Trace(CurrentYear, .Title & "- Adjusted cost basis increase = " & FormatDollars(TransferInAmount, "###,###,###,##0"))
                            ModuleTraceFile.Trace(CurrentYear, .Title & "- New cost basis = " & FormatDollars(.AdjustedCostBasis, "###,###,###,##0"))
                        End If
                        If .IrrevocableTrust Then OverAllIrrevocableTrustBasis += TransferInAmount
                    End If

                Case 43 'Collect payouts
                    .CurrentBeneficialOwner = .Owner
                    CollectedAmount = CollectPayouts(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject)

                Case 51 'collects funds taxed as ordinary income for a shortfall
                    ' Each shortfall code accepts only its own tax class: 51 takes ordinary
                    ' taxable accounts, 52 takes accounts exempt at the federal or state level,
                    ' and 55 takes long-term gain accounts. All three skip irrevocable trusts and
                    ' accounts with restricted withdrawals. An account that is exempt and also
                    ' taxed on long-term gains is excluded from 51 but passes both 52 and 55.
                    If .TaxNormalLongTermRealizedGains OrElse .TaxExemptFed OrElse .TaxExemptState OrElse Not .WithdrawalsForPlanPayoutAreUnrestricted OrElse .IrrevocableTrust Then Exit Function
                    .CurrentBeneficialOwner = .Owner
                    CollectedAmount = CollectPayOutForShortfall(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)
                    ' When SwitchToReturnWithAmount is False, the helper's result is dropped and
                    ' the function returns zero.
                    If Not SwitchToReturnWithAmount Then Exit Function
                    AssetAcctCalc = CollectedAmount
                    Exit Function

                Case 52 'collects tax free income for a shortfall in a seperate run
                    If (Not .TaxExemptFed AndAlso Not .TaxExemptState) OrElse Not .WithdrawalsForPlanPayoutAreUnrestricted OrElse .IrrevocableTrust Then Exit Function
                    .CurrentBeneficialOwner = .Owner
                    CollectedAmount = CollectPayOutForShortfall(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)
                    If Not SwitchToReturnWithAmount Then Exit Function
                    AssetAcctCalc = CollectedAmount
                    Exit Function

                Case 55 'collects long term realized gains for a shortfall
                    If Not .TaxNormalLongTermRealizedGains OrElse Not .WithdrawalsForPlanPayoutAreUnrestricted OrElse .IrrevocableTrust Then Exit Function
                    .CurrentBeneficialOwner = .Owner
                    CollectedAmount = CollectPayOutForShortfall(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)
                    If Not SwitchToReturnWithAmount Then Exit Function
                    AssetAcctCalc = CollectedAmount
                    Exit Function

                Case 60 'Pays towards an IRA distribution tax
                    If Not OwnerAlive(CurrentYear, AcctObject) Then Return 0 'Person dead do nothing more
                    CurrentBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
                    ' The amount is the remaining gap to the target, capped by the account
                    ' balance. For example, with a target of 5,000, a payout balance of 3,000 and
                    ' an account balance of 1,500, 1,500 is collected and CurrentPayOutBalance
                    ' becomes 4,500 for the next account. A gap of zero or less leaves at once.
                    ' The amount is booked as a tax payment, so code 3 takes it off the ending
                    ' balance.
                    CollectedAmount = CurrentPayOutTarget - CurrentPayOutBalance
                    If CurrentBalance < CollectedAmount Then CollectedAmount = CurrentBalance
                    If CollectedAmount <= 0D Then Exit Function
                    CurrentPayOutBalance += CollectedAmount
                    .YearsTaxPayments += CollectedAmount
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Pays " & FormatDollars(CollectedAmount, "###,###,###,##0") & " towards IRA distribution tax")
                    .LogJournalEntry(CurrentYear, CollectedAmount, "Withdrawal towards an IRA distribution tax")

                Case 62 'Collects payins
                    CollectedAmount = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)

                Case 65 'Pays towards the tax on an excess gift amount
                    If Not OwnerAlive(CurrentYear, AcctObject) Then Return 0 'Person dead do nothing more
                    CurrentBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
                    ' This works the same way as code 60: the gap to the target is capped by the
                    ' balance, added to the shared payout balance, and booked as a tax payment.
                    ' Only the trace and journal text differ.
                    CollectedAmount = CurrentPayOutTarget - CurrentPayOutBalance
                    If CurrentBalance < CollectedAmount Then CollectedAmount = CurrentBalance
                    If CollectedAmount <= 0D Then Exit Function
                    CurrentPayOutBalance += CollectedAmount
                    .YearsTaxPayments += CollectedAmount
                    ModuleTraceFile.Trace(CurrentYear, "This shortfall account: " & .Title & " - Pays " & FormatDollars(CollectedAmount, "###,###,###,##0") & " towards excess gift amount tax")
                    .LogJournalEntry(CurrentYear, CollectedAmount, "Withdrawal for excess gift amount tax collection")

            End Select
        End With
    End Function

End Module
