' Handles the main window's menu, toolbar, timer and move/resize events: running a Monte Carlo
' simulation, saving plans, showing notices and dialogs, opening help pages through WebSite,
' setting trace options, and showing the error log or trace file. Many handlers first check
' WaitingForBrowser and do nothing while it is set. The Monte Carlo handler chains two modal
' dialogs, a data-entry form and then a progress form, and builds the results window only when the
' progress form returns OK. SimulationActive marks the whole run, and RunningMonteCarlo is set
' among the mode flags. The Monte Carlo, save and save-as handlers share one error pattern: a
' ForecasterException is shown as a warning with any inner message first, while other exceptions
' are published to ExceptionManager and shown as critical.
Partial Public Class FormMDI
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Runs in two modal steps: the data-entry dialog must return OK before the mode flags are set
    ''' and the progress dialog is shown. Cancelling either dialog leaves Success False, so no
    ''' results window is built.
    ''' </summary>
    Private Sub RunMonteCarloToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles RunMonteCarloToolStripMenuItem.Click

        Dim Target As PlanItem    '10.4.22
        ' Starts False and becomes True only when the progress dialog returns OK.
        Dim Success As Boolean    '10-21-15

        Try
            ' Set before any dialog opens. The Finally block clears it on every exit path,
            ' including a thrown exception.
            SimulationActive = True
            Application.DoEvents()

            DialogFormDataEntry = New FormDataEntry()   '9-8-09
            DialogFormDataEntry.Owner = Me              '9-8-09

            ' The dialog's target object comes from the same parameters item that later supplies
            ' the trial count.
            Target = ParametersCollection.Item(1).GetDataEntryTargetObject(1)   '10.4.22
            DialogFormDataEntry.InitializeDataEntryDialog(Target, True, False) 'true for monte-carlo
            ' Hands the current Monte Carlo target and trial time to the dialog before it is
            ' shown.
            DialogFormDataEntry.MonteCarloTarget = MonteCarloTarget             '10-30-15
            DialogFormDataEntry.MonteCarloTrialTime = MonteCarloTime            '11-1-15

            If System.Windows.Forms.DialogResult.OK = DialogFormDataEntry.ShowDialog Then
                ' Save controls are only ever enabled here, never disabled, so an unchanged plan
                ' leaves them as they were.
                If DataIsChanged() Or FileFormatChange Then  '4-22-13
                    SaveToolStripMenuItem.Enabled = True
                    SaveForecastToolStripButton.Enabled = True
                End If

                Application.DoEvents()

                ' Of the four mode flags, only RunningMonteCarlo is set. This marks the run as
                ' Monte Carlo rather than a calculation, market simulation or decision-rules run.
                RunningCalculation = False '4-28-07
                RunningMonteCarlo = True '4-28-07
                RunningMarketSim = False '4-23-13
                RunningDecisionRules = False '6-16-07

                ' Old decision-rules and Monte Carlo result windows are removed before a new
                ' result object is created, so stale results are not left on screen.
                DisplayManager.RemoveDecisionRulesWindow()    '5-7-07
                DisplayManager.RemoveMonteCarloResultsWindow()    '6-21-07
                ' Read after the dialog closes, so it picks up any trial count the user just
                ' entered.
                MonteCarloTrials = ParametersCollection.Item(1).Trials   '6-20-07
                ' A fresh PlanItem for each run; this same object is passed to
                ' SetupMonteCarloResultsWindow when the run succeeds.
                MonteCarloResults = New PlanItem("montecarloresults", False)  '6-21-07

                ' An existing progress form is reused. The Finally block sets it to Nothing, so a
                ' new one is normally built for each run.
                If IsNothing(DialogFormProgress) Then   '11-22-07
                    DialogFormProgress = New FormProgress   '11-22-07
                    DialogFormProgress.Owner = Me   '11-22-07
                End If ' IsNothing(DialogFormProgress)  '11-22-07

                ' The run counts as successful only when the progress dialog closes with OK.
                If System.Windows.Forms.DialogResult.OK = DialogFormProgress.ShowDialog Then
                    Success = True     '11-22-07
                End If
            End If

            Application.DoEvents()    '5-4-07
            If Success Then
                DisplayManager.SetupMonteCarloResultsWindow(MonteCarloResults)    '5-4-07
            End If
        Catch ex As ForecasterException
            ' The inner message goes first. With inner "Disk full" and outer "Save failed", the
            ' box reads "Disk full", then "Save failed" on the next line.
            Dim ExMessage As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                ExMessage = ex.InnerException.Message & vbNewLine & ExMessage
            End If
            MyMsgBox(ExMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch exApp As ApplicationException
            ' Published for logging before the user sees it; the suffix names the kind of handler
            ' that failed.
            ExceptionManager.Publish(exApp)
            MyMsgBox(exApp.Message & vbCrLf & vbCrLf & "...MenuItem_Click", _
                        MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", _
                        MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Finally
            ' Dropping the reference makes the next run create a new progress form.
            DialogFormProgress = Nothing '12.18.15
            SimulationActive = False
        End Try
    End Sub

    Private Sub SaveForecastToolStripButton_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles SaveForecastToolStripButton.Click
        ' Delegates to the menu handler so the toolbar button and the menu item share one save
        ' path and one error handling.
        SaveToolStripMenuItem_Click(sender, e)   '11-12-08
    End Sub

    Private Sub SaveToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles SaveToolStripMenuItem.Click

        Try
            Application.DoEvents()    '2-4-08

            ' Plain concatenation, so any separator between folder and file name must already be
            ' at the end of DataFilePath.
            SaveFileData(DataFilePath & CurrentFileName)

        Catch ex As ForecasterException
            Dim ExMessage As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                ExMessage = ex.InnerException.Message & vbNewLine & ExMessage
            End If
            MyMsgBox(ExMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch exApp As ApplicationException
            ExceptionManager.Publish(exApp)
            MyMsgBox(exApp.Message & vbCrLf & vbCrLf & "...MenuItem_Click", _
                        MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", _
                        MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Sub

    Private Sub SaveAsToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles SaveAsToolStripMenuItem.Click

        Try

            Application.DoEvents() '2-4-08

            ' Passes an empty path where Save passes the current file path; the two handlers
            ' differ only in this argument.
            SaveFileData("")

        Catch ex As ForecasterException
            Dim ExMessage As String = ex.Message
            If ex.InnerException IsNot Nothing Then
                ExMessage = ex.InnerException.Message & vbNewLine & ExMessage
            End If
            MyMsgBox(ExMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch exApp As ApplicationException
            ExceptionManager.Publish(exApp)
            MyMsgBox(exApp.Message & vbCrLf & vbCrLf & "...MenuItem_Click", _
                        MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click", _
                        MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub aboutToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles aboutToolStripMenuItem.Click

        If Not WaitingForBrowser Then '2-3-09
            Dim aboutForm As frmAbout = New frmAbout     'Declares an Aboutbox object. 
            aboutForm.Owner = Me   '3-24-08
            aboutForm.ShowDialog()   'Displays the Aboutbox as a modal dialog.

            ' Runs after the modal dialog returns, releasing the about form.
            aboutForm.Close()
        End If 'not waiting for browser '2-3-09
    End Sub

    Private Sub ExitToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ExitToolStripMenuItem.Click

        ' Cleared before Close, so closing is not held back by the invalid-results state.
        CalculationResultsInvalid = False   '2/15/2011

        Me.Close()
    End Sub

    Private Sub CloseToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles CloseToolStripMenuItem.Click

        CalculationResultsInvalid = False   '2/15/2011

        If Not WaitingForBrowser Then '2-3-09
            ' Calculation displays close first, then the outline child closes if one exists.
            DisplayManager.CloseAllCalculationDisplays(False) '11.30.2015

            If MDIChildOutline IsNot Nothing Then   '4/15/2011
                MDIChildOutline.Close()             '4/15/2011
            End If  '4/15/2011
        End If 'not WaitingForBrowser
    End Sub

    Private Sub DisclaimerToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles DisclaimerToolStripMenuItem.Click

        If Not WaitingForBrowser Then '2-3-09

            Dim FormErrorNotice As New FormNotices  '7-16-09
            FormErrorNotice.LoadDisclaimerMsg()

            ' Cancel clears the stored DisclaimerStatus and closes the main window; any other
            ' result leaves the setting untouched.
            If System.Windows.Forms.DialogResult.Cancel = FormErrorNotice.ShowDialog Then
                SaveSetting("forecaster", "PlanDisclaimer", "DisclaimerStatus", "")
                Me.Close()
            End If

            FormErrorNotice.Close() '9-11-09
            FormErrorNotice = Nothing  '6-26-09

        End If 'not WaitingForBrowser  '2-3-09
    End Sub

    Private Sub LicenseToolStripMenuItem_Click _
       (ByVal sender As System.Object, ByVal e As System.EventArgs) _
       Handles LicenseToolStripMenuItem.Click
        If Not WaitingForBrowser Then '2-3-09

            Dim FormErrorNotice As New FormNotices  '7-16-09
            FormErrorNotice.LoadLicenseMsg()

            ' Same pattern as the disclaimer: Cancel clears LicenseStatus and closes the main
            ' window.
            If System.Windows.Forms.DialogResult.Cancel = FormErrorNotice.ShowDialog Then
                SaveSetting("forecaster", "PlanLicense", "LicenseStatus", "")
                Me.Close()
            End If

            FormErrorNotice.Close() '9-11-09
            FormErrorNotice = Nothing  '6-26-09

        End If 'not WaitingForBrowser  '2-3-09
    End Sub

    Private Sub VersionHistoryToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles VersionHistoryToolStripMenuItem.Click
        If Not WaitingForBrowser Then '2-3-09
            WebSite.OpenVersionHistoryPage()
        End If 'not WaitingForBrowser '2-3-09
    End Sub

    Private Sub TestVersionStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles TestVersionStripMenuItem.Click

        If Not WaitingForBrowser Then '2-3-09
            WebSite.CheckForUpdates()    '3-16-08
        End If 'not WaitingForBrowser   '2-3-09
    End Sub

    Private Sub ScreenShotsToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ScreenShotsToolStripMenuItem.Click

        If Not WaitingForBrowser Then '2-3-09
            WebSite.OpenScreenShotsPage()    '3-21-08
        End If 'not WaitingForBrowser   '2-3-09
    End Sub

    Private Sub DecisionRulesToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles DecisionRulesToolStripMenuItem.Click

        If Not WaitingForBrowser Then
            WebSite.OpenDecisionRulesPage()
        End If 'not WaitingForBrowser
    End Sub

    Private Sub KnowledgeBaseToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles KnowledgeBaseToolStripMenuItem.Click

        If Not WaitingForBrowser Then
            WebSite.OpenKnowledgeBasePage()
        End If 'not WaitingForBrowser
    End Sub

    ''' <summary>
    ''' One handler serves every help item; each item's Tag decides which page WebSite opens.
    ''' </summary>
    Private Sub HelpPagesToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles PersonsMenuItem.Click, IRAsMenuItem.Click, ContentMenuItem.Click, _
            NewPlanMenuItem.Click, LongTermMenuItem.Click, AnnuityMenuItem.Click, _
            PensionMenuItem.Click, ParameterMenuItem.Click, BeneficiaryMenuItem.Click, _
            DepositMenuItem.Click, TransferMenuItem.Click, CostMenuItem.Click, _
            WithdrawalMenuItem.Click, CostsOrWithdrawalsMenuItem.Click, WithdrawalSequenceMenuItem.Click, _
            ParameterChangeMenuItem.Click, WhatIfMenuItem.Click, IndexingMenuItem.Click, _
            DragDropMenuItem.Click, AccountCalcMenuItem.Click, OverallCalcMenuItem.Click, _
            MonteCarlo1MenuItem.Click, MonteCarlo2MenuItem.Click, TaxLawMenuItem.Click, _
            TraceErrorMenuItem.Click, VideoTutorialsMenuItem.Click, DoubleClickMenuItem.Click

        If Not WaitingForBrowser Then
            ' The sender is cast to ToolStripMenuItem, so any control wired here must be a menu
            ' item whose Tag holds the page key.
            WebSite.OpenHelpPage(CStr(CType(sender, System.Windows.Forms.ToolStripMenuItem).Tag))
        End If 'not WaitingForBrowser
    End Sub

    Private Sub FreewareHelpToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles FreewareHelpToolStripMenuItem.Click
        If Not WaitingForBrowser Then   '2-3-09
            WebSite.OpenFreeWarePage()  '3-21-08
        End If 'not WaitingForBrowser   '2-3-09
    End Sub

    Private Sub RegistrationToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles RegistrationToolStripMenuItem.Click
        Dim frmSerialNumber As FormSerialNumber

        If Not WaitingForBrowser Then   '2-3-09
            frmSerialNumber = New FormSerialNumber
            frmSerialNumber.ShowDialog()
            frmSerialNumber.Close()
        End If 'not WaitingForBrowser   '2-3-09
    End Sub

    Private Sub AllowedFilesToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles AllowedFilesToolStripMenuItem.Click

        If Not WaitingForBrowser Then   '2-3-09
            Dim Prompt As String    '6-10-13

            ' The wording depends on the limit being exactly 2; any other limit also reports the
            ' current count. With limit 5 and 3 files, the prompt ends "limit of 5 saved plans.
            ' You have 3."
            If PlanList.FileNumberLimit = 2 Then
                Prompt = "Your unregistered, free version of Forecaster"
                Prompt &= " has a limit of " & CStr(PlanList.FileNumberLimit) & " saved plans (see Help/Registration...)."
            Else
                Prompt = "You are using the freeware version of Forecaster,"
                Prompt &= " and it has a limit of " & CStr(PlanList.FileNumberLimit) & " saved plans. You have " & CStr(PlanList.FileNumber) & "."
            End If

            ' This text is added to both wordings before the prompt goes to PlanFileOptions with
            ' this form as owner.
            Prompt &= vbCrLf & vbCrLf & "If you have reached that limit and you intend to save a new plan, you will have to"
            Prompt &= vbCrLf & "delete an old plan file, one that you previously saved. You may use the list below."

            PlanList.PlanFileOptions(Prompt, Me)    '6-10-13
        End If 'not WaitingForBrowser   '2-3-09
    End Sub

    Private Sub EnableFileListSlotToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles EnableFileListSlotToolStripMenuItem.Click

        PlanList.EnablePlanList()
    End Sub

    Private Sub RequestTraceToolStripMenuItem_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles RequestTraceToolStripMenuItem.Click
        Dim FormTraceYr As FormRequestTrace
        FormTraceYr = New FormRequestTrace
        ' Trace settings change only on OK; a cancelled dialog keeps the previous year and
        ' switches.
        If System.Windows.Forms.DialogResult.OK = FormTraceYr.ShowDialog Then
            TraceYear = FormTraceYr.Year
            ' The two accounting switches always move together, both on or both off.
            If FormTraceYr.TaxLaw Then
                TraceSwitchXferGiftAccounting = True
                TraceSwitchEstateAccounting = True  '10.5.25
            Else   '10.5.25
                TraceSwitchXferGiftAccounting = False  '10.5.25
                TraceSwitchEstateAccounting = False  '10.5.25
            End If
        End If
        FormTraceYr.Close()
        FormTraceYr = Nothing
    End Sub

    ''' <summary>
    ''' Cycles the menu item through Indeterminate and Checked. When it is Indeterminate, a click
    ''' makes it Checked and turns instructions on. When it is still Checked, instructions stay on.
    ''' When it has become unchecked, it is shown as Indeterminate instead and instructions turn
    ''' off. The unchecked state therefore never remains visible.
    ''' </summary>
    Private Sub DoubleClickInstructsToolStripMenuItem_Click _
         (ByVal sender As System.Object, ByVal e As System.EventArgs) _
         Handles DoubleClickInstructsToolStripMenuItem.Click

        '9-18-09
        If DoubleClickInstructsCheckStateIndeterminate Then
            DoubleClickInstructsCheckStateIndeterminate = False
            DoubleClickInstructsToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Checked
            DoubleClickInstructs = True
        Else
            If DoubleClickInstructsToolStripMenuItem.Checked Then
                DoubleClickInstructs = True
            Else
                DoubleClickInstructsCheckStateIndeterminate = True
                DoubleClickInstructsToolStripMenuItem.CheckState = System.Windows.Forms.CheckState.Indeterminate
                DoubleClickInstructs = False
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True only when the Program Files folder holds a subfolder with the matched name that
    ''' directly contains the matched executable; returns False in every other case.
    ''' </summary>
    Private Function IsForecasterVersion2Here() As Boolean
        Dim FolderPath As String    ' "c:\program files"
        Dim DirInfo As System.IO.DirectoryInfo
        Dim ListDirs As System.IO.DirectoryInfo()
        Dim ListFiles As System.IO.FileInfo()
        Dim DirInfo2 As System.IO.DirectoryInfo
        Dim File As System.IO.FileInfo
        FolderPath = GetSpecialFolder("ProgramFiles")
        ' Where the system has no Program Files folder, there is no version 2 either.
        If Not System.IO.Directory.Exists(FolderPath) Then Return False
        DirInfo = New System.IO.DirectoryInfo(FolderPath)
        ListDirs = DirInfo.GetDirectories()
        For Each DirInfo2 In ListDirs
            ' Both names are lowercased before comparing, so matching ignores case.
            If DirInfo2.Name.ToLower = "forecaster" Then
                'look for a file named forecaster.exe.
                ListFiles = DirInfo2.GetFiles()
                For Each File In ListFiles
                    If File.Name.ToLower = "forecaster.exe" Then
                        ' Returns on the first match without scanning the remaining folders.
                        Return True
                    End If
                Next File
            End If
        Next DirInfo2
        Return False
    End Function

    Private Sub ViewErrorLogToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ViewErrorLogToolStripMenuItem.Click
        Try
            ' Opens the log with its associated program; any exception falls back to showing it
            ' inside the application.
            Process.Start(ErrorLogFile)
        Catch ex As Exception
            ViewErrorLog2ndTry()
        End Try
    End Sub

    Private Sub ViewErrorLog2ndTry()
        DisplayErrorLog()
    End Sub

    Public Sub DisplayErrorLog()
        Try
            ' Assigns the shared FormErrorNotice field rather than a local, so other methods in
            ' the form see this instance.
            FormErrorNotice = New FormNotices   '7-16-09
            FormErrorNotice.LoadErrorLogFile()
            ' Centres the notice over this form. With Width 1000 and a 600-wide notice, Left is
            ' this form's Left plus 200; Top is a fixed 130 below this form's top.
            FormErrorNotice.Left = Me.Left + CInt((Me.Width - FormErrorNotice.Width) / 2)      '3-2-08
            FormErrorNotice.Top = Me.Top + 130    '11-30-07
            FormErrorNotice.ShowDialog()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. DisplayErrorLog.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Shows a message modally and sets CalculationCancelled when the user cancels.
    ''' </summary>
    Public Sub DisplayModalErrorMsg(ByVal Msg As String)
        Try
            FormErrorNotice = New FormNotices   '7-16-09
            FormErrorNotice.PrepErrorMsg(Msg)
            ' The notice's result is stored in this form's DialogResult property, and the check
            ' below reads it from there.
            DialogResult = FormErrorNotice.ShowDialog()
            FormErrorNotice = Nothing   '6-26-09
            ' Only Cancel sets the flag; other results leave CalculationCancelled as it was.
            If Me.DialogResult = Windows.Forms.DialogResult.Cancel Then '4-17-09
                CalculationCancelled = True     '4-17-09
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. DisplayErrorMsg.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub ViewTraceToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles ViewTraceToolStripMenuItem.Click
        Try
            ' This opens the trace file with its associated program. If that throws, Notepad from
            ' the system folder is tried, or, where there is no Notepad, a notice shows the file.
            Process.Start(TraceFile)
        Catch ex As Exception
            ViewTrace2ndTry()
        End Try
    End Sub

    Private Sub ViewTrace2ndTry()
        Try
            ' On Unix the trace is shown in a notice form; elsewhere an editor is started with the
            ' trace file as its argument.
            If Environment.OSVersion.Platform = PlatformID.Unix Then
                FormErrorNotice = New FormNotices
                FormErrorNotice.LoadTraceFile()
                FormErrorNotice.ShowDialog()
            Else
                ' Shell starts the process and returns without waiting for it to exit.
                Shell(System.Environment.GetFolderPath(Environment.SpecialFolder.System) & "\" & "notepad.exe " & TraceFile, AppWinStyle.NormalFocus)
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. ViewTraceToolStripMenuItem_Click.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Sub

    Public Sub DisableViewTraceToolStripMenuItem()   '2-16-16
        ' Looks the item up by name in the Tools drop-down, so the key must match that item's
        ' Name.
        ToolsToolStripMenuItem.DropDownItems("ViewTraceToolStripMenuItem").Enabled = False
    End Sub

    Public Sub EnableViewTraceToolStripMenuItem()   '2-16-16
        ToolsToolStripMenuItem.DropDownItems("ViewTraceToolStripMenuItem").Enabled = True
    End Sub

    ''' <summary>
    ''' Disables itself first so the tick runs only once. The splash closes before the main form is
    ''' shown and activated, and SplashActive is cleared last.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        Timer1.Enabled = False
        frmSplash.Close()  '2-26-08
        Me.Show()
        Me.Activate()   '7-18-07  '12-23-07
        frmSplash.Dispose()
        frmSplash = Nothing
        Application.DoEvents()  '2-24-08
        SplashActive = False    '3-18-08
    End Sub

    Private Sub FormMDI_Move(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Move
        ' Position is saved only in the normal state. Maximized or minimized changes store the
        ' state instead, so the saved bounds always describe a normal window.
        If Me.WindowState = FormWindowState.Normal Then '3-31-08
            SaveWindowPosition(Me)  '5-14-09
        Else
            SaveWindowState(Me)     '7-10-09
        End If    '3-31-08

    End Sub

    Private Sub FormMDI_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        ' Same rule as Move, so resizing and moving both keep the stored bounds and state current.
        If Me.WindowState = FormWindowState.Normal Then '3-31-08
            SaveWindowPosition(Me)  '5-14-09
        Else
            SaveWindowState(Me)     '7-10-09
        End If    '3-31-08
    End Sub

    Private Sub TestToolStripMenuItem_Click _
        (ByVal sender As System.Object, ByVal e As System.EventArgs) _
        Handles TestToolStripMenuItem.Click
        GetSetting("forecaster", "PlanRegistration", "RegistrationCode", "")
    End Sub

    Private Sub ToolStrip1_ItemClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolStripItemClickedEventArgs) Handles ToolStrip1.ItemClicked

    End Sub

    Private Sub FormMDI_MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseClick
    End Sub

    Private Sub WebBrowser1_DocumentCompleted(ByVal sender As Object, ByVal e As System.Windows.Forms.WebBrowserDocumentCompletedEventArgs) Handles WebBrowser1.DocumentCompleted

    End Sub

End Class
