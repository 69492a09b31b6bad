' Models one node of a financial plan tree (summary, person, parameters, account, instruction,
' collection or result view) as a single PlanItem type. Its ObjectType string decides what the
' node means, and its many public fields hold inputs, per-year running totals and results.
' CompareTo lets lists of nodes be sorted by tree position or by parameter-change effective year,
' depending on the CurrentSortTarget value in force when the sort runs. ErrorLog remembers the
' messages it has reported, keyed with the year blanked out, so a problem that repeats across
' years or trials is written once unless forced. GetDataEntryTargetObject maps an ObjectType and a
' toolbar button number to the node whose setup should be shown, and adds new child items to the
' node's Deposits, Payouts, Transfers, Payins, Beneficiaries or ParmChanges collections as needed.
Option Strict Off
Option Explicit On
Imports Microsoft.VisualBasic.Collection
Imports System.Data.SqlClient
Imports ChartFX.WinForms

Partial Class PlanItem
	Implements IComparable
	
	Private ModName As String

    Private Declare Function GetInputState Lib "user32" () As Integer
	
    ''' <summary>
    ''' Orders two PlanItems by whichever key CurrentSortTarget selects, so the same list can be
    ''' sorted two ways by changing that value before sorting. For example, TreeviewSequence 3
    ''' against 7 returns a negative number and places the first item ahead. NOTARGET makes every
    ''' pair compare equal, which leaves the resulting order to the sort routine.
    ''' </summary>
    Public Function CompareTo(obj As Object) As Integer Implements IComparable.CompareTo

        Dim ReturnCode As Integer
        If TypeOf obj Is PlanItem Then
            Dim others As PlanItem = CType(obj, PlanItem)
            Select Case CurrentSortTarget
                Case SortTarget.TREEVIEWSEQUENCE
                    Return Me.TreeviewSequence.CompareTo(others.TreeviewSequence)
                Case SortTarget.PARAMETERCHANGEDATE
                    ' Effective years are Integers, so two changes in the same year compare as 0,
                    ' and their order after a sort is not fixed by this method.
                    Return Me.ParmChangeEffectiveYear.CompareTo(others.ParmChangeEffectiveYear)
                Case SortTarget.NOTARGET
                    ReturnCode = 0
                    Return ReturnCode
            End Select
        End If
        ' Reached both when the argument is not a PlanItem and when CurrentSortTarget holds a
        ' value outside the three cases, since neither path returns earlier.
        Throw New ArgumentException("CompareTo() object parameter is not a correct PlanItem")

    End Function

    ''' <summary>
    ''' Calling this between trials lets the window repaint and respond to input; each call
    ''' processes the whole queue of pending messages, not just one.
    ''' </summary>
    Public Sub GiveUpControl() 'Do not hang while doing Monte Carlo Trials

        'use any windows event to give up control 
        ' user32's GetInputState cannot be had here, so pending events are always run. DoEvents
        ' runs pending event handlers on this thread, so a click can re-enter form code while a
        ' simulation is still in progress.
        Application.DoEvents()

    End Sub

    ''' <summary>
    ''' Passing year 0 takes ErrorLog's reset path, which empties the remembered messages so every
    ''' message is written again afterwards; nothing is written to the log by this call.
    ''' </summary>
    Public Sub ClearErrorLog()

        ErrorLog(0)

    End Sub

    ''' <summary>
    ''' Returns True when an equivalent message was already recorded, and False when the message is
    ''' new, after a reset, or after an exception. New messages are stored and written, followed by
    ''' a blank line; repeats are written only when DoNotskip is True. Header appears quoted in the
    ''' written text but plays no part in the duplicate check.
    ''' </summary>
    Public Function ErrorLog(CurrentYear As Integer, Optional Header As String = "", Optional ErrMsg As String = "", Optional DoNotskip As Boolean = False) As Boolean
        '       Purpose: Log all error reports

        Dim I As Integer
        Dim MessageHeading As String = ""
        Dim tempMsg As String

        Try
            ' Year 0 is reserved as the clear signal, so a real report must never pass 0 as its
            ' year.
            If CurrentYear = 0 Then
                ArrayListErrorMsgs.Clear()
                Return False
            End If

            ' During simulation runs each report is prefixed with the trial number and that
            ' trial's adjusted ROI and COLA. The same problem can then be told apart by trial in
            ' the log, while the duplicate key still excludes this heading.
            If RunningMonteCarlo OrElse RunningMarketSim OrElse RunningDecisionRules Then
                Dim TempNum As Integer = (MonteCarloTrialCount)
                MessageHeading = "Monte Carlo Trial " & CStr(TempNum) & ": " & vbCrLf
                MessageHeading = MessageHeading & "TheAdjustedRoi = " & FormatPercent(TheAdjustedRoi) & ", " &
                 "TheAdjustedCola = " & FormatPercent(TheAdjustedCola) & ": " & vbCrLf
            End If

            ' A "####" marker asks for the message's own line breaks to be kept: every marker is
            ' stripped and CRLFs stay, while without a marker CRLFs become spaces. IndexOf returns
            ' 0 for a marker at the very start, which fails the > 0 test, so only a marker after
            ' the first character is recognised.
            If ErrMsg.IndexOf("####") > 0 Then
                ErrMsg = ErrMsg.Replace("####", "")
            Else
                ErrMsg = ErrMsg.Replace(vbCrLf, " ")
            End If
            ' The full text is built before the year is removed below, so the written log entry
            ' keeps the year even though the stored key does not.
            Dim FullErrorMsg As String = MessageHeading & CurrentYear & ": Calculations for " & """" & Header & """" & " had problems:" & vbCrLf & ErrMsg
            ' With Option Strict Off the Integer year is converted to its digits, and every
            ' occurrence in the message becomes a space. For example, year 2030 turns "Shortfall
            ' in 2030" into "Shortfall in  ", the same key that year 2031 makes from "Shortfall in
            ' 2031", so a problem that repeats yearly is logged once. Other numbers in the text
            ' that contain the same digits are blanked too.
            ErrMsg = ErrMsg.Replace(CurrentYear, " ")

            ' Linear scan of the stored keys, so each call costs time in proportion to the number
            ' of distinct messages since the last clear.
            I = 0
            While I < ArrayListErrorMsgs.Count
                tempMsg = ArrayListErrorMsgs.Item(I).ToString
                If tempMsg = ErrMsg Then
                    If DoNotskip Then
                        WriteErrorLog(FullErrorMsg)
                        WriteErrorLog("")
                    End If
                    ' Repeats leave here without being added again, so the list holds each key at
                    ' most once.
                    Return True
                End If
                I = I + 1
            End While
            ArrayListErrorMsgs.Add(ErrMsg)
            WriteErrorLog(FullErrorMsg)
            WriteErrorLog("")
            Return False
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. ErrorLog.", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try

    End Function

    'Find out which object will show set-up information
    Public Function GetDataEntryTargetObject(ButtonNumber As Integer) As PlanItem

        ' Nothing is returned for any type or button not matched below, including button 2 on
        ' account types and every button on result views, so callers must check for Nothing before
        ' showing a form.
        Dim ReturnObj As PlanItem = Nothing
        ' The type is read once up front; the later Me.ObjectType checks read the same field and
        ' see the same value here.
        Dim OldObjectType As String = Me.ObjectType


        Select Case OldObjectType

            Case "summary"
                ReturnObj = GetDataEntryTargetObjectFromSummary(ButtonNumber)

            ' For account-like nodes, button 1 edits the node itself and buttons 3 to 8 each
            ' append a new item to one of the node's child collections and return it for setup.
            Case "annuity", "account", "insurance", "ira", "pension"
                Select Case ButtonNumber
                    Case 1
                        ReturnObj = Me
                    Case 3
                        ' AddNewItem is called on the Deposits child collection, not on Me, so the
                        ' new deposit belongs to that collection.
                        ReturnObj = Deposits.AddNewItem()
                        ' Deposits into a traditional IRA are flagged on both the Deposits
                        ' collection and the new item; a Roth IRA or Roth 401k leaves both
                        ' unflagged. The collection's flag is what the "collection" case below
                        ' copies onto items added later through that collection.
                        If Me.ObjectType = "ira" AndAlso Not RothIRA _
                         AndAlso Not Roth401kPlan Then
                            Deposits.DepositToIRA = True
                            ReturnObj.DepositToIRA = True
                        End If
                    Case 4
                        ReturnObj = Payouts.AddNewItem()
                        ' Payouts and transfers from an "ira" node are flagged as IRA
                        ' distributions whether or not it is a Roth, unlike the deposit case
                        ' above.
                        If Me.ObjectType = "ira" Then
                            Payouts.DistributionFromIRA = True
                            ReturnObj.DistributionFromIRA = True
                        End If
                    Case 5
                        ReturnObj = Transfers.AddNewItem()
                        If Me.ObjectType = "ira" Then
                            Transfers.DistributionFromIRA = True
                            ReturnObj.DistributionFromIRA = True
                        End If
                    Case 6
                        ReturnObj = Payins.AddNewItem()
                    Case 7
                        ReturnObj = Beneficiaries.AddNewItem()
                    Case 8
                        ReturnObj = ParmChanges.AddNewItem()
                End Select

            Case "person"
                Select Case ButtonNumber
                    Case 1 'Person data entry request
                        ReturnObj = Me
                End Select

            Case "params"
                Select Case ButtonNumber
                    Case 1 'Parameter data entry request
                        ReturnObj = Me
                    Case 2 'Parameter change entry request
                        ReturnObj = ParmChanges.AddNewItem()
                End Select

            ' Result views have no setup target, so ReturnObj stays Nothing.
            Case "planresults", "montecarloresults"

            Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                Select Case ButtonNumber
                    Case 1
                        ReturnObj = Me
                End Select

            ' Here Me is the collection node itself, so AddNewItem adds a new child under it, and
            ' the IRA flags set on the collection in the account cases above are copied down. For
            ' example, after button 3 on a traditional IRA sets Deposits.DepositToIRA, a later add
            ' on that Deposits node, if its ObjectType is "collection", yields a deposit already
            ' marked DepositToIRA.
            Case "collection" 'Add a new account instance of the selected account type
                Select Case ButtonNumber
                    Case 1
                        ReturnObj = AddNewItem()
                        If Me.DistributionFromIRA Then
                            ReturnObj.DistributionFromIRA = True
                        End If

                        If Me.DepositToIRA Then
                            ReturnObj.DepositToIRA = True
                        End If

                End Select

        End Select
        Return ReturnObj

    End Function

    ' Define the items as private fields.
    Private Shared mLastId As Integer

    Public MyID As Integer

    Public AaTitle As String
    Public Parameters As PlanItem
    Public ParamData As ParmChange
    Public TaxRateForThisAccount As Decimal
    Public ROIForThisAccount As Decimal
    Public InstructionCycleYears As Integer
    Public LastAssignedSourceRankObject As SourceRank
    Public ShortFallTransCode As Integer
    Public ShortFallAccountRankLevel As Decimal
    Public ShortFallDefaultSortIndex As Decimal
    Public LastShortFallDefaultSortIndex As Decimal
    Public AssignedSourceRankConversionDone As Boolean
    Public OwnerDetailsObject As OwnerDetails

    Public ObjectIDStamp As String
    Public HasParent As Boolean 'Only the top most parent, the summary object, has no parent.
    Public Parent As PlanItem
    ''' <summary>
    ''' Matched verbatim against lower-case strings in GetDataEntryTargetObject; a value that
    ''' differs in case or spelling matches no Case there and yields Nothing.
    ''' </summary>
    Public ObjectType As String
    Public CollectionType As String
    Public HasInstructions As Boolean
    Public Key As String
	Private KeyValue As Integer

    Public Title As String
    Public ParentTitle As String
    Public Description As String
    Public ShowDescription As Boolean
    Public TransactionCode As Integer

    'User Input data
    Public AccountIsDormantInYear As Int16
    Public AccountIsSourceOfPayoutFunds As Boolean

    'Death transfer parameters and calculation data
    Public CurrentBeneficialOwner As String
    Public TransferAvailableAmount As Decimal
    Public TransferAllocatedAmount As Decimal

    Public OwnerDied As Boolean
    ''' <summary>
    ''' Years stored as Int16 hold calendar years comfortably, since the type's range ends at 32767;
    ''' with Option Strict Off, assigning a larger Integer such as DeathYear to one of these raises
    ''' an overflow at run time.
    ''' </summary>
    Public OwnerDeathYear As Int16

    Public JointOwnerDied As Boolean
    Public JointOwnerDeathYear As Int16
    Public LogJointOwnerDeath As Boolean

    Public BeneficialOwnerDied As Boolean
    Public BeneficialOwnerDeathYear As Int16
    Public LogBeneficialOwnerDeath As Boolean

    Public DeathNoticeRecieved As Boolean
    Public MissingBeneficiary As Boolean
    Public MultipleBeneficiary As Boolean

    Public NotPersonContingentBeneficiary As Boolean

    'Death benefit data
    Public TotalBeneficiaryAmount As Decimal
    Public CumulativeBenefitPaid As Decimal

    'First pass logic for selection of death transfer beneficiary
    Public FirstBeneficiaryPassDone As Boolean

    Public TransferError As Boolean
    Public BeneficiaryError As Boolean
    Public PayinError As Boolean
    Public PayoutError As Boolean
    Public TaxRateError As Boolean


    'Runtime local values
    Public Owner As String
    Public JointOwner As String
    Public SwitchToJointOwner As Boolean
    Public YearsStartingBalance As Decimal
    Public YearsIncome As Decimal
    Public YearsReceipts As Decimal
    Public YearsTaxPayments As Decimal
    Public YearsTransfers As Decimal
    Public YearsNetPayout As Decimal
    Public YearsEndingBalance As Decimal
    Public YearsNetEarnings As Decimal

    'Runtime controls
    Public RecipientIndex As Integer

    Public MoveoutPercentageTotal As Decimal
    Public MoveoutAmountTotal As Decimal

    'Used to store the starting account values
    Public InitialOwner As String
    Public InitialJointOwner As String
    Public StartingValue As Decimal
    Public ShortfallPayoutRank As Int16

    ''' <summary>
    ''' Sort key for the TREEVIEWSEQUENCE target in CompareTo; equal values compare as 0.
    ''' </summary>
    Public TreeviewSequence As Integer

    Public SpecificROIForThisAccount As Decimal
    Public SpecificSDForThisAccountROI As Decimal
    Public SpecificLongTermTaxRateForThisAccount As Decimal
    Public SpecificFedTaxRateForThisAccount As Decimal
    Public SpecificStateTaxRateForThisAccount As Decimal

    Public UserSpecifiedFedTaxRate As Decimal
    Public UserSpecifiedStateTaxRate As Decimal

    Public YearEndRecordCount As Integer
    Public TransactionRecordCount As Integer

    ''' <summary>
    ''' Arrays declared without bounds are Nothing until sized with ReDim or assigned, so code that
    ''' reads them must size them first.
    ''' </summary>
    Public GraphLabelText() As String
    Public YearlyData() As GraphData
    Public YearEndRecords() As String
    Public TransactionRecords() As String

    Public InflatedValue As Decimal
    Public InflatedYear As Decimal

    'Annuity representative data
    Public SingleLifeAnnuityAmount As Decimal
    Public TermCertainPeriod As Int16
    Public TermCertainAmount As Decimal

    Public ContingentAnnuitantLifeAnnuityAmount As Decimal
    Public ContingentBeneficiaryPercentage As Decimal

    Public AnnuitySaveAmount As Decimal
    Public CumulativeContributionValue As Decimal

    Public StartingContributionValue As Decimal
    Public AnnuityCommencementYear As Int16

    Public NormalAnnuity As Boolean
    Public VariableAnnuity As Boolean

    Public SingleLifeAnnuityPolicy As Boolean
    Public TermCertainAnnuityPolicy As Boolean
    Public ContingentAnnuitantPolicy As Boolean

    Public AnnuitizationInterestRate As Decimal
    Public AnnuitizedSingleLifeBenefitAmount As Decimal
    Public ExclusionRatio As Decimal

    Public ContributionError As Boolean
    Public WithdrawalError As Boolean
    Public ReceiveTransferError As Boolean 'Deposit Transfer
    Public SendTransferError As Boolean 'Deposit Transfer
    Public DepositError As Boolean 'Deposit Transfer
    Public OwnerError As Boolean

    Public AdjustedCostBasis As Decimal
    Public CostBasis As Decimal

    Public TotalBalanceIsSpentYearly As Boolean
    Public JointTrustTerminating As Boolean
    Public IrrevocableTrust As Boolean
    Public WithdrawalsForPlanPayoutAreUnrestricted As Boolean
    Public WithdrawalsForPlanPayoutAsSpecified As Boolean
    Public WithdrawalsForPlanPayoutNotAllowed As Boolean

    Public TaxNormal As Boolean
    Public TaxNormalLongTerm As Boolean
    Public TaxNormalDeferred As Boolean
    Public TaxExemptFed As Boolean
    Public TaxExemptState As Boolean
    Public TaxNormalLongTermRealizedGains As Boolean

    Public RealizedGainPercentage As Decimal
    Public RealizedGainDividendPercentage As Decimal
    Public RealizedGainLongTermPercentage As Decimal
    Public RealizedGainTaxFreePercentage As Decimal
    Public RealizedGainTaxNormalPercentage As Decimal
    Public NetRealizedGain As Decimal

    Private LongTermCapitalGainPercentage As Decimal
    Private MidTermCapitalGainPercentage As Decimal

    Public BenefitsDue As Int16

    Public InsuredDied As Boolean
    Public InsuredDeathYear As Integer
    Public JointInsuredDied As Boolean
    Public JointInsuredDeathYear As Integer
    Public YearlyPremiumReceipts As Decimal
    Public InsuredPerson As String
    Public JointInsuredPerson As String

    Public BenefitAmount As Decimal
    Public PremiumAmount As Decimal
    Public StraightLifePolicy As Boolean
    Public SecondToDiePolicy As Boolean
    Public VariablePolicy As Boolean

    Public SpecificStartPayoutYear As Int16
    Public AllowEarlyWithdrawalsWithPenalty As Boolean

    ''' <summary>
    ''' Read in GetDataEntryTargetObject together with Roth401kPlan: either one being True stops new
    ''' deposits on an "ira" node from being flagged as IRA deposits.
    ''' </summary>
    Public RothIRA As Boolean
    Public Normal401kPlan As Boolean 'RothTax 12/28/2014
    Public Roth401kPlan As Boolean 'RothTax 12/28/2014
    Public Normal457Plan As Boolean 'TaxReform-457 5/7/2018

    Public IRATaxSpecifiedTaxRate As Decimal
    Public IRATaxFromOtherSourceOption As Boolean
    Public IRATaxFromIRAFundsOption As Boolean
    Public IRATaxFromSelectedAccountOption As Boolean
    Public IRATaxSourceTitle As String

    Public SingleLifeExpectancyPayoutOption As Boolean
    Public JointLifeExpectancyWithSpouseOption As Boolean
    Public JointLifeExpectancyWithBrotherOption As Boolean
    Public JointLifeExpectancyWithChildOption As Boolean
    Public RecalculationLifeExpectancyCalculation As Boolean
    Public TermCertainLifeExpectancyCalculation As Boolean

    Public PayoutOptionError As Boolean

    Public PayoutStartYear As Int16

    Public PayoutDivisor As Decimal
    Public MayWithdraw As Boolean
    Public ElectivePayoutDivisor As Decimal
    Public YearsElectiveMoneyAmount As Decimal
    Public MustWithdraw As Boolean
    Public MustWithdrawAll As Boolean
    Public OwnerYearsLeft As Int16

    Public PensionSaveAmount As Decimal
    Public PensionStartYear As Int16

    Public IndexRate As Decimal
    Public IndexContinues As Boolean

    Public ContingentPayoutActivated As Boolean

    Public SingleLifeAnnuityPayoutOption As Boolean
    Public TermCertainPayoutOption As Boolean
    Public ContingentAnnuitantPayoutOption As Boolean


    Public SocialSecurityBenefit As Boolean
    Public OtherIncome As Boolean

    Private MyCumulativeYearlyGiftBequests() As Decimal
    Private MyCumulativeYearlyPremiumPaymentGifts() As Decimal

    Public CumulativeGiftBequests As Decimal
    Public CumulativeGiftTaxPaid As Decimal

    Public CumulativeInsurancePremiumPaymentGifts As Decimal
    Public CumulativeInsurancePremiumPaymentGiftTaxPaid As Decimal

    Public CurrentIraCostBasis As Decimal
    Public CurrentIraBalance As Decimal
    Public CurrentIraCostBasisToBalanceRatio As Decimal

    Public Dead As Boolean
    Public DeathYear As Int32
    Public DeathNoticeJournaled As Boolean

    'Risk tolerance parameters
    Public BirthDate As System.DateTime
    Public LifeExpectancy As Int16
    Public IsASpouse As Boolean
    Public IsASourceOfPayoutFunds As Boolean

    'Mode of death effects 
    Public IsDisabled As Boolean
    Public ExpensesReductionRate As Decimal

    'Global to a lot of people's situation
    Public UnifiedCreditUsed As Decimal 'In dollars. -1 is unused

    Public PrincipalCount As Int16

    'These are absolutely essential to the proper operation of the program and
    'need to be instantiated and defined together when the
    'the highest level object is created.
    Public AssetCollection As PlanItem
    ''' <summary>
    ''' Buttons 3 to 8 in GetDataEntryTargetObject call AddNewItem on these collections, so on
    ''' account-type nodes they must already be assigned before a button is handled, or the call
    ''' fails with a null reference.
    ''' </summary>
    Public Beneficiaries As PlanItem
    Public Payins As PlanItem
    Public Payouts As PlanItem
    Public Transfers As PlanItem
    Public Deposits As PlanItem
    Public ParmChanges As PlanItem
    Public SourceRanks As PlanItem

    Public PlanYearlyBuyingPower As Decimal

    Public PlanCalculationStartYear As Int16

    Public CostOfLivingAdjustment As Decimal

    Public YourEstimatedROI As Decimal
    Public YourFederalTaxRate As Decimal
    Public YourStateTaxRate As Decimal
    Public YourStateOfResidence As String
    Public SurplusPayoutDestinationTitle As String

    Public CapitalGainsTax As Decimal

    Public IndividualYearlyGiftTaxExclusion As Decimal
    Public UnifiedCreditTaxExemption As Decimal
    Public YearlyGiftExclusionIndexRate As Decimal
    Public UnifiedCreditExemptionIndexRate As Decimal
    Public ExcessEstateTaxRate As Decimal
    Public ExcessGiftTaxRate As Decimal

    Public DeathTaxData As DeathTaxData

    Public ColaForIndexes As Boolean

    'Monte Carlo simulation parameters

    Public ROIsd As Decimal
    Public COLAsd As Decimal

    Public Seed As Integer
    Public Trials As Integer

    'Decision rules profile data
    Public DecisionRulesInitialized As Boolean
    Public DecisionRulesProfile As String
    Public DecisionRulesSuccessRate As Decimal
    Public DecisionRulesExceeds As Decimal
    Public DecisionRulesCut As Decimal
    Public DecisionRulesFall As Decimal 'Decision Rules Fall 6/2/2015 
    Public DecisionRulesRaise As Decimal


    'Decision rules
    Public PreservationEnabled As Boolean
    Public ProsperityEnabled As Boolean
    Public FreezingEnabled As Boolean

    Public ParameterDataEditChange As Boolean

    'Assign the file summary information
    Public SavedDate As String
    Public UserRegistrationDate As String
    Public UserRegistrationCode As String
    Public UserID As String

    Public ExampleFile As Boolean
    Public FileMadeWithThisForecasterVersion As String
    Public FileSavedWithThisForecasterVersion As String
    Public SeedUseIsCorrect As Boolean

    Public PendingSpecifiedPayoutSequence As Boolean
    Public IsSpecifiedPayoutSequence As Boolean

    'Display the calculation results
    Public myDisplayForm As Form

    Public CalculationResults() As String 'Save results display for later display
    Public CalculationResultsData() As GraphData 'Save results display for later graphing
    Private ResultRecordCount As Integer 'Save results display for later analysis

    'Monte Carlo rate-of-return calculations
    Private Results() As Decimal
    Private SumResult As Decimal
    Private HistogramArray() As String
    Public JournalArray() As String

    'Monte Carlo histogram
    Private HistogramDataArray() As HistogramData

    'Used for histogram of MC results
    Private HeadingCol1 As String
    Private HeadingCol2 As String

    ' Planning and targetting payout resources
    Public IgnoreNow As Boolean
    Public ObsoleteSpousal As Boolean
    Public AllocationPriority As Int16
    Public SweepBalance As Boolean
    ''' <summary>
    ''' Set on both a Payouts or Transfers collection and its new items for "ira" nodes, then copied
    ''' from a collection to each item it adds; nothing in this code sets it back to False.
    ''' </summary>
    Public DistributionFromIRA As Boolean
    Public DistributionHasNoPenaltyTax As Boolean
    ''' <summary>
    ''' Set on a Deposits collection and its new items only for traditional IRAs, and copied from a
    ''' collection to each item it adds through the "collection" case.
    ''' </summary>
    Public DepositToIRA As Boolean
    Public DepositAddsToCostBasis As Boolean

    Public BeneficiaryName As String
    Public BeneficiaryPercent As Decimal
    Public BeneficiaryAmount As Decimal
    Public DepositPeriodError As Boolean
    Public DepositAmount As Decimal

    Public DepositStartYear As Int16
    Public DepositPeriodYears As Int16
    Public DestinationTitle As String
    Public TransferIncomeOnly As Boolean
    Public TransferPercent As Decimal
    Public TransferWithdrawalAmount As Decimal
    Public TransferDeliveryAmount As Decimal
    Public TransferStartYear As Int16
    Public TransferPeriodYears As Int16
    Public DoTransferBeforeEarningsCalc As Boolean

    Public PayinAmount As Decimal
    Public PayinStartYear As Int16
    Public PayinPeriodYears As Int16

    Public PayoutAmount As Decimal
    Public PayoutIncomeOnly As Boolean
    Public PayoutPeriodYears As Int16
    Public PayoutPercent As Decimal

    Public AssignedSourceRankYear As Integer
    Public AssignedSourceRank As Integer

    ' The parameter change objects
    Public ParmChangeEffectiveYear As Integer
    Public ParmChangeEarningsRate As Decimal
    Public ParmChangeFederalIncomeTax As Decimal
    Public ParmChangeStateIncomeTax As Decimal
    Public ParmChangeCapitalGainsTax As Decimal
    Public ParmChangeInflationRate As Decimal
    Public ParmChangeLivingExpenseChangeDelta As Decimal
    Public ParmChangeLivingExpenseChangeFactor As Decimal
    Public ParmChangeIndividualYearlyGiftTaxExclusion As Decimal 'Hardcode Clean-up 04/03/2015
    Public ParmChangeLifeTimeGiftTaxExclusion As Decimal 'Hardcode Clean-up 04/03/2015
    Public ParmChangeUnifiedCreditTaxExemption As Decimal
    Public ParmChangeYearlyGiftExclusionIndexRate As Decimal
    Public ParmChangeUnifiedCreditExemptionIndexRate As Decimal
    Public ParmChangeExcessEstateTaxRate As Decimal
    Public ParmChangeExcessGiftTaxRate As Decimal
    Public ParmChangeReset As Boolean

    'Dynamically added toolstrip buttons
    Public ToolStripButtonShortText As Boolean
    Public ToolStripButtonCount As Integer
    Public ToolTipText1 As String
    Public ToolStripButtonText1 As String
    Public ToolStripButtonImage1 As System.Drawing.Image
    Public ToolTipText2 As String
    Public ToolStripButtonText2 As String
    Public ToolStripButtonImage2 As System.Drawing.Image

    Private RetirementPlanDescription As String
    Private RetirementLivingExpense As Decimal 'For monte carlo trials.

    Private TotalIRA401k As Decimal
    Private TotalRoth As Decimal

    Private TotalNormal457Plan As Decimal

    Private TotalOtherAsset As Decimal
    Private TotalLongTermAsset As Decimal
    Private TotalCost As Decimal
    Private TotalPension As Decimal

    Private TotalIncome As Decimal
    Private TotalInsuranceBenefit As Decimal
    Private TotalAnnuityBenefit As Decimal

    Private TotalAssets As Decimal

    Public IsMarried As Boolean

    Public Person1 As PlanItem
    Public Person2 As PlanItem

    Public CostAccount As PlanItem
    Public CostInstruction As PlanItem

    Public NormalAccount As PlanItem
    Public Deposit1Instruction As PlanItem
    Public Deposit2Instruction As PlanItem

    Public NormalIra1Account As PlanItem
    Public DepositNormalIra1Instruction As PlanItem
    Public NormalIra2Account As PlanItem
    Public DepositNormalIra2Instruction As PlanItem

    Public RothIra1Account As PlanItem
    Public DepositRothIra1Instruction As PlanItem
    Public RothIra2Account As PlanItem
    Public DepositRothIra2Instruction As PlanItem

    Public a401k1Account As PlanItem
    Public Deposit401k1Instruction As PlanItem
    Public Transfer401k1Instruction As PlanItem

    Public a401k2Account As PlanItem
    Public Deposit401k2Instruction As PlanItem
    Public Transfer401k2Instruction As PlanItem

    Public PensionSS1Account As PlanItem
    Public PensionSS2Account As PlanItem

    Public Pension1Account As PlanItem
    Public Pension2Account As PlanItem

    ''' <summary>
    ''' Like the other account and instruction references above, these start as Nothing until
    ''' assigned, so each must be checked or set before its members are used.
    ''' </summary>
    Public BeneficiaryNormalIra1Instruction As PlanItem
    Public BeneficiaryNormalIra2Instruction As PlanItem
    Public BeneficiaryRothIra1Instruction As PlanItem
    Public BeneficiaryRothIra2Instruction As PlanItem

End Class
