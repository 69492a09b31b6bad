' Turns a plan item's ObjectType, and for collection nodes its CollectionType, into what the
' outline form shows for it: which help text goes into the form's rich text box, which button
' numbers count as delete buttons, and the caption of its tree view node. The three public methods
' dispatch on the same type strings independently of each other, so a new item type needs a case
' in each Select block. Item captions are built from the item's own fields. Long descriptions are
' trimmed by the private helper to at most thirty characters after the prefix.
Partial Friend Class PlanItem
    Implements IComparable

    ''' <summary>
    ''' Individual items get the "02" help resource for their kind. Collection nodes go through the
    ''' inner Select on CollectionType and get the "01" resource. A type string that matches no case
    ''' loads nothing.
    ''' </summary>
    Public Sub LoadHelpTabText(ByRef theForm As FormOutline)

        Select Case ObjectType
            Case Is = "summary"
                ' The summary node has two help texts, chosen by IsVirginPlan each time this runs.
                If IsVirginPlan() Then
                    theForm.RichTextBoxLoadText(My.Resources.HelpSummary01)
                Else
                    theForm.RichTextBoxLoadText(My.Resources.HelpSummary02)
                End If
            Case Is = "annuity"
                theForm.RichTextBoxLoadText(My.Resources.HelpAnnuities02)
            Case Is = "account"
                theForm.RichTextBoxLoadText(My.Resources.HelpAccounts02)
            Case Is = "insurance"
                theForm.RichTextBoxLoadText(My.Resources.HelpInsurances02)
            Case Is = "ira"
                theForm.RichTextBoxLoadText(My.Resources.HelpIras02)
            Case Is = "pension"
                theForm.RichTextBoxLoadText(My.Resources.HelpPensions02)
            Case Is = "person"
                theForm.RichTextBoxLoadText(My.Resources.HelpPersons02)
            ' The params item uses HelpParameters01, the same text as the params collection node,
            ' rather than a "02" text of its own.
            Case Is = "params"
                theForm.RichTextBoxLoadText(My.Resources.HelpParameters01)
            ' Result nodes make no RichTextBoxLoadText call, so the form's box is not reloaded for
            ' them.
            Case Is = "planresults"
            Case Is = "montecarloresults"
            Case Is = "beneficiary"
                theForm.RichTextBoxLoadText(My.Resources.HelpBeneficiaries02)
            Case Is = "transfer"
                theForm.RichTextBoxLoadText(My.Resources.HelpTransfers02)
            Case Is = "deposit"
                theForm.RichTextBoxLoadText(My.Resources.HelpDeposits02)
            Case Is = "cost"
                theForm.RichTextBoxLoadText(My.Resources.HelpCosts02)
            Case Is = "withdrawal"
                theForm.RichTextBoxLoadText(My.Resources.HelpWithdrawals02)
            Case Is = "parameterchange"
                theForm.RichTextBoxLoadText(My.Resources.HelpParameterChanges02)
            Case Is = "collection"

                ' Collection nodes take their help from the kind of item they hold, not from their
                ' own ObjectType.
                Select Case CollectionType
                    Case Is = "account"
                        theForm.RichTextBoxLoadText(My.Resources.HelpAccounts01)
                    Case Is = "annuity"
                        theForm.RichTextBoxLoadText(My.Resources.HelpAnnuities01)
                    Case Is = "insurance"
                        theForm.RichTextBoxLoadText(My.Resources.HelpInsurances01)
                    Case Is = "ira"
                        theForm.RichTextBoxLoadText(My.Resources.HelpIras01)
                    Case Is = "pension"
                        theForm.RichTextBoxLoadText(My.Resources.HelpPensions01)
                    Case Is = "person"
                        theForm.RichTextBoxLoadText(My.Resources.HelpPersons01)
                    Case Is = "params"
                        theForm.RichTextBoxLoadText(My.Resources.HelpParameters01)
                    Case Is = "beneficiary"
                        theForm.RichTextBoxLoadText(My.Resources.HelpBeneficiaries01)
                    Case Is = "transfer"
                        theForm.RichTextBoxLoadText(My.Resources.HelpTransfers01)
                    Case Is = "deposit"
                        theForm.RichTextBoxLoadText(My.Resources.HelpDeposits01)
                    Case Is = "cost"
                        theForm.RichTextBoxLoadText(My.Resources.HelpCosts01)
                    Case Is = "withdrawal"
                        theForm.RichTextBoxLoadText(My.Resources.HelpWithdrawals01)
                    Case Is = "parameterchange"
                        theForm.RichTextBoxLoadText(My.Resources.HelpParameterChanges01)
                End Select
        End Select

    End Sub

    ''' <summary>
    ''' Returns True only for button numbers -1 and 2 on the annuity, account, insurance, ira,
    ''' pension, person, beneficiary, transfer, deposit, cost, withdrawal and parameterchange types.
    ''' Every other button, and the summary, params, result and collection types or an unmatched
    ''' type, gives False.
    ''' </summary>
    Public Function IsDeleteButton(ByVal ButtonNumber As Integer) As Boolean

        Select Case ObjectType
            Case Is = "summary"
                Return False
            Case Is = "annuity"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
                Return False

            Case Is = "account"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
                Return False

            Case Is = "insurance"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
                Return False

            Case Is = "ira"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
                Return False

            Case Is = "pension"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
                Return False

            Case Is = "person"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
                Return False

            ' These cases, and collection below, reach the end of the function without a Return,
            ' so it yields Boolean's default, False.
            Case Is = "params"
            Case Is = "planresults"
            Case Is = "montecarloresults"

            ' These cases have no explicit Return False. Any button other than -1 or 2 falls out
            ' of the Select and the function still returns the default False.
            Case Is = "beneficiary"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
            Case Is = "transfer"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
            Case Is = "deposit"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
            Case Is = "cost"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
            Case Is = "withdrawal"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
            Case Is = "parameterchange"
                If ButtonNumber = -1 Then Return True
                If ButtonNumber = 2 Then Return True
            Case Is = "collection"

        End Select

    End Function

    ''' <summary>
    ''' Collection nodes return a fixed plural label. The other types build TempText from their
    ''' fields, and types without a case fall back to Title.
    ''' </summary>
    Public Function GetTreeViewNodeText() As String

        ' Stays empty for a case that assigns nothing. For example, a transfer with no
        ' income-only, sweep, percent or amount set and no start, period or cycle values yields an
        ' empty caption.
        Dim TempText As String = ""

        Select Case ObjectType
            Case Is = "collection"
                Select Case CollectionType
                    Case Is = "account"
                        Return "Accounts"
                    Case Is = "annuity"
                        Return "Annuities"
                    Case Is = "insurance"
                        Return "Insurances"
                    Case Is = "ira"
                        Return "IRAs & Other Plans"
                    Case Is = "pension"
                        Return "Pensions & Other Incomes"
                    Case Is = "person"
                        Return "Persons"
                    Case Is = "params"
                        Return "Global Plan Parameters"
                    Case Is = "beneficiary"
                        Return "Beneficiaries"
                    Case Is = "transfer"
                        Return "Transfers"
                    Case Is = "deposit"
                        Return "Deposits"
                    Case Is = "cost"
                        Return "Costs"
                    Case Is = "withdrawal"
                        Return "Withdrawals"
                    Case Is = "parameterchange"
                        Return "Parameter Changes"
                    ' An unknown collection type gives an empty caption.
                    Case Else
                        Return ""
                End Select

            Case Is = "params"
                ' A description such as "Base case" becomes "Initial Details - Base case". An
                ' empty one leaves just the prefix.
                Return MakeTreeViewNodeTextFromStrings("Initial Details - ", Description)

            Case Is = "beneficiary"
                TempText = BeneficiaryName

                ' Checks run in order: a positive percent, then sweep, then a positive amount. If
                ' none applies, only the name is shown. Name "Trust" with percent 0.25 gives
                ' "Trust - 25.00%", and amount 50000 gives "Trust - 50,000".
                If BeneficiaryPercent > 0 Then
                    TempText += " - " + FormatPercent(BeneficiaryPercent)
                Else
                    If SweepBalance Then
                        TempText += " - Sweep"
                    Else
                        If BeneficiaryAmount > 0 Then
                            TempText += " - " + Format(BeneficiaryAmount, "###,###,###,##0")
                        End If
                    End If
                End If

            Case Is = "transfer"
                ' The order of checks is income-only, sweep, percent, withdrawal amount, then
                ' delivery amount. If none applies, TempText stays "" and even the destination
                ' title is omitted. DestinationTitle "Savings" with percent 0.1 and a period of 5
                ' gives "Savings 10.00% for 5 years".
                Dim d As String = DestinationTitle
                If TransferIncomeOnly Then
                    ' The income-only label depends on a flag read two Parent levels up. That
                    ' reference must be set whenever a transfer's caption is built.
                    If Parent.Parent.TaxNormalLongTermRealizedGains Then
                        TempText = d + ": Realized Gain"
                    Else
                        TempText = d + ": Income Only"
                    End If
                Else
                    If SweepBalance Then
                        TempText = d + " Sweep"
                    Else
                        If TransferPercent > 0 Then
                            TempText = d + " " + FormatPercent(TransferPercent)
                        Else
                            If TransferWithdrawalAmount > 0 Then
                                TempText = d + " " + Format(TransferWithdrawalAmount, "###,###,###,##0")
                            Else
                                If TransferDeliveryAmount > 0 Then
                                    TempText = d + " " + Format(TransferDeliveryAmount, "###,###,###,##0")
                                End If
                            End If
                        End If
                    End If
                End If

                ' A start year or period of zero or less adds nothing. A period of exactly 1 uses
                ' the singular wording. Any positive InstructionCycleYears appends "periodically".
                If TransferStartYear > 0 Then
                    TempText += (" starting " & TransferStartYear)
                End If
                If TransferPeriodYears = 1 Then
                    TempText += (" for 1 year")
                ElseIf TransferPeriodYears > 1 Then
                    TempText += (" for " & TransferPeriodYears & " years")
                End If
                If InstructionCycleYears > 0 Then
                    TempText += (" periodically")
                End If

            Case Is = "deposit"
                ' The amount is always shown, so a zero deposit reads "0". The format rounds to
                ' whole units and groups thousands, e.g. 1234567.8 gives "1,234,568".
                TempText = Format(DepositAmount, "###,###,###,##0")
                If DepositStartYear > 0 Then
                    TempText += (" starting " & DepositStartYear)
                End If
                If DepositPeriodYears = 1 Then
                    TempText += (" for 1 year")
                ElseIf DepositPeriodYears > 1 Then
                    TempText += (" for " & DepositPeriodYears & " years")
                End If
                If InstructionCycleYears > 0 Then
                    TempText += (" periodically")
                End If
            Case Is = "cost"
                ' Same pattern as deposits, using the Payin fields.
                TempText = Format(PayinAmount, "###,###,###,##0")

                If PayinStartYear > 0 Then
                    TempText += (" starting " & PayinStartYear)
                End If
                If PayinPeriodYears = 1 Then
                    TempText += (" for 1 year")
                ElseIf PayinPeriodYears > 1 Then
                    TempText += (" for " & PayinPeriodYears & " years")
                End If
                If InstructionCycleYears > 0 Then
                    TempText += (" periodically")
                End If

            Case Is = "withdrawal"

                ' The order of checks is income-only, sweep, then a positive percent. Otherwise
                ' the amount is shown even when it is zero.
                If PayoutIncomeOnly Then
                    If Parent.Parent.TaxNormalLongTermRealizedGains Then
                        TempText = "Realized Gain"
                    Else
                        TempText = "Income Only"
                    End If
                Else
                    If SweepBalance Then
                        TempText = "Sweep"
                    Else
                        If PayoutPercent > 0 Then
                            TempText = FormatPercent(PayoutPercent)
                        Else
                            TempText = Format(PayoutAmount, "###,###,###,##0")
                        End If
                    End If
                End If
                If PayoutStartYear > 0 Then
                    TempText += (" starting " & PayoutStartYear)
                End If
                If PayoutPeriodYears = 1 Then
                    TempText += (" for 1 year")
                ElseIf PayoutPeriodYears > 1 Then
                    TempText += (" for " & PayoutPeriodYears & " years")
                End If
                If InstructionCycleYears > 0 Then
                    TempText += (" periodically")
                End If

            Case Is = "parameterchange"
                ' Starts with the effective year followed by ">". A non-empty Description replaces
                ' the field list entirely, and Exit Select skips the checks below.
                TempText = CStr(ParmChangeEffectiveYear) + ">"
                If Len(Description) > 0 Then TempText = MakeTreeViewNodeTextFromStrings(TempText + " ", Description) : Exit Select

                ' A field counts as changed when it is zero or more, so negative values mean "not
                ' set". Each changed field appends its short tag in this fixed order. With only
                ' the earnings and inflation rates set, the caption reads "<year>> Roi Cola".
                If ParmChangeEarningsRate >= 0D Then TempText += " Roi"
                If ParmChangeFederalIncomeTax >= 0D Then TempText += " FedTax"
                If ParmChangeStateIncomeTax >= 0D Then TempText += " StateTax"
                If ParmChangeCapitalGainsTax >= 0D Then TempText += " CapGains"
                If ParmChangeInflationRate >= 0D Then TempText += " Cola"
                ' The living expense tag also appears when the delta differs from -1, so any delta
                ' other than -1, including other negative values, shows ExpsChg.
                If ParmChangeLivingExpenseChangeFactor >= 0D OrElse ParmChangeLivingExpenseChangeDelta <> -1D Then TempText += " ExpsChg"
                If ParmChangeIndividualYearlyGiftTaxExclusion >= 0D Then TempText += " IndGftX"
                If ParmChangeLifeTimeGiftTaxExclusion >= 0D Then TempText += " LifeGftX"
                If ParmChangeUnifiedCreditTaxExemption >= 0D Then TempText += " UniCrdt"
                If ParmChangeYearlyGiftExclusionIndexRate >= 0D Then TempText += " IndGftInx"
                If ParmChangeUnifiedCreditExemptionIndexRate >= 0D Then TempText += " UniCrdInx"
                If ParmChangeExcessEstateTaxRate >= 0D Then TempText += " EstaTax"
                If ParmChangeExcessGiftTaxRate >= 0D Then TempText += " GiftTax"

            Case Else
                ' Summary, person, account and the other plain item types show their Title
                ' unchanged.
                TempText = Title

        End Select

        Return TempText

    End Function

    ''' <summary>
    ''' Returns Prefix alone for missing or empty text, and Prefix plus the text when it is under 30
    ''' characters. Otherwise it drops a leading "the " or "my " (any case) and truncates what
    ''' remains to 27 characters plus "...".
    ''' </summary>
    Private Function MakeTreeViewNodeTextFromStrings(Prefix As String, NodeText As String) As String

        If NodeText Is Nothing OrElse NodeText.Length = 0 Then Return Prefix
        If NodeText.Length < 30 Then Return Prefix + NodeText
        ' Only reached when the text is at least 30 characters long, so these Substring calls
        ' cannot run past its end. The stripped text is taken from Description, which is what both
        ' callers pass as NodeText.
        If NodeText.Substring(0, 4).ToLower = "the " Then
            NodeText = Description.Substring(4, Description.Length - 4)
        ElseIf NodeText.Substring(0, 3).ToLower = "my " Then
            NodeText = Description.Substring(3, Description.Length - 3)
        End If
        If NodeText.Length < 30 Then Return Prefix + NodeText
        ' A 40-character description starting "The " drops to 36 characters, which is still too
        ' long. It ends up as its first 27 characters plus "...", making 30 characters after the
        ' prefix.
        Return Prefix + NodeText.Substring(0, 27) + "..."

    End Function

End Class
