    ' Reads and writes a PlanItem's data as pairs of names and string values. SetDataItem takes
    ' one saved name and value and assigns the matching member. It also accepts older names as
    ' aliases, carries one obsolete tax flag over to its replacement, and ignores retired names.
    ' BuildXMLItemNode works the other way: it walks the per-type name list from SavedFieldNames
    ' and writes each field's value as a leaf, or copies the values into a clone. The two sides
    ' must stay in step, because a saved name with no Case in SetDataItem falls to Case Else and
    ' is not read back.
    Imports System.Collections.Generic
    Imports System.Collections
    Imports System.Diagnostics
    Imports System.Globalization
    Imports Garsaria.Serialization
    Imports System.IO
    Imports System.Text

Partial Friend Class PlanItem
    Implements IComparable

    ''' <summary>
    ''' Applies one saved name/value pair to this item, so it can be called once for each leaf of an
    ''' item in any order. The exceptions are the few cases that write two members, or that read
    ''' another member such as Title, which are noted below.
    ''' </summary>
    Public Sub SetDataItem(dataname As String, datavalue As String)
        ' Lowercasing the name makes the match ignore case, so the mixed-case names from
        ' SavedFieldNames hit these lowercase cases. Each assignment converts the string to the
        ' member's type. Only the BirthDate case catches a failed conversion; in every other case
        ' it reaches the caller.
        Select Case dataname.ToLower
            Case "decisionrulesinitialized" : DecisionRulesInitialized = datavalue
            Case "decisionrulesprofile" : DecisionRulesProfile = datavalue
            Case "decisionrulessuccessrate" : DecisionRulesSuccessRate = datavalue
            Case "decisionrulesexceeds" : DecisionRulesExceeds = datavalue
            Case "decisionrulescut" : DecisionRulesCut = datavalue
            Case "decisionrulesfall" : DecisionRulesFall = datavalue
            Case "decisionrulesraise" : DecisionRulesRaise = datavalue
            Case "preservationenabled" : PreservationEnabled = datavalue
            Case "prosperityenabled" : ProsperityEnabled = datavalue
            Case "freezingenabled" : FreezingEnabled = datavalue
            Case "seeduseiscorrect" : SeedUseIsCorrect = datavalue
            Case "filemadewiththisforecasterversion" : FileMadeWithThisForecasterVersion = datavalue
            Case "filesavedwiththisforecasterversion" : FileSavedWithThisForecasterVersion = datavalue
            ' When Globals.ResetGlobalObjectIDs is set, the saved stamp is thrown away and a new
            ' one comes from GLobalIdString(). Loaded items then get fresh IDs instead of the IDs
            ' in the file.
            Case "objectidstamp" : ObjectIDStamp = If(Globals.ResetGlobalObjectIDs, GLobalIdString(), datavalue)
            Case "description" : Description = datavalue             ' In version 3.2.1 changed "description" to "title".  
            Case "showdescription" : ShowDescription = datavalue
            Case "title"                                            ' In version 4.0.0 changed "title" from a reference item recorded in the Forecaster file, to just a label in the settings file. 
                Title = datavalue         ' hidden multiline textbox
                AaTitle = Title           ' Using the AaTitle enable global Titles when testing if item is in the list.
            Case "marketsimulationassetclassname" : MarketSimulationAssetClassName = datavalue
            Case "decisionrulesassetclassname" : DecisionRulesAssetClassName = datavalue
            Case "owner" : Owner = datavalue          ' hidden multiline textbox
            ' Account and annuity items save InitialOwner and InitialJointOwner, not Owner and
            ' JointOwner, so for those types the current owners are restored only through these
            ' two cases.
            Case "initialowner"                                     ' Remain after migration to year one setting
                InitialOwner = datavalue        ' captures the initial owner string
                Owner = datavalue               ' set the current owner to the initial owner as on initialization
            Case "initialjointowner"                                ' Remain after migration to year one setting
                InitialJointOwner = datavalue        ' captures the initial owner string
                JointOwner = datavalue                   ' set the current owner to the initial owner as on initialization
            Case "startingvalue" : StartingValue = datavalue
            Case "dotransferbeforeearningscalc" : DoTransferBeforeEarningsCalc = datavalue
            Case "startingcontributionvalue" : StartingContributionValue = datavalue
            Case "annuitycommencementyear" : AnnuityCommencementYear = datavalue
            Case "annuitizationinterestrate" : AnnuitizationInterestRate = datavalue
            Case "normalannuity" : NormalAnnuity = datavalue
            Case "variableannuity" : VariableAnnuity = datavalue
            Case "singlelifeannuitypolicy" : SingleLifeAnnuityPolicy = datavalue
            Case "singlelifeannuityamount" : SingleLifeAnnuityAmount = datavalue
            Case "termcertainannuitypolicy" : TermCertainAnnuityPolicy = datavalue
            Case "termcertainperiod" : TermCertainPeriod = datavalue
            Case "termcertainamount" : TermCertainAmount = datavalue
            Case "contingentannuitantpolicy" : ContingentAnnuitantPolicy = datavalue
            Case "contingentannuitantlifeannuityamount" : ContingentAnnuitantLifeAnnuityAmount = datavalue
            Case "contingentbeneficiarypercentage" : ContingentBeneficiaryPercentage = datavalue
            Case "totalbalanceisspentyearly" : TotalBalanceIsSpentYearly = datavalue
            ' The older name "jointtrustconverting" feeds the same JointTrustTerminating member,
            ' so a file with either name loads the same way.
            Case "jointtrustconverting" : JointTrustTerminating = datavalue
            Case "jointtrustterminating" : JointTrustTerminating = datavalue
            Case "irrevocabletrust" : IrrevocableTrust = datavalue
            Case "withdrawalsforplanpayoutareunrestricted" : WithdrawalsForPlanPayoutAreUnrestricted = datavalue
            Case "withdrawalsforplanpayoutasspecified" : WithdrawalsForPlanPayoutAsSpecified = datavalue
            Case "withdrawalsforplanpayoutnotallowed" : WithdrawalsForPlanPayoutNotAllowed = datavalue
            Case "costbasis" : CostBasis = datavalue
            Case "taxnormal" : TaxNormal = datavalue
            Case "taxnormaldeferred" : TaxNormalDeferred = datavalue
            Case "taxexemptstate" : TaxExemptState = datavalue
            Case "taxexemptfed" : TaxExemptFed = datavalue
            ' Both names land here. A true value is moved to TaxNormalLongTermRealizedGains and
            ' TaxNormalLongTerm is then cleared. For example, reading "True" leaves
            ' TaxNormalLongTermRealizedGains = True and TaxNormalLongTerm = False. A false value
            ' leaves TaxNormalLongTermRealizedGains as it was. Account items save
            ' TaxNormalLongTermRealizedGains under its own name, so that value also returns
            ' through this case.
            Case "taxnormallongterm", "taxnormallongtermrealizedgains"
                TaxNormalLongTerm = datavalue

                ' correcting obsolete value setting 
                If TaxNormalLongTerm Then TaxNormalLongTermRealizedGains = TaxNormalLongTerm
                ' remove obsolete usage
                TaxNormalLongTerm = False
                ' end of section needing future removal

            Case "realizedgainpercentage" : RealizedGainPercentage = datavalue
            Case "realizedgaindividendpercentage" : RealizedGainDividendPercentage = datavalue
            Case "realizedgainlongtermpercentage" : RealizedGainLongTermPercentage = datavalue
            Case "realizedgaintaxfreepercentage" : RealizedGainTaxFreePercentage = datavalue
            Case "realizedgaintaxnormalpercentage" : RealizedGainTaxNormalPercentage = datavalue
            Case "longtermcapitalgainpercentage" : LongTermCapitalGainPercentage = datavalue
            Case "midtermcapitalgainpercentage" : MidTermCapitalGainPercentage = datavalue
            Case "insuredperson" : InsuredPerson = datavalue
            Case "jointinsuredperson" : JointInsuredPerson = datavalue
            Case "benefitamount" : BenefitAmount = datavalue
            Case "premiumamount" : PremiumAmount = datavalue
            Case "straightlifepolicy" : StraightLifePolicy = datavalue
            Case "secondtodiepolicy" : SecondToDiePolicy = datavalue
            Case "variablepolicy" : VariablePolicy = datavalue
            ' "presentvalue" is an older name for StartingValue. If both appear, whichever comes
            ' later wins.
            Case "presentvalue" : StartingValue = datavalue
            Case "specificstartpayoutyear" : SpecificStartPayoutYear = datavalue
            Case "singlelifeexpectancypayoutoption" : SingleLifeExpectancyPayoutOption = datavalue
            Case "jointlifeexpectancywithspouseoption" : JointLifeExpectancyWithSpouseOption = datavalue
            Case "jointlifeexpectancywithbrotheroption" : JointLifeExpectancyWithBrotherOption = datavalue
            Case "jointlifeexpectancywithchildoption" : JointLifeExpectancyWithChildOption = datavalue
            Case "termcertainlifeexpectancycalculation" : TermCertainLifeExpectancyCalculation = datavalue
            Case "recalculationlifeexpectancycalculation" : RecalculationLifeExpectancyCalculation = datavalue
            Case "rothira" : RothIRA = datavalue
            Case "normal401kplan" : Normal401kPlan = datavalue
            Case "roth401kplan" : Roth401kPlan = datavalue
            Case "normal457plan" : Normal457Plan = datavalue

            ' The Roth-specific names from older files map onto the shared IRA tax members in this
            ' case and the four that follow, so one set of members serves both kinds.
            Case "irataxfromothersourceoption", "rothirataxfromothersourceoption" : IRATaxFromOtherSourceOption = datavalue
            Case "irataxfromirafundsoption", "rothirataxfromrothiraoption", "irataxfromrothiraoption" : IRATaxFromIRAFundsOption = datavalue
            Case "irataxfromselectedaccountoption", "rothirataxfromselectedaccountoption" : IRATaxFromSelectedAccountOption = datavalue
            Case "irataxspecifiedtaxrate", "rothirataxselectedaccountspecifiedtaxrate" : IRATaxSpecifiedTaxRate = datavalue
            Case "irataxsourcetitle", "rothirataxsourcetitle" : IRATaxSourceTitle = datavalue

            Case "pensionstartyear" : PensionStartYear = datavalue
            Case "singlelifeannuitypayoutoption" : SingleLifeAnnuityPayoutOption = datavalue
            Case "termcertainpayoutoption" : TermCertainPayoutOption = datavalue
            Case "contingentannuitantpayoutoption" : ContingentAnnuitantPayoutOption = datavalue
            Case "socialsecuritybenefit" : SocialSecurityBenefit = datavalue
            Case "indexrate" : IndexRate = datavalue
            Case "indexedbycola" : IndexedByCola = datavalue
            Case "indexstartyear" : IndexStartYear = datavalue
            Case "ignorenow" : IgnoreNow = datavalue
            Case "indexcontinues" : IndexContinues = datavalue
            Case "otherincome" : OtherIncome = datavalue
            ' A date that cannot be converted is reported rather than thrown, and BirthDate keeps
            ' its previous value.
            Case "birthdate"
                Try
                    BirthDate = datavalue
                Catch ex As Exception
                    ' The message names the item by Title. BuildXMLItemNode writes Title before
                    ' BirthDate for person items, so when leaves are read in saved order the title
                    ' is already set here.
                    Call TestCultureInfo.WrongDateFormatErrorMsg("Birthday", datavalue, Title)
                End Try
            Case "lifeexpectancy" : LifeExpectancy = datavalue
            Case "isaspouse" : IsASpouse = datavalue
            Case "isasourceofpayoutfunds" : IsASourceOfPayoutFunds = datavalue
            Case "isdisabled" : IsDisabled = datavalue
            Case "expensesreductionrate" : ExpensesReductionRate = datavalue
            Case "principalcount" : PrincipalCount = datavalue
            Case "planyearlybuyingpower" : PlanYearlyBuyingPower = datavalue
            Case "plancalculationstartyear" : PlanCalculationStartYear = datavalue
            Case "planpayoutstartyear" : PlanPayoutStartYear = datavalue
            Case "costoflivingadjustment" : CostOfLivingAdjustment = datavalue
            Case "colaforindexes" : ColaForIndexes = datavalue
            Case "yourestimatedroi" : YourEstimatedROI = datavalue
            Case "yourfederaltaxrate" : YourFederalTaxRate = datavalue
            Case "yourstatetaxrate" : YourStateTaxRate = datavalue
            Case "yourstateofresidence" : YourStateOfResidence = datavalue
            Case "capitalgainstax" : CapitalGainsTax = datavalue
            Case "individualyearlygifttaxexclusion" : IndividualYearlyGiftTaxExclusion = datavalue
            Case "unifiedcredittaxexemption" : UnifiedCreditTaxExemption = datavalue
            Case "yearlygiftexclusionindexrate" : YearlyGiftExclusionIndexRate = datavalue
            Case "unifiedcreditexemptionindexrate" : UnifiedCreditExemptionIndexRate = datavalue
            Case "excessestatetaxrate" : ExcessEstateTaxRate = datavalue
            Case "excessgifttaxrate" : ExcessGiftTaxRate = datavalue
            Case "surpluspayoutdestinationtitle" : SurplusPayoutDestinationTitle = datavalue
            Case "assignedsourcerankconversiondone" : AssignedSourceRankConversionDone = datavalue
            Case "assignedsourcerankyear" : AssignedSourceRankYear = datavalue
            Case "assignedsourcerank" : AssignedSourceRank = datavalue
            Case "instructioncycleyears" : InstructionCycleYears = datavalue

                ' Obsolete data items.
            Case "taxact2001rescindedatsunsetyear"
                ' Inconsequential entry here.
            Case "roisd" : ROIsd = datavalue
            Case "colasd" : COLAsd = datavalue
            Case "seed" : Seed = datavalue
            Case "trials" : Trials = datavalue
            Case "isspecifiedpayoutsequence" : IsSpecifiedPayoutSequence = datavalue
            Case "pendingspecifiedpayoutsequence" : PendingSpecifiedPayoutSequence = datavalue
            Case "taxact2003rescindedatsunsetyear"
                ' Inconsequential entry here.
            Case "saveddate" : SavedDate = datavalue
            Case "userregistrationdate" : UserRegistrationDate = datavalue
            ' The "pro" variant of the registration code fills the same UserRegistrationCode
            ' member.
            Case "userregistrationcode", "prouserregistrationcode" : UserRegistrationCode = datavalue
            Case "userid" : UserID = datavalue
            Case "examplefile" : ExampleFile = datavalue
            Case "specificroiforthisaccount" : SpecificROIForThisAccount = datavalue
            Case "specificlongtermtaxrateforthisaccount" : SpecificLongTermTaxRateForThisAccount = datavalue
            ' "specifictaxrateforthisaccount" is the older name of the federal rate, so both fill
            ' SpecificFedTaxRateForThisAccount.
            Case "specificfedtaxrateforthisaccount", "specifictaxrateforthisaccount" : SpecificFedTaxRateForThisAccount = datavalue
            Case "specificstatetaxrateforthisaccount" : SpecificStateTaxRateForThisAccount = datavalue
            Case "specificsdforthisaccountroi" : SpecificSDForThisAccountROI = datavalue
            Case "shortfallpayoutrank" : ShortfallPayoutRank = datavalue
            ' The value is still read into ObsoleteSpousal, but SavedFieldNames lists no such name
            ' for any type, so it is never written back.
            Case "spousal" : ObsoleteSpousal = datavalue
            Case "parenttitle" : ParentTitle = datavalue
            ' "priority" and "allocationpriority" both fill AllocationPriority. SavedFieldNames
            ' saves only the second name.
            Case "priority" : AllocationPriority = datavalue
            Case "allocationpriority" : AllocationPriority = datavalue
            Case "beneficiaryname" : BeneficiaryName = datavalue
            Case "beneficiarypercent" : BeneficiaryPercent = datavalue
            Case "beneficiaryamount" : BeneficiaryAmount = datavalue
            Case "destinationtitle" : DestinationTitle = datavalue
            Case "transferincomeonly" : TransferIncomeOnly = datavalue
            Case "sweepbalance" : SweepBalance = datavalue
            Case "transferpercent" : TransferPercent = datavalue
            ' "transferamount" is the older name. Both it and the next case fill
            ' TransferWithdrawalAmount.
            Case "transferamount" : TransferWithdrawalAmount = datavalue
            Case "transferwithdrawalamount" : TransferWithdrawalAmount = datavalue
            Case "transferdeliveryamount" : TransferDeliveryAmount = datavalue
            Case "transferstartyear" : TransferStartYear = datavalue
            ' "transferperiodlimityears" and "transferperiodyears" are read into the same member.
            Case "transferperiodlimityears", "transferperiodyears" : TransferPeriodYears = datavalue
            Case "depositamount" : DepositAmount = datavalue
            Case "deposittoira"
                ' Inconsequential entry here.
            Case "depositaddstocostbasis" : DepositAddsToCostBasis = datavalue
            Case "depositstartyear" : DepositStartYear = datavalue
            Case "depositperiodyears" : DepositPeriodYears = datavalue
            Case "payinamount" : PayinAmount = datavalue
            Case "payinstartyear" : PayinStartYear = datavalue
            Case "payinperiodyears" : PayinPeriodYears = datavalue
            Case "payoutamount" : PayoutAmount = datavalue
            Case "payoutincomeonly" : PayoutIncomeOnly = datavalue
            Case "payoutstartyear" : PayoutStartYear = datavalue
            Case "payoutperiodyears" : PayoutPeriodYears = datavalue
            Case "payoutpercent" : PayoutPercent = datavalue
            Case "distributionfromira"
                ' Inconsequential entry here.
            Case "distributionhasnopenaltytax" : DistributionHasNoPenaltyTax = datavalue
            Case "parmchangeeffectiveyear" : ParmChangeEffectiveYear = datavalue
            Case "parmchangeearningsrate" : ParmChangeEarningsRate = datavalue
            Case "parmchangefederalincometax" : ParmChangeFederalIncomeTax = datavalue
            Case "parmchangestateincometax" : ParmChangeStateIncomeTax = datavalue
            Case "parmchangecapitalgainstax" : ParmChangeCapitalGainsTax = datavalue
            Case "parmchangeinflationrate" : ParmChangeInflationRate = datavalue
            ' "parmchangelivingexpensespecified" is an older name that loads into the same delta
            ' member as the next case.
            Case "parmchangelivingexpensespecified" : ParmChangeLivingExpenseChangeDelta = datavalue
            Case "parmchangelivingexpensechangedelta" : ParmChangeLivingExpenseChangeDelta = datavalue
            Case "parmchangelivingexpensechangefactor" : ParmChangeLivingExpenseChangeFactor = datavalue
            Case "parmchangelifetimegifttaxexclusion" : ParmChangeLifeTimeGiftTaxExclusion = datavalue
            Case "parmchangeindividualyearlygifttaxexclusion" : ParmChangeIndividualYearlyGiftTaxExclusion = datavalue
            Case "parmchangeunifiedcredittaxexemption" : ParmChangeUnifiedCreditTaxExemption = datavalue
            Case "parmchangeyearlygiftexclusionindexrate" : ParmChangeYearlyGiftExclusionIndexRate = datavalue
            Case "parmchangeunifiedcreditexemptionindexrate" : ParmChangeUnifiedCreditExemptionIndexRate = datavalue
            Case "parmchangeexcessestatetaxrate" : ParmChangeExcessEstateTaxRate = datavalue
            Case "parmchangeexcessgifttaxrate" : ParmChangeExcessGiftTaxRate = datavalue
            ' These names are accepted and dropped so that files holding them load without
            ' reaching Case Else. Case Else reports an unknown name only when InDevEnv() is true,
            ' and otherwise ignores it.
            Case "assetclassname",
            "dividendpaidrate",
            "taxcustomspecification",
            "taxlongtermallocatedrealizedgains",
            "taxact2010rescindedatsunsetyear",
            "allowearlywithdrawals",
            "treeviewsequence"
                ' Inconsequential entry here.
            Case Else : If InDevEnv() Then MyMsgBox("In SetDataItem(), unhandled dataname: " & ControlChars.Quote & dataname & ControlChars.Quote & " was seen.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Select
    End Sub

    ''' <summary>
    ''' Writes this item as an element named by its type under XMLParentNode, with one leaf for each
    ''' field that SetDataItem reads back, and returns the element. With ClonedObject, the fields are
    ''' copied into that object instead and nothing is written. With ParmChangeObject, that
    ''' change's fields are written under XMLParentNode.
    ''' </summary>
    Public Function BuildXMLItemNode(ByRef XMLDoc As Xml.XmlDocument,
                                     ByRef XMLParentNode As Xml.XmlNode,
                                     ByVal RecordCount As Integer,
                                     Optional ByRef ClonedObject As PlanItem = Nothing,
                                     Optional ByVal ParmChangeObject As ParmChange = Nothing) As Xml.XmlNode
        ' The ParmChange path ignores ClonedObject and this item's own fields. It writes the
        ' change's fields straight under XMLParentNode and does not create an element of its own.
        If ParmChangeObject IsNot Nothing Then
            ' GetFields with no flags returns the public fields only, so a non-public field of
            ' ParmChange is not written.
            For Each Field As Reflection.FieldInfo In GetType(ParmChange).GetFields
                BuildXMLLeafNode(XMLDoc, XMLParentNode, Field.Name, CStr(Field.GetValue(ParmChangeObject)))
            Next
            ' The caller gets back the parent it passed in, not a new node.
            Return XMLParentNode
        End If

        ' ItemNode stays Nothing when cloning, so the clone path returns Nothing and each
        ' BuildXMLLeafNode call gets ClonedObject in place of a parent node.
        Dim ItemNode As Xml.XmlNode = Nothing
        If ClonedObject Is Nothing Then
            ' The element name is the lowercase text from GetXmlNodeText(), and the element is
            ' attached to the parent before any leaves are added.
            ItemNode = XMLDoc.CreateElement(LCase(GetXmlNodeText()))
            XMLParentNode.AppendChild(ItemNode)
        End If
        ' Every name in the list must be a field declared on PlanItem, public or private, and not
        ' a property. For any other name GetField returns Nothing, and the GetValue call then
        ' throws. The list must also use single spaces, since a double space yields an empty name.
        For Each FieldName As String In SavedFieldNames().Split(" "c)
            ' Read as a field, so the two Private percentage fields are saved as well.
            Dim Value As Object = GetType(PlanItem).GetField(FieldName, Reflection.BindingFlags.Public Or Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).GetValue(Me)
            ' An enum is saved as its number, which is what SetDataItem can read back.
            If TypeOf Value Is [Enum] Then Value = CInt(Value)
            ' Saving a leaf under the field's own name is what lets SetDataItem's case for that
            ' name read the value back.
            BuildXMLLeafNode(XMLDoc, ItemNode, FieldName, CStr(Value), ClonedObject)
        Next
        ' Returns the new element, or Nothing when the values were copied into ClonedObject.
        Return ItemNode
    End Function

    ''' <summary>
    ''' The member names BuildXMLItemNode saves for this item's type. The params item keeps its
    ''' fixed "Parameters" stamp, so its ObjectIDStamp is not saved. ParentTitle is not saved:
    ''' AddNewItem sets it.
    ''' </summary>
    Private Function SavedFieldNames() As String
        ' Each shared fragment starts with a space, so appending it to a list ending in a name
        ' keeps exactly one space between names. A trailing or doubled space would produce an
        ' empty name when the list is split.
        Const SpecificRates As String = " SpecificROIForThisAccount SpecificSDForThisAccountROI SpecificLongTermTaxRateForThisAccount SpecificFedTaxRateForThisAccount SpecificStateTaxRateForThisAccount"
        Const Indexing As String = " IndexRate IndexedByCola IndexStartYear"
        ' The identity and label fields are shared by every type except params, and they come
        ' first, so Title is always written ahead of the type-specific fields.
        Dim Names As String = "ObjectIDStamp Title Description ShowDescription"
        ' ObjectType chooses the list. A type with no case gets only the four shared names.
        Select Case ObjectType
            ' Params lists its own full set, so it does not start from Names.
            Case "params"
                Return "Title Description ShowDescription PlanCalculationStartYear PlanPayoutStartYear PlanYearlyBuyingPower CostOfLivingAdjustment ColaForIndexes " &
                    "YourEstimatedROI YourFederalTaxRate YourStateTaxRate YourStateOfResidence CapitalGainsTax SurplusPayoutDestinationTitle " &
                    "IndividualYearlyGiftTaxExclusion UnifiedCreditTaxExemption YearlyGiftExclusionIndexRate UnifiedCreditExemptionIndexRate ExcessEstateTaxRate ExcessGiftTaxRate " &
                    "ROIsd COLAsd Seed Trials IsSpecifiedPayoutSequence PendingSpecifiedPayoutSequence AssignedSourceRankConversionDone SeedUseIsCorrect " &
                    "DecisionRulesInitialized DecisionRulesProfile DecisionRulesSuccessRate DecisionRulesExceeds DecisionRulesCut DecisionRulesFall DecisionRulesRaise " &
                    "PreservationEnabled ProsperityEnabled FreezingEnabled FileMadeWithThisForecasterVersion FileSavedWithThisForecasterVersion SavedDate " &
                    "UserRegistrationDate UserRegistrationCode UserID ExampleFile"
            ' A person item needs only the shared names plus its personal data. BirthDate follows
            ' Title in this list.
            Case "person"
                Return Names & " BirthDate LifeExpectancy IsASpouse IsASourceOfPayoutFunds IsDisabled ExpensesReductionRate PrincipalCount"
            ' Accounts save InitialOwner rather than Owner, and they save
            ' TaxNormalLongTermRealizedGains, which SetDataItem reads through its tax migration
            ' case. The five specific rates are appended at the end.
            Case "account"
                Return Names & " InitialOwner InitialJointOwner StartingValue TotalBalanceIsSpentYearly JointTrustTerminating IrrevocableTrust " &
                    "WithdrawalsForPlanPayoutAreUnrestricted WithdrawalsForPlanPayoutAsSpecified WithdrawalsForPlanPayoutNotAllowed " &
                    "TaxNormal TaxNormalDeferred TaxExemptFed TaxExemptState TaxNormalLongTermRealizedGains CostBasis RealizedGainPercentage " &
                    "RealizedGainDividendPercentage RealizedGainLongTermPercentage RealizedGainTaxFreePercentage RealizedGainTaxNormalPercentage " &
                    "LongTermCapitalGainPercentage MidTermCapitalGainPercentage ShortfallPayoutRank MarketSimulationAssetClassName DecisionRulesAssetClassName" & SpecificRates
            ' Annuities also restore Owner through InitialOwner. They share the term-certain and
            ' contingent-annuitant field names with pensions.
            Case "annuity"
                Return Names & " InitialOwner InitialJointOwner StartingValue StartingContributionValue AnnuityCommencementYear AnnuitizationInterestRate " &
                    "NormalAnnuity VariableAnnuity SingleLifeAnnuityPolicy SingleLifeAnnuityAmount TermCertainAnnuityPolicy TermCertainPeriod TermCertainAmount " &
                    "ContingentAnnuitantPolicy ContingentAnnuitantLifeAnnuityAmount ContingentBeneficiaryPercentage ShortfallPayoutRank" & SpecificRates
            ' Insurance saves Owner directly and reuses StartingValue, followed by the five
            ' specific rates.
            Case "insurance"
                Return Names & " Owner InsuredPerson JointInsuredPerson BenefitAmount PremiumAmount StraightLifePolicy SecondToDiePolicy VariablePolicy StartingValue" & SpecificRates
            ' IRA items save the shared IRA tax option names. Older Roth-specific names are still
            ' read into these same members by SetDataItem.
            Case "ira"
                Return Names & " Owner StartingValue CostBasis SpecificStartPayoutYear SingleLifeExpectancyPayoutOption JointLifeExpectancyWithSpouseOption " &
                    "JointLifeExpectancyWithBrotherOption JointLifeExpectancyWithChildOption TermCertainLifeExpectancyCalculation RecalculationLifeExpectancyCalculation " &
                    "RothIRA Normal401kPlan Roth401kPlan Normal457Plan IRATaxFromOtherSourceOption IRATaxFromIRAFundsOption IRATaxFromSelectedAccountOption " &
                    "IRATaxSpecifiedTaxRate IRATaxSourceTitle ShortfallPayoutRank" & SpecificRates
            ' Pensions write their indexing fields inline with IndexContinues instead of using the
            ' Indexing fragment, so IndexStartYear is not saved for them. Only the federal and
            ' state specific rates are kept, not all five.
            Case "pension"
                Return Names & " Owner PensionStartYear SingleLifeAnnuityPayoutOption SingleLifeAnnuityAmount TermCertainPayoutOption TermCertainPeriod TermCertainAmount " &
                    "ContingentAnnuitantPayoutOption ContingentAnnuitantLifeAnnuityAmount ContingentBeneficiaryPercentage SocialSecurityBenefit OtherIncome " &
                    "IndexRate IndexedByCola IndexContinues SpecificFedTaxRateForThisAccount SpecificStateTaxRateForThisAccount"
            ' For example, a beneficiary item saves 10 leaves: the 4 shared names, then IgnoreNow,
            ' BeneficiaryName, BeneficiaryPercent, BeneficiaryAmount, SweepBalance and
            ' AllocationPriority.
            Case "beneficiary"
                Return Names & " IgnoreNow BeneficiaryName BeneficiaryPercent BeneficiaryAmount SweepBalance AllocationPriority"
            ' Transfers combine amount and timing fields with the IRA tax options and an
            ' allocation priority, then append the three indexing names.
            Case "transfer"
                Return Names & " IgnoreNow DestinationTitle TransferIncomeOnly SweepBalance TransferPercent TransferWithdrawalAmount TransferDeliveryAmount " &
                    "TransferStartYear TransferPeriodYears InstructionCycleYears DoTransferBeforeEarningsCalc DistributionHasNoPenaltyTax " &
                    "IRATaxFromOtherSourceOption IRATaxFromIRAFundsOption IRATaxFromSelectedAccountOption IRATaxSpecifiedTaxRate IRATaxSourceTitle AllocationPriority" & Indexing
            ' Deposit, cost and withdrawal items all end with InstructionCycleYears and the
            ' Indexing fragment. Only DepositAddsToCostBasis is unique to deposits.
            Case "deposit"
                Return Names & " IgnoreNow DepositAmount DepositStartYear DepositPeriodYears InstructionCycleYears DepositAddsToCostBasis" & Indexing
            Case "cost"
                Return Names & " IgnoreNow PayinAmount PayinStartYear PayinPeriodYears InstructionCycleYears" & Indexing
            Case "withdrawal"
                ' Withdrawals share SweepBalance with transfers and beneficiaries, and share
                ' DistributionHasNoPenaltyTax with transfers.
                Return Names & " IgnoreNow PayoutAmount PayoutPercent PayoutIncomeOnly SweepBalance PayoutStartYear PayoutPeriodYears InstructionCycleYears DistributionHasNoPenaltyTax" & Indexing
            ' This list saves a parameter-change item's own fields. It is separate from the
            ' ParmChangeObject path in BuildXMLItemNode, which saves the fields of a ParmChange
            ' object.
            Case "parameterchange"
                Return Names & " IgnoreNow ParmChangeEffectiveYear ParmChangeEarningsRate ParmChangeFederalIncomeTax ParmChangeStateIncomeTax ParmChangeCapitalGainsTax " &
                    "ParmChangeInflationRate ParmChangeLivingExpenseChangeDelta ParmChangeLivingExpenseChangeFactor ParmChangeIndividualYearlyGiftTaxExclusion " &
                    "ParmChangeLifeTimeGiftTaxExclusion ParmChangeUnifiedCreditTaxExemption ParmChangeYearlyGiftExclusionIndexRate " &
                    "ParmChangeUnifiedCreditExemptionIndexRate ParmChangeExcessEstateTaxRate ParmChangeExcessGiftTaxRate"
            ' An assigned-source-rank item keeps only its year and rank beyond the shared names.
            Case "assignedsourcerank"
                Return Names & " IgnoreNow AssignedSourceRankYear AssignedSourceRank"
        End Select
        ' Fallback for any other ObjectType: only the identity and label fields are saved.
        Return Names
    End Function

End Class
