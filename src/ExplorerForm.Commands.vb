#Region "Option Statements"

Option Strict On
Option Explicit On

#End Region

#Region "Imports Statements"

Imports System.IO
Imports System.Resources
Imports QualaVan.OptQuestNETApp.OptQuestEx
Imports C1.Win.C1TrueDBGrid
Imports System.Drawing
Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports com.qualavan.optquest
Imports com.qualavan.common.Win32Interfaces

#End Region

Partial Public Class ExplorerForm
    Inherits System.Windows.Forms.Form

#Region "Editor Window Routines"

    ' Mono offers a mnemonic to every page, also to those behind the current one: only the current page takes it.
    Protected Overrides Function ProcessMnemonic(ByVal charCode As Char) As Boolean
        If ActiveMdiChild Is Nothing Then Return MyBase.ProcessMnemonic(charCode)
        Return CBool(GetType(Control).GetMethod("ProcessMnemonic", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(ActiveMdiChild, New Object() {charCode}))
    End Function

    ' Mono's menu runs an item from its key (Alt+F, A) yet calls the key unused, so it goes on as a character
    ' to a text box or a button's mnemonic: a key that closes the menu has been used.
    Private m_menuClosed As Boolean
    Protected Overrides Function ProcessCmdKey(ByRef msg As Message, ByVal keyData As Keys) As Boolean
        m_menuClosed = False
        Return MyBase.ProcessCmdKey(msg, keyData) OrElse m_menuClosed
    End Function
    Private Sub MainMenu_Collapse(ByVal sender As Object, ByVal e As EventArgs) Handles MainMenu.Collapse
        m_menuClosed = True
    End Sub

    'Loads the requested editor form if it is not currently loaded,
    'and displays the current editor in the editor form
    '-------------------------------------------------------------
    'This routine is only used when a current editor window is not
    'currently active (e.g. during initialization).
    Protected Sub UpdateExplorer()
        Dim ndx As Integer
        Dim btn As ToolBarButton
        Dim expNode As ExplorerNode
        Dim currVar As DecisionVariable

        Dim saveCurrentEditor As Form

        saveCurrentEditor = m_currentEditor

        If m_Explorer Is Nothing Then Exit Sub

        'Ensure we have a valid current node, if not, use the selected node, or, if that
        'is not valid, exit
        If m_CurrentNode Is Nothing Then
            m_CurrentNode = TreeView1.SelectedNode
            If m_CurrentNode Is Nothing Then Exit Sub
        End If

        Try

            'Clear the current editor object and editor window
            m_currentEditorObject = Nothing
            m_currentEditor = Nothing

            For Each expNode In m_Explorer

                If m_CurrentNode Is expNode.Node Then

                    'Current Node has a corresponding form
                    If Not expNode.NodeForm Is Nothing Then

                        'if the form is displayed, bring it to the front
                        If expNode.FormDisplayed Then
                            If Not (TypeOf expNode.NodeForm Is SolutionForm Or TypeOf expNode.NodeForm Is EfficientFrontierForm) Then
                                'Solution forms and Efficient Frontiers are not editors,
                                'so we don't want to disable them
                                expNode.NodeForm.Enabled = Not OptInProgress
                            End If
                            expNode.NodeForm.BringToFront()
                            ' Mono's BringToFront makes the page the active child without raising Activated,
                            ' where each page reloads the problem's current values: raise it here.
                            GetType(Form).GetMethod("OnActivated", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(expNode.NodeForm, New Object() {EventArgs.Empty})

                            Exit Sub

                        Else  'The form should be displayed

                            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor

                            expNode.NodeForm.Show()
                            If Not (TypeOf expNode.NodeForm Is SolutionForm Or TypeOf expNode.NodeForm Is EfficientFrontierForm) Then
                                'Solution forms and Efficient Fronteirs are not editors,
                                'so we don't want to disable them
                                expNode.NodeForm.Enabled = Not OptInProgress
                            End If
                            expNode.NodeForm.BringToFront()

                            expNode.FormDisplayed = True

                            Me.Cursor = System.Windows.Forms.Cursors.Default

                            Exit Sub

                        End If

                    End If  'If Not expNode.NodeForm Is Nothing 

                End If  'If m_CurrentNode Is expNode.Node

            Next  'For Each expNode

            'If no form corresponds to the current node, see if we should
            'edit the current object or display an editor
            '------------------------------------------------------------
            m_currentEditorObject = m_CurrentNode.Tag
            If TypeOf m_currentEditorObject Is DecisionVariable Then
                currVar = CType(m_currentEditorObject, DecisionVariable)
                If currVar.AllowInclude Then
                    m_VariableEditor.EditVariable(currVar)
                    m_currentEditor = m_VariableEditor
                Else
                    'Do not edit
                    m_currentEditor = Nothing
                    Exit Sub
                End If

            ElseIf (TypeOf m_currentEditorObject Is OutputVariable) Then
                'Nothing to edit for output variables
                m_currentEditor = Nothing
                Exit Sub

            ElseIf (TypeOf m_currentEditorObject Is Constraint) Then
                m_ConstraintEditor.EditConstraint(CType(m_currentEditorObject, Constraint), m_ProblemDefn)
                m_currentEditor = m_ConstraintEditor

            ElseIf (TypeOf m_currentEditorObject Is Objective) Then
                m_ObjectiveEditor.EditObjective(CType(m_currentEditorObject, Objective), m_ProblemDefn)
                m_currentEditor = m_ObjectiveEditor

            ElseIf (TypeOf m_currentEditorObject Is SuggestedSolution) Then
                m_SolutionEditor.EditSolution(CType(m_currentEditorObject, SuggestedSolution), m_ProblemDefn)
                m_currentEditor = m_SolutionEditor

            Else
                'No editor selected
                m_currentEditor = Nothing
                Exit Sub
            End If

            'Display the editor
            Me.Cursor = System.Windows.Forms.Cursors.WaitCursor
            m_currentEditor.Show()
            m_currentEditor.Enabled = Not OptInProgress
            m_currentEditor.BringToFront()
            Exit Sub

        Catch ex As System.Exception
            ShowException(ex)
            Exit Sub

        Finally
            Me.Cursor = System.Windows.Forms.Cursors.Default

            'Update tool bar and menus
            ndx = ToolBarMain.Buttons.IndexOf(UndoButton)
            btn = ToolBarMain.Buttons.Item(ndx)
            If m_undoStack.Count > 0 Then
                btn.Enabled = True
            Else
                btn.Enabled = False
            End If

        End Try

    End Sub

    'This routine is called just before the right click menu is displayed
    Protected Sub TreeContextMenu_Popup(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TreeContextMenu.Popup

        AssignPopups()

    End Sub

    'This routine assigns the right-click menu popup items
    'depending on which node was clicked
    Protected Overridable Sub AssignPopups()

        Try

            If m_CurrentNode Is Nothing Then Exit Sub

            'First, clear the current pop-up menu
            TreeContextMenu.MenuItems.Clear()

            'Decide which pop-up(s) to provide for this node
            '-----------------------------------------------
            If m_CurrentNode Is m_Explorer(m_VariablesNodeIndex).Node Or _
               m_Explorer(m_VariablesNodeIndex).Node.Nodes.Contains(m_CurrentNode) Or _
               m_CurrentNode Is m_Explorer(m_OutputsNodeIndex).Node Or _
               m_Explorer(m_OutputsNodeIndex).Node.Nodes.Contains(m_CurrentNode) Then

                'Expand/Collapse nodes for Variables and Output Variables Folder
                'as well as Decision Variables and Output Variables
                '---------------------------------------------------------------

                'We can always expand or collapse any of these variables
                If m_CurrentNode.Nodes.Count > 0 Then
                    If m_CurrentNode.IsExpanded Then
                        TreeContextMenu.MenuItems.Add(MenuItemCollapse)
                    Else
                        TreeContextMenu.MenuItems.Add(MenuItemExpand)
                    End If
                End If

            ElseIf m_CurrentNode Is m_Explorer(m_ConstraintsNodeIndex).Node Or _
                   m_CurrentNode Is m_Explorer(m_ObjectivesNodeIndex).Node Or _
                   m_CurrentNode Is m_Explorer(m_SuggestionsNodeIndex).Node Then

                'Constraints, Objectives, and Suggested Solutions folders
                '-------------------------------------------------------------

                'These can always be added to or collapsed/expanded
                If m_CurrentNode.Nodes.Count > 0 Then
                    If m_CurrentNode.IsExpanded Then
                        TreeContextMenu.MenuItems.Add(MenuItemCollapse)
                    Else
                        TreeContextMenu.MenuItems.Add(MenuItemExpand)
                    End If
                End If
                TreeContextMenu.MenuItems.Add(MenuItemAddNew)

            ElseIf m_CurrentNode Is m_Explorer(m_OptionsNodeIndex).Node Then

                'Nothing to do at this level

            ElseIf m_Explorer(m_ConstraintsNodeIndex).Node.Nodes.Contains(m_CurrentNode) Or _
                   m_Explorer(m_ObjectivesNodeIndex).Node.Nodes.Contains(m_CurrentNode) Or _
                   m_Explorer(m_SuggestionsNodeIndex).Node.Nodes.Contains(m_CurrentNode) Then

                'Constraint, Objectives, or Suggested Solutions Level
                '-------------------------------------------------------------
                'These items can be deleted
                TreeContextMenu.MenuItems.Add(MenuItemDelete)

            Else
                'All nodes not covered by the cases above
                '-----------------------------------------
                If m_CurrentNode.Nodes.Count > 0 Then
                    If m_CurrentNode.IsExpanded Then
                        TreeContextMenu.MenuItems.Add(MenuItemCollapse)
                    Else
                        TreeContextMenu.MenuItems.Add(MenuItemExpand)
                    End If
                End If

            End If

        Catch ex As System.Exception
            ShowException(ex)
        End Try

    End Sub

    'Right click menu for variables
    '******************************
    'Expand the tree node under this one
    Protected Sub MenuItemExpand_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemExpand.Click
        m_CurrentNode.Expand()
    End Sub

    'Collapse the tree node under this one
    Protected Sub MenuItemCollapse_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemCollapse.Click
        m_CurrentNode.Collapse()
    End Sub
    'End Right click menu for variables
    '**********************************

    Protected Sub MenuItemAddNew_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemAddNew.Click

        'In this case, we are adding a new constraint,
        'an new objective, or a new suggested solution
        If m_CurrentNode Is m_Explorer(m_VariablesNodeIndex).Node Then
            Exit Sub

        ElseIf m_CurrentNode Is m_Explorer(m_ConstraintsNodeIndex).Node Then
            AddNewConstraint()

        ElseIf m_CurrentNode Is m_Explorer(m_ObjectivesNodeIndex).Node Then
            AddNewObjective()

        ElseIf m_CurrentNode Is m_Explorer(m_SuggestionsNodeIndex).Node Then
            AddNewSuggestedSolution()

        End If

    End Sub

    Protected Sub MenuItemDelete_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuItemDelete.Click

        Try

            'Decide which delete action to take
            If m_Explorer(m_ConstraintsNodeIndex).Node.Nodes.Contains(m_CurrentNode) Then

                DeleteConstraint(CType(m_CurrentNode.Tag, Constraint))

            ElseIf m_Explorer(m_ObjectivesNodeIndex).Node.Nodes.Contains(m_CurrentNode) Then

                DeleteObjective(CType(m_CurrentNode.Tag, Objective))

            ElseIf m_Explorer(m_SuggestionsNodeIndex).Node.Nodes.Contains(m_CurrentNode) Then

                DeleteSuggestedSolution(CType(m_CurrentNode.Tag, SuggestedSolution))

            End If

        Catch ex As System.Exception
            ShowException(ex)
        End Try

    End Sub

#End Region

#Region "Menu Bar Routines"

    Protected Sub MenuAddDecVar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs)

        If SaveEditorChanges(True) = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

    End Sub

    Protected Sub MenuAddConstraint_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddConstraint.Click

        If SaveEditorChanges(True) = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        AddNewConstraint()

    End Sub

    Protected Sub MenuAddObjective_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuAddObjective.Click

        If SaveEditorChanges(True) = System.Windows.Forms.DialogResult.Cancel Then
            Exit Sub
        End If

        AddNewObjective()

    End Sub

    Protected Sub MenuVeiwDecVars_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuVeiwDecVars.Click

        SelectNodeInTree(m_Explorer(m_VariablesNodeIndex).Node)
        UpdateExplorer()

    End Sub

    Private Sub MenuViewOutVars_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewOutVars.Click

        SelectNodeInTree(m_Explorer(m_OutputsNodeIndex).Node)
        UpdateExplorer()

    End Sub

    Protected Sub MenuViewConstraints_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewConstraints.Click

        SelectNodeInTree(m_Explorer(m_ConstraintsNodeIndex).Node)
        UpdateExplorer()

    End Sub

    Protected Sub MenuViewObjectives_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewObjectives.Click

        SelectNodeInTree(m_Explorer(m_ObjectivesNodeIndex).Node)
        UpdateExplorer()

    End Sub

    Protected Sub MenuViewOptions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewOptions.Click

        SelectNodeInTree(m_Explorer(m_OptionsNodeIndex).Node)
        UpdateExplorer()

    End Sub

    Protected Sub MenuViewSolutions_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuViewSolutions.Click

        If m_SolutionsNodeIndex < 0 Then Exit Sub
        SelectNodeInTree(m_Explorer(m_SolutionsNodeIndex).Node)
        UpdateExplorer()

    End Sub

    Protected Sub MenuStartOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStartOpt.Click

        RunOptimization()

    End Sub

    Private Sub MenuStartAdvOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStartAdvOpt.Click

        If m_AdvOptNodeIndex > -1 Then CType(m_Explorer(m_AdvOptNodeIndex).NodeForm, AdvancedOptimizationForm).RunAdvanced()

    End Sub

    Private Sub MenuStopOpt_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuStopOpt.Click

        StopOptimization()

    End Sub

    Private Sub MenuHelpTopics_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MenuHelpTopics.Click

        ShowHelp()

    End Sub

#End Region

#Region "Tool Bar Routines"

    'Handles all tool bar button clicks
    '----------------------------------
    Protected Sub ToolBarMain_ButtonClick(ByVal sender As System.Object, ByVal e As System.Windows.Forms.ToolBarButtonClickEventArgs) Handles ToolBarMain.ButtonClick

        Select Case ToolBarMain.Buttons.IndexOf(e.Button)

            Case ToolBarMain.Buttons.IndexOf(NewButton)
                NewOptFile()

            Case ToolBarMain.Buttons.IndexOf(OpenButton)
                SelectOptFile()

            Case ToolBarMain.Buttons.IndexOf(SaveButton)
                SaveOptFile()

            Case ToolBarMain.Buttons.IndexOf(CutButton)
                Cut()

            Case ToolBarMain.Buttons.IndexOf(CopyButton)
                Copy()

            Case ToolBarMain.Buttons.IndexOf(PasteButton)
                Paste()

            Case ToolBarMain.Buttons.IndexOf(UndoButton)
                Undo()

            Case ToolBarMain.Buttons.IndexOf(StartOptButton)
                RunOptimization()

            Case ToolBarMain.Buttons.IndexOf(AdvOptButton)
                If m_AdvOptNodeIndex > -1 Then CType(m_Explorer(m_AdvOptNodeIndex).NodeForm, AdvancedOptimizationForm).RunAdvanced()

            Case ToolBarMain.Buttons.IndexOf(StopOptButton)
                StopOptimization()

            Case ToolBarMain.Buttons.IndexOf(HelpBarButton)
                ShowHelp()

        End Select

    End Sub

#End Region

#Region "Optimization Routines"

    Public Sub RunOptimization()

        Dim rm As ResourceManager = New ResourceManager(MyStrings, Me.GetType().Assembly)

        Try

            If m_ProblemDefn Is Nothing Then Exit Sub

            'Change the state of the explorer
            '--------------------------------
            EnableMenusAndToolbar(ExplorerState.EXP_OPTIMIZE)

            'Run the optimization
            '--------------------
            If (Not m_opt Is Nothing) Then

                If m_opt.OptimizationRunning Then
                    MessageBox.Show(rm.GetString("STR_OPTINPROGRESS"), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    Exit Sub
                End If

                If m_opt.Optimized Then
                    'ask user if we should rerun
                    If MessageBox.Show(rm.GetString("STR_RERUNOPT"), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question) = DialogResult.No Then Exit Sub
                End If
            End If

            'pick up any unsaved pending changes from the editor windows
            If SaveEditorChanges(True) = DialogResult.Cancel Then
                Exit Sub
            End If

            'Check the proposed optimization problem and make sure all variables,
            'constraints, objectives, and any suggested solutions are valid
            '---------------------------------------------------------------------
            If Not ValidProblem() Then Exit Sub

            If Not (m_opt Is Nothing) Then m_opt.CloseLogFile()

            'Create a new optimization object, setup the optimization, run the optimization, and update results.
            '--------------------------------------------------------------------------------------------------
            m_opt = New Optimization(m_ProblemDefn, m_simIF)
            AddOptimizationNode()
            m_opt.Setup()
            If (Not m_ProblemDefn.VaryingBoundsConstraint Is Nothing) Then AddEfficientFrontiernNode()
            m_opt.Run()
            AddPostOptimizationNode(m_opt)

        Catch e As com.qualavan.optquest.COptQuestException
            MessageBox.Show(e.Description, rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub

        Catch ex As System.Exception
            ShowException(ex)
            Exit Sub

        Finally
            EnableMenusAndToolbar(ExplorerState.EXP_EDIT)

        End Try

    End Sub

    Private Sub StopOptimization()
        Dim result As DialogResult

        If OptInProgress Then
            Dim rm As ResourceManager = New ResourceManager(MyStrings, Me.GetType().Assembly)
            'Check if they really want to stop
            result = MessageBox.Show(rm.GetString("STR_STOPOPT"), "", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
            If result = DialogResult.Yes Then
                m_opt.UserStoppedOpt = True
            End If
        End If

    End Sub

    Protected Function ValidProblem() As Boolean
        Dim result As Boolean

        Try
            Dim rm As ResourceManager = New ResourceManager(MyStrings, Me.GetType().Assembly)

            result = True

            'See if there are any decision variables
            If m_ProblemDefn.VariableCount = 0 Then
                MessageBox.Show(rm.GetString("STR_NOVARIABLES"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
            End If

            'See that each decision variable is valid
            '---------------------------------------------------------------------------
            If Not m_ProblemDefn.ValidVariables Then
                MessageBox.Show(rm.GetString("STR_BADVARIABLE"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
            End If

            'See if at least one variable is free to vary
            If m_ProblemDefn.AllFixedValueVariables Then
                MessageBox.Show(rm.GetString("STR_NOSOLUTION"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
            End If

            'See if each constraint is valid
            '-------------------------------------------------------------
            If Not m_ProblemDefn.ValidConstraints Then
                MessageBox.Show(rm.GetString("STR_BADCONSTRAINT"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
            End If

            'See if the active objective is valid
            If m_ProblemDefn.ActiveObjective Is Nothing Then
                MessageBox.Show(rm.GetString("STR_NOOBJECTIVE"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False

            ElseIf Not m_ProblemDefn.ValidObjective Then
                MessageBox.Show(rm.GetString("STR_BADOBJECTIVE"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False

            End If

            'if options are not valid, display a message.
            If Not m_ProblemDefn.ValidOptions Then
                MessageBox.Show(rm.GetString("STR_BADOPTIONS"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
            End If

            'check to see whether all the user solutions are valid
            If Not m_ProblemDefn.ValidUserSolutions Then
                MessageBox.Show(rm.GetString("STR_BADUSERSOLUTION"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
            End If

            'check to see if all the user solutions are feasible.
            If Not m_ProblemDefn.FeasibleUserSolutions Then
                MessageBox.Show(rm.GetString("STR_BADUSERSOLUTION"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
            End If

            'if we have a varying bounds problem and that iteration count is not a stopping rule, display an error
            If (Not m_ProblemDefn.VaryingBoundsConstraint Is Nothing) AndAlso Not m_ProblemDefn.Options.IterationCountStop Then
                MessageBox.Show(rm.GetString("STR_ERRVARBOUNDS"), rm.GetString("STR_ERROR"), MessageBoxButtons.OK, MessageBoxIcon.Error)
                result = False
            End If

            Return result

        Catch ex As System.Exception
            ShowException(ex)
        End Try

    End Function

#End Region

#Region "File Management Routines"

    'Initializes the application when "New" is selected from the menu or tool bar
    '----------------------------------------------------------------------------
    Protected Sub NewOptFile()

        Dim endTime As DateTime

        Try
            ' Display localized resource strings.
            Dim rm As ResourceManager = New ResourceManager(MyStrings, Me.GetType().Assembly)
            'give a MessageBox
            If OptInProgress Then
                MessageBox.Show(rm.GetString("STR_OPTINPROGRESS"), "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                Exit Sub
            End If

            'Allow the user to save any active changes
            '-----------------------------------------
            Dim result As DialogResult
            result = SaveEditorChanges(True)
            If result = DialogResult.Cancel Then
                Exit Sub
            End If

            'Clear out the previous optimization
            '-------------------
            If Not (m_opt Is Nothing) Then m_opt.CloseLogFile()
            m_opt = Nothing

            'Ask to save any changes to the current problem
            '-------------------------------------------
            SaveOptFileChanges()

            'Close the start form
            '-------------------
            If Not (m_StartUpForm Is Nothing) Then
                m_StartUpForm.Close()
                m_StartUpForm = Nothing
            End If

            'Change our state
            '----------------
            EnableMenusAndToolbar(ExplorerState.EXP_LOADPROBLEM)
            TreeView1.Visible = False

            'Create a new problem definition
            '-------------------------------
            m_ProblemDefn = New ProblemDefinition
            m_undoStack = New UndoObjectCollection(UndoContextMenu)

            'Set the current file to a new file with defaults
            '--------------------------------------
            CurrentFile = rm.GetString("STR_NEWFILENAME")

            'Force our screen to be displayed.
            '----------------------------------
            '2 seconds from now...
            endTime = System.DateTime.Now.AddSeconds(2)

            'Load the form model data and initialize the optimization.
            '--------------------------------------------------------
            m_LoadFileForm = New LoadingFileForm(Me, CurrentFile)
            m_LoadFileForm.Show()
            Application.DoEvents()

            'Remove all the solutions
            RemoveSolutions()

            'set the problem definition and initialize the interface
            '-------------------------------------------------------
            m_simIF.ProblemDefn = m_ProblemDefn
            m_simIF.Init()

            'Load the model data if at least one file is valid
            '-------------------------------------------------
            If Not m_ProblemDefn.LoadFailed Then

                m_simIF.LoadModelData()

                'Force our screen to be displayed.
                Dim currTime As DateTime
                currTime = System.DateTime.Now
                Do While currTime < endTime
                    Application.DoEvents()
                    currTime = System.DateTime.Now
                Loop

                If Not m_ProblemDefn.LoadFailed Then
                    DisplayProblem()
                    m_LoadFileForm.Close()
                    m_LoadFileForm = Nothing

                    Text = Application.ProductName

                    'Add the current file to the form caption
                    Text &= "  [" & CurrentFile & "]"
                    TreeView1.Visible = True
                    EnableMenusAndToolbar(ExplorerState.EXP_EDIT)

                    'Disable debug messages
                    OptQuestEx.ShowDebug = False
                Else
                    EnableMenusAndToolbar(ExplorerState.EXP_INITIALIZING)
                    m_ProblemDefn.ClearModifiedStatus()
                    ShowStartUpAfterFailedLoad()
                End If
            Else
                EnableMenusAndToolbar(ExplorerState.EXP_INITIALIZING)
                ShowStartUpAfterFailedLoad()
            End If

        Catch ex As System.Exception
            ShowException(ex)
        Finally
        End Try

    End Sub

    Public Sub StartupComplete()
        Try
            If m_StartUpForm.CreateNewFile Then
                NewOptFile()
            Else
                LoadOptFile(m_StartUpForm.FilePath)
            End If
        Catch ex As System.Exception
            ShowException(ex)
        End Try
    End Sub

    'Routines to manage opening a new file
    '----------------------------------------------

    'Selects a file to open
    '-----------------------
    Protected Sub SelectOptFile()
        Dim opf As OpenFileDialog

        'Allow the user to save any active changes
        '-----------------------------------------
        Dim result As DialogResult
        result = SaveEditorChanges(True)
        If result = DialogResult.Cancel Then
            Exit Sub
        End If

        'Ask to save any changes to the current problem
        '-------------------------------------------
        SaveOptFileChanges()

        opf = New OpenFileDialog
        opf.Filter = "opt files (*.opt)|*.opt|All files (*.*)|*.*"

        Try
            If opf.ShowDialog() = DialogResult.OK Then
                LoadOptFile(opf.FileName)
            End If
        Catch ex As System.Exception
            ShowException(ex)
        End Try

    End Sub

    'Loads the optimization problem from the .opt file
    'and shows the form
    '-------------------
    Protected Sub LoadOptFile(ByVal filePath As String)

        Dim endTime As DateTime

        Try

            'Clear out the previous optimization
            '-------------------
            If Not (m_opt Is Nothing) Then m_opt.CloseLogFile()
            m_opt = Nothing

            'Close the start form
            '-------------------
            If Not (m_StartUpForm Is Nothing) Then
                m_StartUpForm.Close()
                m_StartUpForm = Nothing
                Application.DoEvents()
            End If

            'Change our state
            '----------------
            EnableMenusAndToolbar(ExplorerState.EXP_LOADPROBLEM)
            TreeView1.Visible = False

            If Not String.IsNullOrEmpty(filePath) AndAlso Not String.IsNullOrEmpty(System.IO.Path.GetDirectoryName(filePath)) Then
                System.IO.Directory.SetCurrentDirectory(System.IO.Path.GetDirectoryName(filePath))
            End If

            'Force our screen to be displayed.
            '----------------------------------
            '2 seconds from now...
            endTime = System.DateTime.Now.AddSeconds(2)

            'Load the form model data and initialize the optimization.
            '--------------------------------------------------------
            m_LoadFileForm = New LoadingFileForm(Me, filePath)
            m_LoadFileForm.Show()
            Application.DoEvents()

            RemoveSolutions()
            LoadProblemFromFile(filePath)

            'Force our screen to be displayed.
            Dim currTime As DateTime
            currTime = System.DateTime.Now
            Do While currTime < endTime
                Application.DoEvents()
                currTime = System.DateTime.Now
            Loop

            'Display the problem if Load problem did not fail
            '------------------------------------------------
            If Not m_ProblemDefn.LoadFailed Then
                DisplayProblem()
                m_LoadFileForm.Close()
                m_LoadFileForm = Nothing

                ' Display localized resource strings.
                Dim rm As ResourceManager = New ResourceManager(MyStrings, Me.GetType().Assembly)

                'Add the current file to the form caption
                Text = System.Windows.Forms.Application.ProductName & "  [" & CurrentFile & "]"
                TreeView1.Visible = True
                EnableMenusAndToolbar(ExplorerState.EXP_EDIT)
            Else

                EnableMenusAndToolbar(ExplorerState.EXP_INITIALIZING)
                ShowStartUpAfterFailedLoad()
            End If

        Catch ex As System.Exception
            ShowException(ex)
            Exit Sub

        Finally

        End Try

    End Sub

    'Closes the loading page and gives the start-up page back.
    '---------------------------------------------------------
    Private Sub ShowStartUpAfterFailedLoad()
        m_LoadFileForm.Close()
        m_LoadFileForm = Nothing
        m_StartUpForm = New StartUpForm(Me)
        m_StartUpForm.DemoVersion = m_simIF.DemoVersion
        m_StartUpForm.Show()
    End Sub

    'Prompts for a file name to save the template to.
    '------------------------------------------------
    Protected Sub SaveOptFileChanges()
        Dim result As DialogResult
        Dim sfd As SaveFileDialog

        If (m_ProblemDefn Is Nothing) OrElse m_ProblemDefn.IsEmpty Then Exit Sub

        'If there aren't any changes to the problem definition, then just exit
        If Not m_ProblemDefn.Modified Then Exit Sub

        ' Display localized resource strings
        Dim rm As ResourceManager = New ResourceManager(MyStrings, Me.GetType().Assembly)

        'The user has changed the problem definition, prompt them if they want to save the changes
        result = MessageBox.Show(rm.GetString("STR_SAVE"), Me.Text, MessageBoxButtons.YesNo, MessageBoxIcon.Exclamation)

        If result = DialogResult.Yes Then
            'Select a save file to save the changes to
            sfd = New SaveFileDialog
            sfd.Filter = "opt files (*.opt)|*.opt|All files (*.*)|*.*"
            sfd.FileName = m_CurrentFile
            result = sfd.ShowDialog()

            'If select file is cancelled, do not save the changes
            If result = DialogResult.Cancel Then Exit Sub

            'Save the changes and update the recent file list
            If result = DialogResult.OK Then
                Try
                    OptFile.WriteOptFile(sfd.FileName, m_ProblemDefn)
                    m_ProblemDefn.ClearModifiedStatus()
                    AddToRecentFileList(sfd.FileName)
                Catch ex As System.Exception
                    MessageBox.Show(rm.GetString("STR_FILEWRITEERR") & vbNewLine & ex.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                End Try

            End If

        End If

    End Sub

    'Loads the selected file name specified 
    '--------------------------------------
    Protected Sub LoadProblemFromFile(ByVal filePath As String)
        Dim UpdateStatus As LoadingFileForm.UpdateStatus

        Try
            ' Display localized resource strings
            Dim rm As ResourceManager = New ResourceManager(MyStrings, Me.GetType().Assembly)

            Dim vb6FileReader As VB6File

            'set the current filename, load the options of the problem definition
            '--------------------------------------------------------------------
            CurrentFile = filePath
            AddToRecentFileList(filePath)

            'Clear out the existing problem definition
            m_ProblemDefn = New ProblemDefinition
            m_undoStack = New UndoObjectCollection(UndoContextMenu)

            'create a delegate if we have a LoadingFileForm
            '-----------------------------------------------
            If Not m_LoadFileForm Is Nothing Then
                UpdateStatus = m_LoadFileForm.StatusDisplay
            End If

            'If the .OPT file has XML formatting, read and parse the OPT file
            '-----------------------------------------------------------------
            If OptFile.IsXMLFormat(filePath) Then

                UpdateStatus(rm.GetString("STR_READING"))
                Try
                    OptFile.ReadOptFile(filePath, m_ProblemDefn)
                Catch vbe As System.Exception
                    MessageBox.Show(rm.GetString("STR_FILEREADERR") & vbNewLine & vbe.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    'Stop loading file
                    m_ProblemDefn.LoadFailed = True
                End Try

            Else ' VB6 File
                vb6FileReader = New VB6File
                UpdateStatus(rm.GetString("STR_READINGVB6"))
                Application.DoEvents()
                Try
                    vb6FileReader.ReadVB6File(filePath, m_ProblemDefn)
                Catch vbe As System.Exception
                    MessageBox.Show(rm.GetString("STR_FILEREADERR") & vbNewLine & vbe.Message, "", MessageBoxButtons.OK, MessageBoxIcon.Error)
                    'Stop loading file
                    m_ProblemDefn.LoadFailed = True
                End Try
            End If

            'Check to make sure there is nothing wrong with the model
            '--------------------------------------------------------
            If Not m_ProblemDefn.LoadFailed Then

                'Initialize the interface and check the model
                '-----------------------------------------
                UpdateStatus(rm.GetString("STR_CHECKINGMODEL"))
                Application.DoEvents()

                m_simIF.ProblemDefn = m_ProblemDefn
                m_simIF.Init()

                'If the model didn't load properly, then return
                '----------------------------------------------
                If m_ProblemDefn.LoadFailed Then Exit Sub

                'Update the problem definition from the model
                '---------------------------------------------------------------------
                m_simIF.UpdateProblemFromModel()

                Application.DoEvents()

                'Load defaults for VB6 file as needed
                '------------------------------------
                If Not m_ProblemDefn.LoadFailed AndAlso m_ProblemDefn.VB6OptFile Then
                    'Validate the problem definition and load the default options
                    '-------------------------------------------------------------
                    m_ProblemDefn.ValidateProblem()
                End If

                OptQuestEx.ShowDebug = False

            End If

        Catch ex As System.Exception
            ShowException(ex)
            m_ProblemDefn.LoadFailed = True
            Exit Sub

        Finally
            m_ProblemDefn.ClearModifiedStatus()

        End Try

    End Sub

#End Region

    Public Sub StopFileLoad()
        m_ProblemDefn.LoadFailed = True
    End Sub

    Protected Sub DisplayProblem()

        Try

            'Set up the explorer tree and editor windows
            ' now that loading is complete
            '-------------------------------------------
            m_ProblemDefn.SortVariablesByName()
            m_ProblemDefn.SortOutputVariablesByName()
            m_ProblemDefn.SortConstraintsByName()
            m_ProblemDefn.SortObjectivesByName()
            m_ProblemDefn.SortSuggestedSolutionsByName()

            'makes sure that we have user solutions for each variable
            m_ProblemDefn.InitSuggestedSolutions()

            'initialize the tree
            TreeView1.Visible = False
            InitTree()
            InitEditors()
            LoadVariables()
            Application.DoEvents()
            LoadOutputVariables()
            Application.DoEvents()
            LoadConstraints()
            Application.DoEvents()
            LoadObjectives()
            Application.DoEvents()
            LoadSuggestedSolutions()
            Application.DoEvents()

            ' Load options informaiton
            CType(m_Explorer(m_OptionsNodeIndex).NodeForm, OptionsForm).OptOptions = m_ProblemDefn.Options

            TreeView1.Visible = True
            SelectNodeInTree(m_Explorer(0).Node)
            UpdateExplorer()

        Catch ex As System.Exception
            ShowException(ex)
        End Try

    End Sub

End Class
