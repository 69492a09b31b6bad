' Lets the user pick what to print for one PlanItem, then passes that item and the form itself to
' PrintManager.PrintThisRequest. The caller must set ForecasterObject and show the form with an
' owner, since Load copies the owner's icon. The Print button stays disabled until a content check
' box is ticked, and CheckBox5 switches it between printing and previewing.
Imports System.Drawing.Printing
Imports System.Data.DataTable
Imports System.Deployment.Application
Imports System.Runtime.InteropServices
Imports System.Xml.XPath

Partial Friend Class FormPrint
    Inherits System.Windows.Forms.Form

    Private m_ForecasterObject As PlanItem
    Public Property ForecasterObject() As PlanItem
        Get
            Return m_ForecasterObject
        End Get
        Set(ByVal value As PlanItem)
            m_ForecasterObject = value
        End Set
    End Property

    Private Sub FormPrint_FormClosed(ByVal sender As System.Object, ByVal e As System.Windows.Forms.FormClosedEventArgs) Handles Me.FormClosed
        ' The preview choice is saved as "True" or "False" under forecaster, PrintOptions,
        ' Preview.
        SaveSetting(AppName:="forecaster", Section:="PrintOptions", Key:="Preview", Setting:=CStr(CheckBox5.Checked))
        ' Any close other than a successful print reports Cancel.
        If (Me.DialogResult <> Windows.Forms.DialogResult.OK) Then
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End If
    End Sub

    Private Sub FormPrint_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Icon = Me.Owner.Icon
        Me.ButtonPrint.Enabled = False
    End Sub

    Private Sub CheckBox_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBox1.Click, CheckBox2.Click, _
                CheckBox3.Click, CheckBox4.Click, CheckBox5.Click, CheckBox8.Click, CheckBox9.Click
        ' CheckBox5 is left out because it picks print or preview rather than content.
        If (CheckBox1.Checked = True OrElse CheckBox2.Checked = True OrElse _
            CheckBox3.Checked = True OrElse CheckBox4.Checked = True OrElse _
            CheckBox8.Checked = True OrElse CheckBox9.Checked) Then
            Me.ButtonPrint.Enabled = True
        Else
            Me.ButtonPrint.Enabled = False
        End If
        ' CheckBox6 is only usable while CheckBox2 is ticked.
        If (CheckBox2.Checked = True) Then
            Me.CheckBox6.Enabled = True
        Else
            Me.CheckBox6.Enabled = False
        End If
        If (CheckBox5.Checked = True) Then
            ButtonPrint.Text = "Preview"
        Else
            ButtonPrint.Text = "Print"
        End If
    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        Me.DialogResult = Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub ButtonPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPrint.Click
        ' On OK the dialog closes with OK; otherwise it stays open and Cancel becomes Close, so
        ' the user can retry or leave.
        If (PrintManager.PrintThisRequest(Me.m_ForecasterObject, Me) = Windows.Forms.DialogResult.OK) Then
            Me.DialogResult = Windows.Forms.DialogResult.OK
        Else
            Me.ButtonCancel.Text = "Close"
        End If
    End Sub

End Class
