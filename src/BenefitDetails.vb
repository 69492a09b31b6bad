''' <summary>
''' Callers set and read these public fields directly, with no checks: two integers, three PlanItem
''' and two OwnerDetails references, a string and a decimal.
''' </summary>
Friend Class BenefitDetails
    Public TransCode As Integer
    Public CurrentYear As Integer
    Public SourceObject As PlanItem
    Public GrantorDetailsObject As OwnerDetails
    Public RecipientDetailsObject As OwnerDetails
    Public DestinationObject As PlanItem
    Public DeadPersonName As String
    Public DeadPersonObject As PlanItem
    Public TotalDeliveryAmount As Decimal
End Class
