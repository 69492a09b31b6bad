' Runs one yearly step of an IRA or 401k simulation for a single account, chosen by TransCode, and
' updates the account's running totals in place. Per the comment inside the function, a caller
' runs it several times a year with different codes. Code 1 resets the account and code 2 sets the
' year's rate and death status. Codes 12 to 62 post payins, deposits, earnings, taxes, transfers
' and payouts into the Years* totals. Code 3 closes the year into chart arrays and carries the
' ending balance forward, and code 5 trims those arrays. The function's result is set only by the
' Return in cases 44 to 47 when SwitchToReturnWithAmount is True; every other path returns the
' Decimal default 0.
Partial Module ModuleCalculation2

    Private al As Decimal
    Private an As Decimal

    Friend Function IraAcctCalc(ByRef AcctObject As PlanItem,
                                TransCode As Integer,
                                CurrentYear As Integer,
                                ByRef CurrentPayOutBalance As Decimal,
                                ByRef CurrentPayOutTarget As Decimal,
                                TransferInAmount As Decimal,
                                Optional SwitchToReturnWithAmount As Boolean = False _
                               ) As Decimal

        'C---WARNING - This function setup to run muliple times - once to collect payouts as
        'C             request, once to handle taxes and transfers and once to accumulate
        'C             items owed inside the plan to the retirees payout account.

        Dim CalculatedAmount_A As Decimal
        Dim ThisYearBalance As Decimal


        With AcctObject

            ' Once an account has gone dormant, every code except 1 (reinitialize) and 5 (trim
            ' arrays) exits at once in each later year. Dormancy is set in case 21 to the transfer
            ' year, so that year itself still runs in full. Case 1 clears it back to Nothing (0),
            ' which also fails the > 0 test.
            If (.AccountIsDormantInYear > 0) AndAlso (.AccountIsDormantInYear < CurrentYear) AndAlso
             (TransCode <> 1) AndAlso (TransCode <> 5) Then
                Exit Function
            End If

            If CurrentYear = 2040 Then
                CurrentYear = CurrentYear
            End If

            ' The code of the step now running is stored on the account before dispatch, so the
            ' account object carries it into the routines called below.
            .TransactionCode = TransCode

            Select Case TransCode

                ' Must run before any other code for this account. It clears every flag, error and
                ' death field, resets the cost basis and starting balance, and shrinks the chart
                ' and record arrays to size 0.
                Case 1 'initialize this year with beginning balance and flags

                    ModuleParameterChange.MergeParamChangeDictionaries(AcctObject) 'in case an IRA is part of a retirement account

                    .OwnerDetailsObject = Nothing
                    .PayoutOptionError = False
                    .PayoutStartYear = Nothing
                    .PayoutDivisor = Nothing
                    .MayWithdraw = Nothing
                    .MustWithdraw = Nothing
                    .MustWithdrawAll = Nothing
                    .ElectivePayoutDivisor = Nothing
                    .OwnerYearsLeft = Nothing
                    .AccountIsDormantInYear = Nothing
                    .OwnerDied = Nothing
                    .OwnerDeathYear = Nothing
                    .JointOwnerDied = Nothing
                    .JointOwnerDeathYear = Nothing

                    .DeathNoticeRecieved = False
                    .MissingBeneficiary = False
                    .MultipleBeneficiary = Nothing
                    .NotPersonContingentBeneficiary = False

                    .TransferError = Nothing
                    .BeneficiaryError = Nothing

                    .PayinError = Nothing
                    .PayoutError = Nothing
                    .TaxRateError = Nothing
                    .ContributionError = Nothing
                    .WithdrawalError = Nothing
                    .ReceiveTransferError = Nothing
                    .SendTransferError = Nothing
                    .DepositError = Nothing

                    .AdjustedCostBasis = .CostBasis

                    ' A negative configured starting value is clamped to 0. Every later balance
                    ' formula starts from YearsStartingBalance, so a negative start would flow
                    ' into earnings and payouts.
                    .YearsStartingBalance = .StartingValue
                    If .YearsStartingBalance < 0 Then
                        .YearsStartingBalance = 0
                    End If

                    ' The arrays are reset to a single slot and the counts to Nothing (0). Case 3
                    ' then grows them 20 slots at a time, and case 5 trims them back to the
                    ' counts.
                    .ReDimGraphLabelText(0)
                    .ReDimYearlyData(0)
                    .ReDimYearEndRecords(0)
                    .YearEndRecordCount = Nothing
                    .ReDimTransactionRecords(0)
                    .TransactionRecordCount = Nothing

                    .ClearErrorLog()

                    ' Runs after the death fields above are cleared, so the life-expectancy test
                    ' sees a fresh account state.
                    TestLifeExpectancyOptions(CurrentYear, AcctObject)

                Case 2 'get new earnings rate

                    'get new parameters for this year and then reset various control flags
                    .ParamData = ModuleParameterChange.GetThisYearsParamData(CurrentYear, AcctObject)

                    ' Tax rate and ROI both come from this year's parameter set fetched on the
                    ' line above, so parameter changes take effect in the year they are dated for.
                    .TaxRateForThisAccount = ModuleSubRoutines.GetPlanTaxRate(.ParamData)

                    ' The rate is chosen in order: the base EarningsRate, then the Monte Carlo,
                    ' market-sim and decision-rules overrides. If more than one run flag is set,
                    ' the last one that applies wins.
                    .ROIForThisAccount = .ParamData.EarningsRate
                    If RunningMonteCarlo Then
                        .ROIForThisAccount = GetRandomizedRate(CurrentYear, AcctObject.Title, .ROIForThisAccount, False)
                    End If

                    If RunningMarketSim Then
                        .ROIForThisAccount = GetMarketSimulationROI(CurrentYear, AcctObject)
                    End If

                    If RunningDecisionRules Then
                        .ROIForThisAccount = GetDecisionRulesROI(CurrentYear, AcctObject)
                    End If


                    al = 0

                    ' Yearly accumulators are reset after the rate is set and before any payin,
                    ' earnings or payout code runs this year.
                    InitializeYearlyVariables(AcctObject)

                    .YearsElectiveMoneyAmount = 0

                    ' Death is tested only while the owner is still alive, so OwnerDeathYear keeps
                    ' the first year a death was found. Case 3 and case 21 key off that year.
                    If .OwnerDied = False Then
                        .OwnerDied = TestForPersonDeath(.Owner, CurrentYear, AcctObject, False)
                        If .OwnerDied = True Then
                            .OwnerDeathYear = CurrentYear
                        End If
                    End If

                    ' Called after the death test, so the owner-death fields are already current
                    ' for this year when the withdrawal divisor is determined.
                    DetermineDivisorForIraWithdrawals(CurrentYear, AcctObject)

                Case 3 'calculate years ending balance and post final values

                    ' The death is logged at year end in the same year it was detected in case 2.
                    If .OwnerDeathYear = CurrentYear Then
                        LogOwnerDeath(CurrentYear, AcctObject, "")
                    End If

                    ' Ending balance = start + earnings + receipts - taxes - transfers - net
                    ' payout, clamped at 0. For example, 100000 + 6000 + 0 - 1000 - 0 - 5000 gives
                    ' 100000.
                    .YearsEndingBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts _
                                          - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

                    If .YearsEndingBalance < 0 _
                     Then .YearsEndingBalance = 0


                    Trace(CurrentYear, .Title + "- YEAR END NUMBERS")
                    Trace(CurrentYear, .Title + "- Years Starting Balance = " _
                          + FormatDollars(.YearsStartingBalance, "###,###,###,##0"))
                    Trace(CurrentYear, .Title + "- Years Earnings = " _
                          + FormatDollars(.YearsIncome, "###,###,###,##0"))
                    Trace(CurrentYear, .Title + "- Years Receipts = " _
                          + FormatDollars(.YearsReceipts, "###,###,###,##0"))
                    Trace(CurrentYear, .Title + "- Years Tax Payments = " _
                          + FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
                    Trace(CurrentYear, .Title + "- Years Transfers = " _
                          + FormatDollars(.YearsTransfers, "###,###,###,##0"))
                    Trace(CurrentYear, .Title + "- Years Retiree Payout = " _
                          + FormatDollars(.YearsNetPayout, "###,###,###,##0"))
                    Trace(CurrentYear, .Title + "- Years Ending Balance = " _
                          + FormatDollars(.YearsEndingBalance, "###,###,###,##0"))


                    'make sure we have (in the array) room for start balance, earnings, taxes,
                    'transfers, retiree payout amounts
                    .YearEndRecordCount = .YearEndRecordCount + 1

                    'post data to arrays for charting
                    If .YearEndRecordCount > .UboundGraphLabelText() _
                     Then .ReDimGraphLabelText(.YearEndRecordCount + 20)

                    ' Each array is grown only when the new record index passes its upper bound,
                    ' with 20 spare slots so reallocation happens about once every 20 years. Each
                    ' array is checked on its own, so any one of them may be grown without the
                    ' others.
                    If .YearEndRecordCount > .UboundYearlyData() _
                     Then .ReDimYearlyData(.YearEndRecordCount + 20)

                    If .YearEndRecordCount > .UboundYearEndRecords _
                     Then .ReDimYearEndRecords(.YearEndRecordCount + 20)

                    Dim Earnings As String

                    ' Index 0 holds a tab-separated header row, written only with the first
                    ' record. Year rows start at index 1, which is why the count is incremented
                    ' before posting.
                    If .YearEndRecordCount = 1 Then
                        If .AccountIsSourceOfPayoutFunds Then
                            Earnings = "Retiree Payout"
                        Else
                            Earnings = "Payout To Self"
                        End If
                        .PostYearEndRecords(0,
                                            "Year" + vbTab + "Start Balance" + vbTab + "Earnings" + vbTab + "Receipts" + vbTab _
                                            + "Tax Payments" + vbTab + "Transfers Out" + vbTab + Earnings + vbTab + "End Balance")
                    End If

                    ' CShort limits record indexes to 32767; a larger count would throw an
                    ' OverflowException on conversion.
                    .PostYearEndRecords(CShort(.YearEndRecordCount),
                                        Format(CurrentYear) + vbTab _
                                        + Format(.YearsStartingBalance, "###,###,###,##0") + vbTab _
                                        + Format(.YearsIncome, "###,###,###,##0") + vbTab _
                                        + Format(.YearsReceipts, "###,###,###,##0") + vbTab _
                                        + Format(.YearsTaxPayments, "###,###,###,##0") + vbTab _
                                        + Format(.YearsTransfers, "###,###,###,##0") + vbTab _
                                        + Format(.YearsNetPayout, "###,###,###,##0") + vbTab _
                                        + Format(.YearsEndingBalance, "###,###,###,##0"))

                    ' The chart data groups the year into inflows (earnings + receipts) and
                    ' outflows (taxes + transfers + payout). Net payout is also passed on its own.
                    .PostYearlyData(CShort(.YearEndRecordCount),
                                    CurrentYear,
                                    .YearsStartingBalance,
                                    .YearsIncome + .YearsReceipts,
                                    .YearsTaxPayments + .YearsTransfers + .YearsNetPayout,
                                    .YearsNetPayout,
                                    .YearsEndingBalance
                                    )

                    .PostGraphLabelText(.YearEndRecordCount, Format(CurrentYear))

                    'add account data to the pool for growth percentage calcs
                    ObjectRoutines.PlanResults.PostResultRecord(CurrentYear,
                                     .YearsStartingBalance,
                                     .YearsIncome + .YearsReceipts,
                                     .YearsTaxPayments + .YearsTransfers + .YearsNetPayout,
                                     .YearsNetPayout,
                                     .YearsEndingBalance)


                    'now setup for next year
                    .YearsStartingBalance = .YearsEndingBalance
                    ' The ending balance becomes next year's start before the accumulators are
                    ' cleared, so the totals posted above are not lost.
                    InitializeYearlyVariables(AcctObject)

                Case 4

                Case 5
                    ' Trims each array to exactly the records written. Slot 0 (the header) plus
                    ' indexes 1 to count are kept and the unused spare slots are dropped.
                    .ReDimGraphLabelText(.YearEndRecordCount)
                    .ReDimYearlyData(.YearEndRecordCount)
                    .ReDimYearEndRecords(.YearEndRecordCount)
                    .ReDimTransactionRecords(.TransactionRecordCount)

                Case 6 'determine percent of benefit funds coming from this account
                    'we need to total up the returns from a group of IRAs being used to pay
                    'for a given IRA benefit

                    'we have alot of code that runs thru here - affects both IRAs and 401ks

                    If .RothIRA _
                     OrElse .Roth401kPlan Then 'this code then applies to both Roth IRAs and Roth 401ks
                        ' Keeps a running mean of ROI across the Roth accounts seen: the old mean
                        ' times the count, plus this ROI, divided by the new count. For example, a
                        ' mean of 0.05 over 2 accounts plus 0.08 gives 0.18 / 3 = 0.06. The result
                        ' is rounded to 3 places on each step, so rounding errors can build up
                        ' across many accounts.
                        IraRothROI = IraRothROI * IraRothCount
                        IraRothROI = IraRothROI + .ROIForThisAccount
                        IraRothCount = IraRothCount + 1
                        IraRothROI = Math.Round(IraRothROI / IraRothCount, 3)
                    Else 'this code then applies to both Traditional IRAs and 401ks
                        ' Same running mean for traditional IRAs and 401ks, kept in separate
                        ' shared totals so the two groups never mix.
                        IraNormalROI = IraNormalROI * IraNormalCount
                        IraNormalROI = IraNormalROI + .ROIForThisAccount
                        IraNormalCount = IraNormalCount + 1
                        IraNormalROI = Math.Round(IraNormalROI / IraNormalCount, 3)
                    End If

                Case 7 'collect spousal payin's
                    'code removed

                Case 8 'collect spousal payout's
                    'code removed

                Case 9 'transfer all spousal funds if this plan owner dies this year
                    'handled in account 7

                Case 10
                    'code removed

                Case 11
                    'code removed

                Case 12 'collect payin's as requested

                    ' The payout balance and target are passed by reference, so CollectPayins can
                    ' update the caller's running totals.
                    CalculatedAmount_A = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)


                Case 13
                'code removed

                Case 14
                    'code removed

                Case 15 'collect deposits

                    CalculatedAmount_A = CollectDeposits(TransCode, CurrentYear, AcctObject)

                Case 16 'calculate earnings

                    ' No earnings are credited once the owner is no longer alive; the Exit leaves
                    ' the result at 0.
                    If OwnerAlive(CurrentYear, AcctObject) = False _
                     Then Exit Function

                    'account earnings
                    ThisYearBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts _
                                      - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

                    ' In a full year, earnings are the running balance times ROI, rounded to whole
                    ' dollars (Decimal Math.Round rounds halves to even). For example, 200000 *
                    ' 0.05 gives 10000. In the first plan year only the given fraction is earned,
                    ' so a fraction of 0.5 gives 5000.
                    If AddThisYearRoi = True Then
                        CalculatedAmount_A = Math.Round(ThisYearBalance * .ROIForThisAccount, 0)
                    Else
                        CalculatedAmount_A = Math.Round(
                            FractionalPartOfFirstYearCalculated * ThisYearBalance * .ROIForThisAccount, 0)
                        Trace(CurrentYear, .Title + _
                              "- First plan year only gets " + ModuleSubRoutines.FormatPercent(FractionalPartOfFirstYearCalculated) +
                              " fraction part of earnings"
                             )
                    End If
                    ' Added to any earnings already posted this year, which is why the
                    ' running-total trace appears only when the sum exceeds this amount.
                    .YearsIncome = .YearsIncome + CalculatedAmount_A

                    Trace(CurrentYear, .Title + "- Current balance = " + FormatDollars(ThisYearBalance, "###,###,###,##0"))
                    Trace(CurrentYear, .Title + "- Current ROI rate = " + ModuleSubRoutines.FormatPercent(.ROIForThisAccount))
                    Trace(CurrentYear, .Title + "- Earned income = " + FormatDollars(CalculatedAmount_A, "###,###,###,##0"))
                    If .YearsIncome > CalculatedAmount_A Then _
                        Trace(CurrentYear, .Title + "- Earnings running total = " + FormatDollars(.YearsIncome, "###,###,###,##0"))
                    Trace(CurrentYear, .Title + "- New balance = " _
                          + FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts _
                                          - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout, "###,###,###,##0"))


                Case 17 'collect RMD payments (a tax)
                    'handled by code in account 5

                Case 60 'collect spousal taxes

                    ' Only a Roth IRA whose owner is alive pays toward the distribution tax here;
                    ' every other account exits with nothing paid.
                    If OwnerAlive(CurrentYear, AcctObject) = False _
                         OrElse .RothIRA = False Then 'NO roth ira tax computation for roth provided
                        Exit Function
                    End If

                    ThisYearBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts _
                                      - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

                    ' Pays the smaller of the remaining shortfall (target minus amount collected
                    ' so far) and this account's running balance. For example, a target of 8000
                    ' with 3000 already collected and a balance of 2000 pays 2000, and the
                    ' collected total becomes 5000. The ByRef total lets the next account in the
                    ' group see the smaller shortfall.
                    CalculatedAmount_A = CurrentPayOutTarget - CurrentPayOutBalance
                    If ThisYearBalance < CalculatedAmount_A _
                     Then CalculatedAmount_A = ThisYearBalance
                    ' Stops when the target is already met or the account is empty, so no zero or
                    ' negative tax payment is posted.
                    If CalculatedAmount_A <= 0 Then Exit Function

                    CurrentPayOutBalance = CurrentPayOutBalance + CalculatedAmount_A

                    .YearsTaxPayments = .YearsTaxPayments + CalculatedAmount_A
                    Trace(CurrentYear, .Title + "- Pays " + FormatDollars(CalculatedAmount_A, "###,###,###,##0") + " towards IRA distribution tax")
                    .LogJournalEntry(CurrentYear, CalculatedAmount_A, "Withdrawal towards an IRA distribution tax")


                Case 23 'Roth IRA optimization transfer

                    'This code removed

                Case 25

                Case 21 'spousal death transfer

                    ' Runs only in the year after the owner's death year. The amount paid out is
                    ' the starting balance of that year, which is the death year's ending balance
                    ' as carried forward by case 3.
                    If OwnerAlive(CurrentYear, AcctObject) = True _
                     OrElse (.OwnerDeathYear + 1 <> CurrentYear) Then Exit Function

                    'the plan owner died - transfer all remaining retirement funds
                    .CurrentBeneficialOwner = .Owner
                    .TotalBeneficiaryAmount = .YearsStartingBalance
                    PayOutAllBeneficiaries(TransCode, CurrentYear, AcctObject)

                    ' Marks the account dormant in the transfer year. The guard at the top then
                    ' skips every code but 1 and 5 from the next year on.
                    .AccountIsDormantInYear = CurrentYear


                Case 22, 24 'transfer funds

                    ' The owner is set as the current beneficial owner before funds move, as in
                    ' the payout cases below.
                    .CurrentBeneficialOwner = .Owner
                    PayOutAllTransfers(TransCode, CurrentYear, AcctObject)

                Case 43 'collect payout's as requested
                    .CurrentBeneficialOwner = .Owner
                    CalculatedAmount_A = CollectPayouts(TransCode, CurrentYear,
                                                        CurrentPayOutBalance, CurrentPayOutTarget, AcctObject)


                Case 44 'collect payout's to cover an interal obligation
                    'stays inside the plan - AcctObject is retirements payout account
                    .CurrentBeneficialOwner = .Owner
                    ' With SwitchToReturnWithAmount set, the computed amount is returned to the
                    ' caller directly. Without it, the function falls through and returns 0.
                    CalculatedAmount_A = CollectPayOutFromIRA(TransCode, CurrentYear, CurrentPayOutBalance,
                                                              CurrentPayOutTarget, AcctObject,
                                                              SwitchToReturnWithAmount)
                    If SwitchToReturnWithAmount _
                     Then Return CalculatedAmount_A


                Case 45 'collect payout's as required

                    'leaves the plan - AcctObject is retirements payout account
                    .CurrentBeneficialOwner = .Owner
                    ' Same call as case 44. The returned amount reaches the caller only when
                    ' SwitchToReturnWithAmount is set.
                    CalculatedAmount_A = CollectPayOutFromIRA(TransCode, CurrentYear,
                                                              CurrentPayOutBalance, CurrentPayOutTarget,
                                                              AcctObject, SwitchToReturnWithAmount)
                    If SwitchToReturnWithAmount _
                     Then Return CalculatedAmount_A

                Case 46 'collect payout's as required

                    .CurrentBeneficialOwner = .Owner
                    ' Same call and return rule as cases 44 and 45.
                    CalculatedAmount_A = CollectPayOutFromIRA(TransCode, CurrentYear,
                                                              CurrentPayOutBalance, CurrentPayOutTarget,
                                                              AcctObject, SwitchToReturnWithAmount)
                    If SwitchToReturnWithAmount _
                     Then Return CalculatedAmount_A

                Case 47 'collect payout's as required

                    .CurrentBeneficialOwner = .Owner
                    ' Same call and return rule as cases 44 to 46.
                    CalculatedAmount_A = CollectPayOutFromIRA(TransCode, CurrentYear,
                                                              CurrentPayOutBalance, CurrentPayOutTarget,
                                                              AcctObject, SwitchToReturnWithAmount)
                    If SwitchToReturnWithAmount _
                      Then Return CalculatedAmount_A


                Case 51 'spousal payin's (spousal payin's include spousal transfers)
                    'code removed

                Case 62 'spousal payout's

                    ' Uses the same CollectPayins routine as case 12, with the payout balance and
                    ' target passed by reference.
                    CalculatedAmount_A = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance,
                                                       CurrentPayOutTarget)


                Case 26 'has received a transfer during the current period

                    ' Only a positive transfer amount is posted to receipts; a zero or negative
                    ' amount leaves the account unchanged. Several transfers in one year add up in
                    ' YearsReceipts.
                    If TransferInAmount > 0 Then
                        .YearsReceipts = .YearsReceipts + TransferInAmount
                        Trace(CurrentYear, .Title + "- Received transfer = " + FormatDollars(TransferInAmount, "###,###,###,##0"))
                        If .YearsReceipts > TransferInAmount _
                            Then Trace(CurrentYear, .Title + "- Receipts running total = " + FormatDollars(.YearsReceipts, "###,###,###,##0"))
                    End If

            End Select

        End With

    End Function

End Module
