' Holds one year's set of financial-plan parameters, with -1 (or False) marking a value that was
' not given. An instance acts as running state carried from year to year. Clone copies a full
' source year into it. Revise lays only the set (non-negative) values of a sparse change record
' over it. Before either one copies, the running gift exclusion, unified credit exemption and
' living expense are grown by the index rates the instance already holds, unless FirstYear is set
' or inflation is turned off; CompareTo orders instances by EffectiveYear so change records can be
' sorted.
Option Explicit On

Public Class ParmChange : Implements IComparable

	''' <summary>
	''' -1 is the "not given" sentinel that Revise tests with &gt;= 0, so a change record can never
	''' pass a value of -1 or any other negative number through.
	''' </summary>
	Public EffectiveYear As Integer = - 1
	Public EarningsRate As Decimal = - 1
	Public FederalIncomeTax As Decimal = - 1
	Public StateIncomeTax As Decimal = - 1
	Public CapitalGainsTax As Decimal = - 1
	Public CapitalGainsTaxOverride As Boolean = False
	Public InflationRate As Decimal = - 1
	Public LivingExpenseAdjusted As Decimal = - 1
	Public LivingExpenseChangeDelta As Decimal = - 1
	Public LivingExpenseChangeFactor As Decimal = - 1
	Public IndividualYearlyGiftTaxExclusion As Decimal = - 1
	Public UnifiedCreditTaxExemption As Decimal = - 1
	Public YearlyGiftExclusionIndexRate As Decimal = - 1
	Public UnifiedCreditExemptionIndexRate As Decimal = - 1
	Public ExcessEstateTaxRate As Decimal = - 1
	Public ExcessGiftTaxRate As Decimal = - 1
	''' <summary>
	''' While True, Clone and Revise skip every inflation step for that call; both set it back to
	''' False at the end, so only one call is skipped.
	''' </summary>
	Public FirstYear As Boolean = False
	Public IgnoreNow As Boolean = False
	Public ParamCount As Integer = - 1
	Public IndividualYearlyGiftTaxExclusionLastChangeYear As Integer = - 1 'Last year the yearly gift exclusion was updated
	Public LifeTimeGiftTaxExclusion As Decimal = - 1
	Public Function CompareTo(ByVal obj As Object) As Integer _
		Implements IComparable.CompareTo
		' Nothing and objects of other types both fail this test and raise ArgumentException.
		If TypeOf obj Is ParmChange Then
			Dim CompareToObject As ParmChange = obj
			CompareTo = EffectiveYear.CompareTo(CompareToObject.EffectiveYear)
		Else
			Throw New ArgumentException("object is not a ParmChange")
		End If
	End Function
	''' <summary>
	''' Resets the numeric fields and CapitalGainsTaxOverride to their sentinels; FirstYear and
	''' IgnoreNow keep their values.
	''' </summary>
	Public Sub Clear()
		EffectiveYear = - 1
		EarningsRate = - 1
		FederalIncomeTax = - 1
		StateIncomeTax = - 1
		CapitalGainsTax = - 1
		CapitalGainsTaxOverride = False
		InflationRate = - 1
		LivingExpenseAdjusted = - 1
		LivingExpenseChangeDelta = - 1
		LivingExpenseChangeFactor = - 1
		IndividualYearlyGiftTaxExclusion = - 1
		LifeTimeGiftTaxExclusion = - 1
		UnifiedCreditTaxExemption = - 1
		YearlyGiftExclusionIndexRate = - 1
		UnifiedCreditExemptionIndexRate = - 1
		ExcessEstateTaxRate = - 1
		ExcessGiftTaxRate = - 1
		ParamCount = - 1
		IndividualYearlyGiftTaxExclusionLastChangeYear = - 1
	End Sub
	Public Sub Clone(ByVal SourceObject As ParmChange, Optional ByVal InflationApplied As Boolean = True)
		Dim UpdateInflationAdjustedExclusion As Boolean = False
		' The checks read this instance's own exclusion and rate, which still hold the prior
		' year's values because the rates are copied from the source only further down; when the
		' exclusion was raised, the source's exclusion and change year are not copied.
		If InflationApplied And IndividualYearlyGiftTaxExclusion >= 0 AndAlso YearlyGiftExclusionIndexRate >= 0 AndAlso Not FirstYear Then UpdateInflationAdjustedExclusion = InflateIndividualYearlyGiftTaxExclusion(SourceObject)
		If Not UpdateInflationAdjustedExclusion Then
			IndividualYearlyGiftTaxExclusion = SourceObject.IndividualYearlyGiftTaxExclusion
			IndividualYearlyGiftTaxExclusionLastChangeYear = SourceObject.IndividualYearlyGiftTaxExclusionLastChangeYear
		End If
		If InflationApplied And UnifiedCreditTaxExemption >= 0 AndAlso UnifiedCreditExemptionIndexRate >=0 AndAlso Not FirstYear Then
			' Example: 1,000,000 at an index rate of 0.02 becomes 1,020,000, rounded to whole
			' units.
			UnifiedCreditTaxExemption = Math.Round(UnifiedCreditTaxExemption * (1 + UnifiedCreditExemptionIndexRate), 0)
		Else
			UnifiedCreditTaxExemption = SourceObject.UnifiedCreditTaxExemption
		End If
		If InflationApplied And LivingExpenseAdjusted >= 0 AndAlso InflationRate >= 0 AndAlso Not FirstYear Then
			LivingExpenseAdjusted = Math.Round(LivingExpenseAdjusted * (1 + InflationRate), 0)
		Else
			LivingExpenseAdjusted = SourceObject.LivingExpenseAdjusted
		End If
		EffectiveYear = SourceObject.EffectiveYear
		EarningsRate = SourceObject.EarningsRate
		FederalIncomeTax = SourceObject.FederalIncomeTax
		StateIncomeTax = SourceObject.StateIncomeTax
		CapitalGainsTax = SourceObject.CapitalGainsTax
		ExcessEstateTaxRate = SourceObject.ExcessEstateTaxRate
		ExcessGiftTaxRate = SourceObject.ExcessGiftTaxRate
		InflationRate = SourceObject.InflationRate
		UnifiedCreditExemptionIndexRate = SourceObject.UnifiedCreditExemptionIndexRate
		YearlyGiftExclusionIndexRate = SourceObject.YearlyGiftExclusionIndexRate
		FirstYear = False
	End Sub
	''' <summary>
	''' Compounds the exclusion from the year it last changed and rounds the result down to a whole
	''' thousand, returning True only when that raises it.
	''' </summary>
	Private Function InflateIndividualYearlyGiftTaxExclusion(ByVal SourceObject As ParmChange) As Boolean
		Dim UpdateInflationAdjustedExclusion As Boolean = False
		Dim InfaltionAdjustedExclusionTemp As Decimal
		Dim YearsElapsed As Integer
		' Counting from the last actual change, not from the previous call, lets growth build up
		' across years in which rounding kept the value flat.
		YearsElapsed = SourceObject.EffectiveYear - IndividualYearlyGiftTaxExclusionLastChangeYear
		' Example: 14,000 at 0.03 over 2 years gives 14,852, floored to 14,000 and not kept; over
		' 3 years it gives 15,298, floored to 15,000 and kept.
		InfaltionAdjustedExclusionTemp = Fix(Math.Pow(1 + YearlyGiftExclusionIndexRate, YearsElapsed) * IndividualYearlyGiftTaxExclusion)
		InfaltionAdjustedExclusionTemp = InfaltionAdjustedExclusionTemp / 1000
		InfaltionAdjustedExclusionTemp = Math.Floor(InfaltionAdjustedExclusionTemp)
		InfaltionAdjustedExclusionTemp = InfaltionAdjustedExclusionTemp * 1000
		' Only a strict increase is stored, so the exclusion never falls and the change year moves
		' only when the rounded value grows.
		If IndividualYearlyGiftTaxExclusion < InfaltionAdjustedExclusionTemp Then
			IndividualYearlyGiftTaxExclusion = InfaltionAdjustedExclusionTemp
			IndividualYearlyGiftTaxExclusionLastChangeYear = SourceObject.EffectiveYear
			UpdateInflationAdjustedExclusion = True
		End If
		InflateIndividualYearlyGiftTaxExclusion = UpdateInflationAdjustedExclusion
	End Function
	Public Sub Revise(ByVal SourceObject As ParmChange, Optional ByVal InflationApplied As Boolean = True)
		' The returned flag is not needed here, because the source values below overwrite only
		' when set, so an inflated exclusion stays unless the source gives a new one.
		If InflationApplied And IndividualYearlyGiftTaxExclusion >= 0 AndAlso YearlyGiftExclusionIndexRate >= 0 AndAlso Not FirstYear Then InflateIndividualYearlyGiftTaxExclusion(SourceObject)
		If InflationApplied And UnifiedCreditTaxExemption >= 0 AndAlso UnifiedCreditExemptionIndexRate >= 0 AndAlso Not FirstYear Then UnifiedCreditTaxExemption = Math.Round(UnifiedCreditTaxExemption * (1 + UnifiedCreditExemptionIndexRate), 0)
		If InflationApplied AndAlso LivingExpenseAdjusted >= 0 AndAlso InflationRate >= 0 AndAlso Not FirstYear Then
			LivingExpenseAdjusted = Math.Round(LivingExpenseAdjusted * (1 + InflationRate), 0)
		End If
		' An absolute living expense from the source replaces the inflated value; a delta or
		' factor below is then applied to whichever value remains.
		If SourceObject.LivingExpenseAdjusted >= 0 Then
			LivingExpenseAdjusted = SourceObject.LivingExpenseAdjusted
		End If
		If SourceObject.EffectiveYear >= 0 Then EffectiveYear = SourceObject.EffectiveYear
		If SourceObject.EarningsRate >= 0 Then EarningsRate = SourceObject.EarningsRate
		If SourceObject.FederalIncomeTax >= 0 Then FederalIncomeTax = SourceObject.FederalIncomeTax
		If SourceObject.StateIncomeTax >= 0 Then StateIncomeTax = SourceObject.StateIncomeTax
		If SourceObject.CapitalGainsTax >= 0 Then CapitalGainsTax = SourceObject.CapitalGainsTax
		If SourceObject.ExcessEstateTaxRate >= 0 Then ExcessEstateTaxRate = SourceObject.ExcessEstateTaxRate
		If SourceObject.ExcessGiftTaxRate >= 0 Then ExcessGiftTaxRate = SourceObject.ExcessGiftTaxRate
		If SourceObject.IndividualYearlyGiftTaxExclusion >= 0 Then
			IndividualYearlyGiftTaxExclusion = SourceObject.IndividualYearlyGiftTaxExclusion
			' Setting the exclusion restarts the compounding base at the source's year.
			IndividualYearlyGiftTaxExclusionLastChangeYear = SourceObject.EffectiveYear
		End If
		If SourceObject.UnifiedCreditTaxExemption >= 0 Then UnifiedCreditTaxExemption = SourceObject.UnifiedCreditTaxExemption
		' Only one adjustment applies: a positive delta first, then a delta below -1 if it leaves
		' the expense non-negative, else the factor. Example: expense 50,000 with delta -60,000
		' fails the second test and falls through to the factor if one is set; a delta from -1 up
		' to 0 is never added.
		If SourceObject.LivingExpenseChangeDelta > 0 Then
			LivingExpenseAdjusted = LivingExpenseAdjusted + SourceObject.LivingExpenseChangeDelta
		ElseIf SourceObject.LivingExpenseChangeDelta < - 1 AndAlso (LivingExpenseAdjusted + SourceObject.LivingExpenseChangeDelta) >= 0 Then
			LivingExpenseAdjusted = LivingExpenseAdjusted + SourceObject.LivingExpenseChangeDelta
		ElseIf SourceObject.LivingExpenseChangeFactor >= 0 AndAlso LivingExpenseAdjusted >= 0 Then
			LivingExpenseAdjusted = Math.Round(LivingExpenseAdjusted * SourceObject.LivingExpenseChangeFactor, 0)
		End If
		' Rates are taken over only after the inflation steps above, so a new rate first affects
		' the following call.
		If SourceObject.YearlyGiftExclusionIndexRate >= 0 Then YearlyGiftExclusionIndexRate = SourceObject.YearlyGiftExclusionIndexRate
		If SourceObject.UnifiedCreditExemptionIndexRate >=0 Then UnifiedCreditExemptionIndexRate = SourceObject.UnifiedCreditExemptionIndexRate
		If SourceObject.InflationRate >= 0 Then InflationRate = SourceObject.InflationRate
		FirstYear = False
	End Sub
End Class
