Option Explicit On
Option Strict On

Imports VB = Microsoft.VisualBasic


Module ExampleTimeShift
    'Prepare example file for display to the user
    'Make the saved plan start in the current year, and adjust all relative event dates to make them temporally correrect
    'Flag example invocation by appending "Example" to the plan description.

    Public ExampleTimeShiftActivated As Boolean = True

    Public Function DoExampleTimeShift(ByVal exampleFileName As String) As Boolean
        Try
            'Examples have not been updated for over a year. Make them temporally correct to avoid confusing the user.
            'Example temporal correctness is determined by saved-plan-date.
            'Assume that the date of the most recent example plan file is the date when all other example plan files 
            'were saved.

            'The basic plan timing parameters:
            '	PlanCalculationStartYear
            '	PlanPayoutStartYear
            '	SavedDate
            '	Title
            'Account Class
            '	PayoutStartYear = 2008 'Persists after tax type closure
            '	PeriodicPayoutSegmentCountNet = 1
            'Payout Class.
            'PayinSegment Class
            '	there is no date field in these three classes to update
            'Pensioneer Class
            '	BirthDate = ForecastCalculationStartYear - Me.Age() 'Retirees used does not change
            'PensionSource Class
            '	PensionStartYear()
            'PayoutRetireeSource Class
            '	all relative "Start Year" fields = year "True Retiree #" is replaced; not relevant because
            '		actual retiree replacement events span all examples; this parameter is 
            '		effectively a "do not exceed" year.
            '	FixedStartYear Class 	- to set fixed index year = base (NEEDS PARMS PROPERTY)

            'Compare the most recent SavedDate year (assuming this example is the one most recently saved)
            'with the system year. Adjust the statics according to the difference in years.

            Dim thisYear As Integer = Year(Now)
            Dim saveYear As Integer
            ' SavedDate is read as text: the part before the first space, then the third
            ' slash-separated field. For example, "6/15/2015 3:04:05 PM" gives 2015. A date with
            ' fewer than two slashes throws, and the Catch below reports the file and returns
            ' False.
            saveYear = CInt(ParametersCollection.Item(1).SavedDate.Split(" "c)(0).Split("/"c)(2))
            Dim planStartYear As String = CStr(ParametersCollection.Item(1).PlanCalculationStartYear)
            Dim yearDiff As Integer
            ' The shift is measured from the plan start year when the plan starts before the save
            ' year, and from the save year otherwise. Example with the current year 2024: plan
            ' start 2012 and saved 2015 gives 12; plan start 2016 and saved 2015 gives 9.
            If CDbl(planStartYear) < saveYear Then
                yearDiff = CInt(thisYear - CDbl(planStartYear))
            Else
                yearDiff = thisYear - saveYear
            End If
            If InStr(ParametersCollection.Item(1).Description, "Bush") > 0 Then
                'Apply to Bush Tax Package test examples only
                'The description property of the plan file name object is set to "" when the file has been updated
                'The description property of the plan file name object remains a valid 
                'description in all other example files.
                ParametersCollection.Item(1).Description = ""
                Console.WriteLine("Bush Bush Bush Bush")
                If DoTestBaseSampleFiles Then
                    Console.WriteLine("This plan file has been updated to remove Bush tax law references." + vbCrLf +
                      "Test: " + BaseSampleFileName)
                End If
            End If
            ' The description is cleared above before this check, so that edit stays even when no
            ' shift is done and False is returned.
            If yearDiff <= 0 Then Return False 'False indicates failure to do the calculation.

            If DoTestBaseSampleFiles Then
                Console.WriteLine("This plan file has been updated to time shift the years." + vbCrLf +
                                  "Test: " + BaseSampleFileName)
            End If

            'Calculate the number of years between the last-saved example plan and this year
            ParametersCollection.Item(1).SavedDate = Now.ToString

            'Add yearDiff to all static year properties, and relevant derived year properties and recalculate all
            If Parameters.PlanCalculationStartYear > 0 Then Parameters.PlanCalculationStartYear =
               CShort(Parameters.PlanCalculationStartYear + yearDiff)
            If Parameters.PlanPayoutStartYear > 0 Then Parameters.PlanPayoutStartYear =
               CShort(Parameters.PlanPayoutStartYear + yearDiff)

            Dim collection1 As PlanItem
            'Make the appropriate "year" changes for each account type and source rank collection 

            collection1 = Persons : For Each item1 As PlanItem In collection1.theCollection
                ' Birth dates move by the same whole years as the plan years, so ages in each
                ' shifted year stay the same. AddYears turns Feb 29 into Feb 28 when the target
                ' year is not a leap year.
                item1.BirthDate = item1.BirthDate.AddYears(yearDiff)
            Next
            collection1 = Annuities : For Each item1 As PlanItem In collection1.theCollection
                UpdateObjectCollections(item1, yearDiff)
            Next
            collection1 = Accounts : For Each item1 As PlanItem In collection1.theCollection
                UpdateObjectCollections(item1, yearDiff)
            Next
            collection1 = Insurances : For Each item1 As PlanItem In collection1.theCollection
                UpdateObjectCollections(item1, yearDiff)
            Next
            collection1 = IRAs : For Each item1 As PlanItem In collection1.theCollection
                UpdateObjectCollections(item1, yearDiff)
            Next
            collection1 = Pensions : For Each item1 As PlanItem In collection1.theCollection
                ' A pension has its own start year as well as its instruction collections, so both
                ' are shifted.
                If item1.PensionStartYear > 0 Then item1.PensionStartYear = CShort(item1.PensionStartYear + yearDiff)
                UpdateObjectCollections(item1, yearDiff)
            Next
            ' Plan-level parameter changes hang off the parameters item rather than off an
            ' account, so they are shifted here. Unlike the start years, a zero effective year is
            ' shifted too.
            collection1 = ParametersCollection.Item(1)
            If Not collection1.ParmChanges Is Nothing Then
                For Each item1 As PlanItem In collection1.ParmChanges.theCollection
                    item1.ParmChangeEffectiveYear = item1.ParmChangeEffectiveYear + yearDiff
                Next
            End If
            Return True 'True indicates succesful completion of the calculation
        Catch ex As System.Exception
            ' Execution stops here only in the development environment. Items shifted before the
            ' exception keep their new years, and False tells the caller the shift is incomplete.
            If InDevEnv() Then Stop
            'The example failed. Advise the user and do not save the updates as saved file.
            MyMsgBox(exampleFileName + vbCrLf + vbCrLf +
              "This example file may be corrupted. Don't save this file for use as your own plan.",
              MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Shifts every dated instruction owned by one plan item. Payins, Payouts, Transfers and
    ''' Deposits are used with no Nothing check, so each must exist, even if empty. SourceRanks and
    ''' ParmChanges may be Nothing.
    ''' </summary>
    Private Sub UpdateObjectCollections(ByVal myObject As PlanItem, ByVal shiftYears As Integer)
        'Update year fields in all machine events
        Dim collection2 As PlanItem
        collection2 = myObject.Payins
        UpdateInstructions(collection2, shiftYears)
        collection2 = myObject.Payouts
        UpdateInstructions(collection2, shiftYears)
        collection2 = myObject.Transfers
        UpdateInstructions(collection2, shiftYears)
        collection2 = myObject.Deposits
        UpdateInstructions(collection2, shiftYears)

        'Update source numbers
        If Not myObject.SourceRanks Is Nothing Then 'Not applicable (or permitted) for UCs; only present for bank accounts
            collection2 = myObject.SourceRanks
            For Each item1 As PlanItem In collection2.theCollection
                ' Source-rank years are shifted even when zero, unlike the start years in
                ' UpdateInstructions.
                item1.AssignedSourceRankYear = item1.AssignedSourceRankYear + shiftYears
            Next
        End If

        'Update ParmChange Year fields 
        If Not myObject.ParmChanges Is Nothing Then 'Not applicable (or permitted) for posted investment accounts (only present for posted bondaccounts)
            collection2 = myObject.ParmChanges
            For Each item2 As PlanItem In collection2.theCollection
                item2.ParmChangeEffectiveYear = item2.ParmChangeEffectiveYear + shiftYears
            Next
        End If
    End Sub

    ''' <summary>
    ''' An instruction may carry any of the four start years. Only those above zero move, so zero
    ''' keeps meaning "not set". There is no Try here, so a CShort overflow goes to the caller's
    ''' Catch.
    ''' </summary>
    Private Sub UpdateInstructions(ByVal collection2 As PlanItem, ByVal shiftYears As Integer)
        'If collection is type person then all of the differencing code will be safely bypassed

        For Each item2 As PlanItem In collection2.theCollection
            'Update all non-zero year values
            If item2.PayoutStartYear > 0 Then item2.PayoutStartYear = CShort(item2.PayoutStartYear + shiftYears)
            If item2.PayinStartYear > 0 Then item2.PayinStartYear = CShort(item2.PayinStartYear + shiftYears)
            If item2.TransferStartYear > 0 Then item2.TransferStartYear = CShort(item2.TransferStartYear + shiftYears)
            If item2.DepositStartYear > 0 Then item2.DepositStartYear = CShort(item2.DepositStartYear + shiftYears)
        Next
    End Sub

End Module
