Partial Friend Class PlanItem
    Implements IComparable

    'for objects

    ''' <summary>
    ''' Dispatches first on ObjectType and then on SelectionIndex from the tree view. Indices 1 to 7
    ''' mean instructions summary, calculations summary, year end results, transaction journal,
    ''' instructions, calculation results and beneficiaries. An ObjectType or index with no matching
    ''' case does nothing and raises no error, so a misspelled type string only shows up as a
    ''' missing printout.
    ''' </summary>
    Public Sub PrintSelection(ByVal SelectionIndex As Integer)
        'prints an entry selected in the treeview
        'arrive here from Printselection in TreeViews.vb
        'use object type to distribute the need
        Select Case ObjectType
            Case "summary"
                Select Case SelectionIndex
                    Case 5
                        Dim ItemTitle As String = "Plan Summary"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        ' The plan summary responds only to index 5. Every other index is ignored.
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case Else
                End Select
            Case "annuity"  'formatted for annuity object.  Can use this code for inheritence example
                Select Case SelectionIndex
                    Case 1 'instructions summary
                        ' Indices 1 and 2 print nothing for a component. They only show a message
                        ' naming the index and the item title.
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Case 2  'calculations summary
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    ' Prints whatever YearEndRecords holds at the time. Nothing here checks
                    ' whether a run has filled it.
                    Case 3  'year end results summary
                        Dim PageTitle() As String
                        ReDim PageTitle(1)
                        ' Row 0 heads every printed page with the open plan file's name, without
                        ' its extension.
                        PageTitle(0) = CurrentFileNameSansExtension
                        PageTitle(1) = Title & " - Year End Results"
                        ' Nine tab stops for the year end layout. The same array is repeated in
                        ' every component branch, so a change to the columns of YearEndRecords
                        ' means editing each copy.
                        Dim tabstops() As Single = {0, 50, 100, 75, 75, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PageTitle, YearEndRecords, tabstops)
                    Case 4 'transaction journal
                        Dim PageTitle() As String
                        ReDim PageTitle(1)
                        PageTitle(0) = CurrentFileNameSansExtension
                        PageTitle(1) = Title & " - Transaction Journal"
                        ' Four tab stops for the journal layout. This array is repeated for every
                        ' component and for the plan results estate journal, so all copies must
                        ' change together.
                        Dim tabstops() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PageTitle, TransactionRecords, tabstops)
                    Case 5 'instructions 
                        Dim ItemTitle As String = "Annuity Component"
                        Dim ItemArrayList As New ArrayList
                        ' Indices 5 and 6 run identical code, so the instructions and calculation
                        ' results printouts are the same for a component.
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Annuity Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 7  'beneficiaries
                        Dim ItemTitle As String = "Annuity Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                        ' Index 7 first prints the component's own instruction listing. It then
                        ' passes the whole item to BuildArraysFromInstructions for the
                        ' beneficiaries output, so the two printouts come out in that order.
                        PrintManager.BuildArraysFromInstructions(Me)
                    Case Else
                        'all cases handled
                End Select
            Case "account"  'formatted for account object.  Can use this code for inheritence example
                ' For accounts the page title is built before the index switch. Row 0 always holds
                ' the plan file name, and row 1 is set only by the report cases below.
                Dim PageTitle() As String
                ReDim PageTitle(1)
                PageTitle(0) = CurrentFileNameSansExtension
                Select Case SelectionIndex
                    Case 1 'instructions summary
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Case 2  'calculations summary
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Case 3  'year end results summary
                        PageTitle(1) = Title & " - Year End Results"
                        Dim tabstops() As Single = {0, 50, 100, 75, 75, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PageTitle, YearEndRecords, tabstops)
                    Case 4 'transaction journal
                        PageTitle(1) = Title & " - Transaction Journal"
                        Dim tabstops() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PageTitle, TransactionRecords, tabstops)
                    Case 5 'instructions 
                        Dim ItemTitle As String = "Account Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Account Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 7  'beneficiaries
                        Dim ItemTitle As String = "Account Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                        PrintManager.BuildArraysFromInstructions(Me)
                    Case Else
                        'all cases handled
                End Select
            Case "insurance"  'formatted for insurance object.  Can use this code for inheritence example
                Select Case SelectionIndex
                    Case 1 'instructions summary
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Case 2  'calculations summary
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
                    Case 3  'year end results summary
                        Dim PageTitle() As String
                        ReDim PageTitle(1)
                        PageTitle(0) = CurrentFileNameSansExtension
                        PageTitle(1) = Title & " - Year End Results"
                        Dim tabstops() As Single = {0, 50, 100, 75, 75, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PageTitle, YearEndRecords, tabstops)
                    Case 4 'transaction journal
                        Dim PageTitle() As String
                        ReDim PageTitle(1)
                        PageTitle(0) = CurrentFileNameSansExtension
                        PageTitle(1) = Title & " - Transaction Journal"
                        Dim tabstops() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PageTitle, TransactionRecords, tabstops)
                    Case 5 'instructions 
                        Dim ItemTitle As String = "Insurance Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Insurance Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 7  'beneficiaries
                        Dim ItemTitle As String = "Insurance Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                        PrintManager.BuildArraysFromInstructions(Me)
                    Case Else
                        'all cases handled
                End Select
            Case "ira"  'formatted for ira object.  Can use this code for inheritence example
                Select Case SelectionIndex
                    Case 1 'instructions summary
                        ' Shows the same message as the annuity, account and insurance branches,
                        ' but with the exclamation icon.
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    Case 2  'calculations summary
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    Case 3  'year end results summary
                        Dim PageTitle() As String
                        ReDim PageTitle(1)
                        PageTitle(0) = CurrentFileNameSansExtension
                        PageTitle(1) = Title & " - Year End Results"
                        Dim tabstops() As Single = {0, 50, 100, 75, 75, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PageTitle, YearEndRecords, tabstops)
                    Case 4 'transaction journal
                        Dim PageTitle() As String
                        ReDim PageTitle(1)
                        PageTitle(0) = CurrentFileNameSansExtension
                        PageTitle(1) = Title & " - Transaction Journal"
                        Dim tabstops() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PageTitle, TransactionRecords, tabstops)
                    Case 5 'instructions 
                        Dim ItemTitle As String = "IRA or Other Plan Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "IRA or Other Plan Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 7  'beneficiaries
                        Dim ItemTitle As String = "IRA or Other Plan Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                        PrintManager.BuildArraysFromInstructions(Me)
                    Case Else
                        'all cases handled
                End Select
            Case "pension"  'formatted for pension object.  Can use this code for inheritence example
                Select Case SelectionIndex
                    Case 1 'instructions summary
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    Case 2  'calculations summary
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    Case 3  'year end results summary
                        Dim PageTitle() As String
                        ReDim PageTitle(1)
                        PageTitle(0) = CurrentFileNameSansExtension
                        PageTitle(1) = Title & " - Year End Results"
                        Dim tabstops() As Single = {0, 50, 100, 75, 75, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PageTitle, YearEndRecords, tabstops)
                    Case 4 'transaction journal
                        Dim PageTitle() As String
                        ReDim PageTitle(1)
                        PageTitle(0) = CurrentFileNameSansExtension
                        PageTitle(1) = Title & " - Transaction Journal"
                        Dim tabstops() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PageTitle, TransactionRecords, tabstops)
                    Case 5 'instructions 
                        Dim ItemTitle As String = "Pension Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Pension Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 7  'beneficiaries
                        Dim ItemTitle As String = "Pension Component"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                        PrintManager.BuildArraysFromInstructions(Me)
                    Case Else
                        'all cases handled
                End Select
            ' A person prints only at indices 5 and 6. Indices 1 to 4 and 7 do nothing.
            Case "person"  'formatted for person object.  Can use this code for inheritence example
                Select Case SelectionIndex
                    Case 1 'instructions summary
                    Case 2  'calculations summary
                    Case 3  'year end results summary
                    Case 4 'transaction journal
                    Case 5 'instructions (use beneficiary form instead, but allowing beneficiary entries for other objects enables inheritance or central processing in the future)
                        Dim ItemTitle As String = "Person"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Person"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 7  'beneficiaries : person cannot have orphaned beneficiaries
                    Case Else
                        'all cases handled
                End Select
            ' Parameters print the same instruction listing at indices 5, 6 and 7. Index 7 also
            ' passes the item to BuildArraysFromInstructions.
            Case "params"  'formatted for parameters object.  Can use this code for inheritence example
                Select Case SelectionIndex
                    Case 1 'instructions summary
                    Case 2  'calculations summary
                    Case 3  'year end results summary
                    Case 4 'transaction journal
                    Case 5 'instructions
                        Dim ItemTitle As String = "Parameters"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Parameters"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                    Case 7  'beneficiaries
                        Dim ItemTitle As String = "Parameters"
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                        PrintManager.BuildArraysFromInstructions(Me)
                    Case Else
                        'all cases handled
                End Select
            ' Plan results print CalculationResults at index 3 instead of YearEndRecords. At index
            ' 4 they print TransactionRecords under an estate planning heading.
            Case "planresults"  'formatted for results object.  Can use this code for inheritence example
                'instructions summary redundant with params, year end results broken out to the three charts, transaction / estate planning journal
                Dim PageTitle() As String
                ReDim PageTitle(1)
                PageTitle(0) = CurrentFileNameSansExtension
                Select Case SelectionIndex
                    Case 1 'instructions summary, 
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    Case 2  'calculations summary
                        MyMsgBox("PrintSelection: index=" & SelectionIndex & " from " & Title, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    Case 3  'year end results summary
                        ' NameChartOne and NameChartTwo return the same text for plan results, so
                        ' the chart and printout headings match.
                        PageTitle(1) = Title & " - Combined Yearly Results"
                        ' Uses seven tab stops against the nine used for component year end
                        ' records, because this is a different array with its own column layout.
                        Dim tabstops() As Single = {0, 50, 100, 100, 100, 100, 100}
                        PrintManager.PrintThisArray(PageTitle, CalculationResults, tabstops)
                    Case 4 'estate planning journal
                        PageTitle(1) = Title & " - Estate Planning Results"
                        Dim tabstops() As Single = {0, 50, 80, 570}
                        PrintManager.PrintThisArray(PageTitle, TransactionRecords, tabstops)
                    Case 5 'instructions 
                    Case 6  ' calculation results
                    Case 7  'beneficiaries
                    Case Else
                        'all cases handled
                End Select
            ' Monte Carlo results respond only to index 3, and they print JournalArray rather than
            ' YearEndRecords.
            Case "montecarloresults"  'formatted for results object.  Can use this code for inheritence example
                Dim PageTitle() As String
                ReDim PageTitle(1)
                PageTitle(0) = CurrentFileNameSansExtension
                Select Case SelectionIndex
                    Case 1 'instructions summary
                    Case 2  'calculations summary
                    Case 3  'year end results summary
                        PageTitle(1) = Title & " - Probability Results"
                        Dim tabstops() As Single = {0, 100, 200, 80, 200, 200}
                        PrintManager.PrintThisArray(PageTitle, JournalArray, tabstops)
                    Case 4 'estate planning journal
                    Case 5 'instructions 
                    Case 6  ' calculation results
                    Case 7  'beneficiaries
                    Case Else
                        'all cases handled
                End Select
            Case "decisionrulesresults"  'formatted for results object.  Can use this code for inheritence example
                'year end results broken out to three portfolios, transaction journal to show how rules are working  
                Dim PageTitle() As String
                ReDim PageTitle(1)
                PageTitle(0) = CurrentFileNameSansExtension
                Select Case SelectionIndex
                    Case 1 'instructions summary
                    Case 2  'calculations summary
                    Case 3  'year end results
                        ' This heading is the same as the Monte Carlo one at index 3. Both
                        ' branches print JournalArray with the same six tab stops, so the two
                        ' printouts differ only by Title.
                        PageTitle(1) = Title & " - Probability Results"
                        Dim tabstops() As Single = {0, 100, 200, 80, 200, 200}
                        PrintManager.PrintThisArray(PageTitle, JournalArray, tabstops)
                    Case 4 'withdrawal accounting
                        PageTitle(1) = Title & " - Withdrawal Accounting"
                        ' Uses three tab stops for the withdrawal accounting layout of
                        ' TransactionRecords. This differs from the four-stop journal layout that
                        ' other types use for the same array.
                        Dim tabstops() As Single = {0, 620, 80}
                        PrintManager.PrintThisArray(PageTitle, TransactionRecords, tabstops)
                    Case 5 'instructions 
                    Case 6  ' calculation results
                    Case 7  'beneficiaries
                    Case Else
                        'all cases handled
                End Select
            ' Child instruction types respond only to indices 5 and 6, and both print the same
            ' listing. They pass 90 as the last argument where components pass 60.
            Case "beneficiary"  'formatted for beneficiary object.  Can use this code for inheritence example
                'only applicable to pension distribution instructions
                Select Case SelectionIndex
                    Case 5 'instructions 
                        ' The heading takes its title from two levels up the Parent chain,
                        ' skipping the immediate parent. Parent and Parent.Parent must both be
                        ' set, or this line throws NullReferenceException. The same rule holds for
                        ' the transfer, deposit, cost, withdrawal and parameter change branches
                        ' below.
                        Dim ItemTitle As String = "Beneficiary Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Beneficiary Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 7  'beneficiaries
                        'no beneficiaries for beneficiaries
                    Case Else
                        'all cases handled
                End Select
            Case "transfer"  'formatted for transfer object.  Can use this code for inheritence example
                'only applicable to estate planning instructions
                Select Case SelectionIndex
                    Case 5 'instructions 
                        Dim ItemTitle As String = "Transfer Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Transfer Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 7  'beneficiaries
                        'no beneficiaries for transfers
                    Case Else
                        'all cases handled
                End Select
            Case "deposit"  'formatted for deposit object.  Can use this code for inheritence example
                'only applicable to estate planning instructions
                Select Case SelectionIndex
                    Case 5 'instructions 
                        Dim ItemTitle As String = "Deposit Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Deposit Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 7  'beneficiaries
                        'no beneficiaries for deposits
                    Case Else
                        'all cases handled
                End Select
            Case "cost"  'formatted for cost object.  Can use this code for inheritence example
                'only applicable to estate planning instructions
                Select Case SelectionIndex
                    Case 5 'instructions 
                        Dim ItemTitle As String = "Cost Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Cost Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 7  'beneficiaries
                        'no beneficiaries for costs
                    Case Else
                        'all cases handled
                End Select
            Case "withdrawal"  'formatted for withdrawal object.  Can use this code for inheritence example
                'only applicable to estate planning instructions
                Select Case SelectionIndex
                    Case 5 'instructions 
                        Dim ItemTitle As String = "Withdrawal Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Withdrawal Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 7  'beneficiaries
                        'no beneficiaries for withdrawals
                    Case Else
                        'all cases handled
                End Select
            Case "parameterchange"  'formatted for parameter change object.  Can use this code for inheritence example
                'only applicable to estate planning instructions
                Select Case SelectionIndex
                    Case 5 'instructions 
                        Dim ItemTitle As String = "Parameter Change Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 6  ' calculation results
                        Dim ItemTitle As String = "Parameter Change Instruction" & " - " & Parent.Parent.Title
                        Dim ItemArrayList As New ArrayList
                        PopulatePrintArrayList(ItemArrayList)
                        PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                    Case 7  'beneficiaries
                        'no beneficiaries for parameter changes
                    Case Else
                        'all cases handled
                End Select
            ' A collection node is dispatched on CollectionType and prints its whole list only at
            ' index 5, except for the params pass-through. Component collections pass 60 and child
            ' instruction collections pass 90.
            Case "collection"  'CollectionType report will print a report with the entire collection, no action when selecting a collection object in the tree.  Actions occur at each object.
                Select Case CollectionType
                    Case "account"  'formatted for account object.  Can use this code for inheritence example
                        Select Case SelectionIndex
                            Case 1 'instructions summary
                            Case 2  'calculations summary
                            Case 3  'year end results summary
                            Case 4 'transaction journal
                            Case 5 'instructions 
                                Dim ItemTitle As String = "Plan Accounts"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                            Case 6  ' calculation results
                            Case 7  'beneficiaries
                            Case Else
                                'all cases handled
                        End Select
                    Case "annuity"  'formatted for annuity object.  Can use this code for inheritence example
                        Select Case SelectionIndex
                            Case 1 'instructions summary
                            Case 2  'calculations summary
                            Case 3  'year end results summary
                            Case 4 'transaction journal
                            Case 5 'instructions 
                                Dim ItemTitle As String = "Plan Annuities"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                            Case 6  ' calculation results
                            Case 7  'beneficiaries
                            Case Else
                                'all cases handled
                        End Select
                    Case "insurance"  'formatted for insurance object.  Can use this code for inheritence example
                        Select Case SelectionIndex
                            Case 1 'instructions summary
                            Case 2  'calculations summary
                            Case 3  'year end results summary
                            Case 4 'transaction journal
                            Case 5 'instructions 
                                Dim ItemTitle As String = "Plan Insurances"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                            Case 6  ' calculation results
                            Case 7  'beneficiaries
                            Case Else
                                'all cases handled
                        End Select
                    Case "ira"  'formatted for ira object.  Can use this code for inheritence example
                        Select Case SelectionIndex
                            Case 1 'instructions summary
                            Case 2  'calculations summary
                            Case 3  'year end results summary
                            Case 4 'transaction journal
                            Case 5 'instructions 
                                Dim ItemTitle As String = "Plan IRAs or Other Plans"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                            Case 6  ' calculation results
                            Case 7  'beneficiaries
                            Case Else
                                'all cases handled
                        End Select
                    Case "pension"  'formatted for pension object.  Can use this code for inheritence example
                        Select Case SelectionIndex
                            Case 1 'instructions summary
                            Case 2  'calculations summary
                            Case 3  'year end results summary
                            Case 4 'transaction journal
                            Case 5 'instructions 
                                Dim ItemTitle As String = "Plan Pensions or Other Income"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                            Case 6  ' calculation results
                            Case 7  'beneficiaries
                            Case Else
                                'all cases handled
                        End Select
                    Case "person"  'formatted for person object.  Can use this code for inheritence example
                        Select Case SelectionIndex
                            Case 1 'instructions summary
                            Case 2  'calculations summary
                            Case 3  'year end results summary
                            Case 4 'transaction journal
                            Case 5 'instructions (use beneficiary form instead, but allowing beneficiary entries for other objects enables inheritance or central processing in the future)
                                Dim ItemTitle As String = "Plan Persons"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 60)
                            Case 6  ' calculation results
                            Case 7  'beneficiaries : person cannot have orphaned beneficiaries
                            Case Else
                                'all cases handled
                        End Select
                    Case "params"  'formatted for parameters object.  Can use this code for inheritence example
                        ' Passes the request straight to the first member of the params
                        ' collection, so that item prints as if it had been selected itself.
                        ' Collection indexing starts at 1. An empty collection makes Item(1)
                        ' throw, and members after the first are never printed from here.
                        CType(myCollection.Item(1), PlanItem).PrintSelection(SelectionIndex) 'can do direct pass thru if params are the only collection in myCollection (reference for a general process)
                    Case "beneficiary"  'formatted for beneficiary object.  Only applicable to pension beneficiaries
                        Select Case SelectionIndex
                            Case 5 'instructions 
                                Dim ItemTitle As String = "Component Beneficiaries"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                            Case 6  ' calculation results
                                'no dedicated beneficiary calculation results
                            Case 7  'beneficiaries
                                'no beneficiaries for beneficiaries
                            Case Else
                                'all cases handled
                        End Select
                    Case "transfer"  'formatted for transfer object.  Only applicable to estate planning instructions
                        Select Case SelectionIndex
                            Case 5 'instructions 
                                Dim ItemTitle As String = "Component Transfers"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                            Case 6  ' calculation results
                                'no dedicated transfer calculation results
                            Case 7  'beneficiaries
                                'no beneficiaries for transfers
                            Case Else
                                'all cases handled
                        End Select
                    Case "deposit"  'formatted for deposit object. Only applicable to estate planning instructions
                        Select Case SelectionIndex
                            Case 5 'instructions 
                                Dim ItemTitle As String = "Component Deposits"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                            Case 6  ' calculation results
                                'no dedicated deposit calculation results
                            Case 7  'beneficiaries
                                'no beneficiaries for deposits
                            Case Else
                                'all cases handled
                        End Select
                    Case "cost"  'formatted for cost object.  Only applicable to estate planning instructions
                        Select Case SelectionIndex
                            Case 5 'instructions 
                                Dim ItemTitle As String = "Component Costs"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                            Case 6  ' calculation results
                                'no dedicated cost calculation results
                            Case 7  'beneficiaries
                                'no beneficiaries for costs
                            Case Else
                                'all cases handled
                        End Select
                    Case "withdrawal"  'formatted for withdrawal object. Only applicable to estate planning instructions
                        Select Case SelectionIndex
                            Case 5 'instructions 
                                Dim ItemTitle As String = "Component Withdrawals"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                            Case 6  ' calculation results
                                'no dedicated withdrawal calculation results
                            Case 7  'beneficiaries
                                'no beneficiaries for withdrawals
                            Case Else
                                'all cases handled
                        End Select
                    Case "parameterchange"  'formatted for parameter change object.  Only applicable to estate planning instructions
                        Select Case SelectionIndex
                            Case 5 'instructions 
                                Dim ItemTitle As String = "Component Parameter Changes"
                                Dim ItemArrayList As New ArrayList
                                PopulatePrintArrayList(ItemArrayList)
                                PrintManager.BuildArrayFromArrayList(ItemArrayList, ItemTitle, 90)
                            Case 6  ' calculation results
                                'no dedicated parameter change calculation results
                            Case 7  'beneficiaries
                                'no beneficiaries for parameter changes
                            Case Else
                                'all cases handled
                        End Select
                    ' An unrecognised CollectionType is ignored without error.
                    Case Else
                        'all collections handled
                End Select
            Case Else
                'all objects handled
        End Select
    End Sub

    ''' <summary>
    ''' Returns the first chart title for each result type. Plan results share this title with chart
    ''' two. Any other object type falls back to its year end title.
    ''' </summary>
    Public Function NameChartOne() As String
        Select Case ObjectType
            Case "planresults"
                Return Title & " - Combined Yearly Results"
            Case "montecarloresults"
                Return "Monte Carlo Histogram"
            Case "decisionrulesresults"
                Return "Withdrawal Decision Rules Histogram"
            Case Else  'nothing needed for params and beneficiaries
                Return Title & " - Year End Results"
        End Select
    End Function

    ''' <summary>
    ''' Differs from chart one only for decision rules results, which get the expense funding chart
    ''' title.
    ''' </summary>
    Public Function NameChartTwo() As String
        Select Case ObjectType
            Case "planresults"
                Return Title & " - Combined Yearly Results"
            Case "montecarloresults"
                Return "Monte Carlo Histogram"
            Case "decisionrulesresults"
                Return "Yearly Expense Funding Chart"
            Case Else  'nothing needed for params and beneficiaries
                Return Title & " - Year End Results"
        End Select
    End Function
    Public Function NameChartThree() As String
        Select Case ObjectType
            Case "planresults"
                ' Matches the heading that PrintSelection prints at index 4 for plan results.
                Return Title & " - Estate Planning Results"
            Case "montecarloresults"
                ' The order of these checks matters. When RunningMarketSim and
                ' RunningDecisionRules are both true, the market simulation title wins. With
                ' neither flag set, the generic Monte Carlo title comes back.
                If RunningMarketSim Then Return "Market Simulation Histogram"
                If RunningDecisionRules Then Return "Withdrawal Rules Histogram"
                Return "Monte Carlo Histogram"
            Case "decisionrulesresults"
                Return "Yearly Portfolio Values Chart"
            Case Else  'nothing needed for params and beneficiaries
                ' Only the three result types get a third chart title. Every other object type
                ' gets an empty string here, unlike charts one and two, which fall back to the
                ' year end title.
                Return ""
        End Select
    End Function

End Class
