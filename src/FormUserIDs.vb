''' <summary>
''' Lets principals in the Manager or BuiltIn\Administrators role view and edit user accounts in a
''' grid. On load, the file at UserFileNamePath is read whole, passed through
''' Garsaria.Security.DecodeString and parsed as XML into dsUsers. The first table of dsUsers is
''' bound to dgUsers. Saving reverses that path through GetXml and EncodeString. Button1 starts
''' disabled and is enabled only after a cell edit ends or a row is removed.
''' </summary>
Public Class FormUserIDs


    ''' <summary>
    ''' Filled by the Load handler and serialized by Button1_Click, so grid edits reach the file
    ''' through this DataSet.
    ''' </summary>
    Dim dsUsers As New DataSet

    Private Sub FormUserIDs_Load(sender As Object, e As EventArgs) Handles Me.Load
        If (Not Me.Owner Is Nothing) Then Me.Icon = Me.Owner.Icon
        Me.Text = "Forecaster - User Names and Passwords"
        Label1.Text = "Blanks in table are valid user name and password"
        Me.dgUsers.ColumnHeadersDefaultCellStyle.BackColor = Color.BurlyWood
        ' Either role grants access; otherwise dsUsers stays empty and the grid is never bound.
        If System.Threading.Thread.CurrentPrincipal.IsInRole("Manager") = True Or System.Threading.Thread.CurrentPrincipal.IsInRole("BuiltIn\Administrators") = True Then
            Dim fsUser As New System.IO.StreamReader(UserFileNamePath)
            Dim strUsers As String = ""
            strUsers = fsUser.ReadToEnd
            fsUser.Close()
            strUsers = Garsaria.Security.DecodeString(strUsers)
            dsUsers.ReadXml((New System.IO.StringReader(strUsers)))
            With dgUsers
                .Text = "User Accounts"
                .DataSource = dsUsers.Tables(0)
            End With
            Button1.Enabled = False
        Else
            Button1.Enabled = False
            MyMsgBox("You must be a member of the Manager or Administrator's roles to view username and password information", MsgBoxStyle.Exclamation, "Insufficient Permissions", MessageBoxButtons.OK)
        End If


    End Sub

    Private Sub Button1_Click(sender As Object, e As EventArgs) Handles Button1.Click
        ' save and close
        Dim strUsers As String = ""
        strUsers = dsUsers.GetXml
        Dim fsUser As New System.IO.StreamWriter(UserFileNamePath)
        strUsers = Garsaria.Security.EncodeString(strUsers)
        fsUser.Write(strUsers)
        fsUser.Close()
        Me.Close()

    End Sub

    Private Sub Button2_Click(sender As Object, e As EventArgs) Handles Button2.Click
        'close
        Me.Close()

    End Sub

    Private Sub dgUsers_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgUsers.CellEndEdit
        Button1.Enabled = True

    End Sub

    Private Sub dgUsers_RowsDeleted(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgUsers.RowsRemoved
        Button1.Enabled = True
    End Sub
End Class
