' Loads, compares and saves plan data held as XML, and manages the MDI window layout and a browser
' pane. GetFileData reads a chosen or given file into a string, and BuildPlanObjectsFromXml then
' rebuilds the plan objects from it and fixes up the plan's settings. XMLDocSavedVersion is the
' baseline for change checks. It is set when a plain XML file loads and again after every save.
' DataIsChanged compares it with XML freshly built from the objects, and
' DoSaveOfCurrentDataIfChanged and SaveFileData act on that result. The WaitingForBrowser flag is
' set while a page loads, and the window layout handlers do nothing while it is set.
Imports System.IO

Partial Public Class FormMDI
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Any failure is reported in a message box and the method returns without rethrowing, so
    ''' objects built before the failure stay in place. TheFileData is ByRef because GetFileType may
    ''' replace it with decoded text.
    ''' </summary>
    Public Sub BuildPlanObjectsFromXml(ByRef TheFileData As String,
                                       ByRef TheFileName As String,
                                       Optional ByVal RunHeadless As Boolean = False)
        Try
            ' A string starting with "PD94" is decoded in place and treated as XML, a string
            ' starting with "<?xml" is used as is, and anything else, including an empty string,
            ' counts as binary.
            Dim TheForecasterFileType As ForecasterFileType = GetFileType(TheFileData)

            CalculationResultsInvalid = False

            ' Objects from the previous plan must be cleared first or they would mix with the
            ' new ones. So must its conversion flag, or OpenAndReadFile would rewrite this file.
            RemoveAllObjects()
            SourceRankConversionDone = False

            ' Only this path refreshes XMLDocSavedVersion, the baseline DataIsChanged compares
            ' against. ResetGlobalObjectIDs is true only for the duration of the build.
            If TheForecasterFileType = ForecasterFileType.XMLPLAINTEXT Then
                XMLDocSavedVersion = BuildXMLDocFromFileData(TheFileData)
                ResetGlobalObjectIDs = True
                BuildObjectsFromXMLDoc(XMLDocSavedVersion)
                ResetGlobalObjectIDs = False
            ElseIf TheForecasterFileType = ForecasterFileType.BINARYSTREAM Then
                ' The binary path reads the file again by name rather than using TheFileData; if
                ' it fails, none of the parameter setup below runs.
                If Not BuildObjectsFromVB6ArchiveFile(TheFileName) Then Exit Sub
            End If

            Parameters = ParametersCollection.AddNewItem()

            ' The seed is zeroed only once per plan, because the flag is set here and saved with
            ' the plan.
            If Not Parameters.SeedUseIsCorrect Then
                Parameters.Seed = 0
                Parameters.SeedUseIsCorrect = True
            End If

            ' The conversion runs only if the plan has not recorded it, and its result goes both
            ' to the form flag cleared above and into Parameters, so the next save records it.
            If Not Parameters.AssignedSourceRankConversionDone Then
                SourceRankConversionDone = DoAssignedSourceRankConversion(Parameters.PlanCalculationStartYear)
                Parameters.AssignedSourceRankConversionDone = SourceRankConversionDone
            End If

            ' Cleared so that a plan that is not an example leaves it empty; SaveFileData compares
            ' it with the target file's title to detect an attempt to overwrite the example
            ' itself.
            exampleFileName = ""

            If ParametersCollection.Item(1).ExampleFile Then
                exampleFileName = CurrentFileNameSansExtension
                ' A headless run never time-shifts the example. The flag is True while
                ' DoExampleTimeShift runs, and its return value then replaces it.
                If ExampleTimeShiftActivated AndAlso Not RunHeadless Then
                    ExampleTimeShifted = True
                    ExampleTimeShifted = DoExampleTimeShift(CurrentFileName)
                Else
                    ExampleTimeShifted = False
                End If
            End If

            ' Tax defaults, parameter-change dictionaries and the shortfall ranking are built only
            ' after the seed, conversion and time-shift steps above have run.
            SetDefaultTaxLawData(Parameters.PlanCalculationStartYear)

            BuildAllParamChangeDictionaries()

            EstablishShortFallRanking()

            ' The pending payout choice starts equal to the current one for the newly loaded plan.
            ParametersCollection.Item(1).PendingSpecifiedPayoutSequence = ParametersCollection.Item(1).IsSpecifiedPayoutSequence

            ' Default decision-rule parameters are applied only when the plan has not been
            ' initialized, so rules stored in the file are kept.
            If Not Parameters.DecisionRulesInitialized Then
                DecisionRules.InitializeDecisionRulesParameters(Parameters)
            End If

        Catch ex As ForecasterException
            ' Under the development environment, Stop breaks into the debugger before the message
            ' is shown.
            If InDevEnv() Then
                Stop
            End If
            Dim ExceptionMessage = ex.Message
            If ex.InnerException IsNot Nothing Then
                ' The inner exception's message goes first, so the user sees the underlying cause
                ' above the wrapper text.
                ExceptionMessage = ex.InnerException.Message + vbCrLf + ExceptionMessage
            End If

            MyMsgBox(ExceptionMessage,
                    MsgBoxStyle.Exclamation,
                    "Forecaster",
                    MessageBoxButtons.OK)
            Exit Sub

        Catch ex As ApplicationException
            If InDevEnv() Then
                Stop
            End If
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf _
                     + "...MenuItem_Click",
                    MsgBoxStyle.Critical,
                    "Forecaster",
                    MessageBoxButtons.OK)
            Exit Sub

        Catch ex As Exception
            If InDevEnv() Then
                Stop
            End If
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf _
                     + "...MenuItem_Click",
                    MsgBoxStyle.Critical,
                    "Forecaster",
                    MessageBoxButtons.OK)
            Exit Sub
        End Try

    End Sub

    ''' <summary>
    ''' Builds XML from the current objects, keeps it in XMLDocCurrentVersion, and returns True when
    ''' its text differs from the saved baseline. The XML declaration and the root start tag are
    ''' ignored in the comparison.
    ''' </summary>
    Public Function DataIsChanged() As Boolean
        XMLDocCurrentVersion = BuildXMLDocFromForecasterObjects()

        Dim CurrentData As String = XMLDocCurrentVersion.OuterXml

        If InDevEnv() Then
            ' In the development environment every check also dumps the current XML to a temporary
            ' file.
            Dim FileName = "c:\temp\ForecasterFileXML.xml"
            PutFileData(FileName, CurrentData)
        End If

        Dim SavedData As String = XMLDocSavedVersion.OuterXml
        ' InStr is 1-based and Substring is 0-based, so Substring at the position of the first ">"
        ' after "?>" starts just past the root start tag. For "<?xml v?><f x='1'><a/></f>", "?>"
        ' is at 8, the next ">" from 10 is at 18, and Substring(18) gives "<a/></f>", which
        ' becomes "<forecaster><a/></f>". Attributes on the root tag therefore never count as a
        ' change.
        Dim searchStartPosition = InStr(SavedData, "?>", CompareMethod.Text)
        searchStartPosition = InStr(searchStartPosition + 2, SavedData, ">", CompareMethod.Text)
        SavedData = "<forecaster>" + SavedData.Substring(searchStartPosition)

        ' The same trimming is applied to the current text, so both strings start with an
        ' identical "<forecaster>". Without a declaration InStr returns 0, the search starts at 2,
        ' and the root start tag is still skipped.
        searchStartPosition = InStr(CurrentData, "?>", CompareMethod.Text)
        searchStartPosition = InStr(searchStartPosition + 2, CurrentData, ">", CompareMethod.Text)
        CurrentData = "<forecaster>" + CurrentData.Substring(searchStartPosition)
        'The parameter IgnoreCase must be false, otherwise it tests CurrentData.ToUpper = SavedData.ToUpper
        If SavedData <> CurrentData Then
            ' When a change is found in the development environment, or when Control or Shift was
            ' held at load, both versions are written pretty-printed to temporary files so they
            ' can be compared.
            If (InDevEnv() Or KeyboardControlOrShiftDownOnFileLoad) Then
                Dim OriginalData As String = PrettyXML(SavedData)
                Dim LatestData As String = PrettyXML(CurrentData)

                Dim FileName = "c:\temp\ForecasterFileOriginalData.xml"
                PutFileData(FileName, OriginalData)

                FileName = "c:\temp\ForecasterFileCurrentData.xml"
                PutFileData(FileName, LatestData)
            End If

            Return True
        Else
            Return False
        End If
    End Function

    ''' <summary>
    ''' Returns Ok without asking when nothing needs saving. Cancel or No is passed straight back to
    ''' the caller, and any other answer leads to a save whose result is returned.
    ''' </summary>
    Public Function DoSaveOfCurrentDataIfChanged(Optional ByVal theButton As MessageBoxButtons = MessageBoxButtons.YesNoCancel) As MsgBoxResult
        Dim msg As String = ""

        ' Each call to DataIsChanged rebuilds the XML from the objects. A format change with
        ' modified data gets the first message, and a format change alone gets the third.
        If FileFormatChange AndAlso DataIsChanged() Then
            msg = """" + CurrentFileName + """" + vbCrLf + "is a new version 4 format file and has been modified." + vbCrLf + vbCrLf +
                  "Do you want to save the changes?"

        ElseIf DataIsChanged() Then
            msg = """" + CurrentFileName + """" + vbCrLf + "has been modified." + vbCrLf + vbCrLf +
                  "Do you want to save the changes?"

        ElseIf FileFormatChange Then
            msg = """" + CurrentFileName + """" + vbCrLf + "is a new version 3 format file." + vbCrLf + vbCrLf +
                  "Do you want to save the new file?"
        Else
            Return MsgBoxResult.Ok
        End If

        Dim aMsgBoxResult As MsgBoxResult = MyMsgBox(msg,
                                                     MsgBoxStyle.Question,
                                                     "Forecaster - Save Changes?",
                                                     theButton)
        ' Lets the form process pending messages after the question box closes, before any save
        ' dialog opens.
        Application.DoEvents()

        If aMsgBoxResult = MsgBoxResult.Cancel Or
           aMsgBoxResult = MsgBoxResult.No Then
            Return aMsgBoxResult
        Else
            ' The save targets the current folder and name, but SaveFileData may still show its
            ' Save As dialog.
            Return SaveFileData(DataFilePath + CurrentFileName)
        End If
    End Function

    ''' <summary>
    ''' Writes the plan as encoded XML and returns Ok, or returns Cancel if the Save As dialog is
    ''' dismissed or PlanList rejects the name. An empty or "Untitled" name, a pending format
    ''' change, or an example file force that dialog. A successful save resets the change baseline,
    ''' the recent lists, the Save controls, the path fields and the caption.
    ''' </summary>
    Public Function SaveFileData(Optional ByVal theFileName As String = "") As MsgBoxResult
        Dim exampleFileSaved As Boolean = False
        Dim userChangedPhrase As String = ""

        Dim UserDocumentsDirectory = GetSpecialFolder("MyDocuments")

        ' In the development environment every save marks the plan as an example file and stamps a
        ' date only if none is set.
        If InDevEnv() Then
            If ParametersCollection.Item(1).SavedDate Is Nothing Then
                ParametersCollection.Item(1).SavedDate = Now.ToString
            End If
            ParametersCollection.Item(1).ExampleFile = True
        Else
            ' Elsewhere, saving an example over its own name is caught by comparing titles without
            ' extensions. For example, loading "Sample.frc" sets exampleFileName to "Sample", so a
            ' save to "...\Sample.frc" matches and forces a new name.
            If ParametersCollection.Item(1).ExampleFile AndAlso
            exampleFileName = FileStuff.FileTitle(theFileName, True) Then
                userChangedPhrase = "USER-CHANGED "
                exampleFileSaved = True
                Dim Msg = "To save the file " + """" + exampleFileName + """" + " with your changes, you must save the file with a new name. The example file will remain unchanged" + vbCrLf + vbCrLf +
                          "You'll have the opportunity to change the name now."
                MyMsgBox(Msg,
                         MsgBoxStyle.Exclamation,
                         "Forecaster",
                         MessageBoxButtons.OK)
            End If
        End If

        ' Or evaluates every operand, so each condition is checked even when an earlier one is
        ' already true.
        If theFileName.Length = 0 Or
           FileStuff.FileTitle(theFileName) = "Untitled" Or
           FileFormatChange Or
           exampleFileSaved Then

            ' With a known file, the dialog opens in its folder and suggests the current name with
            ' "USER-CHANGED " in front for an example; otherwise it opens in My Documents.
            If DataFilePath.Length > 0 And CurrentFileName.Length > 0 Then
                SaveFileDialog1.InitialDirectory = DataFilePath
                SaveFileDialog1.FileName = userChangedPhrase + CurrentFileName
            Else
                SaveFileDialog1.InitialDirectory = UserDocumentsDirectory
            End If

            SaveFileDialog1.Title = "Forecaster - Save As..."
            SaveFileDialog1.Filter = "Forecaster files (*.frc)|*.frc"
            SaveFileDialog1.FilterIndex = 1
            SaveFileDialog1.RestoreDirectory = True

            If SaveFileDialog1.ShowDialog() <> DialogResult.OK Then
                Return MsgBoxResult.Cancel
            Else
                ' PlanList can veto the chosen name, which counts as a cancel and writes nothing.
                If Not PlanList.OkayToSave(SaveFileDialog1.FileName, Me) Then
                    Return MsgBoxResult.Cancel
                Else
                    theFileName = SaveFileDialog1.FileName
                End If
            End If
        End If

        ' Makes sure item 1 exists, because every step below writes to it.
        If ParametersCollection.Count = 0 Then
            ParametersCollection.AddNewItem()
        End If

        If ParametersCollection.Item(1).ExampleFile Then
            ' Once an example has been saved under a new name, the new file is no longer flagged
            ' as an example and gets its own saved date.
            If exampleFileSaved Then
                ParametersCollection.Item(1).ExampleFile = False
                ParametersCollection.Item(1).SavedDate = Now.ToString
            End If
        End If
        ' The program version and registration details are stamped into the plan on every save.
        ParametersCollection.Item(1).FileSavedWithThisForecasterVersion = FullVersionCaption
        ParametersCollection.Item(1).UserRegistrationDate = PlanList.UserRegistrationDate
        ParametersCollection.Item(1).UserRegistrationCode = PlanList.UserRegistrationCode
        ParametersCollection.Item(1).UserID = PlanList.SerialId

        XMLDocCurrentVersion = BuildXMLDocFromForecasterObjects()

        Dim XMLText As String = XMLDocCurrentVersion.OuterXml
        ' The file holds the EncodeString form of the XML, not raw XML text.
        XMLText = EncodeString(XMLText)

        PutFileData(theFileName, XMLText)

        ' Cleared after the write so later save prompts stop treating the file as a format change.
        FileFormatChange = False

        ' The baseline is rebuilt from the same objects just written, so DataIsChanged returns
        ' False until the next edit.
        XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()

        PlanList.AddFileToPlanList(theFileName)

        myMruList.TestForDeletionsThenAdd(theFileName)

        SaveToolStripMenuItem.Enabled = False
        SaveForecastToolStripButton.Enabled = False

        ' These fields drive the next save's default target and the caption below.
        DataFilePath = FileStuff.FilePath(theFileName)
        CurrentFileName = FileStuff.FileTitle(theFileName)
        CurrentFileNameSansExtension = FileStuff.FileTitle(theFileName, True)

        Text = "Forecaster " + VersionCaption + " - [" + CurrentFileNameSansExtension + "]"

        Return MsgBoxResult.Ok
    End Function

    ''' <summary>
    ''' With an empty name, shows the open dialog and returns its result, returning at once on
    ''' Cancel. With a given name, the quotes are removed, no dialog is shown, and the function
    ''' returns DialogResult.None, the default value of an unset return. The whole file text is
    ''' returned through theFileData.
    ''' </summary>
    Public Function GetFileData(ByRef theFileName As String, ByRef theFileData As String) As System.Windows.Forms.DialogResult
        Try
            If OpenFileDialogInitialDirectory.Length = 0 Then
                ' The first time, the dialog starts in the Forecaster Samples folder under local
                ' application data; after each successful check it starts in the folder of the
                ' last file opened.
                OpenFileDialogInitialDirectory = Environment.GetFolderPath(Environment.SpecialFolder.LocalApplicationData) _
                                                 & "\Forecaster\Samples"
            End If

            If theFileName.Length = 0 Then
                OpenFileDialog1.InitialDirectory = OpenFileDialogInitialDirectory
                OpenFileDialog1.Title = "Forecaster - Open..."
                If Version2ProgramExists Then
                    OpenFileDialog1.Filter = "Old version Forecaster files (*.frc)|*.frc|" & _
                                             "Version 2 format Forecaster files (*.For)|*.For"
                Else
                    OpenFileDialog1.Filter = "forecaster files (*.frc)|*.frc|txt format moneyplan files (*.txt)|*.txt"
                End If
                OpenFileDialog1.FilterIndex = 1
                OpenFileDialog1.RestoreDirectory = True

                Dim theDialogResult As System.Windows.Forms.DialogResult
                theDialogResult = OpenFileDialog1.ShowDialog()
                Application.DoEvents()
                GetFileData = theDialogResult

                Select Case theDialogResult
                    Case DialogResult.Cancel
                        Return theDialogResult
                    Case Else
                        theFileName = OpenFileDialog1.FileName
                End Select
            Else
                theFileName = FileStuff.FileNameUnquoted(theFileName)
            End If

            ' The check only looks for the extension text anywhere in the lowercased name, so a
            ' name such as "plan.frc.bak" passes.
            If InStr(theFileName.ToLower, ".frc", CompareMethod.Text) = 0 _
                AndAlso InStr(theFileName.ToLower, ".For", CompareMethod.Text) = 0 _
                AndAlso InStr(theFileName.ToLower, ".xml", CompareMethod.Text) = 0 _
                AndAlso InStr(theFileName.ToLower, ".txt", CompareMethod.Text) = 0 Then
                Throw New ForecasterException("The file: " + theFileName + " is not an allowed file type.")
            End If

            OpenFileDialogInitialDirectory = FileStuff.FilePath(theFileName)
            ' The folder is also saved to user settings so later sessions can use it.
            SaveSetting("forecaster", "OpenFile", "InitialDirectory", OpenFileDialogInitialDirectory)

            ' The outline display is cleared before the read starts.
            If MDIChildOutline IsNot Nothing Then
                MDIChildOutline.ClearDisplay()
            End If

            'using block puts everything in correct dispose order and releases resources after read.
            Using theFileStream As FileStream = New FileStream(theFileName, FileMode.Open, FileAccess.Read, FileShare.None)
                If theFileStream IsNot Nothing AndAlso theFileStream.CanRead Then
                    Using reader As StreamReader = New StreamReader(theFileStream)
                        theFileData = reader.ReadToEnd()
                        If reader IsNot Nothing Then
                            reader.Close()
                        End If
                    End Using
                End If
                If theFileStream IsNot Nothing Then
                    theFileStream.Close()
                End If
            End Using

        Catch ex As Exception
            ' A failure is rethrown as a ForecasterException carrying the original error only when
            ' a name is known; the cursor is reset first.
            If theFileName.Length > 0 Then
                Me.Cursor = Cursors.Default
                'VB Help says To simplify debugging, use the property setting Just My Code.
                'With Just My Code on, the Err object will remain in the scope of the Try block and will not be passed to the Catch block.
                'As a result, you can use this Catch block to catch exceptions that you were not expecting, that are not related to particular lines of code in the Try block, or
                'that are better handled by outer Catch blocks higher in the calling stack
                'https://support.microsoft.com/en-us/kb/816789
                Throw New ForecasterException("Could not read file: " + theFileName, ex)
            End If
        End Try
    End Function

    ''' <summary>
    ''' Writes the text to the file, replacing what it held. A write error is rethrown as a
    ''' ForecasterException, as GetFileData does for a read error.
    ''' </summary>
    Public Sub PutFileData(ByVal theFileName As String, ByVal theFileData As String)
        Try
            File.WriteAllText(theFileName, theFileData)
        Catch ex As Exception
            Throw New ForecasterException("Could not write file: " + theFileName, ex)
        End Try
    End Sub

    ''' <summary>
    ''' theFileData is ByRef so decoding replaces the caller's text, which BuildPlanObjectsFromXml
    ''' then parses.
    ''' </summary>
    Friend Function GetFileType(ByRef theFileData As String) As ForecasterFileType
        Try
            If Strings.Left(theFileData, 4) = "PD94" Then
                theFileData = DecodeString(theFileData)
                Return ForecasterFileType.XMLPLAINTEXT
            ElseIf Strings.Left(theFileData, 5) = "<?xml" Then
                Return ForecasterFileType.XMLPLAINTEXT
            Else
                Return ForecasterFileType.BINARYSTREAM
            End If
        Catch ex As Exception
            If InDevEnv() Then
                Stop
            End If
        End Try
    End Function

    ''' <summary>
    ''' The flag is set before navigating, so layout menu actions are ignored until ShowWebBrowser
    ''' clears it; it is cleared at once if navigation throws.
    ''' </summary>
    Public Sub LoadWebBrowser(ByVal InitialURL As String)
        Try
            WaitingForBrowser = True
            WebBrowser1.Navigate(InitialURL)
        Catch ex As Exception
            WaitingForBrowser = False
        End Try
    End Sub

    ''' <summary>
    ''' Pumps messages until the page reports Complete but leaves the flag set; ShowWebBrowser is
    ''' the step that clears it.
    ''' </summary>
    Private Sub CompleteWebBrowserLoad()
        Try
            If Not WaitingForBrowser Then Return
            ' Wait while page loads.
            Do While WebBrowser1.ReadyState <> WebBrowserReadyState.Complete
                ' Other UI events, including menu clicks, can run during this wait.
                Application.DoEvents()
            Loop
        Catch ex As Exception
            WaitingForBrowser = False
        End Try
    End Sub

    ''' <summary>
    ''' Waits for the page like CompleteWebBrowserLoad, then clears the flag and shows the browser;
    ''' on an error the browser is hidden and the flag cleared.
    ''' </summary>
    Private Sub ShowWebBrowser()
        Try
            If Not WaitingForBrowser Then Return
            ' Wait while page loads.
            Do While WebBrowser1.ReadyState <> WebBrowserReadyState.Complete
                Application.DoEvents()
            Loop

            WaitingForBrowser = False
            WebBrowser1.Show()
        Catch ex As Exception
            WebBrowser1.Hide()
            WaitingForBrowser = False
        End Try
    End Sub


    ''' <summary>
    ''' Hides the browser, closes calculation displays, then creates the single outline child on
    ''' first use or restores the existing one. It then rebuilds, initializes and shows the child.
    ''' The Save controls are enabled only when SaveEnabled is True and otherwise keep their current
    ''' state.
    ''' </summary>
    Private Function NewOutline(Optional ByVal InitialWindowState As FormWindowState = FormWindowState.Normal,
                                Optional ByVal SaveEnabled As Boolean = False) As FormOutline
        WebBrowser1.Hide()
        DisplayManager.CloseAllCalculationDisplays(False)

        If MDIChildOutline Is Nothing Then
            ' Only a newly created child gets the form's shared menu and toolbar items and a
            ' reference back to this form, so it can enable or disable them itself.
            WindowRestoreComplete = False
            MDIChildOutline = New FormOutline
            MDIChildOutline.AddWindowsMenu(WindowToolStripMenuItem)
            MDIChildOutline.MdiParent = Me
            MDIChildOutline.CloseToolStripMenuItem = CloseToolStripMenuItem
            MDIChildOutline.SaveForecastToolStripButton = SaveForecastToolStripButton
            MDIChildOutline.CalculateForecastToolStripButton = CalculateForecastToolStripButton
            MDIChildOutline.RunMonteCarloToolStripButton = RunMonteCarloToolStripButton
            MDIChildOutline.DecisionRulesToolStripButton = DecisionRulesToolStripButton
            MDIChildOutline.SaveToolStripMenuItem = SaveToolStripMenuItem
            MDIChildOutline.SaveAsToolStripMenuItem = SaveAsToolStripMenuItem
            MDIChildOutline.PrintToolStripMenuItem = PrintToolStripMenuItem
            MDIChildOutline.ExportToolStripMenuItem = ExportToolStripMenuItem
            MDIChildOutline.CalculateForecastToolStripMenuItem = CalculateForecastToolStripMenuItem
            MDIChildOutline.RunMonteCarloToolStripMenuItem = RunMonteCarloToolStripMenuItem
            MDIChildOutline.CascadeToolStripMenuItem = CascadeToolStripMenuItem
            MDIChildOutline.TileHorizontalToolStripMenuItem = TileHorizontalToolStripMenuItem
            MDIChildOutline.TileVerticalToolStripMenuItem = TileVerticalToolStripMenuItem
            MDIChildOutline.ArrangeIconsToolStripMenuItem = ArrangeIconsToolStripMenuItem

            MDIChildOutline.TheFormMDI = Me
        Else
            ' The existing child is reused and its stored working area restored, instead of
            ' creating a second outline.
            RestoreWindow(MDIChildOutline, MDIChildOutline.WorkingAreaValue)
        End If

        MDIChildOutline.BuildNewTreeView()
        MDIChildOutline.Initialize()
        MDIChildOutline.Show()
        CloseToolStripMenuItem.Enabled = True
        NewOutline = MDIChildOutline
        If SaveEnabled Then
            SaveToolStripMenuItem.Enabled = True
            SaveForecastToolStripButton.Enabled = True
        End If
    End Function

    ''' <summary>
    ''' DoEvents runs pending messages before the flag is checked, and the layout is skipped while a
    ''' browser page load is pending. ForecasterException is shown as a warning with the inner
    ''' message first, while other errors are published and shown as critical.
    ''' </summary>
    Private Sub CascadeToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CascadeToolStripMenuItem.Click
        Try
            Application.DoEvents()
            If WaitingForBrowser Then Exit Sub
            Me.LayoutMdi(MdiLayout.Cascade)
        Catch ex As ForecasterException
            '' just put a message for the user indicating why the action could not take place.
            Dim ExceptionMessage = ex.Message
            If ex.InnerException IsNot Nothing Then
                ExceptionMessage = ex.InnerException.Message + vbCrLf + ExceptionMessage
            End If

            MyMsgBox(ExceptionMessage,
                    MsgBoxStyle.Exclamation,
                    "Forecaster",
                    MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf _
                     + "...MenuItem_Click",
                    MsgBoxStyle.Critical,
                    "Forecaster",
                    MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf _
                     + "...MenuItem_Click",
                    MsgBoxStyle.Critical,
                    "Forecaster",
                    MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Tiles the windows horizontally unless a browser load is pending, and handles errors the same
    ''' way as the cascade handler.
    ''' </summary>
    Private Sub TileHorizontalToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TileHorizontalToolStripMenuItem.Click
        Try
            Application.DoEvents()
            If WaitingForBrowser Then Exit Sub

            Me.LayoutMdi(MdiLayout.TileHorizontal)
            ' Set after tiling, so the outline's own size handling is switched off once it has
            ' been tiled; cascade and arrange icons leave the flag unchanged.
            MDIChildOutline.IgnoreDimensions = True
        Catch ex As ForecasterException
            '' just put a message for the user indicating why the action could not take place.
            Dim ExceptionMessage = ex.Message
            If ex.InnerException IsNot Nothing Then
                ExceptionMessage = ex.InnerException.Message + vbCrLf + ExceptionMessage
            End If

            MyMsgBox(ExceptionMessage,
                    MsgBoxStyle.Exclamation,
                    "Forecaster",
                    MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf _
                     + "...MenuItem_Click",
                    MsgBoxStyle.Critical,
                    "Forecaster",
                    MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf _
                     + "...MenuItem_Click",
                    MsgBoxStyle.Critical,
                    "Forecaster",
                    MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Tiles the windows vertically unless a browser load is pending, then sets the outline's
    ''' IgnoreDimensions flag as the horizontal tile does.
    ''' </summary>
    Private Sub TileVerticalToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles TileVerticalToolStripMenuItem.Click
        Try
            Application.DoEvents()
            If WaitingForBrowser Then Exit Sub

            Me.LayoutMdi(MdiLayout.TileVertical)
            MDIChildOutline.IgnoreDimensions = True

        Catch ex As ForecasterException
            '' just put a message for the user indicating why the action could not take place.
            Dim ExceptionMessage = ex.Message
            If ex.InnerException IsNot Nothing Then
                ExceptionMessage = ex.InnerException.Message + vbCrLf + ExceptionMessage
            End If

            MyMsgBox(ExceptionMessage,
                    MsgBoxStyle.Exclamation,
                    "Forecaster",
                    MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf _
                     + "...MenuItem_Click",
                    MsgBoxStyle.Critical,
                    "Forecaster",
                    MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf _
                     + "...MenuItem_Click",
                    MsgBoxStyle.Critical,
                    "Forecaster",
                    MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Arranges minimized child icons unless a browser load is pending, using the same error
    ''' handling as the other layout handlers.
    ''' </summary>
    Private Sub ArrangeIconsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles ArrangeIconsToolStripMenuItem.Click
        Try
            Application.DoEvents()
            If WaitingForBrowser Then Exit Sub

            Me.LayoutMdi(MdiLayout.ArrangeIcons)
        Catch ex As ForecasterException
            '' just put a message for the user indicating why the action could not take place.
            Dim ExceptionMessage = ex.Message
            If ex.InnerException IsNot Nothing Then
                ExceptionMessage = ex.InnerException.Message + vbCrLf + ExceptionMessage
            End If

            MyMsgBox(ExceptionMessage,
                    MsgBoxStyle.Exclamation,
                    "Forecaster",
                    MessageBoxButtons.OK)
        Catch ex As ApplicationException
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf _
                     + "...MenuItem_Click",
                    MsgBoxStyle.Critical,
                    "Forecaster",
                    MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message + vbCrLf + vbCrLf _
                     + "...MenuItem_Click",
                    MsgBoxStyle.Critical,
                    "Forecaster",
                    MessageBoxButtons.OK)
        End Try
    End Sub


End Class
