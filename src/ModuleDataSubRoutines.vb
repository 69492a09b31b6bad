Option Compare Binary
Option Explicit On

Module ModuleDataSubRoutines

#Region "Specialized Accessors"

    ''' <summary>
    ''' The default pattern gives whole dollars with group separators, so 1234567.89 becomes
    ''' "1,234,568".
    ''' </summary>
    Friend Function FormatDollars(ByVal DollarValue As Decimal, _
                                  Optional ByVal FormatString As String = "###,###,###,##0") As String
        Return Format(DollarValue, FormatString)
    End Function

    Public Sub ClearAllPersonsTaxData()
        'Part of the initialization precedure.
        'Called once at the start of a forecast.
        '
        'Establishes tables to accumulate federal plus combined-state
        'death tax values.

        If Not InDevEnv() Then On Error Resume Next 'Ignore errors and skip.
        'This can speed up a long calculation in the final version.

        Dim Persons As PlanItem
        Dim Person As PlanItem
        Dim NumPrincipals As Integer

        ' Counted with CountLiveOnly False, so every principal is included regardless of its Dead
        ' flag.
        NumPrincipals = CountPrincipals()

        Calculation.TotalAfterTaxInsurancePayouts = 0.0
        Calculation.TotalInsurancePayoutTaxes = 0.0

        Persons = Garsaria.Persons
        If Persons Is Nothing Then Return
        For Each Person In Persons.theCollection
            'Boot DeathTaxData for useful person objects.

            Person.Dead = False
            ' Each forecast gets a fresh DeathTaxData per person, so nothing carries over from an
            ' earlier run. Every person is marked living again.
            Person.DeathTaxData = New DeathTaxData
            Person.DeathTaxData.Name = Person.Title
            Person.DeathTaxData.PricipalCount = NumPrincipals

        Next Person
    End Sub

    Public Function CountSourcesOfPayoutFunds() As Integer
        'Returns the number of persons specified to see if they are alive.
        'The current implementation checks only persons that are principals
        'or salary earners.
        'This may be expanded in future releases.
        '
        'Principals may not work together as spouses in a business. However, the current
        'implementation does not allow for other payout sources from business income.
        'This may be included in a future release.

        If Not InDevEnv() Then On Error Resume Next 'Ignore errors and skip.
        'This can speed up a long calculation in the final version.

        Dim Persons As PlanItem
        Dim Person As PlanItem
        Dim Total As Integer = 0
        Dim ItemCount As Integer = 0

        Persons = Garsaria.Persons
        If Persons Is Nothing Then Return Total
        For Each Person In Persons.theCollection
            With Person
                If .IsASourceOfPayoutFunds Then
                    'Party is a source of payout funds

                    ItemCount += 1 'only for last error message
                    ' Dead flags come from TestSpousesOfPlan; a source marked Dead is left out of
                    ' Total.
                    If .Dead Then
                        'The person is not available.
                        'Decrement the number of available persons to help fund payouts.
                    Else
                        Total += 1
                    End If
                End If
            End With
        Next Person
        Return Total
    End Function

    Public Function FindPlanEndYear() As Integer
        'Finds the plan end year only as determined by expectancy.
        'This determination is independent of various insurance provisions.
        'The plan may end earlier if the invested value gets set to zero.
        'Or the plan may end later if the elective Plan End Year Target is extended.
        '
        'This function tests to see if a principal is already dead.
        Dim HighestLifeExp As Integer
        Dim TestLifeEx As Integer
        Dim Person As PlanItem
        Dim PrincipalName As String
        Dim StartYear As Integer
        Dim ReturnYear As Integer

        Person = Nothing
        StartYear = ParametersCollection.Item(1).PlanCalculationStartYear
        With Garsaria.Persons
            HighestLifeExp = 0
            TestLifeEx = 0
            For Each Person In .theCollection
                With Person
                    If .IsASpouse Then
                        'Party is a reportable person.

                        'Test if still alive.

                        TestLifeEx = Year(.BirthDate) + .LifeExpectancy
                        ' The death year is birth year plus expectancy; born 1950 with expectancy
                        ' 90 gives 2040. A principal whose death year is at or before StartYear
                        ' cancels the calculation. The scan stops at the first such principal.
                        If TestLifeEx <= StartYear Then
                            PrincipalName = .Title
                            ShowMsgBox("Principal " & PrincipalName & " is dead before the plan calculation starts." _
                                       & vbCrLf & " Plan results were not calculated.",
                                       MsgBoxStyle.OkOnly + MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                            CalculationCancelled = True
                            ' Callers get StartYear as the end year in this case and must also
                            ' check CalculationCancelled.
                            ReturnYear = StartYear
                            GoTo FoundItsReturnValue
                        End If

                        'Test to find the highest life expectancy

                        If HighestLifeExp < TestLifeEx Then HighestLifeExp = TestLifeEx
                    End If
                End With
            Next Person
            ' The latest death year among principals; with no principals this stays 0.
            ReturnYear = HighestLifeExp
FoundItsReturnValue: 'from Person with error in this subroutine

            Return ReturnYear
        End With
    End Function

    Public Function FindLongestLifePeriod(ByVal StartYear As Integer) As Integer
        'Finds the number of years currently planned to be lived by only the
        'person with the longest expectancy.
        'This is only to determine the growth-only period.

        Dim Person As PlanItem
        Dim HavePeriod As Integer 'Do not use LivedPeriod (to not confuse with PlanObject member)
        Dim LifeExp As Integer
        ' Starting at 0 means spouses past their expectancy never win, and the result is never
        ' negative.
        Dim LongestLivedPeriod As Integer = 0

        With Persons
            For Each Person In .theCollection
                With Person
                    If .IsASpouse Then
                        'Party is a reportable person.

                        'Invariant variables:

                        HavePeriod = StartYear - Year(.BirthDate)
                        ' Remaining years at StartYear. For example, born 1955 with expectancy 88
                        ' and StartYear 2025 gives 88 - 70 = 18.
                        LifeExp = .LifeExpectancy - HavePeriod

                        'Test longest lived period

                        If LongestLivedPeriod < LifeExp Then
                            LongestLivedPeriod = LifeExp
                        End If
                    End If
                End With
            Next Person

            Return LongestLivedPeriod
        End With
    End Function

    Public Function FindOldestSpouse(ByVal TheYear As Integer) As String
        'At any given year, what is the current age of the oldest living spouse?
        'Return the name of that person, or the empty string if there are no living spouses.
        Dim Person As PlanItem
        Dim Age As Integer
        Dim OverallAge As Integer
        Dim TheOldestGuy As String = ""

        With Persons
            For Each Person In .theCollection
                With Person
                    If .IsASpouse Then
                        'Party is a reportable person.

                        'Invariant variables:

                        Age = TheYear - Year(.BirthDate)
                        ' Here a spouse is living only while Age is strictly below LifeExpectancy.
                        ' Ties keep the spouse found first in the collection.
                        If (Age < .LifeExpectancy) AndAlso (OverallAge < Age) Then
                            OverallAge = Age
                            TheOldestGuy = .Title
                        End If
                    End If
                End With
            Next Person
        End With
        Return TheOldestGuy
    End Function

    Public Function FindFirstToDieSpouse(ByVal TheYear As Integer) As String
        'At any given year, which spouse has the shortest remaining life expectancy?
        'Return the name of that person, or the empty string if there are no spouses.
        Dim Person As PlanItem
        Dim Age As Integer
        Dim LifeRemaining As Integer
        ' 999 is above any remaining life span, so the first spouse always sets the starting
        ' value.
        Dim LifeRemainingOverall As Integer = 999
        Dim TheFirstToDie As String = ""

        With Persons
            For Each Person In .theCollection
                With Person
                    If .IsASpouse Then
                        'Party is a reportable person.

                        'Invariant variables:

                        Age = TheYear - Year(.BirthDate)
                        LifeRemaining = .LifeExpectancy - Age
                        ' Dead flags are not consulted, and LifeRemaining is negative for a spouse
                        ' past his expectancy. The smallest value wins, and ties keep the earlier
                        ' spouse.
                        If LifeRemainingOverall > LifeRemaining Then
                            'This guy will die before the last guy we checked.
                            LifeRemainingOverall = LifeRemaining
                            TheFirstToDie = .Title
                        End If
                    End If
                End With
            Next Person
        End With
        Return TheFirstToDie
    End Function

    Public Function CountPrincipals(Optional ByVal CountLiveOnly As Boolean = False) As Integer
        'Counts the number of principals (spouses) in the Persons collection.
        'If CountLiveOnly is True, counts only principals or salary earners alive during this year.
        '
        'What is the logic when joint persons both work in a business?
        'Each may act on behalf of the entire business but will have to share
        'the profits if they both contribute labor to the business.
        '
        'The current implementation does not allow for other payout sources from business income.
        'This logic may be included in a future release.

        If Not InDevEnv() Then On Error Resume Next 'Ignore errors and skip.
        'This can speed up a long calculation in the final version.

        Dim Persons As PlanItem
        Dim Person As PlanItem
        Dim Total As Integer = 0

        Persons = Garsaria.Persons
        If Persons Is Nothing Then Return 0
        For Each Person In Persons.theCollection
            With Person
                If .IsASpouse Then
                    ' Living means not marked Dead, as last set by TestSpousesOfPlan or reset by
                    ' ClearAllPersonsTaxData.
                    If CountLiveOnly Then
                        If Not .Dead Then
                            Total += 1
                        End If
                    Else
                        Total += 1
                    End If
                End If
            End With
        Next Person
        Return Total
    End Function

    Public Function GetTotalInvestmentBalance() As Decimal
        'Returns the sum of the balance of all managed investment assets (the growing assets)
        'with values at the start of the forecast or at the start of the year (if different).

        If Not InDevEnv() Then On Error Resume Next 'Ignore errors and skip.
        'This can speed up a long calculation in the final version.

        Dim Coll As PlanItem
        Dim Total As Decimal = 0.0
        '
        'All Milestone Investments (CDs and the like) are not included until implemented.
        '
        'All IRAs and other rollover plan asset balances are summed.
        Coll = Accounts
        ' Only Accounts and IRAs contribute, each object adding its StartingValue. Annuities,
        ' insurances and pensions are not part of this total.
        CheckObjectsForBalance(Coll, Total)

        '~Assume~ SEPs are asset plans owned by principals. This is in general countered
        'by the fact that traditional IRAs are owned by persons under 591/2. To overcome
        'this conflict, the current implementation does not allow SEPs as plan types.
        'The principals are assumed to be adults with the possible availability of IRA ~or~ SEP
        'rollovers. Otherwise the SEPs are not included below.
        Coll = IRAs
        CheckObjectsForBalance(Coll, Total)

        Coll = Nothing

        ' Outside the development environment, a failing statement is skipped under On Error
        ' Resume Next. Clearing Err keeps that error from lingering for the caller.
        If Err.Number <> 0 Then Err.Clear()
        Return Total
    End Function

    Private Sub CheckObjectsForBalance(ByVal Coll As PlanItem, ByRef Balance As Decimal)
        'Adds the balance of an asset to a Balance total.

        Dim Obj As PlanItem

        If Coll IsNot Nothing Then
            For Each Obj In Coll.theCollection
                Balance += Obj.StartingValue
            Next
            Coll = Nothing
        End If
    End Sub

    Public Function TestUserData() As Boolean
        Dim ExMessage As ForecasterException

        ' Only ForecasterException is caught below; any other exception propagates to the caller.
        Try
            ' OrElse keeps Count from being read when ParametersCollection is Nothing.
            If ParametersCollection Is Nothing OrElse ParametersCollection.Count = 0 Then
                Throw New ForecasterException("You have not entered any parameters for your forecast.")
            End If

            ' The tests run in this order, and the first ForecasterException ends them all. Every
            ' owner and insured name has been found in the name list before the joint designations
            ' look those names up. TestPayoutSources runs with its default year, so it does not
            ' refresh any Dead flags here.
            TestForDupName()
            TestForMissingNames()
            TestJointDesignations()
            TestPayoutSources()

            Return True

        Catch ex As ForecasterException
            ExMessage = ex
            ShowMsgBox(ExMessage.Message & vbCrLf & vbCrLf + _
                      "Terminating the calculation now. No calculations were performed.", _
                      MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Return False

        End Try

    End Function

    Friend Function TestSpousesOfPlan(ByVal CurrentYear As Integer, _
                                      Optional ByVal TreatAsAliveInYearOfDeath As Boolean = False) As Integer
        'If principals died this year, or in previous years, mark them dead.
        'Return the total number of living spouses remaining at CurrentYear.
        '
        'Only principal objects can be dead. All living persons can earn a salary. This is
        'then available for contributions to payout sources such as joint accounts.

        If Not InDevEnv() Then On Error Resume Next 'Ignore errors and skip.
        'This can speed up a long calculation in the final version.

        Dim Persons As PlanItem
        Dim Person As PlanItem
        Dim TestLifeEx As Integer
        Dim Total As Integer = 0

        Persons = Garsaria.Persons
        If Persons Is Nothing Then Return 0
        For Each Person In Persons.theCollection
            With Person
                If .IsASpouse Then
                    'Test for each principal.

                    TestLifeEx = CurrentYear - Year(.BirthDate)

                    ' Age is in whole calendar years, by birth year only. A principal still counts
                    ' as living in the year his age equals LifeExpectancy. For example, born 1950
                    ' with expectancy 85 is alive in 2035 and marked dead in 2036. Dead is only
                    ' ever set here, never cleared; ClearAllPersonsTaxData resets it.
                    If TestLifeEx <= .LifeExpectancy Then
                        'Party is living in CurrentYear.

                        Total += 1
                    Else
                        'The party is not living. Mark him dead.
                        '
                        .Dead = True
                    End If
                End If
            End With
        Next Person
        Return Total
    End Function

    ''' <summary>
    ''' Rules checked: one or two principals, one or two sources of payout funds, and no more
    ''' sources than principals. The returned value counts only sources not marked Dead, so it may
    ''' be 0 even though the rules hold.
    ''' </summary>
    Friend Function TestPayoutSources(Optional ByVal CurrentYear As Integer = -1) As Integer
        'Count the number of persons defined as principals.
        'Count the number of persons defined as possible sources of payout funds.
        'If these counts vary substantially, report an exception.
        'Under any circumstance, count the number of ~live~ persons available to fund payouts.
        '
        'By default, ignore individual principal deaths this year. Account for them in
        'the calculation itself.

        If Not InDevEnv() Then On Error Resume Next 'Ignore errors and skip.
        'This can speed up a long calculation in the final version.

        Dim Persons As PlanItem
        Dim Person As PlanItem
        Dim PrincipalTotal As Integer = 0
        Dim FundSourceTotal As Integer = 0
        Dim LivingFundSourceTotal As Integer = 0

        ' With a positive year, the Dead flags are refreshed first, so the living count reflects
        ' deaths up to CurrentYear. With the default of -1, the flags stay as earlier calls left
        ' them.
        If CurrentYear > 0 Then
            TestSpousesOfPlan(CurrentYear, False) 'Do not ignore deaths this year
        End If

        Persons = Garsaria.Persons
        If Persons Is Nothing OrElse Persons.Count = 0 Then
            PrincipalTotal = 0
        Else
            For Each Person In Persons.theCollection
                With Person
                    If .IsASpouse Then
                        'Only principal (spouse) objects can be dead.

                        PrincipalTotal += 1
                    End If

                    If .IsASourceOfPayoutFunds Then
                        'Party is a source of payout funds

                        FundSourceTotal += 1 'only for last error message
                        If .Dead Then
                            'The person is not available.
                            'Decrement the number of available persons to help fund payouts.
                        Else
                            LivingFundSourceTotal += 1
                        End If
                    End If
                End With
            Next Person
        End If

        On Error GoTo 0

        'It is mandatory that the plan contains principals and sources of payout funds.

        If PrincipalTotal = 0 Then
            Throw New ForecasterException("There are no persons defined as ""Principal""" _
                                          & " in your plan. There must be at least one specified for proper" _
                                          & " tax calculations. Please check this even if you are" _
                                          & " single, a widow, or a widower.")
        ElseIf PrincipalTotal > 2 Then
            Throw New ForecasterException("There are " & Format(PrincipalTotal) & " persons defined as ""Principal""" _
                                          & " in your plan. More than two is not allowed.")
        End If

        If FundSourceTotal = 0 Then
            Throw New ForecasterException("There are no persons defined as ""Source Of Expense Funds""" &
                                          " in your plan. There must be at least one to contribute to your" &
                                          " specified expenses.")

        ElseIf FundSourceTotal > 2 Then
            Throw New ForecasterException("There are " & Format(FundSourceTotal) & " persons" &
                                          " defined as ""Source Of Expense Funds""" &
                                          " in your plan. More than two is not allowed.")
        ElseIf FundSourceTotal > PrincipalTotal Then
            Throw New ForecasterException("There are more persons defined as ""Source Of Expense Funds""" &
                                          " than are defined as ""Principal"" in your plan. Only principals" &
                                          " can contribute to your specified expenses (but both do not" &
                                          " have to).")
        End If

        'Emphasize the fact that at least one principal must be alive to fund expenses.
        Return LivingFundSourceTotal
    End Function

    Private Sub TestForDupName()
        'Tests for at least one principal (spouse) specified.
        'Checks for duplicate persons and assets names.

        Dim ObjectCount As Integer
        ' Begins with a separator so that every stored name is enclosed by semicolons for the
        ' whole-entry search in TestForDupNameInCollection.
        Dim NameList As String = ";"

        'Check for duplicates.

        TestForDupNameInCollection(Garsaria.Persons, ObjectCount, NameList)
        If ObjectCount = 0 Then
            Throw New ForecasterException("You have not defined any persons for your forecast.")
        End If

        ' ObjectCount is reset so the asset test below counts assets only. NameList is kept, so
        ' asset titles are also checked against person names.
        ObjectCount = 0
        TestForDupNameInCollection(Garsaria.Annuities, ObjectCount, NameList)
        TestForDupNameInCollection(Garsaria.Accounts, ObjectCount, NameList)
        TestForDupNameInCollection(Garsaria.Insurances, ObjectCount, NameList)
        TestForDupNameInCollection(Garsaria.IRAs, ObjectCount, NameList)
        TestForDupNameInCollection(Garsaria.Pensions, ObjectCount, NameList)

        If ObjectCount = 0 Then
            Throw New ForecasterException("You have not defined any assets for your forecast.")
        End If
    End Sub

    Private Sub TestForDupNameInCollection(ByVal Coll1 As PlanItem, ByRef ObjectCount As Integer, ByRef NameList As String)
        'Tests a collection of objects for duplicate names
        'ObjectCount = 0 upon initial call.

        Dim Obj As PlanItem
        Dim ObjName As String
        Dim Groupname As String
        Dim PrincipalTotal As Integer

        If Coll1 IsNot Nothing Then
            For Each Obj In Coll1.theCollection
                ObjectCount += 1 'total number of objects in Persons collection
                ' Names are compared in lower case and wrapped in semicolons. So "Ann" and "ann"
                ' count as duplicates, while "an" does not match inside ";ann;bob;". A person and
                ' an asset may not share a name either, because every collection appends to the
                ' same NameList.
                ObjName = Obj.Title

                'Test for duplicate names.
                If InStr(NameList, ";" & LCase(ObjName) & ";") > 0 Then
                    'Issue exception message to duplicate names below
                    If Obj.ObjectType = "person" Then
                        Groupname = "name for this person"
                    Else
                        Groupname = "title for this asset"
                    End If
                    Throw New ForecasterException(ObjName & " is a duplicate of the name of another person or title of another asset. " _
                                                  & "Please choose a different " _
                                                  & Groupname & ".")
                Else
                    NameList &= LCase(ObjName) & ";"
                End If

                If Obj.ObjectType = "person" AndAlso Obj.IsASpouse Then
                    PrincipalTotal += 1
                End If
            Next Obj
            ' Only a collection whose CollectionType is "person" must contain a principal. Asset
            ' collections pass this check with PrincipalTotal at zero.
            If Coll1.CollectionType = "person" AndAlso PrincipalTotal = 0 Then
                Throw New ForecasterException("You have not identified any person in your plan as a principal. " _
                                              & "Please add a principal to your plan.")
            End If
            Coll1 = Nothing
        End If
    End Sub

    Private Sub TestForMissingNames()
        'Tests owner and beneficiary data.
        'Detection (non-existing names) is based on a list of names of defined assets and persons.

        Dim ErrorString As String = ""
        Dim Parent As String
        ' NameList starts with ";;", so it holds an empty entry. A blank or unset owner, joint
        ' owner, insured person, beneficiary, destination or surplus destination becomes ";;" in
        ' the searches below. It is therefore never reported as missing. Only names that are
        ' filled in must match a person or asset.
        Dim NameList As String = ";;"

        AppendNames(Persons, NameList)
        AppendNames(Annuities, NameList)
        AppendNames(Accounts, NameList)
        AppendNames(Insurances, NameList)
        AppendNames(IRAs, NameList)
        AppendNames(Pensions, NameList)

        'Append name of entity which distributes beneficiaries.
        NameList &= LCase("Third Party") & ";"

        ' Names are checked only after every collection has been appended, so an owner may name an
        ' asset from a later collection. "Third Party" is accepted wherever a name is checked
        ' here.
        CheckNames(Persons, NameList, ErrorString)
        CheckNames(Annuities, NameList, ErrorString)
        CheckNames(Accounts, NameList, ErrorString)
        CheckNames(Insurances, NameList, ErrorString)
        CheckNames(IRAs, NameList, ErrorString)
        CheckNames(Pensions, NameList, ErrorString)

        ' A nonzero Count converts to True. The surplus destination is matched like the other
        ' names.
        If ParametersCollection.Count Then
            Parent = ParametersCollection.Item(1).SurplusPayoutDestinationTitle
            If InStr(NameList, ";" & LCase(Parent) & ";") = 0 Then
                ErrorString &= vbCrLf & """" & Parent & """, " _
                               & "which you specified as the Surplus Payout Destination Title in the Parameters data entry window."
            End If
        End If

        'If errors exist, form an error message and throw the exception.
        'Collect all errors within the above series of calls then display them all at once for correct data entry.

        If Len(ErrorString) Then
            ' Each entry in ErrorString starts with vbCrLf. If no further vbCrLf follows after the
            ' first two characters, there is exactly one entry, and the singular heading is
            ' chosen.
            Dim ErrorStart As String
            'test for only one line of ErrorString
            If InStr(Mid(ErrorString, 3), vbCrLf) = 0 Then
                ErrorStart = "The following name of a person, or title of an asset, is missing:"
            Else
                ErrorStart = "The following names of persons, or titles of assets, are missing:"
            End If
            ' The heading is followed directly by the leading vbCrLf of the first entry, giving
            ' one missing name per line.
            ErrorString = ErrorStart & ErrorString

            Throw New ForecasterException(ErrorString)
        End If
    End Sub

    Private Sub AppendNames(ByVal Coll1 As PlanItem, ByRef NameList As String)
        'Loops through an object's collection and builds a list of names.
        'The initial NameList value is already set.

        Dim Obj As PlanItem
        Dim Name As String

        If Coll1 IsNot Nothing Then
            For Each Obj In Coll1.theCollection
                Name = Obj.Title
                NameList &= LCase(Name) & ";"
            Next Obj
            Coll1 = Nothing
        End If
    End Sub

    Private Sub CheckNames(ByVal Coll1 As PlanItem, ByRef NameList As String, ByRef ErrorList As String)
        'Loops through an object's collection and searches for incorrect names which are not
        'in the list of persons and assets. ErrorList contains the names of all errors.
        'if errors found, or is unchanged (Nothing) if there were no errors.
        'Called by TestForMissingNames Subroutine.
        '
        'Checks:
        '   Owners of assets
        '   Joint Owners of assets
        '   Joint Insured persons of assets
        '   Beneficiaries of expenses
        '   Destination assets of transfers

        Dim Obj As PlanItem
        Dim SingleName As String
        Dim NameDesc As String
        Dim ItemDesc As String = ""

        If Coll1 IsNot Nothing Then
            For Each Obj In Coll1.theCollection

                '===========================================================================
                'Check for missing names.
                '
                With Obj
                    Select Case .ObjectType
                        Case "annuity"
                            ItemDesc = "annuity"
                            SingleName = .InitialOwner
                            If InStr(NameList, ";" & LCase(SingleName) & ";") = 0 Then
                                ErrorList &= vbCrLf & """" & SingleName & """, " _
                                                   & "owner of annuity """ & .Title & """"
                            End If

                            SingleName = .InitialJointOwner
                            If InStr(NameList, ";" & LCase(SingleName) & ";") = 0 Then
                                ErrorList &= vbCrLf & """" & SingleName & """, " _
                                                   & "joint owner of annuity """ & .Title & """"
                            End If

                        Case "account"
                            ItemDesc = "asset"
                            SingleName = .InitialOwner
                            If InStr(NameList, ";" & LCase(SingleName) & ";") = 0 Then
                                ErrorList &= vbCrLf & """" & SingleName & """, " _
                                                   & "owner of asset """ & .Title & """"
                            End If

                            SingleName = .InitialJointOwner
                            If InStr(NameList, ";" & LCase(SingleName) & ";") = 0 Then
                                ErrorList &= vbCrLf & """" & SingleName & """, " _
                                                   & "joint owner of asset """ & .Title & """"
                            End If

                        Case "insurance"
                            ItemDesc = "insurance"
                            SingleName = .Owner
                            If InStr(NameList, ";" & LCase(SingleName) & ";") = 0 Then
                                ErrorList &= vbCrLf & """" & SingleName & """, " _
                                                   & "owner of insurance """ & .Title & """"
                            End If

                            SingleName = .InsuredPerson
                            If InStr(NameList, ";" & LCase(SingleName) & ";") = 0 Then
                                ErrorList &= vbCrLf & """" & SingleName & """, " _
                                                   & "insured person of insurance """ & .Title & """"
                            End If

                            SingleName = .JointInsuredPerson
                            If InStr(NameList, ";" & LCase(SingleName) & ";") = 0 Then
                                ErrorList &= vbCrLf & """" & SingleName & """, " _
                                                   & "joint insured person of insurance """ & .Title & """"
                            End If

                        Case "ira"
                            ItemDesc = "IRA or other plan"
                            SingleName = .Owner
                            If InStr(NameList, ";" & LCase(SingleName) & ";") = 0 Then
                                ErrorList &= vbCrLf & """" & SingleName & """, " _
                                                   & "owner of IRA or other plan """ & .Title & """"
                            End If

                        Case "pension"
                            ItemDesc = "pension or other income"
                            SingleName = .Owner
                            If InStr(NameList, ";" & LCase(SingleName) & ";") = 0 Then
                                ErrorList &= vbCrLf & """" & SingleName & """, " _
                                                   & "owner of pension or other income """ & Obj.Title & """"
                            End If

                    End Select

                    ' Used as the parent description in beneficiary and transfer error lines for
                    ' this object.
                    NameDesc = ItemDesc & " """ & .Title & """" 'owner desc not disimbiguated

                    Select Case .ObjectType
                        Case "annuity", "account", "insurance", "ira", "pension"

                            '==============================================================================
                            'Subordinate objects are beneficiaries and destinations of transfers.

                            CheckBeneficiaries(.Beneficiaries, NameList, ErrorList, NameDesc)
                            CheckTransfers(.Transfers, NameList, ErrorList, NameDesc)

                    End Select
                End With

            Next Obj

            Coll1 = Nothing

        End If
    End Sub

    Private Sub CheckBeneficiaries(ByVal Coll2 As PlanItem, ByVal NameList As String, _
                                   ByRef ErrorList As String, _
                                   ByVal Parent As String)
        'Same logic benefits other beneficiaries and transfer destinations.

        Dim Obj As PlanItem
        Dim ItemName As String

        If Coll2 IsNot Nothing Then
            For Each Obj In Coll2.theCollection
                ItemName = Obj.BeneficiaryName
                If InStr(NameList, ";" & LCase(ItemName) & ";") = 0 Then
                    ErrorList &= vbCrLf & """" & ItemName & """, " _
                                       & "beneficiary of " & Parent
                End If
            Next Obj
            Coll2 = Nothing
        End If
    End Sub

    Private Sub CheckTransfers(ByVal Coll2 As PlanItem, ByVal NameList As String, _
                                   ByRef ErrorList As String, _
                                   ByVal Parent As String)
        'Logic same as beneficiaries and transfer destinations.

        Dim Obj As PlanItem
        Dim ItemName As String

        If Coll2 IsNot Nothing Then
            For Each Obj In Coll2.theCollection
                ItemName = Obj.DestinationTitle
                If InStr(NameList, ";" & LCase(ItemName) & ";") = 0 Then
                    ErrorList &= vbCrLf & """" & ItemName & """, " _
                                       & "destination of transfer from " & Parent
                End If
            Next Obj
            Coll2 = Nothing
        End If
    End Sub

    Private Sub TestJointDesignations()
        'Tests joint tenants and joint beneficiaries.
        'One issue is that both tenants must be of the correct type.
        'If both tenants are principals (spouses), then they must both be
        '~sources of payout funds~ (salary earners) or both must not be
        '~sources of payout funds,~ otherwise financial errors are created.

        TestJointOwners(Annuities)
        TestJointOwners(Accounts)
        TestJointInsuredPersons(Insurances)
    End Sub

    Private Sub TestJointOwners(ByVal Coll1 As PlanItem)
        'Tests joint owners for annuities and investment accounts.

        Dim Obj As PlanItem
        Dim Obj1 As PlanItem
        Dim Obj2 As PlanItem
        Dim ItemName As String
        Dim Owner1 As String
        Dim Owner2 As String

        If Coll1 IsNot Nothing Then
            For Each Obj In Coll1.theCollection
                ItemName = Obj.Title
                Owner1 = Obj.InitialOwner
                Owner2 = Obj.InitialJointOwner
                ' Only assets with both an owner and a joint owner are tested; a single-owner
                ' asset passes. Names that ReturnNamedObject cannot resolve are skipped by the
                ' check below.
                If Len(Owner1) > 0 And Len(Owner2) > 0 Then 'Owner2 is mandatory here
                    Obj1 = ReturnNamedObject(Owner1)
                    Obj2 = ReturnNamedObject(Owner2)

                    If Not (Obj1 Is Nothing OrElse Obj2 Is Nothing) Then
                        '~The current code should not actually need this protection.~

                        If Obj1.ObjectType <> "person" Or Obj2.ObjectType <> "person" Then
                            ' Passing no CurrentObject selects the message that joint owners must
                            ' both be persons.
                            JointDesinationError(ItemName, Owner1, Owner2,, "principals (spouses)")
                        End If

                        ' Two principals must agree on IsASourceOfPayoutFunds: both sources or
                        ' neither. A principal jointly owning with a non-principal is rejected,
                        ' while two non-principal persons pass.
                        If Obj1.IsASpouse And Obj2.IsASpouse Then
                            If (Obj1.IsASourceOfPayoutFunds And Not Obj2.IsASourceOfPayoutFunds) _
                               Or (Not Obj1.IsASourceOfPayoutFunds And Obj2.IsASourceOfPayoutFunds) Then
                                JointDesinationError(ItemName, Owner1, Owner2, Obj, "a source of payout funds")
                            End If
                        Else
                            If Obj1.IsASpouse Or Obj2.IsASpouse _
                               Then JointDesinationError(ItemName, Owner1, Owner2, Obj, "principals (spouses)")
                        End If
                    End If
                    Obj1 = Nothing
                    Obj2 = Nothing
                End If
            Next Obj
            Coll1 = Nothing
        End If
    End Sub

    Private Sub TestJointInsuredPersons(ByVal Coll1 As PlanItem)
        'Tests joint insured persons for life insurance policies.

        Dim Obj As PlanItem
        Dim Obj1 As PlanItem
        Dim Obj2 As PlanItem
        Dim ItemName As String
        Dim InsuredPerson1 As String
        Dim InsuredPerson2 As String

        If Coll1 IsNot Nothing Then
            For Each Obj In Coll1.theCollection
                With Obj
                    ' Only second-to-die policies are checked. Both insured persons must be
                    ' principals, or both must be non-principals. A policy with a blank insured
                    ' name is rejected here, even though the name list check accepted the blank.
                    If .SecondToDiePolicy Then

                        ItemName = .Title
                        InsuredPerson1 = .InsuredPerson
                        InsuredPerson2 = .JointInsuredPerson
                        If Len(InsuredPerson1) > 0 And Len(InsuredPerson2) > 0 Then 'InsuredPerson2 is mandatory here
                            Obj1 = ReturnNamedObject(InsuredPerson1)
                            Obj2 = ReturnNamedObject(InsuredPerson2)

                            If Not (Obj1 Is Nothing OrElse Obj2 Is Nothing) Then
                                '~The current code should not actually need this protection.~
                                'Both persons do not have to be principals (spouses).

                                If Obj1.IsASpouse And Not Obj2.IsASpouse _
                                    Or Not Obj1.IsASpouse And Obj2.IsASpouse _
                                    Then JointDesinationError(ItemName, InsuredPerson1, InsuredPerson2, Obj, "principals (spouses)")
                            End If
                            Obj1 = Nothing
                            Obj2 = Nothing
                        Else
                            ' When the first insured is given and the second is blank, the
                            ' specific message is used. Every other blank combination, including a
                            ' blank first insured, gets the general one.
                            If Len(InsuredPerson1) > 0 And Len(InsuredPerson2) = 0 Then
                                Throw New ForecasterException("You have mistakenly forgotten to specify a joint insured person" _
                                                          & " for Insurance """ & ItemName & """.")
                            Else
                                Throw New ForecasterException("You have mistakenly forgotten to specify insured persons" _
                                                              & " for Insurance """ & ItemName & """.")
                            End If
                        End If
                    End If
                End With
            Next Obj
            Coll1 = Nothing
        End If
    End Sub

    Private Sub JointDesinationError(ByVal Name1 As String, ByVal Name2 As String, _
                                     ByVal Name3 As String, _
                                     Optional ByVal CurrentObject As PlanItem = Nothing, _
                                     Optional ByVal Item2 As String = "principals (spouses)")
        'This is the more general case of the difference between a person being
        'an owner and being an insured person.

        Dim ExceptionMessage As String = ""
        Dim ItemType As String = ""

        ' Every path ends by throwing. Without CurrentObject, the message is about joint owners
        ' being persons, and Item2 is not used. ItemType follows the asset's type: owners for
        ' annuities and accounts, insured persons for insurance.
        If CurrentObject Is Nothing Then
            ExceptionMessage = "You have mistakenly specified """ & Name2 & """ and """ & Name3 _
                               & """ as joint owners of """ & Name1 & """. Joint owners must both be persons." _
                               & " Please change this ownership specification."
        Else
            Select Case CurrentObject.ObjectType 'CurrentObject will never be a person
                Case "annuity"
                    ItemType = "owners"
                    ExceptionMessage = """" & Name2 & """ and """ & Name3 _
                                       & """, joint owners of annuity """ & Name1 & """"
                Case "account"
                    ItemType = "owners"
                    ExceptionMessage = """" & Name2 & """ and """ & Name3 _
                                       & """, joint owners of account """ & Name1 & """"
                Case "insurance"
                    ItemType = "insured persons"
                    ExceptionMessage = """" & Name2 & """ and """ & Name3 _
                                       & """, joint insured persons of insurance """ & Name1 & """"
            End Select
            ExceptionMessage &= ", are not both " & Item2 _
                                & ". To get the correct calculations, both " _
                                & ItemType & " must be " & Item2 _
                                & ". Please change this specification."
        End If
        Throw New ForecasterException(ExceptionMessage)
    End Sub

    Public Function TestSecondToDieInsurance(ByVal CallerObject As PlanItem) As Boolean
        'When specifying a sec-to-die policy the user may forget to also specify the
        'joint insured person. If this happens, the program will crash when the death
        'insurance calculations are performed.
        'This routine tests to see if the SecondToDiePolicy property is true.
        'If true it then checks to see if the JointInsuredPerson property has a name specified.
        'Assume that this problem can be fixed by the user if an error is reported.

        With CallerObject
            If .SecondToDiePolicy Then
                ' Unlike TestJointInsuredPersons, this reports by message box and returns False
                ' instead of throwing, leaving the caller to decide whether to stop.
                If .JointInsuredPerson Is Nothing OrElse Len(.JointInsuredPerson) = 0 Then
                    ShowMsgBox("You have mistakenly forgotten to specify a joint insured person" _
                               & " for insurance """ & .Title & """." _
                               & " A ""Second-To-Die Policy"" needs a joint insured person.",
                               MsgBoxStyle.OkOnly Or MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
                    Return False
                End If
            End If
        End With
        Return True
    End Function

    Public Function TestForPersonIsSourceOfPayoutFunds(ByVal PersonName As String) As Boolean
        'The expected object type is "person" with the IsASourceOfPayoutFunds property to be tested.

        Dim Person As PlanItem
        Dim ReturnVal As Boolean = False

        If Len(PersonName) Then
            With Persons
                For Each Person In .theCollection
                    ' Title comparison is case-sensitive under Option Compare Binary, unlike the
                    ' lower-case name list checks. "ann" does not match a person titled "Ann". The
                    ' first matching person ends the search.
                    If Person.IsASourceOfPayoutFunds AndAlso Person.Title = PersonName Then
                        'Test is complete and is true
                        ReturnVal = True
                        GoTo Exit_TestForPersonIsSourceOfPayoutFunds
                    End If
                Next
            End With
        End If

Exit_TestForPersonIsSourceOfPayoutFunds:
        Return ReturnVal
    End Function

    Public Function TestForAssetIsSourceOfPayoutFunds(ByVal AssetName As String) As Boolean
        'The expected object type is not "person" but an asset of type account, insurance, IRA, or pension.
        'If the owner of an asset is not a person, then walk up the tree of owners and accumulate the
        'IsASourceOfPayoutFunds balances.

        If Len(AssetName) = 0 Then
            Return False
        End If
        Return TestForAssetIsSourceOfPayoutFunds(ReturnNamedObject(AssetName))
    End Function

    ''' <summary>
    ''' Follows Owner from asset to asset until a person is reached. An owner name that resolves to
    ''' no object ends the walk with Nothing, and the result is False.
    ''' </summary>
    Public Function TestForAssetIsSourceOfPayoutFunds(ByVal TestObject As PlanItem) As Boolean
        'Same as above but given a specific object of type account, insurance, IRA, or pension.
        'The expected object type is not "person" but an asset of type account, insurance, IRA, or pension.
        'If the owner of an asset is not a person, then walk up the tree of owners and accumulate the
        'IsASourceOfPayoutFunds balances.

        Dim VisitedObjects As New System.Collections.Generic.HashSet(Of PlanItem)
        While TestObject IsNot Nothing AndAlso TestObject.ObjectType <> "person" AndAlso VisitedObjects.Add(TestObject)
            TestObject = ReturnNamedObject(TestObject.Owner)
        End While

        If TestObject IsNot Nothing AndAlso TestObject.ObjectType = "person" AndAlso TestObject.IsASourceOfPayoutFunds Then
            Return True
        End If
        Return False
    End Function

    Public Sub SourceRankChangeUpdate()
        'The old rankings are not removed.
        'The following routine is called every time a forecast starts.
        'The edited ranking is now in effect.

        BuildAllParamChangeDictionaries()
        EstablishShortFallRanking()
    End Sub

    ''' <summary>
    ''' SourceObject is late bound and must expose CreateGraphics and Font, as a Windows Forms
    ''' control does. The text is measured in that control's font.
    ''' </summary>
    Public Function GetTextMetricsSizeF(ByVal SourceObject As Object, ByVal SourceText As String) As SizeF
        'Return size data of a given text
        Using TextGraphics As Graphics = SourceObject.CreateGraphics()
            Return TextGraphics.MeasureString(SourceText, SourceObject.Font)
        End Using
    End Function

#End Region

End Module
