''' <summary>
''' One item/value pair, both held as text.
''' </summary>
Public Class WithdrawalAccountingRowData
    Private cItem As String
    Private cValue As String
    Public Property Item() As String
        Get
            Return cItem
        End Get
        Set(ByVal Value As String)
            cItem = Value
        End Set
    End Property
    Public Property Value() As String
        Get
            Return cValue
        End Get
        Set(ByVal Value As String)
            cValue = Value
        End Set
    End Property
    Public Sub New(ByVal xItem As String, ByVal xValue As String)
        cItem = xItem
        cValue = xValue
    End Sub
End Class

''' <summary>
''' Default decision-rule settings, with rates given as fractions: 0.99 is 99% and 0.2 is 20%.
''' </summary>
Public Class WithdrawalParameters
    Public DecisionRulesSuccessRate As Decimal 'Example: .99, range 0 to 1.
    Public DecisionRulesExceeds As Decimal  'Example: 0.2 Good year exceeds earnings target by this much
    Public DecisionRulesCut As Decimal  'Example: 0.10
    Public DecisionRulesFall As Decimal  'Example: 0.2 bad year exceeds earnings target by this much
    Public DecisionRulesRaise As Decimal  'Tracks "raise" for cola, default .1
    Public PreservationEnabled As Boolean
    Public ProsperityEnabled As Boolean
    Public FreezingEnabled As Boolean

    Public Sub New()
        DecisionRulesSuccessRate = 0.99D
        DecisionRulesExceeds = 0.2D
        DecisionRulesCut = 0.1D
        DecisionRulesFall = 0.2D
        DecisionRulesRaise = 0.1D
        ' All three rules start enabled.
        PreservationEnabled = True
        ProsperityEnabled = True
        FreezingEnabled = True
    End Sub

End Class
