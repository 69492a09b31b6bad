' Shows a financial plan as a tree of PlanItem objects and routes every edit of that plan through
' one data-entry path. BuildNewTreeView rebuilds the tree from the global collections, with each
' node's Tag holding its PlanItem, and selecting a node fills the item grid and configures the
' toolstrip for that item. Toolstrip buttons, grid double-clicks, the Delete key and right-button
' (copy) drags all end in DataEntryDialog_Request, which takes an XML snapshot, runs the dialog,
' restores the snapshot on cancel, rebuilds the tree and reselects a node by ID. Left-button drags
' only reorder siblings through TreeviewSequence. Node IDs and top nodes saved by the selection
' and drag handlers carry scroll position and selection across each rebuild.
Option Explicit On
Option Infer On
Imports System.Xml
Friend Class FormOutline
    Inherits System.Windows.Forms.Form
    ''' <summary>
    ''' Created once from the tree's font on the first full build and reused afterwards; items with
    ''' IgnoreNow get the strikeout font in red, and a double-click swaps between the two.
    ''' </summary>
    Public NormalFontValue As Font
    Public StrikeoutFontValue As Font
    ''' <summary>
    ''' Cleared on every mouse press and set once a dragged tree node enters the tree.
    ''' </summary>
    Dim isDragDrop As Boolean = False
    ''' <summary>
    ''' A right-button press makes the next drag a copy and any other button makes it a move;
    ''' DragEnter, DragOver and DragDrop all branch on this flag.
    ''' </summary>
    Dim isDragCopy As Boolean = False
    ''' <summary>
    ''' Set by DragOver when the cursor is near the top or bottom edge; the timer tick reads both to
    ''' scroll one node toward that edge.
    ''' </summary>
    Dim ScrollUp As Boolean = False
    Dim ScrollTargetNode As TreeNode
    Const WM_VSCROLL = 277
    Const WM_HSCROLL = 276
    Const SB_LINEUP = 0
    Const SB_LINEDOWN = 1
    Const SB_LEFT = 6
    ''' <summary>
    ''' A fresh summary object is made on each InitializeControls; the print and export menus are
    ''' keyed to it, so the old one's menus are removed before it is replaced and again on close.
    ''' </summary>
    Dim CurrentSummaryObject As PlanItem
    ''' <summary>
    ''' The separator and item this form adds to the parent's Windows menu; DeleteWindowsMenu
    ''' removes these same two, so AddWindowsMenu must have been called before the form closes.
    ''' </summary>
    Dim WindowsToolStripMenuItem As ToolStripMenuItem
    Dim Tss As ToolStripSeparator
    Dim Tsmi As ToolStripMenuItem
    Dim FirstCollapseSeen As Boolean
    ''' <summary>
    ''' Set once a close has been accepted, so the Move and Resize events raised during teardown no
    ''' longer save window geometry.
    ''' </summary>
    Dim FormOutlineClosing As Boolean
    Public WorkingAreaValue As Rectangle
    Public IgnoreDimensions As Boolean
    ''' <summary>
    ''' These menu and button references are set on the form from outside; Initialize, FormClosing
    ''' and ResetUserMenusAndIcons set Enabled on them without checking for Nothing, so they must be
    ''' assigned before any of those run.
    ''' </summary>
    Public TheFormMDI As Garsaria.FormMDI
    Public SaveForecastToolStripButton As ToolStripButton
    Public CalculateForecastToolStripButton As ToolStripButton
    Public RunMonteCarloToolStripButton As ToolStripButton
    Public DecisionRulesToolStripButton As ToolStripButton
    Public CascadeToolStripMenuItem As ToolStripMenuItem
    Public TileHorizontalToolStripMenuItem As ToolStripMenuItem
    Public TileVerticalToolStripMenuItem As ToolStripMenuItem
    Public ArrangeIconsToolStripMenuItem As ToolStripMenuItem
    Public CloseToolStripMenuItem As ToolStripMenuItem
    Public SaveToolStripMenuItem As ToolStripMenuItem
    Public SaveAsToolStripMenuItem As ToolStripMenuItem
    Public PrintToolStripMenuItem As ToolStripMenuItem
    Public ExportToolStripMenuItem As ToolStripMenuItem
    Public CalculateForecastToolStripMenuItem As ToolStripMenuItem
    Public RunMonteCarloToolStripMenuItem As ToolStripMenuItem
    ''' <summary>
    ''' Captured on each AfterSelect: the delete path reselects the previous visible node's ID, a
    ''' cancelled edit falls back to the selected ID, and the delete prompt quotes the selected
    ''' text.
    ''' </summary>
    Dim SavedPrevVisibleTreeNodeObjectID As String
    Dim SavedSelectedTreeNodeObjectID As String
    Dim SavedSelectedTreeNodeText As String
    ''' <summary>
    ''' Top nodes remembered at drag start, at drop and before a non-drag edit;
    ''' DataEntryDialog_Request uses one of them to put the scroll position back after the tree is
    ''' rebuilt.
    ''' </summary>
    Dim SavedTopNodeAtStart As TreeNode
    Dim SavedTopNodeAfterDrop As TreeNode
    Dim ScrollToSavedTopNode As Boolean
    ''' <summary>
    ''' A nonzero wParam with this message means the Windows session is really ending; OSexit then
    ''' drops Cancel from the close prompt.
    ''' </summary>
    Const WM_ENDSESSION = &H16
    Dim OSexit As Boolean = False
    Public LocalParamChangeDictionaryParm As Dictionary(Of Integer, ParmChange)
#Region "Build TreeView"
    ''' <summary>
    ''' Re-sorts the parent collection by TreeviewSequence, rebuilds the whole tree so the new order
    ''' shows, and enables the save and calculate controls because the plan has changed.
    ''' </summary>
    Public Sub CreateNewTreeviewSequence(ByVal dropNode As TreeNode, ByRef CollectionObject As PlanItem)
        SortCollectionByTreeviewSequence(CollectionObject)
        BuildNewTreeView()
        ResetUserMenusAndIcons()
        '"collection", "params", "annuity", "account", "insurance", "ira", "pension", "person", "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
        Select Case CollectionObject.CollectionType
            Case "beneficiary", "transfer", "deposit", "cost", "withdrawal"
                DisplayManager.CloseAllCalculationDisplays(True)
            Case Else
        End Select
    End Sub
    Public Sub BuildTreeViewStub(ByRef TreeView As TreeView, ByRef ImageList As ImageList)
        '-------------------------------------------------------------------------------------
        ' builds treeview stub at start
        '-------------------------------------------------------------------------------------
        Dim Indent As Short = 2  ' top item is "Forecaster"
        Dim TopTVnode As TreeNode
        TreeView.ImageList = ImageList
        TreeView.Nodes.Clear()
        TopTVnode = TreeView.Nodes.Add("Forecaster")
        ' With Indent at 2 the top node gets image 0 and image 1 when selected; every level below
        ' uses the same pairing of an even image and the next one.
        TopTVnode.ImageIndex = Indent - 2  ' zero-based images in imagelist
        TopTVnode.SelectedImageIndex = Indent - 1  ' zero-based images in imagelist
        TopTVnode.Tag = Summary
        TopTVnode.ExpandAll()
        EnsureVisibleWithoutRightScrolling(TopTVnode)
    End Sub
    Public Sub BuildTreeViewFromObjects(ByRef TreeView As TreeView, ByRef ImageList As ImageList)
        '-------------------------------------------------------------------------------------
        ' builds treeview from the plan objects
        '-------------------------------------------------------------------------------------
        Dim Indent As Short = 2  ' top item is "Forecaster"
        Dim TopTVnode As TreeNode
        TreeView.ImageList = ImageList
        TreeView.Nodes.Clear()
        TopTVnode = TreeView.Nodes.Add("Forecaster")
        TopTVnode.ImageIndex = Indent - 2  ' zero-based images in imagelist
        TopTVnode.SelectedImageIndex = Indent - 1  ' zero-based images in imagelist
        ' The top node's Tag is the global Summary object, so every node, including the root,
        ' carries a PlanItem for the lookups by ID.
        TopTVnode.Tag = Summary
        ' set up font variables for ignored nodes
        If NormalFontValue Is Nothing Then NormalFontValue = New System.Drawing.Font(TreeView.Font, FontStyle.Regular)
        If StrikeoutFontValue Is Nothing Then StrikeoutFontValue = New System.Drawing.Font(TreeView.Font, FontStyle.Strikeout)
        ' The order of these calls fixes the order of the top-level headings: persons, accounts,
        ' IRAs, pensions, annuities, insurances, then parameters.
        CollectionObjects2TVNodes(TreeView, Indent, TopTVnode, Persons)
        CollectionObjects2TVNodes(TreeView, Indent, TopTVnode, Accounts)
        CollectionObjects2TVNodes(TreeView, Indent, TopTVnode, IRAs)
        CollectionObjects2TVNodes(TreeView, Indent, TopTVnode, Pensions)
        CollectionObjects2TVNodes(TreeView, Indent, TopTVnode, Annuities)
        CollectionObjects2TVNodes(TreeView, Indent, TopTVnode, Insurances)
        CollectionObjects2TVNodes(TreeView, Indent, TopTVnode, ParametersCollection)
        TopTVnode.ExpandAll()
        EnsureVisibleWithoutRightScrolling(TopTVnode)
    End Sub
    ''' <summary>
    ''' Adds one heading node for the collection under tvParentN and one child per item, recursing
    ''' into each item's instruction collections. Indent is ByVal, so each call raises only its own
    ''' copy. Called with 2, the heading uses images 2 and 3 and the items images 4 and 5. An
    ''' instruction collection under such an item is called with 6, so its heading uses images 6 and
    ''' 7 and its items images 8 and 9.
    ''' </summary>
    Friend Sub CollectionObjects2TVNodes(ByRef tv As TreeView, ByVal Indent As Short, ByRef tvParentN As TreeNode, ByRef CollectionOfObjects As PlanItem, Optional ByVal InstructionsLevel As Boolean = False)
        '-------------------------------------------------------------------------------------
        'Initially, tvParentN is always Nothing, since none of the parms have an owner/owned-by relationship with other objects
        '-------------------------------------------------------------------------------------
        Dim TVNode As TreeNode = Nothing
        Dim TVChildN As TreeNode = Nothing
        Try
            ' Returns without adding anything when the item has no such instruction collection.
            If CollectionOfObjects Is Nothing Then Exit Sub  ' guard against returns from recursive calls that were empty
            ' Only empty instruction collections are skipped. An empty top-level collection still
            ' gets its heading, so the user can add to it.
            If CollectionOfObjects.Count = 0 And InstructionsLevel Then  ' 1/8/08.
                Exit Sub
            End If
            Indent = CShort(Indent + 2)  ' jump 2 because zero-based images in imagelist + heading
            ' add heading for this collection
            With tvParentN
                Dim HeadingText As String = CollectionOfObjects.GetTreeViewNodeText
                TVNode = .Nodes.Add(HeadingText)
                TVNode.ImageIndex = Indent - 2  ' zero-based images in imagelist
                TVNode.SelectedImageIndex = Indent - 1  ' zero-based images in imagelist
                TVNode.Tag = CollectionOfObjects
            End With
            Indent = CShort(Indent + 2)  ' jump 2 because zero-based images in imagelist + 1 so that next level is further indented than heading for previous level
            ' process items in this collection
            Dim TheObject As PlanItem
            Dim ChildText As String
            ' Items appear in the order of theCollection, which is why a move re-sorts the
            ' collection before rebuilding.
            For Each TheObject In CollectionOfObjects.theCollection
                With TheObject
                    ChildText = .GetTreeViewNodeText
                    TVChildN = TVNode.Nodes.Add(ChildText)
                    If .IgnoreNow Then
                        TVChildN.NodeFont = StrikeoutFontValue
                        TVChildN.ForeColor = Color.Red
                    End If
                    TVChildN.ImageIndex = Indent - 2  ' zero-based images in imagelist
                    TVChildN.SelectedImageIndex = Indent - 1  ' zero-based images in imagelist
                    TVChildN.Tag = TheObject
                    ' check for child instruction collection (e.g. for deposit items, there is a cost item)
                    If .HasInstructions Then
                        ' The order of these six calls fixes the order of the instruction headings
                        ' under an item; an empty one is skipped by the InstructionsLevel test.
                        CollectionObjects2TVNodes(tv, Indent, TVChildN, .Payins, True)
                        CollectionObjects2TVNodes(tv, Indent, TVChildN, .Deposits, True)
                        CollectionObjects2TVNodes(tv, Indent, TVChildN, .Payouts, True)
                        CollectionObjects2TVNodes(tv, Indent, TVChildN, .Transfers, True)
                        CollectionObjects2TVNodes(tv, Indent, TVChildN, .Beneficiaries, True)
                        CollectionObjects2TVNodes(tv, Indent, TVChildN, .ParmChanges, True)
                    End If
                End With
            Next
        Catch ex As Exception
            Throw New ForecasterException("Error building treeview of objects", ex)
        End Try
    End Sub
    ''' <summary>
    ''' Every scroll request in the form goes through this method, so a change to how nodes are
    ''' brought into view belongs here.
    ''' </summary>
    Private Sub EnsureVisibleWithoutRightScrolling(ByVal TheNode As TreeNode)
        ' Make sure the TheNode is visible.
        TheNode.EnsureVisible()
    End Sub
#End Region
#Region "DragAndDrop"
    Private Sub TreeView1_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseDown
        isDragDrop = False
        If e.Button = Windows.Forms.MouseButtons.Right Then
            isDragCopy = True
        Else
            isDragCopy = False
        End If
    End Sub
    Public Sub TreeView1_ItemDrag(ByVal sender As Object, ByVal e As System.Windows.Forms.ItemDragEventArgs) Handles TreeView1.ItemDrag
        ' The dragged data is the TreeNode itself, which the other handlers read back by the
        ' TreeNode format name; both effects are offered and DragEnter and DragOver pick one.
        Me.DoDragDrop(e.Item, DragDropEffects.Move Or DragDropEffects.Copy)
    End Sub
    Public Sub TreeView1_DragEnter(ByVal sender As Object, ByVal e As DragEventArgs) Handles TreeView1.DragEnter
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            If isDragCopy Then
                e.Effect = DragDropEffects.Copy
            Else
                e.Effect = DragDropEffects.Move
            End If
            isDragDrop = True
            ' Remembers the view at the start of the drag so a later rebuild can return to it.
            SavedTopNodeAtStart = TreeView1.TopNode
        Else
            e.Effect = DragDropEffects.None
        End If
    End Sub
    Public Sub TreeView1_DragOver(ByVal sender As Object, ByVal e As DragEventArgs) Handles TreeView1.DragOver
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            Dim tv As System.Windows.Forms.TreeView = CType(sender, System.Windows.Forms.TreeView)
            ' The drop point arrives in screen coordinates and is turned into client coordinates
            ' before the hit test and the edge zones.
            Dim pt As Point = CType(sender, System.Windows.Forms.TreeView).PointToClient(New Point(e.X, e.Y))
            Dim nd As TreeNode = tv.GetNodeAt(pt)
            ' The top 199 pixels start an upward scroll, and the bottom 150 pixels a downward one.
            ' With a tree 600 pixels high, y = 460 is above 450 and falls in the lower zone.
            ' Elsewhere the timer is stopped. The timer is armed only when there is a node to
            ' scroll to.
            If pt.Y > 0 AndAlso pt.Y < 200 Then
                If nd IsNot Nothing AndAlso nd.PrevVisibleNode IsNot Nothing Then
                    ScrollTargetNode = nd
                    ScrollUp = True
                    Timer1.Enabled = True
                End If
            ElseIf pt.Y > tv.Size.Height - 150 AndAlso pt.Y < tv.Size.Height Then
                If nd IsNot Nothing AndAlso nd.NextVisibleNode IsNot Nothing Then
                    ScrollTargetNode = nd
                    ScrollUp = False
                    Timer1.Enabled = True
                End If
            Else
                Timer1.Enabled = False
            End If

            ' With no node under the cursor the drop is refused and any pending scroll is
            ' cancelled.
            If nd Is Nothing Then
                Timer1.Enabled = False
                e.Effect = DragDropEffects.None
                Exit Sub
            End If

            Dim TheDraggedNode As TreeNode = CType(e.Data.GetData("System.Windows.Forms.TreeNode"), TreeNode)
            ' Selecting the node under the cursor is how the drop learns its target, since
            ' DragDrop reads the tree's SelectedNode rather than the drop point.
            tv.SelectedNode = nd
            EnsureVisibleWithoutRightScrolling(nd)
            If isDragCopy AndAlso DragOverCopyTest(TheDraggedNode, nd) Then
                e.Effect = DragDropEffects.Copy
            ElseIf Not isDragCopy AndAlso DragOverMoveTest(TheDraggedNode, nd) Then
                e.Effect = DragDropEffects.Move
            Else  ' no effect if user doesn't live up to DragOver tests
                e.Effect = DragDropEffects.None
            End If
        End If
    End Sub
    ''' <summary>
    ''' Moves one node toward the edge and then stops the timer, so each arming by DragOver scrolls
    ''' at most one step, about every 200 milliseconds while the cursor stays in the zone.
    ''' </summary>
    Private Sub Timer1_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer1.Tick
        If ScrollUp Then
            EnsureVisibleWithoutRightScrolling(ScrollTargetNode.PrevVisibleNode)
        Else
            EnsureVisibleWithoutRightScrolling(ScrollTargetNode.NextVisibleNode)
        End If
        Timer1.Enabled = False
    End Sub
    ''' <summary>
    ''' Returns True only when a right-button copy of the dragged item onto the target would lead to
    ''' a data-entry request in DropCopyOperation.
    ''' </summary>
    Private Function DragOverCopyTest(ByVal dropNode As TreeNode, ByVal targetNode As TreeNode) As Boolean
        ' checks DragOver copy location for validity
        If targetNode Is Nothing OrElse dropNode Is Nothing OrElse targetNode.Tag Is Nothing OrElse dropNode.Tag Is Nothing Then
            Return False
        End If
        Dim TheDroppedObject As PlanItem = DirectCast(dropNode.Tag, PlanItem)
        Dim TheTargetObject As PlanItem = DirectCast(targetNode.Tag, PlanItem)
        If targetNode Is dropNode Then
            Return False
        End If
        ' The listed types, including all top-level objects and collections, cannot be copied;
        ' instruction items such as deposits or parameter changes go on to the target checks.
        Select Case TheDroppedObject.ObjectType  ' 8/30/07
            Case "collection", "summary", "person", "annuity", "account", "insurance", "ira", "pension", "params"  ' these objects can't be copied
                Return False
        End Select
        ' now test targetnode to see if copy would be valid
        Select Case TheTargetObject.ObjectType  ' 8/30/07
            ' A deposit dropped on a collection whose CollectionType is "deposit" passes; the same
            ' deposit dropped on a "cost" collection is refused.
            Case "collection"
                ' only items of the collection's own type can be dropped on it
                If TheDroppedObject.ObjectType <> TheTargetObject.CollectionType Then Return False
            Case "params"
                If TheDroppedObject.ObjectType <> "parameterchange" Then Return False
            ' The toolstrip item at zero-based position 2 must be enabled for a deposit, and so on
            ' up to position 6 for a beneficiary. Any other dropped type, such as a
            ' parameterchange, passes this check.
            Case "annuity", "account", "insurance", "ira", "pension"
                ' the matching toolstrip button must be enabled for this kind of item
                With ToolStrip1
                    If TheDroppedObject.ObjectType = "deposit" AndAlso Not .Items(2).Enabled Then Return False
                    If TheDroppedObject.ObjectType = "withdrawal" AndAlso Not .Items(3).Enabled Then Return False
                    If TheDroppedObject.ObjectType = "transfer" AndAlso Not .Items(4).Enabled Then Return False
                    If TheDroppedObject.ObjectType = "cost" AndAlso Not .Items(5).Enabled Then Return False
                    If TheDroppedObject.ObjectType = "beneficiary" AndAlso Not .Items(6).Enabled Then Return False
                End With
            Case "summary", "person", "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"  ' these objects can not have items copied/dragged INTO
                Return False
        End Select
        ' Target types not listed above fall through and allow the copy.
        Return True
    End Function
    ''' <summary>
    ''' Allows a left-button move only as a reorder within one parent. The target must share the
    ''' moved item's Parent, by MyID, or be that Parent itself. An item or target without a Parent
    ''' is refused.
    ''' </summary>
    Private Function DragOverMoveTest(ByVal dropNode As TreeNode, ByVal targetNode As TreeNode) As Boolean
        If targetNode Is Nothing OrElse dropNode Is Nothing OrElse targetNode.Tag Is Nothing OrElse dropNode.Tag Is Nothing Then
            Return False
        End If

        If targetNode Is dropNode Then
            Return False
        End If
        Dim TheTargetObject As PlanItem = DirectCast(targetNode.Tag, PlanItem)
        Dim TheMovedObject As PlanItem = DirectCast(dropNode.Tag, PlanItem)

        Select Case TheMovedObject.ObjectType  ' 8/30/07
            Case "params"
                Return False
        End Select
        ' A collection of any of the listed types is refused, whether it holds top-level objects
        ' or instructions.
        If TheMovedObject.ObjectType = "collection" Then
            Select Case TheMovedObject.CollectionType  ' 8/30/07
                Case "person", "annuity", "account", "insurance", "ira", "pension", "params"
                    Return False
                Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                    Return False
            End Select
        End If
        ' one final test
        If TheMovedObject.Parent Is Nothing OrElse
            (TheTargetObject.Parent Is Nothing) OrElse
            (TheTargetObject.Parent.MyID <> TheMovedObject.Parent.MyID AndAlso
             TheTargetObject.MyID <> TheMovedObject.Parent.MyID) Then
            Return False
        End If
        Return True
    End Function
    Public Sub TreeView1_DragDrop(ByVal sender As Object, ByVal e As DragEventArgs) Handles TreeView1.DragDrop
        ' Stops any pending edge scroll before the tree is changed.
        Timer1.Enabled = False
        If e.Data.GetDataPresent("System.Windows.Forms.TreeNode", True) Then
            Dim tv As System.Windows.Forms.TreeView = CType(sender, System.Windows.Forms.TreeView)
            ' The top node at drop time is what a move scrolls back to, and what a drag-created
            ' entry scrolls back to when it is saved.
            SavedTopNodeAfterDrop = tv.TopNode
            Dim dropNode As TreeNode = DirectCast(e.Data.GetData("System.Windows.Forms.TreeNode"), System.Windows.Forms.TreeNode)
            ' The target is the node DragOver last selected, which is the node under the cursor
            ' when the button was released.
            Dim targetNode As TreeNode = tv.SelectedNode
            If isDragCopy Then
                DropCopyOperation(tv, dropNode, targetNode)
            Else
                DropMoveOperation(tv, dropNode, targetNode)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Turns a copy drop into a data-entry request on the target. The dropped object goes in as the
    ''' template, and the button number depends on the target and dropped types: 1 for a matching
    ''' collection, 2 for a parameterchange on params, and 3 to 8 for the instruction types on an
    ''' account-like target. Type pairs outside these cases do nothing.
    ''' </summary>
    Private Sub DropCopyOperation(ByVal selectedTreeview As TreeView, ByVal dropNode As TreeNode, ByVal targetNode As TreeNode)
        Dim TheDroppedObject As PlanItem = DirectCast(dropNode.Tag, PlanItem)
        Dim TheTargetObject As PlanItem = DirectCast(targetNode.Tag, PlanItem)
        Select Case TheTargetObject.ObjectType  ' 10/12/07
            Case "collection"
                ' test the collection type with the dropped node object to see if they match
                Select Case TheDroppedObject.ObjectType
                    Case TheTargetObject.CollectionType
                        DataEntryDialog_Request(TheTargetObject, 1, TheDroppedObject)
                End Select
            Case "params"
                Select Case TheDroppedObject.ObjectType
                    Case "parameterchange"
                        DataEntryDialog_Request(TheTargetObject, 2, TheDroppedObject)
                End Select
            Case "annuity", "account", "insurance", "ira", "pension"
                If TheDroppedObject.ObjectType = "deposit" Then
                    DataEntryDialog_Request(TheTargetObject, 3, TheDroppedObject)
                End If
                If TheDroppedObject.ObjectType = "withdrawal" Then
                    DataEntryDialog_Request(TheTargetObject, 4, TheDroppedObject)
                End If
                If TheDroppedObject.ObjectType = "transfer" Then
                    DataEntryDialog_Request(TheTargetObject, 5, TheDroppedObject)
                End If
                If TheDroppedObject.ObjectType = "cost" Then
                    DataEntryDialog_Request(TheTargetObject, 6, TheDroppedObject)
                End If
                If TheDroppedObject.ObjectType = "beneficiary" Then
                    DataEntryDialog_Request(TheTargetObject, 7, TheDroppedObject)
                End If
                If TheDroppedObject.ObjectType = "parameterchange" Then
                    DataEntryDialog_Request(TheTargetObject, 8, TheDroppedObject)
                End If
        End Select
    End Sub
    ''' <summary>
    ''' Reorders by TreeviewSequence and not by moving objects between collections, since
    ''' DragOverMoveTest only lets siblings or the Parent be targets.
    ''' </summary>
    Private Sub DropMoveOperation(ByVal selectedTreeview As TreeView, ByVal dropNode As TreeNode, ByVal targetNode As TreeNode)
        Dim TheDroppedObject As PlanItem = DirectCast(dropNode.Tag, PlanItem)
        Dim TheTargetObject As PlanItem = DirectCast(targetNode.Tag, PlanItem)
        ' Assign treeview SEQUENCE number one more than target's sequence number
        If TheTargetObject.Parent.MyID = TheDroppedObject.Parent.MyID Then
            ' With a target at sequence 20 the dragged item gets 25, so after sorting it sits just
            ' after the target, ahead of a sibling at 30.
            TheDroppedObject.TreeviewSequence = TheTargetObject.TreeviewSequence + 5  ' 5 to allow space for inserts 
        ElseIf TheTargetObject.MyID = TheDroppedObject.Parent.MyID Then  ' insert as first item in list
            ' Dropping on the Parent gives the front-of-list value 5.
            TheDroppedObject.TreeviewSequence = 5
        End If
        CreateNewTreeviewSequence(dropNode, TheDroppedObject.Parent)  ' 1/8/08
        ' The nodes are rebuilt, so the view is restored by the ObjectIDStamp of the saved top
        ' node's PlanItem, read late-bound through the Tag.
        SetTreeViewScrollPosition(SavedTopNodeAfterDrop.Tag.ObjectIDStamp)
        ' make sure node is still visible in treeview'
        EnsureVisibleWithoutRightScrolling(dropNode)
        ' select dragged node in treeview
        SelectTreeNode(TheDroppedObject.MyID)
    End Sub
    Protected Overrides Sub WndProc(ByRef m As System.Windows.Forms.Message)
        ' Sets the flags before calling Application.Exit, so the FormClosing that follows offers
        ' no Cancel; the message is still passed to the base window procedure.
        If m.Msg = WM_ENDSESSION AndAlso m.WParam <> IntPtr.Zero Then
            OSexit = True
            CalculationCancelled = True  '1/3/08
            Application.Exit()
        End If
        MyBase.WndProc(m)
    End Sub
    ''' <summary>
    ''' Cascades all MDI children of the parent form.
    ''' </summary>
    Public Sub SetLocation(ByVal mLeftLocation As Integer, ByVal mTopLocation As Integer)
        ' this allows MDI parent to be told to realign its children
        FormMDI.LayoutMdi(MdiLayout.Cascade)
    End Sub
    Private Sub FormOutline_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        ' Each activation refreshes the export menu for the global Summary.
        ExportManager.UpdateExportMenu(Summary)
    End Sub
    Private Sub FormOutline_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        WorkingAreaValue = MdiParent.ClientRectangle
        ' The height stops at the bottom of the parent's toolstrip: with a client height of 800
        ' and a toolstrip at top 24 and 25 high, the area is 751 pixels.
        WorkingAreaValue.Height = MdiParent.ClientSize.Height - FormMDI.ToolStrip1.Top - FormMDI.ToolStrip1.Height
        RestoreWindow(Me, WorkingAreaValue)
        Icon = MdiParent.Icon
        Text = "Plan Outline"
        ' The timer drives the drag edge scrolling; it stays off until DragOver arms it.
        Timer1.Enabled = False
        Timer1.Interval = 200
    End Sub
    Private Sub FormOutline_FormClosing(ByVal sender As Object, ByVal e As System.Windows.Forms.FormClosingEventArgs) Handles MyBase.FormClosing
        Try
            ' SkipSaveDataTest skips the prompt and counts as No, so the close goes ahead without
            ' saving.
            If SkipSaveDataTest Then
                DialogResult = Windows.Forms.DialogResult.No
            Else
                Dim SaveDataButtons As MessageBoxButtons
                ' When the session is ending the prompt is Yes/No only, since a cancelled close
                ' could not hold the session open.
                If OSexit Then
                    SaveDataButtons = MessageBoxButtons.YesNo
                Else
                    SaveDataButtons = MessageBoxButtons.YesNoCancel
                End If
                ' DialogResult here is this form's own property, holding the answer from the
                ' parent's save prompt; only Cancel keeps the form open.
                DialogResult = CType(FormMDI.DoSaveOfCurrentDataIfChanged(SaveDataButtons), DialogResult)
            End If
            If DialogResult = Windows.Forms.DialogResult.Cancel Then
                e.Cancel = True
            Else
                CalculationResultsInvalid = False
                ' Set before any teardown so the Move and Resize events raised from here on stop
                ' saving geometry.
                FormOutlineClosing = True
                ' remove all display forms'
                DisplayManager.CloseAllCalculationDisplays(False)
                ' Removes the Windows menu entries that AddWindowsMenu added.
                DeleteWindowsMenu()
                If CurrentSummaryObject IsNot Nothing Then
                    PrintManager.ClearPrintMenu()
                    ExportManager.RemoveExportMenu(CurrentSummaryObject)
                End If
                RemoveAllObjects()
                DataGridViewParmChanges = Nothing
                CascadeToolStripMenuItem.Enabled = False
                TileHorizontalToolStripMenuItem.Enabled = False
                TileVerticalToolStripMenuItem.Enabled = False
                ArrangeIconsToolStripMenuItem.Enabled = False
                CloseToolStripMenuItem.Enabled = False
                SaveForecastToolStripButton.Enabled = False
                CalculateForecastToolStripButton.Enabled = False
                RunMonteCarloToolStripButton.Enabled = False
                DecisionRulesToolStripButton.Enabled = False
                SaveToolStripMenuItem.Enabled = False
                SaveAsToolStripMenuItem.Enabled = False
                PrintToolStripMenuItem.Enabled = False
                ExportToolStripMenuItem.Enabled = False
                CalculateForecastToolStripMenuItem.Enabled = False
                RunMonteCarloToolStripMenuItem.Enabled = False
                XMLDocSavedVersion = BuildXMLDocFromForecasterObjects() ' saves XMLDoc of objects for later potential restore, if we reuse this map to do a SaveAs (Save As button)
                DataFilePath = ""  '2/25/07
                CurrentFileName = ""
                FormMDI.Text = "Forecaster " & VersionCaption  ' "Forecaster v3.3.0.2"
                ' probably not necessary:
                MDIChildOutline = Nothing
            End If
        Catch fex As ForecasterException
            Dim ThisMessage As String = fex.Message
            ' The inner message is shown first, then the outer one, on separate lines.
            If fex.InnerException IsNot Nothing Then ThisMessage = fex.InnerException.Message & vbCrLf & ThisMessage
            MyMsgBox(ThisMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ae As ApplicationException
            ExceptionManager.Publish(ae)
            MyMsgBox(ae.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
#End Region
    ''' <summary>
    ''' Adds a separator and an item titled with this form's caption to the given menu; clicking the
    ''' item brings this form back.
    ''' </summary>
    Public Sub AddWindowsMenu(ByVal theWindowsToolStripMenuItem As ToolStripMenuItem)
        WindowsToolStripMenuItem = theWindowsToolStripMenuItem
        Tss = New ToolStripSeparator
        Tsmi = New ToolStripMenuItem()
        Tsmi.Text = Text
        WindowsToolStripMenuItem.DropDownItems.Add(Tss)
        WindowsToolStripMenuItem.DropDownItems.Add(Tsmi)
        AddHandler Tsmi.Click, AddressOf MenuItem_Click
    End Sub
    Private Sub DeleteWindowsMenu()
        WindowsToolStripMenuItem.DropDownItems.Remove(Tsmi)
        WindowsToolStripMenuItem.DropDownItems.Remove(Tss)
    End Sub
    Private Sub MenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Try
            Me.Show()
            ' Mono brings a minimized MDI child back at its icon's bounds; its Bounds still hold
            ' the size it had, which it is given back.
            Dim OwnBounds As Rectangle = Me.Bounds
            Dim WasMinimized As Boolean = Me.WindowState = FormWindowState.Minimized
            Me.WindowState = FormWindowState.Normal
            ' The saved bounds are put back only when the form was minimized on a Unix platform;
            ' elsewhere the platform's own restore is kept.
            If WasMinimized AndAlso Environment.OSVersion.Platform = PlatformID.Unix Then Me.Bounds = OwnBounds
            Me.Activate()
        Catch ex As ForecasterException
            Dim ThisMessage As String = ex.Message
            If ex.InnerException IsNot Nothing Then ThisMessage = ex.InnerException.Message & vbCrLf & ThisMessage
            MyMsgBox(ThisMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ae As ApplicationException
            ExceptionManager.Publish(ae)
            MyMsgBox(ae.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Hides the item grid and cuts the tree back to the lone top node. BeginUpdate and EndUpdate
    ''' stop redraws while the nodes change, and DoEvents lets the repaint happen at once.
    ''' </summary>
    Public Sub ClearDisplay()
        DataGridView1.Visible = False
        TreeView1.BeginUpdate()
        BuildTreeViewStub(TreeView1, ImageList1)
        TreeView1.EndUpdate()
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Rebuilds every node from the plan objects; any earlier selection and scroll position are
    ''' lost, so callers restore them by ID afterwards.
    ''' </summary>
    Public Sub BuildNewTreeView()
        TreeView1.BeginUpdate()
        BuildTreeViewFromObjects(TreeView1, ImageList1)
        TreeView1.EndUpdate()
        TreeView1.Visible = True
        Application.DoEvents()
    End Sub
    ''' <summary>
    ''' Save stays disabled until something changes; InitializeControls sets up everything else.
    ''' </summary>
    Public Sub Initialize()
        SaveToolStripMenuItem.Enabled = False
        SaveForecastToolStripButton.Enabled = False
        InitializeControls()
    End Sub
    Private Sub InitializeControls()
        With DataGridView1
            ' Initialize the DataGridView.
            If .ColumnCount = 0 Then
                .Columns.Add("ItemCol", " Item")
                .Columns.Add("ValueCol", " Value")
            End If
            .Columns(0).HeaderText = " Item"
            .Columns(1).HeaderText = " Value"
        End With
        ' Every toolstrip item starts hidden, disabled and blank; ConfigureToolStrip on the
        ' selected item decides what shows.
        With ToolStrip1
            For I As Integer = 0 To .Items.Count - 1
                .Items(I).Visible = False
                .Items(I).Enabled = False
                .Items(I).Text = ""
            Next
            .Refresh()
        End With
        ' A plan with no parameters cannot be calculated, so both calculate controls follow the
        ' count.
        If ParametersCollection.Count = 0 Then ''
            CalculateForecastToolStripMenuItem.Enabled = False
            CalculateForecastToolStripButton.Enabled = False
        Else
            CalculateForecastToolStripMenuItem.Enabled = True
            CalculateForecastToolStripButton.Enabled = True
        End If
        If IsVirginPlan() Then ''
            SaveAsToolStripMenuItem.Enabled = False
        Else
            SaveAsToolStripMenuItem.Enabled = True
        End If
        CascadeToolStripMenuItem.Enabled = True
        TileHorizontalToolStripMenuItem.Enabled = True
        TileVerticalToolStripMenuItem.Enabled = True
        ArrangeIconsToolStripMenuItem.Enabled = True
        PrintToolStripMenuItem.Enabled = True
        ExportToolStripMenuItem.Enabled = True
        RunMonteCarloToolStripMenuItem.Enabled = False
        RunMonteCarloToolStripButton.Enabled = False
        DecisionRulesToolStripButton.Enabled = False
        TabControl1.SelectedTab = TabPageData
        Application.DoEvents()
        ' The old summary's print and export menus are removed before the new summary object
        ' replaces it; otherwise menus tied to the old object would remain.
        If CurrentSummaryObject IsNot Nothing Then
            PrintManager.RemovePrintMenu(CurrentSummaryObject)
            ExportManager.RemoveExportMenu(CurrentSummaryObject)
        End If
        CurrentSummaryObject = New PlanItem("summary")
        SelectTreeNode(CurrentSummaryObject.ObjectIDStamp)
        PrintManager.AddPrintMenu(CurrentSummaryObject)
        ExportManager.UpdateExportMenu(CurrentSummaryObject)
        Application.DoEvents()
    End Sub
    Private Sub DataGridView1_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.DoubleClick
        ' A double-click on the item grid acts like the first toolstrip button, opening the
        ' data-entry dialog with button number 1.
        Button1ToolStripButton.PerformClick()
    End Sub
    Private Sub DataGridView1_ColumnWidthChanged(ByVal sender As Object, ByVal e As System.Windows.Forms.DataGridViewColumnEventArgs) Handles DataGridView1.ColumnWidthChanged
        ' Column sizing is skipped while minimized.
        If WindowState <> FormWindowState.Minimized Then
            DisplayManager.ResizeColWidths(DataGridView1)
        End If
    End Sub
    Private Sub DataGridView1_Resize1(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.Resize
        If WindowState <> FormWindowState.Minimized Then
            DisplayManager.ResizeColWidths(DataGridView1)
        End If
    End Sub
    Private Sub DataGridView1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles DataGridView1.SelectionChanged
        ' Clearing every selection keeps the grid display-only.
        DataGridView1.ClearSelection()
    End Sub
    Public Sub RichTextBoxLoadText(ByRef ResourceArray() As Byte)
        ' ASCII decoding turns any byte above 127 into a question mark, so the RTF must be plain
        ' ASCII.
        Dim ae As New System.Text.ASCIIEncoding
        RichTextBox1.Rtf = ae.GetString(ResourceArray)
    End Sub
    Public Sub RichTextBoxLoadText(ByRef ResourceString As String)
        RichTextBox1.Rtf = ResourceString
    End Sub
    Private Sub RichTextBox1_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RichTextBox1.SelectionChanged
        ' Collapsing each selection keeps the help text display-only.
        RichTextBox1.SelectionLength = 0
    End Sub
    ''' <summary>
    ''' Central edit path for toolstrip buttons, copy drops and the Delete key, which passes -1. A
    ''' delete removes the object after a prompt. Any other button snapshots the plan to XML, opens
    ''' the dialog on the object GetDataEntryTargetObject returns, and restores the snapshot on
    ''' cancel. The tree is then rebuilt, the scroll position restored and a node reselected by ID.
    ''' </summary>
    Private Sub DataEntryDialog_Request(ByVal ForecasterObject As PlanItem, ByVal ButtonNumber As Integer, Optional ByRef DragDroppedNodeObject As PlanItem = Nothing)
        Try
            Dim XMLDoc As XmlDocument
            Dim NodeToStartFrom As TreeNode = Nothing
            Dim LabeledNodeID As String = ""
            Dim LabeledNodeText As String = ""
            Dim DataEntryTargetObject As PlanItem
            Dim NewChangesMerged As Boolean
            Dim BadNews As String
            Dim CancelEdit As Boolean
            NewChangesMerged = False  'initially
            ScrollToSavedTopNode = False
            ' The deleted node will be gone after the rebuild, so the previous visible node saved
            ' by AfterSelect is reselected instead.
            If ForecasterObject.IsDeleteButton(ButtonNumber) Then  ' test if user wants to delete drop-down Object'
                ScrollToSavedTopNode = True
                NodeToStartFrom = TreeView1.TopNode
                LabeledNodeID = SavedPrevVisibleTreeNodeObjectID
                If HandleDeleteRequest(ForecasterObject) Then
                    NewChangesMerged = True
                    DisplayManager.CloseAllCalculationDisplays(True)  ' 9/18/07
                    BadNews = ProcessAllParameterChangeInstructions(ForecasterObject)
                    ' Problems reported while reprocessing the parameter-change instructions
                    ' become a ForecasterException, shown as a warning after the deletion has
                    ' already happened.
                    If BadNews.Length > 0 Then Throw New ForecasterException(BadNews)
                    UpdateAccountObjectsAfterSourceRankEdit()
                    EstablishShortFallRanking()
                Else
                    ' A declined delete leaves the tree as it is, with no rebuild.
                    Exit Sub
                End If
            Else  ' not delete button
                ' A -1 request whose object is not a delete target skips the dialog and only
                ' rebuilds the tree, selecting by an empty ID.
                If ButtonNumber <> -1 Then '
                    ParametersCollection.Item(1).PendingSpecifiedPayoutSequence = ParametersCollection.Item(1).IsSpecifiedPayoutSequence
                    ' Taken before anything is edited, so a cancel can rebuild every object
                    ' exactly as it was.
                    XMLDoc = BuildXMLDocFromForecasterObjects() ' saves XMLDoc of objects for later potential restore
                    DataEntryTargetObject = ForecasterObject.GetDataEntryTargetObject(ButtonNumber)
                    If DragDroppedNodeObject IsNot Nothing Then  ' means drag and drop
                        ScrollToSavedTopNode = True
                        NodeToStartFrom = SavedTopNodeAfterDrop
                        LabeledNodeText = DragDroppedNodeObject.ObjectIDStamp
                        ' add insert the desired NODE to anchor new node with in treeview:
                        DragDroppedNodeObject.BuildXMLItemNode(Nothing, Nothing, 0, DataEntryTargetObject, Nothing)
                    Else  ' not drag and drop
                        ScrollToSavedTopNode = False
                        NodeToStartFrom = TreeView1.TopNode
                        SavedTopNodeAtStart = NodeToStartFrom
                    End If

                    LabeledNodeID = DataEntryTargetObject.ObjectIDStamp
                    DisplayManager.CloseAllCalculationDisplays(True)
                    RunMonteCarloToolStripMenuItem.Enabled = False
                    RunMonteCarloToolStripButton.Enabled = False
                    DecisionRulesToolStripButton.Enabled = False
                    DialogFormDataEntry = New FormDataEntry
                    DialogFormDataEntry.Owner = Me
                    ' The dialog is owned by this form and shown modally, so the rest of this
                    ' method runs only after it closes.
                    DialogFormDataEntry.InitializeDataEntryDialog(DataEntryTargetObject, False, False)
                    If DialogFormDataEntry.ShowDialog() = Windows.Forms.DialogResult.OK Then
                        ' delay updating AA item until TN has been created
                        DataEntryTargetObject.AaTitle = DataEntryTargetObject.Title
                    Else
                        CancelEdit = True
                        ScrollToSavedTopNode = True
                        NodeToStartFrom = SavedTopNodeAtStart
                        ' After a cancelled drag, the dragged item's ID is reselected; after other
                        ' cancels, the node selected before the edit is.
                        If LabeledNodeText.Length > 0 Then
                            LabeledNodeID = LabeledNodeText
                        Else
                            LabeledNodeID = SavedSelectedTreeNodeObjectID
                        End If
                        ' even the smallest change was backed out
                        RemoveAllObjects()
                        BuildObjectsFromXMLDoc(XMLDoc)
                        BackOutSourceRankEditChanges()
                    End If
                    ' Parameters and the parameter-change dictionaries are rebuilt whether the
                    ' edit was saved or cancelled.
                    Parameters = ParametersCollection.AddNewItem(Nothing)
                    BuildAllParamChangeDictionaries()
                    If Not CancelEdit Then
                        UpdateAccountObjectsAfterSourceRankEdit()
                        ' A saved edit counts as a change only if the parent reports changed data,
                        ' so an OK with no real change leaves the menus alone.
                        If FormMDI.DataIsChanged Then NewChangesMerged = True
                    End If
                    EstablishShortFallRanking()

                    Application.DoEvents()
                    DialogFormDataEntry.Dispose()
                    DialogFormDataEntry = Nothing
                End If
            End If
            If NewChangesMerged Then ResetUserMenusAndIcons()
            BuildNewTreeView()
            If ScrollToSavedTopNode Then
                ' The top node belongs to the old tree, so its PlanItem's ObjectIDStamp, read
                ' late-bound, finds its replacement in the new tree.
                SetTreeViewScrollPosition(NodeToStartFrom.Tag.ObjectIDStamp)
            End If
            SelectTreeNode(LabeledNodeID)  '
            Application.DoEvents()
        Catch fex As ForecasterException
            Dim ThisMessage As String = fex.Message
            If fex.InnerException IsNot Nothing Then ThisMessage = fex.InnerException.Message & vbCrLf & ThisMessage
            MyMsgBox(ThisMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ae As ApplicationException
            ExceptionManager.Publish(ae)
            ' The "1." and "2." suffixes tell which handler caught the error.
            MyMsgBox(ae.Message & vbCrLf & vbCrLf & "1. DataEntryDialog_Request.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. DataEntryDialog_Request.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Any change to the plan enables save and calculate and disables Monte Carlo and decision
    ''' rules.
    ''' </summary>
    Public Sub ResetUserMenusAndIcons()
        SaveAsToolStripMenuItem.Enabled = True
        SaveToolStripMenuItem.Enabled = True
        SaveForecastToolStripButton.Enabled = True
        CalculateForecastToolStripMenuItem.Enabled = True
        CalculateForecastToolStripButton.Enabled = True
        RunMonteCarloToolStripMenuItem.Enabled = False
        RunMonteCarloToolStripButton.Enabled = False
        DecisionRulesToolStripButton.Enabled = False
    End Sub
#Region "Recursive Treeview Click Routine"
    ''' <summary>
    ''' Follows the last child at each level. For a root whose last child B holds B1 and B2, the
    ''' result is B2. An empty tree gives Nothing.
    ''' </summary>
    Public Function GetBottomTreeNode() As TreeNode
        Dim Node As TreeNode = Nothing
        If TreeView1.Nodes.Count > 0 Then
            CallRecursiveGetBottomTreeNode(TreeView1.Nodes(TreeView1.Nodes.Count - 1), Node)
        End If
        Return Node
    End Function
    Private Sub CallRecursiveGetBottomTreeNode(ByVal Node As TreeNode, ByRef TheTreeNode As TreeNode)
        If Node.Nodes.Count > 0 Then
            CallRecursiveGetBottomTreeNode(Node.Nodes(Node.Nodes.Count - 1), TheTreeNode)
            Exit Sub
        End If
        TheTreeNode = Node
    End Sub
    ''' <summary>
    ''' Depth-first search by ObjectIDStamp that stops at the first match. When nothing matches,
    ''' TheTreeNode keeps the value it came in with.
    ''' </summary>
    Public Sub GetTreeNode(ByVal TargetID As String, ByRef TheTreeNode As TreeNode)
        Dim Index As Integer
        For Index = 0 To TreeView1.Nodes.Count - 1
            If CallRecursiveGetTreeNode(TreeView1.Nodes(Index), TargetID, TheTreeNode) = False Then
                Exit For
            End If
        Next
    End Sub
    ''' <summary>
    ''' Returns False once found, so every caller up the recursion stops at once; True means keep
    ''' searching. Each visited node's Tag is read as a PlanItem.
    ''' </summary>
    Private Function CallRecursiveGetTreeNode(ByVal Node As TreeNode, ByVal TargetID As String, ByRef TheTreeNode As TreeNode) As Boolean
        Dim Index As Integer
        Dim TheTag As PlanItem = CType(Node.Tag, PlanItem)
        With TheTag
            If .ObjectIDStamp = TargetID Then
                TheTreeNode = Node
                Return False
            Else
                For Index = 0 To Node.Nodes.Count - 1
                    If CallRecursiveGetTreeNode(Node.Nodes(Index), TargetID, TheTreeNode) = False Then
                        Return False
                    End If
                Next
            End If
        End With
        Return True
    End Function
    ''' <summary>
    ''' Selects the first node in depth-first order whose ObjectIDStamp matches; with no match the
    ''' selection is left as it was.
    ''' </summary>
    Public Sub SelectTreeNode(ByVal TargetID As String)
        Dim Index As Integer
        For Index = 0 To TreeView1.Nodes.Count - 1
            If CallRecursiveSelectTreeNode(TreeView1.Nodes(Index), TargetID) = False Then
                Exit Sub
            End If
        Next
    End Sub
    ''' <summary>
    ''' Matches on the integer MyID and skips nodes without a Tag.
    ''' </summary>
    Public Sub SelectTreeNode(ByVal TargetID As Integer)
        Dim Index As Integer
        For Index = 0 To TreeView1.Nodes.Count - 1
            If CallRecursiveSelectTreeNode(TreeView1.Nodes(Index), TargetID) = False Then
                Exit Sub
            End If
        Next
    End Sub
    Private Function CallRecursiveSelectTreeNode(ByVal Node As TreeNode, ByVal TargetID As String) As Boolean
        Dim Index As Integer
        Dim TheTag As PlanItem = CType(Node.Tag, PlanItem)
        With TheTag
            If .ObjectIDStamp = TargetID Then
                TreeView1.SelectedNode = Node
                Return False
            Else
                For Index = 0 To Node.Nodes.Count - 1
                    If CallRecursiveSelectTreeNode(Node.Nodes(Index), TargetID) = False Then
                        Return False
                    End If
                Next
            End If
        End With
        Return True
    End Function
    Private Function CallRecursiveSelectTreeNode(ByVal Node As TreeNode, ByVal TargetID As Integer) As Boolean
        Dim Index As Integer
        If Node.Tag IsNot Nothing AndAlso DirectCast(Node.Tag, PlanItem).MyID = TargetID Then
            TreeView1.SelectedNode = Node
            Return False
        Else
            For Index = 0 To Node.Nodes.Count - 1
                If CallRecursiveSelectTreeNode(Node.Nodes(Index), TargetID) = False Then
                    Return False
                End If
            Next
        End If
        Return True
    End Function
#End Region
#Region "ToolStrip component Button routines"
    ''' <summary>
    ''' Each button passes the PlanItem held in its own Tag, late-bound, and its number 1 to 8
    ''' becomes the button number of the data-entry request.
    ''' </summary>
    Private Sub Button1ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1ToolStripButton.Click
        DataEntryDialog_Request(DirectCast(sender.tag, PlanItem), 1)
    End Sub
    Private Sub Button2ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button2ToolStripButton.Click
        DataEntryDialog_Request(DirectCast(sender.tag, PlanItem), 2)
    End Sub
    Private Sub Button3ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button3ToolStripButton.Click
        DataEntryDialog_Request(DirectCast(sender.tag, PlanItem), 3)
    End Sub
    Private Sub Button4ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button4ToolStripButton.Click
        DataEntryDialog_Request(DirectCast(sender.tag, PlanItem), 4)
    End Sub
    Private Sub Button5ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button5ToolStripButton.Click
        DataEntryDialog_Request(DirectCast(sender.tag, PlanItem), 5)
    End Sub
    Private Sub Button6ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button6ToolStripButton.Click
        DataEntryDialog_Request(DirectCast(sender.tag, PlanItem), 6)
    End Sub
    Private Sub Button7ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button7ToolStripButton.Click
        DataEntryDialog_Request(DirectCast(sender.tag, PlanItem), 7)
    End Sub
    Private Sub Button8ToolStripButton_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button8ToolStripButton.Click
        DataEntryDialog_Request(DirectCast(sender.tag, PlanItem), 8)
    End Sub
    ''' <summary>
    ''' The prompt names the object type and the text of the node saved at selection. A No falls off
    ''' the end of the function, which returns False.
    ''' </summary>
    Private Function HandleDeleteRequest(ByVal ForecasterObject As PlanItem) As Boolean
        ' returns true if deletion completed; false if user cancels deletion.
        If MyMsgBox("Delete " & ForecasterObject.ObjectType & " """ & SavedSelectedTreeNodeText & """?", MsgBoxStyle.Question, "Forecaster - Confirm Delete?", Windows.Forms.MessageBoxButtons.YesNo) = MsgBoxResult.Yes Then
            RemoveThisObject(ForecasterObject)
            Return True
        End If
    End Function
#End Region
#Region "Treeview Routines"
    Private Sub TreeViewKeyUp(ByVal sender As Object, ByVal e As KeyEventArgs) Handles TreeView1.KeyUp
        Dim tv As System.Windows.Forms.TreeView = CType(sender, System.Windows.Forms.TreeView)
        Try
            ' Delete sends button number -1, so DataEntryDialog_Request takes its delete path when
            ' the object treats -1 as a delete.
            If e.KeyCode = Keys.Delete Then
                ' below actually deletes object, then rebuilds treeview
                DataEntryDialog_Request(DirectCast(tv.SelectedNode.Tag, PlanItem), -1)
                Application.DoEvents()
            End If
        Catch fex As ForecasterException
            Dim ThisMessage As String = fex.Message
            If fex.InnerException IsNot Nothing Then ThisMessage = fex.InnerException.Message & vbCrLf & ThisMessage
            MyMsgBox(ThisMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ae As ApplicationException
            ExceptionManager.Publish(ae)
            MyMsgBox(ae.Message & vbCrLf & vbCrLf & "1. TreeViewKeyUp.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. TreeViewKeyUp.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    Private Sub TreeView1_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles TreeView1.MouseUp
        Try
            ' A mouse release ends any drag, so the edge scroll timer is stopped.
            Timer1.Enabled = False
            Dim MyHitTest As TreeViewHitTestInfo = CType(sender, TreeView).HitTest(e.X, e.Y)
            If MyHitTest Is Nothing OrElse MyHitTest.Node Is Nothing OrElse MyHitTest.Node.Tag Is Nothing Then Exit Sub
            Dim ThatPage As PlanItem = CType(MyHitTest.Node.Tag, PlanItem)
            ' Only parameterchange collection headings go on; other nodes are handled by
            ' AfterSelect.
            If ThatPage.ObjectType <> "collection" OrElse ThatPage.CollectionType <> "parameterchange" Then Exit Sub
            If SavedSelectedTreeNodeObjectID <> ThatPage.ObjectIDStamp Then TreeView1.SelectedNode = MyHitTest.Node
            ' The parent's local changes are merged into its MergedParamChangeDictionary before
            ' either view is shown.
            MergeParamChangeDictionaries(ThatPage.Parent)  ' merge in local parm changes
            ' The left button shows the merged changes with the parent's own ones in bold blue.
            ' The right button shows only the parent's own changes, without highlighting, since no
            ' local dictionary is passed.
            If e.Button = MouseButtons.Left Then
                ShowParmChanges(ThatPage.Parent.MergedParamChangeDictionary, ThatPage.Parent.ParamChangeDictionary)
            ElseIf e.Button = MouseButtons.Right Then
                ShowParmChanges(ThatPage.Parent.ParamChangeDictionary)
            End If
            ThatPage = Nothing
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. TreeView1_MouseUp", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    Private Sub TreeViewDoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.DoubleClick
        ' DoubleClickInstructs gates the whole ignore toggle.
        If DoubleClickInstructs Then
            Try
                Dim tv As System.Windows.Forms.TreeView = CType(sender, System.Windows.Forms.TreeView)
                If tv.SelectedNode Is Nothing OrElse tv.SelectedNode.Tag Is Nothing Then Exit Sub
                Dim ThatPage As PlanItem = CType(tv.SelectedNode.Tag, PlanItem)
                With ThatPage
                    Select Case .ObjectType
                        ' Toggling IgnoreNow restyles only this node, without a rebuild; the fonts
                        ' come from the first tree build.
                        Case "parameterchange", "transfer", "cost", "withdrawal", "deposit", "beneficiary"
                            If .IgnoreNow Then
                                .IgnoreNow = False
                                tv.SelectedNode.NodeFont = NormalFontValue
                                tv.SelectedNode.ForeColor = Color.Black
                            Else
                                .IgnoreNow = True
                                tv.SelectedNode.NodeFont = StrikeoutFontValue
                                tv.SelectedNode.ForeColor = Color.Red
                            End If
                            RefreshDataGrid(ThatPage)
                    End Select
                End With
                ' The dictionaries are rebuilt and the save button reset after every double click,
                ' even on nodes whose type is not toggled.
                BuildAllParamChangeDictionaries()
                If FormMDI.DataIsChanged Then
                    DataChanged = True
                    SaveForecastToolStripButton.Enabled = True
                Else
                    SaveForecastToolStripButton.Enabled = False
                End If
            Catch fex As ForecasterException
                Dim ThisMessage As String = fex.Message
                If fex.InnerException IsNot Nothing Then ThisMessage = fex.InnerException.Message & vbCrLf & ThisMessage
                MyMsgBox(ThisMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
            Catch ae As ApplicationException
                ExceptionManager.Publish(ae)
                MyMsgBox(ae.Message & vbCrLf & vbCrLf & "1. TreeViewAfterSelect.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Catch ex As Exception
                ExceptionManager.Publish(ex)
                MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. TreeViewAfterSelect.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End Try
        End If
    End Sub
    Private Sub TreeViewClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles TreeView1.Click
        Try
            TabControl1.SelectedTab = TabPageData
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "1. TreeView1_MouseUp", MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    Private Sub TreeViewAfterSelect(ByVal sender As Object, ByVal e As System.Windows.Forms.TreeViewEventArgs) Handles TreeView1.AfterSelect
        Try
            Dim tv As System.Windows.Forms.TreeView = CType(sender, System.Windows.Forms.TreeView)
            If tv.SelectedNode IsNot Nothing AndAlso tv.SelectedNode.Tag IsNot Nothing Then
                ' Saves the node to reselect if the selected item is deleted. If the previous
                ' visible node is a collection holding one item, its Parent's ID is saved instead.
                ' An emptied instruction collection loses its heading on rebuild, while the Parent
                ' remains.
                If tv.SelectedNode.PrevVisibleNode IsNot Nothing AndAlso tv.SelectedNode.PrevVisibleNode.Tag IsNot Nothing Then
                    Dim thePageForPV As PlanItem = CType(tv.SelectedNode.PrevVisibleNode.Tag, PlanItem)
                    If thePageForPV.ObjectType = "collection" AndAlso thePageForPV.theCollection.Count = 1 Then
                        If thePageForPV.Parent.ObjectIDStamp IsNot Nothing Then SavedPrevVisibleTreeNodeObjectID = thePageForPV.Parent.ObjectIDStamp
                    Else  ' just store pv node's OID
                        SavedPrevVisibleTreeNodeObjectID = thePageForPV.ObjectIDStamp
                    End If
                End If
                Dim ThisTreeNodesDataTag As PlanItem = CType(tv.SelectedNode.Tag, PlanItem)
                With ThisTreeNodesDataTag
                    SavedSelectedTreeNodeObjectID = .ObjectIDStamp
                    SavedSelectedTreeNodeText = tv.SelectedNode.Text
                    ' "collection", "summary", "params", "account", "ira", "insurance", "pension", "annuity", "person", "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                    If .ObjectType <> "collection" OrElse .CollectionType <> "parameterchange" Then RefreshDataGrid(ThisTreeNodesDataTag)
                    .ConfigureToolStrip(ToolStrip1)
                    .LoadHelpTabText(Me)
                End With ' end of ThisTreeNodesDataTag
                TabControl1.SelectedTab = TabPageData
            End If
        Catch fex As ForecasterException
            Dim ThisMessage As String = fex.Message
            If fex.InnerException IsNot Nothing Then ThisMessage = fex.InnerException.Message & vbCrLf & ThisMessage
            MyMsgBox(ThisMessage, MsgBoxStyle.Exclamation, "Forecaster", MessageBoxButtons.OK)
        Catch ae As ApplicationException
            ExceptionManager.Publish(ae)
            MyMsgBox(ae.Message & vbCrLf & vbCrLf & "1. TreeViewAfterSelect.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        Catch ex As Exception
            ExceptionManager.Publish(ex)
            MyMsgBox(ex.Message & vbCrLf & vbCrLf & "2. TreeViewAfterSelect.", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
        End Try
    End Sub
    ''' <summary>
    ''' Hides the parameter-change grid, empties the item grid, fills it from the item and refits
    ''' the columns.
    ''' </summary>
    Private Sub RefreshDataGrid(ByVal forecasterObject As PlanItem)
        If DataGridViewParmChanges IsNot Nothing Then DataGridViewParmChanges.Visible = False
        DataGridView1.Visible = True
        DataGridView1.BringToFront()
        DataGridView1.RowCount = 0
        forecasterObject.PopulateOutlineGrid(DataGridView1, False)
        DisplayManager.ResizeColWidths(DataGridView1)
    End Sub
#End Region
#Region "ParmChange DataGridView Routines"
    Private Sub DataGridViewParmChanges_SelectionChanged(ByVal sender As Object, ByVal e As System.EventArgs)
        CType(sender, DataGridView).ClearSelection()
    End Sub
    Private Sub DataGridViewParmChanges_Resize(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim dgv As DataGridView = DirectCast(sender, DataGridView)
        DataGridViewParmChangesResize(dgv)
    End Sub
    Private Sub DataGridViewParmChangesResize(ByVal theDataGridView As DataGridView)
        ' Don't adjust if this method is reentered.
        Static inResize As Boolean = False

        ' If we are already adjusting the column widths,
        ' stop because this event will be triggered again
        ' by an adjustment.
        If inResize Then Exit Sub
        Dim wid As Int32
        Dim columnSum As Int32
        Dim loops As Integer = 0
        With theDataGridView
            ' Trap error when the form closes and this
            ' code executes causing the DataGridView's size
            ' to be reduced to zero.
            If (.Columns.Count = 0) OrElse (.Width < 10) Then Exit Sub
            .SuspendLayout()  ' 9/6/07
            inResize = True  ' prevents reentrant calls due to our adjustments to form
            wid = .Width - 4

            ' Find the total of the minimum widths of the columns.
            For i As Integer = 0 To .Columns.Count - 1
                columnSum += .Columns(i).MinimumWidth
            Next i

            ' Loop while the columns fit the available
            ' space, making at most two adjustments.
            Do Until (columnSum >= wid) OrElse (loops > 1)
                ' Hide the grid while the columns are adjusted.
                .Visible = False

                ' Spread the available width over the columns,
                ' in proportion to each column's MinimumWidth.
                For i As Integer = 0 To .Columns.Count - 1
                    .Columns(i).Width = CInt(wid * (.Columns(i).MinimumWidth / columnSum))
                Next i

                loops += 1
                ' If all columns are displayed, we are done.
                If .DisplayedColumnCount(False) = .Columns.Count Then Exit Do
                ' Readjust the width available
                ' to account for the vertical scroll bar.
                wid = .Width - SystemInformation.VerticalScrollBarWidth - 4

            Loop
            ' show the grid again
            .Visible = True
            inResize = False
            .ResumeLayout()
        End With
    End Sub
    ''' <summary>
    ''' Shows the given dictionary one row per entry, in the dictionary's enumeration order. Cells
    ''' for changes in LocalParamChangeDictionary are bold blue. The grid and its two handlers are
    ''' created only once, inside Panel1.
    ''' </summary>
    Public Sub ShowParmChanges(ByRef ParamChangeDictionary As Dictionary(Of Integer, ParmChange), Optional ByRef LocalParamChangeDictionary As Dictionary(Of Integer, ParmChange) = Nothing)
        DataGridView1.Visible = False
        LocalParamChangeDictionaryParm = LocalParamChangeDictionary
        If DataGridViewParmChanges Is Nothing Then
            DataGridViewParmChanges = CreateDataGridView(Panel1, ToolStrip1.Height)
            AddHandler DataGridViewParmChanges.SelectionChanged, AddressOf Me.DataGridViewParmChanges_SelectionChanged
            AddHandler DataGridViewParmChanges.Resize, AddressOf Me.DataGridViewParmChanges_Resize
        End If
        DataGridViewParmChanges.Visible = True
        With DataGridViewParmChanges
            ' Removing the columns first lets every call rebuild the same fourteen columns from
            ' scratch.
            .ColumnCount = 0
            .Columns.Add("Col1", "Year")
            .Columns("Col1").Width = 50
            .Columns("Col1").MinimumWidth = 50
            .Columns.Add("Col2", "ROI")
            .Columns("Col2").Width = 40
            .Columns("Col2").MinimumWidth = 40
            .Columns.Add("Col3", "Fed Tax")
            .Columns("Col3").Width = 40
            .Columns("Col3").MinimumWidth = 40
            .Columns.Add("Col4", "State Tax")
            .Columns("Col4").Width = 40
            .Columns("Col4").MinimumWidth = 40
            .Columns.Add("Col5", "Fed Cap Gains Tax")
            .Columns("Col5").Width = 50
            .Columns("Col5").MinimumWidth = 50
            .Columns.Add("Col6", "COLA")
            .Columns("Col6").Width = 40
            .Columns("Col6").MinimumWidth = 40
            .Columns.Add("Col7", "Retirement Living Expense")
            .Columns("Col7").Width = 60
            .Columns("Col7").MinimumWidth = 60
            .Columns.Add("Col8", "Individual Gift Tax Exclusion")
            .Columns("Col8").Width = 60
            .Columns("Col8").MinimumWidth = 60
            .Columns.Add("Col9", "Individual Gift Tax Exclude Indexing")
            .Columns("Col9").Width = 60
            .Columns("Col9").MinimumWidth = 60
            .Columns.Add("Col10", "Unified Credit Tax Exemption")
            .Columns("Col10").Width = 70
            .Columns("Col10").MinimumWidth = 70
            .Columns.Add("Col11", "Unified Credit Tax Exemp Indexing")
            .Columns("Col11").Width = 60
            .Columns("Col11").MinimumWidth = 60
            .Columns.Add("Col12", "Excess Estate Tax Rate")
            .Columns("Col12").Width = 50
            .Columns("Col12").MinimumWidth = 50
            .Columns.Add("Col13", "Excess Gift Tax Rate")
            .Columns("Col13").Width = 50
            .Columns("Col13").MinimumWidth = 50
            ' The last column repeats the year, filled from the same EffectiveYear as the first.
            .Columns.Add("Col14", "Year")
            .Columns("Col14").Width = 50
            .Columns("Col14").MinimumWidth = 50
            .AllowUserToAddRows = False
            .AllowUserToDeleteRows = False
            .AutoSizeRowsMode = DataGridViewAutoSizeRowsMode.DisplayedCellsExceptHeaders
            .ColumnHeadersHeightSizeMode = DataGridViewColumnHeadersHeightSizeMode.AutoSize
            .EditMode = DataGridViewEditMode.EditProgrammatically
            .ReadOnly = True
            .RowHeadersWidth = 4
            .RowHeadersVisible = False
            .ScrollBars = ScrollBars.Both
            .BorderStyle = BorderStyle.FixedSingle
            .Dock = DockStyle.Fill
            .Visible = True
            .Show()
            .BringToFront()
        End With
        Dim theRow As DataGridViewRow
        Dim pch As ParmChange
        Dim theRows As DataGridViewRowCollection
        Dim CurrRowIndex As Integer
        If ParamChangeDictionary IsNot Nothing AndAlso ParamChangeDictionary.Count <> 0 Then
            pch = New ParmChange
            theRows = DataGridViewParmChanges.Rows
            theRows.Clear()
            CurrRowIndex = 0
            For Each MyPair As KeyValuePair(Of Integer, ParmChange) In ParamChangeDictionary
                pch = MyPair.Value
                theRow = New DataGridViewRow
                theRows.Add(theRow)
                Dim TargetCells As DataGridViewCellCollection = DataGridViewParmChanges.Rows(CurrRowIndex).Cells
                ' Styling is applied to every row except the first when the saved selection ID is
                ' "ParamchangesParameters".
                If CurrRowIndex > 0 Or SavedSelectedTreeNodeObjectID <> "ParamchangesParameters" Then
                    DataGridView1_CellFormatting(LocalParamChangeDictionary, MyPair.Key, TargetCells)
                End If
                ' A negative value means the field is not set in this change, so its cell stays
                ' blank.
                If pch.EffectiveYear >= 0 Then TargetCells.Item(0).Value = pch.EffectiveYear.ToString : TargetCells.Item(13).Value = pch.EffectiveYear.ToString
                If pch.EarningsRate >= 0 Then TargetCells.Item(1).Value = FormatPercent(pch.EarningsRate)
                If pch.FederalIncomeTax >= 0 Then TargetCells.Item(2).Value = FormatPercent(pch.FederalIncomeTax)
                If pch.StateIncomeTax >= 0 Then TargetCells.Item(3).Value = FormatPercent(pch.StateIncomeTax)
                If pch.CapitalGainsTax >= 0 Then TargetCells.Item(4).Value = FormatPercent(pch.CapitalGainsTax)
                If pch.InflationRate >= 0 Then TargetCells.Item(5).Value = FormatPercent(pch.InflationRate)
                ' The living expense cell shows the first that is set: a new amount, then a
                ' factor, then a delta. A factor of 1.05 shows as the percent form of 0.05, and
                ' 0.9 as "-" before the percent form of 0.1. A delta of 2000 shows "+2,000", and
                ' -500 shows "-500". A delta of 0 shows nothing, and -1 means unset.
                If pch.LivingExpenseAdjusted >= 0 Then
                    TargetCells.Item(6).Value = FormatDollars(pch.LivingExpenseAdjusted, "###,###,###,##0")
                ElseIf pch.LivingExpenseChangeFactor >= 0 Then
                    If pch.LivingExpenseChangeFactor >= 1 Then
                        TargetCells.Item(6).Value = FormatPercent(pch.LivingExpenseChangeFactor - 1)
                    Else
                        TargetCells.Item(6).Value = "-" & FormatPercent(1 - pch.LivingExpenseChangeFactor)
                    End If
                ElseIf pch.LivingExpenseChangeDelta <> -1 Then
                    If pch.LivingExpenseChangeDelta > 0 Then
                        TargetCells.Item(6).Value = "+" & String.Format("{0:###,###,###,##0}", pch.LivingExpenseChangeDelta)
                    ElseIf pch.LivingExpenseChangeDelta < -1 Then
                        TargetCells.Item(6).Value = String.Format("{0:###,###,###,##0}", pch.LivingExpenseChangeDelta)
                    End If
                End If
                If pch.IndividualYearlyGiftTaxExclusion >= 0 Then TargetCells.Item(7).Value = FormatDollars(pch.IndividualYearlyGiftTaxExclusion, "###,###,###,##0")
                If pch.YearlyGiftExclusionIndexRate >= 0 Then TargetCells.Item(8).Value = FormatPercent(pch.YearlyGiftExclusionIndexRate)
                If pch.UnifiedCreditTaxExemption >= 0 Then TargetCells.Item(9).Value = FormatDollars(pch.UnifiedCreditTaxExemption, "###,###,###,##0")
                If pch.UnifiedCreditExemptionIndexRate >= 0 Then TargetCells.Item(10).Value = FormatPercent(pch.UnifiedCreditExemptionIndexRate)
                If pch.ExcessEstateTaxRate >= 0 Then TargetCells.Item(11).Value = FormatPercent(pch.ExcessEstateTaxRate)
                If pch.ExcessGiftTaxRate >= 0 Then TargetCells.Item(12).Value = FormatPercent(pch.ExcessGiftTaxRate)
                CurrRowIndex += 1
            Next
            theRows = Nothing
            DataGridViewParmChangesResize(DataGridViewParmChanges)
        End If
    End Sub

    ''' <summary>
    ''' TryGetValue sets pch to Nothing when the key is absent, so only years with a local change
    ''' are styled; with no local dictionary, the new ParmChange is checked instead.
    ''' </summary>
    Private Sub DataGridView1_CellFormatting(ByRef LocalParamChangeDictionary As Dictionary(Of Integer, ParmChange), ByRef Key As Integer, ByRef TargetCells As DataGridViewCellCollection)
        Dim pch As New ParmChange
        If LocalParamChangeDictionary IsNot Nothing Then LocalParamChangeDictionary.TryGetValue(Key, pch)
        If pch IsNot Nothing Then
            With pch
                If .EffectiveYear >= 0 Then StyleCell(TargetCells(0)) : StyleCell(TargetCells(13))
                If .EarningsRate >= 0 Then StyleCell(TargetCells(1))
                If .FederalIncomeTax >= 0 Then StyleCell(TargetCells(2))
                If .StateIncomeTax >= 0 Then StyleCell(TargetCells(3))
                If .CapitalGainsTax >= 0 Then StyleCell(TargetCells(4))
                If .InflationRate >= 0 Then StyleCell(TargetCells(5))
                If .LivingExpenseAdjusted >= 0 Then StyleCell(TargetCells(6))
                If .LivingExpenseChangeFactor >= 0 Then StyleCell(TargetCells(6))
                If .LivingExpenseChangeDelta <> -1 Then StyleCell(TargetCells(6))
                If .IndividualYearlyGiftTaxExclusion >= 0 Then StyleCell(TargetCells(7))
                If .YearlyGiftExclusionIndexRate >= 0 Then StyleCell(TargetCells(8))
                If .UnifiedCreditTaxExemption >= 0 Then StyleCell(TargetCells(9))
                If .UnifiedCreditExemptionIndexRate >= 0 Then StyleCell(TargetCells(10))
                If .ExcessEstateTaxRate >= 0 Then StyleCell(TargetCells(11))
                If .ExcessGiftTaxRate >= 0 Then StyleCell(TargetCells(12))
            End With
        End If
    End Sub
    ''' <summary>
    ''' The cell is a fresh text box cell handed back through the ByRef argument; ShowParmChanges
    ''' calls this before it writes the row's values.
    ''' </summary>
    Public Sub StyleCell(ByRef TargetCell As DataGridViewTextBoxCell)
        TargetCell = New DataGridViewTextBoxCell
        TargetCell.Style.Font = New Font(DataGridView1.Font, FontStyle.Bold)
        TargetCell.Style.ForeColor = Color.Blue
    End Sub
#End Region
    ''' <summary>
    ''' Scrolling to the last node first means the later EnsureVisible, coming from below, leaves
    ''' the target at the top of the view. If the ID is not found, nd still holds the bottom node.
    ''' </summary>
    Private Sub SetTreeViewScrollPosition(ByVal theTopNodeObjectID As String)
        Dim nd As TreeNode = Nothing
        nd = GetBottomTreeNode()
        If nd IsNot Nothing Then nd.EnsureVisible()
        GetTreeNode(theTopNodeObjectID, nd)
        If nd IsNot Nothing Then nd.EnsureVisible()
    End Sub
    ''' <summary>
    ''' Requires a non-empty tree, since GetBottomTreeNode returns Nothing for an empty one.
    ''' </summary>
    Public Sub testTreeViewScrollPosition()
        GetBottomTreeNode.EnsureVisible()
    End Sub
    Private Sub FormOutline_Move(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Move
        If FormOutlineClosing Then Exit Sub
        ' In the normal state the position is saved; minimized or maximized, only the state is.
        If Me.WindowState = FormWindowState.Normal Then
            SaveWindowPosition(Me)
        Else
            SaveWindowState(Me)
        End If
    End Sub
    Private Sub FormOutline_Resize(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        If FormOutlineClosing Then Exit Sub
        If Me.WindowState = FormWindowState.Normal Then
            SaveWindowPosition(Me)
        Else
            SaveWindowState(Me)
        End If
    End Sub
End Class
