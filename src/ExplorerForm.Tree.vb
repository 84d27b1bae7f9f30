' Manages the explorer tree of the main form, where each tree node is paired with the form it
' shows through an ExplorerNode entry in m_Explorer. Index fields such as m_SolutionsNodeIndex,
' m_EFNodeIndex, m_PostOptNodeIndex and m_AdvOptNodeIndex point into that list, and -1 means the
' node is absent. Optimization-result nodes are added and torn down as a run progresses. Model
' objects (variables, outputs, constraints, objectives, suggested solutions) are kept in step
' between their tree nodes and their list forms, and the highlighted selection is tracked in
' m_CurrentNode. Forms come from overridable factory functions, and most methods show exceptions
' through OptQuestEx.ShowException instead of passing them on.
Option Strict Off
Option Explicit On

Imports VB = Microsoft.VisualBasic
Imports QualaVan.OptQuestNETApp.Framework
Imports C1.Win.C1TrueDBGrid

Partial Public Class ExplorerForm
    Inherits System.Windows.Forms.Form




#Region " Optimization Menu Items "
    ''' <summary>
    ''' Runs rank-and-select on the current optimization and swaps the solutions node's form for a
    ''' rank-and-select form for the run. It needs both the solutions node and the post-optimization
    ''' node to exist, because both index fields are used without a -1 check.
    ''' </summary>
    Public Sub RunRankAndSelect(ByVal IZone As Double, ByVal probability As Double, ByVal maxReplications As Integer, ByVal numSolutions As Integer)
        Try

            ' Menus go into the optimize state for the whole run; the Finally block puts them back
            ' into edit state whether the run succeeds or throws.
            EnableMenusAndToolbar(ExplorerState.EXP_OPTIMIZE)
            m_Explorer.Item(m_SolutionsNodeIndex).NodeForm.Close()

            ' Clears the display, status and replication callbacks so the run no longer reports to
            ' the solution form that was just closed.
            m_opt.DisplaySubroutine = Nothing
            m_opt.StatusSubroutine = Nothing
            m_opt.ReplicationDisplaySubroutine = Nothing
            m_opt.RankSelectSolutionCount = numSolutions

            ' Replaces the form in place, so the tree node and its m_Explorer position stay the
            ' same; only the form shown for that node changes.
            m_Explorer.Item(m_SolutionsNodeIndex).NodeForm = CreateRankSelectForm(m_opt)

            ' Marked as not yet displayed so that the following select and UpdateExplorer treat
            ' the new form as one still to be shown.
            m_Explorer.Item(m_SolutionsNodeIndex).FormDisplayed = False
            SelectNodeInTree(m_Explorer.Item(m_SolutionsNodeIndex).Node)

            UpdateExplorer()

            ' Stops the best-solutions view from requesting more solutions while the run is in
            ' progress.
            CType(m_Explorer.Item(m_PostOptNodeIndex).NodeForm, PostOptimizationForm).DisableMoreSolutions()

            ' The call returns only after the run ends, so the completion and refresh calls below
            ' see its final results.
            m_opt.RunRankAndSelect(IZone, probability, maxReplications, numSolutions)

            CType(m_Explorer.Item(m_SolutionsNodeIndex).NodeForm, RankAndSelectForm).RankAndSelectComplete()

            CType(m_Explorer.Item(m_PostOptNodeIndex).NodeForm, PostOptimizationForm).RefreshBestSolutions()

        Catch ex As Exception
            ' A failure anywhere skips the completion and refresh calls, leaving the
            ' rank-and-select form in its unfinished state.
            OptQuestEx.ShowException(ex)
        Finally
            EnableMenusAndToolbar(ExplorerState.EXP_EDIT)
        End Try

    End Sub
#End Region

#Region "Explorer Node Management"

    ''' <summary>
    ''' Clears results from a previous optimization: best-solution detail nodes, the
    ''' post-optimization and advanced nodes, the solutions form and the efficient-frontier node.
    ''' The solutions tree node and its m_Explorer entry are kept, so AddOptimizationNode can reuse
    ''' them.
    ''' </summary>
    Protected Sub RemoveSolutions()
        Try

            ' An empty list, or no solutions node, means there are no results to clear.
            If m_Explorer.Count = 0 Then Exit Sub
            If m_SolutionsNodeIndex = -1 Then Exit Sub

            ' If there are solutions, remove them first
            RemoveBestSolutionsNodes()

            If m_SolutionsNodeIndex > 0 Then
                With m_Explorer.Item(m_SolutionsNodeIndex)
                    ' Only the form is closed and released; the node stays in the tree and the
                    ' caller is expected to assign a new form.
                    .NodeForm.Close()
                    .NodeForm = Nothing
                End With
            End If

            ' Unlike the solutions node, the efficient-frontier node is removed from both the tree
            ' and the list, and its index is reset so AddEfficientFrontiernNode will rebuild it.
            If m_EFNodeIndex <> -1 Then
                With m_Explorer.Item(m_EFNodeIndex)
                    .NodeForm.Close()
                    .Node.Tag = Nothing
                    .Node.Remove()
                End With
                ' RemoveAt shifts every later entry down by one, so other stored indices above
                ' m_EFNodeIndex no longer match their old positions.
                m_Explorer.RemoveAt(m_EFNodeIndex)
                m_EFNodeIndex = -1
            End If

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Removes every best-solution detail node, the post-optimization node and the advanced node,
    ''' finding entries by the type of their form rather than by stored index.
    ''' </summary>
    Protected Sub RemoveBestSolutionsNodes()
        Try

            If m_Explorer.Count = 0 Then Exit Sub

            Dim enode As ExplorerNode
            Dim ndx As Integer

            ' Solutions Nodes
            For ndx = m_Explorer.Count - 1 To 0 Step -1
                enode = m_Explorer.Item(ndx)
                ' Detail entries have no index field of their own, so the form type is the only
                ' way to find them.
                If TypeOf enode.NodeForm Is DisplayOneSolutionForm Then
                    enode.NodeForm.Close()
                    ' The tag is cleared before the tree node is removed, in both this loop and
                    ' the two below.
                    enode.Node.Tag = Nothing
                    enode.Node.Remove()
                    m_Explorer.RemoveAt(ndx)
                End If
            Next

            ' Post Optimization Analysis Node
            If m_PostOptNodeIndex <> -1 Then
                ' The loop runs only when the index says the node exists, but it removes any entry
                ' with this form type and then resets the index to -1.
                For ndx = m_Explorer.Count - 1 To 0 Step -1
                    enode = m_Explorer.Item(ndx)
                    If TypeOf enode.NodeForm Is PostOptimizationForm Then
                        enode.NodeForm.Close()
                        enode.Node.Tag = Nothing
                        enode.Node.Remove()
                        m_Explorer.RemoveAt(ndx)
                    End If
                Next
                m_PostOptNodeIndex = -1
            End If

            ' Advanced Optimization Analysis Node
            If m_AdvOptNodeIndex <> -1 Then
                ' Same backward type-based removal as above, applied to the advanced-optimization
                ' form.
                For ndx = m_Explorer.Count - 1 To 0 Step -1
                    enode = m_Explorer.Item(ndx)
                    If TypeOf enode.NodeForm Is AdvancedOptimizationForm Then
                        enode.NodeForm.Close()
                        enode.Node.Tag = Nothing
                        enode.Node.Remove()
                        m_Explorer.RemoveAt(ndx)
                    End If
                Next
                m_AdvOptNodeIndex = -1
            End If

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Prepares the solutions node for a new optimization. On first use it creates the tree node
    ''' and m_Explorer entry. Later calls clear old results through RemoveSolutions and give the
    ''' existing entry a fresh SolutionForm.
    ''' </summary>
    Protected Sub AddOptimizationNode()
        Try
            If m_SolutionsNodeIndex = -1 Then
                ' The node caption comes from the assembly's string resources under key
                ' STR_OPTIMIZATIONNODE.
                Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
                Dim tNode As New TreeNode(rm.GetString("STR_OPTIMIZATIONNODE"))
                TreeView1.Nodes.Add(tNode)
                Dim eNode As New ExplorerNode

                eNode.Node = tNode
                eNode.NodeForm = CreateSolutionForm()

                ' The position returned by Add is saved so later calls can reach this entry
                ' directly.
                m_SolutionsNodeIndex = m_Explorer.Add(eNode)
            Else
                RemoveSolutions()
                With m_Explorer.Item(m_SolutionsNodeIndex)
                    .NodeForm = CreateSolutionForm()
                End With
            End If

            ' Both branches above leave a new SolutionForm in the entry, so this block always
            ' configures and shows a fresh form.
            With m_Explorer.Item(m_SolutionsNodeIndex)
                ' The form needs the problem definition and the optimization object before it is
                ' shown.
                CType(.NodeForm, SolutionForm).OptProblem = m_ProblemDefn
                CType(.NodeForm, SolutionForm).Opt = m_opt

                .NodeForm.Show()
                .FormDisplayed = True

                ' The form is shown first and then the layout is recomputed, so the new form gets
                ' its size.
                ResizeForms()

                SelectNodeInTree(m_Explorer.Item(m_SolutionsNodeIndex).Node)
            End With

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Creates the efficient-frontier node once. If it already exists, the node is only selected
    ''' again, so repeated calls never add a second node.
    ''' </summary>
    Protected Sub AddEfficientFrontiernNode()
        Try
            'create the resource manager for the current assembly
            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)

            'If the efficient frontier has already been created exit
            If m_EFNodeIndex > -1 Then
                SelectNodeInTree(m_Explorer.Item(m_EFNodeIndex).Node)
                Return
            End If

            Dim tNode As New TreeNode(rm.GetString("STR_EFFICIENTFRONTIER"))
            tNode.Tag = Nothing
            TreeView1.Nodes.Add(tNode)
            Dim eNode As New ExplorerNode

            eNode.Node = tNode
            ' The form is built and its displays set up now, but FormDisplayed stays False and the
            ' node is not selected here.
            eNode.NodeForm = CreateEfficientFrontierForm(m_opt)
            CType(eNode.NodeForm, EfficientFrontierForm).SetDisplays()
            eNode.FormDisplayed = False

            ' The saved index is what RemoveSolutions uses later to remove this node again.
            m_EFNodeIndex = m_Explorer.Add(eNode)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Each Create function below only constructs its form with the given arguments; because they
    ''' are Overridable, a derived explorer can return a subclass instead.
    ''' </summary>
    Protected Overridable Function CreateSolutionForm() As SolutionForm
        Return New SolutionForm(Me)
    End Function
    Protected Overridable Function CreationAdditionalReplicationsForm(ByVal opt As Optimization) As AddReplicationsForm
        Return New AddReplicationsForm(Me, opt)
    End Function
    Protected Overridable Function CreateRankSelectForm(ByVal opt As Optimization) As RankAndSelectForm
        Return New RankAndSelectForm(Me, opt)
    End Function
    Protected Overridable Function CreateOneSolutionForm(ByVal solution As Integer, ByVal opt As Optimization) As DisplayOneSolutionForm
        Return New DisplayOneSolutionForm(Me, m_ProblemDefn, solution, opt)
    End Function
    Protected Overridable Function CreatePostOptimizationForm(ByVal opt As Optimization) As PostOptimizationForm
        Return New PostOptimizationForm(Me, m_ProblemDefn, opt)
    End Function
    Protected Overridable Function CreateAdvancedOptimizationForm(ByVal opt As Optimization) As AdvancedOptimizationForm
        Return New AdvancedOptimizationForm(Me, m_ProblemDefn, opt)
    End Function
    Protected Overridable Function CreateEfficientFrontierForm(ByVal opt As Optimization) As EfficientFrontierForm
        Return New EfficientFrontierForm(Me, m_ProblemDefn, opt)
    End Function

    ''' <summary>
    ''' Adds the top-level Best Solutions node for the given optimization and selects it. The node
    ''' always goes at the root of the tree, and there is no check against an existing one, so
    ''' callers are expected to have cleared old results first.
    ''' </summary>
    Protected Sub AddPostOptimizationNode(ByVal opt As Optimization)
        Dim eNode As ExplorerNode
        Try

            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
            Dim arenaNode = m_Explorer.Item(m_SolutionsNodeIndex).Node
            Dim tNode As New TreeNode(rm.GetString("STR_BESTSOLUTIONS"))
            tNode.Tag = Nothing
            TreeView1.Nodes.Add(tNode)

            eNode = New ExplorerNode

            eNode.Node = tNode
            eNode.NodeForm = CreatePostOptimizationForm(opt)
            eNode.FormDisplayed = False

            ' The saved index is the parent that AddOneSolutionDetailNode attaches detail nodes
            ' under, and it is also checked by RemoveBestSolutionsNodes.
            m_PostOptNodeIndex = m_Explorer.Add(eNode)

            SelectNodeInTree(tNode)

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the advanced-optimization node, but only when the simulation interface supports
    ''' additional replications. If the node already exists it is only reselected, so at most one
    ''' exists at a time.
    ''' </summary>
    Public Sub AddAdvancedOptimizationNode()
        Dim eNode As ExplorerNode
        Try
            If SimulationIF.SupportsAdditionalReplications = False Then
                Exit Sub
            End If

            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)

            ' Do not add node if it already exists
            If m_AdvOptNodeIndex > -1 Then
                SelectNodeInTree(m_Explorer.Item(m_AdvOptNodeIndex).Node)
                Exit Sub
            End If

            Dim tNode As New TreeNode(rm.GetString("STR_ADVOPTIMIZATION"))

            tNode.Tag = Nothing
            TreeView1.Nodes.Add(tNode)

            eNode = New ExplorerNode

            eNode.Node = tNode
            ' Built from the form-level m_opt, unlike the post-optimization node, which uses the
            ' optimization passed in.
            eNode.NodeForm = CreateAdvancedOptimizationForm(m_opt)
            eNode.FormDisplayed = False

            m_AdvOptNodeIndex = m_Explorer.Add(eNode)

            SelectNodeInTree(tNode)

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Opens the detail node for one ranked best solution under the post-optimization node. Each
    ''' child's Tag holds the solution rank, so asking for a rank that already has a node selects
    ''' that node instead of adding a duplicate.
    ''' </summary>
    Public Sub AddOneSolutionDetailNode(ByVal solution As Integer, ByVal opt As Optimization)
        Try
            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
            Dim tNode As TreeNode
            Dim subTree = m_Explorer.Item(m_PostOptNodeIndex).Node
            For Each tNode In subTree.Nodes
                ' VB converts a Tag of Nothing to 0 here, so an untagged child would match a
                ' request for solution 0.
                If CType(tNode.Tag, Integer) = solution Then
                    SelectNodeInTree(tNode)
                    Exit Sub
                End If
            Next

            Dim arenaSolution As COptQuestSolution
            Dim nodeText As String

            arenaSolution = opt.GetNthBestSolution(solution)

            ' The caption is the resource text followed by the iteration that produced the
            ' solution, e.g. rank 1 found at iteration 42 gives the resource text followed by "
            ' 42".
            nodeText = rm.GetString("STR_ONESOLUTION") + " " + arenaSolution.GetIteration.ToString

            tNode = New TreeNode(nodeText)
            tNode.Tag = solution
            subTree.Nodes.Add(tNode)
            ' The parent is expanded so the new child is visible when it is selected.
            subTree.Expand()

            Dim eNode As New ExplorerNode
            eNode.Node = tNode
            eNode.NodeForm = CreateOneSolutionForm(solution, opt)
            eNode.FormDisplayed = False
            ' The index returned by Add is not stored; RemoveBestSolutionsNodes later finds these
            ' entries by form type.
            m_Explorer.Add(eNode)
            SelectNodeInTree(eNode.Node)

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Finds the tree node whose Tag is this exact object, comparing by reference among the direct
    ''' children of the parent node that GetParentNode picks. Returns Nothing when no child matches.
    ''' </summary>
    Protected Function FindNodeInTree(ByVal obj As Object) As TreeNode
        Try

            Dim subTree = GetParentNode(obj)
            Dim kidNode As TreeNode
            For Each kidNode In subTree.Nodes
                If kidNode.Tag Is obj Then
                    Return kidNode
                End If
            Next kidNode
            Return Nothing
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Function

    ''' <summary>
    ''' Maps an object's type to the top-level node that groups it. Decision variables and
    ''' decision-variable collections share the variables node, and any other type gives Nothing.
    ''' </summary>
    Protected Overridable Function GetParentNode(ByVal obj As Object) As TreeNode
        If TypeOf obj Is DecisionVariable Then
            Return m_Explorer.Item(m_VariablesNodeIndex).Node
        ElseIf TypeOf obj Is DecisionVariableCollection Then
            Return m_Explorer.Item(m_VariablesNodeIndex).Node
        ElseIf TypeOf obj Is OutputVariable Then
            Return m_Explorer.Item(m_OutputsNodeIndex).Node
        ElseIf TypeOf obj Is Constraint Then
            Return m_Explorer.Item(m_ConstraintsNodeIndex).Node
        ElseIf TypeOf obj Is Objective Then
            Return m_Explorer.Item(m_ObjectivesNodeIndex).Node
        ElseIf TypeOf obj Is Options Then
            Return m_Explorer.Item(m_OptionsNodeIndex).Node
        ElseIf TypeOf obj Is SuggestedSolution Then
            Return m_Explorer.Item(m_SuggestionsNodeIndex).Node
        Else
            Return Nothing
        End If
    End Function

    ''' <summary>
    ''' Finds the form paired with the object's group node by a linear scan of m_Explorer. Returns
    ''' Nothing when no entry has that node.
    ''' </summary>
    Protected Overridable Function GetListViewContaining(ByVal obj As Object) As Form
        Dim eNode As ExplorerNode
        Dim subTree = GetParentNode(obj)
        For Each eNode In m_Explorer
            If eNode.Node Is subTree Then
                Return eNode.NodeForm
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Adds a tree node for a model object under its group node, keeping the children in sorted
    ''' order. The object is stored as the Tag, so FindNodeInTree can find the node again by
    ''' reference.
    ''' </summary>
    Protected Sub AddObjectToTree(ByVal obj As Object)
        Dim txt As String = ""
        Try
            If TypeOf obj Is DecisionVariable Then
                Dim d As DecisionVariable = CType(obj, DecisionVariable)
                ' A decision variable whose AllowInclude is False gets no tree node at all.
                If d.AllowInclude = True Then
                    txt = d.NodeLabel
                Else
                    Exit Sub
                End If
            ElseIf TypeOf obj Is OutputVariable Then
                ' Variables and outputs are labelled with NodeLabel; constraints, objectives and
                ' suggestions use Name.
                txt = CType(obj, OutputVariable).NodeLabel
            ElseIf TypeOf obj Is Constraint Then
                txt = CType(obj, Constraint).Name
            ElseIf TypeOf obj Is Objective Then
                txt = CType(obj, Objective).Name
            ElseIf TypeOf obj Is SuggestedSolution Then
                txt = CType(obj, SuggestedSolution).Name
            End If

            ' A type not covered above keeps the empty label.
            Dim newNode As New TreeNode(txt)
            newNode.Tag() = obj
            Dim subTree = GetParentNode(obj)
            ' Uses the same comparison as UpdateObjectInTree, so nodes added here and nodes
            ' renamed later follow one ordering.
            AddNodeAlphabetically(newNode, subTree.Nodes)

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Adds the object as a row in its list form. Decision variables and outputs go to every open
    ''' form of the matching list type. Constraints, objectives and suggestions go only to the form
    ''' paired with their group node, and are skipped when there is none.
    ''' </summary>
    Protected Sub AddObjectToListView(ByVal obj As Object)

        Try
            If TypeOf obj Is DecisionVariable Then
                Dim eNode As ExplorerNode
                For Each eNode In m_Explorer
                    If TypeOf eNode.NodeForm Is VariableListForm Then
                        CType(eNode.NodeForm, VariableListForm).AddVariableToList(CType(obj, DecisionVariable))
                    End If
                Next

            ElseIf TypeOf obj Is OutputVariable Then
                Dim eNode As ExplorerNode
                For Each eNode In m_Explorer
                    If TypeOf eNode.NodeForm Is OutputVariableListForm Then
                        CType(eNode.NodeForm, OutputVariableListForm).AddOutputVariableToList(CType(obj, OutputVariable))
                    End If
                Next
            ElseIf TypeOf obj Is Constraint Then
                Dim constrListForm = GetListViewContaining(obj)
                If constrListForm Is Nothing Then Exit Sub
                CType(constrListForm, ConstraintListForm).AddConstraintToList(CType(obj, Constraint))
            ElseIf TypeOf obj Is Objective Then
                Dim objFormList = GetListViewContaining(obj)
                If objFormList Is Nothing Then Exit Sub
                CType(objFormList, ObjectiveListForm).AddObjectiveToList(CType(obj, Objective))
            ElseIf TypeOf obj Is SuggestedSolution Then
                Dim solForm = GetListViewContaining(obj)
                If solForm Is Nothing Then Exit Sub
                CType(solForm, SuggestedSolutionsForm).AddSolutionToList(CType(obj, SuggestedSolution))
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Applies a rename to the tree and moves the node so the children stay sorted. Only
    ''' constraints, objectives and suggested solutions are handled; other types, and a name that is
    ''' unchanged, leave the tree as it is.
    ''' </summary>
    Protected Sub UpdateObjectInTree(ByVal obj As Object)
        If obj Is Nothing Then Exit Sub

        Try
            Dim newName As String
            If TypeOf obj Is Constraint Then
                newName = CType(obj, Constraint).Name
            ElseIf TypeOf obj Is Objective Then
                newName = CType(obj, Objective).Name
            ElseIf TypeOf obj Is SuggestedSolution Then
                newName = CType(obj, SuggestedSolution).Name
            Else
                Exit Sub
            End If

            Dim oldNode As TreeNode = FindNodeInTree(obj)
            If oldNode IsNot Nothing Then
                ' The comparison is case-sensitive, so a change of case alone still renames and
                ' repositions the node.
                If String.Compare(oldNode.Text, newName) <> 0 Then
                    oldNode.Text() = newName
                    Dim parentNode = GetParentNode(obj)
                    Dim idx As Integer = parentNode.Nodes.IndexOf(oldNode)

                    ' Looks for the first other child whose text sorts after the new name; the
                    ' node belongs just before it. Example with children A, C, E: renaming A (idx
                    ' 0) to D finds E at ndx 2, which is decremented to 1, and after removal C, D,
                    ' E results. Renaming E (idx 2) to B finds C at ndx 1, which needs no
                    ' adjustment.
                    For ndx As Integer = 0 To parentNode.Nodes.Count - 1
                        If ((ndx <> idx) AndAlso String.Compare(oldNode.Text, parentNode.Nodes.Item(ndx).Text) < 0) Then
                            If idx < ndx Then
                                ' New node should be located before the updated node, but it's
                                ' following it. Everything in between will shift up, so the
                                ' node goes one place earlier, where it already is when nothing
                                ' lies in between.
                                ndx -= 1
                                ' Example: renaming A to B among A, C, E finds C at ndx 1, which
                                ' drops to 0 and equals idx, so the node is already in place and
                                ' nothing moves.
                                If idx = ndx Then Exit Sub
                            End If
                            ' The flag is raised around the temporary Remove and Insert; the
                            ' Finally block also clears it if either one throws.
                            m_deletingTreeNode = True
                            parentNode.Nodes.Remove(oldNode)
                            parentNode.Nodes.Insert(ndx, oldNode)
                            m_deletingTreeNode = False
                            Exit Sub
                        End If
                    Next
                    ' To update order of node, delete then add node again at proper location
                    m_deletingTreeNode = True
                    parentNode.Nodes.Remove(oldNode)
                    parentNode.Nodes.Add(oldNode)
                    m_deletingTreeNode = False
                End If
            End If

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        Finally
            m_deletingTreeNode = False
        End Try

    End Sub

    ''' <summary>
    ''' Passes a changed object to its list form. Decision variables update every variable list
    ''' form. Output variables return without any list update. Constraints, objectives and
    ''' suggestions update only the form paired with their group node.
    ''' </summary>
    Protected Sub UpdateObjectInListView(ByVal obj As Object)
        If obj Is Nothing Then Exit Sub
        Try

            If TypeOf obj Is DecisionVariable Then
                Dim eNode As ExplorerNode
                For Each eNode In m_Explorer
                    If TypeOf eNode.NodeForm Is VariableListForm Then
                        CType(eNode.NodeForm, VariableListForm).UpdateVariableInList(CType(obj, DecisionVariable))
                    End If
                Next


            ElseIf TypeOf obj Is OutputVariable Then
                Return


            ElseIf TypeOf obj Is Constraint Then
                Dim constrListForm = GetListViewContaining(obj)
                If constrListForm Is Nothing Then Exit Sub
                CType(constrListForm, ConstraintListForm).UpdateConstraintInList(CType(obj, Constraint))

            ElseIf TypeOf obj Is Objective Then
                Dim objFormList = GetListViewContaining(obj)
                If objFormList Is Nothing Then Exit Sub
                CType(objFormList, ObjectiveListForm).UpdateObjectiveInList(CType(obj, Objective))
            ElseIf TypeOf obj Is SuggestedSolution Then
                Dim solForm = GetListViewContaining(obj)
                If solForm Is Nothing Then Exit Sub
                CType(solForm, SuggestedSolutionsForm).UpdateSolutionInList(CType(obj, SuggestedSolution))

            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Removes the tree node for a deleted constraint, objective or suggestion. Decision variables
    ''' and outputs keep their tree nodes. The flag is set before the type checks, and the Finally
    ''' block clears it even on the early exits.
    ''' </summary>
    Protected Sub DeleteObjectFromTree(ByVal obj As Object)
        Try

            m_deletingTreeNode = True

            If TypeOf obj Is DecisionVariable Then
                Exit Sub
            ElseIf TypeOf obj Is OutputVariable Then
                Exit Sub
            End If

            Dim oldNode = FindNodeInTree(obj)
            If oldNode IsNot Nothing Then
                ' The tag is dropped before removal so the detached node no longer refers to the
                ' deleted object.
                oldNode.Tag = Nothing
                oldNode.Remove()
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        Finally
            m_deletingTreeNode = False
        End Try

    End Sub

    ''' <summary>
    ''' Removes a deleted constraint, objective or suggestion from its list form. Variables and
    ''' outputs are left in their lists, and nothing happens when no paired form exists.
    ''' </summary>
    Protected Sub DeleteObjectFromListView(ByVal obj As Object)
        Try
            Dim listForm = GetListViewContaining(obj)
            If listForm Is Nothing Then Exit Sub
            If TypeOf obj Is DecisionVariable Then

                Exit Sub
            ElseIf TypeOf obj Is OutputVariable Then

                Exit Sub
            End If
            If TypeOf obj Is Constraint Then
                CType(listForm, ConstraintListForm).DeleteConstraint(CType(obj, Constraint))
            ElseIf TypeOf obj Is Objective Then
                CType(listForm, ObjectiveListForm).DeleteObjective(CType(obj, Objective))
            ElseIf TypeOf obj Is SuggestedSolution Then
                CType(listForm, SuggestedSolutionsForm).DeleteSuggestedSolution(CType(obj, SuggestedSolution))
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Makes a node the current selection and keeps one highlighted node: the previous one goes
    ''' back to white and the new one turns light gray. Nothing is ignored, and selecting the
    ''' current node again is a no-op.
    ''' </summary>
    Protected Sub SelectNodeInTree(ByVal node As TreeNode)
        Try

            If node Is Nothing Then Exit Sub
            If m_CurrentNode Is node Then Exit Sub ' Already selected, so just exit

            If m_CurrentNode IsNot Nothing Then
                m_CurrentNode.BackColor = System.Drawing.Color.White
            End If

            ' m_CurrentNode is updated before SelectedNode is assigned, so any selection handler
            ' that runs during that assignment already sees the new node.
            m_CurrentNode = node
            TreeView1.SelectedNode = m_CurrentNode
            TreeView1.SelectedNode.BackColor = System.Drawing.Color.LightGray
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Inserts the node before the first existing node whose text sorts after it, or appends it at
    ''' the end. Equal texts go after the existing ones, e.g. adding B to A, B, C places it between
    ''' B and C.
    ''' </summary>
    Protected Sub AddNodeAlphabetically(ByVal newNode As TreeNode, ByVal subTree As TreeNodeCollection)
        Try
            Dim tNode As TreeNode
            For Each tNode In subTree
                If String.Compare(newNode.Text, tNode.Text) < 0 Then
                    ' The collection is changed inside the For Each, which is only safe because
                    ' the method returns at once and does not continue the loop.
                    subTree.Insert(tNode.Index, newNode)
                    Return
                End If
            Next
            subTree.Add(newNode)

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
    ''' <summary>
    ''' Saves edits in the active MDI child and then refreshes the tree and list views for the
    ''' edited object. Include changes are saved first for any kind of form. Returns Yes for forms
    ''' that have no editor, and also for the options form, whose save gives no result.
    ''' </summary>
    Protected Function SaveEditorChanges(Optional ByVal closeForm As Boolean = True) As System.Windows.Forms.DialogResult
        Dim result As System.Windows.Forms.DialogResult = System.Windows.Forms.DialogResult.Yes

        Dim f = ActiveMdiChild
        result = System.Windows.Forms.DialogResult.Yes
        Call SaveIncludeChanges()


        If TypeOf f Is VariableForm Then
            result = CType(f, VariableForm).SaveEditorChanges()
        ElseIf TypeOf f Is ConstraintForm Then
            result = CType(f, ConstraintForm).SaveEditorChanges()
        ElseIf TypeOf f Is OptionsForm Then
            CType(f, OptionsForm).SaveOptions()
        ElseIf TypeOf f Is SolutionEditorForm Then
            result = CType(f, SolutionEditorForm).SaveEditorChanges()
        Else
            ' Any other active form skips the tree and list refresh.
            Return result
        End If

        ' Update tree to reflect changes.
        If result = Windows.Forms.DialogResult.Cancel Then Return result

        Dim decnVar As DecisionVariable
        ' With closeForm False the tree and list views are left as they are.
        If closeForm Then
            If m_currentEditorObject Is Nothing = False Then

                If TypeOf m_currentEditorObject Is DecisionVariableCollection Then
                    ' A collection edit refreshes each variable. UpdateObjectInTree ignores
                    ' decision variables, so in practice only the variable list forms change.
                    For Each decnVar In CType(m_currentEditorObject, DecisionVariableCollection)
                        UpdateObjectInTree(decnVar)
                        UpdateObjectInListView(decnVar)
                    Next
                Else
                    UpdateObjectInTree(m_currentEditorObject)
                    UpdateObjectInListView(m_currentEditorObject)
                End If
            End If
        End If
        Return result
    End Function

    ''' <summary>
    ''' Saves include flags from whichever list form is active. Only a variable or output list that
    ''' reports a change triggers revalidation of the whole problem; constraint, objective and
    ''' suggestion lists are saved without it.
    ''' </summary>
    Public Sub SaveIncludeChanges()
        Dim f = ActiveMdiChild
        Dim variableIncludesChanged = False
        Dim outputIncludesChanged = False
        If TypeOf f Is VariableListForm Then
            variableIncludesChanged = CType(f, VariableListForm).UpdateIncludes() ' If the include flags have been updated then the cost or benefit expression could be in error.
        ElseIf TypeOf f Is OutputVariableListForm Then
            outputIncludesChanged = CType(f, OutputVariableListForm).UpdateIncludes() ' If the include flags have been updated then an objective may point to an included variable.
        ElseIf TypeOf f Is ConstraintListForm Then
            CType(f, ConstraintListForm).UpdateIncludes()
        ElseIf TypeOf f Is ObjectiveListForm Then
            CType(f, ObjectiveListForm).UpdateIncludes()
        ElseIf TypeOf f Is SuggestedSolutionsForm Then
            CType(f, SuggestedSolutionsForm).UpdateIncludes()

        End If
        If variableIncludesChanged OrElse outputIncludesChanged Then
            ' An included variable was included or excluded from the model, so the objective expressions
            ' may be affected.  Revalidate.
            m_ProblemDefn.ValidateProblem()

        End If

    End Sub

#End Region

    ''' <summary>
    ''' Makes a right-click select the node under the cursor, and the explorer is then updated.
    ''' Clicking empty space gives Nothing, which SelectNodeInTree ignores, but UpdateExplorer still
    ''' runs.
    ''' </summary>
    Protected Sub TreeView1_MouseDown(ByVal sender As Object, _
                       ByVal e As System.Windows.Forms.MouseEventArgs) _
               Handles TreeView1.MouseDown
        ' Check to see if the RIGHT MOUSE button was pressed.
        If e.Button = Windows.Forms.MouseButtons.Right Then

            ' Select the clicked node.
            Dim tn As TreeNode
            tn = TreeView1.GetNodeAt(e.X, e.Y)
            SelectNodeInTree(tn)
            UpdateExplorer()
        End If
    End Sub

End Class
