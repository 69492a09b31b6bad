''' <summary>
''' Runs the year-by-year retirement plan forecast and provides the valuation and life-status
''' helpers it depends on. TryTheCalculations wraps DoTheCalculations. DoTheCalculations resets run
''' state, then steps from the plan start year through LastPlanYear. Each year it sets the
''' cost-of-living rate, works out the payout target, and drives numbered transaction passes over
''' every plan item through DoAllAccountsTransaction in a fixed order, passing the funds raised and
''' the target by reference from pass to pass. Surplus above the target goes to a named account and
''' shortfalls are logged; after the loop, death-benefit passes and the estate or decision-rules
''' result end the run. Death tests are cached per year in a shared dictionary, cumulative gift and
''' trust totals are reset at run start and folded at each year end, and CalculationCancelled is
''' checked after every pass so a cancel stops the run.
''' </summary>
Module Calculation

  ''' <summary>
  ''' ClearCumulativeAmounts(False) zeroes all three trust totals at the start of every run, and its
  ''' yearly call at each year end leaves them alone, so they build up across the whole plan rather
  ''' than per year.
  ''' </summary>
  Public OverAllIrrevocableTrustBasis As Decimal 'Cumulative total value of all irrevocable trust accounts
  Public OverAllIrrevocableTrustFinalValue As Decimal 'Cumulative total value of all irrevocable trust accounts
  Public OverAllIrrevocableTrustStartValue As Decimal 'Cumulative total value of all irrevocable trust accounts
  Public ThePieChartData As PieChartDataPoints

  Public RunningCalculations As Boolean
  Public TotalAfterTaxInsurancePayouts As Decimal
  Public TotalInsurancePayoutTaxes As Decimal

  ''' <summary>
  ''' Returns False whenever an exception escapes DoTheCalculations. A ForecasterException with an
  ''' empty message is neither published nor shown, so it ends the run silently. Other exceptions
  ''' are published. Message boxes are suppressed only while the run lasts, so each handler ends
  ''' that state first.
  ''' </summary>
  Public Function TryTheCalculations() As Boolean
    Try
      RunningCalculations = True
      Dim OK As Boolean = DoTheCalculations()
      RunningCalculations = False
      TryTheCalculations = OK
    Catch e As ForecasterException
      RunningCalculations = False
      Dim Msg As String = e.Message
      If Msg.Length > 0 Then
        Call ExceptionManager.Publish(e)
        ShowMsgBox(Msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
      End If
      TryTheCalculations = False
    Catch e As ApplicationException
      RunningCalculations = False
      Call ExceptionManager.Publish(e)
    Catch e As Exception
      RunningCalculations = False
      Call ExceptionManager.Publish(e)
    End Try
  End Function

  ''' <summary>
  ''' Returns True only when the year loop and the closing death-benefit passes finish;
  ''' decision-rules runs return EndDecisionRulesTrial's result instead. Every cancellation jumps to
  ''' ExitRoutine with the result still False. ExpensesTarget is the year's payout goal and
  ''' SurplusAmount the funds the passes have raised toward it; both are shared by reference with
  ''' each transaction pass.
  ''' </summary>
  Private Function DoTheCalculations() As Boolean
    Dim Year, CurrentYear As Integer
    Dim RunningTotalExpensesReduction As Decimal
    Dim ExpensesTarget As Decimal
    Dim DecisionRulesPayOutTarget As Decimal
    Dim SurplusAmount As Decimal
    Dim ExpensesReduction As Decimal
    Dim ExcessAmount As Decimal
    Dim MsgInfo As String : MsgInfo = ""
    Dim MsgAsked As Boolean
    Dim SurplusMsgAsked As Boolean
    Dim SurplusDestObject As PlanItem : SurplusDestObject = Nothing

    ' Monte Carlo, market-simulation and decision-rules iterations keep the existing PlanResults;
    ' only a plain run starts it fresh.
    If RunningMonteCarlo = False AndAlso RunningMarketSim = False AndAlso RunningDecisionRules = False Then
      PlanResults = Nothing
      PlanResults = New PlanItem("planresults", False)
    End If

    ' Per-run flags and caches are reset before any pass runs. The death-test cache drives
    ' TestForPersonDeath, and the error list and last-year markers would otherwise carry over from
    ' an earlier run or iteration.
    CalculationError = False : CalculationCancelled = False
    MsgAsked = False
    LastCurrentYearPersonDeathTest = 0 : DictionaryOfPersonDeathTestedThisYear.Clear()
    LastYearTestedPayoutSources = 0 : LastCurrentYearExpensesReduction = 0
    LastCurrentYearTotalCosts = 0
    ArrayListErrorMsgs.Clear()

    ClearAllPersonsTaxData()

    ' A negative cost-of-living adjustment is clamped to zero in Parameters itself, so the clamp
    ' persists after the run.
    If Parameters.CostOfLivingAdjustment < CDec(0.0) Then Parameters.CostOfLivingAdjustment = CDec(0.0)

    '7/23/04
    'CUMULATIVE TOTALS RESIDES IN MONGEN.BAS BECAUSE UNFORTUNATELY THIS PROGRAM IS NOT ALL IN ONE FILE AND THE NEW-CASH-FLOW.GLB ASSIGNMENTS SEEM TO 
    'BE USED ON A FILE BASIS, NOT A PROGRAM BASIS. NEED TO BE DONE HERE SINCE IN SOME PLANS IRREVOCABLE TRUST PAY OUTS
    'ARE NOT COMPLETE UNTIL OWNER DIES AND JOINT OWNER DIES - THIS IS NOT NECESSARILLY LAST PLAN YEAR END OF CALCULATIONS
    ClearCumulativeAmounts(False)

    ' Here CurrentYear holds the calendar start year for the initial error log and the opening
    ' passes; inside the loop it is reassigned to the offset from the start year.
    CurrentYear = Parameters.PlanCalculationStartYear

    ' A missing payout start year prompts the user. Choosing OK continues without changing
    ' PlanPayoutStartYear, so with a value of zero or less the pre-payout check never zeroes the
    ' target and payouts are sought from the first plan year.
    If Parameters.PlanPayoutStartYear <= 0 Then

      MsgInfo = "You mistakenly have forgotten to specify when to start account withdrawals for retirement expenses." & vbNewLine & vbNewLine
      MsgInfo = MsgInfo & _
        "Click ""Cancel"" to stop the calculations so you can return to the Parameters data entry window now " & _
          "to specify your desired retirement payout start year."
      MsgInfo = MsgInfo & " Otherwise " & _
        "click ""OK"" to continue the calculations, and your retirement will be calculated as starting now (" & DateAndTime.Year(Now()) & ")."
      Call Summary.ErrorLog(CurrentYear, "Calculation Result", MsgInfo, False)

      ' Cancel sets CalculationCancelled, and the run ends through ExitRoutine with a False
      ' result.
      If ShowMsgBox(MsgInfo, MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel, "Forecaster", MessageBoxButtons.OKCancel) = MsgBoxResult.Cancel Then CalculationCancelled = True

      If CalculationCancelled Then GoTo ExitRoutine

    End If

    ' Code 1 runs once before the loop. It follows a rebuild of each person's traditional-IRA cost
    ' basis, balance and ratio from the items' starting values. No balance or target exists yet,
    ' so both are passed as zero.
    AddThisYearRoi = True
    SetCurrentIraCostBasisAndBalanceAmounts(CurrentYear)
    Call DoAllAccountsTransaction(1, CurrentYear, CDec(0), CDec(0))

    'NOTE: NORMALLY THE FINAL YEAR END SECTION SYSTEM WILL ZERO ALL BALANCES, THEREFORE
    'WHAT IS TESTED FOR HERE IS ZERO A STARTING SHORTFALL OCCURS SHOULD THE PERSON
    'DIE SOON AFTER STARTING THEIR 10ER PLAN AND NOT HAVE ENOUGH TAX DUE INITIALLY
    'PROGRAM ASSUMES INHERITOR CAN PAY TAX DUE RESULTING FROM SURPLUS PAY OUT OF DESIGNATED
    'ACCOUNT

    If CalculationCancelled Then GoTo ExitRoutine

    ' The loop covers the start year through LastPlanYear inclusive. A start year S and a longest
    ' life period of 30 give S through S+30, which is 31 passes. GetNetWorthOfPlan also reads
    ' LastPlanYear.
    Dim LifeExpectancy As Integer = FindLongestLifePeriod(Parameters.PlanCalculationStartYear)
    LastPlanYear = Parameters.PlanCalculationStartYear + LifeExpectancy   '7/19/2011 LastPlanYear Is Now Used In 'LogMonteCarloIteration() Below When Using Decision Rules Method

    ' OldestSpouse decides which IRAs and accounts DoTopLevelCollAllAccountsForOldest1st processes
    ' first in every pass.
    OldestSpouse = FindOldestSpouse(Parameters.PlanCalculationStartYear)

    '2012-09-26
    If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then '2013-01-01
      ' Simulation runs reset both progress bars to blue at the start of each iteration, since a
      ' shortfall in an earlier iteration may have turned the calculation bar red.
      DialogFormProgress.SetProgressBarColor(DialogFormProgress.ProgressBarCalculation, Drawing.Color.DodgerBlue)
      DialogFormProgress.SetProgressBarColor(DialogFormProgress.ProgressBarMonteCarlo, Drawing.Color.DodgerBlue)
    End If

    If TestBaseSampleFiles.DoTestBaseSampleFiles = False Then
      MonteCarloLogActive = False
      If RunningMonteCarlo And MonteCarloLogActive And MonteCarloRateChangeYearly = False Then
        WriteErrorLog("")
        WriteErrorLog("ColaAdjustment= " & MonteCarloColaAdjustment & ", RateAdjustment= " & MonteCarloRoiAdjustment)
      End If
    End If

    For Year = Parameters.PlanCalculationStartYear To LastPlanYear
      CurrentYear = Year - Parameters.PlanCalculationStartYear
      If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then

        DialogFormProgress.BumpLabelCalcYear(Year)
        ' The bar is bumped only when the plan spans more than one year.
        If LifeExpectancy > 0 Then DialogFormProgress.BumpCalculationProgressBar()

      End If

      ' The year's COLA starts from the plan value and is varied by run type. Yearly-changing
      ' Monte Carlo and decision-rules runs draw it from a normal distribution around that value
      ' with Parameters.COLAsd, rounded to three places. A Monte Carlo run without yearly changes
      ' scales it by the iteration's factor, and market simulation takes GetMarketSimulationCOLA's
      ' value.
      ThisYearCola = GetPlanCOLA(Year)
      If RunningMonteCarlo Then
        If MonteCarloRateChangeYearly Then
          ThisYearCola = CDec(Math.Round(Normal_Distribution(ThisYearCola, Parameters.COLAsd, 2147483647.0, 2147483647.0), 3))
        Else
          ' A plan COLA of 0.030 and an iteration factor of 1.2 give 0.036 for every year of that
          ' iteration.
          ThisYearCola = Math.Round((ThisYearCola * MonteCarloColaAdjustment), 3)
        End If
      ElseIf RunningMarketSim Then
        ThisYearCola = GetMarketSimulationCOLA(ThisYearCola)
      ElseIf RunningDecisionRules Then 'April 2014
        ' A clone calculation under decision rules keeps the plan COLA without a random draw.
        If Not DecisionRules.CloneCalculate Then
          ThisYearCola = CDec(Math.Round(Normal_Distribution(ThisYearCola, Parameters.COLAsd, 2147483647.0, 2147483647.0), 3))
        End If
      End If

      ' A negative COLA from a draw or simulation is floored at zero before any use this year,
      ' including the decision-rules growth below.
      If ThisYearCola < CDec(0.0) Then ThisYearCola = CDec(0.0)

      'NOTE: ONLY THE ANNUAL REDUCTION IN TOTAL EXPENSES REGARDLESS OF FINANCIAL COSTS ARE TO EQUAL 
      'TOTAL ANNUAL EXPENSES. WHEN A PRINCIPAL DIES A REDUCTION IN ANNUAL TOTAL EXPENSES DUE TO SUCH DEATHS
      'IS TO BE DIVIDED BY THE COST OF LIVING AMOUNT IN THE YEAR FOLLOWING THE DEATH. WHEN MORE 
      'THAN ONE PRINCIPAL DIES IN A YEAR THIS WILL CAUSE IN A SQUARING OF THE REDUCTION MULTIPLIER FOR
      'SAME YEAR SUBSEQUENT DEATHS. HENCE WHEN MORE THAN ONE PRINCIPAL DIES ONLY THE MULTIPLIER IN THE YEAR
      'OF THE FIRST DEATH MUST BE DIVIDED BY WHAT IS LEFT OF THE TOTAL EXPENSES FROM THE PREVIOUS YEAR.

      ExpensesReduction = TestExpensesReduction(Year)
      ' Reductions accumulate across the whole run, not just the year. A 0.3 reduction in one year
      ' and 0.2 in a later year leave RunningTotalExpensesReduction at 0.5, so from then on the
      ' target is half the year's buying power.
      If ExpensesReduction > 0 Then
        RunningTotalExpensesReduction = RunningTotalExpensesReduction + ExpensesReduction ' SUMMATION OF SEVERAL REDUCTIONS MIGHT OCCUR HENCE SAVE TOTAL (4-13-02)
        Call Trace(Year, "------------- Principal Died, Retirement Expenses Reduction of " & RunningTotalExpensesReduction)
      End If

      ' Code 2 runs first each year. The death-benefit passes 21 and 20 follow before this year's
      ' target exists, so they receive SurplusAmount and ExpensesTarget as the previous year left
      ' them, or zero in the first year.
      Call DoAllAccountsTransaction(2, Year, CDec(0), CDec(0))
      If CalculationCancelled Then GoTo ExitRoutine

      Call Trace(Year, "------------- Process Death Benefits In The Year Following A Death")
      ' Death taxes are determined before the death-benefit passes that follow. False marks the
      ' in-loop call; the call after the final year passes True.
      Call DetermineEffectiveDeathTaxes(Year, False)
      Call DoAllAccountsTransaction(21, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine
      Call DoAllAccountsTransaction(20, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      ' Estates are calculated here for spouses who died in the previous year, after this year's
      ' death-benefit passes have run.
      Call LogPersonDeathBequests(Year)

      ' GrossTaxableIncome is shared state and is set before any of the year's payout passes run.
      GrossTaxableIncome = GetGrossTaxableIncome(Year)  '3/14/2018 v394

      Call Trace(Year, "------------- Begin - PayOut Target Funds For Retirement Expenses = " & FormatDollars(ExpensesTarget, "###,###,###,##0"))

      ' NOTE: DO TO REDUCTIONS IN TOTAL EXPENSES AS PRINCIPALS DIE HENCE THE A(n) FACTOR MUST BE LOWERED
      '       ACCORDINGLY. A REDUCTION DUE TO DEATHS IN ANY YEAR MUST AFFECT FURTHER DEATH REDUCTION

      SurplusAmount = GetPlanYearlyBuyingPower(Year)
      ' With no deaths so far the target is the full buying power; otherwise it is cut by the
      ' accumulated reduction.
      If RunningTotalExpensesReduction = CDec(0) Then
        ExpensesTarget = SurplusAmount
      Else
        ' Example: a buying power of 50,000 and an accumulated reduction of 0.4 give Round(0.6 ×
        ' 50,000) = 30,000.
        ExpensesTarget = Math.Round((CDec(1) - RunningTotalExpensesReduction) * SurplusAmount, 0)    'MISPLACED 1- (5/18/04)
      End If

      ' Before payouts start the target is zero, so any funds the passes raise beyond the 1,000
      ' margin below are treated as surplus.
      If Year < Parameters.PlanPayoutStartYear Then ExpensesTarget = CDec(0)  '2/24/2019 v426
      ' Withdrawal rules set the target from the payout start year on: that year takes the run's
      ' proposed target, and each later year the rules adjust last year's target grown by this
      ' year's COLA. A principal's death steps the target down, as above.
      If RunningDecisionRules AndAlso Year >= Parameters.PlanPayoutStartYear Then
        ' In the first payout year the proposed target is used as is. Later years pass
        ' ApplyDecisionRulesToGetThisYearPayOutTarget both last year's target and that target
        ' grown by COLA; 40,000 at 0.03 becomes 41,200.
        If Year = Parameters.PlanPayoutStartYear Then
          DecisionRules.StartDecisionRulesTrial(Year)
          DecisionRulesPayOutTarget = DecisionRules.GetProposedPayOutTarget()
        Else
          DecisionRules.StartDecisionRulesYear(Year)
          ' Only this year's reduction applies here, not the running total, because
          ' DecisionRulesPayOutTarget already carries earlier cuts. A 0.25 reduction turns 40,000
          ' into 30,000 before COLA growth to 30,900 at 0.03.
          If ExpensesReduction > 0 Then
            DecisionRules.FlagDecisionRulesStepChange(Year)
            DecisionRulesPayOutTarget = Math.Round((CDec(1) - ExpensesReduction) * DecisionRulesPayOutTarget, 0)
          End If
          DecisionRulesPayOutTarget = DecisionRules.ApplyDecisionRulesToGetThisYearPayOutTarget(Year, DecisionRulesPayOutTarget, Math.Round(DecisionRulesPayOutTarget * (CDec(1) + ThisYearCola), 0))
        End If
        ExpensesTarget = DecisionRulesPayOutTarget
      End If
      ' SurplusAmount held the buying power only to derive the target. It is reset so the passes
      ' below can accumulate the funds they actually raise.
      SurplusAmount = CDec(0)

      'THE FOLLOWING LOGIC ALLOWS THE RETIREMENT FUND TO BE DEPLETED BY EXTERNAL INCOME SURPLUS INVESTMENTS, OR "HIDDEN" EXPENSES BEFORE INNHERITORS GET ANYTHING
      'IF STARTING INDIVIDUAL IRAS CAN'T COVER EXPENSES INSURANCES WON'T BE TOUCHED EVEN FOR ELF

      If CalculationCancelled Then GoTo ExitRoutine
      Call Trace(Year, "------------- Process All Transfers From Accounts Before Adding To Balances")
      ' Pass order is fixed: transfers before balances grow (24), costs (12), earnings (16, 17),
      ' deposits (15), transfers after growth (22), then the payout sources. Each pass sees the
      ' balances left by the passes before it.
      Call DoAllAccountsTransaction(24, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      Call Trace(Year, "------------- Process All Costs That Add To The Total Of Retirement Expenses")
      Call DoAllAccountsTransaction(12, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      Call Trace(Year, "------------- Process All Earnings That Add To Account Balances")
      Call DoAllAccountsTransaction(16, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine
      Call DoAllAccountsTransaction(17, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      Call Trace(Year, "------------- Process All Deposits That Add To Account Balances")
      Call DoAllAccountsTransaction(15, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      AddThisYearRoi = True

      Call Trace(Year, "------------- Process All Transfers From Accounts After Adding To Balances")
      Call DoAllAccountsTransaction(22, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      'AT PRESENT WHEN CURRENT INDIVIDUAL 401K/IRA OWNER HAS NO CASH OR ENOUGH CASH TO COVER EXPENSES, THE FORECASTER
      'PROGRAM DOESN'T HAVE THE INTEGRITY TO CORRECTLY ALLOW A NON-RETIREMENT ACCOUNT TO FREE UP THE SHORTFALL ANY
      'EXCESS SHORTFALLS ARE PROCESSED IN THE PROGRAM TO FLOW TO THE RP ACCOUNTS OR IRREVOCABLE TRUSTRP IN THE BENEFICIARY
      'SECTION. BELOW ELIMINATES SHORTFALL PROBLEM WHERE CLIENT SUCH 57TY OLD TO TAKES SIG. DISTRIBUTION FROM IRA AND PAYS
      'TAX TO RELIEVE PROBLEM - MONTECARLO PROCESSING HAS NOT PICKED UP VALUE OF SUCH PAYOUTS SINCE THE
      'OF THE VALUE CAUSED BY SHORTFALL AMOUNT TO MINIMUM CASH IS NOT MATERIALLY LESS THEN TOTAL VALUE SHORTFALL
      'IF PAYOUT TARGET IS JUST MISSED
      '
      ' ONE ANOMALY OF SHORTFALL PAY PROCESS EXIST IS THAT WHEN THE ACCOUNT BEING USED
      ' TO MAKE UP THE SHORTFALL IS A JOINTLY OWNED ACCOUNT, THE OTHER JOINT OWNER IS
      ' AVOIDING ALL OF THE TAX ON A TRANSACTION THAT WILL ONLY BE PHASED OUT AS PART
      ' OF A NON-TAXABLE TRASNACTION ON DISOLUTION OF THE ACCOUNT

      Call Trace(Year, "------------- Process All IRA Minimum Required Distributions That Add To Available Retirement Expense Funds")
      ' Required minimum distributions (45) run before payments (41, 42) and withdrawals (43), so
      ' required amounts count toward the target before the other sources run.
      Call DoAllAccountsTransaction(45, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      Call Trace(Year, "------------- Process All Payments That Add To Available Retirement Expense Funds")
      Call DoAllAccountsTransaction(41, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      Call DoAllAccountsTransaction(42, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      Call Trace(Year, "------------- Process All Withdrawals That Add To Available Retirement Expense Funds")
      Call DoAllAccountsTransaction(43, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      Call Trace(Year, "------------- Process Shortfall Payouts From Accounts To Add To Available Retirement Expense Funds")
      ' GetShortfallPayouts is the last attempt to close any gap between SurplusAmount and
      ' ExpensesTarget before surplus and shortfall are judged.
      Call GetShortfallPayouts(Year, SurplusAmount, ExpensesTarget, False)
      If CalculationCancelled Then GoTo ExitRoutine

      ' Surplus is handled only when it beats the target by more than 1,000. A target of 30,000
      ' with 31,500 raised sends 1,500 on; 30,800 raised is left as is.
      If ExpensesTarget >= 0 AndAlso SurplusAmount > ExpensesTarget + 1000 Then  '2012-12-23 Changed from 0 to +1000 and if <1000 must return error

        ' The destination is looked up once per run. If it is missing or unnamed, the message is
        ' logged and shown only that first time, and SurplusDestObject stays Nothing, so later
        ' years skip the excess payout without another message.
        If Not SurplusMsgAsked Then

          MsgInfo = ""
          SurplusMsgAsked = True

          If Len(Parameters.SurplusPayoutDestinationTitle) > 0 Then
            SurplusDestObject = ReturnNamedObject(Parameters.SurplusPayoutDestinationTitle)
            If SurplusDestObject Is Nothing Then
              MsgInfo = "Unable to find account " & Parameters.SurplusPayoutDestinationTitle & " to receive any excess funds from withdrawal instructions," & _
                " pension Or annuity payments, required IRA distributions, Or external income beyond retirement expense requirements." & vbNewLine & _
                  vbNewLine & _
                    "Plan results may be in error." & vbNewLine & _
                      vbNewLine & _
                        "This account's name is specified in the Parameters data entry window."
            End If
          Else
            MsgInfo = "You mistakenly forgot to specify an account to receive any excess funds from withdrawal instructions, " & _
              "pension or annuity payments, required IRA distributions, or external income. You potentially have excess funds beyond retirement expense requirements in " & Year & "." & vbNewLine & _
                vbNewLine & _
                  "Plan results may be in error." & vbNewLine & _
                    vbNewLine & _
                      "This missing account can be specified in the Parameters data entry window."
          End If
          If Len(MsgInfo) > 0 Then
            Call Summary.ErrorLog(Year, "Calculation Result", MsgInfo, False)
            If ShowMsgBox(MsgInfo, MsgBoxStyle.Exclamation + MsgBoxStyle.OkCancel, "Forecaster", MessageBoxButtons.OKCancel) = MsgBoxResult.Cancel Then CalculationCancelled = True
            ' CalculationError is set even when the user chooses OK, so the results are marked as
            ' in error either way.
            CalculationError = True
            If CalculationCancelled Then GoTo ExitRoutine
          End If

        End If

        If SurplusDestObject IsNot Nothing Then

          Call Trace(Year, "------------- Process Any Surplus Available Retirement Expense Funds")

          ' If the destination accepts the excess, SurplusAmount is trimmed to the target, so the
          ' shortfall test and year-end passes see exactly the target. Otherwise the full surplus
          ' stays and the UI gets a chance to process pending messages.
          ExcessAmount = SurplusAmount - ExpensesTarget
          If PayoutTheExcess(64, Year, ExcessAmount, SurplusDestObject) Then
            SurplusAmount = ExpensesTarget
          Else
            System.Windows.Forms.Application.DoEvents()
          End If

        End If

      End If

      ' Shortfall reporting covers only years before LastPlanYear; the final plan year is not
      ' tested.
      If Year < Parameters.PlanCalculationStartYear + LifeExpectancy Then
        If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
          '2013-01-01
          If SurplusAmount + 1000 <= ExpensesTarget Then
            DialogFormProgress.SetProgressBarColor(DialogFormProgress.ProgressBarCalculation, Drawing.Color.Red)
          Else
            DialogFormProgress.SetProgressBarColor(DialogFormProgress.ProgressBarCalculation, Drawing.Color.DodgerBlue)
            DialogFormProgress.SetProgressBarColor(DialogFormProgress.ProgressBarMonteCarlo, Drawing.Color.DodgerBlue)
          End If

        End If

        ' Only a gap of more than 1,000 is logged, and only for the first such year in a run. A
        ' target of 30,000 with 28,500 raised is reported; with 29,000 raised the bar turns red
        ' but nothing is logged.
        If SurplusAmount + 1000 < ExpensesTarget Then
          If MsgAsked = False Then
            MsgAsked = True
            MsgInfo = "Unable to provide required payout of " & Format(ExpensesTarget, "###,###,###,##0") & " in " & Format(Year, "") & ". Only " & Format(SurplusAmount, "###,###,###,##0") & " available."
            Call Summary.ErrorLog(Year, "Calculation Result", MsgInfo, False)
            CalculationError = True
          End If
        End If
      End If

      Call Trace(Year, "------------- Process Payments Into Accounts Having Cost Requirements")
      ' Payments into accounts with cost requirements (62) come after the surplus and shortfall
      ' checks, and gift taxes due are then paid from what remains.
      Call DoAllAccountsTransaction(62, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      ' THE FOLLOWING PAYS ANY EXPENSE FROM LEFT OVER ACCOUNT MONIES, INSURANCE, PENSIONS,
      ' ANNUITIES THAT WHICH AT END OF  LIFETIME OF OWNER OR JOINT OWNER, ANY GIFT
      ' TAXES DUE NEED TO BE PAID
      PayExcessGiftTaxPaymentsDue(Year)

      'THE FOLLOWING NEEDS TO BE DONE MAPPING OF THE GIFT TAXES REQUIRES MORE THAN JUST THE REDUCTION MONIES AS
      'AS WAS DONE FOR PRINCIPAL AND JOINT SPOUSE REDUCTION EXPENSES

      Call Trace(Year, "------------- Show All Year End Numbers")
      ' Code 3 closes the year. Inside DoAllAccountsTransaction it also triggers the IRA
      ' cost-basis trace right after the IRAs are processed.
      Call DoAllAccountsTransaction(3, Year, SurplusAmount, ExpensesTarget)
      If CalculationCancelled Then GoTo ExitRoutine

      ' In the last plan year a simulation run records the plan's net worth as this iteration's
      ' outcome, while a plain run stores it as MonteCarloTarget.
      If Year = LastPlanYear Then
        If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
          MonteCarloResults.LogMonteCarloIteration(GetNetWorthOfPlan(Year))
        Else
          MonteCarloTarget = GetNetWorthOfPlan(Year)
        End If
      End If

      Call Trace(Year, "------------- Total Funds Available For Retirement Expenses = " & FormatDollars(SurplusAmount, "###,###,###,##0"))

      ' The yearly fold moves each person's per-recipient premium and bequest gifts into the
      ' cumulative totals and clears the yearly slots for next year.
      Call ClearCumulativeAmounts(True)

      ' Market simulation sets up its next-year parameters only after this year is fully
      ' processed.
      If RunningMarketSim Then
        Call SetNextYearMarketSimulationParameters()
      End If

      ' Decision-rules years end only from the payout start year on, matching the years in which a
      ' trial or year was started above.
      If RunningDecisionRules AndAlso Year >= Parameters.PlanPayoutStartYear Then
        DecisionRules.EndDecisionRulesYear(Year)
      End If

      ' Lets the UI repaint and handle input once per plan year.
      System.Windows.Forms.Application.DoEvents()
    Next

    ' ********************************************************

    ' END OF YEAR CALCULATIONS

    ' ********************************************************

    Call Trace(Year, "------------- Process Death Benefits Paid After Final Year")
    ' After the loop Year is one past LastPlanYear, so the closing passes and the estate run for
    ' that following year. True marks the after-final-year death-tax determination, followed by
    ' passes 21 and 20 as in the loop and then code 5.
    Call DetermineEffectiveDeathTaxes(Year, True) '12/9/2018 v412
    Call DoAllAccountsTransaction(21, Year, SurplusAmount, ExpensesTarget)
    If CalculationCancelled Then GoTo ExitRoutine
    Call DoAllAccountsTransaction(20, Year, SurplusAmount, ExpensesTarget)
    If CalculationCancelled Then GoTo ExitRoutine

    Call DoAllAccountsTransaction(5, Year, SurplusAmount, ExpensesTarget)
    If CalculationCancelled Then GoTo ExitRoutine

    ' With Year one past LastPlanYear, this picks up spouses whose death year was the final plan
    ' year.
    Call LogPersonDeathBequests(Year)

    'SEPARATE 2006-10-09
    If RunningDecisionRules Then
      ' A decision-rules run returns the trial's outcome instead of computing the overall estate.
      Return DecisionRules.EndDecisionRulesTrial(Year)
    Else
      Call CalculateOverAllEstate(Year)
      Return True
    End If

' Reached only through GoTo after a cancellation; nothing assigns the result here, so the function
' returns False.
ExitRoutine:

  End Function

  ''' <summary>
  ''' Runs the pass only while the target exceeds the funds raised, so a target already met skips
  ''' it. A cancellation inside is turned into a ForecasterException for TryTheCalculations to
  ''' catch; otherwise the result is always True.
  ''' </summary>
  Private Function DoShortfallTransaction(ByVal TransCode As Integer, _
                                          ByVal CurrentYear As Integer, _
                                          ByRef CurrentPayOutBalance As Decimal, _
                                          ByRef CurrentPayOutTarget As Decimal) As Boolean

    If CurrentPayOutTarget > CurrentPayOutBalance Then
      Call DoAllAccountsTransaction(TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget)
      If CalculationCancelled Then Throw New ForecasterException
    End If
    Return True

  End Function

  '7/23/04
  ' April 2014
  Public Sub ClearCumulativeAmounts(ByVal Yearly As Boolean)
    Dim Recipient As Integer

    ' Yearly=False is the run-start reset, and Yearly=True is the year-end fold.
    If Not Yearly Then
      OverAllIrrevocableTrustStartValue = CDec(0)
      OverAllIrrevocableTrustBasis = CDec(0)
      OverAllIrrevocableTrustFinalValue = CDec(0)
    End If

    For Each TheObject As PlanItem In Persons.theCollection

      If Yearly Then
        ' Recipient slots are folded from 1 through LastRecipientIndex; the run-start reset
        ' dimensions the arrays with LastRecipientIndex + 1.
        For Recipient = 1 To LastRecipientIndex
          TheObject.CumulativeInsurancePremiumPaymentGifts += TheObject.GetTheCumulativeYearlyPremiumPaymentGifts(Recipient)
          TheObject.CumulativeGiftBequests += TheObject.GetTheCumulativeYearlyGiftBequests(Recipient)
          TheObject.ClearTheCumulativeYearlyPremiumPaymentGifts(Recipient)
          TheObject.ClearTheCumulativeYearlyGiftBequests(Recipient)
        Next
      Else
        ' DeathNoticeJournaled is cleared so that each run journals a person's death once in
        ' TestForPersonDeath.
        TheObject.DeathNoticeJournaled = False
        TheObject.DimensionCumulativeYearlyPremiumPaymentGifts(LastRecipientIndex + 1)
        TheObject.DimensionCumulativeYearlyGiftBequests(LastRecipientIndex + 1)
        TheObject.CumulativeGiftBequests = CDec(0)
        TheObject.CumulativeGiftTaxPaid = CDec(0)
        TheObject.CumulativeInsurancePremiumPaymentGifts = CDec(0)
        TheObject.CumulativeInsurancePremiumPaymentGiftTaxPaid = CDec(0)
      End If

    Next

  End Sub

  ''' <summary>
  ''' Sets the IRA's withdrawal flags. When withdrawal is required, it also sets the payout divisor
  ''' from the life-expectancy tables, indexed by the owner's age and, for the joint option, the
  ''' beneficiary's age. Ages are calendar-year differences, and the birth month is used only for
  ''' the half-year tests.
  ''' </summary>
  Public Sub DetermineDivisorForIraWithdrawals(ByVal CurrentYear As Integer, _
                                                 ByVal CallerObject As PlanItem)

    ' For example, for a 30-year payment period, the divisor for the first year would be 30.  
    '     The divisor for the second year would be 29, and so on.
    'OR even thought maybe a Division Factor of zero, you still have to taken these funds out

    Dim BeneficiaryObject, PersonObject, PartnerObject As PlanItem
    Dim IRAObject As PlanItem
    Dim OwnerAge As Integer
    Dim BeneficiaryAge As Integer
    Dim OwnerMonthOffset As Integer
    Dim OwnerYearOffset As Integer
    Dim Divisor As Decimal

    IRAObject = CallerObject
    With IRAObject

      PersonObject = ReturnNamedObject(.Owner)
      ' If the owner can't be found, the user is told and the IRA's flags and divisor are left
      ' unchanged.
      If PersonObject Is Nothing Then
        UserErrorMsg(CurrentYear, "Can't find " & .Owner & ", the owner of " & .Title & _
                     ". This IRA is ignored and the plan's calculation is in error.", CallerObject, CalculationCancelled)
        Exit Sub
      End If

      With PersonObject

        ' Nothing is set once the owner is dead.
        If .Dead Then Exit Sub

        OwnerAge = CurrentYear - Year(.BirthDate)
        OwnerYearOffset = OwnerAge
        ' Ages beyond the single-life table are clamped to its last row. The same offset is the
        ' row index into the joint table.
        If OwnerYearOffset > UBound(IRAsSingleLifeExpectancy) Then OwnerYearOffset = UBound(IRAsSingleLifeExpectancy)
        IRAObject.OwnerYearsLeft = .LifeExpectancy - OwnerAge
        OwnerMonthOffset = Month(.BirthDate)
        ' At age 59 only birth months January through June qualify, so the owner reaches 59½
        ' within the year. Someone born in March qualifies in the year they turn 59; someone born
        ' in September waits until the year they turn 60. This only ever sets the flag to True.
        If OwnerAge > 59 OrElse (OwnerAge = 59 AndAlso OwnerMonthOffset < 7) Then 'GOT 59.5 YEARS BY THE END OF THE YEAR
          IRAObject.MayWithdraw = True
        End If

        If .IsDisabled Then '2018-01-09
          IRAObject.MayWithdraw = True
        End If

        If IRAObject.RothIRA OrElse IRAObject.Roth401kPlan Then
          IRAObject.MustWithdraw = False
        Else
          ' Non-Roth plans must withdraw from the year the owner turns 70 for births in January
          ' through June, and from 71 otherwise. Roth IRAs and Roth 401(k)s have the flag cleared
          ' instead.
          If OwnerAge > 70 OrElse (OwnerAge = 70 AndAlso OwnerMonthOffset < 7) Then
            IRAObject.MustWithdraw = True
          End If
        End If
      End With

      If .MustWithdraw Then

        If .JointLifeExpectancyWithSpouseOption Then

          ' The first active beneficiary's age is used, or for a trust beneficiary the age of the
          ' trust's owner. If a lookup fails outside the development environment, BeneficiaryAge
          ' stays 0.
          BeneficiaryObject = ReturnBeneficiaryObject(CurrentYear, CallerObject)
          If BeneficiaryObject Is Nothing Then
            If InDevEnv() Then Stop
          Else
            PartnerObject = ReturnNamedObject(BeneficiaryObject.BeneficiaryName)
            If PartnerObject Is Nothing Then
              If InDevEnv() Then Stop
            ElseIf PartnerObject.ObjectType = "person" Then

              BeneficiaryAge = CurrentYear - Year(PartnerObject.BirthDate)

            Else 'trust
              PersonObject = ReturnNamedObject(PartnerObject.Owner)
              If PersonObject IsNot Nothing AndAlso PersonObject.ObjectType = "person" Then

                BeneficiaryAge = CurrentYear - Year(PersonObject.BirthDate)

              Else
                If InDevEnv() Then Stop
              End If
            End If
          End If

          ' Outside the development environment a failed table lookup, such as a beneficiary age
          ' beyond the table, is skipped, and Divisor keeps its initial 0.
          If Not InDevEnv() Then On Error Resume Next '9/7/2013 IF NO BIRTHDATE HAS BEEN GIVEN THEN BENEFICAIRY AGE OFFSET WILL FAILURE INDICTING EDIT MUST BE DONE TO CATCH
          Divisor = IRAsWithSpouseLifeExpectancy(OwnerYearOffset, BeneficiaryAge)
          On Error GoTo 0

        Else

          If .SingleLifeExpectancyPayoutOption Then

            If Not InDevEnv() Then On Error Resume Next '5/27/14
            Divisor = IRAsSingleLifeExpectancy(OwnerYearOffset)
            On Error GoTo 0

          Else
            ' When neither payout option is set, Divisor stays at 0.
            If InDevEnv() Then Stop
          End If
        End If

        IRAObject.RecalculationLifeExpectancyCalculation = True

        ' A divisor of 0 is stored as is whenever no table value was found.
        .PayoutDivisor = Divisor

        'Calculation = Yearly IRA Payout Amount = (Current IRA Balance)/(Divisor)

      End If
    End With

  End Sub

  ''' <summary>
  ''' Returns the ItemNumber-th beneficiary, counting only those not flagged IgnoreNow. It returns
  ''' Nothing when there are none, too few, or the chosen one died in an earlier year. With
  ''' beneficiaries A (ignored), B and C, item 2 is C. A dead beneficiary is reported once per
  ''' caller through BeneficiaryError, unless SkipPersonDeadError asks for it back regardless.
  ''' </summary>
  Public Function ReturnBeneficiaryObject(ByVal CurrentYear As Integer, _
                                          ByRef CallerObject As PlanItem, _
                                          Optional ByVal SkipPersonDeadError As Boolean = False, _
                                          Optional ByVal ItemNumber As Integer = 1) As PlanItem

    Dim BeneficiaryObjectFound As Boolean
    Dim BeneficiaryObjectName As String
    Dim TheObject, tmpCollection As PlanItem
    Dim LastItemNumber As Integer : LastItemNumber = 0

    TheObject = Nothing

    tmpCollection = CallerObject.Beneficiaries
    If tmpCollection.Count = 0 Then
      Return Nothing
    Else
      For Each TheObject In tmpCollection.theCollection
        'beneficiaryName we know will not have IgnoreNow set
        If TheObject.IgnoreNow Then 'Don't tally
        Else
          LastItemNumber = LastItemNumber + 1
          If LastItemNumber = ItemNumber Then BeneficiaryObjectFound = True : Exit For
        End If
      Next
      If BeneficiaryObjectFound = False Then Return Nothing

      Dim BeneficiaryObject As PlanItem = TheObject

      BeneficiaryObjectName = BeneficiaryObject.BeneficiaryName

      ' PersonDead is true only for a death before CurrentYear, so a beneficiary who dies at the
      ' end of this year still counts as alive.
      If PersonDead(BeneficiaryObjectName, CurrentYear) Then
        If SkipPersonDeadError Then
          Return BeneficiaryObject
        Else
          If CallerObject.BeneficiaryError = False Then
            UserErrorMsg(CurrentYear, "You have mistakenly specified a beneficiary, " & BeneficiaryObjectName & _
                                      ", for " & CallerObject.Title & " who is not alive when beneficiaries are required. Results are in error.", _
                                      CallerObject, CalculationCancelled)
            CallerObject.BeneficiaryError = True
          End If
          Return Nothing
        End If
      Else
        Return BeneficiaryObject
      End If

    End If

  End Function

  ''' <summary>
  ''' Copies the items into a list and sorts it with CurrentSortTarget set to TREEVIEWSEQUENCE. It
  ''' resets the target to NOTARGET afterwards and rebuilds the collection in the sorted order.
  ''' </summary>
  Public Sub SortCollectionByTreeviewSequence(ByRef CollectionObject As PlanItem)

    ' IS NOT BEING USED SINCE MADE TO FUNDS DIRECTLY THROUGH THE PlanItem OBJECT

    Dim Object2 As PlanItem
    Dim TmpList As New ArrayList
    Dim index As Integer

    For Each Object2 In CollectionObject.theCollection
      TmpList.Add(Object2)
    Next

    CurrentSortTarget = SortTarget.TREEVIEWSEQUENCE
    TmpList.Sort()
    CurrentSortTarget = SortTarget.NOTARGET

    With CollectionObject
      .Clear()
      For index = 0 To (TmpList.Count - 1)
        .AddNewItem(CType(TmpList(index), PlanItem))
      Next
    End With

  End Sub

  Public Function TestFor3rdPartyDeath(ByVal CurrentYear As Integer, _
                                       ByRef CallerObject As PlanItem) As Boolean

    Return False 'Since amount in trust will balance out to zero, don't need to make any 'irrevocable trust account' calculation adjustments

  End Function

  '2/24/2019 v425 NOT USED
  Public Function TestForIrrevocableTrustDeath(ByVal CurrentYear As Integer, _
                                               ByRef CallerObject As PlanItem) As Boolean

    ' Always reports no irrevocable trust death.
    Return False

  End Function

  ''' <summary>
  ''' Runs the death test with journal logging, for the given name or, when that is empty, the
  ''' caller's owner.
  ''' </summary>
  Public Sub LogOwnerDeath(ByVal CurrentYear As Integer, _
                           ByRef CallerObject As PlanItem, _
                           Optional ByVal SpecifiedName As String = "")

    Dim OwnerName As String

    If SpecifiedName.Length > 0 Then
      OwnerName = SpecifiedName
    Else
      OwnerName = CallerObject.Owner
    End If

    Call TestForPersonDeath(OwnerName, CurrentYear, CallerObject, True)

  End Sub

  ''' <summary>
  ''' A person is dead only from the year after their death year: with DeathYear D, year D returns
  ''' False and D+1 returns True. After a True death test the person is always in the year's cache,
  ''' so the dictionary lookup finds them.
  ''' </summary>
  Public Function PersonDead(ByVal PersonName As String, ByVal CurrentYear As Integer) As Boolean

    Dim CallerObject As PlanItem = Nothing

    PersonDead = TestForPersonDeath(PersonName, CurrentYear, CallerObject, False)
    If PersonDead Then PersonDead = (CType(DictionaryOfPersonDeathTestedThisYear.Item(PersonName), PlanItem).DeathYear < CurrentYear)

  End Function

  ''' <summary>
  ''' Returns True when the named person dies at the end of CurrentYear or died earlier. It uses the
  ''' shared per-year cache DictionaryOfPersonDeathTestedThisYear; the first lookup of each person
  ''' in a year scans Persons by Title and records the outcome on the person object.
  ''' </summary>
  Public Function TestForPersonDeath(ByVal PersonName As String, _
                                     ByVal CurrentYear As Integer, _
                                     Optional ByRef CallerObject As PlanItem = Nothing, _
                                     Optional ByVal LogJournalReport As Boolean = False) As Boolean
    Dim TheObject As PlanItem : TheObject = Nothing
    Dim Textstr As String

    Dim PersonDead As Boolean : PersonDead = False
    Dim Age As Integer

    If Len(PersonName) = 0 Then Return False

    ' The cache is valid only for LastCurrentYearPersonDeathTest. A new year empties it, so every
    ' person is re-evaluated once per year.
    If LastCurrentYearPersonDeathTest = CurrentYear Then
      If DictionaryOfPersonDeathTestedThisYear.ContainsKey(PersonName) Then
        TheObject = CType(DictionaryOfPersonDeathTestedThisYear.Item(PersonName), PlanItem)
        If TheObject.Dead Then   '2/9/2019
          PersonDead = True
        ElseIf TheObject.DeathYear = CurrentYear Then
          PersonDead = True
        End If
      End If
    Else
      LastCurrentYearPersonDeathTest = CurrentYear
      DictionaryOfPersonDeathTestedThisYear.Clear()
    End If

    ' A name not in the cache is looked up by Title, and a name that matches no person returns
    ' False.
    If TheObject Is Nothing Then
      For Each TheObject In Persons.theCollection
        If TheObject.Title = PersonName Then
          Age = CurrentYear - Year(TheObject.BirthDate)
          ' With birth year B and life expectancy 90, year B+90 sets DeathYear and returns True
          ' while Dead stays False, since death falls at year end. Year B+91 and later set Dead.
          ' Any younger age clears both.
          If Age > TheObject.LifeExpectancy Then
            TheObject.Dead = True
            PersonDead = True
          ElseIf Age = TheObject.LifeExpectancy Then
            TheObject.DeathYear = CurrentYear
            TheObject.Dead = False
            PersonDead = True
            ' The low-life-expectancy warning is raised only in the death year and only when a
            ' caller item is passed.
            If TheObject.LifeExpectancy < 30 AndAlso CallerObject IsNot Nothing Then
              UserErrorMsg(CurrentYear, "Unusually low life expectancy of " & CStr(TheObject.LifeExpectancy) & " years for " & PersonName & _
                           ". Please change if this is not correct.", CallerObject, CalculationCancelled)

            End If
          Else
            TheObject.DeathYear = 0
            TheObject.Dead = False
          End If
          DictionaryOfPersonDeathTestedThisYear.Add(PersonName, TheObject)
          Exit For 'KEYS NEED TO BE UNIQUE ANYWAY
        End If
      Next
    End If

    ' Logging happens once per caller item, through DeathNoticeRecieved, and once per person in
    ' the estate journal, through DeathNoticeJournaled. The message gives the life expectancy as
    ' the age at death.
    If PersonDead Then
      If LogJournalReport AndAlso CallerObject IsNot Nothing AndAlso CallerObject.DeathNoticeRecieved = False Then 'OK LOG
        CallerObject.DeathNoticeRecieved = True
        Textstr = "Death of " & PersonName & " at end of year, age " & Format(TheObject.LifeExpectancy, "")
        Call Trace(CurrentYear, Textstr)
        If TheObject.DeathNoticeJournaled = False Then

          TheObject.DeathNoticeJournaled = True 'ONLY ONE JOURNAL DEATH LOG
          PlanResults.LogEstateEntry(CurrentYear, CDec(-1), Textstr)
        End If
        ' For an account caller whose joint owner died, ", joint owner" is appended only to that
        ' account's own journal entry, after the estate entry is written.
        If CallerObject.ObjectType = "account" AndAlso CallerObject.JointOwner = PersonName Then
          Textstr = Textstr & ", joint owner"
        End If
        Call CallerObject.LogJournalEntry(CurrentYear, CDec(-1), Textstr)
      End If
    End If

    Return PersonDead

  End Function

  ''' <summary>
  ''' The insured counts as alive through the year of death and as dead from the following year: a
  ''' death year D gives True in D and False in D+1.
  ''' </summary>
  Public Function InsuredAlive(ByVal CurrentYear As Integer, _
                               ByVal theObject As PlanItem) As Boolean

    With theObject
      If .InsuredDied Then
        If .InsuredDeathYear < CurrentYear Then
          Return False
        End If
      End If
    End With

    Return True

  End Function

  ''' <summary>
  ''' Same rule for the owner. PayoutTheExcess uses it to refuse surplus for an account whose owner
  ''' died in an earlier year.
  ''' </summary>
  Public Function OwnerAlive(ByVal CurrentYear As Integer, _
                             ByVal theObject As PlanItem) As Boolean

    With theObject
      If .OwnerDied Then
        If .OwnerDeathYear < CurrentYear Then
          Return False
        End If
      End If
    End With

    Return True

  End Function

  ''' <summary>
  ''' Returns True only when CollectPayins reports a positive result for paying the surplus into
  ''' DestObject. A dead owner or a zero result leaves the default False, and DoTheCalculations then
  ''' keeps the surplus untrimmed. The dead-owner error is raised once per destination through
  ''' TransferError.
  ''' </summary>
  Private Function PayoutTheExcess(ByVal TransCode As Integer, _
                                     ByVal CurrentYear As Integer, _
                                     ByVal Surplus As Decimal, _
                                     ByVal DestObject As PlanItem) As Boolean

    Dim Msg As String : Msg = ""
    Dim TranDone As Decimal
    TranDone = CDec(0)

    If OwnerAlive(CurrentYear, DestObject) = False Then
      Msg = "Owner of " & DestObject.Title & " died, can't pay surplus payout amount to this account."
      PayoutTheExcess = False
      If DestObject.TransferError = False Then
        DestObject.TransferError = True
        Msg = Msg & " Your plan results are in error."
        Call UserErrorMsg(CurrentYear, Msg, DestObject, CalculationCancelled)
      End If

    Else
      If CollectPayins(TransCode, CurrentYear, DestObject, Surplus, TranDone) > 0 Then
        PayoutTheExcess = True
      End If
    End If
  End Function

  ''' <summary>
  ''' Totals this year's pension and other-income payments for items owned by spouses, resolving
  ''' each item's owner through ReturnOwnerDetailObject. Social Security is never in the total; with
  ''' ExcludeSocialSecurity it is also left out of the decision-rules accounting rows. Returns 0
  ''' when Persons is Nothing.
  ''' </summary>
  Public Function CollectPensionIncomeAccountingData(ByVal CurrentYear As Integer, _
                                                       Optional ByVal ExcludeSocialSecurity As Boolean = False) As Decimal
    Dim PensionCollection As PlanItem = Pensions
    Dim PensionObject, PersonObject As PlanItem
    Dim PensionPersonStruc As OwnerDetails
    Dim PensionOwnerName As String
    Dim SocialSecurityString As String = "Social Security"
    Dim PensionIncome As PensionIncome
    Dim PensionIncomeType As String

    Dim TotalPensionIncome As Decimal = CDec(0)

    'NOTE: WITHDRAWAL ACCOUNTING IS ONLY REQUIRED IN THE FIRST YEAR

    If Persons Is Nothing Then Exit Function

    ' Each pension is checked against every spouse but counted only for the spouse its owner
    ' resolves to, so it enters the total at most once.
    For Each PersonObject In Persons.theCollection
      If PersonObject.IsASpouse Then
        For Each PensionObject In PensionCollection.theCollection
          PensionPersonStruc = ReturnOwnerDetailObject(PensionObject, True) '8/12/11
          If PensionPersonStruc.OwnerNotFound = False AndAlso PensionObject.ObjectType = "pension" AndAlso _
             PensionPersonStruc.OwnerPersonName = PersonObject.Title Then
            PensionOwnerName = PensionObject.Title
            If PensionObject.SocialSecurityBenefit Then
              If ExcludeSocialSecurity Then
                GoTo NextPensionObject
              Else
                PensionIncomeType = SocialSecurityString
              End If
            ElseIf PensionObject.OtherIncome Then
              PensionIncomeType = "Other"
            Else
              PensionIncomeType = "Pensions"
            End If
            PensionIncome = GetPensionIncomeValue(CurrentYear, PensionObject, False)

            ' While decision rules are collecting withdrawal accounting, each paying pension adds
            ' a blank separator row and rows for gross payment, tax and net payment. Its net
            ' payment is also added to DecisionRules.TotalIncomeAmount.
            If RunningDecisionRules Then
              If DecisionRules.CollectingWithdrawalAccounting Then
                If PensionIncome.CurrentPayment > 0 Then

                  With DecisionRules.WorkingWithdrawalAccounting
                    .Add(New WithdrawalAccountingRowData("", "")) 'no need to redimension
                    .Add(New WithdrawalAccountingRowData("First Year " & PensionIncomeType & " Income From " & PensionOwnerName, FormatDollars(PensionIncome.CurrentPayment, "###,###,###,##0")))
                    .Add(New WithdrawalAccountingRowData("Tax Paid For " & PensionIncomeType & " Income From " & PensionOwnerName, FormatDollars(PensionIncome.TaxPayment, "###,###,###,##0")))
                    .Add(New WithdrawalAccountingRowData("Net Expenses Payout From " & PensionIncomeType & " Income From " & PensionOwnerName, FormatDollars(PensionIncome.NetPayment, "###,###,###,##0")))
                    DecisionRules.TotalIncomeAmount += PensionIncome.NetPayment
                  End With

                End If
              End If

            End If

            ' Social Security payments can appear in the accounting rows but are never part of the
            ' returned total.
            If PensionIncomeType <> SocialSecurityString Then
              TotalPensionIncome = TotalPensionIncome + PensionIncome.CurrentPayment
            End If

          End If
NextPensionObject:
        Next

      End If
    Next

    Return TotalPensionIncome

  End Function

  ''' <summary>
  ''' Sums the net pension payments of all spouses; other persons are skipped, and a Nothing Persons
  ''' gives 0.
  ''' </summary>
  Public Function GetTaxAdjustedIncome(ByVal CurrentYear As Integer) As Decimal
    Dim PersonObject As PlanItem : PersonObject = Nothing
    Dim TotalIncome As Decimal : TotalIncome = CDec(0)

    If Persons Is Nothing Then
      Return TotalIncome
    Else
      'IS THIS SUBROUTINE CALLED IN ANY NON-SPOUSED TRUST ENVIRONMENT
      For Each PersonObject In Persons.theCollection
        If PersonObject.IsASpouse Then
          TotalIncome = TotalIncome + GetTaxAdjustedIncomeOfPerson(CurrentYear, PersonObject.Title)
        End If
      Next
      Return TotalIncome
    End If
  End Function

  Private Function GetTaxAdjustedIncomeOfPerson(ByVal CurrentYear As Integer, _
                                                ByVal PersonName As String) As Decimal

    GetTaxAdjustedIncomeOfPerson = CDec(0.0)
    GetTaxAdjustedIncomeOfPerson = GetTaxAdjustedIncomeOfPerson + _
                                   GetTaxAdjustedIncomeOfPersonObjects(CurrentYear, Pensions, PersonName)

  End Function

  ''' <summary>
  ''' Adds net payments from pension items whose resolved owner is PersonName; non-pension items and
  ''' unresolved owners are skipped.
  ''' </summary>
  Private Function GetTaxAdjustedIncomeOfPersonObjects(ByVal CurrentYear As Integer, _
                                                       ByVal Coll1 As PlanItem, _
                                                       ByVal PersonName As String) As Decimal

    Dim theObject As PlanItem
    Dim OwnerStruct As OwnerDetails
    Dim NetPayment As Decimal : NetPayment = CDec(0)


    For Each theObject In Coll1.theCollection
      With theObject

        OwnerStruct = ReturnOwnerDetailObject(theObject, True) '8/12/11
        If OwnerStruct.OwnerNotFound = False Then

          If .ObjectType = "pension" Then
            If OwnerStruct.OwnerPersonName = PersonName Then
              Dim PensionIncomeStruct As PensionIncome = GetPensionIncomeValue(CurrentYear, theObject, False)
              NetPayment = NetPayment + PensionIncomeStruct.NetPayment
            End If
          End If
        End If
      End With
    Next

    Return NetPayment

  End Function

  ''' <summary>
  ''' Sums the payout-eligible starting balances of every spouse; with no spouses or no Persons the
  ''' value is 0.
  ''' </summary>
  Public Function GetPortfolioValueOfPlan(ByVal CurrentYear As Integer) As Decimal

    GetPortfolioValueOfPlan = CDec(0) 'Assume no spouses remaining so the plan has no value
    If Persons Is Nothing Then Exit Function
    For Each theObject As PlanItem In Persons.theCollection
      If theObject.IsASpouse Then
        GetPortfolioValueOfPlan += GetTotalValueOfPerson(CurrentYear, theObject.Title)
      End If
    Next

  End Function

  ''' <summary>
  ''' Adds the person's balances across annuities, accounts, insurances and IRAs; pensions are not
  ''' included.
  ''' </summary>
  Private Function GetTotalValueOfPerson(ByVal CurrentYear As Integer, _
                                        ByVal PersonName As String) As Decimal

    'NOTE:  NO PENSIONS ARE INCLUDED
    GetTotalValueOfPerson = CDec(0)
    GetTotalValueOfPerson = GetTotalValueOfPerson + GetTotalValueOfPersonObjects(CurrentYear, Annuities, PersonName)
    GetTotalValueOfPerson = GetTotalValueOfPerson + GetTotalValueOfPersonObjects(CurrentYear, Accounts, PersonName)
    GetTotalValueOfPerson = GetTotalValueOfPerson + GetTotalValueOfPersonObjects(CurrentYear, Insurances, PersonName)
    GetTotalValueOfPerson = GetTotalValueOfPerson + GetTotalValueOfPersonObjects(CurrentYear, IRAs, PersonName)

  End Function

  ''' <summary>
  ''' Counts the starting balances, floored at zero, of items whose resolved owner is PersonName and
  ''' that pass TestForPersonIsSourceOfPayoutFunds. Fixed or annuitized annuities, irrevocable trust
  ''' accounts, trust-owned items and accounts with restricted plan withdrawals are skipped. A joint
  ''' item counts in full for its owner and not at all for the joint owner.
  ''' </summary>
  Private Function GetTotalValueOfPersonObjects(ByVal CurrentYear As Integer, _
                                                ByVal Coll1 As PlanItem, _
                                                ByVal PersonName As String) As Decimal
    Dim theObject As PlanItem
    Dim OwnerStruct As OwnerDetails
    Dim Temp, Balance As Decimal

    Temp = CDec(0)
    For Each theObject In Coll1.theCollection
      With theObject
        'ANNUITIES CAN BE VALUES IF VARIABLE ANNUITY
        If .ObjectType = "annuity" Then
          If .VariableAnnuity = False OrElse .AnnuitizedSingleLifeBenefitAmount > 0 Then GoTo NextObject
        ElseIf .ObjectType = "account" Then
          If .IrrevocableTrust = True Then GoTo NextObject
        End If
        ' An empty CurrentBeneficialOwner is filled with the owner on the item itself, so this
        ' valuation also updates the item.
        If .CurrentBeneficialOwner = "" Then .CurrentBeneficialOwner = .Owner
        If TestForPersonIsSourceOfPayoutFunds(.CurrentBeneficialOwner) Then

          '10-04-2003 TWO LOGICALS WERE MISPLACED BUT DID NOT CAUSE PROBLEM BECAUSE
          'IT WAS VERY UNLIKELY IF EVER THAT AN OWNER IS NOT FOUND
          OwnerStruct = ReturnOwnerDetailObject(theObject, True) '8/12/11
          If OwnerStruct.OwnerNotFound = False Then
            If OwnerStruct.OwnerIsIrrevocableTrust = False Then
              If OwnerStruct.OwnerPersonName = PersonName Then

                If .ObjectType = "account" Then

                  If .WithdrawalsForPlanPayoutAreUnrestricted = False Then
                    GoTo NextObject
                  End If

                End If

                ' The starting balance is used rather than the in-year figures, and a negative
                ' balance counts as zero: balances of 20,000 and −5,000 add up to 20,000.
                Balance = .YearsStartingBalance
                If Balance < 0 Then Balance = CDec(0)
                Temp = Temp + Balance
              End If
            End If
          End If
        End If
      End With
NextObject:
    Next

    Return Temp

  End Function

  ''' <summary>
  ''' Sums spouse net worth: living spouses at CurrentYear, plus, once CurrentYear is past
  ''' LastPlanYear, spouses who died in LastPlanYear valued at LastPlanYear. Each person's breakdown
  ''' goes to Trace, and a Nothing Persons gives 0.
  ''' </summary>
  Public Function GetNetWorthOfPlan(ByVal CurrentYear As Integer) As Decimal
    Dim PersonObject As PlanItem : PersonObject = Nothing
    Dim TotalNetWorth As Decimal : TotalNetWorth = CDec(0)

    If Persons Is Nothing Then Exit Function
    For Each PersonObject In Persons.theCollection
      Dim DeathTaxData As DeathTaxData = Nothing
      If PersonObject.IsASpouse And PersonObject.DeathYear = LastPlanYear And CurrentYear > LastPlanYear Then
        TotalNetWorth = TotalNetWorth + GetNetWorthOfPerson(LastPlanYear, PersonObject.Title, False, , DeathTaxData)
      ElseIf PersonObject.IsASpouse And Not PersonObject.Dead Then
        TotalNetWorth = TotalNetWorth + GetNetWorthOfPerson(CurrentYear, PersonObject.Title, False, , DeathTaxData)
      End If
    Next
    Return TotalNetWorth
  End Function

  ''' <summary>
  ''' Adds the person's share of annuities, accounts, insurances and IRAs, tracing each part when
  ''' DoTrace is set. When a DeathTaxData is given, each part and the total are recorded in it.
  ''' CurrentYear is used only for the trace lines.
  ''' </summary>
  Public Function GetNetWorthOfPerson(ByVal CurrentYear As Integer, _
                                      ByVal PersonName As String, _
                                      Optional ByVal EstateValueAtDeath As Boolean = False, _
                                      Optional ByVal DoTrace As Boolean = True, _
                                      Optional ByRef DeathTaxData As DeathTaxData = Nothing) As Decimal

    Dim NetWorthOfPerson As Decimal
    Dim SummaryValue As Decimal

    NetWorthOfPerson = CDec(0)

    SummaryValue = GetNetWorthOfPersonObjects(Annuities, PersonName, EstateValueAtDeath)
    If DeathTaxData IsNot Nothing Then DeathTaxData.Annuities = SummaryValue
    NetWorthOfPerson = NetWorthOfPerson + SummaryValue
    If DoTrace Then Call Trace(CurrentYear, PersonName & "'s, net worth of annuities = " & FormatDollars(SummaryValue, "###,###,###,##0"))

    SummaryValue = GetNetWorthOfPersonObjects(Accounts, PersonName, EstateValueAtDeath)
    If DeathTaxData IsNot Nothing Then
      DeathTaxData.Accounts = SummaryValue
    End If
    NetWorthOfPerson = NetWorthOfPerson + SummaryValue
    If DoTrace Then Call Trace(CurrentYear, PersonName & "'s, net worth of accounts = " & FormatDollars(SummaryValue, "###,###,###,##0"))

    SummaryValue = GetNetWorthOfPersonObjects(Insurances, PersonName, EstateValueAtDeath)
    If DeathTaxData IsNot Nothing Then
      DeathTaxData.Insurances = SummaryValue
    End If
    NetWorthOfPerson = NetWorthOfPerson + SummaryValue
    If DoTrace Then Call Trace(CurrentYear, PersonName & "'s, net worth of insurances = " & FormatDollars(SummaryValue, "###,###,###,##0"))

    SummaryValue = GetNetWorthOfPersonObjects(IRAs, PersonName, EstateValueAtDeath)
    If DeathTaxData IsNot Nothing Then
      DeathTaxData.IRAs401ks = SummaryValue
    End If
    NetWorthOfPerson = NetWorthOfPerson + SummaryValue
    If DoTrace Then Call Trace(CurrentYear, PersonName & "'s, net worth of IRAs/401(k)s = " & FormatDollars(SummaryValue, "###,###,###,##0"))

    If DeathTaxData IsNot Nothing Then
      DeathTaxData.TotalEstate = NetWorthOfPerson
    End If

    If DoTrace Then Call Trace(CurrentYear, "Total net worth of " & PersonName & " = " & FormatDollars(NetWorthOfPerson, "###,###,###,##0"))

    Return NetWorthOfPerson

  End Function

  ''' <summary>
  ''' Values each item at its in-year balance and credits PersonName with the share their ownership
  ''' gives. Pensions, fixed or annuitized annuities, irrevocable trust accounts, terminating joint
  ''' trusts and trust-owned items are skipped.
  ''' </summary>
  Private Function GetNetWorthOfPersonObjects(ByVal Coll1 As PlanItem, _
                                              ByVal PersonName As String, _
                                              ByVal EstateValueAtDeath As Boolean) As Decimal

    Dim theObject As PlanItem
    Dim OwnerStruct As OwnerDetails
    Dim JointInterest, NetWorth As Decimal
    Dim BalanceAvailableForPayout As Decimal

    NetWorth = CDec(0)
    For Each theObject In Coll1.theCollection
      With theObject
        If .ObjectType = "annuity" Then
          If .VariableAnnuity = False OrElse .AnnuitizedSingleLifeBenefitAmount > CDec(0) Then GoTo NextObject
        ElseIf .ObjectType = "pension" Then
          GoTo NextObject
        ElseIf .ObjectType = "account" Then
          If .IrrevocableTrust OrElse .JointTrustTerminating Then GoTo NextObject
        End If

        OwnerStruct = ReturnOwnerDetailObject(theObject, True) '8/12/11

        ' The available balance is start + income + receipts − tax payments − transfers − net
        ' payout. For example, 100,000 + 5,000 + 0 − 1,000 − 0 − 24,000 = 80,000.
        BalanceAvailableForPayout = .YearsStartingBalance + .YearsIncome + .YearsReceipts - _
                                .YearsTaxPayments - .YearsTransfers - .YearsNetPayout

        If OwnerStruct.OwnerNotFound = False AndAlso OwnerStruct.OwnerIsIrrevocableTrust = False AndAlso _
           OwnerStruct.OwnerPersonName = PersonName Then
          ' While both joint owners live, each is credited half, rounded to whole dollars with
          ' ties to even, so 80,001 gives 40,000 each. For estate-at-death valuation neither is
          ' credited while both live. A sole owner, or an owner whose joint owner is dead, gets
          ' the full balance.
          If OwnerStruct.JointOwnerExists AndAlso OwnerStruct.JointOwnerDead = False Then
            If EstateValueAtDeath = False Then
              'ONLY THE OWNER'S HALF OF A JOINT ACCOUNT COUNTS
              JointInterest = Math.Round(BalanceAvailableForPayout / 2, 0)
              NetWorth = NetWorth + JointInterest
            End If
          Else
            NetWorth = NetWorth + BalanceAvailableForPayout
          End If
        End If

        ' The joint owner's side mirrors the owner's side: half while the owner lives, nothing for
        ' estate valuation, and the full balance once the owner is dead.
        If OwnerStruct.JointOwnerExists AndAlso OwnerStruct.OwnerIsIrrevocableTrust = False Then
          If OwnerStruct.JointOwnerPersonName = PersonName AndAlso OwnerStruct.OwnerDead = False Then
            If EstateValueAtDeath = False Then
              'ONLY THE JOINT OWNER'S HALF OF A JOINT ACCOUNT COUNTS
              JointInterest = Math.Round(BalanceAvailableForPayout / 2, 0)
              NetWorth = NetWorth + JointInterest
            End If
          ElseIf OwnerStruct.JointOwnerPersonName = PersonName AndAlso OwnerStruct.OwnerDead Then
            NetWorth = NetWorth + BalanceAvailableForPayout
          End If
        End If

      End With
NextObject:
    Next

    Return NetWorth

  End Function

  ''' <summary>
  ''' Traces each person's traditional IRA balance and cost basis, but only in plain runs with
  ''' tracing on and only for TraceYear. DoAllAccountsTransaction calls it for code 3 right after
  ''' the IRA pass.
  ''' </summary>
  Public Sub TraceYearEndIraCostBasisAndBalanceAmounts(ByVal CurrentYear As Integer)

    Dim PersonObject, IRAObject As PlanItem
    Dim IraFound As Boolean
    Dim TotalIraCostBasis, TotalIraBalance As Decimal

    If TraceOff Then Exit Sub
    If RunningMonteCarlo Then Exit Sub
    If RunningMarketSim Then Exit Sub
    If RunningDecisionRules Then Exit Sub
    If CurrentYear <> TraceYear Then Exit Sub

    For Each PersonObject In Persons.theCollection
      IraFound = False
      ' The basis is the running per-person figure kept by
      ' SetCurrentIraCostBasisAndBalanceAmounts, not a sum over IRA items.
      TotalIraCostBasis = PersonObject.CurrentIraCostBasis
      TotalIraBalance = CDec(0)
      For Each IRAObject In IRAs.theCollection
        If PersonObject.Title = IRAObject.Owner Then
          If IRAObject.RothIRA = False AndAlso _
             IRAObject.Roth401kPlan = False AndAlso _
             IRAObject.Normal457Plan = False Then
            IraFound = True
            ' The IRAs' year-end step has already carried the ending balance into the starting
            ' balance and cleared the ending one.
            TotalIraBalance = TotalIraBalance + IRAObject.YearsStartingBalance
          End If
        End If
      Next
      If IraFound Then
        Call Trace(CurrentYear, PersonObject.Title & ", Years Ending Traditional+Rollover IRA Balance = " & FormatDollars(TotalIraBalance, "###,###,###,##0"))
        If TotalIraCostBasis > CDec(0) Then
          Call Trace(CurrentYear, PersonObject.Title & ", Years Ending Traditional+Rollover IRA Cost Basis = " & FormatDollars(TotalIraCostBasis, "###,###,###,##0"))
        End If
      End If
    Next

  End Sub

  ''' <summary>
  ''' Maintains each person's traditional-IRA cost basis, balance and basis-to-balance ratio, with
  ''' the ratio capped at 1. With no caller it rebuilds every person from the items' CostBasis and
  ''' StartingValue. With a caller it updates only the caller's owner: Amount 0 recomputes balance
  ''' and ratio from in-year figures, a positive after-tax Amount raises the basis, and a negative
  ''' Amount lowers it in proportion. The result is never assigned, so it returns 0.
  ''' </summary>
  Public Function SetCurrentIraCostBasisAndBalanceAmounts(ByVal CurrentYear As Integer, _
                                                          Optional ByVal Amount As Decimal = 0, _
                                                          Optional ByVal CallerObject As PlanItem = Nothing, _
                                                          Optional ByVal AfterTax As Boolean = False) As Decimal

    Dim PersonObject, IRAObject As PlanItem
    Dim Owner As String

    If CallerObject Is Nothing Then

      For Each PersonObject In Persons.theCollection
        PersonObject.CurrentIraCostBasis = CDec(0)
        PersonObject.CurrentIraBalance = CDec(0)
        For Each IRAObject In IRAs.theCollection
          If PersonObject.Title = IRAObject.Owner Then
            If IRAObject.RothIRA = False AndAlso _
               IRAObject.Roth401kPlan = False AndAlso _
               IRAObject.Normal457Plan = False Then
              PersonObject.CurrentIraCostBasis = PersonObject.CurrentIraCostBasis + IRAObject.CostBasis
              PersonObject.CurrentIraBalance = PersonObject.CurrentIraBalance + IRAObject.StartingValue
            End If
          End If
        Next
        ' A zero balance leaves the person's previous ratio in place rather than resetting it.
        If PersonObject.CurrentIraBalance > 0 Then
          PersonObject.CurrentIraCostBasisToBalanceRatio = PersonObject.CurrentIraCostBasis / PersonObject.CurrentIraBalance
          If PersonObject.CurrentIraCostBasisToBalanceRatio > CDec(1) Then
            PersonObject.CurrentIraCostBasisToBalanceRatio = CDec(1)
          End If
        End If
      Next

    Else

      Owner = CallerObject.Owner

      For Each PersonObject In Persons.theCollection
        If PersonObject.Title = CallerObject.Owner Then
          ' A zero basis forces a zero ratio without recomputing the balance; a nonzero basis over
          ' a balance of zero or less also gives a ratio of 0.
          If Amount = 0 Then
            If PersonObject.CurrentIraCostBasis = CDec(0) Then
              PersonObject.CurrentIraCostBasisToBalanceRatio = CDec(0)
            Else
              PersonObject.CurrentIraBalance = CDec(0)
              For Each IRAObject In IRAs.theCollection
                If PersonObject.Title = IRAObject.Owner Then
                  If IRAObject.RothIRA = False AndAlso _
                     IRAObject.Roth401kPlan = False AndAlso _
                     IRAObject.Normal457Plan = False Then
                    PersonObject.CurrentIraBalance = PersonObject.CurrentIraBalance + _
                                                     IRAObject.YearsStartingBalance + IRAObject.YearsIncome + _
                                                     IRAObject.YearsReceipts - IRAObject.YearsTaxPayments - _
                                                     IRAObject.YearsTransfers - IRAObject.YearsNetPayout
                  End If
                End If
              Next
              If PersonObject.CurrentIraBalance > CDec(0) Then
                PersonObject.CurrentIraCostBasisToBalanceRatio = PersonObject.CurrentIraCostBasis / PersonObject.CurrentIraBalance
                If PersonObject.CurrentIraCostBasisToBalanceRatio > CDec(1) Then
                  PersonObject.CurrentIraCostBasisToBalanceRatio = CDec(1)
                End If

              Else
                PersonObject.CurrentIraCostBasisToBalanceRatio = CDec(0)
              End If
            End If
          ElseIf Amount > CDec(0) Then
            ' A positive Amount that is not after-tax changes nothing; only after-tax
            ' contributions add basis.
            If AfterTax Then
              PersonObject.CurrentIraCostBasis = PersonObject.CurrentIraCostBasis + Amount
              Call Trace(CurrentYear, CallerObject.Owner & ", All IRAs: Adjusted Cost Basis = " & _
                                      FormatDollars(PersonObject.CurrentIraCostBasis, "###,###,###,##0"))
            End If

          ElseIf Amount < CDec(0) Then
            If PersonObject.CurrentIraCostBasis > CDec(0) Then
              ' A withdrawal reduces basis only from a traditional IRA and only while basis
              ' remains. The stored ratio from the last recompute is used, not one derived from
              ' the balance summed below.
              If Not CallerObject.RothIRA AndAlso Not CallerObject.Roth401kPlan AndAlso Not CallerObject.Normal457Plan Then
                PersonObject.CurrentIraBalance = CDec(0)
                For Each IRAObject In IRAs.theCollection
                  If PersonObject.Title = IRAObject.Owner Then
                    If IRAObject.RothIRA = False AndAlso _
                       IRAObject.Roth401kPlan = False AndAlso _
                       IRAObject.Normal457Plan = False Then
                      PersonObject.CurrentIraBalance = PersonObject.CurrentIraBalance + _
                                                       IRAObject.YearsStartingBalance + IRAObject.YearsIncome + _
                                                       IRAObject.YearsReceipts - IRAObject.YearsTaxPayments - _
                                                       IRAObject.YearsTransfers - IRAObject.YearsNetPayout
                    End If
                  End If
                Next
                ' Withdrawing more than the balance wipes out the basis; otherwise the basis drops
                ' by withdrawal × ratio, so a basis of 20,000 with a ratio of 0.2 and a 10,000
                ' withdrawal leaves 18,000. A basis at or below zero also clears the ratio.
                If Math.Abs(Amount) > PersonObject.CurrentIraBalance Then
                  PersonObject.CurrentIraCostBasis = CDec(0)
                ElseIf PersonObject.CurrentIraBalance > CDec(0) Then
                  PersonObject.CurrentIraCostBasis = Math.Round(PersonObject.CurrentIraCostBasis - (Math.Abs(Amount) * PersonObject.CurrentIraCostBasisToBalanceRatio))
                End If
                If PersonObject.CurrentIraCostBasis <= CDec(0) Then
                  PersonObject.CurrentIraCostBasis = CDec(0)
                  'WORKED IN TESTING PROCESS
                  PersonObject.CurrentIraCostBasisToBalanceRatio = CDec(0)
                End If
                Call Trace(CurrentYear, CallerObject.Owner & ", All IRAs: Adjusted Cost Basis = " & _
                                        FormatDollars(PersonObject.CurrentIraCostBasis, "###,###,###,##0"))
              End If
            End If
          End If
          Exit For
        End If
      Next
    End If

  End Function

  ''' <summary>
  ''' Spouses whose death year was the previous year have their estate calculated, so each estate is
  ''' settled in the year after the death.
  ''' </summary>
  Private Sub LogPersonDeathBequests(ByVal CurrentYear As Integer)

    For Each PersonObject As PlanItem In Persons.theCollection
      If PersonObject.IsASpouse AndAlso PersonObject.DeathYear = CurrentYear - 1 Then

        Call CalculatePersonEstate(CurrentYear, PersonObject)

      End If
    Next

  End Sub

  ''' <summary>
  ''' Runs one transaction code over every item in the fixed order insurances, pensions, IRAs,
  ''' accounts, annuities. The funds raised and the target are passed by reference, so each item
  ''' sees and changes the running figures. IRAs and accounts handle the oldest spouse's items
  ''' first, and a cancellation stops before the next collection.
  ''' </summary>
  Private Sub DoAllAccountsTransaction(ByVal TransCode As Integer, _
                                      ByVal CurrentYear As Integer, _
                                      Optional ByRef CurrentPayOutBalance As Decimal = 0, _
                                      Optional ByRef CurrentPayOutTarget As Decimal = 0)
    Dim TheCollectionObject As PlanItem

    ' Social Security tax data is set for the year before any item is processed.
    Call SetSSTaxData(CurrentYear, False)

    ' Outside the development environment a runtime error is passed over and execution continues
    ' with the next statement, so later collections are still processed.
    If Not InDevEnv() Then
      On Error Resume Next
    End If

    TheCollectionObject = Insurances
    Call DoTopLevelCollAllAccounts(TheCollectionObject, TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget)
    If CalculationCancelled Then Exit Sub

    TheCollectionObject = Pensions
    Call DoTopLevelCollAllAccounts(TheCollectionObject, TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget)
    If CalculationCancelled Then Exit Sub

    TheCollectionObject = IRAs
    Call DoTopLevelCollAllAccountsForOldest1st(TheCollectionObject, TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget)
    If CalculationCancelled Then Exit Sub

    ' For code 3, the IRA cost-basis trace runs after the IRA pass and before accounts.
    If TransCode = 3 Then Call TraceYearEndIraCostBasisAndBalanceAmounts(CurrentYear)

    TheCollectionObject = Accounts
    Call DoTopLevelCollAllAccountsForOldest1st(TheCollectionObject, TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget)
    If CalculationCancelled Then Exit Sub

    TheCollectionObject = Annuities
    Call DoTopLevelCollAllAccounts(TheCollectionObject, TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget)
    If CalculationCancelled Then Exit Sub

  End Sub

  ''' <summary>
  ''' Processes items owned or jointly owned by OldestSpouse first, then all other items. The two
  ''' tests are exact opposites, so each item is processed once. Item results are not summed here.
  ''' </summary>
  Private Sub DoTopLevelCollAllAccountsForOldest1st(ByRef Coll As PlanItem, _
                                                    ByVal TransCode As Integer, _
                                                    ByVal CurrentYear As Integer, _
                                                    ByRef CurrentPayOutBalance As Decimal, _
                                                    ByRef CurrentPayOutTarget As Decimal)


    Dim Object2 As PlanItem

    If Coll Is Nothing Then Exit Sub

    'FIRST PASS DO OLDEST FIRST

    For Each Object2 In Coll.theCollection
      If Object2.Owner = OldestSpouse OrElse Object2.JointOwner = OldestSpouse Then
        Call DoOneAccountTransaction(Object2, TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, CDec(0), False)
      End If
      If CalculationCancelled Then Exit Sub
    Next

    'NOW DO ALL OTHER OBJECTS

    For Each Object2 In Coll.theCollection
      If Object2.Owner <> OldestSpouse AndAlso Object2.JointOwner <> OldestSpouse Then
        Call DoOneAccountTransaction(Object2, TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, CDec(0), False)
      End If
      If CalculationCancelled Then Exit Sub
    Next

  End Sub

  ''' <summary>
  ''' Processes items in collection order and returns the sum of their results. A Nothing collection
  ''' returns 0, and a cancellation exits with the result unassigned, which returns 0 rather than
  ''' the partial sum.
  ''' </summary>
  Public Function DoTopLevelCollAllAccounts(ByRef Coll As PlanItem, _
                                            ByVal TransCode As Integer, _
                                            ByVal CurrentYear As Integer, _
                                            ByRef CurrentPayOutBalance As Decimal, _
                                            ByRef CurrentPayOutTarget As Decimal) As Decimal

    Dim Object2 As PlanItem
    Dim Sum As Decimal : Sum = CDec(0)

    If Coll Is Nothing Then Exit Function

    For Each Object2 In Coll.theCollection

      Sum = Sum + DoOneAccountTransaction(Object2, TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, CDec(0), False)
      If CalculationCancelled Then Exit Function

    Next

    Return Sum

  End Function


End Module
