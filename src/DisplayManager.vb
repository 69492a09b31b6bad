Imports System.Math
Imports SoftwareFX.Chartfx.Lite

''' <summary>
''' Keeps one shared set of result windows, their Windows-menu entries and the cascade positions.
''' All state is Shared, so only one set exists at a time.
''' </summary>
Friend Class DisplayManager
    ''' <summary>
    ''' Nothing means no display windows are registered. The close routines set it back to Nothing
    ''' once the last window is gone.
    ''' </summary>
    Private Shared DisplayCollection As Collection = Nothing
    Private Shared MIDIparent As FormMDI
    Private Shared WindowsMenu As ToolStripMenuItem
    Private Shared Tss As ToolStripSeparator
    Private Shared xLoc, yLoc As Integer
    Private Shared xSelectedLoc, ySelectedLoc As Integer
    Public Shared WithdrawalRulesArray2() As String
    Public Shared WithdrawalRulesArray3() As String

    ''' <summary>
    ''' Returns the first registered display whose DisplayObject equals the given item. Returns
    ''' Nothing when no collection exists or nothing matches.
    ''' </summary>
    Public Shared Function FindObjectsForm(ByVal ForecasterObject As PlanItem) As FormDisplay
        ' This function looks in the collection of debug objects until it finds the debug object
        ' that matches the forecaster object. Return value is the debug form.
        ' ---------------------------------------------------------------------------------------
        Dim Display1 As FormDisplay = Nothing

        If Not DisplayCollection Is Nothing Then
            For Each Display1 In DisplayCollection
                If Display1.DisplayObject.Equals(ForecasterObject) Then Return Display1
            Next Display1
        End If
        Return Nothing  ' If debug form cannot be determined, return nothing
    End Function
    ''' <summary>
    ''' At most one withdrawal-rules window is kept. An existing one is only replotted, and a menu
    ''' item is built only for a new window.
    ''' </summary>
    Public Shared Sub SetupDecisionRulesWindow(ByRef DecisionRulesResultsObject As PlanItem)
        Dim Display1 As FormDisplay

        If Not DisplayCollection Is Nothing Then
            For Each Display1 In DisplayCollection
                If Display1.DisplayObject.ObjectType = "decisionrulesresults" Then
                    Display1.PlotObjectData()
                    Return
                End If
            Next
        End If

        ' Needs DisplayCollection, MIDIparent and WindowsMenu already set by
        ' OpenAllCalculationDisplays.
        Display1 = OpenOneCalculationDisplay(DecisionRulesResultsObject)
        BuildOneWindowMenu(Display1)
    End Sub
    ''' <summary>
    ''' Return immediately after closing, because the close removes the entry from the collection
    ''' being enumerated.
    ''' </summary>
    Public Shared Sub RemoveDecisionRulesWindow()
        Dim Display1 As FormDisplay

        If Not DisplayCollection Is Nothing Then
            For Each Display1 In DisplayCollection
                If Display1.DisplayObject.ObjectType = "decisionrulesresults" Then
                    ' Passing True closes and disposes the form as well as unregistering it.
                    CloseOneCalculationDisplay(Display1, True)
                    Return
                End If
            Next
        End If
    End Sub
    ''' <summary>
    ''' At most one Monte Carlo window is kept. An existing one is only replotted.
    ''' </summary>
    Public Shared Sub SetupMonteCarloResultsWindow(ByRef MonteCarloResultsObject As PlanItem)
        Dim Display1 As FormDisplay

        If Not DisplayCollection Is Nothing Then
            For Each Display1 In DisplayCollection
                If Display1.DisplayObject.ObjectType = "montecarloresults" Then
                    Display1.PlotObjectData()
                    Exit Sub
                End If
            Next
        End If

        Display1 = OpenOneCalculationDisplay(MonteCarloResultsObject)
        BuildOneWindowMenu(Display1)
    End Sub
    Public Shared Sub RemoveMonteCarloResultsWindow()
        Dim Display1 As FormDisplay

        ' Build a collection of all displays
        '-----------------------------------------------
        If Not DisplayCollection Is Nothing Then
            For Each Display1 In DisplayCollection
                If Display1.DisplayObject.ObjectType = "montecarloresults" Then
                    CloseOneCalculationDisplay(Display1, True)
                    Exit Sub
                End If
            Next
        End If

    End Sub
    ''' <summary>
    ''' Returns True only when every window has opened and the menu is built. Any exception is
    ''' reported in a message box, and the function then returns False.
    ''' </summary>
    Public Shared Function OpenAllCalculationDisplays(ByVal myMIDIparent As FormMDI, ByVal TheWindowsMenu As ToolStripMenuItem) As Boolean

        ' This routine opens a display form for each investment account. The form is sized 50% of
        ' the screen.

        ' The plan results are presented on one other larger form which displays in the upper left of the screen.
        ' ---------------------------------------------------------------------------------------------------

        OpenAllCalculationDisplays = False
        Try
            ' The outline window is not restored here because it is reset to the normal state and
            ' repositioned just below.
            CloseAllCalculationDisplays(DoRestoreWindow:=False)
            ModuleUIPersistence.BlockOutlineSaves = True        ' Begin blocking outline window saves
            ' if window is minimized or maximized, make it normal and set to 0,0 so that
            ' minimizing and maximizing work properly.
            If MDIChildOutline.WindowState <> FormWindowState.Normal Then
                MDIChildOutline.WindowState = FormWindowState.Normal
                MDIChildOutline.SetLocation(0, 0)
            End If
            ' Account windows cascade from one WindowOffset below and right of the outline window.
            ' With the outline at 0,0 and an offset of 20, they go at 20,20, then 40,40, and so
            ' on.
            xLoc = MDIChildOutline.Left
            yLoc = MDIChildOutline.Top
            xLoc = xLoc + Globals.WindowOffset
            yLoc = yLoc + Globals.WindowOffset
            ' Windows picked from the menu use a separate cascade origin. With an offset of 20,
            ' that origin is 30,50.
            xSelectedLoc = CInt(Globals.WindowOffset * 1.5)
            ySelectedLoc = CInt(Globals.WindowOffset * 2.5)
            MIDIparent = myMIDIparent
            WindowsMenu = TheWindowsMenu

            ' Instantiate the new collection of display forms
            '------------------------------------------------
            DisplayCollection = New Collection

            ' Insurance
            '-------------
            OpenDisplays(Insurances)

            ' Annuities
            '----------------
            OpenDisplays(Annuities)

            ' Pension
            '-------------
            OpenDisplays(Pensions)

            ' IRA
            '-----
            OpenDisplays(IRAs)

            ' Investments
            '-------------
            OpenDisplays(Accounts)

            ' Open the Plan Results Display Form and add sub-menu item
            '-------------------------------------------------------------------------------------
            OpenOneCalculationDisplay(PlanResults)

            ' Menu items are built only after every window is open, in collection order, after a
            ' separator.
            BuildWindowsMenus()

            OpenAllCalculationDisplays = True
            ModuleUIPersistence.BlockOutlineSaves = False        ' stop blocking outline window saves

        Catch myForecasterException As ForecasterException
            ' The inner exception message is shown first, then the outer one.
            Dim myMSG As String = myForecasterException.Message
            If Not myForecasterException.InnerException Is Nothing Then
                myMSG = myForecasterException.InnerException.Message & ControlChars.NewLine & myMSG
            End If

            ' Handle Forecaster exceptions here...
            MyMsgBox(myMSG,
                    MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ErrorObject As ApplicationException
            ' If unrecoverable error occurs, display error information and abort run.
            ' ------------------------------------------------------------------------
            ExceptionManager.Publish(ErrorObject)
            ' The numbered tag in the message tells which catch block reported the error.
            MyMsgBox(ErrorObject.Message & ControlChars.NewLine & ControlChars.NewLine & "1. OpenAllCalculationDisplays",
                    MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ErrorObject As Exception
            ' If unrecoverable error occurs, display error information and abort run.
            ' ------------------------------------------------------------------------
            ExceptionManager.Publish(ErrorObject)
            MyMsgBox(ErrorObject.Message & ControlChars.NewLine & ControlChars.NewLine & "1. OpenAllCalculationDisplays",
                    MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Function
    ''' <summary>
    ''' A Nothing or empty item collection opens no windows.
    ''' </summary>
    Private Shared Sub OpenDisplays(ByVal Collection1 As PlanItem)

        Dim Loopc As Integer
        Dim Object1 As PlanItem

        If Collection1 Is Nothing Then Exit Sub
        If Collection1.Count = 0 Then
            Collection1 = Nothing
            Exit Sub
        End If

        ' Items are opened from last to first. The first item is shown last, takes the furthest
        ' cascade position and ends up above the others.
        For Loopc = Collection1.Count To 1 Step -1
            Object1 = Collection1.Item(Loopc)
            OpenOneCalculationDisplay(Object1)
        Next Loopc

    End Sub
    ''' <summary>
    ''' Places, registers, shows and plots one display, then returns it so the caller can add a menu
    ''' item.
    ''' </summary>
    Private Shared Function OpenOneCalculationDisplay(ByVal Object1 As PlanItem) As FormDisplay
        Dim Display1 As New FormDisplay

        ' Set the location of the displays. For accounts, set location 
        ' based on a cummulative offset for each successive display.
        ' For the results display, place in the fixed upper left corner of the MDI.
        '------------------------------------------------------------------------------
        If Object1.ObjectType = "montecarloresults" Then
            ' The / operator divides as a floating-point value, and CInt rounds halves to even. An
            ' offset of 15 gives 8, and an offset of 25 gives 12.
            Display1.LeftLocation = CInt(Globals.WindowOffset / 2)
            Display1.TopLocation = CInt(Globals.WindowOffset * 1.5)
            ' The title is written onto the plan item itself, so every later reader of Title sees
            ' it.
            If RunningMarketSim Then
                Object1.Title = "Market Simulation"
            End If
        ElseIf Object1.ObjectType = "decisionrulesresults" Then
            ' The withdrawal-rules window sits one WindowOffset further down and right than the
            ' Monte Carlo window. With an offset of 20, that is 30,50 against 10,30.
            Display1.LeftLocation = CInt(Globals.WindowOffset / 2 + Globals.WindowOffset)
            Display1.TopLocation = CInt(Globals.WindowOffset * 1.5 + Globals.WindowOffset)
            Object1.Title = "Withdrawal Rules"
        Else
            Display1.LeftLocation = xLoc
            Display1.TopLocation = yLoc
            ' Only account and plan windows advance the shared cascade. The two results windows
            ' use fixed spots.
            xLoc = xLoc + Globals.WindowOffset
            yLoc = yLoc + Globals.WindowOffset
        End If

        ' Assign parent MDI, add the instantiated display form 
        ' to the collection, and show the display form.
        ' --------------------------------------------------
        Display1.MDIParent = MIDIparent
        Display1.DisplayObject = Object1   'MDI as paren MUST be set before assigning this property.
        DisplayCollection.Add(Display1)
        System.Windows.Forms.Application.DoEvents()         ' MUST do before .show
        Display1.Show()
        System.Windows.Forms.Application.DoEvents()         ' MUST do for plot to work
        ' Plotting happens after Show and the second DoEvents.
        Display1.PlotObjectData()
        Return Display1
    End Function
    Public Shared Sub CloseAllCalculationDisplays(ByVal DoRestoreWindow As Boolean)

        ' This routine closes all calculation display forms by going through
        ' the display collection.
        ' -----------------------------------------------------------------------

        Dim Display1 As FormDisplay = Nothing
        Dim Loopc As Integer
        ' The forms are copied into this list first so the close loop does not enumerate
        ' DisplayCollection itself.
        Dim myArray As New ArrayList     ' Dynamic array to hold the objects to be closed
        '--------------------------------------------------------------------------------

        ' Delete the windows seperator if it exists
        ' -------------------------------------------
        If Not Tss Is Nothing Then
            ' Tss is only ever created in BuildWindowsMenus, which also needs WindowsMenu, so
            ' WindowsMenu is set whenever Tss exists.
            WindowsMenu.DropDownItems.Remove(Tss)
            Tss = Nothing
        End If

        ' Process the collection to find the objects to be closed and add them to the array
        ' ----------------------------------------------------------------------------------
        If Not DisplayCollection Is Nothing Then        ' If a collection exists
            ' An empty collection is dropped and the routine exits early, so the outline window is
            ' not restored in that case.
            If DisplayCollection.Count = 0 Then
                DisplayCollection = Nothing
                Exit Sub
            End If
            If Not DisplayCollection Is Nothing Then    ' If collection has members
                If DisplayCollection.Count > 0 Then
                    For Each Display1 In DisplayCollection
                        myArray.Add(Display1)                '   then add displayform to be closed array
                    Next Display1
                    For Loopc = 0 To myArray.Count - 1
                        ' This is a late-bound call on an ArrayList element, so it relies on
                        ' Option Strict being off.
                        myArray(Loopc).Close()
                    Next
                End If
            End If

            If Not DisplayCollection Is Nothing Then    ' Delete the collection
                If DisplayCollection.Count > 0 Then DisplayCollection.Clear()
                DisplayCollection = Nothing
            End If

            ' The outline window is restored only when there were windows to close.
            If DoRestoreWindow = True Then RestoreWindow(MDIChildOutline, MDIChildOutline.WorkingAreaValue)
        End If
    End Sub
    ''' <summary>
    ''' Unregisters one display by removing its print, export and window menu items. It closes and
    ''' disposes the form only when DoClose is True. It also tidies up when only a results window or
    ''' nothing is left.
    ''' </summary>
    Public Shared Sub CloseOneCalculationDisplay(ByVal Display1 As FormDisplay, Optional ByVal DoClose As Boolean = False)

        Dim Loopc As Integer
        ' This routine handles all details when any calculation display form is closed.
        ' It handles closing the collection, the window menu and the debug menu.
        '----------------------------------------------------------------------------

        Try
            If DisplayCollection Is Nothing Then Exit Sub       ' If no collection can be found, exit.

            ' DisplayCollection is a VB Collection, so indexes run from 1 to Count. Exit For after
            ' Remove is required because the count shrinks and later indexes shift down.
            For Loopc = 1 To DisplayCollection.Count        ' Loop through the display collection
                If DisplayCollection.Item(Loopc) Is Display1 Then

                    PrintManager.RemovePrintMenu(Display1.DisplayObject)    ' Remove the print menu
                    ExportManager.RemoveExportMenu(Display1.DisplayObject)  ' Remove the export menu
                    WindowsMenu.DropDownItems.Remove(DisplayCollection.Item(Loopc).Tsmi)   ' Remove the window menu item
                    If DoClose Then
                        ' The flag is set before Close so it is already in place while the form
                        ' closes.
                        Display1.ProgramIsClosingForm = True
                        Display1.Close()                                    ' Close the form
                        Display1.Dispose()
                    End If
                    DisplayCollection.Remove(Loopc)                         ' Remove object from collection
                    Exit For
                End If
            Next

            ' CHECK TO SEE IF CLOSED WINDOW IS THE LAST ONE. IF YES, ALL MUST BE CLOSED RESULTS WINDOW.
            '------------------------------------------------------------------------------------------
            If Not DisplayCollection Is Nothing Then
                ' The recursive call below removes this last window and then runs the
                ' empty-collection clean-up itself, leaving DisplayCollection as Nothing, so the
                ' block after this one is skipped on the way back out.
                If DisplayCollection.Count = 1 Then     ' If the only window remaining is the Results Window,
                    Dim Display2 As FormDisplay
                    Display2 = CType(DisplayCollection.Item(1), FormDisplay)

                    ' Only a Monte Carlo or withdrawal-rules window is closed automatically when
                    ' it is the last one left; a lone account window stays open.
                    If Display2.DisplayObject.ObjectType = "montecarloresults" Then
                        CloseOneCalculationDisplay(Display2, True)      ' Close the results window
                        ' Once the last results window closes, its run command is disabled.
                        MDIChildOutline.RunMonteCarloToolStripMenuItem.Enabled = False          ' Disable future Monte Carlo runs
                        MDIChildOutline.RunMonteCarloToolStripButton.Enabled = False
                    End If

                    If Display2.DisplayObject.ObjectType = "decisionrulesresults" Then
                        CloseOneCalculationDisplay(Display2, True)      ' Close the results window
                        MDIChildOutline.DecisionRulesToolStripButton.Enabled = False        ' Disable future Decision Rules runs
                    End If

                End If
            End If

            If Not DisplayCollection Is Nothing Then
                ' When the last window is gone, the separator is removed, the collection is
                ' dropped and every results command is disabled.
                If DisplayCollection.Count = 0 Then

                    If Not Tss Is Nothing Then                  ' Remove window seperator
                        WindowsMenu.DropDownItems.Remove(Tss)
                        Tss = Nothing
                    End If
                    DisplayCollection = Nothing

                    MDIChildOutline.RunMonteCarloToolStripMenuItem.Enabled = False
                    MDIChildOutline.RunMonteCarloToolStripButton.Enabled = False
                    MDIChildOutline.DecisionRulesToolStripButton.Enabled = False
                End If
            End If

        Catch myForecasterException As ForecasterException
            Dim myMSG As String = myForecasterException.Message
            If Not myForecasterException.InnerException Is Nothing Then
                myMSG = myForecasterException.InnerException.Message & ControlChars.NewLine & myMSG
            End If

            ' Handle Forecaster exceptions here...
            MyMsgBox(myMSG,
                     MsgBoxStyle.Exclamation, "Forecaster",
                     MessageBoxButtons.OK)
        Catch ErrorObject As ApplicationException
            ' If unrecoverable error occurs, display error information and abort run.
            ' ------------------------------------------------------------------------
            ExceptionManager.Publish(ErrorObject)
            MyMsgBox(ErrorObject.Message & ControlChars.NewLine & ControlChars.NewLine & "1. CloseOneCalculationDisplay",
                     MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ErrorObject As Exception
            ' If unrecoverable error occurs, display error information and abort run.
            ' ------------------------------------------------------------------------
            ExceptionManager.Publish(ErrorObject)
            MyMsgBox(ErrorObject.Message & ControlChars.NewLine & ControlChars.NewLine & "2. CloseOneCalculationDisplay",
                     MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
#Region "Populate Grid"
    ''' <summary>
    ''' Row 0 of myArray holds tab-delimited headings, and each later row holds tab-delimited cells.
    ''' GridType chooses widths and alignment through DetermineColWidth.
    ''' </summary>
    Public Shared Sub PopulateGrid(ByRef DataGrid As DataGridView, ByVal GridType As Integer, ByVal myArray() As String)
        ' This routine handles populating any grid, thus the generic grid name "DataGrid".
        ' This routine is fairly generic having the grid type as a variable, but there
        ' are some unique routines for different grid types.
        ' ------------------------------------------------------------------------------------------------------------------
        Dim BigString As String
        Dim Column As String
        Dim Loopc As Integer
        Dim ColCount As Integer
        Dim Point1, Point2 As Integer
        Dim ColAlign, ColWidth As Integer

        Try
            ' Temporary test code
            If GridType = 3 Then
                GridType = 3
            End If

            ' ----------------- RESET THE GRID -----------------
            With DataGrid
                .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
                ' The grid stays hidden while it is rebuilt.
                .Visible = False
                ' Setting ColumnCount to 0 removes the previous columns before new ones are added.
                .ColumnCount = 0
                .DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleCenter

                ' If calculations not yet done, then no data is available to be displayed
                If Not CalculationDone Then
                    If GridType = 2 Or GridType = 3 Then
                        ' ReDim(2) gives three slots. Slot 2 stays Nothing, and the row loop below
                        ' turns it into an empty row.
                        ReDim myArray(2)
                        myArray(0) = "Year" & vbTab & "Amount" & vbTab & "Event"
                        myArray(1) = "N/A" & vbTab & "N/A" & vbTab & "Calculation data not available. Calculate the plan results to see data."
                    End If
                End If

                ' ----------------- SET COLUMN WIDTHS AND ALIGNMENTS and HEADINGS
                BigString = myArray(0) & vbTab
                ColCount = 1
                Point1 = 0
                Point2 = InStr(Point1 + 1, BigString, vbTab)
                ' InStr returns 0 when no tab is left, which ends the loop. If the heading row
                ' starts with a tab, InStr returns 1 and no columns are created at all. Empty
                ' headings later in the row still produce columns.
                Do While Point2 > 1
                    ' Mid is 1-based. With Point1 = 0 and Point2 = 5, this takes characters 1 to
                    ' 4, which is "Year".
                    Column = Mid(BigString, Point1 + 1, Point2 - Point1 - 1)        ' Extract the tab delimited column heading
                    DetermineColWidth(GridType, ColCount, ColAlign, ColWidth)
                    ' The column Name is its 1-based number as a string, which is how
                    ' Columns.Item(CStr(ColCount)) finds it on the next lines.
                    .Columns.Add(CStr(ColCount), Column)
                    .Columns.Item(CStr(ColCount)).HeaderText = Column
                    .Columns.Item(CStr(ColCount)).Resizable = DataGridViewTriState.True
                    .Columns.Item(CStr(ColCount)).Width = ColWidth
                    ' MinimumWidth equals the starting width, so ResizeColWidths uses it as the
                    ' column's proportional weight.
                    .Columns.Item(CStr(ColCount)).MinimumWidth = ColWidth
                    ' ColAlign 2 keeps the MiddleCenter default set above.
                    If ColAlign = 0 Then
                        .Columns.Item(CStr(ColCount)).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleLeft
                    ElseIf ColAlign = 1 Then
                        .Columns.Item(CStr(ColCount)).DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    End If

                    ColCount = ColCount + 1
                    Point1 = Point2
                    Point2 = InStr(Point1 + 1, BigString, vbTab)
                Loop

                ' ----------------- SET COL HEADINGS ALTERNATIVE
                ResizeColWidths(DataGrid)

                ' Auto-size is switched off before the height is set, so the 23-pixel floor sticks
                ' instead of being recalculated.
                If .ColumnHeadersHeight < 23 Then
                    .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.DisableResizing
                    .ColumnHeadersHeight = 23
                End If

                ' ----------------- LOAD DATA ROWS
                With .Rows
                    Dim Values() As String
                    ' Row 0 holds the headings, so data starts at index 1. An array with only a
                    ' heading row loads no rows.
                    For Loopc = 1 To UBound(myArray)
                        ' The trailing tab makes Split return at least two elements, so Values(1)
                        ' always exists even for a one-field row. For example, "1990" splits into
                        ' "1990" and "".
                        BigString = myArray(Loopc) & vbTab
                        Values = Split(BigString, vbTab)
                        ' A row whose first two fields are both "0" is shown with those two cells
                        ' blank.
                        If Values(0) = "0" And Values(1) = "0" Then
                            Values(0) = ""
                            Values(1) = ""
                        End If
                        ' Mono's grid, unlike .NET's, fails on a value past the last column
                        ' instead of ignoring it, so the spare one from the trailing tab is dropped.
                        If UBound(Values) >= DataGrid.ColumnCount Then ReDim Preserve Values(DataGrid.ColumnCount - 1)
                        .Add(Values)     'OBJECT ARRAY
                    Next Loopc
                End With

                ' ----------------- SET SCROLL BARS
                .ScrollBars = ScrollBars.Vertical

                ' ----------------- SHOW THE GRID
                .Visible = True
            End With

        Catch myForecasterException As ForecasterException
            ' Only the outer message reaches the message box below.
            Dim myMSG As String = myForecasterException.Message
            If Not myForecasterException.InnerException Is Nothing Then
                myMSG = myForecasterException.InnerException.Message & ControlChars.NewLine & myMSG
            End If

            ' Handle Forecaster exceptions here...
            ShowMsgBox(myForecasterException.Message, Windows.Forms.MessageBoxIcon.Warning, "Forecaster", MessageBoxButtons.OK)
        Catch ErrorObject As ApplicationException
            ' If unrecoverable error occurs, display error information and abort run.
            ' ------------------------------------------------------------------------
            ExceptionManager.Publish(ErrorObject)
            ShowMsgBox(ErrorObject.Message, Windows.Forms.MessageBoxIcon.Warning, "Forecaster", MessageBoxButtons.OK)
        Catch ErrorObject As Exception
            ' If unrecoverable error occurs, display error information and abort run.
            ' ------------------------------------------------------------------------
            ExceptionManager.Publish(ErrorObject)
            ShowMsgBox(ErrorObject.Message, Windows.Forms.MessageBoxIcon.Warning, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    Public Shared Sub ResizeColWidths(ByRef DataGrid As DataGridView)

        ' This Static flag is one value shared by every grid that calls this method. It is set
        ' only after the early exits, so those exits never leave it set.
        Static AlreadyResizing As Boolean = False
        Dim StopCount As Integer = 0
        Dim Loopc As Integer
        Dim TotalMinWidth, TotalWidth As Integer

        If AlreadyResizing Then Exit Sub   ' Prevents reentrancy

        With DataGrid
            ' Nothing is resized when there are no columns or the grid is under 10 pixels wide.
            If .Columns.Count = 0 OrElse .Width < 10 Then Exit Sub ' No columns or during initialization of grid control

            AlreadyResizing = True

            ' ------------- START ROUTINE TO DISTRIBUTE WIDTH EXCESS PROPORTIONALLY ------------
            ' Stretch first column by 5 for extra margin
            .Columns(0).Width = .Columns(0).Width + 5

            ' Get total width of all visible columns
            TotalWidth = .Width - 4

            ' Get total min width of all columns
            For Loopc = 0 To .Columns.Count - 1
                TotalMinWidth = TotalMinWidth + .Columns(Loopc).MinimumWidth
            Next

            Do
                ' Columns are stretched only when the minimum widths leave spare room, and at most
                ' twice. Each column gets its share in proportion to its minimum. For example,
                ' mins 35, 70 and 70 (sum 175) with TotalWidth 400 give 80, 160 and 160. No column
                ' drops below its minimum.
                If TotalMinWidth >= TotalWidth OrElse StopCount > 1 Then Exit Do
                .Visible = False
                For Loopc = 0 To .Columns.Count - 1
                    ' The ratio is computed in floating point before CInt rounds the result.
                    .Columns(Loopc).Width = CInt(TotalWidth * (.Columns(Loopc).MinimumWidth / TotalMinWidth))
                Next Loopc
                StopCount = StopCount + 1

                ' If all columns become visible then we are done.
                If .DisplayedColumnCount(False) = .Columns.Count Then Exit Do

                ' Else, there are still non-visible columns, meaning the grid is left justified,
                ' so get a new totalwidth and repeat until all columns are visible
                ' --------------------------------------------------------------------------
                TotalWidth = .Width - 4
            Loop


            ' The grid is left visible here whatever its state was before the call.
            .Visible = True
            .AutoResizeRows(DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders)
            AlreadyResizing = False

        End With
    End Sub
    ''' <summary>
    ''' Column numbers are 1-based. ColAlign is 0 for left, 1 for right and 2 for centre. Unlisted
    ''' grid types get 35 for the first column and 70 for the rest.
    ''' </summary>
    Private Shared Sub DetermineColWidth(ByVal GridType As Integer, ByVal ColCount As Integer, ByRef ColAlign As Integer, ByRef ColWidth As Integer)

        ' Set the column alignment
        ColAlign = 2 ' 0 for left, 1 for right, 2 for center

        Select Case GridType

            Case 7 'MarketSimulationGrid
                ColAlign = 1        ' 0 for left, 1 for right, 2 for center
                If ColCount = 1 Then
                    ColWidth = 250
                Else
                    ColWidth = 50
                End If

            Case 6 'DecisionRulesGrid
                If ColCount = 1 Then
                    ColWidth = 90
                ElseIf ColCount = 2 Then
                    ColWidth = 100
                ElseIf ColCount = 3 Then
                    ColWidth = 20
                ElseIf ColCount = 4 Then
                    ColWidth = 150
                ElseIf ColCount = 5 Then
                    ColWidth = 90
                Else
                    ColWidth = 150
                End If

            Case 4 ' AccountPerformanceGrid
                If ColCount = 1 Then
                    ColWidth = 35
                Else
                    ColWidth = 55
                End If

            Case 1 ' AccountDetailsGrid
                If ColCount = 1 Then
                    ColWidth = 35
                ElseIf ColCount = 2 Then
                    ColWidth = 70
                ElseIf ColCount = 3 Then
                    ColWidth = 55
                ElseIf ColCount = 4 Then
                    ColWidth = 55
                ElseIf ColCount = 5 Then
                    ColWidth = 55
                ElseIf ColCount = 6 Then
                    ColWidth = 55
                ElseIf ColCount = 7 Then
                    ColWidth = 65
                Else
                    ColWidth = 70
                End If

            ' Column 3 of these grids is the wide, left-aligned text column. It is the one that
            ' holds the message in the not-calculated row.
            Case 2, 3 ' CalculationGrid or AccountSummaryGrid
                If ColCount = 1 Then
                    ColWidth = 35
                ElseIf ColCount = 3 Then
                    ColWidth = 450
                    ColAlign = 0 ' 0 for left, 1 for right, 2 for center
                Else
                    ColWidth = 70
                End If

            Case 5 'AccountDebugGrid
                If ColCount = 1 Then
                    ColWidth = 35
                ElseIf ColCount = 4 Then
                    ColWidth = 80
                Else
                    ColWidth = 70
                End If

            Case Else
                If ColCount = 1 Then
                    ColWidth = 35
                Else
                    ColWidth = 70
                End If
        End Select
    End Sub
#End Region
#Region "Windows Menus"
    ''' <summary>
    ''' This dereferences DisplayCollection, so it needs an existing collection. An existing
    ''' separator is reused rather than recreated.
    ''' </summary>
    Private Shared Sub BuildWindowsMenus()

        ' This routine builds the windows sub-menu items for all
        ' calculation display forms.
        ' -----------------------------------------------------------

        ' Add windows collection to the windows menu
        '-------------------------------------------------
        If DisplayCollection.Count > 0 Then
            ' Add seperator if not already added
            ' ---------------------------------------------------
            If Tss Is Nothing Then Tss = New System.Windows.Forms.ToolStripSeparator()
            WindowsMenu.DropDownItems.Add(Tss)          ' Add a divider
            For Each Display1 As FormDisplay In DisplayCollection     ' Add items for each open window
                BuildOneWindowMenu(Display1)
            Next Display1
        End If
    End Sub
    ''' <summary>
    ''' The menu text is copied from the form title at this moment and does not follow later title
    ''' changes.
    ''' </summary>
    Private Shared Sub BuildOneWindowMenu(ByVal Display1 As FormDisplay)

        Dim MenuItem1 As New ToolStripMenuItem

        ' Create a menu item and assign text, tag and add it to the Windows menu.
        ' Also track it's parent window so that if its parent is closed the menu item can be removed.
        ' Assign it's click event routine.
        '------------------------------------------------------------------------------------------------
        MenuItem1.Text = Display1.Text
        ' The Tag carries the form to MenuItem_Click.
        MenuItem1.Tag = Display1
        WindowsMenu.DropDownItems.Add(MenuItem1)
        ' CloseOneCalculationDisplay uses Tsmi to find and remove this menu item.
        Display1.Tsmi = MenuItem1               ' Track which parent window this menu item belongs to
        Display1.WindowsMenu = WindowsMenu      ' Track which menu collection this item belongs to
        AddHandler MenuItem1.Click, New EventHandler(AddressOf MenuItem_Click)

        ' Add the print menu item
        PrintManager.AddPrintMenu(Display1.DisplayObject)
    End Sub
    ''' <summary>
    ''' Brings the chosen window forward. Every window except the Monte Carlo one is first moved to
    ''' the next step of the menu cascade.
    ''' </summary>
    Private Shared Sub MenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs)

        Dim ParentObject As FormDisplay

        Try
            ' Code to determine what to do when a menu item is clicked.
            ' ---------------------------------------------------------
            ParentObject = CType(CType(sender, ToolStripMenuItem).Tag, FormDisplay)  ' Get the debug object
            If ParentObject.DisplayObject.ObjectType <> "montecarloresults" Then
                ParentObject.Location = New System.Drawing.Point(xSelectedLoc, ySelectedLoc)
                ' This cascade has no upper bound. It keeps growing, with an offset of 20 giving
                ' 30,50 then 50,70, until OpenAllCalculationDisplays resets it.
                xSelectedLoc = xSelectedLoc + Globals.WindowOffset   ' Implements a cummulative offset each time a window is selected.
                ySelectedLoc = ySelectedLoc + Globals.WindowOffset   ' Implements a cummulative offset each time a window is selected.
                System.Windows.Forms.Application.DoEvents()         ' Prevents graphical glitch of window jumping up on the screen
            End If

            ' Open the child display form that was selected
            ' ----------------------------------------------
            ParentObject.Show()
            ' Setting Normal after Show un-minimizes the window and also un-maximizes it.
            ParentObject.WindowState = FormWindowState.Normal       ' Unminimize the window
            ParentObject.Activate()             ' Make the child window active
        Catch myForecasterException As ForecasterException
            Dim myMSG As String = myForecasterException.Message
            If Not myForecasterException.InnerException Is Nothing Then
                myMSG = myForecasterException.InnerException.Message & ControlChars.NewLine & myMSG
            End If

            ' Handle Forecaster exceptions here...
            MyMsgBox(myMSG,
                     MsgBoxStyle.Exclamation, "Forecaster",
                     MessageBoxButtons.OK)
        Catch ErrorObject As ApplicationException
            ' If unrecoverable error occurs, display error information and abort run.
            ' ------------------------------------------------------------------------
            ExceptionManager.Publish(ErrorObject)
            MyMsgBox(ErrorObject.Message & ControlChars.NewLine & ControlChars.NewLine & "1. Display MenuItem_Click",
                     MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ErrorObject As Exception
            ' If unrecoverable error occurs, display error information and abort run.
            ' ------------------------------------------------------------------------
            ExceptionManager.Publish(ErrorObject)
            MyMsgBox(ErrorObject.Message & ControlChars.NewLine & ControlChars.NewLine & "2. Display MenuItem_Click",
                     MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
#End Region
#Region "Draw Charts"
    ''' <summary>
    ''' Draws one series with one bar per histogram entry. An empty array gives zero points.
    ''' </summary>
    Public Shared Sub DrawHistogramChart(ByRef Chart1 As Chart, ByVal myArray() As Globals.HistogramData, ByVal ChartType As Integer, ByVal FormDisplay As FormDisplay, ByVal ResultsCount As Integer)

        ' Pass chart data to the appropriate routine to populate the specific chart
        ' -------------------------------------------------------------------------
        Dim Loopc As Integer
        Dim Series As Integer = 1
        Dim Points As Integer = myArray.GetUpperBound(0) + 1
        Dim p As Decimal
        Dim TrialsString As String

        If ResultsCount > 1 Then
            TrialsString = CStr(ResultsCount) & " Trials"
        Else
            TrialsString = CStr(ResultsCount) & " Trial"
        End If

        ' Set the chart properties so they do not reset on every ClearData action
        '------------------------------------------------------------------------
        With Chart1
            .ClearData(ClearDataFlag.Values)
            If RunningMarketSim Then
                .Titles(0).Text = "Market Simulation Results - Histogram Chart"
            ElseIf RunningDecisionRules Then
                .Titles(0).Text = "Withdrawal Decision Rules Monte Carlo Results - Histogram Chart"
            Else
                .Titles(0).Text = "Monte Carlo Results - Histogram Chart"
            End If
            .Gallery = Gallery.Bar
            .SerLegBox = False
            .AxisX.ResetScale()
            .AxisY.ResetScale()

            ' ChartFX values and legends may only be written between OpenData and CloseData.
            .OpenData(COD.Values, Series, Points)

            ' Add the data values to the chart
            ' --------------------------------
            For Loopc = 0 To myArray.GetUpperBound(0)
                ' Ceiling rounds toward positive infinity. For example, 12,345.6 becomes 13,000
                ' and -1,500 becomes -1,000.
                p = (Ceiling(myArray(Loopc).DataPointLegend / 1000)) * 1000       ' Round up to nearest thousand
                .Legend(Loopc) = Format(p, "###,###,###,##0")
                .Value(0, Loopc) = myArray(Loopc).DataPointValue
            Next Loopc

            .CloseData(COD.Values)
            .LegendBox = False

            ' Set the chart properties (grid, scale, titles, labels, units, legend, ...)
            ' --------------------------------------------------------------------------
            .AxisX.AdjustScale()
            .AxisX.Title.Text = "Approximate Final Estate Value (Future Dollars)"
            .AxisX.LabelsFormat.Format = AxisFormat.Number
            .AxisY.LabelsFormat.Decimals = 0            ' Decimals to display in the labels
            .AxisY.Min = 0
            .AxisY.Title.Text = "Probability" + ControlChars.Lf + ControlChars.Cr + "Percentage"
            ' This adds 10% headroom to the Y axis, so a maximum of 40 becomes 44.
            .AxisY.Max = .AxisY.Max * 1.1
            .RecalcScale()

        End With
    End Sub
    ''' <summary>
    ''' Only positive values are drawn. They are counted first because OpenData needs the point
    ''' count up front.
    ''' </summary>
    Public Shared Sub DrawPieChart(ByRef Chart1 As Chart, ByVal myArray() As Globals.PieChartDataStructure, ByVal ChartType As Integer, ByVal FormDisplay As FormDisplay)

        ' Pass chart data to the appropriate routine to populate the specific chart
        ' -------------------------------------------------------------------------
        Dim DataPoint As Integer = 0
        Dim Loopc As Integer
        Dim Series As Integer = 1
        Dim Points As Integer = 0
        With Chart1

            ' Count the nonzero points to display
            ' -----------------------------------
            For Loopc = 0 To myArray.GetUpperBound(0)
                If myArray(Loopc).DataPointValue > 0 Then
                    Points = Points + 1
                End If
            Next Loopc

            .Gallery = Gallery.Pie
            .SerLegBox = False
            .AxisY.ResetScale()
            .OpenData(COD.Values, Series, Points)

            ' Add the data values to the chart
            ' --------------------------------
            For Loopc = 0 To myArray.GetUpperBound(0)
                ' Points are packed without gaps. Values 500, 0 and 300 become points 0 and 1.
                If myArray(Loopc).DataPointValue > 0 Then
                    .Legend(DataPoint) = "$" & Format(myArray(Loopc).DataPointValue, "###,###,###,##0") & "  " & myArray(Loopc).DataPointLegend
                    .Value(0, DataPoint) = myArray(Loopc).DataPointValue
                    .Point(DataPoint).Color = myArray(Loopc).DataPointColor
                    DataPoint = DataPoint + 1
                End If
            Next Loopc
            ' The form is told how many slices were actually drawn.
            FormDisplay.PieChartDataPoints = DataPoint
            .CloseData(COD.Values)
            .LegendBox = True

            ' Set the chart properties (grid, scale, titles, labels, units, legend, ...)
            ' --------------------------------------------------------------------------
            .Titles(0).Text = "Estate Planning Results (Future Dollars)"

        End With
    End Sub
    ''' <summary>
    ''' Draws the year-end line chart only when ChartType is 1.
    ''' </summary>
    Public Shared Sub DrawChart(ByRef Chart1 As Chart, ByVal myArray() As Globals.GraphData, ByVal ChartType As Integer, ByVal FormDisplay As FormDisplay)
        Dim Loopc As Integer
        Dim p As Decimal
        Dim LBound2 As Decimal
        Dim UBound2 As Integer
        Dim Series As Integer
        Dim Points As Integer
        ' Pass chart data to the appropriate routine to populate the specific chart
        ' -------------------------------------------------------------------------

        UBound2 = myArray.GetLength(0)
        With Chart1
            ' Set the chart properties so they do not reset on every ClearData action
            '------------------------------------------------------------------------
            .ClearData(ClearDataFlag.Values)
            .SerLegBox = False
            .AxisX.ResetScale()
            .AxisY.ResetScale()
            .Grid = ChartGrid.All

            ' Check for negative money value and choose which LBound2 to use
            '---------------------------------------------------------------
            If ChartType = 1 Then
                Series = 4
                Points = FormDisplay.CountLineCheckboxes()
                ' Element 0 of myArray is skipped. An array of 41 entries gives 40 points, taken
                ' from elements 1 through 40.
                .OpenData(COD.Values, Series, UBound2 - 1)        ' create room for values (including negative reserve)
                .Gallery = Gallery.Lines
                ' Add the data values to the chart
                ' --------------------------------
                For Loopc = 1 To UBound2 - 1
                    .Legend(Loopc - 1) = myArray(Loopc).CurrentYear
                    ' An unchecked series gets no values for that year.
                    If FormDisplay.CheckBoxLineBalance.Checked Then
                        .Value(0, Loopc - 1) = myArray(Loopc).YearsEndingBalance
                    End If
                    If FormDisplay.CheckBoxLineAdditions.Checked Then
                        .Value(1, Loopc - 1) = myArray(Loopc).YearsAdditions
                    End If
                    If FormDisplay.CheckBoxLineOtherPayouts.Checked Then
                        ' Other payouts are the year's expenses minus the retiree's net payout.
                        .Value(2, Loopc - 1) = myArray(Loopc).YearsExpenses - myArray(Loopc).YearsNetPayout
                    End If
                    If FormDisplay.CheckBoxLineRetireePayout.Checked Then
                        .Value(3, Loopc - 1) = myArray(Loopc).YearsNetPayout
                    End If
                Next Loopc
                .Series(0).Color = Color.DodgerBlue
                .Series(1).Color = Color.LimeGreen
                .Series(2).Color = Color.Red
                .Series(3).Color = Color.Gold

                ' Set the chart properties (grid, scale, titles, labels, units, legend, ...)
                ' --------------------------------------------------------------------------
                .Titles(0).Text = FormDisplay.DisplayObject.Title & " - Year End Results (Future Dollars)"
            End If

            .CloseData(COD.Values)
            .LegendBox = False
            .MarkerShape = MarkerShape.None

            ' Resize the Y axis
            ' --------------------
            If Points > 0 Then
                p = .AxisY.Max
                .AxisY.Max = p * 1.1          ' Increase the maximum amount of Y axis grid dynamically by the percentage factor in the paranthesis. 
                If LBound2 > 0 Then
                    LBound2 = .AxisY.Min
                    .AxisY.Min = LBound2 * 1.5  ' Increase the minimum amount of Y axis grid dynamically by the percentage factor in the paranthesis. 
                End If
            End If

            .AxisY.LabelsFormat.Decimals = 0            ' Decimals to display in the labels
            .AxisY.LabelsFormat.Format = AxisFormat.Number
            ' ForceZero keeps zero on the Y axis.
            .AxisY.ForceZero = True
            .LineWidth = 3    ' ADHOC TEST CODE
            .RecalcScale()
        End With
    End Sub
    ''' <summary>
    ''' Dictionary keys 0 to Count-1 are the series, and each list holds one value per year. The
    ''' list under key 0 must exist and sets the number of years. Missing keys are skipped.
    ''' </summary>
    Public Shared Sub DrawFanGraph(ByRef Chart1 As Chart, ByVal TheDictionary As System.Collections.Generic.Dictionary(Of Integer, ArrayList), ByVal TheTitle As String, ByVal FormDisplay As FormDisplay)

        Dim Loopc1 As Integer       '  Array position
        Dim Loopc2 As Integer       '  Year number
        Dim CurrentArrayList As New ArrayList
        Dim StartYear As Integer = ObjectRoutines.Parameters.PlanPayoutStartYear
        Dim LBound2, UBound2 As Decimal
        Dim Series As Integer
        Dim Lines As Integer
        Dim x As Integer = 0                ' This tracks the number of bars that are less than $1
        Dim y As Integer = 0                ' This tracks the total number of bars on the chart
        ' TryGetValue replaces the list created above. When key 0 is missing, it leaves Nothing.
        TheDictionary.TryGetValue(0, CurrentArrayList)  ' Process one dataline seach holding all info

        Dim UBound1 As Integer = CurrentArrayList.Count

        ' Start the graph data
        '-------------------------------------------------
        With Chart1
            ' Set the chart properties so they do not reset on every ClearData action
            '------------------------------------------------------------------------
            .ClearData(ClearDataFlag.Values)
            .SerLegBox = False
            .AxisX.ResetScale()
            .AxisY.ResetScale()
            .Grid = ChartGrid.All
            y = TheDictionary.Count
            Series = y
            Lines = FormDisplay.CountLineCheckboxes()
            .OpenData(COD.Values, Series, UBound1)        ' create room for values (including negative reserve)
            .Gallery = Gallery.Lines
            ' Add the data values to the chart
            ' --------------------------------
            For Loopc2 = 0 To UBound1 - 1
                ' Year labels start at PlanPayoutStartYear and go up by one per point.
                .Legend(Loopc2) = CStr(StartYear)
                StartYear = StartYear + 1
                For Loopc1 = 0 To Series - 1
                    If TheDictionary.TryGetValue(Loopc1, CurrentArrayList) Then

                        ' Int rounds toward negative infinity. For example, 12.9 becomes 12 and
                        ' -0.5 becomes -1.
                        .Value(Loopc1, Loopc2) = Int(CurrentArrayList(Loopc2))

                        ' Last point with under $1 - count for later adjustments
                        If Loopc2 = UBound1 - 1 Then
                            If Int(CurrentArrayList(Loopc2)) < 1 Then
                                x = x + 1               ' Count series bars that are less than $1, have been zero'ed out
                            End If
                        End If


                    End If
                Next
            Next Loopc2


            For Loopc1 = 0 To Series - 1
                .Series(Loopc1).Color = Color.DodgerBlue
            Next

            ' Set the chart properties (grid, scale, titles, labels, units, legend, ...)
            ' --------------------------------------------------------------------------
            .Titles(0).Text = TheTitle

            .CloseData(COD.Values)
            .LegendBox = False
            .MarkerShape = MarkerShape.None

            ' Resize the Y axis
            ' --------------------
            UBound2 = .AxisY.Max
            .AxisY.Max = UBound2 * 1.1          ' Increase the maximum amount of Y axis grid dynamically by the percentage factor in the paranthesis. 
            If LBound2 > 0 Then
                LBound2 = .AxisY.Min
                .AxisY.Min = LBound2 * 1.5  ' Increase the minimum amount of Y axis grid dynamically by the percentage factor in the paranthesis. 
            End If

            .AxisY.LabelsFormat.Decimals = 0            ' Decimals to display in the labels
            .AxisY.LabelsFormat.Format = AxisFormat.Number
            .AxisY.ForceZero = True
            .LineWidth = 1  ' (setting to make the fan lines a bit thinner)
            .RecalcScale()
        End With
    End Sub
    ''' <summary>
    ''' With a dictionary there are three series: the 90th percentile, the 10th percentile, then
    ''' TheArrayList. Without one, only TheArrayList is drawn.
    ''' </summary>
    Public Shared Sub DrawPayoutGraph(ByRef Chart1 As Chart, ByVal TheArrayList As ArrayList, ByVal TheTitle As String, ByVal FormDisplay As FormDisplay, Optional ByVal TheDictionary As System.Collections.Generic.Dictionary(Of Integer, ArrayList) = Nothing, Optional ByVal ChartNumber As Integer = 0)

        Dim Loopc As Integer
        Dim myDelimiter As String = vbTab
        Dim Column As String
        Dim LBound2, UBound2 As Decimal
        Dim Points As Integer
        Dim myArray As New ArrayList
        Dim probab90ArrayList As ArrayList = Nothing
        Dim probab10ArrayList As ArrayList = Nothing

        ' If the dictionary is provided, get the probab10 and probab90 array lists.
        ' If not provided, only show one line on graph
        If TheDictionary Is Nothing Then
            Points = 1
        Else
            probab90ArrayList = DecisionRules.GetArrayForPercentilePayouts(TheDictionary, 0.9D)
            probab10ArrayList = DecisionRules.GetArrayForPercentilePayouts(TheDictionary, 0.1D)
            Points = 3
        End If


        Dim StartYear As Integer = ObjectRoutines.Parameters.PlanPayoutStartYear
        Dim UBound1 As Integer = TheArrayList.Count
        ' ReDim discards the previous export lines. Other chart numbers leave both arrays
        ' untouched. An empty list gives an empty array.
        If ChartNumber = 2 Then
            ReDim WithdrawalRulesArray2(UBound1 - 1)
        ElseIf ChartNumber = 3 Then
            ReDim WithdrawalRulesArray3(UBound1 - 1)
        End If

        ' Setup a print and export dataline for each year and store in array for use by ExportManager
        ' -------------------------------------------------------------------------------------------
        With Chart1
            ' Set the chart properties so they do not reset on every ClearData action
            '------------------------------------------------------------------------
            .ClearData(ClearDataFlag.Values)
            .SerLegBox = False
            .AxisX.ResetScale()
            .AxisY.ResetScale()
            .Grid = ChartGrid.All

            Dim Lines As Integer
            Lines = FormDisplay.CountLineCheckboxes()
            .OpenData(COD.Values, Points, UBound1)        ' create room for values (including negative reserve)
            .Gallery = Gallery.Lines
            ' Add the data values to the chart
            ' --------------------------------
            For Loopc = 0 To UBound1 - 1
                Column = CStr(StartYear)
                .Legend(Loopc) = CStr(StartYear)
                StartYear = StartYear + 1
                If Points = 3 Then
                    .Value(0, Loopc) = Int(probab90ArrayList(Loopc))
                    .Value(1, Loopc) = Int(probab10ArrayList(Loopc))
                    .Value(2, Loopc) = Int(TheArrayList(Loopc))
                Else
                    .Value(0, Loopc) = Int(TheArrayList(Loopc))
                End If

                ' Export lines are written only in the three-series mode and only for chart 2 or
                ' 3. Their field order is year, 90th percentile, main line, 10th percentile.
                If Points = 3 Then
                    Dim myString As String = Column & myDelimiter & CStr(Math.Truncate(probab90ArrayList(Loopc))) _
                                                & myDelimiter & CStr(Math.Truncate(TheArrayList(Loopc))) _
                                                & myDelimiter & CStr(Math.Truncate(probab10ArrayList(Loopc)))

                    'save line to array
                    If ChartNumber = 2 Then
                        WithdrawalRulesArray2(Loopc) = myString
                    ElseIf ChartNumber = 3 Then
                        WithdrawalRulesArray3(Loopc) = myString
                    End If
                End If

            Next Loopc

            If Points = 3 Then
                .Series(0).Color = Color.LimeGreen
                .Series(1).Color = Color.Red
                .Series(2).Color = Color.DodgerBlue
            Else
                .Series(0).Color = Color.DodgerBlue
            End If
            ' Set the chart properties (grid, scale, titles, labels, units, legend, ...)
            ' --------------------------------------------------------------------------
            .Titles(0).Text = TheTitle

            .CloseData(COD.Values)
            .LegendBox = False
            .MarkerShape = MarkerShape.None

            ' Resize the Y axis
            ' --------------------
            UBound2 = .AxisY.Max
            .AxisY.Max = UBound2 * 1.1          ' Increase the maximum amount of Y axis grid dynamically by the percentage factor in the paranthesis. 
            If LBound2 > 0 Then
                LBound2 = .AxisY.Min
                .AxisY.Min = LBound2 * 1.5  ' Increase the minimum amount of Y axis grid dynamically by the percentage factor in the paranthesis. 
            End If

            .AxisY.LabelsFormat.Decimals = 0            ' Decimals to display in the labels
            .AxisY.LabelsFormat.Format = AxisFormat.Number
            .AxisY.ForceZero = True
            .LineWidth = 3    ' ADHOC TEST CODE
            .RecalcScale()

        End With
    End Sub
    Private Shared Sub TestDictionaries(ByVal TheGraphDictionary As System.Collections.Generic.Dictionary(Of Integer, ArrayList), ByVal ThePortfolioDictionary As System.Collections.Generic.Dictionary(Of Integer, ArrayList))
        Dim GraphArrayList As New ArrayList
        Dim PortfolioArrayList As New ArrayList
        DecisionRules.TestDictionary(TheGraphDictionary, 0, "No ID")
        DecisionRules.TestDictionary(ThePortfolioDictionary, 0, "No ID")

        Dim Loopc1, Loopc2 As Integer       '  Array position
        Dim GraphCount As Integer = TheGraphDictionary.Count
        Dim PortfolioCount As Integer = ThePortfolioDictionary.Count
        For Loopc1 = 0 To TheGraphDictionary.Count - 1
            TheGraphDictionary.TryGetValue(Loopc1, GraphArrayList)
            ThePortfolioDictionary.TryGetValue(Loopc1, PortfolioArrayList)
            Dim GraphTestCount As Integer = GraphArrayList.Count
            Dim PortfolioTestCount As Integer = PortfolioArrayList.Count
            For Loopc2 = 0 To GraphArrayList.Count - 1
                If GraphArrayList.Item(Loopc2) <> PortfolioArrayList.Item(Loopc2) Then
                End If
            Next Loopc2
        Next Loopc1


    End Sub
#End Region
End Class
