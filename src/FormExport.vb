' Lets the user choose what to export for one plan item: the tree-node item if one was set,
' otherwise the active-window item. Load decides whether a sixth, dependent checkbox appears and
' what it says. Export stays disabled until one of five checkboxes is ticked, and then the form is
' handed to ExportManager. The caller must set TreeNodeObject or ActiveWindowObject and show the
' form with an Owner, because Load reads both.
Option Strict On
Option Explicit On


Friend Class FormExport
    ' Export selected items.  
    Private m_TreeNodeObject As PlanItem
    Private m_ActiveWindowObject As PlanItem

    ''' <summary>
    ''' Fixed once in Load; a non-Nothing TreeNodeObject takes precedence over ActiveWindowObject.
    ''' </summary>
    Private TargetWindowObject As PlanItem

    Public Property TreeNodeObject As PlanItem
        Get
            Return m_TreeNodeObject
        End Get
        Set(value As PlanItem)
            m_TreeNodeObject = value
        End Set
    End Property

    Public Property ActiveWindowObject As PlanItem
        Get
            Return m_ActiveWindowObject
        End Get
        Set(value As PlanItem)
            m_ActiveWindowObject = value
        End Set
    End Property

    Private Sub FormExport_FormClosed(sender As Object, e As System.Windows.Forms.FormClosedEventArgs) Handles MyBase.FormClosed

        ' Any close that Export did not set to OK, such as the title-bar close button, reports
        ' Cancel.
        If Me.DialogResult <> Windows.Forms.DialogResult.OK Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub FormExport_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        Me.Icon = Me.Owner.Icon
        Me.ButtonExport.Enabled = False

        If Me.m_TreeNodeObject IsNot Nothing Then
            Me.TargetWindowObject = Me.m_TreeNodeObject
        Else
            Me.TargetWindowObject = Me.m_ActiveWindowObject
        End If


        With Me.TargetWindowObject
            ' Compared by reference with the first parameters item, which only offers CheckBox6
            ' when it holds parameter changes.
            If Me.TargetWindowObject Is ObjectRoutines.ParametersCollection.Item(1) Then
                Me.CheckBox6.Visible = False
                If .ParmChanges.Count > 0 Then
                    Me.CheckBox6.Visible = True
                    ' Starts disabled in every branch; CheckBox_Click enables it only while
                    ' CheckBox2 is checked.
                    Me.CheckBox6.Enabled = False
                    Me.CheckBox6.Text = "With Param Changes Also"
                End If

            ElseIf .HasInstructions AndAlso
                   (.ParmChanges.Count > 0 OrElse
                   .Transfers.Count > 0 OrElse
                   .Deposits.Count > 0 OrElse
                   .Beneficiaries.Count > 0 OrElse
                   .Payins.Count > 0 OrElse
                   .Payouts.Count > 0) Then

                Me.CheckBox6.Visible = True
                Me.CheckBox6.Enabled = False
                Me.CheckBox6.Text = "With Instructions Also"

            ' For example, a non-params collection titled "Loans" with 3 items shows "With Loans
            ' Also".
            ElseIf .ObjectType = "collection" AndAlso
                   .Count > 0 AndAlso .CollectionType <> "params" Then
                Me.CheckBox6.Visible = True
                Me.CheckBox6.Enabled = False
                Me.CheckBox6.Text = "With " & .Title & " Also"

            Else
                Me.CheckBox6.Visible = False
            End If
        End With
    End Sub

    Private Sub CheckBox_Click(sender As Object, e As EventArgs) Handles CheckBox1.Click, CheckBox2.Click, CheckBox3.Click, CheckBox4.Click, CheckBox5.Click
        If Me.CheckBox1.Checked OrElse
           Me.CheckBox2.Checked OrElse
           Me.CheckBox3.Checked OrElse
           Me.CheckBox4.Checked OrElse
           Me.CheckBox5.Checked Then
            Me.ButtonExport.Enabled = True
        Else
            Me.ButtonExport.Enabled = False
        End If

        ' Keeps CheckBox6 tied to CheckBox2, clearing it when CheckBox2 is unticked so it is never
        ' checked alone.
        If Me.CheckBox2.Checked Then
            Me.CheckBox6.Enabled = True
        Else
            Me.CheckBox6.Checked = False
            Me.CheckBox6.Enabled = False
        End If
    End Sub

    Private Sub ButtonCancel_Click(sender As Object, e As EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ButtonExport_Click(sender As Object, e As EventArgs) Handles ButtonExport.Click

        ' The export reads this form's state; if the call throws, DialogResult is not set to OK.
        ExportManager.ExportThisRequest(Me)

        Me.DialogResult = Windows.Forms.DialogResult.OK
    End Sub

End Class
