''' <summary>
''' Groups the decimal amounts, each starting at zero, that make up one pie chart.
''' </summary>
Public Class PieChartDataPoints
	Public EstateTax As Decimal = 0
	Public EstateBequests As Decimal = 0
	Public ResidualEstate As Decimal = 0
	Public LifeTimeGifts As Decimal = 0
	Public InsurancePremiums As Decimal = 0
	Public InsurancePayouts As Decimal = 0
End Class
