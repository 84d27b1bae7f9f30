Imports QualaVan.OptQuestNET

Public Class ArenaExplorerForm
	Inherits ExplorerForm

	Public Sub New()
		MyBase.New()

	End Sub

	''' <summary>
	''' Windows Forms needs a single-threaded apartment on the UI thread for dialogs, clipboard and
	''' drag-and-drop.
	''' </summary>
	<STAThread()> _
	Public Overloads Shared Sub Main()
		' Runs the project's default instance of this form, not a separately constructed one.
		System.Windows.Forms.Application.Run(My.Forms.ArenaExplorerForm)
	End Sub

	Protected Overrides ReadOnly Property MyStrings() As String
		Get
			Return "QualaVan.OptQuestNETApp.ArenaExplorerFormStrings"
		End Get
	End Property

	Protected Overrides ReadOnly Property CreateVariableListForm() As VariableListForm
		Get
			' The top-level list form gets an empty category, while category nodes built in
			' GetParentNode get forms carrying their category name.
			Return New ArenaVariableListForm(Me, "")
		End Get
	End Property

	Protected Overrides ReadOnly Property CreateOutputVariableListForm() As OutputVariableListForm
		Get
			Return New ArenaOutputVariableListForm(Me, "", "")
		End Get
	End Property

	Protected Overrides ReadOnly Property CreateConstraintForm() As ConstraintForm
		Get
			Return New ArenaConstraintForm(Me)
		End Get
	End Property

	Protected Overrides Function CreateObjectiveForm() As ObjectiveEditor
		Return New ArenaObjectiveEditor(Me)
	End Function

	Protected Overrides Function CreateVariableForm() As VariableForm
		Return New ArenaVariableForm(Me)
	End Function

	Protected Overrides Function CreateSolutionForm() As SolutionForm
		Return New ArenaSolutionForm(Me)
	End Function

	Protected Overrides Function CreateOneSolutionForm(ByVal solution As Integer, ByVal opt As Optimization) As DisplayOneSolutionForm
		Return New ArenaDisplayOneSolutionForm(Me, m_ProblemDefn, solution, opt)
	End Function

	Protected Overrides Function CreatePostOptimizationForm(ByVal opt As Optimization) As PostOptimizationForm
		Return New ArenaPostOptimizationForm(Me, m_ProblemDefn, opt)
	End Function

	Protected Overrides Function CreateOptionsForm() As OptionsForm
		Return New ArenaOptionsForm(Me)
	End Function

	Protected Overrides Function CreateSuggestedSolutionsForm() As SuggestedSolutionsForm
		Return New ArenaSuggestedSolutionsForm(Me)
	End Function

	Protected Overrides Function CreateSolutionEditor() As SolutionEditorForm
		Return New ArenaSolutionEditorForm(Me)
	End Function

	''' <summary>
	''' Places variables under category nodes and outputs under category then data type, creating
	''' missing nodes as needed. Any exception is shown and Nothing is returned, so callers must
	''' handle Nothing.
	''' </summary>
	Protected Overrides Function GetParentNode(ByVal obj As Object) As System.Windows.Forms.TreeNode
		Try
			If TypeOf (obj) Is DecisionVariable Then
				Dim category As String
				Dim subTree As System.Windows.Forms.TreeNodeCollection

				' find the proper category node under which to place this variable
				subTree = m_Explorer(m_VariablesNodeIndex).Node.Nodes
				category = CType(obj, DecisionVariable).SimulationVar.Category
				Dim subNode As System.Windows.Forms.TreeNode = FindSubNode(category, subTree)
				' An existing category node is reused, so each category label appears only once
				' under the variables node.
				If Not subNode Is Nothing Then Return subNode

				' new node, create and add it, and add new ExplorerNode at END of variables
				subNode = New System.Windows.Forms.TreeNode(category)
				' The tag holds the object that caused the node to be created.
				subNode.Tag = obj
				Dim eNode As New ExplorerNode
				eNode.Node = subNode
				eNode.NodeForm = New ArenaVariableListForm(Me, category)
				CType(eNode.NodeForm, VariableListForm).Variables = m_ProblemDefn.DecisionVars
				' Appending leaves earlier entries, and indices such as m_VariablesNodeIndex,
				' where they are.
				m_Explorer.Add(eNode)

				' add it to the node and to the ListView
				AddNodeAlphabetically(subNode, subTree)
				Return subNode

			ElseIf TypeOf obj Is DecisionVariableCollection Then
				Dim category As String
				Dim subTree As System.Windows.Forms.TreeNodeCollection
				Dim vars As DecisionVariableCollection = obj
				' Reads the first element, so the collection must not be empty.
				category = vars(0).SimulationVar.Category
				For Each var As DecisionVariable In vars
					If Not String.Equals(category, var.SimulationVar.Category) Then
						' Mixed categories have no common category node, so the root variables
						' node is used.
						Return m_Explorer(m_VariablesNodeIndex).Node
						' for now, punt if the category changes
					End If
				Next

				' find the proper category node under which to place this variable
				subTree = m_Explorer(m_VariablesNodeIndex).Node.Nodes
				' Unlike the single-variable branch, no node is created here, so this is Nothing
				' when the category has no node yet.
				Dim subNode As System.Windows.Forms.TreeNode = FindSubNode(category, subTree)
				Return subNode

			ElseIf TypeOf (obj) Is OutputVariable Then
				' Outputs nest two levels deep: category X with data types A and B gives Outputs >
				' X > A and Outputs > X > B.
				Dim simOutput As SimulationOutput = CType(obj, OutputVariable).SimulationOutput
				Dim subTree As System.Windows.Forms.TreeNodeCollection

				' find the proper category node under which to place this variable
				subTree = m_Explorer(m_OutputsNodeIndex).Node.Nodes
				Dim subNode As System.Windows.Forms.TreeNode = FindSubNode(simOutput.Category, subTree)

				If subNode Is Nothing Then
					' new node, create and add it, and add new ExplorerNode
					subNode = New System.Windows.Forms.TreeNode(simOutput.Category)
					subNode.Tag = obj
					Dim eNode As New ExplorerNode
					eNode.Node = subNode
					' The category-level form gets an empty data type; the data-type node below
					' gets both values.
					eNode.NodeForm = New ArenaOutputVariableListForm(Me, simOutput.Category, "")
					m_Explorer.Add(eNode)

					' add it to the node and to the ListView
					AddNodeAlphabetically(subNode, subTree)
				End If

				' find the proper datatype category node under which to place this response variable	
				subTree = subNode.Nodes
				Dim subOutNode As System.Windows.Forms.TreeNode = FindSubNode(simOutput.DataType, subTree)

				If subOutNode Is Nothing Then
					' no child node found for this datatype, create it
					subOutNode = New System.Windows.Forms.TreeNode(simOutput.DataType)
					subOutNode.Tag = obj
					Dim eNode As New ExplorerNode
					eNode.Node = subOutNode
					eNode.NodeForm = New ArenaOutputVariableListForm(Me, simOutput.Category, simOutput.DataType)
					m_Explorer.Add(eNode)

					' add it to the node and alphabetize it
					AddNodeAlphabetically(subOutNode, subTree)
				End If

				' return the node under which this response variable belongs
				Return subOutNode
			Else
				Return MyBase.GetParentNode(obj)
			End If
		Catch ex As Exception
			OptQuestEx.ShowException(ex)
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Checks only the direct children and returns the first node whose text matches exactly, case
	''' included, or Nothing.
	''' </summary>
	Protected Function FindSubNode(ByVal nodeLabel As String, ByVal subTree As System.Windows.Forms.TreeNodeCollection) As System.Windows.Forms.TreeNode
		' searches current level of tree nodes for something matching "nodeLabel"
		Try
			For Each t As System.Windows.Forms.TreeNode In subTree
				If String.Equals(nodeLabel, t.Text) Then Return t
			Next
			Return Nothing
		Catch ex As Exception
			OptQuestEx.ShowException(ex)
		End Try
		Return Nothing
	End Function

	''' <summary>
	''' Copies an array variable into the single element at (index1, index2), reusing an element
	''' already in the problem if one matches.
	''' </summary>
	Public Sub AddArrayElementVariable(ByVal theVar As DecisionVariable, ByVal index1 As Integer, ByVal index2 As Integer)
		Dim v As DecisionVariable
		Dim reallyAdd As Boolean = True
		Try
			v = m_ProblemDefn.CopyVariable(theVar)
			' Replaces the ID copied from the template with a time-based one.
			v.VarID = DateTime.Now.Ticks
			v.SimulationVar.Dim1 = index1
			v.SimulationVar.Dim2 = index2
			v.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAYELEMENT
			' Comes after the indices and element type are set, so it works from the element's
			' final position.
			v.SimulationVar.CalculateSymbolNumber()
			v.Name = v.SimulationVar.DisplayName
			v.Included = True

			' see if it's already in the Problem Definition
			For Each w As DecisionVariable In m_ProblemDefn.DecisionVars
				' The copy itself is skipped; otherwise it would always match itself.
				If Not v Is w AndAlso
					w.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAYELEMENT AndAlso
					w.SimulationVar.Equals(v.SimulationVar) Then
					' already in the problem definition, get rid of the new variable and use the old one
					m_ProblemDefn.DeleteVariable(v)
					v = w
					reallyAdd = False
					Exit For
				End If
			Next

			' Only a new element is added to the tree; an existing one is already there.
			If reallyAdd Then
				AddObjectToTree(v)
			End If
			AddObjectToListView(v)
		Catch ex As Exception
			OptQuestEx.ShowException(ex)
		End Try
	End Sub

	''' <summary>
	''' Output counterpart: never touches the tree, and looks for duplicates only among outputs
	''' whose ResponseType is OUTPUT.
	''' </summary>
	Public Sub AddArrayElementOutputVariable(ByVal theVar As OutputVariable, ByVal index1 As Integer, ByVal index2 As Integer)
		Dim v As OutputVariable
		Dim reallyAdd As Boolean = True
		Try
			v = m_ProblemDefn.CopyOutputVariable(theVar)
			v.SimulationOutput.Dim1 = index1
			v.SimulationOutput.Dim2 = index2
			v.SimulationOutput.ArrayType = SimulationOutput.ArenaOutElementType.ARRAYELEMENT
			' The element's own symbol, numbered from the array's first as a control element's is.
			v.SimulationOutput.SymbolNumber = v.SimulationOutput.StartIndex + v.SimulationOutput.Dim1UpperLimit * Math.Max(index2 - 1, 0) + index1 - 1
			v.Name = v.SimulationOutput.DisplayName
			v.Included = True

			' see if it's already in the Problem Definition
			For Each w As OutputVariable In m_ProblemDefn.OutputVars
				If v IsNot w AndAlso
					w.SimulationOutput.ResponseType = SimulationOutput.SimulationOutputType.OUTPUT AndAlso
					w.SimulationOutput.Equals(v.SimulationOutput) Then
					m_ProblemDefn.DeleteOutputVariable(v)
					reallyAdd = False
					v = w
					Exit For
				End If
			Next
			' Receives either the new copy or the existing match.
			AddObjectToListView(v)
		Catch ex As Exception
			OptQuestEx.ShowException(ex)
		End Try
	End Sub

End Class
