''' <summary>
''' Holds one set of estate and death-tax figures as public, freely writable fields with no logic of
''' its own, so whatever code fills it decides how the totals relate. Every numeric field starts at
''' zero, and Name starts as Nothing. The fields cover asset amounts, unified-credit exemption
''' tracking, gift and withdrawal tax totals, and insurance, spousal and beneficiary bequest totals.
''' They also hold pending IRA and 457 amounts and a separate Summary block.
''' </summary>
Public Class DeathTaxData
    Public Name As String
    ''' <summary>
    ''' Starts False and is never set here, so callers must set it themselves.
    ''' </summary>
    Public TheLastDeath As Boolean = False
    Public PricipalCount As Integer = 0
    Public Annuities As Decimal = 0
    Public Accounts As Decimal = 0
    Public Insurances As Decimal = 0
    Public IRAs401ks As Decimal = 0
    ''' <summary>
    ''' This is a plain field. Nothing here keeps it equal to the sum of Annuities, Accounts,
    ''' Insurances and IRAs401ks, so whoever updates those must update it too.
    ''' </summary>
    Public TotalEstate As Decimal = 0
    ''' <summary>
    ''' This field and the other unified-credit fields without an initializer still start at zero,
    ''' the Decimal default.
    ''' </summary>
    Public UnifiedCreditTaxExemption As Decimal
    Public UnifiedCreditTaxExemptionSaved As Decimal = 0
    Public UnifiedCreditTaxExemptionBalance As Decimal
    Public UnifiedCreditTaxExemptionAfterGifts As Decimal
    Public UnifiedCreditTaxExemptionCredit As Decimal
    Public UnifiedCreditUsed As Decimal
    Public TheYearEndWithdrawalTaxAmount As Decimal = 0
    Public TotalIndividualGiftAmount As Decimal = 0
    Public TheYearEndExcessGiftAmount As Decimal = 0
    Public TotalExcessGiftAmount As Decimal = 0
    Public TotalExcessGiftTaxAmount As Decimal = 0
    Public TotalWithdrawalTaxAmount As Decimal = 0
    Public TotalInsurancePremiumGiftAmount As Decimal = 0
    Public TotalInsurancePremiumYearlyExcessAmount As Decimal = 0
    Public TotalInsurancePremiumUnifiedCreditExcessAmount As Decimal = 0
    Public TotalInsuranceBenefitsEstateTaxAmount As Decimal = 0
    Public TotalInsuranceBenefitsDeliveredAmount As Decimal = 0
    Public TotalInsuranceSpousalPayouts As Decimal = 0
    Public TotalNormalSpousalBequests As Decimal = 0
    Public TotalIraSpousalBequests As Decimal = 0
    Public TotalNormalSpousalBequestDeliveredAmount As Decimal = 0
    Public TotalIraSpousalBequestDeliveredAmount As Decimal = 0
    Public TotalNormalBeneficiaryBequests As Decimal = 0
    Public TotalNormalBeneficiaryEstateTax As Decimal = 0
    Public TotalNormalBeneficiaryIncomeTax As Decimal = 0
    Public TotalNormalBeneficiaryDeliveredAmount As Decimal = 0
    Public TotalIraBeneficiaryWithdrawals As Decimal = 0
    Public TotalIraBeneficiaryIncomeTax As Decimal = 0
    Public TotalIraBeneficiaryEstateTax As Decimal = 0
    Public TotalIraBeneficiaryDeliveredAmount As Decimal = 0
    ''' <summary>
    ''' The remaining and pending fields are independent of each other, and nothing derives one from
    ''' another.
    ''' </summary>
    Public IraValueRemaining As Decimal = 0
    Public IraTaxAmountPending As Decimal = 0
    Public Plan457ValueRemaining As Decimal = 0
    Public Plan457TaxAmountPending As Decimal = 0
    Public EstateValueRemaining As Decimal = 0
    Public TotalIncomeTaxes As Decimal = 0
    Public TotalEstateAmount As Decimal = 0
    Public ExcessEstateAmount As Decimal = 0
    Public ExcessEstateTaxAmount As Decimal = 0
    Public EffectiveEstateTaxRate As Decimal = 0
    Public TotalBequestAmount As Decimal = 0

    ''' <summary>
    ''' The Summary fields are separate values, and changing a matching non-summary field above does
    ''' not update them.
    ''' </summary>
    Public SummaryTotalEstate As Decimal = 0
    Public SummaryResidualEstate As Decimal = 0
    Public SummaryTotalSpousalBequests As Decimal = 0
    Public SummaryExcessEstateAmount As Decimal = 0
    Public SummaryExcessEstateTaxAmount As Decimal = 0
    Public SummaryIraTaxAmountPending As Decimal = 0
    Public SummaryTotalBequestAmount As Decimal = 0
    Public SummaryTotalGiftAmount As Decimal = 0 'LifeTime Excess Gifts
    Public SummaryTotalInsurancePremiumsPaid As Decimal = 0 'Lifetime Insurance Premiums
    Public SummaryTotalInsuranceDeliveredAmount As Decimal = 0
    Public SummaryTotalBenefits As Decimal = 0 'Lifetime Insurance Net Benefits
End Class
