#Region " Imports "

Imports System.Drawing.Printing

#End Region

Class PrintManager

#Region " Declarations "

    Private Shared RedundantPrintEventsCount As Integer = 0

    Private Shared ArrayListTreeImages As ArrayList = New ArrayList()
    Private Shared ArrayListChartImages As ArrayList = New ArrayList()
    Private Shared ArrayListChartNames As ArrayList = New ArrayList()
    Private Shared ArrayListHeaderLines As ArrayList = New ArrayList()
    Private Shared ArrayListPrintLines As ArrayList = New ArrayList()
    Private Shared ArrayListColumnWidths As ArrayList = New ArrayList()

    Private Shared ImagesAreNothing As Boolean
    Private Shared ForecasterObject As PlanItem
    Private Shared FormPrint As FormPrint
    Private Shared DisplayForm As FormDisplay
    Private Shared PrintMenu As ToolStripMenuItem
    Private Shared Tss1 As ToolStripSeparator
    Private Shared DisplayWindowMenuIndex As Integer = -1
    Private Shared FormForPrintingImage As FormPrintImage = Nothing

    Private Shared ColumnWidths() As Single
    Private Shared PrintLines() As String
    Private Shared HeaderLines() As String

    Private Shared ArrayListIndex As Integer
    Private Shared PrintLinesIndex As Integer
    Private Shared HeaderLinesIndex As Integer
    Private Shared ChartImageIndex As Integer
    Public Shared PageNumber As Integer

    Public Shared HeaderPrintFont As Font
    Public Shared TablePrintFont As Font
    Public Shared TableBoldPrintFont As Font

    Public Shared LastImagePositionY As Integer
    Public Shared MorePrintingAfterTreeView As Boolean
    Public Shared PrintingTreeViewNow As Boolean
    Public Shared MorePrintingAfterChartImage As Boolean
    Public Shared PrintingChartImageNow As Boolean
    Public Shared ImageLastPrintPosition As Point
    Public Shared ImageCurrentDir As PrintDirection

    Enum PrintDirection
        Horizontal = 1
        Vertical   = 2
    End Enum
    Private Shared ColPadding As Integer = 20

#End Region

#Region " Public Print (Add/Remove) Menu Routines "

    ''' <summary>
    ''' PrintMenu must already be set by AddPrintMenu. When the last item goes, ClearPrintMenu sets
    ''' it to Nothing, and the next AddPrintMenu fetches it again.
    ''' </summary>
    Public Shared Sub RemovePrintMenu(ByVal ForecasterObject As PlanItem)
        ' Removes The Indicated Menu If It Exists

        For Each Menu As Object In PrintMenu.DropDownItems
            ' Tags are compared by reference, so only the item for this exact PlanItem is removed.
            If Menu.Tag Is ForecasterObject Then
                PrintMenu.DropDownItems.Remove(Menu)
                Exit For
            End If
        Next
        If PrintMenu.DropDownItems.Count = 0 Then ClearPrintMenu()
    End Sub

    Public Shared Sub ClearPrintMenu()
        PrintMenu.Enabled = False
        PrintMenu.DropDownItems.Clear()
        PrintMenu = Nothing
    End Sub

    Public Shared Sub AddPrintMenu(ByVal ForecasterObject As PlanItem)
        ' Creates Print Menu For The New Window If It Does Not Already Exist
        ' ---------------------------------------------------------------
        If PrintMenu Is Nothing Then
            PrintMenu = FormMDI.PrintToolStripMenuItem
            PrintMenu.Enabled = True
        End If

        Dim MenuItem As New ToolStripMenuItem()
        If ForecasterObject.Title = "Plan Outline" Then
            MenuItem.Text = "Plan Details..."
        Else
            MenuItem.Text = ForecasterObject.Title & "..."
        End If
        MenuItem.Tag = ForecasterObject

        ' Add The Menu Item To The Print Menu And Assign Click Event
        ' -----------------------------------------------------------
        PrintMenu.DropDownItems.Add(MenuItem)
        AddHandler MenuItem.Click, AddressOf PrintMenuItem_Click

    End Sub

    Public Shared Sub PrintMenuItem_Click(ByVal Sender As Object, ByVal Ev As System.EventArgs)

        Dim theForecasterObject As PlanItem = CType(CType(Sender, ToolStripMenuItem).Tag, PlanItem)
        Dim theFormPrint As New FormPrint()
        theFormPrint.Owner = FormMDI
        theFormPrint.Text = theForecasterObject.Title & " - Print Options"
        theFormPrint.ForecasterObject = theForecasterObject

        theFormPrint.CheckBox6.Visible = False
        theFormPrint.CheckBox8.Visible = False
        theFormPrint.CheckBox9.Visible = False

        ' The Following Kludge (I Cannot Spell It) Prevents Firing A Printing Error When There Are
        ' No Images To Print
        ImagesAreNothing = False

        Select Case theForecasterObject.ObjectType

            Case "summary" ' Any Branch Window

                MDIChildOutline.BringToFront()
                theFormPrint.CheckBox1.Text = "The Outline Window Tree Graph"
                theFormPrint.CheckBox2.Text = "Table Data Of Selected Tree Node"
                theFormPrint.CheckBox3.Text = " All Table Data From Whole Plan"

                ' SelectedNode must not be Nothing. Tag is typed Object, so the members below are
                ' resolved at run time.
                Dim theInstruction As Object = MDIChildOutline.TreeView1.SelectedNode.Tag

                If theInstruction.HasInstructions Then


                    ' Each Is Not Nothing AndAlso Count > 0 pair is evaluated before the OrElse
                    ' chain, so a list that is Nothing is skipped rather than read.
                    If theInstruction.Transfers IsNot Nothing AndAlso theInstruction.Transfers.count > 0 OrElse _
                        theInstruction.Deposits IsNot Nothing AndAlso theInstruction.Deposits.count > 0 OrElse _
                        theInstruction.Beneficiaries IsNot Nothing AndAlso theInstruction.Beneficiaries.count > 0 OrElse _
                        theInstruction.Payins IsNot Nothing AndAlso theInstruction.Payins.count > 0 OrElse _
                        theInstruction.Payouts IsNot Nothing AndAlso theInstruction.Payouts.count > 0 OrElse _
                        theInstruction.ParmChanges IsNot Nothing AndAlso theInstruction.ParmChanges.count > 0 Then

                        ' Has Instructions With Entries In At Least One Of These Lists
                        theFormPrint.CheckBox6.Visible = True
                        theFormPrint.CheckBox6.Enabled = False
                    End If
                End If
                theInstruction = Nothing

                theFormPrint.CheckBox3.Visible = True
                theFormPrint.CheckBox4.Visible = False
                ' If Outline Window Is Open And Anything Else Results Windows, Then Window Menu Count > 1
                If FormMDI.PrintToolStripMenuItem.DropDownItems.Count > 1 Then
                    theFormPrint.CheckBox4.Text = "All The Displayed Result Data"
                    theFormPrint.CheckBox4.Visible = True
                End If

            Case "planresults" ' The Plan Results Branch Window

                DisplayManager.FindObjectsForm(theForecasterObject).BringToFront()
                theFormPrint.CheckBox1.Text = "The Line Chart"
                theFormPrint.CheckBox8.Text = "The Pie Chart"
                theFormPrint.CheckBox3.Text = "The Combined Yearly Results"
                theFormPrint.CheckBox4.Text = "The Estate Planning Results"
                theFormPrint.CheckBox3.Visible = True
                theFormPrint.CheckBox4.Visible = True
                theFormPrint.CheckBox8.Visible = True

                theFormPrint.CheckBox2.Visible = False
                theFormPrint.LabelBarLine.Visible = True
                ' Puts the label where the hidden CheckBox2 would be. For example, CheckBox2 at
                ' (20, 60) with height 20 gives (10, 68).
                theFormPrint.LabelBarLine.Location = New Point(CInt((theFormPrint.CheckBox2.Location.X - 0.5 * theFormPrint.CheckBox2.Size.Height)), CInt((theFormPrint.CheckBox2.Location.Y + 0.4 * theFormPrint.CheckBox2.Size.Height)))

            Case "montecarloresults" ' The Monte Carlo Results Window

                DisplayManager.FindObjectsForm(theForecasterObject).BringToFront()
                theFormPrint.CheckBox1.Text = "The Histogram Chart"
                theFormPrint.CheckBox2.Text = "The Final Estate Probabilities"
                theFormPrint.CheckBox3.Visible = False
                theFormPrint.CheckBox4.Visible = False

            Case "decisionrulesresults" ' The DecisionRules Results Branch Window

                DisplayManager.FindObjectsForm(theForecasterObject).BringToFront()
                theFormPrint.CheckBox1.Text = "Withdrawal Rules Histogram Chart"
                theFormPrint.CheckBox2.Text = "Yearly Expense Funding Chart"
                theFormPrint.CheckBox3.Text = "Yearly Portfolio Values Chart"
                theFormPrint.CheckBox4.Text = "Year End Result Probabilities"
                theFormPrint.CheckBox9.Text = "Withdrawal Accounting"
                theFormPrint.CheckBox9.Visible = True

            Case Else ' Any Instruction Or Encounter Window

                DisplayManager.FindObjectsForm(theForecasterObject).BringToFront()
                theFormPrint.CheckBox1.Text = "The Line Chart"
                theFormPrint.CheckBox3.Text = "The Year End Results"
                theFormPrint.CheckBox4.Text = "The Transaction Journal"
                theFormPrint.CheckBox3.Visible = True
                theFormPrint.CheckBox4.Visible = True

                theFormPrint.CheckBox2.Visible = False
                theFormPrint.LabelBarLine.Visible = True
                theFormPrint.LabelBarLine.Location = New Point(CInt((theFormPrint.CheckBox2.Location.X - 0.5 * theFormPrint.CheckBox2.Size.Height)), CInt((theFormPrint.CheckBox2.Location.Y + 0.4 * theFormPrint.CheckBox2.Size.Height)))

        End Select

        theFormPrint.ShowDialog()

    End Sub

    Public Shared Function PrintThisRequest(ByVal theForecasterObject As PlanItem, ByVal theFormPrint As FormPrint) As DialogResult
        ' This is the entry point from the FormPrint

        Try ' The Entire Printing Process Can Be Canceled At Any Point And Jumps To The Message In The Catch Handler

            ' Cleared on every request so an earlier failure does not cancel this one.
            ImagesAreNothing = False

            FormPrint = theFormPrint
            Dim Result As DialogResult

            ' Mono gives only the first document of a process its printer's own paper, later ones
            ' A4; reading the installed printers drops its cache, and the document loads the printer.
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                Dim Printers As PrinterSettings.StringCollection = PrinterSettings.InstalledPrinters
            End If
            Using theDocument As New PrintDocument()

                ' If Printer Dialog Option Then
                If FormPrint.CheckBox7.Checked Then
                    Using PrinterDlg As New PrintDialog()
                        PrinterDlg.Document = theDocument
                        Result = PrinterDlg.ShowDialog()
                    End Using
                Else
                    Result = DialogResult.OK
                End If

                ' If Printer Dialog Returned Is OKed Then Load Preview
                If Result = DialogResult.OK Then

                    ' Add Events Below Which Drive Printing Here:
                    AddHandler theDocument.BeginPrint, AddressOf BeginPrintEvent
                    AddHandler theDocument.PrintPage, AddressOf PrintPageEvent

                    RedundantPrintEventsCount = 0

                    ' ****************** Setup Initial Print Preview Data *****************
                    ForecasterObject = theForecasterObject

                    theDocument.DocumentName = "Forecaster"
                    ' Pass The Document Along To The Print Preview
                    If FormPrint.CheckBox5.Checked Then
                        Using PrintPreviewDlg As New PrintPreviewDialog()
                            ' Mono's printer dialog leaves its printing controller on the document,
                            ' which Mono's preview would keep and print through.
                            theDocument.PrintController = New StandardPrintController()
                            PrintPreviewDlg.Document = theDocument
                            ' Mono makes the preview's pages in its paint, which the image captures'
                            ' DoEvents would start again; so the preview is hidden while they are made.
                            RemoveHandler theDocument.BeginPrint, AddressOf BeginPrintEvent
                            AddHandler theDocument.BeginPrint, Sub() PrintPreviewDlg.PrintPreviewControl.Visible = False
                            AddHandler theDocument.BeginPrint, AddressOf BeginPrintEvent
                            AddHandler theDocument.EndPrint, Sub() PrintPreviewDlg.PrintPreviewControl.Visible = True
                            ' Mono's preview tool bar gives its Print button no action; here it
                            ' prints the document. (The .NET dialog has a ToolStrip, no ToolBar.)
                            For Each theControl As Control In PrintPreviewDlg.Controls
                                If TypeOf theControl Is ToolBar Then
                                    AddHandler CType(theControl, ToolBar).ButtonClick, _
                                        Sub(s As Object, be As ToolBarButtonClickEventArgs)
                                            If be.Button.ToolTipText <> "Print" Then Exit Sub
                                            theDocument.PrintController = New StandardPrintController()
                                            theDocument.Print()
                                        End Sub
                                End If
                            Next
                            PrintPreviewDlg.ClientSize = New Size(600, 450)
                            PrintPreviewDlg.BringToFront()
                            Result = PrintPreviewDlg.ShowDialog
                        End Using
                    Else
                        FormPrint.Refresh()
                        theDocument.Print()
                        Result = DialogResult.OK
                    End If

                    If ImagesAreNothing Then
                        Throw New ForecasterException("Some other program is interfering with this operation by trapping a ""Print Screen"" key press generated internally by Forecaster." & vbNewLine & vbNewLine & _
                                                      "This could be ""Snagit"" or ""PrintKey"" for example. " & _
                                                      "Exit these programs to allow the Forecaster print operation to work correctly.")
                    End If

                End If

            End Using

            ' If Forecaster Created A Chart Image Dialog To Free Image Display, Then Destroy Now To
            ' Prevent Lock Out After Printing
            ' -----------------------------------------------------------------------------
            If Not FormForPrintingImage Is Nothing Then
                FormForPrintingImage.Close()
                FormForPrintingImage = Nothing
                Application.DoEvents()
            End If

            ' Images are disposed only after the preview or print has returned, because
            ' PrintPageEvent draws them.
            DisposeObjects()

            Return Result

        Catch Ex2 As ForecasterException
            MyMsgBox(Ex2.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Return DialogResult.OK
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Function

    Private Shared Sub DisposeObjects()
        Try
            For Each FoundTreeImage As Image In ArrayListTreeImages
                FoundTreeImage.Dispose()
            Next
            ArrayListTreeImages.Clear()

            For Each FoundChartImage As Image In ArrayListChartImages
                FoundChartImage.Dispose()
            Next
            ArrayListChartImages.Clear()
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' The FormPrint and DisplayForm parameters hide the shared fields of the same names. The
    ''' assignment below changes only the parameter.
    ''' </summary>
    Public Shared Sub SetupInitialPrintRequestData(ByVal ForecasterObject As PlanItem, _
        ByVal FormPrint As FormPrint, ByVal DisplayForm As FormDisplay)
        ' --------------------------------------------------------------
        HeaderPrintFont = New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, _
            10.0F, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)

        TableBoldPrintFont = New System.Drawing.Font(System.Drawing.FontFamily.GenericSansSerif, 9.0F, _
            System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point)

        TablePrintFont = New Font("Arial", 9)

        ' New lists and an empty window queue are made for each request, so tables, images and
        ' windows from an earlier run are not printed again.
        ArrayListTreeImages = New ArrayList()
        ArrayListChartImages = New ArrayList()
        ArrayListChartNames = New ArrayList()
        ArrayListHeaderLines = New ArrayList()
        ArrayListPrintLines = New ArrayList()
        ArrayListColumnWidths = New ArrayList()
        DisplayWindowMenuIndex = -1

        DisplayForm = DisplayManager.FindObjectsForm(ForecasterObject)

        Select Case ForecasterObject.ObjectType

            Case "summary" ' Any Branch Window

                ' First Set Images And All Table Data
                If FormPrint.CheckBox1.Checked Then
                    ' Only the first entry of this list is printed.
                    ArrayListTreeImages.Add(PrintTreeview.PrepareTreeView(MDIChildOutline.TreeView1))
                End If
                If FormPrint.CheckBox2.Checked Then
                    If FormPrint.CheckBox6.Checked Then
                        ' PrintSelection is called with 7 when CheckBox6 is checked and 5
                        ' otherwise.
                        MDIChildOutline.TreeView1.SelectedNode.Tag.PrintSelection(7)
                    Else
                        MDIChildOutline.TreeView1.SelectedNode.Tag.PrintSelection(5)
                    End If
                End If

                ' Populate The Data Arrays For Tree Table Printing As Checkbox3 Selections
                If FormPrint.CheckBox3.Checked Then
                    BuildArraysFromObjects()
                End If

                ' Print The Windows Menu First Item. Open Window To Be Tiled Right/Left - Not Done Here
                If FormPrint.CheckBox4.Checked Then
                    ' Queues the other windows in the Print menu, starting at index 1 so index 0
                    ' is skipped.
                    DisplayWindowMenuIndex = 1
                End If

            Case "montecarloresults"

                ' First Set Images And All Table Data
                If FormPrint.CheckBox1.Checked Then
                    ' Close The Preview Chart Image If It Exists
                    If Not FormForPrintingImage Is Nothing Then
                        FormForPrintingImage.Close()
                        FormForPrintingImage = Nothing
                    End If
                    FormForPrintingImage = New FormPrintImage()
                    FormForPrintingImage.DrawMonteCarloHistogram(DisplayForm)
                    ' The name is added before its image so both lists keep the same index for
                    ' each chart.
                    ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartThree)
                    ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))
                End If

                ' Finish Gathering Print Data Needed
                If FormPrint.CheckBox2.Checked Then
                    ForecasterObject.PrintSelection(3)

                End If

            Case "decisionrulesresults" ' The DecisionRules Results Branch Window

                ' First Set Images And All Table Data
                If FormPrint.CheckBox1.Checked Then
                    ' Close The Preview Chart Image If It Exists
                    If Not FormForPrintingImage Is Nothing Then
                        FormForPrintingImage.Close()
                        FormForPrintingImage = Nothing
                    End If
                    FormForPrintingImage = New FormPrintImage()
                    FormForPrintingImage.DrawWithdrawalRulesHistogram(DisplayForm)
                    ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartOne)
                    ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))
                End If

                If FormPrint.CheckBox2.Checked Then
                    ' Close The Preview Chart Image If It Exists
                    If Not FormForPrintingImage Is Nothing Then
                        FormForPrintingImage.Close()
                        FormForPrintingImage = Nothing
                    End If
                    FormForPrintingImage = New FormPrintImage()
                    FormForPrintingImage.DrawWithdrawalRulesYearlyExpenseFundingChart(DisplayForm)
                    ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartTwo)
                    ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))
                End If

                If FormPrint.CheckBox3.Checked Then
                    ' Close The Preview Chart Image If It Exists
                    If Not FormForPrintingImage Is Nothing Then
                        FormForPrintingImage.Close()
                        FormForPrintingImage = Nothing
                    End If
                    FormForPrintingImage = New FormPrintImage()
                    FormForPrintingImage.DrawWithdrawalRulesYearlyPortfolioValuesChart(DisplayForm)
                    ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartThree)
                    ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))
                End If

                ' Finish Gathering Print Data Needed
                If FormPrint.CheckBox4.Checked Then
                    ForecasterObject.PrintSelection(3)
                End If

                ' Finish Gathering Print Data Needed
                If FormPrint.CheckBox9.Checked Then
                    ForecasterObject.PrintSelection(4)
                End If

            Case Else ' Any Instruction Or Encounter Window

                ' First Set Images And All Table Data
                If FormPrint.CheckBox1.Checked Then
                    ' Close The Preview Chart Image If It Exists
                    If Not FormForPrintingImage Is Nothing Then
                        FormForPrintingImage.Close()
                        FormForPrintingImage = Nothing
                    End If
                    FormForPrintingImage = New FormPrintImage()
                    FormForPrintingImage.DrawChartLines(DisplayForm)
                    ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartOne)
                    ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))
                End If

                ' Finish Gathering Print Data Needed
                If FormPrint.CheckBox2.Checked Then
                End If

                ' First Set Images And All Table Data
                If FormPrint.CheckBox8.Checked Then
                    ' Close The Preview Chart Image If It Exists
                    If Not FormForPrintingImage Is Nothing Then
                        FormForPrintingImage.Close()
                        FormForPrintingImage = Nothing
                    End If
                    FormForPrintingImage = New FormPrintImage()
                    FormForPrintingImage.DrawChartPie(DisplayForm)
                    ArrayListChartNames.Add(DisplayForm.DisplayObject.NameChartThree)
                    ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))
                End If

                If FormPrint.CheckBox3.Checked Then
                    ForecasterObject.PrintSelection(3)
                End If
                If FormPrint.CheckBox4.Checked Then
                    ForecasterObject.PrintSelection(4)
                End If

        End Select

    End Sub

    Public Shared Sub SetupSubsequentPrintRequestData(ByRef DisplayWindowMenuIndex As Integer)
        ' --------------------------------------------------------------
        Dim theWindowMenu As ToolStripMenuItem = FormMDI.PrintToolStripMenuItem

        ' The previous window's images are disposed before the lists are replaced.
        DisposeObjects()

        ArrayListTreeImages = New ArrayList()
        ArrayListChartImages = New ArrayList()
        ArrayListChartNames = New ArrayList()
        ArrayListHeaderLines = New ArrayList()
        ArrayListPrintLines = New ArrayList()
        ArrayListColumnWidths = New ArrayList()

        Dim theForecasterObject As PlanItem = CType(CType(theWindowMenu.DropDownItems(DisplayWindowMenuIndex), ToolStripMenuItem).Tag, PlanItem)
        DisplayForm = DisplayManager.FindObjectsForm(theForecasterObject)

        If theForecasterObject.ObjectType = "montecarloresults" Then

            ' First Set Images And All Table Data
            ' Close The Preview Chart Image If It Exists
            If Not FormForPrintingImage Is Nothing Then
                FormForPrintingImage.Close()
                FormForPrintingImage = Nothing
            End If
            FormForPrintingImage = New FormPrintImage()
            FormForPrintingImage.DrawMonteCarloHistogram(DisplayForm)
            ArrayListChartNames.Add(theForecasterObject.NameChartThree)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))

        ElseIf theForecasterObject.ObjectType = "decisionrulesresults" Then

            ' First Set Images And All Table Data
            ' Close The Preview Chart Image If It Exists
            If Not FormForPrintingImage Is Nothing Then
                FormForPrintingImage.Close()
                FormForPrintingImage = Nothing
            End If
            FormForPrintingImage = New FormPrintImage()
            FormForPrintingImage.DrawWithdrawalRulesHistogram(DisplayForm)
            ArrayListChartNames.Add(theForecasterObject.NameChartOne)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))
            ' Each chart gets a new form, as each draw widens the form's chart by 100 pixels.
            FormForPrintingImage.Close()
            FormForPrintingImage = New FormPrintImage()
            FormForPrintingImage.DrawWithdrawalRulesYearlyExpenseFundingChart(DisplayForm)
            ArrayListChartNames.Add(theForecasterObject.NameChartTwo)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))
            FormForPrintingImage.Close()
            FormForPrintingImage = New FormPrintImage()
            FormForPrintingImage.DrawWithdrawalRulesYearlyPortfolioValuesChart(DisplayForm)
            ArrayListChartNames.Add(theForecasterObject.NameChartThree)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))

        Else ' Any Instruction Or Encounter Window

            ' First Set Images And All Table Data
            ' Close The Preview Chart Image If It Exists
            If Not FormForPrintingImage Is Nothing Then
                FormForPrintingImage.Close()
                FormForPrintingImage = Nothing
            End If
            FormForPrintingImage = New FormPrintImage()
            FormForPrintingImage.DrawChartLines(DisplayForm)
            ArrayListChartNames.Add(theForecasterObject.NameChartOne)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))
        End If

        ' Plan results have already gone through the Else branch above for the line chart, so the
        ' pie is added second.
        If theForecasterObject.ObjectType = "planresults" Then

            ' Add One Image Only: Pie Chart: ArrayListChartImages(2)
            ' Close The Preview Chart Image If It Exists
            If Not FormForPrintingImage Is Nothing Then
                FormForPrintingImage.Close()
                FormForPrintingImage = Nothing
            End If
            FormForPrintingImage = New FormPrintImage()
            FormForPrintingImage.DrawChartPie(DisplayForm)
            ArrayListChartNames.Add(theForecasterObject.NameChartThree)
            ArrayListChartImages.Add(PrintChartImage.PrepareChartImage(FormForPrintingImage, Globals.logPixel))

        End If

        ' Now Set The Details List
        theForecasterObject.PrintSelection(3)
        theForecasterObject.PrintSelection(4)

    End Sub

    Public Shared Sub SetupInitialPrintingIndicators(ByVal ForecasterObject As PlanItem, _
        ByVal FormPrint As FormPrint)
        ' ----------------------------------------------------------------
        PageNumber = 0

        ' Set Mark So That Print Operation Will Print ALL Table Data In Outline Window
        With ForecasterObject
            ' PrintingTreeViewNow or PrintingChartImageNow is set when an image is selected.
            ' MorePrinting... flags are set when a later selection follows it.
            Select Case .ObjectType
                Case "summary"
                    If FormPrint.CheckBox1.Checked Then
                        If FormPrint.CheckBox2.Checked OrElse FormPrint.CheckBox3.Checked Then
                            MorePrintingAfterTreeView = True
                        End If
                        PrintingTreeViewNow = True
                    End If
                Case "montecarloresults"
                    If FormPrint.CheckBox1.Checked Then
                        If FormPrint.CheckBox2.Checked Then
                            MorePrintingAfterChartImage = True
                        End If
                        PrintingChartImageNow = True
                    End If
                Case "decisionrulesresults"
                    If FormPrint.CheckBox1.Checked Then
                        If FormPrint.CheckBox2.Checked OrElse FormPrint.CheckBox3.Checked OrElse FormPrint.CheckBox4.Checked OrElse FormPrint.CheckBox9.Checked Then
                            MorePrintingAfterChartImage = True
                        End If
                        PrintingChartImageNow = True
                    End If
                    If FormPrint.CheckBox2.Checked Then
                        If FormPrint.CheckBox3.Checked OrElse FormPrint.CheckBox4.Checked OrElse FormPrint.CheckBox9.Checked Then
                            MorePrintingAfterChartImage = True
                        End If
                        PrintingChartImageNow = True
                    End If
                    If FormPrint.CheckBox3.Checked Then
                        If FormPrint.CheckBox4.Checked OrElse FormPrint.CheckBox9.Checked Then
                            MorePrintingAfterChartImage = True
                        End If
                        PrintingChartImageNow = True
                    End If
                Case Else
                    If FormPrint.CheckBox1.Checked Then
                        If FormPrint.CheckBox2.Checked OrElse FormPrint.CheckBox8.Checked OrElse FormPrint.CheckBox3.Checked OrElse FormPrint.CheckBox4.Checked Then
                            MorePrintingAfterChartImage = True
                        End If
                        PrintingChartImageNow = True
                    End If
                    If FormPrint.CheckBox2.Checked Then
                        If FormPrint.CheckBox8.Checked OrElse FormPrint.CheckBox3.Checked OrElse FormPrint.CheckBox4.Checked Then
                            MorePrintingAfterChartImage = True
                        End If
                        PrintingChartImageNow = True
                    End If
                    If FormPrint.CheckBox8.Checked Then
                        If FormPrint.CheckBox3.Checked OrElse FormPrint.CheckBox4.Checked Then
                            MorePrintingAfterChartImage = True
                        End If
                        PrintingChartImageNow = True
                    End If
            End Select
        End With

        ' ****************** Set Initial Printing Indicators *****************
        ' Pickup Event Will Change Values During Printing Process
        If ArrayListPrintLines.Count > 0 OrElse PrintingTreeViewNow OrElse PrintingChartImageNow Then

            If PrintingTreeViewNow OrElse PrintingChartImageNow Then
                ImageLastPrintPosition = New Point(0, 0)
                ImageCurrentDir = PrintDirection.Horizontal
                ' -1 means no table has started yet. Once the images are done, the first table is
                ' reached through the ArrayListIndex += 1 steps further down. Without images,
                ' printing starts directly at table 0.
                ArrayListIndex = -1
                ChartImageIndex = 0
            Else
                ArrayListIndex = 0
            End If

            PrintLinesIndex = -1

        End If

    End Sub

    Public Shared Sub SetupSubsequentPrintingIndicators()
        ' ----------------------------------------------------------------

        ' ****************** Set Initial Printing Indicators *****************
        ' Pickup Event Will Change Values During Printing Process
        PrintLinesIndex = -1
        ' A queued window always starts with a chart image, so both image flags are set.
        MorePrintingAfterChartImage = True
        PrintingChartImageNow = True

        ImageLastPrintPosition = New Point(0, 0)
        ImageCurrentDir = PrintDirection.Horizontal
        ArrayListIndex = -1
        ChartImageIndex = 0

    End Sub

    Public Shared Sub BuildArrayFromArrayList(ByVal PrintLineArrayList As ArrayList, ByVal HeaderLine As String, ByVal Indentation As Integer)
        ' Builds A List Of Columns From a List Of Text Lines In ArrayList

        ' First Build A Simple String List
        Dim theVbCount As Integer = PrintLineArrayList.Count
        ' Holds at most 1001 wrapped lines. Producing more raises an IndexOutOfRangeException.
        Dim thePrintLines() As String = New String(1000) {}
        Dim theLines() As String
        Dim theWords() As String
        Dim thei As Integer = 0
        Dim theLength As Integer
        Dim theMaxLength As Integer
        Dim theFirstColumnString As String = ""
        Dim theString As String = ""


        ' ********** Add Each Line From The ArrayList Containers Into PrintLines() *************
        For i = 0 To theVbCount - 1

            ' Split Out Both Parts Of The Line By Tabbing Character
            theLines = Split(CStr(PrintLineArrayList(i)), vbTab)
            theFirstColumnString = theLines(0)
            theLength = MeasureDisplayStringWidth(theFirstColumnString, TablePrintFont)
            If theMaxLength < theLength + ColPadding Then theMaxLength = theLength + ColPadding
            thePrintLines(thei) = theFirstColumnString & vbTab

            ' Then Take Second Component And Word Wrap It
            theWords = Split(theLines(1), " ")
            theString = ""
            For j = 0 To theWords.GetUpperBound(0)
                ' theString carries a leading space, so its length already counts the separators.
                ' For example, " alpha beta" (11) plus a 30-letter word gives 11 + 30 + 1 = 42,
                ' which is over 40, so the word starts a new line. That line begins with a tab so
                ' it prints in the second column.
                If theString.Length + theWords(j).Length + 1 > 40 Then
                    thePrintLines(thei) &= theString
                    theString = ""
                    thei += 1
                    thePrintLines(thei) = vbTab
                End If
                theString &= " " & theWords(j)
            Next
            thePrintLines(thei) &= theString
            thei += 1
        Next

        ' With no entries thei is 0, and this leaves an empty array that GetPrintLine treats as an
        ' empty table.
        ReDim Preserve thePrintLines(thei - 1)

        ' Index 1 is the title printed above the table. Index 0 holds the file name.
        Dim theHeaderLines() As String = New String(1) {Globals.CurrentFileNameSansExtension, HeaderLine}
        ' Widths are added one after another as x offsets. For example, Indentation 10 and a
        ' widest label of 80 plus 20 padding place the label at left + 10 and the wrapped text at
        ' left + 110.
        Dim theColumnWidths() As Single = New Single() {Indentation, theMaxLength, 350}

        ' Print The Arrays
        PrintThisArray(theHeaderLines, thePrintLines, theColumnWidths)

    End Sub

    ''' <summary>
    ''' The three lists stay parallel: one index gives a table's header lines, print lines and
    ''' column widths.
    ''' </summary>
    Public Shared Sub PrintThisArray(ByRef theHeaderLines() As String, ByRef thePrintLines() As String, ByRef theColumnWidths() As Single)
        ' Queue Up The Lists To The ArrayLists

        ' Add Each Line From The ArrayLists
        ArrayListHeaderLines.Add(theHeaderLines)
        ArrayListPrintLines.Add(thePrintLines)
        ArrayListColumnWidths.Add(theColumnWidths)

    End Sub

#End Region

#Region " Print Events Handlers "
    ' See Microsoft KB Article ID 314967 For Greater Detail Of These Routines

    Private Shared Sub BeginPrintEvent(ByVal sender As Object, ByVal ev As Drawing.Printing.PrintEventArgs)
        ' This Event Is Raised After The PrintDialog Is OKed

        Try
            ' ***************   Add Any Initialization After The PrintDialog Is OKed  ******************

            ' Setup Initial Printing Request Data
            ' This Operation May Close And Open New Images So Need To Do Here
            ' -----------------------------------------------------------------------------------------
            SetupInitialPrintRequestData(ForecasterObject, FormPrint, DisplayForm)

            ' Setup Initial Printing Indicators
            SetupInitialPrintingIndicators(ForecasterObject, FormPrint)

            ' Any Nothing image stops setup at once and sets the flag that PrintPageEvent and
            ' PrintThisRequest test.
            For Each theImage As Image In ArrayListTreeImages
                If theImage Is Nothing Then
                    ImagesAreNothing = True
                    Exit Sub
                End If
            Next

            For Each theImage As Image In ArrayListChartImages
                If theImage Is Nothing Then
                    ImagesAreNothing = True
                    Exit Sub
                End If
            Next

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Sub

    Private Shared Sub PrintPageEvent(ByVal sender As Object, ByVal ev As Drawing.Printing.PrintPageEventArgs)
        ' Printing For Each Page Is Driven By This Routine
        ' -------------------------------------------------
        Try

            ' BeginPrint found a Nothing image. Ending the job here lets PrintThisRequest show its
            ' message after Print or the preview returns.
            If ImagesAreNothing Then
                ev.HasMorePages = False          ' This Entire Event Is Then Canceled Immediately After
                Exit Sub                            ' This Entire Printing Operation Is Canceled
            End If

            ' RedundantPrintEventsCount is reset to 0 before each request. While it is above 1,
            ' pages are left blank.
            If RedundantPrintEventsCount > 1 Then
                Exit Sub
            End If

            ' Mono's printer graphics (libgdiplus) place text and image slices in points but lines
            ' in hundredths of an inch; in points scaled to hundredths all of them land as asked.
            ' The one graphics serves every page, so the scale is set, not multiplied.
            If Environment.OSVersion.Platform = PlatformID.Unix AndAlso TypeOf sender Is PrintDocument AndAlso _
               Not CType(sender, PrintDocument).PrintController.IsPreview Then
                ev.Graphics.PageUnit = GraphicsUnit.Point
                ev.Graphics.Transform = New Drawing2D.Matrix(0.72F, 0, 0, 0.72F, 0, 0)
            End If

            ' ------------- Declare Variables  --------------
            Dim iPage As Integer = 0
            Dim xLeft As Single = ev.MarginBounds.Left
            Dim yTop As Single = ev.MarginBounds.Top
            Dim xOffset As Single = 0
            Dim theMaxLinesPerPage As Integer
            Dim theLineHeight As Single
            Dim theXpos As Single = 0
            Dim theYpos As Single = 0
            Dim theCurrentLine As String = Nothing
            Dim theHeader As String = Nothing
            Dim theIncrementLineCount As Integer = 2
            Dim theLines() As String
            Dim theLastWasChartImage As Boolean = False

            ' With nothing selected and no window queued, the job is cancelled before any page is
            ' drawn.
            If ArrayListTreeImages.Count = 0 AndAlso ArrayListChartImages.Count = 0 AndAlso _
               ArrayListHeaderLines.Count = 0 AndAlso ArrayListPrintLines.Count = 0 AndAlso _
               DisplayWindowMenuIndex = -1 Then
                ' Nothing Was Selected To Print, So Cancel The Print Job
                ev.Cancel = True
                Exit Sub
            End If

            ' Print The Windows Menu First Item. Open Window To Be Tiled Right/Left - Not Done Here
            If Not PrintingTreeViewNow AndAlso Not PrintingChartImageNow AndAlso _
                ArrayListPrintLines.Count <= 0 AndAlso _
                DisplayWindowMenuIndex <> -1 AndAlso _
                DisplayWindowMenuIndex < FormMDI.PrintToolStripMenuItem.DropDownItems.Count Then

                SetupSubsequentPrintRequestData(DisplayWindowMenuIndex)
                SetupSubsequentPrintingIndicators()
                DisplayWindowMenuIndex += 1

            End If

            ' Get Header String
            theHeader = Globals.CurrentFileNameSansExtension
            theHeader &= " - Forecaster " & Globals.VersionCaption

            ' ------ Loop Until New Page Is Needed ----------
            Dim theHeaderText As String = theHeader
            If Not theHeaderText Is Nothing AndAlso theHeaderText.Length > 0 Then

                ' *** Apply A Header If One Exists ***
                Dim theHeaderLineSize As SizeF = ev.Graphics.MeasureString(theHeaderText, HeaderPrintFont)

                ' Place The Header Halfway Between The Page Top And The Top Margin
                Dim theOffsetY As Integer = CInt((ev.MarginBounds.Top - ev.PageBounds.Top) / 2)
                Dim printLoc2 As New PointF(ev.MarginBounds.Left, CSng(theOffsetY))
                ev.Graphics.DrawString(theHeaderText, HeaderPrintFont, Brushes.Black, printLoc2)

            End If

            ' Calculate Table Print AND Chart Image Properties Below:
            ' The Chart Image Properties Are Referenced Elsewhere
            theLineHeight = TableBoldPrintFont.GetHeight(ev.Graphics) * 1.1
            theMaxLinesPerPage = CInt(Math.Floor(ev.MarginBounds.Height / theLineHeight))

            Do
                ' If The Identical Instruction Has Data, Print Its Version
                '   -  First Print The Label

                If PrintingTreeViewNow Then
                    theCurrentLine = "The Outline Tree Graph"
                    theXpos = xLeft + xOffset
                ElseIf PrintingChartImageNow Then
                    ' ArrayListChartNames and ArrayListChartImages are filled in pairs, so
                    ' ChartImageIndex selects a chart's title and its image together.
                    theCurrentLine = CStr(ArrayListChartNames(ChartImageIndex))
                    theXpos = xLeft + xOffset
                ElseIf ArrayListPrintLines.Count > 0 Then
                    theCurrentLine = CStr(ArrayListHeaderLines(ArrayListIndex)(1))
                    If Not theCurrentLine Is Nothing AndAlso theCurrentLine.Length > 0 Then
                        theXpos = xLeft + ArrayListColumnWidths(ArrayListIndex)(0)
                    End If
                End If

                ' iPage counts lines down from the top margin. Each label takes
                ' theIncrementLineCount lines.
                theYpos = yTop + (iPage * theLineHeight)
                ev.Graphics.DrawString(theCurrentLine, TableBoldPrintFont, Brushes.Black, theXpos, theYpos, New StringFormat())

                ' Increment And Sustain Count. This Also Implies That An Image Or Print Line Was Actually Printed.
                ' --------------------------------------------------------------------------------------------------
                iPage += theIncrementLineCount

                ' If The Identical Instruction Has Data, Print Its Version
                '   -  Second Print The Line Data (Intersperse This With Any Print Image Keeping The Same Order We Added Data)

                If PrintingTreeViewNow Then
                    ' The flag is read again after the call. While it stays set, the page ends
                    ' here and the next PrintPage event goes on with the image. This exit also
                    ' skips the page number drawn below.
                    PrintTreeview.PrintPage(CType(ArrayListTreeImages(0), Image), ev, CInt(iPage * theLineHeight))

                    ' If An Image Is Printing, Then Exit This Page Event And Watch For Next Event In Printing
                    If PrintingTreeViewNow Then
                        Exit Sub
                    End If

                    ' Else Perform A Loop And Continue Printing Next Line
                    iPage += LastImagePositionY / theLineHeight
                    theCurrentLine = Nothing
                    theLastWasChartImage = False

                ElseIf PrintingChartImageNow Then
                    PrintChartImage.PrintPage(CType(ArrayListChartImages(ChartImageIndex), Image), ev, CInt(iPage * theLineHeight))

                    ' If An Image Is Printing, Then Exit This Page Event And Watch For Next Event In Printing
                    If PrintingChartImageNow Then
                        ' Returning here leaves ChartImageIndex unchanged, so the next page goes
                        ' on with the same image.
                        Exit Sub
                    End If

                    ' Else Print Any Next Chart Image
                    ChartImageIndex += 1
                    iPage += LastImagePositionY / theLineHeight
                    theCurrentLine = Nothing
                    theLastWasChartImage = True
                ElseIf ArrayListPrintLines.Count > 0 Then
                    ' If No Image Is To Be Printed, Then Line Print For Table Is Next
                    theLineHeight = TablePrintFont.GetHeight(ev.Graphics) * 1.1

                    ' -------- Loop Until Table Line Data Is Ended Or Page Is Full ---------------
                    Do While iPage < theMaxLinesPerPage

                        ' Get The Columns Separated By <tab>
                        theCurrentLine = GetPrintLine()
                        If theCurrentLine Is Nothing Then
                            ' End Of The Table Is Reached. This Line Print For This Table Is Complete
                            Exit Do
                        End If

                        theLines = Split(theCurrentLine, vbTab)
                        theXpos = xLeft
                        theYpos = yTop + (iPage * theLineHeight)

                        ' --- Print Each Of The columns: Loop Until End Of This Line --------
                        '   -   A Column Can Spill Onto The Next Line, But If No
                        '       Matching Column, Then Its Line Is Assumed To Be Blank
                        For j = 0 To theLines.GetUpperBound(0)
                            ' Offset Each Column According To ColumnWidths
                            ' Columns Beyond The Last Width Are Offset By 100
                            If j > ColumnWidths.GetUpperBound(0) Then
                                theXpos += 100.0F
                            Else
                                theXpos += ColumnWidths(j)
                            End If
                            ev.Graphics.DrawString(theLines(j), TablePrintFont, Brushes.Black, theXpos, theYpos, New StringFormat())
                        Next

                        ' -- Loop End: Increment To Next Column, Continue Until End Of This Line --
                        ' Don't Add Line Count Here. This Was Done At Top To Capture Diff Between
                        ' Table Line Data And Header Or Image. 
                        iPage += 1
                    Loop   ' ------ End Loop: Page Full, Jump To Next Page ------

                    ' Look Ahead At The Next Line To Prepare For Next Page Of Data
                    If Not theCurrentLine Is Nothing Then
                        theCurrentLine = GetPrintLine(True)
                    End If
                End If

                Dim ContinueNextPageForImage As Boolean = False
                If theCurrentLine Is Nothing Then

                    ' ******************** If A Table Line Has Just Completed ******************
                    iPage += 2 ' The Result Of doing A NextPage - 2 Lines

                    ' More chart images remain, so the image state is reset for the next one. The
                    ' loop goes on only if that image fits on this page.
                    If ArrayListChartImages.Count > ChartImageIndex Then
                        ' Preset The Image Indicator So The Next Image Can Print For The
                        ' Next <OK> Of Multiple Charts For The Same Instruction
                        PrintingChartImageNow = True
                        ImageLastPrintPosition = New Point(0, 0)
                        ImageCurrentDir = PrintDirection.Horizontal

                        ' Image Exists And Then ***********************************************************
                        If CType(ArrayListChartImages(ChartImageIndex), Image).Height < (theMaxLinesPerPage - (iPage + theIncrementLineCount)) * theLineHeight Then
                            ' There Is Room On This Page, Loop Back And Print The Chart Image That Will Fit
                            ContinueNextPageForImage = True
                        End If
                    ElseIf ArrayListIndex < ArrayListHeaderLines.Count - 1 Then
                        Dim LinesLeftOnPage As Integer = theMaxLinesPerPage - (iPage + theIncrementLineCount)

                        ' Next ARRAY *************************************************************
                        ' If This Is A Two Column Chart, Then Print The Array If It Fits
                        ' On The Remainder Of The Page Or At Least 3 More Lines If It Does Not
                        If theLastWasChartImage AndAlso LinesLeftOnPage > 3 OrElse _
                           ArrayListPrintLines(ArrayListIndex + 1).GetLength(0) <= LinesLeftOnPage Then
                            ArrayListIndex += 1
                            PrintLinesIndex = -1
                            ContinueNextPageForImage = True
                        End If
                    End If
                End If

                If Not ContinueNextPageForImage Then
                    Exit Do
                End If
            Loop

            ' ************************************************************
            ' Add The Page Number To The Current Page
            Dim theText As String
            PageNumber += 1
            theText = PageNumber.ToString(System.Globalization.NumberFormatInfo.CurrentInfo)
            Dim textMeasure As SizeF = ev.Graphics.MeasureString(theText, TablePrintFont)
            ' Centred across the page width and vertically on the middle of the bottom margin,
            ' then raised by two text heights. For example, a page bottom of 1100 and a margin
            ' bottom of 1000 give a centre at y 1050.
            Dim textCenterPoint As PointF = New PointF(CSng(ev.PageBounds.Width / 2), _
               CSng((ev.MarginBounds.Bottom + (ev.PageBounds.Bottom - ev.MarginBounds.Bottom) / 2)))
            Dim textUpperLeft As PointF = New PointF(textCenterPoint.X - textMeasure.Width / 2, textCenterPoint.Y - 2 * textMeasure.Height)
            ev.Graphics.DrawString(theText, TablePrintFont, Brushes.Black, textUpperLeft)

            ' Order of continuation: an unfinished table, then the next queued table, then the
            ' next window from the Print menu. Only when none remain does the job end.
            If Not theCurrentLine Is Nothing Then
                ' Print The Rest Of The Table On The Following Page
                ev.HasMorePages = True
            ElseIf ArrayListIndex < ArrayListHeaderLines.Count - 1 Then
                ' If No More Image, Then Start A New Array
                ArrayListIndex += 1
                PrintLinesIndex = -1
                ev.HasMorePages = True
            ElseIf DisplayWindowMenuIndex <> -1 AndAlso DisplayWindowMenuIndex < FormMDI.PrintToolStripMenuItem.DropDownItems.Count Then
                ' End Of This Windows Data, Then See If There Is Another Window To Print As Initiated
                ' By FormPrint CheckBox4 Option When It Is Still Checked. Initiate Next Window To Print
                SetupSubsequentPrintRequestData(DisplayWindowMenuIndex)
                SetupSubsequentPrintingIndicators()
                DisplayWindowMenuIndex += 1
                ev.HasMorePages = True
            Else
                ' End Printing
                ev.HasMorePages = False
                If Not FormForPrintingImage Is Nothing Then
                    FormForPrintingImage.Hide()
                End If
            End If

        Catch ex As Exception
            ' Cancels the job, then rethrows to the code that called Print or opened the preview.
            ev.Cancel = True
            ' Throw The Last Error: ReThrows Last Caught Exception Which Forecaster Catches Again
            Throw ex
        End Try

    End Sub

    Private Shared Function GetPrintLine(Optional ByVal LookAhead As Boolean = False) As String
        ' Retrieves The Print Lines From The Two Arrays To Load Into DrawString For Printing
        ' ----------------------------------------------------------------------------------

        ' This Operation Actually Only Gets The Print Line - Lookahead Determines Whether The
        ' Line Gets Changed When It Becomes Current Or To Look At It In Advance
        If PrintLinesIndex < 0 Then
            ' The current table is loaded only while PrintLinesIndex is below zero. ArrayListIndex
            ' must therefore point at the new table before PrintLinesIndex is reset to -1.
            PrintLines = CType(ArrayListPrintLines(ArrayListIndex), String())
            ColumnWidths = CType(ArrayListColumnWidths(ArrayListIndex), Single())
        End If

        ' PrintLinesIndex is the index of the last line printed, so -1 means none yet. Once it
        ' reaches the upper bound, both normal and look-ahead calls return Nothing. An empty array
        ' has upper bound -1 and returns Nothing straight away.
        If PrintLinesIndex >= PrintLines.GetUpperBound(0) Then
            ' Increment Of Parameters Index Is Out Of Bound, So This Print Job Is Now Completed
            Return Nothing
        Else

            If LookAhead Then
                Return CStr(PrintLines(PrintLinesIndex + 1))
            Else
                PrintLinesIndex += 1 ' Increment To Next Line To Be Printed
                Return CStr(PrintLines(PrintLinesIndex))
            End If

        End If

    End Function

#End Region

#Region " Build Arrays From Objects "

    ''' <summary>
    ''' The order of these calls sets the order in which the tables print.
    ''' </summary>
    Private Shared Sub BuildArraysFromObjects()

        BuildArraysFromParentObjects(ParametersCollection)

        ' Build Outline State
        BuildArraysFromParentObjects(Persons)
        BuildArraysFromParentObjects(Accounts)
        BuildArraysFromParentObjects(IRAs)
        BuildArraysFromParentObjects(Pensions)
        BuildArraysFromParentObjects(Annuities)
        BuildArraysFromParentObjects(Insurances)
    End Sub

    ''' <summary>
    ''' A collection that is Nothing or empty adds nothing. Each item is followed by its instruction
    ''' lists.
    ''' </summary>
    Private Shared Sub BuildArraysFromParentObjects(ByVal Collection1 As PlanItem)

        If Not Collection1 Is Nothing AndAlso Collection1.Count <> 0 Then
            For Each theObject As PlanItem In Collection1.theCollection
                BuildArraysFromSingleObject(theObject, 6)

                BuildArraysFromInstructions(theObject)
            Next
        End If
    End Sub

    ''' <summary>
    ''' Instruction lists print in this order. Ones that are Nothing or empty are skipped.
    ''' </summary>
    Public Shared Sub BuildArraysFromInstructions(ByVal ForecasterObject As PlanItem)

        Dim theObject1 As PlanItem = ForecasterObject

        BuildArraysFromChildObjects(theObject1.Deposits)

        BuildArraysFromChildObjects(theObject1.Payouts)

        BuildArraysFromChildObjects(theObject1.Transfers)

        BuildArraysFromChildObjects(theObject1.Payins)

        BuildArraysFromChildObjects(theObject1.Beneficiaries)

        BuildArraysFromChildObjects(theObject1.ParmChanges)
    End Sub

    Private Shared Sub BuildArraysFromChildObjects(ByVal Collection2 As PlanItem)

        If Not Collection2 Is Nothing AndAlso Collection2.Count <> 0 Then
            For Each theObject As PlanItem In Collection2.theCollection
                BuildArraysFromSingleObject(theObject, 6)
            Next
        End If
    End Sub

    Private Shared Sub BuildArraysFromSingleObject(ByVal ForecasterObject As PlanItem, ByVal PrintSelection As Integer)
        ' Call Each Object To Put Print Data In The Respective ArrayList
        ' PrintSelection 6 - Calls Each Object To Build The Print Array
        ' --------------------------------------------------
        ForecasterObject.PrintSelection(PrintSelection)
    End Sub

#End Region

End Class
