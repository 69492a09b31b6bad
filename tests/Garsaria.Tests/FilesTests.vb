Imports System.IO
Imports System.Reflection
Imports System.Windows.Forms
Imports Garsaria
Imports Garsaria.ObjectRoutines

''' <summary>
''' The plan-file jobs of FormMDI: New, Open (encoded, plain XML, version-2 archive), Save, Save As,
''' Close, recent files and drag-drop, driven through the menu items and FormMDI's own methods.
''' Message boxes, file dialogs and the plan-list form are answered while they are up.
''' </summary>
Public Class FilesTests
    Implements IDisposable

    Private ReadOnly Mdi As FormMDI = Garsaria.My.Forms.FormMDI
    Private ReadOnly Dir As String = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), "FilesTests-" & Guid.NewGuid.ToString("N"))).FullName
    Private Messages As New List(Of String)
    Private Replies As New Queue(Of String)
    Private DialogNames As New Queue(Of String)
    Private WithEvents Watcher As New Timer With {.Interval = 30}
    Private Clicking As Boolean

    Public Sub New()
        BuildLifeExpectancyArrays()
        Dim v = GetType(FormMDI).Assembly.GetName.Version
        VersionCaption = v.Major & "." & v.Minor & "." & v.Build
        FullVersionCaption = VersionCaption & ".0"
        ' As FormMDI_Load does: the per-user plan list and the recent-files list.
        PlanList.UnlimitedFilesUserPriviledge = PlanList.ReadUserPriviledgeFromRegistry()
        PlanList.SetPlanFileLimits()
        PlanList.ReadSavedFileNamesFromRegistry()
        If Mru Is Nothing Then Mru = New MruList("forecaster", Mdi.FileToolStripMenuItem, MruListCount)
        If XMLDocSavedVersion Is Nothing Then
            RemoveAllObjects()
            XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()
        End If
        ' The main window is shown without its Load (notices, splash, update check), so the outline is on screen.
        If Not Mdi.Visible Then
            Dim loadKey = GetType(Form).GetField("LoadEvent", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
            Dim events = CType(GetType(System.ComponentModel.Component).GetProperty("Events", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Mdi), System.ComponentModel.EventHandlerList)
            events.RemoveHandler(loadKey, events(loadKey))
            Mdi.Show()
        End If
        Watcher.Start()
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        If MDIChildOutline IsNot Nothing Then
            SkipSaveDataTest = True
            MDIChildOutline.Close()
            SkipSaveDataTest = False
        End If
        Watcher.Dispose()
        Directory.Delete(Dir, True)
        PlanList.ReadSavedFileNamesFromRegistry()
    End Sub

    Private Property Mru As MruList
        Get
            Return CType(GetType(FormMDI).GetProperty("myMruList", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(Mdi), MruList)
        End Get
        Set(value As MruList)
            GetType(FormMDI).GetProperty("myMruList", BindingFlags.NonPublic Or BindingFlags.Instance).SetValue(Mdi, value)
        End Set
    End Property

    ''' <summary>Message boxes get the queued replies, then OK (or No); file dialogs get the queued names; the plan-list form is cancelled.</summary>
    Private Sub Watcher_Tick(sender As Object, e As EventArgs) Handles Watcher.Tick
        If Clicking Then Return
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            If Not f.Visible Then Continue For
            Dim buttons = AllControls(f).OfType(Of Button).ToList
            If f.GetType.Name = "MessageBoxForm" Then
                Messages.Add(CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f)))
                Dim answer As String = If(Replies.Count > 0, Replies.Dequeue, If(buttons.Any(Function(b) b.Text = "OK"), "OK", "No"))
                Click(buttons.First(Function(b) b.Text.Replace("&", "") = answer))
            ElseIf f.GetType.Name = "DialogForm" AndAlso DialogNames.Count > 0 Then
                AllControls(f).Where(Function(c) c.GetType Is GetType(ComboBox)).Last.Text = DialogNames.Dequeue
                Click(buttons.First(Function(b) b.Text = "Save" OrElse b.Text = "Open"))
            ElseIf TypeOf f Is FormPlanFiles Then
                Messages.Add("PlanFiles: " & String.Join(" ", AllControls(f).OfType(Of Label).Select(Function(l) l.Text).ToArray))
                f.DialogResult = DialogResult.Cancel
            Else
                Continue For
            End If
            Return
        Next
    End Sub

    ''' <summary>Clicked after this tick returns: a box the click opens then gets ticks of its own.</summary>
    Private Sub Click(b As Button)
        Clicking = True
        b.BeginInvoke(New Action(Sub()
                                     Clicking = False
                                     b.PerformClick()
                                 End Sub))
    End Sub

    ''' <summary>The plan as the program would save it, less the object stamps that every load renews.</summary>
    Private Shared Function PlanText() As String
        Return Text.RegularExpressions.Regex.Replace(BuildXMLDocFromForecasterObjects().OuterXml, "<objectidstamp>[^<]*</objectidstamp>", "")
    End Function

    Private Shared Function TreeText() As String
        Dim list As New List(Of String)
        Dim walk As Action(Of TreeNodeCollection) = Sub(nodes)
                                                        For Each n As TreeNode In nodes
                                                            list.Add(n.Text)
                                                            walk(n.Nodes)
                                                        Next
                                                    End Sub
        walk(MDIChildOutline.TreeView1.Nodes)
        Return String.Join(" / ", list.ToArray)
    End Function

    Private Function PlainFile(name As String) As String
        Dim f = Path.Combine(Dir, name)
        File.WriteAllText(f, TestPlans.PlanXml("<iras><ira><title>007</title><owner>Pat</owner><startingvalue>12345678.91</startingvalue></ira></iras>"))
        Return f
    End Function

    ''' <summary>Takes the plan as saved, so the next job starts without a save prompt.</summary>
    Private Sub Unchanged()
        XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()
        Messages.Clear()
    End Sub

    <Fact>
    Public Sub NewGivesAnUntitledOutlineAndSavesToMyDocuments()
        While Mru.GetMruFileName(1) <> ""
            Mru.Remove(Mru.GetMruFileName(1))
        End While
        Mdi.NewToolStripMenuItem.PerformClick()
        Assert.Empty(Messages)
        Assert.NotNull(MDIChildOutline)
        Assert.Equal("Forecaster " & VersionCaption & " - [Untitled]", Mdi.Text)
        Assert.False(Mdi.DataIsChanged)
        ' With no recent files the save folder is My Documents itself.
        Assert.Equal(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments) & Path.DirectorySeparatorChar, DataFilePath)
    End Sub

    <Fact>
    Public Sub OpenPlainXmlThenSaveWritesTheEncodedFormThatReopensUnchanged()
        Unchanged()
        Dim f = PlainFile("plain.xml")
        Mdi.OpenAndReadFile(f)
        Assert.Empty(Messages)
        Assert.Equal("Forecaster " & VersionCaption & " - [plain.xml]", Mdi.Text)
        Assert.Contains("007", TreeText())
        ' The tree build leaves empty instruction lists in place.
        Assert.NotNull(IRAs.Item(1).Deposits)
        Assert.Equal(f, Mru.GetMruFileName(1))

        ' Save goes back to the opened file, encoded; Save is then off until the next change.
        IRAs.Item(1).StartingValue = 23456789.01D
        Mdi.SaveFileData(DataFilePath & CurrentFileName)  ' as File > Save does
        Assert.Equal(New String() {f}, Directory.GetFiles(Dir))
        Assert.StartsWith("PD94", File.ReadAllText(f))
        Assert.False(Mdi.SaveToolStripMenuItem.Enabled)
        Assert.False(Mdi.DataIsChanged)
        Dim saved = PlanText()

        ' Reopened: no "later version" warning, no fix-up, the same plan; amounts keep every digit.
        Mdi.OpenAndReadFile(f)
        Assert.Empty(Messages)
        Assert.Equal(saved, PlanText())
        Assert.Equal(23456789.01D, IRAs.Item(1).StartingValue)
        Assert.Equal("007", IRAs.Item(1).Title)
        Assert.Equal(FullVersionCaption, Parameters.FileSavedWithThisForecasterVersion)

        ' Opened by a bare name, as a command line gives it, the title on printed pages drops the extension too.
        Dim Here = Environment.CurrentDirectory
        Environment.CurrentDirectory = Dir
        Try
            Mdi.OpenAndReadFile("plain.xml")
        Finally
            Environment.CurrentDirectory = Here
        End Try
        Assert.Equal("plain", CurrentFileNameSansExtension)
    End Sub

    <Fact>
    Public Sub SaveAsNamesTheFileAndTheCaptionListsAndPlanListFollow()
        Unchanged()
        Mdi.OpenAndReadFile(PlainFile("first.xml"))
        Dim f = Path.Combine(Dir, "second.frc")
        DialogNames.Enqueue(f)
        Mdi.SaveAsToolStripMenuItem.PerformClick()
        Assert.Empty(Messages)
        Assert.StartsWith("PD94", File.ReadAllText(f))
        Assert.Equal("Forecaster " & VersionCaption & " - [second]", Mdi.Text)
        Assert.Equal(f, Mru.GetMruFileName(1))
        Assert.Equal(f, GetSetting("forecaster", "PlanList", "FileName1", ""))
        Assert.False(Mdi.SaveToolStripMenuItem.Enabled)
    End Sub

    <Fact>
    Public Sub SaveAsAtThePlanLimitTakesAListedPlanAndRefusesANewOne()
        Unchanged()
        Mdi.OpenAndReadFile(PlainFile("limit.xml"))
        Dim i As Integer
        While PlanList.FileNumber() < PlanList.FileNumberLimit
            i += 1
            Mdi.SaveFileData(Path.Combine(Dir, "listed" & i & ".frc"))
        End While
        ' A plan already in the list may be saved over (the chosen name is checked) ...
        Dim listed = Path.Combine(Dir, "listed1.frc")
        DialogNames.Enqueue(listed)
        Messages.Clear()
        Assert.Equal(MsgBoxResult.Ok, Mdi.SaveFileData(""))
        Assert.DoesNotContain(Messages, Function(m) m.StartsWith("PlanFiles"))
        Assert.Equal("Forecaster " & VersionCaption & " - [listed1]", Mdi.Text)
        ' ... a new one is refused until a listed plan is deleted.
        DialogNames.Enqueue(Path.Combine(Dir, "new.frc"))
        Assert.Equal(MsgBoxResult.Cancel, Mdi.SaveFileData(""))
        Assert.Contains(Messages, Function(m) m.StartsWith("PlanFiles") AndAlso m.Contains("new.frc"))
        Assert.False(File.Exists(Path.Combine(Dir, "new.frc")))
    End Sub

    <Fact>
    Public Sub OpenConvertsAVersion2Archive()
        Unchanged()
        Dim kept = PlainFile("kept.xml")
        Mdi.OpenAndReadFile(kept)
        Dim old = Path.Combine(Dir, "Old.For")
        WriteVersion2Archive(old)
        Dim oldBytes = File.ReadAllBytes(old)
        ' Cancel at the conversion prompt keeps the open plan under its own name and folder.
        Replies.Enqueue("Cancel")
        Mdi.OpenAndReadFile((old))
        Assert.Equal(kept, DataFilePath & CurrentFileName)
        Assert.Equal("kept", CurrentFileNameSansExtension)
        Mdi.OpenAndReadFile((old))  ' by value: the name passed in is changed to Old.frc
        Assert.Contains(Messages, Function(m) m.Contains("created in the previous version 2"))
        ' Read from the .For file itself, deposits included.
        Assert.Equal("Pat", Persons.Item(1).Title)
        Assert.Equal(New Date(1960, 3, 15), Persons.Item(1).BirthDate)
        Dim savings = Accounts.Item(1)
        Assert.Equal(1000D, savings.StartingValue)
        Assert.Equal(500D, savings.Deposits.Item(1).DepositAmount)
        Assert.Same(savings, savings.Deposits.Parent)
        Assert.Contains("Savings", TreeText())
        Assert.Equal("Old.frc", CurrentFileName)
        Assert.Equal(oldBytes, File.ReadAllBytes(old))
        ' Saving asks for the new name; the version-2 file stays as it was.
        Dim converted = Path.Combine(Dir, "Old.frc")
        DialogNames.Enqueue(converted)
        Mdi.SaveFileData(DataFilePath & CurrentFileName)
        Assert.StartsWith("PD94", File.ReadAllText(converted))
        Assert.False(FileFormatChange)
        Assert.Equal(oldBytes, File.ReadAllBytes(old))
    End Sub

    <Fact>
    Public Sub CloseAsksToSaveAndCancelKeepsTheWindow()
        Unchanged()
        Mdi.OpenAndReadFile(PlainFile("close.xml"))
        Persons.Item(1).Title = "Sam"
        Replies.Enqueue("Cancel")
        Mdi.CloseToolStripMenuItem.PerformClick()
        Assert.Contains(Messages, Function(m) m.Contains("has been modified"))
        Assert.NotNull(MDIChildOutline)
        Assert.True(MDIChildOutline.Visible)
        Replies.Enqueue("No")
        Mdi.CloseToolStripMenuItem.PerformClick()
        Assert.Null(MDIChildOutline)
        Assert.Equal("Forecaster " & VersionCaption, Mdi.Text)
    End Sub

    <Fact>
    Public Sub RecentFilesPersistOpenOnClickAndDropAMissingFile()
        Unchanged()
        Dim f = PlainFile("recent.xml")
        Mdi.OpenAndReadFile(f)
        ' The next start reads the same list from the settings.
        Assert.Equal(f, New MruList("forecaster", New ToolStripMenuItem("File", Nothing, New ToolStripMenuItem("Exit")), MruListCount).GetMruFileName(1))
        Dim entry = Function() Mdi.FileToolStripMenuItem.DropDownItems.OfType(Of ToolStripMenuItem).FirstOrDefault(Function(m) f.Equals(m.Tag))
        Mdi.NewToolStripMenuItem.PerformClick()
        entry().PerformClick()
        Assert.Equal("Forecaster " & VersionCaption & " - [recent.xml]", Mdi.Text)
        Unchanged()
        File.Delete(f)
        entry().PerformClick()
        Assert.Contains(Messages, Function(m) m.Contains("Could not find"))
        Assert.Null(entry())
        Assert.NotEqual(f, GetSetting("forecaster", "MruList", "File1", ""))
    End Sub

    <Fact>
    Public Sub DroppingOneFileOpensItAndTwoAreRefused()
        Unchanged()
        Dim f = PlainFile("dropped.xml")
        Dim drop = Sub(names As String()) GetType(Control).GetMethod("OnDragDrop", BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(Mdi,
            New Object() {New DragEventArgs(New DataObject(DataFormats.FileDrop, names), 0, 0, 0, DragDropEffects.Copy, DragDropEffects.Copy)})
        drop({f})
        Assert.Equal("Forecaster " & VersionCaption & " - [dropped.xml]", Mdi.Text)
        drop({f, f})
        Assert.Equal(New String() {"You can only drag and drop one file"}, Messages.ToArray)
    End Sub

    <Fact>
    Public Sub LoadMigrationsKeepRatesAndRewriteOnlyConvertedFiles()
        Unchanged()
        ' An old plan: no source-rank flag, an account with its own long-term tax rate.
        Dim old = Path.Combine(Dir, "old.xml")
        File.WriteAllText(old, TestPlans.PlanXml("<accounts><account><title>Brokerage</title><owner>Pat</owner><startingvalue>1000</startingvalue>" &
            "<specificlongtermtaxrateforthisaccount>0.15</specificlongtermtaxrateforthisaccount></account></accounts>").Replace("<assignedsourcerankconversiondone>True</assignedsourcerankconversiondone>", ""))
        Mdi.OpenAndReadFile(old)
        ' The rate moves into the first-year change as its capital-gains rate.
        Assert.Contains(Messages, Function(m) m.Contains("The changed asset is: Brokerage"))
        Assert.Equal(0.15D, Accounts.Item(1).ParmChanges.Item(1).ParmChangeCapitalGainsTax)
        Assert.StartsWith("PD94", File.ReadAllText(old))
        ' A later, current file is not rewritten (model 3 item 7).
        Unchanged()
        Dim current = PlainFile("current.xml")
        Mdi.OpenAndReadFile(current)
        Assert.StartsWith("<?xml", File.ReadAllText(current))
    End Sub

    <Fact>
    Public Sub SavedInALaterVersionComparesVersionPartsAsNumbers()
        Dim keep = FullVersionCaption
        Try
            FullVersionCaption = "6.6.9.0"
            Assert.False(FileSavedInLaterVersion("6.6.9.0"))
            Assert.False(FileSavedInLaterVersion("3.0.146.0"))
            Assert.True(FileSavedInLaterVersion("6.6.10.0"))
            Assert.True(FileSavedInLaterVersion("10.0.0.0"))
            ' Files before 3.0.63, or with no version, get the Roth conversion fix-up on open.
            Assert.True(FileVersionBeforeSpecifiedVersion("3.0.62.0", 3, 0, 63))
            Assert.False(FileVersionBeforeSpecifiedVersion("3.0.63.0", 3, 0, 63))
            Assert.True(FileVersionBeforeSpecifiedVersion(Nothing, 3, 0, 63))
            Assert.True(FileVersionBeforeSpecifiedVersion("2.9.100.0", 3, 0, 63))
        Finally
            FullVersionCaption = keep
        End Try
    End Sub

    ' ---- a version-2 archive, laid out as ReadVB6Archive and PlanItem.ReadVB6Properties read it ----

    Private Const I2 As Integer = 2, R4 As Integer = 4, CY As Integer = 6, DT As Integer = 7, STR As Integer = 8, BOOL As Integer = 11

    Private Shared Sub WriteVersion2Archive(name As String)
        Using w As New BinaryWriter(File.Create(name))
            Header(w)
            Count(w, 1) : Header(w) : Version(w)    ' parameters
            Prop(w, STR, "Old plan") : Prop(w, STR, "Old plan") : Prop(w, CY, 0) : Prop(w, I2, 2025) : Prop(w, I2, 2025)
            Prop(w, R4, 0) : Prop(w, R4, 0.05) : Prop(w, R4, 0) : Prop(w, R4, 0) : Prop(w, STR, "") : Prop(w, STR, "")
            Prop(w, R4, 0) : Prop(w, R4, 0) : Prop(w, I2, 0) : Prop(w, I2, 100) : Prop(w, BOOL, False)
            Count(w, 1) : Header(w) : Version(w)    ' persons
            Prop(w, STR, "Pat") : Prop(w, DT, New Date(1960, 3, 15)) : Prop(w, I2, 90) : Prop(w, BOOL, True) : Prop(w, BOOL, True)
            Prop(w, STR, "") : Prop(w, I2, 0) : Prop(w, R4, 0)
            Count(w, 0)                             ' annuities
            Count(w, 1) : Header(w) : Version(w)    ' accounts
            Prop(w, STR, "Savings") : Prop(w, STR, "Pat") : Prop(w, STR, "") : Prop(w, CY, 1000)
            For Each b In {False, False, False, True, False, False, True, False, False, False}
                Prop(w, BOOL, b)
            Next
            Prop(w, R4, 0) : Prop(w, R4, -1) : Prop(w, R4, -1) : Prop(w, R4, 0) : Prop(w, R4, -1) : Prop(w, BOOL, False) : Prop(w, CY, 1000) : Prop(w, I2, 1)
            Count(w, 0) : Count(w, 0) : Count(w, 0) : Count(w, 0)   ' beneficiaries, costs, withdrawals, transfers
            Count(w, 1) : Header(w) : Version(w)    ' one deposit
            Prop(w, CY, 500) : Prop(w, I2, 2026) : Prop(w, I2, 3) : Prop(w, STR, "Savings") : Prop(w, STR, "") : Prop(w, BOOL, False)
            Count(w, 0) : Count(w, 0) : Count(w, 0) ' insurances, IRAs, pensions
        End Using
    End Sub

    Private Shared Sub Header(w As BinaryWriter)
        w.Write(8192 + 12) : w.Write(0)
    End Sub

    Private Shared Sub Count(w As BinaryWriter, n As Integer)
        w.Write(3) : w.Write(3S) : w.Write(n)
    End Sub

    Private Shared Sub Version(w As BinaryWriter)
        Prop(w, I2, 2) : Prop(w, I2, 0) : Prop(w, I2, 58)
    End Sub

    Private Shared Sub Prop(w As BinaryWriter, vartype As Integer, value As Object)
        w.Write(vartype) : w.Write(CShort(vartype))
        Select Case vartype
            Case I2 : w.Write(CShort(value))
            Case R4 : w.Write(CSng(value))
            Case CY : w.Write(CLng(CDec(value) * 10000))
            Case DT : w.Write(CDate(value).ToOADate)
            Case STR : w.Write(CShort(CStr(value).Length)) : w.Write(Text.Encoding.ASCII.GetBytes(CStr(value)))
            Case BOOL : w.Write(If(CBool(value), -1S, 0S))
        End Select
    End Sub

End Class
