' Drives export of plan data to Excel: UpdateExportMenu wires a shared menu item and records the
' active PlanItem in its Tag, the click handler builds and shows FormExport from that item, and
' ExportThisRequest then writes each checked section to its own worksheet through the late-bound
' ExcelManager. ChildWindowCount is shared state that UpdateExportMenu raises, RemoveExportMenu
' clears and the click handler reads to enable window options. Sheet content comes from each
' PlanItem's ExportSelection, called with a numeric code that picks what to write.
' FormatSheetTitle fits names to Excel's sheet-name rules.
Imports System.Windows.Forms

Friend Class ExportManager
    ''' <summary>
    ''' Raised by UpdateExportMenu for each window whose title is not "Plan Outline" and cleared by
    ''' RemoveExportMenu; while zero, the click handler disables CheckBox4 and CheckBox5.
    ''' </summary>
    Private Shared ChildWindowCount As Integer = 0

    Private Shared ExportMenu As ToolStripMenuItem
    ''' <summary>
    ''' Tells InitializeExcel whether ExcelManager already holds a usable object; set back to False
    ''' on any failure so the next call builds a fresh one.
    ''' </summary>
    Private Shared ExcelManagerObjectInitialized As Boolean = False
    Public Shared ExcelManager As Object

    ''' <summary>
    ''' The object is created on the first successful call and reused later, with
    ''' OpenExcelApplication called again on every call. Returns False after publishing the
    ''' exception and showing a message, and the full exception text is shown only when InDevEnv is
    ''' true.
    ''' </summary>
    Private Shared Function InitializeExcel() As Boolean
        Try
            If ExcelManagerObjectInitialized Then
                ExcelManager.OpenExcelApplication()
            Else
                ExcelManager = New ExcelLateBind
                ExcelManager.OpenExcelApplication()
            End If
            ExcelManagerObjectInitialized = True
            Return ExcelManagerObjectInitialized
        Catch ex As Exception
            ExcelManagerObjectInitialized = False
            ExceptionManager.Publish(ex)
            If InDevEnv() Then
                MyMsgBox("The export to Excel failed:" & vbCrLf & ex.ToString, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("The export to Excel failed", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
            Return ExcelManagerObjectInitialized
        End Try
    End Function

    Private Shared Function InitializeExcelApplication() As Boolean
        Try
            ExcelManager.OpenExcelApplication()
            Return True
        Catch ex As Exception
            Return False
        End Try
    End Function

    Public Shared Sub RemoveExportMenu(ByVal ForecasterObject As PlanItem)
        ' Resets the count to zero whichever window is passed, so the window options stay disabled
        ' until UpdateExportMenu runs again.
        ChildWindowCount = 0
    End Sub

    Public Shared Sub UpdateExportMenu(ByVal ForecasterObject As PlanItem)
        Dim theMsg As String
        Dim theTitle As String
        Dim theObjectType As String

        theTitle = ForecasterObject.Title
        theObjectType = ForecasterObject.ObjectType
        ' The menu item is fetched and its Click handler attached only once; repeating AddHandler
        ' on later calls would run the export dialog once per attachment.
        If ExportMenu Is Nothing Then
            ExportMenu = FormMDI.ExportToolStripMenuItem
            ExportMenu.Text = "Export To Excel..."
            AddHandler ExportMenu.Click, AddressOf ExportMenuItem_Click
        End If
        ExportMenu.Enabled = True
        If theTitle = "Plan Outline" Then
        Else
            ChildWindowCount = ChildWindowCount + 1
        End If
        ' The Tag keeps only the most recent object, and the click handler reads it to know which
        ' window the export is for.
        ExportMenu.Tag = ForecasterObject
        ' Results windows have no tree node to select; every other object type makes the outline
        ' select the node with the same MyID.
        Select Case theObjectType
            Case "planresults", "montecarloresults", "decisionrulesresults"
            Case Else
                MDIChildOutline.SelectTreeNode(ForecasterObject.MyID)
        End Select
    End Sub

    Public Shared Sub ExportMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim FormExport As FormExport
        Dim TreeNodeObject As PlanItem
        Dim ExportMenuItem As ToolStripMenuItem
        Dim ActiveWindowObject As PlanItem
        Dim theMsg As String
        Dim theTitle As String

        TreeNodeObject = Nothing
        ' The Tag must hold a PlanItem, which UpdateExportMenu has set before the item is enabled.
        ExportMenuItem = CType(sender, ToolStripMenuItem)
        ActiveWindowObject = CType(ExportMenuItem.Tag, PlanItem)
        theTitle = ActiveWindowObject.Title
        FormExport = New FormExport()
        FormExport.Owner = FormMDI
        FormExport.Text = ActiveWindowObject.Title & " - Export Options"
        FormExport.LabelWait.Visible = False
        FormExport.LabelTakeAwhile.Visible = False
        FormExport.CheckBoxDesignerForm.Visible = False
        FormExport.CheckBox1.Text = "The Outline Window Tree Graph"
        FormExport.CheckBox3.Text = "All Component Data From Whole Plan"
        Select Case ActiveWindowObject.ObjectType
            Case "planresults", "montecarloresults", "decisionrulesresults"
                FormExport.CheckBox2.Text = "Component Data Of Selection"
            Case "summary"
                FormExport.CheckBox2.Text = "Component Data Of Selected Tree Node"
                FormExport.CheckBox2.Enabled = True
                ' For a summary window the export uses the node selected in the outline;
                ' SelectedNode must not be Nothing here, or reading its Tag throws.
                TreeNodeObject = CType(MDIChildOutline.TreeView1.SelectedNode.Tag, PlanItem)
            Case Else
                FormExport.CheckBox2.Text = "Component Data Of Selected Window"
                FormExport.CheckBox2.Enabled = True
        End Select
        FormExport.ActiveWindowObject = ActiveWindowObject
        FormExport.TreeNodeObject = TreeNodeObject
        If ChildWindowCount > 0 Then
            FormExport.CheckBox4.Enabled = True
            ' The outline window cannot be exported alone, so CheckBox5 stays disabled for it even
            ' when other windows are counted.
            If theTitle = "Plan Outline" Then
                FormExport.CheckBox5.Text = "Only Selected Window"
                FormExport.CheckBox5.Enabled = False
            Else
                FormExport.CheckBox5.Text = "Only Selected Window - (" & theTitle & ")"
                FormExport.CheckBox5.Enabled = True
            End If
        Else
            FormExport.CheckBox4.Enabled = False
            FormExport.CheckBox5.Enabled = False
        End If
        ' Shown modally, so this returns only after the dialog closes.
        FormExport.ShowDialog()
    End Sub

    Public Shared Sub ExportThisRequest(ByVal FormExport As FormExport)
        Dim theMsg As String
        Dim theTitle As String
        Dim theForecasterObject As PlanItem
        Dim theNodeTitle As String
        Dim theCollection As PlanItem
        Dim CollectionType As String
        Dim FilePathName As String
        Dim TreeNodePrintSelection As Integer
        Dim theBitmap As Bitmap

        Try
            ' The buttons are hidden and wait labels shown before the slow Excel work; DoEvents
            ' lets the form repaint these changes first.
            FormExport.ButtonExport.Visible = False
            FormExport.ButtonCancel.Visible = False
            FormExport.LabelWait.Visible = True
            FormExport.LabelTakeAwhile.Visible = True
            FormMDI.UseWaitCursor = True
            Application.DoEvents()

            ' On failure InitializeExcel has already reported the error; the Finally block also
            ' clears the wait cursor.
            If Not InitializeExcel() Then
                FormMDI.UseWaitCursor = False
                Exit Sub
            End If
            ' DesignerFormName must be set before OpenExcelWorkbook, which runs next.
            If FormExport.CheckBoxDesignerForm.Checked Then
                ExcelManager.DesignerFormName = "elvibex.xls"
            Else
                ExcelManager.DesignerFormName = vbNullString
            End If
            ExcelManager.OpenExcelWorkbook()
            ExcelManager.ProperCasePlanName = CurrentFileNameSansExtension
            theForecasterObject = FormExport.ActiveWindowObject
            theTitle = theForecasterObject.Title
            If FormExport.CheckBox1.Checked Then
                ' The tree is fully expanded first so the captured bitmap shows every node.
                MDIChildOutline.TreeView1.ExpandAll()
                PrintTreeview.PrepareTreeView(MDIChildOutline.TreeView1)
                theBitmap = PrintTreeview._controlBitmap
                ExcelManager.PasteTreeGraph(theBitmap)
            End If
            If FormExport.CheckBox2.Checked Then
                ' A node captured for a summary window replaces the active window's object for
                ' this section only.
                If Not FormExport.TreeNodeObject Is Nothing Then theForecasterObject = FormExport.TreeNodeObject
                Select Case theForecasterObject.CollectionType
                    Case "params"
                        ' A parameters collection is swapped for its first item,
                        ' ParametersCollection.Item(1), so the export runs on that item.
                        theForecasterObject = ParametersCollection.Item(1)
                End Select
                ' The sheet name is built from the collection type, or from the object type for a
                ' single item. Example: an item whose CollectionType is "person" gives
                ' FormatSheetTitle("persons"), which returns "persons ", and a "deposit"
                ' collection under an item titled "Savings" gives "Savings Deposits ". When
                ' neither Select matches, theTitle keeps the active window's title.
                Select Case theForecasterObject.CollectionType
                    Case "params", "person", "annuity", "account", "insurance", "ira", "pension"
                        theTitle = FormatSheetTitle(theForecasterObject.CollectionType & "s")
                    Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                        theTitle = FormatSheetTitle(theForecasterObject.Parent.Title & " " & InitCap(theForecasterObject.CollectionType) & "s")
                    Case Else
                        Select Case theForecasterObject.ObjectType
                            Case "params", "person", "annuity", "account", "insurance", "ira", "pension"
                                theTitle = FormatSheetTitle(theForecasterObject.Title)
                            Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                                theTitle = FormatSheetTitle(theForecasterObject.Parent.Parent.Title & " " & InitCap(theForecasterObject.Parent.CollectionType))
                        End Select
                End Select
                ' Each section opens its worksheet, writes to it through ExportSelection and
                ' closes it before the next section starts.
                ExcelManager.OpenExcelWorkSheet(theTitle)
                If FormExport.CheckBox6.Checked Then
                    theForecasterObject.ExportSelection(32)
                Else
                    theForecasterObject.ExportSelection(8)
                End If
                ExcelManager.CloseExcelWorksheet()
            End If
            If FormExport.CheckBox3.Checked Then
                ' Code 32 is passed down to every item in every component collection.
                ExcelManager.OpenExcelWorkSheet("All Components")
                PopulateWorkSheetFromComponentObjects(32)
                ExcelManager.CloseExcelWorksheet()
            End If
            If FormExport.CheckBox4.Checked Then
                PopulateWorkSheetFromDisplayedObjects()
                ExcelManager.CloseExcelWorksheet()
            End If
            If FormExport.CheckBox5.Checked Then
                ' CheckBox2 may have replaced theForecasterObject, so the active window is taken
                ' again here.
                theForecasterObject = FormExport.ActiveWindowObject
                ' The export code follows the window type: 1 for Monte Carlo results, 2 for
                ' decision rules results and 4 for anything else.
                Select Case theForecasterObject.ObjectType
                    Case "montecarloresults"
                        theForecasterObject.ExportSelection(1)
                    Case "decisionrulesresults"
                        theForecasterObject.ExportSelection(2)
                    Case Else
                        theForecasterObject.ExportSelection(4)
                End Select
                ExcelManager.CloseExcelWorksheet()
            End If
            ' HideDesignerWorkSheet runs only when a designer form was named before the workbook
            ' opened.
            If FormExport.CheckBoxDesignerForm.Checked Then
                ExcelManager.HideDesignerWorkSheet()
            End If
            ExcelManager.ParkSelection()
            ExcelManager.ShowWorkBook()

        Catch ex As Exception
            ExceptionManager.Publish(ex)
            If InDevEnv() Then
                MyMsgBox("The export to Excel failed:" & vbCrLf & ex.ToString, MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            Else
                MyMsgBox("The export to Excel failed", MsgBoxStyle.Critical, "Forecaster", MessageBoxButtons.OK)
            End If
            ' The Finally block still runs on this early exit and clears the wait cursor.
            Exit Sub
        Finally
            FormMDI.UseWaitCursor = False
        End Try
    End Sub

    ''' <summary>
    ''' Results objects that are Nothing are skipped, and so are simulation results whose window is
    ''' closed. The export codes match the ones used for CheckBox5 (1, 2 or 4), and components
    ''' follow with code 4.
    ''' </summary>
    Public Shared Sub PopulateWorkSheetFromDisplayedObjects()
        If PlanResults Is Nothing Then
        Else
            PlanResults.ExportSelection(4)
        End If
        ' MonteCarloResults may hold either kind of simulation result, and its ObjectType picks
        ' code 1 or 2.
        If MonteCarloResults Is Nothing OrElse DisplayManager.FindObjectsForm(MonteCarloResults) Is Nothing Then
        Else
            Select Case MonteCarloResults.ObjectType
                Case "montecarloresults"
                    MonteCarloResults.ExportSelection(1)
                Case Else
                    MonteCarloResults.ExportSelection(2)
            End Select
        End If
        PopulateWorkSheetFromComponentObjects(4)
    End Sub

    ''' <summary>
    ''' Collections are exported in a fixed order, persons first and parameters last, so rows appear
    ''' in that order.
    ''' </summary>
    Public Shared Sub PopulateWorkSheetFromComponentObjects(ByVal Selection As Integer)
        PopulateWorkSheetFromCollection(Persons, Selection)
        PopulateWorkSheetFromCollection(Accounts, Selection)
        PopulateWorkSheetFromCollection(IRAs, Selection)
        PopulateWorkSheetFromCollection(Insurances, Selection)
        PopulateWorkSheetFromCollection(Pensions, Selection)
        PopulateWorkSheetFromCollection(Annuities, Selection)
        PopulateWorkSheetFromCollection(ParametersCollection, Selection)
    End Sub

    Public Shared Sub PopulateWorkSheetFromCollection(ByRef Collection1 As PlanItem, ByVal Selection As Integer)
        Dim Collection3 As PlanItem

        ' Collection1 is passed ByRef but never reassigned, so the caller's reference is left
        ' unchanged.
        For Each Collection3 In Collection1.theCollection
            Collection3.ExportSelection(Selection)
        Next Collection3
    End Sub

    Public Shared Sub PopulateWorkSheetFromInstructions(ByVal ForecasterObject As PlanItem)
        Dim Collection2 As PlanItem
        Collection2 = ForecasterObject
        ' Top-level collection types export the matching global collection, and instruction
        ' collection types export the passed object itself. Any other item exports its six
        ' instruction collections in the order listed, and only when HasInstructions is true.
        Select Case Collection2.CollectionType
            Case "person"
                BuildWorkSheetFromChildObjects(Persons)
            Case "annuity"
                BuildWorkSheetFromChildObjects(Annuities)
            Case "account"
                BuildWorkSheetFromChildObjects(Accounts)
            Case "insurance"
                BuildWorkSheetFromChildObjects(Insurances)
            Case "ira"
                BuildWorkSheetFromChildObjects(IRAs)
            Case "pension"
                BuildWorkSheetFromChildObjects(Pensions)
            Case "params"
                BuildWorkSheetFromChildObjects(ParametersCollection)
            Case "beneficiary", "transfer", "deposit", "cost", "withdrawal", "parameterchange"
                BuildWorkSheetFromChildObjects(ForecasterObject)
            Case Else
                If Collection2.HasInstructions Then
                    BuildWorkSheetFromChildObjects(Collection2.Deposits)
                    BuildWorkSheetFromChildObjects(Collection2.Payouts)
                    BuildWorkSheetFromChildObjects(Collection2.Transfers)
                    BuildWorkSheetFromChildObjects(Collection2.Payins)
                    BuildWorkSheetFromChildObjects(Collection2.Beneficiaries)
                    BuildWorkSheetFromChildObjects(Collection2.ParmChanges)
                End If
        End Select
        Collection2 = Nothing
    End Sub

    Private Shared Sub BuildWorkSheetFromChildObjects(ByVal Collection2 As PlanItem)
        Dim Collection3 As PlanItem

        ' Items with no such collection, or an empty one, export nothing.
        If Collection2 Is Nothing Then Exit Sub

        If Collection2.Count = 0 Then Exit Sub
        For Each Collection3 In Collection2.theCollection
            BuildWorkSheetFromSingleChildObject(Collection3)
        Next Collection3
    End Sub

    Private Shared Sub BuildWorkSheetFromSingleChildObject(ByVal ForecasterObject As PlanItem)
        ' Every child object is exported with code 16.
        ForecasterObject.ExportSelection(16)
    End Sub

    ''' <summary>
    ''' Excel limits sheet names to 31 characters and bans : \ / ? * [ ]. Example: a 40-character
    ''' title with no suffix gives 40 + 0 + 1 = 41, which is over 31, so the first 28 characters
    ''' plus "..." make 31. A short title gets a trailing space when Suffix is empty. Suffix must be
    ''' at most 28 characters, or Substring is given a negative length and throws.
    ''' </summary>
    Public Shared Function FormatSheetTitle(ByVal Title As String, Optional ByVal Suffix As String = "") As String
        If (Title.Length + Suffix.Length + 1) > 31 Then
            FormatSheetTitle = Title.Substring(0, (28 - Suffix.Length)) & "..." & Suffix
        Else
            FormatSheetTitle = Title & " " & Suffix
        End If
        ' Each character Excel rejects in sheet names is replaced by an underscore.
        FormatSheetTitle = FormatSheetTitle.Replace(":", "_")
        FormatSheetTitle = FormatSheetTitle.Replace("\", "_")
        FormatSheetTitle = FormatSheetTitle.Replace("/", "_")
        FormatSheetTitle = FormatSheetTitle.Replace("?", "_")
        FormatSheetTitle = FormatSheetTitle.Replace("*", "_")
        FormatSheetTitle = FormatSheetTitle.Replace("[", "_")
        FormatSheetTitle = FormatSheetTitle.Replace("]", "_")
    End Function
End Class
