Imports System.Drawing
Imports System.Drawing.Printing
Imports System.Reflection
Imports System.Windows.Forms
Imports System.Xml.Linq
Imports Garsaria
Imports Garsaria.ObjectRoutines

''' <summary>
''' File > Print and File > Export To Excel for the outline and the result windows. A print job runs
''' PrintManager's page handlers on bitmaps, as a PrintDocument runs them on a printer's pages; an
''' export goes through FormExport into the Excel stand-in, whose workbook file is read back.
''' </summary>
Public Class PrintExportTests
    Implements IDisposable

    Private Messages As New List(Of String)
    Private Previewed As New List(Of String)
    Private OnDialog As Action(Of Form)
    Private WithEvents Watcher As New Timer With {.Interval = 50, .Enabled = True}
    Private Const Hidden As BindingFlags = BindingFlags.NonPublic Or BindingFlags.Static Or BindingFlags.Instance
    Private Shared ReadOnly Ss As XNamespace = "urn:schemas-microsoft-com:office:spreadsheet"

    ''' <summary>
    ''' Without a shown main window no form really closes, so the result windows and the outline are
    ''' closed here as their FormClosed and FormClosing handlers close them.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        For Each Item In Garsaria.My.Forms.FormMDI.PrintToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem).Select(Function(m) CType(m.Tag, PlanItem)).ToList
            Dim Display = DisplayManager.FindObjectsForm(Item)
            If Display IsNot Nothing Then DisplayManager.CloseOneCalculationDisplay(Display, True)
        Next
        If MDIChildOutline IsNot Nothing Then
            SkipSaveDataTest = True
            GetType(FormOutline).GetMethod("FormOutline_FormClosing", Hidden).Invoke(MDIChildOutline, {Nothing, New FormClosingEventArgs(CloseReason.UserClosing, False)})
            SkipSaveDataTest = False
        End If
        Watcher.Dispose()
    End Sub

    ''' <summary>
    ''' Message boxes are noted and answered No or OK; a print or export dialog gets OnDialog; a print
    ''' preview's paper is noted and the preview closed.
    ''' </summary>
    Private Sub Watcher_Tick(sender As Object, e As EventArgs) Handles Watcher.Tick
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If f.GetType.Name = "MessageBoxForm" AndAlso f.Visible Then
                Messages.Add(CStr(f.GetType.GetField("msgbox_text", Hidden).GetValue(f)))
                Dim Buttons = CType(f.GetType.GetField("buttons", Hidden).GetValue(f), Button()).Where(Function(b) b IsNot Nothing)
                Buttons.OrderBy(Function(b) If(b.Text.Replace("&", "") = "No", 0, 1)).First.PerformClick()
            ElseIf (TypeOf f Is FormPrint OrElse TypeOf f Is FormExport) AndAlso f.Visible AndAlso OnDialog IsNot Nothing Then
                Dim Act = OnDialog
                OnDialog = Nothing
                Act(f)
            ElseIf TypeOf f Is PrintPreviewDialog AndAlso f.Visible Then
                Previewed.Add(CType(f, PrintPreviewDialog).Document.DefaultPageSettings.PaperSize.PaperName)
                f.Close()
            End If
        Next
    End Sub

    ''' <summary>
    ''' The plan opened as File > Open opens it (read, then shown in the outline), then Calculate's
    ''' forecast and result windows: an IRA and a savings account paying 20,000 a year from 2025.
    ''' </summary>
    Private Shared Sub CalculatedPlan()
        ' Windows of earlier tests never really close without a shown main window: they go here.
        Garsaria.My.Forms.FormMDI.PrintToolStripMenuItem.DropDownItems.Clear()
        MDIChildOutline = Nothing
        TestPlans.Load(TestPlans.PlanXml("<iras><ira><title>IRA</title><owner>Pat</owner><startingvalue>300000</startingvalue></ira></iras>" &
            "<accounts><account><title>Savings</title><initialowner>Pat</initialowner><startingvalue>150000</startingvalue><taxnormal>True</taxnormal></account></accounts>",
            "<planyearlybuyingpower>20000</planyearlybuyingpower><roisd>0</roisd><colasd>0</colasd><seed>7</seed><trials>5</trials>"), "/tmp/Retirement.frc")
        CurrentFileNameSansExtension = "Retirement"
        GetType(FormMDI).GetMethod("NewOutline", Hidden).Invoke(Garsaria.My.Forms.FormMDI, {FormWindowState.Normal, False})
        Assert.True(Garsaria.My.Forms.FormMDI.CalculateForecast(True))
        Assert.True(DisplayManager.OpenAllCalculationDisplays(Garsaria.My.Forms.FormMDI, Garsaria.My.Forms.FormMDI.WindowToolStripMenuItem))
    End Sub

    ''' <summary>A withdrawal-rules run and its window, as the main window's Wthdrw Rules button runs them.</summary>
    Private Shared Sub WithdrawalRulesRun()
        RunningDecisionRules = True
        MonteCarloTrials = Parameters.Trials
        MonteCarloResults = New PlanItem("decisionrulesresults", False)
        DialogFormProgress = New FormProgress With {.Owner = Garsaria.My.Forms.FormMDI}
        Assert.Equal(DialogResult.OK, DialogFormProgress.ShowDialog())
        DialogFormProgress = Nothing
        DisplayManager.SetupDecisionRulesWindow(MonteCarloResults)
        FinalizeDecisionRulesSimulations()
        RunningDecisionRules = False
    End Sub

    ''' <summary>A File > Print entry: "Plan Details..." is the outline's, the others are the result windows'.</summary>
    Private Shared Function Entry(Text As String) As ToolStripItem
        Return Garsaria.My.Forms.FormMDI.PrintToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem).Last(Function(m) m.Text = Text)
    End Function

    ''' <summary>Ticks a dialog's check box by its text, as a click does.</summary>
    Private Shared Sub Tick(f As Form, Text As String)
        Dim Box = f.Controls.OfType(Of CheckBox).First(Function(c) c.Text.Trim = Text)
        Assert.True(Box.Visible AndAlso Box.Enabled, Text)
        GetType(Control).GetMethod("OnClick", Hidden).Invoke(Box, {EventArgs.Empty})
    End Sub

    ''' <summary>File > Print > the window's entry; the dialog that opens is printed as Printing does.</summary>
    Private Function PrintPages(Window As String, ParamArray Boxes() As String) As List(Of Bitmap)
        Dim Pages As New List(Of Bitmap)
        OnDialog = Sub(f) Printing(CType(f, FormPrint), Boxes, Pages)
        Entry(Window).PerformClick()
        Assert.Empty(Messages)
        Return Pages
    End Function

    ''' <summary>
    ''' The boxes ticked, then the job as PrintThisRequest's PrintDocument runs it: BeginPrint, then
    ''' PrintPage on letter pages at 100 dpi with 1 inch margins until the last; the dialog closed.
    ''' </summary>
    Private Shared Sub Printing(Dialog As FormPrint, Boxes() As String, Pages As List(Of Bitmap))
        Try
            For Each b In Boxes : Tick(Dialog, b) : Next
            Dim T = GetType(PrintManager)
            T.GetField("FormPrint", Hidden).SetValue(Nothing, Dialog)
            T.GetField("ForecasterObject", Hidden).SetValue(Nothing, Dialog.ForecasterObject)
            T.GetMethod("BeginPrintEvent", Hidden).Invoke(Nothing, {Nothing, New PrintEventArgs()})
            Do
                Dim Page As New Bitmap(850, 1100)
                Graphics.FromImage(Page).Clear(Color.White)
                Dim Ev As New PrintPageEventArgs(Graphics.FromImage(Page), New Rectangle(100, 100, 650, 900), New Rectangle(0, 0, 850, 1100), New PageSettings())
                T.GetMethod("PrintPageEvent", Hidden).Invoke(Nothing, {Nothing, Ev})
                Pages.Add(Page)
                If Not Ev.HasMorePages OrElse Pages.Count = 20 Then Exit Do
            Loop
        Finally
            Dialog.Close()
        End Try
    End Sub

    ''' <summary>
    ''' File > Export To Excel with the window active (after a result window was), the boxes
    ''' ticked, Export; returns the workbook file the stand-in writes when Excel is made visible.
    ''' </summary>
    Private Function Export(Window As String, ParamArray Boxes() As String) As XElement
        Dim Folder = IO.Path.Combine(IO.Path.GetTempPath(), "forecaster-export-" & Guid.NewGuid.ToString("N"))
        Environment.SetEnvironmentVariable("FORECASTER_EXCEL_FOLDER", Folder)
        OnDialog = Sub(f)
                       Try
                           For Each b In Boxes : Tick(f, b) : Next
                           CType(f, FormExport).ButtonExport.PerformClick()
                       Finally
                           f.Close()
                       End Try
                   End Sub
        ExportManager.UpdateExportMenu(CType(Entry("Plan Overall Results...").Tag, PlanItem))
        ExportManager.UpdateExportMenu(CType(Entry(Window).Tag, PlanItem))
        Garsaria.My.Forms.FormMDI.ExportToolStripMenuItem.PerformClick()
        Assert.Empty(Messages)
        Return XElement.Load(IO.Directory.GetFiles(Folder, "*.xml").Single)
    End Function

    ''' <summary>A sheet's rows, each as its cell values joined by tabs.</summary>
    Private Shared Function Rows(Book As XElement, Sheet As String) As List(Of String)
        Return Book.Elements(Ss + "Worksheet").Single(Function(w) CStr(w.Attribute(Ss + "Name")) = Sheet).Descendants(Ss + "Row") _
            .Select(Function(r) String.Join(vbTab, r.Descendants(Ss + "Data").Select(Function(d) d.Value))).ToList
    End Function

    ''' <summary>Whether a page area holds a pixel of about this colour.</summary>
    Private Shared Function Has(Page As Bitmap, Area As Rectangle, Wanted As Color) As Boolean
        For y = Area.Top To Area.Bottom - 1
            For x = Area.Left To Area.Right - 1
                Dim c = Page.GetPixel(x, y)
                If Math.Abs(CInt(c.R) - Wanted.R) + Math.Abs(CInt(c.G) - Wanted.G) + Math.Abs(CInt(c.B) - Wanted.B) < 40 Then Return True
            Next
        Next
        Return False
    End Function

    Private Shared Function SamePixels(a As Bitmap, b As Bitmap) As Boolean
        If a.Size <> b.Size Then Return False
        For y = 0 To a.Height - 1
            For x = 0 To a.Width - 1
                If a.GetPixel(x, y) <> b.GetPixel(x, y) Then Return False
            Next
        Next
        Return True
    End Function

    <Fact>
    Public Sub OutlinePrintsTreeGraphAndTables()
        CalculatedPlan()
        Dim Pages = PrintPages("Plan Details...", "The Outline Window Tree Graph", "All Table Data From Whole Plan")
        ' Page 1: the tree graph (drawn from the outline's TreeView) above the first tables.
        Assert.Equal(2, Pages.Count)
        Assert.True(Has(Pages(0), New Rectangle(130, 140, 200, 100), Color.Black))
        Assert.True(Has(Pages(1), New Rectangle(100, 100, 650, 100), Color.Black))
    End Sub

    <Fact>
    Public Sub EveryPrintOfASessionIsOnThePrintersPaper()
        ' Mono gave the printer's own paper to the first document of a process only, later ones A4.
        Dim Printers = PrinterSettings.InstalledPrinters
        Dim Paper = New PrinterSettings().DefaultPageSettings.PaperSize.PaperName
        CalculatedPlan()
        For Each Job In {1, 2}
            OnDialog = Sub(f)
                           Dim Dialog = CType(f, FormPrint)
                           Dialog.CheckBox5.Checked = True
                           Tick(f, "The Outline Window Tree Graph")
                           ' Clicked once this tick is over, so that the preview's ticks come.
                           Dialog.BeginInvoke(Sub()
                                                  Dialog.ButtonPrint.PerformClick()
                                                  Dialog.Close()
                                              End Sub)
                       End Sub
            Entry("Plan Details...").PerformClick()
        Next
        Assert.Equal({Paper, Paper}, Previewed)
    End Sub

    <Fact>
    Public Sub ResultWindowPrintsChartAndTables()
        CalculatedPlan()
        Dim Pages = PrintPages("IRA...", "The Line Chart", "The Year End Results", "The Transaction Journal")
        ' The chart image on page 1 holds the balance line and the legend's coloured boxes.
        Assert.Equal(2, Pages.Count)
        Dim Chart As New Rectangle(100, 140, 650, 160)
        Assert.True(Has(Pages(0), Chart, Color.DodgerBlue))
        Assert.True(Has(Pages(0), Chart, Color.Lime))
        Assert.True(Has(Pages(0), Chart, Color.Gold))
    End Sub

    <Fact>
    Public Sub ExportWritesTreeComponentsAndResultSheets()
        CalculatedPlan()
        Dim Book = Export("Plan Details...", "The Outline Window Tree Graph", "Component Data Of Selected Tree Node",
                          "All Component Data From Whole Plan", "All The Displayed Charts And Tables Of Results")
        Assert.Equal({"Tree Graph", "Plan Summary Table", "All Components", "Combined Results ", "Estate Results ",
                      "Savings Results", "Savings Journal", "IRA Results", "IRA Journal"},
                     Book.Elements(Ss + "Worksheet").Select(Function(w) CStr(w.Attribute(Ss + "Name"))).ToArray)
        Assert.Equal("Retirement", Rows(Book, "Tree Graph")(0))
        Assert.Contains(" Starting Value" & vbTab & "300000", Rows(Book, "All Components"))
        ' Year, start balance, earnings, receipts, taxes, transfers, payout, end balance; then the chart's table.
        Assert.Equal("2025	300000	15000	0	0	0	20000	295000	2025	295000	15000	0	20000", Rows(Book, "IRA Results")(3))
        Assert.Equal("2025	450000	22500	0	20000	452500	2025	452500	22500	0	20000", Rows(Book, "Combined Results ")(3))
        Assert.Contains("2050" & vbTab & "******" & vbTab & "  Death of Pat at end of year, age 90", Rows(Book, "Savings Journal"))
    End Sub

    <Fact>
    Public Sub WithdrawalRulesExportTablesStartInTheFirstYear()
        CalculatedPlan()
        WithdrawalRulesRun()
        ' The chart lines of the window, year by year, start in the plan's first year.
        Assert.StartsWith("2025" & vbTab, DisplayManager.WithdrawalRulesArray3(0))
        Dim Accounting = Rows(Export("Withdrawal Rules Simulation...", "Only Selected Window - (Withdrawal Rules Simulation)"), "Withdrawal Accounting")
        ' Under the headings, funding then portfolio percentiles: 2025 ends with the IRA's 295,000.
        Dim Headings = Accounting.FindIndex(Function(r) r.StartsWith("90th Percentile"))
        Assert.Equal("2025	20000	20000	20000	2025	295000	295000	295000", Accounting(Headings + 1))
        Assert.EndsWith("2050	20000	20000	20000	2050	44435	44435	44435", Accounting(Headings + 26))
        ' Once the window is gone (here with the plan opened again), its results are no displayed result.
        CalculatedPlan()
        Dim Sheets = Export("Plan Details...", "All The Displayed Charts And Tables Of Results").Elements(Ss + "Worksheet")
        Assert.DoesNotContain("Withdrawal Accounting", Sheets.Select(Function(w) CStr(w.Attribute(Ss + "Name"))))
    End Sub

    <Fact>
    Public Sub WithdrawalRulesChartsPrintAlikeFromEitherEntry()
        CalculatedPlan()
        PrintPages("Plan Details...", "All The Displayed Result Data")
        WithdrawalRulesRun()
        Dim Images = GetType(PrintManager).GetField("ArrayListChartImages", Hidden)
        ' One chart from its own window: one page, though a window opened after the last job.
        Assert.Single(PrintPages("Withdrawal Rules Simulation...", "Yearly Portfolio Values Chart"))
        Dim Own = New Bitmap(CType(CType(Images.GetValue(Nothing), ArrayList)(0), Image))
        ' The same chart printed with all the result windows, after the window's other two charts.
        PrintPages("Plan Details...", "All The Displayed Result Data")
        Assert.True(SamePixels(Own, New Bitmap(CType(CType(Images.GetValue(Nothing), ArrayList)(2), Image))))
    End Sub

End Class
