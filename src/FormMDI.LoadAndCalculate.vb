' Handles the main window's start-up, file drag-and-drop, and the buttons that run a forecast or a
' withdrawal-rules simulation. Start-up shows the splash, disables document commands, strips
' switches out of the command line, sets plan-file privileges, and builds an empty plan with
' matching current and saved XML snapshots. It then waits for the splash to finish and acts on the
' trace or file arguments left in the command line. A successful forecast is what enables the
' Monte Carlo and decision-rules commands. Shared flags such as RunningCalculation,
' RunningMonteCarlo, RunningMarketSim and RunningDecisionRules tell later code which kind of run
' is in progress.
Option Strict Off
Option Explicit On

Imports System.IO
Imports System.Deployment.Application
Imports System.Configuration
Imports System.ApplicationException
Imports System.Security.Principal
Imports System.Threading
Imports System.Windows.Forms

Partial Public Class FormMDI
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Accepts one dropped file and opens it with OpenAndReadFile. Drops are ignored while
    ''' WaitingForBrowser is set.
    ''' </summary>
    Private Sub FormMDI_DragDrop(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragDrop
        Try
            If WaitingForBrowser Then Exit Sub
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                Dim dragFileName() As String = e.Data.GetData("FileDrop")
                ' Dropping several files at once is refused as a ForecasterException, so the user
                ' sees a warning rather than a published error.
                If dragFileName.Length > 1 Then Throw New ForecasterException("You can only drag and drop one file")
                OpenAndReadFile(dragFileName(0))
            End If
        Catch FEx As ForecasterException
            ' When there is an inner exception, its message is placed above the outer one so the
            ' underlying cause reads first.
            Dim msg As String = FEx.Message
            If Not FEx.InnerException Is Nothing Then msg = FEx.InnerException.Message & vbCrLf & msg
            MyMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            ' The cursor is reset here because OpenAndReadFile may have left a wait cursor showing
            ' when it failed.
            Me.Cursor = Cursors.Default
        Catch App_Error As ApplicationException
            ' ApplicationException is caught before Exception so its message is tagged "1."; any
            ' other failure falls through and is tagged "2.". Both are published.
            Me.Cursor = Cursors.Default
            ExceptionManager.Publish(App_Error)
            Call MyMsgBox(App_Error.Message & vbCrLf & vbCrLf & "1. FormMDI_DragDrop", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch Ex As Exception
            Me.Cursor = Cursors.Default
            ExceptionManager.Publish(Ex)
            Call MyMsgBox(Ex.Message & vbCrLf & vbCrLf & "2. FormMDI_DragDrop", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Decides whether a drag over the form is offered a drop. Only file lists get the Copy effect,
    ''' and every other data format gets None.
    ''' </summary>
    Private Sub FormMDI_DragEnter(sender As Object, e As System.Windows.Forms.DragEventArgs) Handles Me.DragEnter
        Try
            ' While WaitingForBrowser is set, the handler returns before setting any effect.
            If WaitingForBrowser Then Exit Sub
            If e.Data.GetDataPresent(DataFormats.FileDrop) Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.None
            End If
        Catch FEx As ForecasterException
            Dim msg As String = FEx.Message
            If Not FEx.InnerException Is Nothing Then msg = FEx.InnerException.Message & vbCrLf & msg
            MyMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch App_Error As ApplicationException
            ExceptionManager.Publish(App_Error)
            Call MyMsgBox(App_Error.Message & vbCrLf & vbCrLf & "1. FormMDI_DragEnter", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            Call MyMsgBox(Ex.Message & vbCrLf & vbCrLf & "2. FormMDI_DragEnter", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Clears CalculationResultsInvalid and leaves e.Cancel alone, so nothing in this handler stops
    ''' the form from closing.
    ''' </summary>
    Private Sub FormMDI_FormClosing(sender As Object, e As System.Windows.Forms.FormClosingEventArgs) Handles Me.FormClosing
        CalculationResultsInvalid = False
    End Sub

    Private Sub FormMDI_Load(sender As Object, e As System.EventArgs) Handles MyBase.Load
        Dim msg As String = ""
        ' The cursor in effect at start-up is kept so it can be put back after the wait cursor
        ' used while the samples page loads.
        Dim holdCursor As Cursor = Cursor
        Dim workingAreaRectangle As Rectangle = System.Windows.Forms.SystemInformation.WorkingArea

        Try

            ' The Graphics object created here stays in the shared Graphics field after Load
            ' returns.
            Graphics = Me.CreateGraphics()
            frmSplash = New FormSplash

            'determine screen resolution and set the conversion constant for horizontal
            'and vertical form sizing // generic is Windows setting of 96 points per inch (equivalent to 20 twips per pixel)
            If logPixel > 96 Then
                ' At 120 dpi this gives 120/96 = 1.25 horizontally, and ((120-96)/2+96)/96 = 1.125
                ' vertically, so vertical scaling grows half as fast. At 96 dpi or lower both
                ' values are left as they were.
                ScalePercentageHorizontal = logPixel / 96
                ScalePercentageVertical = ((logPixel - 96) / 2 + 96) / 96
            End If

            Application.DoEvents()
            frmSplash.Show()
            frmSplash.Refresh()
            ' The splash stays up for 6000 ms, or for 100 ms when running in the development
            ' environment. The loop further down waits for SplashActive to go false before the
            ' main form is shown.
            Timer1.Interval = 6000
            If InDevEnv() Then Timer1.Interval = 100
            Timer1.Enabled = True

            ' The form is kept hidden while it is placed inside the screen's working area and set
            ' up.
            Hide()
            RestoreWindow(Me, workingAreaRectangle)

            Dim IsUnrestrictedUser As Boolean = False
            IsUnrestrictedUser = InDevEnv()

            Dim numberPrevVersionsRunning As Integer = 0
            ' Each earlier running copy pushes this window down and right by WindowOffset. For
            ' example, two running copies move it by 2 * WindowOffset on both axes, so the windows
            ' do not sit exactly on top of each other.
            numberPrevVersionsRunning = PrevInstanceCount()
            If numberPrevVersionsRunning > 0 Then
                Me.Top = Me.Top + numberPrevVersionsRunning * WindowOffset
                Me.Left = Me.Left + numberPrevVersionsRunning * WindowOffset
                Me.BringToFront()
                Me.Focus()
            End If

            DoubleClickInstructs = True

            ' The error-log viewer is offered only when the log file already exists.
            If File.Exists(ErrorLogFile) Then
                ViewErrorLogToolStripMenuItem.Enabled = True
            Else
                ViewErrorLogToolStripMenuItem.Enabled = False
            End If

            ' No plan is open yet, so window arrangement, save, print, export and all calculation
            ' commands start disabled.
            CascadeToolStripMenuItem.Enabled = False
            TileHorizontalToolStripMenuItem.Enabled = False
            TileVerticalToolStripMenuItem.Enabled = False
            ArrangeIconsToolStripMenuItem.Enabled = False
            CloseToolStripMenuItem.Enabled = False
            SaveToolStripMenuItem.Enabled = False
            SaveAsToolStripMenuItem.Enabled = False
            PrintToolStripMenuItem.Enabled = False
            ExportToolStripMenuItem.Enabled = False
            SaveForecastToolStripButton.Enabled = False
            CalculateForecastToolStripMenuItem.Enabled = False
            CalculateForecastToolStripButton.Enabled = False
            RunMonteCarloToolStripButton.Enabled = False
            RunMonteCarloToolStripMenuItem.Enabled = False
            DecisionRulesToolStripButton.Enabled = False

            Me.ToolsToolStripMenuItem.DropDownItems("ViewTraceToolStripMenuItem").Enabled = False
            Me.HelpToolStripMenuItem.DropDownItems("RegistrationToolStripMenuItem").Visible = False
            ' Switches are removed from CommandString as they are found, so whatever remains is
            ' later read as trace options or as a file name to open.
            CommandString = Trim(Command())
            If Len(CommandString) > 0 Then
                ' The quoted form "/gd" spans five characters, two quotes and three letters. InStr
                ' is 1-based and String.Remove is 0-based, so Position - 1 is where the removal
                ' starts.
                Dim SearchString As String = Chr(34) & "/gd" & Chr(34)
                Dim Position As Integer = InStr(1, CommandString, SearchString, vbTextCompare)
                If Position > 0 Then
                    ExportGoogleDocsData = True
                    CommandString = CommandString.Remove(Position - 1, 5)
                End If
                SearchString = "/gd"
                ' Padding both strings with spaces makes InStr return the position of the leading
                ' space, which lines up with the 0-based index of "/" in CommandString. For "/gd
                ' plan.frc" the match is at 1 and Remove(0, 3) leaves " plan.frc".
                Position = InStr(1, " " & CommandString & " ", " " & SearchString & " ", vbTextCompare)
                If Position > 0 Then
                    ExportGoogleDocsData = True
                    ' The match is case-insensitive and must stand as a word of its own, so a
                    ' path holding "/gd" is not taken. Only the first occurrence is removed.
                    CommandString = CommandString.Remove(Position - 1, 3)
                End If
            End If
            If Len(CommandString) > 0 Then
                ' Handled the same way as "/gd": the quoted and then the bare "/NF" are each
                ' removed once, and NoFileLimitFlag is set if either is present.
                Dim SearchString As String = Chr(34) & "/NF" & Chr(34)
                Dim Position As Integer = InStr(1, CommandString, SearchString, vbTextCompare)
                If Position > 0 Then
                    NoFileLimitFlag = True
                    CommandString = CommandString.Remove(Position - 1, 5)
                End If
                SearchString = "/NF"
                Position = InStr(1, " " & CommandString & " ", " " & SearchString & " ", vbTextCompare)
                If Position > 0 Then
                    NoFileLimitFlag = True
                    CommandString = CommandString.Remove(Position - 1, 3)
                End If
            End If
            DRFlag = True
            EnableDecisionRules = True
            ' DecisionRulesToolStripButton_Click compares the button text with this exact string
            ' to pick a withdrawal-rules run over a market simulation, so both places must change
            ' together.
            DecisionRulesToolStripButton.Text = "Wthdrw Rules"
            DecisionRulesToolStripButton.ToolTipText = "Run Retirement Withdrawal Simulations Using The" & vbCrLf & "Decision Rules To Determine Survival Success Rate"
            ' TestCulture returns a non-empty message when the culture is not acceptable. The form
            ' is shown so the message box has an owner, and then End stops the whole application.
            msg = TestCultureInfo.TestCulture
            If msg.Length > 0 Then
                Me.Show()
                MyMsgBox(msg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                End
            End If

            PlanList.IsUnrestrictedUser = IsUnrestrictedUser
            ' The menu item's visibility follows the development-environment flag, and
            ' PlanList.IsUnrestrictedUser is then left false.
            Me.EnableFileListSlotToolStripMenuItem.Visible = IsUnrestrictedUser
            PlanList.IsUnrestrictedUser = False
            SkipsLogin = True
            ' A "/NF" switch grants unlimited plan files outright. Otherwise the privilege is read
            ' from the registry. Limited users also get the file limits and their saved file names
            ' from the registry.
            If NoFileLimitFlag = True Then
                PlanList.UnlimitedFilesUserPriviledge = NoFileLimitFlag
            Else
                PlanList.UnlimitedFilesUserPriviledge = PlanList.ReadUserPriviledgeFromRegistry()
            End If
            If PlanList.UnlimitedFilesUserPriviledge Then
                Me.AllowedFilesToolStripMenuItem.Visible = False
                Me.HelpToolStripMenuItem.DropDownItems("FreewareHelpToolStripMenuItem").Visible = False
            Else
                PlanList.SetPlanFileLimits()
                PlanList.ReadSavedFileNamesFromRegistry()
            End If

            Version2ProgramExists = IsForecasterVersion2Here()

            ' The object model is cleared and the life-expectancy tables built before any plan can
            ' be loaded.
            RemoveAllObjects()
            BuildLifeExpectancyArrays()

            myMruList = New MruList("forecaster", FileToolStripMenuItem, MruListCount)

            InitializeDataFilePath()

            CurrentFileName = "Untitled"
            CurrentFileNameSansExtension = "Untitled"
            Me.Text = "Forecaster " & VersionCaption
            ' Current and saved XML snapshots are both built from the same empty "Untitled" plan,
            ' so the two start out matching.
            XMLDocCurrentVersion = BuildXMLDocFromForecasterObjects()
            XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()


            ' DoEvents keeps the splash and its timer running while this loop waits for
            ' SplashActive to become false.
            Do While SplashActive
                Application.DoEvents()
            Loop

            If InDevEnv() Then
                ' The sample-file tests run only in the development environment, and only when
                ' every trace switch is off.
                If TraceSwitchTransferAccounting = False And TraceSwitchXferGiftAccounting = False And
                                TraceSwitchInstructionIndexing = False And TraceSwitchPensionIncomeIndexing = False And
                                TraceSwitchEstateAccounting = False And TraceSwitchBeneficiaryAccounting = False And
                                TraceSwitchEstateLogging = False Then

                    LabelRunningTests.Visible = True

                    DoTestBaseSampleFiles = True
                    If DoTestBaseSampleFiles Then TestBaseSampleFilesNow()
                    DoTestBaseSampleFiles = False

                    ' The tests load plans, so the object model and both snapshots are rebuilt
                    ' afterwards to return to an empty Untitled plan.
                    RemoveAllObjects()
                    XMLDocCurrentVersion = BuildXMLDocFromForecasterObjects()
                    XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()
                    LabelRunningTests.Visible = False
                End If
            Else
                ' Outside the development environment, the sample tests and every trace switch are
                ' forced off.
                DoTestBaseSampleFiles = False
                TraceSwitchTransferAccounting = False
                TraceSwitchXferGiftAccounting = False
                TraceSwitchInstructionIndexing = False
                TraceSwitchPensionIncomeIndexing = False
                TraceSwitchEstateAccounting = False
                TraceSwitchBeneficiaryAccounting = False
                TraceSwitchEstateLogging = False
            End If

            Me.Show()
            Me.BringToFront()
            Me.Focus()

            Application.DoEvents()

            Me.TestToolStripMenuItem.Visible = IsUnrestrictedUser
            ' The culture test runs again after start-up, and any failure still ends the
            ' application.
            msg = TestCultureInfo.TestCulture
            If msg.Length > 0 Then
                MyMsgBox(msg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
                End
            End If

            ' When this block runs, only users who are not unrestricted see the login dialog. The
            ' Passwords menu is shown only if Thread.CurrentPrincipal is in the Manager or
            ' BuiltIn\Administrators role.
            If SkipsLogin = False Then
                If Not IsUnrestrictedUser Then
                    Dim FormLoginDialog As New FormLogin
                    FormLoginDialog.Owner = Me
                    FormLoginDialog.ShowDialog()
                End If
                If Thread.CurrentPrincipal.IsInRole("Manager") = True Or
                   Thread.CurrentPrincipal.IsInRole("BuiltIn\Administrators") = True Then
                    Me.PasswordsToolStripMenuItem.Visible = True
                Else
                    Me.PasswordsToolStripMenuItem.Visible = False
                End If
            End If

            ' show web page of samples
            If isShiftKeyDownAtStartUp AndAlso WebSite.IsConnectionAvailable() Then
                ' The wait cursor covers loading the samples page, and the saved cursor is
                ' restored before the browser is shown.
                Me.Cursor = Cursors.WaitCursor
                LoadWebBrowser("http://www.planner.example/youradhere_samples.html")
                CompleteWebBrowserLoad()
                Me.Cursor = holdCursor
                ShowWebBrowser()
            End If

            ' check to see if we should look for current version
            If PhoneHomeEverySartup Then
                ' The version check reads the web page first and then handles the result, passing
                ' False to HandleCheckForUpdatesResults.
                WebSite.ReadCurrentVersionWebPage()
                WebSite.HandleCheckForUpdatesResults(False)
            End If

            ' An indeterminate check mark on the double-click menu item is recorded in its own
            ' flag.
            If Me.DoubleClickInstructsToolStripMenuItem.CheckState = CheckState.Indeterminate Then
                DoubleClickInstructsCheckStateIndeterminate = True
            End If

            If Len(CommandString) > 0 Then
                Dim Position As Integer
                Dim litPositionMinus1 As Integer
                Dim SearchString As String = "/t"
                Dim SearchString2 As String = "/f"

                Dim TracePosition As Integer
                Dim FilePosition As Integer

                ' An option starts a word, and a command line naming an existing file holds none,
                ' so a path such as /tmp/plan.frc or /f/tmp/trace is not split at "/t".
                TracePosition = InStr(1, " " & CommandString, " " & SearchString, vbTextCompare)
                FilePosition = InStr(1, " " & CommandString, " " & SearchString2, vbTextCompare)
                ' If the whole remaining command line names an existing file, both option
                ' positions are cleared, so the file is opened instead of being parsed for
                ' options.
                If File.Exists(FileNameUnquoted(CommandString)) Then TracePosition = 0 : FilePosition = 0

                If TracePosition > 0 Then
                    Try
                        ' trace option found; add year to allow overriding trace year value in code
                        If FilePosition > TracePosition Then
                            ' get position in string to terminate the above SearchString
                            Position = FilePosition - TracePosition - 2
                            ' TracePosition is where the padded match starts, so the year begins
                            ' at TracePosition + 2. For "/t2020 /fC:\trace\" the positions are 1
                            ' and 8, the length is 8 - 1 - 2 = 5, and Mid gives "2020 ", which
                            ' parses to 2020.
                            TraceYear = Integer.Parse(Mid(CommandString, TracePosition + 2, Position))
                        Else
                            TraceYear = Integer.Parse(Mid(CommandString, TracePosition + 2))
                        End If
                        ' Only years from 1901 through 2999 are accepted. The exception raised
                        ' here is caught just below and shown as a bad year entry, so
                        ' TracePersists is not set.
                        If TraceYear <= 1900 OrElse TraceYear >= 3000 Then Throw New Exception("Number out of range ")
                        TracePersists = True
                        TracePersistsYear = TraceYear
                    Catch
                        MyMsgBox("Bad entry for year value in command line", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    End Try
                End If
                If FilePosition > 0 Then
                    Try
                        If TracePosition > FilePosition Then
                            ' get position in string to terminate the above SearchString
                            Position = TracePosition - FilePosition - 2
                            ' In the same example, Mid(CommandString, 10) gives "C:\trace\". The
                            ' text is trimmed and unquoted, and one trailing backslash is dropped,
                            ' which leaves "C:\trace".
                            TracePath = Mid(CommandString, FilePosition + 2, Position)
                        Else
                            TracePath = Mid(CommandString, FilePosition + 2)
                        End If
                        TracePath = Trim(TracePath)
                        TracePath = FileNameUnquoted(TracePath)
                        litPositionMinus1 = TracePath.LastIndexOf("\")
                        If litPositionMinus1 = TracePath.Length - 1 Then TracePath = TracePath.Substring(0, litPositionMinus1)
                        TracePathPersists = True
                    Catch
                        MyMsgBox("Bad entry for file path name in command line", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    End Try
                End If

                ' The command line is opened as a plan file only when neither a trace option nor a
                ' file option was found.
                If Not TracePosition > 0 AndAlso Not FilePosition > 0 Then
                    OpenAndReadFile(CommandString)
                End If

            End If

            ' Option Strict Off converts the stored registry string to an Integer. The notice
            ' keeps appearing until the DoNotShow value reaches 2.
            Dim FormNoticeHasBeenRead As Integer = GetSetting(appname:="forecaster", section:="FormNotice", key:="DoNotShow", default:="0")
            If FormNoticeHasBeenRead < 2 Then
                Dim FormNoticeFormDialog As New FormNotice With {.Icon = Me.Icon}
                FormNoticeFormDialog.ShowDialog()
            End If

        Catch FEx As ForecasterException
            ' Load's own failures are reported in the same three tiers as the drag handlers. Only
            ' non-Forecaster exceptions are published.
            Dim msg2 As String = FEx.Message
            If Not FEx.InnerException Is Nothing Then msg2 = FEx.InnerException.Message & vbCrLf & msg2
            MyMsgBox(msg2, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch App_Error As ApplicationException
            ExceptionManager.Publish(App_Error)
            Call MyMsgBox(App_Error.Message & vbCrLf & vbCrLf & "1. FormMDI_Load", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            Call MyMsgBox(Ex.Message & vbCrLf & vbCrLf & "2. FormMDI_Load", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub CalculateForecastToolStripButton_Click(sender As Object, e As EventArgs) Handles CalculateForecastToolStripButton.Click
        CalculateForecastToolStripMenuItem_Click(sender, e)
    End Sub

    ''' <summary>
    ''' Runs one deterministic forecast and, if it succeeds, opens the result displays and enables
    ''' the Monte Carlo and decision-rules commands.
    ''' </summary>
    Private Sub CalculateForecastToolStripMenuItem_Click(sender As System.Object, e As System.EventArgs) Handles CalculateForecastToolStripMenuItem.Click
        Try
            ' These commands are disabled and the old displays closed before validation, so they
            ' stay off unless this run succeeds.
            RunMonteCarloToolStripButton.Enabled = False
            RunMonteCarloToolStripMenuItem.Enabled = False
            DecisionRulesToolStripButton.Enabled = False
            CalculationResultsInvalid = False
            DisplayManager.CloseAllCalculationDisplays(False)
            Application.DoEvents()
            ' When TestUserData fails, nothing is calculated, and the follow-on commands remain
            ' disabled.
            If Not TestUserData() Then
            Else
                ' The mode flags mark this as a plain calculation. CalculateForecast and the
                ' error-log closing test below both read them.
                RunningCalculation = True
                RunningMonteCarlo = False
                RunningMarketSim = False
                RunningDecisionRules = False
                ' The menus and toolbar are locked during the calculation. The Finally block
                ' unlocks them again even if an exception escapes.
                ToolStrip1.Enabled = False
                MenuStrip1.Enabled = False
                If Not ErrorLogFileOpen Then InitializeErrorLog()
                ' Passing True times the run with a stopwatch, and the elapsed milliseconds are
                ' stored in MonteCarloTime.
                If CalculateForecast(True) Then
                    DisplayManager.OpenAllCalculationDisplays(Me, Me.WindowToolStripMenuItem)
                    RunMonteCarloToolStripButton.Enabled = True
                    RunMonteCarloToolStripMenuItem.Enabled = True
                    DecisionRulesToolStripButton.Enabled = True
                End If
                ' The error log is closed here only when it is open and enabled, a calculation
                ' error occurred, and no Monte Carlo, market or rules run is in progress.
                If Not ErrorLogFileDisabled AndAlso CalculationError AndAlso Not RunningMonteCarlo AndAlso Not RunningMarketSim AndAlso
                            Not RunningDecisionRules AndAlso ErrorLogFileOpen Then CloseErrorLog(True)
                ToolStrip1.Enabled = True
                MenuStrip1.Enabled = True
                If Not FormErrorNotice Is Nothing Then
                    FormErrorNotice.Activate()
                End If
            End If
            Application.DoEvents()

        Catch FEx As ForecasterException
            Dim msg As String = FEx.Message
            If Not FEx.InnerException Is Nothing Then msg = FEx.InnerException.Message & vbCrLf & msg
            MyMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch App_Error As ApplicationException
            ExceptionManager.Publish(App_Error)
            MyMsgBox(App_Error.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            MyMsgBox(Ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Finally
            ToolStrip1.Enabled = True
            MenuStrip1.Enabled = True
            ' Clearing DialogFormProgress means the next run that needs a progress dialog creates
            ' a new one.
            DialogFormProgress = Nothing
        End Try
    End Sub

    ''' <summary>
    ''' Runs the calculations once, handling the end-year search, trace files, the trial count and
    ''' timing around TryTheCalculations. It returns True only when the run finishes uncancelled and
    ''' successful. If an exception is caught, it returns False.
    ''' </summary>
    Public Function CalculateForecast(Optional UseStopWatch As Boolean = False) As Boolean
        Try
            Dim success As Boolean

            Dim stpWatch As Stopwatch = Nothing
            Dim elapsedTime As Single 'float

            CalculationCancelled = False
            If ParametersCollection.Item(1).PlanCalculationStartYear <= 0 Then
                Dim planCalcStartYear As Integer = Parameters.PlanCalculationStartYear
            End If

            ' FindPlanEndYear can set CalculationCancelled, in which case the run stops before any
            ' trace is opened.
            FindPlanEndYear()
            If CalculationCancelled Then
                CalculationDone = False
                Return False
            End If

            DisableViewTraceToolStripMenuItem()
            ViewErrorLogToolStripMenuItem.Enabled = False

            ' A TraceYear above 300 opens a trace file for this run. The trace is closed
            ' afterwards under the same test, or when AllYearsActive is set.
            If TraceYear > 300 Then
                InitializeTrace(False)
            End If
            ' No need to wait for calculations if not run with a calculation timer from MonteCarlo directly
            ' Used only to get time data directly for MontecarloStart
            If UseStopWatch Then stpWatch = Stopwatch.StartNew()
            If RunningMonteCarlo Then
                ' During Monte Carlo, each call to this function counts as one more trial.
                MonteCarloTrialCount += 1
            End If

            success = TryTheCalculations()

            If UseStopWatch Then
                stpWatch.Stop()
                ' Without a stopwatch, elapsedTime stays 0, so a successful untimed run sets
                ' MonteCarloTime to 0.
                elapsedTime = stpWatch.Elapsed.TotalMilliseconds
            End If
            If TraceYear > 300 Or AllYearsActive Then
                CloseTrace()
            End If
            ' A cancelled or failed run clears CalculationDone and forces the result to False even
            ' if TryTheCalculations returned True.
            If CalculationCancelled OrElse Not success Then
                CalculationDone = False
                success = False
            Else
                CalculationDone = True
                MonteCarloTime = elapsedTime
            End If
            CalculateForecast = success
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            MyMsgBox(Ex.Message & vbCrLf & vbCrLf & "1. CalculateForecast.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Function


    ''' <summary>
    ''' Opens the data-entry dialog for the first parameters item and, if it is accepted, runs the
    ''' simulation through the progress dialog. The button text decides whether this is a
    ''' withdrawal-rules run or a market simulation.
    ''' </summary>
    Private Sub DecisionRulesToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles DecisionRulesToolStripButton.Click
        Dim Success As Boolean
        Try

            ' SimulationActive stays true for the whole handler and is cleared in Finally,
            ' whatever the outcome.
            SimulationActive = True
            Application.DoEvents()
            DialogFormDataEntry = New FormDataEntry
            DialogFormDataEntry.Owner = Me
            Dim targetPlanItem As PlanItem = ParametersCollection.Item(1).GetDataEntryTargetObject(1)
            DialogFormDataEntry.InitializeDataEntryDialog(targetPlanItem, False, True)
            If DialogFormDataEntry.ShowDialog() = DialogResult.OK Then

                ' Saving is enabled only when the dialog changed the plan data or the file format
                ' needs updating.
                If DataIsChanged() Or FileFormatChange Then
                    SaveToolStripMenuItem.Enabled = True
                    SaveForecastToolStripButton.Enabled = True
                End If
                Application.DoEvents()

                RunningCalculation = False
                RunningMonteCarlo = False
                If DecisionRulesToolStripButton.Text = "Wthdrw Rules" Then
                    RunningMarketSim = False
                    RunningDecisionRules = True
                Else
                    RunningMarketSim = True
                    RunningDecisionRules = False
                End If
                ' Earlier rules and Monte Carlo result windows are removed. A fresh results item
                ' and the trial count are prepared before the progress dialog runs the trials.
                DisplayManager.RemoveDecisionRulesWindow()
                DisplayManager.RemoveMonteCarloResultsWindow()
                MonteCarloTrials = ParametersCollection.Item(1).Trials
                MonteCarloResults = New PlanItem("decisionrulesresults", False)

                If (DialogFormProgress Is Nothing) Then
                    DialogFormProgress = New FormProgress
                    DialogFormProgress.Owner = Me
                End If

                ' The run counts as a success only when the progress dialog closes with OK.
                ' Cancelling the data-entry dialog leaves Success false.
                If System.Windows.Forms.DialogResult.OK = DialogFormProgress.ShowDialog() Then
                    Success = True
                End If
            End If
            Application.DoEvents()

            ' Only a successful withdrawal-rules run gets a results window and final processing
            ' here. A market-simulation run does not.
            If Success AndAlso RunningDecisionRules Then
                DisplayManager.SetupDecisionRulesWindow(MonteCarloResults)
                FinalizeDecisionRulesSimulations()
            End If

        Catch FEx As ForecasterException
            Dim msg As String = FEx.Message
            If Not FEx.InnerException Is Nothing Then msg = FEx.InnerException.Message & vbCrLf & msg
            MyMsgBox(msg, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch App_Error As ApplicationException
            ExceptionManager.Publish(App_Error)
            MyMsgBox(App_Error.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch Ex As Exception
            ExceptionManager.Publish(Ex)
            MyMsgBox(Ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Finally
            DialogFormProgress = Nothing
            SimulationActive = False
        End Try
    End Sub

    ''' <summary>
    ''' The toolbar button shares the menu item's handler, so both start Monte Carlo the same way.
    ''' </summary>
    Private Sub RunMonteCarloToolStripButton_Click(sender As System.Object, e As System.EventArgs) Handles RunMonteCarloToolStripButton.Click
        RunMonteCarloToolStripMenuItem_Click(sender, e)
    End Sub

End Class
