' Exports one plan item to spreadsheet output through ExportManager.ExcelManager, choosing sheet
' names and a data title from the item's ObjectType. A first pass builds the data title, and a
' second pass picks the exporter from the selection index. Collections are exported entirely in
' the first pass and skip the second. Items whose ObjectType matches no case export nothing.
Option Strict Off
Option Explicit On


Partial Friend Class PlanItem
	Implements IComparable
  ''' <summary>
  ''' Runs in two passes. The first Select fills tData, and collections also set tSheet there; the
  ''' second Select sets tSheet and calls the exporter.
  ''' </summary>
  Sub ExportSelection(tSelectionIndex As Integer)
    Dim tSheet As String = ""
    Dim tData As String = ""
    ' Instruction types read Parent.Parent.Title, so those items need a parent that itself has a
    ' parent.
    Select Case ObjectType
      Case "summary"
        tData = "Plan Summary"
      Case "annuity"
        tData = Title & " - " & "Annuity Component"
      Case "account"
        tData = Title & " - " & "Account Component"
      Case "insurance"
        tData = Title & " - " & "Insurance Component"
      Case "ira"
        tData = Title & " - " & "IRA/401(k) Component"
      Case "pension"
        tData = Title & " - " & "Pension Component"
      Case "person"
        tData = Title & " - " & "Person Component"
      'Plan Parameters Components
      Case "params"
        tData = "Plan Parameters"
      Case "beneficiary"
        tData = "Beneficary Instruction - " & Parent.Parent.Title
      Case "transfer"
        tData = "Transfer Instruction - " & Parent.Parent.Title
      Case "deposit"
        tData = "Deposit Instruction - " & Parent.Parent.Title
      Case "cost"
        tData = "Cost Instruction - " & Parent.Parent.Title
      Case "withdrawal"
        tData = "Withdrawal Instruction - " & Parent.Parent.Title
      Case "parameterchange"
        tData = "Parameter Change Instruction - " & Parent.Parent.Title
      ' A collection exports here for any selection index, and Exit Sub then keeps the second pass
      ' from running.
      Case "collection"
        tSheet = Title
        Select Case CollectionType
          Case "person", "annuity", "account", "insurance", "ira", "pension"
            tData = Title
          ' An instruction collection is prefixed with its parent's title. For example, parent
          ' "Plan A" with title "Deposits" gives the sheet "Plan A - Deposits", and tData becomes
          ' the formatted form of that text.
          Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
            tSheet = Parent.Title & " - " & Title
            tData = ExportManager.FormatSheetTitle(Parent.Title & " - " & Title)
          Case Else
            tData = Title
        End Select
        ExportManager.ExcelManager.ExportObjectData(tSelectionIndex, Me, ExportManager.FormatSheetTitle(tSheet), tData)
        Exit Sub
    End Select

    ' Selection index 1, 2 or 4 goes to ExportSelectedResultsDisplay, and 8, 16 or 32 goes to
    ' ExportObjectData. Other values export nothing for that type.
    Select Case ObjectType
      Case "summary"
        tSheet = Title
        Select Case tSelectionIndex
          Case 8, 16, 32
            ExportManager.ExcelManager.ExportObjectData(tSelectionIndex, Me, ExportManager.FormatSheetTitle(tSheet), tData)
        End Select
      Case "annuity", "account", "insurance", "ira", "pension"
        tSheet = Title
        Select Case tSelectionIndex
          Case 1, 2, 4
            ' Two sheet names come from Title; for example, Title "Roth" gives "Roth Results" and
            ' "Roth Journal".
            ExportManager.ExcelManager.ExportSelectedResultsDisplay(tSelectionIndex, Me, tSheet & " Results", tSheet & " Journal", ExportManager.FormatSheetTitle(tSheet, "Results"), ExportManager.FormatSheetTitle(tSheet, "Journal"))
          Case 8, 16, 32
            ExportManager.ExcelManager.ExportObjectData(tSelectionIndex, Me, ExportManager.FormatSheetTitle(tSheet, "Data"), tData)
        End Select
      Case "person", "params"
        tSheet = Title
        Select Case tSelectionIndex
          Case 8, 16, 32
            ExportManager.ExcelManager.ExportObjectData(tSelectionIndex, Me, ExportManager.FormatSheetTitle(tSheet), tData)
        End Select
      ' The first pass has no case for "planresults" or the other results types, so tData stays
      ' empty for them.
      Case "planresults"
        Dim tDisplayName As String = "Combined Results"
        Dim tEstateDisplayName As String = "Estate Results"
        Select Case tSelectionIndex
          Case 1, 2, 4
            ExportManager.ExcelManager.ExportSelectedResultsDisplay(tSelectionIndex, Me, tDisplayName, tEstateDisplayName, ExportManager.FormatSheetTitle(tDisplayName), ExportManager.FormatSheetTitle(tEstateDisplayName))
        End Select
      Case "montecarloresults"
        ' RunningMarketSim is tested first, so when both flags are set the sheet is named "Market
        ' Simulation Results".
        If RunningMarketSim Then
          tSheet = "Market Simulation Results"
        ElseIf RunningDecisionRules Then
          tSheet = "Withdrawal Rules Results"
        Else
          tSheet = "Monte Carlo Results"
        End If
        Select Case tSelectionIndex
          Case 1, 2, 4
            ExportManager.ExcelManager.ExportSelectedResultsDisplay(tSelectionIndex, Me, tSheet, tSheet, ExportManager.FormatSheetTitle(tSheet), ExportManager.FormatSheetTitle(tSheet))
        End Select
      Case "decisionrulesresults"
        tSheet = "Withdrawal Rules Results"
        Select Case tSelectionIndex
          Case 1, 2, 4
            ExportManager.ExcelManager.ExportSelectedResultsDisplay(tSelectionIndex, Me, tSheet, tSheet, ExportManager.FormatSheetTitle(tSheet), ExportManager.FormatSheetTitle(tSheet))
        End Select
      'Plan Parameters Child Items
      Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
        Select Case tSelectionIndex
          Case 8, 16, 32
            tSheet = Parent.Parent.Title
            ExportManager.ExcelManager.ExportObjectData(tSelectionIndex, Me, ExportManager.FormatSheetTitle(tSheet), tData)
        End Select
    End Select
  End Sub

End Class
