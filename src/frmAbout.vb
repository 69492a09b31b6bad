Public Class frmAbout

    ''' <summary>
    ''' Any failure here is first passed to ExceptionManager.Publish, which logs it and shows its
    ''' own prompt, and is then shown again as a critical message box.
    ''' </summary>
    Private Sub formAbout_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        'Set up the dialog text at runtime according to the application's assembly information.  
        Try
            'Application title

            Text = "Forecaster " & VersionCaption

            ' Copies the owner's icon, so the dialog must be shown with an owner; otherwise
            ' Me.Owner is Nothing and the resulting error goes to the Catch handler.
            Icon = Me.Owner.Icon

            lblTitle.Text = "Retirement " & My.Application.Info.Title & " Program" & " - Version " & RevisionVersionCaption

            'Application web address
            lblWebAddress.Text = "http://www.garsaria.example"

            'Application copyright string
            lblCopyright.Text = My.Application.Info.Copyright & " All Rights Reserved."

            'Application description
            lblDescription.Text = ""
            lblDescription.Text &= "The Forecaster program assists you to organize and manage your retirement and estate planning."
            lblDescription.Text &= " Each Forecaster plan represents a set of assets whose future performance is simulated by the Forecaster program. By varying assumptions of parameters such as tax rates, inflation rates, rates of return, and legal arrangements such as trusts, you use the Forecaster program to zero in on the strategies to follow for achieving the best outcomes."

            '
            ' Show preview version expiration.
            '
            lblCodebase.Text = ""
            ' The notes are checked in order: an unexpired trial comes first and also adds " -
            ' Trial" to the title. If Expires is already past, the check falls through to the
            ' every-startup notice, and otherwise to the hint about checking for updates by hand.
            If Expires > Now Then
                lblTitle.Text &= " - Trial"
                Dim MsgStr As String = ""
                MsgStr &= "The license period for this trial version expires on " & Expires & "."
                MsgStr &= vbNewLine & "The program then must be replaced by a current version."
                MsgStr &= vbNewLine & "See Help/Trial Version Help... for more information."
                lblCodebase.Text = MsgStr
            ElseIf PhoneHomeEverySartup = True Then
                lblCodebase.Text = "NOTE: This program connects with the" & _
                vbNewLine & "Garsaria Web site at every startup" & _
                vbNewLine & "to check for a new version." & _
                vbNewLine & "See ""Help/Test For New Version...""" & _
                vbNewLine & "to change this option."
            Else
                lblCodebase.Text = "Use ""Help/Test For New Version...""" & vbNewLine & " to test for an available update."
            End If

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub

    Private Sub cmdOK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmdOK.Click

    End Sub

End Class
