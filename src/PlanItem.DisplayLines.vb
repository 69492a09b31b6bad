' Builds the label and value rows that describe one plan item, choosing which rows to add by the
' item's ObjectType and passing each pair to a LineManager through its Add method. The shortfall
' withdrawal rank is worked out first for every item, from the plan-wide settings in
' ParametersCollection item 1 and the rank dictionaries, and is later shown by the annuity,
' account and IRA cases. Instruction items (transfer, deposit, withdrawal, parameterchange) reach
' their owning item through Parent.Parent, and that owner's type decides some labels and which
' rows appear. The summary case zeroes shared totals, fills them through CollectSummaryTotals, and
' stops early when that call reports no data. QuickbuildFormat trims only the summary and
' parameters output to a shorter set of rows.
Option Strict Off
Option Explicit On

Imports System.IO
Imports Microsoft.VisualBasic.FileIO.FileSystem
Imports Microsoft.VisualBasic.ApplicationServices

Partial Friend Class PlanItem
    Implements System.IComparable

    ''' <summary>
    ''' Adds this item's display rows to LineManager, one Add per row with a label and a value. Rows
    ''' appear in the order the Add calls run. QuickbuildFormat changes only the "summary" and
    ''' "params" cases. Several cases read objects other than this item: ParametersCollection item
    ''' 1, PlanList, and the owner reached through Parent.Parent. Those must exist before the call,
    ''' or the casts and lookups below fail.
    ''' </summary>
    Private Sub FormatDisplayLines(LineManager As LineManager, Optional QuickbuildFormat As Boolean = False)

        ' Only the transfer case fills this, when it describes where tax on an IRA distribution is
        ' paid from. Starting empty lets the later length test decide whether that row is added at
        ' all.
        Dim ReducePayoutNeed As String = ""

        ' Worked out before the Select so the annuity, account and IRA cases share one value. It
        ' is computed for every object type, including those that never show a rank row.
        Dim ShortfallWithdrawalRank As String

        ' A specified payout sequence reads the assigned-rank dictionary; otherwise the
        ' default-rank dictionary is read. In both cases more than one entry means the rank
        ' differs across years, so text is shown instead of a single number.
        If ParametersCollection.Item(1).IsSpecifiedPayoutSequence Then
            ' The test is "more than one entry", so a dictionary with one entry or none falls
            ' through to a single rank below.
            If SourceRankAssignedDictionary.Count > 1 Then
                ShortfallWithdrawalRank = "Varies by year"
            Else
                ' The rank used is the one for the plan's payout start year under this item's
                ' Title. For example, a lookup result of 3 shows as "3".
                Dim Rank As Integer = GetAssetShortfallRankForYear(ParametersCollection.Item(1).PlanPayoutStartYear, Title)
                ShortfallWithdrawalRank = Rank.ToString
            End If
        Else
            ' Same rule as above, applied to the default-rank dictionary.
            If SourceRankDefaultDictionary.Count > 1 Then
                ShortfallWithdrawalRank = "Varies by year"
            Else
                ' With one default entry or none, the item's own ShortfallPayoutRank is shown as
                ' is.
                ShortfallWithdrawalRank = ShortfallPayoutRank.ToString
            End If
        End If

        ' Every row below goes to this LineManager. Moving an Add call moves its row in the
        ' output.
        With LineManager

            ' ObjectType is compared as an exact lower-case string. A value matching no case adds
            ' no rows.
            Select Case ObjectType
                ' Summary rows show plan-wide totals rather than this item's own fields.
                Case "summary"

                    ''@231.030

                    RetirementLivingExpense = 0
                    ' Totals are zeroed before CollectSummaryTotals runs. Any total that call
                    ' leaves untouched therefore prints as 0 instead of a figure from an earlier
                    ' display.
                    TotalIRA401k = 0
                    TotalRoth = 0
                    TotalNormal457Plan = 0
                    TotalOtherAsset = 0
                    TotalLongTermAsset = 0
                    TotalCost = 0
                    TotalPension = 0
                    TotalIncome = 0
                    TotalInsuranceBenefit = 0
                    TotalAnnuityBenefit = 0

                    ' A False result means there is nothing to summarize. Only the placeholder
                    ' row, and possibly the file-limit alert, are added before the sub returns, so
                    ' no total rows appear.
                    If Not CollectSummaryTotals() Then

                        ' With neither a print list nor a grid that has columns there is nowhere
                        ' to put rows, so the sub leaves without adding anything.
                        If LineManager.PrintArrayList Is Nothing AndAlso (LineManager.DataGrid Is Nothing OrElse LineManager.DataGrid.Columns.Count <= 0) Then
                            Exit Sub
                        End If

                        ' The placeholder value is a single space rather than an empty string,
                        ' like the other heading and separator rows.
                        .Add("  - - No Data Yet - -", " ")

                        ' The alert appears only when PlanList.LimitCheck returns False. The limit
                        ' shown comes from PlanList.FileNumberLimit, and the message is built in
                        ' three parts separated by blank lines.
                        If Not PlanList.LimitCheck() Then
                            Dim Line2 As String = "You are using the unregistered, free version of Forecaster," &
                                                      " and you have reached your limit of " & PlanList.FileNumberLimit & " saved plans."

                            Line2 = Line2 & vbNewLine & vbNewLine &
                                    "If you intend to save a new plan, you will have to delete an old file," &
                                    " one that you previously saved."

                            Line2 = Line2 & vbNewLine & vbNewLine &
                                    "Click on the" & vbNewLine &
                                    """Tools/Allowed Files...""" & vbNewLine & "menu selection to do this."

                            Dim Line1 As String = "   ALERT"

                            ' The alert text goes in the value column, and the short heading goes
                            ' in the label column.
                            .Add(Line1, Line2)
                        End If

                        Exit Sub

                    Else
                        ' Quickbuild output drops the heading and the living-expense row and keeps
                        ' only a separator.
                        If Not QuickbuildFormat Then
                            .Add("  - - Selective Summary - -", " ")

                            .Add("  - - - - - - - - - - - - - -", " ")

                            ' The pattern "{0:###,###,###,##0}" rounds to a whole number and adds
                            ' thousands separators. The final 0 keeps a zero value as "0". For
                            ' example, 1234567.6 prints as "1,234,568".
                            .Add(" Retirement Living Expenses", String.Format("{0:###,###,###,##0}", RetirementLivingExpense))

                            ''@201.062
                            .Add("  - - - - - - - - - - - - - -", " ")
                            ''@201.062
                        Else
                            .Add("  - - - - - - - - - - - - - -", " ")
                        End If

                    End If

                    ' Recurring costs appear only when their total is positive, so a plan without
                    ' them gets neither the row nor its extra separator.
                    If TotalCost > 0 Then
                        .Add(" Total Recurring Costs (For Two Or More Years)", String.Format("{0:###,###,###,##0}", TotalCost))
                        .Add("  - - - - - - - - - - - - - -", " ")
                    End If

                    ' These asset and pension rows appear in both full and quickbuild output.
                    .Add(" Total Traditional IRAs + 401(k)s", String.Format("{0:###,###,###,##0}", TotalIRA401k))
                    .Add(" Total Roth IRAs", String.Format("{0:###,###,###,##0}", TotalRoth))

                    .Add(" Total 457 Plans", String.Format("{0:###,###,###,##0}", TotalNormal457Plan))       ''@150a

                    ' TotalOtherAsset includes the long-term assets, so the short-term row is the
                    ' difference. For example, 100,000 of other assets with 40,000 long-term shows
                    ' 60,000 short-term and 40,000 long-term.
                    .Add(" Total Tax Normal Short Term Assets", String.Format("{0:###,###,###,##0}", TotalOtherAsset - TotalLongTermAsset))
                    .Add(" Total Long-Term Capital Gain Assets", String.Format("{0:###,###,###,##0}", TotalLongTermAsset))
                    .Add(" Total Pensions + Social Security", String.Format("{0:###,###,###,##0}", TotalPension))

                    ' Other incomes, insurance benefits and annuity benefits are left out of the
                    ' quickbuild view.
                    If Not QuickbuildFormat Then
                        .Add(" Total Other Incomes", String.Format("{0:###,###,###,##0}", TotalIncome))
                        .Add(" Total Insurance Benefits", String.Format("{0:###,###,###,##0}", TotalInsuranceBenefit))
                        .Add(" Total Annuity Benefits", String.Format("{0:###,###,###,##0}", TotalAnnuityBenefit))
                    End If

                    ' Adds traditional IRA/401(k), Roth and all other assets, long-term ones
                    ' included, because TotalOtherAsset already contains them. The 457 and pension
                    ' totals are not part of this sum. It is set after the rows are added, so it
                    ' does not change anything shown here.
                    TotalAssets = TotalIRA401k + TotalRoth + TotalOtherAsset

                    ' The description comes from the first parameters item, not from this item. An
                    ' empty title gets a placeholder, so the row never shows blank.
                    If Len(ParametersCollection.Item(1).Title) > 0 Then
                        .Add(" The Plan's Description", ParametersCollection.Item(1).Title)

                    Else
                        .Add(" The Plan's Description", " - No Description -")
                    End If

                ' Annuity rows split on VariableAnnuity. Variable annuities show account values
                ' and optional annuitization details; fixed annuities show the purchase cost and a
                ' single payout policy.
                Case "annuity"

                    ' Annuities and accounts show InitialOwner, while insurance, IRA and pension
                    ' items show Owner.
                    .Add(" Annuity's Title", Title)                                                          ''@050u
                    .Add(" Owner", InitialOwner)
                    ' Any non-empty joint owner is listed here, even one equal to the owner. The
                    ' account case below adds a check for that.
                    If Len(InitialJointOwner) > 0 Then .Add(" Joint Owner", InitialJointOwner)

                    ' The Boolean itself is passed as the value, so the row shows the flag's text
                    ' form.
                    .Add(" A Variable Annuity", VariableAnnuity)

                    If True = VariableAnnuity Then                                                       ''@150.019

                        ' A variable annuity shows both the whole account value and the part that
                        ' came from contributions.
                        .Add(" Starting Total Value Of Account", String.Format("{0:###,###,###,##0}", StartingValue))
                        .Add(" Starting Value Of Your Contributions", String.Format("{0:###,###,###,##0}", StartingContributionValue))

                        ' A commencement year of 0 or less means not annuitized. In that case the
                        ' rate row is still added, with an empty value. When annuitized, a rate of
                        ' 0 or less shows "Missing" instead of a percentage.
                        If AnnuityCommencementYear > 0 Then
                            .Add(" Annuity Commencement Year", CInt(AnnuityCommencementYear))
                            If AnnuitizationInterestRate > 0 Then
                                .Add(" Assumed Annuitization Interest Rate", FormatPercent(AnnuitizationInterestRate))
                            Else
                                .Add(" Assumed Annuitization Interest Rate", "Missing")
                            End If
                        Else
                            .Add(" Annuity Commencement Year", "Not Annuitized")
                            .Add(" Assumed Annuitization Interest Rate", "")
                        End If
                    Else
                        ' For a fixed annuity the purchase cost is read from
                        ' StartingContributionValue, the same field a variable annuity shows as
                        ' contributions.
                        .Add(" Purchase Cost Of Annuity", String.Format("{0:###,###,###,##0}", StartingContributionValue))

                        .Add(" Annuity Commencement Year", CInt(AnnuityCommencementYear))

                        ' Select Case True takes the first policy flag that is True. If several
                        ' are set, Single Life wins over Term Certain, which wins over Contingent.
                        ' With none set, no policy rows are added.
                        Select Case True

                            Case SingleLifeAnnuityPolicy
                                ' Each policy branch shows its flag and then the amount fields
                                ' that belong to that policy.
                                .Add(" Single Life Annuity Policy", SingleLifeAnnuityPolicy)
                                .Add(" Single Life Annuity Amount", String.Format("{0:###,###,###,##0}", SingleLifeAnnuityAmount))

                            Case TermCertainAnnuityPolicy
                                .Add(" Term Certain Annuity Policy", TermCertainAnnuityPolicy)
                                .Add(" Term Certain Period", CInt(TermCertainPeriod))
                                .Add(" Term Certain Annuity Amount", String.Format("{0:###,###,###,##0}", TermCertainAmount))

                            Case ContingentAnnuitantPolicy
                                .Add(" Contingent Annuitant Policy", ContingentAnnuitantPolicy)
                                .Add(" Contingent Policy Life Annuity Amount", String.Format("{0:###,###,###,##0}", ContingentAnnuitantLifeAnnuityAmount))
                                ' FormatPercent multiplies by 100 and adds a percent sign, so 0.5
                                ' shows as 50%, with the number of decimals taken from regional
                                ' settings.
                                .Add(" Contingent Beneficiary Percentage", FormatPercent(ContingentBeneficiaryPercentage))

                        End Select

                    End If

                    ' A value of -1 marks an unset per-account override. Any other value,
                    ' including 0, is shown. The deviation row is considered only when a specific
                    ' earnings rate is set.
                    If SpecificROIForThisAccount <> -1 Then
                        .Add(" Specific Earnings Percentage Rate", FormatPercent(SpecificROIForThisAccount))
                        If SpecificSDForThisAccountROI <> -1 Then
                            .Add(" Specific Earnings Rate Standard Deviation", FormatPercent(SpecificSDForThisAccountROI))
                        End If
                    End If

                    ' Federal and state tax overrides use the same -1 marker, each on its own.
                    If SpecificFedTaxRateForThisAccount <> -1 Then
                        .Add(" Specific Federal Income Tax Rate", FormatPercent(SpecificFedTaxRateForThisAccount))
                    End If

                    If SpecificStateTaxRateForThisAccount <> -1 Then
                        .Add(" Specific State Income Tax Rate", FormatPercent(SpecificStateTaxRateForThisAccount))
                    End If


                    ' An empty description still gets a row with an empty value, so the
                    ' Description label is always present for this item type.
                    If Len(Description) > 0 Then                                                        ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If

                    ' Shows the value computed before the Select: a rank number, or "Varies by
                    ' year".
                    .Add(" Shortfall Withdrawal Rank", ShortfallWithdrawalRank)

                ' Account rows describe ownership, trust form, withdrawal mode and tax treatment.
                ' Each of the last three is chosen from its flags in a fixed order of precedence.
                Case "account"

                    .Add(" Account's Title", Title)
                    .Add(" Owner", InitialOwner)

                    ' The joint owner is shown only when present and different from the owner. A
                    ' joint owner equal to the owner adds no row.
                    If Len(InitialJointOwner) > 0 AndAlso InitialJointOwner <> InitialOwner Then
                        .Add(" Joint Owner", InitialJointOwner)
                    End If

                    ' A negative starting value is treated as unset and shows an empty value,
                    ' while 0 shows as "0".
                    If StartingValue >= 0 Then
                        .Add(" Starting Value", String.Format("{0:###,###,###,##0}", StartingValue))
                    Else
                        .Add(" Starting Value", "")
                    End If

                    ' Only one trust row is added. A terminating joint trust is checked first,
                    ' then irrevocable; otherwise the account is shown as normal.
                    If JointTrustTerminating Then                                                       ''@011p
                        .Add(" Joint Trust (Terminating)", "True")
                    ElseIf IrrevocableTrust Then
                        .Add(" Irrevocable Trust", "True")
                    Else
                        .Add(" Normal Account Or Trust", "True")
                    End If

                    ' The first withdrawal mode that is set wins. If no flag is set, no withdrawal
                    ' row appears.
                    If WithdrawalsForPlanPayoutAreUnrestricted Then                                     ''@070v
                        .Add(" Withdrawals Are Unrestricted", "True")
                    ElseIf WithdrawalsForPlanPayoutAsSpecified Then
                        .Add(" Withdrawals Only As Specified", "True")
                    ElseIf WithdrawalsForPlanPayoutNotAllowed Then
                        .Add(" Withdrawals Are Not Allowed", "True")
                    ElseIf TotalBalanceIsSpentYearly Then
                        .Add(" Total Balance Is Used Up Yearly", "True")
                    End If

                    ' Tax treatments are tested in order and only the first match is shown. Both
                    ' exemptions together are tested before either one alone, so that combination
                    ' gets its own label.
                    If TaxNormal Then
                        .Add(" Tax Normal", "True")
                    ElseIf TaxNormalDeferred Then                                                       ''@100
                        .Add(" Tax Normal - Deferred", "True")
                    ElseIf TaxExemptFed And TaxExemptState Then                                         ''@100
                        .Add(" Tax Exempt Federal And State", "True")
                    ElseIf TaxExemptFed Then
                        .Add(" Tax Exempt Federal", "True")
                    ElseIf TaxExemptState Then
                        .Add(" Tax Exempt State", "True")
                    ElseIf TaxNormalLongTermRealizedGains Then
                        .Add(" Tax Normal - Long-Term Capital Gain", "True")
                        ' With the overall realized gain percentage set, each of its four parts is
                        ' listed, and an unset part (-1) shows as 0% rather than blank. With the
                        ' overall percentage unset, only that row is shown, as 0%.
                        If RealizedGainPercentage <> -1 Then                              '' @013d
                            .Add(" Realized Gain Percentage", FormatPercent(RealizedGainPercentage))

                            If RealizedGainDividendPercentage <> -1 Then
                                .Add(" Realized Gain's Qualified Dividend Percentage", FormatPercent(RealizedGainDividendPercentage))
                            Else
                                .Add(" Realized Gain's Qualified Dividend Percentage", FormatPercent(0))
                            End If

                            If RealizedGainLongTermPercentage <> -1 Then
                                .Add(" Realized Gain's Long-Term Percentage", FormatPercent(RealizedGainLongTermPercentage))
                            Else
                                .Add(" Realized Gain's Long-Term Percentage", FormatPercent(0))
                            End If

                            If RealizedGainTaxFreePercentage <> -1 Then
                                .Add(" Realized Gain's Tax-Free Percentage", FormatPercent(RealizedGainTaxFreePercentage))
                            Else
                                .Add(" Realized Gain's Tax-Free Percentage", FormatPercent(0))
                            End If

                            If RealizedGainTaxNormalPercentage <> -1 Then
                                .Add(" Realized Gain's Ordinary Income Percentage", FormatPercent(RealizedGainTaxNormalPercentage))
                            Else
                                .Add(" Realized Gain's Ordinary Income Percentage", FormatPercent(0))
                            End If

                        Else
                            ' An unset overall percentage shows as 0%, matching how the unset
                            ' parts are shown above.
                            .Add(" Realized Gain Percentage", FormatPercent(0))
                        End If

                        ' Unlike the percentages, an unset cost basis (-1) shows as an empty
                        ' value, not as 0.
                        If CostBasis <> -1 Then
                            .Add(" Cost Basis", String.Format("{0:###,###,###,##0}", CostBasis))
                        Else
                            .Add(" Cost Basis", "")
                        End If
                    End If

                    ' These are the same per-account override rows annuities show, followed by a
                    ' long-term tax rate override that only accounts show.
                    If SpecificROIForThisAccount <> -1 Then
                        .Add(" Specific Earnings Percentage Rate", FormatPercent(SpecificROIForThisAccount))

                        If SpecificSDForThisAccountROI <> -1 Then
                            .Add(" Specific Earnings Rate Standard Deviation", FormatPercent(SpecificSDForThisAccountROI))
                        End If
                    End If

                    If SpecificFedTaxRateForThisAccount <> -1 Then
                        .Add(" Specific Federal Income Tax Rate", FormatPercent(SpecificFedTaxRateForThisAccount))
                    End If

                    If SpecificStateTaxRateForThisAccount <> -1 Then
                        .Add(" Specific State Income Tax Rate", FormatPercent(SpecificStateTaxRateForThisAccount))
                    End If

                    If SpecificLongTermTaxRateForThisAccount <> -1 Then
                        .Add(" Specific Federal Long-Term Tax Rate", FormatPercent(SpecificLongTermTaxRateForThisAccount))
                    End If

                    ' For this field a value of 0 or less hides the row; the -1 test is not used
                    ' here.
                    If LongTermCapitalGainPercentage > 0 Then
                        .Add(" % Of Income As Long-term Capital Gain", FormatPercent(LongTermCapitalGainPercentage))
                    End If

                    If Len(Description) > 0 Then                                                        ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If

                    .Add(" Shortfall Withdrawal Rank", ShortfallWithdrawalRank)

                ' Insurance policy rows show the policy kind, the insured persons, the amounts,
                ' and cash value details for variable policies.
                Case "insurance"

                    .Add(" Insurance Policy's Title", Title)                                            ''@050u
                    .Add(" Owner", Owner)

                    ' One policy kind is shown, in this order of precedence. With no flag set, no
                    ' kind row appears.
                    If StraightLifePolicy Then
                        .Add(" Straight Life Policy", "True")
                    ElseIf SecondToDiePolicy Then
                        .Add(" Second-To-Die Policy", "True")
                    ElseIf VariablePolicy Then
                        .Add(" Variable Policy", "True")
                    End If

                    ' The insured person is always listed, whatever the policy kind.
                    .Add(" Insured Person", InsuredPerson)
                    ' A joint insured person is listed only for second-to-die policies.
                    If SecondToDiePolicy Then .Add(" Joint Insured Person", JointInsuredPerson)

                    ' Benefit and premium amounts are shown for every kind, including 0.
                    .Add(" Benefit Amount", String.Format("{0:###,###,###,##0}", BenefitAmount))
                    .Add(" Premium Amount", String.Format("{0:###,###,###,##0}", PremiumAmount))

                    ' Only variable policies show a cash value and earnings overrides. The cash
                    ' value is read from StartingValue, and these labels end with a colon, unlike
                    ' the same rows elsewhere.
                    If VariablePolicy Then
                        .Add(" Present Cash Value Of Variable Policy", String.Format("{0:###,###,###,##0}", StartingValue))
                        If SpecificROIForThisAccount <> -1 Then
                            .Add(" Specific Earnings Percentage Rate:", FormatPercent(SpecificROIForThisAccount))
                            If SpecificSDForThisAccountROI <> -1 Then
                                .Add(" Specific Earnings Rate Standard Deviation:", FormatPercent(SpecificSDForThisAccountROI))
                            End If
                        End If
                    End If

                    If Len(Description) > 0 Then                                                        ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If

                ' IRA rows cover traditional IRAs, Roth IRAs, 401(k)s, Roth 401(k)s and 457 plans,
                ' told apart by four flags.
                Case "ira"

                    .Add(" IRA or Other Plan Title", Title)                                             ''@142a

                    .Add(" Owner", Owner)

                    If StartingValue >= 0 Then
                        .Add(" Starting Value", String.Format("{0:###,###,###,##0}", StartingValue))
                    Else
                        .Add(" Starting Value", "")
                    End If

                    ' An IRA counts as traditional when none of the four plan flags is set, and
                    ' only then is cost basis shown. Here a value of 0 or less, not just -1, gives
                    ' an empty cost basis.
                    If Not RothIRA AndAlso Not Normal401kPlan AndAlso Not Roth401kPlan AndAlso Not Normal457Plan Then
                        If CostBasis > 0 Then
                            .Add(" Cost Basis", String.Format("{0:###,###,###,##0}", CostBasis))
                        Else
                            .Add(" Cost Basis", "")
                        End If
                        .Add(" This is a traditional IRA account", "True")
                    End If

                    ' Each flag is tested on its own, so if more than one is set, each adds its
                    ' own row.
                    If RothIRA Then .Add(" This is a Roth IRA account", RothIRA)                        ''@150a
                    If Normal401kPlan Then .Add(" This is a 401(k) account", Normal401kPlan)            ''@100a
                    If Roth401kPlan Then .Add(" This is a Roth 401(k) account", Roth401kPlan)           ''@150a
                    If Normal457Plan Then .Add(" This is a 457 plan account", Normal457Plan)            ''@210.0140

                    ' IRAs show only the earnings overrides. Tax rate overrides are not listed for
                    ' them.
                    If SpecificROIForThisAccount <> -1 Then
                        .Add(" Specific Earnings Percentage Rate", FormatPercent(SpecificROIForThisAccount))

                        If SpecificSDForThisAccountROI <> -1 Then
                            .Add(" Specific Earnings Rate Standard Deviation", FormatPercent(SpecificSDForThisAccountROI))
                        End If
                    End If

                    If Len(Description) > 0 Then                                                        ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If

                    ' Shows the shared rank value, as for annuities and accounts.
                    .Add(" Shortfall Withdrawal Rank", ShortfallWithdrawalRank)

                ' A pension item describes either another income or a pension. Both branches end
                ' with the same tax override and description rows.
                Case "pension"                                                                          ''@050u

                    ' Other incomes reuse the term-certain fields: PensionStartYear for the start,
                    ' TermCertainPeriod for the period and TermCertainAmount for the amount.
                    If OtherIncome Then
                        .Add(" Other Income Title", Title)
                        .Add(" Owner", Owner)
                        .Add(" Income Start Year", CInt(PensionStartYear))
                        .Add(" Income Period", CInt(TermCertainPeriod))
                        .Add(" Income Amount", String.Format("{0:###,###,###,##0}", TermCertainAmount))
                    Else
                        .Add(" Pension's Title", Title)
                        .Add(" Owner", Owner)

                        ' CInt turns the stored year into a whole number before it is shown.
                        .Add(" Pension Start Year", CInt(PensionStartYear))                             ''@010c

                        ' Payout options follow this precedence: term certain, then contingent
                        ' annuitant, then single life as the fallback when neither flag is set.
                        If TermCertainPayoutOption Then
                            .Add(" Term Certain Pension Option", "True")
                            .Add(" Term Certain Period", CInt(TermCertainPeriod))
                            .Add(" Pension Amount", String.Format("{0:###,###,###,##0}", TermCertainAmount))
                        ElseIf ContingentAnnuitantPayoutOption Then
                            ' Social Security is held as a contingent-annuitant payout. It shows
                            ' survivor wording but reads the same amount and percentage fields.
                            If SocialSecurityBenefit Then                                               ''@040a
                                .Add(" Social Security Benefit", "True")
                                .Add(" Benefit Amount", String.Format("{0:###,###,###,##0}", ContingentAnnuitantLifeAnnuityAmount))                  ''@111g
                                .Add(" Survivor Benefit Percentage", FormatPercent(ContingentBeneficiaryPercentage))
                            Else

                                .Add(" Contingent Annuitant Pension Option", "True")
                                .Add(" Pension Amount", String.Format("{0:###,###,###,##0}", ContingentAnnuitantLifeAnnuityAmount))                  ''@111g
                                .Add(" Contingent Beneficiary Percentage", FormatPercent(ContingentBeneficiaryPercentage))                      ''@151q
                            End If
                        Else
                            ' The single-life fallback reads SingleLifeAnnuityAmount.
                            .Add(" Single Life Pension Option", "True")
                            .Add(" Pension Amount", String.Format("{0:###,###,###,##0}", SingleLifeAnnuityAmount))
                        End If

                        ' For Social Security, an index rate of 0 or more is shown as a rate,
                        ' including 0%, and only a negative rate shows the global COLA text.
                        ' "Index Continues" appears when the survivor percentage is above 0.
                        If SocialSecurityBenefit Then                                                      ''@040k
                            If IndexRate >= 0 Then
                                .Add(" Index Rate", FormatPercent(IndexRate))                              ''@040n
                            Else
                                .Add(" Index Rate", "Based On Plan's Global COLA")                      ''@040n
                            End If
                            If ContingentBeneficiaryPercentage > 0 Then                                     ''@040n
                                .Add(" Index Continues", IndexContinues)                                    ''@040n
                            End If
                        Else
                            ' For other pensions, indexing rows appear only when the rate is
                            ' positive or COLA indexing is set, and a positive rate takes
                            ' precedence over the COLA flag. "Indexing Continues" also needs the
                            ' contingent option with a percentage above 0.
                            If IndexRate > 0 Or IndexedByCola Then                                          ''@040n
                                If IndexRate > 0 Then                                                       ''@040n
                                    .Add(" Index Rate", FormatPercent(IndexRate))                          ''@040n
                                ElseIf IndexedByCola Then                                                   ''@040n
                                    .Add(" Index Rate", "Based On Plan's Global COLA")                  ''@040n
                                End If

                                If ContingentAnnuitantPayoutOption AndAlso ContingentBeneficiaryPercentage > 0 Then                                     ''@040q
                                    .Add(" Indexing Continues", IndexContinues)                                ''@040q
                                End If
                            End If
                        End If

                    End If

                    ' Tax overrides are shown for both pensions and other incomes, outside the
                    ' branch above.
                    If SpecificFedTaxRateForThisAccount <> -1 Then
                        .Add(" Specific Federal Income Tax Rate", FormatPercent(SpecificFedTaxRateForThisAccount))
                    End If

                    If SpecificStateTaxRateForThisAccount <> -1 Then
                        .Add(" Specific State Income Tax Rate", FormatPercent(SpecificStateTaxRateForThisAccount))
                    End If

                    If Len(Description) > 0 Then                                                        ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If

                ' Person rows show name, birth date, life expectancy age and principal status.
                Case "person"                                                                           ''@231.071


                    .Add(" Person's Name", Title)                                                       ''@050u
                    ' Shows the birth date as an abbreviated month name, the day without a leading
                    ' zero, and a four-digit year.
                    .Add(" Birth Date", String.Format("{0:MMM d yyyy}", BirthDate))                                   ''@150a 
                    ' The "###" pattern rounds to a whole number without separators, so 87.6 shows
                    ' as "88".
                    .Add(" Age At End Of Life Expectancy", CStr(Format(LifeExpectancy, "###")))

                    ' The label calls this flag "Principal" although the field it reads is
                    ' IsASpouse.
                    .Add(" This Person Is A Principal", IsASpouse)

                    ' The funding source, disability and expense reduction at death rows appear
                    ' only for principals.
                    If IsASpouse Then                                                                  ''@020p
                        .Add(" Is A Source Of Expense Funds", IsASourceOfPayoutFunds)                    '' @020m
                        .Add(" Is Totally And Permanently Disabled", IsDisabled)                     ''@070b
                        ' The reduction is stored as a fraction, so 0.3 shows as 30%.
                        .Add(" At Death, Reduce Retirement Expenses By", FormatPercent(ExpensesReductionRate))       ''@130
                    End If

                    If Len(Description) > 0 Then                                                       ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If

                ' Plan-wide parameter rows. Quickbuild output stops after the federal tax rate.
                Case "params"                                                                           ''@050u

                    ' The calculation start year and payout start year are separate fields, each
                    ' converted with CInt.
                    .Add(" The Calculation Start Year", CInt(PlanCalculationStartYear))                ''@111p

                    .Add(" Living Expenses (Excluding Taxes) At Start Of Calculations:", String.Format("{0:###,###,###,##0}", PlanYearlyBuyingPower))             ''@231.073

                    .Add(" Retirement Payout Start Year", CInt(PlanPayoutStartYear))

                    .Add(" Cost Of Living Adjustment Percentage", FormatPercent(CostOfLivingAdjustment))

                    .Add(" Earnings Rate For All Accounts", FormatPercent(YourEstimatedROI))                    ''@210.0080

                    .Add(" Effective Federal Tax Rate", FormatPercent(YourFederalTaxRate))

                    If QuickbuildFormat Then                                                          ''@210.0080
                        ' Exit Select leaves the Select Case ObjectType block, so in quickbuild
                        ' none of the later parameter rows are added and the sub ends.
                        Exit Select
                    End If

                    .Add(" Effective State Tax Rate", FormatPercent(YourStateTaxRate))

                    .Add(" Capital Gains Tax Rate", FormatPercent(CapitalGainsTax))

                    ' Money amounts use the thousands pattern, and each amount's index rate is
                    ' shown right after it as a percentage.
                    .Add(" Individual Yearly Gift Tax Exclusion", String.Format("{0:###,###,###,##0}", IndividualYearlyGiftTaxExclusion))

                    .Add(" Individual Yearly Gift Tax Exclusion Index Rate", FormatPercent(YearlyGiftExclusionIndexRate))

                    .Add(" Unified Credit Tax Exemption", String.Format("{0:###,###,###,##0}", UnifiedCreditTaxExemption))

                    .Add(" Unified Credit Tax Exemption Index Rate", FormatPercent(UnifiedCreditExemptionIndexRate))

                    .Add(" Excess Estate Tax Rate", FormatPercent(ExcessEstateTaxRate))

                    .Add(" Excess Gift Tax Rate", FormatPercent(ExcessGiftTaxRate))

                    ' An empty destination title shows "Not Specified" instead of a blank.
                    If Len(SurplusPayoutDestinationTitle) > 0 Then                                        ''@060i
                        .Add(" Surplus Payout Destination Account", SurplusPayoutDestinationTitle)
                    Else
                        .Add(" Surplus Payout Destination Account", " - - Not Specified - - ")

                    End If

                    ' The label asks whether the default sequence is used, so the flag is
                    ' inverted: a specified sequence shows False.
                    .Add(" Using Default Shortfall Sequence", Not IsSpecifiedPayoutSequence)

                    ' The randomizing rows (both deviations, the COLA option, seed and trials)
                    ' appear only when either standard deviation is positive. With both at 0 or
                    ' less, all five are hidden.
                    If ROIsd > 0 Or COLAsd > 0 Then                                                      ''@101c
                        .Add(" ROI Standard Deviation", FormatPercent(ROIsd))
                        .Add(" COLA Standard Deviation", FormatPercent(COLAsd))
                        .Add(" Apply the randomizing COLA deviations to specified index rates also", ColaForIndexes)
                        .Add(" Random Number Seed", Seed)
                        .Add(" Number Of Trials", Trials)
                    End If

                    If Len(Description) > 0 Then                                                        ''@013q
                        .Add(" Parameters' Description", Description)
                    Else
                        .Add(" Parameters' Description", "")
                    End If

                ' Beneficiary rows. The percentage and the amount are each shown only when above
                ' 0, so a beneficiary can show either one, both, or neither.
                Case "beneficiary"

                    .Add(" Beneficiary Name", BeneficiaryName)                                          ''@050u

                    If BeneficiaryPercent > 0 Then
                        .Add(" Beneficiary's Percentage", FormatPercent(BeneficiaryPercent))
                    End If

                    If BeneficiaryAmount > 0 Then
                        .Add(" Beneficiary's Amount", String.Format("{0:###,###,###,##0}", BeneficiaryAmount))
                    End If

                    If SweepBalance Then
                        ' The sweep row appears only when set, so an unset sweep adds nothing
                        ' rather than a False row.
                        .Add(" Sweep Balance To Pay All Remaining", SweepBalance)
                    End If

                    If Len(Description) > 0 Then                                                           ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If

                    ' The status row is always added, reading IgnoreNow: set shows Disabled, clear
                    ' shows Enabled.
                    If IgnoreNow Then                                                                          ''@012m
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If

                ' Transfer instruction rows. Apart from the destination, description and status,
                ' most rows appear only when their value is positive or their flag is set.
                Case "transfer"

                    .Add(" Destination Title", DestinationTitle)

                    ' Income-only is shown only when set. Its label depends on the owner's tax
                    ' treatment, not on this item.
                    If TransferIncomeOnly Then
                        ' Parent must be an instruction collection whose Parent is the owning item, or
                        ' CType throws. The label follows the owner's tax type: realized gain for
                        ' long-term gain accounts, income otherwise.
                        If CType(Parent, PlanItem).Parent.TaxNormalLongTermRealizedGains Then  ''@005y
                            .Add(" Transfer Realized Gain", TransferIncomeOnly)
                        Else                                                                            ''@005y
                            .Add(" Transfer Income Only", TransferIncomeOnly)
                        End If                                                                            ''@005y
                    End If

                    If SweepBalance Then
                        .Add(" Sweep Balance To Withdraw All Remaining", SweepBalance)
                    End If

                    ' Percentage, withdrawal amount and delivery amount are separate rows, and
                    ' each is hidden at 0.
                    If TransferPercent > 0 Then
                        .Add(" Transfer Percentage", FormatPercent(TransferPercent))
                    End If

                    If TransferWithdrawalAmount > 0 Then
                        .Add(" Transfer Withdrawal Amount", String.Format("{0:###,###,###,##0}", TransferWithdrawalAmount))
                    End If

                    If TransferDeliveryAmount > 0 Then
                        .Add(" Transfer Delivery Amount", String.Format("{0:###,###,###,##0}", TransferDeliveryAmount))
                    End If

                    If TransferStartYear > 0 Then
                        ' Start year and duration are converted with CInt, while cycle years are
                        ' passed as stored.
                        .Add(" Transfer Start Year", CInt(TransferStartYear))
                    End If

                    If TransferPeriodYears > 0 Then
                        .Add(" Transfer Duration Years", CInt(TransferPeriodYears))
                    End If

                    If InstructionCycleYears > 0 Then
                        .Add(" Transfer Cycle Years", InstructionCycleYears)
                    End If

                    ' For transfers the no-penalty row needs both flags set. The withdrawal case
                    ' below shows it whenever DistributionFromIRA is set.
                    If DistributionFromIRA AndAlso DistributionHasNoPenaltyTax Then
                        .Add(" Special Early Distribution With No Penalty Tax", DistributionHasNoPenaltyTax)
                    End If

                    ' A positive rate wins over COLA indexing. The indexing start row below
                    ' follows only when one of the two applies.
                    If IndexRate > 0 Then
                        .Add(" Index Rate", FormatPercent(IndexRate))
                    ElseIf IndexedByCola Then
                        .Add(" Index Rate", "Based On Plan's Global COLA")
                    End If

                    If IndexRate > 0 Or IndexedByCola Then
                        ' Indexing starts either at the plan's start year or, for any other
                        ' IndexStartYear value, at the transfer's own start year.
                        If IndexStartYear = IndexingStartYear.PLANSTARTYEAR Then
                            .Add(" Indexing Starts", "Plan's Start Year")
                        Else
                            .Add(" Indexing Starts", "Tranfer's Start Year")
                        End If
                    End If

                    ' "Indexing Continues" requires the contingent option and a beneficiary
                    ' percentage above 0.
                    If ContingentAnnuitantPayoutOption AndAlso ContingentBeneficiaryPercentage > 0 Then
                        .Add(" Indexing Continues", IndexContinues)
                    End If

                    ' The timing row appears only when the transfer runs before the year's
                    ' earnings are calculated.
                    If DoTransferBeforeEarningsCalc Then
                        .Add(" Transfer Before Year's Earnings Are Calculated", DoTransferBeforeEarningsCalc)       ''@020u
                    End If

                    ' The tax-source row applies only to distributions whose owner is not a Roth
                    ' IRA, Roth 401(k) or 457 plan. Each test casts Parent again, so the same
                    ' parent-chain requirement as above holds.
                    If DistributionFromIRA AndAlso
                       Not CType(Parent, PlanItem).Parent.RothIRA AndAlso                          ''@150a
                       Not CType(Parent, PlanItem).Parent.Roth401kPlan AndAlso                     ''@150a
                       Not CType(Parent, PlanItem).Parent.Normal457Plan Then                       ''@150a

                        ' Payment from an outside source takes precedence and never gets the rate
                        ' suffix.
                        If IRATaxFromOtherSourceOption Then
                            ReducePayoutNeed = " Pay from outside source, no accounts reduced."
                        Else
                            ' Choosing IRA funds, or choosing none of the three options, both give
                            ' "Pay from distributed amount". The selected-account option is
                            ' reached only when it is the one set.
                            If IRATaxFromIRAFundsOption OrElse                                 ''@010u
                                       (Not IRATaxFromOtherSourceOption AndAlso                 ''@010u
                                        Not IRATaxFromIRAFundsOption AndAlso                    ''@010u
                                        Not IRATaxFromSelectedAccountOption) Then               ''@010u
                                ReducePayoutNeed = " Pay from distributed amount."         ''@150q
                            ElseIf IRATaxFromSelectedAccountOption Then                             ''@010u
                                ' The selected account is named by its title, and the text follows
                                ' the same leading-space style as the other row values.
                                ReducePayoutNeed = " Pay from account: " & IRATaxSourceTitle        ''@010u
                            End If
                            ' A positive specified rate is appended. For example, an account
                            ' titled Savings with rate 0.25 gives " Pay from account: Savings at
                            ' rate = 25%", with decimals per regional settings.
                            If IRATaxSpecifiedTaxRate > 0 Then                                      ''@120
                                ReducePayoutNeed &= " at rate = " & FormatPercent(IRATaxSpecifiedTaxRate)      ''@120
                            End If
                        End If
                        If ReducePayoutNeed.Length > 0 Then
                            .Add(" If Any Distribution Income Tax Due", ReducePayoutNeed)       ''@010q
                        End If
                    End If

                    If Len(Description) > 0 Then                                                           ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If

                    If IgnoreNow Then                                                                            ''@012m
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If

                ' Deposit rows follow the transfer layout. The amount is always shown, even when
                ' it is 0.
                Case "deposit"

                    .Add(" Deposit Amount", String.Format("{0:###,###,###,##0}", DepositAmount))

                    If DepositStartYear > 0 Then
                        .Add(" Deposit Start Year", CInt(DepositStartYear))
                    End If

                    If DepositPeriodYears > 0 Then
                        .Add(" Deposit Duration Years", CInt(DepositPeriodYears))
                    End If

                    If InstructionCycleYears > 0 Then
                        .Add(" Deposit Cycle Years", InstructionCycleYears)
                    End If

                    ' The cost-basis row applies only when the owner's type is "ira" and it is not
                    ' a Roth IRA, Roth 401(k) or 457 plan.
                    If CType(Parent, PlanItem).Parent.ObjectType = "ira" AndAlso        ''@130
                         Not CType(Parent, PlanItem).Parent.RothIRA AndAlso             ''@150a
                         Not CType(Parent, PlanItem).Parent.Roth401kPlan AndAlso        ''@150a
                         Not CType(Parent, PlanItem).Parent.Normal457Plan Then          ''@150a
                        ' The Boolean is shown as is, so False also produces a row.
                        .Add(" Adds To Cost Basis", DepositAddsToCostBasis)
                    End If

                    ' Index rows follow the same rules as transfers, with the deposit's own
                    ' wording.
                    If IndexRate > 0 Then
                        .Add(" Index Rate", FormatPercent(IndexRate))
                    ElseIf IndexedByCola Then
                        .Add(" Index Rate", "Based On Plan's Global COLA")
                    End If

                    If IndexRate > 0 Or IndexedByCola Then
                        ' Any IndexStartYear other than the plan start shows the deposit's own
                        ' start year.
                        If IndexStartYear = IndexingStartYear.PLANSTARTYEAR Then
                            .Add(" Indexing Starts", "Plan's Start Year")
                        Else
                            .Add(" Indexing Starts", "Deposit's Start Year")
                        End If
                    End If

                    If ContingentAnnuitantPayoutOption AndAlso ContingentBeneficiaryPercentage > 0 Then
                        .Add(" Indexing Continues", IndexContinues)
                    End If

                    If Len(Description) > 0 Then                                                           ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If

                    If IgnoreNow Then                                                                      ''@012m
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If

                ' Cost rows read the Payin fields. The amount is always shown.
                Case "cost"

                    .Add(" Amount Of Cost", String.Format("{0:###,###,###,##0}", PayinAmount))

                    ' Start year, duration and cycle rows are each hidden at 0.
                    If PayinStartYear > 0 Then
                        .Add(" Start Year Of Cost", CInt(PayinStartYear))
                    End If

                    If PayinPeriodYears > 0 Then
                        .Add(" Cost Duration Years", CInt(PayinPeriodYears))
                    End If

                    If InstructionCycleYears > 0 Then
                        .Add(" Cost Cycle Years", InstructionCycleYears)
                    End If

                    If IndexRate > 0 Then
                        .Add(" Index Rate", FormatPercent(IndexRate))
                    ElseIf IndexedByCola Then
                        .Add(" Index Rate", "Based On Plan's Global COLA")
                    End If

                    If IndexRate > 0 Or IndexedByCola Then
                        If IndexStartYear = IndexingStartYear.PLANSTARTYEAR Then
                            .Add(" Indexing Starts", "Plan's Start Year")
                        Else
                            ' Any IndexStartYear other than the plan start shows the cost's own
                            ' start year.
                            .Add(" Indexing Starts", "Cost's Start Year")
                        End If
                    End If

                    If ContingentAnnuitantPayoutOption AndAlso ContingentBeneficiaryPercentage > 0 Then
                        .Add(" Indexing Continues", IndexContinues)
                    End If

                    If Len(Description) > 0 Then                                                           ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If


                    ' As in the other instructions, the status row is always present.
                    If IgnoreNow Then                                                                      ''@012m
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If


                ' Withdrawal rows read the Payout fields, and the amount row appears only when
                ' positive.
                Case "withdrawal"

                    If PayoutAmount > 0 Then                                                              ''@130
                        .Add(" Withdrawal Amount", String.Format("{0:###,###,###,##0}", PayoutAmount))    ''@130
                    End If

                    ' For long-term gain owners, income-only is labelled as a realized gain
                    ' withdrawal. The same parent-chain cast as for transfers applies.
                    If PayoutIncomeOnly Then
                        If CType(Parent, PlanItem).Parent.TaxNormalLongTermRealizedGains Then  ''@005y
                            .Add(" Withdraw Realized Gain", PayoutIncomeOnly)
                        Else                                                                            ''@005y
                            .Add(" Withdraw Income Only", PayoutIncomeOnly)
                        End If ''@005y
                    End If

                    If SweepBalance Then
                        .Add(" Sweep Balance To Take All Remaining", SweepBalance)
                    End If

                    ' Percentage, start year, duration and cycle rows are each hidden at 0.
                    If PayoutPercent > 0 Then
                        .Add(" Withdrawal Percentage", FormatPercent(PayoutPercent))
                    End If

                    If PayoutStartYear > 0 Then
                        .Add(" Withdrawal Start Year", CInt(PayoutStartYear))
                    End If

                    If PayoutPeriodYears > 0 Then
                        .Add(" Withdrawal Duration Years", CInt(PayoutPeriodYears))
                    End If

                    If InstructionCycleYears > 0 Then
                        .Add(" Withdrawal Cycle Years", InstructionCycleYears)
                    End If

                    ' Here the no-penalty row is shown whenever the distribution flag is set, with
                    ' the penalty flag's value True or False.
                    If DistributionFromIRA Then
                        .Add(" Special Early Distribution With No Penalty Tax", DistributionHasNoPenaltyTax)
                    End If

                    If IndexRate > 0 Then
                        .Add(" Index Rate", FormatPercent(IndexRate))
                    ElseIf IndexedByCola Then
                        .Add(" Index Rate", "Based On Plan's Global COLA")
                    End If

                    If IndexRate > 0 Or IndexedByCola Then
                        If IndexStartYear = IndexingStartYear.PLANSTARTYEAR Then
                            .Add(" Indexing Starts", "Plan's Start Year")
                        Else
                            ' Any IndexStartYear other than the plan start shows the withdrawal's
                            ' own start year.
                            .Add(" Indexing Starts", "Withdrawal's Start Year")
                        End If
                    End If

                    If ContingentAnnuitantPayoutOption AndAlso ContingentBeneficiaryPercentage > 0 Then
                        .Add(" Indexing Continues", IndexContinues)
                    End If

                    If Len(Description) > 0 Then                                                           ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If

                    If IgnoreNow Then                                                                      ''@012m
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If


                ' Parameter change rows depend on the owner's type. A change under the parameters
                ' item gets the full set, some owner types add earnings and capital gains rows,
                ' and every owner gets the income tax rows.
                Case "parameterchange"                                                                          ''@231.071

                    ' True only when the owner is the parameters item. Inflation, living expense
                    ' and gift and estate rows are gated on it.
                    Dim ParametersChangeDictionary As Boolean = False

                    Dim EarningsAllowed As Boolean = False

                    If CType(Parent, PlanItem).Parent.ObjectType = "params" Then            ''@092g
                        ParametersChangeDictionary = True
                    End If

                    ' The params, annuity, account, insurance and ira owner types get the earnings
                    ' rate and capital gains rows; any other owner type does not.
                    Select Case CType(Parent, PlanItem).Parent.ObjectType                ''@092g
                        Case "params", "annuity", "account", "insurance", "ira"                                ''@092g
                            EarningsAllowed = True                                                      ''@092g
                    End Select                                                                          ''@092g

                    ' The effective year is shown only when positive.
                    If ParmChangeEffectiveYear > 0 Then
                        .Add(" Effective Year", ParmChangeEffectiveYear)
                    End If

                    If EarningsAllowed Then                                                             ''@092g
                        ' In parameter changes a negative value shows as an empty value, but the
                        ' row is still added.
                        If ParmChangeEarningsRate >= 0 Then
                            .Add(" Earnings Rate", FormatPercent(ParmChangeEarningsRate))
                        Else
                            .Add(" Earnings Rate", "")
                        End If
                    End If

                    ' Federal and state income tax rows are added for every owner type.
                    If ParmChangeFederalIncomeTax >= 0 Then
                        .Add(" Federal Income Tax", FormatPercent(ParmChangeFederalIncomeTax))
                    Else
                        .Add(" Federal Income Tax", "")
                    End If

                    If ParmChangeStateIncomeTax >= 0 Then
                        .Add(" State Income Tax", FormatPercent(ParmChangeStateIncomeTax))
                    Else
                        .Add(" State Income Tax", "")
                    End If

                    If EarningsAllowed Then                                                             ''@092g
                        If ParmChangeCapitalGainsTax >= 0 Then
                            .Add(" Capital Gains Tax", FormatPercent(ParmChangeCapitalGainsTax))
                        Else
                            .Add(" Capital Gains Tax", "")
                        End If
                    End If

                    If ParametersChangeDictionary Then
                        If ParmChangeInflationRate >= 0 Then
                            .Add(" Inflation Rate", FormatPercent(ParmChangeInflationRate))
                        Else
                            .Add(" Inflation Rate", "")
                        End If

                        ' The factor is a multiplier around 1 and is shown as a signed percentage
                        ' change: 1.05 shows 5%, and 0.9 shows "-" followed by 10%. The minus sign
                        ' is added by hand, and FormatPercent is applied to the positive
                        ' difference.
                        If ParmChangeLivingExpenseChangeFactor >= 0 Then

                            If ParmChangeLivingExpenseChangeFactor >= 1 Then
                                .Add(" Living Expense Change Percent", FormatPercent(ParmChangeLivingExpenseChangeFactor - 1))
                            Else
                                .Add(" Living Expense Change Percent", "-" & FormatPercent(1 - ParmChangeLivingExpenseChangeFactor))
                            End If

                        ElseIf ParmChangeLivingExpenseChangeDelta <> -1 Then
                            ' The delta is considered only when the factor is negative, and -1 is
                            ' its unset marker. A positive delta gets a "+" prefix, and a value
                            ' below -1 keeps its own minus, so -2500 shows "-2,500". A delta of
                            ' exactly 0, or between -1 and 0, adds no row at all.
                            If ParmChangeLivingExpenseChangeDelta > 0 Then
                                .Add(" Living Expense Change Amount", "+" & String.Format("{0:###,###,###,##0}", ParmChangeLivingExpenseChangeDelta))
                            ElseIf ParmChangeLivingExpenseChangeDelta < -1 Then

                                .Add(" Living Expense Change Amount", String.Format("{0:###,###,###,##0}", ParmChangeLivingExpenseChangeDelta))
                            End If

                        Else
                            ' With neither a factor nor a delta set, an empty change row is shown.
                            .Add(" Living Expense Change", "")
                        End If

                        ' Gift and estate values follow the same rule as the rates: a negative
                        ' value shows as empty.
                        If ParmChangeIndividualYearlyGiftTaxExclusion >= 0 Then
                            .Add(" Individual Yearly Gift Tax Exclusion", String.Format("{0:###,###,###,##0}", ParmChangeIndividualYearlyGiftTaxExclusion))
                        Else
                            .Add(" Individual Yearly Gift Tax Exclusion", "")
                        End If

                        If ParmChangeYearlyGiftExclusionIndexRate >= 0 Then
                            .Add(" Individual Yearly Gift Tax Exclusion Index Rate", FormatPercent(ParmChangeYearlyGiftExclusionIndexRate))
                        Else
                            .Add(" Individual Yearly Gift Tax Exclusion Index Rate", "")
                        End If

                        If ParmChangeUnifiedCreditTaxExemption >= 0 Then
                            .Add(" Unified Credit Tax Exemption", String.Format("{0:###,###,###,##0}", ParmChangeUnifiedCreditTaxExemption))
                        Else
                            .Add(" Unified Credit Tax Exemption", "")
                        End If

                        If ParmChangeUnifiedCreditExemptionIndexRate >= 0 Then
                            .Add(" Unified Credit Tax Exemption Index Rate", FormatPercent(ParmChangeUnifiedCreditExemptionIndexRate))
                        Else
                            .Add(" Unified Credit Tax Exemption Index Rate", "")
                        End If

                        If ParmChangeExcessEstateTaxRate >= 0 Then
                            .Add(" Excess Estate Tax Rate", FormatPercent(ParmChangeExcessEstateTaxRate))
                        Else
                            .Add(" Excess Estate Tax Rate", "")
                        End If

                        If ParmChangeExcessGiftTaxRate >= 0 Then
                            .Add(" Excess Gift Tax Rate", FormatPercent(ParmChangeExcessGiftTaxRate))
                        Else
                            .Add(" Excess Gift Tax Rate", "")

                        End If
                    End If

                    ' Description and status close the row list for every instruction type.
                    If Len(Description) > 0 Then                                                           ''@013q
                        .Add(" Description", Description)
                    Else
                        .Add(" Description", "")
                    End If

                    If IgnoreNow Then                                                                      ''@012m
                        .Add(" Status", "Disabled")
                    Else
                        .Add(" Status", "Enabled")
                    End If

                ' A collection node adds only a count row, chosen by CollectionType.
                Case "collection"                                                                     ''@250

                    ' Each listed type shows myCollection.Count as text. A type matching no case
                    ' adds nothing.
                    Select Case CollectionType

                        Case "account"
                            .Add(" Number of Accounts", CStr(myCollection.Count))

                        Case "annuity"
                            .Add(" Number of Annuities", CStr(myCollection.Count))

                        Case "insurance"
                            .Add(" Number of Insurances", CStr(myCollection.Count))

                        Case "ira"
                            .Add(" Number of IRAs or Other Plans", CStr(myCollection.Count))

                        Case "pension"
                            .Add(" Number of Pensions or Other Incomes", CStr(myCollection.Count))


                        Case "person"
                            .Add(" Number of Persons", CStr(myCollection.Count))

                        Case "params"
                            ' The "params" collection shows "None" instead of a count.
                            .Add(" Parameters", "None")

                        Case "beneficiary"

                            .Add(" Number of Beneficiaries", CStr(myCollection.Count))

                        Case "transfer"

                            .Add(" Number of Transfers", CStr(myCollection.Count))

                        Case "deposit"

                            .Add(" Number of Deposits", CStr(myCollection.Count))

                        Case "cost"

                            .Add(" Number of Costs", CStr(myCollection.Count))

                        Case "withdrawal"

                            .Add(" Number of Withdrawals", CStr(myCollection.Count))

                        Case "parameterchange"

                            ' Parameter change collections are counted like the other instruction
                            ' collections.
                            .Add(" Number of Parameter Changes", CStr(myCollection.Count))
                    End Select

            End Select

        End With                                 ''@050e
    End Sub

End Class
