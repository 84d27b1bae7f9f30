Imports System.Text.RegularExpressions

''' <summary>
''' MDI child form on the Efficient Frontier node: one row per bound of the problem's constraint
''' with varying bounds, and for each the best objective the run found under it, with feasibility.
''' The run reports the points before the form is first shown, so the form keeps them in its table.
''' </summary>
Public Class EfficientFrontierForm
    Inherits System.Windows.Forms.Form

    Protected m_parent As ExplorerForm
    Protected m_GridData As DataTable
    Private m_Problem As ProblemDefinition
    Private m_opt As Optimization
    Private m_point As Integer

    Public Delegate Sub UpdateEF()
    Public Delegate Sub UpdateEFByIteration()

    Public Sub New(ByVal parent As ExplorerForm, ByVal problem As ProblemDefinition, ByVal opt As Optimization)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        m_parent = parent
        MdiParent = parent
        m_Problem = problem
        m_opt = opt
    End Sub

    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.EfficientFrontierFormStrings"
        End Get
    End Property

    ''' <summary>
    ''' Lists the bounds of the varying constraint (set up by the run's Setup), the list that stands
    ''' alone on one side of a comparison, as in (20, 15, 10) &lt;= [Response], and hooks the form on
    ''' the run.
    ''' </summary>
    Public Sub SetDisplays()
        Try
            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            LabelTitle.Text = rm.GetString("STR_TITLE")
            m_GridData = New DataTable("EfficientFrontier")
            m_GridData.Columns.Add(rm.GetString("STR_POINT"), GetType(Integer))
            m_GridData.Columns.Add(rm.GetString("STR_BOUND"), GetType(String))
            m_GridData.Columns.Add(rm.GetString("STR_OBJECTIVE"), GetType(Double))
            m_GridData.Columns.Add(rm.GetString("STR_FEASIBLE"), GetType(String))
            For Each c As Constraint In m_Problem.Constraints
                If c.Included AndAlso c.OptQuestConstraint Is m_Problem.VaryingBoundsConstraint Then
                    LblConstraint.Text = c.Name & ":  " & c.Expression
                    Dim bounds As Match = Regex.Match(c.Expression, "(^|[<>=])\s*\(([^(),]*(,[^(),]*)+)\)\s*($|[<>=])")
                    For Each b As String In bounds.Groups(2).Value.Split(","c)
                        m_GridData.Rows.Add(m_GridData.Rows.Count + 1, b.Trim())
                    Next
                End If
            Next
            EFGrid.DataSource = m_GridData
            Grid.ColumnAutoSize(EFGrid)
            m_opt.UpdateEF = AddressOf AddPoint
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The run's UpdateEF, called when the search under one bound is over: that bound's row gets
    ''' the best solution found.
    ''' </summary>
    Private Sub AddPoint()
        Try
            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            Dim best As COptQuestSolution = m_opt.GetBestSolution()
            m_point += 1
            If best Is Nothing Then Return
            Dim row As DataRow = m_GridData.Rows(m_point - 1)
            row.Item(2) = best.GetObjectiveValue()
            row.Item(3) = rm.GetString(IIf(m_opt.IsBestFeasible(), "STR_YES", "STR_NO"))
            Grid.ColumnAutoSize(EFGrid)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Private Sub EfficientFrontierForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Me.Size = m_parent.ChildSize
        Grid.SetGridWidth(EFGrid, Me.Width - EFGrid.Left - 8)
        Grid.SetGridHeight(EFGrid, m_GridData, Me.Height - EFGrid.Top - 8)
    End Sub
End Class
