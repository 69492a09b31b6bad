Imports Excel = Microsoft.Office.Interop.Excel    ' add reference Microsoft Excel nn.n Object Library to get early binding, and quick edit, help, and intellisense while writing the code - then switch to late binding through code or Project ~ References
Imports System.Net.Mail
Imports System.Security.Permissions
Imports System.IO
Imports System.Security.Policy
Imports System.Security

''' <summary>
''' Early binding Excel
''' </summary>
Friend Class ExcelEarlyBind
    ''' <summary>
    ''' Row where the results grid starts on the current sheet; each sheet opened resets it.
    ''' </summary>
    Private ExcelGridRow As Integer
    Private ExcelChartRow As Integer
    Private ExcelApp As Excel.Application = Nothing
    Private ExcelWorkBook As Excel.Workbook = Nothing
    Private mWorkSheet As Excel.Worksheet = Nothing
    Private mRow As Integer
    Private mCol As Integer
    Private mProperCasePlanName As String
    Private mDesignerFormName As String = Nothing

    ''' <summary>
    ''' Corners of the table being written. R1 and C1 are set at the heading row, and R2 and C2 are
    ''' moved by each WriteToCells.
    ''' </summary>
    Private R1 As Integer
    Private C1 As Integer
    Private R2 As Integer
    Private C2 As Integer

    Private FirstOutputRow As Integer = 1
    Private PrintAreaColumns As Integer
    ''' <summary>
    ''' Top of the chart on the current sheet, in points.
    ''' </summary>
    Private ChartTop As Integer
    ''' <summary>
    ''' First column of the latest chart data table.
    ''' </summary>
    Private ParkCol As Integer = 12

    Public Property DesignerFormName As String
        Get
            Return mDesignerFormName
        End Get
        Set(value As String)
            mDesignerFormName = value
        End Set
    End Property

    Public Property ProperCasePlanName As String
        Get
            Return mProperCasePlanName
        End Get
        Set(value As String)
            ' The name must be non-empty, because the first character is read. For example,
            ' "retirement plan" becomes "Retirement plan", and the remaining characters keep their
            ' case.
            mProperCasePlanName = value.Substring(0, 1).ToUpper & value.Remove(0, 1)
        End Set
    End Property

    Public Property WorkSheet As Excel.Worksheet
        Get
            Return mWorkSheet
        End Get
        Set(value As Excel.Worksheet)
            mWorkSheet = value
        End Set
    End Property

    Public Property Row As Integer
        Get
            Return CInt(mRow)
        End Get
        Set(value As Integer)
            mRow = CInt(value)
        End Set
    End Property

    Public Property Col As Integer
        Get
            Return CInt(mCol)
        End Get
        Set(value As Integer)
            mCol = CInt(value)
        End Set
    End Property

    Public Sub ShowWorkBook()
        ' The first sheet is activated before Excel is shown, so the window opens on it.
        Dim WB As Excel.Worksheet = ExcelWorkBook.Sheets(1)
        WB.Activate()
        ExcelApp.Visible = True
    End Sub

    Public Sub ParkSelection()
        ' this is a dummy routine to highlight an arbitrary region of the spreadsheet
        ' users may use it to get to a specific starting cell at the end of processing
        Dim WS As Excel.Worksheet = ExcelWorkBook.Sheets(1)
        ' Selects A1 of the first sheet, whichever sheet is active.
        Dim Rng As Excel.Range = WS.Cells(1, 1)
        WS.Activate()
        Rng.Select()
    End Sub

    ''' <summary>
    ''' Loops until a full pass over the sheets finds no sheet with the name. Dots become
    ''' underscores first. Otherwise the last character is replaced: a digit by its successor,
    ''' anything else by "1". "Plan2" becomes "Plan3", "Plan9" becomes "Plan10", and "Tree Graph"
    ''' becomes "Tree Grap1".
    ''' </summary>
    Public Function FixDupSheetNames(WorkSheetName As String) As String
        Dim Txt As Char
        Dim n As Integer
        Dim DupeSheetName As Boolean
        Do
            DupeSheetName = False
            For Each sheet As Excel.Worksheet In ExcelWorkBook.Sheets
                If sheet.Name = WorkSheetName Then
                    DupeSheetName = True
                    If WorkSheetName.Contains(".") Then
                        WorkSheetName = WorkSheetName.Replace(".", "_")
                    Else
                        ' This appends and increments a numeric suffix to the duplicate sheet name.
                        Txt = WorkSheetName.Chars(WorkSheetName.Length - 1)
                        WorkSheetName = WorkSheetName.Remove(WorkSheetName.Length - 1)
                        If Char.IsDigit(Txt) Then
                            n = Convert.ToInt32(Char.GetNumericValue(Txt)) + 1
                        Else
                            n = 1
                        End If
                        WorkSheetName &= n.ToString
                    End If
                End If
            Next
        Loop While DupeSheetName
        Return WorkSheetName
    End Function

    Public Sub OpenExcelApplication()
        Dim ObjType As Type
        ObjType = System.Runtime.InteropServices.Marshal.GetTypeFromCLSID(New Guid("00024500-0000-0000-C000-000000000046")) ' Excel application class id
        ' also seen typeof(Excel.Application).GUID) As an alternative to the long number
        ExcelApp = Activator.CreateInstance(ObjType)
        ' A missing Excel registration surfaces as an exception from CreateInstance, not through
        ' this test.
        If ExcelApp Is Nothing Then
            Throw New Exception("Unable to start Microsoft Excel.")
        End If
    End Sub

    Public Sub OpenExcelWorkbook()
        Dim WS As Excel.Worksheet = Nothing
        Try
            mWorkSheet = Nothing
            ExcelWorkBook = Nothing
            If mDesignerFormName Is Nothing Then
                ' note that this is the only case where the workbook will have a worksheet named sheet1
                ExcelApp.SheetsInNewWorkbook = 1
                ExcelWorkBook = ExcelApp.Workbooks.Add()
                WS = ExcelWorkBook.Sheets(1)
                WS.Name = "Sheet1"
                mWorkSheet = WS
            Else
                OpenDesignerWorkbook(mDesignerFormName)
            End If
            ' for use in the editor use the following line
            If InDevEnv() Then    ' a development environment is one that includes a .suo file - suggesting Visual Studio
                ExcelApp.Visible = True    ' default false
            End If
            ExcelApp.WindowState = Excel.XlWindowState.xlNormal    ' xlMaximized, xlMinimized  
        Catch fx As ForecasterException
            MyMsgBox(fx.Message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch appx As ApplicationException
            ExceptionManager.Publish(appx)
            MyMsgBox("The open Excel request failed", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch x As Exception
            ExceptionManager.Publish(x)
            If InDevEnv() Then
                MyMsgBox("The open Excel request failed:" & vbCrLf & x.ToString, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("The open Excel request failed", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Public Function OpenExcelWorkSheet(WorkSheetName As String) As Excel.Worksheet
        Dim TempWS As Excel.Worksheet = Nothing
        ' when a duplicate sheet name is going to be created VBA raises an error which is trapped and will take the worksheet being created as the second parameter
        TempWS = OpenExcelWorkSheetRetry(WorkSheetName, True)
        If TempWS Is Nothing Then
            WorkSheetName = FixDupSheetNames(WorkSheetName)
            TempWS = OpenExcelWorkSheetRetry(WorkSheetName, False)
        End If
        Return TempWS
    End Function

    Public Function OpenExcelWorkSheetRetry(WorkSheetName As String, Optional Retry As Boolean = False) As Excel.Worksheet
        Static LastWorkSheet As Excel.Worksheet
        Static SheetCount As Integer
        ' Def is read outside the Try, so this method needs an open workbook. With ExcelWorkBook
        ' Nothing, the exception reaches the caller instead of the message below.
        Dim Def As Excel.Worksheet = ExcelWorkBook.Sheets(1)

        Try
            mWorkSheet = Nothing
            ' ... get the name of the sheet to be updated and designate it as the worksheet to be updated
            If LastWorkSheet IsNot Nothing Then ' indicates a name conflict with an existing worksheet
                mWorkSheet = LastWorkSheet      ' on  retry use the last one created
                LastWorkSheet = Nothing
            Else
                If mDesignerFormName IsNot Nothing Then ' copy a pre-formatted worksheet from a designed excel workbook
                    mWorkSheet = OpenDesignerWorkSheet(WorkSheetName, "Sheet1")
                    SheetCount = 11     ' use 11 because the OpenDesignerWorkSheet always creates a chart at the DesignPage will need to be moved down more
                ElseIf ExcelWorkBook.Worksheets.Count = 1 AndAlso Def.Name = "Sheet1" Then
                    mWorkSheet = Def    ' use the original Sheet1 for the first added worksheet
                    SheetCount = 2
                Else
                    mWorkSheet = ExcelWorkBook.Worksheets.Add() ' create a new worksheet
                    SheetCount = 2
                End If
            End If
            ' ... Set the proper Sheet Name to the value of WorkSheet Name passed into this subroutine
            ' Defaults when no name is supplied
            ' Plan Outline is a synonym for the increasing in scope Plan Summary Table 
            If WorkSheetName Is Nothing OrElse Len(WorkSheetName) = 0 Then
                ' For example, "UnNamed3" when the workbook holds three worksheets.
                WorkSheetName = "UnNamed" & CStr(ExcelWorkBook.Worksheets.Count)
            ElseIf WorkSheetName = "Plan Outline" Then
                WorkSheetName = "Plan Summary Table"
            End If
            mWorkSheet.Name = WorkSheetName
            mWorkSheet.Activate()
            ' There is a code defect in formating of the spreadsheet widths and alignment whie changing months from text to numbers, so rather than use the Excel.XlCalculation.xlCalculationAutomatic property to solve the problem I will tell Excel to move worksheets to the end of the sheet. 
            ' If there are errors relating to accessing sheets being lost with the previous instruction, then explore setting Excel.XlCalculation.xlCalculationAutomatic before changing the date (month name to number)
            mWorkSheet.Move(After:=ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count))
            ' Establish the row setting for the beginning of the general table to be output
            ExcelGridRow = SheetCount + 20
            mRow = SheetCount

            mCol = 1 ' start off in the topleft corner of the sheet ...
            Dim Rng1 As Excel.Range = mWorkSheet.Cells(mRow, 1)
            Rng1.Formula = mProperCasePlanName
            Rng1.Font.Bold = True
            Rng1.Font.Name = "Arial"
            Rng1.Font.Size = 14
            ' ... start the main table on the second and third rows of each newly named spreadsheet
            mRow += 2
            mCol += 1   ' makes room for the row names column in C1
            ' ChartTop is in points and assumes every row is as tall as row 1. With 15-point rows
            ' and mRow 4, the chart top is 60 points.
            ChartTop = CInt(mWorkSheet.Cells(1, 1).RowHeight) * mRow
            Return mWorkSheet
        Catch x As Exception
            ' With Retry True the error is silent and Nothing is returned. Otherwise it is
            ' published and shown, and the function still returns mWorkSheet, which may be Nothing
            ' or a sheet whose rename failed.
            If Retry Then
                LastWorkSheet = mWorkSheet  ' push the worksheet name to a helper variable
                Return Nothing
            Else
                ExceptionManager.Publish(x)
                If InDevEnv() Then
                    MyMsgBox("The open Excel worksheet """ & WorkSheetName & """ failed:" & vbCrLf & x.ToString, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                Else
                    MyMsgBox("The open Excel worksheet """ & WorkSheetName & """ failed", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                End If
            End If
        End Try
        Return mWorkSheet
    End Function

    Public Sub OpenDesignerWorkbook(DesignerFile As String)
        Try
            ' The file that is opened is put into an existing instance - so assume for now that is is the workbook that was previously formatted with scripting
            ' differa from the code samples tht open a workbook before forcing access to it.
            Dim AppPath As String = Application.StartupPath ' returns ...\forecaster2012\bin  or rooted at  ...\ForecasterPublish\AppFiles\
            ' A trailing "\bin" is stripped so the designer folder resolves one level above the
            ' build output. Any other startup path is used unchanged.
            If AppPath.EndsWith("\bin") Then AppPath = AppPath.Substring(0, AppPath.Length - 4)
            Dim SourcePathFileName As String = AppPath & "\designer\" & DesignerFile
            ' The template is copied to a temporary .xls so the designer file itself is never
            ' modified. The copy overwrites an existing file of that name.
            Dim TempPathFileName As String = System.IO.Path.GetTempFileName.Replace(".tmp", ".xls")
            System.IO.File.Copy(SourcePathFileName, TempPathFileName, True)
            ExcelApp.Workbooks.Open(TempPathFileName)
            ' Workbooks(1) is the opened copy only when no other workbook is open in this Excel
            ' instance.
            ExcelWorkBook = ExcelApp.Workbooks(1)
        Catch x As Exception
            ExceptionManager.Publish(x)
            If InDevEnv() Then
                MyMsgBox("The open of Excel workbook """ & DesignerFile & """ failed:" & vbCrLf & x.ToString, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("The open of Excel workbook """ & DesignerFile & """ failed", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Copies the named designer sheet to the end of the workbook and returns the copy. It returns
    ''' Nothing when no sheet has that name, which makes the caller's rename fail into its catch.
    ''' </summary>
    Public Function OpenDesignerWorkSheet(WorkSheetName As String, DesignerSheetName As String) As Excel.Worksheet
        Dim TempWS As Excel.Worksheet = Nothing
        ' When a workbook is designed with a sheet1 worksheet and sheet1 is selected here it will be duplicated into the workbook and must be then renamed.
        For Each sheet1 As Excel.Worksheet In ExcelWorkBook.Worksheets
            If sheet1.Name = DesignerSheetName Then
                ' copy the designer worksheet to the workbook and rename it. The sheets count will include a chart sheet - in this one that follows sheet1, so reopens to be 11
                sheet1.Copy(After:=ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count))
                TempWS = ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count)
                Exit For
            End If
        Next
        Return TempWS
    End Function

    Public Sub HideDesignerWorkSheet(Optional DesignerSheetName As String = "Sheet1")
        Dim sheet1 As Excel.Worksheet
        For Each sheet1 In ExcelWorkBook.Worksheets
            If sheet1.Name = DesignerSheetName Then
                ' A very hidden sheet cannot be unhidden from Excel's own menus. The template
                ' stays in the workbook for later copies without being seen.
                sheet1.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden
                Exit For
            End If
        Next
    End Sub

    Public Sub CloseExcelWorksheet()
        ' Only the reference is cleared; the sheet stays in the workbook, and ExportObjectData
        ' opens a new one on its next call.
        mWorkSheet = Nothing    ' this terminates the use of the worksheet - sorta closes it but requires you to open a different worksheet when working with more than one worksheet
    End Sub

    ''' <summary>
    ''' Writes a heading and an Item/Value table for one plan item, opening SheetTitle first when no
    ''' sheet is open. Instruction objects get a 10-point heading with no blank row above it. Other
    ''' items get 12 points and one blank row.
    ''' </summary>
    Public Sub ExportObjectData(SelectionIndex As Integer, ForecasterObject As PlanItem, SheetTitle As String, DataHeading As String)
        ' This code is setup to export data when the worksheet is opened and DataHeading is set.
        ' The table heading has to be offset down 1 line  ' for Graph Ticks Export there is no RowHeading and ColStart can remain unchanged as it is initially set to 1
        Dim ColStart As Integer
        Dim FontSize As Integer
        Dim mSelectionIndex As Integer = SelectionIndex
        Dim ColWidths() As Integer = {25, 25}

        If mWorkSheet Is Nothing Then
            OpenExcelWorkSheet(SheetTitle)
        End If
        If IsInstructionObject(ForecasterObject) Then
            FontSize = 10
        Else
            FontSize = 12
            mRow += 1
        End If
        ColStart = mCol
        Dim Rng1 As Excel.Range = mWorkSheet.Cells(mRow, mCol)
        Rng1.Value = DataHeading
        Rng1.HorizontalAlignment = Excel.Constants.xlBoth
        Rng1.Font.Bold = True
        Rng1.Font.Name = "Arial"
        Rng1.Font.Size = FontSize
        mRow += 1
        ' Write the Headings
        R1 = mRow
        C1 = mCol
        WriteToCells("  Item  ", "  Value  ")
        ' Populate the Instruction sheet with the data from the instruction object
        ForecasterObject.PopulateExcelWorkSheet()
        ' Format the table that starts at R1:C1
        FormatTable(ForecasterObject, R1, C1, R2, C2, ColWidths)
        ' Selection index 32 adds a second population pass after the table is formatted.
        If mSelectionIndex = 32 Then
            ExportManager.PopulateWorkSheetFromInstructions(ForecasterObject)
        End If
        ' Reset the starting column
        mCol = ColStart
    End Sub

    Public Sub PasteTreeGraph(ByRef TreeBitmap As Bitmap)
        WorkSheet = OpenExcelWorkSheet("Tree Graph")
        Row += 2
        WorkSheet.Cells(Row, Col + 1).Select()
        ' SetDataObject with True keeps the bitmap on the clipboard after this program exits,
        ' replacing whatever the user had there. The paste goes to the cell selected just before.
        Clipboard.SetDataObject(TreeBitmap, True)
        WorkSheet.Paste()
        CloseExcelWorksheet()
    End Sub

    ''' <summary>
    ''' An entry over 1000 means width entry − 1000 with justified alignment; any other entry is the
    ''' width itself, centred. For example, 1011 gives width 11 justified and 11 gives width 11
    ''' centred. Columns past the array, or all columns when no array is passed, get width 30
    ''' centred.
    ''' </summary>
    Public Sub FormatTable(ForecasterObject As PlanItem, R1 As Integer, C1 As Integer, R2 As Integer, C2 As Integer, Optional ColWidth As Integer() = Nothing)
        ' 15 seems to be the theme TableBackgroundColor
        Dim Cidx1 As Integer
        Dim Cidx2 As Integer    ' ColorIndex2 adjacent cells
        ' IgnoreNow instruction items differ from active ones only in the body colour.
        If IsInstructionObject(ForecasterObject) Then
            If ForecasterObject.IgnoreNow Then
                Cidx1 = 48
                Cidx2 = 40
            Else
                Cidx1 = 48
                Cidx2 = 15
            End If
        Else
            Cidx1 = 53
            Cidx2 = 36
        End If

        Dim Rng1 As Excel.Range
        ' Size the named columns
        For n As Integer = C1 To C2
            Dim ColIdx As Integer = n - C1
            Rng1 = mWorkSheet.Range(mWorkSheet.Cells(R1, n), mWorkSheet.Cells(R2, n))
            If ColWidth Is Nothing Then
                Rng1.ColumnWidth = 30
                Rng1.HorizontalAlignment = Excel.Constants.xlCenter
            ElseIf ColIdx < ColWidth.Length Then
                If ColWidth(ColIdx) > 1000 Then
                    Rng1.ColumnWidth = ColWidth(ColIdx) - 1000
                    Rng1.HorizontalAlignment = Excel.XlHAlign.xlHAlignJustify
                Else
                    Rng1.ColumnWidth = ColWidth(ColIdx)
                    Rng1.HorizontalAlignment = Excel.Constants.xlCenter ' left alignment is the default
                End If
            Else
                Rng1.ColumnWidth = 30
                Rng1.HorizontalAlignment = Excel.Constants.xlCenter
            End If
            Rng1.VerticalAlignment = Excel.Constants.xlCenter
            Rng1 = Nothing
        Next
        ' Format the 2 Title Header Cells 
        Dim Rng2 As Excel.Range
        ' The R1 to C2 parameters hide the class fields of the same names; only the arguments
        ' passed are used here.
        Rng2 = mWorkSheet.Range(mWorkSheet.Cells(R1, C1), mWorkSheet.Cells(R1, C2))
        Rng2.HorizontalAlignment = Excel.Constants.xlCenter
        With Rng2.Interior
            .ColorIndex = Cidx1
            .Pattern = Excel.Constants.xlBoth
        End With
        With Rng2.Font
            .ColorIndex = 2 ' white font
            .Bold = True
            .Size = 10
        End With
        Rng2.WrapText = True
        ' Format the Rows of each table as a 2 color wide bar
        Dim Rng3 As Excel.Range
        Rng3 = mWorkSheet.Range(mWorkSheet.Cells(R1 + 1, C1), mWorkSheet.Cells(R2, C2))
        With Rng3.Interior
            .ColorIndex = Cidx2
            .Pattern = Excel.Constants.xlBoth
        End With
        Rng3.WrapText = True
        ' This is the table's bounding box
        Dim Rng4 As Excel.Range
        Dim ObjBorder As Excel.Border

        Rng4 = mWorkSheet.Range(mWorkSheet.Cells(R1, C1), mWorkSheet.Cells(R2, C2))
        ObjBorder = Rng4.Borders(Excel.XlBordersIndex.xlEdgeLeft)
        ObjBorder.LineStyle = Excel.XlLineStyle.xlContinuous
        ObjBorder.Weight = Excel.XlBorderWeight.xlThin
        ObjBorder.ColorIndex = Excel.Constants.xlAutomatic

        ObjBorder = Rng4.Borders(Excel.XlBordersIndex.xlEdgeRight)
        ObjBorder.LineStyle = Excel.XlLineStyle.xlContinuous
        ObjBorder.Weight = Excel.XlBorderWeight.xlThin
        ObjBorder.ColorIndex = Excel.Constants.xlAutomatic

        ObjBorder = Rng4.Borders(Excel.XlBordersIndex.xlEdgeTop)
        ObjBorder.LineStyle = Excel.XlLineStyle.xlContinuous
        ObjBorder.Weight = Excel.XlBorderWeight.xlThin
        ObjBorder.ColorIndex = Excel.Constants.xlAutomatic

        ObjBorder = Rng4.Borders(Excel.XlBordersIndex.xlEdgeBottom)
        ObjBorder.LineStyle = Excel.XlLineStyle.xlContinuous
        ObjBorder.Weight = Excel.XlBorderWeight.xlThin
        ObjBorder.ColorIndex = Excel.Constants.xlAutomatic

        ObjBorder = Rng4.Borders(Excel.XlBordersIndex.xlInsideHorizontal)
        ObjBorder.LineStyle = Excel.XlLineStyle.xlContinuous
        ObjBorder.Weight = Excel.XlBorderWeight.xlThin
        ObjBorder.ColorIndex = Excel.Constants.xlAutomatic

        ObjBorder = Rng4.Borders(Excel.XlBordersIndex.xlInsideVertical)
        ObjBorder.LineStyle = Excel.XlLineStyle.xlContinuous
        ObjBorder.Weight = Excel.XlBorderWeight.xlThin
        ObjBorder.ColorIndex = Excel.Constants.xlAutomatic
    End Sub

    ''' <summary>
    ''' Writes up to 13 tokens across the row starting at mCol. A Nothing token leaves its cell
    ''' untouched, while an empty string writes an empty value. R2 becomes this row and C2 the
    ''' column of the last token that was not Nothing, marking the table's lower-right corner for
    ''' FormatTable.
    ''' </summary>
    Public Sub WriteToCells(Optional Token1 As String = Nothing, Optional Token2 As String = Nothing, Optional Token3 As String = Nothing, Optional Token4 As String = Nothing, _
                           Optional Token5 As String = Nothing, Optional Token6 As String = Nothing, Optional Token7 As String = Nothing, Optional Token8 As String = Nothing, _
                           Optional Token9 As String = Nothing, Optional Token10 As String = Nothing, Optional Token11 As String = Nothing, Optional Token12 As String = Nothing, _
                           Optional Token13 As String = Nothing)
        R2 = mRow
        If Token1 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 0).Value = FormatToken(Token1)
            C2 = mCol + 0
        End If
        If Token2 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 1).Value = FormatToken(Token2)
            C2 = mCol + 1
        End If
        If Token3 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 2).Value = FormatToken(Token3)
            C2 = mCol + 2
        End If
        If Token4 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 3).Value = FormatToken(Token4)
            C2 = mCol + 3
        End If
        If Token5 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 4).Value = FormatToken(Token5)
            C2 = mCol + 4
        End If
        If Token6 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 5).Value = FormatToken(Token6)
            C2 = mCol + 5
        End If
        If Token7 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 6).Value = FormatToken(Token7)
            C2 = mCol + 6
        End If
        If Token8 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 7).Value = FormatToken(Token8)
            C2 = mCol + 7
        End If
        If Token9 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 8).Value = FormatToken(Token9)
            C2 = mCol + 8
        End If
        If Token10 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 9).Value = FormatToken(Token10)
            C2 = mCol + 9
        End If
        If Token11 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 10).Value = FormatToken(Token11)
            C2 = mCol + 10
        End If
        If Token12 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 11).Value = FormatToken(Token12)
            C2 = mCol + 11
        End If
        If Token13 IsNot Nothing Then
            mWorkSheet.Cells(mRow, mCol + 12).Value = FormatToken(Token13)
            C2 = mCol + 12
        End If
        ' mRow advances even when every token is Nothing; C2 then keeps its previous value.
        mRow += 1   ' this puts a new line into the sheet before the next statergy write to cells - 
        ' Lets the form process pending events between rows, so UI handlers can run in the middle
        ' of an export.
        Application.DoEvents()
    End Sub

    Public Function FormatToken(Token As String) As String
        ' The apostrophe stores "True" as text; without it, Excel turns the value into the Boolean
        ' TRUE. Only the exact text "True" is protected this way.
        If Token = "True" Then
            Return "'True"
        Else
            ' CR LF pairs become spaces so each value stays on one line; a lone LF is left in
            ' place.
            Token = Token.Replace(vbCrLf, " ")
            Return Token
        End If
    End Function

    ''' <summary>
    ''' Writes the results grid on SheetTitle1. Selection 2 adds the journal grid on a fixed
    ''' "Withdrawal Rules Accounting" sheet, and Selection 4 adds it on SheetTitle2.
    ''' </summary>
    Public Sub ExportSelectedResultsDisplay(Selection As Integer, ForecasterObject As PlanItem, GridTitle1 As String, GridTitle2 As String, SheetTitle1 As String, SheetTitle2 As String)
        OpenExcelWorkSheet(SheetTitle1)
        ' PrintAreaColumns is zeroed for each sheet; ExportResultDisplay sets it to the grid's
        ' last column before the print area is set.
        PrintAreaColumns = 0    ' initializes the print area to include all the columns 
        mRow = ExcelGridRow
        ' Overwrite the Page Title provided by the OpenExcelWorkSheet Method with the Grid Title
        mCol = 1
        Dim Rng2 As Excel.Range = mWorkSheet.Cells(mRow, mCol)
        Rng2.Value = GridTitle1
        Rng2.HorizontalAlignment = Excel.Constants.xlBoth
        Rng2.Font.Bold = True
        Rng2.Font.Name = "Arial"
        Rng2.Font.Size = 12
        mRow += 1
        ExportResultsGrid(ForecasterObject, mWorkSheet)
        If Selection = 2 Then
            SheetTitle2 = "Withdrawal Rules Accounting"
            OpenExcelWorkSheet(SheetTitle2)
            PrintAreaColumns = 0    ' initializes the print area to include all the columns 
            ' ExcelGridRow has already been recomputed for this sheet. The grid starts at 22 × 2 −
            ' 9 = 35 in a blank workbook and 31 × 2 − 9 = 53 in a designer copy.
            mRow = (ExcelGridRow * 2) - 9
            ' Overwrite the Page Title provided by the OpenExcelWorkSheet Method with the Grid Title
            mCol = 1
            Dim Rng3 As Excel.Range = mWorkSheet.Cells(mRow, mCol)
            Rng3.Value = GridTitle2
            Rng3.HorizontalAlignment = Excel.Constants.xlBoth
            Rng3.Font.Bold = True
            Rng3.Font.Name = "Arial"
            Rng3.Font.Size = 12
            mRow += 1
            ExportJournalGrid(ForecasterObject, mWorkSheet)
        End If
        If Selection = 4 Then
            OpenExcelWorkSheet(SheetTitle2)
            PrintAreaColumns = 0    ' initializes the print area to include all the columns 
            If ForecasterObject.ObjectType = "planresults" Then
                mRow = ExcelGridRow
            Else
                ' After opening, mRow is the sheet's starting row plus two, so this grid starts
                ' two rows lower, for example at row 6 in a blank workbook.
                mRow += 2
            End If
            ' Overwrite the Page Title provided by the OpenExcelWorkSheet Method with the Grid Title
            mCol = 1
            Dim Rng3 As Excel.Range = mWorkSheet.Cells(mRow, mCol)
            Rng3.Value = GridTitle2
            Rng3.HorizontalAlignment = Excel.Constants.xlBoth
            Rng3.Font.Bold = True
            Rng3.Font.Name = "Arial"
            Rng3.Font.Size = 12
            mRow += 1
            ExportJournalGrid(ForecasterObject, mWorkSheet)
        End If
        mCol = 1
    End Sub

    ''' <summary>
    ''' Writes a four-column percentile table (Year, 90th, median, 10th) with headings one row below
    ''' TableFirstRow at TableFirstCol. It plots the table as a line chart LineChartTop points down
    ''' at the sheet's left edge.
    ''' </summary>
    Public Sub ExportWithdrawalRuleDisplays(ArrayOfSeriesData() As String, WS As Excel.Worksheet, ChartTitle As String, LineChartTop As Integer, TableFirstRow As Integer, TableFirstCol As Integer)
        ' Line chart is showing financial Fluctuations of the range of Balance Percentles
        ' vanquish the clutter variables 
        Dim oBJ As Excel.ChartObject = Nothing
        Dim ochart As Excel.Chart
        Dim oseries As Excel.Series
        Dim r As Integer
        Dim c As Integer
        Dim mDataSeries As String = "90th Percentile"
        Dim mAdditionsSeries As String = "Median Value"
        Dim mPayoutsSeries As String = "10th Percentile"

        Try
            With WS
                Dim ChartBottom As Integer = LineChartTop + 190
                If oBJ Is Nothing Then
                    ' A new chart object is added on every call, 6 × 2.5 inches, or 432 × 180
                    ' points.
                    oBJ = .ChartObjects.Add(Left:=ExcelApp.InchesToPoints(0), Top:=LineChartTop, Width:=ExcelApp.InchesToPoints(6), Height:=ExcelApp.InchesToPoints(2.5))
                End If
                oChart = oBJ.Chart
                Dim sepChar1 As String = vbTab
                ExcelChartRow = TableFirstRow + 1
                r = ExcelChartRow
                c = TableFirstCol
                ParkCol = c
                ' First 5 lines New Code
                Dim x As Integer = 4
                Dim ColCount As Integer
                Dim WithdrawalRuleAccountingArray(x) As String
                Dim Holdervar() As String

                WithdrawalRuleAccountingArray(0) = "Year"
                WithdrawalRuleAccountingArray(1) = mDataSeries
                WithdrawalRuleAccountingArray(2) = mAdditionsSeries
                WithdrawalRuleAccountingArray(3) = mPayoutsSeries

                Dim ixRow As Integer = 0
                Do
                    ' Element 0 of ArrayOfSeriesData is never read; the headings take its place.
                    ' Each later element must hold at least four tab-separated fields. Extra
                    ' fields are ignored, and fewer throw into the catch message.
                    If ixRow > 0 Then
                        Holdervar = Split(ArrayOfSeriesData(ixRow), sepChar1)
                        ' array struct: Year,Data,Additions,Payouts
                        WithdrawalRuleAccountingArray(0) = Holdervar(0)
                        WithdrawalRuleAccountingArray(1) = Holdervar(1)
                        WithdrawalRuleAccountingArray(2) = Holdervar(2)
                        WithdrawalRuleAccountingArray(3) = Holdervar(3)
                    End If

                    For ixCol As Integer = c To c + x - 1
                        .Cells(r, ixCol).Value = WithdrawalRuleAccountingArray(ixCol - c)
                        If r = ExcelChartRow Then   ' format the table heading
                            If ixCol = c Then
                                ' The first heading cell is cleared so the top-left corner of the
                                ' source range is empty. Excel then takes the first row as series
                                ' names and the first column as categories, instead of plotting
                                ' Year as a series.
                                .Cells(r, ixCol).Clear()
                            End If
                            .Cells(r, ixCol).HorizontalAlignment = Excel.Constants.xlCenter
                            If ixCol = c Then
                                .Columns(ixCol).ColumnWidth = 7
                            ElseIf ixCol > c Then
                                .Columns(ixCol).ColumnWidth = 12
                            End If
                        End If
                    Next ' col for Withdrawalruleaccounting array elements - row labels are now added in the excel sheet and not the array

                    ' An empty array never meets this exit test; reading element 1 then throws
                    ' into the catch.
                    If ixRow = UBound(ArrayOfSeriesData) Then
                        Exit Do
                    End If
                    r += 1
                    ixRow += 1
                    Application.DoEvents()
                Loop ' Row for UDT

                .Range("A1").Select()
                oChart.SetSourceData(Source:=.Range(.Cells(ExcelChartRow, c), .Cells(r, c + x - 1)))
                With oChart
                    .ChartType = Excel.XlChartType.xlLine

                    .PlotBy = Excel.XlRowCol.xlColumns
                    .ChartArea.Interior.ColorIndex = 24
                    .PlotArea.Interior.ColorIndex = 2
                    .PlotArea.Border.ColorIndex = 2
                    .PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                    .PlotArea.Border.LineStyle = Excel.Constants.xlNone

                    Dim seriesName As String
                    For Each oseries In .SeriesCollection
                        seriesName = oseries.Name
                        ' Series are matched by heading text, so a changed heading string needs
                        ' the same change in these Cases, or that series keeps Excel's default
                        ' line.
                        Select Case seriesName
                            Case mDataSeries
                                oseries.Border.ColorIndex = 4
                                oseries.Border.Weight = Excel.XlBorderWeight.xlMedium
                            Case mAdditionsSeries
                                oseries.Border.ColorIndex = 5
                                oseries.Border.Weight = Excel.XlBorderWeight.xlThick
                            Case mPayoutsSeries
                                oseries.Border.ColorIndex = 3
                                oseries.Border.Weight = Excel.XlBorderWeight.xlMedium
                        End Select
                        Application.DoEvents()
                    Next
                    .HasTitle = True
                    .HasLegend = False

                    .ChartTitle.Text = ChartTitle
                    .ChartTitle.Font.Size = 12

                    Dim Y_Axis As Excel.Axis
                    Y_Axis = .Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                    If ColCount >= 9 Then '  15=Thousands 16=Millions 17=Billions
                        Y_Axis.DisplayUnit = Excel.XlDisplayUnit.xlThousands
                        Y_Axis.HasDisplayUnitLabel = True
                        Y_Axis.DisplayUnitLabel.Caption = "Thousands"
                    End If
                    Y_Axis.HasMajorGridlines = False
                    Y_Axis.TickLabels.NumberFormat = "###,###,###,##0"
                    Y_Axis = Nothing
                End With

                .Range("A1").Select()
            End With

        Catch fx As ForecasterException
            MyMsgBox(fx.Message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch appx As ApplicationException
            ExceptionManager.Publish(appx)
            MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch x As Exception
            ExceptionManager.Publish(x)
            If InDevEnv() Then
                MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name & vbCrLf & x.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    ''' <summary>
    ''' Writes ArrayOfRows as a grid from mRow, formats it by GridType and sets the print area, then
    ''' draws a chart. Type 2 gets none, type 7 two percentile line charts, type 3 a pie, type 6 a
    ''' column chart and the others a line chart.
    ''' </summary>
    Public Sub ExportResultDisplay(WS As Excel.Worksheet, ForecasterObject As PlanItem, ArrayOfRows() As String, GridType As Integer, GridColumns As Integer, LabelLines As Integer)
        ' Line chart is showing financial Fluctuations of the range of Balance Percentles
        ' vanquish the clutter variables 
        Dim oBJ As Excel.ChartObject = Nothing
        Dim ochart As Excel.Chart
        Dim oseries As Excel.Series
        Dim r As Integer
        Dim c As Integer

        Try
            With WS
                Dim SepChar1 As String = vbTab
                ' ExportResultsDecisionRullesDisplays Routines Call this sub and could probably be optimized to call this sub with different chart data instead of the flexible grid
                Dim BalanceLineIndex As Integer = 5
                ' With mCol 1 and GridColumns 8, tc is 0 and c1 is 8, so fields 0 to 7 land in
                ' columns 1 to 8. Extra fields are dropped, and missing ones leave their cells
                ' untouched.
                Dim tc As Integer = mCol - 1
                Dim c1 As Integer = tc + GridColumns ' LabelCount is passed in number of fields in the column - this variable excludes 1 for the row labels in the left most column of the sheet
                PrintAreaColumns = c1   ' upperbound of columns eligible to have formatting set
                Dim r1 As Integer = mRow    ' Find Upperbound of Rows to be formatted  - it is alway one row greater than zero
                r = mRow
                c = tc
                ' First 5 lines New Code
                Dim ColCount As Integer
                Dim ixRow As Integer = 0
                Do
                    Dim Holdervar() As String = Split(ArrayOfRows(ixRow), SepChar1)
                    ColCount = 0
                    For ixCol As Integer = mCol To c1
                        If ColCount <= UBound(Holdervar) Then
                            With .Cells(r, ixCol)
                                .Value = Holdervar(ColCount)
                                ' For grid types 2 and 3, the third field gets a two-space indent.
                                If (GridType = 3 Or GridType = 2) And ColCount + 1 = 3 Then ' put an indent before first letter
                                    .Value = "  " & .Value.ToString
                                End If
                            End With
                        End If
                        ColCount += 1

                    Next ' ColCount - the columns on a single row

                    If ixRow = UBound(ArrayOfRows) Then
                        Exit Do
                    End If
                    r += 1
                    ixRow += 1
                    Application.DoEvents()
                Loop ' Rows on the sheet

                Select Case GridType
                    ' Each width array starts at the grid's first column; FormatTable explains the
                    ' over-1000 entries.
                    Case 1
                        ' Asset Balance Grid        , 7 Headings,      7 Columns
                        FormatTable(ForecasterObject, r1, c + 1, r, PrintAreaColumns, {7, 1011, 1011, 1011, 1011, 1011, 1011, 1011})
                    Case 5
                        ' Asset Ledger Grid         , 7 Headings,      3 Columns
                        FormatTable(ForecasterObject, r1, c + 1, r, PrintAreaColumns, {7, 1011, 1011, 1011})
                    Case 2
                        ' Assets Worksheet Grid     , 3 Headings,      3 Columns
                        FormatTable(ForecasterObject, r1, c + 1, r, PrintAreaColumns, {7, 1010, 1075})
                    Case 4
                        ' Plan Bal Summary Grid     , 8 Headings,      8 Columns
                        FormatTable(ForecasterObject, r1, c + 1, r, PrintAreaColumns, {7, 11, 11, 11, 11, 11, 11, 11})
                    Case 3
                        ' Assets Key Results Grid   , 3 Headings,      3 Columns = 1.75 inch
                        FormatTable(ForecasterObject, r1, c + 1, r, PrintAreaColumns, {7, 14, 1064})
                    Case 6
                        ' Insurance Results         , 5 Headings,      5 Columns
                        FormatTable(ForecasterObject, r1, c + 1, r, PrintAreaColumns, {14, 14, 10, 24, 14})
                    Case 7
                        ' Withdrawal Rules         , 2 Headings,      2 Columns
                        FormatTable(ForecasterObject, r1, c + 1, r, PrintAreaColumns, {1062, 13})
                End Select

                ' The print area stops at column c1. The chart source tables written from c1 + 5
                ' onward are therefore not printed, while the chart drawn from them still is.
                .PageSetup.PrintArea = .Range(.Cells(1, 1), .Cells(r, PrintAreaColumns)).Address
                If GridType = 2 Then
                    Exit Sub
                ElseIf GridType = 7 Then ' the Excel Worksheet already includes the chart for this instance
                    Dim ChartTitle As String = "Yearly Net Living Expense Funding In Current Dollars"
                    Dim LineChartTop As Integer = ChartTop
                    Dim TableFirstRow As Integer = ExcelGridRow + 1 ' col headings will be placed in this row - data will start in the next row
                    Dim TableFirstCol As Integer = c1 + BalanceLineIndex    ' no need to save this one to Global variable - we're through with it
                    ExportWithdrawalRuleDisplays(DisplayManager.WithdrawalRulesArray2, WS, ChartTitle, LineChartTop, TableFirstRow, TableFirstCol)

                    ' The second chart sits 190 points below the first: the first is 2.5 inches,
                    ' or 180 points, tall, plus a 10-point gap.
                    ChartTitle = "Yearly Portfolio Values In Current Dollars"
                    LineChartTop = ChartTop + 190
                    TableFirstRow = ExcelGridRow + 1        ' col headings will be placed in this row - data will start in the next row
                    ' The second table starts 9 columns right of the first: its own 4 data columns
                    ' plus the same 5-column spacing.
                    TableFirstCol = TableFirstCol + (4 + BalanceLineIndex)
                    ExportWithdrawalRuleDisplays(DisplayManager.WithdrawalRulesArray3, WS, ChartTitle, LineChartTop, TableFirstRow, TableFirstCol)
                    Exit Sub
                End If
                ' A chart is added only to a sheet that has none; otherwise the sheet's first
                ' chart object is used.
                If .ChartObjects.Count = 0 Then

                    If GridType = 6 Then
                        ' Probability charts are 3 inches (216 points) tall; the others are 2.5
                        ' inches (180 points).
                        oBJ = .ChartObjects.Add(Left:=ExcelApp.InchesToPoints(0), Top:=ChartTop, Width:=ExcelApp.InchesToPoints(6), Height:=ExcelApp.InchesToPoints(3))
                    Else
                        oBJ = .ChartObjects.Add(Left:=ExcelApp.InchesToPoints(0), Top:=ChartTop, Width:=ExcelApp.InchesToPoints(6), Height:=ExcelApp.InchesToPoints(2.5))
                    End If
                Else
                    oBJ = .ChartObjects(1)
                End If
                oChart = oBJ.Chart
                ExcelChartRow = ExcelGridRow + 1
                r = ExcelChartRow
                ' Chart data starts five columns right of the grid's last column, leaving four
                ' empty columns between them. With mCol 1 and GridColumns 8, c1 is 8 and the chart
                ' data starts in column 13.
                c = c1 + BalanceLineIndex
                ParkCol = c ' Save here because we are going to add other arrays to this column

                If GridType = 3 Then ' Pie Chart wherein I do not want to list 0 values in the chart
                    Dim NonZeroLineCount As Integer = 0
                    ' Only positive values get a slice; zero and negative amounts are left out.
                    ' The arrays have one spare trailing slot because a VB array bound is the
                    ' upper index.
                    For i As Integer = 0 To PieChartData.GetUpperBound(0)
                        If PieChartData(i).DataPointValue > 0 Then NonZeroLineCount += 1
                    Next
                    Dim ChartDataLabels(NonZeroLineCount) As String
                    Dim ChartDataValues(NonZeroLineCount) As String
                    Dim ChartDataColor(NonZeroLineCount) As Integer
                    Dim rr As Integer = 0
                    For i As Integer = 0 To PieChartData.GetUpperBound(0)
                        If PieChartData(i).DataPointValue > 0 Then
                            ' A value of 150000 with legend "Savings" gives "$150,000  Savings".
                            ' This label is also the key ColorPieSlices uses to find each slice's
                            ' colour.
                            ChartDataLabels(rr) = "$" & Format(PieChartData(i).DataPointValue, "###,###,###,##0") & "  " & PieChartData(i).DataPointLegend  ' i is zero based and rr should be 1 based. so in the format statement rr is used to pop the dataPointLabels zero based index
                            ChartDataValues(rr) = Format(PieChartData(i).DataPointValue, "###,###,###,##0")
                            ChartDataColor(rr) = PieChartData(i).DataPointExcelColor
                            rr += 1
                        End If
                    Next
                    If rr < 1 Then
                        ' With no positive value, only a notice is written, at row r / 2, and the
                        ' chart object stays empty.
                        .Cells(r / 2, 2).Value = "No Valid Numbers To Graph"
                        .Cells(r / 2, 2).Font.FontStyle = "Bold"
                    Else
                        ' Pie data runs across the sheet: labels in row r and values in row r + 1,
                        ' one column per slice, which is why the chart plots by rows.
                        .Cells(r - 1, c).Value = "Chart Data Range"
                        For ixRow = 0 To rr - 1 ' 1 based lines of labels are being outputdnoted by rr
                            .Cells(r, c + ixRow).Value = ChartDataLabels(ixRow)
                            .Cells(r + 1, c + ixRow).Value = ChartDataValues(ixRow)
                            .Columns(c + ixRow).ColumnWidth = 20 ' Format labels column
                        Next
                        oChart.SetSourceData(Source:=.Range(.Cells(r, c), .Cells(r + 1, c + rr - 1)))
                        oChart.ChartType = Excel.XlChartType.xlPie
                        With oChart
                            .ChartArea.Interior.ColorIndex = 24
                            .PlotArea.Interior.ColorIndex = 24
                            .PlotArea.Border.ColorIndex = 2
                            .PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                            .PlotArea.Border.LineStyle = Excel.Constants.xlNone
                            .PlotBy = Excel.XlRowCol.xlRows
                            .HasTitle = True
                            .HasLegend = True
                            .ChartTitle.Text = "Estate Planning Results"
                            .ChartTitle.Font.Size = 12
                            .ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowValue, True)   ' This is to label the pie chart displayed on the left hand side of the worksheets
                            ' These copies hold exactly rr entries, matching the plotted point
                            ' count that ColorPieSlices checks.
                            Dim CLabels(rr - 1) As String
                            Dim CClrIdx(rr - 1) As Integer
                            For i As Integer = 0 To rr - 1
                                CLabels(i) = ChartDataLabels(i)
                                CClrIdx(i) = ChartDataColor(i)
                            Next
                            ColorPieSlices(oChart, CLabels, CClrIdx)
                        End With
                    End If
                ElseIf GridType = 6 Then ' bar chart vertical wherein money invested increases the Final Estate Value and the Probability Axis -if only I'm not betting my own money!
                    Dim LCount As Integer = 2 '2nd array could be the count of loads (trials)
                    Dim mLabel(LCount) As String
                    Dim i As Integer
                    mLabel(0) = "Final Estate Value"
                    mLabel(1) = "Percent Probability"
                    ixRow = 0
                    Do
                        ' capture the descending Final Estate Value from the first line of ArrayOfRows
                        If ixRow = 0 Then
                            ' Only the probability heading is written, at c + 1; cell c stays
                            ' empty so Excel takes the first column as categories.
                            .Cells(r, c + LCount - 1).Value = mLabel(1)
                        Else
                            Dim Temp() As String
                            Temp = Split(ArrayOfRows(ixRow), vbTab)   'array of fields
                            ' capture the Percent Probability 
                            mLabel(1) = Temp(4)   ' Percent Probability into axis label
                            Temp = Split(Temp(3), Chr(32))   ' extract dollar amount
                            mLabel(0) = Temp(0)
                            ' put the descending Final Estate Value in the cells here
                            For i = c To c + LCount - 1
                                .Cells(r, i).Value = mLabel(i - c)
                            Next
                        End If
                        ' Disposition the process at the top of the ArrayOfRows
                        If ixRow = UBound(ArrayOfRows) Then
                            Exit Do
                        End If
                        r += 1
                        ixRow += 1
                        Application.DoEvents()
                    Loop ' Rows on the sheet

                    oChart.SetSourceData(Source:=.Range(.Cells(ExcelChartRow, c), .Cells(r, c + 1)))
                    With oChart
                        .ChartType = Excel.XlChartType.xlColumnClustered
                        .HasTitle = True
                        If GridType = 6 Then
                            .ChartTitle.Text = "Percent Probability Of Estate Value - " & Format(MonteCarloResults.ResultsCount, "") & " Trials"
                        ElseIf GridType = 7 Then
                            .ChartTitle.Text = "Withdrawal Decision Rules Monte Carlo Results"
                        End If

                        .ChartTitle.Font.Size = 12
                        .ChartTitle.Font.FontStyle = "Bold"
                        .HasLegend = True
                        ' Turning the legend on and then deleting it leaves the column chart with
                        ' no legend.
                        .Legend.Delete()
                        .ChartArea.Interior.ColorIndex = 24
                        .PlotArea.Interior.ColorIndex = 2
                    End With
                Else ' Left at the time of filing
                    Dim LCount As Integer = 5
                    Dim mLabel(LCount) As String
                    Dim i As Integer
                    mLabel(0) = "Year"
                    mLabel(1) = "Balance"
                    mLabel(2) = "Additions"
                    mLabel(3) = "Other Payouts"
                    mLabel(4) = "Retiree Payout"

                    'Export Accounting Chart Titles
                    'Same columns for all accounts types

                    ixRow = 0
                    Do
                        If ixRow > 0 Then
                            ' Asset Balance Ledgers
                            Dim Temp() As String
                            Temp = Split(ArrayOfRows(ixRow), vbTab)   'array of fields
                            Select Case GridType
                                Case 6
                                Case 4 'Plan Bal Summary Grid     , 8 Headings,      8 Columns   Year, Balance, Additions, Other Payouts, Retiree Payout 
                                    mLabel(0) = Temp(0)
                                    mLabel(1) = Temp(5)
                                    mLabel(2) = Temp(2)
                                    mLabel(3) = Temp(3)
                                    mLabel(4) = Temp(4)
                                Case 1 '        Asset Balance Grid        , 7 Headings,      7 Columns    Year, Balance, Additions, Other Payouts, Retiree Payout 
                                    mLabel(0) = Temp(0)
                                    mLabel(1) = Temp(7)
                                    ' Additions and Other Payouts are sums of two fields each; for
                                    ' example, "1200" and "300" give "1500". A non-numeric field
                                    ' makes CLng throw into the catch.
                                    mLabel(2) = Format(CLng(Temp(2)) + CLng(Temp(3)), "")
                                    mLabel(3) = Format(CLng(Temp(4)) + CLng(Temp(5)), "")
                                    mLabel(4) = Temp(6)

                                Case 5 '        Asset Balance Ledgers     , 7 Headings,      3 Columns    Year, Balance, Additions, Other Payouts, Not Shown 
                                    mLabel(0) = Temp(0)
                                    ' The pension ledger has no balance column, so Balance is
                                    ' plotted as zero.
                                    mLabel(1) = "0"
                                    mLabel(2) = Temp(1)
                                    mLabel(3) = Format(CLng(Temp(2)), "")
                                    mLabel(4) = Temp(3)

                            End Select
                        End If

                        For i = c To c + LCount - 1
                            .Cells(r, i).Value = mLabel(i - c)
                            If r = ExcelChartRow Then   ' format the table heading
                                If i = c Then
                                    ' Same empty top-left cell as in the percentile table, so Year
                                    ' becomes the category axis and not a line.
                                    .Cells(r, i).Clear()
                                End If
                                .Cells(r, i).HorizontalAlignment = Excel.Constants.xlCenter
                                If i = c Then
                                    .Columns(i).ColumnWidth = 7
                                ElseIf i > c Then
                                    .Columns(i).ColumnWidth = 12
                                End If
                            End If
                        Next ' mLabels array index
                        If ixRow = UBound(ArrayOfRows) Then
                            Exit Do
                        End If
                        r += 1
                        ixRow += 1
                        Application.DoEvents()
                    Loop ' Rows on the sheet

                    .Range("A1").Select()
                    oChart.SetSourceData(Source:=.Range(.Cells(ExcelChartRow, c), .Cells(r, c + LCount - 1)))
                    With oChart
                        .ChartType = Excel.XlChartType.xlLine

                        .PlotBy = Excel.XlRowCol.xlColumns
                        .ChartArea.Interior.ColorIndex = 24
                        .PlotArea.Interior.ColorIndex = 2
                        .PlotArea.Border.ColorIndex = 2
                        .PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                        .PlotArea.Border.LineStyle = Excel.Constants.xlNone

                        Dim seriesName As String
                        For Each oseries In .SeriesCollection
                            seriesName = oseries.Name
                            Select Case seriesName
                                Case "Balance"
                                    oseries.Border.ColorIndex = 5
                                    oseries.Border.Weight = Excel.XlBorderWeight.xlThick
                                Case "Additions"
                                    oseries.Border.ColorIndex = 4       ' green
                                    oseries.Border.Weight = Excel.XlBorderWeight.xlMedium
                                Case "Other Payouts"
                                    oseries.Border.ColorIndex = 3       ' red
                                    oseries.Border.Weight = Excel.XlBorderWeight.xlMedium
                                Case "Retiree Payout"
                                    oseries.Border.ColorIndex = 44       ' gold replacing yellow
                                    oseries.Border.Weight = Excel.XlBorderWeight.xlMedium
                            End Select
                            Application.DoEvents()
                        Next
                        .HasTitle = True
                        .HasLegend = True

                        .ChartTitle.Text = ForecasterObject.Title
                        .ChartTitle.Font.Size = 12

                        Dim Y_Axis As Excel.Axis
                        Y_Axis = .Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                        ' ColCount still holds the field count from the grid loop, which equals
                        ' GridColumns. The thousands unit therefore applies only to grids of nine
                        ' or more columns.
                        If ColCount >= 9 Then '  15=Thousands 16=Millions 17=Billions
                            Y_Axis.DisplayUnit = Excel.XlDisplayUnit.xlThousands
                            Y_Axis.HasDisplayUnitLabel = True
                            Y_Axis.DisplayUnitLabel.Caption = "Thousands"
                        End If
                        Y_Axis.HasMajorGridlines = False
                        Y_Axis.TickLabels.NumberFormat = "###,###,###,##0"
                        Y_Axis = Nothing

                        ' Each unchecked line option on the item's display form removes the
                        ' matching series from the exported chart.
                        Dim mDlg As FormDisplay = DisplayManager.FindObjectsForm(ForecasterObject)
                        If Not mDlg.CheckBoxLineRetireePayout.Checked Then
                            ' Series are deleted from the highest index down, so removing one
                            ' never shifts the index of a series still to be tested. Indexes 1 to
                            ' 4 are Balance, Additions, Other Payouts and Retiree Payout, in the
                            ' order of the header columns, because the first column holds the
                            ' categories.
                            .SeriesCollection(4).Delete()
                        End If
                        If Not mDlg.CheckBoxLineOtherPayouts.Checked Then
                            .SeriesCollection(3).Delete()
                        End If
                        If Not mDlg.CheckBoxLineAdditions.Checked Then
                            .SeriesCollection(2).Delete()
                        End If
                        If Not mDlg.CheckBoxLineBalance.Checked Then
                            .SeriesCollection(1).Delete()
                        End If
                    End With
                    ' Adds a long-format table with one row per year, tagged with the item's title
                    ' and object type.
                    If ExportGoogleDocsData Then
                        r = ExcelChartRow
                        ' After the For loop, i is c + LCount, or c + 5, so this table starts 10
                        ' columns right of the chart table.
                        c = i + BalanceLineIndex
                        LCount = 6
                        ReDim mLabel(LCount)
                        mLabel(0) = "Asset Name"
                        mLabel(1) = "Year"
                        mLabel(2) = "Payouts"
                        mLabel(3) = "Additions"
                        mLabel(4) = "Balance"
                        mLabel(5) = "Asset Type"

                        ixRow = 0
                        Do
                            If ixRow > 0 Then
                                ' Asset Balance Ledgers
                                Dim Temp() As String
                                Temp = Split(ArrayOfRows(ixRow), vbTab)   'array of fields
                                Select Case GridType
                                    Case 6
                                    Case 4 'Plan Bal Summary Grid     , 8 Headings,      8 Columns   Year, Balance, Additions, Other Payouts, Retiree Payout 
                                        mLabel(1) = Temp(0)
                                        mLabel(4) = Temp(5)
                                        mLabel(3) = Temp(2)
                                        mLabel(2) = Format(CLng(Temp(3)) + CLng(Temp(4)), "")
                                        mLabel(0) = ForecasterObject.Title
                                        mLabel(5) = ForecasterObject.ObjectType
                                    Case 1 '        Asset Balance Grid        , 7 Headings,      7 Columns    Year, Balance, Additions, Other Payouts, Retiree Payout 
                                        mLabel(1) = Temp(0)
                                        mLabel(4) = Temp(7)
                                        mLabel(3) = Format(CLng(Temp(2)) + CLng(Temp(3)), "")
                                        mLabel(2) = Format(CLng(Temp(4)) + CLng(Temp(5)), "")
                                        mLabel(0) = ForecasterObject.Title
                                        mLabel(5) = ForecasterObject.ObjectType
                                    Case 5 '        Asset Balance Ledgers     , 7 Headings,      3 Columns    Year, Balance, Additions, Other Payouts, Not Shown 
                                        mLabel(1) = Temp(0)
                                        mLabel(4) = "0"
                                        mLabel(3) = Temp(1)
                                        mLabel(2) = Format(CLng(Temp(2)), "")
                                        mLabel(0) = ForecasterObject.Title
                                        mLabel(5) = ForecasterObject.ObjectType
                                End Select
                            End If
                            For i = c To c + LCount - 1
                                .Cells(r, i).Value = mLabel(i - c)
                                If r = ExcelChartRow Then   ' format the table heading
                                    If i = c Then
                                        .Cells(r, i).Clear()
                                    End If
                                    .Cells(r, i).HorizontalAlignment = Excel.Constants.xlCenter
                                    If i = c Then
                                        .Columns(i).ColumnWidth = 7
                                    ElseIf i > c Then
                                        .Columns(i).ColumnWidth = 12
                                    End If
                                End If
                            Next ' mLabels array index
                            If ixRow = UBound(ArrayOfRows) Then
                                Exit Do
                            End If
                            r += 1
                            ixRow += 1
                            Application.DoEvents()
                        Loop ' Rows on the sheet
                    End If
                End If

                .Range("A2").Select()
            End With

        Catch fx As ForecasterException
            MyMsgBox(fx.Message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch appx As ApplicationException
            ExceptionManager.Publish(appx)
            MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch x As Exception
            ExceptionManager.Publish(x)
            If InDevEnv() Then
                MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name & vbCrLf & x.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End Try
    End Sub

    Private Sub ColorPieSlices(myChart As Excel.Chart, myPointName() As String, myColorIndex() As Integer)
        Dim mySeriesCollection As Excel.SeriesCollection = myChart.SeriesCollection
        Dim LPointCount As Integer
        Dim LPIdx As Integer
        Dim ListPieRIdx As Integer
        Dim TestLabel As String
        Dim ActualLabel As String
        Dim mPoints As Excel.Points

        mPoints = myChart.SeriesCollection(1).Points
        ' Colouring is skipped entirely when the chart has more points than there are names or
        ' colours. The caller passes arrays trimmed to exactly the number of plotted slices.
        LPointCount = mPoints.Count   ' 4th series contains the values from rows 42 to 46 (5) but will report 6 for the count
        '                                                 Note that LPointCount is 1 based and subscript upper bound is 0 based so check if LPointCount does not exceed UBound+1
        If (LPointCount <= (UBound(myPointName) - LBound(myPointName) + 1) _
        And LPointCount <= (UBound(myColorIndex) - LBound(myColorIndex) + 1)) = False _
        Then   ' and you might just as well check both ColorIndex and PointName since they are dimensioned together
            Exit Sub ' premature like most other vb exit sub's that you see - because there is an underlying logic error 
        End If
        For LPIdx = 1 To LPointCount   ' for each of the data points
            If mPoints.Item(LPIdx).HasDataLabel Then    ' insures detection of ApplyDataLabels  (Automation Wizard should/would know this)
                ActualLabel = mPoints.Item(LPIdx).DataLabel.Text
            Else
                ActualLabel = ""
            End If
            ' To find a slice's colour, the point is briefly relabelled with its category name,
            ' which is the "$amount  legend" text written into the pie data row. That name is
            ' compared with myPointName, and the saved value label is put back afterwards.
            mPoints.Item(LPIdx).ApplyDataLabels(Excel.XlDataLabelsType.xlDataLabelsShowLabel, , True)
            TestLabel = mPoints.Item(LPIdx).DataLabel.Text
            For ListPieRIdx = 0 To LPointCount - 1
                ' The first matching name wins, so two slices with identical labels both take the
                ' colour of the earlier entry.
                If TestLabel = myPointName(ListPieRIdx) Then
                    mPoints.Item(LPIdx).Interior.ColorIndex = myColorIndex(ListPieRIdx)
                    Exit For
                Else
                    Application.DoEvents()
                End If
            Next
            mPoints.Item(LPIdx).DataLabel.Text = ActualLabel
        Next

    End Sub

    Public Sub ResetWorkbook()
        Try
            ' With alerts off, each Delete runs without Excel's confirmation prompt; Finally turns
            ' alerts back on even when a delete throws.
            ExcelApp.DisplayAlerts = False
            For Each sheet As Excel.Worksheet In ExcelWorkBook.Worksheets
                ' The active sheet is kept because a workbook must keep at least one visible
                ' sheet. A very hidden designer sheet is deleted like any other.
                If sheet IsNot ExcelApp.ActiveSheet Then
                    sheet.Delete()
                End If
            Next
            For Each sheet As Excel.Chart In ExcelWorkBook.Charts
                sheet.Delete()
            Next
        Finally
            ExcelApp.DisplayAlerts = True
        End Try
    End Sub

    ''' <summary>
    ''' Writes two bold headings in A1:B1, autofits column A, and formats column B with two
    ''' decimals.
    ''' </summary>
    Public Sub SetupWorksheet(Optional xlSheet As Excel.Worksheet = Nothing)
        If xlSheet Is Nothing Then xlSheet = mWorkSheet
        Dim xlRng As Excel.Range
        xlRng = xlSheet.Cells(1, 1)
        xlRng.Formula = "AvgQty"
        xlRng.Font.Bold = True

        xlRng = xlSheet.Cells(1, 2)
        xlRng.Formula = "CategoryName"
        xlRng.Font.Bold = True

        xlRng = xlSheet.Columns(1)
        xlRng.AutoFit()

        xlRng = xlSheet.Columns(2)
        xlRng.NumberFormat = "0.00"
        xlRng.AutoFit()
    End Sub

    ''' <summary>
    ''' Builds a 3-D bar chart sheet from the block around A1 of the given sheet and places it after
    ''' that sheet.
    ''' </summary>
    Public Sub CreateChart(Optional xlSheet As Excel.Worksheet = Nothing, Optional xlChart As Excel.Chart = Nothing)
        If xlSheet Is Nothing Then xlSheet = mWorkSheet
        Dim xlRng As Excel.Range
        If xlChart Is Nothing Then xlChart = ExcelWorkBook.Charts.Add(After:=xlSheet)
        xlRng = xlSheet.Cells(1, 1)
        xlChart.ChartWizard(Source:=xlRng.CurrentRegion, _
            Gallery:=Excel.Constants.xl3DBar, _
            PlotBy:=Excel.XlRowCol.xlColumns, _
            CategoryLabels:=1, _
            SeriesLabels:=1, _
            HasLegend:=False, _
            Title:=xlSheet.Name)
        ' Excel sheet names are limited to 31 characters, so a source name longer than 25
        ' characters makes this rename throw.
        xlChart.Name = xlSheet.Name & " Chart"
        ' This code isn't really necessary -- but it makes the end
        ' result of the macro perfect for memos or tasty bonbons.
        Dim chartGroup As Excel.ChartGroup = xlChart.ChartGroups(1)
        chartGroup.GapWidth = 20
        chartGroup.VaryByCategories = True
        Dim Title As Excel.ChartTitle
        Title = xlChart.ChartTitle
        Title.Font.Size = 16
        Title.Shadow = True
        Title.Border.LineStyle = Excel.Constants.xlBoth
    End Sub

    ''' <summary>
    ''' Maps each object type to a journal grid type and column count; types with empty Cases export
    ''' nothing.
    ''' </summary>
    Private Sub ExportJournalGrid(ByVal ForecasterObject As PlanItem, ByRef ExcelWorkSheet As Excel.Worksheet)
        Select Case ForecasterObject.ObjectType
            Case "summary"
            Case "annuity", "account", "insurance", "ira", "pension"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 2, 3, 1)
            Case "person"
            Case "params"
            Case "planresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 3, 3, 1)
            Case "montecarloresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.JournalArray, 6, 5, 1)
            Case "decisionrulesresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 7, 2, 1) ' 2 columns and 1 field
            Case Else
        End Select
    End Sub

    ''' <summary>
    ''' Maps each object type to a results grid type and column count. Decision rule results reuse
    ''' the Monte Carlo probability grid, and empty Cases export nothing.
    ''' </summary>
    Private Sub ExportResultsGrid(ByVal ForecasterObject As PlanItem, ByRef ExcelWorkSheet As Excel.Worksheet)
        Select Case ForecasterObject.ObjectType
            Case "summary"
            Case "annuity", "account", "insurance", "ira"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.YearEndRecords, 1, 8, 1)
            Case "pension"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.YearEndRecords, 5, 4, 1)
            Case "person"
            Case "params"
            Case "planresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.CalculationResults, 4, 6, 1)
            Case "montecarloresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.JournalArray, 6, 5, 1)
            Case "decisionrulesresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.JournalArray, 6, 5, 1)
            Case Else
        End Select
    End Sub
End Class
