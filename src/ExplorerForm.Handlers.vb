' Connects the explorer window's menus, toolbar, tree and close event to the problem definition
' held in m_ProblemDefn. Loading walks each collection of the problem into the tree and the
' matching list form, and saving goes through OptFile, clearing the modified flag only after a
' successful write. Edit commands act on the active MDI child: C1TrueDBGrid cells are handled cell
' by cell and other controls through their Text. Undo pops an UndoObject from m_undoStack and
' either re-adds a deleted item or copies a snapshot back into the live object, then refreshes the
' tree, list view and open editor. Selection changes, recent-file loads and closing first offer to
' save editor changes, and a Cancel there stops the action.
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
        Me.MainMenu = New System.Windows.Forms.MainMenu
        Me.MenuFile = New System.Windows.Forms.MenuItem
        Me.MenuNew = New System.Windows.Forms.MenuItem
        Me.MenuOpen = New System.Windows.Forms.MenuItem
        Me.MenuSeparator1 = New System.Windows.Forms.MenuItem
        Me.MenuSave = New System.Windows.Forms.MenuItem
        Me.MenuSaveAs = New System.Windows.Forms.MenuItem
        Me.MenuSeparator2 = New System.Windows.Forms.MenuItem
        Me.MenuPrint = New System.Windows.Forms.MenuItem
        Me.MenuSeparator3 = New System.Windows.Forms.MenuItem
        Me.MenuRecentFile1 = New System.Windows.Forms.MenuItem
        Me.MenuRecentFile2 = New System.Windows.Forms.MenuItem
        Me.MenuRecentFile3 = New System.Windows.Forms.MenuItem
        Me.MenuRecentFile4 = New System.Windows.Forms.MenuItem
        Me.MenuItem3 = New System.Windows.Forms.MenuItem
        Me.MenuClose = New System.Windows.Forms.MenuItem
        Me.MenuEdit = New System.Windows.Forms.MenuItem
        Me.MenuCut = New System.Windows.Forms.MenuItem
        Me.MenuCopy = New System.Windows.Forms.MenuItem
        Me.MenuPaste = New System.Windows.Forms.MenuItem
        Me.MenuView = New System.Windows.Forms.MenuItem
        Me.MenuVeiwDecVars = New System.Windows.Forms.MenuItem
        Me.MenuViewOutVars = New System.Windows.Forms.MenuItem
        Me.MenuViewConstraints = New System.Windows.Forms.MenuItem
        Me.MenuViewObjectives = New System.Windows.Forms.MenuItem
        Me.MenuViewOptions = New System.Windows.Forms.MenuItem
        Me.MenuViewSuggSol = New System.Windows.Forms.MenuItem
        Me.MenuViewSolutions = New System.Windows.Forms.MenuItem
        Me.MenuAdd = New System.Windows.Forms.MenuItem
        Me.MenuAddConstraint = New System.Windows.Forms.MenuItem
        Me.MenuAddObjective = New System.Windows.Forms.MenuItem
        Me.MenuAddSuggSolution = New System.Windows.Forms.MenuItem
        Me.MenuRun = New System.Windows.Forms.MenuItem
        Me.MenuStartOpt = New System.Windows.Forms.MenuItem
        Me.MenuStopOpt = New System.Windows.Forms.MenuItem
        Me.MenuStartAdvOpt = New System.Windows.Forms.MenuItem
        Me.MenuHelp = New System.Windows.Forms.MenuItem
        Me.MenuHelpTopics = New System.Windows.Forms.MenuItem
        Me.MenuHelpContents = New System.Windows.Forms.MenuItem
        Me.MenuSeparator4 = New System.Windows.Forms.MenuItem
        Me.MenuAbout = New System.Windows.Forms.MenuItem
        Me.UndoContextMenu = New System.Windows.Forms.ContextMenu
        Me.UndoItem1 = New System.Windows.Forms.MenuItem
        Me.UndoItem2 = New System.Windows.Forms.MenuItem
        Me.UndoItem3 = New System.Windows.Forms.MenuItem
        Me.UndoItem4 = New System.Windows.Forms.MenuItem
        Me.UndoItem5 = New System.Windows.Forms.MenuItem
        Me.UndoItem6 = New System.Windows.Forms.MenuItem
        Me.UndoItem7 = New System.Windows.Forms.MenuItem
        Me.UndoItem8 = New System.Windows.Forms.MenuItem
        Me.UndoItem9 = New System.Windows.Forms.MenuItem
        Me.UndoItem10 = New System.Windows.Forms.MenuItem
        Me.TreeContextMenu = New System.Windows.Forms.ContextMenu
        Me.MenuItemExpand = New System.Windows.Forms.MenuItem
        Me.MenuItemCollapse = New System.Windows.Forms.MenuItem
        Me.MenuItemAddNew = New System.Windows.Forms.MenuItem
        Me.MenuItemDelete = New System.Windows.Forms.MenuItem
        Me.ImageListToolBar = New System.Windows.Forms.ImageList(Me.components)
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.ToolBarMain = New System.Windows.Forms.ToolBar
        Me.NewButton = New System.Windows.Forms.ToolBarButton
        Me.OpenButton = New System.Windows.Forms.ToolBarButton
        Me.SaveButton = New System.Windows.Forms.ToolBarButton
        Me.Separator1 = New System.Windows.Forms.ToolBarButton
        Me.CutButton = New System.Windows.Forms.ToolBarButton
        Me.CopyButton = New System.Windows.Forms.ToolBarButton
        Me.PasteButton = New System.Windows.Forms.ToolBarButton
        Me.Separator2 = New System.Windows.Forms.ToolBarButton
        Me.UndoButton = New System.Windows.Forms.ToolBarButton
        Me.Separator3 = New System.Windows.Forms.ToolBarButton
        Me.StartOptButton = New System.Windows.Forms.ToolBarButton
        Me.StopOptButton = New System.Windows.Forms.ToolBarButton
        Me.AdvOptButton = New System.Windows.Forms.ToolBarButton
        Me.Separator4 = New System.Windows.Forms.ToolBarButton
        Me.HelpBarButton = New System.Windows.Forms.ToolBarButton
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.Panel2 = New System.Windows.Forms.Panel
        Me.TreeView1 = New System.Windows.Forms.TreeView
        Me.Splitter1 = New System.Windows.Forms.Splitter
        Me.ToolTip1 = New System.Windows.Forms.ToolTip(Me.components)
        Me.SuspendLayout()
        '
        'MainMenu
        '
        Me.MainMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuFile, Me.MenuEdit, Me.MenuView, Me.MenuAdd, _
            Me.MenuRun, Me.MenuHelp})
        '
        'MenuFile
        '
        Me.MenuFile.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuNew, Me.MenuOpen, Me.MenuSeparator1, _
            Me.MenuSave, Me.MenuSaveAs, Me.MenuSeparator2, Me.MenuPrint, Me.MenuSeparator3, Me.MenuRecentFile1, _
            Me.MenuRecentFile2, Me.MenuRecentFile3, Me.MenuRecentFile4, Me.MenuItem3, Me.MenuClose})
        Me.MenuFile.Text = "&File"
        '
        'MenuNew
        '
        Me.MenuNew.Shortcut = System.Windows.Forms.Shortcut.CtrlN
        Me.MenuNew.Text = "&New"
        '
        'MenuOpen
        '
        Me.MenuOpen.Shortcut = System.Windows.Forms.Shortcut.CtrlO
        Me.MenuOpen.Text = "&Open..."
        '
        'MenuSeparator1
        '
        Me.MenuSeparator1.Text = "-"
        '
        'MenuSave
        '
        Me.MenuSave.Shortcut = System.Windows.Forms.Shortcut.CtrlS
        Me.MenuSave.Text = "&Save"
        '
        'MenuSaveAs
        '
        Me.MenuSaveAs.Text = "Save &As..."
        '
        'MenuSeparator2
        '
        Me.MenuSeparator2.Text = "-"
        '
        'MenuPrint
        '
        Me.MenuPrint.Shortcut = System.Windows.Forms.Shortcut.CtrlP
        Me.MenuPrint.Text = "&Print..."
        '
        'MenuSeparator3
        '
        Me.MenuSeparator3.Text = "-"
        '
        'MenuItem3
        '
        Me.MenuItem3.Text = "-"
        '
        'MenuClose
        '
        Me.MenuClose.Text = "E&xit"
        '
        'MenuEdit
        '
        Me.MenuEdit.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuCut, Me.MenuCopy, Me.MenuPaste})
        Me.MenuEdit.Text = "&Edit"
        '
        'MenuCut
        '
        Me.MenuCut.Text = "Cu&t"
        '
        'MenuCopy
        '
        Me.MenuCopy.Text = "&Copy"
        '
        'MenuPaste
        '
        Me.MenuPaste.Text = "&Paste"
        '
        'MenuView
        '
        Me.MenuView.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuVeiwDecVars, Me.MenuViewOutVars, _
            Me.MenuViewConstraints, Me.MenuViewObjectives, Me.MenuViewOptions, Me.MenuViewSuggSol, Me.MenuViewSolutions})
        Me.MenuView.Text = "&View"
        '
        'MenuViewSuggSol
        '
        Me.MenuViewSuggSol.Text = "&Suggested Solutions"
        '
        'MenuAdd
        '
        Me.MenuAdd.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuAddConstraint, Me.MenuAddObjective, _
            Me.MenuAddSuggSolution})
        Me.MenuAdd.Text = "&Add"
        '
        'MenuAddConstraint
        '
        Me.MenuAddConstraint.Text = "&Constraint"
        '
        'MenuAddObjective
        '
        Me.MenuAddObjective.Text = "&Objective"
        '
        'MenuAddSuggSolution
        '
        Me.MenuAddSuggSolution.Text = "&Suggested Solution"
        '
        'MenuRun
        '
        Me.MenuRun.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuStartOpt, Me.MenuStopOpt, Me.MenuStartAdvOpt})
        Me.MenuRun.Text = "&Run"
        '
        'MenuStartOpt
        '
        Me.MenuStartOpt.Text = "&Start Optimization"
        '
        'MenuStopOpt
        '
        Me.MenuStopOpt.Text = "S&top Optimization"
        '
        'MenuStartAdvOpt
        '
        Me.MenuStartAdvOpt.Text = "&Refine Solutions"
        '
        'MenuHelp
        '
        Me.MenuHelp.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuHelpTopics, Me.MenuHelpContents, _
            Me.MenuSeparator4, Me.MenuAbout})
        Me.MenuHelp.Text = "&Help"
        '
        'MenuHelpTopics
        '
        Me.MenuHelpTopics.Text = "Help &Topics"
        '
        'MenuHelpContents
        '
        Me.MenuHelpContents.Text = "&Contents"
        '
        'MenuSeparator4
        '
        Me.MenuSeparator4.Text = "-"
        '
        'MenuAbout
        '
        Me.MenuAbout.Text = "&About..."
        '
        'UndoContextMenu
        '
        Me.UndoContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.UndoItem1, Me.UndoItem2, Me.UndoItem3, _
            Me.UndoItem4, Me.UndoItem5, Me.UndoItem6, Me.UndoItem7, Me.UndoItem8, Me.UndoItem9, Me.UndoItem10})
        '
        'TreeContextMenu
        '
        Me.TreeContextMenu.MenuItems.AddRange(New System.Windows.Forms.MenuItem() {Me.MenuItemExpand, Me.MenuItemCollapse, _
            Me.MenuItemAddNew, Me.MenuItemDelete})
        '
        'MenuItemExpand
        '
        Me.MenuItemExpand.Text = "&Expand"
        '
        'MenuItemCollapse
        '
        Me.MenuItemCollapse.Text = "&Collapse"
        '
        'MenuItemAddNew
        '
        Me.MenuItemAddNew.Text = "&Add New"
        '
        'MenuItemDelete
        '
        Me.MenuItemDelete.Text = "&Delete"
        '
        'ImageListToolBar
        '
        ' Missing art: both image lists hold blank placeholder images.
        For i As Integer = 0 To 10
            Me.ImageListToolBar.Images.Add(New System.Drawing.Bitmap(16, 16))
        Next
        '
        'ImageList1
        '
        Me.ImageList1.Images.Add(New System.Drawing.Bitmap(16, 16))
        '
        'ToolBarMain
        '
        Me.ToolBarMain.Buttons.AddRange(New System.Windows.Forms.ToolBarButton() {Me.NewButton, Me.OpenButton, Me.SaveButton, _
            Me.Separator1, Me.CutButton, Me.CopyButton, Me.PasteButton, Me.Separator2, Me.UndoButton, Me.Separator3, _
            Me.StartOptButton, Me.StopOptButton, Me.AdvOptButton, Me.Separator4, Me.HelpBarButton})
        Me.ToolBarMain.DropDownArrows = True
        Me.ToolBarMain.ImageList = Me.ImageListToolBar
        Me.ToolBarMain.ShowToolTips = True
        '
        'NewButton
        '
        Me.NewButton.ImageIndex = 0
        Me.NewButton.ToolTipText = "New"
        '
        'OpenButton
        '
        Me.OpenButton.ImageIndex = 1
        Me.OpenButton.ToolTipText = "Open"
        '
        'SaveButton
        '
        Me.SaveButton.ImageIndex = 2
        Me.SaveButton.ToolTipText = "Save"
        '
        'Separator1
        '
        Me.Separator1.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'CutButton
        '
        Me.CutButton.ImageIndex = 3
        Me.CutButton.ToolTipText = "Cut"
        '
        'CopyButton
        '
        Me.CopyButton.ImageIndex = 4
        Me.CopyButton.ToolTipText = "Copy"
        '
        'PasteButton
        '
        Me.PasteButton.ImageIndex = 5
        Me.PasteButton.ToolTipText = "Paste"
        '
        'Separator2
        '
        Me.Separator2.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'UndoButton
        '
        Me.UndoButton.DropDownMenu = Me.UndoContextMenu
        Me.UndoButton.ImageIndex = 6
        Me.UndoButton.Style = System.Windows.Forms.ToolBarButtonStyle.DropDownButton
        Me.UndoButton.ToolTipText = "Undo"
        '
        'Separator3
        '
        Me.Separator3.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'StartOptButton
        '
        Me.StartOptButton.ImageIndex = 7
        Me.StartOptButton.ToolTipText = "Start Optimization"
        '
        'StopOptButton
        '
        Me.StopOptButton.ImageIndex = 8
        Me.StopOptButton.ToolTipText = "Stop Optimization"
        '
        'AdvOptButton
        '
        Me.AdvOptButton.ImageIndex = 9
        Me.AdvOptButton.ToolTipText = "Refine Solutions"
        '
        'Separator4
        '
        Me.Separator4.Style = System.Windows.Forms.ToolBarButtonStyle.Separator
        '
        'HelpBarButton
        '
        Me.HelpBarButton.ImageIndex = 10
        Me.HelpBarButton.ToolTipText = "Help"
        '
        'Panel1
        '
        ' Left of the MDI client: Panel1 (margin), TreeView1, Splitter1; Panel2 is a rule along the
        ' bottom. ResizeForms takes the child width from Splitter1's right edge and the height below
        ' the toolbar less 5 pixels, which the bottom rule and the client's border use up.
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel1.Width = 2
        '
        'Panel2
        '
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.Panel2.Height = 1
        '
        'TreeView1
        '
        Me.TreeView1.ContextMenu = Me.TreeContextMenu
        Me.TreeView1.Dock = System.Windows.Forms.DockStyle.Left
        Me.TreeView1.HideSelection = False
        Me.TreeView1.ImageList = Me.ImageList1
        Me.TreeView1.Width = 220
        '
        'Splitter1
        '
        Me.Splitter1.Dock = System.Windows.Forms.DockStyle.Left
        Me.Splitter1.MinSize = 100
        Me.Splitter1.Width = 3
        '
        'ExplorerForm
        '
        Me.ClientSize = New System.Drawing.Size(900, 640)
        Me.Controls.Add(Me.Splitter1)
        Me.Controls.Add(Me.TreeView1)
        Me.Controls.Add(Me.Panel1)
        Me.Controls.Add(Me.Panel2)
        Me.Controls.Add(Me.ToolBarMain)
        Me.IsMdiContainer = True
        Me.Menu = Me.MainMenu
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub

#End Region

#Region " Variables, Constants and Enumerations"

    ''' <summary>
    ''' Phases the explorer passes through, from start-up and loading a problem to editing and
    ''' running an optimization.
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
        Try
            Dim var As DecisionVariable
            ' Each decision variable gets its own tree node; afterwards the whole collection is
            ' given to every VariableListForm among the explorer entries.
            For Each var In m_ProblemDefn.DecisionVars
                AddObjectToTree(var)
            Next
            Dim listNode As ExplorerNode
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
        Try
            Dim var As OutputVariable
            Dim outputNode As TreeNode
            For Each var In m_ProblemDefn.OutputVars
                outputNode = GetParentNode(var)
            Next
            Dim listNode As ExplorerNode
            For Each listNode In m_Explorer
                ' Every OutputVariableListForm entry receives the problem's output variable
                ' collection.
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
            ' The entry at m_ConstraintsNodeIndex must hold a ConstraintListForm; any other form
            ' makes CType throw, the Catch reports it and no constraints are loaded.
            CType(m_Explorer(m_ConstraintsNodeIndex).NodeForm, ConstraintListForm).Problem = m_ProblemDefn
            Dim con As Constraint
            For Each con In m_ProblemDefn.Constraints
                ' Each constraint goes into both the tree and the list view, in collection order;
                ' an exception part way through leaves the remaining constraints unloaded.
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
            ' The suggestions entry follows the same cast rule as the constraints entry.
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
            CType(m_Explorer(m_ObjectivesNodeIndex).NodeForm, ObjectiveListForm).Problem = m_ProblemDefn
            Dim objective As Objective
            For Each objective In m_ProblemDefn.Objectives
                AddObjectToTree(objective)
                AddObjectToListView(objective)
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    'Saves the Current opt file without prompting for a file name.
    'If the file doesn't yet exist, prompts the user for a file name
    Protected Sub SaveOptFile()
        ' SaveEditorChanges runs first so edits still sitting in an open editor can reach
        ' m_ProblemDefn before it is written.
        SaveEditorChanges(False)
        Dim resman As New ResourceManager(MyStrings, Me.GetType.Assembly)
        ' A file still carrying the STR_NEWFILENAME resource name has never been given a path, so
        ' it goes to Save As and the user is prompted.
        If m_CurrentFile = resman.GetString("STR_NEWFILENAME") Then
            SaveOptFileAs()
        Else
            Try
                OptFile.WriteOptFile(m_CurrentFile, m_ProblemDefn)
                ' The modified flag is cleared only when WriteOptFile returns normally; on an
                ' exception the error is shown and the problem stays marked as modified.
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
        saveFileDlg.Filter = "opt files (*.opt)|*.opt|All files (*.*)|*.*"
        saveFileDlg.FileName = resman.GetString("STR_NEWFILENAME")
        Try
            If saveFileDlg.ShowDialog = DialogResult.OK Then
                ' CurrentFile is set before the write, so the new name is kept, added to the
                ' recent list and shown in the title even when the write then fails.
                CurrentFile = saveFileDlg.FileName

                Try
                    ' Processes pending window messages, such as repainting the area the closed
                    ' dialog covered, before the write occupies the UI thread.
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
        ' The menu item's caption is used as the path, so each recent-file item must carry the
        ' full file path as its text.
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
        ' A Cancel in the editor prompt abandons the switch; otherwise the current file's own
        ' changes are handled before the new file replaces it.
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
                ' Only one of the two is recorded: a maximized window stores the flag and leaves
                ' the bounds unset, and any other state stores DesktopBounds.
                If WindowState = FormWindowState.Maximized Then
                    settings.WindowMaximized = True
                Else
                    settings.WindowBounds = DesktopBounds
                End If
                ' The problem file's own changes are handled only after the editor prompt was not
                ' cancelled.
                SaveOptFileChanges()

                settings.RecentFile1 = RecentFileClass.RecentFile1
                settings.RecentFile2 = RecentFileClass.RecentFile2
                settings.RecentFile3 = RecentFileClass.RecentFile3
                settings.RecentFile4 = RecentFileClass.RecentFile4

                OptFile.WriteConfigFile(settings)
                ' The simulation interface is released last, and only on a close that goes ahead.
                If Not (m_simIF Is Nothing) Then m_simIF.Dispose()
            End If
        Catch ex As Exception
            ' An exception here is reported but does not set e.Cancel, so the form still closes
            ' unless a branch above had already cancelled it.
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

#End Region

#Region "Splitter Move Event Handler"
    Private Sub Splitter1_LocationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Splitter1.LocationChanged
        ' Refits the MDI children to the area right of the splitter each time it moves.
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
        ' Runs only for selections that TreeView1_BeforeSelect did not cancel.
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
        ' Shows the suggestions list through the same two calls a tree click makes.
        SelectNodeInTree(m_Explorer(m_SuggestionsNodeIndex).Node)
        UpdateExplorer()
    End Sub
#End Region

#Region "Print Dialog"

    Private Sub MenuPrint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuPrint.Click
        PrintGrids()
    End Sub
    Private Sub PrintGrids()
        ' With no problem loaded nothing is printed and the cursor is not touched.
        If m_ProblemDefn Is Nothing Then Exit Sub
        ' Processes pending messages so the menu closes and repaints before the active child is
        ' read.
        Application.DoEvents()
        Dim form As Form = Me.ActiveMdiChild
        Me.Cursor = Cursors.WaitCursor
        If form Is Nothing Then
            Me.Cursor = Cursors.Default
            Exit Sub
        End If
        ' Dispatches on the active child's type; the first matching TypeOf wins, and a child of
        ' any other type gets the STR_NOPRINT message instead.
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
            ' Cut is Copy followed by clearing: a grid cell is cleared by pasting an empty string
            ' into it, any other control by blanking its Text.
            Copy()
            Dim form As Form = Me.ActiveMdiChild
            ' Needs an active MDI child with an active control; if either is Nothing the access
            ' throws and the Catch reports it.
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
                ' Empty text is not copied, so the clipboard keeps its previous content.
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
            ' A row or column below zero means there is no current cell, and the clipboard is left
            ' untouched.
            If rowIndex >= 0 AndAlso colIndex >= 0 Then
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
            ' Only text data is pasted; other clipboard formats are ignored without a message.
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
                ' Writes into the current cell and redraws that column; for example, with Row 3
                ' and Col 1 the text lands in column 1 of row 3.
                grid.Columns(colIndex).Text = theText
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
            ' Passes position 1 to Pop, as the first undo menu item does, and applies the popped
            ' entry through Undo(UndoObject).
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
            ' OQHelp picks the topic from whichever MDI child is active, which may be Nothing.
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
        ' Marks the request handled so it is not passed on to parent controls.
        hlpevent.Handled = True
    End Sub

#End Region

#Region "Undo Menu Handlers"
    Private Sub UndoItem1_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem1.Click
        Dim undoobj As UndoObject
        ' Each UndoItemN handler passes N to m_undoStack.Pop and applies whatever comes back.
        undoobj = m_undoStack.Pop(1)
        Undo(undoobj)
    End Sub
    Protected Sub Undo(ByVal undoObj As UndoObject)
        Try
            ' A Nothing entry leaves everything unchanged.
            If undoObj Is Nothing Then Exit Sub
            ' Undoing a delete re-adds the stored object itself to the problem definition and to
            ' the tree and list view.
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
                    ' Suggested solutions get no tree node here; the suggestions form is refreshed
                    ' only while its node is the current one.
                    If m_CurrentNode Is m_Explorer(m_SuggestionsNodeIndex).Node Then
                        CType(m_Explorer(m_SuggestionsNodeIndex).NodeForm, SuggestedSolutionsForm).UpdateSolution(solution)
                    End If
                End If
            ElseIf undoObj.UndoAction = UndoObject.UndoActionType.UNDOMODIFY Then

                If TypeOf undoObj.UndoObject Is DecisionVariable Then
                    Dim var As DecisionVariable = CType(undoObj.UndoObject, DecisionVariable)
                    ' Undoing a modify copies the snapshot's values into the live object with
                    ' SetEqual, so the instance held by the tree, list view and problem stays the
                    ' same; an editor showing it is reloaded.
                    var.SetEqual(CType(undoObj.Snapshot, DecisionVariable))
                    If m_currentEditorObject Is var Then
                        m_VariableEditor.EditVariable(var)
                    End If
                ElseIf TypeOf undoObj.UndoObject Is DecisionVariableCollection Then
                    Dim lockedvars As DecisionVariableCollection = CType(undoObj.UndoObject, DecisionVariableCollection)
                    Dim vars As DecisionVariableCollection = CType(undoObj.Snapshot, DecisionVariableCollection)
                    Dim i As Integer
                    For i = 0 To lockedvars.Count - 1
                        ' The snapshot is matched by position: element i is restored only when
                        ' both collections hold the same VarID at i. For example, if index 2 holds
                        ' VarID 7 live and 9 in the snapshot, that variable keeps its current
                        ' values. The snapshot must have at least as many items as the live
                        ' collection.
                        If lockedvars(i).VarID = vars(i).VarID Then
                            lockedvars(i).SetEqual(vars(i))
                        End If
                    Next
                    If m_currentEditorObject Is lockedvars Then
                        m_VariableEditor.EditVariableList(lockedvars)
                    End If
                    Dim var As DecisionVariable
                    ' Every variable in the collection is refreshed in the tree and list view,
                    ' whether or not it was restored.
                    For Each var In lockedvars
                        UpdateObjectInTree(var)
                        UpdateObjectInListView(var)
                    Next
                ElseIf TypeOf undoObj.UndoObject Is Constraint Then
                    Dim con As Constraint = CType(undoObj.UndoObject, Constraint)
                    ' If the constraint has since been removed from the problem, the snapshot
                    ' itself is added back as a new entry instead of being copied into the removed
                    ' instance; objectives and suggested solutions below follow the same rule.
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
                ' The object held by the undo entry is refreshed last, after any re-add above.
                UpdateObjectInTree(undoObj.UndoObject)
                UpdateObjectInListView(undoObj.UndoObject)
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)

        End Try
    End Sub
    Private Sub UndoItem2_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles UndoItem2.Click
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
    Public Sub UpdateUndoStack(ByVal obj As Object, ByVal action As UndoObject.UndoActionType)
        Try
            ' Only decision variables, variable collections, constraints, objectives and suggested
            ' solutions are recorded; any other object is ignored but still refreshes the button
            ' state.
            If TypeOf obj Is DecisionVariable Or TypeOf obj Is DecisionVariableCollection _
                                        Or TypeOf obj Is Constraint Or TypeOf obj Is Objective _
                                        Or TypeOf obj Is SuggestedSolution Then
                m_undoStack.Push(obj, action)
            End If
            ' The undo button is located by its position among the toolbar buttons and is enabled
            ' exactly when the stack holds at least one entry.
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

            ' While a tree node is being deleted, every selection change is refused, so selection
            ' moves caused by the deletion never reach the save prompt or AfterSelect.
            If m_deletingTreeNode Then
                e.Cancel = True
                Exit Sub
            End If
            ' A Cancel in the editor prompt keeps the current node selected; any other result lets
            ' the selection go ahead to AfterSelect.
            Dim result As DialogResult = SaveEditorChanges(True)
            If result = DialogResult.Cancel Then e.Cancel = True
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

End Class
