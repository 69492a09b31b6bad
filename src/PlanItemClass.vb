Option Strict Off
Option Explicit On
Imports VB = Microsoft.VisualBasic
Partial Friend Class PlanItem
	Implements System.IComparable
    '==================================================================================================
    '   COMMON DATA POINTERS
    '==================================================================================================
    '==================================================================================================
    '   COMMON DATA ITSELF
    '==================================================================================================


    '   =================================================================================================
    '           LOG AN ESTATE ENTRY
    '   =================================================================================================
    Public Sub LogEstateEntry(ByVal CurrentYear As Integer, ByVal Amount As Decimal, ByVal TheEvent As String)

        ' Simulation passes leave the estate log untouched, so the report reflects only the
        ' ordinary plan calculation.
        If RunningMonteCarlo Then Exit Sub
        If RunningMarketSim Then Exit Sub
        If RunningDecisionRules Then Exit Sub

        ' Slot 0 holds the column header, and real entries start at slot 1 because the count is
        ' raised before each write.
        If TransactionRecordCount = 0 Then
            TransactionRecords(0) = "Year" & vbTab & "Amount" & vbTab & "Event"
        End If

        TransactionRecordCount = TransactionRecordCount + 1
        ' The extra one of headroom covers the second increment the -1 case can make below; growth
        ' adds 20 spare slots.
        If TransactionRecordCount + 1 > UBound(TransactionRecords) Then
            ReDim Preserve TransactionRecords(TransactionRecordCount + 20)
        End If

        ' An Amount of -1, -2, -3 or -4 selects a line style rather than a dollar amount, so those
        ' exact values cannot be logged as money.
        If Amount = -1 Then
            ' A blank separator line goes in before a -1 marker, except for the first entry; when
            ' there is event text the count moves on so the marked line follows the blank one.
            If TransactionRecordCount > 1 Then
                TransactionRecords(TransactionRecordCount) = " " & vbTab & " " & vbTab & " "
                If Len(TheEvent) > 0 Then
                    TransactionRecordCount = TransactionRecordCount + 1
                End If
            End If
        End If

        If Amount = -1 OrElse Amount = -3 Then
            If Len(TheEvent) > 0 AndAlso CurrentYear > 0 Then
                'in case we are inserting a line, mark the year
                TransactionRecords(TransactionRecordCount) = Format(CurrentYear, "") & vbTab & "******" & vbTab & TheEvent
            ElseIf Len(TheEvent) > 0 AndAlso CurrentYear = 0 Then
                ' A zero year leaves the year column blank but still shows the marker.
                TransactionRecords(TransactionRecordCount) = " " & vbTab & "******" & vbTab & TheEvent
            End If
            If TraceSwitchEstateLogging Then
                TraceEstateLogging(CurrentYear, Amount, TheEvent)
            End If
        ElseIf Amount = -2 Then
            TransactionRecords(TransactionRecordCount) = " " & vbTab & " " & vbTab & "" & TheEvent
            If TraceSwitchEstateLogging Then
                TraceEstateLogging(CurrentYear, Amount, TheEvent)
            End If
        ElseIf Amount = -4 Then
            TransactionRecords(TransactionRecordCount) = " " & vbTab & "------" & vbTab & TheEvent
            If TraceSwitchEstateLogging Then
                TraceEstateLogging(CurrentYear, Amount, TheEvent)
            End If
        Else
            '   the order here controls the order of display in the Estate Report
            '   for the same year. We are displaying the entries for a given year
            '   in the reverse order that they were posted.
            TransactionRecords(TransactionRecordCount) = Format(CurrentYear, "") & vbTab & Format(Amount, "###,###,###,##0") & vbTab & TheEvent
            If TraceSwitchEstateLogging Then
                TraceEstateLogging(CurrentYear, Amount, TheEvent)
            End If
        End If

    End Sub

    Public Sub TraceEstateLogging(ByVal CurrentYear As Integer, ByVal Amount As Decimal, ByVal TheEvent As String)

        ' Only entries with event text and a positive year reach the trace.
        If Len(TheEvent) > 0 AndAlso CurrentYear > 0 Then
            Trace(CurrentYear, "ESTATELOG: " & FormatDollars(Amount, "###,###,###,##0") & "  " & TheEvent)
        End If

    End Sub


    '   =================================================================================================
    '           RECORD THE RESULTS FOR A YEAR
    '   =================================================================================================
    Public Sub PostResultRecord(ByVal CurrentYear As Integer, ByVal YearsStartingBalance As Decimal, ByVal YearsAdditions As Decimal, ByVal YearsExpenses As Decimal, ByVal YearsNetPayout As Decimal, ByVal YearsEndingBalance As Decimal)
        '   records a year's results.
        '   This routine gets called up to once (maybe twice, for charity accounts) every year.
        '   In the case of withdrawal sources, it gets called when the year's payout amount is known
        '   In the case of deposit based sources, it gets called at the start of the next year.
        '   Thus withdrawal account years are 'normally ending', but deposit
        '   based years are 'one year behind' if not 'lagging'.

        Dim thisRecord As Integer

        ' Graph totals, like the estate log, are built only outside simulation runs.
        If RunningMonteCarlo Then Exit Sub
        If RunningMarketSim Then Exit Sub
        If RunningDecisionRules Then Exit Sub

        ' The plan's start year maps to record 1, so element 0 is never used; with a start of
        ' 2020, year 2025 lands in record 6.
        thisRecord = 1 + CurrentYear - Parameters.PlanCalculationStartYear

        'this flag helps remember how many MC iterations were retained
        If ResultRecordCount < thisRecord Then
            ' This keeps the highest record number posted so far, not a running count.
            ResultRecordCount = thisRecord
        End If

        'make sure the graph data caption array is large enough
        If thisRecord > UBound(GraphLabelText) Then
            ReDim Preserve GraphLabelText(thisRecord + 20)
        End If
        'make sure the graph data array is large enough
        If thisRecord > UBound(CalculationResultsData) Then
            ReDim Preserve CalculationResultsData(thisRecord + 20)
        End If

        'store the label. It is only overwritten by the first account within any year
        GraphLabelText(thisRecord) = Format(CurrentYear, "")

        'when trying to sum up a bunch of accounts, it is smart to attach a year number
        CalculationResultsData(thisRecord).CurrentYear = CurrentYear
        ' Amounts are added, not assigned, so every account posting the same year sums into one
        ' record; totals only start from zero after InitializeAllResults.
        CalculationResultsData(thisRecord).YearsStartingBalance += YearsStartingBalance
        CalculationResultsData(thisRecord).YearsAdditions += YearsAdditions
        CalculationResultsData(thisRecord).YearsExpenses += YearsExpenses
        CalculationResultsData(thisRecord).YearsNetPayout += YearsNetPayout
        CalculationResultsData(thisRecord).YearsEndingBalance += YearsEndingBalance

        'return control
        Exit Sub

    End Sub

    Private Sub InitializeAllResults()

        If RunningMonteCarlo Then Exit Sub
        If RunningMarketSim Then Exit Sub
        If RunningDecisionRules Then Exit Sub

        ' Fresh arrays clear earlier totals and log lines. This is skipped during simulation runs,
        ' so the last plan results stay in place.
        ReDim GraphLabelText(20)
        ReDim CalculationResultsData(20)
        ReDim TransactionRecords(20)

        TransactionRecordCount = 0
        ResultRecordCount = 0

    End Sub

    '   =================================================================================================
    '           RECORD A MONTE CARLO PASS
    '   =================================================================================================
    Public Sub LogMonteCarloIteration(ByVal Result As Decimal)
        'records a monte carlo pass

        If ResultsCount = 0 Then
            ' A count of zero starts a new set of 2001 slots and drops any earlier iterations.
            ReDim Results(2000)
        ElseIf ResultsCount > UBound(Results) Then
            ' For example, a count of 2001 against an upper bound of 2000 grows the array to 3001.
            ReDim Preserve Results(ResultsCount + 1000)
        End If

        ' Int rounds down, so 1234.7 is kept as 1234 and -2.5 as -3.
        Result = VB.Int(Result)
        Results(ResultsCount) = Result
        SumResult += Result
        ResultsCount = ResultsCount + 1   'Point to next available cell

    End Sub

    Private Function GetPercentString(ByVal PercentValue As Single) As String

        ' For example 0.256 shows as "26%", 0.045 as "4.5%" and 0.0012 as "0.12%"; negative values
        ' take the last format.
        If PercentValue >= 0.1 Then
            GetPercentString = Format(PercentValue, "#0%")
        ElseIf PercentValue >= 0.01 Then
            GetPercentString = Format(PercentValue, "#.0%")
        ElseIf PercentValue = 0 Then
            GetPercentString = "0%"
        Else
            GetPercentString = Format(PercentValue, "0.#0%")
        End If

    End Function

    Public Sub Stub()

        'dummy routine
        Select Case ObjectType
            Case "summary"
            Case "annuity"
            Case "account"
            Case "insurance"
            Case "ira"
            Case "pension"
            Case "person"
            Case "params"
            Case "planresults"
            Case "montecarloresults"
            Case "collection"
            Case "beneficiary"
            Case "transfer"
            Case "deposit"
            Case "cost"
            Case "withdrawal"
            Case "parameterchange"
            Case "assignedsourcerank"
        End Select

    End Sub

End Class
