' Handles the money flows of a plan year and the taxes on them. CollectPayins handles cost and
' surplus instructions: it moves amounts into a plan item, raises the payout target or draws down
' the payout balance, and cancels the calculation when an instruction targets an item that cannot
' take it. GetTaxAmountOnPayoutAndAdjustCostBasis prices the tax on a withdrawal by item type,
' routing IRAs through GetTaxAmountOnIRADistribution and GetIRADistributionTaxRate, and may lower
' the item's cost basis. GetGrossTaxableIncome must run before Social Security payouts are taxed,
' because it sets the module-level GrossTaxableIncome that the pension branch reads. GetTotalCosts
' sums code-12 costs over four collections and caches the total once per year.
Partial Module ModuleCalculation2

    ''' <summary>
    ''' Returns the total moved this call: the summed cost instructions for codes 12 and 62, or the
    ''' whole incoming payout balance for code 64. Every early exit jumps past the only assignment
    ''' of the result, so it returns 0 and leaves both ByRef balances unchanged. Code 12 only raises
    ''' CurrentPayOutTarget, code 62 only lowers CurrentPayOutBalance, and code 64 changes neither
    ''' of them.
    ''' </summary>
    Friend Function CollectPayins(ByVal TransCode As Integer,
                          ByVal CurrentYear As Integer,
                          ByRef CallerObject As PlanItem,
                          ByRef CurrentPayOutBalance As Decimal,
                          ByRef CurrentPayOutTarget As Decimal) As Decimal

        ' Working copy of the incoming payout balance. Each code-62 instruction draws on it, so
        ' later instructions see only what is left, while the caller's balance is reduced once at
        ' the end by the total.
        Dim HoldPayOutBalance As Decimal
        Dim PayinYears As Integer
        Dim CostPayments As Decimal
        Dim Owner As OwnerDetails
        Dim OwnerName As String
        Dim OwnerIsSpouse As Boolean
        Dim OwnerIsIrrevocableTrust As Boolean
        Dim ErrMsg As String
        Dim CurrentPayin As PlanItem = Nothing
        Dim PayinCounter As PlanItem
        Dim PayinEndYear As Integer
        Dim InstructionYears As Integer
        Dim RealPayinAmount As Decimal
        Dim StillMoreYears As Integer
        Dim IsPayout As Boolean
        Dim pr As Boolean

        'TransCode 12 = cost payments to funded by other accounts 
        'TransCode 62 = cost payments that are a payin to the this account

        CostPayments = 0 : HoldPayOutBalance = CurrentPayOutBalance
        ' The loop only tests the length of ErrMsg, so a message set for any active instruction
        ' stops the whole call at that instruction.
        ErrMsg = ""

        With CallerObject
            If Not OwnerAlive(CurrentYear, CallerObject) Then GoTo ExitPoint '---- test for owner death  
            ' With no investment accounts to fund a payout, nothing can be collected, so the call
            ' returns 0.
            If TestPayoutSources(CurrentYear) = 0 Then GoTo ExitPoint '--- test to see if there are investment accounts to fund the payout
            If TransCode = 12 OrElse TransCode = 62 Then
                CurrentPayin = .Payins
                ' CurrentPayin is only loaded for codes 12 and 62, and the loop below is guarded
                ' by the same test, so code 64 never touches it.
                If CurrentPayin.Count = 0 Then CurrentPayin = Nothing : GoTo ExitPoint
            End If
            Owner = ReturnOwnerDetailObject(CallerObject, True)
            ' This default is written onto the caller object itself, so it persists for later
            ' calls and later years.
            If Len(.CurrentBeneficialOwner) = 0 Then .CurrentBeneficialOwner = .Owner  '-- use owner as the current ben owner when no ben owner has been specified
            OwnerName = Owner.OwnerPersonName : OwnerIsSpouse = Owner.OwnerIsASpouse : OwnerIsIrrevocableTrust = Owner.OwnerIsIrrevocableTrust
            If TransCode = 12 OrElse TransCode = 62 Then '-- Pay cost account for cost payments made by this account 
                ' Open-ended end year for instructions with no period: the plan start year plus
                ' the longest life period. If the plan starts in year S and that period is 30, an
                ' instruction starting at S+5 gets InstructionYears = (S+30) - (S+5) + 1 = 26.
                StillMoreYears = Parameters.PlanCalculationStartYear + FindLongestLifePeriod(Parameters.PlanCalculationStartYear)
                For Each PayinCounter In CurrentPayin.theCollection
                    With PayinCounter
                        If .IgnoreNow Then Continue For
                        ' A start year of zero or less means the instruction runs from the plan
                        ' start.
                        If .PayinStartYear > 0 Then
                            PayinYears = .PayinStartYear
                        Else
                            PayinYears = Parameters.PlanCalculationStartYear
                        End If
                        ' A start year Y with a period of 5 gives InstructionYears 5, so the test
                        ' below admits Y through Y+4.
                        If .PayinPeriodYears > 0 Then
                            PayinEndYear = PayinYears + .PayinPeriodYears - 1
                            InstructionYears = .PayinPeriodYears
                        Else
                            InstructionYears = StillMoreYears - PayinYears + 1
                        End If
                        ' The indexed amount is fetched for every instruction that is not ignored.
                        ' It only counts once the active-year and cycle tests below pass.
                        RealPayinAmount = IndexedAmount.GetCurrentIndexedItemAmount(CurrentYear, PayinCounter, PayinYears, .PayinPeriodYears, .PayinAmount, True)
                        If (PayinYears <= CurrentYear AndAlso CurrentYear < PayinYears + InstructionYears) Then
                            ' With a cycle of 3 starting in year Y, the instruction pays in Y,
                            ' Y+3, Y+6 and so on. Years in between are skipped.
                            If .InstructionCycleYears > 0 AndAlso (CurrentYear - PayinYears) Mod .InstructionCycleYears <> 0 Then Continue For
                            ' Only code 12 traces and raises a user error. For code 62 the same
                            ' rejection still ends the call through ExitPoint, but without a
                            ' message, and it returns 0.
                            IsPayout = False : If TransCode = 12 Then IsPayout = True
                            ' Accounts whose withdrawals may fund the payout are themselves
                            ' sources of the pooled money, so they are rejected as receivers of
                            ' cost amounts.
                            If CallerObject.WithdrawalsForPlanPayoutAreUnrestricted Then   'Caller is not an irrevocable trust and can support a payout
                                If IsPayout Then ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Attempted cost specification for inappropriate account")
                                ErrMsg = ErrMsg & "You have mistakenly specified a cost instruction in " & CurrentYear & " for the account " & CallerObject.Title & ", which is an eligible source account for funding your retirement expenses."
                                ErrMsg &= vbCrLf & vbCrLf & "Costs are paid from amounts that are collected from all the eligible source accounts while covering your retirement living expenses. The money to cover this cost amount is drawn from this or another eligible account, and should not be paid back into an eligible account."
                                ErrMsg &= vbCrLf
                            Else  'Caller is a type that can not make cost payments
                                ' The checks run in order and the first match sets the message. An
                                ' owner who is not a spouse is rejected before any type check, and
                                ' a missing owner is reported only when no type rule applied.
                                If Not Owner.OwnerIsASpouse Then 'Cost items targeting accounts need to be owned by principal in order to correctly consider the gift tax consequences
                                    If IsPayout Then ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Attempted cost specification fot inappropriate account")
                                    ErrMsg = "You mistakenly specified the account " & CallerObject.Title & " in " & CurrentYear & ", as a receiver of cost amounts."
                                    ErrMsg &= " This account is not owned by a principal and is not part of your estate,"
                                    ErrMsg &= " so gift tax consequences can not be calculated correctly."
                                    ErrMsg &= " To correctly fund the expenses for this account, specify one or more transfer instructions from other accounts."
                                    ErrMsg &= " Then gift taxes can be determined correctly."
                                ElseIf CallerObject.ObjectType = "person" Then
                                    If IsPayout Then ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Attempted cost specification for person directly")
                                    ErrMsg = "You have mistakenly specified a person, " & CallerObject.Title & " in " & CurrentYear & ", to directly receive a cost. Instead, in order to correctly maintain the assets of this estate, please specify an account owned by this person to be the receiver."
                                ElseIf CallerObject.ObjectType = "account" AndAlso CallerObject.IrrevocableTrust Then
                                    If IsPayout Then ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Irrevocable trust can not receive cost payments")
                                    ErrMsg = "Irrevocable trust " & CallerObject.Title & ", can not receive cost payments, use transfer or deposit."
                                ElseIf CallerObject.ObjectType = "annuity" AndAlso Not CallerObject.VariableAnnuity Then
                                    If IsPayout Then ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Annuity can not receive cost payments")
                                    ErrMsg = "Annuity " & CallerObject.Title & ", can not receive cost payments, use transfer or deposit."
                                ElseIf CallerObject.ObjectType = "annuity" AndAlso CallerObject.AnnuityCommencementYear <> 0 AndAlso (CallerObject.AnnuityCommencementYear <= CurrentYear) Then
                                    If IsPayout Then ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Variable annuity can not receive cost payments during distribution phase")
                                    ErrMsg = "The variable annuity " & CallerObject.Title & " was annuitized in " & Format(CallerObject.AnnuityCommencementYear) & " and started its distribution phase. You have mistakenly specified a cost payment for this annuity in " & Format(CurrentYear) & "."
                                ElseIf CallerObject.ObjectType = "pension" Then
                                    If IsPayout Then ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Pension can not receive cost payments")
                                    ErrMsg = "Pension " & CallerObject.Title & ", can not receive cost payments."
                                ElseIf Owner.OwnerNotFound Then
                                    If IsPayout Then ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- No payment was made")
                                    ErrMsg = Owner.OwnerNotFoundErrMsg & " No payment was made in " & CurrentYear & "."
                                End If
                            End If
                            ' On rejection, the amounts summed for earlier instructions in this
                            ' call are dropped as well, since nothing is posted before the loop
                            ' ends.
                            If Len(ErrMsg) > 0 Then
                                ErrMsg = ErrMsg & vbCrLf & " The cost was not processed." & vbCrLf & " Your plan results are in error."
                                If IsPayout Then UserErrorMsg(CurrentYear, ErrMsg, CallerObject, CalculationCancelled)
                                GoTo ExitPoint
                            End If
                            ' Code 12 adds the full indexed amount with no cap. Code 62 is capped
                            ' by what remains of the payout balance. With a balance of 10,000 and
                            ' instructions of 6,000 and 7,000, the first takes 6,000 and leaves
                            ' 4,000, the second is cut to 4,000 and leaves 0, and the total is
                            ' 10,000.
                            If TransCode = 12 Then
                                CostPayments = CostPayments + RealPayinAmount
                            Else
                                If RealPayinAmount > HoldPayOutBalance Then  'all funds for cost payments come from the accounts already tapped to meet the general payout need, 
                                    RealPayinAmount = HoldPayOutBalance      ' so this account can only provide funds up the available amount left for payouts
                                    HoldPayOutBalance = 0
                                Else
                                    HoldPayOutBalance = HoldPayOutBalance - RealPayinAmount
                                End If
                                CostPayments = CostPayments + RealPayinAmount
                                ' Instructions capped to zero leave no journal entry.
                                If RealPayinAmount > 0 Then CallerObject.LogJournalEntry(CurrentYear, RealPayinAmount, "Addition to account specified by cost instruction")
                            End If
                        End If
                    End With
                Next
                If TransCode = 12 Then
                    ' Int drops any fraction of the raised target.
                    CurrentPayOutTarget = Int(CurrentPayOutTarget + CostPayments)
                    ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Total added to retirement expense target = " & FormatDollars(CostPayments, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Retirement expense pool target now increased to = " & FormatDollars(CurrentPayOutTarget, "###,###,###,##0"))
                ElseIf TransCode = 62 Then
                    ' YearsReceipts builds up across calls within the year. The running total is
                    ' traced only when earlier receipts already exist.
                    CallerObject.YearsReceipts = CallerObject.YearsReceipts + CostPayments
                    ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Received cost payin = " & FormatDollars(CostPayments, "###,###,###,##0"))
                    If CallerObject.YearsReceipts > CostPayments Then ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Receipts running total = " & FormatDollars(CallerObject.YearsReceipts, "###,###,###,##0"))
                    ' pr marks an owner who is not a spouse. Together with a positive total, it
                    ' cancels the calculation below. Spouse-owned receipts are instead posted to
                    ' the results as a negative amount.
                    If Not OwnerIsSpouse Then pr = True
                    If OwnerIsSpouse Then PlanResults.PostResultRecord(CurrentYear, 0, -CostPayments, -CostPayments, -CostPayments, 0)
                    ' The caller's balance drops by the summed amounts, already capped at the
                    ' entry balance, and Int drops any fraction.
                    CurrentPayOutBalance = Int(CurrentPayOutBalance - CostPayments)
                    ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Total removed from retirement expense pool = " & FormatDollars(CostPayments, "###,###,###,##0"))
                    ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Retirement expense pool now decreased to = " & FormatDollars(CurrentPayOutBalance, "###,###,###,##0"))
                End If
            End If
            If TransCode = 64 Then  '---- move surplus funds into account
                If Not OwnerIsSpouse Then 'Surplus withdrawal targets accounts need to be owned by principal in order to correctly consider the gift tax consequences
                    ErrMsg = "You mistakenly specified surplus plan amounts to be transferred to the account " & CallerObject.Title & ", which is not part of your estate. Gift tax consequences can not be calculated correctly. Please use the plan parameters data entry window to change your specification to another account."
                    ErrMsg = ErrMsg & vbCrLf & " The transaction was not processed." & vbCrLf & " Your plan results are in error."
                    UserErrorMsg(CurrentYear, ErrMsg, CallerObject, CalculationCancelled)
                    GoTo ExitPoint
                End If
                ' For code 64 the 62 branch never ran, so HoldPayOutBalance still equals the whole
                ' incoming balance, and all of it moves into this account.
                CostPayments = HoldPayOutBalance
                CallerObject.YearsReceipts = CallerObject.YearsReceipts + CostPayments
                ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Received surplus funds payin = " & FormatDollars(CostPayments, "###,###,###,##0"))
                If CallerObject.YearsReceipts > CostPayments Then ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Receipts running total = " & FormatDollars(CallerObject.YearsReceipts, "###,###,###,##0"))
                PlanResults.PostResultRecord(CurrentYear, 0, -CostPayments, -CostPayments, -CostPayments, 0)
                ' Raising the cost basis by the surplus means later withdrawals from this account,
                ' priced in the account branch of GetTaxAmountOnPayoutAndAdjustCostBasis, treat
                ' that money as untaxed basis.
                If CallerObject.TaxNormalLongTermRealizedGains = True Then '----- comes to account paying taxes and subject to ROR calculations
                    CallerObject.AdjustedCostBasis = CallerObject.AdjustedCostBasis + CostPayments
                    ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- New cost basis = " & FormatDollars(CallerObject.AdjustedCostBasis, "###,###,###,##0"))
                    CallerObject.LogJournalEntry(CurrentYear, CostPayments, "Addition to account as per surplus expense money instruction. New cost basis = " & FormatDollars(CallerObject.AdjustedCostBasis, "###,###,###,##0"))
                Else
                    CallerObject.LogJournalEntry(CurrentYear, CostPayments, "Addition to account as per surplus expense money instruction.")
                End If
            End If
            CurrentPayin = Nothing
            ' Cancelling here sets the module-level CalculationCancelled flag, which callers such
            ' as GetTotalCosts check to stop.
            If pr AndAlso CostPayments > 0 Then
                ErrMsg = "Gift taxes were not calculated for the funds collected from principals for this cost."
                ErrMsg = ErrMsg & " Plan calculation is terminated."
                ErrMsg = ErrMsg & " To correctly fund the expenses for this account, please specify one or more transfer instructions from other accounts."
                CallerObject.ErrorLog(CurrentYear, CallerObject.Title, ErrMsg, False)
                ShowMsgBox(ErrMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                CalculationCancelled = True
            End If
            ' This is the only assignment of the result, so it is reached only when no check above
            ' jumped to ExitPoint.
            CollectPayins = CostPayments
        End With

ExitPoint:

    End Function

    ''' <summary>
    ''' Returns the tax, truncated by Int, on withdrawing Amount from the caller, chosen by its
    ''' ObjectType. Unknown types return 0. When adjustments are on, it also lowers the caller's
    ''' cost basis or contribution value and logs journal entries, so a pure estimate needs
    ''' DoCostBasisAdjustments set to False. SpecificTaxRate reaches only the IRA path.
    ''' </summary>
    Public Function GetTaxAmountOnPayoutAndAdjustCostBasis(ByVal TransCode As Integer,
                                                    ByRef Amount As Decimal,
                                                    ByVal CurrentYear As Integer,
                                                    ByRef CallerObject As PlanItem,
                                                    Optional ByVal NoPenaltyTax As Boolean = False,
                                                    Optional ByVal DoCostBasisAdjustments As Boolean = True,
                                                    Optional ByVal SpecificTaxRate As Decimal = -1) As Decimal

        ' Incoming - Amount = gross amount being withdrawn for retirement
        '            CostBasis = if the caller object has tax accounting at long-term capital gains rates, then total cost value of all current assets and assets that have been sold
        '            CallerObject = the account that is being sold
        '            CallerObject.YearsStartingBalant = the value of the assets in the CallerObject on entry to the year

        '----- collect the total taxes on this money transfer -
        'Do the tax consequences of this transaction
        Dim AmountTaxable As Decimal
        Dim OriginalTaxRate As Decimal
        Dim TaxAmount As Decimal
        Dim ThisTaxAmount As Decimal = 0
        Dim thePerson As PlanItem
        Dim theAge As Integer
        Dim TotalPersonalAssets As Decimal
        Dim DoTheCostBasisAdjustments As Boolean = DoCostBasisAdjustments

        ' While decision rules are running, the cost basis and contribution values are never
        ' changed, whatever the caller asks.
        If RunningDecisionRules Then DoTheCostBasisAdjustments = False
        ' This ordinary rate is used by the pension and annuity branches. The IRA and account
        ' branches look up their own rates.
        OriginalTaxRate = GetOrdinaryIncomeTaxRate(CurrentYear, CallerObject, False, False)
        With CallerObject
            Select Case .ObjectType
                Case "ira"
                    If .RothIRA Then
                        TaxAmount = 0
                    Else
                        ' The IRA basis and balance are refreshed with a zero change before
                        ' pricing. After pricing, and only when adjustments are on, they are moved
                        ' by the withdrawn amount. A 457 plan is always priced without the
                        ' early-withdrawal penalty.
                        SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear, 0, CallerObject, False)
                        TaxAmount = GetTaxAmountOnIRADistribution(CallerObject.CurrentBeneficialOwner, CurrentYear, Amount, CallerObject, NoPenaltyTax Or CallerObject.Normal457Plan, 0, SpecificTaxRate)
                        If DoTheCostBasisAdjustments Then SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear, -Amount, CallerObject, False) '-- adjust the value for the amount that will ultimately be subtracted
                    End If
                Case "pension"
                    If .SocialSecurityBenefit Then
                        ' Social Security is taxed by the module-level GrossTaxableIncome band.
                        ' Above threshold 2, the Include2 fraction of the benefit is taxed. At or
                        ' below threshold 1, the tax stays 0. Between them, Include1 is used. For
                        ' example, a fraction of 0.5 at a rate of 0.2 on a 20,000 benefit gives
                        ' 2,000.
                        If GrossTaxableIncome > SocialSecurityThreshold2 Then TaxAmount = Math.Round(SocialSecurityInclude2 * Amount * OriginalTaxRate, 0) : GoTo TaxesWereHandled
                        If GrossTaxableIncome <= SocialSecurityThreshold1 Then GoTo TaxesWereHandled
                        TaxAmount = Math.Round(SocialSecurityInclude1 * Amount * OriginalTaxRate, 0) : GoTo TaxesWereHandled
                    Else
                        ' Other pensions are taxed on the whole amount at the ordinary rate.
                        TaxAmount = Math.Round(Amount * OriginalTaxRate, 0)
                    End If
                Case "annuity"
                    If .VariableAnnuity Then
                        ' A variable annuity before commencement, or with no commencement year, is
                        ' taxed gains first. TotalPersonalAssets is the balance after this year's
                        ' flows, and CumulativeContributionValue is the untaxed part. With assets
                        ' of 50,000 and contributions of 30,000, a 10,000 withdrawal is all
                        ' taxable because the 20,000 gain covers it, and the contributions are
                        ' unchanged. A 25,000 withdrawal has 20,000 taxable and leaves
                        ' contributions at 25,000.
                        If CurrentYear < .AnnuityCommencementYear OrElse .AnnuityCommencementYear = 0 Then
                            TotalPersonalAssets = .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals
                            ' With no positive balance left, the whole Amount is treated as
                            ' taxable and the contribution value is cleared.
                            If TotalPersonalAssets <= 0 Then '-- if withdrawal is more than remaining balance then all are contributions
                                AmountTaxable = Amount : If DoTheCostBasisAdjustments Then .CumulativeContributionValue = 0 '-- remaining balance all cost basis withdrawal = Amount
                            ElseIf TotalPersonalAssets - .CumulativeContributionValue > Amount Then  '-- remaining balance has enough to cover amount
                                AmountTaxable = Amount
                            ElseIf TotalPersonalAssets >= Amount AndAlso TotalPersonalAssets - .CumulativeContributionValue > 0 Then '-- remaining balance does not have enough cost basis and some taxable amount
                                AmountTaxable = TotalPersonalAssets - .CumulativeContributionValue
                                If DoTheCostBasisAdjustments Then .CumulativeContributionValue = TotalPersonalAssets - Amount
                            ElseIf TotalPersonalAssets < Amount AndAlso TotalPersonalAssets - .CumulativeContributionValue > 0 Then '-- remaining current balance has some cost basis and some taxable value
                                AmountTaxable = TotalPersonalAssets - .CumulativeContributionValue '--- return the value of the policy
                                If DoTheCostBasisAdjustments Then .CumulativeContributionValue = 0
                            ElseIf TotalPersonalAssets < Amount Then '-- remaining balance is all cost basis
                                AmountTaxable = Amount - .CumulativeContributionValue
                                If DoTheCostBasisAdjustments Then .CumulativeContributionValue = 0
                            Else
                                AmountTaxable = 0
                                If DoTheCostBasisAdjustments Then .CumulativeContributionValue = TotalPersonalAssets - Amount
                            End If
                            TaxAmount = Math.Round(AmountTaxable * OriginalTaxRate, 0)
                            If TransCode = 42 Then GoTo TaxesWereHandled '-- not going to a person account
                            thePerson = ReturnNamedObject(.CurrentBeneficialOwner)
                            If thePerson Is Nothing OrElse thePerson.ObjectType <> "person" Then GoTo TaxesWereHandled
                            theAge = CurrentYear - Year(thePerson.BirthDate)
                            ' Age is the difference in calendar years. Someone reaching 59 this
                            ' year with a birth month after June still counts as under 59 and a
                            ' half and pays the penalty.
                            If Not (theAge < 59 OrElse (theAge = 59 AndAlso 6 < Month(thePerson.BirthDate))) Then GoTo TaxesWereHandled '--- no penalty for payout to person of 59.5 or older
                            ' The penalty is charged only on the taxable part, not on the whole
                            ' withdrawal. The journal entry is written only when adjustments are
                            ' on.
                            ThisTaxAmount = Math.Round(AmountTaxable * EarlyWithdrawalPenaltyTax, 0)
                            TaxAmount = TaxAmount + Int(ThisTaxAmount)
                            If Not DoTheCostBasisAdjustments Then GoTo TaxesWereHandled
                            CallerObject.LogJournalEntry(CurrentYear, ThisTaxAmount, "Penalty tax due for early withdrawal of taxable amount: " & Format(AmountTaxable, "###,###,###,##0"))
                            GoTo TaxesWereHandled
                        End If
                    End If
                    ' Fixed annuities and annuitized variable ones are taxed by the exclusion
                    ' ratio. With a ratio of 0.4, a 10,000 payment has 6,000 taxable. A ratio
                    ' above 1 counts as 1, so no more than the payment is tax free.
                    AmountTaxable = Amount * (1 - Math.Min(.ExclusionRatio, 1))
                    ' Annuities priced here never change the cost basis or charge a penalty.
                    TaxAmount = Math.Round(AmountTaxable * OriginalTaxRate, 0)
                Case "account"
                    ' Long-term gain accounts split the withdrawal by the share of the balance
                    ' that is cost basis. With a basis of 40,000 on assets of 100,000, a 10,000
                    ' withdrawal has 4,000 of basis and 6,000 taxable, and the basis drops to
                    ' 36,000. A basis of zero or less makes all of it taxable. A basis at or above
                    ' the assets makes none of it taxable and lowers the basis by the full Amount.
                    If .TaxNormalLongTermRealizedGains Then
                        TotalPersonalAssets = .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals  '-- Current value plus amount withdrawn is before withdrawal value
                        If .AdjustedCostBasis <= 0 Then '-- all the money is investment income
                            AmountTaxable = Amount
                            If DoTheCostBasisAdjustments Then CallerObject.LogJournalEntry(CurrentYear, Amount, "Withdrawal is all long term investment gain, with no cost basis amount") : ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Withdrawal of " & Format(Amount, "###,###,###,##0") & " is all long term investment gain, with no cost basis amount") : .AdjustedCostBasis = 0
                        ElseIf .AdjustedCostBasis >= TotalPersonalAssets Then '-- money is not taxable as it is all the cost basis
                            AmountTaxable = 0
                            If DoTheCostBasisAdjustments Then CallerObject.LogJournalEntry(CurrentYear, Amount, "Withdrawal has no taxable amount, payout is all cost basis") : ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Withdrawal of " & Format(Amount, "###,###,###,##0") & " has no taxable amount, payout is all cost basis") : .AdjustedCostBasis = .AdjustedCostBasis - Amount
                        Else
                            Dim autoratio As Decimal = .AdjustedCostBasis / TotalPersonalAssets
                            If autoratio > 1 Then autoratio = 1
                            Dim CostBasisAmount As Decimal = Math.Round(Amount * autoratio)
                            AmountTaxable = Amount - CostBasisAmount
                            If DoTheCostBasisAdjustments Then CallerObject.LogJournalEntry(CurrentYear, Amount, "Withdrawal has long term taxable amount of " & Format(AmountTaxable, "###,###,###,##0") & " and cost basis amount of " & Format(CostBasisAmount, "###,###,###,##0")) : ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Withdrawal of " & Format(Amount, "###,###,###,##0") & " has long term taxable amount of " & Format(AmountTaxable, "###,###,###,##0") & " and cost basis amount of " & Format(CostBasisAmount, "###,###,###,##0")) : .AdjustedCostBasis = .AdjustedCostBasis - CostBasisAmount : ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- New cost basis = " & Format(.AdjustedCostBasis, "###,###,###,##0"))
                        End If
                        ' Only this branch uses the long-term rate.
                        TaxAmount = Math.Round(AmountTaxable * GetLongTermTaxRate(CurrentYear, CallerObject, True), 0)
                        GoTo TaxesWereHandled
                    End If
                    ' Deferred accounts pay the ordinary rate on the whole amount, with no basis
                    ' split.
                    If .TaxNormalDeferred Then
                        TaxAmount = Math.Round(Amount * GetOrdinaryIncomeTaxRate(CurrentYear, CallerObject, True, False), 0)
                        GoTo TaxesWereHandled
                    End If
                    '--- Taxes have already been handled at a filing agreggrate level using CallerObject.IncludeInEstate = True   "account - TaxNormalNone, will skip here
                    TaxAmount = 0
                    GoTo TaxesWereHandled
                ' Types not listed above, such as persons, incur no tax here.
                Case Else
                    TaxAmount = 0
            End Select
TaxesWereHandled:
        End With
        ' Int drops the fraction from the rounded tax.
        Return Int(TaxAmount)
    End Function

    ''' <summary>
    ''' Prices an IRA withdrawal in two steps. First it taxes the whole payment at the rate from
    ''' GetIRADistributionTaxRate, including any penalty. Then, for IRAs that are not Roth, it taxes
    ''' only the part outside the owner's IRA cost basis ratio. With a payment of 10,000, a ratio of
    ''' 0.25 and a rate of 0.3, 7,500 is taxable and the tax is 2,250.
    ''' </summary>
    Public Function GetTaxAmountOnIRADistribution(ByVal Owner As String,
                                                ByVal CurrentYear As Integer,
                                               ByVal ThisPayment As Decimal,
                                               ByVal CallerObject As PlanItem,
                                               Optional ByVal NoPenaltyTax As Boolean = False,
                                               Optional ByVal CurrentIraCostBasisToBalanceRatio As Decimal = 0,
                                               Optional ByVal SpecificTaxRate As Decimal = -1) As Decimal

        '----- collect the total taxes on this retirement withdrawals
        ' RothIra's have no taxes

        Dim TaxableAmount As Decimal
        Dim TaxAmount As Decimal
        Dim IraOwner As PlanItem
        Dim TaxRate As Decimal

        TaxableAmount = ThisPayment
        ' The owner name must match a person in the Persons collection. The result is used below
        ' without a check for Nothing.
        IraOwner = CheckCollectionForNamedObject(ObjectRoutines.Persons, Owner) '-- isolate the owning person
        ' Roth plans get a base rate of 0 here, so their tax is only any early-withdrawal penalty
        ' on the full payment.
        TaxRate = GetIRADistributionTaxRate(IraOwner, CurrentYear, CallerObject, SpecificTaxRate, NoPenaltyTax) '--- are there penalty taxes and should the previous set tax rate be used?
        TaxAmount = Math.Round(TaxableAmount * TaxRate, 0)
        ' The traced totals are the owner's figures across all IRAs, not just this one.
        If IraOwner.CurrentIraCostBasis > 0 Then
            ModuleTraceFile.Trace(CurrentYear, CallerObject.Owner & "- All IRAs: Total Cost Basis = " & FormatDollars(IraOwner.CurrentIraCostBasis, "###,###,###,##0"))
            ModuleTraceFile.Trace(CurrentYear, CallerObject.Owner & "- All IRAs: Total Balance = " & FormatDollars(IraOwner.CurrentIraBalance, "###,###,###,##0"))
            ModuleTraceFile.Trace(CurrentYear, CallerObject.Owner & "- All IRAs: CostBasis/Balance Ratio = " & Format(Math.Round(IraOwner.CurrentIraCostBasisToBalanceRatio, 4)))
        End If

        '--- handle a tax basis for a regular IRA or any for a RothIRA or a Roth401k plan
        If CallerObject.RothIRA OrElse CallerObject.Roth401kPlan Then GoTo ExitPoint
        ' The ratio is held on the owning person, so every IRA of that owner shares the same
        ' taxable fraction.
        TaxableAmount = Math.Round(ThisPayment * (1 - IraOwner.CurrentIraCostBasisToBalanceRatio))
        '--- calculate tax consequences based on proportions
        If TaxableAmount >= ThisPayment Then GoTo ExitPoint
        TaxAmount = Math.Round(TaxableAmount * TaxRate, 0)
        CallerObject.LogJournalEntry(CurrentYear, ThisPayment, "Withdrawal has taxable amount of " & Format(TaxableAmount, "###,###,###,##0") & " by cost basis ratio of " & Format(Math.Round(IraOwner.CurrentIraCostBasisToBalanceRatio, 4)))
        ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Withdrawal of " & Format(ThisPayment, "###,###,###,##0") & " has taxable amount of " & Format(TaxableAmount, "###,###,###,##0"))
ExitPoint:

        Return TaxAmount

    End Function

    ''' <summary>
    ''' Grosses up a need so that the tax still leaves NeededAmount: the result is NeededAmount / (1
    ''' - rate). At a rate of 0.2, a need of 8,000 gives 10,000. The rate must stay below 1, or the
    ''' division fails or turns negative.
    ''' </summary>
    Public Function GetNecessaryWithdrawalAmount(ByVal PersonObject As PlanItem,
                                                ByVal CurrentYear As Integer,
                                               ByVal NeededAmount As Decimal,
                                               ByVal CallerObject As PlanItem) As Decimal

        '-------- find the amount that needs to be withdrawn to get the money needed after taxes are collected
        Dim theAmount As Decimal
        Dim TaxAmount As Decimal

        With CallerObject
            TaxAmount = GetOrdinaryIncomeTaxRate(CurrentYear, CallerObject, False, True)
            If .ObjectType = "ira" Then
                SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear, 0, CallerObject, False)
                ' IRA rate: penalty included, then scaled by the person's untaxed share. A rate of
                ' 0.3 with a ratio of 0.25 gives 0.225, so a need of 7,750 grosses up to 10,000.
                TaxAmount = GetIRADistributionTaxRate(PersonObject, CurrentYear, CallerObject, -1, False)
                TaxAmount = TaxAmount * (1 - PersonObject.CurrentIraCostBasisToBalanceRatio)
            Else
                TaxAmount = GetOrdinaryIncomeTaxRate(CurrentYear, CallerObject, False, True)
            End If
            theAmount = Math.Round(NeededAmount / (1 - TaxAmount), 0)
        End With

        Return theAmount

    End Function

    ''' <summary>
    ''' Returns a rate, not an amount. The base rate is 0 for Roth plans. Otherwise it is
    ''' SpecificTaxRate when that is zero or more, so the default of -1 means look up the ordinary
    ''' rate. The early-withdrawal penalty is then added on top, even for Roth plans.
    ''' </summary>
    Public Function GetIRADistributionTaxRate(ByVal PersonObject As PlanItem,
                                                ByVal CurrentYear As Integer,
                                               ByVal CallerObject As PlanItem,
                                               Optional ByVal SpecificTaxRate As Decimal = -1,
                                               Optional ByVal NoPenaltyTax As Boolean = False) As Decimal
        Dim TaxRate As Decimal
        Dim theAge As Integer
        Dim theMonth As Integer
        With CallerObject
            '--- get the basic tax rate to be charged
            If .RothIRA OrElse .Roth401kPlan Then
                TaxRate = 0
            Else
                If SpecificTaxRate >= 0 Then
                    TaxRate = SpecificTaxRate
                Else
                    TaxRate = GetOrdinaryIncomeTaxRate(CurrentYear, CallerObject, False, True)
                End If
            End If
            '--- set up penalty tax for early withdrawal
            If NoPenaltyTax = False And PersonObject.IsDisabled = False And CallerObject.Normal457Plan = False Then
                theAge = CurrentYear - Year(PersonObject.BirthDate)
                theMonth = Month(PersonObject.BirthDate)
                ' Same half-year rule as the annuity branch: turning 59 this year with a birth
                ' month after June still counts as early.
                If theAge < 59 Or (theAge = 59 And theMonth > 6) Then
                    TaxRate = TaxRate + EarlyWithdrawalPenaltyTax
                    ModuleTraceFile.Trace(CurrentYear, CallerObject.Title & "- Penalty tax rate of " & FormatPercent(EarlyWithdrawalPenaltyTax) & " added for early IRA withdrawal")
                End If
            End If
        End With

        Return TaxRate

    End Function

    ''' <summary>
    ''' Sums the code-12 cost amounts of insurances, IRAs, accounts and annuities, in that order.
    ''' The static TotalCosts together with the module-level LastCurrentYearTotalCosts caches the
    ''' result, so repeat calls in the same year skip the work. Amounts are left unrounded.
    ''' </summary>
    Public Function GetTotalCosts(ByVal CurrentYear As Integer) As Decimal
        Static TotalCosts As Decimal
        Dim LocalTotalCosts As Decimal = 0
        Dim TransCode As Integer = 12
        Dim CollectionOfObjects As PlanItem
        Dim ProcessedAmount As Decimal
        Dim JointLifeExpectancy As Decimal
        'All payments are costs, transfers should not be counted, do not round as these need to match results table cost line

        If Not InDevEnv() Then On Error Resume Next

        If LastCurrentYearTotalCosts = CurrentYear Then
            GetTotalCosts = TotalCosts
            Exit Function
        End If

        ' The year is marked and the cache cleared before summing. If the calculation is cancelled
        ' midway, the function returns 0 and later calls that year return the cleared total of 0.
        LastCurrentYearTotalCosts = CurrentYear
        TotalCosts = 0

        CollectionOfObjects = Insurances  '--- any Transfers out of insurance policies should not be routed as payments for needs
        DoTopLevelCollAllAccounts(CollectionOfObjects, TransCode, CurrentYear, JointLifeExpectancy, ProcessedAmount)
        LocalTotalCosts = LocalTotalCosts + ProcessedAmount
        ProcessedAmount = 0 '-- set  = 0 to avoid be counted twice 
        ' A cancellation raised while processing a collection stops the sum without storing it.
        If CalculationCancelled Then Exit Function

        CollectionOfObjects = IRAs
        DoTopLevelCollAllAccounts(CollectionOfObjects, TransCode, CurrentYear, JointLifeExpectancy, ProcessedAmount)
        LocalTotalCosts = LocalTotalCosts + ProcessedAmount
        ProcessedAmount = 0 '-- set  = 0 to avoid be counted twice 
        If CalculationCancelled Then Exit Function

        CollectionOfObjects = Accounts
        DoTopLevelCollAllAccounts(CollectionOfObjects, TransCode, CurrentYear, JointLifeExpectancy, ProcessedAmount)
        LocalTotalCosts = LocalTotalCosts + ProcessedAmount
        ProcessedAmount = 0 '-- set  = 0 to avoid be counted twice 
        If CalculationCancelled Then Exit Function

        CollectionOfObjects = Annuities
        DoTopLevelCollAllAccounts(CollectionOfObjects, TransCode, CurrentYear, JointLifeExpectancy, ProcessedAmount)
        LocalTotalCosts = LocalTotalCosts + ProcessedAmount
        ProcessedAmount = 0 '-- set  = 0 to avoid be counted twice 
        If CalculationCancelled Then Exit Function

        ' The cache is filled only after all four collections finish.
        TotalCosts = LocalTotalCosts

        Return LocalTotalCosts

    End Function

    ''' <summary>
    ''' Rebuilds the module-level GrossTaxableIncome for the year and returns it. The total is
    ''' pension income, plus what IraAcctCalc returns for each IRA under code 45, plus one year's
    ''' return on every account not taxed at long-term gains rates. A balance of 100,000 earning
    ''' 0.04 adds 4,000.
    ''' </summary>
    Public Function GetGrossTaxableIncome(ByVal CurrentYear As Integer) As Decimal

        Dim TaxedIraAmount As Decimal
        Dim TaxedIraBasis As Decimal
        Dim TaxedAccount As PlanItem
        Dim CollectionOfObjects As PlanItem

        GrossTaxableIncome = 0

        ' The pension total replaces the zero set above, so the later additions build on it.
        GrossTaxableIncome = CollectPensionIncomeAccountingData(CurrentYear, True)

        '----- collect any taxes for IRAs
        CollectionOfObjects = IRAs
        For Each TaxedAccount In CollectionOfObjects.theCollection

            GrossTaxableIncome = GrossTaxableIncome + IraAcctCalc(TaxedAccount, 45, CurrentYear, TaxedIraAmount, TaxedIraBasis, 0, True)
        Next

        '----- collect any taxes for accounts
        CollectionOfObjects = Accounts
        With CollectionOfObjects
            For Each TaxedAccount In .theCollection
                With TaxedAccount
                    ' Gains in long-term gain accounts are taxed when withdrawn, in
                    ' GetTaxAmountOnPayoutAndAdjustCostBasis, so they are left out of this income.
                    If .TaxNormalLongTermRealizedGains Then GoTo NextItem   '-- comes to account paying taxes and subject to ROR calculations
                    ' The estimate uses the starting balance only and ignores this year's
                    ' additions and withdrawals.
                    GrossTaxableIncome = GrossTaxableIncome + Math.Round(.YearsStartingBalance * .ROIForThisAccount, 0)
                End With
NextItem:
            Next
        End With

        Return GrossTaxableIncome

    End Function

End Module
