' Declares the controls and state fields of a Windows Forms data-entry form and releases its
' designer components on disposal. The WithEvents fields let event handlers bind to the toolbar
' buttons, labels, rich text box and check box. The private fields hold values for one editing
' session, and the public Monte Carlo fields can be read or set from outside the form.
Imports System.ComponentModel

Partial Friend Class FormDataEntry
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        If disposing Then
            ' The components container can stay Nothing if no designer component needed one, so
            ' this check avoids disposing a null reference.
            If Not (components Is Nothing) Then
                components.Dispose()
            End If
        End If
        ' The base form is disposed whether or not disposing is True, so its window handle is
        ' released on both paths.
        MyBase.Dispose(disposing)
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Windows Form Designer
    Friend WithEvents Label34 As Label
    Friend WithEvents Label35 As Label
    Friend WithEvents Label36 As Label
    Friend WithEvents Label37 As Label
    Friend WithEvents MonteCarloToolStripButton As ToolStripButton
    Friend WithEvents Label1 As Label
    Friend WithEvents ToolStrip2 As ToolStrip
    Friend WithEvents CancelToolStripButton2 As ToolStripButton
    Friend WithEvents EditToolStripButton2 As ToolStripButton
    Friend WithEvents Panel4 As Panel
    Friend WithEvents DataEntryRichTextBox As RichTextBox
    Friend WithEvents Label55 As Label
    Friend WithEvents DecisionRulesToolStripButton As ToolStripButton
    Friend WithEvents ColaForIndexes As CheckBox

    ''' <summary>
    ''' The field initializer runs once per instance, so this value stays fixed for the form's
    ''' lifetime even if display settings change later.
    ''' </summary>
    Public xxlogPixel As Integer = ModuleSubRoutines.GetDPI()
    Private dpiAdjustement As Boolean = False
    Private ClosingByToolBarButton As Boolean
    Private MonteCarloSpecial As Boolean
    Private DecisionRulesSpecial As Boolean
    Private AdvancedDisplayOfSourceRanking As Boolean
    Private myObject As PlanItem
    Private NextStep As DataEntryStep
    Private DataEntryActionCode As Integer
    Private InitialEmptyForm As Boolean
    Private IrrevocableTrustIndex As Integer
    Private WithdrawIncomeOnlyIndex As Integer
    Private TransferIncomeOnlyAllowed As Boolean
    Private ShowTaxNormalDeferred As Boolean
    Private LabelPrompt As Label
    Private Panel2 As Panel
    Private DataEntryFieldDefArray As ModuleDataEntryRoutines.DataEntryFieldDefType()
    Public m_MonteCarloActionCode As Integer
    Public m_MonteCarloTarget As Decimal
    Public m_MonteCarloTrialTime As Single

    <DebuggerNonUserCode()>
    Public Sub New()
        InitializeComponent()
    End Sub

End Class
