Imports System.Reflection
Imports System.Drawing
Imports System.Windows.Forms
Imports Garsaria
Imports Garsaria.ObjectRoutines

''' <summary>
''' Data-entry jobs of the plan outline and the FormDataEntry wizard, driven as a user drives them:
''' fields are found by their labels, toolbar buttons are clicked, and message boxes are read and
''' answered while they are up.
''' </summary>
Public Class DataEntryTests
    Implements IDisposable

    ' ---- message boxes and modal dialogs ----

    Private Messages As New List(Of String)
    ''' <summary>
    ''' Replies for message boxes, handed out in order by BoxWatcher_Tick, one per box; StartWatcher
    ''' replaces the whole queue. Each reply must match a button's caption once "&amp;" is removed,
    ''' for example "Yes" or "No".
    ''' </summary>
    Private Answers As New Queue(Of String)
    ''' <summary>
    ''' Wizard steps, one run per StepWatcher tick against whichever page the modal wizard is on. A
    ''' step should end by clicking More, Back, Finish or Cancel, because the next tick runs the
    ''' next step on whatever page is showing then.
    ''' </summary>
    Private DialogSteps As New Queue(Of Action(Of FormDataEntry))
    ''' <summary>
    ''' Failures seen inside the timer handlers. An exception or a failed assert thrown inside a
    ''' tick during the modal loop would not reach the test, so it is recorded here and checked by
    ''' Press (or by the test itself) after the dialog closes.
    ''' </summary>
    Private StepErrors As New List(Of String)
    ''' <summary>
    ''' Actions for the source-rank editor, queued by a wizard step just before it clicks the button
    ''' that opens the editor. Each action gets the editor form and must close it; with none queued,
    ''' BoxWatcher_Tick cancels the editor and records an error.
    ''' </summary>
    Private EditorSteps As New Queue(Of Action(Of Form))
    ' Two timers, because a timer does not tick again while its own handler runs: one answers
    ' message boxes (also those a wizard step raises), the other runs the wizard steps.
    Private WithEvents BoxWatcher As Timer
    ''' <summary>
    ''' Created and started alongside BoxWatcher, both with a 30 ms interval; WinForms timers tick
    ''' through the message loop, so both keep ticking inside ShowDialog's modal loop.
    ''' </summary>
    Private WithEvents StepWatcher As Timer
    ''' <summary>
    ''' Set only when Outline itself showed the main window, so Dispose hides the window only when
    ''' this test made it visible.
    ''' </summary>
    Private ShownMainWindow As FormMDI

    ''' <summary>Message boxes get the queued replies in turn, then OK (or No where there is no OK).</summary>
    Private Sub StartWatcher(ParamArray replies() As String)
        ' Both lists are reset on every call, so a test's Messages count covers only the boxes
        ' raised since its last Outline or StartWatcher call.
        Messages.Clear()
        StepErrors.Clear()
        ' Replies still queued from an earlier call are dropped, not carried into the next prompt.
        Answers = New Queue(Of String)(replies)
        ' The timers are made once per test instance; later calls only reset the queues and the
        ' message list.
        If BoxWatcher Is Nothing Then
            BoxWatcher = New Timer With {.Interval = 30}
            BoxWatcher.Start()
            StepWatcher = New Timer With {.Interval = 30}
            StepWatcher.Start()
        End If
    End Sub

    ''' <summary>
    ''' Closes the outline first, with the save prompt skipped. It then hides the main window rather
    ''' than closing it, so the form that Outline fetches through My.Forms is not disposed.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        CloseOutline()
        If ShownMainWindow IsNot Nothing AndAlso Not ShownMainWindow.IsDisposed Then ShownMainWindow.Hide()
        ' On a single-line If the statements after the colon also depend on the condition;
        ' StepWatcher is always created together with BoxWatcher, so it is set whenever BoxWatcher
        ' is.
        If BoxWatcher IsNot Nothing Then BoxWatcher.Dispose() : StepWatcher.Dispose()
    End Sub

    ''' <summary>
    ''' Handles at most one form per tick, checking the source-rank editor before message boxes;
    ''' each branch returns after acting, and later boxes wait for the next tick.
    ''' </summary>
    Private Sub BoxWatcher_Tick(sender As Object, e As EventArgs) Handles BoxWatcher.Tick
        ' A snapshot, because clicking a button or setting DialogResult can close a form and
        ' change OpenForms during the loop.
        For Each f As Form In Application.OpenForms.Cast(Of Form).ToList
            ' A DialogResult other than None means the editor is already closing, so the same
            ' editor is not handled twice on consecutive ticks.
            If TypeOf f Is FormSourceRankEdit AndAlso f.Visible AndAlso f.DialogResult = DialogResult.None Then
                If EditorSteps.Count = 0 Then
                    ' Cancelling ends the editor's modal loop so the test does not hang, and the
                    ' recorded text makes the test fail afterwards.
                    StepErrors.Add("source-rank editor left open")
                    f.DialogResult = DialogResult.Cancel
                Else
                    ' The action receives the editor form;
                    ' GlobalParametersWithTheSourceRankEditor's actions close it with OK or
                    ' Cancel.
                    EditorSteps.Dequeue()(f)
                End If
                Return
            End If
            ' The application's own message-box form, found by type name. Its text and buttons are
            ' read from private fields by reflection because they are not exposed.
            If f.GetType.Name = "MessageBoxForm" AndAlso f.Visible Then
                Dim text As String = CStr(f.GetType.GetField("msgbox_text", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f))
                ' Slots for unused buttons hold Nothing and are filtered out, leaving only the
                ' buttons the box shows.
                Dim buttons = CType(f.GetType.GetField("buttons", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(f), Button()).Where(Function(b) b IsNot Nothing).ToList
                ' A box with no buttons yet is left for a later tick and is not logged, so each
                ' box is recorded once, when it is answered.
                If buttons.Count = 0 Then Return
                Messages.Add(System.Text.RegularExpressions.Regex.Replace(text, "\s+", " ").Trim)   ' as one line, as ShowMsgBox wraps it
                ' With no queued reply, a box offering OK gets OK; otherwise it gets No. For
                ' example, the "save changes?" prompt that File > New raises has no OK, so it is
                ' answered No.
                Dim answer As String = If(Answers.Count > 0, Answers.Dequeue, If(buttons.Any(Function(b) b.Text.Replace("&", "") = "OK"), "OK", "No"))
                ' Captions are compared without "&" because mnemonic captions such as "&Yes" carry
                ' it.
                buttons.First(Function(b) b.Text.Replace("&", "") = answer).PerformClick()
                Return
            End If
        Next
    End Sub

    ''' <summary>Runs the next queued step on the wizard the outline shows modally; cancels it when no step is left.</summary>
    Private Sub StepWatcher_Tick(sender As Object, e As EventArgs) Handles StepWatcher.Tick
        ' Waits while any message box is up, so a step never acts on a page whose validation
        ' message has not been answered yet.
        If Application.OpenForms.Cast(Of Form).Any(Function(f) f.GetType.Name = "MessageBoxForm") Then Return
        Dim wizard As FormDataEntry = Application.OpenForms.OfType(Of FormDataEntry).FirstOrDefault
        ' Acts only on a wizard shown modally, whose page is built (the panel holds controls),
        ' whose toolbar is enabled and which is not already closing. A wizard opened by OpenWizard
        ' is not modal, so it is never driven here.
        If wizard Is Nothing OrElse Not wizard.Visible OrElse Not wizard.Modal OrElse Not wizard.ToolStrip1.Enabled OrElse wizard.Panel1.Controls.Count = 0 OrElse wizard.DialogResult <> DialogResult.None Then Return
        Try
            ' More pages than queued steps: the wizard is cancelled and the page's text recorded,
            ' so a mismatch fails Press instead of leaving a modal dialog open.
            If DialogSteps.Count = 0 Then
                StepErrors.Add("wizard left open on: " & PageText(wizard))
                wizard.CancelToolStripButton.PerformClick()
            Else
                DialogSteps.Dequeue()(wizard)
            End If
        Catch ex As Exception
            StepErrors.Add(ex.Message)
            DialogSteps.Clear()
            wizard.CancelToolStripButton.PerformClick()
        End Try
    End Sub

    ' ---- the outline ----

    ''' <summary>Closes the plan without the save prompt (one already disposed by another test is dropped).</summary>
    Private Shared Sub CloseOutline()
        ' MDIChildOutline is shared state outside this class, so an earlier test may have left it
        ' set, closed or disposed.
        If MDIChildOutline Is Nothing Then Return
        If MDIChildOutline.IsDisposed Then
            MDIChildOutline = Nothing
            Return
        End If
        ' The flag is set only for the duration of Close. Later closes, including the one File >
        ' New makes, still raise the save prompt.
        SkipSaveDataTest = True
        MDIChildOutline.Close()
        SkipSaveDataTest = False
    End Sub

    ''' <summary>File > New, then (when given) the plan loaded and shown as Open shows it.</summary>
    Private Function Outline(Optional xml As String = Nothing) As FormOutline
        ' The watcher must run before File > New, because New raises a message box that has to be
        ' answered while the menu click is blocked.
        StartWatcher()
        ' The main window may be made afresh here (a test thread has its own), as at the start,
        ' before any window position is restored.
        WindowRestoreComplete = False
        ' Closing the outline here means the New below starts from no open plan.
        CloseOutline()
        ' The tables, baseline plan and recent-files list that New needs are made by the main
        ' window's Load, which a test does not run.
        TestPlans.Load(TestPlans.PlanXml(""))
        Dim mdi = Garsaria.My.Forms.FormMDI
        ' The recent-files list is a private property set by Load; it is filled in only when
        ' empty, so a window that already has a list keeps it.
        Dim mru = GetType(FormMDI).GetProperty("myMruList", BindingFlags.NonPublic Or BindingFlags.Instance)
        If mru.GetValue(mdi) Is Nothing Then mru.SetValue(mdi, New MruList("forecaster", mdi.FileToolStripMenuItem, 4))
        ' The outline's tree works only on screen, so the main window is shown, without the
        ' start-up its Load runs (notices, splash, update check).
        If Not mdi.Visible Then
            ' Form's private static LoadEvent field is the key for the Load handlers in the
            ' component's event list; the value found under that key is the combined delegate, so
            ' removing it drops every Load handler before Show.
            Dim loadKey = GetType(Form).GetField("LoadEvent", BindingFlags.NonPublic Or BindingFlags.Static).GetValue(Nothing)
            Dim events = CType(GetType(System.ComponentModel.Component).GetProperty("Events", BindingFlags.NonPublic Or BindingFlags.Instance).GetValue(mdi), System.ComponentModel.EventHandlerList)
            events.RemoveHandler(loadKey, events(loadKey))
            mdi.Show()
            ' Remembered so Dispose hides the window this test showed.
            ShownMainWindow = mdi
        End If
        ' New closes any open plan and sets MDIChildOutline to the fresh outline.
        mdi.NewToolStripMenuItem.PerformClick() ' "save changes?" is answered No
        Dim o = MDIChildOutline
        ' On failure, the message shown includes every message box text seen, which usually
        ' explains why New did not open an outline.
        Assert.True(o IsNot Nothing, "New gave no outline: " & String.Join(vbLf, Messages))
        ' Whatever size an earlier run left it at, the whole tree is on screen.
        o.WindowState = FormWindowState.Maximized
        ' Clears New's own prompt, so tests count only the messages their own steps raise.
        Messages.Clear()
        ' With XML given, the plan is loaded over the new one, then the tree is rebuilt and the
        ' outline initialized; without it, the test works on the blank plan New made.
        If xml IsNot Nothing Then
            TestPlans.Load(xml)
            o.BuildNewTreeView()
            o.Initialize()
        End If
        Return o
    End Function

    ''' <summary>
    ''' Flattens the tree depth-first in pre-order: each node comes before its children, and
    ''' siblings keep their order. This order is what makes TreeText read "Deposits / 500 starting
    ''' 2025 for 3 years / 700 starting 2026 for 2 years".
    ''' </summary>
    Private Shared Function Nodes(c As TreeNodeCollection) As List(Of TreeNode)
        Dim list As New List(Of TreeNode)
        For Each n As TreeNode In c
            list.Add(n)
            list.AddRange(Nodes(n.Nodes))
        Next
        Return list
    End Function

    ''' <summary>
    ''' Tests match pieces such as " / Pension / Social Security / " against this text, so the
    ''' separators pin whole node texts in sequence.
    ''' </summary>
    Private Shared Function TreeText(o As FormOutline) As String
        Return String.Join(" / ", Nodes(o.TreeView1.Nodes).Select(Function(x) x.Text).ToArray)
    End Function

    ''' <summary>
    ''' Returns the first node in pre-order whose text matches exactly, so for a repeated text the
    ''' topmost one wins. The exception carries the whole tree, to show what was there instead.
    ''' </summary>
    Private Shared Function Node(o As FormOutline, text As String) As TreeNode
        Dim n = Nodes(o.TreeView1.Nodes).FirstOrDefault(Function(x) x.Text = text)
        If n Is Nothing Then Throw New Exception("no node '" & text & "' in: " & TreeText(o))
        Return n
    End Function

    ''' <summary>Selects the node, then clicks toolbar button n; the wizard it opens is driven by the steps.</summary>
    Private Sub Press(o As FormOutline, nodeText As String, n As Integer, ParamArray steps() As Action(Of FormDataEntry))
        ' Selecting the node first sets which toolbar buttons the outline offers, as Buttons shows
        ' in OutlineShowsThePlanAndFollowsTheSelection.
        o.TreeView1.SelectedNode = Node(o, nodeText)
        ' The steps are queued before the click because PerformClick does not return until the
        ' wizard closes; they run from StepWatcher ticks inside that modal loop.
        For Each s In steps : DialogSteps.Enqueue(s) : Next
        ' n counts from 1 along the outline's toolbar items, as they are listed left to right.
        Dim b = DirectCast(o.ToolStrip1.Items(n - 1), ToolStripButton)
        ' Available, not Visible: buttons that do not fit are reached through the strip's overflow menu.
        Assert.True(b.Available AndAlso b.Enabled, "button " & n & " (" & b.Text & ") is not available")
        b.PerformClick()
        ' Lets messages left over from the closed dialog be handled before the asserts below read
        ' the plan.
        Application.DoEvents()
        ' Both checks are needed. A recorded error means a step failed or the wizard outlasted its
        ' steps, and a non-empty queue means the wizard closed before every step ran.
        Assert.True(StepErrors.Count = 0, String.Join(vbLf, StepErrors))
        Assert.Empty(DialogSteps)
    End Sub

    ' ---- the wizard, shown without ShowDialog ----

    Private Function OpenWizard(item As PlanItem, Optional monteCarlo As Boolean = False) As FormDataEntry
        ' The wizard is shown without ShowDialog, so the test sets its fields directly;
        ' StepWatcher ignores it because it is not modal.
        Dim f As New FormDataEntry
        ' The wizard gets a throwaway owner form before it is initialized.
        f.Owner = New Form
        f.InitializeDataEntryDialog(item, monteCarlo, False)
        f.Show()
        Application.DoEvents()
        Return f
    End Function

    ''' <summary>The input control a user sees beside the label (its first line), or the check box / option button with that text.</summary>
    Private Shared Function Field(f As FormDataEntry, label As String, Optional nth As Integer = 0) As Control
        ' Looks first for a check box or option button whose own text matches, and only then for a
        ' label. This lets Check reach "This Is A Roth IRA:" directly.
        Dim all = AllControls(f.Panel1)
        ' Only the text's first line counts, with trailing blanks trimmed. A label reading "Owner:
        ' " followed by a line of help therefore matches "Owner:".
        Dim firstLine = Function(c As Control) c.Text.Split({vbCrLf, vbLf}, StringSplitOptions.None)(0).TrimEnd
        Dim own = all.FirstOrDefault(Function(c) (TypeOf c Is CheckBox OrElse TypeOf c Is RadioButton) AndAlso firstLine(c) = label)
        If own IsNot Nothing Then Return own
        ' nth picks among labels with the same text, counted from 0. On a page with two "You:"
        ' rows, 1 selects the second.
        Dim lbl = all.Where(Function(c) TypeOf c Is Label AndAlso firstLine(c) = label).Skip(nth).FirstOrDefault
        If lbl Is Nothing Then Throw New Exception("no field '" & label & "' on page: " & PageText(f))
        ' The input is the text box or combo box that sits on the label's row: same parent and the
        ' same Top as the label.
        Return all.First(Function(c) c.Parent Is lbl.Parent AndAlso (TypeOf c Is TextBox OrElse TypeOf c Is ComboBox) AndAlso c.Top = lbl.Top)
    End Function

    ''' <summary>
    ''' Used only for diagnostics. It lists every non-empty text on the page except panels, so a
    ''' failure shows which page was up.
    ''' </summary>
    Private Shared Function PageText(f As FormDataEntry) As String
        Return String.Join(" | ", AllControls(f.Panel1).Where(Function(c) TypeOf c IsNot Panel AndAlso c.Text <> "").Select(Function(c) c.Text).ToArray)
    End Function

    ''' <summary>
    ''' For a combo box this sets the displayed text, which is how a choice such as "Plan Start
    ''' Year" or an owner's name is picked.
    ''' </summary>
    Private Shared Sub SetText(f As FormDataEntry, label As String, value As String, Optional nth As Integer = 0)
        Field(f, label, nth).Text = value
    End Sub

    ''' <summary>
    ''' Sets the box by default; passing False clears it. A field that is neither a check box nor an
    ''' option button is treated as an option button.
    ''' </summary>
    Private Shared Sub Check(f As FormDataEntry, label As String, Optional value As Boolean = True)
        Dim c = Field(f, label)
        If TypeOf c Is CheckBox Then DirectCast(c, CheckBox).Checked = value Else DirectCast(c, RadioButton).Checked = value
    End Sub

    ''' <summary>
    ''' Unlike Press, this checks Visible as well as Enabled, because wizard buttons are never
    ''' hidden in an overflow menu.
    ''' </summary>
    Private Shared Sub Click(button As ToolStripButton)
        Assert.True(button.Enabled AndAlso button.Visible, button.Text & " is not available")
        button.PerformClick()
        ' Lets the click's consequences, such as building the next page, run before the step goes
        ' on.
        Application.DoEvents()
    End Sub

    ' ---- plans ----

    Private Const LeeXml As String = "<persons><person><title>Lee</title><birthdate>1962-06-01</birthdate><lifeexpectancy>88</lifeexpectancy>" &
        "<isaspouse>True</isaspouse><isasourceofpayoutfunds>True</isasourceofpayoutfunds></person></persons>"
    ''' <summary>
    ''' Two deposits whose node texts, "500 starting 2025 for 3 years" and "700 starting 2026 for 2
    ''' years", are used by the delete, drag and copy tests.
    ''' </summary>
    Private Const SavingsXml As String = "<accounts><account><title>Savings</title><initialowner>Pat</initialowner><owner>Pat</owner><startingvalue>10000</startingvalue>" &
        "<taxnormal>True</taxnormal><withdrawalsforplanpayoutareunrestricted>True</withdrawalsforplanpayoutareunrestricted>" &
        "<deposits><deposit><depositamount>500</depositamount><depositstartyear>2025</depositstartyear><depositperiodyears>3</depositperiodyears></deposit>" &
        "<deposit><depositamount>700</depositamount><depositstartyear>2026</depositstartyear><depositperiodyears>2</depositperiodyears></deposit></deposits></account></accounts>"

    ''' <summary>
    ''' A traditional IRA with a 100,000 starting value, used as a transfer source and a deposit
    ''' target.
    ''' </summary>
    Private Const IraXml As String = "<iras><ira><title>IRA</title><owner>Pat</owner><startingvalue>100000</startingvalue></ira></iras>"
    ''' <summary>
    ''' Same form as IraXml but flagged Roth, serving as a transfer destination.
    ''' </summary>
    Private Const RothXml As String = "<iras><ira><title>Roth</title><owner>Pat</owner><startingvalue>5000</startingvalue><rothira>True</rothira></ira></iras>"

    ''' <summary>
    ''' Each data-grid row becomes "label=value". A cell with no value adds nothing, so the row
    ''' reads "label=".
    ''' </summary>
    Private Shared Function Grid(o As FormOutline) As String
        Return String.Join(" | ", o.DataGridView1.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value & "=" & r.Cells(1).Value).ToArray)
    End Function

    ''' <summary>
    ''' Only available items are listed, and disabled ones get "(off)", for example "Deposit(off)"
    ''' on a pension.
    ''' </summary>
    Private Shared Function Buttons(o As FormOutline) As String
        Return String.Join(",", o.ToolStrip1.Items.Cast(Of ToolStripItem).Where(Function(b) b.Available).Select(Function(b) b.Text & If(b.Enabled, "", "(off)")).ToArray)
    End Function

    ' ---- the outline window ----

    <Fact>
    Public Sub OutlineShowsThePlanAndFollowsTheSelection()
        ' The tree lists each heading even when it is empty, and a plan's instructions appear as
        ' children of their item.
        Dim o = Outline(TestPlans.PlanXml(SavingsXml & "<pensions><pension><title>Pension</title><owner>Pat</owner></pension></pensions>"))
        Assert.Equal("Forecaster / Persons / Pat / Accounts / Savings / Deposits / 500 starting 2025 for 3 years / 700 starting 2026 for 2 years / " &
                     "IRAs & Other Plans / Pensions & Other Incomes / Pension / Annuities / Insurances / Global Plan Parameters / Initial Details - ", TreeText(o))
        ' Starting on the help tab shows that selecting a node switches back to the data tab.
        o.TabControl1.SelectedTab = o.TabPageHelp
        o.TreeView1.SelectedNode = Node(o, "Savings")
        Assert.Same(o.TabPageData, o.TabControl1.SelectedTab)
        ' An account offers eight buttons, all enabled; the same eight on a pension have the
        ' money-movement ones disabled.
        Assert.Equal("Edit,Delete,Deposit,Wthdrw,Xfer,Cost,Bnfcry,ParmChg", Buttons(o))
        Assert.Contains("Account's Title=Savings", Grid(o))
        ' The help text changes with the kind of item selected, so an account's help differs from
        ' a pension's.
        Dim help = o.RichTextBox1.Text
        Assert.NotEqual("", help)
        o.TreeView1.SelectedNode = Node(o, "Pension")
        Assert.Equal("Edit,Delete,Deposit(off),Wthdrw(off),Xfer(off),Cost(off),Bnfcry,ParmChg", Buttons(o))
        Assert.NotEqual(help, o.RichTextBox1.Text)
        o.TreeView1.SelectedNode = Node(o, "500 starting 2025 for 3 years")
        Assert.Equal("Edit,Delete", Buttons(o))
        o.TreeView1.SelectedNode = Node(o, "Accounts")
        Assert.Equal("Add New Account", Buttons(o))
        o.TreeView1.SelectedNode = Node(o, "Forecaster")
        Assert.Equal("Edit Plan's Description", Buttons(o))
    End Sub

    <Fact>
    Public Sub TheSummaryTotalsAreTheSameEachTimeTheRootIsShown()
        ' Switching to the root twice shows the same total each time: 10,000 on both passes, not
        ' 20,000 on the second.
        Dim o = Outline(TestPlans.PlanXml("<iras><ira><title>457</title><owner>Pat</owner><startingvalue>10000</startingvalue><normal457plan>True</normal457plan></ira></iras>"))
        For Each Shown In {1, 2}
            o.TreeView1.SelectedNode = Node(o, "457")
            o.TreeView1.SelectedNode = Node(o, "Forecaster")
            Assert.Contains(" Total 457 Plans=10,000 |", Grid(o))
        Next
    End Sub

    <Fact>
    Public Sub WindowMenuBringsAMinimizedOutlineBackAtItsSize()
        ' The outline must be in the Normal state for the size to take, and is then minimized.
        Dim o = Outline()
        o.WindowState = FormWindowState.Normal
        o.Size = New Size(300, 200)
        o.WindowState = FormWindowState.Minimized
        Application.DoEvents()
        ' The last "Plan Outline" entry in the Window menu is used, since there may be more than
        ' one.
        Garsaria.My.Forms.FormMDI.WindowToolStripMenuItem.DropDownItems.Cast(Of ToolStripItem).Last(Function(m) m.Text = "Plan Outline").PerformClick()
        Assert.Equal(New Size(300, 200), o.Size)
        ' The size saved is that one, which New brings the outline back at.
        Garsaria.My.Forms.FormMDI.NewToolStripMenuItem.PerformClick()
        ' MDIChildOutline is read again because New replaced the outline.
        Assert.Equal(New Size(300, 200), MDIChildOutline.Size)
    End Sub

    <Fact>
    Public Sub CancelPutsThePlanBackAsItWas()
        ' Cancel (like Finish) first sends a mouse-leave message through user32, which threw on Mono
        ' before the click was handled.
        Dim o = Outline(TestPlans.PlanXml(SavingsXml))
        ' The whole plan as XML, taken before the edit, so the assert after Cancel compares every
        ' field rather than only the title.
        Dim before = BuildXMLDocFromForecasterObjects().OuterXml
        ' Page 1 is edited and left with More, so the edits have passed page 1 before Cancel on
        ' page 2 throws them away.
        Press(o, "Savings", 1, Sub(f)
                                   SetText(f, "Asset Account's Title:", "Renamed")
                                   SetText(f, "Starting Value:", "99")
                                   Click(f.MoreToolStripButton)
                               End Sub,
                               Sub(f) Click(f.CancelToolStripButton))
        Assert.Equal(before, BuildXMLDocFromForecasterObjects().OuterXml)
        Assert.Equal("Savings", Accounts.Item(1).Title)
        Assert.Equal("Savings", o.TreeView1.SelectedNode.Text)
    End Sub

    <Fact>
    Public Sub AddAPersonAndRefuseBadEntries()
        ' Each refused Finish raises one message, answered OK by BoxWatcher; the wizard stays on
        ' its page and the next step corrects that entry.
        Dim o = Outline(TestPlans.PlanXml(""))
        Press(o, "Persons", 1, Sub(f)
                                   SetText(f, "Birth Date:", "1963-02-03")
                                   Click(f.FinishToolStripButton)  ' no name
                               End Sub,
                               Sub(f)
                                   SetText(f, "Person's Name:", "Pat")
                                   Click(f.FinishToolStripButton)  ' a name already used
                               End Sub,
                               Sub(f)
                                   SetText(f, "Person's Name:", "Lee")
                                   SetText(f, "Birth Date:", "not a date")
                                   Click(f.FinishToolStripButton)
                               End Sub,
                               Sub(f)
                                   SetText(f, "Birth Date:", "1963-02-03")
                                   SetText(f, "Age At End Of Life Expectancy:", "250")
                                   Click(f.FinishToolStripButton)
                               End Sub,
                               Sub(f)
                                   SetText(f, "Age At End Of Life Expectancy:", "92")
                                   Click(f.FinishToolStripButton)
                               End Sub)
        ' Four refusals and one accepted entry give exactly four messages, in the order the steps
        ' made them.
        Assert.Equal(4, Messages.Count)
        Assert.StartsWith("For the field labeled ""Person's Name"", You mistakenly have omitted the title", Messages(0))
        Assert.Contains("that name is a duplicate", Messages(1))
        Assert.Contains("not correctly formatted for a date", Messages(2))
        Assert.Contains("unreasonable data value", Messages(3))
        ' Item 2, because the base plan already holds one person as item 1.
        Dim lee = Persons.Item(2)
        Assert.Equal("Lee", lee.Title)
        Assert.Equal(#2/3/1963#, lee.BirthDate)
        Assert.Equal(92, lee.LifeExpectancy)
        ' No step sets this, so it checks the value the new person gets on its own.
        Assert.True(lee.IsASpouse)
        Assert.Equal("Lee", o.TreeView1.SelectedNode.Text)
    End Sub

    <Fact>
    Public Sub QuickStartANewPlan()
        ' The blank plan from New offers the Quick Start wizard on the root's first button.
        Dim o = Outline()
        Press(o, "Forecaster", 1,
              Sub(f)
                  ' On the first page, Back is disabled.
                  Assert.False(f.BackToolStripButton.Enabled)
                  SetText(f, "Retirement Payout Start Year:", "2030")
                  SetText(f, "Plan's Description:", "Our plan")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  ' The same name for both persons is refused by More, leaving the wizard on this
                  ' page for the next step.
                  SetText(f, "Your Name:", "Pat") : SetText(f, "Your Birth Date:", "1960-03-15") : SetText(f, "Your Age At End Of Life Expectancy:", "90")
                  SetText(f, "Spouse's Name:", "Pat") : SetText(f, "Spouse's Birth Date:", "1962-06-01") : SetText(f, "Spouse's Age At End Of Life Expectancy:", "88")
                  Click(f.MoreToolStripButton) ' the same name twice is refused
              End Sub,
              Sub(f)
                  SetText(f, "Spouse's Name:", "Lee")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "Yearly dollars needed for retirement life style:", "40,000")
                  SetText(f, "Yearly dollars needed for fixed expenses:", "5000") : SetText(f, "Number of years fixed expenses are needed:", "10")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "Estimated annual earnings rate for investments:", "5%")
                  SetText(f, "Estimated yearly rate of inflation:", "3%") : SetText(f, "Effective tax rate after retirement:", "15%")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "Current value of all tax-normal accounts:", "200000") : SetText(f, "Yearly savings to these accounts:", "1000")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  ' The summary page's traditional total is 160,000, which matches 50,000 and
                  ' 30,000 here plus 80,000 on the next page.
                  SetText(f, "You:", "50000") : SetText(f, "Spouse:", "30000")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "You:", "80000")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  ' The second "You:" on this page is reached with nth 1. The summary's 47,000
                  ' matches 20,000 + 12,000 + 15,000.
                  SetText(f, "You:", "20000") : SetText(f, "Spouse:", "12000") : SetText(f, "You:", "15000", 1)
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f) Click(f.BackToolStripButton),
              Sub(f) Click(f.MoreToolStripButton),
              Sub(f)
                  ' The summary is the last page, so More is disabled there.
                  Assert.False(f.MoreToolStripButton.Enabled)
                  ' Each summary row is read as its trimmed first cell, "=", and its second cell,
                  ' joined with " | ".
                  Dim summary = String.Join(" | ", AllControls(f.Panel1).OfType(Of DataGridView).Single.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value).Trim & "=" & CStr(r.Cells(1).Value)).ToArray)
                  Assert.Contains("Total Traditional IRAs + 401(k)s=160,000 | Total Roth IRAs=0", summary)
                  Assert.Contains("Total Pensions + Social Security=47,000", summary)
                  Click(f.FinishToolStripButton)
              End Sub)
        ' Only the duplicate name was refused, so exactly one message came up.
        Assert.Single(Messages)
        Assert.Contains("duplicate of the other", Messages(0))
        Assert.Equal("Our plan", ParametersCollection.Item(1).Title)
        Assert.Equal(2030, Parameters.PlanPayoutStartYear)
        Assert.Equal(40000D, Parameters.PlanYearlyBuyingPower)
        ' The quick-start persons are the only ones, in the order entered, because New began from
        ' an empty plan.
        Assert.Equal({"Pat", "Lee"}, Persons.theCollection.Cast(Of PlanItem).Select(Function(x) x.Title).ToArray)
        Dim tree = TreeText(o)
        For Each item In {"Pat", "Lee", "Tax-Normal Asset Account", "Retirement Fixed Costs"}
            Assert.Contains(" / " & item & " / ", tree)
        Next
        ' Once quick start has filled the plan, the root offers only the description edit.
        o.TreeView1.SelectedNode = Node(o, "Forecaster")
        Assert.Equal("Edit Plan's Description", Buttons(o))
    End Sub

    <Fact>
    Public Sub EditThePlansDescription()
        Dim o = Outline(TestPlans.PlanXml(""))
        Press(o, "Forecaster", 1,
              Sub(f)
                  ' The description page holds a single text box, prefilled with the base plan's
                  ' title.
                  Assert.Equal("Test plan", AllControls(f.Panel1).OfType(Of TextBox).Single.Text)
                  AllControls(f.Panel1).OfType(Of TextBox).Single.Text = ""
                  Click(f.FinishToolStripButton)
              End Sub,
              Sub(f)
                  AllControls(f.Panel1).OfType(Of TextBox).Single.Text = "Retire at 65"
                  Click(f.FinishToolStripButton)
              End Sub)
        ' Only the empty description was refused.
        Assert.Single(Messages)
        Assert.Equal("Retire at 65", ParametersCollection.Item(1).Title)
    End Sub

    ' ---- adding and editing each item kind ----

    <Fact>
    Public Sub AddAnAccountThroughItsFourPages()
        ' The account wizard has four pages; pages 1 and 2 are always used here.
        Dim o = Outline(TestPlans.PlanXml(""))
        Press(o, "Accounts", 1,
              Sub(f)
                  Assert.False(f.BackToolStripButton.Enabled)
                  SetText(f, "Asset Account's Title:", "Brokerage") : SetText(f, "Owner:", "Pat") : SetText(f, "Starting Value:", "100,000")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  Check(f, "Tax Normal - Long-Term Capital Gain:")
                  ' Picking long-term capital gain treatment means Finish waits until page 3 has
                  ' been filled in.
                  Assert.False(f.FinishToolStripButton.Enabled)   ' long-term gains need page 3
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "Percentage Of Gain That Is Realized Gain:", "40%")
                  ' Qualified dividend 50% plus long-term gain 40% is 90%, so More is refused with
                  ' the "do not add up to 100%" message. The next step's 50% + 50% makes 100%.
                  SetText(f, "Percentage That Is A Qualified Dividend:", "50%") : SetText(f, "Percentage That Is A Long-Term Gain:", "40%")
                  Click(f.MoreToolStripButton)   ' 90% refused
              End Sub,
              Sub(f)
                  SetText(f, "Percentage That Is A Long-Term Gain:", "50%") : SetText(f, "Cost Basis For This Asset:", "60000")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  ' Back from page 4, then More again, checks that page 3 kept the corrected 50%.
                  Click(f.BackToolStripButton)
              End Sub,
              Sub(f)
                  Assert.Equal("50%", Field(f, "Percentage That Is A Long-Term Gain:").Text)
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  Assert.False(f.MoreToolStripButton.Enabled)
                  Check(f, "Withdrawals Only As Specified:")
                  Click(f.FinishToolStripButton)
              End Sub)
        Assert.Single(Messages)
        Assert.Contains("do not add up to 100%", Messages(0))
        Dim a = Accounts.Item(1)
        ' "100,000" is stored as 100000, percentages as fractions (40% as 0.4), and choosing
        ' withdrawals only as specified turns the unrestricted flag off.
        Assert.Equal({"Brokerage", "Pat", "100000", "True", "0.4", "0.5", "60000", "True", "False"},
                     {a.Title, a.Owner, CStr(a.StartingValue), CStr(a.TaxNormalLongTermRealizedGains), CStr(a.RealizedGainPercentage), CStr(a.RealizedGainLongTermPercentage), CStr(a.CostBasis), CStr(a.WithdrawalsForPlanPayoutAsSpecified), CStr(a.WithdrawalsForPlanPayoutAreUnrestricted)})
        Assert.Equal("Brokerage", o.TreeView1.SelectedNode.Text)
    End Sub

    <Fact>
    Public Sub AddAFixedAnnuity()
        Dim o = Outline(TestPlans.PlanXml(""))
        Press(o, "Annuities", 1,
              Sub(f)
                  ' Finish stays disabled until the later annuity pages are reached.
                  Assert.False(f.FinishToolStripButton.Enabled)
                  SetText(f, "Annuity's Title:", "Annuity") : SetText(f, "Owner:", "Pat")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  ' The term-certain option leads to page 3, where the period and amount are
                  ' entered.
                  Check(f, "Term Certain Annuity Policy:")
                  SetText(f, "Purchase Cost Of Annuity:", "50000") : SetText(f, "Annuity Commencement Year:", "2030")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "Term Certain Period:", "10") : SetText(f, "Term Certain Annuity Amount:", "6000")
                  Click(f.FinishToolStripButton)
              End Sub)
        Dim a = Annuities.Item(1)
        Assert.True(a.TermCertainAnnuityPolicy)
        Assert.Equal({"Annuity", "Pat", "50000", "2030", "10", "6000"}, {a.Title, a.Owner, CStr(a.StartingContributionValue), CStr(a.AnnuityCommencementYear), CStr(a.TermCertainPeriod), CStr(a.TermCertainAmount)})
    End Sub

    <Fact>
    Public Sub InsuranceFinishesAndCancelsOnEachPage()
        ' A second person is added so the second-to-die policy has someone to name as joint
        ' insured.
        Dim o = Outline(TestPlans.PlanXml(LeeXml))
        ' Cancel on page 2 leaves no policy behind.
        Press(o, "Insurances", 1,
              Sub(f)
                  SetText(f, "Insurance Policy's Title:", "Life") : SetText(f, "Owner:", "Pat") : SetText(f, "Insured Person:", "Pat")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f) Click(f.CancelToolStripButton))
        ' Cancel on page 2 adds nothing, even though page 1 was accepted.
        Assert.Equal(0, Insurances.Count)
        Press(o, "Insurances", 1,
              Sub(f)
                  SetText(f, "Insurance Policy's Title:", "Life") : SetText(f, "Owner:", "Pat") : SetText(f, "Insured Person:", "Pat")
                  Check(f, "Second-To-Die Policy:")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  ' Finishing without a joint insured person is refused; this is the only message
                  ' of the test, since the earlier cancel raised none.
                  Click(f.FinishToolStripButton)   ' no joint insured, no benefit
              End Sub,
              Sub(f)
                  SetText(f, "Joint Insured Person:", "Lee") : SetText(f, "Benefit Amount:", "250000") : SetText(f, "Premium Amount:", "1200")
                  Click(f.FinishToolStripButton)
              End Sub)
        Assert.Equal("Please select the second insured person.", Messages.Single)
        Dim i = Insurances.Item(1)
        Assert.Equal({"Life", "Pat", "Pat", "Lee", "True", "250000", "1200"}, {i.Title, i.Owner, i.InsuredPerson, i.JointInsuredPerson, CStr(i.SecondToDiePolicy), CStr(i.BenefitAmount), CStr(i.PremiumAmount)})
    End Sub

    <Fact>
    Public Sub AddAnIra()
        Dim o = Outline(TestPlans.PlanXml(""))
        Press(o, "IRAs & Other Plans", 1,
              Sub(f)
                  SetText(f, "IRA Or Other Plan Title:", "Roth") : SetText(f, "Owner:", "Pat") : SetText(f, "Starting Value:", "25000")
                  Check(f, "This Is A Roth IRA:")
                  Click(f.FinishToolStripButton)
              End Sub)
        Dim ira = IRAs.Item(1)
        Assert.Equal({"Roth", "Pat", "25000", "True"}, {ira.Title, ira.Owner, CStr(ira.StartingValue), CStr(ira.RothIRA)})
        ' No tax rate was given, so the account-specific rate stays 0.
        Assert.Equal(0D, ira.SpecificFedTaxRateForThisAccount)
    End Sub

    <Fact>
    Public Sub AddAPensionSocialSecurityAndOtherIncome()
        Dim o = Outline(TestPlans.PlanXml(""))
        Press(o, "Pensions & Other Incomes", 1,
              Sub(f)
                  ' The pension wizard cannot finish from page 1.
                  Assert.False(f.FinishToolStripButton.Enabled)
                  SetText(f, "Title:", "Pension") : SetText(f, "Owner:", "Pat") : SetText(f, "Payment Start Year:", "2027") : SetText(f, "Payment Amount:", "18000")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  Check(f, "Contingent Annuitant Pension Option:")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  ' Back and More show that the chosen option survives moving between pages.
                  Click(f.BackToolStripButton)
              End Sub,
              Sub(f)
                  Assert.True(CType(Field(f, "Contingent Annuitant Pension Option:"), RadioButton).Checked)
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  ' 50% is stored as 0.5; Social Security's 100% is stored as 1.
                  SetText(f, "Contingent Beneficiary Percentage:", "50%") : Check(f, "Pension Is Indexed Using Plan's COLA Rate:")
                  Click(f.FinishToolStripButton)
              End Sub)
        Press(o, "Pensions & Other Incomes", 1,
              Sub(f)
                  SetText(f, "Title:", "Social Security") : SetText(f, "Owner:", "Pat") : SetText(f, "Payment Start Year:", "2027") : SetText(f, "Payment Amount:", "24000")
                  Check(f, "Payments Are Social Security Receipts:")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "Survivor benefit percentage:", "100%")
                  Click(f.FinishToolStripButton)
              End Sub)
        Press(o, "Pensions & Other Incomes", 1,
              Sub(f)
                  SetText(f, "Title:", "Rent") : SetText(f, "Owner:", "Pat") : SetText(f, "Payment Start Year:", "2025") : SetText(f, "Payment Amount:", "9000")
                  Check(f, "Payments Are Other Income Receipts:")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "Other Income Period:", "15")
                  Click(f.FinishToolStripButton)
              End Sub)
        Dim p = Pensions.Item(1)
        ' The pension's payment amount is stored as its contingent-annuitant life annuity amount.
        Assert.Equal({"True", "18000", "0.5", "True"}, {CStr(p.ContingentAnnuitantPayoutOption), CStr(p.ContingentAnnuitantLifeAnnuityAmount), CStr(p.ContingentBeneficiaryPercentage), CStr(p.IndexedByCola)})
        Dim ss = Pensions.Item(2)
        Assert.Equal({"True", "24000", "1"}, {CStr(ss.SocialSecurityBenefit), CStr(ss.ContingentAnnuitantLifeAnnuityAmount), CStr(ss.ContingentBeneficiaryPercentage)})
        Dim other = Pensions.Item(3)
        ' For other income, the amount and period go into the term-certain fields: 9000 and 15.
        Assert.Equal({"True", "9000", "15"}, {CStr(other.OtherIncome), CStr(other.TermCertainAmount), CStr(other.TermCertainPeriod)})
        Assert.Contains(" / Pension / Social Security / Rent / ", TreeText(o))
    End Sub

    ' ---- adding each instruction ----

    <Fact>
    Public Sub AddABeneficiary()
        ' Button 7 on an account is Beneficiary. The second person comes from LeeXml, the account
        ' from SavingsXml.
        Dim o = Outline(TestPlans.PlanXml(LeeXml & SavingsXml))
        Press(o, "Savings", 7,
              Sub(f)
                  SetText(f, "Beneficiary:", "Lee")
                  Click(f.FinishToolStripButton)   ' no payment
              End Sub,
              Sub(f)
                  SetText(f, "Beneficiary:", "Savings") : SetText(f, "Beneficiary's Percentage:", "50%")
                  Click(f.FinishToolStripButton)   ' the asset itself
              End Sub,
              Sub(f)
                  SetText(f, "Beneficiary:", "Nobody")
                  Click(f.FinishToolStripButton)   ' not in the list
              End Sub,
              Sub(f)
                  SetText(f, "Beneficiary:", "Lee")
                  Click(f.FinishToolStripButton)
              End Sub)
        ' Three refused Finishes, each giving one message, before the fourth attempt is accepted.
        Assert.Equal(3, Messages.Count)
        Assert.Contains("no payment for this beneficiary", Messages(0))
        Assert.Contains("to be the asset itself", Messages(1))
        Assert.Contains("not a valid entry", Messages(2))
        Dim b = Accounts.Item(1).Beneficiaries.Item(1)
        Assert.Equal({"Lee", "0.5"}, {b.BeneficiaryName, CStr(b.BeneficiaryPercent)})
        Assert.Contains(" / Beneficiaries / ", TreeText(o))
    End Sub

    <Fact>
    Public Sub AddADeposit()
        ' Button 3 on an account is Deposit. The start year is prefilled with 2025, as the first
        ' assert shows.
        Dim o = Outline(TestPlans.PlanXml(IraXml))
        Press(o, "IRA", 3,
              Sub(f)
                  Assert.Equal("2025", Field(f, "Deposit Start Year:").Text)
                  Click(f.FinishToolStripButton)   ' no amount
              End Sub,
              Sub(f)
                  SetText(f, "Deposit Amount:", "6,000") : SetText(f, "Deposit Duration Years:", "5")
                  ' Setting a specific index rate and also choosing COLA indexing is refused; the
                  ' next step clears COLA.
                  SetText(f, "The Deposit Is Indexed Using This Rate:", "2%") : Check(f, "The Deposit Is Indexed Using Plan's COLA Rate:")
                  Click(f.FinishToolStripButton)   ' both indexings
              End Sub,
              Sub(f)
                  Check(f, "The Deposit Is Indexed Using Plan's COLA Rate:", False)
                  SetText(f, "Select Your Desired Indexing Start Year:", "Plan Start Year")
                  Click(f.FinishToolStripButton)
              End Sub)
        Assert.Equal(2, Messages.Count)
        Assert.Contains("omitted", Messages(0))
        Assert.Contains("both indexing with COLA and also a specified indexing rate", Messages(1))
        Dim d = IRAs.Item(1).Deposits.Item(1)
        ' "6,000" is stored as 6000 and 2% as 0.02. The deposit is marked as going to an IRA
        ' because it sits under one, and "Plan Start Year" is stored as PLANSTARTYEAR.
        Assert.Equal({"6000", "2025", "5", "0.02", "True", "PLANSTARTYEAR"}, {CStr(d.DepositAmount), CStr(d.DepositStartYear), CStr(d.DepositPeriodYears), CStr(d.IndexRate), CStr(d.DepositToIRA), d.IndexStartYear.ToString})
    End Sub

    <Fact>
    Public Sub AddACost()
        Dim o = Outline(TestPlans.PlanXml(SavingsXml))
        ' Button 6 on an account is Cost; its start year defaults to 2025.
        Press(o, "Savings", 6,
              Sub(f)
                  SetText(f, "Amount Of Cost:", "1200") : SetText(f, "Cost Duration Years:", "10")
                  SetText(f, "Cost Cycle Years:  Y =", "4")
                  ' Over ten years from 2025 the last year is 2034. A 4-year cycle gives 2025,
                  ' 2029 and 2033, missing 2034; a 3-year cycle gives 2025, 2028, 2031 and 2034.
                  Click(f.FinishToolStripButton)   ' 4 does not reach the last year
              End Sub,
              Sub(f)
                  SetText(f, "Cost Cycle Years:  Y =", "3")
                  Click(f.FinishToolStripButton)
              End Sub)
        Assert.Contains("does not trigger a Cost in the instruction's last year", Messages.Single)
        Dim c = Accounts.Item(1).Payins.Item(1)
        Assert.Equal({"1200", "2025", "10", "3"}, {CStr(c.PayinAmount), CStr(c.PayinStartYear), CStr(c.PayinPeriodYears), CStr(c.InstructionCycleYears)})
    End Sub

    <Fact>
    Public Sub AddAWithdrawal()
        Dim o = Outline(TestPlans.PlanXml(SavingsXml))
        ' Button 4 on an account is Withdrawal.
        Press(o, "Savings", 4,
              Sub(f)
                  Click(f.FinishToolStripButton)   ' nothing to withdraw
              End Sub,
              Sub(f)
                  Check(f, "Withdraw Realized Gain Only:") : SetText(f, "Amount To Withdraw:", "3000")
                  ' A fixed amount together with gain-only withdrawal counts as two kinds at once
                  ' and is refused.
                  Click(f.FinishToolStripButton)   ' two kinds at once
              End Sub,
              Sub(f)
                  Check(f, "Withdraw Realized Gain Only:", False) : SetText(f, "Withdrawal Start Year:", "2027") : SetText(f, "Withdrawal Duration Years:", "4")
                  Click(f.FinishToolStripButton)
              End Sub)
        Assert.Equal(2, Messages.Count)
        Assert.Contains("not specified any withdrawal", Messages(0))
        Assert.Contains("specified both", Messages(1))
        Dim w = Accounts.Item(1).Payouts.Item(1)
        Assert.Equal({"3000", "2027", "4", "False"}, {CStr(w.PayoutAmount), CStr(w.PayoutStartYear), CStr(w.PayoutPeriodYears), CStr(w.PayoutIncomeOnly)})
    End Sub

    <Fact>
    Public Sub AddATransferWithItsIraTaxPage()
        Dim o = Outline(TestPlans.PlanXml(SavingsXml & IraXml & RothXml))
        ' Button 5 on an IRA is Transfer. Its second page is about paying the income tax the
        ' distribution raises.
        Press(o, "IRA", 5,
              Sub(f)
                  SetText(f, "Destination Title:", "Roth") : SetText(f, "Withdraw This Amount Only:", "10000") : SetText(f, "Transfer Duration Years:", "3")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  Check(f, "Pay from the account selected below:")
                  ' Choosing to pay from a selected account without picking one is refused.
                  Click(f.FinishToolStripButton)   ' no account chosen
              End Sub,
              Sub(f)
                  Click(f.BackToolStripButton)
              End Sub,
              Sub(f)
                  Assert.Equal("Roth", Field(f, "Destination Title:").Text)
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "Pay From:", "Savings") : SetText(f, "Use This Specific Tax Rate:", "25%")
                  Click(f.FinishToolStripButton)
              End Sub)
        Assert.Contains("not specified which of your plan's accounts is the source of the income tax", Messages.Single)
        Dim t = IRAs.Item(1).Transfers.Item(1)
        ' 25% is stored as 0.25, and the transfer is marked as a distribution from an IRA because
        ' it comes from one.
        Assert.Equal({"Roth", "10000", "3", "True", "Savings", "0.25", "True"},
                     {t.DestinationTitle, CStr(t.TransferWithdrawalAmount), CStr(t.TransferPeriodYears), CStr(t.IRATaxFromSelectedAccountOption), t.IRATaxSourceTitle, CStr(t.IRATaxSpecifiedTaxRate), CStr(t.DistributionFromIRA)})
    End Sub

    <Fact>
    Public Sub AddParameterChangesToThePlanAndToAnAccount()
        Dim o = Outline(TestPlans.PlanXml(SavingsXml))
        ' On the parameters node, button 2 adds a plan-wide parameter change; on an account,
        ' button 8 adds that account's own change.
        Press(o, "Initial Details - ", 2,
              Sub(f)
                  SetText(f, "Start Year For Parameter Change:", "2030") : SetText(f, "Effective Federal Tax Rate:", "20%")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "Cost Of Living Adjustment Percentage:", "2%")
                  Click(f.FinishToolStripButton)
              End Sub)
        Press(o, "Savings", 8,
              Sub(f)
                  SetText(f, "Start Year For Parameter Change:", "2028") : SetText(f, "Earnings Rate For This Account:", "4%")
                  Click(f.FinishToolStripButton)
              End Sub)
        Dim planWide = ParametersCollection.Item(1).ParmChanges.Item(1)
        Assert.Equal({"2030", "0.2", "0.02"}, {CStr(planWide.ParmChangeEffectiveYear), CStr(planWide.ParmChangeFederalIncomeTax), CStr(planWide.ParmChangeInflationRate)})
        Dim local = Accounts.Item(1).ParmChanges.Item(1)
        Assert.Equal({"2028", "0.04"}, {CStr(local.ParmChangeEffectiveYear), CStr(local.ParmChangeEarningsRate)})
        ' The account's change appears under its own Parameter Changes heading, after its
        ' deposits.
        Assert.Contains(" / Savings / Deposits / 500 starting 2025 for 3 years / 700 starting 2026 for 2 years / Parameter Changes / ", TreeText(o))
    End Sub

    ' ---- the global parameters wizard and the source-rank editor ----

    Private Shared Sub ClickButton(c As Control, text As String)
        AllControls(c).OfType(Of Button).First(Function(b) b.Text = text).PerformClick()
        Application.DoEvents()
    End Sub

    ''' <summary>The yearly grid's rows as "year: first source, second source, ...".</summary>
    Private Shared Function RankRows(f As FormDataEntry) As String
        Dim g = AllControls(f.Panel1).OfType(Of DataGridView).Single
        Return String.Join(" | ", g.Rows.Cast(Of DataGridViewRow).Select(Function(r) r.Cells(0).Value & ": " & String.Join(", ", r.Cells.Cast(Of DataGridViewCell).Skip(1).Where(Function(c) c.Value IsNot Nothing).Select(Function(c) CStr(c.Value)).ToArray)).ToArray)
    End Function

    <Fact>
    Public Sub GlobalParametersWithTheSourceRankEditor()
        ' The second argument adds a federal tax rate to the plan's parameters.
        Dim o = Outline(TestPlans.PlanXml(SavingsXml & IraXml, "<yourfederaltaxrate>0.2</yourfederaltaxrate>"))
        ' Gives the editor's rows descending ranks, so with two rows the first gets 2 and the
        ' second 1. That turns "Savings, IRA" into "IRA, Savings".
        Dim reverse As Action(Of Form) = Sub(ed)
                                             Dim g = AllControls(ed).OfType(Of DataGridView).Single
                                             For i = 0 To g.Rows.Count - 1
                                                 g.Rows(i).Cells("Rank").Value = CDec(g.Rows.Count - i)
                                             Next
                                             ClickButton(ed, "OK")
                                         End Sub
        ' Selects the grid row for the year, which Edit and Delete then act on.
        Dim selectYear = Sub(f As FormDataEntry, year As String)
                             Dim g = AllControls(f.Panel1).OfType(Of DataGridView).Single
                             g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = year).Selected = True
                         End Sub
        Dim firstRow As String = Nothing
        Press(o, "Initial Details - ", 1,
              Sub(f)
                  SetText(f, "Calculation Start Year:", "2025") : SetText(f, "Retirement Payout Start Year:", "2020")
                  ' A payout year of 2020 is earlier than the calculation start of 2025, so More
                  ' is refused.
                  Click(f.MoreToolStripButton)   ' payout before the calculation start
              End Sub,
              Sub(f)
                  SetText(f, "Retirement Payout Start Year:", "2027") : SetText(f, "Estimated Living Expenses (Excluding Taxes)", "30,000")
                  SetText(f, "Cost Of Living Adjustment Percentage:", "3%")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "Capital Gains Tax Rate:", "18%")
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  ' The assign-sequence button is clicked only when this page shows it.
                  If f.AssignSequenceToolStripButton.Visible Then Click(f.AssignSequenceToolStripButton)
              End Sub,
              Sub(f)
                  AllControls(f.Panel1).OfType(Of RadioButton).First(Function(r) r.Text = "Assigned").PerformClick()
                  ' Captured here because the wizard and its grid are gone by the time the test
                  ' asserts.
                  firstRow = RankRows(f).Split("|"c)(0).Trim
                  AllControls(f.Panel1).OfType(Of TextBox).Single.Text = "2030"
                  ' Queued before New, because New opens the editor modally and BoxWatcher runs
                  ' the action while the click is blocked.
                  EditorSteps.Enqueue(reverse)
                  ClickButton(f.Panel1, "New")
                  Assert.Contains("2030: IRA, Savings", RankRows(f))
                  selectYear(f, "2030")
                  ' Cancel in the editor must leave the 2030 row as it was, which the next assert
                  ' checks.
                  EditorSteps.Enqueue(Sub(ed) ClickButton(ed, "Cancel"))
                  ClickButton(f.Panel1, "Edit")
                  Assert.Contains("2030: IRA, Savings", RankRows(f))
                  selectYear(f, "2030")
                  ClickButton(f.Panel1, "Delete")   ' asks first; answered OK
                  Assert.DoesNotContain("2030:", RankRows(f))
                  ' A New after a Delete once found the deleted year still listed: "Not a valid year".
                  AllControls(f.Panel1).OfType(Of TextBox).Single.Text = "2032"
                  EditorSteps.Enqueue(reverse)
                  ClickButton(f.Panel1, "New")
                  ' 2032 is added with reversed ranks and kept, unlike 2030, which was deleted.
                  Click(f.MoreToolStripButton)
              End Sub,
              Sub(f)
                  SetText(f, "Surplus Payout Destination Account:", "Savings")
                  Click(f.FinishToolStripButton)
              End Sub)
        ' Before any change, 2025 ranks Savings before IRA.
        Assert.Equal("2025: Savings, IRA", firstRow)
        ' The payout-year refusal and the delete confirmation are the only two messages.
        Assert.Equal(2, Messages.Count)
        Assert.Contains("earlier than your ""Calculation Start Year""", Messages(0))
        Assert.Contains("Delete year 2030 assigned source ranking?", Messages(1))
        Assert.Empty(EditorSteps)
        Dim params = ParametersCollection.Item(1)
        Assert.Equal({"2027", "30000", "0.03", "0.18", "Savings", "True"},
                     {CStr(params.PlanPayoutStartYear), CStr(params.PlanYearlyBuyingPower), CStr(params.CostOfLivingAdjustment), CStr(params.CapitalGainsTax), params.SurplusPayoutDestinationTitle, CStr(params.IsSpecifiedPayoutSequence)})
        Dim ranks = Function(a As PlanItem) String.Join(",", a.SourceRanks.theCollection.Cast(Of PlanItem).Select(Function(r) r.AssignedSourceRankYear & "=" & r.AssignedSourceRank).ToArray)
        ' 2025 keeps the first order (Savings 1, IRA 2), while 2032 was reversed (IRA 1, Savings
        ' 2).
        Assert.Equal("2025=1,2032=2", ranks(Accounts.Item(1)))
        Assert.Equal("2025=2,2032=1", ranks(IRAs.Item(1)))
    End Sub

    ' ---- delete, drag, double-click and the parameter-change grid ----

    ''' <summary>Raises a tree event the way the control does on input (its protected On... method).</summary>
    Private Shared Sub Raise(o As FormOutline, name As String, e As EventArgs)
        ' The protected On... method is found on Control and invoked on the tree, which raises the
        ' event and its handlers as real input would.
        GetType(Control).GetMethod(name, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(o.TreeView1, {e})
        Application.DoEvents()
    End Sub

    ''' <summary>Drags the node onto the target with the left (move) or right (copy) button; returns the effect offered over the target.</summary>
    Private Shared Function Drag(o As FormOutline, fromText As String, toText As String, copy As Boolean) As DragDropEffects
        Dim tv = o.TreeView1
        Dim source = Node(o, fromText)
        ' The mouse button is pressed first, to tell move from copy; the dragged node itself
        ' travels in the DataObject.
        Raise(o, "OnMouseDown", New MouseEventArgs(If(copy, MouseButtons.Right, MouseButtons.Left), 1, 0, 0, 0))
        Dim target = Node(o, toText)
        target.EnsureVisible()
        ' A point 2 pixels inside the target's left edge, halfway down. It is converted to screen
        ' coordinates because drag events carry screen positions.
        Dim pt = tv.PointToScreen(New Point(target.Bounds.X + 2, target.Bounds.Y + target.Bounds.Height \ 2))
        Dim data As New DataObject(source)
        ' Move and Copy are allowed and the effect starts at None; the outline's DragOver handler
        ' sets the effect it offers.
        Dim args As New DragEventArgs(data, 0, pt.X, pt.Y, DragDropEffects.Move Or DragDropEffects.Copy, DragDropEffects.None)
        o.TreeView1_DragEnter(tv, args)
        o.TreeView1_DragOver(tv, args)
        ' The drop is made only when an effect was offered, as a refused drop would never be
        ' delivered.
        If args.Effect <> DragDropEffects.None Then o.TreeView1_DragDrop(tv, args)
        Application.DoEvents()
        Return args.Effect
    End Function

    <Fact>
    Public Sub DeleteAfterThePromptByButtonAndKey()
        Dim o = Outline(TestPlans.PlanXml(SavingsXml))
        ' The first delete prompt is answered No, the next two Yes.
        StartWatcher("No", "Yes", "Yes")
        o.TreeView1.SelectedNode = Node(o, "700 starting 2026 for 2 years")
        ' The toolbar's second button is Delete.
        o.Button2ToolStripButton.PerformClick()
        Assert.Equal(2, Accounts.Item(1).Deposits.Count)
        o.Button2ToolStripButton.PerformClick()
        Assert.Equal(1, Accounts.Item(1).Deposits.Count)
        ' After a delete, the previous sibling becomes selected.
        Assert.Equal("500 starting 2025 for 3 years", o.TreeView1.SelectedNode.Text)
        o.TreeView1.SelectedNode = Node(o, "Savings")
        ' Delete is handled on key-up.
        Raise(o, "OnKeyUp", New KeyEventArgs(Keys.Delete))
        Assert.Equal(0, Accounts.Count)
        Assert.Equal({"Delete deposit ""700 starting 2026 for 2 years""?", "Delete deposit ""700 starting 2026 for 2 years""?", "Delete account ""Savings""?"}, Messages)
        Assert.DoesNotContain("Savings", TreeText(o))
    End Sub

    <Fact>
    Public Sub DragReordersSiblingsOnly()
        Dim o = Outline(TestPlans.PlanXml(SavingsXml))
        ' A node cannot be moved onto an item outside its own list.
        Assert.Equal(DragDropEffects.None, Drag(o, "500 starting 2025 for 3 years", "Pat", False))
        ' Dropped onto its sibling, the first deposit moves after it, in both the plan and the
        ' tree.
        Assert.Equal(DragDropEffects.Move, Drag(o, "500 starting 2025 for 3 years", "700 starting 2026 for 2 years", False))
        Assert.Equal({"700", "500"}, Accounts.Item(1).Deposits.theCollection.Cast(Of PlanItem).Select(Function(d) CStr(d.DepositAmount)).ToArray)
        Assert.Contains("Deposits / 700 starting 2026 for 2 years / 500 starting 2025 for 3 years", TreeText(o))
        Assert.Equal("500 starting 2025 for 3 years", o.TreeView1.SelectedNode.Text)
        ' Onto its heading: first in the list.
        Assert.Equal(DragDropEffects.Move, Drag(o, "500 starting 2025 for 3 years", "Deposits", False))
        Assert.Contains("Deposits / 500 starting 2025 for 3 years / 700 starting 2026 for 2 years", TreeText(o))
    End Sub

    <Fact>
    Public Sub RightDragCopiesAnInstruction()
        Dim o = Outline(TestPlans.PlanXml(SavingsXml & IraXml))
        Assert.Equal(DragDropEffects.None, Drag(o, "Savings", "IRA", True))   ' only instructions are copied
        ' The copy opens the deposit wizard modally during the drop, prefilled from the original,
        ' so its step is queued before Drag.
        DialogSteps.Enqueue(Sub(f)
                                Assert.Equal("700", Field(f, "Deposit Amount:").Text)
                                Assert.Equal("2026", Field(f, "Deposit Start Year:").Text)
                                SetText(f, "Deposit Duration Years:", "4")
                                Click(f.FinishToolStripButton)
                            End Sub)
        Assert.Equal(DragDropEffects.Copy, Drag(o, "700 starting 2026 for 2 years", "IRA", True))
        ' Press is not used here, so the step's errors are checked by hand.
        Assert.True(StepErrors.Count = 0, String.Join(vbLf, StepErrors))
        Dim copy = IRAs.Item(1).Deposits.Item(1)
        Dim original = Accounts.Item(1).Deposits.Item(2)
        Assert.Equal({"700", "2026", "4", "True"}, {CStr(copy.DepositAmount), CStr(copy.DepositStartYear), CStr(copy.DepositPeriodYears), CStr(copy.DepositToIRA)})
        Assert.Equal("2", CStr(original.DepositPeriodYears))
        ' The copy gets a new ID stamp, and changing its duration leaves the original's 2 years
        ' alone.
        Assert.NotEqual(original.ObjectIDStamp, copy.ObjectIDStamp)
        Assert.Contains(" / IRA / Deposits / 700 starting 2026 for 4 years / ", TreeText(o))
    End Sub

    <Fact>
    Public Sub DoubleClickDisablesAndEnablesAnInstructionWhenSwitchedOn()
        Dim o = Outline(TestPlans.PlanXml(SavingsXml))
        ' DoubleClickInstructs is shared, so it is restored in Finally whatever happens.
        Dim saved = DoubleClickInstructs
        Try
            Dim n = Node(o, "500 starting 2025 for 3 years")
            o.TreeView1.SelectedNode = n
            DoubleClickInstructs = False
            ' With the switch off, a double-click leaves the instruction as it is.
            Raise(o, "OnDoubleClick", EventArgs.Empty)
            Assert.False(Accounts.Item(1).Deposits.Item(1).IgnoreNow)
            DoubleClickInstructs = True
            Raise(o, "OnDoubleClick", EventArgs.Empty)
            Assert.True(Accounts.Item(1).Deposits.Item(1).IgnoreNow)
            ' A disabled instruction is drawn in red and struck out, and the plan is marked as
            ' changed.
            Assert.Equal(Color.Red, n.ForeColor)
            Assert.True(n.NodeFont.Strikeout)
            Assert.True(o.SaveForecastToolStripButton.Enabled)
            Raise(o, "OnDoubleClick", EventArgs.Empty)
            Assert.False(Accounts.Item(1).Deposits.Item(1).IgnoreNow)
            Assert.False(n.NodeFont.Strikeout)
        Finally
            DoubleClickInstructs = saved
        End Try
    End Sub

    <Fact>
    Public Sub ParameterChangesHeadingShowsTheYearlyGrid()
        Dim o = Outline(TestPlans.PlanXml(SavingsXml, "<yourfederaltaxrate>0.2</yourfederaltaxrate><parameterchanges><parameterchange><parmchangeeffectiveyear>2030</parmchangeeffectiveyear>" &
                                                   "<parmchangefederalincometax>0.25</parmchangefederalincometax></parameterchange></parameterchanges>"))
        ' A mouse-up 2 pixels inside the heading's bounds, made visible first so its bounds are on
        ' screen.
        Dim clickHeading = Sub(button As MouseButtons)
                               Node(o, "Parameter Changes").EnsureVisible()
                               Dim b = Node(o, "Parameter Changes").Bounds
                               Raise(o, "OnMouseUp", New MouseEventArgs(button, 1, b.X + 2, b.Y + 2, 0))
                           End Sub
        clickHeading(MouseButtons.Left)
        ' The parameter-change grid is a separate shared grid that replaces the item grid while it
        ' is shown.
        Dim g = DataGridViewParmChanges
        Assert.True(g.Visible)
        Assert.False(o.DataGridView1.Visible)
        Dim row = Function(year As String) g.Rows.Cast(Of DataGridViewRow).First(Function(r) CStr(r.Cells(0).Value) = year)
        ' Before 2030 the base rate of 20% shows; 2030 shows the change at 25% in bold, and 2031
        ' carries 25% forward.
        Assert.Equal("20%", CStr(row("2029").Cells(2).Value))
        Assert.Equal("25%", CStr(row("2030").Cells(2).Value))
        Assert.True(row("2030").Cells(2).Style.Font.Bold)
        Assert.Equal("25%", CStr(row("2031").Cells(2).Value))
        ' The right button shows the heading's own changes only.
        clickHeading(MouseButtons.Right)
        Assert.Equal({"2030"}, g.Rows.Cast(Of DataGridViewRow).Select(Function(r) CStr(r.Cells(0).Value)).ToArray)
        ' Selecting another node brings the item grid back.
        o.TreeView1.SelectedNode = Node(o, "Savings")
        Assert.False(g.Visible)
    End Sub

    <Fact>
    Public Sub MonteCarloParametersPage()
        ' Without Outline, the plan is loaded directly and the watcher started by hand, so the
        ' message boxes are still answered.
        WindowRestoreComplete = False
        TestPlans.Load(TestPlans.PlanXml(SavingsXml))
        StartWatcher()
        Dim f = OpenWizard(ParametersCollection.Item(1), True)
        ' In Monte Carlo mode the wizard shows its own panel and button instead of Finish.
        Assert.True(f.Panel3.Visible)
        Assert.True(f.MonteCarloToolStripButton.Visible)
        Assert.False(f.FinishToolStripButton.Visible)
        f.McsROI68variance.Text = "10%"
        ' Entering 10% for the 68% spread fills in 20% for the 95% spread, twice as much.
        Assert.Equal("20%", f.McsROI95variance.Text)
        f.McsSeed.Text = "x"
        Click(f.MonteCarloToolStripButton)
        ' The seed "x" is refused, and the wizard stays open.
        Assert.Equal(DialogResult.None, f.DialogResult)
        f.McsSeed.Text = "7"
        f.McsTrials.Text = "20"
        ' Too few trials raises a box that offers OK, which the watcher answers by default, so the
        ' wizard closes with OK.
        Click(f.MonteCarloToolStripButton)   ' too few trials: continue anyway (OK)
        Assert.Equal(DialogResult.OK, f.DialogResult)
        Assert.Equal(2, Messages.Count)
        Assert.Contains("not a large enough trial value", Messages(1))
        Dim p = ParametersCollection.Item(1)
        ' The 10% spread is stored as 0.1, along with the seed and the trial count.
        Assert.Equal({"0.1", "7", "20"}, {CStr(p.ROIsd), CStr(p.Seed), CStr(p.Trials)})
        ' Shown without ShowDialog, so the test disposes the wizard itself.
        f.Dispose()
    End Sub

    <Fact>
    Public Sub SpecifyPlanDetailsOnANewPlan()
        Dim o = Outline()
        o.TreeView1.SelectedNode = Node(o, "Forecaster")
        ' A blank plan's root offers two buttons; once details are set, only the description edit
        ' remains.
        Assert.Equal("Quick Start A Plan,Specify Plan Details", Buttons(o))
        Press(o, "Forecaster", 2,
              Sub(f)
                  ' The calculation start year is prefilled with the current year.
                  Assert.Equal(CStr(Now.Year), Field(f, "Calculation Start Year:").Text)
                  Click(f.FinishToolStripButton)   ' the required fields are empty
              End Sub,
              Sub(f)
                  SetText(f, "Estimated Living Expenses (Excluding Taxes)", "20000") : SetText(f, "Retirement Payout Start Year:", CStr(Now.Year + 3))
                  SetText(f, "Cost Of Living Adjustment Percentage:", "2%") : SetText(f, "Earnings Rate For All Accounts:", "5%") : SetText(f, "Effective Federal Tax Rate:", "15%")
                  Click(f.FinishToolStripButton)
              End Sub)
        ' Finishing with the required fields empty is refused once; the filled-in second try is
        ' accepted.
        Assert.Contains("omitted the amount", Messages.Single)
        Assert.Equal(Now.Year + 3, Parameters.PlanPayoutStartYear)
        ' 5% is stored as 0.05.
        Assert.Equal(0.05D, Parameters.YourEstimatedROI)
        o.TreeView1.SelectedNode = Node(o, "Forecaster")
        Assert.Equal("Edit Plan's Description", Buttons(o))
    End Sub

End Class
