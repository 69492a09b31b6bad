' Moves money into and out of plan items for one forecast year and checks item settings before the
' year is calculated. CollectShortFallTaxPayment walks the year's source ranking and draws from
' each ranked account until the tax-payment balance, shared ByRef with the caller, reaches its
' target. CollectPayOutForShortfall grosses up a net shortfall into a taxed withdrawal from one
' account and adds the net amount to the payout balance. CollectDeposits posts scheduled deposits
' into an item's receipts and raises the cost-basis figures that the withdrawal gross-up later
' reads. The check routines report problems through UserErrorMsg and pass it the module-wide
' CalculationCancelled flag.
Option Strict Off
Option Explicit On

Partial Module ModuleCalculation2

    ''' <summary>
    ''' Balance and target are passed ByRef through to DoOneAccountTransaction for each ranked
    ''' account visited, so whatever that call changes is what the caller gets back.
    ''' </summary>
    Public Sub CollectShortFallTaxPayment(ByVal CurrentYear As Integer, ByRef CurrentTaxPaymentBalance As Decimal, ByRef CurrentTaxPaymentTarget As Decimal)
        Dim WorkingSourceRankList As ArrayList = Nothing
        Dim TransCode As Integer
        Dim aPlan As PlanItem
        TransCode = 60
        WorkingSourceRankList = ModuleSourceRankRoutines.GetSourceRankArrayList(CurrentYear)
        ' With no ranking for the year, nothing is drawn and both ByRef values come back as they
        ' were passed.
        If Not WorkingSourceRankList Is Nothing Then
            For I As Integer = 0 To WorkingSourceRankList.Count - 1
                ' Each ranking entry holds its account in Asset. The double cast fails at run time
                ' if an entry is not a SourceRank or its Asset is not a PlanItem.
                aPlan = CType(CType(WorkingSourceRankList(I), SourceRank).Asset, PlanItem)
                DoOneAccountTransaction(aPlan, TransCode, CurrentYear, CurrentTaxPaymentBalance, CurrentTaxPaymentTarget, 0, False)
                ' The test runs after the transaction, so the first ranked account is always
                ' visited, even when the target was already met on entry. After that, ranking
                ' order decides which accounts are left untouched.
                If CurrentTaxPaymentTarget <= CurrentTaxPaymentBalance Then
                    Exit For
                End If
            Next I
        End If
    End Sub

    ''' <summary>
    ''' Returns the sum of deposits posted this year. It returns 0 when the owner is not alive, when
    ''' there are no deposits, or when any deposit is rejected, because each of those paths leaves
    ''' the Try before the total is assigned.
    ''' </summary>
    Private Function CollectDeposits(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem) As Decimal
        Dim PeriodicDepositAmount, TotalAmount As Decimal
        Try
            ' Exit Try jumps past the assignment of the result, so the function returns its
            ' default of 0.
            If Not Calculation.OwnerAlive(CurrentYear, CallerObject) Then Exit Try
            With CallerObject
                If .Deposits Is Nothing Then Exit Try
                For Each oDeposit As PlanItem In .Deposits.theCollection
                    With oDeposit
                        If Not .IgnoreNow Then
                            ' The indexed amount is computed for every deposit that is not
                            ' ignored, before its year window is checked.
                            PeriodicDepositAmount = IndexedAmount.GetCurrentIndexedItemAmount(CurrentYear, oDeposit, .DepositStartYear, CType(.DepositPeriodYears, Decimal), .DepositAmount, True)
                            If .DepositStartYear <= CurrentYear Then
                                ' A deposit is active from its start year through start plus
                                ' period minus one, and a period of 0 means it has no end.
                                ' Example: with start S and period 3, deposits post in S, S+1 and
                                ' S+2, but not in S+3.
                                If CurrentYear < (.DepositStartYear + .DepositPeriodYears) OrElse .DepositPeriodYears = 0 Then
                                    ' Rejections are thrown rather than returned, so the
                                    ' ForecasterException handler below marks the item and stops
                                    ' the remaining deposits in one place.
                                    Select Case CallerObject.ObjectType
                                        Case "pension"
                                            Throw New ForecasterException("You mistakenly specified a deposit to " & CallerObject.Title & ", but this pension can not accept deposits.")
                                        Case "annuity"
                                            If Not CallerObject.VariableAnnuity Then
                                                Throw New ForecasterException("You mistakenly specified a deposit to " & CallerObject.Title & ", but this annuity can not accept deposits.")
                                            End If
                                            ' A commencement year of 0 means none is set.
                                            ' Otherwise a deposit in or after that year is refused
                                            ' because the annuity has entered its distribution
                                            ' phase.
                                            If CallerObject.AnnuityCommencementYear <> 0 Then
                                                If CallerObject.AnnuityCommencementYear <= CurrentYear Then
                                                    Throw New ForecasterException("The variable annuity " & CallerObject.Title & " was annuitized in " & Format(CallerObject.AnnuityCommencementYear, "") & " and started its distribution phase. You have mistakenly specified a deposit to this annuity in " & Format(CurrentYear, "") & ".")
                                                End If
                                            End If
                                    End Select
                                    ' The balance shown is starting balance plus income and
                                    ' receipts, minus tax payments, transfers and net payout. The
                                    ' later balance traces repeat the same formula after the
                                    ' deposit is added.
                                    Trace(CurrentYear, CallerObject.Title & "- Current balance = " + FormatDollars(CallerObject.YearsStartingBalance + CallerObject.YearsIncome + CallerObject.YearsReceipts - CallerObject.YearsTaxPayments - CallerObject.YearsTransfers - CallerObject.YearsNetPayout, "###,###,###,##0"))
                                    CallerObject.YearsReceipts = CallerObject.YearsReceipts + PeriodicDepositAmount
                                    ' For a positive deposit, this is true only when receipts were
                                    ' already above zero before it. The running-total trace is
                                    ' therefore written only when it differs from the deposit just
                                    ' logged.
                                    Dim LoggedReceipts As Boolean = CallerObject.YearsReceipts > PeriodicDepositAmount
                                    ' IRA deposits flagged as adding to cost basis are after-tax.
                                    ' SetCurrentIraCostBasisAndBalanceAmounts receives True for
                                    ' these and False for pre-tax deposits.
                                    If CallerObject.ObjectType = "ira" AndAlso oDeposit.DepositAddsToCostBasis Then
                                        CallerObject.LogJournalEntry(CurrentYear, PeriodicDepositAmount, "Received after-tax contribution.")
                                        Trace(CurrentYear, CallerObject.Title & "- Received after-tax contribution = " + FormatDollars(PeriodicDepositAmount, "###,###,###,##0"))
                                        If LoggedReceipts Then
                                            Trace(CurrentYear, CallerObject.Title & "- Receipts running total = " + FormatDollars(CallerObject.YearsReceipts, "###,###,###,##0"))
                                        End If
                                        Trace(CurrentYear, CallerObject.Title & "- New balance = " + FormatDollars(CallerObject.YearsStartingBalance + CallerObject.YearsIncome + CallerObject.YearsReceipts - CallerObject.YearsTaxPayments - CallerObject.YearsTransfers - CallerObject.YearsNetPayout, "###,###,###,##0"))
                                        Calculation.SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear, PeriodicDepositAmount, CallerObject, True)
                                    ElseIf CallerObject.ObjectType = "ira" Then
                                        CallerObject.LogJournalEntry(CurrentYear, PeriodicDepositAmount, "Received pre-tax contribution.")
                                        Trace(CurrentYear, CallerObject.Title & "- Received pre-tax contribution = " + FormatDollars(PeriodicDepositAmount, "###,###,###,##0"))
                                        If LoggedReceipts Then
                                            Trace(CurrentYear, CallerObject.Title & "- Receipts running total = " + FormatDollars(CallerObject.YearsReceipts, "###,###,###,##0"))
                                        End If
                                        Trace(CurrentYear, CallerObject.Title & "- New balance = " + FormatDollars(CallerObject.YearsStartingBalance + CallerObject.YearsIncome + CallerObject.YearsReceipts - CallerObject.YearsTaxPayments - CallerObject.YearsTransfers - CallerObject.YearsNetPayout, "###,###,###,##0"))
                                        Calculation.SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear, PeriodicDepositAmount, CallerObject, False)
                                    Else
                                        CallerObject.LogJournalEntry(CurrentYear, PeriodicDepositAmount, "Deposit received.")
                                        Trace(CurrentYear, CallerObject.Title & "- Received deposit = " + FormatDollars(PeriodicDepositAmount, "###,###,###,##0"))
                                        If LoggedReceipts Then
                                            Trace(CurrentYear, CallerObject.Title & "- Receipts running total = " + FormatDollars(CallerObject.YearsReceipts, "###,###,###,##0"))
                                        End If
                                        Trace(CurrentYear, CallerObject.Title & "- New balance = " + FormatDollars(CallerObject.YearsStartingBalance + CallerObject.YearsIncome + CallerObject.YearsReceipts - CallerObject.YearsTaxPayments - CallerObject.YearsTransfers - CallerObject.YearsNetPayout, "###,###,###,##0"))
                                    End If
                                    ' CollectPayOutForShortfall subtracts
                                    ' CumulativeContributionValue from the annuity value to find
                                    ' the taxable part of a withdrawal, so every variable-annuity
                                    ' deposit must be added here.
                                    If CallerObject.ObjectType = "annuity" AndAlso CallerObject.VariableAnnuity Then
                                        CallerObject.CumulativeContributionValue = CallerObject.CumulativeContributionValue + PeriodicDepositAmount
                                        Trace(CurrentYear, CallerObject.Title & "- Cumulative contribution value increase = " + FormatDollars(PeriodicDepositAmount, "###,###,###,##0"))
                                        Trace(CurrentYear, CallerObject.Title & "- New cumulative contribution value = " + FormatDollars(CallerObject.CumulativeContributionValue, "###,###,###,##0"))
                                    End If
                                    If CallerObject.ObjectType = "account" Then
                                        ' Deposits add dollar for dollar to AdjustedCostBasis. The
                                        ' capital-gain gross-up in CollectPayOutForShortfall reads
                                        ' this basis to decide how much of a withdrawal is gain.
                                        If CallerObject.TaxNormalLongTermRealizedGains Then
                                            CallerObject.AdjustedCostBasis += PeriodicDepositAmount
                                            Trace(CurrentYear, CallerObject.Title & "- Adjusted cost basis increase = " + FormatDollars(PeriodicDepositAmount, "###,###,###,##0"))
                                            Trace(CurrentYear, CallerObject.Title & "- New cost basis = " + FormatDollars(CallerObject.AdjustedCostBasis, "###,###,###,##0"))
                                        End If
                                        If CallerObject.IrrevocableTrust Then
                                            ' OverAllIrrevocableTrustBasis is module-wide, so it
                                            ' accumulates deposits from every irrevocable-trust
                                            ' account, not just this one.
                                            Calculation.OverAllIrrevocableTrustBasis = Calculation.OverAllIrrevocableTrustBasis + PeriodicDepositAmount
                                            Trace(CurrentYear, CallerObject.Title & "- Received " + FormatDollars(PeriodicDepositAmount, "###,###,###,##0") & " resulting in new OverAllIrrevocableTrustBasis = " + FormatDollars(Calculation.OverAllIrrevocableTrustBasis, "###,###,###,##0"))
                                        End If
                                    End If
                                    TotalAmount += PeriodicDepositAmount
                                End If
                            End If
                        End If
                    End With
                Next oDeposit
            End With
            CollectDeposits = TotalAmount
        Catch SubError As ForecasterException
            CallerObject.DepositError = True
            Dim ErrMessage As String = SubError.Message
            ErrMessage &= vbNewLine & "Deposit was not made." & vbNewLine & "Plan results are in error."
            ' CalculationCancelled is handed to UserErrorMsg here and is not set directly, unlike
            ' in the two handlers below.
            UserErrorMsg(CurrentYear, ErrMessage, CallerObject, CalculationCancelled)
        Catch SubError As ApplicationException
            ' Unexpected failures are published, shown to the user, and set CalculationCancelled.
            ' The numbered suffix in the message tells the two handlers apart.
            ExceptionManager.Publish(SubError)
            ShowMsgBox(SubError.Message & vbNewLine & vbNewLine & "1. CollectDeposits.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            CalculationCancelled = True
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ShowMsgBox(ex.Message & vbNewLine & vbNewLine & "2. CollectDeposits.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            CalculationCancelled = True
        End Try
    End Function

    ''' <summary>
    ''' Draws from one account enough to cover, after tax, as much as possible of the gap between
    ''' CurrentPayOutTarget and CurrentPayOutBalance, then adds the net amount to
    ''' CurrentPayOutBalance and returns it. With SwitchToReturnWithAmount set, it returns the gross
    ''' withdrawal instead and skips the item's payout and tax totals, traces, journal and
    ''' accounting rows. It returns 0 whenever any gate below fails.
    ''' </summary>
    Public Function CollectPayOutForShortfall(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal CallerObject As PlanItem, Optional ByRef SwitchToReturnWithAmount As Boolean = False) As Decimal
        Dim WithdrawalAmount, WorkPayOutBalance, IncomeTaxAmount, NetPayoutAmount As Decimal
        Dim LastPayout As Boolean
        Dim IncomeTaxRate As Decimal
        Dim ShortfallPayout As String
        Dim FT As String
        Dim OD As OwnerDetails = Nothing
        Try
            ' FT is the prefix of the tax journal entry. The long-term-gains branch replaces it
            ' with capital-gain wording.
            Const MsgStart As String = "Tax payment due for "
            FT = MsgStart
            ' Nothing is drawn unless TestPayoutSources reports a nonzero result for the year.
            If TestPayoutSources(CurrentYear) <> 0 Then
                ' Only the remaining gap is drawn. If the balance already meets or exceeds the
                ' target, the function returns 0.
                WorkPayOutBalance = CurrentPayOutTarget - CurrentPayOutBalance
                If WorkPayOutBalance > 0 Then
                    ' The gap equals the whole target only when the balance is 0 on entry. That
                    ' case sets LastPayout, which drops the word "shortfall " from the journal
                    ' text below.
                    If WorkPayOutBalance = CurrentPayOutTarget Then
                        LastPayout = True
                    End If
                    With CallerObject
                        If .AccountIsSourceOfPayoutFunds Then
                            ' The owner details decide eligibility: the owner must be a source of
                            ' funds, and further down, the owner or the joint owner must be a
                            ' living person.
                            OD = ReturnOwnerDetailObject(CallerObject, True)
                            If OD.OwnerIsSourceOfFunds Then
                                If CurrentYear = 2029 Then CurrentYear = 2029
                                ' The owner checks are reached only when TestSpousesOfPlan reports
                                ' more than zero for the year.
                                If TestSpousesOfPlan(CurrentYear, True) > 0 Then
                                    Dim GoAhead As Boolean = False
                                    If OD.OwnerIsAPerson AndAlso Not OD.OwnerObject.Dead Then
                                        GoAhead = True
                                    End If
                                    If OD.JointOwnerIsAPerson AndAlso Not OD.JointOwnerObject.Dead Then
                                        GoAhead = True
                                    End If
                                    If GoAhead Then
                                        ' An account whose total balance is spent yearly never
                                        ' funds a shortfall, and Exit Try returns 0.
                                        If .ObjectType = "account" AndAlso .TotalBalanceIsSpentYearly Then Exit Try
                                        ' This defaults the beneficial owner to the owner before
                                        ' any amount is known, so the change stays even if nothing
                                        ' is withdrawn.
                                        If .CurrentBeneficialOwner = "" Then .CurrentBeneficialOwner = .Owner
                                        ' The withdrawal starts from the net gap, and the branches
                                        ' below gross it up so that roughly the gap remains after
                                        ' tax. Item types other than annuity and account keep the
                                        ' net figure.
                                        WithdrawalAmount = WorkPayOutBalance
                                        If .ObjectType = "annuity" Then
                                            Dim MaxWithdrawal As Decimal
                                            IncomeTaxRate = GetOrdinaryIncomeTaxRate(CurrentYear, CallerObject, True, False)
                                            ' CBasis here is the annuity's current value (start
                                            ' plus additions minus withdrawals). CBasis minus
                                            ' CumulativeContributionValue is the taxable gain.
                                            Dim CBasis As Decimal = .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals
                                            ' Example at rate 0.25 with a net gap of 3000: the
                                            ' full gross-up is 3000 / 0.75 = 4000, used when the
                                            ' gain is at least 4000. With value 10000 and
                                            ' contributions 9000, only the 1000 gain is taxed,
                                            ' giving 3000 + 1000 × 0.25 = 3250, capped at the
                                            ' value. With no gain, the net 3000 is drawn
                                            ' unchanged.
                                            If CBasis - .CumulativeContributionValue >= Math.Round((WithdrawalAmount / (1 - IncomeTaxRate))) Then
                                                WithdrawalAmount = Math.Round(WithdrawalAmount / (1 - IncomeTaxRate))
                                            ElseIf CBasis - .CumulativeContributionValue > 0 Then
                                                MaxWithdrawal = Math.Round(WithdrawalAmount + ((CBasis - .CumulativeContributionValue) * IncomeTaxRate))
                                                If CBasis >= MaxWithdrawal Then
                                                    WithdrawalAmount = MaxWithdrawal
                                                Else
                                                    WithdrawalAmount = CBasis
                                                End If
                                            End If
                                        ElseIf .ObjectType = "account" Then
                                            ' Tax-deferred accounts treat the whole withdrawal as
                                            ' ordinary income. At rate 0.2, a gap of 3000 becomes
                                            ' 3000 / 0.8 = 3750.
                                            If .TaxNormalDeferred Then
                                                IncomeTaxRate = GetOrdinaryIncomeTaxRate(CurrentYear, CallerObject, True, False)
                                                WithdrawalAmount = Math.Round(WithdrawalAmount / (1 - IncomeTaxRate))
                                            ElseIf .TaxNormalLongTermRealizedGains Then
                                                IncomeTaxRate = GetLongTermTaxRate(CurrentYear, CallerObject, True)
                                                Dim MaxWithdrawal As Decimal
                                                Dim CurrentValue As Decimal = .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals
                                                ' With no positive cost basis, the whole withdrawal
                                                ' is gain and is grossed up at the long-term rate.
                                                ' The journal prefix then says the entire amount is
                                                ' taxed.
                                                If .AdjustedCostBasis <= 0 Then
                                                    WithdrawalAmount = Math.Round(WithdrawalAmount / (1 - IncomeTaxRate))
                                                    FT = "Capital gain tax payment due for entire "
                                                ElseIf CurrentValue - .AdjustedCostBasis > 0 Then
                                                    ' Only the gain share (1 minus basis over value) is
                                                    ' taxed, so gross = net / (1 − rate × gain share).
                                                    ' Example: net 3000, rate 0.2, basis 6000, value
                                                    ' 10000 gives 3000 / 0.92 ≈ 3261, whose 40% gain
                                                    ' taxed at 20% is about 261. When the basis is at
                                                    ' least the value, neither branch applies and the
                                                    ' net gap is drawn without gross-up.
                                                    MaxWithdrawal = Math.Round(WithdrawalAmount / (1 - IncomeTaxRate + IncomeTaxRate * .AdjustedCostBasis / CurrentValue))
                                                    If CurrentValue >= MaxWithdrawal Then
                                                        WithdrawalAmount = MaxWithdrawal
                                                    Else
                                                        WithdrawalAmount = CurrentValue
                                                    End If
                                                    ' The capital-gain journal prefix names the
                                                    ' grossed-up amount that carries the gain.
                                                    FT = "Capital gain tax payment due for " & Format(WithdrawalAmount, "###,###,###,##0") & " of "
                                                End If
                                            End If
                                        End If
                                        ' The withdrawal never exceeds the account's current
                                        ' value. When the grossed-up amount is cut to that value,
                                        ' the net falls short of the gap and the payout balance
                                        ' stays below its target.
                                        If WithdrawalAmount > .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals Then
                                            WithdrawalAmount = .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals
                                        End If
                                        'Calculate ordinary income tax amount
                                        If WithdrawalAmount > 0 Then
                                            ' The tax charged comes from
                                            ' GetTaxAmountOnPayoutAndAdjustCostBasis, not from the
                                            ' rate used in the gross-up, and the net amount is
                                            ' derived from that tax.
                                            IncomeTaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, WithdrawalAmount, CurrentYear, CallerObject, False, Not SwitchToReturnWithAmount, -1)
                                            NetPayoutAmount = WithdrawalAmount - IncomeTaxAmount
                                            ' Int drops the fraction, so a balance of 5000 plus a
                                            ' net of 2999.60 becomes 7999. The balance is updated
                                            ' before the switch test, so it changes in both modes.
                                            CurrentPayOutBalance = Int(CurrentPayOutBalance + NetPayoutAmount)
                                            ' In this mode the caller gets the gross withdrawal
                                            ' back, and the item's payout and tax totals are left
                                            ' untouched.
                                            If SwitchToReturnWithAmount Then
                                                CollectPayOutForShortfall = WithdrawalAmount
                                                Exit Try
                                            End If
                                            .YearsNetPayout += NetPayoutAmount
                                            .YearsTaxPayments += IncomeTaxAmount
                                            ' LastPayout only changes the journal wording through
                                            ' ShortfallPayout. It does not change the amounts.
                                            If LastPayout Then
                                                ShortfallPayout = "" 'Done with this last!!!
                                            Else
                                                ShortfallPayout = "shortfall " 'Not done yet.
                                            End If
                                            Trace(CurrentYear, CallerObject.Title & "- Withdrawal for shortfall payout = " + FormatDollars(WithdrawalAmount, "###,###,###,##0"))
                                            ' A withdrawal with no tax gets a single "not taxed"
                                            ' journal line instead of the gross, tax and net trio.
                                            If IncomeTaxAmount > 0 Then
                                                Trace(CurrentYear, CallerObject.Title & "- Applied income tax rate = " + FormatPercent(IncomeTaxRate))
                                                Trace(CurrentYear, CallerObject.Title & "- Shortfall payout tax amount = " + FormatDollars(IncomeTaxAmount, "###,###,###,##0"))
                                                Trace(CurrentYear, CallerObject.Title & "- Net Shortfall payout = " + FormatDollars(NetPayoutAmount, "###,###,###,##0"))
                                                .LogJournalEntry(CurrentYear, WithdrawalAmount, ("Withdrawal for payout " & ShortfallPayout & "contribution"))
                                                .LogJournalEntry(CurrentYear, IncomeTaxAmount, FT & ShortfallPayout & "withdrawal")
                                                .LogJournalEntry(CurrentYear, NetPayoutAmount, ("Retiree Payout " & ShortfallPayout & "contribution"))
                                            Else
                                                .LogJournalEntry(CurrentYear, WithdrawalAmount, ("Withdrawal for payout " & ShortfallPayout & "contribution, not taxed"))
                                            End If
                                            ' The running total is traced only when earlier
                                            ' payouts already exist this year, that is, when it
                                            ' differs from this payout.
                                            If .YearsNetPayout > NetPayoutAmount Then
                                                Trace(CurrentYear, CallerObject.Title & "- Net payout running total = " + FormatDollars(.YearsNetPayout, "###,###,###,##0"))
                                            End If
                                            Trace(CurrentYear, .Title & "- Total added to retirement expense pool = " + FormatDollars(NetPayoutAmount, "###,###,###,##0"))
                                            Trace(CurrentYear, .Title & "- Retirement expense pool funded balance is = " + FormatDollars(CurrentPayOutBalance, "###,###,###,##0"))
                                            Trace(CurrentYear, .Title & "- Retirement expense pool current target balance = " + FormatDollars(CurrentPayOutTarget, "###,###,###,##0"))
                                            'Accountability
                                            If CollectingWithdrawalAccounting Then
                                                If .AccountIsSourceOfPayoutFunds Then
                                                    WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("", ""))
                                                    TotalWithdrawalAmount += WithdrawalAmount
                                                    If IncomeTaxAmount <= 0 Then
                                                        WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Withdrawal For Expenses From " & .Title & ", No Tax Due", FormatDollars(WithdrawalAmount, "###,###,###,##0")))
                                                    Else
                                                        WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Withdrawal For Expenses From " & .Title, FormatDollars(WithdrawalAmount, "###,###,###,##0")))
                                                        WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Tax Paid For Withdrawal From " & .Title, FormatDollars(IncomeTaxAmount, "###,###,###,##0")))
                                                        WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Net Expenses Payout From " & .Title, FormatDollars(NetPayoutAmount, "###,###,###,##0")))
                                                    End If
                                                End If
                                            End If
                                            ' In normal mode the return value is the net amount
                                            ' that was added to CurrentPayOutBalance.
                                            CollectPayOutForShortfall = NetPayoutAmount
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End With
                End If
            End If

        Catch ex As Exception
            ' Any failure is published, shown, and cancels the calculation, and the function
            ' returns whatever had been assigned so far.
            ExceptionManager.Publish(ex)
            ShowMsgBox(ex.Message & vbNewLine & vbNewLine & "1. CollectForPayOutShortfall.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            CalculationCancelled = True
        End Try
    End Function

    ''' <summary>
    ''' Reports at most one settings conflict per call, because the ElseIf chain stops at the first
    ''' match. A second problem on the same item shows only after the first is corrected.
    ''' </summary>
    Public Sub TestAssetAccountSpecifications(ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem)
        Dim ErrMessage As String
        Dim X As Integer
        ' Outside the development environment, a missing collection makes its Count read fail
        ' silently, leaving that count at 0 and treating the item as having none. Inside the
        ' development environment, the error is raised.
        If Not InDevEnv Then On Error Resume Next
        With CallerObject
            X = .Beneficiaries.Count
            Dim Y As Integer = .Transfers.Count
            Dim Z As Integer = .Payouts.Count
            ' The first five checks are conflicts with "Total Balance Is Spent Yearly"; the checks
            ' after them concern irrevocable trusts and third-party ownership.
            If .TotalBalanceIsSpentYearly AndAlso X > 0 Then
                ErrMessage = "You mistakenly have added beneficiaries to an account you specified as ""Total Balance Is Spent Yearly"". These beneficiaries will never receive any benefits."
                ErrMessage = ErrMessage & "  The account title is """ & .Title & """."
                UserErrorMsg(CurrentYear, ErrMessage, CallerObject, CalculationCancelled)
            ElseIf CallerObject.TotalBalanceIsSpentYearly AndAlso Y > 0 Then
                ErrMessage = "You mistakenly have added money transfer instructions to an account you specified as ""Total Balance Is Spent Yearly"". These money tranfers will never be made."
                ErrMessage = ErrMessage & "  The account title is """ & .Title & """."
                UserErrorMsg(CurrentYear, ErrMessage, CallerObject, CalculationCancelled)
            ElseIf CallerObject.TotalBalanceIsSpentYearly AndAlso Z > 0 Then
                ErrMessage = "You mistakenly have added withdrawal instructions to an account you specified as ""Total Balance Is Spent Yearly"". These payouts will never be made."
                ErrMessage = ErrMessage & "  The account title is """ & .Title & """."
                UserErrorMsg(CurrentYear, ErrMessage, CallerObject, CalculationCancelled)
            ElseIf CallerObject.TotalBalanceIsSpentYearly AndAlso CallerObject.WithdrawalsForPlanPayoutAreUnrestricted Then
                ErrMessage = "You mistakenly have specified ""Withdrawals For Plan Payout Are Unrestricted"" in an account you specified as ""Total Balance Is Spent Yearly"". This account will never contribute to the requested plan payout."
                ErrMessage = ErrMessage & "  The account title is """ & .Title & """."
                UserErrorMsg(CurrentYear, ErrMessage, CallerObject, CalculationCancelled)
            ElseIf CallerObject.TotalBalanceIsSpentYearly AndAlso CallerObject.WithdrawalsForPlanPayoutAsSpecified Then
                ErrMessage = "You mistakenly have specified ""Withdrawals For Plan Payout As Specified"" in an account you specified as ""Total Balance Is Spent Yearly"". This account will never contribute to the requested plan payout."
                ErrMessage = ErrMessage & "  The account title is """ & .Title & """."
                UserErrorMsg(CurrentYear, ErrMessage, CallerObject, CalculationCancelled)
            ElseIf CallerObject.IrrevocableTrust AndAlso CallerObject.WithdrawalsForPlanPayoutAreUnrestricted Then
                ErrMessage = "You mistakenly have specified ""Withdrawals For Plan Payout Are Unrestricted"" in an account you specified as an ""Irrevocable Trust"". This account will never contribute to the requested plan payout."
                ErrMessage = ErrMessage & "  The account title is """ & .Title & """."
                UserErrorMsg(CurrentYear, ErrMessage, CallerObject, CalculationCancelled)
            ElseIf CallerObject.IrrevocableTrust AndAlso CallerObject.JointTrustTerminating Then
                ErrMessage = "You mistakenly have specified ""Joint Trust Converting To Family Trust"" in an account you specified as an ""Irrevocable Trust"". This account will not be handled correctly."
                ErrMessage = ErrMessage & "  The account title is """ & .Title & """."
                UserErrorMsg(CurrentYear, ErrMessage, CallerObject, CalculationCancelled)
            ElseIf Not CallerObject.IrrevocableTrust AndAlso CallerObject.Owner = "Third Party" Then
                ErrMessage = "You mistakenly have specified ""Third Party"" as owner of an account that is not specified as an ""Irrevocable Trust"". This account will not be handled correctly."
                ErrMessage = ErrMessage & "  The account title is """ & .Title & """."
                UserErrorMsg(CurrentYear, ErrMessage, CallerObject, CalculationCancelled)
            End If
        End With
    End Sub

    ''' <summary>
    ''' Sums ExpensesReductionRate over every spouse who died in the previous year. A spouse dying
    ''' in year N therefore reduces expenses only in year N + 1, and two such spouses add their
    ''' rates together.
    ''' </summary>
    Public Function TestExpensesReduction(ByVal CurrentYear As Integer) As Decimal
        ' Static keeps the sum between calls. Together with the module-level
        ' LastCurrentYearExpensesReduction, it caches one result per year, so later calls in the
        ' same year return the first result without rereading Persons.
        Static ExpensesReduction As Decimal
        Dim PersonList As PlanItem
        If LastCurrentYearExpensesReduction = CurrentYear Then
            TestExpensesReduction = ExpensesReduction
        Else
            LastCurrentYearExpensesReduction = CurrentYear
            ExpensesReduction = 0
            PersonList = ObjectRoutines.Persons
            ' When there is no Persons list, the function returns 0, and the cached sum, already
            ' reset, also gives 0 for later calls in that year.
            If Not PersonList Is Nothing Then
                For Each aPerson As PlanItem In PersonList.theCollection
                    If aPerson.IsASpouse AndAlso CurrentYear - 1 = aPerson.DeathYear Then
                        ExpensesReduction += aPerson.ExpensesReductionRate
                    End If
                Next aPerson
                TestExpensesReduction = ExpensesReduction
            End If
        End If
    End Function

    ''' <summary>
    ''' Income in long-term-gains accounts is not taxed here. Other income is taxed at the ordinary
    ''' rate and cut to whole dollars, for example 1234 at 0.22 gives Round(271.48) = 271. Zero or
    ''' negative amounts return 0 without looking up a rate.
    ''' </summary>
    Public Function GetTaxAmountOnIncome(ByVal CurrentYear As Integer, ByVal Amount As Decimal, ByVal CallerObject As PlanItem) As Decimal
        Dim IncomeTaxRate As Decimal
        If Amount <= 0 Then
            GetTaxAmountOnIncome = 0
        Else
            With CallerObject
                If .TaxNormalLongTermRealizedGains Then
                    GetTaxAmountOnIncome = 0
                Else
                    IncomeTaxRate = GetOrdinaryIncomeTaxRate(CurrentYear, CallerObject, False, False)
                    GetTaxAmountOnIncome = Int(Math.Round(Amount * IncomeTaxRate))
                End If
            End With
        End If
    End Function

    ''' <summary>
    ''' Chooses between single life expectancy and joint life expectancy with a spouse, always
    ''' setting the two option flags as an opposite pair. Joint is chosen only when the beneficiary
    ''' resolves to a spouse and the owner is more than 10 years older.
    ''' </summary>
    Private Sub TestLifeExpectancyOptions(ByVal CurrentYear As Integer, ByVal myObject As PlanItem)

        Dim CurrentOwnerAge, CurrentBeneficiaryAge As Integer
        Dim IsJoint As Boolean
        Dim ErrMessage As String = ""

        With myObject
            Dim CurrentOwnerObject As PlanItem = ReturnNamedObject(.Owner)
            If Not CurrentOwnerObject Is Nothing Then
                ' Ages are year differences only and ignore the month and day of birth.
                CurrentOwnerAge = CurrentYear - Year(CurrentOwnerObject.BirthDate)
            Else
                ' A missing owner is reported and the item is marked dormant this year, but the
                ' routine continues with an owner age of 0. That age can never exceed the
                ' beneficiary's by more than 10, so the joint option cannot be chosen.
                UserErrorMsg(CurrentYear, "You have mistakenly omitted the owner of " & .Title & ".", myObject, CalculationCancelled)
                .AccountIsDormantInYear = CurrentYear
            End If

            ' The lookup with 2 is tried first, and the lookup with 1 is used only when it finds
            ' nothing. If the first lookup finds an object, this routine leaves both option flags
            ' as they were.
            Dim BeneficiaryObject As PlanItem = Calculation.ReturnBeneficiaryObject(CurrentYear, myObject, False, 2)
            If BeneficiaryObject Is Nothing Then
                BeneficiaryObject = Calculation.ReturnBeneficiaryObject(CurrentYear, myObject, False, 1)
                If Not BeneficiaryObject Is Nothing Then
                    ' The beneficiary named by BeneficiaryName may be a person or another item.
                    ' For an item, the spouse test is applied to that item's owner instead.
                    Dim AnObject1 As PlanItem = ReturnNamedObject(BeneficiaryObject.BeneficiaryName)
                    Dim AnObject2 As PlanItem
                    If AnObject1 Is Nothing Then
                        ErrMessage = "Can't find the beneficiary that you specified."
                    ElseIf AnObject1.ObjectType = "person" Then
                        If AnObject1.IsASpouse Then
                            IsJoint = True
                            CurrentBeneficiaryAge = CurrentYear - Year(AnObject1.BirthDate)
                        End If
                    Else
                        AnObject2 = ReturnNamedObject(AnObject1.Owner)
                        If Not AnObject2 Is Nothing Then
                            If AnObject2.ObjectType = "person" Then
                                If AnObject2.IsASpouse Then
                                    IsJoint = True
                                    CurrentBeneficiaryAge = CurrentYear - Year(AnObject2.BirthDate)
                                End If
                            End If
                        Else
                            ErrMessage = "Can't find owner of the beneficiary account that you specified as beneficiary."
                        End If
                    End If
                    ' On a lookup error, single life is used, unless UserErrorMsg has left the
                    ' calculation cancelled, in which case the flags are left untouched.
                    If Len(ErrMessage) > 0 Then
                        ErrMessage = ErrMessage & "  The IRA account title is """ & .Title & """."
                        UserErrorMsg(CurrentYear, ErrMessage, myObject, CalculationCancelled)
                        If CalculationCancelled Then Exit Sub
                        .SingleLifeExpectancyPayoutOption = True
                        .JointLifeExpectancyWithSpouseOption = False
                    Else
                        ' Example: an owner of 75 and a spouse of 64 differ by 11, giving joint
                        ' life. At exactly 10 years, or with a beneficiary that is not a spouse,
                        ' single life is used.
                        If IsJoint AndAlso (CurrentOwnerAge - CurrentBeneficiaryAge) > 10 Then
                            .SingleLifeExpectancyPayoutOption = False
                            .JointLifeExpectancyWithSpouseOption = True
                        Else
                            .SingleLifeExpectancyPayoutOption = True
                            .JointLifeExpectancyWithSpouseOption = False
                        End If
                    End If
                Else
                    ' When neither lookup finds a beneficiary, single life expectancy is the
                    ' default.
                    .SingleLifeExpectancyPayoutOption = True
                    .JointLifeExpectancyWithSpouseOption = False
                End If
            End If
        End With
    End Sub

End Module
