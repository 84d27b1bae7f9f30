''' <summary>
''' MDI child form on the Optimization node that follows a run: its state, the solutions done, the
''' current one, the best objective so far, and a grid of each solution that improved the best
''' (newest first: iteration, objective, then one column per included decision variable).
''' </summary>
Public Class SolutionForm
    Inherits System.Windows.Forms.Form

    Protected m_parent As ExplorerForm
    Protected m_GridData As DataTable
    Private m_opt As Optimization
    Public OptProblem As ProblemDefinition

    Public Delegate Sub UpdateDisplay()
    Public Delegate Sub UpdateStatus()

    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_parent = parent
        MdiParent = parent
    End Sub

    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.SolutionFormStrings"
        End Get
    End Property

    ''' <summary>
    ''' Setting the run hooks this form's displays to it and builds the grid's columns from the
    ''' problem's included decision variables, so OptProblem must be set first.
    ''' </summary>
    Public WriteOnly Property Opt() As Optimization
        Set(ByVal Value As Optimization)
            m_opt = Value
            m_opt.DisplaySubroutine = AddressOf DisplaySolution
            m_opt.StatusSubroutine = AddressOf DisplayStatus
            CreateDataTable()
        End Set
    End Property

    Private Sub CreateDataTable()
        Try
            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            LabelTitle.Text = rm.GetString("STR_TITLE")
            LblStatus.Text = rm.GetString("STR_STATUS")
            LblIterations.Text = rm.GetString("STR_ITERATIONS")
            LblCurrent.Text = rm.GetString("STR_CURRENT")
            LblReplication.Text = rm.GetString("STR_REPLICATION")
            LblBest.Text = rm.GetString("STR_BEST")
            LblFeasible.Text = rm.GetString("STR_BESTFEASIBLE")
            BestGrid.Caption = rm.GetString("STR_GRIDCAPTION")

            m_GridData = New DataTable("ImprovedSolutions")
            m_GridData.Columns.Add(rm.GetString("STR_ITERATION"), GetType(Integer))
            m_GridData.Columns.Add(rm.GetString("STR_OBJECTIVE"), GetType(Double))
            For Each var As DecisionVariable In OptProblem.DecisionVars
                If var.Included Then m_GridData.Columns.Add(var.Name, GetType(Double))
            Next
            BestGrid.DataSource = m_GridData
            Grid.ColumnAutoSize(BestGrid)
            DisplayStatus()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The run's StatusSubroutine. Once the run is complete the state shows the engine's
    ''' termination text, or that the user stopped it.
    ''' </summary>
    Private Sub DisplayStatus()
        Try
            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            Dim cur As COptQuestSolution = m_opt.GetCurrentSolution()
            Dim best As COptQuestSolution = m_opt.GetBestSolution()

            TextStatus.Text = rm.GetString("STR_" & m_opt.OptimizationState.ToString())
            If m_opt.OptimizationState = Optimization.OptState.OPT_COMPLETE Then
                If m_opt.UserStoppedOpt Then TextStatus.Text = rm.GetString("STR_STOPPED")
                If m_opt.TerminationText <> "" Then TextStatus.Text = m_opt.TerminationText
            End If
            TextIterations.Text = Math.Max(0, m_opt.GetNumberofCompletedIterations()).ToString()
            If Not cur Is Nothing Then
                TextCurrent.Text = cur.GetIteration().ToString()
                TextReplication.Text = cur.GetReplication().ToString()
            End If
            If Not best Is Nothing Then
                TextBest.Text = best.GetObjectiveValue().ToString()
                TextFeasible.Text = rm.GetString(IIf(m_opt.IsBestFeasible(), "STR_FEASIBLE", "STR_INFEASIBLE"))
            End If
            Update()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The run's DisplaySubroutine, called once per finished solution: a solution that is now the
    ''' best gets a row at the top of the grid.
    ''' </summary>
    Private Sub DisplaySolution()
        DisplayStatus()
        Try
            Dim cur As COptQuestSolution = m_opt.GetCurrentSolution()
            If m_opt.GetBestSolution().GetIteration() <> cur.GetIteration() Then Return

            Dim row As DataRow = m_GridData.NewRow
            row.Item(0) = cur.GetIteration()
            row.Item(1) = cur.GetObjectiveValue()
            Dim col As Integer = 2
            For Each var As DecisionVariable In OptProblem.DecisionVars
                If var.Included Then
                    row.Item(col) = cur.GetVariableValue(var.OptQuestVar)
                    col += 1
                End If
            Next
            m_GridData.Rows.InsertAt(row, 0)
            Grid.ColumnAutoSize(BestGrid)
            ResizeGrid()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Sub ResizeForm(ByVal size As Size)
        Me.Size = size
        ResizeGrid()
    End Sub

    Private Sub ResizeGrid()
        Grid.SetGridWidth(BestGrid, Me.Width - BestGrid.Left - 8)
        Grid.SetGridHeight(BestGrid, m_GridData, Me.Height - BestGrid.Top - 8)
    End Sub

    Private Sub SolutionForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ResizeForm(m_parent.ChildSize)
    End Sub

    Public Sub Print()
        Try
            Grid.PrintGrid(BestGrid, m_parent.CurrentFile)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
End Class
