' Builds a JavaScript chart data file for the plan open in the MDI parent window and appends one
' record for the same plan to a shared example chart file. CreateChartDataFile gets one entry from
' CreateJsonStringForOverAllResults for the plan results and a list of entries from
' CreateJsonString for each of five collections. Both functions take ChartNames ByRef and append
' each quoted title to it, so the chartnames list follows the same order as the entries. Each
' entry's chartdata and journaldata rows come from CreateYearendResultsTableData and
' CreateJournalTableData, which turn tab-separated records into quoted arrays. All text is built
' with single quotes and switched to double quotes just before it is written.
Option Explicit On
Option Strict On

Imports System.IO
Imports System.Windows.Forms
Imports System.Reflection

Imports VB = Microsoft.VisualBasic

Module ModuleChartData
    Public Sub CreateChartDataFile(ByVal myMIDIparent As FormMDI) '6/15/2015
        Try
            ' The window title must hold a bracketed file name. For example, "x [my plan.abc]"
            ' gives {"my plan", "abc"}, and only the part before the first dot is used. A title
            ' without "[" makes index 1 fail, and the general handler below reports that failure.
            Dim filename() As String = myMIDIparent.Text.Split("["c)(1).Split("]"c)(0).Split("."c)

            'Assign the filename key for the Javascript chart data file
            Dim FileKey As String = filename(0) + " charts.js"
            'Create an AppData chart data file that is deleted when the plan is saved
            'filename_parm_changes_results_accounts_json.js

            Dim TempChartData As String = ""
            Dim ChartData As String = ""
            Dim ChartNames As String = ""
            Dim ChartFileData As String = ""
            Dim PlanResultsJSON As String = ""
            Dim AccountsJSON As String = ""
            Dim IRAsJSON As String = ""
            Dim PensionsJSON As String = ""
            Dim InsurancesJSON As String = ""
            Dim AnnuitiesJSON As String = "" '7/7/2016
            'Here's the .js representation of the JSON data structure
            'var exampleoriginalchartdata = {'filename': "43. example of asset allocation - Original", 'content':{
            '  "Category 2008 Dollars": {
            '    objecttype: "accounts",
            '    chartdata: [
            '['Year', 'Stock Accounts', 'Inflation 2.5%', 'Fixed Investment Account', 'Accrued Interest'],
            '['2014', '142,354', '124,316', '482,561', '504,583'],
            PlanResultsJSON = CreateJsonStringForOverAllResults(PlanResults, ChartNames)
            ' The order of these calls fixes both the order of the entries and the order of the
            ' names in ChartNames.
            AccountsJSON = CreateJsonString(Accounts, ChartNames)
            IRAsJSON = CreateJsonString(IRAs, ChartNames)
            PensionsJSON = CreateJsonString(Pensions, ChartNames)
            InsurancesJSON = CreateJsonString(Insurances, ChartNames)
            AnnuitiesJSON = CreateJsonString(Annuities, ChartNames)

            ' A section gets a trailing comma only if some later section is non-empty, so the last
            ' non-empty section never ends with a comma. For example, if only the results and IRAs
            ' are non-empty, the results get a comma and the IRAs do not.
            If PlanResultsJSON.Length > 0 And (AccountsJSON.Length > 0 Or IRAsJSON.Length > 0 Or PensionsJSON.Length > 0 Or InsurancesJSON.Length > 0 Or AnnuitiesJSON.Length > 0) Then PlanResultsJSON += "," + vbCrLf
            If AccountsJSON.Length > 0 And (IRAsJSON.Length > 0 Or PensionsJSON.Length > 0 Or InsurancesJSON.Length > 0 Or AnnuitiesJSON.Length > 0) Then AccountsJSON += "," + vbCrLf
            If IRAsJSON.Length > 0 And (PensionsJSON.Length > 0 Or InsurancesJSON.Length > 0 Or AnnuitiesJSON.Length > 0) Then IRAsJSON += "," + vbCrLf
            If PensionsJSON.Length > 0 And (InsurancesJSON.Length > 0 Or AnnuitiesJSON.Length > 0) Then PensionsJSON += "," + vbCrLf
            If InsurancesJSON.Length > 0 And AnnuitiesJSON.Length > 0 Then InsurancesJSON += "," + vbCrLf

            ChartData += PlanResultsJSON + AccountsJSON + IRAsJSON + PensionsJSON + InsurancesJSON + AnnuitiesJSON + vbCrLf

            ' The snapshot is taken before the closing "};" and "});" are added, so the example
            ' record below can close its own braces instead.
            TempChartData = "{" + ChartData
            ChartData += "};" + vbCrLf
            ChartData += "});"

            'Build the beginning of the file that goes to the forecastercharts file that Java Scipt asks for
            ChartFileData += "define(function(require) {" + vbCrLf + "'use strict';" + vbCrLf
            ' Single quotes in the key are escaped here so that they survive the quote swap
            ' further down.
            ChartFileData += "return {" + vbCrLf + "filename:'" + FileKey.Replace("'", "\'") + "'," + vbCrLf
            ChartFileData += "example: true," + vbCrLf
            ChartFileData += "chartnames: [" + ChartNames + "]," + vbCrLf
            ChartFileData += "chartparms: {parm1: '123', parm2: '123'}," + vbCrLf
            ChartFileData += "journalparms: {parm1: '123', parm2: '123'}," + vbCrLf

            ChartFileData += ChartData
            ' The quote swap goes like this: existing double quotes become "*", escaped \' becomes
            ' \*, every remaining ' becomes a double quote, and \* turns back into '. For example,
            ' 'O\'Neil' ends up as "O'Neil". Any double quote already in the data ends up as an
            ' asterisk.
            ChartFileData = ChartFileData.Replace(ControlChars.Quote, "*")
            ChartFileData = ChartFileData.Replace("\'", "\*")
            ChartFileData = ChartFileData.Replace("'", ControlChars.Quote)
            ChartFileData = ChartFileData.Replace("\*", "'")
            ' The file goes to the application startup folder under the plan's key and replaces
            ' any earlier file with that name.
            File.WriteAllText(Path.Combine(Application.StartupPath, FileKey), ChartFileData)

            'Create the memory image of the one-record forecastercharts file that is delivered when the user asks for the next file
            'var examplechartdata = {
            'The forecaster file is delivered one object at a time
            TempChartData = "'" + filename(0).Replace("'", "\'") + "': {'name': '" + filename(0).Replace("'", "\'") + "', 'content':" + TempChartData
            ' The trailing comma lets the next record be appended after this one.
            TempChartData += "}}," + vbCrLf
            TempChartData = TempChartData.Replace(ControlChars.Quote, "*")
            TempChartData = TempChartData.Replace("\'", "\*")
            TempChartData = TempChartData.Replace("'", ControlChars.Quote)
            TempChartData = TempChartData.Replace("\*", "'")
            ' ExampleFileData keeps growing across calls, and the whole accumulated text is
            ' rewritten to the file each time.
            ExampleFileData += TempChartData
            File.WriteAllText(Path.Combine(Application.StartupPath, "222examplechartdata.js"), ExampleFileData)
        Catch ex As ForecasterException
            Dim msg As String = ex.Message
            ' The inner exception's message is shown above the outer one.
            If Not ex.InnerException Is Nothing Then msg = ex.InnerException.Message + vbCrLf + msg
            MyMsgBox(msg, MsgBoxStyle.Exclamation Or MsgBoxStyle.OkOnly,
                    "Forecaster", MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ' Other failures are published and shown with the routine's label so they can be
            ' traced.
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf + "1. CreateChartDataFile",
                          MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf + "1. CreateChartDataFile",
                          MsgBoxStyle.Critical Or MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Builds the single entry for the overall plan results object. Its chart rows come from
    ''' CalculationResults rather than YearEndRecords. CollectionChartData stays empty, so the
    ''' return value is just this one entry.
    ''' </summary>
    Public Function CreateJsonStringForOverAllResults(ByVal Object1 As PlanItem,
      ByRef ChartNames As String) As String
        Dim CollectionChartData As String = ""
        Dim ObjectChartData As String = "'" + Object1.Title.Replace("'", "\'") + "'"
        If ChartNames.Length > 0 Then ChartNames += ", "
        ChartNames += ObjectChartData
        Return CollectionChartData + ObjectChartData + ": {" + vbCrLf +
              "objecttype: '" + Object1.ObjectType + "'," + vbCrLf +
              "chartdata: [" + vbCrLf +
              CreateYearendResultsTableData(Object1, Object1.CalculationResults) +
              "]," + vbCrLf +
              "journaldata: [" + vbCrLf +
              CreateJournalTableData(Object1, Object1.TransactionRecords) + "]" + vbCrLf +
              "}"
    End Function

    Public Function CreateJsonString(ByVal Collection1 As PlanItem, ByRef ChartNames As String) As String
        'Note: the content of this function has been separated from that of CreateYearendResultsTableData in order
        'to facilitate unit testing of the latter function.
        Dim CollectionChartData As String = ""
        Dim ObjectChartData As String
        Dim Object1 As PlanItem
        Dim i As Integer

        'The test for Collection1 is only for Development Testing
        If Collection1 Is Nothing Then Return ""
        ' An empty result makes the caller add no comma for this section.
        If Collection1.Count = 0 Then Return ""

        ' The collection is indexed from 1 through Count.
        For i = 1 To Collection1.Count
            Object1 = Collection1.Item(i)
            ObjectChartData = "'" + Object1.Title.Replace("'", "\'") + "'"
            If ChartNames.Length > 0 Then ChartNames += ", "
            ChartNames += ObjectChartData
            CollectionChartData += ObjectChartData + ": {" + vbCrLf
            CollectionChartData += "objecttype: '" + Object1.ObjectType + "'," + vbCrLf
            CollectionChartData += "chartdata: [" + vbCrLf
            CollectionChartData += CreateYearendResultsTableData(Object1, Object1.YearEndRecords)
            CollectionChartData += "]," + vbCrLf
            CollectionChartData += "journaldata: [" + vbCrLf
            CollectionChartData += CreateJournalTableData(Object1, Object1.TransactionRecords)
            CollectionChartData += "]" + vbCrLf
            CollectionChartData += "}"
            ' Entries are separated by commas, with none after the last one.
            If i < Collection1.Count Then CollectionChartData += "," + vbCrLf
        Next
        Return CollectionChartData
    End Function

    ''' <summary>
    ''' Index 0 of DataArray is never read. The number of columns depends on the object type: 4 for
    ''' "pension", 6 for "planresults" and 8 for all other types. A row with fewer tab fields throws
    ''' IndexOutOfRangeException. Cell values are inserted without escaping.
    ''' </summary>
    Public Function CreateYearendResultsTableData(ByVal Object1 As PlanItem,
      ByVal DataArray() As String) As String
        Dim JSON As String = ""
        ' The last index is highLimit - 1. If the array has length 0 or 1, only the header row is
        ' produced.
        Dim highLimit As Integer = DataArray.Length
        Dim cells() As String
        If Object1.ObjectType = "pension" Then
            JSON += "['Year', 'Income', 'Tax Payment', 'Retiree Payout']," + vbCrLf
            For i As Integer = 1 To highLimit - 1
                cells = Split(DataArray(i), vbTab)
                JSON += "['" + cells(0) + "','" + cells(1) + "','" + cells(2) + "','" +
                    cells(3) + "']"
                ' This leaves no comma after the final row, so the JavaScript array stays well
                ' formed.
                If i < highLimit - 1 Then JSON += ","
                JSON += vbCrLf
            Next
            Return JSON
        ElseIf Object1.ObjectType = "planresults" Then
            JSON += "['Year', 'Start Balance', 'Additions', 'Other Payouts', " +
                    "'Retiree Payout', 'End Balance']," + vbCrLf
            For i As Integer = 1 To highLimit - 1
                cells = Split(DataArray(i), vbTab)
                JSON += "['" + cells(0) + "','" + cells(1) + "','" + cells(2) + "','" +
                    cells(3) + "','" + cells(4) + "','" + cells(5) + "']"
                If i < highLimit - 1 Then JSON += ","
                JSON += vbCrLf
            Next
            Return JSON
        Else
            JSON += "['Year', 'Start Balance', 'Earnings', 'Receipts', 'Tax Payments', " +
                    "'Transfers Out', 'Retiree Payout', 'End Balance']," + vbCrLf
            For i As Integer = 1 To highLimit - 1
                cells = Split(DataArray(i), vbTab)
                JSON += "['" + cells(0) + "','" + cells(1) + "','" + cells(2) + "','" +
                    cells(3) + "','" + cells(4) + "','" + cells(5) + "','" + cells(6) + "','" +
                    cells(7) + "']"
                If i < highLimit - 1 Then JSON += ","
                JSON += vbCrLf
            Next
        End If
        Return JSON
    End Function

    Public Function CreateJournalTableData(ByVal Object1 As PlanItem,
      ByVal DataArray() As String) As String
        Dim JSON As String = ""
        Dim highLimit As Integer = DataArray.Length
        Dim cells() As String
        ' Plan results journal rows are filtered and use a look-ahead to place commas. All other
        ' object types write every row.
        If Object1.ObjectType = "planresults" Then '2016/09/01
            'Handle the Plan Results object with its one-column data
            JSON += "['Year', 'Amount', 'Event']," + vbCrLf
            For i As Integer = 1 To highLimit - 1
                ' The appended tab lets a three-field row split into four cells, and only rows
                ' with exactly four cells are written. For example, "2020\t1500\tPayout" is kept,
                ' while a two-field row gives three cells and is skipped.
                cells = Split(DataArray(i) + vbTab, vbTab)
                If cells.Length = 4 Then
                    ' When both the year and the amount are "0", they are blanked so that the row
                    ' shows only its event text.
                    If cells(0) = "0"c And cells(1) = "0"c Then
                        cells(0) = ""
                        cells(1) = ""
                    End If
                    JSON += "['" + cells(0) + "','" + cells(1) + "','" +
                      cells(2).Replace("'", "\'") + "']"
                    ' The loop searches later rows for one that will also be written. A comma is
                    ' added only if such a row exists, so the last row written never ends with a
                    ' comma.
                    If i < highLimit - 1 Then
                        For j As Integer = i + 1 To highLimit - 1
                            cells = Split(DataArray(j) + vbTab, vbTab)
                            If cells.Length = 4 Then
                                JSON += ","
                                Exit For
                            End If
                        Next
                    End If
                    JSON += vbCrLf
                    '(The above condition "If cells.Count = 4" is true when the next line comes from the next year)
                End If
            Next
        Else
            'Handle the other objects' with their two-column data
            JSON += "['Year', 'Amount', 'Event']," + vbCrLf
            For i As Integer = 1 To highLimit - 1
                ' Each row here needs at least three tab fields. Only the event text has its
                ' single quotes escaped, so it survives the quote swap in CreateChartDataFile.
                cells = Split(DataArray(i), vbTab)
                JSON += "['" + cells(0) + "','" + cells(1) + "','" +
                  cells(2).Replace("'", "\'") + "']"
                If i < highLimit - 1 Then JSON += ","
                JSON += vbCrLf
            Next
        End If
        Return JSON
    End Function
End Module
