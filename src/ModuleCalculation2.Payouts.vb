Partial Module ModuleCalculation2

    ''' <summary>
    ''' Adds the after-tax payouts of this item's active withdrawal instructions to the
    ''' retirement expense pool and returns that sum. It returns 0 on early exits and on errors.
    ''' When TransCode is 70 it is a test that moves no money.
    ''' </summary>
    Public Function CollectPayouts(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal CallerObject As PlanItem) As Decimal
        'Collects the sum of the plan's desired contributions and payouts.
        'This is the total contribution toward the retirement year's or the current working year's cash flow needs.
        'This function returns the amount contributed toward the cash flow.

        'The sum goes into the pool of money for retirement expenses before any money is gathered from
        'the available accounts.  Moving this money into the retirement expense pool reduces the amount required
        'from available sources.

        'It is different than the other collection routines since the desired contribution or payout amount is fixed.
        'The collection routines have variable targets that must be fitted to the available assets of different
        'size and at different availability in the priority schedule.

        Dim TaxMsg2 As String = ""
        Dim myErrorMessage As String = ""
        Dim m As Decimal
        Dim TaxRate As Decimal
        Dim PayoutTotal As Decimal

        Dim PayList As PlanItem
        Dim Payout As PlanItem

        Dim ExpenseAmount As Decimal

        Try
            'First set return variable; this function returns the total
            'added to the retirement expense pool.
            CollectPayouts = 0

            With CallerObject
                'Get the list of payouts for this object -
                PayList = .Payouts
                ' No instructions means nothing to collect, and the function returns 0.
                If PayList Is Nothing OrElse PayList.Count = 0 Then Exit Function

                'Skip all this if the current year is before the first year any payout can happen.
                If TestPayoutSources(CurrentYear) = 0 Then Exit Function

                ' No payouts are taken once the owner has died; the function returns 0.
                If Calculation.OwnerAlive(CurrentYear, CallerObject) = False Then Exit Function

                ' Accounts that spend their whole balance every year never pay out here and
                ' return 0.
                If .ObjectType = "account" AndAlso .TotalBalanceIsSpentYearly Then Exit Function

                Dim Neededamount As Decimal
                ' This value is used only in journal text. Zero or less means the pool is
                ' already funded.
                Neededamount = CurrentPayOutTarget - CurrentPayOutBalance

                ' An empty beneficial owner is set to the owner, and the change stays on the
                ' item.
                If .CurrentBeneficialOwner = "" Then
                    .CurrentBeneficialOwner = .Owner
                End If

                'Limit the withdrawals to the currently available balance.
                Dim AvailableBalance As Decimal
                ' This balance is taken once, before any instruction runs, and is not lowered
                ' as instructions pay out. Percentages therefore apply to the balance at the
                ' start of the sequence. With 10,000 available, two 50% instructions take
                ' 5,000 each, and 50% followed by 100% adds up to 150% and throws below.
                AvailableBalance = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

                ' The totals restart on every call, so the 100% limit and the full-sweep case
                ' apply within one item and one year.
                .MoveoutPercentageTotal = 0
                .MoveoutAmountTotal = 0

                ' Instructions run in collection order. The percentage total, the income-only
                ' gain and the overdraft test all depend on what earlier instructions in this
                ' loop have already done.
                For Each Payout In PayList.theCollection
                    If Payout.IgnoreNow Then Continue For
                    m = 0

                    'Ways to specify a payout:
                    'A) specify the amount in money terms
                    'B) specify percentage of the balance
                    'C) sweep the whole available balance
                    'D) remove accrued income, or the net realized gain of a long-term account

                    Dim PayoutAmount As Decimal
                    ' The indexed amount is worked out before the year-window tests. It is
                    ' used only when PayoutAmount is positive.
                    PayoutAmount = IndexedAmount.GetCurrentIndexedItemAmount(CurrentYear, Payout, Payout.PayoutStartYear, Payout.PayoutPeriodYears, Payout.PayoutAmount, True)

                    'Skip any item that can't fire yet.
                    If CurrentYear < Payout.PayoutStartYear AndAlso Payout.PayoutStartYear <> 0 Then Continue For

                    'Skip any item that has exceeded its last possible date
                    If CurrentYear >= Payout.PayoutStartYear + Payout.PayoutPeriodYears AndAlso Payout.PayoutPeriodYears <> 0 Then Continue For

                    ' TransCode 70 only probes whether this source would pay. It returns at
                    ' the first instruction that is inside its year window, before the
                    ' allowed-source and balance checks, and changes nothing. Income-only
                    ' instructions report NetRealizedGain; all other instructions report -1.
                    If TransCode = 70 Then
                        'Just report the amount of the needed withdrawal from this source.
                        'Dont do the withdrawal. This is a "test only" function.
                        If Payout.PayoutIncomeOnly Then
                            CollectPayouts = .NetRealizedGain
                            Exit Function
                        Else
                            CollectPayouts = -1
                            Exit Function
                        End If
                    End If

                    ModuleTraceFile.Trace(CurrentYear, .Title & "- --Starting Withdrawal Instruction--")
                    If Payout.PayoutIncomeOnly Then
                        If .TaxNormalLongTermRealizedGains Then
                            ModuleTraceFile.Trace(CurrentYear, .Title & "- Request to withdraw net realized gain only")
                        Else
                            ModuleTraceFile.Trace(CurrentYear, .Title & "- Request to withdraw income only")
                        End If
                    ElseIf Payout.SweepBalance Then
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Request to sweep balance and withdraw all available")
                    Else
                        If Payout.PayoutPercent > 0 Then
                            ModuleTraceFile.Trace(CurrentYear, .Title & "- Request to withdraw percentage amount")
                        Else
                            If (Payout.PayoutAmount > 0) Then
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Request to withdraw specific amount")
                            End If
                        End If
                    End If

                    'Test for withdrawal type allowed before doing any withdrawals from this account
                    If .WithdrawalsForPlanPayoutNotAllowed Then
                        'Check for error. No withdrawals allowed from this source
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Attempted withdrawal not allowed by specification of this account")
                        ' The journal entry is written before throwing, so the item's journal
                        ' shows the refused attempt.
                        .LogJournalEntry(CurrentYear, 0, "Attempted withdrawal of funds not allowed by specification of this account.")

                        myErrorMessage = "You have mistakenly specified a withdrawal from " & .Title & " ln " & CurrentYear
                        myErrorMessage = myErrorMessage & ", but withdrawals from this account are specified by you as not allowed."
                        myErrorMessage = myErrorMessage & vbNewLine & "Please correct."
                        Throw New ForecasterException(myErrorMessage)
                    End If

                    ' Payouts are refused before the plan's payout start year, even when the
                    ' instruction's own window has opened.
                    If CurrentYear < ObjectRoutines.Parameters.PlanPayoutStartYear Then
                        'This item is trying a payout before the start of the plan's retirement
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Attempted withdrawal of funds before you retire")
                        .LogJournalEntry(CurrentYear, 0, "Attempted withdrawal of funds before you retire, no withdrawals were done.")

                        myErrorMessage = myErrorMessage & "You have mistakenly specified a withdrawal instruction for the account " & .Title & " for " & CurrentYear
                        myErrorMessage = myErrorMessage & ", which is before you retire."

                        myErrorMessage = myErrorMessage & ControlChars.NewLine & ControlChars.NewLine
                        myErrorMessage = myErrorMessage & "Withdrawals are put into the pool of money that is collected to cover your retirement living expenses. If you are not yet retired (in the plan's calculations) then there is no need for these funds to be withdrawn for retirement living expenses."

                        myErrorMessage = myErrorMessage & ControlChars.NewLine & ControlChars.NewLine
                        myErrorMessage = myErrorMessage & "In each of your retirement year calculations, the plan collects the sum of the plan's withdrawals. The sum is put into the plan's pool of money for retirement living expenses before any money is gathered from available accounts. This reduces the balance required to be collected from the available accounts."

                        myErrorMessage = myErrorMessage & ControlChars.NewLine
                        Throw New ForecasterException(myErrorMessage)
                    End If

                    Dim ErrorMessage As String
                    'Test for incorrect sources of withdrawals
                    Select Case .ObjectType
                        Case "account"
                            If .TotalBalanceIsSpentYearly Then
                                myErrorMessage = "You mistakenly specified a withdrawal from " & .Title & " in " & CurrentYear & ", but total balance is spent yearly so there is never money to withdraw."
                                Throw New ForecasterException(myErrorMessage)
                            End If
                        Case "pension"
                            ErrorMessage = "You mistakenly specified a withdrawal from " & .Title & " in " & CurrentYear & ", but this source can not do withdrawals."
                            Throw New ForecasterException(ErrorMessage)
                        Case "annuity"
                            ' Only variable annuities can take withdrawals.
                            If .VariableAnnuity = False Then
                                'Check for error - this source can not do withdrawals.
                                ErrorMessage = "You mistakenly specified a withdrawal from " & .Title & " in " & CurrentYear & ", but this source can not do withdrawals."
                                Throw New ForecasterException(ErrorMessage)
                            End If
                            ' A commencement year of 0 means the annuity is never annuitized.
                            ' From the commencement year on, withdrawals are refused.
                            If .AnnuityCommencementYear <> 0 AndAlso .AnnuityCommencementYear <= CurrentYear Then
                                'Withdrawal from a variable annuity that has annuitized
                                Throw New ForecasterException("The variable annuity " & .Title & " was annuitized in " & Format(.AnnuityCommencementYear, "") & " and started its distribution phase. You have mistakenly specified a withdrawal from this source in " & Format(CurrentYear, "") & ".")
                            End If
                    End Select

                    If Payout.PayoutIncomeOnly Then
                        ' A long-term account needs a positive realized-gain percentage before
                        ' it can pay out income only.
                        If .TaxNormalLongTermRealizedGains AndAlso .RealizedGainPercentage <= 0 Then
                            Dim Msg1 As String

                            'This plan is incorrectly specifying a LT account's principal withdrawal instruction.
                            'This causes the program to run into a situation where this error is encountered.
                            'The solution is to edit the account that is having the principal withdrawals instructions
                            'specified for it, setting the correct "portion being realized capital gain" parameter
                            'of the account being edited. All income distributions need this "% realized capital gain"
                            'parameter set or the program will crash when handling any distributions.

                            Msg1 = LongTermWithdrawalErrorMessage(.Title, "Withdraw Income Only", "withdrawal")

                            ' Sample-file tests log this and carry on instead of stopping the
                            ' run.
                            If TestBaseSampleFiles.DoTestBaseSampleFiles Then
                                Console.WriteLine(Msg1 & vbNewLine & "Test: " & TestBaseSampleFiles.BaseSampleFileName)
                            Else
                                Throw New ForecasterException(Msg1)
                            End If
                        ElseIf .TaxNormalLongTermRealizedGains Then
                            'This asset needs to pay out some amount of its net realized gain.
                            If .NetRealizedGain <= 0 Then
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Zero net realized gain at attempted withdrawal, no withdrawal was done")
                                .LogJournalEntry(CurrentYear, 0, "Zero net realized gain at attempted withdrawal, no withdrawal was done.")
                                Continue For 'No net realized gain available, continue looking at other instructions
                            Else
                                ' The gain is used up by zeroing it. A second income-only
                                ' instruction in the same year then finds zero and is skipped.
                                m = .NetRealizedGain
                                .NetRealizedGain = 0
                                .MoveoutAmountTotal += 0
                            End If
                        Else
                            'By converting to net prior year capital gains treatment, the old withdrawal of 
                            'accrued income or of net realized income applies to only existing years income.
                            If .YearsIncome > 0 Then
                                'Account has accrued income this year
                                'This asset must pay out income or convert to cash its accrued income
                                m = .YearsIncome
                                ' Only non-long-term accounts count the income in
                                ' MoveoutAmountTotal. A later 100% instruction is then not
                                ' treated as a full sweep.
                                .MoveoutAmountTotal += m
                            Else
                                'no income available
                                ModuleTraceFile.Trace(CurrentYear, .Title & "- Zero income at attempted withdrawal, no withdrawal was done")
                                .LogJournalEntry(CurrentYear, 0, "Zero income at attempted withdrawal, no withdrawal was done.")
                                Continue For 'No income this year, go look at other instructions
                            End If
                        End If
                    End If

                    ' In simulation runs an empty account skips the instruction silently. In
                    ' sample-file tests the message goes to the console and the withdrawal
                    ' still goes ahead.
                    If AvailableBalance <= 0 Then
                        'No money in account
                        If Globals.RunningMonteCarlo OrElse Globals.RunningDecisionRules OrElse Globals.RunningMarketSim Then
                            Continue For
                        End If
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Attempted withdrawal of funds when no balance is available")
                        .LogJournalEntry(CurrentYear, 0, "Zero balance at attempted withdrawal, no withdrawals were done.")

                        Dim Msg1 As String
                        Msg1 = "You have mistakenly specified a withdrawal from " & CallerObject.Title
                        Msg1 = Msg1 & " in " & CurrentYear & ","
                        Msg1 = Msg1 & vbNewLine & "when no balance is available."
                        If TestBaseSampleFiles.DoTestBaseSampleFiles Then
                            Console.WriteLine(Msg1 & vbNewLine & "Test: " & TestBaseSampleFiles.BaseSampleFileName)
                        Else
                            Throw New ForecasterException(Msg1)
                        End If
                    End If

                    ' An instruction that is income-only and also sweep, percent or fixed ends
                    ' up with the later branch's value in m.
                    If Payout.SweepBalance Then
                        'This asset will pay out all its current balance
                        m = AvailableBalance
                    ElseIf Payout.PayoutPercent > 0 Then
                        'This asset pays out a percentage (tested for earlier)
                        .MoveoutPercentageTotal += Payout.PayoutPercent

                        ' A total of exactly 100%, with no fixed or income amounts already
                        ' counted in this call, takes the whole balance so rounding leaves
                        ' nothing behind. Otherwise the share is rounded to whole dollars with
                        ' Decimal banker's rounding: 33.3% of 10,001 is 3,330.333, giving
                        ' 3,330, and a midpoint such as 2,500.5 gives 2,500.
                        If .MoveoutPercentageTotal = 1 AndAlso .MoveoutAmountTotal = 0 Then
                            'Special case - when the percentage in total is 1, then sweep the account.
                            m = AvailableBalance
                        Else
                            m = Math.Round(AvailableBalance * Payout.PayoutPercent, 0)
                        End If
                    End If

                    ' A positive fixed amount replaces any m set above by sweep or percent,
                    ' and the indexed value is used rather than the raw PayoutAmount. Only
                    ' Monte Carlo, decision-rule and market-sim runs cap it at the available
                    ' balance. In normal runs a too-large amount is stopped by the balance
                    ' test further down.
                    If Payout.PayoutAmount > 0 Then
                        m = PayoutAmount
                        If Globals.RunningMonteCarlo OrElse Globals.RunningDecisionRules OrElse Globals.RunningMarketSim Then
                            If m > AvailableBalance Then m = AvailableBalance 'Stops any overdrafts when evaluating MonteCarlo or DecisionRule instructions
                        End If
                        .MoveoutAmountTotal += m
                    End If

                    ' This check runs after the current percentage is added. The note about
                    ' the older 100% rule is added only when this instruction alone asks for
                    ' 100% or more.
                    If .MoveoutPercentageTotal > 1 Then
                        'Error. This source is paying out more than the entire account of this item.
                        ErrorMessage = "The sum of all withdrawal percentages specified from " & .Title & " in " & CurrentYear & " is " & ModuleSubRoutines.FormatPercent(.MoveoutPercentageTotal) & ", exceeding 100%. Withdrawal was not done."
                        If Payout.PayoutPercent >= 1 Then
                            ErrorMessage = ErrorMessage & ControlChars.NewLine & ControlChars.NewLine
                            ErrorMessage = ErrorMessage & "This could be because your plan might be using the old logic of using 100% to sweep last remaining money after prior withdrawals. A change has been made to how the program handles withdrawals specified by percentages."
                            ErrorMessage = ErrorMessage & ControlChars.NewLine & ControlChars.NewLine
                            ErrorMessage = ErrorMessage & "The old way applied the specified percentage to the remaining account balance, after any prior withdrawal was handled. So a final 100% always got whatever remained. "
                            ErrorMessage = ErrorMessage & ControlChars.NewLine & ControlChars.NewLine
                            ErrorMessage = ErrorMessage & "The new way applies the specified percentage to the beginning balance as it was at the start of the sequence of withdrawals. So a sequence of two withdrawal instructions for 50% and then 100% will generate an error, since they are asking for more than 100% in total."
                            ErrorMessage = ErrorMessage & ControlChars.NewLine & ControlChars.NewLine
                            ErrorMessage = ErrorMessage & "Use the new ""Sweep Balance"" withdrawal parameter to accomplish this objective."
                            ErrorMessage = ErrorMessage & ControlChars.NewLine & ControlChars.NewLine
                            ErrorMessage = ErrorMessage & "Browse on the Web to ""http://www.planner.example/newrule.html"" for more information."
                            ErrorMessage = ErrorMessage & vbNewLine & "####"
                        End If

                        Throw New ForecasterException(ErrorMessage)
                    End If

                    ' This overdraft test uses the running YearsTotalAdditions and
                    ' YearsTotalWithdrawals, not the AvailableBalance snapshot. A fixed amount
                    ' that fits the snapshot can still fail here once earlier instructions
                    ' have been paid.
                    If m > .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals Then
                        'Error. This source is trying to payout more than the account's balance
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Attempted withdrawal of " & FormatDollars(m, "###,###,###,##0") & " exceeds balance. Withdrawal was not done.")
                        .LogJournalEntry(CurrentYear, 0, "Attempted withdrawal of " & FormatDollars(m, "###,###,###,##0") & " exceeds balance. Withdrawal was not done.")

                        myErrorMessage = ""
                        myErrorMessage = myErrorMessage & "You have mistakenly specified more withdrawal amounts in " & CurrentYear & " than can be paid from " & .Title
                        myErrorMessage = myErrorMessage & ". Check each withdrawal's specified percentage or amount."
                        myErrorMessage = myErrorMessage & " Your plan results could change if all withdrawals were paid."

                        Throw New ForecasterException(myErrorMessage)
                    End If

                    ' Only positive amounts are journaled, taxed and added to the pool.
                    If m > 0 Then
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Current balance = " & FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout, "###,###,###,##0"))
                        ModuleTraceFile.Trace(CurrentYear, .Title & "- Withdrawal for retirement expenses = " & FormatDollars(m, "###,###,###,##0"))

                        .LogJournalEntry(CurrentYear, m, "Withdrawal for retirement expenses contribution")

                        Dim TaxIsDue As Decimal

                        'Test if this withdrawal generates a tax liability, if it does then take this into account. That is,
                        'pay this much of the withdrawal to taxes (or get it from an alternative source)

                        If .ObjectType = "ira" Then
                            'This is an IRA or similar
                            Dim NoPenaltyTax As Boolean
                            ' A 457 plan's distributions are always passed as free of penalty
                            ' tax, whatever the instruction says.
                            NoPenaltyTax = Payout.DistributionHasNoPenaltyTax Or .Normal457Plan
                            TaxIsDue = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, m, CurrentYear, CallerObject, NoPenaltyTax, True, -1D)
                            TaxRate = GetOrdinaryIncomeTaxRate(CurrentYear, CallerObject, False, True)
                        ' Paying out the net realized gain of a long-term account is not taxed
                        ' here.
                        ElseIf .ObjectType = "account" AndAlso .TaxNormalLongTermRealizedGains AndAlso Payout.PayoutIncomeOnly Then
                            TaxIsDue = 0
                        ElseIf .ObjectType = "account" AndAlso .TaxNormalLongTermRealizedGains Then
                            'Long term capital gains account monthly income withdrawals.
                            TaxIsDue = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, m, CurrentYear, CallerObject, False, True, -1D)
                            TaxRate = GetLongTermTaxRate(CurrentYear, CallerObject, True)
                        Else
                            TaxIsDue = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, m, CurrentYear, CallerObject, False, True, -1D)
                            TaxRate = GetOrdinaryIncomeTaxRate(CurrentYear, CallerObject, False, True)
                        End If

                        ' The tax is withheld from the withdrawal itself. For a 10,000
                        ' withdrawal with 2,200 tax, 7,800 goes to the expense pool and 2,200
                        ' is added to YearsTaxPayments. Both reduce the balance, so together
                        ' they use up the full 10,000.
                        If TaxIsDue > 0 Then
                            'The withdrawal generates a tax burden.
                            ExpenseAmount = m - TaxIsDue
                            .YearsTaxPayments += TaxIsDue
                            ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Applied tax rate = " & ModuleSubRoutines.FormatPercent(TaxRate))
                            ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Withdrawal tax amount = " & FormatDollars(TaxIsDue, "###,###,###,##0"))
                            ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Net Withdrawal payout = " & FormatDollars(ExpenseAmount, "###,###,###,##0"))

                            ' The running total is shown only when taxes were already recorded
                            ' earlier in the year.
                            If .YearsTaxPayments > TaxIsDue Then
                                ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Taxes running total = " & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
                            End If

                            .LogJournalEntry(CurrentYear, TaxIsDue, "Tax payment due for withdrawal")
                            TaxMsg2 = ""
                        Else 'no tax due on this withdrawal
                            ' With no tax due on an accrued-income withdrawal, all of the
                            ' year's tax payments so far are taken out of m. For example,
                            ' 5,000 of income with 800 of taxes already recorded this year
                            ' contributes 4,200.
                            If Payout.PayoutIncomeOnly AndAlso .TaxNormalLongTermRealizedGains = False Then
                                'Accrued Income Withdrawal is not counted for tax reasons here
                                ExpenseAmount = m - .YearsTaxPayments
                            Else
                                ExpenseAmount = m
                            End If

                            TaxMsg2 = ", not taxed"
                        End If

                        If Neededamount > 0 Then
                            .LogJournalEntry(CurrentYear, ExpenseAmount, "Net contribution toward " & Format(Neededamount, "###,###,###,##0") & " needed for retirement expenses" & TaxMsg2)
                        Else
                            .LogJournalEntry(CurrentYear, ExpenseAmount, "Net contribution toward retirement expenses already over funded" & TaxMsg2)
                        End If

                        .YearsNetPayout += ExpenseAmount

                        ' The running total is shown only when an earlier instruction this
                        ' year has already paid out.
                        If .YearsNetPayout > ExpenseAmount Then
                            ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Net payout running total = " & FormatDollars(.YearsNetPayout, "###,###,###,##0"))
                        End If

                        ModuleTraceFile.Trace(CurrentYear, .Title & "- New balance = " & FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout, "###,###,###,##0"))

                        'Now sum the amount added to the retirement expense pool from all sources
                        PayoutTotal += ExpenseAmount
                    End If

                Next Payout

                'Add the amount collected to the retirement expense pool balance.
                CurrentPayOutBalance = Int(CurrentPayOutBalance + PayoutTotal)

                If PayoutTotal > 0 Then
                    'Only report about these amounts if there is a contribution actually going 
                    'toward the accounts in the plan.
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Total added to retirement expense pool = " & FormatDollars(PayoutTotal, "###,###,###,##0"))
                    ' The funded balance was floored with Int before this trace, so 1,234.75
                    ' shows as 1,234.
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Retirement expense pool funded balance is = " & FormatDollars(CurrentPayOutBalance, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, .Title & "- Retirement expense pool current target balance = " & FormatDollars(CurrentPayOutTarget, "###,###,###,##0"))
                End If

                PayList = Nothing
                ' This is the unfloored sum of net payouts. It can be more than the rise in
                ' CurrentPayOutBalance by the dropped fraction.
                CollectPayouts = PayoutTotal
            End With

        Catch ex As ForecasterException
            ' Any ForecasterException ends the loop for this item. Amounts already gathered in
            ' this call are not added to CurrentPayOutBalance, and the function returns 0. The
            ' item is flagged with WithdrawalError, and the message goes through UserErrorMsg.
            CallerObject.WithdrawalError = True
            Dim Msg As String
            Msg = ex.Message
            Msg = Msg & vbNewLine & "Withdrawal was not made." & vbNewLine & "Plan results are in error."
            UserErrorMsg(CurrentYear, Msg, CallerObject, Globals.CalculationCancelled)
        Catch ex As ApplicationException
            ' Errors that are not data errors are published and cancel the whole calculation.
            ' The function still returns 0.
            ExceptionManager.Publish(ex)
            ShowMsgBox(ex.Message & vbNewLine & vbNewLine & "1. CollectPayouts.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Globals.CalculationCancelled = True
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            ShowMsgBox(ex.Message & vbNewLine & vbNewLine & "2. CollectPayouts.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Globals.CalculationCancelled = True
        End Try
    End Function

    ''' <summary>
    ''' Builds the message for an income instruction on a long-term account whose distribution
    ''' parameters are missing. InstructionType is used both in the heading and in the sentence
    ''' that names the instruction.
    ''' </summary>
    Public Function LongTermWithdrawalErrorMessage(ByVal AccountTitle As String, ByVal InstructionLabel As String, ByVal InstructionType As String) As String
        Dim Msg As String = ""
        Msg = Msg & "Error in a " & InstructionType & " instruction. "
        Msg = Msg & "Your long-term capital gain account, """ & AccountTitle & """ has "
        Msg = Msg & "a """ & InstructionLabel & """ " & InstructionType & " instruction specified. "

        Msg = Msg & vbNewLine & vbNewLine
        Msg = Msg & "But the parameters of the account's income distribution are not "
        Msg = Msg & "specified in the long-term capital gain account definition. "

        Msg = Msg & vbNewLine & vbNewLine
        Msg = Msg & "Factors such as the amount of a qualified dividend or the amount of a "
        Msg = Msg & "long-term gain distribution affect the taxes and the after-tax amount available "
        Msg = Msg & "for this instruction. "
        Msg = Msg & "Please edit your account to define these distribution parameters."

        Msg = Msg & vbNewLine & vbNewLine
        Msg = Msg & "Browse on the Web to"
        Msg = Msg & vbNewLine
        Msg = Msg & """http://www.planner.example/kbrealizedgain.html"""
        Msg = Msg & vbNewLine
        Msg = Msg & "for more information."
        Msg = Msg & vbNewLine
        Return Msg
    End Function

    ''' <summary>
    ''' For each transfer from an IRA into a Roth IRA or Roth 401k, copies the destination's IRA
    ''' tax-source options onto the transfer, so the distribution's income tax is paid.
    ''' Destinations are looked up by title; missing or non-IRA destinations are skipped.
    ''' Returns True if any transfer was rewritten, even when the values were already the same.
    ''' </summary>
    Function FixupRothConversionData() As Boolean
        'This routine fixes the initial Roth IRA data that is set up originally
        'in version 4.3.1 (in the summer of 2008).
        'When specifying a regular IRA distribution to a Roth destination account
        'the income tax of the distribution is not paid. This routine fixes the
        'transfer instructions so that income tax will be paid when the distribution
        'takes place. They first year of originating the data, the distribution was
        'kept out of the income tax calculation.

        Dim Destination As PlanItem
        Dim Transfers As PlanItem
        Dim Transfer As PlanItem
        Dim RetVal As Boolean = False
        Dim IRAList As PlanItem = ObjectRoutines.IRAs
        If IRAList Is Nothing OrElse IRAList.Count = 0 Then Return RetVal

        For Each Source As PlanItem In IRAList.theCollection
            Transfers = Source.Transfers
            If Transfers Is Nothing OrElse Transfers.Count = 0 Then Continue For
            For Each Transfer In Transfers.theCollection
                Destination = ObjectRoutines.ReturnNamedObject(Transfer.DestinationTitle)
                If Destination Is Nothing Then Continue For
                If Destination.ObjectType <> "ira" Then Continue For

                If Destination.RothIRA OrElse Destination.Roth401kPlan Then
                    'This subroutine updates IRA plan data setup in version 4.3.1 in the Summer of 2008.
                    'Tax wasn't paid for the conversion into the Roth IRA/401k sources.
                    'This action fixed the data.
                    Transfer.IRATaxFromOtherSourceOption = Destination.IRATaxFromOtherSourceOption
                    Transfer.IRATaxFromIRAFundsOption = Destination.IRATaxFromIRAFundsOption
                    Transfer.IRATaxFromSelectedAccountOption = Destination.IRATaxFromSelectedAccountOption
                    Transfer.IRATaxSourceTitle = Destination.IRATaxSourceTitle
                    Transfer.IRATaxSpecifiedTaxRate = Destination.IRATaxSpecifiedTaxRate
                    RetVal = True
                End If

            Next Transfer
        Next Source

        Return RetVal
    End Function

    ''' <summary>
    ''' Returns the tax still to be taken out of the distribution itself. A Roth destination is
    ''' always passed as penalty-free. DestinationObject must be set, because its Roth flags are
    ''' read without a check.
    ''' </summary>
    Function IraDistribtionTaxDue(ByVal Amount As Decimal, ByVal TransferDetails As TransferDetails, Optional ByVal NoPenaltyTax As Boolean = False) As Decimal
        Dim TransCode As Integer = TransferDetails.TransCode
        Dim CurrentYear As Integer = TransferDetails.CurrentYear
        Dim SourceObject As PlanItem = TransferDetails.SourceObject
        Dim DestinationObject As PlanItem = TransferDetails.DestinationObject
        Dim IraSpecifiedTaxRate As Decimal = TransferDetails.IRASpecifiedTaxRate
        Dim TaxIsDue As Decimal
        Dim myAccount As PlanItem
        Dim TaxPaymentPossible As Decimal

        TaxIsDue = 0
        TaxIsDue = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, Amount, CurrentYear, SourceObject, NoPenaltyTax OrElse DestinationObject.RothIRA OrElse DestinationObject.Roth401kPlan, True, IraSpecifiedTaxRate)

        ' A selected account pays as much of the tax as its balance allows, and shortfall
        ' sources cover the rest. With 3,000 due and 1,800 available, 1,800 is paid and
        ' recorded in IRATaxamountPaid. If the shortfall sources then gather 1,000, the
        ' remaining 200 is returned.
        If TransferDetails.IRATaxFromSelectedAccount Then
            myAccount = ObjectRoutines.ReturnNamedObject(TransferDetails.IRATaxSourceAccountTitle)
            If myAccount Is Nothing Then
                'Error. The cash source is not available.
                Throw New ForecasterException("Can't find " & TransferDetails.IRATaxSourceAccountTitle & ", IRA distribution tax not deducted.")
            End If

            'Try to get the tax amount due from the cash source
            TaxPaymentPossible = myAccount.YearsStartingBalance + myAccount.YearsIncome + myAccount.YearsReceipts - myAccount.YearsTaxPayments - myAccount.YearsTransfers - myAccount.YearsNetPayout

            Dim TaxReason As String
            If DestinationObject.RothIRA OrElse DestinationObject.Roth401kPlan Then
                TaxReason = "for a conversion rollover into a Roth account"
            Else
                TaxReason = "for an IRA distribution"
            End If

            If TaxIsDue <= TaxPaymentPossible Then
                'TaxPaymentPossible is greater than the tax amount.
                'Pay the whole amount now and reset TaxIsDue to 0

                ModuleTraceFile.Trace(CurrentYear, SourceObject.Title & ": " & myAccount.Title & " pays all the income tax " & TaxReason & " of " & FormatDollars(TaxIsDue, "###,###,###,##0"))
                'Pay the tax amount from the specified account
                myAccount.YearsTaxPayments += TaxIsDue
                myAccount.LogJournalEntry(CurrentYear, TaxIsDue, "Tax payment " & TaxReason)
                TransferDetails.IRATaxamountPaid = TaxIsDue
                TaxIsDue = 0
            ElseIf TaxPaymentPossible > 0 Then
                'TaxPaymentPossible is less than the tax amount but is positive amount.
                'Pay what is possible and reset TaxIsDue to the unpaid amount.
                ModuleTraceFile.Trace(CurrentYear, SourceObject.Title & ": " & myAccount.Title & " can pay the income tax " & TaxReason & " of only this much: " & FormatDollars(TaxPaymentPossible, "###,###,###,##0"))
                'Pay what is possible
                myAccount.YearsTaxPayments += TaxPaymentPossible
                myAccount.LogJournalEntry(CurrentYear, TaxPaymentPossible, "Partial tax payment " & TaxReason)
                TransferDetails.IRATaxamountPaid = TaxPaymentPossible
                'change the amount still needed
                TaxIsDue -= TaxPaymentPossible
            Else
                'Dont do anything here. TaxIsDue remains unchanged and is still needing payment
            End If

            If TaxIsDue > 0 Then
                'See if you can get the tax amount from the shortfall sources that are attached to the selected source.
                ModuleTraceFile.Trace(CurrentYear, SourceObject.Title & ": " & myAccount.Title & " is broke, tax amount due from shortfall sources is still " & FormatDollars(TaxIsDue, "###,###,###,##0"))
                Dim ShortFallAmount As Decimal = 0
                ' Whatever is left in ShortFallAmount after the call is subtracted. If it
                ' stays 0, the whole remainder is returned.
                CollectShortFallTaxPayment(CurrentYear, ShortFallAmount, TaxIsDue)  'This amount plus the current source's amount will reduce the distribution amount that is transfered
                TaxIsDue -= ShortFallAmount
            End If

        ElseIf TransferDetails.IRATaxFromOtherSource Then
            ' The tax is paid elsewhere, so nothing comes out of the distribution.
            TaxIsDue = 0
        Else
            'Tax is paid out of the distribution that is taken from the IRA account
        End If
        Return TaxIsDue
    End Function

    ''' <summary>
    ''' Asks the ranked sources in order to fund the year-end tax payment. It stops as soon as
    ''' the collected balance reaches the target, so lower-ranked sources are left alone.
    ''' </summary>
    Public Sub CollectExcessGiftTaxPayment(ByVal CurrentYear As Integer, ByRef CurrentTaxPaymentBalance As Decimal, ByRef CurrentTaxPaymentTarget As Decimal)
        Dim StartingTaxBalance As Decimal = CurrentTaxPaymentBalance
        Dim AssetCollection As ArrayList
        Dim Asset As PlanItem
        Dim TransCode As Integer = 65  'uses a special transaction code that is not used elsewhere

        AssetCollection = GetSourceRankArrayList(CurrentYear)
        ' Without a ranking list, nothing is collected and the balances stay unchanged.
        If AssetCollection Is Nothing Then Exit Sub

        For i As Integer = 0 To AssetCollection.Count - 1
            Dim Rank As SourceRank = AssetCollection.Item(i)
            Asset = Rank.Asset

            'Trying to use the withdrawal logic in this calculation - Nov 14, 2017
            Call DoOneAccountTransaction(Asset, TransCode, CurrentYear, CurrentTaxPaymentBalance, CurrentTaxPaymentTarget, 0, False)

            ' Each source's share is measured as the change in the collected balance during
            ' its own transaction.
            If CurrentTaxPaymentBalance - StartingTaxBalance > 0 Then
                ModuleTraceFile.Trace(CurrentYear, Asset.Title & " Contributed " & FormatDollars(CurrentTaxPaymentBalance - StartingTaxBalance, "###,###,###,##0") & " toward year-end tax payment")
                With Asset
                    ModuleTraceFile.Trace(CurrentYear, Asset.Title & ": " & "New balance after contributing toward the tax payment at year end) = " & FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout, "###,###,###,##0"))
                End With
            End If
            ' The baseline is moved forward so the next source reports only its own share.
            StartingTaxBalance = CurrentTaxPaymentBalance

            If CurrentTaxPaymentTarget <= CurrentTaxPaymentBalance Then Exit For
        Next i
    End Sub

End Module
