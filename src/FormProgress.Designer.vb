<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Public Class FormProgress
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing AndAlso components IsNot Nothing Then
            components.Dispose()
        End If
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormProgress))
        Me.LabelPrompt = New System.Windows.Forms.Label()
        Me.LabelCalcYear = New System.Windows.Forms.Label()
        Me.LabelSimulation = New System.Windows.Forms.Label()
        Me.ProgressBarCalculation = New System.Windows.Forms.ProgressBar()
        Me.ProgressBarMonteCarlo = New System.Windows.Forms.ProgressBar()
        Me.LabelCalculating = New System.Windows.Forms.Label()
        Me.LabelSimTrial = New System.Windows.Forms.Label()
        Me.CmdCancel = New System.Windows.Forms.Button()
        Me.LabelSimulationCount = New System.Windows.Forms.Label()
        Me.SuspendLayout()
        '
        'LabelPrompt
        '
        Me.LabelPrompt.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.LabelPrompt.Location = New System.Drawing.Point(19, 10)
        Me.LabelPrompt.Margin = New System.Windows.Forms.Padding(0, 1, 3, 3)
        Me.LabelPrompt.Name = "LabelPrompt"
        Me.LabelPrompt.Size = New System.Drawing.Size(404, 20)
        Me.LabelPrompt.TabIndex = 2
        Me.LabelPrompt.Text = "LabelPromptLabelPromptLabelPromptLabelPromptLabelPrompt"
        Me.LabelPrompt.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCalcYear
        '
        Me.LabelCalcYear.Location = New System.Drawing.Point(302, 42)
        Me.LabelCalcYear.Margin = New System.Windows.Forms.Padding(2, 3, 3, 3)
        Me.LabelCalcYear.Name = "LabelCalcYear"
        Me.LabelCalcYear.Size = New System.Drawing.Size(79, 19)
        Me.LabelCalcYear.TabIndex = 4
        Me.LabelCalcYear.Text = "CalcYear"
        Me.LabelCalcYear.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'LabelSimulation
        '
        Me.LabelSimulation.Location = New System.Drawing.Point(24, 100)
        Me.LabelSimulation.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.LabelSimulation.Name = "LabelSimulation"
        Me.LabelSimulation.Size = New System.Drawing.Size(295, 18)
        Me.LabelSimulation.TabIndex = 9
        Me.LabelSimulation.Text = "LabelSimulation"
        Me.LabelSimulation.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ProgressBarCalculation
        '
        Me.ProgressBarCalculation.Location = New System.Drawing.Point(24, 61)
        Me.ProgressBarCalculation.Name = "ProgressBarCalculation"
        Me.ProgressBarCalculation.Size = New System.Drawing.Size(384, 22)
        Me.ProgressBarCalculation.TabIndex = 19
        '
        'ProgressBarMonteCarlo
        '
        Me.ProgressBarMonteCarlo.Location = New System.Drawing.Point(24, 119)
        Me.ProgressBarMonteCarlo.Margin = New System.Windows.Forms.Padding(3, 0, 3, 3)
        Me.ProgressBarMonteCarlo.Name = "ProgressBarMonteCarlo"
        Me.ProgressBarMonteCarlo.Size = New System.Drawing.Size(384, 22)
        Me.ProgressBarMonteCarlo.TabIndex = 20
        '
        'LabelCalculating
        '
        Me.LabelCalculating.Location = New System.Drawing.Point(24, 42)
        Me.LabelCalculating.Margin = New System.Windows.Forms.Padding(3, 3, 1, 3)
        Me.LabelCalculating.Name = "LabelCalculating"
        Me.LabelCalculating.Size = New System.Drawing.Size(276, 19)
        Me.LabelCalculating.TabIndex = 25
        Me.LabelCalculating.Text = "LabelCalculating"
        Me.LabelCalculating.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelSimTrial
        '
        Me.LabelSimTrial.Location = New System.Drawing.Point(302, 100)
        Me.LabelSimTrial.Margin = New System.Windows.Forms.Padding(3, 3, 3, 1)
        Me.LabelSimTrial.Name = "LabelSimTrial"
        Me.LabelSimTrial.Size = New System.Drawing.Size(79, 18)
        Me.LabelSimTrial.TabIndex = 26
        Me.LabelSimTrial.Text = "SimTrial"
        Me.LabelSimTrial.TextAlign = System.Drawing.ContentAlignment.MiddleRight
        '
        'CmdCancel
        '
        Me.CmdCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.CmdCancel.FlatAppearance.BorderColor = System.Drawing.SystemColors.ControlText
        Me.CmdCancel.Location = New System.Drawing.Point(331, 179)
        Me.CmdCancel.Name = "CmdCancel"
        Me.CmdCancel.Size = New System.Drawing.Size(77, 32)
        Me.CmdCancel.TabIndex = 31
        Me.CmdCancel.Text = "Stop"
        '
        'LabelSimulationCount
        '
        Me.LabelSimulationCount.AutoSize = True
        Me.LabelSimulationCount.Location = New System.Drawing.Point(26, 159)
        Me.LabelSimulationCount.Name = "LabelSimulationCount"
        Me.LabelSimulationCount.Size = New System.Drawing.Size(145, 17)
        Me.LabelSimulationCount.TabIndex = 33
        Me.LabelSimulationCount.Text = "LabelSimulationCount"
        '
        'FormProgress
        '
        Me.CancelButton = Me.CmdCancel
        Me.ClientSize = New System.Drawing.Size(442, 223)
        Me.ControlBox = False
        Me.Controls.Add(Me.LabelSimulationCount)
        Me.Controls.Add(Me.CmdCancel)
        Me.Controls.Add(Me.LabelSimTrial)
        Me.Controls.Add(Me.LabelCalculating)
        Me.Controls.Add(Me.ProgressBarMonteCarlo)
        Me.Controls.Add(Me.ProgressBarCalculation)
        Me.Controls.Add(Me.LabelSimulation)
        Me.Controls.Add(Me.LabelCalcYear)
        Me.Controls.Add(Me.LabelPrompt)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormProgress"
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Forecaster"
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents LabelPrompt As Label
    Friend WithEvents LabelCalcYear As Label
    Friend WithEvents LabelSimulation As Label
    Friend WithEvents ProgressBarCalculation As ProgressBar
    Friend WithEvents ProgressBarMonteCarlo As ProgressBar
    Friend WithEvents LabelCalculating As Label
    Friend WithEvents LabelSimTrial As Label
    Friend WithEvents CmdCancel As Button
    Friend WithEvents LabelSimulationCount As Label
    Public Property WindowToolStripMenuItem As ToolStripMenuItem

End Class
