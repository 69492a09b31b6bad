Option Strict Off
Option Explicit On

Imports System.Math
Imports ChartFX.WinForms
Imports System.IO
Imports System.ComponentModel
Imports System.Environment
Imports System.Xml


Partial Public Class FormMDI
    Inherits System.Windows.Forms.Form


    ''' <summary>
    ''' WM_ENDSESSION arrives when Windows is logging off or shutting down. CalculationCancelled
    ''' stops any running calculation, and OSexit records that the exit came from the system. The
    ''' message is still passed to the base WndProc afterwards.
    ''' </summary>
    Protected Overrides Sub WndProc(ByRef e As System.Windows.Forms.Message)

        If e.Msg = WM_ENDSESSION AndAlso e.WParam <> IntPtr.Zero Then
            OSexit = True
            CalculationCancelled = True
            Application.Exit()
        End If

        MyBase.WndProc(e)

    End Sub

    ''' <summary>
    ''' Opens a file chosen from the recent-files list. If the file can no longer be found, its
    ''' entry is removed so the list does not keep offering it.
    ''' </summary>
    Private Sub myMruList_OpenFile(ByVal TheFileName As String) Handles myMruList.OpenFile
        'MyMruList.OpenFile(TheFileName as string) handler
        Try

            ' Processes pending window messages before the load starts.
            Call Application.DoEvents()

            If WaitingForBrowser = True Then Exit Sub

            Call OpenAndReadFile(TheFileName)

        Catch ex As ForecasterException
            Dim s As String = ex.Message
            If Not ex.InnerException Is Nothing Then
                ' The inner message comes first because it holds the underlying cause.
                s = ex.InnerException.Message & vbCrLf & s
            End If
            MyMsgBox(s, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            If Not ex.InnerException Is Nothing Then
                'handle the common error caused by a missing file after a previous move or delete of the file
                If InStr(ex.InnerException.Message, "Could not find") > 0 Then
                    myMruList.Remove(TheFileName)
                End If
            End If
            ' Resets the wait cursor that OpenAndReadFile set before the exception bypassed its
            ' own reset.
            Me.Cursor = Cursors.Default
        Catch ex2 As ApplicationException
            'not expected to happen
            Me.Cursor = Cursors.Default
            Call ExceptionManager.Publish(ex2)
            Call MyMsgBox(ex2.Message & vbCrLf & vbCrLf & "1. myMruList_OpenFile." _
                , MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            'not expected to happen
            Me.Cursor = Cursors.Default
            Call ExceptionManager.Publish(ex)
            Call MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. myMruList_OpenFile." _
                , MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Uses the folder of the first recent-list entry, or My Documents when the list is empty.
    ''' GetMruFileName must return an empty string rather than Nothing, because its Length is read.
    ''' </summary>
    Private Sub InitializeDataFilePath()
        'initializes the Data File Path to the folder of the most recently used filename
        '  or if none, use the default path


        Dim DefaultPath As String = GetSpecialFolder("MyDocuments")
        Dim MruDocPath As String = myMruList.GetMruFileName(1)
        If MruDocPath.Length > 0 Then
            DataFilePath = FilePath(MruDocPath)
        Else
            DataFilePath = DefaultPath & Path.DirectorySeparatorChar
        End If

    End Sub

    Private Sub PasswordsToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles PasswordsToolStripMenuItem.Click
        'PasswordsToolStripMenuItem_Click menu item handler
        Try

            If WaitingForBrowser = True Then Exit Sub

            Dim frm As New FormUserIDs
            frm.Owner = Me
            frm.ShowDialog()

        Catch ex As ForecasterException
            Dim s As String = ex.Message
            If Not ex.InnerException Is Nothing Then
                s = ex.InnerException.Message & vbCrLf & s
            End If
            MyMsgBox(s, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex2 As ApplicationException
            'not expected to happen
            Call ExceptionManager.Publish(ex2)
            Call MyMsgBox(ex2.Message & vbCrLf & vbCrLf & "1. PasswordsToolStripMenuItem_Click." _
                , MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            'not expected to happen
            Call ExceptionManager.Publish(ex)
            Call MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. PasswordsToolStripMenuItem_Click." _
                , MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub


    Private Sub NewToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewToolStripButton.Click
        Call NewToolStripMenuItem_Click(sender, e)
    End Sub
    ''' <summary>
    ''' The order matters. Nothing is cleared until the save prompt passes, and the saved baseline
    ''' is built only after all defaults are in place, so an untouched new plan counts as unchanged.
    ''' </summary>
    Private Sub NewToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles NewToolStripMenuItem.Click
        'NewToolStripMenuItem_Click menu item handler
        Try

            CalculationResultsInvalid = False

            Call Application.DoEvents()

            If WaitingForBrowser = True Then Exit Sub ' a browser is being displayed to view the plan graphs

            ' Cancel leaves the current plan and its objects untouched.
            If (MsgBoxResult.Cancel = DoSaveOfCurrentDataIfChanged(MessageBoxButtons.YesNoCancel)) Then Exit Sub

            'now, remove all objects from the collection
            Call RemoveAllObjects()

            'define and add a Parameters object to the collection
            Dim objPlanItem As PlanItem = ParametersCollection
            Dim objPlanitemBlank As PlanItem = Nothing
            Parameters = objPlanItem.AddNewItem(objPlanitemBlank)
            ' A new plan starts with current formats, so these flags stop the older-file
            ' migrations from ever running on it.
            Parameters.SeedUseIsCorrect = True 'this seed use value is already in use in the new application
            Parameters.FileMadeWithThisForecasterVersion = FullVersionCaption
            Parameters.AssignedSourceRankConversionDone = True 'born with the 3.0.146 new source ranks; never convert

            ' This needs the recent-files list, so the list must exist before New is used.
            Call InitializeDataFilePath()

            CurrentFileName = "Untitled"
            CurrentFileNameSansExtension = "Untitled"
            Me.Text = "Forecaster " & VersionCaption & " - [" & CurrentFileNameSansExtension & "]"

            'one or more tax law data arrays may not exist based on client PC to define 
            'default values for the starting year in the new Parameters object
            Call SetDefaultTaxLawData(Parameters.PlanCalculationStartYear)

            Call BuildAllParamChangeDictionaries()
            Call EstablishShortFallRanking()

            ' The pending payout sequence starts equal to the stored value, so nothing reads as a
            ' pending change.
            ParametersCollection.Item(1).PendingSpecifiedPayoutSequence = ParametersCollection.Item(1).IsSpecifiedPayoutSequence

            'make savedversion the same as the to-be-viewed version
            XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()

            'now, open the new plan's objects
            Call NewOutline(FormWindowState.Normal, False)

            'the file will be considered unchanged when save and new are done without changing plan data
        Catch ex As ForecasterException
            Dim s As String = ex.Message
            If Not ex.InnerException Is Nothing Then
                s = ex.InnerException.Message & vbCrLf & s
            End If
            MyMsgBox(s, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ex2 As ApplicationException
            'not expected to happen
            Call ExceptionManager.Publish(ex2)
            Call MyMsgBox(ex2.Message & vbCrLf & vbCrLf & "...MenuItem_Click" _
                , MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            'not expected to happen
            Call ExceptionManager.Publish(ex)
            Call MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click" _
                , MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub OpenForecastToolStripButton_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenForecastToolStripButton.Click
        Call OpenToolStripMenuItem_Click(sender, e)
    End Sub
    Private Sub OpenToolStripMenuItem_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles OpenToolStripMenuItem.Click
        'OpenToolStripMenuItem_Click menu item handler
        Dim TheFileName As String = ""
        Try

            Call Application.DoEvents()

            If WaitingForBrowser = True Then Exit Sub ' a browser is being displayed to view the plan graphs

            Call OpenAndReadFile(TheFileName)

        Catch ex As ForecasterException
            Dim s As String = ex.Message
            If Not ex.InnerException Is Nothing Then
                s = ex.InnerException.Message & vbCrLf & s
            End If
            MyMsgBox(s, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Me.Cursor = Cursors.Default
        Catch ex2 As ApplicationException
            'not expected to happen
            Me.Cursor = Cursors.Default
            Call ExceptionManager.Publish(ex2)
            Call MyMsgBox(ex2.Message & vbCrLf & vbCrLf & "...MenuItem_Click" _
                , MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            'not expected to happen
            Me.Cursor = Cursors.Default
            Call ExceptionManager.Publish(ex)
            Call MyMsgBox(ex.Message & vbCrLf & vbCrLf & "...MenuItem_Click" _
                , MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    ''' <summary>
    ''' Steps run in a fixed order. First the current plan is offered for saving, then the file is
    ''' read, names are set, a version 2 file is confirmed, plan objects are built, migrations run,
    ''' and finally the outline opens. Either Cancel exits before the current plan is replaced.
    ''' </summary>
    Public Sub OpenAndReadFile(ByRef TheFileName As String)
        Dim SourceRankConversionDoneTemp As Boolean = False
        Dim message As String = ""
        Dim FileText As String = ""

        If MsgBoxResult.Cancel = DoSaveOfCurrentDataIfChanged(MessageBoxButtons.YesNoCancel) Then Exit Sub

        FileFormatChange = False

        Me.Cursor = Cursors.WaitCursor

        'Get the data for the selected file
        If GetFileData(TheFileName, FileText) = DialogResult.Cancel Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If

        ' Holding Ctrl or Shift while the file loads turns on the debug dump of the input XML
        ' below.
        If My.Computer.Keyboard.CtrlKeyDown Or My.Computer.Keyboard.ShiftKeyDown Then
            KeyboardControlOrShiftDownOnFileLoad = True
        Else
            KeyboardControlOrShiftDownOnFileLoad = False
        End If

        'disable menu items now enabled only for the last PIA Recommendation scenario
        ToolsToolStripMenuItem.DropDownItems("ViewTraceToolStripMenuItem").Enabled = False
        ToolsToolStripMenuItem.DropDownItems("ViewErrorLogToolStripMenuItem").Enabled = False

        CalculationResultsInvalid = False

        'initialize these module level variables to "empty" strings until the data file path is known
        Dim PriorDataFilePath As String = DataFilePath
        Dim PriorFileName As String = CurrentFileName
        Dim PriorFileNameSansExtension As String = CurrentFileNameSansExtension
        DataFilePath = ""
        ' The names are set before the version 2 prompt because the message text uses them.
        CurrentFileName = FileTitle(TheFileName, False)
        CurrentFileNameSansExtension = FileTitle(TheFileName, True)

        If GetFileType(FileText) = ForecasterFileType.binaryStream Then

            Me.Cursor = Cursors.Default

            message = "Opening:  """ & CurrentFileName & """"
            message = message & vbCrLf & vbCrLf & "The file you are opening was created in the previous version 2 of Forecaster."
            message = message & vbCrLf & vbCrLf & "It must be converted to the format used by this new version 3."
            message = message & vbCrLf & "After a Forecaster plan file has been converted, "
            message = message & vbCrLf & "it can no longer be opened in the previous version."
            message = message & vbCrLf & "The newly converted file will be named """ & CurrentFileNameSansExtension & ".frc"","
            message = message & vbCrLf & "with a new file extension of "".frc"","
            message = message & vbCrLf & vbCrLf & "The version 2 format file will remain unchanged when"
            message = message & vbCrLf & "the new file is saved using the new file name extension."
            message = message & vbCrLf & vbCrLf & "Continue to make a new file" & vbCrLf & "for use with Forecaster version 3?"
            Select Case MyMsgBox(message, MsgBoxStyle.Question, "Forecaster - Open Version 2 File Format?", MessageBoxButtons.OKCancel)
                Case MsgBoxResult.Cancel
                    ' The cursor was already reset above; the prior names and data path are
                    ' put back.
                    DataFilePath = PriorDataFilePath
                    CurrentFileName = PriorFileName
                    CurrentFileNameSansExtension = PriorFileNameSansExtension
                    Exit Sub
                Case Else
                    FileFormatChange = True
                    Me.Cursor = Cursors.WaitCursor
            End Select

        End If

        ' A version 2 file is read by its own name, before it is renamed below.
        Call BuildPlanObjectsFromXml(FileText, TheFileName, False)

        ' A converted version 2 file gets a new name in the dialog's initial folder. For example,
        ' "Retire" becomes that folder plus "Retire.frc", and the old file is left untouched.
        If FileFormatChange Then TheFileName = OpenFileDialogInitialDirectory & CurrentFileNameSansExtension & ".frc"

        'set the location from which the file will be exported when an export is requested
        CurrentFileName = FileTitle(TheFileName, False)
        DataFilePath = FilePath(TheFileName)

        'this optional code line prints the input xml contents to a file for debugging
        If InDevEnv() Or KeyboardControlOrShiftDownOnFileLoad Then PutFileData("c:\temp\ForecasterFileInputData.xml", PrettyXML(FileText))

        'set the base from the file for future comparisons of unchanged data
        XMLDocSavedVersion = BuildXMLDocFromForecasterObjects()

        'block in to make current plan version 3.0.063 compatible
        'copy the source data from ParameterChange to AssetParameterChange
        Dim PCAlist As ArrayList
        ' Returns the names of assets whose ROI and tax data were moved into a new first-year
        ' Parameter Change. An empty list means nothing was migrated and no message is shown.
        PCAlist = ConvertAssetTaxParametersToParamChanges()
        If PCAlist.Count > 0 Then
            'build a set of lines that give the user a name of the widget with the changed data
            If TestBaseSampleFiles.DoTestBaseSampleFiles Then
                message = "This plan file has been updated to a new internal data format." & vbCrLf & "Test: " & TestBaseSampleFiles.BaseSampleFileName
                Console.WriteLine(message)
            End If
            MigratedObjectNamesMsg = "NOTE:" & vbCrLf
            MigratedObjectNamesMsg &= "This plan file has been updated to a new internal data format." & vbCrLf
            MigratedObjectNamesMsg &= "Some assets have a new first year Parameter Change instruction." & vbCrLf & vbCrLf
            ' One migrated asset gets a single line, and several get an indented list. Item(0) is
            ' read only when the count is exactly one.
            If PCAlist.Count > 1 Then
                MigratedObjectNamesMsg &= "The changed assets are:" & vbCrLf
                For Each assetname As Object In PCAlist
                    MigratedObjectNamesMsg &= "      " & assetname.ToString & vbCrLf
                Next
                MigratedObjectNamesMsg &= vbCrLf
            Else
                MigratedObjectNamesMsg &= "The changed asset is: " & PCAlist.Item(0).ToString
                MigratedObjectNamesMsg &= vbCrLf & vbCrLf
            End If
            MigratedObjectNamesMsg &= "Any specific ROI and tax rates for the assets listed above are now" & vbCrLf
            MigratedObjectNamesMsg &= "in a new first year Parameter Change instruction for that asset and" & vbCrLf
            MigratedObjectNamesMsg &= "not in the asset itself. Your data has been moved by the program." & vbCrLf
            MigratedObjectNamesMsg &= " Please save your file to keep the changes." & vbCrLf & vbCrLf
            MigratedObjectNamesMsg &= " Note: Your plan's calculations are still the same." & vbCrLf & vbCrLf
            MigratedObjectNamesMsg &= "You can see your specific ROI and tax rates by clicking the" & vbCrLf
            MigratedObjectNamesMsg &= "parent tree node of the Parameter Change instruction." & vbCrLf & vbCrLf
            MigratedObjectNamesMsg &= "And now you change your specific ROI and tax rates by editing" & vbCrLf
            MigratedObjectNamesMsg &= "the first year Parameter Change instruction and also by adding" & vbCrLf
            MigratedObjectNamesMsg &= "new Parameter Change instructions for future year changes." & vbCrLf & vbCrLf
            MigratedObjectNamesMsg &= "You can edit the new Parameter Change instruction " & vbCrLf
            MigratedObjectNamesMsg &= "and delete the description to get the default description." & vbCrLf
            PCAlist.Clear()
            'now rebuild the dictionary of parameter change items to include any created above
            Call BuildAllParamChangeDictionaries()
        Else
            MigratedObjectNamesMsg = ""
        End If

        'block above to make current plan makes version 3.0.063 compatible

        If FileSavedInLaterVersion(Parameters.FileSavedWithThisForecasterVersion) Then
            MyMsgBox("This plan file was last saved in a Forecaster program with a version number of " & _
                Parameters.FileSavedWithThisForecasterVersion & "," & vbCrLf & _
                "which is a newer version than the running program's version number of " & _
                FullVersionCaption & "." & vbCrLf & _
                "This plan file's data may be inconsistent with this program's expectations, and results" & _
                " may be in error." & vbCrLf & _
                "Do not make changes to this plan file using this older version program.", _
                MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        ElseIf FileVersionBeforeSpecifiedVersion(Parameters.FileSavedWithThisForecasterVersion, _
        3, 0, 63) Then
            SourceRankConversionDoneTemp = FixupRothConversionData()
            ' Save is enabled only when the fixup changed something, so the user can keep the
            ' migrated data.
            If SourceRankConversionDoneTemp Then
                SaveToolStripMenuItem.Enabled = True
                SaveForecastToolStripButton.Enabled = True
                MyMsgBox("This plan file has been updated to a new internal data format." _
                   & vbCrLf & vbCrLf & "Your tax handling specifications for any Roth IRA conversion are now" _
                   & vbCrLf & "in the source IRA's transfer instruction and not in the destination Roth IRA account." _
                   & vbCrLf & vbCrLf & "Your data has been migrated by the program. Please save your file to keep the changes." _
                   & vbCrLf & vbCrLf & "You can see your data by opening an edit window for the transfer instruction" _
                   & vbCrLf & "defined from the traditional IRA to the Roth IRA account." _
                   , MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
        End If

        'force save of converted file if done in the plan file
        If SourceRankConversionDone Then
            FileText = XMLDocSavedVersion.OuterXml

            FileText = EncodeString(FileText)

            'now PutFileData the current root node version
            PutFileData(TheFileName, FileText)
        End If

        Call PlanList.OkayToOpen(TheFileName, Me)

        Me.Text = "Forecaster " & VersionCaption & " - [" & CurrentFileName & "]"

        ' The second argument tells the outline whether the Roth conversion fixup changed the
        ' plan.
        Call NewOutline(FormWindowState.Normal, SourceRankConversionDoneTemp)

        ' The file is added to the recent list only after it has loaded without an exception.
        myMruList.Add(TheFileName)

        Me.Cursor = Cursors.Default

        'any migrated object names is displayed here to avoid having the user try a Save operation with
        '  the message displayed in a child form under this modal message form
        '  The user cannot do any other GUI operations on a modal form
        If MigratedObjectNamesMsg.Length > 0 Then
            SaveToolStripMenuItem.Enabled = True
            SaveForecastToolStripButton.Enabled = True
            ' Lets pending window messages run so the new outline is painted before the modal
            ' message box blocks input.
            Call Application.DoEvents()
            MyMsgBox(MigratedObjectNamesMsg, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End If

    End Sub


End Class
