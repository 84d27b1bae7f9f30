''' <summary>
''' MDI child form under the Best Solutions node showing one ranked solution: its objective, the
''' values of the included decision variables and output variables, and each included
''' constraint's feasibility.
''' </summary>
Public Class DisplayOneSolutionForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' The explorer that owns this MDI child. It supplies the child size, the current file name for
    ''' printing, and the close action.
    ''' </summary>
    Protected m_parent As ExplorerForm
    ''' <summary>
    ''' Holds the shown rows. It stays a field because ResizeForm sizes the grid's height from it.
    ''' </summary>
    Protected m_GridData As DataTable

    Public Sub New(ByVal parent As ExplorerForm, ByVal problem As ProblemDefinition, ByVal solution As Integer, ByVal opt As Optimization)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_parent = parent
        MdiParent = parent
        ' The solution argument is a rank. GetNthBestSolution turns it into the solution, and
        ' FillForm also receives it to print the rank in the title.
        FillForm(problem, solution, opt.GetNthBestSolution(solution))
    End Sub

    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.DisplayOneSolutionFormStrings"
        End Get
    End Property

    Private Sub FillForm(ByVal problem As ProblemDefinition, ByVal rank As Integer, ByVal sol As COptQuestSolution)
        Try
            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            ' Every column is a string. This lets numbers and localized feasibility words share
            ' the Value column.
            m_GridData = New DataTable("Solution")
            m_GridData.Columns.Add(rm.GetString("STR_TYPE"), GetType(String))
            m_GridData.Columns.Add(rm.GetString("STR_NAME"), GetType(String))
            m_GridData.Columns.Add(rm.GetString("STR_VALUE"), GetType(String))

            m_GridData.Rows.Add(rm.GetString("STR_OBJECTIVE"), problem.ActiveObjective.Name, sol.GetObjectiveValue().ToString())
            For Each var As DecisionVariable In problem.DecisionVars
                If var.Included Then m_GridData.Rows.Add(rm.GetString("STR_CONTROL"), var.Name, sol.GetVariableValue(var.OptQuestVar).ToString())
            Next
            For Each resp As OutputVariable In problem.OutputVars
                If resp.Included Then m_GridData.Rows.Add(rm.GetString("STR_RESPONSE"), resp.Name, sol.GetVariableValue(resp.OptQuestVar).ToString())
            Next
            ' Starts True, so a problem with no included constraints is titled feasible. For
            ' constraints with results True, False, True, the flag goes True, False, False.
            Dim feasible As Boolean = True
            For Each c As Constraint In problem.Constraints
                If c.Included Then
                    Dim ok As Boolean = sol.IsFeasible(c.OptQuestConstraint)
                    ' IsFeasible is evaluated before this line. So once an infeasible constraint
                    ' is found, the later constraints still get their own rows.
                    feasible = feasible AndAlso ok
                    m_GridData.Rows.Add(rm.GetString("STR_CONSTRAINT"), c.Name, rm.GetString(IIf(ok, "STR_CONSFEASIBLE", "STR_CONSINFEASIBLE")))
                End If
            Next

            ' The title format receives the rank, the iteration that produced the solution, and
            ' the overall feasibility word, in that order.
            LabelTitle.Text = String.Format(rm.GetString("STR_TITLE"), rank, sol.GetIteration(), rm.GetString(IIf(feasible, "STR_FEASIBLE", "STR_INFEASIBLE")))
            SolutionGrid.DataSource = m_GridData
            Grid.ColumnAutoSize(SolutionGrid)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Sub ResizeForm(ByVal size As Size)
        Me.Size = size
        ' The width fills to the form's right edge, less 8 pixels. The height stops 8 pixels above
        ' Panel1.
        Grid.SetGridWidth(SolutionGrid, Me.Width - SolutionGrid.Left - 8)
        Grid.SetGridHeight(SolutionGrid, m_GridData, Panel1.Top - SolutionGrid.Top - 8)
    End Sub

    Private Sub DisplayOneSolutionForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ResizeForm(m_parent.ChildSize)
    End Sub

    Private Sub BtnClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles BtnClose.Click
        ' Closing goes through the explorer instead of closing the form here.
        m_parent.EndDisplayOneSolution()
    End Sub

    Public Sub Print()
        Try
            Grid.PrintGrid(SolutionGrid, m_parent.CurrentFile)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
End Class
