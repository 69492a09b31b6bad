''' <summary>
''' Ranks the accounts, annuities and IRAs that can fund a payout shortfall, and uses those rankings
''' to draw money in order. EstablishShortFallRanking first gives each eligible account a
''' transaction code and a tier level. It then turns each account's year-stamped
''' "assignedsourcerank" items into a per-account dictionary. Finally it builds two shared
''' year-keyed dictionaries in ModuleSourceRankGUI: a default one ordered by tier plus after-tax
''' return, and an assigned one ordered by user ranks. Sorted year lists come with these
''' dictionaries, and GetSourceRankArrayList uses them to find the list in effect for a year, which
''' GetShortfallPayouts then walks. The edit routines either commit pending ranks back into each
''' account's SourceRanks list or reset them to the assigned values.
''' </summary>
Module ModuleSourceRankRoutines
    ''' <summary>
    ''' Turns each asset's single ShortfallPayoutRank into a year-stamped "assignedsourcerank" item
    ''' appended to its SourceRanks list, with TheCalculationStartYear as the year. It returns True
    ''' on every path.
    ''' </summary>
    Public Function DoAssignedSourceRankConversion(ByVal TheCalculationStartYear As Integer) As Boolean
        Dim x As PlanItem, xcoll As PlanItem
        Dim xSourceRank As PlanItem

        'NOTE THAT THE assignedsourcerank KEY EXISTS NOW SOLELY WITHIN A SORTED LIST WITHIN THE PLANITEM CLASS

        For Each xcoll In ObjectRoutines.Assets.theCollection
            For Each x In xcoll.theCollection
                ' Ineligible accounts have their rank forced to 0, so they get no assigned item.
                ' Eligible accounts with a rank of 0 or less are left as they are and also get no
                ' item.
                If Not ModuleSourceRankRoutines.IsEligibleAccountForTransCode(x) Then
                    x.ShortfallPayoutRank = 0
                ElseIf x.ShortfallPayoutRank > 0 Then
                    ' The new item is appended, not merged, so calling this twice for the same
                    ' year adds a second item with the same year to SourceRanks.
                    xSourceRank = New PlanItem("assignedsourcerank", False)
                    xSourceRank.AssignedSourceRankYear = TheCalculationStartYear
                    xSourceRank.AssignedSourceRank = x.ShortfallPayoutRank
                    x.SourceRanks.theCollection.Add(xSourceRank)
                End If
            Next x
        Next xcoll
        Return True
    End Function
    '''''''''''''''''''''''''''''''''''''''''''''''''''''
    Public Sub UpdateAccountObjectsAfterSourceRankEdit()
        Dim x As PlanItem, xcoll As PlanItem
        Dim TheName As String
        Dim theAccount As PlanItem, AssignedSourceRank As PlanItem
        Dim thecoll As System.Collections.ArrayList
        Dim theSourceRank As SourceRank


        ' The lists are cleared first so that years removed in the editor leave no stale items
        ' behind. Only entries still in the dictionary are rebuilt.
        For Each xcoll In ObjectRoutines.Assets.theCollection
            For Each x In xcoll.theCollection
                If Not x.SourceRanks Is Nothing Then
                    x.SourceRanks.theCollection.Clear()
                End If
            Next x
        Next

        ' Each dictionary key is a year, and each value holds one SourceRank per account. Each
        ' entry becomes one item stamped with its own Year, so an account ends up with one item
        ' per assigned year.
        For Each kvp As KeyValuePair(Of Integer, ArrayList) In ModuleSourceRankGUI.SourceRankAssignedDictionary
            thecoll = kvp.Value
            For Each theSourceRank In thecoll
                TheName = theSourceRank.AssetTitle
                theAccount = ObjectRoutines.ReturnNamedObject(TheName)
                ' Entries whose AssetTitle no longer matches a named object are skipped. Their
                ' pending rank is neither committed nor stored.
                If Not theAccount Is Nothing Then
                    ' PendingRank is the value being edited, while AssignedRank is the committed
                    ' value that later reads and BackOut treat as the baseline.
                    theSourceRank.AssignedRank = theSourceRank.PendingRank

                    AssignedSourceRank = New PlanItem("assignedsourcerank", False)
                    AssignedSourceRank.AssignedSourceRankYear = theSourceRank.Year
                    AssignedSourceRank.AssignedSourceRank = CInt(theSourceRank.AssignedRank)
                    theAccount.SourceRanks.theCollection.Add(AssignedSourceRank)
                End If
            Next
        Next
        ' Commits the pending choice between the user-specified and the default payout sequence,
        ' which GetSourceRankArrayList checks to pick a dictionary.
        ObjectRoutines.ParametersCollection.Item(1).IsSpecifiedPayoutSequence = ObjectRoutines.ParametersCollection.Item(1).PendingSpecifiedPayoutSequence
    End Sub
    ''' <summary>
    ''' Discards editor changes by copying AssignedRank back into both PendingRank and Rank for
    ''' every entry. It also resets the pending sequence flag to the committed one.
    ''' </summary>
    Public Sub BackOutSourceRankEditChanges()
        Dim thecoll As ArrayList
        For Each kvp As KeyValuePair(Of Integer, ArrayList) In ModuleSourceRankGUI.SourceRankAssignedDictionary
            thecoll = kvp.Value
            For Each theSourceRank As SourceRank In thecoll
                theSourceRank.PendingRank = theSourceRank.AssignedRank
                theSourceRank.Rank = theSourceRank.AssignedRank
            Next
        Next
        ObjectRoutines.ParametersCollection.Item(1).PendingSpecifiedPayoutSequence = ObjectRoutines.ParametersCollection.Item(1).IsSpecifiedPayoutSequence
    End Sub
    ''''''''''''''''''''''''''''''''''''
    Public Sub EstablishShortFallRanking()
        ' The order matters. CreateSourceRankDictionaries filters on ShortFallTransCode and uses
        ' ShortFallAccountRankLevel, which PrepShortFallPayoutAccounts sets. It also looks up each
        ' account's AssignedSourceRankDictionary, which the second call builds.
        ModuleSourceRankRoutines.PrepShortFallPayoutAccounts(True)
        ModuleSourceRankRoutines.CreateAccountAssignedSourceRankDictionaries()
        ModuleSourceRankRoutines.CreateSourceRankDictionaries()
    End Sub
    ''' <summary>
    ''' For each account that has a SourceRanks list, rebuilds AssignedSourceRankDictionary keyed by
    ''' year. Each value is a SourceRank carrying that year's user-assigned rank.
    ''' </summary>
    Private Sub CreateAccountAssignedSourceRankDictionaries()
        Dim xcoll As PlanItem, x As PlanItem
        Dim SourceRank As SourceRank
        'SET UP SOURCERANK DICTIONARY FOR EACH ACCOUNT BASED ON THE SOURCE RANK LIST INSIDE EACH OBJECT (IF IT HAS SOURCERANKS)
        Dim NewSourceRank As Integer

        For Each xcoll In ObjectRoutines.Assets.theCollection
            For Each x In xcoll.theCollection
                If Not x.SourceRanks Is Nothing Then
                    ModuleParameterChange.BuildAllParamChangeDictionaries()
                    ' IMPORTANT NOTE: AS OF 13 JUN 2019 THIS DICTIONARY IS ONLY ACTIVE FOR ACCOUNTS WITH
                    ' AUTOMATIC SOURCE RANK ASSIGNMENT (ASSIGNED BY FORECASTER) AS ONLY SPECIFIED SOURCE RANK ACCOUNTS (ASSIGNED BY USER)
                    ' USE THE ASSIGNSOURCERANKDICTIONARY.  HOWEVER, MANY OTHER ROUTINES REFER TO BOTH DICTIONARIES IN SOME WAY
                    x.AssignedSourceRankDictionary.Clear()
                    ' Dictionary.Add throws if two items in SourceRanks share the same
                    ' AssignedSourceRankYear, so each account may have at most one item per year.
                    For Each xSourceRank As PlanItem In x.SourceRanks.theCollection
                        NewSourceRank = xSourceRank.AssignedSourceRankYear
                        SourceRank = New SourceRank(NewSourceRank, x, x.Title, 0, xSourceRank.AssignedSourceRank)
                        x.AssignedSourceRankDictionary.Add(NewSourceRank, SourceRank)
                    Next xSourceRank
                End If
            Next x
        Next xcoll
    End Sub
    ''' <summary>
    ''' Walks every year from the plan start year to the end of the longest life period. For each
    ''' year it ranks all accounts that have a nonzero ShortFallTransCode in two ways. A year is
    ''' stored in the default dictionary only when the default order changes. A year is stored in
    ''' the assigned dictionary only when it is the start year or a user rank exists for it.
    ''' </summary>
    Private Sub CreateSourceRankDictionaries()
        Dim xSourceRanks As System.Collections.ArrayList, xSourceRanks2 As ArrayList
        Dim SourceRank As SourceRank, AccountObject As PlanItem, xAccount As PlanItem
        Dim xcoll As PlanItem
        Dim PayoutYear As Integer
        Dim I As Integer
        Dim AssetDefaultYearRoiLessExpectedTaxOnROI As Decimal, ExpectedYearTaxOnROI As Decimal
        Dim AssetDefaultSequenceReturnOnInvestmentLessExpectedTaxOnROI As Decimal
        Dim AssetSequenceDictionaryHasNewRanking As Boolean
        Dim NewDefaultRanking As Boolean
        Dim AssetsDefaultSequenceHasNewRanking As Boolean
        Dim StartingYearOfDefaultSourceRankDictionary As Integer
        Dim LastDefaultRankDeltaYear As Integer
        Dim EndingYearOfDefaultSourceRankDictionary As Integer
        Dim ThisYearsParamData As ParmChange

        StartingYearOfDefaultSourceRankDictionary = ObjectRoutines.Parameters.PlanCalculationStartYear
        ' For example, a start year of 2020 and a longest life period of 30 gives years 2020
        ' through 2050 inclusive.
        EndingYearOfDefaultSourceRankDictionary = ObjectRoutines.Parameters.PlanCalculationStartYear + Garsaria.ModuleDataSubRoutines.FindLongestLifePeriod(ObjectRoutines.Parameters.PlanCalculationStartYear)

        ' Both shared dictionaries are rebuilt from scratch, so any year left over from an earlier
        ' run is dropped.
        ModuleSourceRankGUI.SourceRankDefaultDictionary.Clear()
        ModuleSourceRankGUI.SourceRankAssignedDictionary.Clear()

        'THIS IS A NEW LOOP COMPLETELY SEPARATED FROM ANY ASSIGNED SOURCERANKS
        For PayoutYear = StartingYearOfDefaultSourceRankDictionary To EndingYearOfDefaultSourceRankDictionary
            ' Only the start-year pass writes DefaultRank back into each asset's
            ' ShortfallPayoutRank.
            If PayoutYear = StartingYearOfDefaultSourceRankDictionary Then
                NewDefaultRanking = True
            Else
                NewDefaultRanking = False
            End If
            xSourceRanks = New System.Collections.ArrayList()
            xSourceRanks2 = New System.Collections.ArrayList()
            'RE-INITIALIZE OUR ROI CHECKER FOR THIS PAYOUTYEAR/THIS TEST
            AssetsDefaultSequenceHasNewRanking = False
            ' These flags are reset every year. They decide whether this year's two lists are kept
            ' or thrown away after ranking.
            AssetSequenceDictionaryHasNewRanking = False
            For Each xcoll In ObjectRoutines.Assets.theCollection
                For Each xAccount In xcoll.theCollection
                    AccountObject = xAccount
                    If Not AccountObject.SourceRanks Is Nothing Then
                        ' Which accounts pass this filter does not depend on PayoutYear. Every
                        ' year therefore has the same members and the same count, which the
                        ' position-by-position comparisons in TestNewDefaultRankDelta and
                        ' PruneSourceRankAssignedDictionary depend on.
                        If AccountObject.ShortFallTransCode <> 0 Then
                            ThisYearsParamData = ModuleParameterChange.GetThisYearsParamData(PayoutYear, xAccount)
                            AssetDefaultYearRoiLessExpectedTaxOnROI = ThisYearsParamData.EarningsRate  'WE DO NOT USE THE "SOURCERANKROI" VALUE INSIDE THE PLANNEXTOBJECT CLASS HERE BECAUSE IT IS POPULATED BY A STANDARD DEFAULT ROI RATE ONLY
                            ' The tax applied to the year's earnings rate depends on the code: 55
                            ' uses long-term capital gains tax, 52 and 47 use zero, and every
                            ' other code uses the plan tax rate.
                            If AccountObject.ShortFallTransCode = 55 Then
                                'THE DEFAULT SEQUENCE IS ALWAYS THE LT CAP GAINS TAX
                                ExpectedYearTaxOnROI = ModuleTaxData.GetLongTermCapitalGainsTax(PayoutYear, xAccount)
                            ElseIf AccountObject.ShortFallTransCode = 52 Then
                                'THIS TRANSCODE IS SPECIAL BECAUSE IT IS ACTUALLY FOR BOTH THE TAX FREE AND MUNI BOND CASES.  BOTH TRANSCODES ARE ELIGIBLE FOR SOURCERANK
                                ExpectedYearTaxOnROI = 0
                            ElseIf AccountObject.ShortFallTransCode = 47 Then
                                ExpectedYearTaxOnROI = 0
                            Else
                                ExpectedYearTaxOnROI = ModuleSubRoutines.GetPlanTaxRate(ThisYearsParamData)
                            End If
                            ' For example, an earnings rate of 0.06 with a 0.25 tax gives 0.06 ×
                            ' 0.75 = 0.045. An account at tier 3000 then gets a sort index of
                            ' 3000.045. The tier level always outweighs the return part unless
                            ' returns exceed the 500 to 1000 gaps between tiers.
                            AssetDefaultSequenceReturnOnInvestmentLessExpectedTaxOnROI = System.Math.Round(AssetDefaultYearRoiLessExpectedTaxOnROI * (Decimal.One - ExpectedYearTaxOnROI), 3)
                            'SINCE INSERTING AccountAssignedRankLevel, THIS MUST BE A COMBINATION OF IT PLUS AssetDefaultSequenceReturnOnInvestmentLessExpectedTaxOnROI
                            AccountObject.ShortFallDefaultSortIndex = AccountObject.ShortFallAccountRankLevel + AssetDefaultSequenceReturnOnInvestmentLessExpectedTaxOnROI

                            ' In the start year each account gets a placeholder with AssignedRank
                            ' -1. This marks "no user rank yet" and is carried forward until a
                            ' year with a user entry replaces it.
                            If PayoutYear = StartingYearOfDefaultSourceRankDictionary Then
                                AccountObject.LastAssignedSourceRankObject = New SourceRank(PayoutYear, xAccount, AccountObject.Title, 0, -1)
                                AssetsDefaultSequenceHasNewRanking = True
                                AssetSequenceDictionaryHasNewRanking = True
                            End If
                            ' A change in an account's sort index only flags that the default
                            ' order might have changed. TestNewDefaultRankDelta then decides
                            ' whether the order really differs.
                            If AccountObject.LastShortFallDefaultSortIndex <> AccountObject.ShortFallDefaultSortIndex Then
                                AccountObject.LastShortFallDefaultSortIndex = AccountObject.ShortFallDefaultSortIndex
                                AssetsDefaultSequenceHasNewRanking = True
                            End If
                            ' A user rank for this exact year replaces the carried-forward one. It
                            ' stays in effect for later years until the next year with an entry.
                            If AccountObject.AssignedSourceRankDictionary.ContainsKey(PayoutYear) Then
                                AccountObject.LastAssignedSourceRankObject = AccountObject.AssignedSourceRankDictionary.Item(PayoutYear)
                                AssetSequenceDictionaryHasNewRanking = True
                            End If
                            ' One SourceRank object is shared by both lists. Renumbering
                            ' AssignedRank through the second list therefore also changes the
                            ' objects seen in the default list.
                            SourceRank = New SourceRank(PayoutYear, xAccount, AccountObject.Title, 0, CInt(AccountObject.LastAssignedSourceRankObject.AssignedRank))
                            SourceRank.DefaultSortIndex = AccountObject.ShortFallDefaultSortIndex
                            xSourceRanks.Add(SourceRank)
                            xSourceRanks2.Add(SourceRank)
                            AccountObject = Nothing
                        End If
                    End If
                Next xAccount
            Next xcoll

            ' The sort order depends on RankSortTarget, which is set only for the length of this
            ' Sort call and then cleared.
            ModuleSourceRankGUI.RankSortTarget = Constants.SortTarget.DEFAULTSHORTFALLSORTINDEX
            xSourceRanks.Sort()
            ModuleSourceRankGUI.RankSortTarget = Constants.SortTarget.NOTARGET
            ' DefaultRank is the 1-based position after sorting by default sort index.
            For I = 0 To xSourceRanks.Count - 1
                SourceRank = CType(xSourceRanks(I), SourceRank)
                SourceRank.DefaultRank = CDec(I + 1)
                ' Only entries still holding the -1 placeholder take their default position as
                ' their assigned, pending and shown rank. User-ranked entries keep their value
                ' until the renumbering below.
                If SourceRank.AssignedRank = -1D Then
                    SourceRank.AssignedRank = SourceRank.DefaultRank
                    SourceRank.PendingRank = SourceRank.AssignedRank
                    SourceRank.Rank = SourceRank.AssignedRank
                End If
                If NewDefaultRanking Then
                    SourceRank.Asset.ShortfallPayoutRank = SourceRank.DefaultRank
                End If
                SourceRank = Nothing
            Next I
            ' Re-sorting by assigned rank and renumbering from 1 closes gaps and ties. For
            ' example, user ranks 2, 5 and 9 become 1, 2 and 3.
            If AssetSequenceDictionaryHasNewRanking Then
                ModuleSourceRankGUI.RankSortTarget = Constants.SortTarget.ASSIGNEDSHORTFALLRANK
                xSourceRanks2.Sort()
                ModuleSourceRankGUI.RankSortTarget = Constants.SortTarget.NOTARGET
                For I = 0 To xSourceRanks2.Count - 1
                    SourceRank = CType(xSourceRanks2(I), SourceRank)
                    SourceRank.AssignedRank = CDec(I + 1)
                    SourceRank.PendingRank = CDec(I + 1)
                    SourceRank.Rank = CDec(I + 1)
                Next
                ' Only the start year and years that have a user entry get an assigned list. Other
                ' years inherit the most recent earlier list through GetSourceRankArrayList.
                ModuleSourceRankGUI.SourceRankAssignedDictionary.Add(PayoutYear, xSourceRanks2)
            End If
            If AssetsDefaultSequenceHasNewRanking Then
                ' The start year is always stored. Later years are stored only when the order of
                ' accounts differs from the last stored year, which LastDefaultRankDeltaYear
                ' tracks.
                If PayoutYear = StartingYearOfDefaultSourceRankDictionary OrElse TestNewDefaultRankDelta(LastDefaultRankDeltaYear, xSourceRanks) Then
                    ModuleSourceRankGUI.SourceRankDefaultDictionary.Add(PayoutYear, xSourceRanks)
                    LastDefaultRankDeltaYear = PayoutYear
                End If
            End If
        Next PayoutYear

        ' The keys are copied into an ArrayList and sorted because GetSourceRankArrayList scans
        ' years in ascending order, and Dictionary key order is not sorted.
        ModuleSourceRankGUI.SourceRankDefaultKeyColl = ModuleSourceRankGUI.SourceRankDefaultDictionary.Keys()
        ModuleSourceRankGUI.SourceRankDefaultYearsArrayList = New System.Collections.ArrayList()
        For Each DefaultYear As Integer In ModuleSourceRankGUI.SourceRankDefaultKeyColl
            ModuleSourceRankGUI.SourceRankDefaultYearsArrayList.Add(DefaultYear)
        Next DefaultYear
        ModuleSourceRankGUI.SourceRankDefaultYearsArrayList.Sort()
        ' The year list must exist before pruning, because PruneSourceRankAssignedDictionary
        ' iterates over it. It is rebuilt only if a year was removed.
        ModuleSourceRankRoutines.BuildSourceRankAssignedArrayList()
        If ModuleSourceRankRoutines.PruneSourceRankAssignedDictionary() Then
            ModuleSourceRankRoutines.BuildSourceRankAssignedArrayList()
        End If
    End Sub
    ''' <summary>
    ''' Removes any assigned year whose account order, compared title by title, matches the year
    ''' just before it in the sorted year list. Such a year adds nothing, since the earlier list
    ''' would be chosen anyway. It returns True when at least one year was removed and the default
    ''' False otherwise.
    ''' </summary>
    Private Function PruneSourceRankAssignedDictionary() As Boolean
        Dim AssignedYear As Integer
        Dim PrevSourceRankArrayList As System.Collections.ArrayList = Nothing
        For I As Integer = 0 To ModuleSourceRankGUI.SourceRankAssignedYearsArrayList.Count - 1
            AssignedYear = CInt(ModuleSourceRankGUI.SourceRankAssignedYearsArrayList.Item(I))
            Dim ThisSourceRankArrayList As System.Collections.ArrayList = ModuleSourceRankGUI.SourceRankAssignedDictionary.Item(AssignedYear)
            Dim PrevSourceRank As SourceRank
            Dim ThisSourceRank As SourceRank
            ' The first year has nothing to compare against and is always kept.
            If I > 0 Then
                For J As Integer = 0 To ThisSourceRankArrayList.Count - 1
                    PrevSourceRank = CType(PrevSourceRankArrayList.Item(J), SourceRank)
                    ThisSourceRank = CType(ThisSourceRankArrayList.Item(J), SourceRank)
                    If PrevSourceRank.AssetTitle <> ThisSourceRank.AssetTitle Then
                        ' AssignedYear is set to 0 here to mean "order differs, keep this year".
                        AssignedYear = 0
                        Exit For
                    End If
                Next J
                ' Removing keys from the dictionary is allowed inside this loop because the loop
                ' walks the separate year list, not the dictionary.
                If AssignedYear > 0 Then
                    PruneSourceRankAssignedDictionary = True
                    ModuleSourceRankGUI.SourceRankAssignedDictionary.Remove(AssignedYear)
                End If
            End If
            ' The comparison baseline moves to this year even when this year was just removed.
            ' Each year is therefore compared with its immediate predecessor in the original list.
            PrevSourceRankArrayList = ThisSourceRankArrayList
        Next I
    End Function
    ''' <summary>
    ''' Refreshes the sorted list of assigned years from the dictionary keys. GetSourceRankArrayList
    ''' and PruneSourceRankAssignedDictionary both rely on this list being in ascending order.
    ''' </summary>
    Public Sub BuildSourceRankAssignedArrayList()
        ModuleSourceRankGUI.SourceRankAssignedKeyColl = ModuleSourceRankGUI.SourceRankAssignedDictionary.Keys()
        ModuleSourceRankGUI.SourceRankAssignedYearsArrayList = New System.Collections.ArrayList()
        For Each SourceRankYear As Integer In ModuleSourceRankGUI.SourceRankAssignedKeyColl
            ModuleSourceRankGUI.SourceRankAssignedYearsArrayList.Add(SourceRankYear)
        Next
        ModuleSourceRankGUI.SourceRankAssignedYearsArrayList.Sort()
    End Sub
    ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
    Private Function TestNewDefaultRankDelta(ByVal LastDefaultRankDeltaYear As Integer, ByVal NewSourceRankDefaultArrayList As System.Collections.ArrayList) As Boolean
        Dim SourceRank As SourceRank, OldSourceRankDefaultArrayList As System.Collections.ArrayList, OldSourceRank As SourceRank

        ' The last stored year must already be in the default dictionary. Its list has the same
        ' length as the new one, since list membership does not vary by year.
        OldSourceRankDefaultArrayList = ModuleSourceRankGUI.SourceRankDefaultDictionary.Item(LastDefaultRankDeltaYear)
        ' Returns True at the first position where the account titles differ, which means the
        ' default order has changed.
        For I As Integer = 0 To NewSourceRankDefaultArrayList.Count - 1
            OldSourceRank = CType(OldSourceRankDefaultArrayList.Item(I), SourceRank)
            SourceRank = CType(NewSourceRankDefaultArrayList.Item(I), SourceRank)
            If OldSourceRank.AssetTitle <> SourceRank.AssetTitle Then
                Return True
            End If
        Next I
        Return False
    End Function
    ''''''''''''''''''''''''''''''''''''''''''''''''
    Public Function GetAssetShortfallRankForYear(ByVal QueryYear As Integer, ByRef AssetName As String) As Integer
        Dim SourceRankArrayList As ArrayList
        Dim SourceRank As SourceRank, AccountObject As PlanItem
        Dim TransCode As Integer

        ' Returns the 1-based position of the named account in the ranking that applies to
        ' QueryYear. It returns 0 when no ranking exists, the name is not found, or the account's
        ' code is currently 0.
        SourceRankArrayList = GetSourceRankArrayList(QueryYear)
        If SourceRankArrayList Is Nothing Then
            Return 0
        End If
        For I As Integer = 0 To SourceRankArrayList.Count - 1
            SourceRank = CType(SourceRankArrayList(I), SourceRank)
            AccountObject = CType(SourceRank.Asset, PlanItem)
            TransCode = AccountObject.ShortFallTransCode
            ' Entries before the match are counted whatever their codes, so the result is the list
            ' position, not a count of active accounts.
            If AccountObject.Title = AssetName AndAlso TransCode <> 0 Then
                Return I + 1
            End If
        Next I
        Return 0
    End Function
    ''' <summary>
    ''' Covers a payout shortfall by drawing from ranked accounts in list order until the balance
    ''' reaches the target. It returns the sum of the amounts that DoOneAccountTransaction reports.
    ''' </summary>
    Public Function GetShortfallPayouts(ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, Optional ByVal SwitchToReturnWithAmount As Boolean = False) As Decimal
        Dim I As Integer
        Dim SourceRankArrayList As ArrayList = Nothing
        Dim SourceRank As SourceRank
        Dim ShortfallPayoutsValue As Decimal = Decimal.Zero
        Dim AccountObject As PlanItem
        Dim TransCode As Integer

        ' Nothing is needed when the balance already meets or exceeds the target, so no trace is
        ' written.
        If CurrentPayOutTarget <= CurrentPayOutBalance Then
            Return 0
        Else
            ModuleTraceFile.Trace(CurrentYear, "Shortfall makeup requirement = " & ModuleDataSubRoutines.FormatDollars(CurrentPayOutTarget - CurrentPayOutBalance, "###,###,###,##0"))
            SourceRankArrayList = GetSourceRankArrayList(CurrentYear)
            ' With no ranking list the function ends without a Return, so it yields the Decimal
            ' default of 0.
            If SourceRankArrayList Is Nothing Then
                'THIS WOULD OCCUR IN CASE WHERE THERE ARE NO ACTIVE PAYOUT ACCOUNTS
            Else
                For I = 0 To SourceRankArrayList.Count - 1
                    SourceRank = CType(SourceRankArrayList(I), SourceRank)
                    AccountObject = CType(SourceRank.Asset, PlanItem)
                    TransCode = AccountObject.ShortFallTransCode
                    ' Accounts whose code has since been reset to 0 keep their place in the list
                    ' but are skipped.
                    If TransCode <> 0 Then
                        ShortfallPayoutsValue += ModuleCalculation2.DoOneAccountTransaction(AccountObject, TransCode, CurrentYear, CurrentPayOutBalance, CurrentPayOutTarget, 0D, SwitchToReturnWithAmount)
                    End If
                    ' The stop test sees new values only through the ByRef balance and target
                    ' passed to DoOneAccountTransaction. Accounts after the point where the target
                    ' is met are not touched.
                    If CurrentPayOutTarget <= CurrentPayOutBalance Then
                        Exit For
                    End If
                Next I
                Return ShortfallPayoutsValue

            End If
        End If
    End Function
    ''' <summary>
    ''' Picks the ranking list for CurrentYear: the latest stored year that is not after
    ''' CurrentYear, or the earliest stored year if CurrentYear comes before all of them. For
    ''' example, with keys 2020, 2025 and 2030, the year 2027 gets 2025, 2018 gets 2020, and 2035
    ''' gets 2030.
    ''' </summary>
    Public Function GetSourceRankArrayList(ByVal CurrentYear As Integer) As ArrayList
        Dim SourceRankArrayList As ArrayList = Nothing
        Dim SourceRankYear As Integer
        ' The committed flag chooses between user-assigned rankings and the automatic default
        ' rankings.
        If ObjectRoutines.ParametersCollection.Item(1).IsSpecifiedPayoutSequence Then
            'SOURCERANKS CAN CHANGE IN THE MIDDLE OF THE PLAN
            'THIS ROUTINE HANDLES THE CASES WHERE THERE IS AN INCREASING YEAR OF EVENTS
            'FIND THE RIGHT RANK ASSIGNMENTS BASED ON EVENT YEAR VS CURRENT YEAR
            If ModuleSourceRankGUI.SourceRankAssignedDictionary.Count = 0 Then
                Return Nothing
            End If
            SourceRankYear = CInt(ModuleSourceRankGUI.SourceRankAssignedYearsArrayList(0))
            ' The loop stops at the first stored year greater than CurrentYear. SourceRankYear
            ' then holds the year before it, and the lookup after the loop gives the same list as
            ' the one inside it.
            For I As Integer = 0 To ModuleSourceRankGUI.SourceRankAssignedYearsArrayList.Count - 1
                If CurrentYear < ModuleSourceRankGUI.SourceRankAssignedYearsArrayList(I) Then
                    SourceRankArrayList = ModuleSourceRankGUI.SourceRankAssignedDictionary.Item(SourceRankYear)
                    Exit For
                End If
                SourceRankYear = CInt(ModuleSourceRankGUI.SourceRankAssignedYearsArrayList(I))
            Next I
            SourceRankArrayList = ModuleSourceRankGUI.SourceRankAssignedDictionary.Item(SourceRankYear)
        Else
            If ModuleSourceRankGUI.SourceRankDefaultDictionary.Count = 0 Then
                Return Nothing
            End If
            ' This branch uses the same selection rule as the assigned branch, applied to the
            ' default years.
            SourceRankYear = CInt(ModuleSourceRankGUI.SourceRankDefaultYearsArrayList(0))
            For I As Integer = 0 To ModuleSourceRankGUI.SourceRankDefaultYearsArrayList.Count - 1
                If CurrentYear < ModuleSourceRankGUI.SourceRankDefaultYearsArrayList(I) Then
                    SourceRankArrayList = ModuleSourceRankGUI.SourceRankDefaultDictionary.Item(SourceRankYear)
                    Exit For
                End If
                SourceRankYear = CInt(ModuleSourceRankGUI.SourceRankDefaultYearsArrayList(I))
            Next I
            SourceRankArrayList = ModuleSourceRankGUI.SourceRankDefaultDictionary.Item(SourceRankYear)
        End If
        Return SourceRankArrayList
    End Function
#Region "Routines To set up TransCodes For Shortfall Payoutsource Accounts"
    ''' <summary>
    ''' Resets and then assigns the shortfall transaction code and tier level for every account,
    ''' annuity and IRA. The order of the codes matters when an account qualifies for more than one.
    ''' </summary>
    Private Function PrepShortFallPayoutAccounts(Optional ByVal DefaultRanking As Boolean = True) As Boolean
        'THIS FUNCTION SETS UP SHORT FALL PAYOUT CHARACTERISTICS FOR EACH APPLICABLE ACCOUNT, ANNUITY AND IRA
        'IMPORTANT:  THE ORDER THAT THE FOLLOWING CALLS ARE MADE FOR ACCOUNT TYPES IMPACTS THE RANK ORDER IN WHICH 
        'EACH ACCOUNT TYPE WILL BE SELECTED WHEN THERE ARE ACCOUNTS WITH EQUAL RANKS.
        Dim coll As PlanItem = ObjectRoutines.Accounts
        ' Every item starts at code 0, and its source-of-payout flag is recomputed. Items that
        ' match no code later stay at 0 and are left out of the ranking.
        ModuleSourceRankRoutines.InitializeShortFallTransCode(coll)
        coll = ObjectRoutines.Annuities
        ModuleSourceRankRoutines.InitializeShortFallTransCode(coll)
        coll = ObjectRoutines.IRAs
        ModuleSourceRankRoutines.InitializeShortFallTransCode(coll)
        ' The first-to-die spouse must be known before the tier levels are set, because
        ' DoTopLevelCollForOldest1st compares owners with it.
        Globals.FirstDeadSpouse = ModuleDataSubRoutines.FindFirstToDieSpouse(ObjectRoutines.ParametersCollection.Item(1).PlanCalculationStartYear)
        ' Each call overwrites the code of any account that qualifies again. For example, an
        ' account flagged both long-term gains and tax-exempt meets both 55 and 52, and ends with
        ' 52 because that call comes later.
        ModuleSourceRankRoutines.PrepSpecifiedAccounts(51)
        ModuleSourceRankRoutines.PrepSpecifiedAccounts(53)
        ModuleSourceRankRoutines.PrepSpecifiedAccounts(46)
        ModuleSourceRankRoutines.PrepSpecifiedAccounts(55)
        ModuleSourceRankRoutines.PrepSpecifiedAccounts(52)
        ModuleSourceRankRoutines.PrepSpecifiedAccounts(47)
    End Function
    ''' <summary>
    ''' Sets ShortFallTransCode to 0 and refreshes AccountIsSourceOfPayoutFunds for each item. A
    ''' missing collection is ignored.
    ''' </summary>
    Private Sub InitializeShortFallTransCode(ByRef coll As PlanItem)
        Dim theitem As PlanItem
        If coll Is Nothing Then Return
        For Each theitem In coll.theCollection
            theitem.ShortFallTransCode = 0
            theitem.AccountIsSourceOfPayoutFunds = ModuleDataSubRoutines.TestForAssetIsSourceOfPayoutFunds(theitem)
        Next theitem
    End Sub
    ''' <summary>
    ''' Applies one transaction code across accounts, annuities and IRAs, in that order.
    ''' </summary>
    Private Sub PrepSpecifiedAccounts(ByVal TransCode As Integer)
        Dim AccountRankLevel As Decimal = 0
        Dim coll As PlanItem = ObjectRoutines.Accounts
        DoTopLevelCollForOldest1st(coll, TransCode, AccountRankLevel)
        coll = ObjectRoutines.Annuities
        DoTopLevelCollForOldest1st(coll, TransCode, AccountRankLevel)
        coll = ObjectRoutines.IRAs
        DoTopLevelCollForOldest1st(coll, TransCode, AccountRankLevel)
        coll = Nothing
    End Sub
    ''' <summary>
    ''' Sets a tier level for each payout-source item based on ownership and type, then hands the
    ''' item to DoOneAccount. AccountRankLevel is passed ByVal, so it is never changed here.
    ''' </summary>
    Private Sub DoTopLevelCollForOldest1st(ByRef coll As PlanItem, ByVal TransCode As Integer, ByVal AccountRankLevel As Decimal)
        Dim AccountObject As PlanItem
        Dim OwnerRankLevel As Decimal
        Dim TestAccount As PlanItem

        If coll Is Nothing Then Return
        For Each AccountObject In coll.theCollection
            ' Only items already marked as payout sources by InitializeShortFallTransCode are
            ' tiered.
            If AccountObject.AccountIsSourceOfPayoutFunds Then
                TestAccount = AccountObject
                OwnerRankLevel = 0
                ' Items owned solely by the first-to-die spouse get low tiers: 1000 for ordinary
                ' accounts, 3500 for long-term gains, 4000 for IRAs and variable annuities not yet
                ' commenced, and 8000 for Roths.
                If TestAccount.Owner = Globals.FirstDeadSpouse AndAlso TestAccount.JointOwner = "" Then
                    If TestAccount.ObjectType = "ira" Then
                        OwnerRankLevel = 4000D 'WE WANT TO USE THE HIGHEST RANKLEVEL SINCE IT WILL GO INTO OVERFUND EVEN IF FULLY IRRMD'S ARE SATISFIED (UNLIKE PREVIOUSLY WITH IT BEING 0D
                        If TestAccount.RothIRA OrElse TestAccount.Roth401kPlan Then
                            OwnerRankLevel = 8000D   'ROTHS GO IN AFTER ALL REGULAR IRA'S
                        End If
                    ElseIf TestAccount.ObjectType = "account" AndAlso TestAccount.TaxNormalLongTermRealizedGains Then
                        OwnerRankLevel = 3500D  'SAME FOR LT CAP GAINS ACCOUNTS
                    ElseIf TestAccount.ObjectType = "annuity" AndAlso TestAccount.VariableAnnuity AndAlso TestAccount.AnnuityCommencementYear <= 0 Then
                        OwnerRankLevel = 4000D 'PUT THESE UP THERE, TOO
                    Else
                        OwnerRankLevel = 1000D 'SAME FOR TAXFREE AND MUNIBOND ACCOUNTS
                    End If
                ElseIf (TestAccount.Owner = Globals.FirstDeadSpouse OrElse TestAccount.JointOwner = Globals.FirstDeadSpouse) AndAlso TestAccount.JointOwner <> "" Then
                    If TestAccount.ObjectType = "account" AndAlso TestAccount.TaxNormalLongTermRealizedGains Then
                        OwnerRankLevel = 3500D
                    Else
                        ' For joint items involving the first-to-die spouse, long-term gains
                        ' accounts get 3500. Accounts whose own ROI is below the plan estimate get
                        ' 1000, and everything else gets 2000.
                        If TestAccount.ObjectType = "account" AndAlso TestAccount.SpecificROIForThisAccount < ObjectRoutines.Parameters.YourEstimatedROI Then
                            'EXPERIMENTAL CHANGE ON 16 APRIL 2017.  WE CHANGED THE 3RD TIER LEVEL TO ACCOMMODATE A DESIRE BY SOME TO USE SOURCE RANKS TO
                            'PUT OUTPERFORMER ACCOUNTS AT LAST.  THIS ALLOWS TREATING ALL ACCOUNT TYPES NOT-UNDERPERFORMING IN THE SAME RANKFERENCE TIER AS IRA'S
                            OwnerRankLevel = 1000D
                        Else
                            OwnerRankLevel = 2000D
                        End If
                    End If
                ElseIf TestAccount.Owner <> Globals.FirstDeadSpouse AndAlso TestAccount.JointOwner = "" Then
                    ' Items owned solely by the other spouse get higher tiers: 3000 for ordinary
                    ' accounts, 3500 for long-term gains, 6000 for IRAs and variable annuities not
                    ' yet commenced, and 9000 for Roths. Joint items that do not involve the
                    ' first-to-die spouse keep 0.
                    If TestAccount.ObjectType = "ira" Then
                        OwnerRankLevel = 6000D
                        If TestAccount.RothIRA OrElse TestAccount.Roth401kPlan Then
                            OwnerRankLevel = 9000D   'ROTHS GO IN AFTER ALL REGULAR IRA'S
                        End If
                    ElseIf TestAccount.ObjectType = "account" AndAlso TestAccount.TaxNormalLongTermRealizedGains Then
                        OwnerRankLevel = 3500D  'SAME FOR LT CAP GAINS ACCOUNTS
                    ElseIf TestAccount.ObjectType = "annuity" AndAlso TestAccount.VariableAnnuity AndAlso TestAccount.AnnuityCommencementYear <= 0 Then
                        OwnerRankLevel = 6000D 'PUT THESE UP THERE, TOO
                    Else
                        OwnerRankLevel = 3000D 'SAME FOR TAXFREE AND MUNIBOND ACCOUNTS
                    End If
                End If
                ' The tier level is worked out for every payout source, but DoOneAccount stores it
                ' only if the item meets this code's criteria.
                ModuleSourceRankRoutines.DoOneAccount(AccountObject, TransCode, AccountRankLevel, OwnerRankLevel)
                TestAccount = Nothing
            End If
        Next AccountObject
        coll = Nothing
    End Sub
    ''' <summary>
    ''' Checks whether an item fits the given code and, only if it does, stores the code and the
    ''' combined tier level. Exit Sub and Return both leave without storing anything.
    ''' </summary>
    Private Sub DoOneAccount(ByRef theAccountObject As PlanItem, ByVal TransCode As Integer, ByVal AccountRankLevel As Decimal, ByVal OwnerRankLevel As Decimal)
        Dim TestAccount As PlanItem

        TestAccount = theAccountObject
        ' The criteria are as follows. Code 51 takes plain taxable accounts. Code 55 takes
        ' long-term gains accounts. Code 52 takes federal- or state-exempt accounts. All three
        ' require unrestricted withdrawals and no irrevocable trust. Code 46 takes non-Roth IRAs,
        ' code 47 takes Roth IRAs or Roth 401(k)s, and code 53 takes variable annuities with a
        ' commencement year of 0.
        Select Case TransCode
            Case 51 'TAXFREE
                If TestAccount.ObjectType = "account" Then
                    If Not TestAccount.TaxNormalLongTermRealizedGains AndAlso Not TestAccount.TaxExemptFed AndAlso Not TestAccount.TaxExemptState Then
                        If TestAccount.WithdrawalsForPlanPayoutAreUnrestricted Then
                            If TestAccount.IrrevocableTrust Then
                                Exit Sub
                            End If
                        Else
                            Return
                        End If
                    Else
                        Return
                    End If
                Else
                    Return
                End If
            Case 55 'LTCAPGAINS
                If TestAccount.ObjectType = "account" AndAlso TestAccount.TaxNormalLongTermRealizedGains AndAlso TestAccount.WithdrawalsForPlanPayoutAreUnrestricted Then
                    If TestAccount.IrrevocableTrust Then
                        Exit Sub
                    End If
                Else
                    Return
                End If
            Case 52 'MUNI'S AND TAXFREE
                If TestAccount.ObjectType = "account" AndAlso (TestAccount.TaxExemptFed Or TestAccount.TaxExemptState) AndAlso TestAccount.WithdrawalsForPlanPayoutAreUnrestricted Then
                    If TestAccount.IrrevocableTrust Then
                        Exit Sub
                    End If
                Else
                    Return
                End If
            Case 46 'IRREGULAR IRA
                If TestAccount.ObjectType = "ira" AndAlso Not TestAccount.RothIRA Then
                    If TestAccount.Roth401kPlan Then
                        Exit Sub
                    End If

                Else
                    Return
                End If
            Case 47 'IRREGULAR ROTH IRA
                If TestAccount.ObjectType = "ira" Then
                    If Not TestAccount.RothIRA AndAlso Not TestAccount.Roth401kPlan Then
                        Exit Sub
                    End If
                Else
                    Return
                End If
            Case 53 'VARIABLE ANNUITY
                If TestAccount.ObjectType = "annuity" AndAlso TestAccount.VariableAnnuity Then
                    If TestAccount.AnnuityCommencementYear <> 0 Then
                        Exit Sub
                    End If
                Else
                    Return
                End If
            Case Else
                ' After the warning, an unrecognised code still falls through and is stored on the
                ' item.
                ModuleMsgBox.MyMsgBox("Unhandled TransCode " & TransCode & " in CollectShortfallPayoutAccounts", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Select
        TestAccount.ShortFallTransCode = TransCode
        ' PrepSpecifiedAccounts always passes 0 for AccountRankLevel, so the stored level equals
        ' OwnerRankLevel.
        TestAccount.ShortFallAccountRankLevel = AccountRankLevel + OwnerRankLevel
        TestAccount = Nothing
    End Sub
    ''' <summary>
    ''' Only items of type "account" are restricted: they need unrestricted withdrawals and must not
    ''' be irrevocable trusts. Every other object type returns True.
    ''' </summary>
    Public Function IsEligibleAccountForTransCode(ByRef AccountObject As PlanItem) As Boolean
        With AccountObject
            If .ObjectType = "account" Then
                Dim AccountTitle As String = .Title
                If Not .WithdrawalsForPlanPayoutAreUnrestricted Then
                    Return False
                ElseIf .IrrevocableTrust Then
                    Return False
                End If
            End If
        End With
        Return True
    End Function
#End Region

End Module
