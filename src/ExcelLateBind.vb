Imports System.Runtime.InteropServices
Imports Excel = Microsoft.Office.Interop.Excel
Imports System.IO
Imports Garsaria.Globals

''' <summary>
''' Writes plan items, result grids and charts into an Excel workbook through late-bound Object
''' references. One worksheet is current at a time (mWorkSheet), and writes go at Row and Col, which
''' each table advances.
''' </summary>
Friend Class ExcelLateBind

    Private ExcelGridRow As Integer
    Private ExcelChartRow As Integer

    'Interface to the Excel Application and WorkBook objects
    Private ExcelApp As Object = Nothing
    Private ExcelWorkBook As Object = Nothing

    'These properties are shared by open and save worksheet procedures
    Private mWorkSheet As Object = Nothing 'The current excel worksheet
    Private mRow As Integer             'The current worksheet row, within a bordered table of cells
    Private mCol As Integer             'The current worksheet column, within a bordered table of cells
    Private mProperCasePlanName As String   'The value of the plan name, with initial letter only capitalized
    Private mDesignerFormName As String = Nothing 'If called by a designer the value of the designer invoking form

    'Table corners of the last written table
    Private R1 As Integer
    Private C1 As Integer
    Private R2 As Integer
    Private C2 As Integer
    Private FirstOutputRow As Integer = 1
    Private PrintAreaColumns As Integer
    Private ChartTop As Integer
    Private ParkCol As Integer = 12

    Property DesignerFormName() As String
        Get
            Return mDesignerFormName
        End Get
        Set(value As String)
            mDesignerFormName = value
        End Set
    End Property

    Property ProperCasePlanName() As String
        Get
            Return mProperCasePlanName
        End Get
        Set(value As String)
            ' Only the first character is upper-cased and the rest is kept as given, so "my PLAN"
            ' becomes "My PLAN". An empty string or Nothing throws.
            mProperCasePlanName = value.Substring(0, 1).ToUpper + value.Remove(0, 1)
        End Set
    End Property
    Property WorkSheet() As Object
        Get
            Return mWorkSheet
        End Get
        Set(ByVal value As Object)
            mWorkSheet = value
        End Set
    End Property

    Property Row() As Integer
        Get
            Return mRow
        End Get
        Set(ByVal value As Integer)
            mRow = value
        End Set
    End Property

    Property Col() As Integer
        Get
            Return mCol
        End Get
        Set(ByVal value As Integer)
            mCol = value
        End Set
    End Property
    Public Sub ShowWorkBook()
        ' The first sheet is activated before Excel is shown, so the user lands on it.
        ExcelWorkBook.Sheets(1).activate()
        ExcelApp.Visible = True
    End Sub
    Public Sub ParkSelection()
        ExcelWorkBook.Sheets(1).Activate()
        ExcelWorkBook.Sheets(1).Cells(1, 1).Select()
    End Sub

    ''' <summary>
    ''' Insures that WorkSheet name is unique, none=already exists
    ''' </summary>
    ''' <param name="WorkSheetName"></param>
    ''' <returns></returns>
    Public Function FixDupSheetNames(ByVal WorkSheetName As String) As String
        Dim LastChar As Char
        Dim Dup As Boolean
        Dim NextChar As Integer
        ' Each pass compares the name with every sheet. The Do repeats until a whole pass finds no
        ' match, because a changed name may clash with a sheet already checked, and a name with no
        ' clash comes back unchanged. A name with a dot first has every dot turned into an
        ' underscore. Otherwise the last character is replaced: a digit is incremented and
        ' anything else becomes 1, so "Journal" becomes "Journa1" and then "Journa2", and
        ' "Report9" becomes "Report10".
        Do
            Dup = False
            For Each WS As Object In ExcelWorkBook.Sheets
                If WS.name = WorkSheetName Then
                    Dup = True
                    If WorkSheetName.Contains(".") Then
                        WorkSheetName = WorkSheetName.Replace(".", "_")
                    Else
                        LastChar = WorkSheetName(WorkSheetName.Length - 1)
                        WorkSheetName = WorkSheetName.Remove(WorkSheetName.Length - 1)
                        If Char.IsDigit(LastChar) Then
                            NextChar = Convert.ToInt32(Char.GetNumericValue(LastChar)) + 1
                        Else
                            NextChar = 1
                        End If
                        WorkSheetName = WorkSheetName + NextChar.ToString()
                    End If
                End If
            Next
        Loop While Dup
        Return WorkSheetName
    End Function
    'Sub to open the Excel Application object
    Public Sub OpenExcelApplication()
        ExcelApp = New Excel.Application
        If ExcelApp Is Nothing Then
            Throw New Exception("Unable to start Microsoft Excel.")
        End If
    End Sub

    'Sub to open an Excel WorkBook object
    Public Sub OpenExcelWorkbook()
        Dim WorkSheets As Object = Nothing


        Try
            'Clear properites so that we don't reuse property after cancel request
            mWorkSheet = Nothing
            ' Both fields are cleared first so that a failed or cancelled open leaves no sheet or
            ' workbook from an earlier export to write into.
            ExcelWorkBook = Nothing
            'get a new excel workbook object
            If mDesignerFormName Is Nothing Then
                ' A new workbook with exactly one sheet, named "Sheet1" explicitly, is what
                ' OpenExcelWorkSheetRetry looks for to take over that sheet instead of adding one.
                ExcelApp.SheetsInNewWorkbook = 1
                ExcelWorkBook = ExcelApp.Workbooks.Add
                WorkSheets = ExcelWorkBook.Sheets(1)
                WorkSheets.name = "Sheet1"
                mWorkSheet = WorkSheets
            Else 'Get a designer workbook template
                ' Designer exports leave mWorkSheet empty, and each sheet is later copied from the
                ' template's "Sheet1".
                OpenDesignerWorkbook(mDesignerFormName)
            End If

            'Show excel in development environment
            If InDevEnv() Then
                ExcelApp.Visible = True
            End If
            ExcelApp.WindowState = Excel.XlWindowState.xlNormal
        Catch FExcept As ForecasterException
            ' Failures are shown and not rethrown, so callers get control back with ExcelWorkBook
            ' possibly still Nothing.
            MyMsgBox(FExcept.Message, MsgBoxStyle.Exclamation, "Forecaster")
        Catch Ex As System.ApplicationException
            ExceptionManager.Publish(Ex)
            MyMsgBox("The open Excel request failed", MsgBoxStyle.Critical, "Forecaster")
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            If InDevEnv() Then
                MyMsgBox("The open Excel request failed:" & vbCrLf & Ex.ToString, MsgBoxStyle.Critical, "Forecaster")
            Else
                MyMsgBox("The open Excel request failed", MsgBoxStyle.Critical, "Forecaster")
            End If
        End Try
    End Sub

    'Sub to create a new excel data worksheet
    'WorkBook Constraints:
    'All spreadsheets generated by Forecaster Should be created new.
    'An EXCEL worksheet named with the requested WorkSheetName.
    'If the requested name is empty UnNamed[worksheet count] is the substitute name.
    'Retry upon failure is by invoking OpenExcelWorkSheetRetry(WKsheetName,true) from OpenExcelWorkSheet(WKsheetName),
    'on the second invocation a unique name is assured, lest failure on 2nd attempt to open worksheet.
    Public Function OpenExcelWorkSheet(ByVal WorkSheetName As String) As Object
        Dim OpenExcelResult As Object
        OpenExcelResult = OpenExcelWorkSheetRetry(WorkSheetName, True)
        'If this attempt to open worksheet failed due to an exception on the first try worksheetname may not be unique. 
        If OpenExcelResult Is Nothing Then
            ' A Nothing result means the first attempt threw. The name is made unique against the
            ' existing sheets before the single retry. On failure the retry shows its own message
            ' and still returns mWorkSheet.
            WorkSheetName = FixDupSheetNames(WorkSheetName)
            OpenExcelResult = OpenExcelWorkSheetRetry(WorkSheetName, False)
        End If
        Return OpenExcelResult
    End Function
    Public Function OpenExcelWorkSheetRetry(ByVal WorkSheetName As String, Optional ByVal Retry As Boolean = False) As Object
        Static SavedWorkSheet As Object
        Static FirstRow As Integer
        Try
            mWorkSheet = Nothing
            ' A sheet kept by a failed first attempt is reused rather than adding another, so the
            ' retry renames that same sheet. FirstRow is Static as well, so the reused sheet keeps
            ' the first row chosen on that attempt.
            If SavedWorkSheet IsNot Nothing Then  'Reuse the worksheet kept by a failed first attempt
                mWorkSheet = SavedWorkSheet
                SavedWorkSheet = Nothing
            ElseIf mDesignerFormName IsNot Nothing Then
                mWorkSheet = OpenDesignerWorkSheet(WorkSheetName, "Sheet1")
                ' Designer copies put the plan name on row 11, so rows 1 to 10 of the template
                ' copy are not written.
                FirstRow = 11
            ElseIf ExcelWorkBook.Worksheets.Count = 1 AndAlso ExcelWorkBook.Sheets(1).Name = "Sheet1" Then
#Disable Warning BC42016
                ' The first worksheet of a new workbook takes over the lone "Sheet1". Once it is
                ' renamed, later calls add sheets instead.
                mWorkSheet = ExcelWorkBook.Sheets(1)
#Enable Warning BC42016
                FirstRow = 2
            Else
                mWorkSheet = ExcelWorkBook.Worksheets.Add
                FirstRow = 2
            End If
            ' An empty name becomes UnNamed plus the worksheet count, and the count already
            ' includes this sheet, so the third worksheet is "UnNamed3".
            If WorkSheetName Is Nothing OrElse Len(WorkSheetName) = 0 Then
                WorkSheetName = "UnNamed" & ExcelWorkBook.Worksheets.Count
            ElseIf WorkSheetName = "Plan Outline" Then
                WorkSheetName = "Plan Summary Table"
            End If
            ' Excel throws when another sheet already has this name, which sends the call to the
            ' Catch below.
            mWorkSheet.Name = WorkSheetName
            mWorkSheet.Activate()
            'move to last worksheet
            mWorkSheet.Move(After:=ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count))

            'Set our excel selected row and col parameters
            ExcelGridRow = FirstRow + 20
            ' The plan name goes on FirstRow, and the results grid set just above starts 20 rows
            ' lower. For example, FirstRow 2 gives ExcelGridRow 22 and a designer sheet gives 31,
            ' leaving room for the chart.
            mRow = FirstRow
            mCol = 1
            'Put the plan name at the top of the worksheet
            With CType(mWorkSheet.Cells(mRow, 1), Excel.Range)
                .Formula = ProperCasePlanName
                .Font.Bold = True
                .Font.Name = "Arial"
                .Font.Size = 14
            End With
            'Start output 2 rows down and 1 column over
            Row += 2
            ' Output starts two rows below the plan name, in column 2. ChartTop below is Row times
            ' the height of row 1 in points, so 4 rows of 15 points put charts 60 points down.
            ' That figure holds only while those rows share one height.
            Col += 1
            'Set the chart top below the heading rows
            ChartTop = mWorkSheet.Cells(1, 1).RowHeight * Row
            Return mWorkSheet
        Catch Ex As Exception
            ' On a first attempt the exception is swallowed and Nothing is returned, which makes
            ' OpenExcelWorkSheet fix the name and call again. The sheet is parked so that second
            ' call does not add another. Only the second attempt publishes the exception and shows
            ' a message.
            If Retry Then
                SavedWorkSheet = mWorkSheet
                Return Nothing
            End If
            ExceptionManager.Publish(Ex)
            If InDevEnv() Then
                MyMsgBox("The open Excel worksheet """ & WorkSheetName & """ failed:" & vbCrLf & Ex.ToString, MsgBoxStyle.Critical, "Forecaster")
            Else
                MyMsgBox("The open Excel worksheet """ & WorkSheetName & """ failed", MsgBoxStyle.Critical, "Forecaster")
            End If
        End Try
        Return Me.mWorkSheet
    End Function


    Public Sub OpenDesignerWorkbook(ByVal DesignerFile As String)
        Try
            'Add designer directory path
            Dim myPath As String = Application.StartupPath
            ' When run from a bin folder, the designer folder is looked up one level higher.
            If myPath.EndsWith("\bin") Then
                myPath = myPath.Substring(0, myPath.Length - 4)
            End If
            myPath = myPath + "\designer\" + DesignerFile
            'Get a temp file name in temp for copying from designer
            Dim myTempFileName As String = Path.GetTempFileName.Replace(".tmp", ".xls")
            File.Copy(myPath, myTempFileName, True)
            ExcelApp.Workbooks.Open(myTempFileName)
            ' Workbooks(1) is the first open workbook in this Excel instance. It is the copied
            ' template only when no other workbook was open.
            ExcelWorkBook = ExcelApp.Workbooks(1)
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            If InDevEnv() Then
                MyMsgBox("The open of Excel workbook """ & DesignerFile & """ failed:" & vbCrLf & Ex.ToString, MsgBoxStyle.Critical, "Forecaster")
            Else
                MyMsgBox("The open of Excel workbook """ & DesignerFile & """ failed", MsgBoxStyle.Critical, "Forecaster")
            End If
        End Try


    End Sub
    'Copy the designer worksheet to the end of the workbook and return the copy
    Public Function OpenDesignerWorkSheet(ByVal WorkSheetName As String, ByVal DesignerSheetName As String) As Object
        ' Returns Nothing when no sheet has the designer name. Copy places the copy last, so
        ' Sheets(Count) is that copy, and returning at once ends the loop before it reaches the
        ' new sheet.
        For Each WorkSheet As Object In ExcelWorkBook.Worksheets
            If WorkSheet.name = DesignerSheetName Then
                'Make a copy and put it at the end of the other worksheets
#Disable Warning BC42016
                WorkSheet.Copy(After:=ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count))
                'Return the new worksheet
                Return ExcelWorkBook.Sheets(ExcelWorkBook.Sheets.Count)
#Enable Warning BC42016
            End If
        Next
        Return Nothing
    End Function
    'Hide the designer worksheet to avoid confusion in data entry
    Public Sub HideDesignerWorkSheet(Optional ByVal DesignerSheetName As String = "Sheet1")
        Dim WorkSheet As Object
        For Each WorkSheet In ExcelWorkBook.Worksheets
            If WorkSheet.name = DesignerSheetName Then
#Disable Warning BC42016
                ' xlSheetVeryHidden keeps the sheet out of Excel's Unhide list, so only code can
                ' show it again.
                WorkSheet.Visible = Excel.XlSheetVisibility.xlSheetVeryHidden
#Enable Warning BC42016
                Exit For
            End If
        Next
    End Sub
    Public Sub CloseExcelWorksheet()
        mWorkSheet = Nothing
    End Sub
    'Sub to export one forecaster journal object to a worksheet.
    Public Sub ExportObjectData(ByVal SelectionIndex As Integer, ByVal ForecasterObject As PlanItem, ByVal SheetTitle As String, ByVal DataHeading As String)
        Dim CharFontSize As Integer
        Dim SaveCol As Integer
        Dim HdgEntryWidth() As Integer = {25, 25}
        ' A sheet titled SheetTitle is opened only when none is current. Otherwise the table goes
        ' below what the current sheet already holds.
        If mWorkSheet Is Nothing Then
            OpenExcelWorkSheet(SheetTitle)
        End If


        If ObjectRoutines.IsInstructionObject(ForecasterObject) Then
            'Instruction objects use a smaller heading font
            CharFontSize = 10
        Else
            CharFontSize = 12
            Row += 1 'Add an extra row before heading for all objects.
        End If
        SaveCol = mCol
        With mWorkSheet.Cells(Row, Col)
            .Value = DataHeading
            .HorizontalAlignment = Excel.Constants.xlBoth
            .Font.Bold = True
            .Font.Name = "Arial"
            .Font.Size = CharFontSize
        End With
        Row += 1 'Position to next row below the label
        'Set the initial table rows and colums
        R1 = mRow
        C1 = mCol
        'Create a heading for the two columns
        WriteToCells("  Item  ", "  Value  ")
        ForecasterObject.PopulateExcelWorkSheet()
        'Set the table widths, then format the table
        'Complete the table formatting by centering the columns and adding heading color and borders
        FormatTable(ForecasterObject, R1, C1, R2, C2, HdgEntryWidth)
        If SelectionIndex = 32 Then
            ExportManager.PopulateWorkSheetFromInstructions(ForecasterObject)
        End If
        ' Col is restored so the next object's table starts in the same column.
        Col = SaveCol
    End Sub

    'Sub to paste the tree graph image from the clipboard to an excel worksheet
    Public Sub PasteTreeGraph(ByRef TreeBitmap As Bitmap)
        'Get the excel worksheet to receive the tree graph
        WorkSheet = OpenExcelWorkSheet("Tree Graph")

        'Position the cursor in a visible location on the sheet
        Row += 2
        ' The paste lands at this selected cell. The bitmap replaces whatever was on the
        ' clipboard, and closing afterwards clears mWorkSheet so the next export opens a new
        ' sheet.
        WorkSheet.Cells(Row, Col + 1).select()

        'Put the tree graph bitmap into the clipboard
        Clipboard.SetDataObject(CType(TreeBitmap, System.Drawing.Bitmap))
        'Paste the picture at the current cursor location on the worksheet
        WorkSheet.paste()

        'Close the Tree Graph worksheet
        CloseExcelWorksheet()

    End Sub
    'Sub to format a table with borders, centered, and font adjustments
    Public Sub FormatTable(ByVal ForecasterObject As PlanItem, ByVal R1 As Integer, ByVal C1 As Integer, ByVal R2 As Integer, ByVal C2 As Integer, Optional ByVal ColWidth As Integer() = Nothing)

        'Next declare all other needed variables
        Dim HeadingInteriorColor As Integer
        Dim HeaderPatternColor As Integer
        Dim i As Integer
        Dim j As Integer

        ' The corner parameters hide the class fields of the same names, so the range formatted is
        ' the one passed in.
        If ObjectRoutines.IsInstructionObject(ForecasterObject) Then
            'Format the instruction header
            If ForecasterObject.IgnoreNow Then
                HeadingInteriorColor = 48
                HeaderPatternColor = 40
            Else
                HeadingInteriorColor = 48
                HeaderPatternColor = 15
            End If
        Else
            'Format the normal object table(single row entries and borders around entries)
            HeadingInteriorColor = 53
            HeaderPatternColor = 36
        End If

        'First center the data portion of the table
        For j = C1 To C2
            i = j - C1
            With mWorkSheet.Range(mWorkSheet.cells(R1, j), mWorkSheet.cells(R2, j))
                If ColWidth Is Nothing Then
                    .ColumnWidth = 30
                    .HorizontalAlignment = Excel.Constants.xlCenter
                ElseIf i < ColWidth.Length Then
                    ' Widths above 1000 are a flag: the width used is the value minus 1000, and
                    ' the column is justified instead of centered. For example 1011 gives
                    ' a justified column 11 wide, while 11 gives a centered one. Columns past the
                    ' end of the array, and every column when no array is passed, get width 30 and
                    ' are centered.
                    If (ColWidth(i) > 1000) Then
                        .ColumnWidth = ColWidth(i) - 1000
                        .HorizontalAlignment = Excel.XlHAlign.xlHAlignJustify
                    Else
                        .ColumnWidth = ColWidth(i)
                        .HorizontalAlignment = Excel.Constants.xlCenter
                    End If
                Else
                    .ColumnWidth = 30
                    .HorizontalAlignment = Excel.Constants.xlCenter
                End If
                .VerticalAlignment = Excel.Constants.xlCenter
            End With
        Next

        'Second format the table's heading
        'Put an interior pattern on the table's TOP heading.
        With mWorkSheet.Range(mWorkSheet.cells(R1, C1), mWorkSheet.cells(R1, C2))
            .HorizontalAlignment = Excel.Constants.xlCenter
            .Interior.Colorindex = HeadingInteriorColor
            .Interior.Pattern = Excel.Constants.xlBoth
            .Font.Colorindex = 2
            .Font.Bold = True
            .Font.Size = 10
            .WrapText = True
        End With


        'Color the rows below the heading
        With mWorkSheet.Range(mWorkSheet.cells(R1 + 1, C1), mWorkSheet.cells(R2, C2))
            .Interior.Colorindex = HeaderPatternColor
            .Interior.Pattern = Excel.Constants.xlBoth
            .WrapText = True
        End With

        'Put thin borders around and inside the table
        With mWorkSheet.Range(mWorkSheet.cells(R1, C1), mWorkSheet.cells(R2, C2)).Borders
            .Item(Excel.XlBordersIndex.xlEdgeLeft).LineStyle = Excel.XlLineStyle.xlContinuous
            .Item(Excel.XlBordersIndex.xlEdgeLeft).Weight = Excel.XlBorderWeight.xlThin
            .Item(Excel.XlBordersIndex.xlEdgeLeft).Colorindex = Excel.Constants.xlAutomatic
            .Item(Excel.XlBordersIndex.xlEdgeRight).LineStyle = Excel.XlLineStyle.xlContinuous
            .Item(Excel.XlBordersIndex.xlEdgeRight).Weight = Excel.XlBorderWeight.xlThin
            .Item(Excel.XlBordersIndex.xlEdgeRight).Colorindex = Excel.Constants.xlAutomatic
            .Item(Excel.XlBordersIndex.xlEdgeTop).LineStyle = Excel.XlLineStyle.xlContinuous
            .Item(Excel.XlBordersIndex.xlEdgeTop).Weight = Excel.XlBorderWeight.xlThin
            .Item(Excel.XlBordersIndex.xlEdgeTop).Colorindex = Excel.Constants.xlAutomatic
            .Item(Excel.XlBordersIndex.xlEdgeBottom).LineStyle = Excel.XlLineStyle.xlContinuous
            .Item(Excel.XlBordersIndex.xlEdgeBottom).Weight = Excel.XlBorderWeight.xlThin
            .Item(Excel.XlBordersIndex.xlEdgeBottom).Colorindex = Excel.Constants.xlAutomatic
            .Item(Excel.XlBordersIndex.xlInsideHorizontal).LineStyle = Excel.XlLineStyle.xlContinuous
            .Item(Excel.XlBordersIndex.xlInsideHorizontal).Weight = Excel.XlBorderWeight.xlThin
            .Item(Excel.XlBordersIndex.xlInsideHorizontal).Colorindex = Excel.Constants.xlAutomatic
            .Item(Excel.XlBordersIndex.xlInsideVertical).LineStyle = Excel.XlLineStyle.xlContinuous
            .Item(Excel.XlBordersIndex.xlInsideVertical).Weight = Excel.XlBorderWeight.xlThin
            .Item(Excel.XlBordersIndex.xlInsideVertical).Colorindex = Excel.Constants.xlAutomatic
        End With
    End Sub

    'Sub to write a series of tokens into individual cells on one excel row
    Public Sub WriteToCells(Optional ByVal Token1 As String = Nothing, Optional ByVal Token2 As String = Nothing, Optional ByVal Token3 As String = Nothing, Optional ByVal Token4 As String = Nothing, Optional ByVal Token5 As String = Nothing, Optional ByVal Token6 As String = Nothing, Optional ByVal Token7 As String = Nothing, Optional ByVal Token8 As String = Nothing, Optional ByVal Token9 As String = Nothing, Optional ByVal Token10 As String = Nothing, Optional ByVal Token11 As String = Nothing, Optional ByVal Token12 As String = Nothing, Optional ByVal Token13 As String = Nothing)
        'Set table end row to the current row
        R2 = mRow
        'Add a row of values to the current worksheet
        If Token1 Is Nothing Then
        Else
            ' R2 was just set to this row, so the table's last row follows each call. C2 ends at
            ' the column of the last token that is not Nothing. Nothing skips a cell and leaves it
            ' untouched, while an empty string is written. Row advances by one even when every
            ' token is Nothing.
            mWorkSheet.Cells(Row, Col + 0).Value = FormatToken(Token1)
            'Recalculate the table column end to last  column
            C2 = Col + 0
        End If

        If Token2 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 1).Value = FormatToken(Token2)
            'Recalculate the table column end to last  column
            C2 = Col + 1
        End If

        If Token3 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 2).Value = FormatToken(Token3)
            'Recalculate the table column end to last  column
            C2 = Col + 2
        End If

        If Token4 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 3).Value = FormatToken(Token4)
            'Recalculate the table column end to last  column
            C2 = Col + 3
        End If

        If Token5 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 4).Value = FormatToken(Token5)
            'Recalculate the table column end to last  column
            C2 = Col + 4
        End If

        If Token6 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 5).Value = FormatToken(Token6)
            'Recalculate the table column end to last  column
            C2 = Col + 5
        End If

        If Token7 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 6).Value = FormatToken(Token7)
            'Recalculate the table column end to last  column
            C2 = Col + 6
        End If

        If Token8 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 7).Value = FormatToken(Token8)
            'Recalculate the table column end to last  column
            C2 = Col + 7
        End If

        If Token9 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 8).Value = FormatToken(Token9)
            'Recalculate the table column end to last  column
            C2 = Col + 8
        End If

        If Token10 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 9).Value = FormatToken(Token10)
            'Recalculate the table column end to last column
            C2 = Col + 9
        End If

        If Token11 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 10).Value = FormatToken(Token11)
            'Recalculate the table column end to last column
            C2 = Col + 10
        End If

        If Token12 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 11).Value = FormatToken(Token12)
            'Recalculate the table column end to last column
            C2 = Col + 11
        End If

        If Token13 Is Nothing Then
        Else
            mWorkSheet.Cells(Row, Col + 12).Value = FormatToken(Token13)
            'Recalculate the table column end to last column
            C2 = Col + 12
        End If
        'Increment the Row property for the next output row
        Row += 1

        ' DoEvents lets the form repaint during long exports. It also lets other queued UI events
        ' run before the next row is written.
        System.Windows.Forms.Application.DoEvents()
    End Sub
    'Function to insure that tokens to be placed in an excel formula are properly formated
    Public Function FormatToken(ByVal Token As String) As String
        ' Excel would store the text True as a Boolean, so the exact text "True" gets a leading
        ' apostrophe to stay text. Any other value, "true" and "False" included, passes through
        ' unchanged.
        If Token = "True" Then
            Return "'True"
        Else
            ' Only CR+LF pairs are replaced with a space, keeping each value on one line. A lone
            ' CR or LF stays. A Nothing token throws here.
            Token = Token.Replace(vbCrLf, " ")
            Return Token
        End If

    End Function
    'Function to export a data grid of results data
    Public Sub ExportSelectedResultsDisplay(ByVal Selection As Integer, ByVal ForecasterObject As PlanItem, ByVal GridTitle1 As String, ByVal GridTitle2 As String, ByVal SheetTitle1 As String, ByVal SheetTitle2 As String)

        OpenExcelWorkSheet(SheetTitle1)
        ' PrintAreaColumns is reset before each grid, and ExportResultDisplay sets it from the
        ' grid's width.
        PrintAreaColumns = 0
        ' The grid starts at ExcelGridRow, below the space kept for the chart.
        Row = ExcelGridRow
        Col = 1
        'Set the label to initial row(0) and  column(2)
        With mWorkSheet.Cells(Row, Col)
            .Value = GridTitle1
            .HorizontalAlignment = Excel.Constants.xlBoth
            .Font.Bold = True
            .Font.Name = "Arial"
            .Font.Size = 12
        End With
        Row += 1 'Position to next row below the label
        'Based on the object type load the records into the worksheet.
        ExportResultsGrid(ForecasterObject, mWorkSheet)
        ' SheetTitle2 is replaced for withdrawal accounting, so the caller's value is not used in
        ' that case.
        If Selection = 2 Then  'Second grid for withdrawal accounting.
            SheetTitle2 = "Withdrawal Accounting"
            OpenExcelWorkSheet(SheetTitle2) 'We need to create two separate worksheets.
            PrintAreaColumns = 0
            ' ExcelGridRow * 2 - 9 puts this grid lower than the first: 22 gives row 35, and a
            ' designer sheet's 31 gives 53.
            Row = ExcelGridRow * 2 - 9
            Col = 1
            'Set the label to initial row(0) and  column(2)
            With mWorkSheet.Cells(Row, Col)
                .Value = GridTitle2
                .HorizontalAlignment = Excel.Constants.xlBoth
                .Font.Bold = True
                .Font.Name = "Arial"
                .Font.Size = 12
            End With
            Row += 1 'Position to next row below the label
            ExportJournalGrid(ForecasterObject, mWorkSheet)
        End If
        If Selection = 4 Then  'Show the journal file.
            'Based on the object type load the records into the worksheet.
            OpenExcelWorkSheet(SheetTitle2)
            PrintAreaColumns = 0
            ' Plan results start this grid at ExcelGridRow. Other objects start two rows below the
            ' sheet's opening output row.
            If ForecasterObject.ObjectType = "planresults" Then 'These sheets get their own worksheet 
                Row = ExcelGridRow
            Else
                Row += 2
            End If
            Col = 1
            'Set the label to initial row(0) and  column(2)
            With mWorkSheet.Cells(Row, Col)
                .Value = GridTitle2
                .HorizontalAlignment = Excel.Constants.xlBoth
                .Font.Bold = True
                .Font.Name = "Arial"
                .Font.Size = 12
            End With
            Row += 1 'Position to next row below the label
            ExportJournalGrid(ForecasterObject, mWorkSheet)
            Col = 1
        End If
    End Sub

    'Sub to export a withdrawal rule series table and its line chart to a worksheet
    Public Sub ExportWithdrawalRuleDisplays(ByVal ArrayOfSeriesData() As String, _
                                            ByVal WS As Excel.Worksheet, _
                                            ByVal ChartTitle As String, _
                                            ByVal LineChartTop As Integer, _
                                            ByVal TableFirstRow As Integer, _
                                            ByVal TableFirstCol As Integer)

        Dim ChartObject As Excel.ChartObject = Nothing
        Dim LineChart As Excel.Chart
        Dim Series As Excel.Series
        Dim TableRow As Integer
        Dim TableCol As Integer
        Dim j As Integer
        Dim LDelim As String
        Dim TableText() As String
        Dim Elements() As String
        Dim RowCount As Integer
        Dim ColumnCount As Integer
        Dim MaxEntry As Integer
        Dim TopOfChart As Integer
        Dim SeriesTitle As String = "90th Percentile"
        Dim SeriesTitle1 As String = "Median Value"
        Dim SeriesTitle2 As String = "10th Percentile"

        Try
            With WS
                TopOfChart = LineChartTop
                ' ChartObject is a fresh local, so every call adds a new chart 6 by 2.5 inches at
                ' LineChartTop.
                If ChartObject Is Nothing Then
                    ChartObject = CType(.ChartObjects, Excel.ChartObjects).Add(ExcelApp.InchesToPoints(0), TopOfChart, ExcelApp.InchesToPoints(6), ExcelApp.InchesToPoints(2.5))
                End If
                LineChart = ChartObject.Chart
                LDelim = vbTab
                'Set the initial excel data table row to plot from
                ExcelChartRow = TableFirstRow + 1
                TableRow = ExcelChartRow
                TableCol = TableFirstCol
                ParkCol = TableCol
                ColumnCount = 4
                ReDim TableText(ColumnCount)
                TableText(0) = "Year"
                TableText(1) = SeriesTitle
                TableText(2) = SeriesTitle1
                TableText(3) = SeriesTitle2
                'Load each array line into the excel worksheet chart table
                RowCount = 0
                Do
                    ' The first table row uses the fixed headings, and each later row takes the
                    ' array line before it. Each line must hold at least four tab-separated
                    ' fields: year, 90th percentile, median and 10th percentile.
                    If RowCount > 0 Then
                        Elements = Split(ArrayOfSeriesData(RowCount - 1), LDelim)
                        TableText(0) = Elements(0)
                        TableText(1) = Elements(1)
                        TableText(2) = Elements(2)
                        TableText(3) = Elements(3)
                    End If
                    For j = TableCol To TableCol + ColumnCount - 1
                        CType(.Cells(TableRow, j), Excel.Range).Value = TableText(j - TableCol)
                        'Center and set the initial width of the heading columns
                        If TableRow = ExcelChartRow Then
                            ' Clearing the top-left heading leaves that cell empty, so Excel takes
                            ' the first column as categories (the years) and the first row as
                            ' series names.
                            If j = TableCol Then
                                CType(.Cells(TableRow, j), Excel.Range).Clear()
                            End If
                            CType(.Cells(TableRow, j), Excel.Range).HorizontalAlignment = Excel.Constants.xlCenter
                            If j = TableCol Then
                                CType(.Columns(j), Excel.Range).ColumnWidth = 7
                            ElseIf j > TableCol Then
                                CType(.Columns(j), Excel.Range).ColumnWidth = 12
                            End If
                        End If
                    Next
                    ' The headings and elements 0 to UBound are written, so the table spans
                    ' UBound + 2 rows from ExcelChartRow. TableRow ends on the last of them, which
                    ' the SetSourceData range below relies on.
                    If RowCount = UBound(ArrayOfSeriesData) + 1 Then Exit Do
                    TableRow += 1
                    RowCount += 1
                    System.Windows.Forms.Application.DoEvents()
                Loop
                .Range("A1").Select()
                'Put the series table into the line chart
                LineChart.SetSourceData(.Range(.Cells(ExcelChartRow, TableCol), .Cells(TableRow, TableCol + ColumnCount - 1)))
                With LineChart
                    .ChartType = Excel.XlChartType.xlLine
                    .PlotBy = Excel.XlRowCol.xlColumns
                    .ChartArea.Interior.ColorIndex = 24
                    .PlotArea.Interior.ColorIndex = 2
                    .PlotArea.Border.ColorIndex = 2
                    .PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                    .PlotArea.Border.LineStyle = Excel.Constants.xlNone
                    ' Colors are chosen by series name, so they depend on the heading text written
                    ' into the table. Renaming a heading drops its styling.
                    For Each Series In CType(.SeriesCollection, Excel.SeriesCollection)
                        Select Case Series.Name
                            Case SeriesTitle
                                Series.Border.ColorIndex = 4
                                Series.Border.Weight = Excel.XlBorderWeight.xlMedium
                            Case SeriesTitle1
                                Series.Border.ColorIndex = 5
                                Series.Border.Weight = Excel.XlBorderWeight.xlThick
                            Case SeriesTitle2
                                Series.Border.ColorIndex = 3
                                Series.Border.Weight = Excel.XlBorderWeight.xlMedium
                        End Select
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    .HasTitle = True
                    .HasLegend = False
                    .ChartTitle.Characters.Text = ChartTitle
                    .ChartTitle.Characters.Font.Size = 12
                    Dim ValueAxis As Excel.Axis = .Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                    'Add display unit and label if apropriate for representation
                    If MaxEntry >= 9 Then
                        ValueAxis.DisplayUnit = Excel.XlDisplayUnit.xlThousands
                        ValueAxis.HasDisplayUnitLabel = True
                        ValueAxis.DisplayUnitLabel.Caption = "Thousands"
                    End If
                    ValueAxis.HasMajorGridlines = False
                    ValueAxis.TickLabels.NumberFormat = "###,###,###,##0"
                    ValueAxis = Nothing
                End With
                .Range("A1").Select()
            End With
        Catch FExcept As ForecasterException
            MyMsgBox(FExcept.Message, MsgBoxStyle.Exclamation, "Forecaster")
        Catch Ex As System.ApplicationException
            ExceptionManager.Publish(Ex)
            MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster")
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            If InDevEnv() Then
                MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name & vbCrLf & Ex.Message, MsgBoxStyle.Critical, "Forecaster")
            Else
                MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster")
            End If
        End Try
    End Sub

    'Function to export an instruction data grid to an excel worksheet
    Public Sub ExportResultDisplay(ByVal WS As Object, _
                                   ByVal ForecasterObject As PlanItem, _
                                   ByVal ArrayOfRows() As String, _
                                   ByVal GridType As Integer, _
                                   ByVal GridColumns As Integer, _
                                   ByVal LabelLines As Integer)

        Dim ChartObject As Object = Nothing
        Dim ExcelChart As Object
        Dim i As Integer
        Dim Row1 As Integer
        Dim GridTab() As String
        Dim j As Integer
        Dim LDelim As String = vbTab
        Dim LastCol As Integer
        Dim MaxEntry As Decimal
        Dim LineCount As Integer
        Dim Elements() As String
        Dim CandNCol As Integer
        Dim ColWidth() As Integer
        Dim ChartTableOffset As Integer = 5
        Dim ChartRow As Integer
        Dim ChartCol As Integer
        Dim ColumnCount As Integer

        Try

            'Set an extra column to the last output column so that a blank column separates multiple grid displays
            'Define start and end columns
            CandNCol = Col - 1
            LastCol = CandNCol + GridColumns
            PrintAreaColumns = LastCol
            ' i keeps the first table row for FormatTable, and Row1 ends on the last row written.
            ' The class Row is not advanced by this method.
            Row1 = Row
            i = Row1
            'Set vars for the next table row to be exported
            LineCount = 0
            Do
                GridTab = Split(ArrayOfRows(LineCount), LDelim)
                'Put this row's GridTab token(column) value into the proper column for this row
                For j = Col To LastCol
                    ' Fields beyond LastCol are dropped, and columns with no field in this line
                    ' are left blank.
                    If j - Col <= GridTab.Length - 1 Then
                        With WS.cells(Row1, j)
                            .Value = GridTab(j - Col)
                            ' Grid types 2 and 3 get two leading spaces in their third column.
                            If (GridType = 3 Or GridType = 2) And j - Col + 1 = 3 Then
                                .Value = "  " & .Value
                            End If
                        End With
                    End If
                Next
                ' ArrayOfRows(0) through its last element are written, one worksheet row each.
                If LineCount = ArrayOfRows.Length - 1 Then
                    Exit Do
                End If
                Row1 += 1
                LineCount += 1
                System.Windows.Forms.Application.DoEvents()
            Loop
            'Set our excel column format widths for different grids, including a blank column to separate tables from each other
            ColWidth = {7, 1010 + 1, 1010 + 1, 1010 + 1, 1010 + 1, 1010 + 1, 1010 + 1, 1010 + 1}
            ' Each array lists widths from the first table column on, and values over 1000 mark
            ' justified columns as FormatTable decodes them. ColWidth3 gives widths 7, 10 and 75,
            ' and ColWidth6 gives 62 and 13. ColWidth2 has no flagged entries, so every column is
            ' centered.
            Dim ColWidth4() As Integer = {7, 1010 + 1, 1010 + 1, 1010 + 1}
            Dim ColWidth3() As Integer = {7, 1010, 1010 + 1 + 64}
            Dim ColWidth2() As Integer = {7, 11, 11, 11, 11, 11, 11, 11}
            Dim ColWidth1() As Integer = {7, 14, 1064}
            Dim ColWidth5() As Integer = {14, 14, 10, 24, 14}
            Dim ColWidth6() As Integer = {1038 + 24, 13}

            Select Case GridType
                Case 1  'Format normal grid
                    FormatTable(ForecasterObject, i, CandNCol + 1, Row1, PrintAreaColumns, ColWidth)
                Case 2 'Format Withdrawal Accounting Grid
                    FormatTable(ForecasterObject, i, CandNCol + 1, Row1, PrintAreaColumns, ColWidth3)
                Case 3 'Format Personnel data grid
                    FormatTable(ForecasterObject, i, CandNCol + 1, Row1, PrintAreaColumns, ColWidth1)
                Case 4 'Formal Calculation grid
                    FormatTable(ForecasterObject, i, CandNCol + 1, Row1, PrintAreaColumns, ColWidth2)
                Case 5 'Monte Carlo Results grid
                    FormatTable(ForecasterObject, i, CandNCol + 1, Row1, PrintAreaColumns, ColWidth4)
                Case 6 'formath Monte Carlo Plot Result grid
                    FormatTable(ForecasterObject, i, CandNCol + 1, Row1, PrintAreaColumns, ColWidth5)
                Case 7 'Journal grid
                    FormatTable(ForecasterObject, i, CandNCol + 1, Row1, PrintAreaColumns, ColWidth6)
            End Select

            'Set the print area to the exported table
            WS.PageSetup.PrintArea = WS.Range(WS.Cells(1, 1), WS.Cells(Row1, PrintAreaColumns)).Address

            ' Grid type 2 stops here, with a table and print area but no chart. GoTo Carryon
            ' leaves the Try and ends the Sub.
            If GridType = 2 Then GoTo Carryon
            'Output the withdrawal rule displays
            If GridType = 7 Then
                Dim Title As String = "Yearly Net Living Expense Funding In Current Dollars"
                Dim LineTop As Integer = ChartTop
                ' Both withdrawal tables begin at row ExcelGridRow + 2, since
                ' ExportWithdrawalRuleDisplays adds one more row.
                Dim TableFirstRow As Integer = ExcelGridRow + 1
                ' The first table starts LastCol + 5, leaving four empty columns after the grid.
                Dim TableFirstCol As Integer = LastCol + ChartTableOffset
                'Pass in array 2
                ExportWithdrawalRuleDisplays(DisplayManager.WithdrawalRulesArray2, WS, Title, _
                                             LineTop, TableFirstRow, TableFirstCol)
                Title = "Yearly Portfolio Values In Current Dollars"
                ' The first chart is 2.5 inches (180 points) high, so 190 points puts the second
                ' one 10 points below it.
                LineTop = ChartTop + 190  'Chart plus spacing
                TableFirstRow = ExcelGridRow + 1
                ' The second table starts 9 columns further right: the 4 columns of the first
                ' table plus the 5-column gap.
                TableFirstCol = TableFirstCol + (4 + ChartTableOffset)
                'Pass in array 3
                ExportWithdrawalRuleDisplays(DisplayManager.WithdrawalRulesArray3, WS, Title, _
                                             LineTop, TableFirstRow, TableFirstCol)
                GoTo Carryon
            End If
            'Create the chart object on a worksheet without one
            If WS.ChartObjects.Count = 0 Then
                ' Only a sheet with no chart objects gets a new chart. Grid type 6 gets a 3 inch
                ' height (216 points) and the others 2.5 inches (180 points).
                Select Case GridType
                    Case 6
                        ChartObject = CType(WS.ChartObjects, Excel.ChartObjects).Add(ExcelApp.InchesToPoints(0), ChartTop, ExcelApp.InchesToPoints(6), ExcelApp.InchesToPoints(3.0))
                    Case Else
                        ChartObject = CType(WS.ChartObjects, Excel.ChartObjects).Add(ExcelApp.InchesToPoints(0), ChartTop, ExcelApp.InchesToPoints(6), ExcelApp.InchesToPoints(2.5))
                End Select
            Else
                ChartObject = WS.ChartObjects(1)
            End If
            ExcelChart = ChartObject.Chart

            'Set the initail excel data table row to plot from
            ExcelChartRow = ExcelGridRow + 1

            'Position the chart table to the right of the displayed grid
            ChartRow = ExcelChartRow
            ' The chart table starts LastCol + 5, so a grid ending in column 8 puts it in column
            ' 13. ParkCol records that column.
            ChartCol = LastCol + ChartTableOffset
            ParkCol = ChartCol
            If GridType = 3 Then
                'Count the nonzero values
                Dim NumCount As Integer = 0
                ' Only positive values become slices, so zero and negative entries are left out of
                ' both the table and the chart. The arrays below are declared with upper bound
                ' NumCount, one element more than the slices need.
                For I = 0 To PieChartData.GetUpperBound(0)
                    If PieChartData(I).DataPointValue > 0 Then
                        NumCount += 1
                    End If
                Next
                Dim myPointArray(NumCount) As String
                Dim mySliceArray(NumCount) As String
                Dim myColorIndexArray(NumCount) As Integer
                Dim mySortedIndex As Integer = 0
                For I = 0 To PieChartData.GetUpperBound(0)
                    If PieChartData(I).DataPointValue > 0 Then
                        ' The label carries the dollar amount and the legend text. ColorPieSlices
                        ' finds each slice's color by this exact text, so the table labels and
                        ' myPointArray must be built the same way.
                        myPointArray(mySortedIndex) = "$" & Format(PieChartData(I).DataPointValue, "###,###,###,##0") & "  " & PieChartData(I).DataPointLegend
                        mySliceArray(mySortedIndex) = Format(PieChartData(I).DataPointValue, "###,###,###,##0")
                        myColorIndexArray(mySortedIndex) = PieChartData(I).DataPointExcelColor
                        mySortedIndex += 1
                    End If
                Next
                'Bail out if no nonzero  values.
                If mySortedIndex < 1 Then
                    ' With nothing to plot only this message is written, and the chart object
                    ' added above gets no data.
                    WS.Cells(ChartRow / 2, 2).Value = "No Valid Numbers To Graph"
                    WS.Cells(ChartRow / 2, 2).Font.FontStyle = "Bold"
                Else
                    'The first line contains values for the chart range
                    WS.Cells(ChartRow - 1, ChartCol).Value = "Chart Data Range"
                    For i = 0 To mySortedIndex - 1
                        'Format the pie chart data table, one column per slice
                        WS.Cells(ChartRow, ChartCol + i).Value = myPointArray(i)
                        ' Labels go in row ChartRow and amounts in the row below, one column per
                        ' slice, which is why the pie is plotted by rows.
                        WS.Cells(ChartRow + 1, ChartCol + i).Value = mySliceArray(i)
                        WS.Columns(ChartCol + i).ColumnWidth = 20
                    Next
                    'Put the results pie chart into a Chart object
                    ExcelChart.SetSourceData(Source:=WS.Range(WS.Cells(ChartRow, ChartCol), WS.Cells(ChartRow + 1, ChartCol + mySortedIndex - 1)))
                    'Format the pie chart
                    With ExcelChart
                        .ChartType = Excel.XlChartType.xlPie
                        .ChartArea.Interior.ColorIndex = 24
                        .PlotArea.Interior.ColorIndex = 24
                        .PlotArea.Border.ColorIndex = 2
                        .PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                        .PlotArea.Border.LineStyle = Excel.Constants.xlNone
                        .PlotBy = Excel.XlRowCol.xlRows
                        .HasTitle = True
                        .HasLegend = True
                        .ChartTitle.Characters.text = "Estate Planning Results"
                        .ChartTitle.Characters.Font.Size = 12
                        'Show series values
                        .ApplyDataLabels(Type:=Excel.XlDataLabelsType.xlDataLabelsShowValue, _
                                         LegendKey:=True)

                    End With
                    'Make a string array of the text to display and an index array of the color index to use
                    Dim myPointName(mySortedIndex - 1) As String
                    Dim myColorIndex(mySortedIndex - 1) As Integer
                    For I = 0 To mySortedIndex - 1
                        myPointName(I) = myPointArray(I)
                        myColorIndex(I) = myColorIndexArray(I)
                    Next
                    'Display the pie slice colors region display
                    ColorPieSlices(ExcelChart, myPointName, myColorIndex)
                End If
            ElseIf GridType = 6 Then   ' format 6 monte carlo percent probabilities chart justs value and probability
                ColumnCount = 2
                Dim TableText(ColumnCount) As String
                TableText(0) = "Final Estate Value"
                TableText(1) = "Percent Probability"
                LineCount = 0
                Do
                    ' Only the second heading is written, so the table's top-left cell stays empty
                    ' and Excel uses the first column as categories.
                    If LineCount = 0 Then 'First display the column heading
                        WS.Cells(ChartRow, ChartCol + ColumnCount - 1).Value = TableText(1)
                    Else
                        ' Data lines take the probability from the fifth tab field, and the estate
                        ' value as the text before the first space of the fourth field.
                        Elements = Split(ArrayOfRows(LineCount), LDelim)
                        TableText(1) = Elements(4)
                        Elements = Split(Elements(3), " ")
                        TableText(0) = Elements(0)
                        'Display chart grid start column to +2 columns
                        For j = ChartCol To ChartCol + ColumnCount - 1
                            'Display the table data starting with the first row and first 2 columns
                            WS.Cells(ChartRow, j).Value = TableText(j - ChartCol)
                        Next
                    End If
                    If LineCount = UBound(ArrayOfRows) Then Exit Do
                    ChartRow += 1
                    LineCount += 1
                    System.Windows.Forms.Application.DoEvents()
                Loop
                'Put the results chart into a Chart object
                ExcelChart.SetSourceData(Source:=WS.Range(WS.Cells(ExcelChartRow, ChartCol), WS.Cells(ChartRow, ChartCol + 1)))

                'Format the column chart
                With ExcelChart
                    .ChartType = Excel.XlChartType.xlColumnClustered
                    .HasTitle = True
                    If GridType = 6 Then .ChartTitle.Characters.Text = "Percent Probability Of Estate Value - " & Format(ObjectRoutines.MonteCarloResults.ResultsCount, "") & " Trials"
                    If GridType = 7 Then .ChartTitle.Characters.Text = "Withdrawal Decision Rules Monte Carlo Results"
                    .ChartTitle.Characters.Font.Size = 12
                    .ChartTitle.Characters.Font.FontStyle = "Bold"
                    .HasLegend = True
                    ' HasLegend is set first so that a legend object exists to delete, and the
                    ' column chart ends up with no legend.
                    .Legend.Delete()
                    .ChartArea.Interior.ColorIndex = 24
                    .PlotArea.Interior.ColorIndex = 2
                End With
            Else
                'Load the array line into the excel worksheet chart table
                ColumnCount = 5
                Dim TableText(ColumnCount) As String
                TableText(0) = "Year"
                TableText(1) = "Balance"
                TableText(2) = "Additions"
                TableText(3) = "Other Payouts"
                TableText(4) = "Retiree Payout"
                'First set the table headings 
                LineCount = 0
                Do
                    'Place the data in the load line into the excel worksheet chart table
                    If LineCount > 0 Then
                        ' Lines after the heading row are split on tabs and mapped per grid type.
                        ' Types 2, 3 and 6 never reach this branch.
                        Elements = Split(ArrayOfRows(LineCount), LDelim)
                        Select Case GridType
                            Case 1
                                TableText(0) = Elements(0)
                                TableText(1) = Elements(7)
                                ' Grid type 1 sums fields 2 and 3 into Additions and fields 4 and
                                ' 5 into Other Payouts, so 1500 and 500 give "2000". CLng throws
                                ' on a field that is not numeric, and the Catch below reports it.
                                TableText(2) = Format(CLng(Elements(2)) + CLng(Elements(3)), "")
                                TableText(3) = Format(CLng(Elements(4)) + CLng(Elements(5)), "")
                                TableText(4) = Elements(6)
                            Case 2
                            Case 3
                            Case 4
                                TableText(0) = Elements(0)
                                TableText(1) = Elements(5)
                                TableText(2) = Elements(2)
                                TableText(3) = Elements(3)
                                TableText(4) = Elements(4)
                            Case 5
                                TableText(0) = Elements(0)
                                ' Grid type 5 writes a zero Balance, and fields 1 to 3 fill the
                                ' other three series.
                                TableText(1) = "0"
                                TableText(2) = Elements(1)
                                TableText(3) = Format(CLng(Elements(2)), "")
                                TableText(4) = Elements(3)
                            Case 6
                        End Select
                    End If
                    'Display the value unit grid
                    For j = ChartCol To ChartCol + ColumnCount - 1
                        'Display the table data starting with the first row and fist column
                        WS.Cells(ChartRow, j).Value = TableText(j - ChartCol)
                        'Center and  set the initial width of the heading columns
                        If ChartRow = ExcelChartRow Then
                            'Clear the year heading and center the top label
                            If j = ChartCol Then
                                ' The top-left cell is left empty so Excel reads the first column
                                ' as years and the first row as series names.
                                WS.Cells(ChartRow, j).Clear()
                            End If
                            WS.Cells(ChartRow, j).HorizontalAlignment = Excel.Constants.xlCenter
                            'Set the column width of the table to full grid spacing
                            If j = ChartCol Then
                                WS.Columns(j).ColumnWidth = 7
                            ElseIf j > ChartCol Then
                                WS.Columns(j).ColumnWidth = 12
                            End If
                        End If
                    Next
                    If LineCount = UBound(ArrayOfRows) Then Exit Do
                    ChartRow += 1
                    LineCount += 1
                    System.Windows.Forms.Application.DoEvents()
                Loop
                'Assume the first column of the array as the x axis
                'Display result set(s)
                WS.Range("A1").Select()
                'Put the results line graph into a Chart object
                ExcelChart.SetSourceData(Source:=WS.Range(WS.Cells(ExcelChartRow, ChartCol), WS.Cells(ChartRow, ChartCol + ColumnCount - 1)))
                'Format the chart table
                With ExcelChart
                    .ChartType = Excel.XlChartType.xlLine
                    .PlotBy = Excel.XlRowCol.xlColumns
                    .ChartArea.Interior.ColorIndex = 24
                    .PlotArea.Interior.ColorIndex = 2
                    .PlotArea.Border.ColorIndex = 2
                    .PlotArea.Border.Weight = Excel.XlBorderWeight.xlThin
                    .PlotArea.Border.LineStyle = Excel.Constants.xlNone
                    ' Series are styled by name, so these cases must match the headings in
                    ' TableText exactly.
                    For Each Series As Object In .SeriesCollection
                        Select Case CStr(Series.Name)
                            Case "Balance"
                                Series.Border.ColorIndex = 5
                                Series.Border.Weight = Excel.XlBorderWeight.xlThick
                            Case "Additions"
                                Series.Border.ColorIndex = 4
                                Series.Border.Weight = Excel.XlBorderWeight.xlMedium
                            Case "Other Payouts"
                                Series.Border.ColorIndex = 3
                                Series.Border.Weight = Excel.XlBorderWeight.xlMedium
                            Case "Retiree Payout"
                                Series.Border.ColorIndex = 44
                                Series.Border.Weight = Excel.XlBorderWeight.xlMedium
                        End Select
                        System.Windows.Forms.Application.DoEvents()
                    Next
                    .HasTitle = True
                    .HasLegend = True
                    .ChartTitle.Characters.text = ForecasterObject.Title
                    .ChartTitle.Characters.Font.Size = 12
                    Dim ValueAxis As Object
                    ValueAxis = .Axes(Excel.XlAxisType.xlValue, Excel.XlAxisGroup.xlPrimary)
                    'Add display unit and label if apropriate for representation
                    If MaxEntry >= 9 Then
                        ValueAxis.DisplayUnit = Excel.XlDisplayUnit.xlThousands
                        ValueAxis.HasDisplayUnitLabel = True
                        ValueAxis.DisplayUnitLabel.Caption = "Thousands"
                    End If
                    ValueAxis.HasMajorGridlines = False
                    ValueAxis.TickLabels.NumberFormat = "###,###,###,##0"
                    ValueAxis = Nothing
                    Dim RecordsForm As FormDisplay = DisplayManager.FindObjectsForm(ForecasterObject)
                    ' The four series are deleted from the highest index down. Deleting series 1
                    ' first would renumber the rest, and the later deletes would then remove the
                    ' wrong lines. Indices 1 to 4 follow the table columns Balance, Additions,
                    ' Other Payouts and Retiree Payout, and the display form's checkboxes decide
                    ' which lines stay.
                    If Not RecordsForm.CheckBoxLineRetireePayout.Checked Then
                        .SeriesCollection(4).Delete()
                    End If
                    If Not RecordsForm.CheckBoxLineOtherPayouts.Checked Then
                        .SeriesCollection(3).Delete()
                    End If
                    If Not RecordsForm.CheckBoxLineAdditions.Checked Then
                        .SeriesCollection(2).Delete()
                    End If
                    If Not RecordsForm.CheckBoxLineBalance.Checked Then
                        .SeriesCollection(1).Delete()
                    End If
                End With
            End If
            'Position to starting cell so that program presses a formated, selected page.
            WS.Range("A2").Select()
        Catch FExcept As ForecasterException
            MyMsgBox(FExcept.Message, MsgBoxStyle.Exclamation, "Forecaster")
        Catch Ex As System.ApplicationException
            ExceptionManager.Publish(Ex)
            MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster")
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            If InDevEnv() Then
                MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name & vbCrLf & Ex.Message, MsgBoxStyle.Critical, "Forecaster")
            Else
                MyMsgBox("Excel Operation Failed" & vbCrLf & "WorkSheet=" & WS.Name, MsgBoxStyle.Critical, "Forecaster")
            End If
        End Try
Carryon:
    End Sub
    ''' <summary>
    ''' Colors a pie chart's slices from parallel name and color arrays. Nothing is done when the
    ''' chart has more points than either array has entries.
    ''' </summary>
    Private Sub ColorPieSlices(ByVal myChart As Object, ByVal myPointName() As String, ByVal myColorIndex() As Integer)
        'save the point name so we can check for linked cell values and turn on data label to show if present
        Dim myPointLabel As String
        Dim myLabelText As String
        'Get total number of slices in chart(for loop)
        Dim myChartPointCount As Integer = myChart.SeriesCollection(1).Points.Count
        'First make sure we have points and colors to work with
        If myChartPointCount > UBound(myPointName) - LBound(myPointName) + 1 Or _
            myChartPointCount > UBound(myColorIndex) - LBound(myColorIndex) + 1 _
            Then

        Else
            ' Slices are matched by label text, not by position. Each point's label is switched to
            ' show its category, compared with myPointName, and given the color at the same index.
            ' A point whose text matches no entry keeps its color, and with duplicate texts the
            ' first entry wins. The label text saved beforehand is written back, as an empty
            ' string when the point had no label.
            For myChartPoint As Integer = 1 To myChartPointCount
                'Check if the data labels are turned on and save them if present
                If myChart.SeriesCollection(1).Points(myChartPoint).HasDataLabel = True Then
                    myPointLabel = myChart.SeriesCollection(1).Points(myChartPoint).DataLabel.text
                Else
                    myPointLabel = ""
                End If
                'Show the category label so the point text can be matched
                myChart.SeriesCollection(1).Points(myChartPoint).ApplyDataLabels _
                    (Type:=Excel.XlDataLabelsType.xlDataLabelsShowLabel, AutoText:=True)
                myLabelText = myChart.SeriesCollection(1).Points(myChartPoint).DataLabel.text
                'Now loop through saved chart data labels, if our text is found change to correct color
                For myPiePoint As Integer = 0 To myChartPointCount - 1
                    'We found our text, set new color value
                    If myLabelText = myPointName(myPiePoint) Then
                        'Update the graph color
                        myChart.SeriesCollection(1).Points(myChartPoint).Interior.ColorIndex = myColorIndex(myPiePoint)
                        Exit For
                    End If
                    System.Windows.Forms.Application.DoEvents()
                Next
                'Set original pie data label text back to linked cell value(if any)
                myChart.SeriesCollection(1).Points(myChartPoint).DataLabel.text = myPointLabel
            Next
        End If
    End Sub
    'Sub to reset a workbook to the active sheet by deleting all other worksheets
    Public Sub ResetWorkbook()
        ' DisplayAlerts is turned off so each Delete runs without a confirmation prompt. The
        ' Finally turns it back on even when a delete fails. The active sheet is kept because a
        ' workbook must keep at least one visible sheet.
        Try
            'Temporary turn off the Deletion alert message
            ExcelApp.DisplayAlerts = False
            'Delete all sheets except the active sheet

            Dim ws As Object
            For Each ws In ExcelWorkBook.Worksheets
                If ws IsNot ExcelApp.ActiveSheet Then
                    ws.Delete()
                End If
            Next
            'Delete the chart sheets
            For Each Chart As Excel.Chart In ExcelWorkBook.Charts
                ' Charts holds chart sheets only. Charts embedded in worksheets went with their
                ' sheets above.
                Chart.delete()
            Next
        Finally
            'Set the displayAlerts back on
            ExcelApp.DisplayAlerts = True
        End Try
    End Sub
    'Sub to set up a heading for an excel worksheet
    Public Sub SetupWorksheet(Optional ByVal xlSheet As Object = Nothing)

        ' Writes headings in A1:B1 and gives column 2 two decimals. CreateChart plots the region
        ' around A1.
        If xlSheet Is Nothing Then
            xlSheet = mWorkSheet
        End If
        With xlSheet.Cells(1, 1)
            .Formula = "AvgQty"
            .Font.Bold = True
        End With
        With xlSheet.Cells(1, 2)
            .Formula = "CategoryName"
            .Font.Bold = True
        End With
        xlSheet.Columns(1).AutoFit()
        With xlSheet.Columns(2)
            .NumberFormat = "0.00"
            .AutoFit()
        End With
    End Sub
    'Sub to plot the worksheet data on a 3D bar chart sheet
    Public Sub CreateChart(Optional ByVal xlSheet As Excel.Worksheet = Nothing, Optional ByVal xlChart As Excel.Chart = Nothing)

        Dim Totals As Excel.Range

        If xlSheet Is Nothing Then xlSheet = mWorkSheet
        If xlChart Is Nothing Then
            ' A new chart sheet is added after xlSheet.
            xlChart = CType(ExcelWorkBook.Charts.Add(After:=xlSheet), Excel.Chart)
        End If
        Totals = xlSheet.Cells(1, 1)

        ' The chart plots the CurrentRegion of A1, the block of filled cells joined to it.
        xlChart.ChartWizard(Totals.CurrentRegion, Excel.Constants.xl3DBar, , Excel.XlRowCol.xlColumns, 1, 1, False, xlSheet.Name)
        ' Chart sheets share names with worksheets, so this name must not already exist. The sheet
        ' name plus these 6 characters must also fit Excel's 31-character limit.
        xlChart.Name = xlSheet.Name & " Chart"
        With CType(xlChart.ChartGroups(1), Excel.ChartGroup)
            .GapWidth = 20
            .VaryByCategories = True
        End With
        With xlChart.ChartTitle
            .Font.Size = 16
            .Shadow = True
            .Border.LineStyle = Excel.Constants.xlBoth
        End With
    End Sub

    ''' <summary>
    ''' Set journal style worksheet paramters(Printarea, chart ranges ection.
    ''' </summary>
    ''' <param name="ForecasterObject">The object with displayable data in its journal array</param>
    ''' <param name="ExcelWorkSheet">The worksheet object for the displya</param>
    Private Sub ExportJournalGrid(ByVal ForecasterObject As PlanItem, ByRef ExcelWorkSheet As Object)
        ' Journal grids by object type: account-like items use type 2 with 3 columns, and plan
        ' results use type 3. Monte Carlo results use type 6 with 5 columns, and decision rule
        ' results use type 7 with 2. Summary, person and params write nothing.
        Select Case ForecasterObject.ObjectType
            Case "summary"
            Case "account", "annuity", "insurance", "ira", "pension"
                'Make the first table a typical object grid
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 2, 3,
                                    1)
            Case "person"
            Case "params"
            Case "planresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 3, 3,
                                    1)

            Case "montecarloresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.JournalArray, 6, 5,
                                        1)
            Case "decisionrulesresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.TransactionRecords, 7, 2,
                                    1)

        End Select

    End Sub
    
    ''' <summary>
    ''' Set worksheet style parameters for each displayed object(PrintArea, Chart Ranges, and Tables) 
    ''' </summary>
    ''' <param name="ForecasterObject">The object with displayable data in its calculation results records array</param>
    ''' <param name="ExcelWorkSheet">The worksheet object for the displya</param>
    Private Sub ExportResultsGrid(ByVal ForecasterObject As PlanItem, ByRef ExcelWorkSheet As Object)
        ' Results grids by object type: account-like items use type 1 with 8 columns, and pensions
        ' use type 5 with 4. Plan results use type 4 with 6, and both result kinds use type 6 with
        ' 5. Summary, person and params write nothing.
        Select Case ForecasterObject.ObjectType
            Case "summary"
            Case "account", "annuity", "insurance", "ira"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.YearEndRecords, 1, 8,
                                    1)
            Case "pension"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.YearEndRecords, 5, 4,
                                    1)
            Case "person"
            Case "params"
            Case "planresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.CalculationResults, 4, 6,
                                    1)

            Case "montecarloresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.JournalArray, 6, 5,
                                        1)
            Case "decisionrulesresults"
                ExportResultDisplay(ExcelWorkSheet, ForecasterObject, ForecasterObject.JournalArray, 6, 5,
                                        1)
        End Select

    End Sub

End Class
