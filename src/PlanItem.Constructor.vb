' Builds one node of the plan tree from a type string: either an item of that type or, when
' IsCollection is true, a collection node whose kind is that string. Each node takes the next
' lower ID from the shared mLastId counter and advances TreeviewSequence by 10. Unless its Item_ID
' is params or parameterchange, it also gets its own entry from ParametersCollection when that
' collection exists. Two Select Case passes then apply settings: the first shared by groups of
' types, the second specific to one type or collection kind. Account-type items build their child
' collection nodes recursively through this same constructor, then point each child's Parent back
' at themselves.
Partial Friend Class PlanItem
    Implements IComparable

    ''' <summary>
    ''' Each instance gets its own empty dictionaries from these initializers before the constructor
    ''' body runs, so child collection nodes made in New never share them with their owner.
    ''' </summary>
    Public ParamChangeDictionary As New Dictionary(Of Integer, ParmChange)
    Public MergedParamChangeDictionary As New Dictionary(Of Integer, ParmChange)
    Public AssignedSourceRankDictionary As New Dictionary(Of Integer, SourceRank)

    ''' <summary>
    ''' A Microsoft.VisualBasic Collection, whose items are indexed from 1; the constructor does not
    ''' touch it.
    ''' </summary>
    Private myCollection As New Collection

    ''' <summary>
    ''' Declared as a plain Dictionary keyed by Integer, so enumerating it gives no ordering by key.
    ''' </summary>
    Public SortedDictionary As New Dictionary(Of Integer, PlanItem)

    Public MarketSimulationAssetClassName As String = ""

    Public DecisionRulesAssetClassName As String = ""

    Public IndexedByCola As Boolean = False

    Public IndexStartYear As Constants.IndexingStartYear = Constants.IndexingStartYear.NOTSELECTED

    ''' <summary>
    ''' Neither LastIndexedYear nor LastIndexedAmount is set by the constructor, so a fresh node
    ''' starts with both at zero.
    ''' </summary>
    Public LastIndexedYear As Integer = 0

    Public LastIndexedAmount As Decimal = 0

    ''' <summary>
    ''' Held as a Short, so it can only store values from -32768 to 32767.
    ''' </summary>
    Public PlanPayoutStartYear As Short = 0

    Public ResultsCount As Integer = 0

    ''' <summary>
    ''' Item_ID is the node's type, or the collection's kind when IsCollection is true. A string
    ''' matched by no Case leaves the node with only its ID, sequence step, optional Parameters
    ''' entry and the AaTitle copy.
    ''' </summary>
    Sub New(ByVal Item_ID As String,
            Optional ByVal IsCollection As Boolean = False)
        ' Every constructor call adds 10, including the calls for the children an item builds
        ' below. An account's own call plus its seven child calls therefore add 80, and a pension,
        ' which builds one child fewer, adds 70.
        TreeviewSequence += 10
        ' mLastId is decremented before use, so IDs run downward. An owner therefore gets a higher
        ' ID than the children it then creates, and those children get ever lower IDs in creation
        ' order. For example, if an account gets -6, its Beneficiaries collection gets -7 or
        ' lower.
        mLastId -= 1
        MyID = mLastId
        ' Every collection node gets ObjectType "collection", so the second pass reaches its kind
        ' only through CollectionType.
        If IsCollection = True Then
            ObjectType = "collection"
            CollectionType = Item_ID
        Else
            ObjectType = Item_ID
        End If
        ' The Parameters entry is taken before any type-specific setup, and only when
        ' ParametersCollection already exists; nodes built while it is Nothing get none. The test
        ' is on Item_ID, so a parameterchange collection node is skipped just like a
        ' parameterchange item.
        If ParametersCollection IsNot Nothing Then
            If Item_ID <> "params" And
               Item_ID <> "parameterchange" Then
                Parameters = ParametersCollection.AddNewItem(Nothing)
            End If
        End If
        ' First pass: traits shared by whole groups of types. An ObjectType in neither group falls
        ' through and relies on the second pass alone.
        Select Case ObjectType
            ' The five account-type kinds get a global ID stamp, instructions, the next recipient
            ' index and their child collections. The Specific* rates, StartingValue and both user
            ' tax rates are set to -1 here rather than left at their type default.
            Case "account", "annuity", "insurance", "ira", "pension"
                ObjectIDStamp = GLobalIdString()
                HasInstructions = True
                HasParent = True
                ' LastRecipientIndex is shared with the person case below, so persons and
                ' account-type items are numbered in one sequence. If it stands at 3, a new person
                ' gets 4 and the next account gets 5.
                LastRecipientIndex = LastRecipientIndex + 1
                RecipientIndex = LastRecipientIndex
                SpecificROIForThisAccount = -1
                SpecificSDForThisAccountROI = -1
                SpecificLongTermTaxRateForThisAccount = -1
                SpecificFedTaxRateForThisAccount = -1
                SpecificStateTaxRateForThisAccount = -1
                StartingValue = -1
                UserSpecifiedFedTaxRate = -1
                UserSpecifiedStateTaxRate = -1
                ShortFallTransCode = 0
                ' Each child is a collection node, so its constructor takes the collection branch
                ' of the second pass and builds no children of its own; the recursion stops one
                ' level down.
                Beneficiaries = New PlanItem("beneficiary", True)
                Payins = New PlanItem("cost", True)
                Payouts = New PlanItem("withdrawal", True)
                Transfers = New PlanItem("transfer", True)
                Deposits = New PlanItem("deposit", True)
                ParmChanges = New PlanItem("parameterchange", True)
                ' Pensions get no SourceRanks collection here, which is why Parent is set on
                ' SourceRanks further down only when it IsNot Nothing.
                If ObjectType <> "pension" Then
                    SourceRanks = New PlanItem("assignedsourcerank", True)
                End If
                ' Parent links are set only after all children exist, because the collection cases
                ' for these kinds do not assign Parent in the children's own constructors.
                Beneficiaries.Parent = Me
                Payins.Parent = Me
                Payouts.Parent = Me
                Transfers.Parent = Me
                Deposits.Parent = Me
                ParmChanges.Parent = Me
                If SourceRanks IsNot Nothing Then
                    SourceRanks.Parent = Me
                End If
                ' Account-type items show eight toolbar buttons, but only the first two texts and
                ' images are set here; their tooltips come from the per-type case in the second
                ' pass.
                ToolStripButtonShortText = True
                ToolStripButtonCount = 8
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditAccount36
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteAccount36
            ' Instruction items get a global stamp but no instructions. Their toolbar setup comes
            ' from their own case in the second pass, and assignedsourcerank items have no such
            ' case there.
            Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange", "assignedsourcerank"
                ObjectIDStamp = GLobalIdString()
                HasInstructions = False
                HasParent = True
        End Select
        ' Second pass: per-type settings. Account-type and instruction types were already matched
        ' above, so both passes apply to them, first pass first.
        Select Case ObjectType
            ' The summary is the only case here that sets HasParent to False, and it uses a fixed
            ' stamp instead of a global ID.
            Case "summary"
                ObjectIDStamp = "Summary"
                HasInstructions = False
                HasParent = False
                Title = "Plan Outline"
                IsMarried = True
                ModName = "Summary class module."
                ToolStripButtonShortText = False
            Case "annuity"
                SingleLifeAnnuityPolicy = True
                ToolTipText1 = "Edit This Annuity"
                ToolTipText2 = "Delete This Annuity"
            Case "account"
                ' Accounts start with TaxNormal on and TaxNormalLongTermRealizedGains off, and
                ' every realized-gain percentage starts at -1.
                TaxNormal = True
                TaxNormalLongTermRealizedGains = False
                RealizedGainPercentage = -1
                RealizedGainDividendPercentage = -1
                RealizedGainLongTermPercentage = -1
                RealizedGainTaxFreePercentage = -1
                RealizedGainTaxNormalPercentage = -1
                ToolTipText1 = "Edit This Account"
                ToolTipText2 = "Delete This Account"
            Case "insurance"
                StraightLifePolicy = True
                ToolTipText1 = "Edit This Insurance Policy"
                ToolTipText2 = "Delete This Insurance Policy"
            Case "ira"
                SingleLifeExpectancyPayoutOption = True
                RecalculationLifeExpectancyCalculation = True
                AllowEarlyWithdrawalsWithPenalty = True
                ToolTipText1 = "Edit This IRA Or Other Plan"
                ToolTipText2 = "Delete This IRA Or Other Plan"
            ' IndexRate starts at -1 and IndexContinues at True, while ContingentPayoutActivated
            ' starts off.
            Case "pension"
                ContingentPayoutActivated = False
                SingleLifeAnnuityPayoutOption = True
                IndexRate = -1
                IndexContinues = True
                ToolTipText1 = "Edit This Pension Or Other Income"
                ToolTipText2 = "Delete This Pension Or Other Income"
            ' Persons are not in either first-pass group, so their stamp, flags and recipient
            ' index are set here instead. They draw from the same LastRecipientIndex counter as
            ' account-type items.
            Case "person"
                LifeExpectancy = -1
                ExpensesReductionRate = -1
                ObjectIDStamp = GLobalIdString()
                HasInstructions = False
                HasParent = True
                LastRecipientIndex = LastRecipientIndex + 1
                RecipientIndex = LastRecipientIndex
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Person's Data"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditPerson36
                ToolTipText2 = "Delete This Person"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeletePerson36
            ' The params item uses a fixed stamp rather than a global ID, and Seed and Trials
            ' start at -1. Like account-type items it owns a ParmChanges collection and sets that
            ' child's Parent right after building it. Because the child is created with Item_ID
            ' parameterchange, it takes no ParametersCollection entry.
            Case "params"
                Title = "Plan Details"
                Seed = -1
                Trials = -1
                ObjectIDStamp = "Parameters"
                HasInstructions = True
                HasParent = True
                ParmChanges = New PlanItem("parameterchange", True)
                ParmChanges.Parent = Me
                ToolStripButtonShortText = False
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit Your Global Retirement Plan Parameters"
                ToolStripButtonText1 = "Edit Global Plan Parameters"
                ToolStripButtonImage1 = My.Resources.EditParameters36
                ToolTipText2 = "Add New Parameter Change Instruction"
                ToolStripButtonText2 = "Add New Parameter Change"
                ToolStripButtonImage2 = My.Resources.parameterchange36
            Case "planresults"
                Title = "Plan Overall Results"
                ' InitializeAllResults runs as part of construction, after the ID, sequence step
                ' and Parameters entry have been set.
                InitializeAllResults()
            ' Both results kinds share one title and the same two column headings.
            Case "montecarloresults", "decisionrulesresults"
                Title = "Monte Carlo Simulation"
                ResultsCount = 0
                HeadingCol1 = "Probability Is"
                HeadingCol2 = "That Estate Is More Than"
            Case "shortfallaccount"
                ModName = "ShortfallAccount class module."
            Case "plandescription"
                ObjectIDStamp = "PlanDescription"
            ' These instruction cases add only toolbar setup. Their stamp and HasParent came from
            ' the first pass, and their Parent is not set in this constructor.
            Case "beneficiary"
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Beneficiary Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditBeneficiary36
                ToolTipText2 = "Delete This Beneficiary Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteBeneficiary36
            Case "transfer"
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Transfer Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditTransfer36
                ToolTipText2 = "Delete This Transfer Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteTransfer36
            Case "deposit"
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Deposit Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditDeposit36
                ToolTipText2 = "Delete This Deposit Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteDeposit36
            Case "cost"
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Cost Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditCost36
                ToolTipText2 = "Delete This Cost Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteCost36
            Case "withdrawal"
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Withdrawal Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.EditWithdrawal36
                ToolTipText2 = "Delete This Withdrawal Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.DeleteWithdrawal36
            ' Every parameter change value starts at -1, including ParmChangeEffectiveYear.
            Case "parameterchange"
                ParmChangeEffectiveYear = -1
                ParmChangeEarningsRate = -1
                ParmChangeFederalIncomeTax = -1
                ParmChangeStateIncomeTax = -1
                ParmChangeCapitalGainsTax = -1
                ParmChangeInflationRate = -1
                ParmChangeLivingExpenseChangeDelta = -1
                ParmChangeLivingExpenseChangeFactor = -1
                ParmChangeLifeTimeGiftTaxExclusion = -1
                ParmChangeIndividualYearlyGiftTaxExclusion = -1
                ParmChangeUnifiedCreditTaxExemption = -1
                ParmChangeYearlyGiftExclusionIndexRate = -1
                ParmChangeUnifiedCreditExemptionIndexRate = -1
                ParmChangeExcessEstateTaxRate = -1
                ParmChangeExcessGiftTaxRate = -1
                ToolStripButtonShortText = True
                ToolStripButtonCount = 2
                ToolTipText1 = "Edit This Parameter Change Instruction"
                ToolStripButtonText1 = "Edit"
                ToolStripButtonImage1 = My.Resources.editparameterchange36
                ToolTipText2 = "Delete This Parameter Change Instruction"
                ToolStripButtonText2 = "Delete"
                ToolStripButtonImage2 = My.Resources.deleteparameterchange36
            ' Every collection kind has HasParent set. Only the top-level kinds, account through
            ' params, point Parent at Assets; the instruction kinds get their Parent from the item
            ' that builds them.
            Case "collection"
                HasParent = True
                HasInstructions = False
                ' A CollectionType that matches no case keeps only the HasParent and
                ' HasInstructions settings above.
                Select Case CollectionType
                    Case "account"
                        ObjectIDStamp = "Accounts"
                        Title = "Accounts"
                        HasParent = True
                        ' Assets is read at construction time, so this collection's Parent is
                        ' whatever Assets holds at that moment.
                        Parent = Assets
                        ModName = "Accounts class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Account"
                        ToolStripButtonText1 = "Add New Account"
                        ToolStripButtonImage1 = My.Resources.Account36
                    Case "annuity"
                        ObjectIDStamp = "Annuities"
                        Title = "Annuities"
                        HasParent = True
                        Parent = Assets
                        ModName = "Annuities class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Annuity"
                        ToolStripButtonText1 = "Add New Annuity"
                        ToolStripButtonImage1 = My.Resources.Account36
                    Case "insurance"
                        ObjectIDStamp = "Insurances"
                        Title = "Insurances"
                        HasParent = True
                        Parent = Assets
                        ModName = "Insurances class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Insurance Policy"
                        ToolStripButtonText1 = "Add New Insurance Policy"
                        ToolStripButtonImage1 = My.Resources.Account36
                    Case "ira"
                        ObjectIDStamp = "IRAs"
                        Title = "IRAs"
                        HasParent = True
                        Parent = Assets
                        ModName = "IRAs class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New IRA or Other Plan"
                        ToolStripButtonText1 = "Add New IRA or Other Plan"
                        ToolStripButtonImage1 = My.Resources.Account36
                    Case "pension"
                        ObjectIDStamp = "Pensions"
                        Title = "Pensions"
                        HasParent = True
                        Parent = Assets
                        ModName = "Pensions class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Pension or Other Income"
                        ToolStripButtonText1 = "Add New Pension or Other Income"
                        ToolStripButtonImage1 = My.Resources.Account36
                    Case "person"
                        ObjectIDStamp = "Persons"
                        Title = "Persons"
                        HasParent = True
                        Parent = Assets
                        ModName = "Persons class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Person"
                        ToolStripButtonText1 = "Add New Person"
                        ToolStripButtonImage1 = My.Resources.Person36
                    ' The params collection sets a button count of 1 but no button text, tooltip
                    ' or image.
                    Case "params"
                        ObjectIDStamp = "ParametersCollection"
                        Title = "ParametersCollection"
                        HasParent = True
                        Parent = Assets
                        ModName = "ParametersCollection class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                    Case "beneficiary"
                        ObjectIDStamp = "Beneficiaries"
                        Title = "Beneficiaries"
                        ModName = "Beneficiaries class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Beneficiary Instruction"
                        ToolStripButtonText1 = "Add New Beneficiary Instruction"
                        ToolStripButtonImage1 = My.Resources.Beneficiary36
                    Case "transfer"
                        ObjectIDStamp = "Transfers"
                        Title = "Transfers"
                        ModName = "Transfers class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Transfer Instruction"
                        ToolStripButtonText1 = "Add New Transfer Instruction"
                        ToolStripButtonImage1 = My.Resources.Transfer36
                    Case "deposit"
                        ObjectIDStamp = "Deposits"
                        Title = "Deposits"
                        ModName = "Deposits class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Deposit Instruction"
                        ToolStripButtonText1 = "Add New Deposit Instruction"
                        ToolStripButtonImage1 = My.Resources.Deposit36
                    Case "cost"
                        ObjectIDStamp = "Payins"
                        Title = "Payins"
                        ModName = "Payins class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Cost Instruction"
                        ToolStripButtonText1 = "Add New Cost Instruction"
                        ToolStripButtonImage1 = My.Resources.Cost36
                    Case "withdrawal"
                        ObjectIDStamp = "Payouts"
                        Title = "Payouts"
                        ModName = "Payouts class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Withdrawal Instruction"
                        ToolStripButtonText1 = "Add New Withdrawal Instruction"
                        ToolStripButtonImage1 = My.Resources.Withdrawal36
                    Case "parameterchange"
                        ObjectIDStamp = "Paramchanges"
                        Title = "Parmchanges"
                        ModName = "Parmchanges class module."
                        ToolStripButtonShortText = False
                        ToolStripButtonCount = 1
                        ToolTipText1 = "Add New Parameter Change Instruction"
                        ToolStripButtonText1 = "Add New Parameter Change"
                        ToolStripButtonImage1 = My.Resources.parameterchange36
                    ' The assignedsourcerank collection sets no toolbar fields at all.
                    Case "assignedsourcerank"
                        ObjectIDStamp = "AssignedSourceRanks"
                        Title = "AssignedSourceRanks"
                        ModName = "AssignedSourceRanks class module."
                End Select
        End Select
        ' AaTitle copies Title only after every branch has had its chance to set it. For types
        ' that never set Title, it copies whatever Title already held.
        AaTitle = Title
    End Sub

End Class
