Option Strict Off
Option Explicit On

Friend Module ModuleLifeExpectancyArrays

    ''' <summary>
    ''' BestGuessLifeExpectancy and the two IRA tables that BuildLifeExpectancyArrays fills are
    ''' indexed by the bound constants. Any index below a lower bound is never assigned and stays
    ''' zero.
    ''' </summary>
    Public BestGuessLifeExpectancy() As Decimal
    Public IRAsSingleLifeExpectancy() As Decimal
    Public IRAsNonSpouseLifeExpectancy() As Decimal
    Public IRAsWithSpouseLifeExpectancy(3, 3) As Decimal

	Public Sub BuildLifeExpectancyArrays()

		Dim wStrings() As String
		Dim wValues As Integer
        Dim wInteger As Integer
        Dim wRow As Integer
        Dim wCol As Integer
		
		' The data strings and the bounds used below are read only after this call.
		Call Garsaria.ModuleGovRulesData.InitializeStrings()

		
		' wValues walks the split pieces from 0, while wInteger starts at the lower bound. So
		' piece k lands at index lowerBound + k; with a lower bound of 5, piece 0 fills index 5.
		ReDim BestGuessLifeExpectancy(BGLEUpperBound)
		wStrings = Split(BGLEData, ",")
		wValues = 0
		For wInteger = BGLELowerBound To BGLEUpperBound
            ' AllowDecimalPoint alone rejects signs, surrounding spaces and group separators, and
            ' it uses the current culture's decimal separator. CDec in the other two tables
            ' accepts more forms.
            BestGuessLifeExpectancy(wInteger) = Decimal.Parse(wStrings(wValues), System.Globalization.NumberStyles.AllowDecimalPoint)
			wValues = wValues + 1
		Next 
		
		ReDim IRAsSingleLifeExpectancy(SLEUpperBound)
		wStrings = Split(SLEData, ",")
		wValues = 0
		For wInteger = SLELowerBound To SLEUpperBound
			IRAsSingleLifeExpectancy(wInteger) = CDec(wStrings(wValues))
			wValues = wValues + 1
		Next 
		
		ReDim IRAsWithSpouseLifeExpectancy(WSLERowUpperBound, WSLEColUpperBound)
		For wRow = WSLERowLowerBound To WSLERowUpperBound
			' Each row has its own comma-separated string, and its pieces fill the columns from
			' the column lower bound onward.
			wStrings = Split(WSLErows(wRow), ",")
			wValues = 0
			For wCol = WSLEColLowerBound To WSLEColUpperBound
				IRAsWithSpouseLifeExpectancy(wRow, wCol) = CDec(wStrings(wValues))
				wValues = wValues + 1
			Next 
		Next 
	End Sub
End Module
