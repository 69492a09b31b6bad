Option Strict Off
Option Explicit On

Partial Module ModuleCalculation2

   ''' <summary>
   ''' Returns the first person other than Name who is a spouse and still alive, or Nothing. Persons
   ''' is walked from index 1.
   ''' </summary>
   Public Function ReturnLiveSpouseObject(ByVal CurrentYear As Integer, ByVal Name As String) As PlanItem
      Dim col As PlanItem
      Dim SpouseObject As PlanItem
      Dim x As Integer

      col = Persons
      If col.Count = 0 Then
         col = Nothing
         ReturnLiveSpouseObject = Nothing
         Exit Function
      End If

      For x = 1 To col.Count
         SpouseObject = col.Item(x)
         With SpouseObject
            If .Title <> Name Then
               If .IsASpouse Then
                  '  If the spouse is still alive in the current year
                  If (CurrentYear - Year(.BirthDate)) < .LifeExpectancy Then
                     ReturnLiveSpouseObject = SpouseObject
                     Exit Function
                  End If
               End If
            End If
         End With
      Next
      ReturnLiveSpouseObject = Nothing

   End Function

   Public Function IsBeneficiaryTheSpouse(ByRef BeneficiaryObject As PlanItem) As Boolean
      Dim b As PlanItem
      Dim BeneficiaryIsTheSpouse As Boolean

      ' A name that matches no item leaves b Nothing; such a beneficiary is not the spouse.
      b = ReturnNamedObject(BeneficiaryObject.BeneficiaryName)
      BeneficiaryIsTheSpouse = False
      If b IsNot Nothing AndAlso b.ObjectType = "person" Then
         If b.IsASpouse Then
            BeneficiaryIsTheSpouse = True
         End If
      End If
      IsBeneficiaryTheSpouse = BeneficiaryIsTheSpouse

   End Function
   Private Function FigureAnnuityBenefitAmount(ByVal CallerObject As PlanItem) As Decimal
      Dim TotalBalanceInAnnuity As Decimal
      Dim p As PlanItem

      TotalBalanceInAnnuity = 0
      p = CallerObject
      With p
         If .VariableAnnuity Then
            ' Balance is the start plus income and receipts, less taxes, transfers and payouts.
            ' For example, 10000 + 500 + 200 - 100 - 0 - 1000 = 9600. Non-variable annuities
            ' return zero.
            TotalBalanceInAnnuity = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
         End If
      End With

      FigureAnnuityBenefitAmount = TotalBalanceInAnnuity

   End Function

   Private Function FigureInsuranceBenefitAmount(ByVal CallerObject As PlanItem) As Decimal
      Dim TotalBalanceInPolicy As Decimal
      Dim p As PlanItem

      TotalBalanceInPolicy = 0
      p = CallerObject
      With p
         If .VariablePolicy Then
            TotalBalanceInPolicy = .YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout
         End If
         ' The face benefit is always included. Cash value is added only for a variable policy.
         FigureInsuranceBenefitAmount = .BenefitAmount + TotalBalanceInPolicy
      End With

   End Function

   Public Sub MissingBeneficiaryError(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem, ByVal OwnerObject As PlanItem)
      Dim p As PlanItem
      Dim i As Integer
      Dim IraTaxAmount As Decimal
      Dim CashValue As Decimal
      Dim IraTransferAmount As Decimal
      Dim Msg As String

      Msg = ""
      IraTransferAmount = 0
      CashValue = 0
      p = CallerObject
      With p
         ' The BeneficiaryError flag is shared with NoMoreBeneficiaryError. Whichever runs first
         ' for an item suppresses all later journal entries and messages from both.
         If Not .BeneficiaryError Then
            .BeneficiaryError = True
            i = TestSpousesOfPlan(CurrentYear, False)

            If .ObjectType = "ira" Then
               IraTransferAmount = .TotalBeneficiaryAmount
               ' The tax is figured only for IRAs. For other types IraTaxAmount stays zero.
               IraTaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, .TotalBeneficiaryAmount, CurrentYear, CallerObject, False, True, -1)
            End If

            If .ObjectType = "insurance" Then
               CashValue = .TotalBeneficiaryAmount
               If CashValue > 0 Then
                  p.LogJournalEntry(CurrentYear, CashValue, " benefit available, no beneficiaries")
                  Msg = .Title & " has a benefit of " & Format(CashValue, "###,###,###,##0") & " after the death of the owner, but no beneficiaries were specified."
                  Msg = Msg & " Please name a beneficiary for this policy."
               End If
            Else
               ' IRAs also take this branch, since only insurance is handled above.
               If .TotalBeneficiaryAmount > 0 Then
                  p.LogJournalEntry(CurrentYear, .TotalBeneficiaryAmount, "Balance remaining, no beneficiaries")
                  Msg = .Title & " has a balance of " & Format(.TotalBeneficiaryAmount, "###,###,###,##0") & " after the death of the owner, but no beneficiaries were specified."
                  Msg = Msg & " Please name a beneficiary for this account."
                  If i > 0 Then
                     '  If the designated beneficiary-spouse is not able to receive
                     '  these funds because of death or a divorce, then
                     '  set the values of IraValueRemaining and IraTaxAmountPending
                     '  in the deatgTaxData area, so the the "Tax so charged..." 
                     '  entries will be handled correctly when the tax rates
                     '  are returned during the CalculateDeathTaxes routine.
                     If IraTransferAmount > 0 Then
                        OwnerObject.DeathTaxData.IraValueRemaining += IraTransferAmount
                        OwnerObject.DeathTaxData.IraTaxAmountPending += IraTaxAmount
                     Else
                        OwnerObject.DeathTaxData.EstateValueRemaining += .TotalBeneficiaryAmount
                     End If
                  End If
               End If
            End If

            If i > 0 Then
               If .ObjectType = "ira" Then
                  If IraTransferAmount > 0 Then
                     p.LogJournalEntry(CurrentYear, IraTransferAmount, "IRA balance remaining without your spouse as beneficiary")
                     Msg = Msg & " Please name your spouse as beneficiary."
                  End If
               End If
            ElseIf i = 0 Then
               ' With no spouse, three entries show the balance, the tax and the net amount. For
               ' example, 50000 less 12000 tax leaves 38000.
               If .ObjectType = "ira" Then
                  p.LogJournalEntry(CurrentYear, IraTransferAmount, "IRA balance remaining without any beneficiary")
                  p.LogJournalEntry(CurrentYear, IraTaxAmount, "Income tax payment for withdrawal from IRA account to estate")
                  p.LogJournalEntry(CurrentYear, IraTransferAmount - IraTaxAmount, "Balance of withdrawal remaining after income taxes")
               End If
            End If

            '  Publish the message only if it is not about
            '  IRA accounts when there are no spouses.
            If (Len(Msg) > 0) And (i > 0) Then
               Msg = Msg & " Your plan results could change if these funds were paid out to an active account."
               UserErrorMsg(CurrentYear, Msg, CallerObject, CalculationCancelled)
            End If

         End If
      End With

   End Sub

   Public Sub NoMoreBeneficiaryError(ByVal LeftOver As Decimal, ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem)
      Dim Msg As String
      Dim p As PlanItem

      '  Reaching this point in code means that someone
      '  got paid out an amount that was supposed to be
      '  split up (allocated) among 2 or more beneficiaries,
      '  but the percentages that were supposed to total
      '  1.0 did not.  A warning is to be given to the
      '  account/insurance policy owner.
      p = CallerObject
      With p
         ' Only the first leftover for this item is journaled and reported.
         If Not .BeneficiaryError Then
            .BeneficiaryError = True
            p.LogJournalEntry(CurrentYear, LeftOver, "Balance remaining after beneficiaries were paid.")
            Msg = .Title & " has a balance of " & Format(LeftOver, "###,###,###,##0")
            Msg = Msg & " remaining after beneficiaries were paid."
            Msg = Msg & " Check each beneficary's allocation percentage or amount."
            Msg = Msg & " Your plan results can change if these funds are completely paid out."
            UserErrorMsg(CurrentYear, Msg, CallerObject, CalculationCancelled)
         End If
      End With

   End Sub

   Public Function TransferAmountToDest(ByVal Amount As Decimal, ByVal DestAccountTitle As String, ByVal CurrentYear As Integer, ByVal CallerObject As PlanItem, Optional ByVal DestIsBeneficiary As Boolean = False) As Boolean
      Dim DestObject As PlanItem
      Dim m As String
      Dim MaxPremiumAmount As Decimal
      Dim PremiumAmount As Decimal
      Dim DiscardAmount As Decimal

      m = ""
      DestObject = ReturnNamedObject(DestAccountTitle)

      '  Don't attempt any Dollar transfer to the dead,
      '  unless it's for the spouse or the destination
      '  is the beneficiary for this transfer and so
      '  it's already been taken care of.
      If Not DestObject Is Nothing Then
         With DestObject
            ' Persons are exempt from the alive check. They fall through to the beneficiary or
            ' refusal branches below.
            If (.ObjectType <> "person") AndAlso Not OwnerAlive(CurrentYear, DestObject) Then
               m = "Owner of " & DestAccountTitle & " died, can't do transfer from " & CallerObject.Title & "."
               TransferAmountToDest = False

            '  If there is a transfer to an insurance policy
            '  done as part of a premium payment from this insurance
            '  policy to the dest insurance policy, then allow it
            '  to pay up to the maximum premium amount;
            '  else if this is a type of transfer that has another
            '  purpose, then this is an excess allocation with no
            '  purpose, and customer was sent warning
            '  about this which was then dismissed.
            ElseIf .ObjectType = "insurance" Then
               '  Note that any prior amount previously taken away for the
               '  purpose of adding to the cash value for this variable policy
               '  has already been removed from the amount that could be applied
               '  to the premium amount based on how often this policy pays those premiums.
               '  Whenever they come due, the full premium amount is needed, and any
               '  extra Dollars specified for this policy are put up for its cash value.
               MaxPremiumAmount = .PremiumAmount - .YearlyPremiumReceipts

               ' This test runs before the amount tests. When BenefitsDue is at or after the
               ' current year, no part of the transfer is applied, whatever the amount.
               If .BenefitsDue >= CurrentYear Then
                  m = "A premium payment was specified as a transfer to " & DestAccountTitle & " from " & CallerObject.Title
                  m = m & ". The insured has died and this insurance policy has paid its benefits. The premium was lost."
                  TransferAmountToDest = False
               ElseIf Amount <= MaxPremiumAmount Then
                  '  Use the full amount toward premium payment.
                  PremiumAmount = DoOneAccountTransaction(DestObject, 26, CurrentYear, Nothing, Nothing, Amount, False)
                  DestObject.LogJournalEntry(CurrentYear, Amount, "Received a money transfer from " & CallerObject.Title & ", for premium payment.")
                  TransferAmountToDest = True
               Else
                  '  Split the amount.  The premium amount is used
                  '  toward premium payment, but an excess
                  '  amount was specified, which, for insurance,
                  '  is added to the cash value at the start
                  '  of this year.
                  If .VariablePolicy Then
                     ' A variable policy receives the whole amount in one transaction, but the
                     ' journal splits it into the premium part and the cash-value part.
                     PremiumAmount = DoOneAccountTransaction(DestObject, 26, CurrentYear, Nothing, Nothing, Amount, False)
                     DestObject.LogJournalEntry(CurrentYear, MaxPremiumAmount, "Received a money transfer from " & CallerObject.Title & ", for premium payment.")
                     DestObject.LogJournalEntry(CurrentYear, Amount - MaxPremiumAmount, "Received a money transfer from " & CallerObject.Title & ", for addition to cash value.")
                     TransferAmountToDest = True
                  Else
                     ' A fixed policy keeps only the premium remainder. With 800 remaining and a
                     ' 1000 transfer, 800 is applied and 200 is lost.
                     If MaxPremiumAmount > 0 Then
                        PremiumAmount = DoOneAccountTransaction(DestObject, 26, CurrentYear, Nothing, Nothing, MaxPremiumAmount, False)
                        '  Log a transfer amount to destination for surplus allocation to this policy.
                        DestObject.LogJournalEntry(CurrentYear, MaxPremiumAmount, "Received part of a money transfer from " & CallerObject.Title & ", for premium payment. Balance was excess and lost.")
                     End If
                     m = "An excess premium payment was specified as a transfer to " & DestAccountTitle & " from " & CallerObject.Title
                     m = m & ". Transfers should total the yearly premium. The excess amount over that required for the premium was lost. Plan results are in error."
                     TransferAmountToDest = False
                  End If
               End If

            ElseIf .ObjectType <> "person" Then
               PremiumAmount = DoOneAccountTransaction(DestObject, 26, CurrentYear, Nothing, Nothing, Amount, False)
               DestObject.LogJournalEntry(CurrentYear, Amount, "Received money transfer from " & CallerObject.Title)
               TransferAmountToDest = True
            ElseIf DestIsBeneficiary Then
               '  For IRAs, these transfers will occur when the beneficiary
               '  is identified through the ProcessDeceasedOwnerAccounts() routine.
               TransferAmountToDest = True
            Else
               '  Unallowed, since both people can't really own an account
               m = "Can't do a transfer directly to a person. Transfer to " & DestAccountTitle & " from " & CallerObject.Title
               m = m & " was not done. Transfers should go to an account owned by " & DestAccountTitle & " instead."
               TransferAmountToDest = False
            End If
         End With

         '  Note this case should also now be reported
      Else
         m = "Unable to find " & DestAccountTitle & " account, can't do transfer from " & CallerObject.Title & "."
         TransferAmountToDest = False
      End If

      '  If a message has been made, publish and cancel calculation.
      If (Len(m) > 0) Then
         ' Only the first failing transfer from a caller raises a message. Later failures still
         ' return False but stay silent.
         If Not CallerObject.TransferError Then
            CallerObject.TransferError = True
            m += " Your plan results are in error."
            UserErrorMsg(CurrentYear, m, CallerObject, CalculationCancelled)
         End If
      End If

   End Function

   Public Function CollectPayOutFromIRA(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByRef CurrentPayOutBalance As Decimal, ByRef CurrentPayOutTarget As Decimal, ByVal CallerObject As PlanItem, Optional ByRef SwitchToReturnWithAmount As Boolean = False) As Decimal
      Dim p As PlanItem
      Dim q As PlanItem
      Dim Msg As String
      Dim IraWithdrawalAmount As Decimal
      Dim PayOutBalance As Decimal
      Dim GrossPayOut As Decimal
      Dim NetPayOut As Decimal
      Dim TaxAmount As Decimal
      Dim PayOutNeed As Decimal
      Dim MinPayOutAmount As Decimal
      Dim TaxRate As Decimal
      Dim DiscretionaryAmount As Decimal
      Dim NecessaryAmount As Decimal

      Msg = ""

      p = CallerObject

      '  Only withdraw from the iRA if its owner is not dead.
      If Not OwnerAlive(CurrentYear, CallerObject) Then
         ' Nothing converts to zero for a Decimal, so a dead owner yields a zero payout.
         CollectPayOutFromIRA = Nothing
         Exit Function
      End If

      PayOutNeed = CurrentPayOutTarget - CurrentPayOutBalance

      '  Don't do any withdrawals if there is no need.
      If p.MustWithdraw OrElse (PayOutNeed > 0) Then

         q = CheckCollectionForNamedObject(Persons, p.CurrentBeneficialOwner)
         Select Case TransCode
            Case 45
               '  The required minimum distribution is due only for members of
               '  the qualified retirement account plans.
               '  Also let the journal entires be blank unless they are real.
               If Not p.MustWithdraw AndAlso Not p.MustWithdrawAll Then Return Nothing

               ' This year skips the required minimum entirely. The journal note is written only
               ' when the gross amount is not being requested.
               If CurrentYear = 2009 Then
                  If SwitchToReturnWithAmount Then Return Nothing
                  p.LogJournalEntry(CurrentYear, -1, "Special 2008 govt act waives 2009 Required Minimum Distributions")
                  Return Nothing
               End If

               TaxRate = GetIRADistributionTaxRate(q, CurrentYear, CallerObject, -1, False)

               If p.PayoutDivisor > 0 Then
                  ' Math.Round on a Decimal rounds halves to even. For example, 100000 / 25.6 =
                  ' 3906.25, which becomes 3906.
                  MinPayOutAmount = Math.Round(p.YearsStartingBalance / p.PayoutDivisor, 0)
               Else
                  MinPayOutAmount = Math.Round(p.YearsStartingBalance / p.OwnerYearsLeft, 0)
               End If

               Msg = "Minimum required "

               '  Withdraw the whole account only if there there is no further money
               '  being transferred in.
               If p.MustWithdrawAll Then
                  ' When the whole account must come out, the divisor result is replaced by the
                  ' current balance, additions and withdrawals included.
                  MinPayOutAmount = p.YearsStartingBalance + p.YearsTotalAdditions - p.YearsTotalWithdrawals
               Else
                  '  If the minimum payout amount is less than or equal to the
                  '  longevity specified withdrawal amount, then set the
                  '  payout amount to zero.
                  If MinPayOutAmount <= p.YearsElectiveMoneyAmount Then Return Nothing
                  If (MinPayOutAmount > p.YearsElectiveMoneyAmount) AndAlso (p.YearsElectiveMoneyAmount > 0) Then
                     MinPayOutAmount -= p.YearsElectiveMoneyAmount
                     Msg = "Minimum (reduced by earlier) "
                  End If
               End If

               IraWithdrawalAmount = MinPayOutAmount

            Case 46
               '  Don't allow discretionary distributions from Roth IRAs or Roth 401K plans.
               '  Don't allow discretionary distributions from retirement plans that can't allow them.
               If p.RothIRA OrElse p.Roth401kPlan OrElse (Not p.Normal457Plan AndAlso Not p.AllowEarlyWithdrawalsWithPenalty AndAlso Not p.MayWithdraw) Then Return Nothing

               TaxRate = GetIRADistributionTaxRate(q, CurrentYear, CallerObject, -1, False)

               ' The need may be zero or negative here when MustWithdraw let the withdrawal
               ' through.
               NecessaryAmount = GetNecessaryWithdrawalAmount(q, CurrentYear, PayOutNeed, CallerObject)

               If p.MustWithdraw OrElse p.MustWithdrawAll OrElse (p.YearsElectiveMoneyAmount > 0) Then
                  Msg = "Another (discretionary) "
               Else
                  Msg = "Discretionary "
               End If

               IraWithdrawalAmount = NecessaryAmount

            Case 47
               '  Don't allow unrestricted distributions from retirement plans that can't allow them.
               If Not p.Normal457Plan AndAlso Not p.AllowEarlyWithdrawalsWithPenalty AndAlso Not p.MayWithdraw Then Return Nothing

               TaxRate = GetIRADistributionTaxRate(q, CurrentYear, CallerObject, -1, False)

               NecessaryAmount = GetNecessaryWithdrawalAmount(q, CurrentYear, PayOutNeed, CallerObject)

               Msg = "Unrestricted (discretionary) "

               IraWithdrawalAmount = NecessaryAmount
         End Select

         '  Reduce any withdrawal so as not to exceed 
         '  the account balance.
         If IraWithdrawalAmount > (p.YearsStartingBalance + p.YearsTotalAdditions - p.YearsTotalWithdrawals) Then
            IraWithdrawalAmount = p.YearsStartingBalance + p.YearsTotalAdditions - p.YearsTotalWithdrawals
         End If

         If IraWithdrawalAmount > 0 Then
            ' In SwitchToReturnWithAmount mode nothing is journaled or added to YearsNetPayout or
            ' YearsTaxPayments, and the gross amount is returned instead of the net.
            ' CurrentPayOutBalance is still raised by the net payout.
            If Not SwitchToReturnWithAmount Then
               '  Also let the journal entires be blank unless they are real.
               Dim RetirementAccountType As String = "IRA"
               If p.Normal457Plan Then RetirementAccountType = "457 plan"
               If p.AccountIsSourceOfPayoutFunds Then
                  p.LogJournalEntry(CurrentYear, IraWithdrawalAmount, Msg & "withdrawal from " & RetirementAccountType & ". Available for expenses payout contribution")
               Else
                  p.LogJournalEntry(CurrentYear, IraWithdrawalAmount, Msg & "withdrawal from " & RetirementAccountType & ". Paid to self, not used for expenses")
               End If
            End If

            TaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, IraWithdrawalAmount, CurrentYear, CallerObject, p.Normal457Plan, Not SwitchToReturnWithAmount, -1)
            NetPayOut = IraWithdrawalAmount - TaxAmount

            ' Int drops the fraction, so the pool balance stays whole. For example, 1000.60 plus
            ' 250.70 gives 1251.
            CurrentPayOutBalance = Int(CurrentPayOutBalance + NetPayOut)

            If SwitchToReturnWithAmount Then
               CollectPayOutFromIRA = IraWithdrawalAmount
            Else
               p.YearsNetPayout += NetPayOut
               p.YearsTaxPayments += TaxAmount
               ' Write out the amount saved into the payout pool and/or still 
               ' needed to fulfill the payout after the ira withdrawal
               Trace(CurrentYear, CallerObject.Title & "- " & "Distribution payout = " & FormatDollars(IraWithdrawalAmount, "###,###,###,##0"))
               If TaxAmount > 0 Then
                  ' A rate above the ordinary income rate is reported as including a penalty tax.
                  If TaxRate > GetOrdinaryIncomeTaxRate(CurrentYear, CallerObject, False, True) Then
                     Trace(CurrentYear, CallerObject.Title & "- " & "Distribution's tax rate (includes penalty tax) = " & FormatPercent(TaxRate))
                  Else
                     Trace(CurrentYear, CallerObject.Title & "- " & "Distribution's tax rate = " & FormatPercent(TaxRate))
                  End If
                  Trace(CurrentYear, CallerObject.Title & "- " & "Distribution tax amount = " & FormatDollars(TaxAmount, "###,###,###,##0"))
                  Trace(CurrentYear, CallerObject.Title & "- " & "Net Distribution payout = " & FormatDollars(NetPayOut, "###,###,###,##0"))
                  If p.Normal457Plan Then
                     p.LogJournalEntry(CurrentYear, TaxAmount, "Tax payment due for 457 plan withdrawal")
                  Else
                     p.LogJournalEntry(CurrentYear, TaxAmount, "Tax payment due for IRA withdrawal")
                  End If

                  If p.AccountIsSourceOfPayoutFunds Then
                     If PayOutNeed > 0 Then
                        p.LogJournalEntry(CurrentYear, NetPayOut, "Net withdrawal for expenses payout contribution toward " & Format(PayOutNeed, "###,###,###,##0") & " needed")
                        If (NetPayOut > PayOutNeed) Then
                           p.LogJournalEntry(CurrentYear, NetPayOut - PayOutNeed, "Surplus payout transferred to " & Parameters.SurplusPayoutDestinationTitle)
                        End If
                     Else
                        p.LogJournalEntry(CurrentYear, NetPayOut, "Net withdrawal not needed for expenses payout contribution")
                        p.LogJournalEntry(CurrentYear, NetPayOut, "Surplus payout transferred to " & Parameters.SurplusPayoutDestinationTitle)
                     End If
                  End If
               End If
               ' The running total is traced only when earlier withdrawals this year already added
               ' to YearsNetPayout.
               If p.YearsNetPayout > NetPayOut Then Trace(CurrentYear, CallerObject.Title & "- " & "Net payout running total = " & FormatDollars(p.YearsNetPayout, "###,###,###,##0"))
               If NetPayOut > 0 Then
                  If p.AccountIsSourceOfPayoutFunds Then
                     Trace(CurrentYear, p.Title & "- " & "Total added to retirement expense pool = " & FormatDollars(NetPayOut, "###,###,###,##0"))
                     Trace(CurrentYear, p.Title & "- " & "Retirement expense pool funded balance is = " & FormatDollars(CurrentPayOutBalance, "###,###,###,##0"))
                     Trace(CurrentYear, p.Title & "- " & "Retirement expense pool current target balance = " & FormatDollars(CurrentPayOutTarget, "###,###,###,##0"))
                  Else
                     Trace(CurrentYear, p.Title & "- " & "Total payout (but not for expense pool) = " & FormatDollars(NetPayOut, "###,###,###,##0"))
                  End If
               End If

               If CollectingWithdrawalAccounting AndAlso p.AccountIsSourceOfPayoutFunds Then
                  Dim RowTitle As String = ""

                  Select Case TransCode
                     Case 45
                        RowTitle = "Minimum Required Distribution From " & p.Title & " (based on plan's current balance)"
                     Case 46, 47
                        RowTitle = "Discretionary Distribution From " & p.Title
                  End Select

                  WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("", ""))
                  WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData(RowTitle, FormatDollars(IraWithdrawalAmount, "###,###,###,##0")))
                  WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Tax Paid For Withdrawal From " & p.Title, FormatDollars(TaxAmount, "###,###,###,##0")))
                  ' Only the required-minimum path splits out an excess. For example, a net payout
                  ' of 5000 against a need of 3000 reports 2000 returned to the portfolio and 3000
                  ' for expenses. If the need is negative, the whole net payout is excess and
                  ' nothing counts for expenses.
                  If (NetPayOut > PayOutNeed) AndAlso (TransCode = 45) Then
                     Dim ExcessNetPayoutAmount As Decimal
                     Dim NetPayoutPossiblyReinvested As Decimal
                     '  For required minimum distribution, return to reinvestment any
                     '  part of the net payout in excess of the needed payout.
                     '  For discretionary withdrawals, any excess amount remains
                     '  in the account for future use by the plan.

                     If PayOutNeed < 0 Then
                        ExcessNetPayoutAmount = NetPayOut
                     Else
                        ExcessNetPayoutAmount = NetPayOut - PayOutNeed
                     End If
                     NetPayoutPossiblyReinvested = NetPayOut - ExcessNetPayoutAmount

                     WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Excess Amount Over Expense Target, Returned To Portfolio", FormatDollars(ExcessNetPayoutAmount, "###,###,###,##0")))
                     ' The running total counts the gross withdrawal less the returned excess.
                     ' With a gross of 6000 and an excess of 2000, this adds 4000.
                     TotalWithdrawalAmount += IraWithdrawalAmount - ExcessNetPayoutAmount
                     WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Net Payout For Expenses From " & p.Title, FormatDollars(NetPayoutPossiblyReinvested, "###,###,###,##0")))
                  Else
                     TotalWithdrawalAmount += IraWithdrawalAmount
                     WorkingWithdrawalAccounting.Add(New WithdrawalAccountingRowData("Net Payout For Expenses From " & p.Title, FormatDollars(NetPayOut, "###,###,###,##0")))
                  End If
               End If

               CollectPayOutFromIRA = NetPayOut
               p = Nothing
            End If
         End If
      End If

   End Function

End Module
