#Region "Option Statements"
Option Explicit On
Option Infer Off
Option Strict On
#End Region

#Region "Imports Statements"
Imports ChartFX.WinForms
Imports System.Deployment.Application
Imports System.Drawing.Printing
Imports System.Data.OleDb
Imports System.Math
Imports System.Decimal
Imports system.xml
#End Region

Partial Class PlanItem : Implements IComparable

#Region "PlanItem Declarations"
    ' Collection (always), Account, Beneficiary, Deposit, Transfer, Payin, Cost, Payout, ParameterChange, or ParamList

    ' every collection, any of which will be a "child" of every object; i.e. parameters collection, the beneficiaries
    ' collection, the deposits collection, the transfers collection, the payins collection, the payouts collection, the 
    ' ParameterChanges collection, the AssignedSourceRanks collection, or a OwnerDetails collection.
    ' Each object has a CollectionType member, but among themselves, their collection can have as many CollectionType's as there 
    ' are ChildCollections, which currently is one (instead of sharing the same string prefix, they could share the same property)
    ' among themselves.

    'If this is a participating planitem, you need a Beneficiaries collection member

    'If this is a participating planitem, you need a Payins collection member

    'If this is a participating planitem, you need a Payouts collection member

    'If this is a participating planitem, you need a Transfers collection member

    'If this is a participating planitem, you need a Deposits collection member
#End Region

#Region "Helper Methods"
    ''' <summary>
    ''' Maps this item to the XML element name for its collection. Only "collection" objects are
    ''' translated through CollectionType; every other object returns its own ObjectType.
    ''' </summary>
    Public Function GetXmlNodeText() As String
        ' The Case labels are lowercase and compared as exact strings, so ObjectType and
        ' CollectionType must hold lowercase keys or nothing matches.
        Select Case ObjectType
            Case "collection"
                Select Case CollectionType
                    Case "account"
                        Return "Accounts"
                    Case "annuity"
                        Return "Annuities"
                    Case "insurance"
                        Return "Insurances"
                    Case "ira"
                        Return "IRAs"
                    Case "pension"
                        Return "Pensions"
                    Case "person"
                        Return "Persons"
                    Case "params"
                        Return "Parameters"
                    Case "beneficiary"
                        Return "Beneficiaries"
                    Case "transfer"
                        Return "Transfers"
                    Case "deposit"
                        Return "Deposits"
                    ' The type keys do not always match the element names: "cost" gives Payins and
                    ' "withdrawal" gives Payouts.
                    Case "cost"
                        Return "Payins"
                    Case "withdrawal"
                        Return "Payouts"
                    Case "parameterchange"
                        Return "ParameterChanges"
                    Case "assignedsourcerank"
                        Return "AssignedSourceRanks"
                End Select
                ' A collection whose CollectionType is not listed gives an empty string rather
                ' than an error.
                Return ""
            Case Else : '(IRA, Pension, Annuity, Person, OwnerDetails, Beneficiary, Deposit, Transfer, Payin, Payout, ParameterChange, AssignedSourceRank)
                ' Non-collection objects use their type key unchanged as the node text.
                Return ObjectType
        End Select
    End Function
#End Region

#Region "Shared By InputOutput & ObjectRoutines OnNewMenuMain & ProjectionMain object:planitem specific Properties and Methods"

    ''' <summary>
    ''' Sets the button fields for this item, then lays out the toolbar. An ObjectType with no Case
    ''' here leaves the toolbar untouched.
    ''' </summary>
    Public Sub ConfigureToolStrip(ByRef myToolStrip As ToolStrip)
        Select Case Me.ObjectType
            Case "summary"
                ' A new plan offers two entry paths, quick start or detailed entry. An existing
                ' plan only offers to edit its description.
                If IsVirginPlan() Then
                    Me.ToolStripButtonCount = 2

                    Me.ToolTipText1 = "Quickly Build An Initial Forecaster Plan"
                    Me.ToolStripButtonText1 = "Quick Start A Plan"
                    Me.ToolStripButtonImage1 = My.Resources.EasyQuickForecast36

                    Me.ToolTipText2 = "Specify The Detailed Forecaster Plan"
                    Me.ToolStripButtonText2 = "Specify Plan Details"
                    Me.ToolStripButtonImage2 = My.Resources.SpecifyParameters36
                Else
                    Me.ToolStripButtonCount = 1

                    Me.ToolTipText1 = "Edit The Plan's Description"
                    Me.ToolStripButtonText1 = "Edit Plan's Description"
                    Me.ToolStripButtonImage1 = My.Resources.EditParameters36
                End If

                ' Called after the button fields are assigned, because this item is passed to the
                ' setup routine.
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)

            Case "annuity"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
            Case "account"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)

                'Trap for more than two owners 
                If ThirdPartyOwnerError(Me) Then Exit Sub

                'get owner details
                Dim oosd As OwnerDetails = ReturnOwnerDetailObject(Me, True)

                'disable all but modify buttons IF owner is a child
                If Not oosd.OwnerIsASpouse Or oosd.OwnerIsIrrevocableTrust Or oosd.OwnerIs3rdParty Then myToolStrip.Items(5).Enabled = False

            Case "insurance"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
                'get owner details
                Dim oosd As OwnerDetails = ReturnOwnerDetailObject(Me, True)

                'disable all but modify buttons IF owner is a child
                If Not oosd.OwnerIsASpouse Or oosd.OwnerIsIrrevocableTrust Or oosd.OwnerIs3rdParty Then
                    myToolStrip.Items.Item(2).Enabled = False
                    myToolStrip.Items.Item(3).Enabled = False
                    myToolStrip.Items.Item(4).Enabled = False
                    myToolStrip.Items.Item(5).Enabled = False
                End If
            Case "ira"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
                ' Disabling works on the buttons by index. It must come after
                ' SetupToolStripButtons, and index 5 assumes the layout that routine produces.
                myToolStrip.Items.Item(5).Enabled = False
            Case "pension"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
                ' Pensions always lose buttons 2 through 5. Insurance loses the same buttons only
                ' for a non-spouse, trust or third-party owner.
                myToolStrip.Items.Item(2).Enabled = False
                myToolStrip.Items.Item(3).Enabled = False
                myToolStrip.Items.Item(4).Enabled = False
                myToolStrip.Items.Item(5).Enabled = False
            Case "person"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
            Case "params"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
            ' Result views skip toolbar setup entirely.
            Case "planresults" : Exit Select
            Case "montecarloresults" : Exit Select
            Case "beneficiary"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
            Case "transfer"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
            Case "deposit"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
            Case "cost"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
            Case "withdrawal"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
            Case "parameterchange"
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
            Case "collection"
                Select Case Me.CollectionType
                    Case "params"
                        ' An empty parameters collection asks for entry. One with at least one
                        ' item offers editing. myCollection must be set before this runs.
                        If Me.myCollection.Count = 0 Then
                            Me.ToolTipText1 = "Enter Your Retirement Parameters"
                            Me.ToolStripButtonText1 = "Enter Parameters"
                            Me.ToolStripButtonImage1 = My.Resources.SpecifyParameters36
                        Else
                            Me.ToolTipText1 = "Edit Your Global Retirement Plan Parameters"
                            Me.ToolStripButtonText1 = "Edit Global Plan Parameters"
                            Me.ToolStripButtonImage1 = My.Resources.EditParameters36
                        End If
                End Select
                ' For other collection types, the button fields keep whatever values they already
                ' held.
                Call ObjectRoutines.SetupToolStripButtons(Me, myToolStrip)
        End Select
    End Sub
#End Region

End Class
