' A dialog that asks for a trace year and, in the development environment only, a tax-law flag. OK
' validates the year, stores both values in shared ModuleTraceFile fields and in saved settings,
' and closes with DialogResult.OK. On load it restores the saved year. The Year and TaxLaw
' properties read back whatever ButtonOk_Click last stored.
Imports System.Deployment.Application

Public Class FormRequestTrace


    ''' <summary>
    ''' This reads the shared module field, not the text box, so it reflects the last accepted OK.
    ''' </summary>
    Public ReadOnly Property Year() As Integer
        Get
            Return ModuleTraceFile.TraceYear_RequestTraceFormProperty
        End Get
    End Property

    Public ReadOnly Property TaxLaw() As Boolean
        Get
            Return ModuleTraceFile.TraceTaxLaw_RequestTraceFormProperty
        End Get
    End Property


    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        FormMDI.DisableViewTraceToolStripMenuItem()

        DialogResult = DialogResult.Cancel
    End Sub

    Private Sub TextBoxYear_TextChanged(sender As Object, e As EventArgs) Handles TextBoxYear.TextChanged
        EnableButtonOk()
    End Sub

    ''' <summary>
    ''' OK needs text in the year box, except in the development environment, where an empty year
    ''' can still be submitted.
    ''' </summary>
    Private Sub EnableButtonOk()

        If TextBoxYear.Text.Length = 0 Then
            ButtonOk.Enabled = False
        Else
            ButtonOk.Enabled = True
        End If
        If InDevEnv() Then
            ButtonOk.Enabled = True
        End If
    End Sub

    Private Sub ButtonOk_Click(sender As Object, e As EventArgs) Handles ButtonOk.Click
        Try

            ModuleTraceFile.TraceTaxLaw_RequestTraceFormProperty = CheckBox1.Checked
            SaveSetting("forecaster", "FormRequestTrace", "TaxLaw", CheckBox1.Checked.ToString)

            ' An empty year stores 300, the lowest accepted value, and saves an empty string so
            ' the box loads blank next time.
            If TextBoxYear.Text.Length = 0 Then
                ModuleTraceFile.TraceYear_RequestTraceFormProperty = 300
                SaveSetting("forecaster", "FormRequestTrace", "TraceYear", "")
            Else
                ModuleTraceFile.TraceYear_RequestTraceFormProperty = Integer.Parse(TextBoxYear.Text)
                ' Accepted range is 300 to 3999, so "299" or "4000" throws, as does non-numeric
                ' text. The catch shows a message and leaves the dialog open, but the TaxLaw value
                ' above is already stored.
                If ModuleTraceFile.TraceYear_RequestTraceFormProperty < 300 OrElse
              ModuleTraceFile.TraceYear_RequestTraceFormProperty >= 4000 Then
                    Throw New Exception("Number out of range ")
                End If
                SaveSetting("forecaster", "FormRequestTrace", "TraceYear", ModuleTraceFile.TraceYear_RequestTraceFormProperty)
            End If
            DialogResult = DialogResult.OK
        Catch

            MyMsgBox("Bad entry for year value", MsgBoxStyle.Exclamation + MsgBoxStyle.OkOnly, "Forecaster", MessageBoxButtons.OK)

        End Try
    End Sub

    Private Sub FormRequestTrace_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try
            Me.Text = "Forecaster " & VersionCaption & " - Request Trace"
            If InDevEnv() Then
                Me.Height = 500
                CheckBox1.Visible = True
                If GetSetting("forecaster", "FormRequestTrace", "TaxLaw", "") = "True" Then
                    CheckBox1.Checked = True
                Else
                    CheckBox1.Checked = False
                End If
            Else
                ' Outside development the checkbox is hidden and unchecked, so OK always stores
                ' TaxLaw as False.
                Me.Height = 440
                CheckBox1.Checked = False
                CheckBox1.Visible = False
            End If
            ' The form is shown first so Focus on the year box can take effect. Setting Text also
            ' raises TextChanged, which runs EnableButtonOk.
            Show()
            TextBoxYear.Text = GetSetting("forecaster", "FormRequestTrace", "TraceYear", "")
            EnableButtonOk()
            TextBoxYear.SelectionStart = 0
            TextBoxYear.SelectionLength = 0

            TextBoxYear.Focus()
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, vbCritical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
End Class
