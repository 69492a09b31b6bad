' Turns a plan item into rows for one output target, chosen by ObjectType. PopulateResultGrid
' builds tab-separated rows, a header row first, and passes them to DisplayManager.PopulateGrid
' with a numeric layout argument. For Monte Carlo and decision-rule results it sorts Results and
' builds two tables. The first is a cumulative-percentage table over 10 equal-width intervals. The
' second is a 20-bucket histogram, placed in extra columns of the same rows, which also fills
' HistogramDataArray. The other three methods point a new LineManager at an Excel sheet, a grid or
' a print list and let FormatDisplayLines write the lines.
Option Strict Off
Option Explicit On

Imports System.Convert
Imports System.Math
Partial Friend Class PlanItem
    Implements IComparable
    ''' <summary>
    ''' The "summary", "person" and "params" cases do nothing, so the grid keeps whatever it held
    ''' before. Types not listed here are also left untouched.
    ''' </summary>
    Public Sub PopulateResultGrid(ByRef DataGrid As DataGridView) '22/12/16
        Select Case ObjectType
            Case "summary"
            Case "annuity", "account", "insurance", "ira"
                ' When calculations have not run, YearEndRecords is replaced by a header row and
                ' an N/A row. Otherwise the records already stored on the item are shown as they
                ' are. ReDim (2) makes three slots, so index 2 stays Nothing.
                If Not CalculationDone Then  'Default result is 'Not Avail' if calculations havent been done.
                    ReDim YearEndRecords(2)
                    YearEndRecords(0) = "Year" & vbTab & "Start Balance" & vbTab & "Earnings" & vbTab & "Receipts" & vbTab & "Tax Payments" & vbTab & "Transfers Out" & vbTab & "Retiree Payout" & vbTab & "End Balance" '6/23/19
                    YearEndRecords(1) = "N/A" & vbTab & "N/A" & vbTab & "N/A" & vbTab & "N/A" & vbTab & "N/A" & vbTab & "N/A" & vbTab & "N/A" & vbTab & "N/A"
                End If
                DisplayManager.PopulateGrid(DataGrid, 1, YearEndRecords)
            Case "pension"
                If Not CalculationDone Then  'Default result is 'Not Avail' if calculations havent been done. 
                    ReDim YearEndRecords(2)
                    YearEndRecords(0) = "Year" & vbTab & "Income" & vbTab & "Tax Payment" & vbTab & "Retiree Payout"
                    YearEndRecords(1) = "N/A" & vbTab & "N/A" & vbTab & "N/A" & vbTab & "N/A"
                End If
                DisplayManager.PopulateGrid(DataGrid, 5, YearEndRecords)
            Case "person"
            Case "params"
            Case "planresults"
                ' With records, CalculationResults gets one slot per year plus the header at index
                ' 0. CalculationResultsData is extended with Preserve so that every index from 1
                ' to ResultRecordCount exists. With no records, the loop below does not run and
                ' the N/A row remains.
                If ResultRecordCount = 0 Then
                    ReDim CalculationResults(2)
                Else
                    ReDim CalculationResults(ResultRecordCount)
                    ReDim Preserve CalculationResultsData(ResultRecordCount)
                End If
                CalculationResults(0) = "Year" & vbTab & "Start Balance" & vbTab & "Additions" & vbTab & "Other Payouts" & vbTab & "Retiree Payout" & vbTab & "End Balance"
                CalculationResults(1) = "N/A" & vbTab & "N/A" & vbTab & "N/A" & vbTab & "N/A" & vbTab & "N/A" & vbTab & "N/A"
                For I As Integer = 1 To ResultRecordCount
                    ' "Other Payouts" is derived as YearsExpenses minus YearsNetPayout. For
                    ' example, expenses of 50,000 and a net payout of 30,000 show as 20,000. The
                    ' format adds thousands separators, drops decimals and shows zero as "0".
                    CalculationResults(I) = Format(CalculationResultsData(I).CurrentYear) & vbTab & Format(CalculationResultsData(I).YearsStartingBalance, "###,###,###,##0") & vbTab & Format(CalculationResultsData(I).YearsAdditions, "###,###,###,##0") & vbTab & Format(CalculationResultsData(I).YearsExpenses - CalculationResultsData(I).YearsNetPayout, "###,###,###,##0") & vbTab & Format(CalculationResultsData(I).YearsNetPayout, "###,###,###,##0") & vbTab & Format(CalculationResultsData(I).YearsEndingBalance, "###,###,###,##0") '12/2/18
                Next I
                DisplayManager.PopulateGrid(DataGrid, 4, CalculationResults)
            Case "montecarloresults", "decisionrulesresults"
                ' With no results, the grid is left unchanged.
                If ResultsCount <> 0 Then
                    Dim NumberOfIntervals As Integer
                    Dim Index, J, I, ZeroCount As Integer 'Number Of Values In Each Interval
                    Dim Count As Single 'Number in this or any bigger increment divided by total inumber
                    Dim PercentString As String
                    Dim Increment As Decimal
                    Dim IntervalEndingLimit() As Single
                    Dim IntervalCounts() As Single '20/11/16 Corrected, from Integed to Single as it is an Array of Counts
                    Dim DataString As String
                    Dim ArrayString() As String
                    Dim FirstNonZero As Decimal
                    ZeroCount = 0
                    FirstNonZero = 0
                    ' Results is trimmed to exactly ResultsCount entries before sorting. After the
                    ' sort, Results(0) is the minimum and Results(ResultsCount - 1) is the
                    ' maximum, which is what all the interval limits below rely on.
                    ReDim Preserve Results(ResultsCount - 1)
                    Array.Sort(Results) 'Built in-sort routine.  Will only sort the first ResultsCount items as ResultsArray has been ReDimensioned to ResultsCount.
                    NumberOfIntervals = 10 '4/1/18
                    ReDim IntervalEndingLimit(NumberOfIntervals - 1)
                    ReDim IntervalCounts(NumberOfIntervals - 1)
                    For i = 0 To NumberOfIntervals - 1 '21/12/15 Zero index
                        IntervalCounts(i) = 0
                    Next i
                    ' Each limit is the upper edge of an equal-width interval. With a minimum of
                    ' 100,000 and a maximum of 600,000, the increment is 50,000 and the limits run
                    ' 150,000, 200,000 … 600,000.
                    Increment = (Results(ResultsCount - 1) - Results(0)) / NumberOfIntervals '4/1/18
                    For i = 0 To NumberOfIntervals - 1 '21/12/15 Zero index Risked Deciles good now, was to 4/1/18
                        IntervalEndingLimit(i) = Results(0) + Increment * (i + 1) '5/1/18 "* (i + 1)" was Missing
                    Next i
                    ' Because Results is sorted, the first positive value met is the smallest
                    ' positive result. Negative results add to neither ZeroCount nor FirstNonZero.
                    For i = 0 To ResultsCount - 1 '12/2/15 To Limit
                        If Results(i) = 0 Then
                            ZeroCount += 1
                        ElseIf Results(i) > 0 Then
                            If FirstNonZero = 0 Then FirstNonZero = Results(i)
                        End If
                        ' A value at or below the first limit goes to bucket 0. A value at or
                        ' above the second-to-last limit goes to bucket 9. Any other value lands
                        ' in the bucket J where limit(J-1) < value <= limit(J). With the limits
                        ' above, 160,000 falls in bucket 1 and 575,000 in bucket 9.
                        If ToSingle(Results(i)) <= IntervalEndingLimit(0) Then '4/1/18
                            IntervalCounts(0) += 1 '21/12/15 No CInt as Integer is acceptable Risked Deciles good now
                        ElseIf ToSingle(Results(i)) >= IntervalEndingLimit(NumberOfIntervals - 2) Then '4/1/18
                            IntervalCounts(NumberOfIntervals - 1) += 1 '4/1/18
                        Else
                            For J = 1 To NumberOfIntervals - 2 '21/12/15 High limit should be Results(i) > IntervalEndingLimit(J - 1) Risked Deciles ?? Not as good as before
                                If IntervalEndingLimit(J - 1) < ToSingle(Results(i)) AndAlso ToSingle(Results(i)) <= IntervalEndingLimit(J) Then '4/1/18 What about Zero
                                    IntervalCounts(J) += 1
                                    Exit For
                                End If
                            Next J
                        End If
                        GiveUpControl()
                    Next i
                    If Results(0) = Results(ResultsCount - 1) Then '4/1/18
                        ReDim JournalArray(1) '4/1/18
                        JournalArray(0) = HeadingCol1 & vbTab & "That Estate Is" '4/1/18
                        JournalArray(1) = "close to 100%" & vbTab & Format(Results(0), "###,###,###,##0") '4/1/18
                        I = 1 '4/1/18
                    Else 'Estate values in at least one plan iteration is not 0, though some might be '4/1/18
                        If ZeroCount = 0 Then
                            ReDim JournalArray(NumberOfIntervals + 3)
                        Else 'Not all estate values are zero, but some are 4/1/18
                            ReDim JournalArray(NumberOfIntervals + 4) '4/1/18
                        End If
                        Count = 0.0
                        JournalArray(0) = HeadingCol1 & vbTab & HeadingCol2
                        JournalArray(1) = "close to 0%" & vbTab & Format(Results(ResultsCount - 1), "###,###,###,##0")
                        I = 1 '26/5/18 was 0
                        ' Walking the buckets from the top down and accumulating their counts
                        ' gives the fraction of results at or above each interval's lower limit,
                        ' IntervalEndingLimit(Index - 2). For example, with 1000 results and 50 in
                        ' the top bucket, the first row pairs 0.05 with limit(8). Bucket 0 is
                        ' never added here; the closing row accounts for it.
                        For Index = NumberOfIntervals To 2 Step -1 '4/1/18 Starting value Was NumberOfHistogramIntervals
                            I += 1 '4/1/18 Move After Top of Loop
                            Count += IntervalCounts(Index - 1) '4/1/18
                            Dim CountInterval As Single = Count / ResultsCount
                            PercentString = GetPercentString(CountInterval)
                            ' A "Par=" row is inserted only when MonteCarloTarget lies strictly
                            ' between two limits, and it shares that interval's cumulative
                            ' percentage. The two limits are intervals disjoint from each other,
                            ' so at most one such row is added. A target at or below limit(0), or
                            ' exactly on a limit, gets no row.
                            If MonteCarloTarget > 0 AndAlso IntervalEndingLimit(Index - 2) < ToSingle(MonteCarloTarget) AndAlso ToSingle(MonteCarloTarget) < IntervalEndingLimit(Index - 1) Then
                                JournalArray(I) = "Par=" & PercentString & vbTab & Format(MonteCarloTarget, "###,###,###,##0") '5/1/18 Was Results(ResultsCount - 1)
                                I += 1 '4/1/18
                            End If
                            JournalArray(I) = PercentString & vbTab & Format(IntervalEndingLimit(Index - 2), "###,###,###,##0") '4/1/18 >= 3 * 0.169300002 To Index - 1, added subtraction of one to Index  Better renamed DivisionEndingLimit
                        Next Index
                        I += 1
                        If ZeroCount = 0 Then
                            JournalArray(I) = "100%" & vbTab & Format(Results(0), "###,###,###,##0")
                        Else
                            ' With zeros present, the table closes with two rows. The first is the
                            ' non-zero fraction next to the smallest positive result. The second
                            ' is the zero fraction. For example, 200 zeros in 1000 results give
                            ' 0.8 and 0.2.
                            JournalArray(I) = GetPercentString((ResultsCount - ZeroCount) / ResultsCount) & vbTab & Format(FirstNonZero, "###,###,###,##0") '4/1/18
                            I += 1 '4/1/18
                            JournalArray(I) = GetPercentString(ZeroCount / ResultsCount) & vbTab & "Your estate is 0"
                        End If
                    End If '4/1/18
                    If UBound(JournalArray) > I Then ReDim Preserve JournalArray(I) '27/4/18
                    'Histogram data follows Percentage data with a column heading and blank line '4/1/18 Added ZeroCount below to prevent Exceptions. 
                    NumberOfIntervals = 19 '4/1/18 '21/12/15 Divide result range into 20 ?? columns
                    ZeroCount = 0
                    ReDim IntervalEndingLimit(NumberOfIntervals) '4/1/18
                    ReDim IntervalCounts(NumberOfIntervals)
                    For i = 0 To NumberOfIntervals '20/11/16 Corrected from HistogramNumberOfIntervals + 1
                        IntervalCounts(I) = 0
                    Next i
                    ' The range is split into 20 parts. With 100,000 to 600,000 the increment is
                    ' 25,000 and the limits are 125,000, 150,000 … 600,000.
                    Increment = (Results(ResultsCount - 1) - Results(0)) / (NumberOfIntervals + 1) '4/1/18
                    For i = 0 To NumberOfIntervals '4/1/18 Total Before: 20, but results were only fractions.
                        IntervalEndingLimit(I) = Results(0) + Increment * (i + 1)
                    Next i
                    For i = 0 To ResultsCount - 1
                        If Results(i) = 0 Then ZeroCount += 1 '4/1/18
                        ' When all results are equal, every count goes to bucket CInt(19 / 2) - 1.
                        ' CInt rounds 9.5 to the even number 10, so this is bucket 9.
                        If Results(0) = Results(ResultsCount - 1) Then '4/1/18
                            IntervalCounts(CInt(NumberOfIntervals / 2) - 1) += 1 '4/1/18
                        ElseIf ToSingle(Results(i)) <= IntervalEndingLimit(0) Then '4/1/18
                            IntervalCounts(0) += 1 '21/12/15 No CInt as Integer is acceptable  Risked Deciles ?? 32?
                        ElseIf ToSingle(Results(i)) >= IntervalEndingLimit(NumberOfIntervals - 1) Then '4/1/18' <> and Not = thann = is best
                            IntervalCounts(NumberOfIntervals) += 1
                        Else
                            For J = 1 To NumberOfIntervals - 1 '21/12/15 High limit should be Results(i) > IntervalEndingLimit(J - 1) Risked Deciles ?? Not as good as before
                                If IntervalEndingLimit(J - 1) < ToSingle(Results(i)) AndAlso ToSingle(Results(i)) <= IntervalEndingLimit(J) Then '4/1/18 What about Zero
                                    IntervalCounts(J) += 1 '3/1/18.  Now extends max result ??
                                    Exit For
                                End If
                            Next J
                        End If
                        GiveUpControl()
                    Next i
                    ' ArrayString holds a header plus 20 bucket rows, and HistogramDataArray holds
                    ' one entry per bucket.
                    ReDim ArrayString(NumberOfIntervals + 1) '4/1/18
                    ReDim HistogramDataArray(NumberOfIntervals) '5/1/18
                    ArrayString(0) = "Final Estate Value" & vbTab & "Probability" '4/1/18
                    ' The histogram header is appended after a blank spacer column, so the
                    ' histogram sits to the right of the percentage table in the same rows.
                    JournalArray(0) = JournalArray(0) & vbTab & " " & vbTab & ArrayString(0) '4/1/18
                    I = 1
                    J = 1 '4/1/18 Index Of Histogram Data
                    For Index = 0 To NumberOfIntervals '4/1/18
                        ' The histogram can have more rows than the percentage table. Missing
                        ' journal rows are added one at a time with two blank cells so that the
                        ' histogram columns stay aligned.
                        If I > UBound(JournalArray) Then '4/1/18
                            ReDim Preserve JournalArray(I)
                            JournalArray(I) = " " & vbTab & " "
                        End If
                        ' A flat result with AllVariancesZero shows a single 100% row and stops.
                        ' In that case only HistogramDataArray(0) is filled.
                        If Results(0) = Results(ResultsCount - 1) AndAlso AllVariancesZero Then 'Histogram when initial estate is everything, so no risk 9/5/18
                            ArrayString(J) = Format(Results(0), "###,###,###,##0") & vbTab & "100%" '4/1/18
                            DataString = Format(Results(0), "###,###,###,##0") & vbTab & "100%" '27/4/18
                            JournalArray(I) = JournalArray(I) & vbTab & " " & vbTab & DataString '4/1/18
                            HistogramDataArray(Index).DataPointValue = 100
                            HistogramDataArray(Index).DataPointLegend = Results(0)
                            Exit For
                        End If
                        ' Count is this bucket's own share of results, not a cumulative share.
                        ' DataPointValue stores it as a percentage by multiplying by 100.
                        Count = IntervalCounts(Index) / ResultsCount '4/1/18
                        PercentString = GetPercentString(Count) '12/2/15
                        If Index = 0 Then '4/1/18
                            ArrayString(J) = Format(Results(0), "###,###,###,##0") & vbTab & PercentString
                            DataString = Format(Results(0), "###,###,###,##0") & " - " & Format(IntervalEndingLimit(0), "###,###,###,##0") & vbTab & PercentString '4/1/18
                            HistogramDataArray(Index).DataPointValue = ToDecimal(Count) * 100 '27/11/16 Multiple by 100
                            ' The legend for bucket 0 is its midpoint, found as its upper limit
                            ' minus half a bucket width. With the limits above, that is 125,000 -
                            ' 12,500 = 112,500.
                            HistogramDataArray(Index).DataPointLegend = ToDecimal(IntervalEndingLimit(Index) - (IntervalEndingLimit(Index + 1) - IntervalEndingLimit(Index)) / 2)
                        Else
                            ArrayString(J) = Format(IntervalEndingLimit(Index - 1), "###,###,###,##0") & vbTab & PercentString '4/1/18
                            DataString = Format(IntervalEndingLimit(Index - 1), "###,###,###,##0") & " - " & Format(IntervalEndingLimit(Index), "###,###,###,##0") & vbTab & PercentString '12/2/15
                            HistogramDataArray(Index).DataPointValue = ToDecimal(Count) * 100 '26/11/16
                            ' Other buckets use the midpoint of their two limits. Bucket 1 between
                            ' 125,000 and 150,000 gives 137,500.
                            HistogramDataArray(Index).DataPointLegend = ToDecimal((IntervalEndingLimit(Index) + IntervalEndingLimit(Index - 1)) / 2)
                        End If
                        JournalArray(I) = JournalArray(I) & vbTab & " " & vbTab & DataString '4/1/18
                        I += 1 '22/11/16 To begin Histogram in Third and not Second Column
                        J += 1 '4/1/18
                    Next Index
                    DisplayManager.PopulateGrid(DataGrid, 6, JournalArray)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' For the listed types, a LineManager set for Excel output receives the formatted lines. A
    ''' collection here is formatted directly, without the params delegation used in the two methods
    ''' below. Results types and unlisted types produce nothing.
    ''' </summary>
    Public Sub PopulateExcelWorkSheet() '3/1/18
        Dim C As LineManager
        Select Case ObjectType
            Case "collection", "annuity", "summary", "account", "insurance", "ira", "pension", "person", "params", "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                C = New LineManager
                C.UseExcelManager = True '3/1/18
                FormatDisplayLines(C, False)
            Case "planresults"
            Case "montecarloresults"  '16/11/15
        End Select
    End Sub
    ''' <summary>
    ''' QuickbuildFormat is passed through only for single items. Collections are always formatted
    ''' with False.
    ''' </summary>
    Public Sub PopulateOutlineGrid(ByRef DataGrid As DataGridView, Optional ByVal QuickbuildFormat As Boolean = False) 'SDItem
        Dim C As LineManager
        Select Case ObjectType
            Case "annuity", "summary", "account", "insurance", "ira", "pension", "person", "params", "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                C = New LineManager
                C.DataGrid = DataGrid
                FormatDisplayLines(C, QuickbuildFormat)
            Case "planresults"
            Case "montecarloresults"  '16/11/15
            Case "collection"
                Select Case CollectionType
                    Case "params"
                        ' A params collection with items hands off to its first item, which then
                        ' runs this method for its own ObjectType. An empty params collection
                        ' formats itself instead.
                        If myCollection.Count > 0 Then
                            Dim ParamsItem As PlanItem = myCollection.Item(1)
                            ParamsItem.PopulateOutlineGrid(DataGrid, False)
                        Else
                            C = New LineManager
                            C.DataGrid = DataGrid
                            FormatDisplayLines(C, False)
                        End If
                    Case Else
                        C = New LineManager
                        C.DataGrid = DataGrid
                        FormatDisplayLines(C, False)
                End Select
        End Select
    End Sub
    ''' <summary>
    ''' This uses the same dispatch as PopulateOutlineGrid, but the LineManager is pointed at
    ''' PrintArrayList instead of a grid.
    ''' </summary>
    Public Sub PopulatePrintArrayList(ByRef PrintArrayList As ArrayList)
        Dim C As LineManager
        Select Case ObjectType
            Case "annuity", "summary", "account", "insurance", "ira", "pension", "person", "params", "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                C = New LineManager
                C.PrintArrayList = PrintArrayList '17/12/17
                FormatDisplayLines(C, False)
            Case "planresults"
            Case "montecarloresults"  '16/11/15
            Case "collection"
                Select Case CollectionType
                    Case "params"
                        If myCollection.Count > 0 Then
                            Dim ParamsItem As PlanItem = myCollection.Item(1)
                            ParamsItem.PopulatePrintArrayList(PrintArrayList)
                        Else
                            C = New LineManager
                            C.PrintArrayList = PrintArrayList
                            FormatDisplayLines(C, False)
                        End If
                    Case Else
                        C = New LineManager
                        C.PrintArrayList = PrintArrayList '17/12/17
                        FormatDisplayLines(C, False)
                End Select
        End Select
    End Sub
End Class
