' Shared helper class with no instances that checks whether the help site can be reached, opens
' help, download and instruction pages in the desktop's browser, and runs the check-for-updates
' dialog flow. CheckForUpdates calls ReadCurrentVersionWebPage, which downloads a version-checker
' page and parses "Key=value#" markers into shared fields (new version, deployment version,
' special-message URL and several flags). HandleCheckForUpdatesResults then reads those fields
' through the read-only properties and asks the user through GetUserResponseToVersionUpdate, which
' stores preferences with SaveSetting. HandleCheckForUpdatesResults depends on
' ReadCurrentVersionWebPage having run first; before that, the fields hold their empty or False
' defaults. m_InternetAvailable is shared by the probe, page-opening and parsing code, and callers
' read it right after GetWebPage.
Option Explicit On

Imports System.Net
Imports System.IO
Imports System.Deployment.Application

Public Class WebSite
    ''' <summary>
    ''' Last known reachability of the site: set True by a successful IsConnectionAvailable or
    ''' ReadCurrentVersionWebPage, and False when either fails or when GetWebPage throws.
    ''' </summary>
    Private Shared m_InternetAvailable As Boolean = False
    ''' <summary>
    ''' Becomes True only when a newer version is reported and the page also has a
    ''' FirstRegFreeCOMDeploymentVersion marker; no code in this class sets it back to False.
    ''' </summary>
    Private Shared m_RegFreeDeploymentMode As Boolean = False
    ''' <summary>
    ''' Cleared at the start of every ReadCurrentVersionWebPage call and in its Catch, so it only
    ''' reflects the most recent successful read.
    ''' </summary>
    Private Shared m_UpdateAvailable As Boolean = False
    Private Shared m_ShowRegFreeCOMDeploymentAlert As Boolean = False
    Private Shared m_FirstRegFreeCOMDeploymentVersion As String = ""
    ''' <summary>
    ''' Text between "NewVersion=" and the next "#"; it is not cleared on failure, so it keeps the
    ''' last parsed value.
    ''' </summary>
    Private Shared m_NewVersion As String = ""
    ''' <summary>
    ''' Also written to the "forecaster" settings whenever it is parsed.
    ''' </summary>
    Private Shared m_DeploymentVersion As String = ""
    ''' <summary>
    ''' Empty means no special message; after parsing it holds only an absolute http or https URL,
    ''' otherwise it is cleared.
    ''' </summary>
    Private Shared m_SpecialMessageURL As String = ""
    ''' <summary>
    ''' Ends with a slash because every page name below is appended to it directly.
    ''' </summary>
    Private Shared PageUrl As String = "http://plannerhelp.example/"

    Public Shared ReadOnly Property SpecialMessageURL As String
        Get
            Return m_SpecialMessageURL
        End Get
    End Property

    Public Shared ReadOnly Property InternetAvailable As Boolean
        Get
            Return m_InternetAvailable
        End Get
    End Property

    Public Shared ReadOnly Property RegFreeDeploymentMode As Boolean
        Get
            Return m_RegFreeDeploymentMode
        End Get
    End Property

    Public Shared ReadOnly Property UpdateAvailable As Boolean
        Get
            Return m_UpdateAvailable
        End Get
    End Property

    Public Shared ReadOnly Property NewVersion As String
        Get
            Return m_NewVersion
        End Get
    End Property

    Public Shared ReadOnly Property ShowRegFreeCOMDeploymentAlert As Boolean
        Get
            Return m_ShowRegFreeCOMDeploymentAlert
        End Get
    End Property

    ''' <summary>
    ''' Sends a request to the site root and counts any response as connectivity; any exception
    ''' (name lookup, timeout, or an HTTP error status raised by GetResponse) counts as offline. The
    ''' calling thread waits until the response arrives or the request times out.
    ''' </summary>
    Public Shared Function IsConnectionAvailable() As Boolean
        Dim ObjUrl As Uri = New Uri(PageUrl)
        Dim ObjWebReq As WebRequest
        Dim ObjResp As WebResponse

        Try
            'Connecting to the internet and checking for the url
            ObjWebReq = WebRequest.Create(ObjUrl)
            ' Only reachability matters, so the body is never read and the response is closed at
            ' once to release the connection.
            ObjResp = ObjWebReq.GetResponse
            ObjResp.Close()
            m_InternetAvailable = True
            Return True
        Catch ex As Exception
            m_InternetAvailable = False
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Maps a help tag to a knowledge-base page. An unknown tag falls back to the main
    ''' knowledge-base page, so a misspelled tag opens the index instead of failing; for example
    ''' "WDR" opens kbdecisionrules.html under PageUrl.
    ''' </summary>
    Public Shared Sub OpenHelpPage(ByVal Tag As String)
        Dim Url As String
        Try
            Select Case Tag
                Case "Content"
                    Url = PageUrl + "knowledgebase.html"
                Case "Videos"
                    Url = PageUrl + "kbvideos.html"
                Case "NewPlan"
                    Url = PageUrl + "kbnewplans.html"
                Case "Persons"
                    Url = PageUrl + "kbpersons.html"
                Case "IRAs"
                    Url = PageUrl + "kbiras.html"
                Case "LongTerm"
                    Url = PageUrl + "kblongtermrealizedgain.html"
                Case "Annuity"
                    Url = PageUrl + "kbannuities.html"
                Case "Pension"
                    Url = PageUrl + "kbpensions.html"
                Case "Parameter"
                    Url = PageUrl + "kbparameters.html"
                Case "Beneficiary"
                    Url = PageUrl + "kbbeneficiaries.html"
                Case "Deposit"
                    Url = PageUrl + "kbdeposits.html"
                Case "Transfer"
                    Url = PageUrl + "kbtransfers.html"
                Case "Cost"
                    Url = PageUrl + "kbcosts.html"
                Case "Withdrawal"
                    Url = PageUrl + "kbwithdrawals.html"
                Case "CostsOrWithdrawals"
                    Url = PageUrl + "kbcorrectcostsandwithdrawals.html"
                Case "WithdrawalSequence"
                    Url = PageUrl + "kbsourceranking.html"
                Case "ParameterChange"
                    Url = PageUrl + "kbparameterchange.html"
                Case "WhatIf"
                    Url = PageUrl + "kbwhatif.html"
                Case "Indexing"
                    Url = PageUrl + "kbinflationindexing.html"
                Case "DragDrop"
                    Url = PageUrl + "kbdraganddrop.html"
                Case "DoubleClick"
                    Url = PageUrl + "kbdoubleclickinstruction.html"
                Case "AccountCalc"
                    Url = PageUrl + "kbaccountresults.html"
                Case "OverallCalc"
                    Url = PageUrl + "kboverallresults.html"
                Case "MonteCarlo1"
                    Url = PageUrl + "kbmontecarlointro.html"
                Case "MonteCarlo2"
                    Url = PageUrl + "kbmontecarlo.html"
                Case "WDR"
                    Url = PageUrl + "kbdecisionrules.html"
                Case "UserQA"
                    Url = PageUrl + "kbqanda.html"
                Case "TaxLaw"
                    Url = PageUrl + "kbtaxes.html"
                Case "TraceError"
                    Url = PageUrl + "kbtraceanderrorlogs.html"
                Case Else
                    Url = PageUrl + "knowledgebase.html"
            End Select
            GetWebPage(Url)
        Catch ex As Exception
            MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)  'Forecaster Message Box
        End Try
    End Sub

    Public Shared Sub OpenScreenShotsPage()
        Dim url As String
        url = PageUrl + "screenshots.html"
        GetWebPage(url)
    End Sub

    Public Shared Sub OpenFreeWarePage()
        Dim url As String
        url = PageUrl + "freeware10.html"
        GetWebPage(url)
    End Sub

    Public Shared Sub OpenDecisionRulesPage()

    End Sub

    Public Shared Sub OpenKnowledgeBasePage()
        Dim url As String
        url = PageUrl + "knowledgebase.html"
        GetWebPage(url)
    End Sub

    Public Shared Sub OpenVersionHistoryPage()
        Dim url As String
        url = PageUrl + "versions.html"
        GetWebPage(url)
    End Sub

    ''' <summary>
    ''' Opens the same versions page as OpenVersionHistoryPage.
    ''' </summary>
    Public Shared Sub OpenVersionsPage()
        Dim url As String
        url = PageUrl + "versions.html"
        GetWebPage(url)
    End Sub

    Public Shared Sub OpenFirstRegFreeDeploymentPage()
        Dim url As String
        url = PageUrl + "firstregfreedeployment.html"
        GetWebPage(url)
    End Sub

    ''' <summary>
    ''' The URL comes from the server's response, so only an absolute http or https address is
    ''' handed to the shell; anything else is ignored without a message.
    ''' </summary>
    Public Shared Sub OpenSpecialMessagePage(ByVal Url As String)
        If IsWebUrl(Url) Then
            GetWebPage(Url)
        End If
    End Sub

    Private Shared Function IsWebUrl(ByVal Url As String) As Boolean
        Dim Parsed As Uri = Nothing
        Return Uri.TryCreate(Url, UriKind.Absolute, Parsed) AndAlso
            (Parsed.Scheme = Uri.UriSchemeHttp OrElse Parsed.Scheme = Uri.UriSchemeHttps)
    End Function

    Public Shared Sub OpenNormalRegFreeDeploymentPage()
        Dim url As String
        url = PageUrl + "install/regfreeinstaller.html"
        GetWebPage(url)
    End Sub

    ''' <summary>
    ''' The download page lives on a different host from PageUrl, but GetWebPage still probes
    ''' PageUrl to decide whether the page can be opened.
    ''' </summary>
    Public Shared Sub OpenInstallNewVersionPage()
        Dim url As String
        url = "http://www.plannerdownloads.example/download/"
        GetWebPage(url)
        ' GetWebPage has just refreshed m_InternetAvailable, so this fallback text appears when
        ' the probe failed or the browser launch threw.
        If m_InternetAvailable = False Then
            MyMsgBox("To see the install instructions with another computer, browse to """ + url + """", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End If
    End Sub

    Public Shared Sub OpenUninstallOldVersionPage()
        Dim url As String
        url = PageUrl + "uninstalloldversion.html"
        GetWebPage(url)
        ' Same fallback as the install page: the address is shown so the user can open it on
        ' another machine.
        If m_InternetAvailable = False Then
            MyMsgBox("To see the uninstall instructions with another computer, browse to """ + url + """", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End If
    End Sub

    ''' <summary>
    ''' Probes connectivity before every launch, then hands the URL to the OS shell. If the probe
    ''' fails, the user gets a message and nothing is launched.
    ''' </summary>
    Public Shared Sub GetWebPage(ByVal Url As String)
        Try
            ' Lets pending UI messages run before the probe, which blocks the thread.
            System.Windows.Forms.Application.DoEvents()
            If IsConnectionAvailable() Then
                'Passing the selected file to the browser to open
                ' Mono's shell execute never reaches xdg-open on Linux, so there the desktop's
                ' opener is started by name.
                If Environment.OSVersion.Platform = PlatformID.Unix Then
                    Process.Start("xdg-open", Url)
                Else
                    Process.Start(Url)
                End If
            Else
                MyMsgBox("An Internet connection is not available." + vbCrLf + "Establish your Internet connection and try again.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)  'Forecaster Message Box
            End If
        Catch ex As Exception
            MyMsgBox(ex.Message, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)  'Forecaster Message Box
            ' A launch failure also marks the connection unavailable, so callers that check
            ' m_InternetAvailable afterwards show their offline fallback text.
            m_InternetAvailable = False
        End Try
    End Sub

    ''' <summary>
    ''' A False return and an exception both lead to the same generic message.
    ''' HandleCheckForUpdatesResults runs with its default ByUserRequest of True, so the user also
    ''' sees a "no update" dialog.
    ''' </summary>
    Public Shared Sub CheckForUpdates()
        System.Windows.Forms.Application.DoEvents()
        Try
            If ReadCurrentVersionWebPage Then
                HandleCheckForUpdatesResults()
            Else
                WebAccessError()
            End If
        Catch
            WebAccessError()
        End Try
    End Sub

    ''' <summary>
    ''' Downloads a fixed XML file into WebBuffer and returns True only after the whole body has
    ''' been read. On failure WebBuffer is left as the caller passed it and False is returned. The
    ''' form cursor is restored on both paths.
    ''' </summary>
    Public Shared Function ReadListOfAllPortfolios(ByRef WebBuffer As String) As Boolean
        Dim Url As String
        Dim CurrentCursor As Cursor
        Url = PageUrl + "test.xml"
        CurrentCursor = FormMDI.Cursor
        Try
            FormMDI.Cursor = Cursors.WaitCursor
            Using Stream As Stream = WebRequest.Create(New Uri(Url)).GetResponse.GetResponseStream
                Using Reader As New StreamReader(Stream)
                    WebBuffer = Reader.ReadToEnd
                    Reader.Close()
                End Using
            End Using ' disposes the Stream and the Reader
            FormMDI.Cursor = CurrentCursor
            Return True
        Catch ex As Exception
            FormMDI.Cursor = CurrentCursor
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sends the running version to the version-checker page and scans the reply as plain text for
    ''' markers of the form Key=value#. It returns True when the request and the read succeed, even
    ''' if no marker is found. On any exception the Catch clears the message and the flags and
    ''' returns False.
    ''' </summary>
    Public Shared Function ReadCurrentVersionWebPage() As Boolean
        Dim Url As String
        Dim CurrentVersion As String
        Dim CurrentCursor As Cursor
        Url = PageUrl + "version_checker.asp"
        CurrentVersion = VersionCaption
        CurrentCursor = FormMDI.Cursor
        Try
            FormMDI.Cursor = Cursors.WaitCursor
            ' Reset before parsing, so a reply without a newer version leaves the flag False.
            m_UpdateAvailable = False
            PlanList.ReadUserPriviledgeFromRegistry()
            Dim Serial As String = PlanList.SerialId
            ' The server receives the running version as the version query parameter.
            Url = Url + "?version=" + CurrentVersion
            Using Stream As Stream = WebRequest.Create(New Uri(Url)).GetResponse.GetResponseStream
                Using Reader As New StreamReader(Stream)
                    Dim PageContents As String = ""
                    Dim FirstCharPtr As Integer = 0
                    Dim LastCharPtr As Integer = 0
                    PageContents = Reader.ReadToEnd()
                    'Search the web page contents to see if there is a newer version available
                    FirstCharPtr = InStr(PageContents, "NewVersion=")
                    If FirstCharPtr > 0 Then
                        ' The marker names contain no "=", so searching from the marker start
                        ' finds the marker's own "=" rather than one in an earlier marker.
                        FirstCharPtr = InStr(FirstCharPtr, PageContents, "=") + 1
                        LastCharPtr = InStr(FirstCharPtr, PageContents, "#")
                        ' If no "#" follows, the value is ignored and m_NewVersion keeps its
                        ' earlier contents.
                        If LastCharPtr > 0 Then
                            m_NewVersion = Mid(PageContents, FirstCharPtr, LastCharPtr - FirstCharPtr)
                            'We found the version number for the newer version if it exists
                            If ModuleSubRoutines.CompareVersions(CurrentVersion, m_NewVersion) = 1 OrElse SpecialTest1 Then
                                m_UpdateAvailable = True
                                'Check if special RegFree deployment message is present
                                FirstCharPtr = InStr(PageContents, "FirstRegFreeCOMDeploymentVersion=")
                                If FirstCharPtr > 0 Then
                                    ' Set before the terminating "#" is checked, so a marker with
                                    ' no usable value still switches the mode on.
                                    m_RegFreeDeploymentMode = True  'Set the mode to reg free install from now on
                                    FirstCharPtr = InStr(PageContents, "FirstRegFreeCOMDeploymentVersion=")
                                    FirstCharPtr = InStr(FirstCharPtr, PageContents, "=") + 1
                                    LastCharPtr = InStr(FirstCharPtr, PageContents, "#")
                                    If LastCharPtr > 0 Then
                                        m_DeploymentVersion = Mid(PageContents, FirstCharPtr, LastCharPtr - FirstCharPtr)
                                        ' Saved under the FirstRegFreeCOMDeployment section of the
                                        ' "forecaster" settings.
                                        SaveSetting("forecaster", "FirstRegFreeCOMDeployment", "Version", m_DeploymentVersion)
                                        ' When this comparison also returns 1,
                                        ' HandleCheckForUpdatesResults opens the reg-free
                                        ' instructions and the Programs control panel instead of
                                        ' the download page.
                                        If ModuleSubRoutines.CompareVersions(CurrentVersion, m_DeploymentVersion) = 1 Then
                                            m_ShowRegFreeCOMDeploymentAlert = True
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                    'search the web page contents for a spcial message (Independent of any version that may exist or not)
                    FirstCharPtr = InStr(PageContents, "SpecialMessage=")
                    If FirstCharPtr > 0 Then
                        FirstCharPtr = InStr(FirstCharPtr, PageContents, "=") + 1
                        LastCharPtr = InStr(FirstCharPtr, PageContents, "#")
                        If LastCharPtr > 0 Then
                            m_SpecialMessageURL = Mid(PageContents, FirstCharPtr, LastCharPtr - FirstCharPtr)
                            ' Later code only tests Length > 0 before offering the page, so any
                            ' value that is not a web URL is cleared here.
                            If Not IsWebUrl(m_SpecialMessageURL) Then
                                m_SpecialMessageURL = ""
                            End If
                        Else
                            m_SpecialMessageURL = ""
                        End If
                    End If
                    Reader.Close()
                End Using
            End Using ' disposes the Stream and the Reader
            ' Reaching this line means the request and the full read succeeded.
            m_InternetAvailable = True
            FormMDI.Cursor = CurrentCursor
            Return True
        Catch ex As Exception
            ' Clears the message, reachability, update and alert flags so the results handler does
            ' not act on stale data; m_NewVersion, m_DeploymentVersion and m_RegFreeDeploymentMode
            ' are left as they were.
            m_SpecialMessageURL = ""
            m_InternetAvailable = False
            m_UpdateAvailable = False
            m_ShowRegFreeCOMDeploymentAlert = False
            FormMDI.Cursor = CurrentCursor
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shown by CheckForUpdates when the version page cannot be read; it points the user to the
    ''' download site to check by hand.
    ''' </summary>
    Private Shared Sub WebAccessError()
        MyMsgBox("Because of a problem with your computer's Internet access, " +
                 "this program is unable to test for a newer version of Forecaster." +
                 vbCrLf + vbCrLf +
                 "But if a newer version is available on the Web site, you can install it by downloading the program from there." +
                 vbCrLf + vbCrLf +
                 "Go to ""http://www.plannerdownloads.example"" to see if the currently available version is a newer version.", MsgBoxStyle.Information, "Forecaster", MessageBoxButtons.OK)
    End Sub

    ''' <summary>
    ''' Runs two independent prompts in order: first the special message, if one was parsed, then
    ''' the update prompt. ByUserRequest controls whether the "do not nag" choice is offered and
    ''' whether a "no update" dialog appears.
    ''' </summary>
    Public Shared Sub HandleCheckForUpdatesResults(Optional ByVal ByUserRequest As Boolean = True)
        Dim Result As DialogResult

        If (SpecialMessageURL.Length > 0) Then
            ' SpecialCase True selects the special-message layout; only a Yes answer opens the
            ' page.
            If Windows.Forms.DialogResult.Yes = GetUserResponseToVersionUpdate(True, ByUserRequest, True) Then
                System.Windows.Forms.Application.DoEvents()
                OpenSpecialMessagePage(SpecialMessageURL)
            End If
        End If

        If UpdateAvailable Then
            Result = GetUserResponseToVersionUpdate(True, ByUserRequest)
            If Result = Windows.Forms.DialogResult.Yes Then
                System.Windows.Forms.Application.DoEvents()
                'Save the current data if necessary
                If MsgBoxResult.Cancel <> FormMDI.DoSaveOfCurrentDataIfChanged(MessageBoxButtons.YesNoCancel) Then
                    System.Windows.Forms.Application.DoEvents()
                    FormMDI.Cursor = Cursors.WaitCursor
                    ' Set before FormMDI.Close so that close runs with this flag already on.
                    SkipSaveDataTest = True
                    If ShowRegFreeCOMDeploymentAlert Then
                        OpenFirstRegFreeDeploymentPage()
                        ' appwiz.cpl is the Windows Programs and Features control panel, started
                        ' through the shell next to the instructions page.
                        Process.Start("appwiz.cpl")
                    Else
                        OpenInstallNewVersionPage()
                    End If
                    FormMDI.Close()
                    End
                End If
            End If
        Else
            'Otherwise no update is available
            If ByUserRequest Then
                GetUserResponseToVersionUpdate(False, ByUserRequest)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Works in three modes: special message, update available, and user-requested "no update". If
    ''' no form is shown, the implicit return value stays 0 (DialogResult.None), so callers
    ''' comparing against Yes take no action.
    ''' </summary>
    Public Shared Function GetUserResponseToVersionUpdate(ByVal UpdateIsAvailable As Boolean, ByVal ByUserRequest As Boolean, Optional ByVal SpecialCase As Boolean = False) As DialogResult
        Dim DoNotNag As Boolean
        Dim LastVersionHandled As String
        Dim UpdateForm As FormVersionUpdate

        ' CBool parses the "True" or "False" text written by CStr below; the defaults "False" and
        ' "3.0.0" apply when no setting exists yet.
        DoNotNag = CBool(GetSetting("forecaster", "VersionUpdate", "DonotNag", "False"))
        LastVersionHandled = GetSetting("forecaster", "VersionUpdate", "LastVersionHandled", "3.0.0")

        If SpecialCase Then
            ' The special message is shown unless the user opted out, but an explicit request
            ' always shows it; LastVersionHandled plays no part here.
            If Not DoNotNag OrElse ByUserRequest Then
                'Instantiate a form - however it may be hidden depending on whether the user
                'previously asked not to be notified about updates that were still available
                UpdateForm = New FormVersionUpdate
                UpdateForm.LabelMsg.Font = New Font("Arial", 10, FontStyle.Bold)
                UpdateForm.LabelMsg.Text = SpecialMessage()
                UpdateForm.ButtonDownload.Text = "View Web Page"
                UpdateForm.ButtonCancel.Text = "Skip Viewing Page"
                UpdateForm.ButtonDownload.Visible = True
                UpdateForm.ButtonCancel.Visible = True
                UpdateForm.ButtonOK.Visible = False            'Hide this button
                UpdateForm.CheckBoxPhoneHomeEverySartup.Checked = PhoneHomeEverySartup     'Display the user preference setting for PhoneHomeEverySartup
                If ByUserRequest Then
                    UpdateForm.CheckBoxDoNotNag.Visible = False   'User initiated this - so we should not ask if he wants to be   NOT nagged about an update - since he asked for an update - quit bothering him about updates.
                Else
                    UpdateForm.CheckBoxDoNotNag.Visible = True   'Make the option to not be nagged to be updated visible
                    UpdateForm.CheckBoxDoNotNag.Checked = False  'However - make sure the option is not automatically checked
                End If
                GetUserResponseToVersionUpdate = UpdateForm.ShowDialog() 'Display this sub form and save the users response
                System.Windows.Forms.Application.DoEvents()
                ' The check box value is stored every time this dialog closes, so the
                ' special-message dialog can also change the opt-out used for update prompts.
                SaveSetting("forecaster", "VersionUpdate", "DonotNag", CStr(UpdateForm.CheckBoxDoNotNag.Checked))
                PhoneHomeEverySartup = UpdateForm.CheckBoxPhoneHomeEverySartup.Checked
                SaveSetting("forecaster", "VersionUpdate", "PhoneHomeEverySartup", CStr(PhoneHomeEverySartup))
                UpdateForm.Close()
                UpdateForm.Dispose()
            End If

            Return GetUserResponseToVersionUpdate 'Return the users decision (Yes,No) only if requested
        ElseIf UpdateIsAvailable Then
            ' Shown again despite an opt-out when the server reports a different version. For
            ' example, DonotNag True, LastVersionHandled "4.1.0" and NewVersion "4.2.0" shows the
            ' dialog.
            If Not DoNotNag OrElse LastVersionHandled <> NewVersion OrElse ByUserRequest Then
                'Instantiate a form - however it may be hidden depending on whether the user
                'previously asked not to be notified about updates that were still available
                UpdateForm = New FormVersionUpdate
                UpdateForm.LabelMsg.Text = WebSite.UpdateMessage()
                UpdateForm.ButtonDownload.Visible = True
                UpdateForm.ButtonCancel.Visible = True
                UpdateForm.ButtonOK.Visible = False            'Hide this button
                UpdateForm.CheckBoxPhoneHomeEverySartup.Checked = PhoneHomeEverySartup     'Display the user preference setting for PhoneHomeEverySartup
                If ByUserRequest Then
                    UpdateForm.CheckBoxDoNotNag.Visible = False   'User initiated this - so we should not ask if he wants to be   NOT nagged about an update - since he asked for an update - quit bothering him about updates.
                Else
                    UpdateForm.CheckBoxDoNotNag.Visible = True   'Make the option to not be nagged to be updated visible
                    UpdateForm.CheckBoxDoNotNag.Checked = False  'However - make sure the option is not automatically checked
                End If
                GetUserResponseToVersionUpdate = UpdateForm.ShowDialog() 'Display this sub form and save the users response
                System.Windows.Forms.Application.DoEvents()
                ' Records the version just offered, so with DonotNag set the same version does not
                ' prompt again on an automatic check.
                SaveSetting("forecaster", "VersionUpdate", "LastVersionHandled", NewVersion)
                SaveSetting("forecaster", "VersionUpdate", "DonotNag", CStr(UpdateForm.CheckBoxDoNotNag.Checked))
                PhoneHomeEverySartup = UpdateForm.CheckBoxPhoneHomeEverySartup.Checked
                SaveSetting("forecaster", "VersionUpdate", "PhoneHomeEverySartup", CStr(PhoneHomeEverySartup))
                UpdateForm.Close()
                UpdateForm.Dispose()
            End If

            Return GetUserResponseToVersionUpdate 'Return the users decision (Yes,No) only if requested
        ElseIf ByUserRequest Then
            ' "No update" confirmation: only OK is visible, with a note first if a special message
            ' was parsed.
            UpdateForm = New FormVersionUpdate
            UpdateForm.ButtonDownload.Visible = False       'Donot display button - (he may be on a separate computer with no Internet connectivity)
            UpdateForm.ButtonCancel.Visible = False         'Donot display button - User may not want to download the new version until later
            UpdateForm.ButtonOK.Visible = True              'Show the OK button instead
            UpdateForm.CheckBoxDoNotNag.Visible = False     'User initiated this - so we should not ask if he wants to be   NOT nagged about an update - since he asked for an update - quit bothering him about updates.
            UpdateForm.LabelMsg.Font = New Font("Arial", 10, FontStyle.Bold)
            UpdateForm.LabelMsg.Text = ""
            If SpecialMessageURL.Length > 0 Then
                UpdateForm.LabelMsg.Text += "There is a special message available." +
                                vbCrLf + vbCrLf
            End If
            UpdateForm.LabelMsg.Text += "No update of version " + VersionCaption +
                                        " exists." + vbCrLf +
                                       "You have the most current downloadable version."
            UpdateForm.CheckBoxPhoneHomeEverySartup.Checked = PhoneHomeEverySartup   'Display the user preference setting for PhoneHomeEverySartup
            GetUserResponseToVersionUpdate = UpdateForm.ShowDialog()
            System.Windows.Forms.Application.DoEvents()
            PhoneHomeEverySartup = UpdateForm.CheckBoxPhoneHomeEverySartup.Checked 'Save the user preference for PhoneHomeEverySartup
            SaveSetting("forecaster", "VersionUpdate", "PhoneHomeEverySartup", CStr(PhoneHomeEverySartup))
            UpdateForm.Close()
            UpdateForm.Dispose()
        End If
    End Function

    ''' <summary>
    ''' Built from NewVersion at call time, so it shows the last value parsed by
    ''' ReadCurrentVersionWebPage.
    ''' </summary>
    Public Shared Function UpdateMessage() As String
        Return "A new updated version " + NewVersion +
            " of Garsaria is available." + vbCrLf + vbCrLf +
            "Do you wish to update the program now?" + vbCrLf + vbCrLf +
            "Click ""Download New Version"" to end this program now and install the update."
    End Function

    ''' <summary>
    ''' Its "View Web Page" wording matches the caption that the special-message dialog gives
    ''' ButtonDownload.
    ''' </summary>
    Public Shared Function SpecialMessage() As String
        Return "" +
            "A special message is available." + vbCrLf + vbCrLf +
            "Click ""View Web Page""" + vbCrLf +
             " to browse to the message now." + vbCrLf
    End Function


End Class
