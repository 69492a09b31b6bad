Public Class FormProgress
    Dim StepCount As Integer
    Dim Stopwatch As Stopwatch = System.Diagnostics.Stopwatch.StartNew()

    Public Sub ShowSimulationProgressControls()
        LabelCalcYear.Visible = False
        LabelSimTrial.Visible = False
        ProgressBarCalculation.Visible = False
        If RunningMarketSim Then
            LabelSimulationCount.Visible = False
            LabelPrompt.Text = "Running Market Simulation With Your Plan"
        ElseIf RunningDecisionRules Then
            LabelSimulationCount.Visible = False
            LabelPrompt.Text = "Running Withdrawal Rules Simulation With Your Plan"
        Else
            ' running regular MonteCarloSimulation
            LabelSimulationCount.Visible = False
            LabelPrompt.Text = "Running Monte Carlo Simulation With Your Plan"
        End If
        LabelSimulation.Visible = True
        LabelSimulation.Text = "Please Wait . . ."
        LabelCalculating.Text = "Please Wait . . ."
        Me.Height = 255
        ' Must follow the height change, since the button is placed from the resulting client
        ' height.
        CmdCancel.Top = Me.ClientSize.Height - 45
    End Sub

    Public Function InitializeProgressBar(ByRef theProgressBar As ProgressBar, ByVal MaxValue As Integer) As Boolean
        theProgressBar.Value = 0
        theProgressBar.Maximum = MaxValue
        theProgressBar.Minimum = 0
        theProgressBar.Step = 1
        ' Resetting StepCount restarts the show-or-stay-hidden estimate for the new bar.
        StepCount = 0
        Stopwatch.Restart()
        ' Every progress call returns the cancel flag so the simulation loop can poll it on each
        ' update.
        Return CalculationCancelled
    End Function

    Public Function SetProgressBarColor(ByRef theProgressBar As ProgressBar, ByVal BarColor As Color) As Boolean
        theProgressBar.ForeColor = BarColor
        Return CalculationCancelled
    End Function

    Public Function BumpLabelCalcYear(ByVal CurrentYear As Integer) As Boolean
        LabelCalcYear.Text = "Year: " & CurrentYear
        LabelCalcYear.Refresh()
        Return CalculationCancelled
    End Function

    Public Function BumpCalculationProgressBar() As Boolean
        Dim ExpectedSteps As Integer = 4
        ' Only the first four steps while the form is hidden feed the estimate; after that the bar
        ' just steps.
        If StepCount < ExpectedSteps Then
            If Not Me.Visible Then
                StepCount += 1
                If StepCount = ExpectedSteps Then
                    ' Projects the total run time from the time taken by the first four steps,
                    ' scaled by the number of steps in the bar; for example 400 ms over four steps
                    ' of a 40-step bar gives 4000 ms, which is over three seconds and shows the
                    ' form.
                    Dim Estimate As Double = CSng(Stopwatch.Elapsed.TotalMilliseconds) * (ProgressBarCalculation.Maximum / ExpectedSteps)
                    If Estimate > 3 * 1000 Then ' if expect > 3 seconds then show
                        Me.Visible = True
                        Application.DoEvents()
                    End If
                End If
            End If
        End If
        ProgressBarCalculation.PerformStep()
        Return CalculationCancelled
    End Function

    Public Function BumpMonteCarloLabel(ByVal CurrentRun As Integer) As Boolean
        MonteCarloTrialCounter = CurrentRun
        LabelSimTrial.Text = "Trial: " & CurrentRun
        LabelSimTrial.Refresh()
        Return CalculationCancelled
    End Function

    Public Function BumpMonteCarloProgressBar() As Boolean
        ProgressBarMonteCarlo.PerformStep()
        Return CalculationCancelled
    End Function

    Public Function SetSimulationComment(ByVal Comment As String) As Boolean
        LabelSimulation.Text = Comment
        LabelSimulation.Refresh()
        Return CalculationCancelled
    End Function

    Private Sub CmdCancel_Click(sender As System.Object, e As System.EventArgs) Handles CmdCancel.Click
        CalculationCancelled = True
        CloseTrace()
    End Sub

    Private Sub FormProgress_FormClosed(sender As Object, e As FormClosedEventArgs) Handles MyBase.FormClosed

    End Sub

    Private Sub FormProgress_Load(sender As System.Object, e As System.EventArgs) Handles Me.Shown

        Dim MySimulationCaptured As Boolean = False
        Try
            ' Requires an Owner; without one this throws, the general handler reports it and the
            ' dialog ends as Cancel.
            Icon = Me.Owner.Icon           ' set to mainline icon
            Text = "Forecaster Progress Report"
            ShowSimulationProgressControls()
            ' The whole simulation runs on the UI thread once the form is first shown (under Mono
            ' a form shown from inside Load stays unmapped until Load ends), so the form is shown
            ' and pumped first, and labels are refreshed by hand as work proceeds.
            Show()                                          ' show the progress form
            Application.DoEvents()

            ' do the correct simulation workload
            If RunningMarketSim Then

                ' setup for Market Simulation
                SeedRandomNumbers(Parameters.Seed)
                MySimulationCaptured = RunTheSimulation()
            ElseIf RunningDecisionRules Then
                MySimulationCaptured = RunMultipleDecisionRulesSimulations()
            Else

                ' setup regular MonteCarlo Simulation
                MonteCarloTrialCount = 0
                ' A zero seed skips reseeding, so the random sequence continues from its current
                ' state.
                If Not Parameters.Seed = 0 Then
                    SeedRandomNumbers(Parameters.Seed)
                End If
                MySimulationCaptured = RunTheSimulation()
            End If

        Catch myForecasterException As ForecasterException
            Dim mymessage As String = myForecasterException.Message
            If myForecasterException.InnerException IsNot Nothing Then
                mymessage = myForecasterException.InnerException.Message + vbCrLf + mymessage
            End If
            MyMsgBox(mymessage, vbExclamation, "Forecaster", MessageBoxButtons.OK)
        Catch myApplicationException As ApplicationException
            ExceptionManager.Publish(myApplicationException)
            MyMsgBox(myApplicationException.Message + vbCrLf + vbCrLf + "1. FormProgress_Load", vbCritical, "Forecaster", MessageBoxButtons.OK)
        Catch myException As Exception
            ExceptionManager.Publish(myException)
            MyMsgBox(myException.Message + vbCrLf + vbCrLf + "2. FormProgress_Load", vbCritical, "Forecaster", MessageBoxButtons.OK)
        Finally
            ' Setting DialogResult here closes the dialog once this ends, even after an exception,
            ' which always gives Cancel.
            If MySimulationCaptured Then
                DialogResult = DialogResult.OK
            Else
                DialogResult = DialogResult.Cancel
            End If
        End Try
    End Sub

    ''' <summary>
    '''  Multiple Decision Rules Simulations are run here and then stored.
    '''  Currently you will run only one decision rules simulation and
    '''  Then stored for later processing, processing the simulations now is the same as
    '''  running them now.
    ''' </summary>
    ''' <returns>true if simulations were captured, they are normally stored in external cache</returns>
    Public Function RunMultipleDecisionRulesSimulations() As Boolean
        Dim RunCount As Integer = 0
        Dim RunCountLimit As Integer = DecisionRulesSimulationRunLimit
        ' initialize the cache
        InitilizeDecisionRulesSimulations(MonteCarloTrials)
        ' The check comes after each run, so a limit of 5 allows six runs before giving up.
        Do
            RunCount += 1
            LabelSimulationCount.Text = "Simulation Run Number " & RunCount.ToString
            StartDecisionRulesSimulationRun()
            ' Every run is reseeded with the same seed, so all runs draw the same random sequence.
            SeedRandomNumbers(Parameters.Seed)
            If Not RunTheSimulation(RunCount) Then
                ' this run failed
                Return False
            End If
            ' End of DCF Decision rules simulation run, advance to next if any
            If EndDecisionRulesSimulationRun() Then
                ' end of RuleSimulations 
                Return True
            End If
        Loop Until (RunCount > RunCountLimit) OrElse CloneCalculate

        MyMsgBox("Simulation RunCount > RunCountLimit, RunCountLimit=" & RunCountLimit.ToString,
                 vbCritical, "Forecaster", MessageBoxButtons.OK)
        Return False
    End Function

    ''' <summary>
    ''' Run the trials of the simulation.  Returns true if completed successfully
    ''' returns false if calculation failed, generally when decision rules
    ''' encounters a fail
    ''' </summary>
    Public Function RunTheSimulation(Optional ByVal RunCount As Integer = 0) As Boolean
        Dim TrialCount As Integer
        Dim Trials As Integer
        Dim Cola As Decimal
        Trials = MonteCarloTrials
        InitializeProgressBar(ProgressBarMonteCarlo, Trials)
        SetProgressBarColor(ProgressBarMonteCarlo, Color.DodgerBlue)
        If RunningMarketSim Then
            LabelSimulation.Text = "The Simulation Is Running This Many Trials: " & Trials
            InitializeMarketSimulationParameters()
        ElseIf RunningDecisionRules Then
            LabelSimulation.Text = "The Simulation Is Running"
        Else
            LabelSimulation.Text = "The Simulation Is Running This Many Trials: " & Trials
        End If
        Dim MyFormMDI As FormMDI = FormMDI
        If Not ErrorLogFileOpen Then
            InitializeErrorLog()
        End If
        Do
            Cola = GetPlanCOLA(Parameters.PlanCalculationStartYear)
            ' A non-positive base rate would make the ratio divide by zero, so the trial keeps the
            ' plan rate with a factor of 1.
            If Cola <= 0 Then
                TheAdjustedCola = 0
                MonteCarloColaAdjustment = 1
            Else
                TheAdjustedCola = Math.Round(Normal_Distribution(Cola, Parameters.COLAsd, 2147483647.0, 2147483647.0), 3)
                ' For example a base of 0.030 sampled as 0.036 gives an adjustment factor of 1.2.
                MonteCarloColaAdjustment = Math.Round(TheAdjustedCola / Cola, 3)      ' adjusted cola
            End If
            Dim Roi As Decimal = GetPlanROI(Parameters.PlanCalculationStartYear)
            If Roi <= 0 Then
                TheAdjustedRoi = 0
                MonteCarloRoiAdjustment = 1
            Else
                TheAdjustedRoi = Math.Round(Normal_Distribution(Roi, Parameters.ROIsd, 2147483647.0, 2147483647.0), 3)
                MonteCarloRoiAdjustment = Math.Round(TheAdjustedRoi / Roi, 3)      ' adjusted roi
            End If
            ' Step up on Monte Carlo trial
            TrialCount += 1
            ' Counters advance before the forecast, so the display shows the trial being
            ' calculated.
            BumpMonteCarloLabel(TrialCount)       ' update the progress bar display
            BumpMonteCarloProgressBar()
            If Not MyFormMDI.CalculateForecast(False) Then ' calculate one case - true if calculation failed
                If RunningDecisionRules AndAlso IsFailedSimulationRun() Then
                    ' A failed decision-rules run leaves the loop, closes the error log and is
                    ' still reported as captured.
                    Exit Do
                End If
                ' this is currently setting up only for Monte Carlo Display which in this case has no data
                If RunningDecisionRules AndAlso Not SimulationDataExists Then
                    Return False    ' this simulation is rejected, no data is stored
                End If
                Call DisplayManager.SetupMonteCarloResultsWindow(MonteCarloResults)
                Return False
            End If
            If RunningMarketSim Then
                ' Prepares the parameters for the following trial only after this one succeeds.
                SetNextMarketSimulationTrialParameters()

            End If
        Loop While (Trials > TrialCount) AndAlso Not CloneCalculate
        If ErrorLogFileOpen Then
            CloseErrorLog(False)
        End If
        MyFormMDI = Nothing
        Return True

    End Function

End Class
