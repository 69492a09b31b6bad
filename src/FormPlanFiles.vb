''' <summary>
''' A dialog that lists plan file paths beside checkboxes and deletes the checked files, both from
''' disk and from PlanList, once the user confirms. The caller sets the prompt and button captions
''' with WriteLabel and fills the grid with PutCollection. Button1 asks for confirmation, deletes
''' the files and sets DialogResult to OK; Button2 closes without deleting. Grid selection is
''' cleared on every change, so only the checkboxes show what is chosen.
''' </summary>
Public Class FormPlanFiles
    Private Sub FormPlanFiles_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        If Owner IsNot Nothing Then
            Icon = Owner.Icon
        End If
        Text = "Forecaster - Manage Your Allowed Plans"
        dgvPlanFiles.ColumnHeadersDefaultCellStyle.BackColor = Color.BurlyWood
    End Sub

    Public Sub WriteLabel(Caption As String)
        Dim szCaption As SizeF
        Dim HeightAdjust As Integer = 0

        ' The caption is measured wrapped to Label1.Width, plus 5 pixels of padding. The form and
        ' label grow together only when that exceeds the label, and never shrink: measured 40 plus
        ' 5 against a 30-pixel label adds 15 to both.
        szCaption = ModuleDataEntryRoutines.MeasureStringSizeF(Caption, Font, Label1.Width)
        szCaption.Height += 5
        If szCaption.Height > Label1.Height Then
            HeightAdjust = CInt(szCaption.Height - Label1.Height)
            Height += HeightAdjust
            Label1.Height += HeightAdjust
        End If
        Label1.Text = Caption

        Button1.Text = "Delete"
        Button1.Enabled = True
        Button2.Text = "Cancel"
        Button2.Enabled = True
    End Sub

    Public Sub PutCollection(m_FileNames As Collection)
        With dgvPlanFiles
            ' Columns are built only on the first call, so cell 0 is always the checkbox and cell
            ' 1 the path.
            If .ColumnCount = 0 Then
                Dim objCbxColumn As New DataGridViewCheckBoxColumn
                Dim objTextBoxColumn As New DataGridViewTextBoxColumn

                .Columns.Add(objCbxColumn)
                .Columns.Add(objTextBoxColumn)
            End If
        End With

        ' Nothing leaves the existing rows alone, while an empty collection still clears them.
        If m_FileNames IsNot Nothing Then
            With dgvPlanFiles.Rows
                .Clear()
                ' The Collection is 1-based and the grid rows are 0-based, hence nFileIndex - 1.
                Dim m_FileCount As Integer = m_FileNames.Count
                Dim nFileIndex As Integer
                'even if zero, we need to clear the contents
                For nFileIndex = 1 To m_FileCount Step 1
                    Dim r As New DataGridViewRow
                    .Add(r)
                    .Item(nFileIndex - 1).Cells(0).Value = False
                    .Item(nFileIndex - 1).Cells(1).Value = m_FileNames.Item(nFileIndex).ToString
                Next
                ' Past five rows, the form and grid grow by one template row height per extra row,
                ' and the grid moves up by as much. Eight rows of 22 pixels add 66.
                If .Count > 5 Then
                    Dim HeightAdjust As Integer = (.Count - 5) * dgvPlanFiles.RowTemplate.Height
                    Height += HeightAdjust
                    dgvPlanFiles.Height += HeightAdjust
                    dgvPlanFiles.Top -= HeightAdjust
                End If
            End With
        End If
    End Sub

    Private Sub dgvPlanFiles_SelectionChanged(sender As Object, e As EventArgs) Handles dgvPlanFiles.SelectionChanged
        dgvPlanFiles.ClearSelection()
    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        Dim strMsg As String = ""
        Dim strCaption As String = ""
        ' This first pass only gathers the checked paths for the prompt. The caption turns plural
        ' once a second path is found.
        For Each row As DataGridViewRow In dgvPlanFiles.Rows
            If row.Cells(0).Value IsNot Nothing AndAlso row.Cells(1).Value IsNot Nothing Then
                If row.Cells(0).Value = True AndAlso row.Cells(1).Value.ToString.Length > 0 Then
                    If strMsg.Length = 0 Then
                        strCaption = "Delete This File?"
                    Else
                        strCaption = "Delete These Files?"
                    End If
                    strMsg &= row.Cells(1).Value.ToString & vbCrLf
                End If
            End If
        Next
        ' Nothing is deleted unless something is checked and the user picks OK. Setting
        ' DialogResult then closes a modal dialog.
        If strMsg.Length > 0 AndAlso MsgBoxResult.Ok = MyMsgBox(strMsg, MsgBoxStyle.Question, strCaption, MessageBoxButtons.OKCancel) Then
            For Each row As DataGridViewRow In dgvPlanFiles.Rows
                If row.Cells(0).Value IsNot Nothing AndAlso row.Cells(1).Value IsNot Nothing Then
                    If row.Cells(0).Value = True AndAlso row.Cells(1).Value.ToString.Length > 0 Then
                        System.IO.File.Delete(row.Cells(1).Value.ToString)
                        PlanList.Remove(row.Cells(1).Value.ToString)
                    End If
                End If
            Next
            DialogResult = System.Windows.Forms.DialogResult.OK
        End If
    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        Close()
    End Sub
End Class
