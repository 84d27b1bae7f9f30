#Region "Imports"
Imports System.Resources
Imports System
Imports System.IO
Imports System.Drawing.Printing
Imports System.ComponentModel
Imports C1.Win.C1TrueDBGrid
Imports QualaVan.OptQuestNET
Imports NetOptTool
Imports System.Text
Imports System.Drawing
Imports System.Windows.Forms
#End Region

Partial Public Class ExplorerForm
    Inherits System.Windows.Forms.Form

#Region " Windows Form Designer generated code "

    <System.Diagnostics.DebuggerStepThrough()> Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container
        Me.MenuNew = New MenuItem("&New", Nothing, Shortcut.CtrlN)
        Me.MenuOpen = New MenuItem("&Open...", Nothing, Shortcut.CtrlO)
        Me.MenuSeparator1 = New MenuItem("-")
        Me.MenuSave = New MenuItem("&Save", Nothing, Shortcut.CtrlS)
        Me.MenuSaveAs = New MenuItem("Save &As...")
        Me.MenuSeparator2 = New MenuItem("-")
        Me.MenuPrint = New MenuItem("&Print...", Nothing, Shortcut.CtrlP)
        Me.MenuSeparator3 = New MenuItem("-")
        Me.MenuRecentFile1 = New MenuItem
        Me.MenuRecentFile2 = New MenuItem
        Me.MenuRecentFile3 = New MenuItem
        Me.MenuRecentFile4 = New MenuItem
        Me.MenuItem3 = New MenuItem("-")
        Me.MenuClose = New MenuItem("E&xit")
        Me.MenuFile = New MenuItem("&File", New MenuItem() {Me.MenuNew, Me.MenuOpen, Me.MenuSeparator1, Me.MenuSave, Me.MenuSaveAs, _
            Me.MenuSeparator2, Me.MenuPrint, Me.MenuSeparator3, Me.MenuRecentFile1, Me.MenuRecentFile2, Me.MenuRecentFile3, _
            Me.MenuRecentFile4, Me.MenuItem3, Me.MenuClose})
        Me.MenuCut = New MenuItem("Cu&t")
        Me.MenuCopy = New MenuItem("&Copy")
        Me.MenuPaste = New MenuItem("&Paste")
        Me.MenuEdit = New MenuItem("&Edit", New MenuItem() {Me.MenuCut, Me.MenuCopy, Me.MenuPaste})
        Me.MenuVeiwDecVars = New MenuItem
        Me.MenuViewOutVars = New MenuItem
        Me.MenuViewConstraints = New MenuItem
        Me.MenuViewObjectives = New MenuItem
        Me.MenuViewOptions = New MenuItem
        Me.MenuViewSuggSol = New MenuItem("&Suggested Solutions")
        Me.MenuViewSolutions = New MenuItem
        Me.MenuView = New MenuItem("&View", New MenuItem() {Me.MenuVeiwDecVars, Me.MenuViewOutVars, Me.MenuViewConstraints, _
            Me.MenuViewObjectives, Me.MenuViewOptions, Me.MenuViewSuggSol, Me.MenuViewSolutions})
        Me.MenuAddConstraint = New MenuItem("&Constraint")
        Me.MenuAddObjective = New MenuItem("&Objective")
        Me.MenuAddSuggSolution = New MenuItem("&Suggested Solution")
        Me.MenuAdd = New MenuItem("&Add", New MenuItem() {Me.MenuAddConstraint, Me.MenuAddObjective, Me.MenuAddSuggSolution})
        Me.MenuStartOpt = New MenuItem("&Start Optimization")
        Me.MenuStopOpt = New MenuItem("S&top Optimization")
        Me.MenuStartAdvOpt = New MenuItem("&Refine Solutions")
        Me.MenuRun = New MenuItem("&Run", New MenuItem() {Me.MenuStartOpt, Me.MenuStopOpt, Me.MenuStartAdvOpt})
        Me.MenuHelpTopics = New MenuItem("Help &Topics")
        Me.MenuHelpContents = New MenuItem("&Contents")
        Me.MenuSeparator4 = New MenuItem("-")
        Me.MenuAbout = New MenuItem("&About...")
        Me.MenuHelp = New MenuItem("&Help", New MenuItem() {Me.MenuHelpTopics, Me.MenuHelpContents, Me.MenuSeparator4, Me.MenuAbout})
        Me.MainMenu = New MainMenu(New MenuItem() {Me.MenuFile, Me.MenuEdit, Me.MenuView, Me.MenuAdd, Me.MenuRun, Me.MenuHelp})
        Me.UndoItem1 = New MenuItem
        Me.UndoItem2 = New MenuItem
        Me.UndoItem3 = New MenuItem
        Me.UndoItem4 = New MenuItem
        Me.UndoItem5 = New MenuItem
        Me.UndoItem6 = New MenuItem
        Me.UndoItem7 = New MenuItem
        Me.UndoItem8 = New MenuItem
        Me.UndoItem9 = New MenuItem
        Me.UndoItem10 = New MenuItem
        Me.UndoContextMenu = New ContextMenu(New MenuItem() {Me.UndoItem1, Me.UndoItem2, Me.UndoItem3, Me.UndoItem4, Me.UndoItem5, _
            Me.UndoItem6, Me.UndoItem7, Me.UndoItem8, Me.UndoItem9, Me.UndoItem10})
        Me.MenuItemExpand = New MenuItem("&Expand")
        Me.MenuItemCollapse = New MenuItem("&Collapse")
        Me.MenuItemAddNew = New MenuItem("&Add New")
        Me.MenuItemDelete = New MenuItem("&Delete")
        Me.TreeContextMenu = New ContextMenu(New MenuItem() {Me.MenuItemExpand, Me.MenuItemCollapse, Me.MenuItemAddNew, Me.MenuItemDelete})
        ' Missing art: both image lists hold blank placeholder images.
        Me.ImageListToolBar = New ImageList(Me.components)
        Me.ImageList1 = New ImageList(Me.components)
        For i As Integer = 0 To 10
            Me.ImageListToolBar.Images.Add(New Bitmap(16, 16))
        Next
        Me.ImageList1.Images.Add(New Bitmap(16, 16))
        Me.NewButton = New ToolBarButton With {.ImageIndex = 0, .ToolTipText = "New"}
        Me.OpenButton = New ToolBarButton With {.ImageIndex = 1, .ToolTipText = "Open"}
        Me.SaveButton = New ToolBarButton With {.ImageIndex = 2, .ToolTipText = "Save"}
        Me.Separator1 = New ToolBarButton With {.Style = ToolBarButtonStyle.Separator}
        Me.CutButton = New ToolBarButton With {.ImageIndex = 3, .ToolTipText = "Cut"}
        Me.CopyButton = New ToolBarButton With {.ImageIndex = 4, .ToolTipText = "Copy"}
        Me.PasteButton = New ToolBarButton With {.ImageIndex = 5, .ToolTipText = "Paste"}
        Me.Separator2 = New ToolBarButton With {.Style = ToolBarButtonStyle.Separator}
        Me.UndoButton = New ToolBarButton With {.ImageIndex = 6, .ToolTipText = "Undo", _
            .Style = ToolBarButtonStyle.DropDownButton, .DropDownMenu = Me.UndoContextMenu}
        Me.Separator3 = New ToolBarButton With {.Style = ToolBarButtonStyle.Separator}
        Me.StartOptButton = New ToolBarButton With {.ImageIndex = 7, .ToolTipText = "Start Optimization"}
        Me.StopOptButton = New ToolBarButton With {.ImageIndex = 8, .ToolTipText = "Stop Optimization"}
        Me.AdvOptButton = New ToolBarButton With {.ImageIndex = 9, .ToolTipText = "Refine Solutions"}
        Me.Separator4 = New ToolBarButton With {.Style = ToolBarButtonStyle.Separator}
        Me.HelpBarButton = New ToolBarButton With {.ImageIndex = 10, .ToolTipText = "Help"}
        Me.ToolBarMain = New ToolBar With {.DropDownArrows = True, _
            .ImageList = Me.ImageListToolBar, .ShowToolTips = True}
        Me.ToolBarMain.Buttons.AddRange(New ToolBarButton() {Me.NewButton, Me.OpenButton, Me.SaveButton, Me.Separator1, _
            Me.CutButton, Me.CopyButton, Me.PasteButton, Me.Separator2, Me.UndoButton, Me.Separator3, _
            Me.StartOptButton, Me.StopOptButton, Me.AdvOptButton, Me.Separator4, Me.HelpBarButton})
        ' Left of the MDI client: Panel1 (margin), TreeView1, Splitter1; Panel2 is a rule along the
        ' bottom. ResizeForms takes the child width from Splitter1's right edge and the height below
        ' the toolbar less 5 pixels, which the bottom rule and the client's border use up.
        Me.Panel1 = New Panel With {.Dock = DockStyle.Left, .Width = 2}
        Me.Panel2 = New Panel With {.Dock = DockStyle.Bottom, .Height = 1}
        Me.TreeView1 = New TreeView With {.Dock = DockStyle.Left, .Width = 220, .HideSelection = False, _
            .ContextMenu = Me.TreeContextMenu, .ImageList = Me.ImageList1}
        Me.Splitter1 = New Splitter With {.Dock = DockStyle.Left, .Width = 3, .MinSize = 100}
        Me.ToolTip1 = New ToolTip(Me.components)
        Me.SuspendLayout()
        Me.ClientSize = New Size(900, 640)
        Me.Controls.AddRange(New Control() {Me.Splitter1, Me.TreeView1, Me.Panel1, Me.Panel2, Me.ToolBarMain})
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

#End Region

#Region " Variables, Constants and Enumerations"

    ''' <summary>
    ''' The state names are the only part of this enum shown in this file.
    ''' </summary>
    Public Enum ExplorerState
        EXP_INITIALIZING
        EXP_LOADPROBLEM
        EXP_EDIT
        EXP_OPTIMIZE
    End Enum

    'Tool dialogs

#End Region

#Region "Load and Save Opt File"
    'Loads the Variables from the ProblemDefinition object
    Protected Sub LoadVariables()
        ' Any exception stops the loop and is shown. Variables already added stay in the tree, and
        ' the list forms are not given the collection.
        Try
            Dim var As DecisionVariable
            For Each var In m_ProblemDefn.DecisionVars
                AddObjectToTree(var)
            Next
            Dim listNode As ExplorerNode
            ' Every VariableListForm in the explorer gets the same collection object, not just the
            ' first one found.
            For Each listNode In m_Explorer
                If TypeOf listNode.NodeForm Is VariableListForm Then
                    CType(listNode.NodeForm, VariableListForm).Variables = m_ProblemDefn.DecisionVars
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    'Loads the Output Variables from the ProblemDefinition object
    Protected Sub LoadOutputVariables()
        ' An exception here is shown rather than rethrown, so the load goes on with the other
        ' sections.
        Try
            Dim var As OutputVariable
            Dim outputNode As TreeNode
            For Each var In m_ProblemDefn.OutputVars
                outputNode = GetParentNode(var)
            Next
            Dim listNode As ExplorerNode
            ' Every OutputVariableListForm in the explorer is given the same OutputVars
            ' collection.
            For Each listNode In m_Explorer
                If TypeOf listNode.NodeForm Is OutputVariableListForm Then
                    CType(listNode.NodeForm, OutputVariableListForm).OutputVariables = m_ProblemDefn.OutputVars
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    'Loads the Constraints from the ProblemDefinition object
    Protected Sub LoadConstraints()
        Try
            ' The list form gets the problem before any constraint is added, so the rows added
            ' below belong to this problem.
            CType(m_Explorer(m_ConstraintsNodeIndex).NodeForm, ConstraintListForm).Problem = m_ProblemDefn
            Dim con As Constraint
            For Each con In m_ProblemDefn.Constraints
                AddObjectToTree(con)
                AddObjectToListView(con)
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    'Loads the Suggested Solutions from the ProblemDefinition object
    Protected Sub LoadSuggestedSolutions()
        Try
            ' The problem is assigned to the form before the solutions are added to the tree and
            ' the list.
            CType(m_Explorer(m_SuggestionsNodeIndex).NodeForm, SuggestedSolutionsForm).Problem = m_ProblemDefn
            Dim sol As SuggestedSolution
            For Each sol In m_ProblemDefn.SuggestedSolutions
                AddObjectToTree(sol)
                AddObjectToListView(sol)
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    'Loads the Objectives from the ProblemDefinition object
    Protected Sub LoadObjectives()
        Try
            ' Same order as for constraints: assign the problem first, then add each objective to
            ' the tree and the list.
            CType(m_Explorer(m_ObjectivesNodeIndex).NodeForm, ObjectiveListForm).Problem = m_ProblemDefn
            Dim objconst As Objective
            For Each objconst In m_ProblemDefn.Objectives
                AddObjectToTree(objconst)
                AddObjectToListView(objconst)
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    'Saves the Current opt file without prompting for a file name.
    'If the file doesn't yet exist, prompts the user for a file name
    Protected Sub SaveOptFile()
        ' Unlike the calls that pass True, this result is not checked, so saving has no cancel
        ' path.
        SaveEditorChanges(False)
        Dim resman As New ResourceManager(MyStrings, Me.GetType.Assembly)
        ' A current file name equal to the resource default means the problem has never been
        ' saved, so the user is asked for a path instead.
        If m_CurrentFile = resman.GetString("STR_NEWFILENAME") Then
            SaveOptFileAs()
        Else
            Try
                OptFile.WriteOptFile(m_CurrentFile, m_ProblemDefn)
                ' This runs only after a successful write. On failure the problem keeps its
                ' modified status, so a later close still treats it as unsaved.
                m_ProblemDefn.ClearModifiedStatus()
            Catch ex As Exception
                MessageBox.Show(resman.GetString("STR_FILEWRITEERR") + vbCrLf + ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
            End Try
            Exit Sub
        End If
    End Sub
    Protected Sub SaveOptFileAs()
        SaveEditorChanges(False)
        Dim resman As New ResourceManager(MyStrings, Me.GetType.Assembly)
        Dim saveFileDlg As New SaveFileDialog
        ' Filter pairs are "label|pattern" and are separated by "|". Index 1 is .opt and index 2
        ' is all files.
        saveFileDlg.Filter = "opt files (*.opt)|*.opt|All files (*.*)|*.*"
        saveFileDlg.FileName = resman.GetString("STR_NEWFILENAME")
        Try
            If saveFileDlg.ShowDialog = DialogResult.OK Then
                ' The new path takes effect before the write. The recent list and title below sit
                ' outside the inner Try, so they change even when the write fails.
                CurrentFile = saveFileDlg.FileName

                Try
                    ' Lets pending window messages, such as repainting the area behind the closed
                    ' dialog, run before the write blocks the UI thread.
                    Application.DoEvents()
                    OptFile.WriteOptFile(CurrentFile, m_ProblemDefn)
                    m_ProblemDefn.ClearModifiedStatus()
                Catch ex As Exception
                    MessageBox.Show(resman.GetString("STR_FILEWRITEERR") + vbCrLf + ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try
                AddToRecentFileList(CurrentFile)
                Me.Text = Application.ProductName + "  [" + CurrentFile + "]"
            End If

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

#End Region

#Region "Menu Event Handlers"
    'Handles the event when the user selects "open" from the File menu
    Protected Sub MenuOpen_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuOpen.Click
        SelectOptFile()
    End Sub

    'Handles menu event when user selects Save from the File menu
    Protected Sub MenuSave_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSave.Click
        SaveOptFile()
    End Sub
    'Handles menu event when user selects Save As from the File menu
    Protected Sub MenuSaveAs_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuSaveAs.Click
        SaveOptFileAs()
    End Sub
    'Handles menu event when user selects New from the File menu
    Protected Sub MenuNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuNew.Click
        NewOptFile()
    End Sub

    'Handles menu event when the user selects close from the File menu
    Protected Sub MenuCloseApp_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuClose.Click
        Me.Close()
    End Sub

    'Handles menu event when the user selects a file from the most recently used Opt files
    'list in the File menu
    Protected Sub MenuRecentFile1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRecentFile1.Click
        ' The menu text is passed as the file path, so the recent-file items must show full paths.
        LoadRecentFile(MenuRecentFile1.Text)
    End Sub
    'Handles menu event when the user selects a file from the most recently used Opt files
    'list in the File menu
    Protected Sub MenuRecentFile2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRecentFile2.Click
        LoadRecentFile(MenuRecentFile2.Text)
    End Sub
    'Handles menu event when the user selects a file from the most recently used Opt files
    'list in the File menu
    Protected Sub MenuRecentFile3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRecentFile3.Click
        LoadRecentFile(MenuRecentFile3.Text)
    End Sub
    'Handles menu event when the user selects a file from the most recently used Opt files
    'list in the File menu
    Protected Sub MenuRecentFile4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuRecentFile4.Click
        LoadRecentFile(MenuRecentFile4.Text)
    End Sub

    'Handles event when the user selects a file from the Most recently used opt files list.
    Protected Sub LoadRecentFile(ByVal filePath As String)
        ' Cancel from the editor prompt leaves the current problem loaded and opens nothing. The
        ' editor changes are settled first, and then the problem file changes, before the new file
        ' replaces the problem.
        If SaveEditorChanges(True) = DialogResult.Cancel Then Exit Sub
        SaveOptFileChanges()
        LoadOptFile(filePath)
    End Sub
#End Region

#Region "Close Event Handlers"
    'Handles Close event for Explorer form
    Protected Sub ExplorerForm_Closing(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.Closing

        Dim settings As New ConfigSettings
        Try
            Dim resman As New ResourceManager(MyStrings, Me.GetType.Assembly)
            'Verify that no optimization is currently running.  the form should
            'not be allowed to close during an optimization
            If OptInProgress Then
                MessageBox.Show(resman.GetString("STR_EXITERROR"), resman.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                e.Cancel = True
            ElseIf SaveEditorChanges(True) = DialogResult.Cancel Then
                e.Cancel = True
            Else
                ' When maximized, only the flag is stored and WindowBounds is left at its default,
                ' so the restored size from this session is not kept.
                If WindowState = FormWindowState.Maximized Then
                    settings.WindowMaximized = True
                Else
                    settings.WindowBounds = DesktopBounds
                End If
                ' This runs before the config file is written. The recent-file slots are read
                ' after it, so a save made here can still change the list that gets stored.
                SaveOptFileChanges()

                settings.RecentFile1 = RecentFileClass.RecentFile1
                settings.RecentFile2 = RecentFileClass.RecentFile2
                settings.RecentFile3 = RecentFileClass.RecentFile3
                settings.RecentFile4 = RecentFileClass.RecentFile4

                OptFile.WriteConfigFile(settings)
                ' The simulation interface is disposed only once the close is certain, on the last
                ' step.
                If Not (m_simIF Is Nothing) Then m_simIF.Dispose()
            End If
        Catch ex As Exception
            ' A failure is shown but does not set e.Cancel, so the form still closes.
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

#End Region

#Region "Splitter Move Event Handler"
    Private Sub Splitter1_LocationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Splitter1.LocationChanged
        ResizeForms()
    End Sub
#End Region

#Region "About Dialog"

    Private Sub MenuAbout_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAbout.Click
        Dim about As New AboutForm
        about.ShowDialog()
    End Sub
#End Region

#Region "Tree View Event Handler"
    Private Sub TreeView1_AfterSelect(ByVal sender As System.Object, ByVal e As TreeViewEventArgs) Handles TreeView1.AfterSelect
        ' TreeView1_BeforeSelect has already let the user save or cancel, so by this point the
        ' selection change is final.
        SelectNodeInTree(TreeView1.SelectedNode)
        UpdateExplorer()
    End Sub

#End Region

#Region "Menu Suggestion Event Handlers"
    'Adds a new suggested solution and displays in grid
    Private Sub MenuAddSuggSolution_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddSuggSolution.Click
        AddNewSuggestedSolution()
    End Sub
    'Views the suggested solutions
    Private Sub MenuViewSuggSol_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewSuggSol.Click
        SelectNodeInTree(m_Explorer(m_SuggestionsNodeIndex).Node)
        UpdateExplorer()
    End Sub
#End Region

#Region "Print Dialog"

    Private Sub MenuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPrint.Click
        PrintGrids()
    End Sub
    Private Sub PrintGrids()
        If m_ProblemDefn Is Nothing Then Exit Sub
        ' Lets the closing menu finish repainting before the active child is read.
        Application.DoEvents()
        Dim form As Form = Me.ActiveMdiChild
        Me.Cursor = Cursors.WaitCursor
        If form Is Nothing Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If
        ' Each printable form type has its own Print method. A form type missing from this chain
        ' gets the STR_NOPRINT message instead.
        If TypeOf form Is VariableListForm Then
            CType(form, VariableListForm).Print()
        ElseIf TypeOf form Is OutputVariableListForm Then
            CType(form, OutputVariableListForm).Print()
        ElseIf TypeOf form Is ConstraintListForm Then
            CType(form, ConstraintListForm).Print()
        ElseIf TypeOf form Is ObjectiveListForm Then
            CType(form, ObjectiveListForm).Print()
        ElseIf TypeOf form Is SuggestedSolutionsForm Then
            CType(form, SuggestedSolutionsForm).Print()
        ElseIf TypeOf form Is SolutionForm Then
            CType(form, SolutionForm).Print()
        ElseIf TypeOf form Is PostOptimizationForm Then
            CType(form, PostOptimizationForm).Print()
        ElseIf TypeOf form Is DisplayOneSolutionForm Then
            CType(form, DisplayOneSolutionForm).Print()
        ElseIf TypeOf form Is AddReplicationsForm Then
            CType(form, AddReplicationsForm).Print()
        ElseIf TypeOf form Is RankAndSelectForm Then
            CType(form, RankAndSelectForm).Print()
        Else
            Dim resman As New ResourceManager(MyStrings, Me.GetType.Assembly)
            MessageBox.Show(resman.GetString("STR_NOPRINT"), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
        End If
        Me.Cursor = Cursors.Default

    End Sub
#End Region

#Region "Cut Copy and Paste Event Handlers"
    Private Sub Cut() Handles MenuCut.Click
        Try
            ' Copy runs first, so the cleared text is on the clipboard. A grid cell is cleared by
            ' pasting an empty string into it.
            Copy()
            Dim form As Form = Me.ActiveMdiChild
            If TypeOf form.ActiveControl Is C1TrueDBGrid Then
                GridPaste("")
            Else
                form.ActiveControl.Text = ""
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    Private Sub Copy() Handles MenuCopy.Click
        Try
            Dim form As Form = Me.ActiveMdiChild
            If TypeOf form.ActiveControl Is C1TrueDBGrid Then
                GridCopy()
            Else
                Dim S As String = form.ActiveControl.Text
                ' Empty text is not copied, so the clipboard keeps whatever it held before.
                If S.Length > 0 Then Clipboard.SetDataObject(S)
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    Private Sub GridCopy()
        Dim form As Form = Me.ActiveMdiChild
        Dim colIndex As Integer
        Dim rowIndex As Integer
        Try
            Dim grid As C1TrueDBGrid = CType(form.ActiveControl, C1TrueDBGrid)
            rowIndex = grid.Row
            colIndex = grid.Col
            ' A negative Row or Col means the grid has no current cell, and nothing is copied.
            If rowIndex >= 0 AndAlso colIndex >= 0 Then
                ' Only the current cell is copied, never a range of cells.
                Dim theText As String = grid.Columns(colIndex).CellText(rowIndex)
                Clipboard.SetDataObject(theText)
            End If

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    Private Sub Paste() Handles MenuPaste.Click
        Try
            Dim form As Form = Me.ActiveMdiChild
            Dim iData As IDataObject = Clipboard.GetDataObject()
            ' Only text content is pasted. Other clipboard formats are ignored without a message.
            If iData.GetDataPresent(DataFormats.Text) Then
                Dim theText As String = CType(iData.GetData(DataFormats.Text), String)
                If TypeOf form.ActiveControl Is C1TrueDBGrid Then
                    GridPaste(theText)
                Else
                    form.ActiveControl.Text = theText
                End If
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    Private Sub GridPaste(ByVal theText As String)
        Dim form As Form = Me.ActiveMdiChild
        Dim colIndex As Integer
        Dim rowIndex As Integer

        Try
            Dim grid As C1TrueDBGrid = CType(form.ActiveControl, C1TrueDBGrid)
            rowIndex = grid.Row
            colIndex = grid.Col
            If rowIndex >= 0 AndAlso colIndex >= 0 Then
                grid.Columns(colIndex).Text = theText
                ' Redraws the edited column so the pasted text shows at once.
                grid.RefreshCol(colIndex)
            End If

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

#End Region

#Region "Undo Stack"

    Private Sub Undo()
        Try
            Dim undoobj As UndoObject
            ' Position 1 is the newest entry, the same one UndoItem1 takes.
            undoobj = m_undoStack.Pop(1)
            Undo(undoobj)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)

        End Try
    End Sub

#End Region


#Region "Help Event Handlers"
    'Determines the focus of the application and shows the appropriate help 
    Private Sub ShowHelp()
        Try
            OQHelp.ShowHelp(ActiveMdiChild)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    'Handles event when user selects "OptQuest Contents" from Help Menu
    Private Sub MenuHelpContents_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpContents.Click
        Try
            OQHelp.ShowContents(ActiveMdiChild)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    'Handles event when user selects F1 or other help request
    Private Sub ExplorerForm_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ShowHelp()
        hlpevent.Handled = True
    End Sub

#End Region

#Region "Undo Menu Handlers"
    Private Sub UndoItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem1.Click
        Dim undoobj As UndoObject
        undoobj = m_undoStack.Pop(1)
        Undo(undoobj)
    End Sub
    ''' <summary>
    ''' Puts back either a deleted object or the values saved before a modification. Nothing returns
    ''' without any change.
    ''' </summary>
    Protected Sub Undo(ByVal undoObj As UndoObject)
        Try
            If undoObj Is Nothing Then Exit Sub
            If undoObj.UndoAction = UndoObject.UndoActionType.UNDODELETE Then
                If TypeOf undoObj.UndoObject Is Constraint Then
                    Dim con As Constraint = CType(undoObj.UndoObject, Constraint)
                    m_ProblemDefn.Constraints.Add(con)
                    AddObjectToTree(con)
                    AddObjectToListView(con)
                ElseIf TypeOf undoObj.UndoObject Is Objective Then
                    Dim objective As Objective = CType(undoObj.UndoObject, Objective)
                    m_ProblemDefn.Objectives.Add(objective)
                    AddObjectToTree(objective)
                    AddObjectToListView(objective)
                ElseIf TypeOf undoObj.UndoObject Is SuggestedSolution Then
                    Dim solution As SuggestedSolution = CType(undoObj.UndoObject, SuggestedSolution)
                    m_ProblemDefn.SuggestedSolutions.Add(solution)
                    ' A restored suggested solution is not added to the tree. The grid is
                    ' refreshed only when the suggestions node is current.
                    If m_CurrentNode Is m_Explorer(m_SuggestionsNodeIndex).Node Then
                        CType(m_Explorer(m_SuggestionsNodeIndex).NodeForm, SuggestedSolutionsForm).UpdateSolution(solution)
                    End If
                End If
            ElseIf undoObj.UndoAction = UndoObject.UndoActionType.UNDOMODIFY Then

                If TypeOf undoObj.UndoObject Is DecisionVariable Then
                    Dim var As DecisionVariable = CType(undoObj.UndoObject, DecisionVariable)
                    ' SetEqual copies the snapshot values into the existing object, so the tree
                    ' nodes and list rows that refer to it stay valid.
                    var.SetEqual(CType(undoObj.Snapshot, DecisionVariable))
                    If m_currentEditorObject Is var Then
                        m_VariableEditor.EditVariable(var)
                    End If
                ElseIf TypeOf undoObj.UndoObject Is DecisionVariableCollection Then
                    Dim lockedvars As DecisionVariableCollection = CType(undoObj.UndoObject, DecisionVariableCollection)
                    Dim vars As DecisionVariableCollection = CType(undoObj.Snapshot, DecisionVariableCollection)
                    Dim i As Integer
                    ' Entries are paired by position, and only pairs whose VarID match are
                    ' restored. The snapshot must hold at least as many entries as lockedvars.
                    For i = 0 To lockedvars.Count - 1
                        If lockedvars(i).VarID = vars(i).VarID Then
                            lockedvars(i).SetEqual(vars(i))
                        End If
                    Next
                    If m_currentEditorObject Is lockedvars Then
                        m_VariableEditor.EditVariableList(lockedvars)
                    End If
                    Dim var As DecisionVariable
                    For Each var In lockedvars
                        UpdateObjectInTree(var)
                        UpdateObjectInListView(var)
                    Next
                ElseIf TypeOf undoObj.UndoObject Is Constraint Then
                    Dim con As Constraint = CType(undoObj.UndoObject, Constraint)
                    ' If the constraint was deleted after it was changed, the snapshot object
                    ' itself goes back into the problem instead.
                    If m_ProblemDefn.ConstraintExists(con) Then
                        con.SetEqual(CType(undoObj.Snapshot, Constraint))
                        If m_currentEditorObject Is con Then
                            m_ConstraintEditor.EditConstraint(con, m_ProblemDefn)
                        End If
                    Else
                        con = CType(undoObj.Snapshot, Constraint)
                        m_ProblemDefn.Constraints.Add(con)
                        AddObjectToTree(con)
                        AddObjectToListView(con)
                    End If
                ElseIf TypeOf undoObj.UndoObject Is Objective Then
                    Dim objective As Objective = CType(undoObj.UndoObject, Objective)
                    If m_ProblemDefn.ObjectiveExists(objective) Then
                        objective.SetEqual(CType(undoObj.Snapshot, Objective))
                        If m_currentEditorObject Is objective Then
                            m_ObjectiveEditor.EditObjective(objective, m_ProblemDefn)
                        End If
                    Else
                        objective = CType(undoObj.Snapshot, Objective)
                        m_ProblemDefn.Objectives.Add(objective)
                        AddObjectToTree(objective)
                        AddObjectToListView(objective)
                    End If
                ElseIf TypeOf undoObj.UndoObject Is SuggestedSolution Then
                    Dim solution As SuggestedSolution = CType(undoObj.UndoObject, SuggestedSolution)
                    If m_ProblemDefn.SuggestedSolutionExists(solution) Then
                        solution.SetEqual(CType(undoObj.Snapshot, SuggestedSolution))
                        If m_currentEditorObject Is solution Then
                            m_SolutionEditor.EditSolution(solution, m_ProblemDefn)
                        End If
                    Else
                        solution = CType(undoObj.Snapshot, SuggestedSolution)
                        m_ProblemDefn.SuggestedSolutions.Add(solution)
                        AddObjectToTree(solution)
                        AddObjectToListView(solution)
                    End If
                End If
                ' This refreshes the object recorded in the entry, for every type handled above.
                UpdateObjectInTree(undoObj.UndoObject)
                UpdateObjectInListView(undoObj.UndoObject)
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)

        End Try
    End Sub
    Private Sub UndoItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem2.Click
        ' UndoItemN passes N, so menu item N undoes the Nth newest entry rather than only the top
        ' one.
        Dim undoobj As UndoObject
        undoobj = m_undoStack.Pop(2)
        Undo(undoobj)
    End Sub

    Private Sub UndoItem3_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem3.Click
        Dim undoobj As UndoObject
        undoobj = m_undoStack.Pop(3)
        Undo(undoobj)
    End Sub

    Private Sub UndoItem4_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem4.Click
        Dim undoobj As UndoObject
        undoobj = m_undoStack.Pop(4)
        Undo(undoobj)
    End Sub
    Private Sub UndoItem5_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem5.Click
        Dim undoobj As UndoObject
        undoobj = m_undoStack.Pop(5)
        Undo(undoobj)
    End Sub

    Private Sub UndoItem6_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem6.Click
        Dim undoobj As UndoObject
        undoobj = m_undoStack.Pop(6)
        Undo(undoobj)
    End Sub

    Private Sub UndoItem7_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem7.Click
        Dim undoobj As UndoObject
        undoobj = m_undoStack.Pop(7)
        Undo(undoobj)
    End Sub
    Private Sub UndoItem8_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem8.Click
        Dim undoobj As UndoObject
        undoobj = m_undoStack.Pop(8)
        Undo(undoobj)
    End Sub
    Private Sub UndoItem9_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem9.Click
        Dim undoobj As UndoObject
        undoobj = m_undoStack.Pop(9)
        Undo(undoobj)
    End Sub
    Private Sub UndoItem10_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem10.Click
        Dim undoobj As UndoObject
        undoobj = m_undoStack.Pop(10)
        Undo(undoobj)
    End Sub
    ''' <summary>
    ''' Only the five editable types are recorded, but the toolbar button state is refreshed for any
    ''' object. That lets callers pass another object just to refresh the button.
    ''' </summary>
    Public Sub UpdateUndoStack(ByVal obj As Object, ByVal action As UndoObject.UndoActionType)
        Try
            If TypeOf obj Is DecisionVariable Or TypeOf obj Is DecisionVariableCollection _
                                        Or TypeOf obj Is Constraint Or TypeOf obj Is Objective _
                                        Or TypeOf obj Is SuggestedSolution Then
                m_undoStack.Push(obj, action)
            End If
            ' The button is looked up by position in ToolBarMain, so it must stay in the Buttons
            ' collection.
            Dim n As Integer = ToolBarMain.Buttons.IndexOf(UndoButton)
            If m_undoStack.Count > 0 Then
                ToolBarMain.Buttons(n).Enabled = True
            Else
                ToolBarMain.Buttons(n).Enabled = False
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)

        End Try
    End Sub

#End Region

    Private Sub TreeView1_BeforeSelect(ByVal sender As System.Object, ByVal e As System.Windows.Forms.TreeViewCancelEventArgs) Handles TreeView1.BeforeSelect
        Try

            If m_deletingTreeNode Then
                e.Cancel = True
                Exit Sub
            End If
            ' Cancel from the save prompt keeps the selection on the current node and the editor
            ' open.
            Dim DialogResult As DialogResult = SaveEditorChanges(True)
            If DialogResult = DialogResult.Cancel Then e.Cancel = True
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

End Class
