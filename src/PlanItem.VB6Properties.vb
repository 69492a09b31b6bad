Option Strict Off
Option Explicit On

Partial Friend Class PlanItem
	
	Implements IComparable
	
	'Common properties

	
	'Account properties
	
	'Annuity properties
	
	'Roth properties
	
	'Insurance properties
	
	'IRA properties
	
	'Pension properties
	
	'Person properties

    'Params

    'The following might go into a sub-class. Keep simple for now, it is working

	''' <summary>
	''' Reads one item whose kind is already set in ObjectType, taking its fields from the open file
	''' in exactly the stored order. Every read moves the file position, so reordering, adding or
	''' dropping a read shifts all later fields of this item and of every item after it.
	''' </summary>
	Public Function ReadVB6Properties(ByVal fileNumber As Integer) As Boolean
		
		Dim readSuccessful As Boolean
    ' In VB.NET all three names take the As Short, so each read takes a Short from the file; they
    ' are used only to work out ilimit.
    Dim d1, d2, d3 As Short
		' Rates and percentages are stored as Single and read into n first, then converted with
		' CDec. n is reused, so each value has to be copied out before the next read.
		Dim n As Single
		Dim ilimit As Short
		
		Select Case ObjectType
			
			Case "summary"
				
				
			Case "annuity" 
				'Get specification year to see if updated version, all objects are written with the save number but they can have different years,
				' so each object has to be checked separately
				
				ReadVB6Archive.GetProperty(fileNumber, d1)
				ReadVB6Archive.GetProperty(fileNumber, d2)
				ReadVB6Archive.GetProperty(fileNumber, d3)
				' ilimit is the format level of this item alone. Fields added in later formats are
				' read only when ilimit passes the matching threshold, and fields not read keep
				' their default values.
				ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)
				
				ReadVB6Archive.GetProperty(fileNumber, Title)
				ReadVB6Archive.GetProperty(fileNumber, InitialOwner)
                ' Annuities and accounts store only the initial owners, so the current owners
                ' start equal to them. Insurance, IRA and pension items read Owner directly and
                ' leave InitialOwner unset here.
                Owner = InitialOwner
                ReadVB6Archive.GetProperty(fileNumber, InitialJointOwner)
                JointOwner = InitialJointOwner

                ReadVB6Archive.GetProperty(fileNumber, StartingValue)
				ReadVB6Archive.GetProperty(fileNumber, StartingContributionValue)
				ReadVB6Archive.GetProperty(fileNumber, AnnuityCommencementYear)
                ReadVB6Archive.GetProperty(fileNumber, NormalAnnuity)
				ReadVB6Archive.GetProperty(fileNumber, VariableAnnuity)

				ReadVB6Archive.GetProperty(fileNumber, SingleLifeAnnuityPolicy)
				ReadVB6Archive.GetProperty(fileNumber, SingleLifeAnnuityAmount)
				
                ReadVB6Archive.GetProperty(fileNumber, TermCertainAnnuityPolicy)
				ReadVB6Archive.GetProperty(fileNumber, TermCertainPeriod)
				ReadVB6Archive.GetProperty(fileNumber, TermCertainAmount)
				
                ReadVB6Archive.GetProperty(fileNumber, ContingentAnnuitantPolicy)
				ReadVB6Archive.GetProperty(fileNumber, ContingentAnnuitantLifeAnnuityAmount)
                ReadVB6Archive.GetProperty(fileNumber, n)
                ' CDec of a Single keeps about seven significant digits, so a stored 0.07 comes
                ' back as 0.07 rather than the binary value 0.0700000003.
                ContingentBeneficiaryPercentage = CDec(n)
				
				ReadVB6Archive.GetProperty(fileNumber, n)
                SpecificROIForThisAccount = CDec(n)
                ReadVB6Archive.GetProperty(fileNumber, n)
                SpecificFedTaxRateForThisAccount = CDec(n)

                ' Each nested level reads the fields that appeared at the next format level.
                ' ReadAccountInstructions reads further data from the same file, so it has to stay
                ' the last read on every path. For example, with ilimit 8 or 9 an annuity reads
                ' SpecificSDForThisAccountROI but not ShortfallPayoutRank, which stays 0.
                If ilimit <= 7 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                Else
                    ReadVB6Archive.GetProperty(fileNumber, n)
                    SpecificSDForThisAccountROI = CDec(n)

                    If ilimit <= 9 Then
                        ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    Else
                        ReadVB6Archive.GetProperty(fileNumber, ShortfallPayoutRank)
                        ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    End If
                End If
                readSuccessful = True
			
			Case "account"
				'Get specification year to see if updated version, all objects are written with the save number but they can have different years,
				' so each object has to be checked separately
				
				ReadVB6Archive.GetProperty(fileNumber, d1)
				ReadVB6Archive.GetProperty(fileNumber, d2)
				ReadVB6Archive.GetProperty(fileNumber, d3)
				ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)
				
                ReadVB6Archive.GetProperty(fileNumber, Title)
                ReadVB6Archive.GetProperty(fileNumber, InitialOwner)
                Owner = InitialOwner
                ReadVB6Archive.GetProperty(fileNumber, InitialJointOwner)
                JointOwner = InitialJointOwner
                ReadVB6Archive.GetProperty(fileNumber, StartingValue)
				ReadVB6Archive.GetProperty(fileNumber, TotalBalanceIsSpentYearly)
                ReadVB6Archive.GetProperty(fileNumber, JointTrustTerminating)
                ReadVB6Archive.GetProperty(fileNumber, IrrevocableTrust)
                ReadVB6Archive.GetProperty(fileNumber, WithdrawalsForPlanPayoutAreUnrestricted)
                ReadVB6Archive.GetProperty(fileNumber, WithdrawalsForPlanPayoutAsSpecified)
                ReadVB6Archive.GetProperty(fileNumber, WithdrawalsForPlanPayoutNotAllowed)
                ReadVB6Archive.GetProperty(fileNumber, TaxNormal)
                ReadVB6Archive.GetProperty(fileNumber, TaxNormalDeferred)
                ' The file holds the state exemption before the federal one, the reverse of the
                ' field declarations; keep this order.
                ReadVB6Archive.GetProperty(fileNumber, TaxExemptState)
				ReadVB6Archive.GetProperty(fileNumber, TaxExemptFed)
                ReadVB6Archive.GetProperty(fileNumber, n)
                LongTermCapitalGainPercentage = CDec(n)

                ReadVB6Archive.GetProperty(fileNumber, n)
                SpecificROIForThisAccount = CDec(n)
                ReadVB6Archive.GetProperty(fileNumber, n)
                SpecificFedTaxRateForThisAccount = CDec(n)

                ' Account thresholds: MidTermCapitalGainPercentage from level 3,
                ' SpecificSDForThisAccountROI from 8, TaxNormalLongTermRealizedGains and CostBasis
                ' from 9, ShortfallPayoutRank from 10.
                If ilimit <= 2 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                Else
                    ReadVB6Archive.GetProperty(fileNumber, n)
                    MidTermCapitalGainPercentage = CDec(n)

                    If ilimit <= 7 Then
                        ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    Else
                        ReadVB6Archive.GetProperty(fileNumber, n)
                        SpecificSDForThisAccountROI = CDec(n)

                        If ilimit <= 8 Then
                            ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                        Else
                            ReadVB6Archive.GetProperty(fileNumber, TaxNormalLongTermRealizedGains)

                            ReadVB6Archive.GetProperty(fileNumber, CostBasis)
                            ' The loaded basis starts unadjusted, so AdjustedCostBasis begins
                            ' equal to CostBasis.
                            AdjustedCostBasis = CostBasis 'No adjustments yet

                            If ilimit <= 9 Then
                                ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                            Else
                                ReadVB6Archive.GetProperty(fileNumber, ShortfallPayoutRank)
                                ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                            End If
                        End If
                    End If
                End If
                readSuccessful = True
			
			Case "insurance" 
				'Get specification year to see if updated version, all objects are written with the save number but they can have different years,
				' so each object has to be checked separately
				
				ReadVB6Archive.GetProperty(fileNumber, d1)
				ReadVB6Archive.GetProperty(fileNumber, d2)
				ReadVB6Archive.GetProperty(fileNumber, d3)
				ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)
	
                ReadVB6Archive.GetProperty(fileNumber, Title)
                ReadVB6Archive.GetProperty(fileNumber, Owner)
                ReadVB6Archive.GetProperty(fileNumber, InsuredPerson)
                ReadVB6Archive.GetProperty(fileNumber, JointInsuredPerson)
                ReadVB6Archive.GetProperty(fileNumber, BenefitAmount)
                ReadVB6Archive.GetProperty(fileNumber, StraightLifePolicy)
                ReadVB6Archive.GetProperty(fileNumber, SecondToDiePolicy)
                ReadVB6Archive.GetProperty(fileNumber, VariablePolicy)

                ReadVB6Archive.GetProperty(fileNumber, StartingValue)
                ReadVB6Archive.GetProperty(fileNumber, n)
                SpecificROIForThisAccount = CDec(n)
                ReadVB6Archive.GetProperty(fileNumber, n)
                SpecificFedTaxRateForThisAccount = CDec(n)

                ' Insurance has a single optional field, SpecificSDForThisAccountROI, present from
                ' level 8.
                If ilimit <= 7 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                Else
                    ReadVB6Archive.GetProperty(fileNumber, n)
                    SpecificSDForThisAccountROI = CDec(n)
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                End If
                readSuccessful = True
			
			Case "ira" 
				'Get specification year to see if updated version, all objects are written with the save number but they can have different years,
				' so each object has to be checked separately
				
				ReadVB6Archive.GetProperty(fileNumber, d1)
				ReadVB6Archive.GetProperty(fileNumber, d2)
				ReadVB6Archive.GetProperty(fileNumber, d3)
				ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)
				
                ReadVB6Archive.GetProperty(fileNumber, Title)
                ReadVB6Archive.GetProperty(fileNumber, Owner)
                ReadVB6Archive.GetProperty(fileNumber, StartingValue)
                ReadVB6Archive.GetProperty(fileNumber, SpecificStartPayoutYear)
                ReadVB6Archive.GetProperty(fileNumber, SingleLifeExpectancyPayoutOption)
                ReadVB6Archive.GetProperty(fileNumber, JointLifeExpectancyWithSpouseOption)
                ReadVB6Archive.GetProperty(fileNumber, JointLifeExpectancyWithBrotherOption)
                ReadVB6Archive.GetProperty(fileNumber, JointLifeExpectancyWithChildOption)
                ' The file stores the term-certain flag before the recalculation flag, the reverse
                ' of the field declarations; keep this order.
                ReadVB6Archive.GetProperty(fileNumber, TermCertainLifeExpectancyCalculation)
                ReadVB6Archive.GetProperty(fileNumber, RecalculationLifeExpectancyCalculation)

                ReadVB6Archive.GetProperty(fileNumber, n)
                SpecificROIForThisAccount = CDec(n)
                ReadVB6Archive.GetProperty(fileNumber, n)
                SpecificFedTaxRateForThisAccount = CDec(n)

                ' IRA thresholds: RothIRA from level 2, the three tax source flags and
                ' IRATaxSourceTitle from 5, SpecificSDForThisAccountROI from 8,
                ' ShortfallPayoutRank from 10.
                If ilimit <= 1 Then
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                Else
                    ReadVB6Archive.GetProperty(fileNumber, RothIRA)

                    If ilimit <= 4 Then
                        ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    Else
                        ReadVB6Archive.GetProperty(fileNumber, IRATaxFromOtherSourceOption)
                        ReadVB6Archive.GetProperty(fileNumber, IRATaxFromIRAFundsOption)
                        ReadVB6Archive.GetProperty(fileNumber, IRATaxFromSelectedAccountOption)
                        ReadVB6Archive.GetProperty(fileNumber, IRATaxSourceTitle)

                        If ilimit <= 7 Then
                            ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                        Else
                            ReadVB6Archive.GetProperty(fileNumber, n)
                            SpecificSDForThisAccountROI = CDec(n)

                            If ilimit <= 9 Then
                                ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                            Else
                                ReadVB6Archive.GetProperty(fileNumber, ShortfallPayoutRank)
                                ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                            End If
                        End If
                    End If
                End If
                readSuccessful = True
			
			Case "pension" 
				'Get specification year to see if updated version, all objects are written with the same
				' number but they can be different years,
				' so each pension has to be checked separately
				
                ReadVB6Archive.GetProperty(fileNumber, d1)
                ReadVB6Archive.GetProperty(fileNumber, d2)
                ReadVB6Archive.GetProperty(fileNumber, d3)
                ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)

                ReadVB6Archive.GetProperty(fileNumber, Title)
				ReadVB6Archive.GetProperty(fileNumber, Owner)
				ReadVB6Archive.GetProperty(fileNumber, PensionStartYear)
                ReadVB6Archive.GetProperty(fileNumber, SingleLifeAnnuityPayoutOption)
                ReadVB6Archive.GetProperty(fileNumber, SingleLifeAnnuityAmount)
                ReadVB6Archive.GetProperty(fileNumber, TermCertainPayoutOption)
                ReadVB6Archive.GetProperty(fileNumber, TermCertainPeriod)
                ReadVB6Archive.GetProperty(fileNumber, TermCertainAmount)
                ReadVB6Archive.GetProperty(fileNumber, ContingentAnnuitantPayoutOption)
                ReadVB6Archive.GetProperty(fileNumber, ContingentAnnuitantLifeAnnuityAmount)
                ReadVB6Archive.GetProperty(fileNumber, n)
                ContingentBeneficiaryPercentage = CDec(n)
                ReadVB6Archive.GetProperty(fileNumber, SocialSecurityBenefit)

                ReadVB6Archive.GetProperty(fileNumber, n)
                SpecificFedTaxRateForThisAccount = CDec(n)
                ' Pension thresholds: IndexRate and IndexContinues from level 11, OtherIncome from
                ' 13. Pensions store no per-item ROI, only the federal tax rate.
                If ilimit <= 10 Then
                    'We have probably changed something above, so read all actual property values
                    'and use default values in place of the older ones
                    ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                Else

                    ReadVB6Archive.GetProperty(fileNumber, n)
                    IndexRate = CDec(n)
                    ReadVB6Archive.GetProperty(fileNumber, IndexContinues)
                    If ilimit <= 12 Then
                        'We have probably changed something above, so read all actual property values
                        'and use default values in place of the older ones
                        ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    Else
                        ReadVB6Archive.GetProperty(fileNumber, OtherIncome)
                        ReadVB6Archive.ReadAccountInstructions(fileNumber, Me)
                    End If
                End If
                readSuccessful = True
			
			Case "person" 
				'Get specification year to see if updated version, all objects are written with the same
				' number but they can be different years,
				' so each person has to be checked separately
				
                ReadVB6Archive.GetProperty(fileNumber, d1)
                ReadVB6Archive.GetProperty(fileNumber, d2)
                ReadVB6Archive.GetProperty(fileNumber, d3)
                ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)

                ReadVB6Archive.GetProperty(fileNumber, Title)
                ReadVB6Archive.GetProperty(fileNumber, BirthDate)
                ReadVB6Archive.GetProperty(fileNumber, LifeExpectancy)
                ReadVB6Archive.GetProperty(fileNumber, IsASpouse)
                ReadVB6Archive.GetProperty(fileNumber, IsASourceOfPayoutFunds)
                ReadVB6Archive.GetProperty(fileNumber, Description)
                ReadVB6Archive.GetProperty(fileNumber, PrincipalCount)

                ' ExpensesReductionRate is present from level 14; below that it keeps its default.
                ' Person items read no account instructions.
                If ilimit <= 13 Then
                    'ReadAccountInstructions is not run here unless we might
                    ' need to raise new variables to their default values, so we have not
                    ' changed anything above and use actual value for relabeled ones
					readSuccessful = True
				Else 
					ReadVB6Archive.GetProperty(fileNumber, n)
                    ExpensesReductionRate = CDec(n)
					readSuccessful = True
				End If
			
			Case "params" 
				'Get specification year to see if updated version, all objects are written with the same
				' number but they can be different years,
				' so each person has to be checked separately
				
                ReadVB6Archive.GetProperty(fileNumber, d1)
                ReadVB6Archive.GetProperty(fileNumber, d2)
                ReadVB6Archive.GetProperty(fileNumber, d3)
                ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)

                ReadVB6Archive.GetProperty(fileNumber, Title)

                ReadVB6Archive.GetProperty(fileNumber, Title)
                ReadVB6Archive.GetProperty(fileNumber, PlanYearlyBuyingPower)
                ReadVB6Archive.GetProperty(fileNumber, PlanCalculationStartYear)
                ReadVB6Archive.GetProperty(fileNumber, PlanPayoutStartYear)
                ReadVB6Archive.GetProperty(fileNumber, n)
                CostOfLivingAdjustment = CDec(n)
                ReadVB6Archive.GetProperty(fileNumber, n)
                YourEstimatedROI = CDec(n)
                ReadVB6Archive.GetProperty(fileNumber, n)
                YourFederalTaxRate = CDec(n)
                ReadVB6Archive.GetProperty(fileNumber, n)
                YourStateTaxRate = CDec(n)
                ReadVB6Archive.GetProperty(fileNumber, YourStateOfResidence)
                ReadVB6Archive.GetProperty(fileNumber, SurplusPayoutDestinationTitle)

                ' ROIsd, COLAsd, Seed and Trials are present from level 6,
                ' IsSpecifiedPayoutSequence from level 10.
                If ilimit <= 5 Then
                    'ReadAccountInstructions is not run here unless we might
                    ' need to raise new variables to their default values, so we have not
                    ' changed anything above and use actual value for relabeled ones
					readSuccessful = True
				Else 
					ReadVB6Archive.GetProperty(fileNumber, n)
                    ROIsd = CDec(n)
                    ReadVB6Archive.GetProperty(fileNumber, n)
                    COLAsd = CDec(n)
                    Dim ii As Short
                    ' Seed and Trials are stored as Short and widened here, so values loaded from
                    ' this file lie in -32768 to 32767.
                    ReadVB6Archive.GetProperty(fileNumber, ii)
                    Seed = ii
                    Dim j As Short
                    ReadVB6Archive.GetProperty(fileNumber, j)
                    Trials = j

                    If ilimit <= 9 Then
                        readSuccessful = True
                    Else
                        ReadVB6Archive.GetProperty(fileNumber, IsSpecifiedPayoutSequence)
                        If ilimit <= 11 Then
                            readSuccessful = True
                        Else
                            readSuccessful = True
                        End If
                    End If
                End If
			
			Case "planresults" 
				'nothing to read
				
			Case "montecarloresults" 
				'nothing to read
				
			Case "beneficiary" 
				'Get specification year to see if updated version, all objects are written with the save number but they can have different years,
				' so each object has to be checked separately
				
				ReadVB6Archive.GetProperty(fileNumber, d1)
				ReadVB6Archive.GetProperty(fileNumber, d2)
				ReadVB6Archive.GetProperty(fileNumber, d3)
				ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)
				
                ReadVB6Archive.GetProperty(fileNumber, BeneficiaryName)
                ' ObsoleteSpousal is still stored in the file and must be read here so the fields
                ' after it line up.
                ReadVB6Archive.GetProperty(fileNumber, ObsoleteSpousal)
                ReadVB6Archive.GetProperty(fileNumber, AllocationPriority)
                ReadVB6Archive.GetProperty(fileNumber, n)
                BeneficiaryPercent = CDec(n)
                ReadVB6Archive.GetProperty(fileNumber, BeneficiaryAmount)

                ReadVB6Archive.GetProperty(fileNumber, ParentTitle) 'This is for the parent object when we don't have previous object info
				readSuccessful = True
			
			' Transfers, deposits, costs and withdrawals each end with ParentTitle, naming the
			' item they belong to, before the optional description fields.
			Case "transfer" 
				'Get specification year to see if updated version, all objects are written with the save number but they can have different years,
				' so each object has to be checked separately
				
				ReadVB6Archive.GetProperty(fileNumber, d1)
				ReadVB6Archive.GetProperty(fileNumber, d2)
				ReadVB6Archive.GetProperty(fileNumber, d3)
                ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)
                ReadVB6Archive.GetProperty(fileNumber, DestinationTitle)
                ReadVB6Archive.GetProperty(fileNumber, ObsoleteSpousal)
                ReadVB6Archive.GetProperty(fileNumber, TransferIncomeOnly)
                ReadVB6Archive.GetProperty(fileNumber, AllocationPriority)
                ReadVB6Archive.GetProperty(fileNumber, n)
                TransferPercent = CDec(n)
                ReadVB6Archive.GetProperty(fileNumber, TransferWithdrawalAmount)
                ReadVB6Archive.GetProperty(fileNumber, TransferStartYear)
                ReadVB6Archive.GetProperty(fileNumber, TransferPeriodYears)
                ReadVB6Archive.GetProperty(fileNumber, ParentTitle)
                ' For an integer level, < 15 is the same as <= 14. Description and ShowDescription
                ' exist from level 15 on transfers, deposits, costs and withdrawals.
                If ilimit < 15 Then
                    readSuccessful = True
                Else
                    ReadVB6Archive.GetProperty(fileNumber, Description)
                    ReadVB6Archive.GetProperty(fileNumber, ShowDescription)
                    readSuccessful = True
                End If
			
			Case "deposit"
				'Get specification year to see if updated version, all objects are written with the save number but they can have different years,
                ' so each object has to be checked separately

                ReadVB6Archive.GetProperty(fileNumber, d1)
				ReadVB6Archive.GetProperty(fileNumber, d2)
				ReadVB6Archive.GetProperty(fileNumber, d3)
                ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)
                ReadVB6Archive.GetProperty(fileNumber, DepositAmount)
                ReadVB6Archive.GetProperty(fileNumber, DepositStartYear)
                ReadVB6Archive.GetProperty(fileNumber, DepositPeriodYears)
                ReadVB6Archive.GetProperty(fileNumber, ParentTitle)
                If ilimit < 15 Then
                    readSuccessful = True
                Else
                    ReadVB6Archive.GetProperty(fileNumber, Description)
                    ReadVB6Archive.GetProperty(fileNumber, ShowDescription)
                    readSuccessful = True
                End If
			
			Case "cost"
				'Get specification year to see if updated version, all objects are written with the save number but they can have different years,
                ' so each object has to be checked separately

                ReadVB6Archive.GetProperty(fileNumber, d1)
				ReadVB6Archive.GetProperty(fileNumber, d2)
				ReadVB6Archive.GetProperty(fileNumber, d3)
                 ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)
                ReadVB6Archive.GetProperty(fileNumber, PayinAmount)
                ReadVB6Archive.GetProperty(fileNumber, PayinStartYear)
                ReadVB6Archive.GetProperty(fileNumber, PayinPeriodYears)
                ReadVB6Archive.GetProperty(fileNumber, ParentTitle)
                If ilimit < 15 Then
                    readSuccessful = True
                Else
                    ReadVB6Archive.GetProperty(fileNumber, Description)
                    ReadVB6Archive.GetProperty(fileNumber, ShowDescription)
                    readSuccessful = True
                End If

			Case "withdrawal"
				'Get specification year to see if updated version, all objects are written with the save number but they can have different years,
                ' so each object has to be checked separately

                ReadVB6Archive.GetProperty(fileNumber, d1)
				ReadVB6Archive.GetProperty(fileNumber, d2)
				ReadVB6Archive.GetProperty(fileNumber, d3)
                ilimit = ReadVB6Archive.ObjectsAreSpecification(d1, d2, d3)
                ReadVB6Archive.GetProperty(fileNumber, PayoutAmount)
                ReadVB6Archive.GetProperty(fileNumber, PayoutIncomeOnly)
				' Withdrawals reuse PayoutStartYear, the field declared with the pension
				' properties.
				ReadVB6Archive.GetProperty(fileNumber, PayoutStartYear)
                ReadVB6Archive.GetProperty(fileNumber, PayoutPeriodYears)
                ReadVB6Archive.GetProperty(fileNumber, ParentTitle)
                If ilimit < 15 Then
                    readSuccessful = True
                Else
                    ReadVB6Archive.GetProperty(fileNumber, Description)
                    ReadVB6Archive.GetProperty(fileNumber, ShowDescription)
                    readSuccessful = True
                End If

		End Select
		
		' readSuccessful is set only inside the branches, so "summary", "planresults",
		' "montecarloresults" and any unrecognised ObjectType return False without reading
		' anything.
		ReadVB6Properties = readSuccessful
	End Function
End Class
