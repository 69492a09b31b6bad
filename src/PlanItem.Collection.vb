' Manages the child items owned by a plan item and assembles a quick-start plan from the objects
' entered for one or two people. AddNewItem creates a child when none is passed, attaches it to
' this item and stores it in myCollection under a numeric string key that rises by one with each
' add. The Count, Item and Remove members read and change that same collection. FinishQuickPlan
' fills in titles and owners, drops quick-start objects that carry no amount, and then adds the
' normal account, rollover transfers and beneficiary instructions the remaining objects need. It
' relies on DecideObjectExistance and RemoveQuickBuildObject setting the caller's reference to
' Nothing, so later Is Nothing checks see which objects were dropped.
Option Explicit On

Partial Friend Class PlanItem
    Implements IComparable

    '
    'Any Plan object can have "Parameters" as an attribute.
    '----- This enables the program to group related parameters and changes in parameters at a future date.
    '
    'Used for debugging -- Now implemented
    '
    'Used in collections to mark that an object is below another object in the object tree
    '
    '
    '
    '
    ' ** Use Existing Plan Item Public Routines (next part) to access and add to object collections
    '    Do not directly reference members of the myCollection object
    '
    Public Function AddNewItem(Optional ByRef myObject As PlanItem = Nothing) As PlanItem
        '
        Select Case CollectionType
            ' A params collection holds at most one item, and it gets only a parent and a key,
            ' with no ID, title or tree sequence.
            Case "params"
                Try
                    ' The first call makes the single parameters object, or adopts the one passed
                    ' in; any later call either returns it or fails.
                    If myCollection.Count = 0 Then
                        If myObject Is Nothing Then
                            myObject = New PlanItem("params", False)
                        End If
                        myObject.HasParent = True
                        myObject.Parent = Me
                        KeyValue += 1
                        myObject.Key = CStr(KeyValue)
                        myCollection.Add(myObject, CStr(KeyValue))
                        Return myObject
                    Else
                        If myObject Is Nothing Then
                            ' Collection indexes start at 1, so this returns the existing
                            ' parameters object.
                            Return myCollection.Item(1)
                        Else
                            ' This exception is raised inside the Try, so the Catch below catches
                            ' it and throws a new one in its place.
                            Throw New ForecasterException("Forecaster program tried to create a 2nd parameter object in " & ModName)
                        End If
                    End If
                Catch ex As Exception
                    Throw New ForecasterException("Error was generated in " & ModName & Chr(13) & Err.Description)
                End Try
                '
            Case "assetcollection"
                ' No object is created in this branch, so a caller must pass one in; with Nothing
                ' the next line fails.
                myObject.HasParent = True
                myObject.Parent = Summary
                KeyValue += 1
                myObject.Key = CStr(KeyValue)
                ' This overwrites the Summary parent set just above, so the item ends with this
                ' collection owner as its parent.
                myObject.Parent = Me
                myCollection.Add(myObject, CStr(KeyValue))
                Return myObject
                '
            Case Else
                ' Any failure in this block, including a duplicate key on Add, is rethrown as a
                ' ForecasterException naming this module.
                Try
                    '
                    Select Case CollectionType
                        Case "account"
                            ' Each branch builds a new item of the same type as the collection
                            ' only when the caller passed none; a supplied object is kept as
                            ' given.
                            If myObject Is Nothing Then
                                myObject = New PlanItem("account", False)
                            End If
                        Case "annuity"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("annuity", False)
                            End If
                        Case "insurance"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("insurance", False)
                            End If
                        Case "ira"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("ira", False)
                            End If
                        Case "pension"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("pension", False)
                            End If
                        Case "person"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("person", False)
                            End If
                        Case "beneficiary"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("beneficiary", False)
                            End If
                        Case "transfer"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("transfer", False)
                            End If
                        Case "deposit"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("deposit", False)
                            End If
                        Case "cost"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("cost", False)
                            End If
                        Case "withdrawal"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("withdrawal", False)
                            End If
                        Case "parameterchange"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("parameterchange", False)
                            End If
                        Case "assignedsourcerank"
                            If myObject Is Nothing Then
                                myObject = New PlanItem("assignedsourcerank", False)
                            End If
                    End Select
                    '
                    myObject.HasParent = True
                    myObject.Parent = Me
                    myObject.ParentTitle = Me.Title
                    ' The counter drops before it is assigned, so each item added by this path
                    ' gets an ID one lower than the one before.
                    mLastId -= 1
                    myObject.MyID = mLastId
                    ' Keys come from an incrementing counter: if KeyValue is 3, the new item is
                    ' stored under "4". Removing items does not lower the counter, so old keys are
                    ' not reused.
                    KeyValue += 1
                    myObject.Key = CStr(KeyValue)
                    ' The owner's sequence moves up by 10 and the child takes the new value.
                    ' Starting from 0, three adds give 10, 20 and 30, which leaves gaps for items
                    ' placed in between later.
                    TreeviewSequence += 10
                    myObject.TreeviewSequence = TreeviewSequence
                    myCollection.Add(myObject, CStr(KeyValue))
                    Select Case CollectionType
                        Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                            ' The new item's parent is this item, so this adds the grandparent's
                            ' stamp to this item's stamp. If the stamps were "A" and "B", the
                            ' result is "AB", and a later add finds "B" already there and leaves
                            ' it unchanged.
                            If InStr(myObject.Parent.ObjectIDStamp, myObject.Parent.Parent.ObjectIDStamp) = 0 Then
                                myObject.Parent.ObjectIDStamp &= myObject.Parent.Parent.ObjectIDStamp
                            End If
                        Case Else
                    End Select
                    Return myObject
                Catch ex As Exception
                    ' This reports ex.Message, while the params branch reports Err.Description.
                    Throw New ForecasterException("Error was generated in " & ModName & Chr(13) & ex.Message)
                End Try
                '
        End Select
        '
    End Function
    '
    Public Sub Clear()
        '
        myCollection.Clear()
        '
    End Sub
    '
    Public ReadOnly Property theCollection() As Collection
        Get
            '
            Return myCollection
            '
        End Get
    End Property
    '
    Public ReadOnly Property Count() As Integer
        Get
            '
            Return myCollection.Count
            '
        End Get
    End Property
    '
    Public Function Item(ByVal Key As String) As PlanItem
        '
        Return myCollection.Item(Key)
        '
    End Function
    '
    Public Function Item(ByVal Index As Integer) As PlanItem
        '
        Return myCollection.Item(Index)
        '
    End Function
    '
    Public Sub Remove(ByVal Key As String)
        '
        myCollection.Remove(Key)
        '
    End Sub
    '
    Public Sub Remove(ByVal Index As Integer)
        '
        myCollection.Remove(Index)
        '
    End Sub
    '
    '---------------------------------------- PARAMETER FOR FINDING AMOUNT PAID BY GRANTOR TO MANAGE FUND FOR RECIPIENT parameter(i)
    '---------------------------------------- PARAMETER FOR FINDING TOTAL PREMIUM PAID BY DONOR FOR BENEFIT OF BENEFICIARY INDEX ParameterIndex
    '
    Public Sub ClearTheCumulativeYearlyPremiumPaymentGifts(ByVal RecipientIndex As Integer)
        '
        MyCumulativeYearlyPremiumPaymentGifts(RecipientIndex) = 0
        '
    End Sub
    '
    Public Sub ClearTheCumulativeYearlyGiftBequests(ByVal RecipientIndex As Integer)
        '
        MyCumulativeYearlyGiftBequests(RecipientIndex) = 0
        '
    End Sub
    '
    Public Function GetTheCumulativeYearlyPremiumPaymentGifts(ByVal RecipientIndex As Integer) As Decimal
        '
        Return MyCumulativeYearlyPremiumPaymentGifts(RecipientIndex)
        '
    End Function
    '
    Public Function GetTheCumulativeYearlyGiftBequests(ByVal RecipientIndex As Integer) As Decimal
        '
        Return MyCumulativeYearlyGiftBequests(RecipientIndex)
        '
    End Function
    '
    Public Sub AddToCumulativeYearlyPremiumPaymentGifts(ByVal RecipientIndex As Integer, ByVal Amount As Decimal)
        '
        MyCumulativeYearlyPremiumPaymentGifts(RecipientIndex) += Amount
        '
    End Sub
    '
    Public Sub AddToCumulativeYearlyGiftBequests(ByVal RecipientIndex As Integer, ByVal Amount As Decimal)
        '
        MyCumulativeYearlyGiftBequests(RecipientIndex) += Amount
        '
    End Sub
    '
    Public Sub DimensionCumulativeYearlyPremiumPaymentGifts(ByVal UpperBound As Integer)
        '
        ReDim MyCumulativeYearlyPremiumPaymentGifts(UpperBound)
        '
    End Sub
    '
    Public Sub DimensionCumulativeYearlyGiftBequests(ByVal UpperBound As Integer)
        '
        ReDim MyCumulativeYearlyGiftBequests(UpperBound)
        '
    End Sub
    '
    Public Sub FinishQuickPlan()
        ' The quick-start title is built only when no title was entered. For persons titled Ann
        ' and Bob, a married plan gets "Quick Start Forecaster Plan For Ann And Bob".
        If Me.Parameters.Title.Length = 0 Then
            Me.Parameters.Title = "Quick Start Forecaster Plan For " & Person1.Title
            If Me.IsMarried Then
                Me.Parameters.Title &= " And " & Person2.Title
            End If
        End If
        '
        '- Set initial and current owner for single-owner object
        NormalAccount.InitialOwner = Me.Person1.Title
        ' Owners must be set before the removal steps below, because those steps may set some of
        ' these references to Nothing.
        CostAccount.InitialOwner = Me.Person1.Title
        NormalAccount.Owner = Me.Person1.Title
        CostAccount.Owner = Me.Person1.Title
        NormalIra1Account.Owner = Me.Person1.Title
        RothIra1Account.Owner = Me.Person1.Title
        a401k1Account.Owner = Me.Person1.Title
        PensionSS1Account.Owner = Me.Person1.Title 'presetting the owner, will be used as PensionSS1Account.Participants(1) unless PensionSS1Account.Participants(1).Title has been set to somebody else
        Pension1Account.Owner = Me.Person1.Title
        '
        NormalIra1Account.Title = Me.Person1.Title & " IRA"
        RothIra1Account.Title = Me.Person1.Title & " Roth IRA"
        a401k1Account.Title = Me.Person1.Title & " 401(k)"
        PensionSS1Account.Title = Me.Person1.Title & " Social Security"
        Pension1Account.Title = Me.Person1.Title & " Pension"
        '
        '- Set initial and current co-owners for two-owner object
        If Me.IsMarried Then
            ' The Person2 objects are filled in only for a married plan. For a single plan, the
            ' spouse accounts are removed further down by DecideObjectExistance.
            NormalAccount.InitialJointOwner = Me.Person2.Title
            CostAccount.InitialJointOwner = Me.Person2.Title
            NormalAccount.JointOwner = Me.Person2.Title
            CostAccount.JointOwner = Me.Person2.Title
            NormalIra2Account.Owner = Me.Person2.Title
            RothIra2Account.Owner = Me.Person2.Title
            a401k2Account.Owner = Me.Person2.Title
            PensionSS2Account.Owner = Me.Person2.Title 'presetting the owner, will be used as PensionSS1Account.Participants(2) unless PensionSS1Account.Participants(2).Title has been set to somebody else
            Pension2Account.Owner = Me.Person2.Title
            '
            NormalIra2Account.Title = Me.Person2.Title & " IRA"
            RothIra2Account.Title = Me.Person2.Title & " Roth IRA"
            a401k2Account.Title = Me.Person2.Title & " 401(k)"
            PensionSS2Account.Title = Me.Person2.Title & " Social Security"
            Pension2Account.Title = Me.Person2.Title & " Pension"
        End If
        '
        '----------------------------------- Remove non-existing Quick Start Objects, set defaults for others
        If PensionSS1Account.ContingentAnnuitantLifeAnnuityAmount <= 0 Then
            RemoveQuickBuildObject(PensionSS1Account)
        Else
            PensionSS1Account.PensionStartYear = CShort(Me.Person1.BirthDate.Year + 65)
        End If
        If PensionSS2Account.ContingentAnnuitantLifeAnnuityAmount <= 0 Then
            RemoveQuickBuildObject(PensionSS2Account)
        Else
            PensionSS2Account.PensionStartYear = CShort(Me.Person2.BirthDate.Year + 65)
        End If
        If Pension1Account.SingleLifeAnnuityAmount <= 0 Then
            RemoveQuickBuildObject(Pension1Account)
        Else
            Pension1Account.PensionStartYear = CShort(Me.Person1.BirthDate.Year + 65)
        End If
        If Pension2Account.SingleLifeAnnuityAmount <= 0 Then
            RemoveQuickBuildObject(Pension2Account)
        Else
            Pension2Account.PensionStartYear = CShort(Me.Person2.BirthDate.Year + 65)
        End If
        ' A cost with no pay-in amount removes both its instruction and the account that holds the
        ' cost.
        If CostInstruction.PayinAmount <= 0 Then '- cost object
            RemoveQuickBuildObject(CostInstruction)
            RemoveQuickBuildObject(CostAccount)
        Else
            ' Costs start paying in when the plan payout starts.
            CostInstruction.PayinStartYear = Me.Parameters.PlanPayoutStartYear
        End If
        '
        ' ---------------------------------- Delete Possibly Non-Existing Normal Account Objects
        '- Normal Accounts: Always exist for normal accounts.  If an initial savings deposit was specified then delete the Deposit Instruction object if it is not accurate
        DecideObjectExistance(NormalAccount, Me.Deposit1Instruction, False, Me.Deposit2Instruction)
        '- Delete any nonexistant tax-deferred accounts
        DecideObjectExistance(NormalIra1Account, DepositNormalIra1Instruction)
        ' With True, each second-person account is removed for a single plan, whatever its balance
        ' or deposits.
        DecideObjectExistance(NormalIra2Account, DepositNormalIra2Instruction, True)
        DecideObjectExistance(RothIra1Account, DepositRothIra1Instruction)
        DecideObjectExistance(RothIra2Account, DepositRothIra2Instruction, True)
        DecideObjectExistance(a401k1Account, Deposit401k1Instruction)
        DecideObjectExistance(a401k2Account, Deposit401k2Instruction, True)
        '
        ' ----------------------------------------Normal income can be deposited in the regular account
        If Me.NormalAccount Is Nothing Then
            Me.NormalAccount = Accounts.AddNewItem()
            NormalAccount.Title = "Tax-Normal Asset Account"
            NormalAccount.WithdrawalsForPlanPayoutAreUnrestricted = True
            NormalAccount.Description = "This account receives surplus funds from IRA distributions, pensions, and other income."
            NormalAccount.InitialOwner = Person1.Title
            NormalAccount.Owner = Person1.Title
            If Me.IsMarried Then
                NormalAccount.InitialJointOwner = Me.Person2.Title
                NormalAccount.JointOwner = Me.Person2.Title
            End If
        End If
        ' The surplus destination is stored by title, so it must be set after the normal account
        ' is sure to exist and has its final title.
        Me.Parameters.SurplusPayoutDestinationTitle = Me.NormalAccount.Title
        '
        '----------------------------------------- Build IRA(s) for 401(k) Plan(s)
        If a401k1Account Is Nothing = False Then
            If NormalIra1Account Is Nothing Then
                NormalIra1Account = IRAs.AddNewItem()
                NormalIra1Account.Title = "Your IRA"
                NormalIra1Account.Owner = Person1.Title
                NormalIra1Account.Description = "Created to receive 401(k) rollover"
            End If
            ' The rollover transfer happens in the year the owner turns 65 and lasts one year. Its
            ' destination is named by the IRA's title, so the title must be set before this.
            Transfer401k1Instruction = a401k1Account.Transfers.AddNewItem()
            Transfer401k1Instruction.DestinationTitle = NormalIra1Account.Title
            Transfer401k1Instruction.TransferPercent = 1
            Transfer401k1Instruction.TransferStartYear = CShort(Me.Person1.BirthDate.Year + 65)
            Transfer401k1Instruction.TransferPeriodYears = 1
            Transfer401k1Instruction.Description = "Direct rollover to your IRA"
        End If
        ' The spouse's 401(k) rollover is handled only for a married plan, in the same way as the
        ' first person's, using Person2's birth year.
        If Me.IsMarried Then
            If a401k2Account Is Nothing = False Then
                If NormalIra2Account Is Nothing Then
                    NormalIra2Account = IRAs.AddNewItem()
                    NormalIra2Account.Title = "Spouse IRA"
                    NormalIra2Account.Owner = Me.Person2.Title
                    NormalIra2Account.Description = "Created to receive 401(k) rollover"
                End If
                Transfer401k2Instruction = a401k2Account.Transfers.AddNewItem()
                Transfer401k2Instruction.DestinationTitle = NormalIra2Account.Title
                Transfer401k2Instruction.TransferPercent = 1
                Transfer401k2Instruction.TransferStartYear = CShort(Me.Person2.BirthDate.Year + 65)
                Transfer401k2Instruction.TransferPeriodYears = 1
                Transfer401k2Instruction.Description = "Direct rollover to spouse IRA"
            End If
        End If
        '
        '--------------------------------- Transfer IRA to the survivor: If there are two co-owners, then direct each owner's Normal-IRA account (if any) to the other owner's IRA account
        '       when first owner dies, and each owner's Roth-IRA account (if any) to the other owner's IRA (or if already established the normal account) account when second owner dies
        If Me.IsMarried Then
            ' The person expected to die first is found by comparing birth year plus life
            ' expectancy. If Person1 is born 5 years before Person2 and expects 85 years against
            ' 82, Person1's end year is 2 years earlier, so Person1's IRA names Person2's IRA.
            ' When the two end years are equal, neither branch runs and no beneficiary
            ' instructions are added.
            If Year(Me.Person1.BirthDate) + Me.Person1.LifeExpectancy < Year(Me.Person2.BirthDate) + Me.Person2.LifeExpectancy Then
                If Me.NormalIra1Account Is Nothing = False Then
                    ' When the survivor has no IRA, one is created so that the first person's IRA
                    ' has a beneficiary account to name.
                    If NormalIra2Account Is Nothing Then
                        NormalIra2Account = IRAs.AddNewItem()
                        NormalIra2Account.Title = Me.Person2.Title & " IRA"
                        NormalIra2Account.Owner = Person2.Title
                        NormalIra2Account.Description = "Created to receive beneficiary rollover from " & Person1.Title & "'s IRA"
                    End If
                    Me.BeneficiaryNormalIra1Instruction = Me.NormalIra1Account.Beneficiaries.AddNewItem()
                    Me.BeneficiaryNormalIra1Instruction.BeneficiaryName = Me.NormalIra2Account.Title
                    Me.BeneficiaryNormalIra1Instruction.BeneficiaryPercent = 1
                    Me.BeneficiaryNormalIra1Instruction.Description = "Establishes " & Me.NormalIra2Account.Title & " as IRA beneficiary"
                End If
                If RothIra1Account Is Nothing = False Then
                    ' A Roth IRA names the normal account as its beneficiary, not the survivor's
                    ' IRA.
                    Me.BeneficiaryRothIra1Instruction = Me.RothIra1Account.Beneficiaries.AddNewItem()
                    Me.BeneficiaryRothIra1Instruction.BeneficiaryName = Me.NormalAccount.Title
                    Me.BeneficiaryRothIra1Instruction.BeneficiaryPercent = 1
                    Me.BeneficiaryRothIra1Instruction.Description = "Establishes " & Me.NormalAccount.Title & " as Roth IRA beneficiary"
                End If
            ElseIf Year(Me.Person1.BirthDate) + Me.Person1.LifeExpectancy > Year(Me.Person2.BirthDate) + Me.Person2.LifeExpectancy Then
                If Me.NormalIra2Account Is Nothing = False Then
                    If NormalIra1Account Is Nothing Then
                        NormalIra1Account = IRAs.AddNewItem()
                        NormalIra1Account.Title = Me.Person1.Title & " IRA"
                        NormalIra1Account.Owner = Person1.Title
                        NormalIra1Account.Description = "Created to receive beneficiary rollover from " & Person2.Title & "'s IRA"
                    End If
                    Me.BeneficiaryNormalIra2Instruction = Me.NormalIra2Account.Beneficiaries.AddNewItem()
                    Me.BeneficiaryNormalIra2Instruction.BeneficiaryName = Me.NormalIra1Account.Title
                    Me.BeneficiaryNormalIra2Instruction.BeneficiaryPercent = 1
                    Me.BeneficiaryNormalIra2Instruction.Description = "Establishes " & Me.NormalIra1Account.Title & " as IRA beneficiary"
                End If
                If Me.RothIra2Account Is Nothing = False Then
                    Me.BeneficiaryRothIra2Instruction = Me.RothIra2Account.Beneficiaries.AddNewItem()
                    Me.BeneficiaryRothIra2Instruction.BeneficiaryName = Me.NormalAccount.Title
                    Me.BeneficiaryRothIra2Instruction.BeneficiaryPercent = 1
                    Me.BeneficiaryRothIra2Instruction.Description = "Establishes " & Me.NormalAccount.Title & " as Roth IRA beneficiary"
                End If
            End If
        Else
            ' For a single plan the second person object is removed, and Me.Person2 is left as
            ' Nothing.
            RemoveQuickBuildObject(Me.Person2)
        End If
    End Sub
    ''' <summary>
    ''' Decides whether a quick-start account and its deposit instructions are kept. Each deposit
    ''' instruction with no positive amount is removed. Kept deposits get their start years and
    ''' periods, and their amounts are added to DepositAmt. The account survives only if it has a
    ''' starting value or a kept deposit, and a spouse account also needs a married plan. All
    ''' removals go through ByRef parameters, so the caller's fields become Nothing.
    ''' </summary>
    Private Sub DecideObjectExistance( _
            ByRef Account As PlanItem, _
            ByRef DepositSeriesInstruction As PlanItem, _
            Optional ByVal SpouseAccount As Boolean = False, _
            Optional ByRef DepositOnceInstruction As PlanItem = Nothing)
        '
        Dim DepositAmt As Decimal = 0
        '
        If DepositSeriesInstruction Is Nothing = False Then
            ' A removed deposit adds nothing to DepositAmt, so it cannot keep the account alive.
            If DepositSeriesInstruction.DepositAmount <= 0 Then
                RemoveQuickBuildObject(DepositSeriesInstruction)
            Else
                DepositAmt += DepositSeriesInstruction.DepositAmount
                ' Recurring deposits begin in the current year.
                DepositSeriesInstruction.DepositStartYear = CShort(Year(Now()))
                ' Deposits into an IRA run until the owner reaches 65. If that is 11 years from
                ' now, the period is 11, and SpouseAccount picks Person2's birth date instead of
                ' Person1's.
                If Account.ObjectType = "ira" Then
                    If SpouseAccount = False Then
                        DepositSeriesInstruction.DepositPeriodYears = _
                            CShort(Me.Person1.BirthDate.Year + 65 - Year(Now()))
                    ElseIf SpouseAccount = True Then
                        DepositSeriesInstruction.DepositPeriodYears = _
                            CShort(Me.Person2.BirthDate.Year + 65 - Year(Now()))
                    End If
                Else
                    ' Deposits into other accounts run until the plan payout start year. If payout
                    ' starts 8 years from now, the period is 8.
                    DepositSeriesInstruction.DepositPeriodYears = CShort(Me.Parameters.PlanPayoutStartYear - Year(Now()))
                End If
            End If
        End If
        If DepositOnceInstruction Is Nothing = False Then
            ' The one-time deposit follows the same rule: with no positive amount it is removed;
            ' otherwise its amount counts toward keeping the account.
            If DepositOnceInstruction.DepositAmount <= 0 Then
                RemoveQuickBuildObject(DepositOnceInstruction)
            Else
                DepositAmt += DepositOnceInstruction.DepositAmount
                ' A one-time deposit with no start year is placed three years after plan payout
                ' starts.
                If DepositOnceInstruction.DepositStartYear <= 0 Then
                    DepositOnceInstruction.DepositStartYear = CShort(Me.Parameters.PlanPayoutStartYear + 3)
                End If
            End If
        End If
        '
        If SpouseAccount = True Then
            ' In a single plan a spouse account is removed even if it has a value or deposits. The
            ' early exit skips the value check, which would otherwise act on a reference that is
            ' now Nothing.
            If Me.IsMarried = False Then
                RemoveQuickBuildObject(Account)
                Exit Sub
            End If
        End If
        '
        If Account.StartingValue > 0 Or DepositAmt > 0 Then
        Else
            RemoveQuickBuildObject(Account)
        End If
    End Sub
    ''' <summary>
    ''' ByRef lets this set the caller's own variable to Nothing after RemoveThisObject.
    ''' FinishQuickPlan depends on that to know which objects still exist.
    ''' </summary>
    Private Sub RemoveQuickBuildObject(ByRef ThisObject As PlanItem)
        RemoveThisObject(ThisObject)
        ThisObject = Nothing
    End Sub
End Class
