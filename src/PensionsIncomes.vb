Imports System.IO.FileAccess
Imports System.IO

Module PensionsIncomes

''' <summary>
''' Works out this year's payment, tax and net payment for a pension, annuity, social security or
''' other income item, and who receives it. ForTheRecord turns on traces and user messages and is
''' also passed as the doTrace flag for indexing.
''' </summary>
Friend Function GetPensionIncomeValue(ByVal CurrentYear As Integer,
                                   ByVal AcctObject As PlanItem,
                                   Optional ByVal ForTheRecord As Boolean = False) As PensionIncome

'moved variables here to avoid them being lost across passes

Dim DoBaseIndexing, IndexContinues As Boolean
Dim Benefactor As PlanItem
Dim NumberOfPayments As Integer
Dim AnnuityContinues As Boolean
Dim PensionIncome As New PensionIncome
Dim ErrorPrefix As String
Dim ThisBeneficiaryIsTheSpouse As Boolean

If TraceSwitchPensionIncomeIndexing Then TraceOpened()
With AcctObject

  ' Before PensionStartYear the result is returned with no payment and Success True.
  If CurrentYear >= .PensionStartYear Then

    If ForTheRecord Then
      Trace(CurrentYear, "------------- Start Pension Income Trace")
    End If

    ' The payment count applies only to term-certain and other income. Zero also makes
    ' GetCurrentIndexedItemAmount treat the period as unlimited.
    NumberOfPayments = .TermCertainPeriod
    If Not .TermCertainPayoutOption AndAlso Not .OtherIncome Then
      NumberOfPayments = 0
    End If

    ' admnin kluge to fix up an old design bug
    ' make sure any COLAs on Social Security have been updated
    If .SocialSecurityBenefit And (.IndexRate < 0 AndAlso
                                   Not .IndexedByCola) Then
      ' let owner know 
      .IndexedByCola = True
      ' Reached only for social security with a negative rate and no COLA flag. The switch to COLA
      ' indexing made above stays on the item.
      ErrorPrefix = "The pension """ & AcctObject.Title
      ErrorPrefix &= """ has been updated to refect your default data entry page option of indexing by the plan's COLA rate."
      ErrorPrefix &= vbCrLf & vbCrLf
      ErrorPrefix &= "You can edit this asset item and specify a zero index rate if that is your intent."
      ErrorPrefix &= vbCrLf & vbCrLf
      ErrorPrefix &= "Please save the file when exiting to retain this change."
      ErrorPrefix &= " "
      UserErrorMsg(CurrentYear, ErrorPrefix, AcctObject,
                   CalculationCancelled)
      'send user a msg
    End If

    ' An unindexed contingent annuity is paid from LastIndexedAmount, so the survivor reduction
    ' made below carries into later years.
    If .ContingentAnnuitantPayoutOption AndAlso _
     .IndexRate <= 0D AndAlso _
     Not .IndexedByCola Then
      ' item is an annuity and spouse indexing is likely not started yet
      AnnuityContinues = True
    End If

    'so far we have no income ''
    If .IndexRate > 0D Or .IndexedByCola Then
      ' this pension item is indexed
      DoBaseIndexing = True
    End If

    '================================================================
    '   Get the pension payout or the payout if it is an annuity
    '================================================================

    .CurrentBeneficialOwner = ""
    ' A beneficiary is looked up only after the owner's death. A dead beneficiary is dropped, but
    ' ThisBeneficiaryIsTheSpouse keeps the value found first.
    If Not OwnerAlive(CurrentYear, AcctObject) Then

      Benefactor = ReturnBeneficiaryObject(CurrentYear, AcctObject, True, 1)
      If Benefactor IsNot Nothing Then

        ThisBeneficiaryIsTheSpouse = IsBeneficiaryTheSpouse(Benefactor)
        If PersonDead(Benefactor.BeneficiaryName, CurrentYear) Then
          Benefactor = Nothing
        End If
      End If
   End If

    'Get the owner's pension amount

    If .SingleLifeAnnuityPayoutOption Then
      If OwnerAlive(CurrentYear, AcctObject) Then
        PensionIncome.CurrentPayment = .SingleLifeAnnuityAmount
        .CurrentBeneficialOwner = .Owner
        If ForTheRecord Then
          Trace(CurrentYear, "Pension Owner: " & .CurrentBeneficialOwner _
              & ", SingleLifeAnnuityPayoutOption, Base Payment=" & FormatDollars(PensionIncome.CurrentPayment, "###,###,###,##0"))
        End If
      End If
    ' Term-certain pays NumberOfPayments years from PensionStartYear, as other income below and
    ' the indexed amount do: with start 2020 and 10 payments, 2020-2029.
    ElseIf .TermCertainPayoutOption AndAlso _
    CurrentYear < (.PensionStartYear + NumberOfPayments) Then

      PensionIncome.CurrentPayment = .TermCertainAmount
      If Not OwnerAlive(CurrentYear, AcctObject) Then
        'the owner is dead, see if spouse should receive payments
        If Benefactor IsNot Nothing Then
          .CurrentBeneficialOwner = Benefactor.BeneficiaryName
        Else
          PensionIncome.CurrentPayment = 0
          ' In the last plan year, a spouse beneficiary found dead gives a zero payment with no
          ' message.
          If LastPlanYear = CurrentYear AndAlso ThisBeneficiaryIsTheSpouse Then
          Else
            ' Without ForTheRecord the zero result returns at once. With it, a message is shown
            ' and the method returns only if the calculation was cancelled. Both returns leave
            ' Success unset.
            If ForTheRecord Then
              MissingBeneficiaryMsg(AcctObject, CurrentYear)
              If CalculationCancelled Then
                If TraceSwitchPensionIncomeIndexing Then TraceClosed()
                Return PensionIncome
              End If
            Else
              If TraceSwitchPensionIncomeIndexing Then TraceClosed()
              Return PensionIncome
            End If
          End If
        End If
      Else
        .CurrentBeneficialOwner = .Owner
      End If
      If ForTheRecord Then
        Trace(CurrentYear, "Pension Owner: " & .CurrentBeneficialOwner _
            & ", TermCertainPayoutOption, Base Payment=" & FormatDollars(PensionIncome.CurrentPayment, "###,###,###,##0"))
      End If
    ElseIf .OtherIncome AndAlso CurrentYear < (.PensionStartYear + NumberOfPayments) Then
      Benefactor = Nothing
      ' Other income is never indexed, has no beneficiary and pays only while the owner is alive.
      DoBaseIndexing = False ' on OtherIncome, use no indexing rules
      If OwnerAlive(CurrentYear, AcctObject) Then
        PensionIncome.CurrentPayment = .TermCertainAmount
        .CurrentBeneficialOwner = .Owner
        If ForTheRecord Then
          Trace(CurrentYear, "Income Owner: " & .CurrentBeneficialOwner _
              & ", OtherIncome, Base Payment=" & FormatDollars(PensionIncome.CurrentPayment, "###,###,###,##0"))
        End If
      End If
    ElseIf .ContingentAnnuitantPayoutOption Then
      ' do an annuity for the pension owner
      ' get any base indexing started
      'check if the owner is alive to set the payout value

      PensionIncome.CurrentPayment = .ContingentAnnuitantLifeAnnuityAmount
      ' In the first payout year the base amount seeds LastIndexedAmount.
      If AnnuityContinues AndAlso .LastIndexedAmount = 0D Then
        ' This must be the first payout age for the contingentBen case where 
        '   the rate was zero at least at the very first payout
        .LastIndexedAmount = PensionIncome.CurrentPayment
      End If
      If Not OwnerAlive(CurrentYear, AcctObject) Then
        'the owner is dead, only the contingent beneficiary should receive payments
        If .ContingentBeneficiaryPercentage >= 0D Then
          ' The flag makes the survivor cut apply once even when this runs several passes in a
          ' year. For example, 2,000 at 0.5 gives 1,000, not 500 on a second pass.
          If Not .ContingentPayoutActivated Then
            ' just reduce the final owner's amount the first time we do it,in case of multiple passes
            .LastIndexedAmount = Math.Round(.LastIndexedAmount * .ContingentBeneficiaryPercentage, 0)
            .ContingentPayoutActivated = True
          End If
          If ForTheRecord Then
            Trace(CurrentYear, "Pension Owner died: ContingentBeneficiaryPayout = " _
                & FormatDollars(.LastIndexedAmount, "###,###,###,##0") _
                & ", ContingentBeneficiaryPercentage = " _
                & FormatPercent(.ContingentBeneficiaryPercentage))
          End If
          If ForTheRecord Then
            Trace(CurrentYear, "Pension Owner died: IndexContinues= " & .IndexContinues)
          End If
        Else
          If ForTheRecord Then
            Trace(CurrentYear, "Pension Owner died: No ContingentBeneficiaryPayout")
          End If
          If ForTheRecord Then
            Trace(CurrentYear, "Pension Owner died: IndexContinues= " & .IndexContinues)
          End If
        End If
        ' When the item does not continue indexing, the survivor is paid LastIndexedAmount
        ' unchanged from now on.
        If Not .IndexContinues Then
          'done with this asset
          IndexContinues = True
        End If
      Else
        ' The owner is alive
        .CurrentBeneficialOwner = .Owner
        If ForTheRecord Then
          Trace(CurrentYear, "Pension Owner: " & .CurrentBeneficialOwner _
              & ", ContingentAnnuitantPayoutOption, Base Payment=" & FormatDollars(PensionIncome.CurrentPayment, "###,###,###,##0"))
        End If
      End If
    End If

    ' Indexing and tax are worked out only for a positive base payment.
    If PensionIncome.CurrentPayment > 0 Then
      ' we have a payment so do the main indexing stuff

      If AnnuityContinues Then
        ' we just use the current amount

        PensionIncome.CurrentPayment = .LastIndexedAmount
      ElseIf DoBaseIndexing Then ' regular or special cola

        If IndexContinues Then ' this is the spouse's payouts
          PensionIncome.CurrentPayment = .LastIndexedAmount
        Else
          Dim thePayment As Decimal = GetCurrentIndexedItemAmount(CurrentYear, AcctObject, .PensionStartYear, NumberOfPayments, PensionIncome.CurrentPayment, ForTheRecord)
          PensionIncome.CurrentPayment = thePayment
        End If
        If ForTheRecord Then
          Trace(CurrentYear, "Returned Pension Indexed Payment = " _
                & FormatDollars(PensionIncome.CurrentPayment, "###,###,###,##0"))
        End If
      Else ' no indexing required or specified
        If ForTheRecord Then
          Trace(CurrentYear, "Returned Pension Payment = " _
                & FormatDollars(PensionIncome.CurrentPayment, "###,###,###,##0"))
        End If
      End If ' annutiy
      ' Tax and net payment are fixed here; they are cleared at the end if the beneficiary checks
      ' below zero CurrentPayment.
      PensionIncome.TaxPayment = GetTaxAmountOnPayoutAndAdjustCostBasis(IncomeSourceOwner.Pension, PensionIncome.CurrentPayment, CurrentYear, _
                                                                        AcctObject, False, True, -1D)
      PensionIncome.NetPayment = PensionIncome.CurrentPayment - PensionIncome.TaxPayment
    End If ' payment>0 to do a principal reduction

    ' now find the beneficiary's payment 
  
    If Benefactor IsNot Nothing AndAlso Benefactor.Parent.Count > 1 Then
      ' Then have more than 1 bemeficiary and share distributions not yet supported
      PensionIncome.CurrentPayment = 0
      If ForTheRecord Then
        MultipleBeneficiaryMsg(AcctObject, CurrentYear)
      End If
    End If
    ' A contingent annuity with a beneficiary who is not the spouse pays nothing.
    If .ContingentAnnuitantPayoutOption Then

      If Benefactor IsNot Nothing AndAlso Not ThisBeneficiaryIsTheSpouse Then

        ' the beneficiary is not the spouse, no legal contingent survivor payout plan
        PensionIncome.CurrentPayment = 0
        If ForTheRecord Then
          NotPersonContingentBeneficiaryMsg(AcctObject, CurrentYear)
        End If
  End If
      ' After the owner's death, social security with no named beneficiary goes to the owner's
      ' live spouse. With none, it pays nothing.
      If Not OwnerAlive(CurrentYear, AcctObject) AndAlso PensionIncome.CurrentPayment > 0 Then
        'owner is gone
        If .SocialSecurityBenefit Then
          'look for beneficiary = spouse name
          ' if none or its not the spouse, then assume its the spousal owner
          'Check for current Spouse - could be a divorce and multiple active spouses in the span of multiple scenarios
          If Benefactor Is Nothing Then
            Benefactor = ReturnLiveSpouseObject(CurrentYear, .Owner)
            'Need the Person live spouse object 
            If Benefactor Is Nothing Then
              PensionIncome.CurrentPayment = 0
            Else
              .CurrentBeneficialOwner = Benefactor.Title
            End If
          ElseIf ThisBeneficiaryIsTheSpouse Then
            .CurrentBeneficialOwner = Benefactor.BeneficiaryName
          Else
            PensionIncome.CurrentPayment = 0
            If ForTheRecord Then
              WrongBeneficiaryMsg(AcctObject, CurrentYear, True) 'Spouse should be the beneficiary
            End If
          End If
          If ForTheRecord Then
            Trace(CurrentYear, "Social Security Beneficiary: " & .CurrentBeneficialOwner _
                & ", Beneficiary Payout = " & FormatDollars(PensionIncome.CurrentPayment, "###,###,###,##0"))
          End If
        Else
          ' not social security, current owner is beneficiary, then use the beineficiary's name instead.
          If Benefactor IsNot Nothing Then
            .CurrentBeneficialOwner = Benefactor.BeneficiaryName
          Else
            PensionIncome.CurrentPayment = 0
            ' In the last plan year, a missing spouse beneficiary gives a zero payment with no
            ' message.
            If CurrentYear = LastPlanYear AndAlso ThisBeneficiaryIsTheSpouse Then
            Else
              If ForTheRecord Then
                MissingBeneficiaryMsg(AcctObject, CurrentYear)

              End If
            End If
          End If

          If ForTheRecord Then
            Trace(CurrentYear, "Pension Beneficiary: " & .CurrentBeneficialOwner _
                & ", Beneficiary Payout = " & FormatDollars(PensionIncome.CurrentPayment, "###,###,###,##0"))
          End If
        End If

      End If
    End If
    
    If PensionIncome.CurrentPayment = 0 Then
      PensionIncome.TaxPayment = 0
      PensionIncome.NetPayment = 0
    End If

    ' This is an empty string when nobody is paid this year.
    PensionIncome.CurrentBeneficialOwner = .CurrentBeneficialOwner
  End If
End With
If TraceSwitchPensionIncomeIndexing Then TraceClosed()
PensionIncome.Success = True
Return PensionIncome

End Function


End Module

''' <summary>
''' The kind of income source a tax on a payout is figured for; a pension pays in transaction 41.
''' </summary>
Public Enum IncomeSourceOwner
    Pension = 41
End Enum

