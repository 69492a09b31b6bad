' Runs the yearly transfer instructions attached to a plan item, moving money from that source to
' other plan items while accounting for withdrawal tax, IRA rules and gift tax. PayOutAllTransfers
' walks the source's instruction collection, filters each instruction by timing pass, schedule
' window and validity, resolves destination and owner details, and hands each surviving
' instruction to PayOutTransfer. PayOutTransfer classifies the move, computes withdrawal and tax
' by one of four amount modes, runs gift-tax accounting, logs through LogTransferTransactions and
' then delivers through TransferAmountToDest. The source's TransferAvailableAmount,
' TransferAllocatedAmount, MoveoutPercentageTotal and MoveoutAmountTotal are reset at the start of
' each PayOutAllTransfers call and grow with each transfer. Two separate year-end procedures
' settle the deferred withdrawal tax and excess gift tax of living spouses.
Option Strict On
Option Explicit On
Option Infer Off
Imports System.Diagnostics
Imports Garsaria.Account
Imports Garsaria.Pension2
Imports Garsaria.IRA2
Imports Garsaria.DataTypes
Imports Garsaria.FC4Tables
Imports Garsaria.ModuleTraceFile
Imports System.Windows.Forms
Imports System.Math
Imports Garsaria.IndexedAmount
''' <summary>
''' Holds no module-level fields; all per-year transfer state lives on the PlanItem and
''' TransferDetails objects passed between these procedures.
''' </summary>
Module Transfers
	''' <summary>
	''' Agent method that processes all of the plan object's transfer instructions.
	''' For the RMD code it returns the net realized gain of an income-only transfer, or -1 for any other transfer.
	''' Otherwise it returns zero.
	''' </summary>
	''' <param name="TransCode">RMD is 70. Normal is 0.</param>
	''' <param name="CurrentYear"></param>
	''' <param name="SourceObject">Source object of the transfer.</param>
	''' <returns></returns>
	''' <remarks></remarks>
	Public Function PayOutAllTransfers(ByVal TransCode As Integer, ByVal CurrentYear As Integer, ByVal SourceObject As PlanItem) As Decimal
		' TransferAmount is not cleared between instructions. It is assigned only when an
		' instruction has a positive withdrawal or delivery amount.
		Dim TransferAmount As Decimal
		Dim TransferObject As PlanItem = Nothing
		Dim DestinationTitle As String
		Dim GrantorDetailsObject As OwnerDetails = Nothing
		Dim RecipientDetailsObject As OwnerDetails = Nothing
		Dim Transfers As PlanItem = Nothing
		Dim DestinationObject As PlanItem = Nothing
		Dim IncomeOnlyTransferCount As Integer
		Dim StartYear, PeriodYears, LastPlanYear As Integer
		' Selects which of the two passes this call serves. TransCode 24 processes only
		' instructions flagged DoTransferBeforeEarningsCalc, and any other code processes only the
		' unflagged ones, so each instruction runs in exactly one pass.
		Dim IsCurrentBeneficialOwner As Boolean = False
		Dim ErrMsg As String = ""
		Try
			If TraceSwitchTransferAccounting Then TraceOpened()
			With SourceObject
				Transfers = .Transfers
				' Returns the default zero without touching any balances when there are no
				' instructions, TestSpousesOfPlan reports zero, or the source owner is not alive
				' this year.
				If Transfers Is Nothing OrElse Transfers.Count = 0 Then GoTo Exit_Function
				If TestSpousesOfPlan(CurrentYear, False) = 0 Then GoTo Exit_Function

				'   Avoid empty transfer calls.
				If OwnerAlive(CurrentYear, SourceObject) = False Then GoTo Exit_Function
				' Gives later ownership lookups a beneficial owner when none has been set yet.
				If Len(.CurrentBeneficialOwner) = 0 Then .CurrentBeneficialOwner = .Owner
				If TransCode = 24 Then IsCurrentBeneficialOwner = True

				' Fixes the pool this year's transfers draw from. For example, a starting balance
				' of 10,000 plus 2,000 additions minus 1,500 withdrawals gives 10,500. Percentage
				' transfers are computed from this figure, and it is the ceiling checked after the
				' loop.
				.TransferAvailableAmount = .YearsStartingBalance + .YearsTotalAdditions - .YearsTotalWithdrawals
				' These totals must start at zero on each call, because PayOutTransfer only adds
				' to them and uses them to detect over-allocation and the 100% case.
				.MoveoutPercentageTotal = 0D
				.MoveoutAmountTotal = 0D
				.TransferAllocatedAmount = 0D
				IncomeOnlyTransferCount = 0
				' LastPlanYear is the plan start year plus the longest life period, and serves as
				' the end of open-ended instructions.
				LastPlanYear = ObjectRoutines.Parameters.PlanCalculationStartYear + FindLongestLifePeriod(ObjectRoutines.Parameters.PlanCalculationStartYear)

				For Each TransferObject In Transfers.theCollection
					With TransferObject
						If .IgnoreNow Then Continue For
						If .DoTransferBeforeEarningsCalc Then
							If IsCurrentBeneficialOwner = False Then
								Continue For
							End If
						Else
							If IsCurrentBeneficialOwner Then
								Continue For
							End If
						End If

						' A withdrawal amount takes precedence over a delivery amount. Percentage,
						' sweep and income-only instructions leave TransferAmount as it was.
						If .TransferWithdrawalAmount > 0D Then
							TransferAmount = .TransferWithdrawalAmount
						ElseIf .TransferDeliveryAmount > 0D Then
							TransferAmount = .TransferDeliveryAmount
						End If

						' A start year of zero or less means the instruction begins at the plan
						' calculation start year.
						If .TransferStartYear > 0 Then
							StartYear = .TransferStartYear
						Else
							StartYear = ObjectRoutines.Parameters.PlanCalculationStartYear
						End If

						' A missing period runs the instruction through LastPlanYear inclusive.
						' For example, a start year S with LastPlanYear S+29 gives PeriodYears 30.
						If .TransferPeriodYears > 0 Then
							PeriodYears = .TransferPeriodYears
						Else
							PeriodYears = LastPlanYear - StartYear + 1
						End If
						Dim TransferIndexedAmount As Decimal = 0D
						' The indexed amount is computed before the window check and receives the
						' raw TransferPeriodYears, which may be zero, rather than the defaulted
						' PeriodYears.
						TransferIndexedAmount = GetCurrentIndexedItemAmount(CurrentYear, TransferObject, StartYear,
						 .TransferPeriodYears, TransferAmount, True)
						' The instruction is active from StartYear up to, but not including,
						' StartYear + PeriodYears.
						If StartYear <= CurrentYear AndAlso CurrentYear < (StartYear + PeriodYears) Then
							If .InstructionCycleYears > 0 Then
								' With a cycle of 3 starting at year S, the instruction runs in S,
								' S+3 and S+6. In year S+4 the remainder is 1, so that year is
								' skipped.
								If (CurrentYear - StartYear) Mod .InstructionCycleYears <> 0 Then
									'   Although the instruction started in the past, this is not one of specified
									'   execution interval years in the future.
									Continue For
								End If
							End If

							' The RMD code only queries the instructions and never moves money.
							' The first active instruction decides the return value: an
							' income-only transfer in the later pass returns the source's
							' NetRealizedGain, and any other active instruction returns -1.
							Select Case TransCode
								Case 70		'	RMD code.
									If .TransferIncomeOnly Then
										If .DoTransferBeforeEarningsCalc = False Then
											'   Transfer income only.
											Return SourceObject.NetRealizedGain
										End If
									End If
									Return -1D
							End Select
							'   Is there amount to transfer?
							If SourceObject.TransferAvailableAmount <= 0D AndAlso .TransferIncomeOnly = False Then
								If Globals.RunningMonteCarlo OrElse Globals.RunningDecisionRules OrElse Globals.RunningMarketSim Then Continue For

								Trace(CurrentYear, SourceObject.Title & "- Attempted transfer of funds when no balance is available")
								' DO NOT DELETE THIS LOG ENTRY
								SourceObject.LogJournalEntry(CShort(CurrentYear), 0D, "Zero balance at transfer attempt, no transfer was done.")
								ErrMsg = "There is a transfer scheduled from " & SourceObject.Title & " in " & CType(CurrentYear, String) & "," & vbCrLf &
									"when no balance is available."
								If DoTestBaseSampleFiles Then
									Console.WriteLine(ErrMsg & vbCrLf & "Test: " & BaseSampleFileName)
								Else
									Throw New ForecasterException(ErrMsg)
								End If
								ErrMsg = ""
							End If
							' Rejects source types that cannot fund transfers: an account whose
							' balance is spent yearly, any pension, a fixed annuity, or an annuity
							' already in its distribution phase. For an annuity, the annuitized
							' message replaces the fixed-annuity one when both apply.
							Select Case SourceObject.ObjectType
								Case "account"
									If SourceObject.TotalBalanceIsSpentYearly Then
										ErrMsg = "There is a transfer scheduled from " & SourceObject.Title &
											" in " & CStr(CurrentYear) & ", but total balance is spent yearly so there is never money to transfer."
									End If
								Case "pension"
									ErrMsg = "There is a transfer scheduled from " & SourceObject.Title &
									" in " & CStr(CurrentYear) & ", but this source can not make transfers."
								Case "annuity"
									If SourceObject.VariableAnnuity = False Then
										ErrMsg = "There is a transfer scheduled from " & SourceObject.Title &
										" in " & CStr(CurrentYear) & ", but this source can not make transfers."
									End If
									If Not SourceObject.AnnuityCommencementYear = 0 Then
										If SourceObject.AnnuityCommencementYear <= CurrentYear Then
											ErrMsg = "The variable annuity " & SourceObject.Title & " was annuitized in " &
										Format(SourceObject.AnnuityCommencementYear) & " and started its distribution phase. " &
										"There is a transfer scheduled from this source in " & Format(CurrentYear) & "."
										End If
									End If
							End Select
							' Sets ErrMsg back to empty after a test-mode print so the next check
							' starts clean.
							If ErrMsg.Length > 0 Then
								If DoTestBaseSampleFiles Then
									Console.WriteLine(ErrMsg & vbCrLf & "Test: " & BaseSampleFileName)
								Else
									Throw New ForecasterException(ErrMsg)
								End If
								ErrMsg = ""
							End If
							' Each later check overwrites ErrMsg, so only the last failing
							' condition is reported. The counter rises for every income-only
							' instruction that reaches this point, which makes the second one in a
							' call hit the conflict message.
							If .TransferIncomeOnly Then
								If Not SourceObject.ObjectType = "account" Then
									ErrMsg = "There is a transfer of income only scheduled from " & SourceObject.Title &
										". A transfer of income only is not allowed from a " & SourceObject.ObjectType & " asset."
								End If
								If SourceObject.TaxNormalLongTermRealizedGains AndAlso
									SourceObject.RealizedGainPercentage <= 0D Then
									ErrMsg = LongTermWithdrawalErrorMessage(SourceObject.Title, "Withdraw Income Only", "transfer")
								End If
								If .DoTransferBeforeEarningsCalc Then
									ErrMsg = "There is a transfer of income only scheduled from " & SourceObject.Title &
										" at the start of year " & CStr(CurrentYear) & ", before the calculation of realized gain. The transfer was not done."
								End If
								If IncomeOnlyTransferCount = 1 Then
									ErrMsg = "There are two conflicting transfers of income scheduled from " & SourceObject.Title &
									" in " & CStr(CurrentYear) & ". The second transfer was not done."
								End If
								IncomeOnlyTransferCount += 1
								If ErrMsg.Length > 0 Then
									If DoTestBaseSampleFiles Then
										Console.WriteLine(ErrMsg & vbCrLf & "Test: " & BaseSampleFileName)
									Else
										Throw New ForecasterException(ErrMsg)
									End If
									ErrMsg = ""
								End If
							End If

							'   Settle source owners first time through
							If GrantorDetailsObject Is Nothing Then
								GrantorDetailsObject = ReturnOwnerDetailObject(SourceObject, True)
							End If

							DestinationTitle = .DestinationTitle
							DestinationObject = ReturnNamedObject(DestinationTitle)
							If DestinationObject Is Nothing Then
								ErrMsg = "Unable to find transfer destination """ & DestinationTitle & """."
								If DoTestBaseSampleFiles Then
									Console.WriteLine(ErrMsg & vbCrLf & "Test: " & BaseSampleFileName)
								Else
									Throw New ForecasterException(ErrMsg)
								End If
								ErrMsg = ""
							End If
							' Skips life-insurance destinations whose policy has already paid out:
							' a single-life policy once the insured is dead, or a second-to-die
							' policy once both insured persons are dead.
							If DestinationObject.ObjectType = "insurance" Then
								With DestinationObject
									If .SecondToDiePolicy = False AndAlso PersonDead(.InsuredPerson, CurrentYear) Then
										Continue For
									ElseIf .SecondToDiePolicy AndAlso PersonDead(.InsuredPerson, CurrentYear) AndAlso Calculation.PersonDead(.JointInsuredPerson, CurrentYear) Then
										Continue For
									End If
								End With
							End If
							' Recipient details are looked up for each instruction because every
							' instruction can name a different destination.
							RecipientDetailsObject = ReturnOwnerDetailObject(DestinationObject, True)
							If RecipientDetailsObject Is Nothing Then
								ErrMsg = "Unable to find owner of transfer destination """ & DestinationTitle & """."
								If DoTestBaseSampleFiles Then
									Console.WriteLine(ErrMsg & vbCrLf & "Test: " & BaseSampleFileName)
								Else
									Throw New ForecasterException(ErrMsg)
								End If
								ErrMsg = ""
							End If
							'   All the data is ready to do a transfer.
							PayOutTransfer(New TransferDetails() With {
								.TransCode = TransCode, .CurrentYear = CurrentYear, .SourceObject = SourceObject,
								  .DestinationObject = DestinationObject, .GrantorDetailsObject = GrantorDetailsObject,
								  .RecipientDetailsObject = RecipientDetailsObject, .CurrentIndexedTransferAmount = TransferIndexedAmount},
								TransferObject)
						End If
					End With
				Next
				' After all instructions have run, the allocated total must not exceed the
				' available pool. TransferError is set by the handler below, which stops a source
				' that has already failed from being reported again.
				If .TransferAvailableAmount < .TransferAllocatedAmount AndAlso
				.TransferError = False Then
					ErrMsg = "The total of transfer amounts specified from " & SourceObject.Title &
					" exceeds the amount available in " & CStr(CurrentYear) &
					". Plan calculation is in error."
					If DoTestBaseSampleFiles Then
						Console.WriteLine(ErrMsg & vbCrLf & "Test: " & BaseSampleFileName)
					Else
						Throw New ForecasterException(ErrMsg)
					End If
				End If
			End With
			If TraceSwitchTransferAccounting Then TraceClosed()

		Catch ex As ForecasterException
			' Flags the source so that later over-allocation checks in this procedure stay quiet,
			' then reports the message through UserErrorMsg without cancelling the calculation.
			SourceObject.TransferError = True
			ErrMsg = ex.Message & vbCrLf & "Transfer was not made." & vbCrLf & "Plan results are not as expected."
			UserErrorMsg(CurrentYear, ErrMsg, SourceObject, CalculationCancelled)

		Catch ex As ApplicationException
			' Unexpected exceptions are published and shown, and they cancel the whole plan
			' calculation rather than just this transfer.
			ExceptionManager.Publish(ex)
			ShowMsgBox(ex.Message & vbCrLf & vbCrLf & "1. PayOutAllTransfers.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
			CalculationCancelled = True

		Catch ex As Exception
			ExceptionManager.Publish(ex)
			ShowMsgBox(ex.Message & vbCrLf & vbCrLf & "2. PayOutAllTransfers.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
			CalculationCancelled = True

		End Try
' Every early exit lands here, and the function returns the default Decimal of zero unless a
' Return ran.
Exit_Function:
	End Function
	''' <summary>
	''' Process the transfer by multiple methods of withdrawal amount determination.
	''' After doing the withdrawal, the result gets sent to the destination object,
	''' and details can be recorded for later use.
	''' If the transfer amount is an income/penalty tax payment, the owner's payment
	''' is credited the "DeathTaxData.TotalWithdrawalTaxAmount" value.
	''' </summary>
	''' <param name="TransferDetails">Our holding place for transfer data.</param>
	<System.Diagnostics.CodeAnalysis.SuppressMessage("Style", "IDE0001:Simplify Names", Justification:="<Pending>")>
	Private Sub PayOutTransfer(ByVal TransferDetails As TransferDetails, ByVal TransferObject As PlanItem)

		' IRAError collects the invalid IRA funding combinations, and OwnerError collects
		' dead-recipient cases. Each is turned into a thrown ForecasterException.
		Dim IRAError As Boolean = False
		Dim OwnerError As Boolean = False
		' TransCode is held as Object and converted back with CInt for each tax call.
		Dim TransCode As Object = TransferDetails.TransCode
		Dim CurrentYear As Integer = TransferDetails.CurrentYear
		Dim DoClearTaxesDue As Boolean = False
		Dim SourceObject As PlanItem = TransferDetails.SourceObject
		Dim Age As Integer
		Dim DestinationObject As PlanItem = TransferDetails.DestinationObject
		Dim GrantorDetailsObject As OwnerDetails = TransferDetails.GrantorDetailsObject
		Dim RecipientDetailsObject As OwnerDetails = TransferDetails.RecipientDetailsObject
		Dim AllocationAmount, WithdrawalAmount, NetPayoutAmount, WithdrawalTaxAmount As Decimal
		WithdrawalTaxAmount = 0D
		Dim SourceCurrentBalance As Decimal
		' Defaults to computing a withdrawal tax. Only a tax-deferred rollover turns this off.
		Dim DoEstablishedIRA As Boolean = True
		Dim GiftDetailsObject As GiftDetails
		Dim AttnTxt As String = ""
		Dim ErrMsg As String = ""
		Dim ErrMsgTail As String = ""
		' A destination account whose joint trust is terminating fails if either owner is dead.
		' Other jointly owned destinations fail only when both owners are dead, and single-owner
		' destinations fail when the owner is dead.
		If DestinationObject.ObjectType = "account" AndAlso DestinationObject.JointTrustTerminating Then
			With RecipientDetailsObject
				If .OwnerDead OrElse .JointOwnerDead Then
					OwnerError = True
					AttnTxt = "Owner dead, joint trust terminated."
				End If
			End With
		ElseIf RecipientDetailsObject.JointOwnerExists Then
			With RecipientDetailsObject
				If .OwnerDead AndAlso .JointOwnerDead Then
					OwnerError = True
					AttnTxt = "Both owners are dead."
				End If
			End With
		ElseIf RecipientDetailsObject.OwnerDead Then
			OwnerError = True
			AttnTxt = "Owner is dead."
		End If
		If OwnerError Then
			Throw New ForecasterException("Unable to complete money transfer to " & DestinationObject.Title &
			 " from " & SourceObject.Title & " in " & CStr(CurrentYear) & ". " & AttnTxt)
		End If
		'   If we have the same owner, then we're buying an investment with a non-taxed source
		If GrantorDetailsObject.OwnerPersonName = RecipientDetailsObject.OwnerPersonName Then
			Dim ObjectType As String = DestinationObject.ObjectType
			'   This entry could be a purchase or a rollover from another IRA, but for now we can't categorize it,
			'   just credit the target IRA with the value.
			If ObjectType = "ira" Then
				If DestinationObject.RothIRA OrElse DestinationObject.Roth401kPlan Then
					If SourceObject.ObjectType = "ira" Then
						If SourceObject.RothIRA OrElse SourceObject.Roth401kPlan Then
							TransferDetails.TaxDeferredRollover = True
						Else
							TransferDetails.RothConversionRollover = True
						End If
					ElseIf SourceObject.ObjectType = "account" Then
						TransferDetails.TaxDeferredRollover = True
					Else
						IRAError = True
					End If
				Else
					If SourceObject.ObjectType = "ira" Then
						If SourceObject.RothIRA OrElse SourceObject.Roth401kPlan Then
							IRAError = True
							ErrMsgTail = vbCrLf & "You can not rollover a Roth account to a non-Roth account."
						Else
							TransferDetails.TaxDeferredRollover = True
						End If
					ElseIf SourceObject.ObjectType = "account" Then
						TransferDetails.TaxDeferredRollover = True
					Else
						IRAError = True
					End If
				End If
				If IRAError Then
					ErrMsg = "Your specified transfer from " &
					SourceObject.Title & " to " & DestinationObject.Title & " in " &
					Format(CurrentYear) & " is not a valid IRA or 401(k) funding transaction."
					ErrMsg &= ErrMsgTail
					Throw New ForecasterException(ErrMsg)
				End If
			ElseIf ObjectType = "account" AndAlso SourceObject.ObjectType = "account" Then
				'   This could be a transfer from a money market to a stock account. No taxes are involved.
				If DestinationObject.TaxNormalDeferred AndAlso SourceObject.TaxNormalDeferred Then
					TransferDetails.TaxDeferredRollover = True
				End If
			ElseIf SourceObject.ObjectType = "ira" AndAlso SourceObject.RothIRA = False _
			AndAlso SourceObject.Roth401kPlan = False Then
				' For this case, the income is a taxable event.
				TransferDetails.IRATaxableDistribution = True
			End If
			' A rollover skips the withdrawal-tax calculation in the amount branches below and
			' skips gift tax as well.
			If TransferDetails.TaxDeferredRollover Then
				DoEstablishedIRA = False
				TransferDetails.NoGiftTax = True
			Else
				DoEstablishedIRA = True
			End If
		Else		'	OwnerPersonNames don't match
			' Money can enter an IRA only from its own owner. Any IRA money leaving for another
			' owner is taxed as a distribution.
			If DestinationObject.ObjectType = "ira" Then
				ErrMsg = "Your specified transfer from " & SourceObject.Title & " to " &
				 DestinationObject.Title & " in " & Format(CurrentYear) &
				 " is not valid since target IRA is not in your name."
				Throw New ForecasterException(ErrMsg)
			Else
				If SourceObject.ObjectType = "ira" Then
					TransferDetails.IRATaxableDistribution = True
				End If
			End If

		End If

		' Transfers between the two spouses never incur gift tax, whatever their classification.
		If TransferDetails.GrantorDetailsObject.OwnerIsASpouse AndAlso
		TransferDetails.RecipientDetailsObject.OwnerIsASpouse Then
			TransferDetails.NoGiftTax = True
		End If
		' Only IRA sources set this flag. It is true for a 457 plan, for an instruction marked
		' free of penalty tax, or for a Roth conversion. The flag is passed to the tax functions
		' below.
		If SourceObject.ObjectType = "ira" Then
			DoClearTaxesDue = (SourceObject.Normal457Plan Or
			 TransferObject.DistributionHasNoPenaltyTax _
			 Or TransferDetails.RothConversionRollover)
		End If
		If TraceSwitchXferGiftAccounting Then TraceOpened()
		Trace(CurrentYear, "------------- Starting A Transfer Instruction")
		' This is what remains for this instruction after earlier instructions in the same call.
		' For example, 10,500 available minus 4,000 already allocated leaves 6,500.
		SourceCurrentBalance = SourceObject.TransferAvailableAmount - SourceObject.TransferAllocatedAmount
		Trace(CurrentYear, SourceObject.Title & "- Current balance = " & FormatDollars(SourceCurrentBalance, "###,###,###,##0"))
		With DestinationObject
			' People and pensions cannot receive transfers. An insurance destination records
			' whether it has beneficiaries for the gift-tax accounting.
			Select Case .ObjectType
				Case "person"
					Throw New ForecasterException("You have mistakenly specified a person, " & RecipientDetailsObject.OwnerPersonName &
				  ", to directly receive a transfer from """ & SourceObject.Title & """ in " & Format(CurrentYear) &
				  ". Instead, in order to correctly record the transactions of this estate, " &
				  "please specify an account owned by this person to be the recipient.")
				Case "pension"
					Throw New ForecasterException("You mistakenly specified a transfer from " & SourceObject.Title &
				  " to " & .Title & " in " & Format(CurrentYear) &
				  ", but this destination can not receive transfers.")
				Case "insurance"
					If .Beneficiaries.Count > 0 Then
						TransferDetails.RecipientsAreBeneficiaries = True
					Else
						TransferDetails.RecipientsAreBeneficiaries = False
					End If
			End Select
		End With
		Dim TaxRateText As String = ""
		Dim DeliverNetPayoutText As String = ""
		With TransferDetails
			' Copies the instruction's tax-payment options only for taxable IRA flows. If neither
			' an outside source nor a selected account is chosen, the tax is paid from the IRA
			' funds.
			If .RothConversionRollover OrElse .IRATaxableDistribution Then
				.IRATaxFromOtherSource = TransferObject.IRATaxFromOtherSourceOption
				.IRATaxFromIRAFunds = TransferObject.IRATaxFromIRAFundsOption
				.IRATaxFromSelectedAccount = TransferObject.IRATaxFromSelectedAccountOption

				If .IRATaxFromOtherSource = False AndAlso .IRATaxFromSelectedAccount = False Then
					.IRATaxFromIRAFunds = True
				End If

				If .IRATaxFromSelectedAccount Then .IRATaxSourceAccountTitle = TransferObject.IRATaxSourceTitle
				.IRASpecifiedTaxRate = TransferObject.IRATaxSpecifiedTaxRate
				' A negative specified rate means no rate was given, so the text shows the owner's
				' ordinary income rate instead. The rate is used only for the trace text here.
				If .IRASpecifiedTaxRate >= 0D Then
					TaxRateText = FormatPercent(.IRASpecifiedTaxRate)
				Else
					TaxRateText = FormatPercent(GetOrdinaryIncomeTaxRate(CurrentYear, SourceObject, False, False))
				End If
				If .IRATaxFromOtherSource Then
					DeliverNetPayoutText = " and pay " & TaxRateText & " tax amount from other external sources"
				ElseIf .IRATaxFromIRAFunds Then
					DeliverNetPayoutText = " and pay " & TaxRateText & " tax amount, then deliver net amount"
				ElseIf .IRATaxSourceAccountTitle IsNot Nothing AndAlso
					.IRATaxSourceAccountTitle.Length > 0 Then
					DeliverNetPayoutText = " and pay " & TaxRateText & " tax amount from " & .IRATaxSourceAccountTitle
				End If
			End If
		End With
		' A Roth conversion that pays its tax from the converted funds is refused for a person
		' owner under 59½. Age is the year difference, and age 59 counts as under 59½ when the
		' birth month is after June. For example, age 59 with a July birthday is refused. In
		' sample-file test mode the message is printed and the transfer continues.
		If TransferDetails.RothConversionRollover AndAlso
			TransferDetails.IRATaxFromIRAFunds AndAlso
			GrantorDetailsObject.OwnerIsAPerson Then
			Age = CurrentYear - Year(GrantorDetailsObject.OwnerBirthDate)
			If Age < 59 OrElse (Age = 59 AndAlso Month(GrantorDetailsObject.OwnerBirthDate) > 6) Then
				ErrMsg = "Your specified Roth IRA conversion rollover from " & SourceObject.Title & " to " &
				 DestinationObject.Title & " in " & Format(CurrentYear) & " is not simulated."
				ErrMsgTail = vbCrLf &
				  "There is a 10% early withdrawal penalty on the amount used for income tax." & vbCrLf &
				  "Specify your tax payment from another source."
				If DoTestBaseSampleFiles Then
					Console.WriteLine(ErrMsg & ErrMsgTail & vbCrLf & "Test: " & BaseSampleFileName)
				Else
					Throw New ForecasterException(ErrMsg & ErrMsgTail)
				End If
			End If
		End If
		' These traces only describe the request; the amounts are computed in the next block.
		If TransferObject.TransferIncomeOnly Then
			If SourceObject.TaxNormalLongTermRealizedGains Then
				Trace(CurrentYear, SourceObject.Title & ": Request to transfer net realized gain only")
			Else
				Trace(CurrentYear, SourceObject.Title & ": Request to transfer income only")
			End If
		Else
			If TransferObject.SweepBalance Then
				Trace(CurrentYear, SourceObject.Title & ": Request to withdraw entire remaining balance of " & FormatDollars(SourceCurrentBalance, "###,###,###,##0") & DeliverNetPayoutText)
			ElseIf TransferObject.TransferPercent > 0D Then
				Trace(CurrentYear, SourceObject.Title & ": Request to withdraw " & FormatPercent(TransferObject.TransferPercent) & DeliverNetPayoutText)
			ElseIf TransferObject.TransferWithdrawalAmount > 0D Then
				Trace(CurrentYear, SourceObject.Title & ": Request to withdraw " & FormatDollars(TransferObject.TransferWithdrawalAmount, "###,###,###,##0") & DeliverNetPayoutText)
			ElseIf TransferObject.TransferDeliveryAmount > 0D Then
				Trace(CurrentYear, SourceObject.Title & ": Request to deliver " & FormatDollars(TransferObject.TransferDeliveryAmount, "###,###,###,##0") & " net after taxes")
			End If
		End If
		' Income-only mode uses income rather than balance. A realized gain is passed on before
		' tax and then zeroed so that it cannot be transferred twice. Regular income is passed on
		' net of its tax, rounded to whole dollars: for example, 5,000 of income with 1,000 of tax
		' gives 4,000. No withdrawal tax is added in this mode.
		If TransferObject.TransferIncomeOnly Then
			If SourceObject.TaxNormalLongTermRealizedGains Then
				If SourceObject.NetRealizedGain <= 0D Then
					'   There is no available capital gain to transfer.
					Trace(CurrentYear, SourceObject.Title & ": Attempted transfer when no net realized gain is available")
					SourceObject.LogJournalEntry(CShort(CurrentYear), 0D, "Attempted transfer of income when no net realized gain is available")
					If TraceSwitchXferGiftAccounting Then TraceClosed()
					Exit Sub
				Else
					'   Do not adjust this value for tax effects. NetRealizedGain is a before-tax amount
					'   until we actually write the tax amount to owner tax amount upon distribution.
					NetPayoutAmount = SourceObject.NetRealizedGain
					SourceObject.NetRealizedGain = 0D
				End If
			Else
				'   Regular income.
				If SourceObject.YearsIncome <= 0D Then
					'   There is no available income to transfer.
					Trace(CurrentYear, SourceObject.Title & ": Attempted transfer when no income is available")
					SourceObject.LogJournalEntry(CShort(CurrentYear), 0D, "Attempted transfer of income when no income is available")
					If TraceSwitchXferGiftAccounting Then TraceClosed()
					Exit Sub
				Else
					NetPayoutAmount = Round(SourceObject.YearsIncome - GetTaxAmountOnIncome(CurrentYear, SourceObject.YearsIncome, SourceObject), 0)
				End If
			End If
			WithdrawalTaxAmount = 0D
			WithdrawalAmount = NetPayoutAmount - WithdrawalTaxAmount

			TransferDetails.TransferResultAmount = WithdrawalAmount
			' In this mode only, a spouse who receives from a third party or an irrevocable trust
			' owes no gift tax.
			If TransferDetails.RecipientDetailsObject.OwnerIsASpouse Then
				If TransferDetails.GrantorDetailsObject.OwnerIs3rdParty OrElse
				TransferDetails.GrantorDetailsObject.OwnerIsIrrevocableTrust Then
					TransferDetails.NoGiftTax = True
				End If
			End If
			Call GiftTaxes.DoXferRecipientAccountingAndReturnDetails(CurrentYear, TransferDetails)

			' Both totals grow by the net amount here, whereas the other modes record the gross
			' withdrawal.
			SourceObject.TransferAllocatedAmount += NetPayoutAmount
			SourceObject.MoveoutAmountTotal += NetPayoutAmount
		ElseIf TransferObject.SweepBalance Then
				WithdrawalAmount = SourceCurrentBalance
				If TransferDetails.RothConversionRollover OrElse TransferDetails.IRATaxableDistribution Then
					WithdrawalTaxAmount = IraDistribtionTaxDue(WithdrawalAmount, TransferDetails, False)
				ElseIf DoEstablishedIRA Then
					WithdrawalTaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(
					 CInt(TransCode), WithdrawalAmount, CurrentYear, SourceObject,
					 DoClearTaxesDue, True, -1D)
				End If
				NetPayoutAmount = WithdrawalAmount - WithdrawalTaxAmount

				TransferDetails.TransferResultAmount = NetPayoutAmount
				Call GiftTaxes.DoXferRecipientAccountingAndReturnDetails(CurrentYear, TransferDetails)

				SourceObject.TransferAllocatedAmount += WithdrawalAmount
		Else
			' Percentages apply to the fixed pool, so with 10,000 available, 30% then 70% yields
			' 3,000 and then the remaining 7,000 through the 100% rule. This mode never adds to
			' MoveoutAmountTotal. An earlier fixed-amount transfer therefore turns a final 100%
			' into a computed share of the pool, which can exceed the balance check further down.
			If TransferObject.TransferPercent > 0D Then
				'   Track the percent of transfer amounts processed.
				SourceObject.MoveoutPercentageTotal += TransferObject.TransferPercent

				'   Withdraw full percent of the account amount only if all prior withdrawals were percentages.
				If SourceObject.MoveoutPercentageTotal = 1D AndAlso
				SourceObject.MoveoutAmountTotal = 0D Then
					' This allows people to use 100% to remove all money from the account.
					WithdrawalAmount = SourceCurrentBalance
				Else
					' The withdrawal amount must be based on the original account amount
					' and not the running account balance as the allocations are
					' applied. The money is just sitting there waiting to be moved.
					WithdrawalAmount = Round(SourceObject.TransferAvailableAmount * TransferObject.TransferPercent, 0)
				End If
				If TransferDetails.RothConversionRollover OrElse TransferDetails.IRATaxableDistribution Then
					'   This entry is an income/penalty tax payment. Calculate the tax amount and increase
					'   the specified withdrawal amount by this amount.
					WithdrawalTaxAmount = IraDistribtionTaxDue(WithdrawalAmount, TransferDetails, False)
				ElseIf DoEstablishedIRA Then
					'   We assume that the WithdrawalAmount includes the tax payment for tax-deferred accounts.
					WithdrawalTaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(CInt(TransCode),
					 WithdrawalAmount, CurrentYear, SourceObject, DoClearTaxesDue, True, -1D)
				End If
				'   Calculate the net disbursement amount to add to the IncomeValue.
				NetPayoutAmount = WithdrawalAmount - WithdrawalTaxAmount

				TransferDetails.TransferResultAmount = NetPayoutAmount
				Call GiftTaxes.DoXferRecipientAccountingAndReturnDetails(CurrentYear, TransferDetails)

				'   Just increment the amount taken out. Assume that the proper percentage was used.
				SourceObject.TransferAllocatedAmount += WithdrawalAmount
			ElseIf TransferObject.TransferWithdrawalAmount > 0D Then

				' Starts from the indexed amount computed by the caller. The recipient receives
				' this amount minus its tax, so the tax is taken out of the stated withdrawal.
				WithdrawalAmount = TransferDetails.CurrentIndexedTransferAmount

				If Globals.RunningMonteCarlo OrElse
					Globals.RunningDecisionRules OrElse Globals.RunningMarketSim Then
					' Withdrawal can not exceed the current balance
					' because we are calculating the after-tax amounts rather
					' than using a preset.
					If WithdrawalAmount > SourceCurrentBalance Then WithdrawalAmount = SourceCurrentBalance
				End If

				' This is the only IRA tax call that passes DoClearTaxesDue; the sweep and
				' percentage modes pass False.
				If TransferDetails.RothConversionRollover OrElse TransferDetails.IRATaxableDistribution Then
					'   This entry is an income/penalty tax payment. Calculate the tax amount and calculate
					'   the net amount to be distributed.
					WithdrawalTaxAmount = IraDistribtionTaxDue(WithdrawalAmount, TransferDetails, DoClearTaxesDue)
				ElseIf DoEstablishedIRA Then
					'   We assume that the WithdrawalAmount includes the tax payment for tax-deferred accounts.
					WithdrawalTaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(CInt(TransCode),
					 WithdrawalAmount, CurrentYear, SourceObject, DoClearTaxesDue, True, -1D)
				End If
				NetPayoutAmount = WithdrawalAmount - WithdrawalTaxAmount

				TransferDetails.TransferResultAmount = NetPayoutAmount
				Call GiftTaxes.DoXferRecipientAccountingAndReturnDetails(CurrentYear, TransferDetails)

				SourceObject.TransferAllocatedAmount += WithdrawalAmount
				SourceObject.MoveoutAmountTotal += WithdrawalAmount
			ElseIf TransferObject.TransferDeliveryAmount > 0D Then
				' This section adds the income taxes to the amount needed to deliver the net amount
				' so that the withdrawal amount is increased until a solution is found.

				'   The term "TransferObject.DeliveredAmount" is wanted net to the beneficiary,
				'   but we must withdraw the tax amount on top of that.
				'   Start with assumption that withdrawal tax rate applies.
				WithdrawalAmount = TransferDetails.CurrentIndexedTransferAmount

				If DoEstablishedIRA Then
					'   Find the proper tax rate. This will be close in large amounts.
					WithdrawalTaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(CInt(TransCode),
					 WithdrawalAmount, CurrentYear, SourceObject, DoClearTaxesDue, False, -1D)
				End If

				' AllocationAmount is reused here as the effective tax rate, the tax divided by
				' the withdrawal.
				AllocationAmount = WithdrawalTaxAmount / WithdrawalAmount
				WithdrawalAmount += Round(WithdrawalTaxAmount / (1D - AllocationAmount), 0)

				If Globals.RunningMonteCarlo OrElse
				Globals.RunningDecisionRules OrElse Globals.RunningMarketSim Then
					'   When running in Monte Carlo mode, the SourceBalance is final and constrains
					'   the distribution amount.
					If WithdrawalAmount > SourceCurrentBalance Then WithdrawalAmount = SourceCurrentBalance
				End If
				If DoEstablishedIRA Then
					'   Adjust the tax amount.
					WithdrawalTaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(CInt(TransCode),
					 WithdrawalAmount, CurrentYear, SourceObject, DoClearTaxesDue, False, -1D)
				End If

				NetPayoutAmount = WithdrawalAmount - WithdrawalTaxAmount

				' The first gross-up, based on the indexed target, feeds the gift accounting and
				' delivery. The test helper compares its net with the un-indexed delivery amount.
				TransferDetails.TransferResultAmount = NetPayoutAmount
				TestBaseSampleFiles.ShouldBeEqualDecimals(TransferDetails.TransferResultAmount, TransferObject.TransferDeliveryAmount)
				Call GiftTaxes.DoXferRecipientAccountingAndReturnDetails(CurrentYear, TransferDetails)

				' A second gross-up starts from the un-indexed delivery amount. Its result sets
				' the WithdrawalAmount used for allocation, the balance check and the journal.
				WithdrawalAmount = TransferObject.TransferDeliveryAmount
				If DoEstablishedIRA Then
					'   Find the proper tax rate.
					WithdrawalTaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(CInt(TransCode),
					 WithdrawalAmount, CurrentYear, SourceObject, DoClearTaxesDue, False, -1D)
				End If

				AllocationAmount = WithdrawalTaxAmount / WithdrawalAmount
				WithdrawalAmount += Round(WithdrawalTaxAmount / (1D - AllocationAmount), 0)
				If DoEstablishedIRA Then
					'   Adjust the tax amount.
					WithdrawalTaxAmount = GetTaxAmountOnPayoutAndAdjustCostBasis(CInt(TransCode),
					 WithdrawalAmount, CurrentYear, SourceObject, DoClearTaxesDue, True, -1D)
				End If

				NetPayoutAmount = WithdrawalAmount - WithdrawalTaxAmount
				TestBaseSampleFiles.ShouldBeEqualDecimals(NetPayoutAmount, TransferObject.TransferDeliveryAmount)
				'   Update the allocated amount to record that this entry uses money in the source account.
				SourceObject.TransferAllocatedAmount += WithdrawalAmount
				SourceObject.MoveoutAmountTotal += WithdrawalAmount
			Else
				Throw New ForecasterException("You have mistakenly specified a transfer from " & SourceObject.Title &
				  " in " & Format(CurrentYear) & " without an amount specified.")
			End If
		End If
		' The running percentage total spans the whole call. For example, 50% followed by 100%
		' reaches 1.5 and stops the transfer. The long explanation is added only when this
		' instruction itself asks for 100% or more.
		If SourceObject.MoveoutPercentageTotal > 1D Then
			ErrMsg = "The sum of all transfer percentages specified from " & SourceObject.Title & " in " & CStr(CurrentYear) & " is " & FormatPercent(SourceObject.MoveoutPercentageTotal) & "- exceeding 100%. Transfer was not done."
			If TransferObject.TransferPercent >= 1D Then
				ErrMsg &= vbCrLf & vbCrLf
				ErrMsg &= "This could be because your plan might be using the old logic of using 100% to sweep last remaining money after prior transfers. " &
				"A change has been made to how the program handles transfers specified by percentages. "
				ErrMsg &= vbCrLf & vbCrLf
				ErrMsg &= "The old way applied the specified percentage to the remaining account balance, after any prior transfer was handled. " &
				"So a final 100% always got whatever remained. "
				ErrMsg &= vbCrLf & vbCrLf
				ErrMsg &= "The new way applies the specified percentage to the beginning balance as it was at the start of the sequence of transfers. " &
				"So a sequence of two transfer instructions for 50% and then 100% will generate an error, since they are asking for more than 100% in total."
				ErrMsg &= vbCrLf & vbCrLf
				ErrMsg &= "Use the new ""Sweep Balance"" transfer parameter to accomplish this objective."
				ErrMsg &= vbCrLf & vbCrLf
				ErrMsg &= "Browse on the Web to ""http://www.estate-planner.example/newrule.html"" for more information."
				ErrMsg &= vbCrLf
				ErrMsg &= "####"
			End If

			Throw New ForecasterException(ErrMsg)
		End If
		' This check runs after the gift accounting for the transfer has already been done. In
		' sample-file test mode the transfer still proceeds.
		If WithdrawalAmount > SourceCurrentBalance Then
			Trace(CurrentYear, SourceObject.Title & ": Attempted transfer of " & FormatDollars(WithdrawalAmount, "###,###,###,##0") & " exceeds balance. Transfer was not done.")
			SourceObject.LogJournalEntry(CShort(CurrentYear), 0D, "Attempted transfer of " & FormatDollars(WithdrawalAmount, "###,###,###,##0") & " exceeds balance. Transfer was not done.")
			ErrMsg = "You have mistakenly specified more transfer amounts in " & Format(CurrentYear) & " than can be paid from " & SourceObject.Title
			ErrMsg &= ". Check each transfer's specified percentage or amount."
			ErrMsg &= " Your plan results could change if all transfers were done."
			If DoTestBaseSampleFiles Then
				Console.WriteLine(ErrMsg & vbCrLf & "Test: " & BaseSampleFileName)
			Else
				Throw New ForecasterException(ErrMsg)
			End If
		End If
		' The following block supports gift tax calculations.
		If TransferDetails.GiftDetailsCollection IsNot Nothing AndAlso TransferDetails.GiftDetailsCollection.Count > 0 Then
			If TransferDetails.GrantorDetailsObject.OwnerObject IsNot Nothing Then
				TransferDetails.GrantorDetailsObject.OwnerObject.DeathTaxData.TotalWithdrawalTaxAmount += WithdrawalTaxAmount
			ElseIf TransferDetails.GrantorDetailsObject.JointOwnerObject IsNot Nothing Then
				TransferDetails.GrantorDetailsObject.JointOwnerObject.DeathTaxData.TotalWithdrawalTaxAmount += WithdrawalTaxAmount
				If InDevEnv() Then
					Debugger.Break()
				End If
			ElseIf DoTestBaseSampleFiles Then
				Console.WriteLine("FAIL: OwnerObject.DeathTaxData not found Test: " & BaseSampleFileName)
			Else
				If InDevEnv() Then
					Debugger.Break()
				End If
			End If
			'   Trace messages should be output here.
			For Each GiftDetailsObject In TransferDetails.GiftDetailsCollection
				With GiftDetailsObject
					If .TraceLines.Count > 0 Then
						For Each TraceMsg As String In GiftDetailsObject.TraceLines
							Trace(CurrentYear, TraceMsg)
						Next
					End If
				End With
			Next
		End If
		' LogTransferTransactions reads these two amounts and sets TotalDeliveryAmount. It must
		' run before the delivery call below, which uses that value.
		TransferDetails.WithdrawalAmount = WithdrawalAmount
		TransferDetails.WithdrawalTaxAmount = WithdrawalTaxAmount
		Call LogTransferTransactions(TransferDetails)

		With TransferDetails
			If .IRATaxSourceAccountTitle IsNot Nothing AndAlso
			.IRATaxSourceAccountTitle.Length > 0 AndAlso
			.IRATaxamountPaid > 0D Then
				If DestinationObject.RothIRA OrElse DestinationObject.Roth401kPlan Then
					TaxRateText = "- Tax payment for a conversion rollover into a Roth account = "
				Else
					TaxRateText = "- Tax payment for an IRA distribution = "
				End If
				Trace(CurrentYear, .IRATaxSourceAccountTitle & TaxRateText & FormatDollars(.IRATaxamountPaid, "###,###,###,##0"))
			End If
		End With

		'   Deliver the net amount to the destination, corrected for gift tax payments.
		If TransferAmountToDest(TransferDetails.TotalDeliveryAmount,
		   DestinationObject.Title, CurrentYear, SourceObject, False) Then
			If TransferDetails.TaxDeferredRollover OrElse TransferDetails.GrantorDetailsObject.OwnerIsASpouse AndAlso
			TransferDetails.RecipientDetailsObject.OwnerIsASpouse Then

				'   Update the plan results record with money from this source.
				ObjectRoutines.PlanResults.PostResultRecord(CurrentYear, 0D, -TransferDetails.TotalDeliveryAmount, -TransferDetails.TotalDeliveryAmount, 0D, 0D)

			End If
		Else
			ErrMsg = "Unable to complete money transfer to " & DestinationObject.Title & " from " & SourceObject.Title
			If DoTestBaseSampleFiles Then
				Console.WriteLine(ErrMsg & vbCrLf & "Test: " & BaseSampleFileName)
			Else
				Throw New ForecasterException(ErrMsg)
			End If
		End If
		If TraceSwitchXferGiftAccounting Then TraceClosed()
	End Sub
	''' <summary>
	''' Settles each living spouse's deferred year-end withdrawal tax through
	''' CollectExcessGiftTaxPayment and then clears it, so the same amount is not collected again
	''' the next year. A combined total is traced only when more than one spouse paid.
	''' </summary>
	Public Sub PayWithdrawalTaxAmountDue(ByVal CurrentYear As Integer)
		If InDevEnv() Then Debugger.Break()
		If TraceSwitchXferGiftAccounting Then TraceOpened()
		Trace(CurrentYear, "------------- Process Year End Income and/or Penalty Tax Payments Due")
		Dim TotalPenaltyTaxAmountPaid As Decimal = 0D
		Dim PersonObject As PlanItem
		Dim TaxesPaidCount As Integer = 0
		Dim WithheldTaxPaymentAmount As Decimal = 0D
		For Each PersonObject In ObjectRoutines.Persons.theCollection
			If PersonObject.IsASpouse = False Then GoTo NextPerson
			If PersonDead(PersonObject.Title, CurrentYear) Then GoTo NextPerson
			If InDevEnv() Then Debugger.Break()
			' Only amounts greater than zero are collected; zero or negative balances are left as
			' they are.
			WithheldTaxPaymentAmount = PersonObject.DeathTaxData.TheYearEndWithdrawalTaxAmount
			If WithheldTaxPaymentAmount > 0D Then
				Trace(CurrentYear, PersonObject.Title & "'s income/penalty tax due amount is " & FormatDollars(WithheldTaxPaymentAmount, "###,###,###,##0"))
				Dim TransAmount As Decimal = 0D
				Call CollectExcessGiftTaxPayment(CurrentYear, TransAmount, WithheldTaxPaymentAmount)
				TaxesPaidCount += 1
				TotalPenaltyTaxAmountPaid += WithheldTaxPaymentAmount
				'   Clear the withdrawal tax amount due.
				PersonObject.DeathTaxData.TheYearEndWithdrawalTaxAmount = 0D
			End If
NextPerson:
		Next
		If TaxesPaidCount > 1 Then
			Trace(CurrentYear, "Total income/penalty tax paid at year end was " & FormatDollars(TotalPenaltyTaxAmountPaid, "###,###,###,##0"))
		End If
		If TraceSwitchXferGiftAccounting Then TraceClosed()
	End Sub
	''' <summary>
	''' Charges each living spouse's year-end excess gift at the year's gift tax rate, rounded to
	''' whole dollars. For example, an excess of 100,000 at a 0.4 rate gives 40,000. The excess and
	''' the tax are added to the lifetime totals, and the year-end excess is then cleared.
	''' </summary>
	Public Sub PayExcessGiftTaxPaymentsDue(ByVal CurrentYear As Integer)
		If TraceSwitchXferGiftAccounting Then TraceOpened()
		Trace(CurrentYear, "------------- Process Year End Excess Gift Tax Payments Due")
		Dim TotalExcessGiftAmount As Decimal = 0D
		Dim TotalExcessGiftTaxAmountPaid As Decimal = 0D
		Dim PersonObject As PlanItem
		Dim TaxesPaidCount As Integer = 0
		Dim ExcessGiftAmount, ExcessGiftTaxAmount As Decimal
		For Each PersonObject In ObjectRoutines.Persons.theCollection
			If PersonObject.IsASpouse = False Then GoTo NextPerson
			If PersonDead(PersonObject.Title, CurrentYear) Then GoTo NextPerson
			ExcessGiftAmount = PersonObject.DeathTaxData.TheYearEndExcessGiftAmount
			If ExcessGiftAmount > 0D Then
				TaxesPaidCount += 1
				ExcessGiftTaxAmount = 0D
				Dim TransAmount As Decimal = 0D
				ExcessGiftTaxAmount = Round(PersonObject.DeathTaxData.TheYearEndExcessGiftAmount *
				GetGiftTaxRate(CurrentYear), 0)
				Trace(CurrentYear, PersonObject.Title & "'s excess gift amount is " & FormatDollars(PersonObject.DeathTaxData.TheYearEndExcessGiftAmount, "###,###,###,##0"))
				Trace(CurrentYear, PersonObject.Title & "'s excess gift tax amount is " & FormatDollars(ExcessGiftTaxAmount, "###,###,###,##0"))
				Call CollectExcessGiftTaxPayment(CurrentYear, TransAmount, ExcessGiftTaxAmount)
				' Adds to the summary totals before the year-end excess is cleared below.
				TotalExcessGiftAmount += PersonObject.DeathTaxData.TheYearEndExcessGiftAmount
				TotalExcessGiftTaxAmountPaid += ExcessGiftTaxAmount

				'   Update the running total of excess gift amounts.
				PersonObject.DeathTaxData.TotalExcessGiftAmount += PersonObject.DeathTaxData.TheYearEndExcessGiftAmount
				PersonObject.DeathTaxData.TotalExcessGiftTaxAmount += ExcessGiftTaxAmount

				'   Clear the excess gift amount.
				PersonObject.DeathTaxData.TheYearEndExcessGiftAmount = 0D
			End If
NextPerson:
		Next
		If TaxesPaidCount > 1 Then
			Trace(CurrentYear, "Total excess gift amount at year end was " & FormatDollars(TotalExcessGiftAmount, "###,###,###,##0"))
			Trace(CurrentYear, "Total excess gift tax paid at year end was " & FormatDollars(TotalExcessGiftTaxAmountPaid, "###,###,###,##0"))
		End If
		If TraceSwitchXferGiftAccounting Then TraceClosed()
	End Sub
	''' <summary>
	''' Computes the amount actually delivered after gift tax and writes the source's journal and
	''' trace entries. It also stores TotalDeliveryAmount on TransferDetails for the delivery step
	''' in PayOutTransfer.
	''' </summary>
	Public Sub LogTransferTransactions(ByVal TransferDetails As TransferDetails)
		Dim CurrentYear As Integer = TransferDetails.CurrentYear
		Dim SourceObject As PlanItem = TransferDetails.SourceObject
		Dim DestinationObject As PlanItem = TransferDetails.DestinationObject
		Dim GrantorObject As PlanItem = TransferDetails.GrantorDetailsObject.OwnerObject
		Dim JointGrantorObject As PlanItem = TransferDetails.GrantorDetailsObject.JointOwnerObject

		Dim SourceTitle As String = TransferDetails.SourceObject.Title
		Dim DestinationTitle As String = DestinationObject.Title
		Dim WithdrawalAmount As Decimal = TransferDetails.WithdrawalAmount
		Dim WithdrawalTaxAmount As Decimal = TransferDetails.WithdrawalTaxAmount
		Dim GiftTaxText As String = ""
		Dim TaxesPaidText As String = ""
		Dim WithdrawalEntryText As String = ""
		Dim WithdrawalTaxText As String = ""
		Dim TaxEntryText As String = "Tax paid for withdrawal"
		Dim TotalDeliveryAmount As Decimal
		Dim GiftDetailsObject As GiftDetails
		Dim DeliveredAmount, DeliveredJointAmount, ExclusionAmount, JointExclusionAmount As Decimal
		Dim ExcessGiftTaxAmount As Decimal = 0D
		Dim JointExcessGiftTaxAmount As New Decimal
		Dim GiftLifetimeExclusionUsed, JointGifteeLifetimeExclusionUsed As Boolean
		Dim TotalExcessGiftAmount As Decimal
		With SourceObject
			' Money leaving an IRA for a non-IRA item is recorded as elective money for the year.
			If .ObjectType = "ira" AndAlso DestinationObject.ObjectType <> "ira" Then
				.YearsElectiveMoneyAmount += WithdrawalAmount
			End If
			'   Correct the amounts due and delivered based on gift tax payment details.
			Dim DeliveredText As String = ""
			Dim TaxesDueText As String = ""
			' Without gift tax, the recipient receives the withdrawal minus its tax. Otherwise the
			' grantor and joint-grantor delivered amounts are summed across every gift detail.
			' With neither, the delivered amount stays zero.
			If TransferDetails.NoGiftTax Then
				TotalExcessGiftAmount = 0D
				TotalDeliveryAmount = WithdrawalAmount - WithdrawalTaxAmount
			ElseIf TransferDetails.GiftDetailsCollection IsNot Nothing Then
				For Each GiftDetailsObject In TransferDetails.GiftDetailsCollection
					If GrantorObject IsNot Nothing Then
						' The grantor's year-end excess is added once per gift detail, so it
						' counts several times when there are several gift details. This total is
						' used only to choose between zero and non-zero.
						TotalExcessGiftAmount += GrantorObject.DeathTaxData.TheYearEndExcessGiftAmount
					End If
					TotalDeliveryAmount += GiftDetailsObject.GrantorDeliveredAmount
					If JointGrantorObject IsNot Nothing Then
						TotalExcessGiftAmount += JointGrantorObject.DeathTaxData.TheYearEndExcessGiftAmount
						TotalDeliveryAmount += GiftDetailsObject.JointGrantorDeliveredAmount
					End If
				Next
			End If

			'	Save delivery info for use elsewhere.
			TransferDetails.TotalDeliveryAmount = TotalDeliveryAmount
			' These running yearly totals feed the balance shown below and the totals traced when
			' a year has more than one transfer.
			.YearsTaxPayments += WithdrawalTaxAmount
			.YearsTransfers += TotalDeliveryAmount

			' These texts are used only in trace messages. Whether any tax was withheld decides
			' between the "no taxes" and "taxes shown below" wording.
			If WithdrawalTaxAmount = 0D Then
				If TransferDetails.RothConversionRollover Then
					TaxesPaidText = "Rollover Roth conversion from "
					GiftTaxText = "- taxes paid elsewhere"
				ElseIf TransferDetails.TaxDeferredRollover Then
					TaxesPaidText = "Transfer from "
					GiftTaxText = "- no taxes"
				Else
					TaxesPaidText = "Transfer from "
					GiftTaxText = "- no taxes"
				End If
			Else
				If TransferDetails.RothConversionRollover Then
					TaxesPaidText = "Rollover Roth conversion from "
				Else
					TaxesPaidText = "Net transfer from "
				End If
				GiftTaxText = "- taxes shown below"
			End If
			Trace(CurrentYear, .Title & ": " & TaxesPaidText & SourceTitle & " delivered " & FormatDollars(TotalDeliveryAmount, "###,###,###,##0") & " to " & DestinationTitle & GiftTaxText)
			If WithdrawalTaxAmount > 0D Then
				Trace(CurrentYear, .Title & ": Tax amount " & FormatDollars(WithdrawalTaxAmount, "###,###,###,##0") & " paid by " & SourceTitle & " for withdrawal tax")
			End If

			' Chooses the journal wording. Only a taxed withdrawal from a long-term-gains account
			' changes the tax line to a capital gain entry.
			If TransferDetails.RothConversionRollover Then
				WithdrawalEntryText = "Withdrawn for Roth conversion rollover to "
				WithdrawalTaxText = "- tax paid elsewhere"
			ElseIf TransferDetails.TaxDeferredRollover Then
				WithdrawalEntryText = "Withdrawn for transfer to "
				WithdrawalTaxText = "- no withdrawal tax"
			ElseIf .ObjectType = "account" AndAlso .TaxNormalLongTermRealizedGains AndAlso WithdrawalTaxAmount > 0D Then
				WithdrawalEntryText = "Withdrawn for transfer to "
				TaxEntryText = "Capital gain tax paid on withdrawal"
			Else
				WithdrawalEntryText = "Withdrawn for transfer to "
				WithdrawalTaxText = "- no withdrawal tax"
			End If
			' A taxed withdrawal writes two journal entries, one for the gross withdrawal and one
			' for the tax. An untaxed withdrawal writes one entry, and a zero withdrawal writes
			' none.
			If WithdrawalTaxAmount > 0D Then
				.LogJournalEntry(CShort(CurrentYear), WithdrawalAmount, WithdrawalEntryText & DestinationObject.Title)
				Trace(CurrentYear, .Title _
				& ": " _
				 & WithdrawalEntryText _
				  & DestinationObject.Title _
				& " " & FormatDollars(WithdrawalAmount, "###,###,###,##0"))

				.LogJournalEntry(CShort(CurrentYear), WithdrawalTaxAmount, TaxEntryText)
				Trace(CurrentYear, .Title _
				& ": " & TaxEntryText _
				& " " & FormatDollars(WithdrawalTaxAmount, "###,###,###,##0"))
			ElseIf WithdrawalAmount > 0D Then
				.LogJournalEntry(CShort(CurrentYear), WithdrawalAmount, WithdrawalEntryText & DestinationObject.Title & WithdrawalTaxText)
				Trace(CurrentYear, .Title _
				& ": " _
				& WithdrawalEntryText _
				& DestinationObject.Title _
				& " " & FormatDollars(WithdrawalAmount, "###,###,###,##0") & WithdrawalTaxText)
			End If
			' The running totals exceed this transfer's own amounts only when an earlier transfer
			' has already run this year.
			If .YearsTransfers > TotalDeliveryAmount Then
				Trace(CurrentYear, .Title _
				& ": The year's transfers running total = " _
				 & FormatDollars(.YearsTransfers, "###,###,###,##0"))
			End If
			If .YearsTaxPayments > WithdrawalTaxAmount Then
				Trace(CurrentYear, .Title _
				& ": The year's taxes running total = " _
				 & FormatDollars(.YearsTaxPayments, "###,###,###,##0"))
			End If
			' Shows the balance as starting balance plus income and receipts, minus tax payments,
			' transfers and net payout.
			Trace(CurrentYear, .Title & ": New balance after the transfer withdrawal = " & FormatDollars(.YearsStartingBalance + .YearsIncome + .YearsReceipts - .YearsTaxPayments - .YearsTransfers - .YearsNetPayout, "###,###,###,##0"))

			' We only take the known amount to be paid.
			' If givers do not have known amounts of their tax exemption use,
			' their tax amount is deferred to the year end when their exemption is known.
			If TransferDetails.NoGiftTax = False AndAlso TransferDetails.GiftDetailsCollection IsNot Nothing Then
				For Each GiftDetailsObject In TransferDetails.GiftDetailsCollection
					DeliveredAmount = GiftDetailsObject.GrantorDeliveredAmount
					DeliveredJointAmount = GiftDetailsObject.JointGrantorDeliveredAmount
					ExclusionAmount = GiftDetailsObject.GrantorGiftTaxExclusionAmount
					JointExclusionAmount = GiftDetailsObject.JointGrantorGiftTaxExclusionAmount
					GiftLifetimeExclusionUsed = Convert.ToBoolean(GiftDetailsObject.GrantorLifeTimeExclusionUsed)
					JointGifteeLifetimeExclusionUsed = Convert.ToBoolean(GiftDetailsObject.JointGrantorLifeTimeExclusionUsed)
					'   Deferring this gift tax to the end of the year. GiftTaxes.CheckLifetimeExclusionUsage
					'   will make the correct entries at year end.
					If DestinationTitle = GiftDetailsObject.GifteeName Then
						DeliveredText = DestinationTitle
					Else
						DeliveredText = DestinationTitle & " (" & GiftDetailsObject.GifteeName & ")"
					End If
					' ExcessGiftTaxAmount and JointExcessGiftTaxAmount are not reset between gift
					' details. A detail with no excess reuses the previous values.
					If TotalExcessGiftAmount = 0D Then
						TaxesDueText = "- no excess gift tax"
					Else
						TaxesDueText = "- year end excess gift tax shown below"
						If GrantorObject IsNot Nothing Then
							ExcessGiftTaxAmount = Round(GrantorObject.DeathTaxData.TheYearEndExcessGiftAmount * GetGiftTaxRate(CurrentYear), 0)
						End If
						If JointGrantorObject IsNot Nothing Then
							JointExcessGiftTaxAmount = Round(JointGrantorObject.DeathTaxData.TheYearEndExcessGiftAmount * GetGiftTaxRate(CurrentYear), 0)
						End If
					End If
					' Journals the combined grantor and joint-grantor delivery, labelled with the
					' giftee when the giftee's name differs from the destination title.
					.LogJournalEntry(CShort(CurrentYear), DeliveredAmount + DeliveredJointAmount,
					 "Net transfer to " & DeliveredText & TaxesDueText)
					If Not TransferDetails.NoGiftTax Then
						If ExcessGiftTaxAmount + JointExcessGiftTaxAmount = 0D Then
							.LogJournalEntry(CShort(CurrentYear), 0D, "No gift tax due")
						ElseIf ExcessGiftTaxAmount > 0D Or JointExcessGiftTaxAmount > 0D Then
							.LogJournalEntry(CShort(CurrentYear), ExcessGiftTaxAmount + JointExcessGiftTaxAmount,
							"Gift tax due")
						End If
					End If
				Next
			End If
		End With
	End Sub
End Module
