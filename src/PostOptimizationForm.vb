''' <summary>
''' MDI child form on the Best Solutions node: the best solutions of the run, ranked (rank,
''' iteration, objective, feasible, then one column per included decision variable), with buttons
''' to open one solution's details, keep one as a suggested solution, refine the solutions and run
''' more iterations.
''' </summary>
Public Class PostOptimizationForm
    Inherits System.Windows.Forms.Form

    Private Const NUMROWS As Integer = 25
    Protected m_parent As ExplorerForm
    Protected m_GridData As DataTable
    Private m_Problem As ProblemDefinition
    Private m_opt As Optimization

    Public Sub New(ByVal parent As ExplorerForm, ByVal problem As ProblemDefinition, ByVal opt As Optimization)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_parent = parent
        MdiParent = parent
        m_Problem = problem
        m_opt = opt
        RefreshBestSolutions()
    End Sub

    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.PostOptimizationFormStrings"
        End Get
    End Property

    Protected Overridable Sub InitForm()
        Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
        LabelTitle.Text = rm.GetString("STR_TITLE")
        LblMore.Text = rm.GetString("STR_MORE")
    End Sub

    ''' <summary>
    ''' Lists the best NUMROWS solutions again, as ranked now (after additional replications or
    ''' rank and select the order can change).
    ''' </summary>
    Public Sub RefreshBestSolutions()
        Try
            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            m_GridData = New DataTable("BestSolutions")
            m_GridData.Columns.Add(rm.GetString("STR_RANK"), GetType(Integer))
            m_GridData.Columns.Add(rm.GetString("STR_ITERATION"), GetType(Integer))
            m_GridData.Columns.Add(rm.GetString("STR_OBJECTIVE"), GetType(Double))
            m_GridData.Columns.Add(rm.GetString("STR_FEASIBLE"), GetType(String))
            For Each var As DecisionVariable In m_Problem.DecisionVars
                If var.Included Then m_GridData.Columns.Add(var.Name, GetType(Double))
            Next

            For rank As Integer = 1 To NUMROWS
                Dim sol As COptQuestSolution = m_opt.GetNthBestSolution(rank)
                If sol Is Nothing Then Exit For
                Dim feasible As Boolean = True
                For Each c As Constraint In m_Problem.Constraints
                    If c.Included AndAlso Not sol.IsFeasible(c.OptQuestConstraint) Then feasible = False
                Next
                Dim row As DataRow = m_GridData.NewRow
                row.Item(0) = rank
                row.Item(1) = sol.GetIteration()
                row.Item(2) = sol.GetObjectiveValue()
                row.Item(3) = rm.GetString(IIf(feasible, "STR_YES", "STR_NO"))
                Dim col As Integer = 4
                For Each var As DecisionVariable In m_Problem.DecisionVars
                    If var.Included Then
                        row.Item(col) = sol.GetVariableValue(var.OptQuestVar)
                        col += 1
                    End If
                Next
                m_GridData.Rows.Add(row)
            Next

            BestGrid.DataSource = m_GridData
            Grid.ColumnAutoSize(BestGrid)
            ResizeGrid()
            Dim any As Boolean = m_GridData.Rows.Count > 0
            BtnDetails.Enabled = any
            BtnAddSuggested.Enabled = any
            BtnUpdateModel.Enabled = any
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Once the solutions are refined the search cannot be continued.
    ''' </summary>
    Public Sub DisableMoreSolutions()
        NumMore.Enabled = False
        BtnMore.Enabled = False
    End Sub

    Public Sub ResizeForm(ByVal size As Size)
        Me.Size = size
        ResizeGrid()
    End Sub

    Private Sub ResizeGrid()
        Grid.SetGridWidth(BestGrid, Me.Width - BestGrid.Left - 8)
        Grid.SetGridHeight(BestGrid, m_GridData, Panel1.Top - BestGrid.Top - 8)
    End Sub

    Private Sub PostOptimizationForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        InitForm()
        ResizeForm(m_parent.ChildSize)
    End Sub

    ''' <summary>
    ''' The rank of the grid's current row (the grid may be sorted by another column).
    ''' </summary>
    Private Function SelectedRank() As Integer
        Return CInt(BestGrid.Columns.Item(0).CellValue(Math.Max(0, BestGrid.Row)))
    End Function

    Private Sub BtnDetails_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnDetails.Click
        m_parent.AddOneSolutionDetailNode(SelectedRank(), m_opt)
    End Sub

    Private Sub BestGrid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles BestGrid.DoubleClick
        If m_GridData.Rows.Count > 0 Then BtnDetails_Click(sender, e)
    End Sub

    Private Sub BtnAddSuggested_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnAddSuggested.Click
        Try
            Dim sol As COptQuestSolution = m_opt.GetNthBestSolution(SelectedRank())
            Dim suggested As SuggestedSolution = m_Problem.AddSuggestedSolution()
            For Each var As DecisionVariable In m_Problem.DecisionVars
                If var.Included Then suggested.SetValue(var, sol.GetVariableValue(var.OptQuestVar))
            Next
            suggested.ValidBounds()
            suggested.Modified = True
            m_parent.AddSuggestedSolutionFromOptimization(suggested)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Private Sub BtnUpdateModel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnUpdateModel.Click
        m_opt.WriteNthSolutionToModel(SelectedRank())
    End Sub

    Private Sub BtnRefine_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnRefine.Click
        m_parent.AddAdvancedOptimizationNode()
    End Sub

    ''' <summary>
    ''' The main window closes this form and lists the best solutions anew after the run.
    ''' </summary>
    Private Sub BtnMore_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnMore.Click
        m_parent.RunMoreIterations(CInt(OptionsForm.TypedValue(NumMore)))
    End Sub

    Public Sub Print()
        Try
            Grid.PrintGrid(BestGrid, m_parent.CurrentFile)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
End Class
