Imports Garsaria

''' <summary>
''' The Monte Carlo and withdrawal-rules simulations, run through the progress window as the
''' main window's handlers run them, on a small plan with a fixed seed.
''' </summary>
Public Class SimulationTests

    ''' <summary>
    ''' A taxable account of 200,000 earning 5% that pays the plan's expenses, which start at
    ''' BuyingPower and grow by Cola; variances are zero and 5 trials are run.
    ''' </summary>
    Private Shared Function Plan(ByVal BuyingPower As String, Optional ByVal Cola As String = "0.03", Optional ByVal Rules As String = "") As String
        Return TestPlans.PlanXml("<accounts><account><title>Savings</title><initialowner>Pat</initialowner><startingvalue>200000</startingvalue>" &
            "<taxnormal>True</taxnormal><withdrawalsforplanpayoutareunrestricted>True</withdrawalsforplanpayoutareunrestricted></account></accounts>",
            "<planyearlybuyingpower>" & BuyingPower & "</planyearlybuyingpower><costoflivingadjustment>" & Cola & "</costoflivingadjustment>" &
            "<yourfederaltaxrate>0.2</yourfederaltaxrate><roisd>0</roisd><colasd>0</colasd><seed>7</seed><trials>5</trials>" & Rules)
    End Function

    ''' <summary>
    ''' Sets the run flags and results object as the main window's handlers do, then shows the
    ''' progress window, which runs the simulation once shown; Stop is clicked after StopAfter
    ''' milliseconds when given.
    ''' </summary>
    Private Shared Function RunProgress(ByVal WithdrawalRules As Boolean, Optional ByVal StopAfter As Integer = 0) As Boolean
        RunningMarketSim = False
        RunningMonteCarlo = Not WithdrawalRules
        RunningDecisionRules = WithdrawalRules
        MonteCarloTrials = Parameters.Trials
        MonteCarloResults = New PlanItem(If(WithdrawalRules, "decisionrulesresults", "montecarloresults"), False)
        DialogFormProgress = New FormProgress
        DialogFormProgress.Owner = Garsaria.My.Forms.FormMDI
        Dim Clock As New System.Windows.Forms.Timer With {.Interval = Math.Max(StopAfter, 1)}
        Dim Progress As FormProgress = DialogFormProgress
        AddHandler Clock.Tick, Sub()
                                   Clock.Stop()
                                   Progress.CmdCancel.PerformClick()
                               End Sub
        If StopAfter > 0 Then Clock.Start()
        Try
            Return DialogFormProgress.ShowDialog() = System.Windows.Forms.DialogResult.OK
        Finally
            Clock.Dispose()
            DialogFormProgress = Nothing
            RunningMonteCarlo = False
            RunningDecisionRules = False
        End Try
    End Function

    ''' <summary>
    ''' The value of the withdrawal-accounting row whose item starts with the text.
    ''' </summary>
    Private Shared Function Row(ByVal Item As String) As String
        For Each R As WithdrawalAccountingRowData In DecisionRules.WithdrawalAccounting
            If R.Item.StartsWith(Item) Then Return R.Value
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub MonteCarloWithoutVarianceRepeatsThePlainRun()
        ' With COLA 0 the expense scaling once divided by zero and the trials paid no expenses.
        For Each Cola As String In {"0.03", "0"}
            TestPlans.Load(Plan("20000", Cola))
            Assert.True(Garsaria.My.Forms.FormMDI.CalculateForecast(True))
            Dim Target As Decimal = MonteCarloTarget
            Assert.True(RunProgress(False))
            Assert.Equal(5, MonteCarloResults.ResultsCount)
            Dim Grid As New System.Windows.Forms.DataGridView
            MonteCarloResults.PopulateResultGrid(Grid)
            Assert.Equal("close to 100%", Grid.Rows(0).Cells(0).Value)
            Assert.Equal(Format(Int(Target), "###,###,###,##0"), Grid.Rows(0).Cells(1).Value)
        Next
    End Sub

    <Fact>
    Public Sub HistogramBarsStandOnItsYAxis()
        ' Varying returns spread 30 trials over the buckets, most of them under 15%.
        TestPlans.Load(Plan("5000", "0").Replace("<roisd>0<", "<roisd>0.1<").Replace("<trials>5<", "<trials>30<"))
        Assert.True(Garsaria.My.Forms.FormMDI.CalculateForecast(True))
        Assert.True(RunProgress(False))
        ' What the results window does when it opens.
        Dim Window As New FormDisplay With {.DisplayObject = MonteCarloResults}
        Window.PlotObjectData()
        Dim Chart = Window.Chart1
        Assert.Equal(0.0, Chart.AxisY.Min)
        Dim Point = 0
        Do While Chart.Legend(Point) <> ""
            Assert.InRange(Chart.Value(0, Point), Chart.AxisY.Min, Chart.AxisY.Max)
            Point += 1
        Loop
        Assert.Equal(20, Point)
    End Sub

    <Fact>
    Public Sub WithdrawalRulesRunFundsTheFirstYearAsThePlainRun()
        TestPlans.Load(Plan("20000"))
        Assert.True(Garsaria.My.Forms.FormMDI.CalculateForecast(True))
        ' 2025: start 200,000, earnings 10,000 taxed 2,000, withdrawal 20,000.
        Assert.StartsWith("2025" & vbTab & "200,000" & vbTab & "10,000" & vbTab & "0" & vbTab & "2,000" & vbTab & "0" & vbTab & "20,000" & vbTab & "188,000",
                          Accounts.Item(1).YearEndRecords(1))
        Assert.True(RunProgress(True))
        Assert.Equal(5, DecisionRules.PayOutDictionary.Count)
        Assert.Equal(26, DecisionRules.PayOutDictionary(4).Count)
        Assert.Equal(20000D, CDec(DecisionRules.PayOutDictionary(0)(0)))
        Assert.Equal("20,000", Row("Withdrawal For Expenses From Savings"))
        Assert.Equal("20,000", Row("First Year's Total Portfolio Withdrawal"))
        Assert.Equal("188,000", Row("First Year's Ending Portfolio Value"))
        Assert.Equal(5, MonteCarloResults.ResultsCount)
    End Sub

    <Fact>
    Public Sub SuccessRateStepsThePayoutTarget()
        ' Flat expenses of 5,000 leave the portfolio growing: every trial succeeds, the rules
        ' raise the payout, and the next target is 10% higher.
        TestPlans.Load(Plan("5000", "0"))
        Assert.True(Garsaria.My.Forms.FormMDI.CalculateForecast(True))
        Assert.True(RunProgress(True))
        Assert.False(DecisionRules.IsFailedSimulationRun())
        Assert.Equal("100%", Row("Success Rate"))
        Assert.NotEqual("0", Row("maximum Raises"))
        Assert.Equal(5000D, DecisionRules.GetFinalPayOutTarget())
        Assert.Equal(5500D, DecisionRules.GetProposedPayOutTarget())
        ' Expenses of 20,000 empty it: the run fails, the rules freeze the payout while the
        ' portfolio shrinks, and the next target is 10% lower.
        TestPlans.Load(Plan("20000"))
        Assert.True(Garsaria.My.Forms.FormMDI.CalculateForecast(True))
        Assert.True(RunProgress(True))
        Assert.True(DecisionRules.IsFailedSimulationRun())
        Assert.Equal("0%", Row("Success Rate"))
        Assert.NotEqual("0", Row("maximum Freezes"))
        Assert.Equal(18000D, DecisionRules.GetProposedPayOutTarget())
    End Sub

    <Fact>
    Public Sub RulesAreThePlans()
        ' Without freezing, the shrinking portfolio's payout is cut instead. The final payouts
        ' fall below the target's band, so the next run would cut 5% less and 5% later.
        TestPlans.Load(Plan("20000", Rules:="<decisionrulesinitialized>True</decisionrulesinitialized><decisionrulesprofile> Uniform - Steady Payout</decisionrulesprofile>" &
            "<decisionrulessuccessrate>0.99</decisionrulessuccessrate><decisionrulesexceeds>0.2</decisionrulesexceeds><decisionrulescut>0.25</decisionrulescut>" &
            "<decisionrulesfall>0.1</decisionrulesfall><decisionrulesraise>0.1</decisionrulesraise><preservationenabled>True</preservationenabled>" &
            "<prosperityenabled>True</prosperityenabled><freezingenabled>False</freezingenabled>"))
        Assert.True(Garsaria.My.Forms.FormMDI.CalculateForecast(True))
        Assert.True(RunProgress(True))
        Assert.Equal(" Uniform - Steady Payout", DecisionRules.TheDecisionRulesProfile)
        Assert.Equal("20%", Row("Cut "))
        Assert.Equal("25%", Row("Exceeds "))
        Assert.NotEqual("0", Row("maximum Cuts"))
        Assert.Equal("0", Row("maximum Freezes"))
    End Sub

    <Fact>
    Public Sub ADeathStepsTheTargetDown()
        ' Sam dies in 2030 and expenses drop 30% from 2031; with the three rules off and COLA 0
        ' the payout is otherwise flat.
        TestPlans.Load(Plan("20000", "0", "<decisionrulesinitialized>True</decisionrulesinitialized><decisionrulesprofile> Custom Profile</decisionrulesprofile>" &
            "<decisionrulessuccessrate>0.99</decisionrulessuccessrate><preservationenabled>False</preservationenabled><prosperityenabled>False</prosperityenabled>" &
            "<freezingenabled>False</freezingenabled>").Replace("</persons>", "<person><title>Sam</title><birthdate>1960-06-01</birthdate><lifeexpectancy>70</lifeexpectancy>" &
            "<isaspouse>True</isaspouse><isasourceofpayoutfunds>True</isasourceofpayoutfunds><expensesreductionrate>0.3</expensesreductionrate></person></persons>"))
        Assert.True(Garsaria.My.Forms.FormMDI.CalculateForecast(True))
        Assert.True(RunProgress(True))
        Assert.Equal(20000D, CDec(DecisionRules.PayOutDictionary(0)(5)))
        Assert.Equal(14000D, CDec(DecisionRules.PayOutDictionary(0)(6)))
    End Sub

    <Fact>
    Public Sub StopEndsTheRun()
        ' A plan that lasts: a run that has already failed is kept when stopped, as written.
        TestPlans.Load(Plan("5000", "0", Rules:="<trials>1000</trials>"))
        Assert.True(Garsaria.My.Forms.FormMDI.CalculateForecast(True))
        Assert.False(RunProgress(True, 300))
        Assert.InRange(MonteCarloResults.ResultsCount, 0, 999)
    End Sub

    ''' <summary>
    ''' The control laid out on the same line as the label with the text, or the check box with it.
    ''' </summary>
    Private Shared Function Field(ByVal Parent As System.Windows.Forms.Control, ByVal Label As String) As System.Windows.Forms.Control
        For Each C As System.Windows.Forms.Control In Parent.Controls
            If C.Text = Label Then
                If TypeOf C Is System.Windows.Forms.CheckBox Then Return C
                Return Parent.Controls.Cast(Of System.Windows.Forms.Control).First(Function(T) TypeOf T Is System.Windows.Forms.TextBox AndAlso T.Top = C.Top)
            End If
            Dim Found = Field(C, Label)
            If Found IsNot Nothing Then Return Found
        Next
        Return Nothing
    End Function

    <Fact>
    Public Sub DecisionRulesPageShowsAndStoresThePlansRules()
        TestPlans.Load(Plan("20000"))
        Dim Page As New FormDataEntry
        Page.Owner = Garsaria.My.Forms.FormMDI
        Page.InitializeDataEntryDialog(Parameters.GetDataEntryTargetObject(1), False, True)
        Page.Show()
        Try
            Assert.Equal("99%", Field(Page, "Required Success Rate:").Text)
            Assert.Equal("10%", Field(Page, "Cut The Withdrawal Rate By:").Text)
            Assert.True(CType(Field(Page, "Modified Withdrawal Rule (Freezes):"), System.Windows.Forms.CheckBox).Checked)
            Field(Page, "Cut The Withdrawal Rate By:").Text = "15%"
            Field(Page, "Cut When The Withdrawal Rate Exceeds The First Year's By:").Text = ""
            CType(Field(Page, "Modified Withdrawal Rule (Freezes):"), System.Windows.Forms.CheckBox).Checked = False
            Page.DecisionRulesToolStripButton.PerformClick()
            Assert.Equal(System.Windows.Forms.DialogResult.OK, Page.DialogResult)
            Assert.Equal(0.15D, Parameters.DecisionRulesCut)
            Assert.Equal(-1D, Parameters.DecisionRulesExceeds)
            Assert.False(Parameters.FreezingEnabled)
            Assert.True(Parameters.ProsperityEnabled)
        Finally
            Page.Dispose()
        End Try
    End Sub

End Class
