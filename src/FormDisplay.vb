' Shows the results of one PlanItem, held in DisplayObject, on a tabbed page of grids and three
' charts. The item fills this form's grids, help boxes and tab labels, and draws Chart1 to Chart3,
' while the form handles layout, redraws when checkboxes change and cleans up on close.
' DisplayObject and the two location properties must be set before the form loads. PlotObjectData
' must then run before the checkbox handlers will redraw anything. Behaviour also depends on the
' shared flags in Globals.
Imports SoftwareFX.ChartFX.Lite

Friend Class FormDisplay

    'purpose is to send data to the chart control and its sister gridview (one tabbed page)

	Private mLeftLocation As Integer
	''' <summary>
	''' Read only in FormDisplay_Load together with TopLocation, so both must be set before the form
	''' is shown.
	''' </summary>
	Property LeftLocation() As Integer
		Get
			LeftLocation = mLeftLocation
		End Get
		Set(ByVal Value As Integer)
			mLeftLocation = Value
		End Set
	End Property
	Private mTopLocation As Integer
	Property TopLocation() As Integer
		Get
			TopLocation = mTopLocation
		End Get
		Set(ByVal Value As Integer)
			mTopLocation = Value
		End Set
	End Property

	''' <summary>
	''' Used only when the pie tab is selected; values at or below ScalingThreshold keep the default
	''' splitter distance of 200.
	''' </summary>
	Private mPieChartDataPoints As Integer
	Property PieChartDataPoints() As Integer
		Get
			PieChartDataPoints = mPieChartDataPoints
		End Get
		Set(ByVal Value As Integer)
			mPieChartDataPoints = Value
		End Set
	End Property
	''' <summary>
	''' Set to True by code that closes every open display, so FormClosed skips its own per-form
	''' cleanup.
	''' </summary>
	Private mProgramIsClosingForm As Boolean = False
    Property ProgramIsClosingForm() As Boolean
        Get
            ProgramIsClosingForm = mProgramIsClosingForm
        End Get
        Set(ByVal Value As Boolean)
            mProgramIsClosingForm = Value
        End Set
    End Property
	''' <summary>
	''' Must be set before Activated, PlotObjectData or a chart tab change, since each of them reads
	''' its ObjectType or calls into it.
	''' </summary>
	Private mDisplayObject As PlanItem
	Property DisplayObject() As PlanItem
		Get
			DisplayObject = mDisplayObject
		End Get
		Set(ByVal Value As PlanItem)
			mDisplayObject = Value
		End Set
	End Property
	Private mWindowsMenu As ToolStripMenuItem
	Property WindowsMenu() As ToolStripMenuItem
		Get
			WindowsMenu = mWindowsMenu
		End Get
		Set(ByVal Value As ToolStripMenuItem)
			mWindowsMenu = Value
		End Set
	End Property
	Private mTsmi As ToolStripMenuItem
	Property Tsmi() As ToolStripMenuItem
		Get
			Tsmi = mTsmi
		End Get
		Set(ByVal Value As ToolStripMenuItem)
			mTsmi = Value
		End Set
	End Property
	''' <summary>
	''' Stays False until PlotObjectData has drawn all three charts; checkbox events raised during
	''' setup are ignored until then.
	''' </summary>
	Private ChartsReady As Boolean = False
	Private ScalingThreshold As Integer = 3
	''' <summary>
	''' Refreshes the export menu for this item on every activation, then warns only when results
	''' are invalid, no simulation is running, and the item is neither montecarloresults nor
	''' decisionrulesresults.
	''' </summary>
	Private Sub FormDisplay_Activated(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Activated
		'This means user activated me by clicking on me or choosing me from Window menu
		ExportManager.UpdateExportMenu(mDisplayObject)
		If Globals.CalculationResultsInvalid = True Then
			If Globals.SimulationActive = False Then
				If mDisplayObject.ObjectType <> "decisionrulesresults" Then
					If mDisplayObject.ObjectType <> "montecarloresults" Then
						ModuleMsgBox.MyMsgBox("Your current calculated charts and tables are no longer valid" & vbCrLf & "because of your changes to parameter values for the simulation run." & vbCrLf & vbCrLf & "Please click the ""Calculate"" button again.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
					End If
				End If
			End If
		End If
	End Sub
    Public Sub PlotObjectData()
        ' When xxFlag is set, nothing is plotted and ChartsReady stays False, so later checkbox
        ' changes won't redraw either.
        If Globals.xxFlag = True Then
            Exit Sub
        End If
        Me.Text = mDisplayObject.Title

        mDisplayObject.PopulateResultGrid(Me.DataGridViewResults)
        mDisplayObject.PopulateJournalGrid(Me.DataGridViewJournal)
        mDisplayObject.PopulateHelpTextBox(Me.RichTextBoxHelp, Me.RichTextBoxChartHelp)
        mDisplayObject.SetGridTabLabels(Me.TabControlGrids)
        mDisplayObject.SetChartTabLabels(Me.TabControlCharts)

        ' The charts are drawn after the grids and tab labels, and the form itself is passed along
        ' with each chart.
        mDisplayObject.DrawChartOne(Me.Chart1, Me)
        mDisplayObject.DrawChartTwo(Me.Chart2, Me)
        mDisplayObject.DrawChartThree(Me.Chart3, Me)

        ' Set only after all three draws, so a checkbox redraw cannot run ahead of the first full
        ' plot.
        ChartsReady = True
        ' Monte Carlo and decision rule results collapse the second panel of both the lines and
        ' area split containers.
        If mDisplayObject.ObjectType = "montecarloresults" Then
            Me.SplitContainerLinesChart.Panel2Collapsed = True
            Me.SplitContainerAreaChart.Panel2Collapsed = True
        End If
        If mDisplayObject.ObjectType = "decisionrulesresults" Then
            Me.SplitContainerLinesChart.Panel2Collapsed = True
            Me.SplitContainerAreaChart.Panel2Collapsed = True
        End If
        If mDisplayObject.ObjectType = "pension" Then
            ' ChartsReady is already True here, so if the box was checked, unchecking it fires
            ' CheckBoxLine_CheckedChanged and redraws chart one without the balance line.
            Me.CheckBoxLineBalance.Checked = False
            Me.CheckBoxLineBalance.Visible = False
            Me.Label8.Visible = False
        End If
    End Sub

    ''' <summary>
    ''' Column widths are recomputed by DisplayManager each time either grid changes size.
    ''' </summary>
    Private Sub DataGridViewResults_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridViewResults.Resize
        DisplayManager.ResizeColWidths(Me.DataGridViewResults)
    End Sub
    Private Sub DataGridViewJournal_Resize(ByVal sender As Object, ByVal e As EventArgs) Handles DataGridViewJournal.Resize
        DisplayManager.ResizeColWidths(Me.DataGridViewJournal)
    End Sub

    Private Sub FormDisplay_FormClosed(ByVal sender As Object, ByVal e As FormClosedEventArgs) Handles Me.FormClosed
        ' A user close removes just this display, passing False as the second argument.
        If mProgramIsClosingForm = False Then
            'when the program is closing, we skip this because we do it elsewhere for all open forms 
            DisplayManager.CloseOneCalculationDisplay(Me, False)
        End If
    End Sub

    ''' <summary>
    ''' Clearing the selection as soon as it changes keeps both grids free of highlighted cells.
    ''' </summary>
    Private Sub DataGridViewJournal_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridViewJournal.SelectionChanged
        Me.DataGridViewJournal.ClearSelection()
    End Sub
    Private Sub DataGridViewResults_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridViewResults.SelectionChanged
        Me.DataGridViewResults.ClearSelection()
    End Sub

    ''' <summary>
    ''' Returns 0 to 4, one for each checked line checkbox; with only Balance and Additions checked
    ''' it returns 2.
    ''' </summary>
    Public Function CountLineCheckboxes() As Integer
        CountLineCheckboxes = 0
        If Me.CheckBoxLineBalance.Checked = True Then
            CountLineCheckboxes = CountLineCheckboxes + 1
        End If
        If Me.CheckBoxLineAdditions.Checked = True Then
            CountLineCheckboxes = CountLineCheckboxes + 1
        End If
        If Me.CheckBoxLineOtherPayouts.Checked = True Then
            CountLineCheckboxes = CountLineCheckboxes + 1
        End If
        If Me.CheckBoxLineRetireePayout.Checked = True Then
            CountLineCheckboxes = CountLineCheckboxes + 1
        End If
    End Function
    ''' <summary>
    ''' A single handler serves all four line checkboxes and redraws only chart one.
    ''' </summary>
    Private Sub CheckBoxLine_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles CheckBoxLineBalance.CheckedChanged, CheckBoxLineAdditions.CheckedChanged, CheckBoxLineOtherPayouts.CheckedChanged, CheckBoxLineRetireePayout.CheckedChanged
        If ChartsReady = True Then
            'programmatically setting up the gridview projections table causes entire projection to be calculated, sets invalid flag and end up here before user is ready
            mDisplayObject.DrawChartOne(Me.Chart1, Me)
        End If
    End Sub
    ''' <summary>
    ''' Same guard as the line checkboxes, but redraws chart two.
    ''' </summary>
    Private Sub CheckBoxArea_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs)
        If ChartsReady = True Then
            'programmatically setting up the gridview projections table causes entire projection to be calculated, sets invalid flag and end up here before user is ready
            mDisplayObject.DrawChartTwo(Me.Chart2, Me)
        End If
    End Sub
    Private Sub FormDisplay_Load(ByVal sender As Object, ByVal e As EventArgs) Handles Me.Load
		Me.Top = mTopLocation
		Me.Left = mLeftLocation
		' Size comes from the shared MDIChildOutline, while position comes from the stored
		' properties.
		Me.Height = ObjectRoutines.MDIChildOutline.Height
		Me.Width = ObjectRoutines.MDIChildOutline.Width
		Me.WindowState = FormWindowState.Normal

        Me.CheckBoxLineBalance.Size = Globals.CheckboxSize1
        Me.CheckBoxLineAdditions.Size = Globals.CheckboxSize1
        Me.CheckBoxLineOtherPayouts.Size = Globals.CheckboxSize1
        ' The retiree payout checkbox alone uses the second size.
        Me.CheckBoxLineRetireePayout.Size = Globals.CheckboxSize2
    End Sub
    Private Sub TabControlCharts_SelectedIndexChanged(ByVal sender As Object, ByVal e As EventArgs) Handles TabControlCharts.SelectedIndexChanged
        'pie chart has varying scaling, because of narration, depending on number of distribution data points available, other charts are consistent and scale-able
        'so here we resize to its default scaling
        If Me.TabControlCharts.SelectedTab.Name = "TabPagePie" AndAlso mPieChartDataPoints > ScalingThreshold Then
            ' The pie tab with 7 data points and a threshold of 3 gives 200 + (7 - 3) * 10 = 240.
            Me.SplitContainerDisplay.SplitterDistance = 200 + (mPieChartDataPoints - ScalingThreshold) * 10
        Else
            ' For Monte Carlo results the splitter is left where it is, so a distance set by the
            ' pie tab stays in place.
            If mDisplayObject.ObjectType = "montecarloresults" Then
                'skip it, all the charts have 1-area display toggling; and scaling like the Pie chart
            Else
                ' Both branches set the default distance of 200.
                If mDisplayObject.ObjectType = "decisionrulesresults" AndAlso Me.TabControlCharts.SelectedIndex <> 0 Then
                    Me.SplitContainerDisplay.SplitterDistance = 200
                Else
                    Me.SplitContainerDisplay.SplitterDistance = 200
                End If
            End If
        End If
    End Sub
End Class
