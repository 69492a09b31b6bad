' Distributes the value held by a plan item to its beneficiaries when a death triggers a payout.
' PayOutAllBeneficiaries checks whether the item's type allows beneficiaries and finds the dead
' person whose DeathTaxData collects the totals. It then calls PayOutBeneficiary once for each
' beneficiary entry not flagged IgnoreNow. PayOutBeneficiary works out one share from a sweep
' flag, a percentage or a fixed amount, deducts income and prorated estate tax, records journal,
' estate and DeathTaxData entries, and transfers the net amount. Both methods share running totals
' kept on the source object, which the outer method resets before its loop, so each share depends
' on the shares paid before it.
Option Explicit On
''' <summary>
''' The module keeps no state of its own; every running total lives on the source PlanItem, on the
''' dead person's DeathTaxData or in variables outside this module.
''' </summary>
Friend Module Beneficiaries

  '---------------------------------------------------------------------------------------
  ' Procedure : PayOutAllBeneficiaries
  '
  ' Purpose   : If the source object is an asset then this procedure takes the asset value
  '             and distributes it to the assigned beneficiaries. The source object value is
  '             assumed to be zero when complete.
  '
  ' Inputs    : TransCode   - an indicator of why this procedure is called.
  '             CurrentYear - the current year
  '             SourceObject - the plan item that is the source of funds for the
  '             destination person
  '---------------------------------------------------------------------------------------
  Public Sub PayOutAllBeneficiaries(ByVal TransCode As Integer,
                                    ByVal CurrentYear As Integer,
                                    ByVal SourceObject As PlanItem)

    ' Any ForecasterException thrown here or inside PayOutBeneficiary is caught below and turned
    ' into a user error message. It does not propagate to the caller.
    Try
      ' Tracing opened here is closed in the Finally block, so it is also closed after each Exit
      ' Sub inside the Try.
      If TraceSwitchBeneficiaryAccounting Then
        TraceOpened()
        TraceSwitchEstateLogging = True
      End If

      With SourceObject
        ' Beneficiaries is itself a PlanItem that acts as a collection: Count gives the number of
        ' entries and theCollection is enumerated further down.
        Dim Beneficiaries As PlanItem = .Beneficiaries

        ' Validate use of beneficiaries
        Select Case .ObjectType
          ' A pension returns quietly when it has no beneficiaries or has a term certain payout
          ' option; any other pension with beneficiaries is rejected.
          Case "pension"
            If Beneficiaries.Count = 0 Then
              Exit Sub
            ElseIf .TermCertainPayoutOption Then
              Exit Sub
            Else
              ' cause error
              Throw New ForecasterException("Beneficiary payments are not supported in pensions such as " &
                                            .Title &
                                            ". Use a life insurance account to produce the effect of this financial goal.")
            End If
          ' An annuity returns quietly when it has no beneficiaries or is a contingent annuitant
          ' or term certain policy. Only a variable annuity that has not been annuitized goes on
          ' to pay beneficiaries like an account.
          Case "annuity"
            If Beneficiaries.Count = 0 Then
              Exit Sub
            ElseIf .ContingentAnnuitantPolicy Then
              Exit Sub
            ElseIf .TermCertainAnnuityPolicy = True Then
              Exit Sub
            ' The annuity counts as not annuitized while the current year is before the
            ' commencement year, or when the commencement year is 0. For example, a commencement
            ' year of 0 passes whatever CurrentYear is.
            ElseIf .VariableAnnuity = True AndAlso (CurrentYear < .AnnuityCommencementYear OrElse
            .AnnuityCommencementYear = 0) Then
              ' allow continuation of the annuity as long as it has not actually been annuitized.
              Exit Select
            Else
              ' cause error
              If .VariableAnnuity Then
                Throw New ForecasterException("Beneficiary payments are not supported in " &
                                              .Title &
                                              ", a variable annuity that has been annuitized.")
              Else
                Throw New ForecasterException("Beneficiary payments are not supported in annuity " &
                                              .Title &
                                              ".")
              End If
            End If
          ' An IRA with no beneficiaries returns here. Otherwise it goes on, and its IRA-specific
          ' tax handling happens in PayOutBeneficiary.
          Case "ira"
            If Beneficiaries.Count = 0 Then
              Exit Sub
            End If
          ' An account with no beneficiaries is not rejected here. If it still has a positive
          ' TotalBeneficiaryAmount, it reaches MissingBeneficiaryError below.
          Case "account"
            If Beneficiaries.Count > 0 AndAlso
            .TotalBalanceIsSpentYearly Then
              Throw New ForecasterException("You mistakenly specified a beneficiary in " &
                                            .Title &
                                            ", but total balance is spent yearly so there is never money for a benefit.")
            End If
          ' Insurance and any other object type reach the payout with no type-specific check.
          Case "insurance"
          Case Else
            ' otherwise, validate as needed
        End Select

        ' Count the beneficiaries that apply now
        Dim mvarBeneficiary As PlanItem
        ' Only entries not flagged IgnoreNow are counted. When every entry is ignored, the source
        ' is treated below as having no beneficiary.
        Dim BeneficiaryCount As Integer = 0
        For Each mvarBeneficiary In Beneficiaries.theCollection
          If Not mvarBeneficiary.IgnoreNow Then
            BeneficiaryCount += 1
          End If
        Next

        ' Obtain the owner information
        Dim GrantorDetailsObject As OwnerDetails = ReturnOwnerDetailObject(SourceObject, True)

        ' Ensure that there is an amount and a beneficiary to receive it.
        If .TotalBeneficiaryAmount > 0 Then
          If Beneficiaries.Count = 0 OrElse
           BeneficiaryCount = 0 Then
            ' With money to pay but no active beneficiary, the error is reported and the method
            ' exits without resetting the totals or paying anything.
            MissingBeneficiaryError(TransCode, CurrentYear, SourceObject, GrantorDetailsObject.OwnerObject)
            Exit Sub
          Else
            ' Only non-insurance sources log the amount available here; insurance payouts are
            ' journaled per beneficiary in PayOutBeneficiary.
            If .ObjectType <> "insurance" Then
              ' Use year end date for taxation and such
              .LogJournalEntry(CurrentYear, .TotalBeneficiaryAmount, "Balance available for beneficiary benefits")
            End If
          End If
        Else
          Exit Sub
        End If

        ' Find the person whose death causes the payout
        Dim DeadPersonName As String
        Dim DeadPersonObject As PlanItem
        Dim DeathTaxData As DeathTaxData
        Dim JointDeadPersonName As String = ""
        DeadPersonObject = Nothing
        ' For insurance, the death that matters is the insured person's; for every other type it
        ' is the owner's.
        If .ObjectType = "insurance" Then
          DeadPersonName = .InsuredPerson
          If .JointInsuredPerson IsNot Nothing Then
            If .JointInsuredPerson.Length > 0 Then
              JointDeadPersonName = .JointInsuredPerson
            End If
          End If
        Else
          DeadPersonName = .Owner
          If .JointOwner IsNot Nothing Then
            If .JointOwner.Length > 0 Then
              JointDeadPersonName = .JointOwner
            End If
          End If
        End If
        ' The joint person is used only when their DeathTaxData marks TheLastDeath. Otherwise the
        ' primary person is used. For example, if a joint owner exists but is not the last death,
        ' the primary owner's object and DeathTaxData are used.
        If JointDeadPersonName.Length > 0 Then
          DeadPersonObject = CheckCollectionForNamedObject(Persons, JointDeadPersonName)
        End If
        If DeadPersonObject Is Nothing OrElse Not DeadPersonObject.DeathTaxData.TheLastDeath Then
          DeadPersonObject = CheckCollectionForNamedObject(Persons, DeadPersonName)
        End If
        ' This DeathTaxData is the accumulator that every PayOutBeneficiary call in this payout
        ' adds its totals to.
        DeathTaxData = DeadPersonObject.DeathTaxData

        ' allow for trace of estate payment
        Trace(CurrentYear, "------------- Death of " &
                           DeadPersonObject.Title &
                           " - Payout all beneficiaries")
        Trace(CurrentYear, SourceObject.Title &
                           " - Has total amount for beneficiaries of " & FormatDollars(.TotalBeneficiaryAmount, "###,###,###,##0"))

        ' Len returns 0 for both an empty string and Nothing, so either case defaults the current
        ' beneficial owner to the owner.
        If Len(.CurrentBeneficialOwner) = 0 Then
          .CurrentBeneficialOwner = .Owner
        End If
        ' PayOutBeneficiary adds to these three totals for each share. Resetting them here keeps
        ' an earlier payout from distorting the remaining balance and the final-percentage sweep.
        .MoveoutPercentageTotal = 0D
        .MoveoutAmountTotal = 0D
        .CumulativeBenefitPaid = 0D

        Dim Destination As PlanItem
        Dim BeneficiaryCount1 As Integer = 0
        ' The second pass uses the same IgnoreNow filter as the count above, so it visits the same
        ' entries in the same order.
        For Each mvarBeneficiary In Beneficiaries.theCollection
          If Not mvarBeneficiary.IgnoreNow Then

            ' Validate that the beneficiary is alive.  If not, display a warning that
            ' the money will not arrive there.
            If PersonDead(mvarBeneficiary.BeneficiaryName, CurrentYear) AndAlso
            Not .BeneficiaryError Then
              UserErrorMsg(CurrentYear,
                           "You have mistakenly specified a beneficiary, " & mvarBeneficiary.BeneficiaryName & ", for " &
                           .Title &
                           " who is not alive when beneficiaries are required. Results are in error.",
                           SourceObject, CalculationCancelled)
              .BeneficiaryError = True
            End If

            ' enumerate each beneficiary of the destination object.
            Dim DestinationName As String
            DestinationName = mvarBeneficiary.BeneficiaryName

            ' The destination is found by the beneficiary's name. A missing destination or owner
            ' throws, which ends the loop and skips every later beneficiary.
            Destination = ReturnNamedObject(DestinationName)
            If Destination Is Nothing Then
              Throw New ForecasterException(
                "Unable to find beneficiary payment destination """ &
                DestinationName & """.")
            End If
            Dim RecipientDetailsObject As OwnerDetails = ReturnOwnerDetailObject(Destination, True)
            If RecipientDetailsObject Is Nothing Then
              Throw New ForecasterException(
               "Unable to find owner of beneficiary payment destination """ &
                DestinationName & """.")
            End If

            ' payment provisioning object
            BeneficiaryCount1 = BeneficiaryCount1 + 1
            ' BenefitDetails bundles the context shared by every share in this payout. The
            ' beneficiary entry is passed separately because it carries the share settings.
            PayOutBeneficiary(New BenefitDetails() With {.TransCode = TransCode,
                                                         .CurrentYear = CurrentYear,
                                                         .SourceObject = SourceObject,
                                                         .DestinationObject = Destination,
                                                         .GrantorDetailsObject = GrantorDetailsObject,
                                                         .RecipientDetailsObject = RecipientDetailsObject,
                                                         .DeadPersonName = DeadPersonName,
                                                         .DeadPersonObject = DeadPersonObject},
                              mvarBeneficiary)

          End If
        Next

        If BeneficiaryCount1 = 0 Then
          ' There are no beneficiaries. If the source is an IRA then we have to account for
          ' the drawdown of the funds to pay for the IRA owner to pay his IRA distribution
          ' even if it is delivered to a dead person.
          If .ObjectType = "ira" Then
            ' The IRA amount and the tax on it are recorded as pending on the dead person's
            ' DeathTaxData instead of being paid to anyone.
            Dim IraTaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, .TotalBeneficiaryAmount, CurrentYear, SourceObject, False, True, -1D)
            DeathTaxData.IraValueRemaining += .TotalBeneficiaryAmount
            DeathTaxData.IraTaxAmountPending += IraTaxAmount
          End If
        ElseIf (.TotalBeneficiaryAmount - .CumulativeBenefitPaid) > 0 Then
          ' Whatever the shares left unpaid is reported. For example, with a total of 100,000 and
          ' shares of 50% and 30%, 50,000 and 30,000 are paid and the 20,000 left over reaches
          ' NoMoreBeneficiaryError.
          NoMoreBeneficiaryError(.TotalBeneficiaryAmount - .CumulativeBenefitPaid, CurrentYear, SourceObject)
        End If

      End With   ' SourceObject

    Catch excpt As ForecasterException
      ' Shares already transferred to earlier beneficiaries are not undone here. The source is
      ' only flagged with TransferError, and the message says the results are in error.
      SourceObject.TransferError = True
      Dim message As String = excpt.Message
      message &= vbCrLf & " Benefits were not paid. Plan results are in error."
      UserErrorMsg(CurrentYear, message,
                   SourceObject,
                   CalculationCancelled)
    Catch excpt As ApplicationException
      ' Unexpected exceptions are published and cancel the whole calculation. The numbered suffix
      ' in the message tells which handler caught the exception.
      ExceptionManager.Publish(excpt)
      ShowMsgBox(excpt.Message & vbCrLf & vbCrLf &
                 "1. PayOutAllBeneficiaries.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
      CalculationCancelled = True
    Catch excpt As Exception
      ExceptionManager.Publish(excpt)
      ShowMsgBox(excpt.Message & vbCrLf & vbCrLf &
                 "2. PayOutAllBeneficiaries.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
      CalculationCancelled = True
    Finally
      ' Finally also runs after each early Exit Sub, so the estate logging switch never stays on
      ' after this method returns.
      If TraceSwitchBeneficiaryAccounting Then
        TraceClosed()
        TraceSwitchEstateLogging = False
      End If
    End Try

  End Sub

  '---------------------------------------------------------------------------------------
  ' Procedure : PayOutBeneficiary
  '
  ' Purpose   : Pays the share of one beneficiary from the source object to its
  '             destination, after deducting income tax and prorated estate tax.
  '
  ' Inputs    : BenefitDetails    - the details of the payment
  '             BeneficiaryObject - the beneficiary entry of the source object
  '---------------------------------------------------------------------------------------
  Private Sub PayOutBeneficiary(ByVal BenefitDetails As BenefitDetails,
                                ByVal BeneficiaryObject As PlanItem)

    Dim TransCode = BenefitDetails.TransCode
    Dim CurrentYear As Integer = BenefitDetails.CurrentYear
    Dim SourceObject As PlanItem = BenefitDetails.SourceObject
    Dim DestinationObject As PlanItem = BenefitDetails.DestinationObject
    Dim GrantorDetailsObject As OwnerDetails = BenefitDetails.GrantorDetailsObject
    Dim RecipientDetailsObject As OwnerDetails = BenefitDetails.RecipientDetailsObject
    ' The same DeathTaxData instance is reached by every call made for one payout, so the totals
    ' below add up across all beneficiaries.
    Dim DeathTaxData As DeathTaxData = BenefitDetails.DeadPersonObject.DeathTaxData
    Dim RemainingBalance As Decimal
    Dim IncomeTax As Decimal = 0D
    Dim BenefitAmount As Decimal
    Dim EstateTax As Decimal = 0D
    Dim ErrorMessage As String = ""
    Dim SpousalTransfer As Boolean
    Dim EstateTaxExempt As Boolean

    With SourceObject

      ' Validate that the recipient is alive
      If (RecipientDetailsObject.JointOwnerExists AndAlso RecipientDetailsObject.OwnerDead AndAlso RecipientDetailsObject.JointOwnerDead) OrElse
         (Not RecipientDetailsObject.JointOwnerExists AndAlso RecipientDetailsObject.OwnerDead) Then
        ErrorMessage = "You have mistakenly specified "
        If DestinationObject.ObjectType = "person" Then
          ErrorMessage = ErrorMessage & RecipientDetailsObject.OwnerTitle & ", who has died, "
        Else
          ErrorMessage = ErrorMessage & DestinationObject.Title & ", owned by "
          If RecipientDetailsObject.JointOwnerExists Then
            ErrorMessage = ErrorMessage & RecipientDetailsObject.OwnerTitle & " and " & RecipientDetailsObject.JointOwnerTitle & ", who have both died, "
          Else
            ErrorMessage = ErrorMessage & RecipientDetailsObject.OwnerTitle & ", who has died, "
          End If
        End If
        ErrorMessage = ErrorMessage & "as a beneficiary to receive a death benefit payment from " & .Title & ", so no benefit payments can be done."
        Throw New ForecasterException(ErrorMessage)
      End If

      ' The remaining balance is taken before this share is added to CumulativeBenefitPaid, so it
      ' reflects only the shares paid by earlier calls.
      RemainingBalance = .TotalBeneficiaryAmount - .CumulativeBenefitPaid
      If RecipientDetailsObject.OwnerObject.ObjectType = "person" Then
        ' A destination that is the dead person themselves, with no joint owner, is rejected.
        If BenefitDetails.DeadPersonName = RecipientDetailsObject.OwnerPersonName AndAlso Not RecipientDetailsObject.JointOwnerExists Then
          Throw New ForecasterException("You have mistakenly specified yourself, " & BenefitDetails.DeadPersonName &
                                        ", as a beneficiary of """ & SourceObject.Title & """.")
        End If
        ' A spouse named directly as a person destination is rejected, because only an account
        ' owned by that principal is accepted as the beneficiary.
        If RecipientDetailsObject.OwnerIsASpouse AndAlso RecipientDetailsObject.OwnerTitle = DestinationObject.Title Then
          Throw New ForecasterException("You have specified a principal, " & RecipientDetailsObject.OwnerPersonName &
                                        ", as a direct beneficiary of """ & .Title &
                                        """. Instead, in order to allow the program to correctly handle the assets of this plan, please specify an account owned by this principal as the beneficiary.")
        End If
      End If

      ' Determine the amount of this benefit
      If BeneficiaryObject.SweepBalance Then
        BenefitAmount = RemainingBalance
      ElseIf BeneficiaryObject.BeneficiaryPercent > 0D Then
        .MoveoutPercentageTotal += BeneficiaryObject.BeneficiaryPercent
        ' When the percentages reach exactly 100% and no fixed amounts were taken, the last
        ' percentage share takes the whole remaining balance. For example, a total of 1,001 split
        ' 0.5 and 0.5 pays Math.Round(500.5) = 500 first, using round-half-to-even, and then 501.
        If .MoveoutPercentageTotal = 1D AndAlso .MoveoutAmountTotal = 0D Then
          BenefitAmount = RemainingBalance
        Else
          ' The percentage is applied to the original total, not to what is left. Mixing
          ' percentages with fixed amounts can therefore ask for more than remains.
          BenefitAmount = Math.Round(.TotalBeneficiaryAmount * BeneficiaryObject.BeneficiaryPercent, 0)
        End If
      ElseIf BeneficiaryObject.BeneficiaryAmount > 0D Then
        BenefitAmount = BeneficiaryObject.BeneficiaryAmount
        ' Fixed amounts add to MoveoutAmountTotal, and any non-zero value stops a later percentage
        ' share from sweeping the remainder.
        .MoveoutAmountTotal += BenefitAmount
      End If

      If BenefitAmount <> 0D Then
        ' The share is added to the cumulative total before the checks below. A share that is then
        ' rejected still counts in CumulativeBenefitPaid.
        .CumulativeBenefitPaid += BenefitAmount
        ' Percentages are kept as fractions, so 1 means 100%; shares of 0.6 and 0.5 reach 1.1 on
        ' the second share and trigger this message.
        If .MoveoutPercentageTotal > 1D Then
          ErrorMessage = "The sum of all beneficiary benefit percentages specified from " & SourceObject.Title &
                         " in " & CStr(CurrentYear) & " is " & ModuleSubRoutines.FormatPercent(.MoveoutPercentageTotal) &
                         ", exceeding 100%. Beneficiary benefit was not paid."
        End If
        ' For example, with 20,000 remaining and a fixed share of 25,000, the journal records a
        ' depletion note and the error message is prepared.
        If BenefitAmount > RemainingBalance Then
          SourceObject.LogJournalEntry(CurrentYear, 0D, "Balance depleted before all beneficiaries were paid.")
          ErrorMessage = "You have mistakenly specified more beneficiary benefit amounts than can be paid from " & SourceObject.Title
          ErrorMessage &= ". Check each beneficary's allocation percentage or amount."
          ErrorMessage &= " Your plan results could change if all beneficiaries were paid."
        End If
        ' In test-sample mode only a console line is written and the oversized share is still
        ' paid. Otherwise the throw stops this share and all later ones.
        If ErrorMessage.Length > 0 Then
          Dim ShortMessage As String = "You have mistakenly specified more beneficiary benefit amounts than can be paid."
          If DoTestBaseSampleFiles Then
            Console.WriteLine(ShortMessage & vbCrLf & "Test: " & BaseSampleFileName)
          Else
            Throw New ForecasterException(ErrorMessage)
          End If
        End If

        ' Determine whether the benefit passes between spouses
        If GrantorDetailsObject.OwnerIsASpouse AndAlso RecipientDetailsObject.OwnerIsASpouse Then
          SpousalTransfer = True
        End If

        ' Determine whether estate tax applies
        If .ObjectType = "insurance" AndAlso GrantorDetailsObject.OwnerIsASpouse AndAlso Not RecipientDetailsObject.OwnerIsASpouse Then
          EstateTaxExempt = False
        ElseIf .ObjectType = "insurance" Then
          EstateTaxExempt = True
        ElseIf GrantorDetailsObject.OwnerPersonName = RecipientDetailsObject.OwnerPersonName Then
          EstateTaxExempt = True
        ElseIf SpousalTransfer Then
          EstateTaxExempt = False
        ElseIf RecipientDetailsObject.OwnerIsIrrevocableTrust Then
          EstateTaxExempt = False
        ElseIf RecipientDetailsObject.OwnerIs3rdParty Then
          EstateTaxExempt = False
        Else
          EstateTaxExempt = False
        End If
        If EstateTaxExempt Then
          EstateTax = 0D
        Else
          ' The estate tax is asked for on this share's amount alone, which gives each beneficiary
          ' a prorated part of the dead person's estate tax.
          EstateTax = GetEstateTaxAmount(CurrentYear, BenefitDetails.DeadPersonObject, BenefitAmount)
        End If

        ' Insurance computes no income tax, so IncomeTax stays 0 and the net amount is
        ' BenefitAmount minus EstateTax.
        If .ObjectType = "insurance" Then
          If SpousalTransfer Then
            .LogJournalEntry(CurrentYear, BenefitAmount - IncomeTax - EstateTax,
                             "Spousal insurance benefit paid to " & BeneficiaryObject.BeneficiaryName & ", spousal benefit no estate tax")
            DeathTaxData.TotalInsuranceSpousalPayouts += BenefitAmount - IncomeTax - EstateTax
          Else
            ' Non-spousal insurance adds to the payout totals kept outside this module and to the
            ' per-death totals on DeathTaxData.
            TotalAfterTaxInsurancePayouts += BenefitAmount - IncomeTax - EstateTax
            TotalInsurancePayoutTaxes += EstateTax
            Dim EstateTaxComment = ""
            If EstateTax > 0D Then
              ' The ownership advice is shown only when estate tax was actually charged on a
              ' spouse-owned policy paid to a non-spouse.
              If GrantorDetailsObject.OwnerIsASpouse AndAlso Not RecipientDetailsObject.OwnerIsASpouse Then
                ErrorMessage = "You have specified the life insurance """ & SourceObject.Title
                ErrorMessage &= """ as not held outside the estate, missing possible tax free benefits."
                ErrorMessage &= " If you change the owner of this insurance to ""Third Party"","
                ErrorMessage &= " estate taxes may change since the life insurance is held outside the estate."
                ErrorMessage &= vbCrLf & "Consult your estate planning advisor about life insurance trusts."
                UserErrorMsg(CurrentYear, ErrorMessage, SourceObject, CalculationCancelled)
              End If
              EstateTaxComment = ", prorated estate tax paid"
            Else
              EstateTaxComment = ", no estate tax"
            End If
            Trace(CurrentYear, SourceObject.Title & " delivered " &
                               FormatDollars(BenefitAmount - IncomeTax - EstateTax, "###,###,###,##0") &
                               " insurance benefit to " & BeneficiaryObject.BeneficiaryName & EstateTaxComment)
            .LogJournalEntry(CurrentYear, BenefitAmount - IncomeTax - EstateTax,
                             "Insurance benefit paid to " & BeneficiaryObject.BeneficiaryName & EstateTaxComment)
            DeathTaxData.TotalInsuranceBenefitsDeliveredAmount += BenefitAmount - IncomeTax - EstateTax
            DeathTaxData.TotalInsuranceBenefitsEstateTaxAmount += EstateTax
          End If
        Else
          ' IRA income tax is skipped only for a spousal transfer into an IRA destination. A
          ' spousal transfer into anything else is taxed, booked under the spousal bequest totals,
          ' and its tax is added to the beneficiary income tax total.
          If .ObjectType = "ira" Then
            If Not SpousalTransfer Then
              IncomeTax = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, BenefitAmount, CurrentYear, SourceObject, False, True, -1D)
              Trace(CurrentYear, SourceObject.Title & " delivered " &
                                 FormatDollars(BenefitAmount - IncomeTax - EstateTax, "###,###,###,##0") &
                                 " IRA bequest to " & BeneficiaryObject.BeneficiaryName)
              DeathTaxData.TotalIraBeneficiaryWithdrawals += BenefitAmount
              DeathTaxData.TotalIraBeneficiaryIncomeTax += IncomeTax
              DeathTaxData.TotalIraBeneficiaryEstateTax += EstateTax
              DeathTaxData.TotalIraBeneficiaryDeliveredAmount += BenefitAmount - IncomeTax - EstateTax
              DeathTaxData.TotalBequestAmount += BenefitAmount - IncomeTax - EstateTax
            ElseIf DestinationObject.ObjectType = "ira" Then
              Trace(CurrentYear, SourceObject.Title & " delivered " &
                                 FormatDollars(BenefitAmount - IncomeTax - EstateTax, "###,###,###,##0") &
                                 " IRA bequest to " & BeneficiaryObject.BeneficiaryName)
              DeathTaxData.TotalIraSpousalBequests += BenefitAmount
              DeathTaxData.TotalIraSpousalBequestDeliveredAmount += BenefitAmount - IncomeTax - EstateTax
            Else
              IncomeTax = GetTaxAmountOnPayoutAndAdjustCostBasis(TransCode, BenefitAmount, CurrentYear, SourceObject, False, True, -1D)
              Trace(CurrentYear, SourceObject.Title & " delivered " &
                                 FormatDollars(BenefitAmount - IncomeTax - EstateTax, "###,###,###,##0") &
                                 " IRA bequest to " & BeneficiaryObject.BeneficiaryName)
              DeathTaxData.TotalIraSpousalBequests += BenefitAmount
              DeathTaxData.TotalIraSpousalBequestDeliveredAmount += BenefitAmount - IncomeTax - EstateTax
              DeathTaxData.TotalIraBeneficiaryIncomeTax += IncomeTax
            End If
          ' All account branches, whatever their tax flag, book into the same Normal bequest
          ' totals. IncomeTax stays 0 for accounts, so only estate tax reduces the net amount.
          ElseIf .ObjectType = "account" AndAlso .TaxNormalLongTermRealizedGains Then
            If Not SpousalTransfer Then
              Trace(CurrentYear, SourceObject.Title & " delivered " &
                                 FormatDollars(BenefitAmount - IncomeTax - EstateTax, "###,###,###,##0") &
                                 " bequest to " & BeneficiaryObject.BeneficiaryName)
              DeathTaxData.TotalNormalBeneficiaryBequests += BenefitAmount
              DeathTaxData.TotalNormalBeneficiaryIncomeTax += IncomeTax
              DeathTaxData.TotalNormalBeneficiaryEstateTax += EstateTax
              DeathTaxData.TotalNormalBeneficiaryDeliveredAmount += BenefitAmount - IncomeTax - EstateTax
              DeathTaxData.TotalBequestAmount += BenefitAmount - IncomeTax - EstateTax
            Else
              DeathTaxData.TotalNormalSpousalBequests += BenefitAmount
              DeathTaxData.TotalNormalSpousalBequestDeliveredAmount += BenefitAmount - IncomeTax - EstateTax
            End If
          ElseIf .ObjectType = "account" AndAlso .TaxNormalDeferred Then
            If Not SpousalTransfer Then
              Trace(CurrentYear, SourceObject.Title & " delivered " &
                                 FormatDollars(BenefitAmount - IncomeTax - EstateTax, "###,###,###,##0") &
                                 " bequest to " & BeneficiaryObject.BeneficiaryName)
              DeathTaxData.TotalNormalBeneficiaryBequests += BenefitAmount
              DeathTaxData.TotalNormalBeneficiaryIncomeTax += IncomeTax
              DeathTaxData.TotalNormalBeneficiaryEstateTax += EstateTax
              DeathTaxData.TotalNormalBeneficiaryDeliveredAmount += BenefitAmount - IncomeTax - EstateTax
              DeathTaxData.TotalBequestAmount += BenefitAmount - IncomeTax - EstateTax
            Else
              DeathTaxData.TotalNormalSpousalBequests += BenefitAmount
              DeathTaxData.TotalNormalSpousalBequestDeliveredAmount += BenefitAmount - IncomeTax - EstateTax
            End If
          ElseIf .ObjectType = "account" Then
            If Not SpousalTransfer Then
              Trace(CurrentYear, SourceObject.Title & " delivered " &
                                 FormatDollars(BenefitAmount - IncomeTax - EstateTax, "###,###,###,##0") &
                                 " bequest to " & BeneficiaryObject.BeneficiaryName)
              DeathTaxData.TotalNormalBeneficiaryBequests += BenefitAmount
              DeathTaxData.TotalNormalBeneficiaryIncomeTax += IncomeTax
              DeathTaxData.TotalNormalBeneficiaryEstateTax += EstateTax
              DeathTaxData.TotalNormalBeneficiaryDeliveredAmount += BenefitAmount - IncomeTax - EstateTax
              DeathTaxData.TotalBequestAmount += BenefitAmount - IncomeTax - EstateTax
            Else
              DeathTaxData.TotalNormalSpousalBequests += BenefitAmount
              DeathTaxData.TotalNormalSpousalBequestDeliveredAmount += BenefitAmount - IncomeTax - EstateTax
            End If
          ElseIf InDevEnv() Then
            Debugger.Break()
          End If

          ' The journal wording depends first on whether any tax was deducted and then on whether
          ' the transfer is spousal. Every branch logs the same net amount.
          If EstateTax > 0D OrElse IncomeTax > 0D Then
            .LogJournalEntry(CurrentYear, BenefitAmount - IncomeTax - EstateTax,
                             "After-tax beneficiary benefit paid to " & BeneficiaryObject.BeneficiaryName)
            PlanResults.LogEstateEntry(CurrentYear, BenefitAmount - IncomeTax - EstateTax,
                                       .Title & " After-tax benefit paid to " & BeneficiaryObject.BeneficiaryName)
          ElseIf SpousalTransfer Then
            .LogJournalEntry(CurrentYear, BenefitAmount - IncomeTax - EstateTax,
                             "Spousal beneficiary benefit paid to " & BeneficiaryObject.BeneficiaryName & ", no estate tax")
            PlanResults.LogEstateEntry(CurrentYear, BenefitAmount - IncomeTax - EstateTax,
                                       .Title & " spousal benefit paid to " & BeneficiaryObject.BeneficiaryName & ", no estate tax")
          Else
            .LogJournalEntry(CurrentYear, BenefitAmount - IncomeTax - EstateTax,
                             "Beneficiary benefit paid to " & BeneficiaryObject.BeneficiaryName & ", no estate tax")
            PlanResults.LogEstateEntry(CurrentYear, BenefitAmount - IncomeTax - EstateTax,
                                       .Title & " benefit paid to " & BeneficiaryObject.BeneficiaryName & ", no estate tax")
          End If
        End If

        ' Taxes are logged as separate entries, so the net entry plus these tax entries add up to
        ' the gross share.
        If IncomeTax > 0D Then
          Trace(CurrentYear, SourceObject.Title & " - Income tax = " & FormatDollars(IncomeTax, "###,###,###,##0"))
          .LogJournalEntry(CurrentYear, IncomeTax, "Income tax paid")
          PlanResults.LogEstateEntry(CurrentYear, IncomeTax, .Title & " income tax paid")
        End If
        If EstateTax > 0D Then
          Trace(CurrentYear, SourceObject.Title & " - Prorated estate tax paid = " & FormatDollars(EstateTax, "###,###,###,##0"))
          .LogJournalEntry(CurrentYear, EstateTax, "Prorated estate tax paid")
          PlanResults.LogEstateEntry(CurrentYear, EstateTax, .Title & " Prorated estate tax paid")
        End If

        ' Only non-insurance sources add the net amount to their yearly transfers and the taxes to
        ' their yearly tax payments.
        If .ObjectType <> "insurance" Then
          .YearsTransfers = .YearsTransfers + (BenefitAmount - IncomeTax - EstateTax)
          .YearsTaxPayments = .YearsTaxPayments + IncomeTax + EstateTax
          If DestinationObject.ObjectType <> "person" Then
            If SpousalTransfer Then
              ' A spousal transfer to a non-person destination also posts a result record carrying
              ' the gross share as a negative amount.
              PlanResults.PostResultRecord(CurrentYear, 0D, -BenefitAmount, -BenefitAmount, 0D, 0D)
            End If
          End If
        End If

        ' Deliver the after-tax benefit to the destination
        If Not TransferAmountToDest(BenefitAmount - IncomeTax - EstateTax, BeneficiaryObject.BeneficiaryName, CurrentYear, SourceObject, True) Then
          ErrorMessage = "Unable to transfer beneficiary benefit paid to " & BeneficiaryObject.BeneficiaryName & " from " & .Title
          Throw New ForecasterException(ErrorMessage)
        End If
      End If
    End With   ' SourceObject

  End Sub

End Module
