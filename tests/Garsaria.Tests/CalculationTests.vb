Imports System.Windows.Forms
Imports Garsaria
Imports Garsaria.ObjectRoutines

''' <summary>
''' Tools > Calculate Forecast: the year-by-year engine and the result windows it opens, then the
''' rules the engine rests on (required minimum distributions, Social Security tax, estate tax,
''' indexing), on small plans whose figures can be worked out by hand.
''' </summary>
Public Class CalculationTests
    Implements IDisposable

    Private ReadOnly Saved As Object() = {TestBaseSampleFiles.DoTestBaseSampleFiles, Globals.ErrorLogFile, Globals.ExceptionEventFileName}

    Public Sub New()
        ' As the main window's Load does: sample-file testing off, the logs in a folder of ours.
        TestBaseSampleFiles.DoTestBaseSampleFiles = False
        Globals.ErrorLogFile = IO.Path.Combine(IO.Path.GetTempPath(), "CalculationTests-ErrorLog.txt")
        Globals.ExceptionEventFileName = IO.Path.Combine(IO.Path.GetTempPath(), "CalculationTests-Exceptions.txt")
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        TestBaseSampleFiles.DoTestBaseSampleFiles = CBool(Saved(0))
        Globals.ErrorLogFile = CStr(Saved(1))
        Globals.ExceptionEventFileName = CStr(Saved(2))
    End Sub

    Private Const IraXml As String = "<iras><ira><title>IRA</title><owner>Pat</owner><startingvalue>100000</startingvalue></ira></iras>"

    ''' <summary>The plan of TestPlans with Pat born on another day and given another life expectancy.</summary>
    Private Shared Function PlanFor(ByVal Born As String, ByVal Assets As String, Optional ByVal ParamsExtra As String = "", Optional ByVal LivesTo As Integer = 90) As String
        Return TestPlans.PlanXml(Assets, ParamsExtra).Replace("1960-03-15", Born).Replace("<lifeexpectancy>90<", "<lifeexpectancy>" & LivesTo & "<")
    End Function

    Private Shared Function Calculate(ByVal Xml As String) As Boolean
        TestPlans.Load(Xml)
        Return Garsaria.My.Forms.FormMDI.CalculateForecast(True)
    End Function

    ''' <summary>The year-end row of an item for a year, as the result grid shows it.</summary>
    Private Shared Function Row(ByVal Item As PlanItem, ByVal Year As Integer) As String
        Return Item.YearEndRecords.First(Function(R) R IsNot Nothing AndAlso R.StartsWith(Year & vbTab))
    End Function

    Private Shared Function Journal(ByVal Item As PlanItem) As String
        Return String.Join(vbLf, Item.TransactionRecords.Where(Function(R) R IsNot Nothing))
    End Function

    Private Shared Function Item(ByVal Collection As PlanItem, ByVal Title As String) As PlanItem
        Return Collection.theCollection.Cast(Of PlanItem).First(Function(P) P.Title = Title)
    End Function

    ''' <summary>Runs Job while a timer hands each dialog or message box that is up to Answer.</summary>
    Private Shared Sub WhileAnswering(ByVal Answer As Action(Of Form), ByVal Job As Action)
        Using Ticker As New Timer With {.Interval = 200}
            AddHandler Ticker.Tick, Sub()
                                        Dim Open = Application.OpenForms.Cast(Of Form).Where(Function(F) F.Visible AndAlso (F.Modal OrElse F.GetType.Name = "MessageBoxForm")).ToList
                                        If Open.Count > 0 Then Open.Last.BeginInvoke(Sub() Answer(Open.Last))
                                    End Sub
            Ticker.Start()
            Job()
        End Using
    End Sub

    ''' <summary>Opens the plan outline of the loaded plan, as File > Open does, and points the error log at a temp file.</summary>
    Private Shared Function OpenOutline(ByVal Xml As String) As FormMDI
        Dim MDI = Garsaria.My.Forms.FormMDI
        TestPlans.Load(Xml)
        ' The main window is shown, without the start-up its Load runs (notices, splash, update
        ' check), so the outline and result windows are on screen and close as a user closes them.
        If Not MDI.Visible Then
            Dim LoadKey = GetType(Form).GetField("LoadEvent", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Static).GetValue(Nothing)
            Dim Events = CType(GetType(System.ComponentModel.Component).GetProperty("Events", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(MDI), System.ComponentModel.EventHandlerList)
            Events.RemoveHandler(LoadKey, Events(LoadKey))
            MDI.Show()
        End If
        GetType(FormMDI).GetMethod("NewOutline", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(MDI, {FormWindowState.Normal, False})
        MDI.CalculateForecastToolStripMenuItem.Enabled = True
        Return MDI
    End Function

    Private Shared Sub CloseOutline()
        DisplayManager.CloseAllCalculationDisplays(False)
        If MDIChildOutline IsNot Nothing Then
            SkipSaveDataTest = True
            MDIChildOutline.Close()
            SkipSaveDataTest = False
        End If
    End Sub

    <Fact>
    Public Sub CalculateOpensOneResultWindowPerItemAndThePlanResults()
        ' Pat, born March 1950, lives to 85 (2025-2035). The IRA grows 5% a year and pays its
        ' required minimum distribution, start-of-year balance over the uniform table's divisor
        ' (age 75: 22.9, age 76: 22.0); the pension pays 24,000 from 2027; with no expenses all of
        ' it is surplus and goes to Savings, which also earns 5%. No tax rates are set.
        Dim MDI = OpenOutline(PlanFor("1950-03-15", IraXml &
            "<accounts><account><title>Savings</title><initialowner>Pat</initialowner><startingvalue>50000</startingvalue><taxnormal>True</taxnormal></account></accounts>" &
            "<pensions><pension><title>Pension</title><owner>Pat</owner><pensionstartyear>2027</pensionstartyear><singlelifeannuityamount>24000</singlelifeannuityamount></pension></pensions>",
            "<surpluspayoutdestinationtitle>Savings</surpluspayoutdestinationtitle>", LivesTo:=85))
        Try
            Dim Shown As New List(Of String)
            WhileAnswering(Sub(F As Form)
                               Shown.Add(F.Text)
                               F.Close()
                           End Sub, Sub() MDI.CalculateForecastToolStripMenuItem.PerformClick())
            Assert.Empty(Shown)

            Dim IRA = Item(IRAs, "IRA")
            ' 100,000 / 22.9 = 4,366.8; 100,633 / 22.0 = 4,574.2
            Assert.Equal("2025" & vbTab & "100,000" & vbTab & "5,000" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "4,367" & vbTab & "100,633", Row(IRA, 2025))
            Assert.Equal("2026" & vbTab & "100,633" & vbTab & "5,032" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "4,574" & vbTab & "101,091", Row(IRA, 2026))
            Assert.Equal("2027" & vbTab & "24,000" & vbTab & "0" & vbTab & "24,000", Row(Item(Pensions, "Pension"), 2027))
            ' 50,000 + 2,500 earned + the 4,367 distribution; in 2027 the 4,768 distribution and the pension
            Dim Savings = Item(Accounts, "Savings")
            Assert.Equal("2025" & vbTab & "50,000" & vbTab & "2,500" & vbTab & "4,367" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "56,867", Row(Savings, 2025))
            Assert.Equal("2027" & vbTab & "64,284" & vbTab & "3,214" & vbTab & "28,768" & vbTab & "0" & vbTab & "0" & vbTab & "0" & vbTab & "96,266", Row(Savings, 2027))
            ' Pat's estate is what the IRA and Savings hold at the end of 2035.
            Assert.Contains("2036" & vbTab & "521,189" & vbTab & "Estate assets at death", Journal(PlanResults))

            ' One window per item plus Plan Results, each in the Window and Print menus, grids filled.
            Dim Windows = MDI.MdiChildren.OfType(Of FormDisplay).ToList
            Assert.Equal({"Pension", "IRA", "Savings", "Plan Overall Results"}, Windows.Select(Function(W) W.Text))
            Assert.Equal(Windows.Select(Function(W) W.Text), MDI.WindowToolStripMenuItem.DropDownItems.OfType(Of ToolStripMenuItem).Where(Function(M) TypeOf M.Tag Is FormDisplay).Select(Function(M) M.Text))
            Assert.Equal(Windows.Select(Function(W) W.Text & "..."), MDI.PrintToolStripMenuItem.DropDownItems.OfType(Of ToolStripMenuItem).Where(Function(M) M.Text <> "Plan Details...").Select(Function(M) M.Text))
            Dim IraWindow = Windows(1)
            Assert.Equal({"2025", "100,000", "5,000", "0", "0", "0", "4,367", "100,633"}, IraWindow.DataGridViewResults.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(C) CStr(C.Value)))
            Assert.Equal({"2025", "4,367"}, IraWindow.DataGridViewJournal.Rows(0).Cells.Cast(Of DataGridViewCell).Take(2).Select(Function(C) CStr(C.Value)))
            ' The plan's year: both balances and earnings; the distribution stays within the plan.
            Assert.Equal({"2025", "150,000", "7,500", "0", "0", "157,500"}, Windows(3).DataGridViewResults.Rows(0).Cells.Cast(Of DataGridViewCell).Select(Function(C) CStr(C.Value)))

            ' Chart 1 draws the checked lines by year: balance, additions, other payouts, retiree payout.
            Assert.Equal("2025", IraWindow.Chart1.Legend(0))
            Assert.Equal(100633, IraWindow.Chart1.Value(0, 0))
            Assert.Equal(4367, IraWindow.Chart1.Value(3, 0))
            IraWindow.CheckBoxLineBalance.Checked = False
            Assert.True(Double.IsNaN(IraWindow.Chart1.Value(0, 0)))
            Assert.Equal(4367, IraWindow.Chart1.Value(3, 0))
            ' The plan's pie: all of the estate is residual.
            Assert.Equal(521189, Windows(3).Chart3.Value(0, 0))
            Using Picture As New Drawing.Bitmap(IraWindow.Chart1.Width, IraWindow.Chart1.Height)
                IraWindow.Chart1.DrawToBitmap(Picture, New Drawing.Rectangle(Drawing.Point.Empty, Picture.Size))
            End Using

            ' Closing one window takes it off the menus; closing all empties them.
            IraWindow.Close()
            Assert.Equal({"Pension", "Savings", "Plan Overall Results"}, MDI.WindowToolStripMenuItem.DropDownItems.OfType(Of ToolStripMenuItem).Where(Function(M) TypeOf M.Tag Is FormDisplay).Select(Function(M) M.Text))
            DisplayManager.CloseAllCalculationDisplays(False)
            Assert.Empty(MDI.MdiChildren.OfType(Of FormDisplay))
        Finally
            CloseOutline()
        End Try
    End Sub

    <Fact>
    Public Sub AnInputFaultIsShownInTheEnginesErrorLog()
        ' The IRA's required distribution is surplus, but no account is named to receive it: the
        ' run goes on, and its error log is shown.
        Dim MDI = OpenOutline(PlanFor("1950-03-15", IraXml))
        Try
            Dim Shown As String = ""
            WhileAnswering(Sub(F As Form)
                               Dim Notice = TryCast(F, FormNotices)
                               If Notice Is Nothing Then Shown &= "[" & BoxText(F) & "]" : F.Close() : Return
                               Shown &= Notice.Text & ":" & Notice.RichTextBoxNotice.Text
                               Notice.ButtonOK.PerformClick()
                           End Sub, Sub() MDI.CalculateForecastToolStripMenuItem.PerformClick())
            Assert.StartsWith("Forecaster - Error Log File:", Shown)
            Assert.Contains("2025: Calculations for ""Calculation Result"" had problems:", Shown)
            Assert.Contains("You mistakenly forgot to specify an account to receive any excess funds", Shown)
            Assert.Equal(2, MDI.MdiChildren.OfType(Of FormDisplay).Count)
        Finally
            CloseOutline()
        End Try
    End Sub

    <Fact>
    Public Sub APlanWithoutASourceOfExpenseFundsIsRefused()
        ' Outside a debugger the checks once ran under On Error Resume Next, so their own refusal
        ' was skipped and the plan was calculated.
        Dim MDI = OpenOutline(TestPlans.PlanXml(IraXml).Replace("<isasourceofpayoutfunds>True<", "<isasourceofpayoutfunds>False<"))
        Try
            Dim Boxes As New List(Of String)
            WhileAnswering(Sub(F As Form)
                               Boxes.Add(BoxText(F))
                               F.Close()
                           End Sub, Sub() MDI.CalculateForecastToolStripMenuItem.PerformClick())
            Assert.StartsWith("There are no persons defined as ""Source Of Expense Funds""", Boxes.Single)
            Assert.Empty(MDI.MdiChildren.OfType(Of FormDisplay))
        Finally
            CloseOutline()
        End Try
    End Sub

    <Fact>
    Public Sub AFailedRunStopsSuppressingMessages()
        ' Message boxes are held back only while the engine runs. A run that ends in an exception
        ' (here a Monte Carlo trial started without its progress window) once left them held back
        ' for the rest of the session.
        TestPlans.Load(TestPlans.PlanXml(IraXml))
        Dim Boxes As New List(Of String)
        RunningMonteCarlo = True
        Try
            WhileAnswering(Sub(F As Form)
                               Boxes.Add(BoxText(F))
                               F.Close()
                           End Sub, Sub() Assert.False(Calculation.TryTheCalculations()))
        Finally
            RunningMonteCarlo = False
        End Try
        Assert.False(Calculation.RunningCalculations)
        Assert.Single(Boxes)
        Assert.StartsWith("***Garsaria just failed because of an error", Boxes(0))
    End Sub

    <Fact>
    Public Sub RequiredDistributionsStartAtSeventyAndAHalfWithTheDivisorOfTheOwnersTable()
        ' Born March 1955: 70 1/2 within 2025, divisor 27.4: 100,000 / 27.4 = 3,649.6.
        Assert.True(Calculate(PlanFor("1955-03-15", IraXml)))
        Assert.Contains(vbTab & "3,650" & vbTab & "101,350", Row(IRAs.Item(1), 2025))
        ' Born September 1955: none in 2025; in 2026, age 71, 105,000 / 26.5 = 3,962.3.
        Assert.True(Calculate(PlanFor("1955-09-15", IraXml)))
        Assert.EndsWith(vbTab & "0" & vbTab & "105,000", Row(IRAs.Item(1), 2025))
        Assert.Contains(vbTab & "3,962" & vbTab, Row(IRAs.Item(1), 2026))
        ' A spouse more than ten years younger as sole beneficiary chooses the joint table; one 5
        ' years younger keeps the uniform table (4,367 at 75). (The joint table holds no row for
        ' 75, so that run's figures are not checked here.)
        For Each Spouse In {"1955", "1965"}
            Dim Xml = PlanFor("1950-03-15", IraXml.Replace("</startingvalue>", "</startingvalue><beneficiaries><beneficiary><beneficiaryname>Lee</beneficiaryname><beneficiarypercent>1</beneficiarypercent></beneficiary></beneficiaries>")).Replace(
                "</persons>", "<person><title>Lee</title><birthdate>" & Spouse & "-06-01</birthdate><lifeexpectancy>90</lifeexpectancy><isaspouse>True</isaspouse><isasourceofpayoutfunds>True</isasourceofpayoutfunds><expensesreductionrate>0</expensesreductionrate></person></persons>")
            Dim Done As Boolean
            WhileAnswering(Sub(F As Form) F.Close(), Sub() Done = Calculate(Xml))
            Assert.Equal(Spouse = "1965", IRAs.Item(1).JointLifeExpectancyWithSpouseOption)
            If Spouse = "1955" Then Assert.True(Done) : Assert.Contains(vbTab & "4,367" & vbTab, Row(IRAs.Item(1), 2025))
        Next
        ' A beneficiary whose name matches no item leaves the owner's table in use, and the run goes on.
        Dim Unnamed = PlanFor("1950-03-15", IraXml.Replace("</startingvalue>", "</startingvalue><beneficiaries><beneficiary><beneficiarypercent>1</beneficiarypercent></beneficiary></beneficiaries>"))
        Dim Ran As Boolean
        WhileAnswering(Sub(F As Form) F.Close(), Sub() Ran = Calculate(Unnamed))
        Assert.True(Ran)
        Assert.Contains(vbTab & "4,367" & vbTab, Row(IRAs.Item(1), 2025))
    End Sub

    <Fact>
    Public Sub SocialSecurityIsTaxedOnAShareOfItAboveTheIncomeThresholds()
        ' Social Security of 20,000 at a 20% rate, beside a taxed pension that makes up the other
        ' income: up to 25,000 none is taxed, up to 34,000 half (2,000), above that 85% (3,400).
        ' Two principals have thresholds of 32,000 and 44,000.
        For Each Test In {New String() {"20000", "0", "1"}, New String() {"30000", "2,000", "1"}, New String() {"40000", "3,400", "1"}, New String() {"40000", "2,000", "2"}}
            Dim Xml = TestPlans.PlanXml("<pensions><pension><title>SS</title><owner>Pat</owner><pensionstartyear>2025</pensionstartyear><singlelifeannuityamount>20000</singlelifeannuityamount><socialsecuritybenefit>True</socialsecuritybenefit><indexrate>0</indexrate></pension>" &
                "<pension><title>Work</title><owner>Pat</owner><pensionstartyear>2025</pensionstartyear><singlelifeannuityamount>" & Test(0) & "</singlelifeannuityamount></pension></pensions>",
                "<yourfederaltaxrate>0.2</yourfederaltaxrate><planyearlybuyingpower>100000</planyearlybuyingpower>")
            If Test(2) = "2" Then Xml = Xml.Replace("</persons>", "<person><title>Lee</title><birthdate>1960-06-01</birthdate><lifeexpectancy>90</lifeexpectancy><isaspouse>True</isaspouse><isasourceofpayoutfunds>True</isasourceofpayoutfunds><expensesreductionrate>0</expensesreductionrate></person></persons>")
            Assert.True(Calculate(Xml))
            Assert.Equal({"2025", "20,000", Test(1)}, Row(Item(Pensions, "SS"), 2025).Split(vbTab(0)).Take(3))
            ' The other pension is taxed in full: 20% of it.
            Assert.Equal(Format(CInt(Test(0)) / 5, "###,##0"), Row(Item(Pensions, "Work"), 2025).Split(vbTab(0))(2))
        Next
    End Sub

    <Fact>
    Public Sub AFederallyExemptAccountIsTaxedAtTheStateRateOnly()
        ' With a state rate of 0 the account once fell through to the plan's whole rate.
        Assert.True(Calculate(TestPlans.PlanXml("<accounts><account><title>Bonds</title><initialowner>Pat</initialowner><startingvalue>1000</startingvalue><taxnormal>False</taxnormal><taxexemptfed>True</taxexemptfed></account></accounts>",
            "<yourfederaltaxrate>0.2</yourfederaltaxrate><yourstatetaxrate>0</yourstatetaxrate>")))
        Assert.Equal(0D, GetOrdinaryIncomeTaxRate(2025, Item(Accounts, "Bonds")))
    End Sub

    <Fact>
    Public Sub EstateAboveTheExemptionIsTaxedBeforeTheBequest()
        ' Pat dies at the end of 2050 leaving 1,000,000 to an account of Kid's. Under the default
        ' exemption (5,450,000) it all arrives; with 600,000 at 40% the excess 400,000 pays 160,000.
        For Each Exemption In {"", "<unifiedcredittaxexemption>600000</unifiedcredittaxexemption><excessestatetaxrate>0.4</excessestatetaxrate>"}
            Assert.True(Calculate(TestPlans.PlanXml("<persons><person><title>Kid</title><birthdate>1990-01-01</birthdate><lifeexpectancy>95</lifeexpectancy><isaspouse>False</isaspouse></person></persons>" &
                "<accounts><account><title>Estate</title><initialowner>Pat</initialowner><startingvalue>1000000</startingvalue><taxnormal>True</taxnormal>" &
                "<beneficiaries><beneficiary><beneficiaryname>KidAcct</beneficiaryname><beneficiarypercent>1</beneficiarypercent></beneficiary></beneficiaries></account>" &
                "<account><title>KidAcct</title><initialowner>Kid</initialowner><startingvalue>0</startingvalue><taxnormal>True</taxnormal></account></accounts>",
                "<yourestimatedroi>0</yourestimatedroi>" & Exemption)))
            Dim Estate = Journal(PlanResults)
            Assert.Contains("2051" & vbTab & "1,000,000" & vbTab & "Estate assets at death", Estate)
            If Exemption = "" Then
                Assert.Contains("2051" & vbTab & "1,000,000" & vbTab & "Received money transfer from Estate", Journal(Item(Accounts, "KidAcct")))
                Assert.DoesNotContain("Excess estate amount", Estate)
            Else
                Assert.Contains("2051" & vbTab & "400,000" & vbTab & "Excess estate amount", Estate)
                Assert.Contains("2051" & vbTab & "160,000" & vbTab & "Tax due on excess estate value", Estate)
                Assert.Contains("2051" & vbTab & "840,000" & vbTab & "Received money transfer from Estate", Journal(Item(Accounts, "KidAcct")))
            End If
        Next
    End Sub

    <Fact>
    Public Sub IndexedAmountsCompoundYearlyFromTheirStartAmount()
        ' A deposit of 5,000 indexed 3%: 5,000, 5,150, 5,304 (5,304.5 to even), 5,463. A pension of
        ' 12,000 indexed 2% from 2027: 12,000, 12,240, 12,485.
        Assert.True(Calculate(TestPlans.PlanXml("<accounts><account><title>Savings</title><initialowner>Pat</initialowner><startingvalue>0</startingvalue><taxnormal>True</taxnormal>" &
            "<deposits><deposit><depositamount>5000</depositamount><depositstartyear>2025</depositstartyear><indexrate>0.03</indexrate></deposit></deposits></account></accounts>" &
            "<pensions><pension><title>Pension</title><owner>Pat</owner><pensionstartyear>2027</pensionstartyear><singlelifeannuityamount>12000</singlelifeannuityamount><indexrate>0.02</indexrate></pension></pensions>",
            "<yourestimatedroi>0</yourestimatedroi><planyearlybuyingpower>100000</planyearlybuyingpower>")))
        Dim Savings = Item(Accounts, "Savings")
        Assert.Equal({"5,000", "5,150", "5,304", "5,463"}, Enumerable.Range(2025, 4).Select(Function(Y) Row(Savings, Y).Split(vbTab(0))(3)))
        Dim Pension = Item(Pensions, "Pension")
        Assert.Equal({"12,000", "12,240", "12,485"}, Enumerable.Range(2027, 3).Select(Function(Y) Row(Pension, Y).Split(vbTab(0))(1)))
    End Sub

    <Fact>
    Public Sub AnAnnuitysExclusionRatioCountsOnlyThePaymentsStillExpected()
        ' Pat lives to 90 (2050). Annuitized in 2049, one year of life is left: the exclusion ratio
        ' once divided by zero. 50,000 paid in is more than the payments still expected, so the
        ' 10,000 is all tax free.
        Assert.True(Calculate(TestPlans.PlanXml("<annuities><annuity><title>Annuity</title><initialowner>Pat</initialowner><startingvalue>100000</startingvalue><startingcontributionvalue>50000</startingcontributionvalue>" &
            "<annuitycommencementyear>2049</annuitycommencementyear><singlelifeannuitypolicy>True</singlelifeannuitypolicy><singlelifeannuityamount>10000</singlelifeannuityamount></annuity></annuities>",
            "<yourfederaltaxrate>0.2</yourfederaltaxrate><planyearlybuyingpower>100000</planyearlybuyingpower>")))
        Assert.Contains("2049" & vbTab & "0" & vbTab & "Tax payment due for annuity payment", Journal(Item(Annuities, "Annuity")))
        ' A contingent annuity from 2030 whose beneficiary, Lee, is expected to die before Pat: Lee's
        ' share of the expected return is none, not less than none. 50,000 / (19 * 10,000) = 0.263,
        ' so 7,368 of each 10,000 is taxed at 20%.
        Assert.True(Calculate(TestPlans.PlanXml("<annuities><annuity><title>Annuity</title><initialowner>Pat</initialowner><startingvalue>100000</startingvalue><startingcontributionvalue>50000</startingcontributionvalue>" &
            "<annuitycommencementyear>2030</annuitycommencementyear><singlelifeannuitypolicy>False</singlelifeannuitypolicy><contingentannuitantpolicy>True</contingentannuitantpolicy><contingentannuitantlifeannuityamount>10000</contingentannuitantlifeannuityamount>" &
            "<contingentbeneficiarypercentage>0.5</contingentbeneficiarypercentage><beneficiaries><beneficiary><beneficiaryname>Lee</beneficiaryname><beneficiarypercent>1</beneficiarypercent></beneficiary></beneficiaries></annuity></annuities>",
            "<yourfederaltaxrate>0.2</yourfederaltaxrate><planyearlybuyingpower>100000</planyearlybuyingpower>").Replace("</persons>",
            "<person><title>Lee</title><birthdate>1950-06-01</birthdate><lifeexpectancy>85</lifeexpectancy><isaspouse>True</isaspouse><isasourceofpayoutfunds>True</isasourceofpayoutfunds><expensesreductionrate>0</expensesreductionrate></person></persons>")))
        Assert.Contains("2030" & vbTab & "1,474" & vbTab & "Tax payment due for annuity payment", Journal(Item(Annuities, "Annuity")))
    End Sub

    <Fact>
    Public Sub ATermCertainPensionPaysItsTermIndexedOrNot()
        ' Ten payments from 2027 are 2027-2036; the unindexed one once paid an eleventh in 2037.
        For Each Index In {"", "<indexrate>0.02</indexrate>"}
            Assert.True(Calculate(TestPlans.PlanXml("<pensions><pension><title>Term</title><owner>Pat</owner><pensionstartyear>2027</pensionstartyear><singlelifeannuitypayoutoption>False</singlelifeannuitypayoutoption>" &
                "<termcertainpayoutoption>True</termcertainpayoutoption><termcertainperiod>10</termcertainperiod><termcertainamount>12000</termcertainamount>" & Index & "</pension></pensions>",
                "<planyearlybuyingpower>100000</planyearlybuyingpower>")))
            Dim Paid = Enumerable.Range(2025, 15).Where(Function(Y) Row(Pensions.Item(1), Y).Split(vbTab(0))(1) <> "0")
            Assert.Equal(Enumerable.Range(2027, 10), Paid)
        Next
    End Sub

End Class
