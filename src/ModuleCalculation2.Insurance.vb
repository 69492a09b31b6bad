' Models one insurance account through a plan calculation. Each call runs one pass chosen by
' TransCode: setup (1), start of year (2), pay-in collection (12, 62), earnings (16), death and
' benefit checks (20), mid-year transfer receipt (26), year end (3), array trimming (5) and
' averaging of the insurance rate (6). All state between passes lives on the PlanItem, apart from
' a shared static and the module-level InsuranceROI and InsuranceCount. Pass 2 loads the year's
' parameters and ROI that pass 16 uses, and pass 3 carries the ending balance forward as the next
' starting balance. Once benefits are paid the account turns dormant, and in later years every
' pass except 1 and 5 returns at once.
Option Strict Off
Option Explicit On

Partial Module ModuleCalculation2

    Private Function InsuranceAcctCalc(ByRef AcctObject As PlanItem, ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal TransferInAmount As Decimal, Optional ByVal SwitchToReturnWithAmount As Boolean = False) As Decimal
        ' As a Static local in a module function, this value is kept between calls and shared by
        ' every account passed through here; pass 2 clears it each year.
        Static InsuranceAmt As Decimal
        Dim contribute As Decimal

        With AcctObject
            ' AccountIsDormantInYear is set in the year benefits are paid. The strict "<" lets the
            ' rest of that year's passes run. For example, dormant in 2030 means 2030 still runs,
            ' while 2031 returns at once unless the code is 1 (which resets dormancy) or 5 (which
            ' trims arrays).
            If (.AccountIsDormantInYear > 0) AndAlso (.AccountIsDormantInYear < CurrentYear) AndAlso (TransCode <> 1) AndAlso (TransCode <> 5) Then Exit Function

            .TransactionCode = TransCode

            Select Case TransCode
                Case 1

                    'Initial setup pass on every new calculation
                    MergeParamChangeDictionaries(AcctObject)
                    .OwnerDetailsObject = Nothing
                    .BenefitsDue = 0
                    .InsuredDied = False
                    .InsuredDeathYear = 0
                    .JointInsuredDied = False
                    .JointInsuredDeathYear = 0
                    .AccountIsDormantInYear = 0

                    'Person death tracking variables
                    .OwnerDied = False
                    .OwnerDeathYear = 0
                    .JointOwnerDied = False
                    .JointOwnerDeathYear = 0
                    .DeathNoticeRecieved = False
                    .MissingBeneficiary = False
                    .MultipleBeneficiary = False
                    .NotPersonContingentBeneficiary = False

                    'Plan error trapping variables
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

                    'Cash flow tracking variables
                    .YearsStartingBalance = .StartingValue
                    ' A negative starting value is clamped so that year one never starts below
                    ' zero.
                    If .YearsStartingBalance < 0 Then .YearsStartingBalance = 0

                    'Reset database fields
                    .ReDimGraphLabelText(0)
                    .ReDimYearlyData(0)
                    .ReDimYearEndRecords(0)
                    .YearEndRecordCount = 0
                    .ReDimTransactionRecords(0)
                    .TransactionRecordCount = 0
                    .ClearErrorLog()

                Case 2

                    'Beginning of year pass

                    'First we establish the account variables using yearly parameter changes if any
                    .ParamData = GetThisYearsParamData(CurrentYear, AcctObject)

                    'Setup the tax rate and ROI for this year
                    .TaxRateForThisAccount = GetPlanTaxRate(.ParamData)
                    .ROIForThisAccount = .ParamData.EarningsRate
                    ' The simulation modes are checked in order and each one overwrites the ROI.
                    ' If market simulation and decision rules are both on, the decision-rules ROI
                    ' wins.
                    If RunningMonteCarlo Then
                        .ROIForThisAccount = GetRandomizedRate(CurrentYear, AcctObject.Title, .ROIForThisAccount, False)
                    End If
                    If RunningMarketSim Then
                        .ROIForThisAccount = GetMarketSimulationROI(CurrentYear, AcctObject)
                    End If
                    If RunningDecisionRules Then
                        .ROIForThisAccount = GetDecisionRulesROI(CurrentYear, AcctObject)
                    End If

                    'Clear the next years variables
                    InsuranceAmt = 0
                    InitializeYearlyVariables(AcctObject)
                    .AccountIsSourceOfPayoutFunds = False

                    'Now we figure out if the owner is alive or dead this year
                    'Test for death of Owner
                    If .OwnerDied = False Then
                        .OwnerDied = TestForPersonDeath(.Owner, CurrentYear, AcctObject, False)
                        If .OwnerDied Then .OwnerDeathYear = CShort(CurrentYear)
                    End If

                Case 3

                    'Year end pass
                    If .InsuredDeathYear = CurrentYear Then
                        LogOwnerDeath(CurrentYear, AcctObject, .InsuredPerson)
                        If (.SecondToDiePolicy = True) AndAlso (.JointInsuredDied = False) Then
                            .DeathNoticeRecieved = False
                        End If
                    End If

                    If .JointInsuredDeathYear = CurrentYear Then
                        LogOwnerDeath(CurrentYear, AcctObject, .JointInsuredPerson)
                        If (.SecondToDiePolicy = True) AndAlso (.InsuredDied = False) Then
                            .DeathNoticeRecieved = False
                        End If
                    End If


                    'Make adjustments for money earned as needed
                    If .VariablePolicy = True Then

                        'Calculate the years earned income for variable insurance policy
                        If InsuredAlive(CurrentYear, AcctObject) = True Then
                            ' Example: start 10,000 + income 500 + receipts 1,000 - taxes 0 -
                            ' transfers 0 - payout 0 = 11,500.
                            .YearsEndingBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
                        Else
                            ' Once no insured is alive, the cash value drops to zero.
                            .YearsEndingBalance = 0
                        End If
                    End If

                    If .YearsEndingBalance < 0 Then .YearsEndingBalance = 0

                    Trace(CurrentYear, .Title & "- YEAR END NUMBERS")
                    Trace(CurrentYear, .Title & "- Years Starting Balance = " & FormatDollars(.YearsStartingBalance, "###,###,###,##0"))
                    Trace(CurrentYear, .Title & "- Years Earnings = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
                    Trace(CurrentYear, .Title & "- Years Receipts = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
                    Trace(CurrentYear, .Title & "- Years Tax Payments = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
                    Trace(CurrentYear, .Title & "- Years Transfers = " & FormatDollars(.YearsTransfers, "###,###,###,##0"))
                    Trace(CurrentYear, .Title & "- Years Retiree Payout = " & FormatDollars(.YearsNetPayout, "###,###,###,##0"))
                    Trace(CurrentYear, .Title & "- Years Ending Balance = " & FormatDollars(.YearsEndingBalance, "###,###,###,##0"))

                    'Record year ending values in account database
                    .YearEndRecordCount += 1   'This creates a record
                    If .YearEndRecordCount > .UboundGraphLabelText() Then .ReDimGraphLabelText(CShort(.YearEndRecordCount + 20))
                    If .YearEndRecordCount > .UboundYearlyData() Then .ReDimYearlyData(CShort(.YearEndRecordCount + 20))
                    If .YearEndRecordCount > .UboundYearEndRecords() Then .ReDimYearEndRecords(CShort(.YearEndRecordCount + 20))

                    ' Index 0 holds the tab-separated header row, written only with the first
                    ' record.
                    If .YearEndRecordCount = 1 Then
                        .PostYearEndRecords(0, "Year" & vbTab & "Start Balance" & vbTab & "Earnings" & vbTab & "Receipts" & vbTab & "Tax Payments" & vbTab & "Transfers Out" & vbTab & "Retiree Payout" & vbTab & "End Balance")
                    End If

                    .PostYearEndRecords(CShort(.YearEndRecordCount), Format(CurrentYear) & vbTab & Format(.YearsStartingBalance, "###,###,###,##0") & vbTab & Format(.YearsIncome, "###,###,###,##0") & vbTab & Format(.YearsReceipts, "###,###,###,##0") & vbTab & Format(.YearsTaxPayments, "###,###,###,##0") & vbTab & Format(.YearsTransfers, "###,###,###,##0") & vbTab & Format(.YearsNetPayout, "###,###,###,##0") & vbTab & Format(.YearsEndingBalance, "###,###,###,##0"))
                    ' Inflows are income plus receipts; outflows are taxes plus transfers plus
                    ' payout.
                    .PostYearlyData(CShort(.YearEndRecordCount), CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
                    .PostGraphLabelText(.YearEndRecordCount, Format(CurrentYear))

                    ' For non-variable policies, transfers are left out of the outflow total
                    ' posted to the plan results.
                    If .VariablePolicy = True Then
                        PlanResults.PostResultRecord(CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsTaxPayments + .YearsTransfers + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
                    Else
                        PlanResults.PostResultRecord(CurrentYear, .YearsStartingBalance, .YearsIncome + .YearsReceipts, .YearsTaxPayments + 0 + .YearsNetPayout, .YearsNetPayout, .YearsEndingBalance)
                    End If

                    'Establish next starting balance
                    .YearsStartingBalance = .YearsEndingBalance

                    'Clear for the next year
                    InitializeYearlyVariables(AcctObject)

                Case 4

                    'New account pass

                Case 5

                    'Once ready to recalculate, remodel arrays to proper size
                    .ReDimGraphLabelText(.YearEndRecordCount)
                    .ReDimYearlyData(.YearEndRecordCount)
                    .ReDimYearEndRecords(.YearEndRecordCount)
                    .ReDimTransactionRecords(.TransactionRecordCount)

                Case 6

                    'Get the rate calculated for the next year
                    InsuranceROI = InsuranceROI * InsuranceCount
                    InsuranceROI = InsuranceROI + .ROIForThisAccount
                    InsuranceCount += 1
                    InsuranceROI = Math.Round(InsuranceROI / InsuranceCount, 3)

                Case 12
                    'Beginning of Month pass
                    contribute = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)

                Case 16  'Perform the Income Accounts calculations

                    'Note that the model assumes that earnings are made at the first of the year so only a 
                    'fractional part of the first year gets credited (from the start of the model to the end
                    'of the first year).  Because of the capability to trigger new accounts within the model, 
                    'each new account adds earnings at the point of entry to the end of the current year

                    'If this is a level life premium insurance account...
                    If (InsuredAlive(CurrentYear, AcctObject) = True) AndAlso (.VariablePolicy = True) Then
                        ' The balance includes every flow posted so far this year, so receipts
                        ' taken in before this pass also earn.
                        Dim CurrentBalance As Decimal = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

                        ' When AddThisYearRoi is False, earnings are scaled by the fraction of the
                        ' first year. Example: a balance of 20,000 at 5% with a fraction of 0.5
                        ' gives 500, rounded to whole dollars.
                        If AddThisYearRoi Then
                            contribute = Math.Round(CurrentBalance * .ROIForThisAccount, 0)
                        Else
                            contribute = Math.Round(FractionalPartOfFirstYearCalculated * CurrentBalance * .ROIForThisAccount, 0)
                            Trace(CurrentYear, .Title & "- First plan year only gets " & FormatPercent(FractionalPartOfFirstYearCalculated) & " fraction part of earnings")
                        End If

                        'Create the new years anticipated income
                        .YearsIncome += contribute
                        Trace(CurrentYear, .Title & "- Current balance = " & FormatDollars(CurrentBalance, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & "- Current ROI rate = " & FormatPercent(.ROIForThisAccount))
                        Trace(CurrentYear, .Title & "- Earned income = " & FormatDollars(contribute, "###,###,###,##0"))
                        If .YearsIncome > contribute Then Trace(CurrentYear, .Title & "- Earnings running total = " & FormatDollars(.YearsIncome, "###,###,###,##0"))
                        Trace(CurrentYear, .Title & "- New balance = " & FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout, "###,###,###,##0"))
                    End If

                Case 20

                    'If this is the end of the year and the time is right to determine if the person is still alive or not and time to check for plan activities above this
                    If .BenefitsDue = 0 Then

                        'Test for death of insured
                        If .InsuredDied = False Then
                            ' When someone other than the owner is insured, the notice flag is
                            ' cleared before each test.
                            If .Owner <> .InsuredPerson Then .DeathNoticeRecieved = False
                            ' Unlike the owner test in pass 2, no account object is passed for the
                            ' insured.
                            .InsuredDied = TestForPersonDeath(.InsuredPerson, CurrentYear, Nothing, False)
                            If .InsuredDied Then .InsuredDeathYear = CurrentYear
                        End If

                        'Test for death of Joint insured
                        If (.JointInsuredDied = False) AndAlso (.SecondToDiePolicy = True) Then
                            If .Owner <> .JointInsuredPerson Then .DeathNoticeRecieved = False
                            .JointInsuredDied = TestForPersonDeath(.JointInsuredPerson, CurrentYear, Nothing, False)
                            If .JointInsuredDied Then .JointInsuredDeathYear = CurrentYear
                        End If

                        'Set the life benefits due
                        If (.InsuredDied = True) AndAlso (.InsuredDeathYear + 1 = CurrentYear) AndAlso (.StraightLifePolicy = True) AndAlso (.SecondToDiePolicy = False) Then
                            .BenefitsDue = CShort(CurrentYear)
                        ElseIf (.InsuredDied = True) AndAlso (.InsuredDeathYear + 1 = CurrentYear) AndAlso (.VariablePolicy = True) Then
                            .BenefitsDue = CShort(CurrentYear)
                        ElseIf (.InsuredDied = True) AndAlso (.JointInsuredDied = True) AndAlso (.SecondToDiePolicy = True) Then
                            If (.InsuredDeathYear + 1 = CurrentYear) OrElse (.JointInsuredDeathYear + 1 = CurrentYear) Then
                                .BenefitsDue = CShort(CurrentYear)
                            End If
                        End If
                    End If

                    ' Payout happens only in the benefit year. The owner is named beneficial owner
                    ' before the amount is figured, and dormancy is set so later years stop at the
                    ' top guard.
                    If .BenefitsDue = CurrentYear Then
                        .CurrentBeneficialOwner = .Owner
                        .TotalBeneficiaryAmount = FigureInsuranceBenefitAmount(AcctObject)
                        PayOutAllBeneficiaries(TransCode, CurrentYear, AcctObject)
                        .AccountIsDormantInYear = CShort(CurrentYear)
                    End If

                Case 26  'Mid-Year receipt event

                    ' Zero or negative transfers are ignored.
                    If TransferInAmount > 0 Then
                        Trace(CurrentYear, .Title & "- Received transfer = " & FormatDollars(TransferInAmount, "###,###,###,##0"))
                        ' Premium receipts are captured before this transfer, only so the
                        ' running-total trace below can tell whether earlier premiums existed.
                        Dim PaymentAmount As Decimal = .YearlyPremiumReceipts

                        'First we see if any of the temporary transfer goes toward the premiums
                        If (.VariablePolicy = True) AndAlso (TransferInAmount > .PremiumAmount - .YearlyPremiumReceipts) Then
                            Dim AccumulationAmount As Decimal = TransferInAmount - (.PremiumAmount - .YearlyPremiumReceipts)
                            .YearsReceipts += AccumulationAmount
                            .YearlyPremiumReceipts = .PremiumAmount
                            Trace(CurrentYear, .Title & "- Excess payment = " & FormatDollars(AccumulationAmount, "###,###,###,##0"))
                            If .YearsReceipts > AccumulationAmount Then Trace(CurrentYear, .Title & "- Excess payment (cash value) running total = " & FormatDollars(.YearsReceipts, "###,###,###,##0"))
                            If TransferInAmount > AccumulationAmount Then Trace(CurrentYear, .Title & "- Premium payment = " & FormatDollars(TransferInAmount - AccumulationAmount, "###,###,###,##0"))
                        Else
                            Trace(CurrentYear, .Title & "- Premium payment = " & FormatDollars(TransferInAmount, "###,###,###,##0"))
                            .YearlyPremiumReceipts += TransferInAmount
                        End If

                        If (PaymentAmount > 0) AndAlso (.YearlyPremiumReceipts > PaymentAmount) Then Trace(CurrentYear, .Title & "- Premiums running total = " & FormatDollars(.YearlyPremiumReceipts, "###,###,###,##0"))
                    End If

                Case 62
                    ' Code 62 takes the same CollectPayins route as code 12, with TransCode passed
                    ' through unchanged.
                    contribute = CollectPayins(TransCode, CurrentYear, AcctObject, CurrentPayOutBalance, CurrentPayOutTarget)

            End Select

        End With
    End Function

End Module
