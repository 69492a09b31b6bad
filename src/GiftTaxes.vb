' Splits one transfer into per-recipient gift records and charges each gift against its grantors'
' yearly per-recipient exclusion and lifetime unified credit.
' DoXferRecipientAccountingAndReturnDetails builds a Collection of GiftDetails on the
' TransferDetails: one per insurance beneficiary, one per joint owner, or a single owner or entity
' gift. It then runs FigureGiftTax on each record. FigureGiftTax splits the gift between the
' primary grantor and a living joint grantor and calls FigureGrantorsGiftTaxes for each share.
' That call updates the grantor's DeathTaxData totals and per-recipient yearly totals, and appends
' explanatory trace lines. These totals build up across calls, so the order of transfers within a
' year decides which gifts the exclusion shelters.
Imports Garsaria.Constants

Module GiftTaxes

    ''' <summary>
    ''' Fills TransferDetails.GiftDetailsCollection with one record per giftee, then figures gift
    ''' tax for each record. It raises an error when the records add up to more than the transferred
    ''' amount.
    ''' </summary>
    Public Sub DoXferRecipientAccountingAndReturnDetails(
        CurrentYear As Integer,
        TransferDetails As TransferDetails)

        Dim GiftDetails As GiftDetails
        Dim GiftDetailsCollection As New Collection

        Dim GifteeObject As PlanItem =
            TransferDetails.DestinationObject
        Dim SecondGiftAmount As Decimal
        ' With this flag True, the beneficiary loop splits the transfer evenly by head count and
        ' does not use the beneficiary percent or amount fields.
        Dim SpouseRecipientIsPrimaryBeneficiaryOfInsurancePolicy As Boolean = True

        ' The collection is attached before any branch runs, so a transfer with NoGiftTax set
        ' still carries an empty collection rather than Nothing.
        TransferDetails.GiftDetailsCollection =
        GiftDetailsCollection

        If TransferDetails.NoGiftTax = False Then

            ' When beneficiaries of an insurance item are the recipients, each active beneficiary
            ' becomes its own giftee, and the gift is flagged as an insurance premium gift.
            If TransferDetails.DestinationObject.ObjectType = "insurance" _
            AndAlso TransferDetails.RecipientsAreBeneficiaries = True Then

                Dim BeneficiaryObject As PlanItem
                Dim GiftAmountSheltered As Decimal
                Dim OriginalInsuraceBenefitAmount As Decimal
                Dim OriginalTransferAmount As Decimal
                Dim BeneficiaryCountOriginal As Integer
                Dim BeneficiaryCountRemaining As Integer
                Dim BeneficiaryCumulativeFractional As Decimal

                OriginalInsuraceBenefitAmount =
                    TransferDetails.DestinationObject.BenefitAmount
                OriginalTransferAmount =
                    TransferDetails.TransferResultAmount

                With TransferDetails.DestinationObject.Beneficiaries

                    BeneficiaryCountOriginal = 0
                    BeneficiaryCountRemaining = 0
                    BeneficiaryCumulativeFractional = 0

                    ' The first pass counts only beneficiaries not marked IgnoreNow. The second
                    ' pass needs that total both for the even share and to know when it reaches
                    ' the last beneficiary.
                    For Each BeneficiaryObject In .theCollection
                        If BeneficiaryObject.IgnoreNow = False Then
                            BeneficiaryCountOriginal += 1
                        End If
                    Next
                    BeneficiaryCountRemaining = BeneficiaryCountOriginal

                    For Each BeneficiaryObject In .theCollection
                        If BeneficiaryObject.IgnoreNow = False Then

                            ' A dead beneficiary raises the user error only once per item because
                            ' of the BeneficiaryError flag. The beneficiary still receives a share
                            ' below.
                            If PersonDead(BeneficiaryObject.BeneficiaryName,
                            TransferDetails.CurrentYear) = True Then
                                If GifteeObject.BeneficiaryError = False Then
                                    UserErrorMsg(
                                        CurrentYear,
                                    "You have mistakenly specified a beneficiary, " & BeneficiaryObject.BeneficiaryName & ", for " &
                                    GifteeObject.Title & " who is not alive when beneficiaries are required. Results are in error.",
                                    GifteeObject, CalculationCancelled)
                                    GifteeObject.BeneficiaryError = True
                                End If
                            End If

                            ' The count is reduced before the test below, so the last active
                            ' beneficiary sees zero and takes the remainder.
                            BeneficiaryCountRemaining -= 1

                            If SpouseRecipientIsPrimaryBeneficiaryOfInsurancePolicy = True Then
                                If BeneficiaryCountRemaining = 0 Then
                                    ' The last beneficiary receives whatever the rounded shares
                                    ' left over, so the parts add back to the transfer exactly.
                                    ' For example, 1,000 over 3 beneficiaries gives 333, 333 and
                                    ' then 1,000 − 666 = 334.
                                    GiftAmountSheltered = OriginalTransferAmount - BeneficiaryCumulativeFractional
                                Else
                                    GiftAmountSheltered =
                                        Math.Round(
                                        (OriginalTransferAmount /
                                         BeneficiaryCountOriginal),
                                        0)
                                    BeneficiaryCumulativeFractional +=
                                        GiftAmountSheltered
                                End If
                            Else
                                If BeneficiaryCountRemaining = 0 Then
                                    GiftAmountSheltered = OriginalTransferAmount - BeneficiaryCumulativeFractional
                                ElseIf BeneficiaryObject.BeneficiaryPercent > 0 Then
                                    ' BeneficiaryPercent is used as a fraction, so 0.25 on a 1,000
                                    ' transfer gives 250.
                                    GiftAmountSheltered =
                                        Math.Round(OriginalTransferAmount *
                                        BeneficiaryObject.BeneficiaryPercent,
                                        0)
                                ElseIf BeneficiaryObject.BeneficiaryAmount > 0 Then
                                    ' A fixed beneficiary amount is turned into a share of the
                                    ' policy benefit. For example, 50,000 of a 200,000 benefit is
                                    ' 0.25 of the transfer.
                                    GiftAmountSheltered =
                                        Math.Round(OriginalTransferAmount *
                                        (BeneficiaryObject.BeneficiaryAmount /
                                         OriginalInsuraceBenefitAmount),
                                        0)
                                    BeneficiaryCumulativeFractional +=
                                        GiftAmountSheltered
                                End If
                            End If

                            ' Only positive shares become gift records, so a beneficiary who works
                            ' out to zero gets no record and no tax accounting.
                            If GiftAmountSheltered > 0 Then

                                GiftDetails = New GiftDetails
                                GiftDetailsCollection.Add(GiftDetails)

                                GiftDetails.GifteeName =
                                        BeneficiaryObject.BeneficiaryName
                                GiftDetails.InsurancePremiumGift = True
                                GiftDetails.GifteeResultAmount = GiftAmountSheltered

                            End If

                        End If

                    Next

                End With

            Else

                ' When the owner is a third party or an irrevocable trust, the whole amount goes
                ' to one giftee named after the destination item's title. FigureGiftTax later
                ' looks that name up as the recipient.
                If TransferDetails.RecipientDetailsObject.OwnerIs3rdParty OrElse
                        TransferDetails.RecipientDetailsObject.OwnerIsIrrevocableTrust Then

                    GiftDetails = New GiftDetails
                    GiftDetailsCollection.Add(GiftDetails)

                    GiftDetails.GifteeName =
                            TransferDetails.DestinationObject.Title
                    GiftDetails.GifteeResultAmount =
                        TransferDetails.TransferResultAmount

                ElseIf TransferDetails.RecipientDetailsObject.JointOwnerExists Then

                    GiftDetails = New GiftDetails
                    GiftDetailsCollection.Add(GiftDetails)

                    GiftDetails.GifteeName =
                            TransferDetails.RecipientDetailsObject.OwnerPersonName
                    ' The owner's half goes through Math.Round with banker's rounding, and the
                    ' joint owner gets the remainder. For example, 1,001 gives 500.5, which rounds
                    ' to 500 for the owner and leaves 501 for the joint owner.
                    SecondGiftAmount =
                    Math.Round(0.5 * TransferDetails.TransferResultAmount, 0)
                    GiftDetails.GifteeResultAmount = SecondGiftAmount

                    GiftDetails = New GiftDetails
                    GiftDetailsCollection.Add(GiftDetails)

                    GiftDetails.GifteeName =
                            TransferDetails.RecipientDetailsObject.JointOwnerPersonName
                    GiftDetails.GifteeResultAmount =
                        TransferDetails.TransferResultAmount - SecondGiftAmount

                Else

                    ' A single owner with no joint owner receives the entire transfer amount.
                    GiftDetails = New GiftDetails
                    GiftDetailsCollection.Add(GiftDetails)

                    GiftDetails.GifteeName =
                            TransferDetails.RecipientDetailsObject.OwnerPersonName
                    GiftDetails.GifteeResultAmount =
                        TransferDetails.TransferResultAmount

                End If

            End If

            ' The loop totals all gift records and figures the tax for each one in the same pass.
            ' The over-allocation check comes afterwards, so grantor totals are already updated
            ' when the error is raised.
            If GiftDetailsCollection.Count > 0 Then

                SecondGiftAmount = 0

                For Each GiftDetails In GiftDetailsCollection
                    SecondGiftAmount += GiftDetails.GifteeResultAmount
                    FigureGiftTax(TransferDetails, GiftDetails)
                Next

                ' Only over-allocation is caught; a total below the transfer amount passes.
                ' Setting BeneficiaryError first keeps the message from repeating for the same
                ' item. In sample-file test runs the message is printed and processing continues;
                ' otherwise a ForecasterException stops the calculation.
                If SecondGiftAmount > TransferDetails.TransferResultAmount AndAlso
                    TransferDetails.DestinationObject.BeneficiaryError = False Then
                    TransferDetails.DestinationObject.BeneficiaryError = True
                    Dim GiftErrorMessage = "The allocation of benefits to the specified beneficiaries for " & TransferDetails.DestinationObject.Title & " do not add up tp 100%. Plan calculation is in error."
                    If TestBaseSampleFiles.DoTestBaseSampleFiles Then
                        Console.WriteLine(GiftErrorMessage & vbCrLf &
                                            "Test: " & TestBaseSampleFiles.BaseSampleFileName)
                    Else
                        Throw New ForecasterException(GiftErrorMessage)
                    End If
                End If

            End If

        End If

    End Sub

    ''' <summary>
    ''' Splits one gift record between the grantor owner and joint owner, adds the shares to their
    ''' lifetime gift totals, and runs the exclusion and credit calculation for each share that is
    ''' positive.
    ''' </summary>
    Public Sub FigureGiftTax(
            TransferDetails As TransferDetails,
            GiftDetails As GiftDetails)

        Dim CurrentYear = TransferDetails.CurrentYear
        Dim SourceObject = TransferDetails.SourceObject
        Dim DestinationObject = TransferDetails.DestinationObject
        Dim GrantorPrimaryObject = TransferDetails.GrantorDetailsObject.OwnerObject
        Dim GrantorSecondaryObject = TransferDetails.GrantorDetailsObject.JointOwnerObject
        ' The giftee is resolved by name, and its RecipientIndex keys the grantor's per-recipient
        ' yearly gift totals.
        Dim DeliveryRecipientObject = ReturnNamedObject(GiftDetails.GifteeName)
        Dim InsurancePremiumGift = GiftDetails.InsurancePremiumGift

        Dim GiftAmount As Decimal = 0
        Dim SecondGrantorGiftAmount As Decimal = 0
        Dim GrantorPrimaryGiftAmount As Decimal = 0
        Dim GrantOrigin As String = ""

        GrantOrigin = SourceObject.Title

        GiftAmount = GiftDetails.GifteeResultAmount

        ' A joint grantor shares the gift only when it is a living person. If the primary grantor
        ' is dead, the joint grantor gives it all. Otherwise the joint grantor gives half with
        ' banker's rounding, so 1,001 gives the joint grantor 500 and the primary grantor 501.
        If GrantorSecondaryObject IsNot Nothing AndAlso
        GrantorSecondaryObject.ObjectType = "person" AndAlso GrantorSecondaryObject.Dead = False Then
            If GrantorPrimaryObject.Dead Then
                SecondGrantorGiftAmount = GiftAmount
            Else
                SecondGrantorGiftAmount = Math.Round(GiftAmount / 2, 0)
            End If
        End If
        GrantorPrimaryGiftAmount = GiftAmount - SecondGrantorGiftAmount

        ' Lifetime gift totals, and the premium totals below, are updated before the rollover and
        ' NoGiftTax test. They count even when no exclusion or credit accounting follows.
        If SecondGrantorGiftAmount > 0 Then
            GrantorSecondaryObject.DeathTaxData.TotalIndividualGiftAmount +=
                SecondGrantorGiftAmount
        End If
        GrantorPrimaryObject.DeathTaxData.TotalIndividualGiftAmount +=
            GrantorPrimaryGiftAmount

        If InsurancePremiumGift Then

            If SecondGrantorGiftAmount > 0 Then
                GrantorSecondaryObject.DeathTaxData.TotalInsurancePremiumGiftAmount +=
                    SecondGrantorGiftAmount
            End If
            GrantorPrimaryObject.DeathTaxData.TotalInsurancePremiumGiftAmount +=
                GrantorPrimaryGiftAmount

        End If

        ' The split is stored on the record so callers can see what each grantor delivered.
        GiftDetails.JointGrantorDeliveredAmount =
            SecondGrantorGiftAmount
        GiftDetails.GrantorDeliveredAmount =
            GrantorPrimaryGiftAmount

        ' Tax-deferred rollovers and NoGiftTax transfers skip the exclusion and unified credit
        ' accounting.
        If TransferDetails.TaxDeferredRollover = False AndAlso
        TransferDetails.NoGiftTax = False Then

            If SecondGrantorGiftAmount > 0 Then
                FigureGrantorsGiftTaxes(CurrentYear,
                Giftdetails, GrantorSecondaryObject,
                DestinationObject, DeliveryRecipientObject,
                SecondGrantorGiftAmount, GrantOrigin)
            End If

            If GrantorPrimaryGiftAmount > 0 Then
                FigureGrantorsGiftTaxes(CurrentYear,
                Giftdetails, GrantorPrimaryObject,
                DestinationObject, DeliveryRecipientObject,
                GrantorPrimaryGiftAmount, GrantOrigin)

            End If

        End If

    End Sub

    ''' <summary>
    ''' Applies one grantor's share of a gift to that grantor's remaining yearly exclusion for the
    ''' recipient, draws any excess from the grantor's lifetime unified credit, and records anything
    ''' beyond the credit as year-end excess. Each step is explained in the gift's trace lines.
    ''' </summary>
    Public Sub FigureGrantorsGiftTaxes(
            CurrentYear As Integer,
            GiftDetails As GiftDetails,
            ByRef GrantorObject As PlanItem,
            ByRef DestinationObject As PlanItem,
            ByRef DeliveryRecipientObject As PlanItem,
            GiftAmount As Decimal,
            GrantOrigin As String)

        Dim GiftAmountSheltered As Decimal = 0
        Dim GiftAmountAddedToLifeTimeGiftExemptionBalance As Decimal = 0
        Dim GiftTaxDueNotCoveredByUnifiedCredit As Decimal = 0
        Dim TheExcessYearlyGiftTaxableAmount As Decimal = 0

        Dim YearlyGiftLimit = GetYearlyGiftLimit(CurrentYear)
        Dim UnifiedCreditTaxExemption = GetUnifiedCreditTaxExemption(CurrentYear)


        ' The remaining exclusion is the yearly limit minus what this grantor already gave this
        ' recipient this year, floored at zero. For example, a 15,000 limit with 10,000 already
        ' given leaves 5,000.
        GiftAmountSheltered =
            YearlyGiftLimit -
            GrantorObject.GetTheCumulativeYearlyGiftBequests(DeliveryRecipientObject.RecipientIndex)
        If GiftAmountSheltered < 0 Then GiftAmountSheltered = 0

        ' The running total is increased only after the remaining exclusion is figured, so the
        ' current gift is not counted against its own shelter.
        GrantorObject.AddToCumulativeYearlyGiftBequests(DeliveryRecipientObject.RecipientIndex, GiftAmount)
        GiftDetails.GrantorGiftTaxExclusionAmount = GiftAmountSheltered

        If GiftAmount <= GiftAmountSheltered Then
            GiftAmountAddedToLifeTimeGiftExemptionBalance = 0
        Else
            ' The exemption is looked up by year, so credit already used is first capped at this
            ' year's figure before the new amount is added.
            If GrantorObject.DeathTaxData.UnifiedCreditUsed > UnifiedCreditTaxExemption Then
                GrantorObject.DeathTaxData.UnifiedCreditUsed = UnifiedCreditTaxExemption
            End If
            ' For example, a 25,000 gift with 5,000 sheltered adds 20,000 to the credit used. If
            ' only 8,000 of credit was left, 12,000 goes over. The credit used is capped at the
            ' exemption, and 12,000 is added to the year-end excess.
            GiftAmountAddedToLifeTimeGiftExemptionBalance =
                GiftAmount - GiftAmountSheltered
            GrantorObject.DeathTaxData.UnifiedCreditUsed +=
                GiftAmountAddedToLifeTimeGiftExemptionBalance

            If GrantorObject.DeathTaxData.UnifiedCreditUsed > UnifiedCreditTaxExemption Then
                TheExcessYearlyGiftTaxableAmount =
                    GrantorObject.DeathTaxData.UnifiedCreditUsed - UnifiedCreditTaxExemption
                GrantorObject.DeathTaxData.UnifiedCreditUsed = UnifiedCreditTaxExemption
                GiftTaxDueNotCoveredByUnifiedCredit = TheExcessYearlyGiftTaxableAmount
                GrantorObject.DeathTaxData.TheYearEndExcessGiftAmount +=
                    TheExcessYearlyGiftTaxableAmount
            Else
                GiftTaxDueNotCoveredByUnifiedCredit = 0
            End If

        End If

        ' Premium gifts are tracked per recipient at the full gift amount, whether or not the
        ' exclusion sheltered them.
        If GiftDetails.InsurancePremiumGift Then

            GrantorObject.AddToCumulativeYearlyPremiumPaymentGifts(DeliveryRecipientObject.RecipientIndex, GiftAmount)

        End If

        GiftDetailsTrace(GiftDetails, CurrentYear,
        GrantOrigin &
        ": Gift from " & GrantorObject.Title & " to " & DestinationObject.Title &
        " (" & GiftDetails.GifteeName & ")")
        GiftDetailsTrace(GiftDetails, CurrentYear,
        GrantorObject.Title &
        ": This gift's share of the gross amount obtained from source account = " &
        FormatDollars(GiftAmount, "###,###,###,##0"))

        ' There are three trace outcomes: the gift went beyond the unified credit, the gift
        ' exceeded the exclusion but the credit covered it, or the exclusion sheltered it all.
        If GiftTaxDueNotCoveredByUnifiedCredit > 0 Then

            ' The tax is the excess times the year's gift tax rate, rounded. Here it is used only
            ' to build the trace text.
            Dim GiftTax = Math.Round(
                TheExcessYearlyGiftTaxableAmount * GetGiftTaxRate(CurrentYear), 0)

            GiftDetailsTrace(GiftDetails, CurrentYear,
            GrantorObject.Title &
            ": The gift amount exceeded the remaining yearly exclusion for total gifts to " &
            GiftDetails.GifteeName & " of " &
            FormatDollars(GiftAmountSheltered, "###,###,###,##0"))
            GiftDetailsTrace(GiftDetails, CurrentYear,
            GrantorObject.Title &
            ": The excess amount to be covered by the current unified credit balance is " &
            FormatDollars(GiftAmountAddedToLifeTimeGiftExemptionBalance, "###,###,###,##0"))
            ' The figure shown is the part the credit absorbed. With the numbers above it is
            ' 25,000 − 5,000 − 12,000 = 8,000.
            GiftDetailsTrace(GiftDetails, CurrentYear,
            GrantorObject.Title &
            ": The excess amount exceeded the available unified credit balance of " &
            FormatDollars(GiftAmount - GiftDetails.GrantorGiftTaxExclusionAmount -
            GiftTaxDueNotCoveredByUnifiedCredit,
            "###,###,###,##0"))
            GiftDetailsTrace(GiftDetails, CurrentYear,
            GrantorObject.Title &
            ": There is a gift tax of " &
            FormatDollars(Math.Round(GiftTax, 0),
            "###,###,###,##0") & " due and payable at year end on the excess amount of " &
            FormatDollars(TheExcessYearlyGiftTaxableAmount, "###,###,###,##0"))

            ' For premium gifts, the amount over the exclusion and the amount over the credit go
            ' into separate DeathTaxData totals.
            If GiftDetails.InsurancePremiumGift Then

                GrantorObject.DeathTaxData.
                    TotalInsurancePremiumYearlyExcessAmount +=
                    GiftAmountAddedToLifeTimeGiftExemptionBalance

            End If

            If GiftDetails.InsurancePremiumGift Then

                GrantorObject.DeathTaxData.
                    TotalInsurancePremiumUnifiedCreditExcessAmount +=
                    GiftTaxDueNotCoveredByUnifiedCredit

            End If

        ElseIf GiftAmountAddedToLifeTimeGiftExemptionBalance > 0 Then

            GiftDetailsTrace(GiftDetails, CurrentYear,
            GrantorObject.Title &
            ": The gift amount exceeded the remaining yearly exclusion for total gifts to " &
            GiftDetails.GifteeName & " of " &
            FormatDollars(GiftAmountSheltered, "###,###,###,##0"))
            GiftDetailsTrace(GiftDetails, CurrentYear,
            GrantorObject.Title &
            ": The excess amount to be covered by the current unified credit balance is " &
            FormatDollars(GiftAmountAddedToLifeTimeGiftExemptionBalance, "###,###,###,##0"))
            ' The credit left is read after this gift has been added to UnifiedCreditUsed, so it
            ' shows the balance remaining after the gift.
            GiftDetailsTrace(GiftDetails, CurrentYear,
            GrantorObject.Title &
            ": The available unified credit balance will be " &
            FormatDollars(UnifiedCreditTaxExemption -
            GrantorObject.DeathTaxData.UnifiedCreditUsed,
            "###,###,###,##0") & " - down from the maximum of " &
            FormatDollars(UnifiedCreditTaxExemption,
            "###,###,###,##0"))

            If GiftDetails.InsurancePremiumGift Then

                GrantorObject.DeathTaxData.
                    TotalInsurancePremiumYearlyExcessAmount +=
                    GiftAmountAddedToLifeTimeGiftExemptionBalance

            End If

        Else

            GiftDetailsTrace(GiftDetails, CurrentYear,
            GrantorObject.Title &
            ": Gift amount is sheltered by the remaining yearly exclusion for total gifts to " &
            GiftDetails.GifteeName & " of " &
            FormatDollars(GiftAmountSheltered, "###,###,###,##0"))

        End If

    End Sub

    ''' <summary>
    ''' Appends one explanation line to the gift record's TraceLines, so each GiftDetails carries
    ''' its own account of how its tax was figured.
    ''' </summary>
    Private Sub GiftDetailsTrace(ByRef GiftDetails As GiftDetails,
        CurrentYear As Integer, TraceLine As String)
        GiftDetails.TraceLines.Add(
            TraceLine)
    End Sub

End Module
