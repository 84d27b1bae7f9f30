' Runs the main explorer window: startup, the navigation tree, menu and toolbar states, the
' recent-file menu, child sizing, and editing problem items. At load the form checks for another
' running copy, then calls InitForm, reads the saved settings, connects m_simIF and shows the
' startup page. InitTree and InitEditors rebuild the tree pages and editor dialogs. Each top-level
' tree entry is an ExplorerNode in m_Explorer that pairs a TreeNode with its page form, and the
' m_*NodeIndex fields point into that list. ResizeForms hands m_childSize to every page and
' editor. The add, edit and delete methods change m_ProblemDefn, the tree, the list view and the
' undo stack in a fixed order, and the run methods switch menus to EXP_OPTIMIZE and back to
' EXP_EDIT around each call to m_opt.
Imports QualaVan.OptQuestNETApp.OptQuestEx

Imports System
Imports System.IO
Imports System.Text
Imports System.Drawing
Imports System.ComponentModel
Imports System.Windows.Forms
Imports System.Resources

Partial Public Class ExplorerForm
    Inherits Form

    ''' <summary>
    ''' Exposes the problem definition that m_simIF is built on in the load handler, and that the
    ''' add and delete methods below change.
    ''' </summary>
    Public ReadOnly Property OptProblem() As ProblemDefinition
        Get
            Return m_ProblemDefn
        End Get
    End Property

    ''' <summary>
    ''' Base name of the string resource table that every ResourceManager in this class reads; a
    ''' derived form can override it to use its own table, and a key missing from that table gives
    ''' Nothing for the text.
    ''' </summary>
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ExplorerFormStrings"
        End Get
    End Property

    ''' <summary>
    ''' Each read of this property, and of the two below, builds a new form bound to this explorer,
    ''' so a caller that needs one instance must keep the result; overriding lets a derived explorer
    ''' supply its own page types.
    ''' </summary>
    Protected Overridable ReadOnly Property CreateVariableListForm() As VariableListForm
        Get
            Return New VariableListForm(Me)
        End Get
    End Property

    Protected Overridable ReadOnly Property CreateOutputVariableListForm() As OutputVariableListForm
        Get
            Return New OutputVariableListForm(Me)
        End Get
    End Property

    Protected Overridable ReadOnly Property CreateConstraintForm() As ConstraintForm
        Get
            Return New ConstraintForm(Me)
        End Get
    End Property

    ''' <summary>
    ''' Overridable factories like the properties above; InitTree and InitEditors call them each
    ''' time the tree or the editors are rebuilt, so each rebuild gets fresh forms.
    ''' </summary>
    Protected Overridable Function CreateObjectiveForm() As ObjectiveEditor
        Return New ObjectiveEditor(Me)
    End Function

    Protected Overridable Function CreateOptionsForm() As OptionsForm
        Return New OptionsForm(Me)
    End Function

    Protected Overridable Function CreateSuggestedSolutionsForm() As SuggestedSolutionsForm
        Return New SuggestedSolutionsForm(Me)
    End Function

    Protected Overridable Function CreateSolutionEditor() As SolutionEditorForm
        Return New SolutionEditorForm(Me)
    End Function

    Public Property CurrentFile() As String
        Get
            Return m_CurrentFile
        End Get
        Set(ByVal Value As String)
            m_CurrentFile = Value
        End Set
    End Property

    ''' <summary>
    ''' Size handed to each child page; only ResizeForms computes it, so it stays empty until a
    ''' resize runs with the explorer list present.
    ''' </summary>
    Public ReadOnly Property ChildSize() As Size
        Get
            Return m_childSize
        End Get
    End Property

    ''' <summary>
    ''' False while no optimization object exists yet; otherwise reports that object's running flag.
    ''' </summary>
    Public ReadOnly Property OptInProgress() As Boolean
        Get
            If (m_opt Is Nothing) Then
                Return False
            Else
                Return m_opt.OptimizationRunning
            End If
        End Get
    End Property

    Protected Overridable Function CreateVariableForm() As VariableForm
        Return New VariableForm(Me)
    End Function

    Protected Sub ExplorerForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Try
            Dim RM As ResourceManager

            ' When another process with this executable's name is found, the user is told and End
            ' stops the whole application at once, so none of the steps below run.
            If ApplicationIsRunning() Then
                RM = New ResourceManager(MyStrings, MyClass.GetType.Assembly)
                MessageBox.Show(RM.GetString("STR_APPRUNNING"), "", MessageBoxButtons.OK, MessageBoxIcon.Information)
                End
            End If

            ' Initialize the form
            Call InitForm()

            ' Read the configuration settings
            Dim Cfg As New ConfigSettings()
            ' Settings are read into Cfg before the recent list and window placement use them;
            ' recent slots are added from 4 down to 1, so slot 1 is the last one added.
            Call OptFile.ReadConfigFile(Cfg)

            ' Init recent file list
            RecentFileClass.Add(Cfg.RecentFile4)
            RecentFileClass.Add(Cfg.RecentFile3)
            RecentFileClass.Add(Cfg.RecentFile2)
            RecentFileClass.Add(Cfg.RecentFile1)

            ' Set main form size based on values stored in the configuration file

            If Cfg.WindowMaximized Then
                ' A maximized flag wins over saved bounds, and bounds are applied only when a
                ' positive width was saved; otherwise the form keeps its default placement.
                Me.WindowState = FormWindowState.Maximized

            ElseIf Cfg.WindowBounds.Width > 0 Then
                Me.DesktopBounds = Cfg.WindowBounds
            End If

            ' Display the recent files list
            Call DisplayRecentFileList()

            OQHelp.Init()

            ' Set the minimum form size
            m_minChildWidth = 460

            ' Connect to the simulator
            ' (And get DemoVersion property)
            m_simIF = New SimulationIF(m_ProblemDefn)
            ' The startup page reads DemoVersion from m_simIF only after Connect has run, so these
            ' steps must stay in this order.
            m_simIF.Connect()

            ' Show the startup form
            m_StartUpForm = New StartUpForm(Me)
            m_StartUpForm.DemoVersion = m_simIF.DemoVersion
            m_StartUpForm.Show()

        Catch ex As Exception
            ' A failure anywhere in startup is only shown; the window still opens, possibly
            ' without m_simIF or the startup page.
            Call ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Matches by process name, so any other process whose executable has the same name counts,
    ''' even one started from another folder; the current process is left out by comparing Id. If
    ''' listing processes throws, the error is shown and the function falls through to return the
    ''' default False.
    ''' </summary>
    Protected Function ApplicationIsRunning() As Boolean
        Try
            ' Get the current process
            Dim curProcess As Process = Process.GetCurrentProcess()

            ' Get all processes with the same name on the local computer
            Dim appProcesses As Process() = Process.GetProcessesByName(curProcess.ProcessName)

            Dim p As Process
            For Each p In appProcesses
                If p.Id <> curProcess.Id Then
                    Return True
                End If
            Next
            Return False
        Catch ex As Exception
            Call ShowException(ex)
        End Try
    End Function

    Protected Overridable Sub InitForm()
        Try
            Me.Text = Application.ProductName

            Me.TreeView1.Visible = False

            Call InitMenus()

            Call InitToolbar()
        Catch ex As Exception
            Call ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Rebuilds the explorer tree from scratch. Each top-level TreeNode is paired with an
    ''' ExplorerNode holding its page form, and the value Add returns for m_Explorer is kept in an
    ''' index field so other methods can reach that node and form directly.
    ''' </summary>
    Protected Sub InitTree()
        Try
            Dim RM As New ResourceManager(MyStrings, MyClass.GetType.Assembly)

            Dim ParentNode As TreeNode
            Dim NewExplorerNode As ExplorerNode

            ' Clear the treeview and remove ojects from m_explorer

            TreeView1.Nodes.Clear()
            ' Each node's page form is closed before its entry is dropped, so no page of an
            ' earlier problem stays open; removing at 0 until Count is zero empties the list.
            Do While m_Explorer.Count() > 0
                If Not (m_Explorer(0).NodeForm Is Nothing) Then m_Explorer(0).NodeForm.Close()
                m_Explorer.RemoveAt(0)
            Loop

            ' Every index goes back to -1, including those for nodes this method never creates
            ' (solutions, post-optimization, advanced, EF); those stay -1 until other code adds
            ' their nodes.
            m_VariablesNodeIndex = -1
            m_SuggestionsNodeIndex = -1
            m_OutputsNodeIndex = -1
            m_ConstraintsNodeIndex = -1
            m_ObjectivesNodeIndex = -1
            m_OptionsNodeIndex = -1
            m_SolutionsNodeIndex = -1
            m_PostOptNodeIndex = -1
            m_AdvOptNodeIndex = -1
            m_EFNodeIndex = -1

            ' Create explorer tree nodes for each node
            ' And an explorer explorer node to keep track of the tree nodes

            ParentNode = New TreeNode(RM.GetString("STR_VARIABLENODE"))
            TreeView1.Nodes.Add(ParentNode)
            NewExplorerNode = New ExplorerNode()
            NewExplorerNode.Node = ParentNode
            NewExplorerNode.NodeForm = CreateVariableListForm()
            m_VariablesNodeIndex = m_Explorer.Add(NewExplorerNode)

            ParentNode = New TreeNode(RM.GetString("STR_OUTPUTNODE"))
            TreeView1.Nodes.Add(ParentNode)
            NewExplorerNode = New ExplorerNode()
            NewExplorerNode.Node = ParentNode
            NewExplorerNode.NodeForm = CreateOutputVariableListForm()
            m_OutputsNodeIndex = m_Explorer.Add(NewExplorerNode)

            ParentNode = New TreeNode(RM.GetString("STR_CONSTRAINTNODE"))
            TreeView1.Nodes.Add(ParentNode)
            NewExplorerNode = New ExplorerNode()
            NewExplorerNode.Node = ParentNode
            NewExplorerNode.NodeForm = New ConstraintListForm(Me)
            m_ConstraintsNodeIndex = m_Explorer.Add(NewExplorerNode)

            ParentNode = New TreeNode(RM.GetString("STR_OBJNODE"))
            TreeView1.Nodes.Add(ParentNode)
            NewExplorerNode = New ExplorerNode
            NewExplorerNode.Node = ParentNode
            NewExplorerNode.NodeForm = New ObjectiveListForm(Me)
            m_ObjectivesNodeIndex = m_Explorer.Add(NewExplorerNode)

            ParentNode = New TreeNode(RM.GetString("STR_SUGGSOLNODE"))
            TreeView1.Nodes.Add(ParentNode)
            NewExplorerNode = New ExplorerNode
            NewExplorerNode.Node = ParentNode
            NewExplorerNode.NodeForm = CreateSuggestedSolutionsForm()
            m_SuggestionsNodeIndex = m_Explorer.Add(NewExplorerNode)

            ParentNode = New TreeNode(RM.GetString("STR_OPTIONSNODE"))
            TreeView1.Nodes.Add(ParentNode)
            NewExplorerNode = New ExplorerNode
            NewExplorerNode.Node = ParentNode
            NewExplorerNode.NodeForm = CreateOptionsForm()
            m_OptionsNodeIndex = m_Explorer.Add(NewExplorerNode)

        Catch ex As Exception
            Call ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Editors that already exist are closed before being replaced, so reloading a problem leaves
    ''' no old dialog open; the array is built from the current fields, and Nothing entries are
    ''' skipped.
    ''' </summary>
    Protected Sub InitEditors()
        Try
            ' Instantiate the editor dialogs
            For Each oldEditor As Form In New Form() {m_VariableEditor, m_ConstraintEditor, m_ObjectiveEditor, m_SolutionEditor}
                If Not (oldEditor Is Nothing) Then oldEditor.Close()
            Next
            m_VariableEditor = CreateVariableForm()
            m_ConstraintEditor = CreateConstraintForm
            m_ObjectiveEditor = CreateObjectiveForm()
            m_SolutionEditor = CreateSolutionEditor()

        Catch ex As Exception
            Call ShowException(ex)
        End Try
    End Sub

    Protected Overridable Sub InitMenus()
        Try
            ' Menu captions come from the MyStrings table; the state call below then disables
            ' everything but the file and help entries.
            Dim RM As New ResourceManager(MyStrings, MyClass.GetType.Assembly)

            ' Set menu texts
            Me.MenuVeiwDecVars.Text = RM.GetString("STR_VIEWVARS")
            Me.MenuViewOutVars.Text = RM.GetString("STR_VIEWOUTVARS")
            Me.MenuViewConstraints.Text = RM.GetString("STR_VIEWCONSTRAINTS")
            Me.MenuViewObjectives.Text = RM.GetString("STR_VIEWOBJECTIVES")
            Me.MenuViewOptions.Text = RM.GetString("STR_VIEWOPTIONS")
            Me.MenuViewSolutions.Text = RM.GetString("STR_VIEWSOLUTIONS")

            ' Disable options until initial file is selected
            EnableMenusAndToolbar(ExplorerState.EXP_INITIALIZING)
        Catch ex As Exception
            Call ShowException(ex)
        End Try
    End Sub

    Protected Overridable Sub InitToolbar()
        ' AdvOptButton is hidden only when the simulator interface supports neither additional
        ' replications nor rank-and-select; the enable logic below still sets its Enabled flag
        ' either way.
        If ((Not SimulationIF.SupportsAdditionalReplications) And (Not SimulationIF.SupportsRankSelect)) Then
            Me.AdvOptButton.Visible = False
        End If

        ' SetStyle is a protected member of Control, so it is reached through reflection with the
        ' Instance and NonPublic flags; turning Selectable off keeps a click on ToolBarMain from
        ' taking focus from the page. If the call fails, the error is shown and the toolbar keeps
        ' its default style.
        Try
            ' Mono's toolbar takes the focus when clicked (the Windows one does not), so the page had
            ' no active control left for the Cut, Copy and Paste buttons.
            GetType(Control).GetMethod("SetStyle", System.Reflection.BindingFlags.Instance Or System.Reflection.BindingFlags.NonPublic).Invoke(ToolBarMain, New Object() {ControlStyles.Selectable, False})
        Catch ex As Exception
            Call ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Sets which menus and toolbar buttons are enabled for each of four explorer states; any other
    ''' value changes nothing. The Try blocks have empty Finally parts and no Catch, so an exception
    ''' here reaches the caller.
    ''' </summary>
    Protected Sub EnableMenusAndToolbar(ByVal state As ExplorerState)

        Dim bttn As ToolBarButton
        Dim menu As MenuItem
        Dim subMenu As MenuItem

        Select Case state

            Case ExplorerState.EXP_INITIALIZING
                Try
                    ' Only File and Help stay enabled; under File only Save, Save As and Print are
                    ' turned off, and the other File items keep whatever state they had.
                    For Each menu In Me.MainMenu.MenuItems
                        If menu Is Me.MenuFile Then
                            menu.Enabled = True
                            For Each subMenu In menu.MenuItems
                                ' Save, Save As and Print off
                                If subMenu Is Me.MenuSave Or subMenu Is Me.MenuSaveAs Or subMenu Is Me.MenuPrint Then
                                    subMenu.Enabled = False
                                End If
                            Next subMenu
                        ElseIf menu Is Me.MenuHelp Then
                            menu.Enabled = True
                        Else
                            menu.Enabled = False
                        End If
                    Next menu
                Finally
                End Try


                Try
                    For Each bttn In Me.ToolBarMain.Buttons
                        ' All toobar buttons off but those for file
                        ' and help.
                        If bttn Is Me.NewButton Or bttn Is Me.OpenButton Or bttn Is Me.HelpBarButton Then
                            bttn.Enabled = True
                        Else
                            bttn.Enabled = False
                        End If
                    Next bttn
                Finally

                End Try

            Case ExplorerState.EXP_LOADPROBLEM
                Try
                    ' While a problem loads, every top-level menu and every toolbar button is off;
                    ' submenu states are left as they were but can't be reached.
                    For Each menu In Me.MainMenu.MenuItems
                        menu.Enabled = False
                    Next menu
                Finally

                End Try


                Try
                    For Each bttn In Me.ToolBarMain.Buttons
                        bttn.Enabled = False
                    Next bttn
                Finally

                End Try

            Case ExplorerState.EXP_EDIT
                Try
                    For Each menu In Me.MainMenu.MenuItems
                        ' Every top-level menu is enabled; under File all items are on, and under
                        ' Run all items are on except Stop and advanced optimization.
                        If menu Is Me.MenuFile Then
                            menu.Enabled = True
                            For Each subMenu In menu.MenuItems
                                ' Enable all submenus
                                subMenu.Enabled = True
                            Next subMenu

                        ElseIf menu Is Me.MenuRun Then
                            menu.Enabled = True
                            For Each subMenu In menu.MenuItems
                                If subMenu Is Me.MenuStopOpt Then
                                    ' stop optimization is disabled
                                    ' while not optimizing
                                    subMenu.Enabled = False
                                ElseIf subMenu Is Me.MenuStartAdvOpt Then
                                    ' adv opt is disabled
                                    ' while not optimizing
                                    subMenu.Enabled = False
                                Else
                                    subMenu.Enabled = True
                                End If

                            Next subMenu
                        Else
                            menu.Enabled = True
                        End If

                    Next menu
                Finally
                End Try


                ' The Undo button is passed over, so it keeps its current state through the switch
                ' to edit mode.
                Try
                    For Each bttn In Me.ToolBarMain.Buttons
                        ' All toobar buttons on but stop optimization
                        ' and advanced optimization
                        If bttn Is Me.StopOptButton Then
                            bttn.Enabled = False
                        ElseIf bttn Is Me.AdvOptButton Then
                            ' adv opt button is disabled
                            ' while not optimizing
                            bttn.Enabled = False
                        ElseIf bttn Is Me.UndoButton Then
                            ' Undo button is handled separately
                        Else
                            bttn.Enabled = True
                        End If
                    Next bttn
                Finally

                End Try


            Case ExplorerState.EXP_OPTIMIZE
                Try
                    ' While optimizing, Run stays open with only Stop enabled, and View and Help
                    ' remain usable; File and every other menu is off.
                    For Each menu In Me.MainMenu.MenuItems
                        If menu Is Me.MenuRun Then
                            menu.Enabled = True
                            For Each subMenu In menu.MenuItems
                                ' Only Stop Optimization is enabled
                                ' when optimizing
                                If subMenu Is Me.MenuStopOpt Then
                                    subMenu.Enabled = True
                                Else
                                    subMenu.Enabled = False
                                End If
                            Next subMenu

                        ElseIf menu Is Me.MenuHelp Or menu Is Me.MenuView Then
                            menu.Enabled = True
                        Else
                            menu.Enabled = False
                        End If
                    Next menu
                Finally
                End Try

                Try
                    For Each bttn In Me.ToolBarMain.Buttons
                        ' Only help and stop optimization enabled
                        ' when optimizing
                        If bttn Is Me.StopOptButton Or bttn Is Me.HelpBarButton Then
                            bttn.Enabled = True
                        Else
                            bttn.Enabled = False
                        End If
                    Next bttn
                Finally

                End Try
        End Select
    End Sub

    ''' <summary>
    ''' Turns the advanced optimization menu item and its button on or off together; EXP_EDIT always
    ''' turns both off, so a call with True lasts only if it comes after that state change.
    ''' </summary>
    Public Sub EnableRefineSolutionsMenuAndToolbar(ByVal value As Boolean)
        MenuStartAdvOpt.Enabled = value
        AdvOptButton.Enabled = value
    End Sub

    ''' <summary>
    ''' Shows up to four recent-file items in slot order and hides the rest. With FileCount 2, slots
    ''' 1 and 2 get their texts and the second loop hides 3 and 4; with 0 the first loop is empty
    ''' and all four are hidden; with 6 the first loop stops at 4 and the second (7 To 4) doesn't
    ''' run.
    ''' </summary>
    Protected Sub DisplayRecentFileList()
        Dim cnt As Integer
        Dim curCount As Integer

        curCount = RecentFileClass.FileCount

        ' Display those files in the list
        For cnt = 1 To Math.Min(curCount, 4)
            Select Case cnt
                Case 1
                    MenuRecentFile1.Visible = True
                    MenuRecentFile1.Text = RecentFileClass.RecentFile1
                Case 2
                    MenuRecentFile2.Visible = True
                    MenuRecentFile2.Text = RecentFileClass.RecentFile2
                Case 3
                    MenuRecentFile3.Visible = True
                    MenuRecentFile3.Text = RecentFileClass.RecentFile3
                Case 4
                    MenuRecentFile4.Visible = True
                    MenuRecentFile4.Text = RecentFileClass.RecentFile4
            End Select
        Next cnt

        ' Clear non used list entries
        For cnt = curCount + 1 To 4
            Select Case cnt
                Case 1
                    MenuRecentFile1.Visible = False
                Case 2
                    MenuRecentFile2.Visible = False
                Case 3
                    MenuRecentFile3.Visible = False
                Case 4
                    MenuRecentFile4.Visible = False
            End Select
        Next cnt
    End Sub

    ''' <summary>
    ''' Adds the path and redraws the menu at once, so the shown items match RecentFileClass when
    ''' this returns.
    ''' </summary>
    Protected Sub AddToRecentFileList(ByVal filePath As String)
        ' Add file path and display list.
        RecentFileClass.Add(filePath)

        Call DisplayRecentFileList()
    End Sub

    Protected Sub ExplorerForm_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Resize
        Call ResizeForms()
    End Sub

    ''' <summary>
    ''' Recomputes the area each page may use and passes it to every page and editor that exists;
    ''' the Resize handler calls it on each size change.
    ''' </summary>
    Protected Overridable Sub ResizeForms()
        Dim NewWidth As Int32

        ' Resize can be raised before m_Explorer is set; nothing is sized then.
        If m_Explorer Is Nothing Then
            Exit Sub
        End If

        ' A minimized window is skipped, so m_childSize keeps the last usable size.
        If (Me.WindowState = FormWindowState.Minimized) Then
            ' Nothing to do
            Exit Sub
        End If

        ' Get size of client area
        m_childSize = Me.ClientSize

        ' Width is bigger than the minimum or right edge
        ' of screen
        NewWidth = m_childSize.Width
        ' The width up to and including the splitter, plus a 5-pixel margin, is taken off, and the
        ' result is raised to at least m_minChildWidth. For example, a client width of 900 with
        ' the splitter at X 200 and 4 wide gives 900-200-4-5 = 691; a client width of 500 gives
        ' 291, which is raised to 460.
        NewWidth = NewWidth - Splitter1.Location.X - Splitter1.Width - 5

        m_childSize.Width = Math.Max(NewWidth, m_minChildWidth)

        ' Adjust for height of Toolbar
        m_childSize.Height = m_childSize.Height - ToolBarMain.Height - 5

        ' Height is not clamped the way width is. Each page type is matched by TypeOf and cast to
        ' call its own ResizeForm; a node form of a type not listed here is not resized.
        Dim myExplorerNode As ExplorerNode
        For Each myExplorerNode In m_Explorer
            If Not (myExplorerNode.NodeForm Is Nothing) Then
                If TypeOf (myExplorerNode.NodeForm) Is VariableListForm Then
                    CType(myExplorerNode.NodeForm, VariableListForm).ResizeForm(m_childSize)
                ElseIf TypeOf (myExplorerNode.NodeForm) Is SuggestedSolutionsForm Then
                    CType(myExplorerNode.NodeForm, SuggestedSolutionsForm).ResizeForm(m_childSize)
                ElseIf TypeOf (myExplorerNode.NodeForm) Is OutputVariableListForm Then
                    CType(myExplorerNode.NodeForm, OutputVariableListForm).ResizeForm(m_childSize)
                ElseIf TypeOf (myExplorerNode.NodeForm) Is ConstraintListForm Then
                    CType(myExplorerNode.NodeForm, ConstraintListForm).ResizeForm(m_childSize)
                ElseIf TypeOf (myExplorerNode.NodeForm) Is ObjectiveListForm Then
                    CType(myExplorerNode.NodeForm, ObjectiveListForm).ResizeForm(m_childSize)
                ElseIf TypeOf (myExplorerNode.NodeForm) Is OptionsForm Then
                    CType(myExplorerNode.NodeForm, OptionsForm).ResizeForm(m_childSize)
                ElseIf TypeOf (myExplorerNode.NodeForm) Is SolutionForm Then
                    CType(myExplorerNode.NodeForm, SolutionForm).ResizeForm(m_childSize)
                ElseIf TypeOf (myExplorerNode.NodeForm) Is PostOptimizationForm Then
                    CType(myExplorerNode.NodeForm, PostOptimizationForm).ResizeForm(m_childSize)
                ElseIf TypeOf (myExplorerNode.NodeForm) Is AdvancedOptimizationForm Then
                    CType(myExplorerNode.NodeForm, AdvancedOptimizationForm).ResizeForm(m_childSize)
                ElseIf TypeOf (myExplorerNode.NodeForm) Is DisplayOneSolutionForm Then
                    CType(myExplorerNode.NodeForm, DisplayOneSolutionForm).ResizeForm(m_childSize)
                ElseIf TypeOf (myExplorerNode.NodeForm) Is AddReplicationsForm Then
                    CType(myExplorerNode.NodeForm, AddReplicationsForm).ResizeForm(m_childSize)
                ElseIf TypeOf (myExplorerNode.NodeForm) Is RankAndSelectForm Then
                    CType(myExplorerNode.NodeForm, RankAndSelectForm).ResizeForm(m_childSize)
                End If
            End If
        Next

        ' The startup and load-file pages and the four editors sit outside m_Explorer, so each is
        ' resized on its own when it exists.
        If Not (m_StartUpForm Is Nothing) Then
            m_StartUpForm.ResizeForm(m_childSize)
        End If

        If Not (m_LoadFileForm Is Nothing) Then
            m_LoadFileForm.ResizeForm(m_childSize)
        End If

        If Not (m_VariableEditor Is Nothing) Then
            m_VariableEditor.ResizeForm(m_childSize)
        End If

        If Not (m_ConstraintEditor Is Nothing) Then
            m_ConstraintEditor.ResizeForm(m_childSize)
        End If

        If Not (m_ObjectiveEditor Is Nothing) Then
            m_ObjectiveEditor.ResizeForm(m_childSize)
        End If

        If Not (m_SolutionEditor Is Nothing) Then
            m_SolutionEditor.ResizeForm(m_childSize)
        End If
    End Sub

    ''' <summary>
    ''' Only selects the variable's node in the tree; nothing here opens an editor, and errors are
    ''' shown rather than passed to the caller.
    ''' </summary>
    Public Sub EditVariable(ByVal var As DecisionVariable)
        Try
            Dim FoundNode As TreeNode = FindNodeInTree(var)

            SelectNodeInTree(FoundNode)
        Catch ex As Exception
            Call ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' varList must hold at least one variable, since its first item picks the tree node. There is
    ''' no Try here, so errors reach the caller. The collection is kept as m_currentEditorObject so
    ''' that EndEdit can refresh every variable in it.
    ''' </summary>
    Public Sub EditVariableList(ByVal varList As DecisionVariableCollection)
        Dim FoundNode As TreeNode = FindNodeInTree(varList.Item(0))
        SelectNodeInTree(FoundNode)

        Me.m_VariableEditor.EditVariableList(varList)
        Me.m_VariableEditor.Show()

        m_currentEditor = m_VariableEditor
        m_currentEditorObject = varList

    End Sub

    ''' <summary>
    ''' Refreshes the tree and list view entries for whatever the current editor worked on, then
    ''' selects that object's parent node; for a collection, GetParentNode gets the collection
    ''' itself. With no current object nothing happens, and m_currentEditorObject is not cleared, so
    ''' a later call refreshes the same object again.
    ''' </summary>
    Public Sub EndEdit()
        Try
            If Not (m_currentEditorObject Is Nothing) Then
                If TypeOf (m_currentEditorObject) Is DecisionVariableCollection Then
                    'Make sure each variable is updated
                    For Each v As DecisionVariable In CType(m_currentEditorObject, DecisionVariableCollection)
                        UpdateObjectInTree(v)
                        UpdateObjectInListView(v)
                    Next
                Else
                    UpdateObjectInTree(m_currentEditorObject)
                    UpdateObjectInListView(m_currentEditorObject)
                End If
                SelectNodeInTree(GetParentNode(m_currentEditorObject))
            End If

        Catch ex As Exception
            Call ShowException(ex)
        End Try

    End Sub

    Public Sub EndDisplayOneSolution()
        Try
            ' Goes back to the post-optimization node; if that node was never added its index is
            ' still -1, and any failure of the lookup is shown.
            SelectNodeInTree(m_Explorer(m_PostOptNodeIndex).Node)
        Catch ex As Exception
            Call ShowException(ex)
        End Try

    End Sub

    Public Sub AddNewConstraint()
        ' The problem definition creates the constraint. It is flagged as new and added to the
        ' tree and list view before EditConstraint runs, because EditConstraint finds it by its
        ' tree node. There is no Try here, so errors reach the caller.
        Dim NewConstraint As Constraint = m_ProblemDefn.AddConstraint()

        NewConstraint.NewConstraint = True
        AddObjectToTree(NewConstraint)
        AddObjectToListView(NewConstraint)
        EditConstraint(NewConstraint)

    End Sub

    Public Sub EditConstraint(ByVal con As Constraint)
        Try
            Dim FoundNode As TreeNode = FindNodeInTree(con)

            SelectNodeInTree(FoundNode)
        Catch ex As Exception
            Call ShowException(ex)
        End Try
    End Sub

    Public Sub DeleteConstraint(ByVal con As Constraint)
        Try
            ' The parent node is stored in m_CurrentNode first, before anything is removed. The
            ' constraint then leaves the tree and list view, is pushed on the undo stack as a
            ' delete, and only then leaves the problem definition; UpdateExplorer runs last with
            ' m_CurrentNode already set.
            m_CurrentNode = GetParentNode(con)

            DeleteObjectFromTree(con)
            DeleteObjectFromListView(con)

            m_undoStack.Push(con, UndoObject.UndoActionType.UNDODELETE)

            m_ProblemDefn.DeleteConstraint(con)

            UpdateExplorer()
        Catch ex As Exception
            Call ShowException(ex)
        End Try

    End Sub

    Public Sub AddNewObjective()
        ' Same steps as AddNewConstraint, applied to objectives, again with no Try.
        Dim NewObjective As Objective = m_ProblemDefn.AddObjective()

        NewObjective.NewObjective = True
        AddObjectToTree(NewObjective)
        AddObjectToListView(NewObjective)
        EditObjective(NewObjective)
    End Sub

    Public Sub EditObjective(ByVal obj As Objective)
        Try
            Dim FoundNode As TreeNode = FindNodeInTree(obj)

            SelectNodeInTree(FoundNode)
        Catch ex As Exception
            Call ShowException(ex)
        End Try

    End Sub

    Public Sub DeleteObjective(ByVal obj As Objective)
        Try
            ' Same order as DeleteConstraint: note the parent, update the views, record the undo,
            ' change the model, refresh the explorer.
            m_CurrentNode = GetParentNode(obj)

            DeleteObjectFromTree(obj)
            DeleteObjectFromListView(obj)

            m_undoStack.Push(obj, UndoObject.UndoActionType.UNDODELETE)
            m_ProblemDefn.DeleteObjective(obj)

            UpdateExplorer()
        Catch ex As Exception
            Call ShowException(ex)
        End Try

    End Sub

    Public Sub AddNewSuggestedSolution()
        Dim NewSuggestedSolution As SuggestedSolution
        Try
            ' Same steps as the constraint and objective versions, but failures here are caught
            ' and shown.
            NewSuggestedSolution = m_ProblemDefn.AddSuggestedSolution()

            NewSuggestedSolution.NewSolution = True
            AddObjectToTree(NewSuggestedSolution)
            AddObjectToListView(NewSuggestedSolution)
            EditSuggestedSolution(NewSuggestedSolution)
        Catch ex As Exception
            Call ShowException(ex)
        End Try

    End Sub

    Public Sub AddSuggestedSolutionFromOptimization(ByVal solution As SuggestedSolution)
        Try
            ' Adds only the views for a solution that the optimization has already created; the
            ' problem definition isn't asked for it, the NewSolution flag isn't set, and no node
            ' is selected.
            AddObjectToTree(solution)
            AddObjectToListView(solution)
        Catch ex As Exception
            Call ShowException(ex)
        End Try
    End Sub


    Public Sub EditSuggestedSolution(ByVal sol As SuggestedSolution)
        Try
            Dim FoundNode As TreeNode = FindNodeInTree(sol)

            SelectNodeInTree(FoundNode)
        Catch ex As Exception
            Call ShowException(ex)
        End Try
    End Sub

    Public Sub DeleteSuggestedSolution(ByVal solution As SuggestedSolution)
        Try
            ' Same order as the other deletes, so the undo stack holds the solution before the
            ' problem definition drops it.
            m_CurrentNode = GetParentNode(solution)

            DeleteObjectFromTree(solution)
            DeleteObjectFromListView(solution)

            m_undoStack.Push(solution, UndoObject.UndoActionType.UNDODELETE)
            m_ProblemDefn.DeleteSuggestedSolution(solution)

            UpdateExplorer()
        Catch ex As Exception
            Call ShowException(ex)
        End Try

    End Sub

    Public Sub RunMoreIterations(ByVal numIterations As Integer)
        Try
            ' Selects the solutions node and clears the best-solution nodes before the run, then
            ' adds a post-optimization node from m_opt once RunMoreIterations returns. Menus are
            ' in EXP_OPTIMIZE for the call, and the Finally puts them back in EXP_EDIT even when
            ' the run fails, which also turns the advanced optimization controls off.
            SelectNodeInTree(m_Explorer(m_SolutionsNodeIndex).Node)
            UpdateExplorer()
            Me.RemoveBestSolutionsNodes()
            Me.EnableMenusAndToolbar(ExplorerState.EXP_OPTIMIZE)
            m_opt.RunMoreIterations(numIterations)
            AddPostOptimizationNode(m_opt)
        Catch ex As Exception
            Call ShowException(ex)
        Finally
            Me.EnableMenusAndToolbar(ExplorerState.EXP_EDIT)
        End Try
    End Sub

    Public Sub RunMoreReplications(ByVal numReplications As Integer, ByVal numSolutions As Integer)
        Try
            ' The solutions page is replaced by an additional-replications page before the run.
            ' The three display callbacks on m_opt are set to Nothing, and FormDisplayed is reset
            ' to False on the node so that selecting it deals with the new form as one not yet
            ' shown.
            Me.EnableMenusAndToolbar(ExplorerState.EXP_OPTIMIZE)
            m_Explorer.Item(m_SolutionsNodeIndex).NodeForm.Close()
            m_opt.DisplaySubroutine = Nothing
            m_opt.StatusSubroutine = Nothing
            m_opt.RankAndSelectDisplaySubroutine = Nothing
            m_opt.ReplicationSolutionCount = numSolutions
            m_Explorer.Item(m_SolutionsNodeIndex).NodeForm = CreationAdditionalReplicationsForm(m_opt)
            m_Explorer.Item(m_SolutionsNodeIndex).FormDisplayed = False
            SelectNodeInTree(m_Explorer(m_SolutionsNodeIndex).Node)
            UpdateExplorer()
            ' The post-optimization node's form is cast to PostOptimizationForm and loses its
            ' more-solutions option before the run; a form of another type makes the cast throw,
            ' and that error is shown like any other.
            CType(m_Explorer.Item(m_PostOptNodeIndex).NodeForm, PostOptimizationForm).DisableMoreSolutions()
            m_opt.RunMoreReplications(numReplications, numSolutions)
            ' After the replications finish, the replications page is told they are complete and
            ' the post-optimization page refreshes its best solutions; the Finally then restores
            ' EXP_EDIT.
            CType(m_Explorer.Item(m_SolutionsNodeIndex).NodeForm, AddReplicationsForm).ReplicationsComplete()
            CType(m_Explorer.Item(m_PostOptNodeIndex).NodeForm, PostOptimizationForm).RefreshBestSolutions()
        Catch ex As Exception
            Call ShowException(ex)
        Finally
            Me.EnableMenusAndToolbar(ExplorerState.EXP_EDIT)
        End Try
    End Sub

End Class
