Partial Friend Class PlanItem

#Region "SUMMARY PAGE ROUTINES AND VARIABLES"

    'The summary page is where the total starting worth is given for owner-entered or
    'computed.
    'All items in the source collection are added sequentially to obtain the total.

    ''' <summary>
    ''' Maps a summary-page button to the object that data entry should open. On a virgin plan,
    ''' button 1 also builds the whole quick-start plan and returns this plan.
    ''' </summary>
    Private Function GetDataEntryTargetObjectFromSummary(ByVal ButtonNumber As Integer) As PlanItem
        'This is 'natural' order of data-entry and is used to traverse the sequence from start 
        'to end for 'Next/Previous' functioning of Data Entry navigation.

        'Returns 'Nothing' if data-entry on that 'button' is not supported

        Dim returnObject As PlanItem = Nothing

        If IsVirginPlan() Then
            'Virgin plan.
            Select Case ButtonNumber
                Case 1
                    'plan item Persons ("Spouses")
                    Person1 = Persons.AddNewItem()
                    ' Both persons are spouses and both are marked as sources of payout funds.
                    Person1.IsASpouse = True
                    Person1.IsASourceOfPayoutFunds = True
                    Person2 = Persons.AddNewItem()
                    Person2.IsASpouse = True
                    Person2.IsASourceOfPayoutFunds = True

                    'plan items in ParametersCollection
                    'For now this is only top/default of Parameters Obj, which is a singleton.
                    Parameters = ParametersCollection.AddNewItem()
                    Parameters.PlanYearlyBuyingPower = -1 '0 is concrete value. Use '-1' for default value.
                    Parameters.CostOfLivingAdjustment = -1 '0 is concrete value. Use '-1' for default value.
                    Parameters.ColaForIndexes = False 'This param led to changing raise scenarios data structure
                    ' The start year comes from the local clock at the moment of creation,
                    ' narrowed to Short.
                    Parameters.PlanCalculationStartYear = CType(Year(Now), Short)
                    Parameters.PlanPayoutStartYear = -1 '0 is concrete value. Use '-1' for default value.
                    Parameters.YourEstimatedROI = -1 '0 is concrete value. Use '-1' for default value.
                    Parameters.YourFederalTaxRate = -1 '0 is concrete value. Use '-1' for default value.
                    Parameters.Description = "Quick Start Parameters"

                    'Plan costs account (cost of living).
                    CostAccount = Accounts.AddNewItem()
                    CostAccount.Title = "Retirement Fixed Costs"
                    CostAccount.TotalBalanceIsSpentYearly = True
                    CostAccount.Description = "This account represents all your fixed costs."
                    'plan instruction in cost account
                    CostInstruction = CostAccount.Payins.AddNewItem()
                    ' Items with a -1 amount are skipped by CollectInstructionTotals, which counts
                    ' only positive amounts.
                    CostInstruction.PayinAmount = -1
                    CostInstruction.Description = "This amount is paid yearly to the fixed cost account."

                    'plan item tax-normal asset account
                    NormalAccount = Accounts.AddNewItem()
                    NormalAccount.Title = "Tax-Normal Asset Account"
                    ' Of the accounts built here, only this one is flagged as an unrestricted
                    ' payout source.
                    NormalAccount.WithdrawalsForPlanPayoutAreUnrestricted = True
                    NormalAccount.Description = "This account represents all your tax-normal money assets."
                    'plan instructions in tax-normal account
                    Deposit1Instruction = NormalAccount.Deposits.AddNewItem()
                    Deposit1Instruction.DepositAmount = -1
                    Deposit1Instruction.Description = "This amount is deposited yearly until retirement."
                    Deposit2Instruction = NormalAccount.Deposits.AddNewItem()
                    Deposit2Instruction.DepositAmount = -1
                    Deposit2Instruction.Description = "This amount is a windfall amount deposited once."
                    ' A 1-year period makes this deposit the single windfall. The other deposit
                    ' instructions here do not set a period.
                    Deposit2Instruction.DepositPeriodYears = 1

                    'plan items in retirement accounts
                    NormalIra1Account = IRAs.AddNewItem()
                    ' Normal IRAs, Roth IRAs and 401(k)s all go into the IRAs collection. Without
                    ' a RothIRA or Normal457Plan flag, these and the 401(k) items are summed into
                    ' TotalIRA401k.
                    NormalIra2Account = IRAs.AddNewItem()
                    NormalIra1Account.Title = "Your IRA"
                    NormalIra2Account.Title = "Spouse IRA"
                    'plan instruction in retirement account
                    DepositNormalIra1Instruction = NormalIra1Account.Deposits.AddNewItem()
                    DepositNormalIra2Instruction = NormalIra2Account.Deposits.AddNewItem()
                    DepositNormalIra1Instruction.DepositAmount = -1
                    DepositNormalIra2Instruction.DepositAmount = -1
                    DepositNormalIra1Instruction.Description = "This is the yearly contribution to your traditional IRA"
                    DepositNormalIra2Instruction.Description = "This is the yearly contribution to your spouse's traditional IRA"

                    'plan items in retirement accounts
                    RothIra1Account = IRAs.AddNewItem()
                    RothIra2Account = IRAs.AddNewItem()
                    RothIra1Account.Title = "Your Roth IRA"
                    RothIra2Account.Title = "Spouse Roth IRA"
                    ' The RothIRA flag is what routes these balances to TotalRoth.
                    RothIra1Account.RothIRA = True
                    RothIra2Account.RothIRA = True
                    'plan instruction in retirement account
                    DepositRothIra1Instruction = RothIra1Account.Deposits.AddNewItem()
                    DepositRothIra2Instruction = RothIra2Account.Deposits.AddNewItem()
                    DepositRothIra1Instruction.DepositAmount = -1
                    DepositRothIra2Instruction.DepositAmount = -1
                    DepositRothIra1Instruction.Description = "This is the yearly contribution to your Roth IRA"
                    DepositRothIra2Instruction.Description = "This is the yearly contribution to your spouse's Roth IRA"

                    'plan items in retirement accounts
                    a401k1Account = IRAs.AddNewItem()
                    a401k2Account = IRAs.AddNewItem()
                    a401k1Account.Title = "Your 401(k)"
                    a401k2Account.Title = "Spouse 401(k)"
                    'plan instruction in retirement account
                    Deposit401k1Instruction = a401k1Account.Deposits.AddNewItem()
                    Deposit401k2Instruction = a401k2Account.Deposits.AddNewItem()
                    Deposit401k1Instruction.DepositAmount = -1
                    Deposit401k2Instruction.DepositAmount = -1
                    Deposit401k1Instruction.Description = "This is the yearly contribution to your 401(k) plan"
                    Deposit401k2Instruction.Description = "This is the yearly contribution to your spouse's 401(k) plan"

                    'plan items in pension accounts
                    PensionSS1Account = Pensions.AddNewItem()
                    PensionSS2Account = Pensions.AddNewItem()
                    PensionSS1Account.Title = "Your Social Security"
                    PensionSS2Account.Title = "Spouse Social Security"
                    PensionSS1Account.SocialSecurityBenefit = True
                    PensionSS2Account.SocialSecurityBenefit = True
                    ' These flags choose which amount the pension totals read. Social Security
                    ' uses ContingentAnnuitantLifeAnnuityAmount, and the pensions below use
                    ' SingleLifeAnnuityAmount.
                    PensionSS1Account.ContingentAnnuitantPayoutOption = True
                    PensionSS2Account.ContingentAnnuitantPayoutOption = True

                    'plan items in pension accounts
                    Pension1Account = Pensions.AddNewItem()
                    Pension2Account = Pensions.AddNewItem()
                    Pension1Account.Title = "Your Pension"
                    Pension2Account.Title = "Spouse Pension"
                    Pension1Account.SingleLifeAnnuityPayoutOption = True
                    Pension2Account.SingleLifeAnnuityPayoutOption = True
                    ' Returns the plan itself once every default item exists.
                    returnObject = Me
                Case 2
                    ' Each call appends another parameters item, but CollectSummaryTotals reads
                    ' only Item(1).
                    returnObject = ParametersCollection.AddNewItem()
                Case Else
                    returnObject = Nothing
            End Select
        Else
            'Plan has been entered and has beginning data.
            Select Case ButtonNumber
                Case 1
                    returnObject = New PlanItem("plandescription", False) 'Awkward structure, but follows general 'loop rules'.
                Case Else
                    returnObject = Nothing
            End Select
        End If

        Return returnObject
    End Function

    ''' <summary>
    ''' Fills the summary totals from every asset, pension and income collection. A False result
    ''' means no parameters item exists yet, so the plan is treated as virgin and nothing is summed.
    ''' </summary>
    Private Function CollectSummaryTotals() As Boolean
        'Returns FALSE if there are no ParametersCollection items

        'PURPOSE: Summary page
        'This returns the total worth of all accounts in the plan.
        'This total worth constitutes the startup amounts for which 
        'withdrawal rates and values apply.

        'Return normalized descriptions and base income for display in plan summary.
        Dim PC As PlanItem = ParametersCollection
        If PC.Count = 0 Then
            Return False 'This is the summary return to tell 'plan loading' that the file is virgin.
        Else
            ' Collections are indexed from 1 here. Only the first parameters item supplies the
            ' description and yearly living expense.
            RetirementPlanDescription = PC.Item(1).Title
            ' On a quick-start plan this can still be -1, the not-entered marker.
            RetirementLivingExpense = PC.Item(1).PlanYearlyBuyingPower
        End If

        ' Totals are added onto the current field values and are not zeroed here, so they must
        ' start at zero for one pass to give the plan totals.
        GetCollectionTotals(Accounts)
        GetCollectionTotals(Annuities)
        GetCollectionTotals(Insurances)
        GetCollectionTotals(IRAs)
        GetCollectionTotals(Pensions)
        Return True
    End Function

    Private Sub GetCollectionTotals(ByRef Collection1 As PlanItem)
        If Collection1 Is Nothing Then Exit Sub
        Dim TargetPlanItem As PlanItem
        For Each TargetPlanItem In Collection1.theCollection
            'collection is recursive.
            Select Case Collection1.CollectionType
                ' The branch follows the containing collection's type, so every item in one
                ' collection is summed the same way. Only positive amounts count throughout, so
                ' zero, negatives and the -1 marker are skipped.
                Case "account"
                    If TargetPlanItem.StartingValue > 0 Then
                        TotalOtherAsset += TargetPlanItem.StartingValue
                        ' Long-term assets are a subset of other assets. A flagged 10,000 account
                        ' adds 10,000 to both TotalOtherAsset and TotalLongTermAsset.
                        If TargetPlanItem.TaxNormalLongTermRealizedGains Then TotalLongTermAsset += TargetPlanItem.StartingValue
                    End If
                ' If more than one flag is set, term-certain wins, then single-life, then
                ' variable. An annuity with none of them adds nothing.
                Case "annuity"
                    'Annuity items have one of the next three, but not more than one.
                    If TargetPlanItem.TermCertainAnnuityPolicy Then
                        If TargetPlanItem.TermCertainAmount > 0 Then
                            TotalAnnuityBenefit += TargetPlanItem.TermCertainAmount
                        End If
                    ElseIf TargetPlanItem.SingleLifeAnnuityPolicy Then
                        If TargetPlanItem.SingleLifeAnnuityAmount > 0 Then
                            TotalAnnuityBenefit += TargetPlanItem.SingleLifeAnnuityAmount
                        End If
                    ElseIf TargetPlanItem.VariableAnnuity Then
                        If TargetPlanItem.StartingValue > 0 Then TotalAnnuityBenefit += TargetPlanItem.StartingValue
                    End If
                Case "insurance"
                    'Insurance items will always have the following two values, but each can be zero.
                    'Sum of values is used to create a base value to be increased.
                    If TargetPlanItem.VariablePolicy Then
                        If TargetPlanItem.StartingValue > 0 Then
                            TotalInsuranceBenefit += TargetPlanItem.StartingValue
                        End If
                    End If
                    ' For a variable policy both values add up. A 5,000 cash value and a 100,000
                    ' benefit give 105,000.
                    If TargetPlanItem.BenefitAmount > 0 Then
                        TotalInsuranceBenefit += TargetPlanItem.BenefitAmount
                    End If
                Case "ira"
                    ' Roth takes precedence over 457. Any other IRA item, including the default
                    ' 401(k) accounts, lands in TotalIRA401k.
                    If TargetPlanItem.RothIRA Then
                        If TargetPlanItem.StartingValue > 0 Then TotalRoth += TargetPlanItem.StartingValue
                    ElseIf TargetPlanItem.Normal457Plan Then
                        If TargetPlanItem.StartingValue > 0 Then TotalNormal457Plan += TargetPlanItem.StartingValue
                    ElseIf TargetPlanItem.StartingValue > 0 Then
                        TotalIRA401k += TargetPlanItem.StartingValue
                    End If
                Case "pension"
                    ' Other income is read from TermCertainAmount and goes to TotalIncome, never
                    ' to TotalPension.
                    If TargetPlanItem.OtherIncome Then
                        If TargetPlanItem.TermCertainAmount > 0 Then
                            TotalIncome += TargetPlanItem.TermCertainAmount
                        End If
                    ElseIf TargetPlanItem.TermCertainPayoutOption Then
                        If TargetPlanItem.TermCertainAmount > 0 Then
                            TotalPension += TargetPlanItem.TermCertainAmount
                        End If
                    ElseIf TargetPlanItem.ContingentAnnuitantPayoutOption Then
                        If TargetPlanItem.ContingentAnnuitantLifeAnnuityAmount > 0 Then
                            TotalPension += TargetPlanItem.ContingentAnnuitantLifeAnnuityAmount
                        End If
                    Else 'SingleLifeAnnuityPayoutOption
                        ' This branch also takes items that have no payout option flag set.
                        If TargetPlanItem.SingleLifeAnnuityAmount > 0 Then
                            TotalPension += TargetPlanItem.SingleLifeAnnuityAmount
                        End If
                    End If
            End Select
            ' Instruction sub-collections are walked for every item whatever its type. Only cost
            ' instructions change a total.
            CollectInstructionTotals(TargetPlanItem.Payins)
            CollectInstructionTotals(TargetPlanItem.Payouts)
            CollectInstructionTotals(TargetPlanItem.Transfers)
            CollectInstructionTotals(TargetPlanItem.Deposits)
        Next TargetPlanItem


    End Sub

    ''' <summary>
    ''' Adds each cost instruction's yearly amount once to TotalCost. The other instruction types
    ''' are passed over.
    ''' </summary>
    Private Sub CollectInstructionTotals(ByRef Collection1 As PlanItem)
        'This only computes base value of cost accounts.
        If Collection1 Is Nothing Then Exit Sub
        Dim TargetPlanItem As PlanItem
        For Each TargetPlanItem In Collection1.theCollection
            'collection is recursive.
            Select Case Collection1.CollectionType
                Case "transfer", "deposit"
                    'do nothing
                Case "cost" 'needs special treatment
                    ' A period of 1 year or less is excluded, so one-time costs stay out of the
                    ' base. A 2,000 payin over 5 years adds 2,000, not 10,000.
                    If TargetPlanItem.PayinPeriodYears > 1 AndAlso TargetPlanItem.PayinAmount > 0 Then TotalCost += TargetPlanItem.PayinAmount
                Case "withdrawal"
            End Select
        Next TargetPlanItem
    End Sub

#End Region

End Class
