''' <summary>
''' Keeps the plan's shared object tree in module fields: one PlanItem collection each for persons,
''' annuities, accounts, insurances, IRAs and pensions, plus a parameters collection, all nested
''' under Assets by CreateStaticObjects. RemoveAllObjects clears every collection and each item's
''' instruction sub-collections, then rebuilds empty ones, so the fields are set again after a
''' reset. Lookups such as ReturnNamedObject, TitleIsUnique and IsVirginPlan read these fields.
''' ReturnOwnerDetailObject follows owner names through ReturnNamedObject to a person, a third party
''' or an irrevocable trust, and caches the result on the subject. The validation functions return a
''' message string that is empty when the input passes.
''' </summary>
Module ObjectRoutines

    Friend DialogFormProgress As FormProgress
    Friend DialogFormDataEntry As FormDataEntry
    Friend MDIChildOutline As FormOutline
    ''' <summary>
    ''' Summary, Assets and the six asset collections are rebuilt by CreateStaticObjects.
    ''' ReturnNamedObject hands back PlanResults and MonteCarloResults for the result-view titles.
    ''' </summary>
    Friend PlanResults, MonteCarloResults, MarketSimResults, Summary, Assets, Persons, Accounts, Annuities, Insurances, IRAs, Pensions As PlanItem
    ''' <summary>
    ''' Parameters is the single item created inside ParametersCollection. IsVirginPlan reads it as
    ''' Item(1).
    ''' </summary>
    Public ParametersCollection, Parameters As PlanItem

    ''' <summary>
    ''' Returns True for Nothing or a string shorter than six characters. Otherwise the first three
    ''' dot-separated parts must be integers, and the first part that differs decides. E.g. "3.1.7"
    ''' against 3, 1, 8 returns True: 3 and 1 are equal, and 7 is below 8.
    ''' </summary>
    Public Function FileVersionBeforeSpecifiedVersion(ByVal VersionString As String, ByVal Major As Integer, ByVal Minor As Integer,
                                                      ByVal Build As Integer) As Boolean
        Dim VerArray() As String

        If VersionString Is Nothing Then Return True
        ' The length test comes before the split, so a short string such as "3.1" never reaches
        ' the indexing of three parts.
        If VersionString.Length < 6 Then Return True
        VerArray = Split(VersionString, ".")
        If CInt(VerArray(0)) > Major Then Return False
        If CInt(VerArray(0)) < Major Then Return True
        If CInt(VerArray(1)) > Minor Then Return False
        If CInt(VerArray(1)) < Minor Then Return True
        ' An equal build counts as not before: "3.1.8" against 3, 1, 8 returns False.
        If CInt(VerArray(2)) >= Build Then Return False

        Return True
    End Function

    Public Function FileSavedInLaterVersion(ByVal FileSavedVersionString As String) As Boolean
        Dim VerArray() As String
        Dim CurrVerArray() As String

        If FileSavedVersionString Is Nothing Then Return False
        VerArray = Split(FileSavedVersionString, ".")
        CurrVerArray = Split(Globals.FullVersionCaption, ".")
        If CInt(VerArray(0)) > CInt(CurrVerArray(0)) Then Return True
        If CInt(VerArray(0)) < CInt(CurrVerArray(0)) Then Return False
        If CInt(VerArray(1)) > CInt(CurrVerArray(1)) Then Return True
        If CInt(VerArray(1)) < CInt(CurrVerArray(1)) Then Return False
        If CInt(VerArray(2)) > CInt(CurrVerArray(2)) Then Return True
        If CInt(VerArray(2)) < CInt(CurrVerArray(2)) Then Return False
        If CInt(VerArray(3)) > CInt(CurrVerArray(3)) Then Return True

        Return False
    End Function

    ''' <summary>
    ''' Runs the checks in a fixed order and returns the first message it gets. The order is: a
    ''' withdrawal or transfer from an account that bars withdrawals, then such an account that
    ''' still has transfers or payouts, then percentages that add up to over 100%. When all of these
    ''' pass, the result of ProcessAllParameterChangeInstructions is returned.
    ''' </summary>
    Public Function TestForInvalidInstructions(ByVal DataEntryObject As PlanItem) As String
        Dim Temp As String
        Dim myCollection As PlanItem

        Temp = ""
        Try
            If DataEntryObject.ObjectType = "transfer" OrElse
                DataEntryObject.ObjectType = "withdrawal" Then
                ' The flag and the title in the message come from the instruction's grandparent,
                ' which is the object the funds are taken from.
                If DataEntryObject.Parent.Parent.WithdrawalsForPlanPayoutNotAllowed Then
                    Temp =
                        "You have mistakenly specified a " & DataEntryObject.ObjectType & " from " & DataEntryObject.Parent.Parent.Title &
                        " but withdrawals from this account are specified by you as not allowed." & vbNewLine & "Please correct."
                    Return Temp
                End If
            End If

            If DataEntryObject.ObjectType = "account" AndAlso
            DataEntryObject.WithdrawalsForPlanPayoutNotAllowed Then
                myCollection = DataEntryObject
                ' The flag counts as contradicted only when the account's own Transfers or Payouts
                ' collection holds at least one item.
                If myCollection.Transfers.Count > 0 OrElse myCollection.Payouts.Count > 0 Then
                    Temp = "You have mistakenly specified " & DataEntryObject.Title & " as withdrawals not allowed, but there are instructions that remove funds." _
                        & vbNewLine & "Please correct."
                    Return Temp
                End If
            End If

            If DataEntryObject.ObjectType = "transfer" OrElse
                DataEntryObject.ObjectType = "withdrawal" OrElse DataEntryObject.ObjectType = "beneficiary" Then
                Temp = TestSumOfPercentages(DataEntryObject)
                If Temp.Length > 0 Then Return Temp
            End If
            ' Reached only when every earlier check returned nothing. Whatever this call returns
            ' becomes the result.
            Temp = ProcessAllParameterChangeInstructions(DataEntryObject)
            Return Temp
        Catch Exception As Exception
            ExceptionManager.Publish(Exception)
            MyMsgBox(Exception.Message & vbNewLine & vbNewLine & "1. TestForInvalidInstructions", vbExclamation, "Forecaster", MessageBoxButtons.OK)
            Temp = ""
        End Try

        Return Temp
    End Function

    ''' <summary>
    ''' Adds up the percentages of every item in the instruction's parent collection that is not
    ''' marked IgnoreNow. A total above 1 (that is, 100%) gives a message. Transfers and withdrawals
    ''' are summed only over items with the same start year as this one, while beneficiaries are
    ''' summed over all items. For example, two withdrawals with the same start year at 0.6 and 0.5
    ''' give 1.1, which produces the message.
    ''' </summary>
    Public Function TestSumOfPercentages(ByVal DataEntryObject As PlanItem) As String
        Dim myCollection As PlanItem

        Dim Temp As String = ""
        Dim SumOfPercentages As Decimal = 0
        Dim InstructionDescription As String = ""
        Dim StartYear As Integer = 0

        With DataEntryObject
            Select Case .ObjectType
                Case "transfer"
                    ' An instruction with a zero or negative percent skips the sum, so the total
                    ' stays 0 and "" is returned.
                    If .TransferPercent > 0 Then
                        StartYear = DataEntryObject.TransferStartYear
                        For Each myCollection In .Parent.theCollection
                            If Not myCollection.IgnoreNow Then
                                If myCollection.TransferStartYear = StartYear Then
                                    SumOfPercentages += myCollection.TransferPercent
                                End If
                            End If
                        Next
                        InstructionDescription = "transfer"
                    End If

                Case "withdrawal"
                    If .PayoutPercent > 0 Then
                        StartYear = DataEntryObject.PayoutStartYear
                        For Each myCollection In .Parent.theCollection
                            If Not myCollection.IgnoreNow Then
                                If myCollection.PayoutStartYear = StartYear Then
                                    SumOfPercentages += myCollection.PayoutPercent
                                End If
                            End If
                        Next
                        InstructionDescription = "withdrawal"
                    End If

                Case "beneficiary"
                    If .BeneficiaryPercent > 0 Then
                        For Each myCollection In .Parent.theCollection
                            If Not myCollection.IgnoreNow Then
                                SumOfPercentages += myCollection.BeneficiaryPercent
                            End If
                        Next
                        InstructionDescription = "beneficiary"
                    End If

            End Select
        End With
        ' The test is strictly greater, so percentages that sum to exactly 1 pass.
        If SumOfPercentages > 1 Then
            ' The account title comes from the grandparent of the last item visited in the loop,
            ' which shares the instruction's parent.
            Temp = "You have mistakenly specified " & InstructionDescription & " percentage amounts from " & myCollection.Parent.Parent.Title
            If myCollection.ObjectType = "transfer" OrElse myCollection.ObjectType = "withdrawal" Then
                Temp = Temp & " in the year " & StartYear
            End If
            Temp = Temp & " that add up to over 100%. Check each instruction's percentage."
        End If

        Return Temp
    End Function

    ''' <summary>
    ''' Stops at the first collection holding an item with a positive specific SD. Persons and
    ''' pensions are not searched.
    ''' </summary>
    Public Function TestAllForSpecificSDForAccountROI() As Boolean

        If TestForSpecificSDForAccountROI(ObjectRoutines.Annuities) Then Return True
        If TestForSpecificSDForAccountROI(ObjectRoutines.Accounts) Then Return True
        If TestForSpecificSDForAccountROI(ObjectRoutines.IRAs) Then Return True
        If TestForSpecificSDForAccountROI(ObjectRoutines.Insurances) Then Return True

        Return False
    End Function

    Private Function TestForSpecificSDForAccountROI(ByVal myCollection As PlanItem) As Boolean
        Dim myObject As PlanItem
        For Each myObject In myCollection.theCollection
            If myObject.SpecificSDForThisAccountROI > 0 Then
                Return True
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' Visits each item, and for non-collection items also their five instruction sub-collections,
    ''' without changing anything. With no argument it uses Accounts. Because the parameter is
    ''' ByRef, a caller's variable passed as Nothing is set to Accounts.
    ''' </summary>
    Public Sub TestCollectionObjects(Optional ByRef Collection1 As PlanItem = Nothing)

        Dim DebugObject, Collection2, ChildObject As PlanItem

        If Collection1 Is Nothing Then
            Collection1 = Accounts
        End If
        If Collection1.ObjectType = "collection" Then
            For Each DebugObject In Collection1.theCollection
            Next

        Else   'this is an individual plan item
            For Each DebugObject In Collection1.theCollection
                Collection2 = DebugObject.Beneficiaries
                For Each ChildObject In Collection2.theCollection
                Next
                Collection2 = DebugObject.Payins
                For Each ChildObject In Collection2.theCollection
                Next
                Collection2 = DebugObject.Payouts
                For Each ChildObject In Collection2.theCollection
                Next
                Collection2 = DebugObject.Transfers
                For Each ChildObject In Collection2.theCollection
                Next
                Collection2 = DebugObject.Deposits
                For Each ChildObject In Collection2.theCollection
                Next
                DebugObject = Nothing
            Next
        End If

    End Sub

    ''' <summary>
    ''' The collections are created first and then added to Assets, so Assets holds the same objects
    ''' as the fields. TitleIsUnique walks Assets two levels deep, so any collection not added here
    ''' would be left out of title checks. Parameters is the first item added to
    ''' ParametersCollection.
    ''' </summary>
    Private Sub CreateStaticObjects()

        'create static collections
        ParametersCollection = New PlanItem("params", True)
        Parameters = ParametersCollection.AddNewItem(Nothing)
        Summary = New PlanItem("summary", False)
        Assets = New PlanItem("assetcollection", True)
        Persons = New PlanItem("person", True)
        Annuities = New PlanItem("annuity", True)
        Accounts = New PlanItem("account", True)
        Insurances = New PlanItem("insurance", True)
        IRAs = New PlanItem("ira", True)
        Pensions = New PlanItem("pension", True)

        'establish top-level collections
        Assets.AddNewItem(Persons)
        Assets.AddNewItem(Annuities)
        Assets.AddNewItem(Accounts)
        Assets.AddNewItem(Insurances)
        Assets.AddNewItem(IRAs)
        Assets.AddNewItem(Pensions)
        Assets.AddNewItem(ParametersCollection)

    End Sub

    ''' <summary>
    ''' Each item's sub-collections are cleared before its parent collection. RemoveChildObjects
    ''' iterates the collection's items, and those are gone once the collection is cleared. Assets
    ''' is cleared last because it holds the other collections. CreateStaticObjects then rebuilds
    ''' empty collections. On Error Resume Next lets every later step run even if one removal fails.
    ''' </summary>
    Friend Sub RemoveAllObjects()

        On Error Resume Next

        RemoveChildObjects(ParametersCollection)
        RemoveObjects(ParametersCollection)
        ParametersCollection = Nothing

        RemoveChildObjects(Persons)
        RemoveObjects(Persons)
        Persons = Nothing

        RemoveChildObjects(Annuities)
        RemoveObjects(Annuities)
        Annuities = Nothing

        RemoveChildObjects(Accounts)
        RemoveObjects(Accounts)
        Accounts = Nothing

        RemoveChildObjects(Insurances)
        RemoveObjects(Insurances)
        Insurances = Nothing

        RemoveChildObjects(IRAs)
        RemoveObjects(IRAs)
        IRAs = Nothing

        RemoveChildObjects(Pensions)
        RemoveObjects(Pensions)
        Pensions = Nothing

        RemoveObjects(Assets)
        Assets = Nothing

        CreateStaticObjects()

    End Sub

    ''' <summary>
    ''' Clears and detaches the five instruction sub-collections of every item in the collection. A
    ''' Nothing collection is skipped.
    ''' </summary>
    Private Sub RemoveChildObjects(ByRef Collection1 As PlanItem)

        Dim theItem As PlanItem
        Dim myCollection As PlanItem

        If Collection1 IsNot Nothing Then
            For Each theItem In Collection1.theCollection
                myCollection = theItem.Beneficiaries
                RemoveObjects(myCollection)
                ' RemoveObjects sets only the local myCollection to Nothing through ByRef. The
                ' item's own property therefore needs this separate assignment to drop the
                ' reference.
                theItem.Beneficiaries = Nothing
                myCollection = theItem.Payins
                RemoveObjects(myCollection)
                theItem.Payins = Nothing
                myCollection = theItem.Payouts
                RemoveObjects(myCollection)
                theItem.Payouts = Nothing
                myCollection = theItem.Transfers
                RemoveObjects(myCollection)
                theItem.Transfers = Nothing
                myCollection = theItem.Deposits
                RemoveObjects(myCollection)
                theItem.Deposits = Nothing
            Next
        End If

    End Sub

    ''' <summary>
    ''' Clears the collection and sets the caller's variable to Nothing through ByRef. A Nothing
    ''' argument does nothing.
    ''' </summary>
    Private Sub RemoveObjects(ByRef Collection3 As PlanItem)
        If Collection3 IsNot Nothing Then
            Collection3.Clear()
            Collection3 = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Only these six instruction types return True. Asset and collection types such as "account"
    ''' or "person" return False.
    ''' </summary>
    Friend Function IsInstructionObject(ByVal ForecasterObject As PlanItem) As Boolean

        With ForecasterObject
            Select Case .ObjectType
                Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                    Return True
                Case Else
                    Return False
            End Select
        End With

    End Function

    Friend Sub DrawLineOnForm(ByVal theForm As System.Windows.Forms.Form, ByVal x1 As Single, ByVal y1 As Single, ByVal x2 As Single, ByVal y2 As Single)
        Dim myBrush As System.Drawing.Brush
        Dim myPen As System.Drawing.Pen
        Dim g As Graphics

        myBrush = New SolidBrush(Color.Black)
        myPen = New Pen(myBrush, 3)
        ' The form is repainted first, so the repaint does not wipe out the line.
        theForm.Refresh()
        g = theForm.CreateGraphics
        g.DrawLine(myPen, x1, y1, x2, y2)
        myPen.Dispose()
        g.Dispose()

    End Sub

    ''' <summary>
    ''' Removes the item from its parent by Key and returns that parent, so the caller can move
    ''' focus to it. An item without a parent is left in place and Nothing is returned.
    ''' </summary>
    Friend Function RemoveThisObject(ByVal ThisObject As PlanItem) As PlanItem

        If ThisObject.HasParent Then
            ThisObject.Parent.Remove(ThisObject.Key)
            Return ThisObject.Parent
        Else
            Return Nothing
        End If

    End Function

    ''' <summary>
    ''' True only when all six asset collections are empty and either no parameters item exists or
    ''' the first one has a PlanPayoutStartYear of zero or less. Item(1) is the first item, so this
    ''' collection is 1-based.
    ''' </summary>
    Friend Function IsVirginPlan() As Boolean
        If Persons.Count > 0 Then Return False
        If Annuities.Count > 0 Then Return False
        If Accounts.Count > 0 Then Return False
        If Insurances.Count > 0 Then Return False
        If IRAs.Count > 0 Then Return False
        If Pensions.Count > 0 Then Return False
        If ParametersCollection.Count > 0 AndAlso ParametersCollection.Item(1).PlanPayoutStartYear > 0 Then Return False
        Return True
    End Function

    ''' <summary>
    ''' Every strip item is first hidden, disabled and blanked. Then the first ToolStripButtonCount
    ''' items are shown. Items 0 and 1 take their text and images from the calling object, and items
    ''' 2 to 7 are the fixed instruction buttons. For example, a count of 3 shows the object's two
    ''' buttons plus Deposit and leaves the rest hidden. Each shown item's Tag holds the calling
    ''' object.
    ''' </summary>
    Friend Sub SetupToolStripButtons(ByRef CallingObject As PlanItem, ByRef myToolStrip As ToolStrip)
        Dim buttonObject As ToolStripItem
        Dim loopTo1 As Integer
        Dim ix As Integer

        'Setup tool strip buttons
        loopTo1 = myToolStrip.Items.Count - 1
        For ix = 0 To loopTo1
            buttonObject = myToolStrip.Items(ix)
            buttonObject.Visible = False
            buttonObject.Enabled = False
            buttonObject.Text = ""
        Next
        loopTo1 = CallingObject.ToolStripButtonCount - 1
        For ix = 0 To loopTo1
            buttonObject = myToolStrip.Items(ix)
            buttonObject.Tag = CallingObject
            buttonObject.Visible = True
            buttonObject.Enabled = True
            buttonObject.DisplayStyle = ToolStripItemDisplayStyle.ImageAndText
            buttonObject.TextImageRelation = TextImageRelation.ImageAboveText
            ' Short-text buttons center both the image and the text. Otherwise both are aligned to
            ' the left.
            If CallingObject.ToolStripButtonShortText Then
                buttonObject.ImageAlign = ContentAlignment.TopCenter
                buttonObject.TextAlign = ContentAlignment.BottomCenter
            Else
                buttonObject.ImageAlign = ContentAlignment.TopLeft
                buttonObject.TextAlign = ContentAlignment.BottomLeft
            End If
            Select Case ix
                Case 0
                    buttonObject.ToolTipText = CallingObject.ToolTipText1
                    buttonObject.Text = CallingObject.ToolStripButtonText1
                    buttonObject.Image = CallingObject.ToolStripButtonImage1
                Case 1
                    buttonObject.ToolTipText = CallingObject.ToolTipText2
                    buttonObject.Text = CallingObject.ToolStripButtonText2
                    buttonObject.Image = CallingObject.ToolStripButtonImage2
                Case 2
                    buttonObject.ToolTipText = "Add A Deposit Instruction"
                    buttonObject.Text = "Deposit"
                    buttonObject.Image = My.Resources.Deposit36
                Case 3
                    buttonObject.ToolTipText = "Add A Withdrawal Instruction"
                    buttonObject.Text = "Wthdrw"
                    buttonObject.Image = My.Resources.Withdrawal36
                Case 4
                    buttonObject.ToolTipText = "Add A Transfer Instruction"
                    buttonObject.Text = "Xfer"
                    buttonObject.Image = My.Resources.Transfer36
                Case 5
                    buttonObject.ToolTipText = "Add A Cost Instruction"
                    buttonObject.Text = "Cost"
                    buttonObject.Image = My.Resources.Cost36
                Case 6
                    buttonObject.ToolTipText = "Add A Beneficiary Instruction"
                    buttonObject.Text = "Bnfcry"
                    buttonObject.Image = My.Resources.Beneficiary36
                Case 7
                    buttonObject.ToolTipText = "Add A Parameter Change Instruction"
                    buttonObject.Text = "ParmChg"
                    buttonObject.Image = My.Resources.parameterchange36
            End Select
            buttonObject = Nothing
        Next

    End Sub

    ''' <summary>
    ''' Compares titles without regard to case across every item in every collection under Assets,
    ''' including the parameters collection. The object whose ObjectIDStamp matches is skipped, so
    ''' keeping an object's own title passes. For example, "savings" returns False if another object
    ''' is titled "SAVINGS".
    ''' </summary>
    Public Function TitleIsUnique(ByVal myObject As PlanItem, ByVal TheTitle As String) As Boolean
        Dim aPersonObject As PlanItem
        Dim anObject As PlanItem
        Dim theLCaseTitle As String

        theLCaseTitle = LCase(TheTitle)

        For Each aPersonObject In Assets.theCollection
            For Each anObject In aPersonObject.theCollection
                If anObject.ObjectIDStamp <> myObject.ObjectIDStamp Then
                    If LCase(anObject.Title) = theLCaseTitle Then
                        Return False
                    End If
                End If
            Next
        Next

        Return True
    End Function

    Public Function ReturnNamedObject(ByVal TheTitle As String) As PlanItem
        Dim theCollection As PlanItem
        Dim theNamedObject As PlanItem

        ' Both result-view titles map to the one PlanResults object. Its title is set to the
        ' requested one before it is returned.
        If TheTitle = "Estate Planning Results" Or TheTitle = "Combined Yearly Results" Then
            PlanResults.Title = TheTitle
            Return PlanResults
        End If

        If TheTitle = "Monte Carlo Simulation" Then
            Return MonteCarloResults
        End If

        ' The collections are searched in a fixed order: persons, accounts, IRAs, annuities,
        ' insurances, pensions. The first match wins, so if a person and an account share a title,
        ' the person is returned. The parameters collection is not searched.
        theCollection = Persons
        theNamedObject = CheckCollectionForNamedObject(theCollection, TheTitle)
        If theNamedObject IsNot Nothing Then
            Return theNamedObject
        End If

        theCollection = Accounts
        theNamedObject = CheckCollectionForNamedObject(theCollection, TheTitle)
        If theNamedObject IsNot Nothing Then
            Return theNamedObject
        End If

        theCollection = IRAs
        theNamedObject = CheckCollectionForNamedObject(theCollection, TheTitle)
        If theNamedObject IsNot Nothing Then
            Return theNamedObject
        End If

        theCollection = Annuities
        theNamedObject = CheckCollectionForNamedObject(theCollection, TheTitle)
        If theNamedObject IsNot Nothing Then
            Return theNamedObject
        End If

        theCollection = Insurances
        theNamedObject = CheckCollectionForNamedObject(theCollection, TheTitle)
        If theNamedObject IsNot Nothing Then
            Return theNamedObject
        End If

        theCollection = Pensions
        theNamedObject = CheckCollectionForNamedObject(theCollection, TheTitle)
        If theNamedObject IsNot Nothing Then
            Return theNamedObject
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Returns the first item whose title matches TheTitle without regard to case. A Nothing or
    ''' empty collection returns Nothing.
    ''' </summary>
    Public Function CheckCollectionForNamedObject(ByRef coll1 As PlanItem, ByVal TheTitle As String) As PlanItem
        Dim anObject As PlanItem
        Dim theLCaseTitle As String

        If coll1 Is Nothing Then Return Nothing
        If coll1.Count = 0 Then Return Nothing

        theLCaseTitle = LCase(TheTitle)

        For Each anObject In coll1.theCollection
            If LCase(anObject.Title) = theLCaseTitle Then
                Return anObject
            End If
        Next

        Return Nothing
    End Function

    ''' <summary>
    ''' The check applies only when a joint owner is set. It then returns True, after showing a
    ''' message, when either owner is "Third Party". With no joint owner, it returns False even if
    ''' the sole owner is a third party.
    ''' </summary>
    Public Function ThirdPartyOwnerError(ByVal myObject As PlanItem) As Boolean
        If Len(myObject.InitialJointOwner) > 0 Then
            If myObject.InitialOwner = "Third Party" OrElse myObject.InitialJointOwner = "Third Party" Then
                ShowMsgBox("Joint owners must be persons, not a third party. Please correct owners of """ & myObject.Title & """", vbExclamation + vbOKOnly, "Forecaster", MessageBoxButtons.OK)
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Follows the owner chain by name until it reaches a person, a third party or an irrevocable
    ''' trust account. Each non-person object found becomes the next link. For example, with account
    ''' A owned by a plain account T that is owned by person P: the first pass looks up "T" and goes
    ''' on, and the second pass looks up "P" and stops with P as the owner. For a person subject,
    ''' the first lookup finds the person itself. Failures set OwnerNotFound and a message, which is
    ''' thrown at the end.
    ''' </summary>
    Public Function ReturnOwnerDetailObject(ByVal SubjectObject As PlanItem, Optional ByVal JointOwnersMustBePersons As Boolean = True) As OwnerDetails
        Dim theOwnerObject As PlanItem
        Dim theOwnerTitle, theObjectTitle As String
        Dim JointOwnerExists As Boolean
        Dim theOwnerDetails As OwnerDetails = Nothing
        Dim JointOwnerTitle As String = ""
        Dim lastObjectTitle As String = ""
        Dim lastObject As PlanItem = Nothing

        ' Only the dead flags of a cached result are re-read from the owner objects. Every other
        ' field keeps the value it had when the cache was built.
        theOwnerDetails = SubjectObject.OwnerDetailsObject
        If theOwnerDetails IsNot Nothing Then
            Dim tempDeathYear As Integer = theOwnerDetails.OwnerObject.DeathYear
            If theOwnerDetails.OwnerIsAPerson Then theOwnerDetails.OwnerDead = theOwnerDetails.OwnerObject.Dead
            If theOwnerDetails.JointOwnerIsAPerson Then theOwnerDetails.JointOwnerDead = theOwnerDetails.JointOwnerObject.Dead
            Return theOwnerDetails
        End If

        theOwnerDetails = New OwnerDetails
        With theOwnerDetails
            If SubjectObject.ObjectType = "insurance" Then .ObjectIsInsurancePolicy = True
            theOwnerObject = SubjectObject 'this is the object carrying the initial owner data
            JointOwnerExists = False
            ' Holds each object found by name in this chain, but not the subject itself. For
            ' example, with A owned by B and B owned by A, starting from A: B is added, then A is
            ' added, then B is found a second time, which ends the walk.
            Dim VisitedOwners As New HashSet(Of PlanItem)
            Do
                If SubjectObject.ObjectType = "person" Then
                    theOwnerTitle = theOwnerObject.Title
                Else
                    ' These are overwritten on each pass, so they end up holding the joint owner
                    ' and the last non-person object reached in the chain, with its title.
                    JointOwnerTitle = theOwnerObject.JointOwner
                    lastObjectTitle = theOwnerObject.Title
                    lastObject = theOwnerObject
                    theOwnerTitle = theOwnerObject.CurrentBeneficialOwner
                    If Len(theOwnerTitle) = 0 Then theOwnerTitle = theOwnerObject.Owner
                End If
                ' A "Third Party" owner is accepted here only when the current object names no
                ' joint owner, or joint owners need not be persons. The object naming the third
                ' party is then recorded as the owner. Otherwise "Third Party" falls through to
                ' the name lookup.
                If Len(JointOwnerTitle) = 0 OrElse Not JointOwnersMustBePersons Then
                    If theOwnerTitle = "Third Party" Then
                        .OwnerTitle = theOwnerObject.Title
                        .OwnerPersonName = theOwnerObject.Title
                        .OwnerIs3rdParty = True
                        .OwnerObject = theOwnerObject
                        Exit Do
                    End If
                End If
                theObjectTitle = theOwnerObject.Title
                If theOwnerTitle = "Third Party" Then theOwnerTitle = "Third Party"
                theOwnerObject = ReturnNamedObject(theOwnerTitle)
                If theOwnerObject Is Nothing Then
                    .OwnerNotFound = True
                    If JointOwnerExists Then
                        ' JointOwnerExists here only tells whether a lookup already succeeded.
                        ' When one has, the message names the intermediate object as well as the
                        ' subject.
                        .OwnerNotFoundErrMsg = "Unable to find owner " & theOwnerTitle & " of " & theObjectTitle & ", the owner of " & SubjectObject.Title & "."
                        Exit Do
                    Else
                        .OwnerNotFoundErrMsg = "Unable to find owner " & theOwnerTitle & " of " & SubjectObject.Title & "."
                        Exit Do
                    End If
                End If
                ' Owners that own each other would lead round the chain forever.
                If Not VisitedOwners.Add(theOwnerObject) Then
                    .OwnerNotFound = True
                    .OwnerNotFoundErrMsg = "Unable to find owner " & theOwnerTitle & " of " & SubjectObject.Title & "."
                    Exit Do
                End If
                JointOwnerExists = True
                If theOwnerObject.ObjectType = "person" Then
                    .OwnerTitle = theOwnerObject.Title
                    .OwnerPersonName = theOwnerObject.Title
                    .OwnerDead = theOwnerObject.Dead
                    .OwnerIsAPerson = True
                    .OwnerIsASpouse = theOwnerObject.IsASpouse
                    .OwnerIsSourceOfFunds = theOwnerObject.IsASourceOfPayoutFunds
                    .OwnerBirthDate = theOwnerObject.BirthDate
                    .OwnerObject = theOwnerObject
                    Exit Do
                ElseIf JointOwnersMustBePersons AndAlso Len(JointOwnerTitle) > 0 Then
                    .OwnerNotFound = True
                    .OwnerNotFoundErrMsg = "The joint owner " & theOwnerTitle & " of " & theObjectTitle & ", must be a person."
                    Exit Do
                End If
                ' An irrevocable trust account ends the chain as the owner. Any other non-person
                ' object is walked past on the next pass.
                If theOwnerObject.ObjectType = "account" AndAlso theOwnerObject.IrrevocableTrust = True Then
                    .OwnerTitle = theOwnerObject.Title
                    .OwnerIsIrrevocableTrust = True
                    .OwnerObject = theOwnerObject
                    Exit Do
                End If
            Loop While True
            ' The joint owner is resolved only after the primary owner was found. It starts from
            ' the joint owner named by the last object in the primary chain, and that object is
            ' recorded for a Third Party joint owner.
            If Len(JointOwnerTitle) > 0 AndAlso Not .OwnerNotFound Then
                theOwnerTitle = JointOwnerTitle
                theObjectTitle = lastObjectTitle
                theOwnerObject = lastObject
                Do
                    ' When joint owners need not be persons, a "Third Party" joint owner records
                    ' the last non-person object from the primary chain. When they must be
                    ' persons, "Third Party" is looked up by name like any other title.
                    If theOwnerTitle = "Third Party" And Not JointOwnersMustBePersons Then
                        .JointOwnerExists = True
                        .JointOwnerTitle = theOwnerObject.Title
                        .JointOwnerPersonName = theOwnerObject.Title
                        .JointOwnerIs3rdParty = True
                        .JointOwnerObject = theOwnerObject
                        Exit Do
                    End If
                    theOwnerObject = ReturnNamedObject(theOwnerTitle)
                    If theOwnerObject Is Nothing Then
                        .OwnerNotFound = True
                        ' JointOwnerExists can still be False here if the primary walk ended at a
                        ' third party before any lookup. In that case the shorter message is used.
                        If JointOwnerExists Then
                            .OwnerNotFoundErrMsg = "Unable to find joint owner " & theOwnerTitle & " of " & theObjectTitle & ", the owner of " & SubjectObject.Title & "."
                            Exit Do
                        Else
                            .OwnerNotFoundErrMsg = "Unable to find joint owner " & theOwnerTitle & " of " & SubjectObject.Title & "."
                            Exit Do
                        End If
                    End If
                    JointOwnerExists = True
                    If theOwnerObject.ObjectType = "person" Then
                        .JointOwnerExists = True
                        .JointOwnerTitle = theOwnerObject.Title
                        .JointOwnerDead = theOwnerObject.Dead
                        .JointOwnerPersonName = theOwnerObject.Title
                        .JointOwnerIsAPerson = True
                        .JointOwnerIsASpouse = theOwnerObject.IsASpouse
                        .JointOwnerIsSourceOfFunds = theOwnerObject.IsASourceOfPayoutFunds
                        .JointOwnerBirthDate = theOwnerObject.BirthDate
                        .JointOwnerObject = theOwnerObject
                        Exit Do
                    ElseIf JointOwnersMustBePersons Then
                        .OwnerNotFound = True
                        .OwnerNotFoundErrMsg = "The joint owner " & theOwnerTitle & " of " & theObjectTitle & ", must be a person."
                        Exit Do
                    Else
                        If theOwnerObject.ObjectType = "account" AndAlso theOwnerObject.IrrevocableTrust = True Then
                            .JointOwnerExists = True
                            .JointOwnerTitle = theOwnerObject.Title
                            .JointOwnerIsIrrevocableTrust = True
                            .JointOwnerObject = theOwnerObject
                            Exit Do
                        End If
                    End If
                    ' The joint chain goes on through the found object's beneficial owner, or its
                    ' owner if that is empty, just as the primary chain does.
                    theOwnerTitle = theOwnerObject.CurrentBeneficialOwner
                    If Len(theOwnerTitle) = 0 Then theOwnerTitle = theOwnerObject.Owner
                    theObjectTitle = theOwnerObject.Title
                Loop While True

            End If

            ' Errors from either chain are thrown only here, after both walks. The result is
            ' stored on the subject only on success, so a failed lookup is tried again on the next
            ' call.
            If .OwnerNotFound Then
                Throw New ForecasterException(.OwnerNotFoundErrMsg)
            End If

            SubjectObject.OwnerDetailsObject = theOwnerDetails
            Return theOwnerDetails
        End With
    End Function

End Module
