''' <summary>
''' Plain container of public fields with no behaviour: a giftee name, an insurance premium flag, a
''' TraceLines list and Decimal amounts, most kept in Grantor and JointGrantor pairs. Every Decimal
''' starts at zero, and TraceLines starts as an empty ArrayList.
''' </summary>
Public Class GiftDetails
    Public GifteeName As String
    Public InsurancePremiumGift As Boolean
    Public GifteeResultAmount As Decimal
    Public TraceLines As New ArrayList
    Public GrantorDeliveredAmount As Decimal
    Public JointGrantorDeliveredAmount As Decimal
    Public GrantorExcessGiftAmount As Decimal
    Public JointGrantorExcessGiftAmount As Decimal
    Public GrantorRecipientExclusionExceeded As Decimal
    Public GrantorUnifiedCreditExemptionExceeded As Decimal
    Public GrantorLifeTimeExclusionUsed As Decimal
    Public JointGrantorLifeTimeExclusionUsed As Decimal
    Public GrantorGiftTaxExclusionAmount As Decimal
    Public JointGrantorGiftTaxExclusionAmount As Decimal
    Public GrantorExcessGiftTaxAmount As Decimal
    Public JointGrantorExcessGiftTaxAmount As Decimal
    Public GrantorTaxAmount As Decimal
    Public JointGrantorTaxAmount As Decimal
End Class
