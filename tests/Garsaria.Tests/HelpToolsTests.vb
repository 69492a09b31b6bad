Imports System.Net
Imports System.Windows.Forms

''' <summary>
''' The Help and Tools menus: the version check against the stand-in web server, the help pages,
''' the trace request and trace view, and the allowed-files list. The menus' dialogs are modal; a
''' timer on the test's thread answers whatever window is on top.
''' </summary>
Public Class HelpToolsTests

    ''' <summary>
    ''' Runs Job while a timer hands the topmost modal window (a program dialog or a message box)
    ''' to Answer, which acts on it through BeginInvoke so the timer never waits on a dialog. A
    ''' window Answer does not expect (it throws) is closed, so a broken job fails, not hangs.
    ''' </summary>
    Private Shared Sub WhileAnswering(ByVal Answer As Action(Of Form), ByVal Job As Action)
        Using Ticker As New Timer With {.Interval = 250}
            AddHandler Ticker.Tick, Sub()
                                        Dim Open = Application.OpenForms.Cast(Of Form).Where(Function(F) F.Visible AndAlso F.Modal).ToList
                                        If Open.Count > 0 Then
                                            Dim Top = Open.Last
                                            Top.BeginInvoke(Sub()
                                                                Try
                                                                    Answer(Top)
                                                                Catch
                                                                    Top.Close()
                                                                End Try
                                                            End Sub)
                                        End If
                                    End Sub
            Ticker.Start()
            Job()
        End Using
    End Sub

    Private Shared Sub PressOK(ByVal Box As Form)
        Box.Controls.OfType(Of Button).First(Function(B) B.Text = "OK").PerformClick()
    End Sub

    ''' <summary>
    ''' Runs Job with the stand-in server up on a free loopback port, serving Latest, and the
    ''' program's web requests sent to it as their proxy (what http_proxy does for the program).
    ''' With Down the server is stopped first: the site is down.
    ''' </summary>
    Private Shared Sub WithStandIn(ByVal Latest As String, ByVal SpecialMessage As String, ByVal Job As Action, Optional ByVal Down As Boolean = False)
        Dim Server As New VersionServer(Latest, 0, SpecialMessage)
        Dim SavedProxy = WebRequest.DefaultWebProxy
        Server.Start()
        If Down Then Server.Stop()
        Try
            WebRequest.DefaultWebProxy = New WebProxy("127.0.0.1", Server.Port)
            Job()
        Finally
            Server.Stop()
            WebRequest.DefaultWebProxy = SavedProxy
        End Try
    End Sub

    <Fact>
    Public Sub TestForNewVersionShowsTheStandInsAnswer()
        Dim MDI = Garsaria.My.Forms.FormMDI
        Garsaria.VersionCaption = "6.6.9"
        Garsaria.PhoneHomeEverySartup = True
        Dim Shown As New List(Of String)
        ' Every dialog records its message and unticks "check at every startup".
        Dim Answer = Sub(F As Form)
                         Dim Update = TryCast(F, Garsaria.FormVersionUpdate)
                         If Update Is Nothing Then Shown.Add(BoxText(F)) : F.Close() : Return
                         Shown.Add(Update.LabelMsg.Text)
                         Update.CheckBoxPhoneHomeEverySartup.Checked = False
                         If Update.ButtonOK.Visible Then Update.ButtonOK.PerformClick() Else Update.ButtonCancel.PerformClick()
                     End Sub

        ' The same version: no update. (Reading the serial as a number made every check fail.)
        WithStandIn("6.6.9", "", Sub() WhileAnswering(Answer, Sub() MDI.TestVersionStripMenuItem.PerformClick()))
        Assert.Equal(1, Shown.Count)
        Assert.Contains("No update of version 6.6.9 exists", Shown(0))
        Assert.Equal("False", GetSetting("forecaster", "VersionUpdate", "PhoneHomeEverySartup", ""))

        ' A later version: the download choice, answered with Skip.
        Shown.Clear()
        WithStandIn("6.7.0", "", Sub() WhileAnswering(Answer, Sub() MDI.TestVersionStripMenuItem.PerformClick()))
        Assert.Equal(1, Shown.Count)
        Assert.Contains("A new updated version 6.7.0", Shown(0))
        Assert.True(Garsaria.WebSite.UpdateAvailable)

        ' A special message comes first, then the version answer notes it.
        Shown.Clear()
        WithStandIn("6.6.9", "http://plannerhelp.example/special.html", Sub() WhileAnswering(Answer, Sub() MDI.TestVersionStripMenuItem.PerformClick()))
        Assert.Equal(2, Shown.Count)
        Assert.Contains("A special message is available.", Shown(0))
        Assert.Contains("There is a special message available.", Shown(1))

        ' The site down: the program's Internet-access message.
        Shown.Clear()
        WithStandIn("6.6.9", "", Sub() WhileAnswering(Answer, Sub() MDI.TestVersionStripMenuItem.PerformClick()), Down:=True)
        Assert.Equal(1, Shown.Count)
        Assert.Contains("unable to test for a newer version", Shown(0))
    End Sub

    <Fact>
    Public Sub StartupCheckKeepsDontShowAgainForTheVersion()
        Garsaria.VersionCaption = "6.6.9"
        SaveSetting("forecaster", "VersionUpdate", "DonotNag", "False")
        SaveSetting("forecaster", "VersionUpdate", "LastVersionHandled", "3.0.0")
        Dim Shown As New List(Of String)
        Dim Answer = Sub(F As Form)
                         Dim Update = TryCast(F, Garsaria.FormVersionUpdate)
                         If Update Is Nothing Then Shown.Add(BoxText(F)) : F.Close() : Return
                         Shown.Add(Update.LabelMsg.Text & If(Update.CheckBoxDoNotNag.Visible, " [Don't show again]", ""))
                         Update.CheckBoxDoNotNag.Checked = True
                         Update.ButtonCancel.PerformClick()
                     End Sub
        ' The check FormMDI_Load makes: the dialog once, then not again for 6.7.0.
        For Check = 1 To 2
            WithStandIn("6.7.0", "", Sub() WhileAnswering(Answer, Sub()
                                                                      Assert.True(Garsaria.WebSite.ReadCurrentVersionWebPage())
                                                                      Garsaria.WebSite.HandleCheckForUpdatesResults(False)
                                                                  End Sub))
        Next
        Assert.Equal(1, Shown.Count)
        Assert.EndsWith("[Don't show again]", Shown(0))
        Assert.Equal("True", GetSetting("forecaster", "VersionUpdate", "DonotNag", ""))
        Assert.Equal("6.7.0", GetSetting("forecaster", "VersionUpdate", "LastVersionHandled", ""))
    End Sub

    <Fact>
    Public Sub HelpPagesGoToTheBrowserOpenerOnlyWhenTheSiteAnswers()
        Dim MDI = Garsaria.My.Forms.FormMDI
        ' A stand-in for the desktop's opener, first on the PATH: it records the address.
        Dim Bin = IO.Path.Combine(IO.Path.GetTempPath, "forecaster-opener-" & Guid.NewGuid.ToString("N"))
        IO.Directory.CreateDirectory(Bin)
        Dim Opened = IO.Path.Combine(Bin, "opened.txt")
        IO.File.WriteAllText(IO.Path.Combine(Bin, "xdg-open"), "#!/bin/sh" & vbLf & "echo ""$1"" >> '" & Opened & "'" & vbLf)
        Process.Start(New ProcessStartInfo("chmod", "+x " & IO.Path.Combine(Bin, "xdg-open")) With {.UseShellExecute = False}).WaitForExit()
        Dim SavedPath = Environment.GetEnvironmentVariable("PATH")
        Environment.SetEnvironmentVariable("PATH", Bin & ":" & SavedPath)
        Dim Boxes As New List(Of String)
        Dim Answer = Sub(F As Form)
                         Boxes.Add(BoxText(F))
                         F.Close()
                     End Sub
        Try
            WithStandIn("6.6.9", "", Sub() WhileAnswering(Answer, Sub() MDI.VersionHistoryToolStripMenuItem.PerformClick()))
            Dim Waited = 0
            Do Until IO.File.Exists(Opened) OrElse Waited > 50
                Threading.Thread.Sleep(100) : Waited += 1
            Loop
            Assert.Empty(Boxes)
            Assert.Equal("http://plannerhelp.example/versions.html", IO.File.ReadAllText(Opened).Trim)

            ' The site down: the message, and nothing is opened.
            WithStandIn("6.6.9", "", Sub() WhileAnswering(Answer, Sub() MDI.VersionHistoryToolStripMenuItem.PerformClick()), Down:=True)
            Assert.Equal(1, Boxes.Count)
            Assert.Contains("An Internet connection is not available", Boxes(0))
            Assert.False(Garsaria.WebSite.InternetAvailable)
            Assert.Single(IO.File.ReadAllLines(Opened))
        Finally
            Environment.SetEnvironmentVariable("PATH", SavedPath)
            IO.Directory.Delete(Bin, True)
        End Try
    End Sub

    <Fact>
    Public Sub RequestedTraceIsWrittenByCalculateAndShown()
        Dim MDI = Garsaria.My.Forms.FormMDI
        TestPlans.Load(TestPlans.PlanXml("<iras><ira><title>IRA</title><owner>Pat</owner><startingvalue>100000</startingvalue></ira></iras>"))
        Dim Entries As New Queue(Of String)({"250", "4000", "2030"})
        Dim Boxes As New List(Of String)
        ' The dialog gets each year in turn; a rejected year leaves it open with a message.
        Dim Answer = Sub(F As Form)
                         Dim Request = TryCast(F, Garsaria.FormRequestTrace)
                         If Request Is Nothing Then Boxes.Add(BoxText(F)) : F.Close() : Return
                         If Entries.Count = 0 Then Return
                         Request.TextBoxYear.Text = Entries.Dequeue
                         Request.ButtonOk.PerformClick()
                     End Sub
        WhileAnswering(Answer, Sub() MDI.RequestTraceToolStripMenuItem.PerformClick())
        Assert.Equal({"Bad entry for year value", "Bad entry for year value"}, Boxes)
        Assert.Equal(2030, Garsaria.TraceYear)

        ' As the program starts: its error log named, and the main window's start turning the
        ' sample-file run off, and with it the trace's silence.
        TestBaseSampleFiles.DoTestBaseSampleFiles = False
        Globals.ErrorLogFile = IO.Path.Combine(IO.Path.GetTempPath(), "HelpToolsTests-ErrorLog.txt")
        Assert.True(MDI.CalculateForecast())
        Dim TraceFile = IO.Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.MyDocuments), "ForecasterTrace-2030.txt")
        Assert.Equal(TraceFile, Garsaria.TraceFile)
        Assert.True(IO.File.Exists(TraceFile))
        Assert.Equal(0, Garsaria.TraceYear)
        ' The owner's year-end line gives the IRA's own ending balance.
        Dim Lines = IO.File.ReadAllLines(TraceFile)
        Dim Balance = Lines.First(Function(L) L.Contains("IRA- Years Ending Balance = ")).Split("="c).Last
        Assert.NotEqual(" 0", Balance)
        Assert.Contains(Lines, Function(L) L.EndsWith("Pat, Years Ending Traditional+Rollover IRA Balance =" & Balance))

        ' View Last Trace: here the file opens in a notice (no Notepad).
        Dim Shown = ""
        WhileAnswering(Sub(F As Form)
                           Dim Notice = CType(F, Garsaria.FormNotices)
                           Shown = Notice.Text & ":" & Notice.RichTextBoxNotice.Text
                           Notice.ButtonOK.PerformClick()
                       End Sub, Sub() MDI.ViewTraceToolStripMenuItem.PerformClick())
        Assert.StartsWith("Forecaster - Trace File:", Shown)
        Assert.Contains(IO.File.ReadAllLines(TraceFile)(0), Shown)
        IO.File.Delete(TraceFile)
    End Sub

    <Fact>
    Public Sub AllowedFilesDeletesTheTickedPlans()
        Dim MDI = Garsaria.My.Forms.FormMDI
        TestPlans.Load(TestPlans.PlanXml(""))
        Garsaria.PlanList.ReadUserPriviledgeFromRegistry()
        Garsaria.PlanList.ReadSavedFileNamesFromRegistry()
        Dim Kept = IO.Path.GetTempFileName
        Dim Gone = IO.Path.GetTempFileName
        Garsaria.PlanList.AddFileToPlanList(Kept)
        Garsaria.PlanList.AddFileToPlanList(Gone)
        Dim Count = Garsaria.PlanList.FileNumber
        Dim Listed As New List(Of String)
        ' The list shows the plans; Gone is ticked, Delete, and the question answered OK.
        Dim Answer = Sub(F As Form)
                         Dim Files = TryCast(F, Garsaria.FormPlanFiles)
                         If Files Is Nothing Then PressOK(F) : Return
                         If Listed.Count > 0 Then Return
                         For Each Row As DataGridViewRow In Files.dgvPlanFiles.Rows
                             Listed.Add(CStr(Row.Cells(1).Value))
                             Row.Cells(0).Value = (CStr(Row.Cells(1).Value) = Gone)
                         Next
                         Files.Button1.PerformClick()
                     End Sub
        WhileAnswering(Answer, Sub() MDI.AllowedFilesToolStripMenuItem.PerformClick())
        Assert.Contains(Kept, Listed)
        Assert.Contains(Gone, Listed)
        Assert.False(IO.File.Exists(Gone))
        Assert.True(IO.File.Exists(Kept))
        Assert.Equal(Count - 1, Garsaria.PlanList.FileNumber)
        Garsaria.PlanList.Remove(Kept)
        IO.File.Delete(Kept)
    End Sub

End Class
