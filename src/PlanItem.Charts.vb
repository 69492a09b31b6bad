' Adapts the shared results form to the kind of plan item being shown, choosing behaviour by the
' ObjectType string. It relabels or removes pages on the chart and grid tab controls, loads RTF
' help text from resources, draws up to three charts and fills the journal grid, all through
' DisplayManager. The branches read state held elsewhere on the object or globally: ObjectType,
' RunningMarketSim, RunningDecisionRules, DecisionRules, HistogramDataArray, TransactionRecords
' and Globals.PieChartData. Page removal works by position, so it assumes the tab control still
' has its original pages. Object types with empty cases, or strings no case names, leave the
' controls unchanged.
Option Strict Off
Option Explicit On

Partial Friend Class PlanItem
	Implements IComparable
    ' Transactions related to cash flow from investments or government payouts
	
	'Yearly Results For All The Monte Carlo Simulations For This PlanItem
	'Sorted In Numeric Order
    'Transaction Records For Any Non-Summary, Non-ParameterInfo Objects
	
	'Helper Objects Used Directly By This Object
	
	'****FORM RESULT GRAPH/GRID OBJECTS****
	
	'***********************************************************************
	'FORM MONTE CARLO RESULT GRAPH/GRID OBJECTS
	'***********************************************************************
	'Results arrays contain all the data for this planitem from the
	'monte carlo simulation
	'Probabilities of each year for the duration parameter objects
	
	Public Sub SetChartTabLabels(ByRef TabControlCharts As System.Windows.Forms.TabControl)
		'Set the chart labels depending on what class is being redisplayed

        Select Case ObjectType
            ' Pages are removed at index 2 and then index 1, so the first removal does not shift
            ' the page meant by the second. With pages A,B,C,D the result is A,D; removing index 1
            ' first would leave A,C instead. The Count > 3 guard means a second call, with only
            ' two pages left, does nothing.
            Case "account", "annuity", "insurance", "ira", "pension"
                If TabControlCharts.TabPages.Count > 3 Then
                    TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(2))
                    TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(1))
                End If

            ' These types have no chart tab changes, so their tabs stay as the form built them.
            Case "summary"
            Case "person"
            Case "params"

            ' Only the page at index 1 is dropped. For example, pages A,B,C,D become A,C,D.
            Case "planresults"
                If TabControlCharts.TabPages.Count > 3 Then
                    TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(1))
                End If

            ' Both branches remove the pages at index 2 and index 1 in the same order; they differ
            ' only in the caption given to the first page. With three pages A,B,C only A remains,
            ' and with two or fewer nothing changes.
            Case "montecarloresults"
                If TabControlCharts.TabPages.Count > 2 Then
                    If RunningMarketSim = True Then
                        If TabControlCharts.TabPages.Count > 2 Then
                            TabControlCharts.TabPages(0).Text = "Market Simulation Histogram"
                            TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(2))
                            TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(1))
                        End If
                    Else
                        If TabControlCharts.TabPages.Count > 2 Then
                            TabControlCharts.TabPages(0).Text = "Monte Carlo Histogram"
                            TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(2))
                            TabControlCharts.TabPages.Remove(TabControlCharts.TabPages(1))
                        End If
                    End If
                End If

            ' This branch only renames pages and checks no count, so the tab control must already
            ' hold at least three pages, or indexing page 2 throws.
            Case "decisionrulesresults"
                ' There are 3 tabs on the charts forms for this plan item
                ' Probability Histogram and portfolio and expense charts that are
                ' control specific
                TabControlCharts.TabPages(0).Text = "Withdrawal Rules Histogram"
                TabControlCharts.TabPages(1).Text = "Yearly Expense Funding"
                TabControlCharts.TabPages(2).Text = "Yearly Portfolio Values"
        End Select
	End Sub
	
	''' <summary>
	''' Renames or removes grid tab pages by position according to ObjectType, in the same way as
	''' the chart tabs.
	''' </summary>
	Public Sub SetGridTabLabels(ByRef TabControlGrids As System.Windows.Forms.TabControl)
		'Set the grid labels depending on what class is being redisplayed
        Select Case ObjectType
            ' Needs at least two grid pages; the pages are renamed, not removed.
            Case "planresults"
                TabControlGrids.TabPages(0).Text = "Combined Yearly Results"
                TabControlGrids.TabPages(1).Text = "Estate Planning Results"
            ' The first caption is chosen with the market simulation flag ahead of the decision
            ' rules flag, so if both are True the market simulation caption wins.
            Case "montecarloresults"
                If RunningMarketSim = True Then
                    TabControlGrids.TabPages(0).Text = "Market Simulation Probabilities"
                ElseIf RunningDecisionRules = True Then
                    TabControlGrids.TabPages(0).Text = "Withdrawal Rules Probabilities"
                Else
                    TabControlGrids.TabPages(0).Text = "Monte Carlo Probabilities"
                End If
                ' The middle page is removed only when there are exactly three pages. With four
                ' pages, or after one earlier removal has left two, the grid keeps all its pages.
                If TabControlGrids.TabPages.Count = 3 Then
                    TabControlGrids.TabPages.Remove(TabControlGrids.TabPages(1))
                End If
            ' Only the second page is renamed; the first keeps whatever caption it already had.
            Case "decisionrulesresults"
                TabControlGrids.TabPages(1).Text = "Withdrawal Accounting"
        End Select
	End Sub
	
	''' <summary>
	''' Loads the grid and chart help panes by assigning RTF text from project resources. The five
	''' account-like types share one chart help resource but use separate grid help. For summary,
	''' person, params or any unknown type both boxes keep their previous contents.
	''' </summary>
	Public Sub PopulateHelpTextBox(ByRef HelpGridTextBox As System.Windows.Forms.RichTextBox, ByRef HelpChartTextBox As System.Windows.Forms.RichTextBox)
		'Set the help text depending on what class is being redisplayed
        Select Case ObjectType
            Case "account"
                HelpGridTextBox.Rtf = My.Resources.HelpAccountResults1
                HelpChartTextBox.Rtf = My.Resources.HelpChartResults1
            Case "annuity"
                HelpGridTextBox.Rtf = My.Resources.HelpAnnuityResults1
                HelpChartTextBox.Rtf = My.Resources.HelpChartResults1
            Case "ira"
                HelpGridTextBox.Rtf = My.Resources.HelpIraResults1
                HelpChartTextBox.Rtf = My.Resources.HelpChartResults1
            Case "insurance"
                HelpGridTextBox.Rtf = My.Resources.HelpInsuranceResults1
                HelpChartTextBox.Rtf = My.Resources.HelpChartResults1
            Case "pension"
                HelpGridTextBox.Rtf = My.Resources.HelpPensionResults1
                HelpChartTextBox.Rtf = My.Resources.HelpChartResults1
            Case "summary"
            Case "person"
            Case "params"
            Case "planresults"
                HelpGridTextBox.Rtf = My.Resources.HelpCalculationResults1
                HelpChartTextBox.Rtf = My.Resources.HelpChartResults2
            Case "montecarloresults"
                HelpGridTextBox.Rtf = My.Resources.HelpMonteCarloProbabilities
                HelpChartTextBox.Rtf = My.Resources.HelpMonteCarloHistogram
            Case "decisionrulesresults"
                HelpGridTextBox.Rtf = My.Resources.HelpDecisionRulesNumbers
                HelpChartTextBox.Rtf = My.Resources.HelpDecisionRulesCharts
        End Select
	End Sub
	
	
	''' <summary>
	''' Draws the first chart. Account-like items plot their YearlyData, plan results plot
	''' CalculationResultsData, and both simulation result types draw the same histogram from
	''' HistogramDataArray with ResultsCount.
	''' </summary>
	Public Sub DrawChartOne(ByRef Chart1 As SoftwareFX.ChartFX.Lite.Chart, ByVal FormDisplay As Garsaria.FormDisplay)

        Select Case ObjectType
            Case "account", "annuity", "insurance", "ira", "pension"
                '**************************************************************************************
                'Case account, annuity, ira, insurance or pension objects (ObjectCount = 32 total array elements)
                'chart 1 shows Year Values(11), Value (12) , Total (17), Taxable (18), Principal(19), and Basis (20)
                'Chart 2 shows Value Decomposition
                'Chart 3 shows Earnings, Withdrawals, and Contributions
                DisplayManager.DrawChart(Chart1, Me.YearlyData, 1, FormDisplay)

            Case "summary"
            Case "person"
            Case "params"

            Case "planresults"
                '**************************************************************************************
                'Case is an aggregate object made up of the Withdrawals & Expenses, Estate Forecast Chart
                '(ObjectCount = 107 total array elements)
                DisplayManager.DrawChart(Chart1, Me.CalculationResultsData, 1, FormDisplay)
            Case "montecarloresults"
                '**************************************************************************************
                'Case is the Monte Carlo Results object
                'Only draws Histogram chart
                DisplayManager.DrawHistogramChart(Chart1, HistogramDataArray, 4, FormDisplay, ResultsCount)

            Case "decisionrulesresults"
                'Draw the histogram chart in the 4th column
                DisplayManager.DrawHistogramChart(Chart1, HistogramDataArray, 4, FormDisplay, ResultsCount)

        End Select
	End Sub
	
	''' <summary>
	''' Only decision rules results draw a second chart; every other type leaves Chart2 as it was.
	''' </summary>
	Public Sub DrawChartTwo(ByRef Chart2 As SoftwareFX.ChartFX.Lite.Chart, ByVal FormDisplay As Garsaria.FormDisplay)

        Select Case ObjectType
            Case "account", "annuity", "ira", "insurance", "pension", "summary"
            Case "person"
            Case "params"
            Case "planresults"
            Case "montecarloresults"
            Case "decisionrulesresults"
                ' Setting Title and the form caption here means drawing this chart also retitles
                ' the window with the current decision rules profile.
                Title = "Withdrawal Rules Simulation"
                FormDisplay.Text = "Withdrawal Rules Simulation - Profile: " & DecisionRules.TheDecisionRulesProfile
                Dim theLabel As String = "Yearly After-Tax Living Expense Funding In Current Dollars"
                ' Draws the first non-empty median payout series, checked in the order aggressive,
                ' uniform, progressive, custom. If aggressive is empty and uniform has entries,
                ' uniform is drawn even when custom also has data. When all four are empty, a fan
                ' graph of PayOutDictionary is drawn instead.
                If DecisionRules.AggressiveMedianPayOutPV.Count > 0 Then
                    DisplayManager.DrawPayoutGraph(Chart2, DecisionRules.AggressiveMedianPayOutPV, theLabel, FormDisplay, DecisionRules.PayOutDictionary, 2)
                ElseIf DecisionRules.UniformMedianPayOutPV.Count > 0 Then
                    DisplayManager.DrawPayoutGraph(Chart2, DecisionRules.UniformMedianPayOutPV, theLabel, FormDisplay, DecisionRules.PayOutDictionary, 2)
                ElseIf DecisionRules.ProgressiveMedianPayOutPV.Count > 0 Then
                    DisplayManager.DrawPayoutGraph(Chart2, DecisionRules.ProgressiveMedianPayOutPV, theLabel, FormDisplay, DecisionRules.PayOutDictionary, 2)
                ElseIf DecisionRules.CustomMedianPayOutPV.Count > 0 Then
                    DisplayManager.DrawPayoutGraph(Chart2, DecisionRules.CustomMedianPayOutPV, theLabel, FormDisplay, DecisionRules.PayOutDictionary, 2)
                Else
                    DisplayManager.DrawFanGraph(Chart2, DecisionRules.PayOutDictionary, theLabel, FormDisplay)
                End If

        End Select
    End Sub
	
	''' <summary>
	''' Draws the third chart. The With block is used only to set the form caption in the decision
	''' rules branch, and types with no case here leave Chart3 untouched.
	''' </summary>
	Public Sub DrawChartThree(ByRef Chart3 As SoftwareFX.ChartFX.Lite.Chart, ByVal FormDisplay As Garsaria.FormDisplay)
	
		With FormDisplay
            Select Case ObjectType
                Case "decisionrulesresults"
                    Title = "Withdrawal Rules Simulation"
                    .Text = "Withdrawal Rules Simulation - Profile: " & DecisionRules.TheDecisionRulesProfile
                    Dim theLabel As String = "Yearly Portfolio Values In Current Dollars"
                    ' Uses the same first-non-empty order as the payout chart, but over the median
                    ' portfolio series and PortfolioDictionary, with chart index 3.
                    If DecisionRules.AggressiveMedianPortfolioPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart3, DecisionRules.AggressiveMedianPortfolioPV, _
                        theLabel, FormDisplay, DecisionRules.PortfolioDictionary, 3)
                    ElseIf DecisionRules.UniformMedianPortfolioPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart3, DecisionRules.UniformMedianPortfolioPV, _
                        theLabel, FormDisplay, DecisionRules.PortfolioDictionary, 3)
                    ElseIf DecisionRules.ProgressiveMedianPortfolioPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart3, DecisionRules.ProgressiveMedianPortfolioPV, _
                        theLabel, FormDisplay, DecisionRules.PortfolioDictionary, 3)
                    ElseIf DecisionRules.CustomMedianPortfolioPV.Count > 0 Then
                        DisplayManager.DrawPayoutGraph(Chart3, DecisionRules.CustomMedianPortfolioPV, _
                        theLabel, FormDisplay, DecisionRules.PortfolioDictionary, 3)
                    Else
                        DisplayManager.DrawFanGraph(Chart3, DecisionRules.PortfolioDictionary, _
                        theLabel, FormDisplay)
                    End If

                ' Fills slots 0 to 5 of the global PieChartData array with the estate breakdown,
                ' then draws the pie from the whole array. Each slot gets a value, a legend, a
                ' screen colour and a separate Excel colour index. The array must hold at least
                ' six elements, and these writes replace whatever an earlier caller stored in
                ' those slots.
                Case "planresults"
                    '**************************************************************************************
                    'Case is an aggregate object made up of the Withdrawals & Expenses, Estate Forecast Chart
                    '(ObjectCount = 107 total array elements)
                    Dim IndexCount As Integer = 0
                    Globals.PieChartData(IndexCount).DataPointValue = Calculation.ThePieChartData.EstateBequests
                    Globals.PieChartData(IndexCount).DataPointLegend = "Total Bequests To Recipients"
                    Globals.PieChartData(IndexCount).DataPointColor = System.Drawing.Color.DodgerBlue
                    Globals.PieChartData(IndexCount).DataPointExcelColor = 23
                    ' IndexCount moves to the next slot after each of the first five entries, so
                    ' the sixth entry is written at index 5.
                    IndexCount = IndexCount + 1
                    Globals.PieChartData(IndexCount).DataPointValue = Calculation.ThePieChartData.LifeTimeGifts
                    Globals.PieChartData(IndexCount).DataPointLegend = "Total Gifts To Recipients"
                    Globals.PieChartData(IndexCount).DataPointColor = System.Drawing.Color.SpringGreen
                    Globals.PieChartData(IndexCount).DataPointExcelColor = 44
                    IndexCount = IndexCount + 1
                    Globals.PieChartData(IndexCount).DataPointValue = Calculation.ThePieChartData.InsurancePayouts
                    Globals.PieChartData(IndexCount).DataPointLegend = "Insurance Benefit Payouts"
                    Globals.PieChartData(IndexCount).DataPointColor = System.Drawing.Color.Yellow
                    Globals.PieChartData(IndexCount).DataPointExcelColor = 29
                    IndexCount = IndexCount + 1
                    Globals.PieChartData(IndexCount).DataPointValue = Calculation.ThePieChartData.InsurancePremiums
                    Globals.PieChartData(IndexCount).DataPointLegend = "Total Insurance Premium Gifts"
                    Globals.PieChartData(IndexCount).DataPointColor = System.Drawing.Color.MediumVioletRed
                    Globals.PieChartData(IndexCount).DataPointExcelColor = 43
                    IndexCount = IndexCount + 1
                    Globals.PieChartData(IndexCount).DataPointValue = Calculation.ThePieChartData.EstateTax
                    Globals.PieChartData(IndexCount).DataPointLegend = "Taxes Paid Or Pending"
                    Globals.PieChartData(IndexCount).DataPointColor = System.Drawing.Color.Tomato
                    Globals.PieChartData(IndexCount).DataPointExcelColor = 46
                    IndexCount = IndexCount + 1
                    Globals.PieChartData(IndexCount).DataPointValue = Calculation.ThePieChartData.ResidualEstate
                    Globals.PieChartData(IndexCount).DataPointLegend = "The Residual Estate"
                    Globals.PieChartData(IndexCount).DataPointColor = System.Drawing.Color.LightSteelBlue
                    Globals.PieChartData(IndexCount).DataPointExcelColor = 15
                    DisplayManager.DrawPieChart(Chart3, Globals.PieChartData, 3, FormDisplay)

            End Select
        End With
	End Sub
	
	''' <summary>
	''' Builds tab-delimited text rows in TransactionRecords and passes them to
	''' DisplayManager.PopulateGrid with a layout number: 2 for account-like items, 3 for plan
	''' results, 7 for decision rules. Monte Carlo results and the empty cases leave the grid
	''' untouched.
	''' </summary>
	Public Sub PopulateJournalGrid(ByRef DataGrid As System.Windows.Forms.DataGridView)
        Dim DrItem As WithdrawalAccountingRowData
        Dim CurrentYear As String = ""
		Dim Tabs As String = ""
		Dim Count As Integer = 0


        Select Case ObjectType
            Case "account", "annuity", "insurance", "ira", "pension"
                ' When no transactions were recorded, the array is replaced by a header row and a
                ' row of N/A values. ReDim (2) creates three elements, so index 2 stays Nothing.
                ' When records exist, the array is passed on unchanged.
                If Me.TransactionRecordCount = 0 Then
                    ReDim TransactionRecords(2)
                    TransactionRecords(0) = "Year" & vbTab & "Amount" & vbTab & "Event"
                    TransactionRecords(1) = "N/A" & vbTab & "N/A" & vbTab & "N/A"
                End If

                DisplayManager.PopulateGrid(DataGrid, 2, TransactionRecords)

            Case "summary"
            Case "person"
            Case "params"

            Case "planresults"
                '**************************************************************************************
                'Case is an aggregate object made up of the Withdrawals & Expenses, Estate Forecast, Income Statement
                '(ObjectCount = 107 total array elements) Retrieve information from
                '**********************************************************************
                ' POPULATE THE WHAT IF GRID
                '**********************************************************************
                If Me.TransactionRecordCount = 0 Then
                    ReDim TransactionRecords(2)
                    TransactionRecords(0) = "Year" & vbTab & "Amount" & vbTab & "Event"
                    TransactionRecords(1) = "N/A" & vbTab & "N/A" & vbTab & "N/A"
                Else
                    ' Keeps the existing rows and sets the upper bound to TransactionRecordCount +
                    ' 1. For example, a count of 10 gives indices 0 to 11, which is 12 elements.
                    ReDim Preserve TransactionRecords(TransactionRecordCount + 1)
                End If

                DisplayManager.PopulateGrid(DataGrid, 3, TransactionRecords)

            Case "montecarloresults"

            Case "decisionrulesresults"
                '**********************************************************************
                ' POPULATE THE WITHDRAWAL ACCOUNTING GRID
                '**********************************************************************
                ReDim TransactionRecords(200)
                Count = 0
                CurrentYear = ""
                Tabs = ""
                For Each DrItem In DecisionRules.WithdrawalAccounting
                    ' The first row gets no padding. CurrentYear and Tabs are set to spaces only
                    ' after it, so every later row gets three spaces after the item and seventeen
                    ' spaces after the value.
                    TransactionRecords(Count) = DrItem.Item & CurrentYear & vbTab & DrItem.Value & Tabs
                    Count = Count + 1
                    CurrentYear = "   "
                    Tabs = "                 "
                Next DrItem

                ' Trims the buffer to Count + 1 elements, keeping the filled rows. For example,
                ' five accounting rows give indices 0 to 5, with index 5 left Nothing.
                ReDim Preserve TransactionRecords(Count)
                DisplayManager.PopulateGrid(DataGrid, 7, TransactionRecords)

        End Select
    End Sub

End Class
