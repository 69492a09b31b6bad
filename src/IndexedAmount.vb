''' <summary>
''' Works out an item's amount for a year, either fixed or compounded each year from a base amount.
''' </summary>
Module IndexedAmount
  ' --------------------------------------------------------------------
  Friend Function GetCurrentIndexedItemAmount(ByVal CurrentYear As Integer,
      ByRef myObject As PlanItem,
      ByVal theStartYear As Integer,
      ByVal thePeriodYears As Decimal,
      ByVal theSpecfiedAmount As Decimal,
      Optional ByVal doTrace As Boolean = True) As Decimal

    ' Note: we extend the coverage provided by thePeriodYears by an additional year so as to start the
    ' subsequent year's indexing amount in the year after the last year is fully paid.  In other words
    ' thePeriodYears is the count of full payment years but it is also the effective number of
    ' earlier initial indexes applied
    '
    ' Example: assume thePeriodYears = 10, theStartYear = 2003 so the last pay year is 2013,
    ' Then procesing in year 2015
    '  it is 2015-2003 = 12 > thePeriodYears of 10, so indexing has started for more than the 10 payment years.  
    '
    ' Bu within the pay years indexing is still active as well (only first time through if smoothing is controlling)
Dim ErrorPrefix As String = ""
Dim Colarate As Decimal
Dim IndexedValue As Decimal = 0.0
' myObject must sit two levels below the person whose Title names it in traces and messages; a
' missing Parent fails here.
Dim ThePerson As String = myObject.Parent.Parent.Title
Dim ThePlanItem As String = myObject.Parent.Title
Dim TheDetail As String = myObject.Title & "- " & ThePlanItem
Dim StartYearData As String = "Start year = " & theStartYear
Dim LastYearData As String = ""

    ' The last pay year is start + period - 1. With start 2003 and period 10 that is 2012, so 2013
    ' returns 0. A period of zero or less never expires. This returns before TraceOpened, so no
    ' TraceClosed is needed.
    If thePeriodYears > 0 AndAlso CurrentYear > (theStartYear + thePeriodYears) - 1 Then
      Return 0 ' no amount, this pay period has expired
    End If

    If TraceSwitchInstructionIndexing Then TraceOpened()

    ' The renamed label is also what GetRandomizedRate receives.
    If ThePlanItem = "Payins" Then ThePlanItem = "Costs"
    If ThePlanItem = "Payouts" Then ThePlanItem = "Withdrawals"
    If thePeriodYears > 0 Then LastYearData = "Last year = " & theStartYear + thePeriodYears - 1
    If doTrace Then
      Trace(CurrentYear, "------------- Current: " & ThePerson & " - " & ThePlanItem & " with possible indexing")
    End If
    If doTrace Then
      Trace(CurrentYear, TheDetail & ": " & StartYearData & " " & LastYearData)
    End If

    If myObject.IndexRate > 0 Or myObject.IndexedByCola Then ' indexing for this item is specified

      ' State carried on myObject is cleared when a run starts, or when the year goes backwards,
      ' so a base amount from an earlier pass is not compounded again.
      If CurrentYear = Parameters.PlanCalculationStartYear Or CurrentYear < myObject.LastIndexedYear Then
        ' Then we must have just started or restarted the calculation
        myObject.LastIndexedAmount = 0
        myObject.LastIndexedYear = 0
      End If
      ' An explicit IndexRate overrides COLA. Under Monte Carlo it is randomized only when
      ' ColaForIndexes is set, and a COLA-indexed item is never randomized here.
      If myObject.IndexRate > 0 Then
        Colarate = myObject.IndexRate
        If RunningMonteCarlo Then
          If Parameters.ColaForIndexes Then
            Colarate = GetRandomizedRate(CurrentYear, ThePlanItem, Colarate, False)
          End If
        End If
        If doTrace Then
          Trace(CurrentYear, myObject.Title & " " & ThePlanItem & " uses Specfied IndexRate = " & FormatPercent(myObject.IndexRate))
        End If
      ElseIf myObject.IndexedByCola Then
        Colarate = ThisYearCola
        If doTrace Then
          Trace(CurrentYear, myObject.Title & " " & ThePlanItem & " uses Current Cola IndexRate = " & FormatPercent(ThisYearCola))
        End If
      End If
      ' With PLANSTARTYEAR the base is set in the plan's first year whatever theStartYear is.
      If myObject.IndexStartYear = Constants.IndexingStartYear.PLANSTARTYEAR Then
        If CurrentYear = Parameters.PlanCalculationStartYear Then
          myObject.LastIndexedAmount = theSpecfiedAmount
          myObject.LastIndexedYear = CurrentYear
          If doTrace Then
            Trace(CurrentYear, myObject.Title & " " & ThePlanItem & " indexing started at plan's start year " & Parameters.PlanCalculationStartYear)
          End If
        End If
      Else
        If CurrentYear = theStartYear Then ' then we are starting with the first year
          myObject.LastIndexedAmount = theSpecfiedAmount
          myObject.LastIndexedYear = CurrentYear
          If doTrace Then
            Trace(CurrentYear, myObject.Title & " " & ThePlanItem & " indexing started at year " & theStartYear)
          End If
        ElseIf CurrentYear = Parameters.PlanCalculationStartYear AndAlso CurrentYear > theStartYear Then
          ' account for start of indexing of this item at some future point more than 1 year after the plan start.
          'Since indexing starting year (theStartYear) is > the current year (plan's start year) then item indexing must have been activated late 
          myObject.LastIndexedAmount = theSpecfiedAmount
          myObject.LastIndexedYear = CurrentYear
          If doTrace Then
            Trace(CurrentYear, myObject.Title & " " & ThePlanItem & " indexing scheduled to start at year " & theStartYear & " is late, just started now")
          End If

          If DoTestBaseSampleFiles Then
            Console.WriteLine("FAIL: start year of indexed item is earlier than the start year of the plan, Test: " & BaseSampleFileName)
          Else
            ErrorPrefix = ErrorPrefix & "The start year of " & theStartYear & " for a " & ThePerson & " " & ThePlanItem.TrimEnd("s"c)
            ErrorPrefix = ErrorPrefix & " is earlier than " & CurrentYear & ", the start of the plan."
            ErrorPrefix &= vbCrLf
            ErrorPrefix &= "So the starting amount is probably out of date also."
            ErrorPrefix &= vbCrLf
            ErrorPrefix &= "Please update both the starting year and amount to generate an updated result."
            ErrorPrefix &= " "
            UserErrorMsg(CurrentYear, ErrorPrefix, myObject, CalculationCancelled)
          End If
        End If
      End If


      ' Applies only one year's rate per call, however many years have passed since
      ' LastIndexedYear, so the call must be made every year for full compounding. For example,
      ' 10,000 at 3% gives 10,300, then 10,609. Rounding to whole dollars each year compounds the
      ' rounding.
      If (myObject.LastIndexedYear > 0) And (myObject.LastIndexedYear < CurrentYear) Then
        'Money grows only in its off years
        myObject.LastIndexedAmount = Math.Round(myObject.LastIndexedAmount * (1 + Colarate), 0)
        myObject.LastIndexedYear = CurrentYear
      End If
      ' Until a base amount is set, this is 0.
      IndexedValue = myObject.LastIndexedAmount
      If doTrace Then
        Trace(CurrentYear, ThePlanItem & " last Indexed Amount = " & _
        FormatDollars(IndexedValue, "###,###,###,##0"))
      End If
    Else 'no indexing specified
      'just return current value
      IndexedValue = theSpecfiedAmount
      If doTrace Then
        Trace(CurrentYear, myObject.Title & " " & ThePlanItem & _
            ", no Indexing: Fixed Amount = " & FormatDollars(IndexedValue, "###,###,###,##0"))
      End If
    End If ' whether or not we are indexing

    If TraceSwitchInstructionIndexing Then TraceClosed()
    Return IndexedValue
  End Function

End Module
