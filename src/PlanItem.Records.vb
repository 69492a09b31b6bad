' Keeps a plan item's per-year record arrays (graph labels, yearly balances, year-end text and a
' transaction journal), resizing them and writing entries by index. Every posting method and both
' totals act only when ObjectType is "annuity", "account", "insurance", "ira" or "pension"; any
' other type falls through with no effect. Year-end records, transaction records and journal
' entries are left untouched while RunningMonteCarlo, RunningMarketSim or RunningDecisionRules is
' set. Graph labels and yearly data ignore those flags. Callers size an array with its ReDim
' method before posting to an index, since the Post methods do no bounds checking.
Partial Class PlanItem
    Implements IComparable

    ''' <summary>
    ''' Returns the highest valid index, not the element count, so a zero-based array sized by
    ''' ReDimGraphLabelText(0) reports 20 for 21 slots.
    ''' </summary>
    Public Function UboundGraphLabelText() As Integer
        Return UBound(GraphLabelText)

    End Function

    Public Function UboundYearlyData() As Integer
        Return UBound(YearlyData)

    End Function

    Public Function UboundYearEndRecords() As Integer
        Return UBound(YearEndRecords)

    End Function

    ''' <summary>
    ''' A Count of 0 discards the contents and allocates indices 0 to 20. Any other Count resizes to
    ''' upper bound Count and keeps the existing elements, dropping any beyond a smaller bound.
    ''' </summary>
    Public Sub ReDimGraphLabelText(ByRef Count As Short)
        If Count = 0 Then
            ReDim GraphLabelText(20)

        Else
            ReDim Preserve GraphLabelText(Count)
        End If

    End Sub

    Public Sub ReDimYearlyData(ByRef Count As Short)
        If Count = 0 Then
            ReDim YearlyData(20)

        Else
            ReDim Preserve YearlyData(Count)
        End If

    End Sub

    Public Sub ReDimYearEndRecords(ByRef Count As Short)
        ' Returning early while any run flag is set leaves the existing year-end records exactly
        ' as they were.
        If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then Exit Sub

        If Count = 0 Then
            ReDim YearEndRecords(20)

        Else
            ReDim Preserve YearEndRecords(Count)
        End If

    End Sub

    Public Sub ReDimTransactionRecords(ByRef Count As Short)
        If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then Exit Sub

        If Count = 0 Then
            ReDim TransactionRecords(20)

        Else
            ReDim Preserve TransactionRecords(Count)
        End If

    End Sub

    ''' <summary>
    ''' Index must lie within the bounds set by ReDimYearEndRecords, or the assignment fails.
    ''' </summary>
    Public Sub PostYearEndRecords(ByRef Index As Short, ByRef Data As String)
        Select Case ObjectType
            Case "summary"

            Case "annuity", "account", "insurance", "ira", "pension"
                If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then Exit Sub

                YearEndRecords(Index) = Data

            Case "person"

            Case "params"

            Case "planresults"

            Case "montecarloresults"

            Case "decisionrulesresults"

        End Select

    End Sub

    ''' <summary>
    ''' Unlike year-end records, labels are written even while a run flag is set.
    ''' </summary>
    Public Sub PostGraphLabelText(ByRef Index As Short, ByRef Data As String)
        Select Case ObjectType
            Case "summary"

            Case "annuity", "account", "insurance", "ira", "pension"
                GraphLabelText(Index) = Data

            Case "person"

            Case "params"

            Case "planresults"

            Case "montecarloresults"

            Case "decisionrulesresults"

        End Select

    End Sub

    ''' <summary>
    ''' Fills all six fields of the element at Index, overwriting whatever was posted there before.
    ''' </summary>
    Public Sub PostYearlyData(ByRef Index As Short, ByRef CurrentYear As Short, ByRef YearsStartingBalance As Decimal,
                              ByRef YearsAdditions As Decimal, ByRef YearsExpenses As Decimal,
                              ByRef YearsNetPayout As Decimal, ByRef YearsEndingBalance As Decimal)
        Select Case ObjectType
            Case "summary"

            Case "annuity", "account", "insurance", "ira", "pension"
                YearlyData(Index).CurrentYear = CurrentYear
                YearlyData(Index).YearsStartingBalance = YearsStartingBalance
                YearlyData(Index).YearsAdditions = YearsAdditions
                YearlyData(Index).YearsExpenses = YearsExpenses
                YearlyData(Index).YearsNetPayout = YearsNetPayout
                YearlyData(Index).YearsEndingBalance = YearsEndingBalance

            Case "person"

            Case "params"

            Case "planresults"

            Case "montecarloresults"

            Case "decisionrulesresults"

        End Select

    End Sub

    ''' <summary>
    ''' Row 0 holds a tab-separated header, and entries start at row 1. For example, the first call
    ''' allocates indices 0 to 20 and writes the entry to row 1. The twenty-first entry makes the
    ''' count 21, above the bound of 20, so the array grows to bound 41.
    ''' </summary>
    Public Sub LogJournalEntry(ByRef CurrentYear As Short, ByRef Amount As Decimal, ByRef TheEvent As String)
        If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then Exit Sub

        Select Case ObjectType
            Case "summary"

            Case "annuity", "account", "insurance", "ira", "pension"
                ' A count of 0 starts a new journal, replacing any earlier array and writing the
                ' header row.
                If TransactionRecordCount = 0 Then
                    ReDim TransactionRecords(20)
                    TransactionRecords(0) = "Year" & vbTab & "Amount" & vbTab & "Event"
                End If

                TransactionRecordCount = TransactionRecordCount + 1

                If TransactionRecordCount > UBound(TransactionRecords) Then
                    ReDim Preserve TransactionRecords(TransactionRecordCount + 20)
                End If

                ' An Amount of exactly -1 is logged as asterisks instead of a number.
                If Amount = -1 Then
                    TransactionRecords(TransactionRecordCount) = (Format(CurrentYear, "") & vbTab & "******" & vbTab & TheEvent)
                Else
                    ' The pattern adds thousands separators and no decimals, so 1234567.89 is
                    ' shown as "1,234,568".
                    TransactionRecords(TransactionRecordCount) = Format(CurrentYear, "") & vbTab & Format(Amount, "###,###,###,##0") & vbTab & TheEvent
                End If

            Case "person"

            Case "params"

            Case "planresults"

            Case "montecarloresults"

            Case "decisionrulesresults"

        End Select

    End Sub
    
    ''' <summary>
    ''' For any type outside the five listed, Get ends without Return and yields the Decimal
    ''' default, 0.
    ''' </summary>
    Public ReadOnly Property YearsTotalAdditions As Decimal
        Get
            Select Case ObjectType
                Case "summary"

                Case "annuity", "account", "insurance", "ira", "pension"
                    Return YearsIncome + YearsReceipts

                Case "person"

                Case "params"

                Case "planresults"

                Case "montecarloresults"

                Case "decisionrulesresults"

            End Select

        End Get
    End Property
    
    ''' <summary>
    ''' Adds tax payments, transfers and net payout. For example, 100 + 250 + 1000 gives 1350. Other
    ''' types get 0.
    ''' </summary>
    Public ReadOnly Property YearsTotalWithdrawals As Decimal
        Get
            Select Case ObjectType
                Case "summary"

                Case "annuity", "account", "insurance", "ira", "pension"
                    Return YearsTaxPayments + YearsTransfers + YearsNetPayout

                Case "person"

                Case "params"

                Case "planresults"

                Case "montecarloresults"

                Case "decisionrulesresults"

            End Select

        End Get
    End Property
    
End Class
