Imports System.Resources

''' <summary>
''' Base of the two refine forms that take the Optimization node's place while the best solutions
''' get more replications: a grid of those solutions (rank when the refining began, iteration,
''' replications so far, objective mean, standard deviation) and a status line.
''' </summary>
Public MustInherit Class RefineProgressForm
    Inherits System.Windows.Forms.Form

    Protected m_parent As ExplorerForm
    Protected m_opt As Optimization
    Protected m_GridData As DataTable

    Protected Sub New(ByVal parent As ExplorerForm, ByVal opt As Optimization, ByVal numSolutions As Integer)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_parent = parent
        MdiParent = parent
        m_opt = opt
        Try
            Dim rm As New ResourceManager(MyStrings, Me.GetType().Assembly)
            LabelTitle.Text = rm.GetString("STR_TITLE")
            m_GridData = New DataTable("RefinedSolutions")
            m_GridData.Columns.Add(rm.GetString("STR_RANK"), GetType(Integer))
            m_GridData.Columns.Add(rm.GetString("STR_ITERATION"), GetType(Integer))
            m_GridData.Columns.Add(rm.GetString("STR_REPLICATIONS"), GetType(Integer))
            m_GridData.Columns.Add(rm.GetString("STR_OBJECTIVE"), GetType(Double))
            m_GridData.Columns.Add(rm.GetString("STR_STDDEV"), GetType(Double))
            For rank As Integer = 1 To numSolutions
                Dim sol As COptQuestSolution = opt.GetNthBestSolution(rank)
                If sol Is Nothing Then Exit For
                FillRow(m_GridData.Rows.Add(rank, sol.GetIteration()), sol)
            Next
            RefineGrid.DataSource = m_GridData
            Grid.ColumnAutoSize(RefineGrid)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Protected MustOverride ReadOnly Property MyStrings() As String

    Private Sub FillRow(ByVal row As DataRow, ByVal sol As COptQuestSolution)
        row.Item(2) = sol.GetReplication()
        row.Item(3) = sol.GetObjectiveValue()
        row.Item(4) = sol.GetReplicationStandardDeviation()
    End Sub

    ''' <summary>
    ''' The run's display routine, called after each replication: the current solution's row shows
    ''' its replications so far.
    ''' </summary>
    Protected Sub DisplayReplication()
        Try
            Dim rm As New ResourceManager(MyStrings, Me.GetType().Assembly)
            Dim cur As COptQuestSolution = m_opt.GetCurrentSolution()
            For Each row As DataRow In m_GridData.Rows
                If CInt(row.Item(1)) = cur.GetIteration() Then FillRow(row, cur)
            Next
            LblStatus.Text = String.Format(rm.GetString("STR_RUNNING"), cur.GetIteration(), cur.GetReplication())
            Update()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the end of the refining and the best solution it leaves.
    ''' </summary>
    Protected Sub DisplayComplete()
        Try
            Dim rm As New ResourceManager(MyStrings, Me.GetType().Assembly)
            Dim best As COptQuestSolution = m_opt.GetBestSolution()
            LblStatus.Text = String.Format(rm.GetString("STR_COMPLETE"), best.GetIteration(), best.GetObjectiveValue())
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Sub ResizeForm(ByVal size As Size)
        Me.Size = size
        Grid.SetGridWidth(RefineGrid, Me.Width - RefineGrid.Left - 8)
        Grid.SetGridHeight(RefineGrid, m_GridData, Me.Height - RefineGrid.Top - 8)
    End Sub

    Private Sub RefineProgressForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ResizeForm(m_parent.ChildSize)
    End Sub

    Public Sub Print()
        Try
            Grid.PrintGrid(RefineGrid, m_parent.CurrentFile)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
End Class
