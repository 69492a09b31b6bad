Option Strict On
Option Explicit On
Imports System.IO
Imports VB = Microsoft.VisualBasic

''' <summary>
''' Holds the shared trace-file and error-log state. Every routine here works on these module-level
''' fields, so one trace file and one error log are open at a time.
''' </summary>
Module ModuleTraceFile
    Public TraceDRSimulation As Integer = 0
    ' If -1, then all sumulations are traced
    Public TraceDRTrial As Integer = 0
    ' If -1, then all trials are traced
    Public TraceDRYear As Integer = 0
    ' The year to be traced. If 1 trace each year.

    Public TraceYear As Integer = 0
    ' The year to be traced. If 1 trace each year.

    Public TraceTaxLawOpenedCount As Integer = 0
    Public TraceYear_RequestTraceFormProperty As Integer = 0
    Public TraceTaxLaw_RequestTraceFormProperty As Boolean = False
    Public TracePath As String = ""
    ''' <summary>
    ''' Tracing starts off. InitializeTrace or TraceOpened must clear this before anything is
    ''' written.
    ''' </summary>
    Public TraceOff As Boolean = True
    Public TraceFile As String
    Public TracePersists As Boolean ' If true, the trace file will stay as currently initialized.
    Public TracePersistsYear As Integer ' If true, contains the year to be traced until maually changed.
    Public TracePathPersists As Boolean ' if true, ttrace flule location will persist
    Public TraceAllYears As Boolean = False ' if true, all years are being traced
    Public AllYearsActive As Boolean = False ' true if Initialized all years previously was active
    Public TraceSaved As Boolean ' saved TraceOff value
    Private eWrite As StreamWriter
    Private oWrite As StreamWriter
    ''' <summary>
    ''' Reset to "" on each InitializeTrace, so the first traced line of a new file always gets a
    ''' blank line before it.
    ''' </summary>
    Private LastTitle As String = ""
    Private ThisTitle As String
    ''' <summary>
    ''' Counts only non-empty messages, not header or blank lines. CloseErrorLog deletes the file
    ''' when this is still 0.
    ''' </summary>
    Private ErrorLogLines As Integer
    ''' <summary>
    ''' Opens the trace file for TraceYear in TracePath, replacing any earlier file of the same
    ''' name. It returns without reopening while an all-years trace is active or tracing is already
    ''' on.
    ''' </summary>
    Public Sub InitializeTrace(Optional ByVal AllYears As Boolean = False)
        ' Open a file for tracing
        Try
            ' Checked first so that a single-year request cannot replace a file opened for all
            ' years by TraceOpened.
            If AllYearsActive Then
                Exit Sub 'Continue tracing all years
            Else
                If Not AllYears Then
                    If TraceYear <= 300 Then
                        If Not DecisionRules.DRTrace Then
                            Exit Sub ' skip if not used for tracing.
                        End If
                    End If
                End If
            End If
            ' Reopening here would delete the file that is currently being written.
            If Not TraceOff Then ' 4.0.6.16c
                Exit Sub ' If we are already tracing, then do not reinitialize.
            Else
                ' Cleared before the file is opened. If opening fails, the Catch sets it back to
                ' True.
                TraceOff = False
            End If

            ' Set only after the early exits, so CloseTrace can tell that the open file belongs to
            ' an all-years trace.
            AllYearsActive = AllYears
            If Not TracePathPersists Then
                ' use default path the first time in;
                ' if toggled off and on again, then use previous path
                TracePath = GetSpecialFolder("MyDocuments")
            End If
            ' With TraceYear 0, as in an all-years trace started before any year is chosen, this
            ' gives "ForecasterTrace-0.txt".
            TraceFile = System.IO.Path.Combine(TracePath, "ForecasterTrace-" & CStr(TraceYear) & ".txt") ' 4.0.6.14
            LastTitle = ""
            ' File.Delete raises no error when the file does not exist.
            File.Delete(TraceFile)
            oWrite = File.CreateText(TraceFile)
            oWrite.WriteLine(CurrentFileName & "  " & DateString & "  " & TimeString & ", Forecaster " & VersionCaption)
            oWrite.WriteLine()
            FormMDI.EnableViewTraceToolStripMenuItem()
        Catch ex As Exception
            TraceOff = True
            AllYearsActive = False
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. Stopping trace.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    Public Sub CloseTrace()

        Try
            ' The year is reset before the early exit, so it happens even when tracing is already
            ' closed.
            If TracePersists Then
                TraceYear = TracePersistsYear
            Else
                TraceYear = 0 ' Close trace for all years.
            End If
            TraceSwitchXferGiftAccounting = False
            TraceSwitchEstateAccounting = False

            ' TraceClosed can restore TraceOff to True while the all-years file is still open.
            ' AllYearsActive is what lets that file be closed here.
            If TraceOff And Not AllYearsActive Then
                Exit Sub ' Tracing is already closed.
            Else
                oWrite.Close()
                TraceOff = True
                AllYearsActive = False
            End If
        Catch ex As Exception
            TraceOff = True
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "3. Stopping trace.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Only exact simulation and trial matches count here. The -1 values that TraceDR accepts fall
    ''' through to the year test, and TraceAllYears is not consulted.
    ''' </summary>
    Public Function IsTraceActive(CurrentYear As Integer) As Boolean
        ' this is used by module DecisionRules to determine
        ' whether current years trace is active
        If TraceOff Then
            IsTraceActive = False
            Exit Function
        End If
        ' Tested before the decision-rule check, so Monte Carlo runs are never reported as traced.
        If RunningMonteCarlo Then
            IsTraceActive = False
            Exit Function
        End If
        If RunningDecisionRules Then
            ' check the limits specific to DRs
            If DecisionRules.DRTrace Then
                ' select trace results only for the parameters specified by user
                If TraceDRSimulation = DecisionRules.SimulationRunCount _
                   AndAlso TraceDRTrial = DecisionRules.DecisionRulesTrialCount Then
                    IsTraceActive = True
                    Exit Function
                End If
            End If
        End If
        ' otherwise use results only for the year in the trace file
        If CurrentYear <> TraceYear Then
            IsTraceActive = False
            Exit Function
        End If
        IsTraceActive = True
    End Function
    ''' <summary>
    ''' Writes a line for the chosen simulation and trial. A value of -1 in TraceDRSimulation or
    ''' TraceDRTrial matches any count.
    ''' </summary>
    Public Sub TraceDR(CurrentYear As Integer, Optional ByVal TraceLine As String = "", Optional ByVal TraceSimulationEnd As Boolean = False)
        ' This subroutine should only be called when interactive DR tracing is on.
        ' However, the trace output may be limited depending on the selected option
        ' Will dump trace results for one specific simulation and trial.
        If TraceOff Then Exit Sub
        If TestBaseSampleFiles.DoTestBaseSampleFiles Then Exit Sub
        If RunningMonteCarlo Then Exit Sub
        If Not RunningDecisionRules Then Exit Sub
        If Not DecisionRules.DRTrace Then Exit Sub
        ' Simulation-end lines are written for every simulation regardless of the trial filter.
        ' The simulation count goes in the year column and no year is added to the title.
        If TraceSimulationEnd Then
            TraceWrite(DecisionRules.SimulationRunCount, "<-SimulationEnd, " & TraceLine)
            Exit Sub
        End If
        ' Passing CurrentYear as DRYear adds the year to the block title, so each year starts its
        ' own block. For example, with TraceDRSimulation 3 and TraceDRTrial -1, every trial of
        ' simulation 3 is written by the second test below.
        If TraceDRSimulation = DecisionRules.SimulationRunCount AndAlso TraceDRTrial = DecisionRules.DecisionRulesTrialCount Then
            TraceWrite(CurrentYear, "S" & DecisionRules.SimulationRunCount.ToString & "T" & DecisionRules.DecisionRulesTrialCount.ToString & ", " & TraceLine, CurrentYear)
            Exit Sub
        End If
        If TraceDRSimulation = DecisionRules.SimulationRunCount AndAlso TraceDRTrial = -1 Then
            TraceWrite(CurrentYear, "S" & DecisionRules.SimulationRunCount.ToString & "T" & DecisionRules.DecisionRulesTrialCount.ToString & ", " & TraceLine, CurrentYear)
            Exit Sub
        End If
        If TraceDRSimulation = -1 AndAlso TraceDRTrial = DecisionRules.DecisionRulesTrialCount Then
            TraceWrite(CurrentYear, "S" & DecisionRules.SimulationRunCount.ToString & "T" & DecisionRules.DecisionRulesTrialCount.ToString & ", " & TraceLine, CurrentYear)
            Exit Sub
        End If
        If TraceDRSimulation = -1 AndAlso TraceDRTrial = -1 Then
            TraceWrite(CurrentYear, "S" & DecisionRules.SimulationRunCount.ToString & "T" & DecisionRules.DecisionRulesTrialCount.ToString & ", " & TraceLine, CurrentYear)
            Exit Sub
        End If
    End Sub
    Public Sub TraceOpened()
        If TestBaseSampleFiles.DoTestBaseSampleFiles Then Exit Sub
        If RunningMonteCarlo Then Exit Sub
        ' Opens are counted before the early exit, and TraceClosed decrements the count. Each call
        ' must therefore be paired with one TraceClosed.
        TraceTaxLawOpenedCount += 1
        If TraceTaxLawOpenedCount > 1 Then
            Exit Sub
        End If
        ' begin trace support
        TraceSaved = TraceOff
        InitializeTrace(True)
        ' Forces writing on even when InitializeTrace returned early because an all-years file was
        ' already open.
        If AllYearsActive Then TraceOff = False
        TraceAllYears = True
    End Sub
    ''' <summary>
    ''' Does not close the file. CloseTrace does that once it sees AllYearsActive.
    ''' </summary>
    Public Sub TraceClosed()
        If TestBaseSampleFiles.DoTestBaseSampleFiles Then Exit Sub
        If RunningMonteCarlo Then Exit Sub
        TraceTaxLawOpenedCount -= 1
        If TraceTaxLawOpenedCount > 0 Then
            Exit Sub
        End If
        If TraceAllYears Then
            TraceAllYears = False
            TraceOff = TraceSaved

            ' now restore trace to check if trace is active
        End If
    End Sub
    Public Sub Trace(CurrentYear As Integer, Optional ByVal TraceLine As String = "")
        ' If this year's trace is on, call subroutine to write to file.
        If TestBaseSampleFiles.DoTestBaseSampleFiles Then Exit Sub

        If TraceOff Then
            Exit Sub
        End If

        ' Execution continues after this, so outside Monte Carlo the same line can also be written
        ' below when the year matches TraceYear or all years are traced.
        If RunningDecisionRules Then
            If CurrentYear = TraceDRYear Then
                ' intercepts all years for this function
                TraceDR(CurrentYear, TraceLine)
            End If
        End If

        ' Placed after the decision-rule check, so Monte Carlo exits only here.
        If RunningMonteCarlo Then Exit Sub

        If Not CurrentYear = TraceYear Then
            If Not TraceAllYears Then
                Exit Sub
            End If
        End If
        TraceWrite(CurrentYear, TraceLine)
    End Sub
    Private Sub TraceWrite(CurrentYear As Integer, Optional ByVal TraceLine As String = "", Optional ByVal DRYear As Integer = 0)
        ' Write trace lines to trace file.
        Try
            If TraceLine.Length = 0 Then
                oWrite.WriteLine()
                Exit Sub
            End If
            ' The title is the text up to and including the first ", ". For "Taxes, 1200", i is 6
            ' and the title is "Taxes,". With no ", ", i is 0 and the title is "". When i is 16 or
            ' more, the previous title is kept.
            Dim i As Integer = VB.InStr(1, TraceLine, ", ", CompareMethod.Text)
            If i < 16 Then ThisTitle = VB.Mid(TraceLine, 1, i)
            If DRYear > 0 Then
                ' add the year to the trace title to differentiate simulations.
                ThisTitle &= CStr(DRYear)
            End If
            ' A blank line separates blocks when the title changes, or before a dashed line within
            ' the same block.
            If LastTitle <> ThisTitle Then
                LastTitle = ThisTitle
                oWrite.WriteLine()
            Else
                If InStr(1, TraceLine, "-----------", CompareMethod.Text) > 0 Then
                    oWrite.WriteLine()
                End If
            End If
            ' For example, year 2030 and "Taxes, 1200" give the line "2030 Taxes, 1200".
            oWrite.WriteLine(CurrentYear & " " & TraceLine)
        Catch ex As Exception
            ' Any write error turns tracing off for the rest of the session.
            TraceOff = True
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. Stopping trace.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    Public Sub InitializeErrorLog()
        If TestBaseSampleFiles.DoTestBaseSampleFiles Then Exit Sub
        ' Cleared first so that an earlier failure does not stop a retry.
        ErrorLogFileDisabled = False
        Summary.ClearErrorLog()
        Try
            File.Delete(ErrorLogFile)
            eWrite = File.CreateText(ErrorLogFile)
            ' Set only after the file is created. If creation fails, WriteErrorLog shows each
            ' message in a dialog instead.
            ErrorLogFileOpen = True
            eWrite.WriteLine("Error log from plan file " & Chr(34) & CurrentFileName & Chr(34) & "  " & vbCrLf & _
                             "Forecaster " & FullVersionCaption & "         " & DateString & "  " & TimeString)
            eWrite.WriteLine()
            ' Header lines are not counted, so a log with no errors is deleted on close.
            ErrorLogLines = 0
        Catch ex As Exception
            ErrorLogFileDisabled = True
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "Stopping error logging to disk." & vbCrLf & vbCrLf & "Errors will be reported as they are found.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            ' allow normal processing to continue
        End Try
    End Sub
    Public Sub WriteErrorLog(Optional ByVal Msg As String = "")
        If TestBaseSampleFiles.DoTestBaseSampleFiles Then Exit Sub
        If ErrorLogFileDisabled Then
            If Msg.Length > 0 Then FormMDI.DisplayModalErrorMsg(Msg)
        Else
            Try
                ' 4.0.7.0 solves a problem when new case is opened
                ' after new Error Log File is deleted.
                If Not ErrorLogFileOpen Then InitializeErrorLog()
                If ErrorLogFileDisabled Then
                    If Msg.Length > 0 Then FormMDI.DisplayModalErrorMsg(Msg)
                    Exit Sub
                End If
                If Msg.Length = 0 Then
                    eWrite.WriteLine()
                Else
                    eWrite.WriteLine(Msg)
                    ErrorLogLines += 1
                End If
            Catch ex As Exception
                ExceptionManager.Publish(ex)
                MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. Stopping error logging.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                ' allow normal processing to continue
            End Try
        End If
    End Sub
    Public Sub CloseErrorLog(Optional ByVal ShowLog As Boolean = False)
        If TestBaseSampleFiles.DoTestBaseSampleFiles Then Exit Sub
        If ErrorLogFileDisabled Then Exit Sub
        Try
            ' Cleared before Close, so the next WriteErrorLog starts a new log.
            ErrorLogFileOpen = False
            eWrite.Close()
            If ErrorLogLines = 0 Then
                File.Delete(ErrorLogFile)
                FormMDI.ViewErrorLogToolStripMenuItem.Enabled = False
            Else
                FormMDI.ViewErrorLogToolStripMenuItem.Enabled = True
                If ShowLog Then FormMDI.DisplayErrorLog()
            End If
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "3. Stopping error logging.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            ' allow normal processing to continue
        End Try
    End Sub

End Module
