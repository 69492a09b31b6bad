Partial Class FormDataEntry
    Inherits System.Windows.Forms.Form

    Private WithEvents DataGridView2 As DataGridView

    Public ReadOnly Property MonteCarloActionCode As Integer
        Get
            Return m_MonteCarloActionCode
        End Get
    End Property
    Public Property MonteCarloTarget As Decimal
        Set(value As Decimal)
            m_MonteCarloTarget = value
        End Set
        Get
            Return m_MonteCarloTarget
        End Get
    End Property
    ''' <summary>
    ''' The trial time can only be set from outside; there is no getter.
    ''' </summary>
    Public WriteOnly Property MonteCarloTrialTime As Single
        Set(value As Single)
            m_MonteCarloTrialTime = value
        End Set
    End Property


    '#****************************************************************************************************************
    '#Routine:   
    '#Purpose:   
    '#Code:         -Parameters
    '#              -Automatically added parameters to protect oldMdbDataTable.Rows
    '#Notes:        
    '#****************************************************************************************************************
    Public Sub InitializeDataEntryDialog(ByVal theDataEntryObject As PlanItem, Optional ByVal isMonteCarloSpecial As Boolean = False,
                                                                                          Optional ByVal isDecisionRulesSpecial As Boolean = False)

        ' This must be called before the form is shown, because Load reads these fields. A Nothing
        ' object fails when DataEntryDialog reads ObjectType.
        myObject = theDataEntryObject
        MonteCarloSpecial = isMonteCarloSpecial
        DecisionRulesSpecial = isDecisionRulesSpecial

    End Sub

    '#****************************************************************************************************************
    '#Routine:      FormDataEntry_Closing
    '#Purpose:      Who closed the dialog (program code or windows close button?
    '#Code:         -Parameters
    '#              -Automatically added parameters to protect oldMdbDataTable.Rows
    '#Notes:        
    '#****************************************************************************************************************
    Private Sub FormDataEntry_FormClosing(sender As Object, e As FormClosingEventArgs) Handles Me.FormClosing

        ' Any close not started by a toolbar button, such as the window's close box, is reported
        ' as Cancel. This replaces whatever DialogResult was set before.
        If Not ClosingByToolBarButton Then Me.DialogResult = DialogResult.Cancel

    End Sub

    Private Sub FormDataEntry_KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles Me.KeyUp

        If e.KeyCode = Keys.Escape Then

            ' Escape takes the same path as the Cancel button.
            CancelToolStripButton_Click(sender, e)

        End If

    End Sub

    '#****************************************************************************************************************
    '#Routine:      FormDataEntry_Load
    '#Purpose:      initialize form
    '#Code:         -Parameters
    '#              -Automatically added parameters to protect oldMdbDataTable.Rows
    '#Notes:        
    '#****************************************************************************************************************
    Private Sub FormDataEntry_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Try                                                             ' protect against any errors and inform the user

            dpiAdjustement = False                                      ' clear scaling adjustment flag for the form

            ' The base size is multiplied by the global scale factor. For example, a factor of 1.5
            ' gives 750 by 810.
            Me.Width = 500 * Globals.ScalePercentageHorizontal          ' minimum form size
            Me.Height = 540 * Globals.ScalePercentageVertical           ' minimum form size

            ' This sets the shared padding used when laying out data entry controls, scaled the
            ' same way as the form width.
            CONTROLPADDING = 250.0 * Globals.ScalePercentageHorizontal

            ' This requires the form to be shown with an owner. With no owner the error is caught
            ' by the general handler below.
            Me.Icon = Owner.Icon                                        ' add icon

            ' Routines that will initialize datagridview controls and call ResetDataControls
            ModuleDataEntryRoutines.RemoveDataEntryControls(Panel1)

            ' The form is shown and pending messages are processed, so the window is drawn before
            ' the first page is built.
            Me.Visible = True                                           ' draw the form now (this will reset the data controls)

            Application.DoEvents()

            ' If both flags are set, the Monte Carlo setup wins.
            If MonteCarloSpecial Then                                   ' the calling module has requested a MC setup, not a normal data entry

                NextStep = DataEntryStep.SETUPMONTECARLOPAGE

            ElseIf DecisionRulesSpecial Then

                NextStep = DataEntryStep.SETUPDECISIONRULESPAGE

            Else

                NextStep = DataEntryStep.SETUPPAGE1

            End If

            DataEntryDialog()                                           ' Let's start collecting data ** note the current object must be set

        Catch myFex As ForecasterException

            Dim myMessage As String = myFex.Message

            ' The inner error's message goes first, above the wrapper's message.
            If myFex.InnerException IsNot Nothing Then

                myMessage = myFex.InnerException.Message & vbNewLine & myMessage

            End If

            myMsgBox(myMessage)

        Catch myAppException As ApplicationException

            ExceptionManager.Publish(myAppException)

            ' The "1." and "2." tags show which handler caught the error.
            Call myMsgBox(myAppException.Message & vbCrLf & vbCrLf & "1. FormDataEntry_Load", MsgBoxStyle.Critical)

        Catch myException As Exception

            ExceptionManager.Publish(myException)

            Call myMsgBox(myException.Message & vbCrLf & vbCrLf & "2. FormDataEntry_Load", MsgBoxStyle.Critical)

        End Try

    End Sub

    '#****************************************************************************************************************
    '#Routine:      ResetDefaultControlProperties
    '#Purpose:      After changing control visibility properties we need to reset them before the dialog
    '#Code:         -Parameters
    '#              -Automatically added parameters to protect oldMdbDataTable.Rows
    '#Notes:        
    '#****************************************************************************************************************
    Private Sub ResetDefaultControlProperties()

        ' These are the visibility settings every normal page starts from. Special pages change
        ' them afterwards.
        Panel1.Visible = True
        Panel3.Visible = False
        FinishToolStripButton.Visible = True
        CancelToolStripButton.Visible = True
        BackToolStripButton.Visible = True
        MoreToolStripButton.Visible = True
        ToolStripSeparator1.Visible = False
        MonteCarloToolStripButton.Visible = False

    End Sub

    '#****************************************************************************************************************
    '#Routine:      DataEntryDialog
    '#Purpose:      The main routine for collecting data entry information
    '#              This routine controls subsequent screens

    '                We have collected the basic parameters for this object.
    '                This module will now delegate collecting information for each parameter in this order:
    '                   1) name, 
    '                   2) date, 
    '                   3) specifics, and 
    '                   4) variable starts
    '#Code:         -Parameters
    '#              -Automatically added parameters to protect oldMdbDataTable.Rows
    '#Notes:        
    '#****************************************************************************************************************
    Private Sub DataEntryDialog()

        Dim myAction As DataEntryAction                                         ' how should we handle this event?

        ' Response steps add var-start rows at run time. Resetting the controls here would hide
        ' the rows just added.
        If NextStep <> DataEntryStep.PROCESSRESPONSE4 And
           NextStep <> DataEntryStep.PROCESSMONTECARLORESPONSE And
           NextStep <> DataEntryStep.PROCESSDECISIONRULESRESPONSE Then          ' we dynamically add varstart rows and these end up in 'response' routines

            ResetDefaultControlProperties()

        End If

        ' Only WAITFORBUTTON and the fallback case turn this strip back on. CANCELLED and FINISHED
        ' close the dialog, and RECURSIVE re-enters this routine.
        ToolStrip1.Enabled = False                                              ' prevent clicks on toolstrip-1 before we finish processing a ts-2 button

        ' ** Routine that will seek out the specific data entry to use, in order of most common type first
        Select Case myObject.ObjectType                                         ' now that the generic parameters are collected, fill in the specifics

            Case "summary" : myAction = DataEntryForQuickBuild()

            Case "params" : myAction = DataEntryForParameters()

            Case "person" : myAction = DataEntryForPerson()

            Case "annuity" : myAction = DataEntryForAnnuity()

            Case "account" : myAction = DataEntryForAccount()

            Case "insurance" : myAction = DataEntryForInsurance()

            Case "ira" : myAction = DataEntryForIra()

            Case "pension" : myAction = DataEntryForPension()

            Case "beneficiary" : myAction = DataEntryForBeneficiary()

            Case "deposit" : myAction = DataEntryForDeposit()

            Case "cost" : myAction = DataEntryForPayin() ' For Main Routine

            Case "withdrawal" : myAction = DataEntryForPayout()

            Case "transfer" : myAction = DataEntryForTransfer()

            Case "parameterchange" : myAction = DataEntryForParameterChange()

            Case "plandescription" : myAction = DataEntryForDescription()

        End Select

        Select Case myAction

            Case DataEntryAction.CANCELLED

                ' The flag is set first for the same reason as the OK path, so that FormClosing
                ' leaves this result alone.
                ClosingByToolBarButton = True

                Me.DialogResult = DialogResult.Cancel

            Case DataEntryAction.FINISHED                                       ' execute any final tasks that may be required

                If myObject.ObjectType = "summary" Then                         ' finish QuickPlan adds additional default records for completeness

                    ' Default records are added before validation, so TestForInvalidInstructions
                    ' checks them too.
                    myObject.FinishQuickPlan()

                End If

                Dim myMessage As String = TestForInvalidInstructions(myObject)

                ' An empty message means the entries passed. Any text keeps the dialog open.
                If myMessage.Length > 0 Then

                    Call myMsgBox(myMessage, MsgBoxStyle.Critical)

                    ' Each failed check calls this routine again from page 1 inside the current
                    ' call. Repeated corrections therefore nest deeper calls.
                    NextStep = DataEntryStep.SETUPPAGE1                         ' start again from the first page

                    DataEntryDialog()                                           ' Let's try collecting data again (so the user can fix the problem)

                Else

                    ' This flag must be set before DialogResult. Setting DialogResult closes the
                    ' form, and FormClosing would otherwise turn OK into Cancel.
                    ClosingByToolBarButton = True

                    Me.DialogResult = DialogResult.OK

                End If

            Case DataEntryAction.RECURSIVE

                ' Every page that returns RECURSIVE adds one nested call until a different action
                ' ends the chain.
                DataEntryDialog()                                               ' call the data entry routine again until the user clicks 'done'

            Case DataEntryAction.WAITFORBUTTON

                ' The routine returns here and waits. The next toolbar click continues the dialog.
                ToolStrip1.Enabled = True                                       ' the user must click a toolstrip-1 button to proceed; don't leave them locked out

            Case Else

                ' This is reached for any action value not handled above. The strip is re-enabled
                ' so the user can still act.
                Call myMsgBox("Bad data action code '" & myAction & "' in ExitDataEntry routine")

                ToolStrip1.Enabled = True

        End Select

    End Sub

End Class
