' Simulates one annuity account through a yearly plan calculation. A driver calls the single
' function here many times, each call carrying a transaction code that names one step of the year.
' Code 1 resets the account for a run and code 5 trims its record arrays at the end. Within a
' year, code 2 loads rates and tests for the owner's death, codes 16 and 26 add earnings and
' incoming transfers to running yearly totals, code 42 pays the annuity and its tax, and code 3
' closes the year by posting records and rolling the ending balance forward. Because code 16 reads
' the ROI set by code 2 and code 3 reads the totals the other codes build up, the year's work has
' to fall between code 2 and code 3, with state kept on the PlanItem passed by reference and in
' module-level values such as CalculationCancelled, AnnuityROI and AnnuityCount.
Option Strict Off
Option Explicit On

Partial Module ModuleCalculation2
    '----------------------------------------------------------------------------------------------------------------------
    Private Function AnnuityAcctCalc(ByRef AcctObject As PlanItem, _
                                 ByVal TransCode As Integer, _
                                 ByVal CurrentYear As Integer, _
                                 ByRef CurrentPayOutBalance As Decimal, _
                                 ByRef CurrentPayOutTarget As Decimal, _
                                 ByVal TransferInAmount As Decimal, _
                                 Optional ByVal SwitchToReturnWithAmount As Boolean = False _
                                 ) _
                                 As Decimal
        'Process annuity accounts
        Dim Person As PlanItem
        Dim AnnualPayment As Decimal
        Dim TaxAmount As Decimal
        Dim NetPayout As Decimal
        Dim ContingentBeneficiary As PlanItem
        ' Whole-year lifetime from BestGuessLifeExpectancy, used only for the variable annuity
        ' payment factor in code 42.
        Dim AssumedLifetime As Integer
        Dim Ages As Integer
        Dim AgeIndex As Integer
        ' Years from the owner's age now to the person's own LifeExpectancy, never below 2; it
        ' sizes the expected total payments behind each exclusion ratio.
        Dim ExpectedLifetime As Integer
        ' Set when a contingent beneficiary's age must be assumed, which switches the
        ' beneficiary's lifetime to the table value instead of a person's own life expectancy.
        Dim UseDefault As Boolean
        Dim ContingentBeneficiaryAssumedLifetime As Integer
        Dim ContingentBeneficiaryAssumedAge As Integer
        Dim ContingentBeneficiaryExpectedLifetime As Integer
        ' Stays empty unless the owner lookup fails in the first distribution year; any text here
        ' is reported once as a user error.
        Dim ErrorMessage As String = ""
        Dim InterestRate As Decimal
        Dim SingleLifeAnnuity As Decimal
        Dim SingleLifeFactor As Decimal
        Dim Balance As Decimal
        Dim ExpectedReturn As Decimal
        Dim Amount As Decimal
        ' Passed to WrongOwnerMsg and WrongBeneficiaryMsg: False when the payee was tested as an
        ' asset (term-certain policies), True when tested as a person.
        Dim PayToPerson As Boolean

        With AcctObject
            ' A dormant account is skipped from the year after it went dormant, except for reset
            ' (1) and final trimming (5). Example: dormant in 2031, so calls in 2031 still run but
            ' calls in 2032 and later do nothing.
            If .AccountIsDormantInYear <= 0 OrElse .AccountIsDormantInYear >= CurrentYear OrElse TransCode = 1 OrElse TransCode = 5 Then
                .TransactionCode = TransCode

                Select Case TransCode
                Case 1 'Setup variables for first year
                    MergeParamChangeDictionaries(AcctObject)
                    With AcctObject
                        ' Every run starts again from the initial owners and clears all death,
                        ' dormancy and error flags, so a second run on the same object starts from
                        ' the same state as the first.
                        .OwnerDetailsObject = Nothing
                        .Owner = .InitialOwner
                        .JointOwner = .InitialJointOwner
                        .AccountIsDormantInYear = 0 'Zero means no years dormant
                        .OwnerDied = False
                        .OwnerDeathYear = 0
                        .JointOwnerDied = False
                        .JointOwnerDeathYear = 0
                        .DeathNoticeRecieved = False
                        .MissingBeneficiary = False
                        .MultipleBeneficiary = False
                        .NotPersonContingentBeneficiary = False
                        .OwnerError = False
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

                        ' Negative starting values are clamped to zero; a starting contribution of
                        ' -500 is treated as 0.
                        .CumulativeContributionValue = .StartingContributionValue
                        If .CumulativeContributionValue < 0 Then
                            .CumulativeContributionValue = 0
                        End If

                        .YearsStartingBalance = .StartingValue
                        If .YearsStartingBalance < 0 Then
                            .YearsStartingBalance = 0
                        End If

                        ' Arrays shrink to one slot and counts go to zero; code 3 grows them as
                        ' years are posted and code 5 trims them to the final count.
                        .ReDimGraphLabelText(0)
                        .ReDimYearlyData(0)
                        .ReDimYearEndRecords(0)
                        .YearEndRecordCount = 0
                        .ReDimTransactionRecords(0)
                        .TransactionRecordCount = 0

                        .ClearErrorLog()
                    End With
                    ' Checked after the reset; a failure cancels the whole calculation through the
                    ' module-level flag, and the function then returns 0, the Decimal default.
                    If ThirdPartyOwnerError(AcctObject) Then
                        CalculationCancelled = True
                        Exit Function
                    End If

                Case 2 'Setup variables for current year
                    'Get base params for this year and copy to object variables
                    .ParamData = GetThisYearsParamData(CurrentYear, AcctObject)
                    ' Tax rate and ROI come from this year's parameter data; the ROI may then be
                    ' replaced by one of the simulation modes below.
                    .TaxRateForThisAccount = GetPlanTaxRate(.ParamData)
                    .ROIForThisAccount = .ParamData.EarningsRate

                    ' The three overrides run in this order, so when more than one mode flag is
                    ' set the last one applied, decision rules, is the rate that is kept.
                    If RunningMonteCarlo Then
                        .ROIForThisAccount = GetRandomizedRate(CurrentYear, AcctObject.Title, .ROIForThisAccount, False)
                    End If
                    If RunningMarketSim Then
                        .ROIForThisAccount = GetMarketSimulationROI(CurrentYear, AcctObject)
                    End If
                    If RunningDecisionRules Then
                        .ROIForThisAccount = GetDecisionRulesROI(CurrentYear, AcctObject)
                    End If

                    'All annuities pay out deposits to owner every year if this routine is called by
                    'Don't allow for mistakes by the user
                    'Payouts to retirees always come from funds in the retirement plan of type RetireePayout
                    AnnualPayment = 0

                    InitializeYearlyVariables(AcctObject)

                    ' Death is tested only until it is first found; OwnerDeathYear then holds that
                    ' year, and codes 3, 20 and 42 compare the current year against it.
                    If Not .OwnerDied Then
                        .OwnerDied = TestForPersonDeath(.Owner, CurrentYear, AcctObject, False)
                        If .OwnerDied Then
                            .OwnerDeathYear = CurrentYear
                        End If
                    End If

                Case 3 'Calculate starting stuff
                    ' The death is logged only in the year-end step of the death year itself.
                    If .OwnerDeathYear = CurrentYear Then
                        LogOwnerDeath(CurrentYear, AcctObject, "")
                    End If

                    'Get ending balance
                    .YearsEndingBalance = .YearsStartingBalance + _
                                          .YearsIncome + _
                                          .YearsReceipts - _
                                          .YearsTaxPayments - _
                                          .YearsTransfers - _
                                          .YearsNetPayout
                    ' The year-end balance is never negative; if outflows exceed the funds, the
                    ' account simply ends the year at 0.
                    If .YearsEndingBalance < 0 Then
                        .YearsEndingBalance = 0
                    End If

                    'Trace final results
                    Trace(CurrentYear, .Title & "- YEAR END NUMBERS")
                    Trace(CurrentYear, .Title & "- Years Starting Balance = " & FormatDollars(.YearsStartingBalance))
                    Trace(CurrentYear, .Title & "- Years Earnings = " & FormatDollars(.YearsIncome))
                    Trace(CurrentYear, .Title & "- Years Receipts = " & FormatDollars(.YearsReceipts))
                    Trace(CurrentYear, .Title & "- Years Tax Payments = " & FormatDollars(.YearsTaxPayments))
                    Trace(CurrentYear, .Title & "- Years Transfers = " & FormatDollars(.YearsTransfers))
                    Trace(CurrentYear, .Title & "- Years Retiree Payout = " & FormatDollars(.YearsNetPayout)) 'Show the payout to retiree
                    Trace(CurrentYear, .Title & "- Years Ending Balance = " & FormatDollars(.YearsEndingBalance))
                    If .CumulativeContributionValue > 0 Then
                        Trace(CurrentYear, .Title & "- Years Ending Cumulative Contribution Value = " & FormatDollars(.CumulativeContributionValue))
                    End If

                    'Post Results
                    'Always show the net payout to retiree
                    .YearEndRecordCount = .YearEndRecordCount + 1
                    ' Each array grows with 20 slots of headroom when the new record would not
                    ' fit. Example: a bound of 0 and a count of 1 gives a bound of 21, so the next
                    ' twenty years post without resizing.
                    If .YearEndRecordCount > .UboundGraphLabelText Then
                        .ReDimGraphLabelText(.YearEndRecordCount + 20)
                    End If
                    If .YearEndRecordCount > .UboundYearlyData Then
                        .ReDimYearlyData(.YearEndRecordCount + 20)
                    End If
                    If .YearEndRecordCount > .UboundYearEndRecords Then
                        .ReDimYearEndRecords(.YearEndRecordCount + 20)
                    End If
                    ' The header row goes into slot 0 only when the first year is posted; its
                    ' payout label follows whether this account fed the payout pool at that
                    ' moment.
                    If .YearEndRecordCount = 1 Then
                        Dim PayThisLine As String
                        If .AccountIsSourceOfPayoutFunds Then
                            PayThisLine = "Retiree Payout"
                        Else
                            PayThisLine = "Payout To Self"
                        End If
                        .PostYearEndRecords(0, "Year" & vbTab & _
                            "Start Balance" & vbTab & _
                            "Earnings" & vbTab & _
                            "Receipts" & vbTab & _
                            "Tax Payments" & vbTab & _
                            "Transfers Out" & vbTab & _
                            PayThisLine & vbTab & _
                            "End Balance")
                    End If
                    ' One tab-separated row per year, amounts formatted as whole numbers with
                    ' thousands separators, at the slot matching the record count.
                    .PostYearEndRecords(.YearEndRecordCount, _
                            Format(CurrentYear) & vbTab & _
                            Format(.YearsStartingBalance, "###,###,###,##0") & vbTab & _
                            Format(.YearsIncome, "###,###,###,##0") & vbTab & _
                            Format(.YearsReceipts, "###,###,###,##0") & vbTab & _
                            Format(.YearsTaxPayments, "###,###,###,##0") & vbTab & _
                            Format(.YearsTransfers, "###,###,###,##0") & vbTab & _
                            Format(.YearsNetPayout, "###,###,###,##0") & vbTab & _
                            Format(.YearsEndingBalance, "###,###,###,##0"))

                    ' Inflows are posted as earnings plus receipts and outflows as taxes plus
                    ' transfers plus net payout, with net payout also passed on its own so it can
                    ' be shown separately.
                    .PostYearlyData(.YearEndRecordCount, _
                                    CurrentYear, _
                                    .YearsStartingBalance, _
                                    .YearsIncome + .YearsReceipts, _
                                    .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, _
                                    .YearsNetPayout, .YearsEndingBalance)

                    .PostGraphLabelText(.YearEndRecordCount, Format(CurrentYear))
                    ' The same grouped figures go into the plan-wide results for this year.
                    PlanResults.PostResultRecord(CurrentYear, _
                                                 .YearsStartingBalance, _
                                                 .YearsIncome + .YearsReceipts, _
                                                 .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, _
                                                 .YearsNetPayout, _
                                                 .YearsEndingBalance)

                    ' The ending balance becomes next year's starting balance; this must come
                    ' after posting, since the records above show this year's start.
                    .YearsStartingBalance = .YearsEndingBalance
                    InitializeYearlyVariables(AcctObject)

                ' These codes are recognised but need no work for annuities; any code not listed
                ' in this Select also falls through with no effect.
                Case 4, 7 To 11, 13, 14, 17, 21, 23, 25, 41, 44 To 52, 54, 55 'nothing set up needed

                Case 5 'Set last year dimensions
                    ' Trims each array to the exact number of records posted, removing the spare
                    ' slots left by the growth in code 3.
                    .ReDimGraphLabelText(.YearEndRecordCount)
                    .ReDimYearlyData(.YearEndRecordCount)
                    .ReDimYearEndRecords(.YearEndRecordCount)
                    .ReDimTransactionRecords(.TransactionRecordCount)

                Case 6 'logic from Code 5 case 48
                    'Store ROI for use later in calculating average annuity ROI
                    'Average difference because annutiy could start at different times
                    AnnuityROI = AnnuityROI * AnnuityCount
                    ' Turns the stored average back into a sum, adds this account's ROI and
                    ' divides by the new count. Example: an average of 0.05 over 2 annuities plus
                    ' 0.08 gives (0.10 + 0.08) / 3 = 0.06, rounded to three places.
                    AnnuityROI = AnnuityROI + .ROIForThisAccount
                    AnnuityCount = AnnuityCount + 1
                    AnnuityROI = System.Math.Round(AnnuityROI / AnnuityCount, 3)

                Case 12
                    Amount = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)

                Case 15 'Receive regular deposits into this account
                    Call CollectDeposits(TransCode, CurrentYear, AcctObject)

                Case 16 'logic from Code 2 case 2
                    'We don't measure earnings on starting contribution values and payments during the first year
                    'We do earn some money on the earnings and payments made during the year right before annuitizing.

                    'only process ROI for accounts where the owner is alive and which are not yet annuitized
                    If OwnerAlive(CurrentYear, AcctObject) AndAlso .VariableAnnuity _
                                        AndAlso (CurrentYear < .AnnuityCommencementYear OrElse .AnnuityCommencementYear = 0) Then
                        ' Balance to date is the starting balance plus everything already
                        ' accumulated this year, so earnings here include receipts and payouts
                        ' handled by earlier codes.
                        Balance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
                        ' In a partial first plan year only a fraction of a year's earnings is
                        ' credited. Example: balance 100,000, ROI 0.06 and fraction 0.5 give
                        ' 3,000; otherwise 6,000.
                        If AddThisYearRoi Then
                            Amount = System.Math.Round(Balance * .ROIForThisAccount, 0)
                        Else
                            Amount = System.Math.Round(FractionalPartOfFirstYearCalculated * Balance * .ROIForThisAccount, 0)
                            Trace(CurrentYear, .Title & "- First plan year only gets " & FormatPercent(FractionalPartOfFirstYearCalculated) & " fraction part of earnings")
                        End If
                        ' Earnings are rounded to whole dollars and added to the year's income,
                        ' which code 3 folds into the ending balance.
                        .YearsIncome = .YearsIncome + Amount
                        Trace(CurrentYear, .Title & "- Current balance = " & FormatDollars(Balance))
                        Trace(CurrentYear, .Title & "- Current ROI rate = " & FormatPercent(.ROIForThisAccount))
                        Trace(CurrentYear, .Title & "- Earned income = " & FormatDollars(Amount))
                        ' The running total is traced only when earlier earnings were already
                        ' present this year.
                        If .YearsIncome > Amount Then
                            Trace(CurrentYear, .Title & "- Earnings running total = " & FormatDollars(.YearsIncome))
                        End If
                        Trace(CurrentYear, .Title & "- New balance = " & _
                                FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout))
                    End If

                Case 20 'Last year, zero the account, but first take out payments due
                    ' Runs only in the year after the owner's death; the whole remaining balance
                    ' at this point is handed to the beneficiaries.
                    If .OwnerDeathYear + 1 = CurrentYear Then
                        .CurrentBeneficialOwner = .Owner

                        .TotalBeneficiaryAmount = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

                        PayOutAllBeneficiaries(TransCode, CurrentYear, AcctObject)
                    End If

                Case 22, 24 'Pay all debts if the plan is going to default this year as set in code 53
                    ' The owner is named as the beneficial owner before paying transfers out.
                    .CurrentBeneficialOwner = .Owner

                    PayOutAllTransfers(TransCode, CurrentYear, AcctObject)

                Case 26 'Process InterAccountTransfers that are transferred into to this account this year
                    ' Transfers are accepted only while the owner is alive, the amount is positive
                    ' and the account is a variable annuity not yet annuitized.
                    If OwnerAlive(CurrentYear, AcctObject) AndAlso TransferInAmount > 0 Then
                        If .VariableAnnuity Then
                            If CurrentYear < .AnnuityCommencementYear OrElse .AnnuityCommencementYear = 0 Then
                                ' A transfer in counts as a contribution, which raises the
                                ' cumulative contribution value used for the variable annuity
                                ' exclusion ratio in code 42.
                                .YearsReceipts = .YearsReceipts + TransferInAmount

                                'Increment cumulative contribution value
                                .CumulativeContributionValue = .CumulativeContributionValue + TransferInAmount
                                Trace(CurrentYear, .Title & "- Received transfer = " & _
                                        FormatDollars(TransferInAmount))
                                If .YearsReceipts > TransferInAmount Then
                                    Trace(CurrentYear, .Title & "- Receipts running total = " & _
                                        FormatDollars(.YearsReceipts))
                                End If
                                Trace(CurrentYear, .Title & "- Cumulative contribution value increase = " & _
                                        FormatDollars(TransferInAmount))
                                Trace(CurrentYear, .Title & "- New cumulative contribution value = " & _
                                        FormatDollars(.CumulativeContributionValue))
                                ' Leaves the Select so the error path below is reached only when
                                ' the transfer was refused.
                                Exit Select
                            End If
                        End If

                        ' Reached for fixed annuities, which never take transfers, or for a
                        ' variable annuity already in its distribution phase.
                        .ReceiveTransferError = True
                        If .VariableAnnuity Then
                            UserErrorMsg(CurrentYear, "The variable annuity " & .Title & " was annuitized in " & Format(.AnnuityCommencementYear) & _
                                " and started its distribution phase. " & _
                                "You have mistakenly specified a transfer from another account to this annuity in " & Format(CurrentYear) & "." & _
                                vbCrLf & "This transfer is ignored." & _
                                vbCrLf & "Plan calculation is in error.", AcctObject, CalculationCancelled)
                        Else
                            UserErrorMsg(CurrentYear, "The annuity " & .Title & " can not receive transfers. " & _
                                "You have mistakenly specified a transfer from another account to this annuity in " & Format(CurrentYear) & "." & _
                                vbCrLf & "This transfer is ignored." & _
                                vbCrLf & "Plan calculation is in error.", AcctObject, CalculationCancelled)
                        End If
                        If CalculationCancelled Then Exit Function
                    End If

                Case 42 'Pay the annuity payment for this year
                    ' Payment and payee start empty each year, so a year with no qualifying branch
                    ' pays nothing.
                    AnnualPayment = 0
                    .CurrentBeneficialOwner = ""

                    If Not OwnerAlive(CurrentYear, AcctObject) Then
                        ' The owner died last year before the annuity was annuitized, or without
                        ' it ever being annuitized; the account goes dormant now and stops being
                        ' processed after this year.
                        If .OwnerDeathYear + 1 = CurrentYear AndAlso _
                                (.OwnerDeathYear < .AnnuityCommencementYear OrElse .AnnuityCommencementYear = 0) Then
                            'Owner died before the annuity was annuitized
                            .AccountIsDormantInYear = CurrentYear
                        ' Payments continue to a beneficiary only for a contingent annuitant
                        ' policy, or a term-certain policy whose owner died before the term ended,
                        ' once the distribution phase has begun. Example: commencement 2025 and a
                        ' 10-year term need a death before 2035.
                        ElseIf .AccountIsDormantInYear = 0 _
                                AndAlso (.ContingentAnnuitantPolicy OrElse _
                                        (.TermCertainAnnuityPolicy AndAlso .OwnerDeathYear < .AnnuityCommencementYear + .TermCertainPeriod)) _
                                AndAlso CurrentYear >= .AnnuityCommencementYear AndAlso .AnnuityCommencementYear <> 0 _
                                AndAlso TestSpousesOfPlan(CurrentYear, False) > 0 Then
                            'Pay the beneficiary
                            ContingentBeneficiary = ReturnBeneficiaryObject(CurrentYear, AcctObject, False, 1)
                            If ContingentBeneficiary IsNot Nothing Then
                                .CurrentBeneficialOwner = ContingentBeneficiary.BeneficiaryName
                                ' A term-certain payee is tested as an asset that feeds the payout
                                ' pool, and a contingent annuitant as a person.
                                If .TermCertainAnnuityPolicy Then
                                    PayToPerson = False
                                    .AccountIsSourceOfPayoutFunds = TestForAssetIsSourceOfPayoutFunds(.CurrentBeneficialOwner)
                                Else
                                    PayToPerson = True
                                    .AccountIsSourceOfPayoutFunds = TestForPersonIsSourceOfPayoutFunds(.CurrentBeneficialOwner)
                                End If
                                If Not .AccountIsSourceOfPayoutFunds Then
                                    WrongBeneficiaryMsg(AcctObject, CurrentYear, PayToPerson)
                                    If CalculationCancelled Then Exit Function
                                End If
                                If .ContingentAnnuitantPolicy Then
                                    ' The contingent beneficiary receives a percentage of the life
                                    ' amount. Example: 12,000 × 0.5 = 6,000 a year.
                                    AnnualPayment = System.Math.Round(.ContingentAnnuitantLifeAnnuityAmount * .ContingentBeneficiaryPercentage, 0)
                                ElseIf .TermCertainAnnuityPolicy AndAlso CurrentYear < .AnnuityCommencementYear + .TermCertainPeriod Then
                                    AnnualPayment = .TermCertainAmount
                                End If
                            ' A missing beneficiary is reported only when a payment is actually
                            ' due: always for contingent policies, and for term-certain policies
                            ' only while the term runs.
                            ElseIf .ContingentAnnuitantPolicy Then
                                MissingBeneficiaryMsg(AcctObject, CurrentYear)
                                If CalculationCancelled Then Exit Function
                            ElseIf .TermCertainAnnuityPolicy AndAlso CurrentYear < .AnnuityCommencementYear + .TermCertainPeriod Then
                                MissingBeneficiaryMsg(AcctObject, CurrentYear)
                                If CalculationCancelled Then Exit Function
                            End If
                        End If
                    ElseIf CurrentYear >= .AnnuityCommencementYear AndAlso .AnnuityCommencementYear <> 0 Then
                        ' The exclusion ratio is set up only in the commencement year, and later
                        ' years reuse it.
                        If CurrentYear = .AnnuityCommencementYear Then
                            'First year of the distribution phase, set up the exclusion ratio
                            ErrorMessage = ""
                            Person = ReturnNamedObject(.Owner)
                            If Person IsNot Nothing Then
                                If Person.ObjectType = "person" Then
                                    ' Age is the difference of calendar years, ignoring the birth
                                    ' month; it is clamped to the table's last row so very old
                                    ' owners still get a table value.
                                    Ages = CurrentYear - Year(Person.BirthDate)
                                    AgeIndex = Ages
                                    If AgeIndex > UBound(BestGuessLifeExpectancy, 1) Then
                                        AgeIndex = UBound(BestGuessLifeExpectancy, 1)
                                    End If
                                    ' The table lifetime is rounded up to whole years. It sets the
                                    ' payment factor. ExpectedLifetime, from the person's own life
                                    ' expectancy, sets the exclusion ratio. It is at least 2, so
                                    ' at least one payment is expected below.
                                    AssumedLifetime = CInt(System.Math.Ceiling(BestGuessLifeExpectancy(AgeIndex)))
                                    ExpectedLifetime = System.Math.Max(Person.LifeExpectancy - Ages, 2)

                                    If .VariableAnnuity Then
                                        InterestRate = .AnnuitizationInterestRate
                                        ' With no interest rate given, an error is reported and,
                                        ' unless the calculation is cancelled, 5% is used.
                                        If .AnnuityCommencementYear > 0 AndAlso .AnnuitizationInterestRate <= 0 Then
                                            UserErrorMsg(CurrentYear, "You have specified that your variable annuity " & .Title & " is annuitized in " & Format(.AnnuityCommencementYear) & _
                                                ", but there is no specified interest rate for Forecaster to use when calculating the annuity payments. " & _
                                                "Please edit the specifications for this annuity and enter the assumed interest rate to use. " & _
                                                "Until an interest rate is provided, a default value of 5% is used.", AcctObject, CalculationCancelled)
                                            If CalculationCancelled Then Exit Function
                                            InterestRate = 0.05D
                                        End If

                                        'Present value factor of the single life annuity
                                        SingleLifeFactor = 1 / (1 + InterestRate)
                                        SingleLifeFactor = CDec(System.Math.Pow(SingleLifeFactor, AssumedLifetime - 1))
                                        SingleLifeFactor = 1 - SingleLifeFactor
                                        SingleLifeFactor = SingleLifeFactor / InterestRate

                                        ' The balance to date, including this year's earlier
                                        ' totals, is what gets annuitized.
                                        Balance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
                                        AcctObject.LogJournalEntry(CurrentYear, Balance, "Annuitized at " & FormatPercent(InterestRate) & _
                                                " for age " & Format(Ages + AssumedLifetime) & " life expectancy, as per IRS table")
                                        ' The yearly benefit is the balance divided by the factor,
                                        ' in whole dollars. Example: 100,000 / 12.46 is about
                                        ' 8,024.
                                        .AnnuitizedSingleLifeBenefitAmount = System.Math.Round(Balance / SingleLifeFactor, 0)
                                        ' Total expected benefit over ExpectedLifetime - 1
                                        ' payments, the denominator of the ratio below.
                                        SingleLifeAnnuity = (ExpectedLifetime - 1) * .AnnuitizedSingleLifeBenefitAmount
                                        ' The share of each payment that is a return of
                                        ' contributions. For example, with 60,000 contributed, a
                                        ' benefit of 8,025 and ExpectedLifetime of 20: 60,000 /
                                        ' (19 * 8,025) = 0.39.
                                        .ExclusionRatio = .CumulativeContributionValue / SingleLifeAnnuity
                                        ' The converted balance is dropped, so from here on code 3
                                        ' computes the year-end balance without it.
                                        .YearsStartingBalance = 0
                                    ElseIf .SingleLifeAnnuityPolicy Then
                                        ' Fixed single-life policies use the starting contribution
                                        ' and the stated amount over ExpectedLifetime - 1
                                        ' payments.
                                        .ExclusionRatio = .StartingContributionValue / ((ExpectedLifetime - 1) * .SingleLifeAnnuityAmount)
                                    ElseIf .TermCertainAnnuityPolicy Then
                                        ' Term-certain policies spread the starting contribution
                                        ' over the whole term. Example: 50,000 / (10 × 6,000) =
                                        ' 0.83.
                                        .ExclusionRatio = .StartingContributionValue / (.TermCertainPeriod * .TermCertainAmount)
                                    ElseIf .ContingentAnnuitantPolicy Then
                                        UseDefault = False
                                        ' The owner's share of the expected return; the
                                        ' beneficiary's share is added below.
                                        ExpectedReturn = (ExpectedLifetime - 1) * .ContingentAnnuitantLifeAnnuityAmount
                                        ContingentBeneficiary = ReturnBeneficiaryObject(CurrentYear, AcctObject, False, 1)
                                        If ContingentBeneficiary Is Nothing Then
                                            If Not .BeneficiaryError Then
                                                .BeneficiaryError = True
                                                UserErrorMsg(CurrentYear, "Can't find a beneficiary for " & .Title & _
                                                    ". You have specified this annuity as a contingent annuity policy, so a beneficiary is required. " & _
                                                    "Plan calculation is in error.", AcctObject, CalculationCancelled)
                                                If CalculationCancelled Then Exit Function
                                            End If
                                            ' With no beneficiary, one five years younger than the
                                            ' owner at the owner's expected death is assumed.
                                            ' Example: age 65 and ExpectedLifetime 20 give 80.
                                            UseDefault = True
                                            ContingentBeneficiaryAssumedAge = Ages + ExpectedLifetime - 5
                                        Else
                                            Person = ReturnNamedObject(ContingentBeneficiary.BeneficiaryName)
                                            If Person IsNot Nothing AndAlso Person.ObjectType = "person" Then
                                                ' The beneficiary's age in the year the owner is
                                                ' expected to die.
                                                ContingentBeneficiaryAssumedAge = CurrentYear + ExpectedLifetime - Year(Person.BirthDate)
                                            Else
                                                ' When the beneficiary is not a person, the owner of
                                                ' that object is tried instead; failing that, the
                                                ' default age is used.
                                                If Person IsNot Nothing Then Person = ReturnNamedObject(Person.Owner)
                                                If Person IsNot Nothing AndAlso Person.ObjectType = "person" Then
                                                    ContingentBeneficiaryAssumedAge = CurrentYear + ExpectedLifetime - Year(Person.BirthDate)
                                                Else
                                                    UseDefault = True
                                                    ContingentBeneficiaryAssumedAge = Ages + ExpectedLifetime - 5
                                                End If
                                            End If
                                        End If
                                        If UseDefault Then
                                            ' The assumed age is clamped to the table's last row
                                            ' before the lookup.
                                            If ContingentBeneficiaryAssumedAge > UBound(BestGuessLifeExpectancy, 1) Then
                                                ContingentBeneficiaryAssumedAge = UBound(BestGuessLifeExpectancy, 1)
                                            End If
                                            ContingentBeneficiaryAssumedLifetime = CInt(System.Math.Ceiling(BestGuessLifeExpectancy(ContingentBeneficiaryAssumedAge)))
                                            ' The beneficiary's share is the percentage of the
                                            ' life amount over the table lifetime less one year.
                                            ExpectedReturn = ExpectedReturn + (ContingentBeneficiaryAssumedLifetime - 1) * .ContingentAnnuitantLifeAnnuityAmount * .ContingentBeneficiaryPercentage
                                        Else
                                            ' A beneficiary expected to die first adds no payments.
                                            ContingentBeneficiaryExpectedLifetime = System.Math.Max(Person.LifeExpectancy - ContingentBeneficiaryAssumedAge, 1)
                                            ExpectedReturn = ExpectedReturn + (ContingentBeneficiaryExpectedLifetime - 1) * .ContingentAnnuitantLifeAnnuityAmount * .ContingentBeneficiaryPercentage
                                        End If
                                        ' The exclusion ratio covers both owner and beneficiary
                                        ' payments.
                                        .ExclusionRatio = .StartingContributionValue / ExpectedReturn
                                    End If
                                Else
                                    ErrorMessage = "You have mistakenly not specified a person as the owner of " & .Title & ". Annuity benefits cannot be paid."
                                End If
                            Else
                                ErrorMessage = "Can't find " & .Owner & ", the owner of the " & .Title & " annuity. Annuity benefits cannot be paid."
                            End If
                            ' Owner lookup failures are reported here, once; the year's payment
                            ' still proceeds below unless the calculation was cancelled.
                            If Len(ErrorMessage) > 0 Then
                                UserErrorMsg(CurrentYear, ErrorMessage, AcctObject, CalculationCancelled)
                                If CalculationCancelled Then Exit Function
                            End If
                        End If

                        ' Payments in the distribution phase go to the owner, and the payee is
                        ' tested as an asset or a person as in the beneficiary branch.
                        .CurrentBeneficialOwner = .Owner
                        If .TermCertainAnnuityPolicy Then
                            PayToPerson = False
                            .AccountIsSourceOfPayoutFunds = TestForAssetIsSourceOfPayoutFunds(.CurrentBeneficialOwner)
                        Else
                            PayToPerson = True
                            .AccountIsSourceOfPayoutFunds = TestForPersonIsSourceOfPayoutFunds(.CurrentBeneficialOwner)
                        End If
                        If Not .AccountIsSourceOfPayoutFunds Then
                            WrongOwnerMsg(AcctObject, CurrentYear, PayToPerson)
                            If CalculationCancelled Then Exit Function
                        End If

                        ' Only one policy type supplies the payment; a term-certain policy pays
                        ' nothing once the term has ended.
                        If .VariableAnnuity Then
                            AnnualPayment = .AnnuitizedSingleLifeBenefitAmount
                        ElseIf .SingleLifeAnnuityPolicy Then
                            AnnualPayment = .SingleLifeAnnuityAmount
                        ElseIf .TermCertainAnnuityPolicy AndAlso CurrentYear < .AnnuityCommencementYear + .TermCertainPeriod Then
                            AnnualPayment = .TermCertainAmount
                        ElseIf .ContingentAnnuitantPolicy Then
                            AnnualPayment = .ContingentAnnuitantLifeAnnuityAmount
                        End If
                    End If

                    If AnnualPayment > 0 Then
                        Trace(CurrentYear, .Title & "- Annuity retiree payout = " & FormatDollars(AnnualPayment))
                        ' Tax on the gross payment is worked out elsewhere; the payment is split
                        ' into tax and net, and both go into the year's totals read by code 3.
                        TaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, AnnualPayment, CurrentYear, AcctObject, False, True, -1)
                        NetPayout = AnnualPayment - TaxAmount
                        .YearsTaxPayments = .YearsTaxPayments + TaxAmount
                        .YearsNetPayout = .YearsNetPayout + NetPayout
                        AcctObject.LogJournalEntry(CurrentYear, AnnualPayment, "Annuity payment to " & .CurrentBeneficialOwner)
                        AcctObject.LogJournalEntry(CurrentYear, TaxAmount, "Tax payment due for annuity payment")
                        AcctObject.LogJournalEntry(CurrentYear, NetPayout, "Net annuity payout to " & .CurrentBeneficialOwner)
                        If .AccountIsSourceOfPayoutFunds Then
                            ' Only accounts feeding the payout pool raise its balance, truncated
                            ' to whole dollars. Example: 10,000.40 + 2,500.80 gives 12,501.
                            CurrentPayOutBalance = Int(CurrentPayOutBalance + NetPayout)
                        End If
                        ' The tax rate is fetched again just for the trace.
                        Trace(CurrentYear, .Title & "- Current income tax rate = " & FormatPercent(GetOrdinaryIncomeTaxRate(CurrentYear, AcctObject, True, False)))
                        Trace(CurrentYear, .Title & "- Annuity tax amount = " & FormatDollars(TaxAmount))
                        Trace(CurrentYear, .Title & "- Net annuity retiree payout = " & FormatDollars(NetPayout))
                        If .YearsTaxPayments > TaxAmount Then
                            Trace(CurrentYear, .Title & "- Taxes running total = " & FormatDollars(.YearsTaxPayments))
                        End If
                        If .AccountIsSourceOfPayoutFunds Then
                            Trace(CurrentYear, .Title & "- Ammount added to retirement expense pool = " & FormatDollars(NetPayout))
                            Trace(CurrentYear, .Title & "- Retirement expense pool funded balance is = " & FormatDollars(CurrentPayOutBalance))
                            Trace(CurrentYear, .Title & "- Retirement expense pool current target balance = " & FormatDollars(CurrentPayOutTarget))
                        Else
                            Trace(CurrentYear, .Title & "- Not added to retirement expense pool")
                        End If
                    End If

                Case 43
                    .CurrentBeneficialOwner = .Owner
                    ' The owner is set as the beneficial owner before collecting payouts.
                    NetPayout = CollectPayouts(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject)

                Case 53
                    ' Shortfall withdrawals are drawn only from a variable annuity whose owner is
                    ' alive and which is not yet annuitized.
                    If OwnerAlive(CurrentYear, AcctObject) AndAlso .VariableAnnuity _
                                        AndAlso (CurrentYear < .AnnuityCommencementYear OrElse .AnnuityCommencementYear = 0) Then
                        .CurrentBeneficialOwner = .Owner
                        Amount = CollectPayOutForShortfall(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, AcctObject, SwitchToReturnWithAmount)
                        If SwitchToReturnWithAmount Then
                            ' Only with the switch set does the caller get the amount back; every
                            ' other path returns 0.
                            Return Amount
                        End If
                    End If

                Case 62
                    ' Pay-ins under this code also count as contributions, unlike code 12, so they
                    ' raise the cumulative value used for the exclusion ratio.
                    Amount = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)

                    'Increment cumulative contribution value
                    .CumulativeContributionValue = .CumulativeContributionValue + Amount
                    Trace(CurrentYear, .Title & "- Cumulative contribution value increase = " & FormatDollars(Amount))
                    Trace(CurrentYear, .Title & "- New cumulative contribution value = " & FormatDollars(.CumulativeContributionValue))
                End Select
            End If
        End With

    End Function

End Module
