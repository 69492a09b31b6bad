''' <summary>
''' Carries one pension payment's gross, tax and net amounts, success flag and owner.
''' </summary>
Public Class PensionIncome
    Friend Success As Boolean = False
    Friend CurrentPayment As Decimal = 0
    Friend TaxPayment As Decimal = 0
    Friend NetPayment As Decimal = 0
    Friend CurrentBeneficialOwner As String
End Class
