''' <summary>
''' New-version alert dialog that returns the user's choice through DialogResult: Yes from
''' ButtonDownload, No from ButtonCancel and OK from ButtonOK.
''' </summary>
Public Class FormVersionUpdate

    Private Sub FormNotices_Load(sender As Object, e As EventArgs) Handles Me.Load
        Try


            ' If building the caption throws, the error is published and shown, and the form still
            ' opens.
            Me.Text = "Forecaster " & VersionCaption & " - New Version Alert"


        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub


    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click

        Me.DialogResult = System.Windows.Forms.DialogResult.No
    End Sub

    Private Sub ButtonDownload_Click(sender As Object, e As EventArgs) Handles ButtonDownload.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Yes

    End Sub

    Private Sub ButtonOK_Click(sender As Object, e As EventArgs) Handles ButtonOK.Click
        DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
End Class
