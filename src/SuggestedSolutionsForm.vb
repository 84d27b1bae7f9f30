''' <summary>
''' MDI child form listing the suggested solutions in a grid bound to m_GridData: include box, name,
''' feasibility, a hidden tag column holding the SuggestedSolution, then one value column per
''' included decision variable of the problem.
''' </summary>
Public Class SuggestedSolutionsForm
    Inherits System.Windows.Forms.Form

    Protected m_Problem As ProblemDefinition
    Protected m_GridData As DataTable
    Protected m_VarKey As String = ""

    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        MdiParent = parent
    End Sub

    ' Column indices, in the order CreateSolutionDataTable adds the columns; the value columns follow.
    Protected Const IncludeColumn As Integer = 0
    Protected Const NameColumn As Integer = 1
    Protected Const FeasibleColumn As Integer = 2
    Protected Const TagColumn As Integer = 3

    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.SuggestedSolutionsFormStrings"
        End Get
    End Property
    Protected ReadOnly Property MaxGridHeight() As Integer
        Get
            Return Panel1.Location.Y - SolutionListGrid.Top - 8
        End Get
    End Property
    Protected ReadOnly Property MaxGridWidth() As Integer
        Get
            Return Me.Width - SolutionListGrid.Left - 8
        End Get
    End Property

    ''' <summary>
    ''' Setting the problem builds the grid's columns from its included decision variables.
    ''' </summary>
    Public Property Problem() As ProblemDefinition
        Get
            Return m_Problem
        End Get
        Set(ByVal Value As ProblemDefinition)
            m_Problem = Value
            CreateSolutionDataTable()
        End Set
    End Property

    ''' <summary>
    ''' The included variables shown as value columns, in problem order.
    ''' </summary>
    Protected Function IncludedVars() As ArrayList
        Dim vars As New ArrayList
        For Each var As DecisionVariable In m_Problem.DecisionVars
            If var.Included Then vars.Add(var)
        Next
        Return vars
    End Function

    Private Function VarKey() As String
        Dim key As String = ""
        For Each var As DecisionVariable In IncludedVars()
            key &= var.VarID & "," & var.Name & ";"
        Next
        Return key
    End Function

    ''' <summary>
    ''' Builds a new table for the current set of included variables; rows already listed are kept,
    ''' with their include boxes saved to the solutions first.
    ''' </summary>
    Protected Sub CreateSolutionDataTable()
        Try
            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            Dim sols As New ArrayList

            If Not m_GridData Is Nothing Then
                UpdateIncludes()
                For Each row As DataRow In m_GridData.Rows
                    sols.Add(row.Item(TagColumn))
                Next
            End If

            m_GridData = New DataTable("SuggestedSolutionList")
            m_GridData.Columns.Add(rm.GetString("STR_INCLUDED"), GetType(Boolean))
            m_GridData.Columns.Add(rm.GetString("STR_NAME"), GetType(String))
            m_GridData.Columns.Add(rm.GetString("STR_FEASIBILITY"), GetType(String))
            m_GridData.Columns.Add("Internal Tag", GetType(Object))
            For Each var As DecisionVariable In IncludedVars()
                m_GridData.Columns.Add(var.Name, GetType(Double))
            Next
            m_VarKey = VarKey()

            For Each sol As SuggestedSolution In sols
                AddRow(sol)
            Next

            SolutionListGrid.DataSource = m_GridData

            SolutionListGrid.Columns.Item(IncludeColumn).ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.CheckBox
            SolutionListGrid.Splits(0).DisplayColumns(TagColumn).Visible = False
            SolutionListGrid.Columns.Item(NameColumn).SortDirection = C1.Win.C1TrueDBGrid.SortDirEnum.Ascending

            ' Every cell but the include box is coloured for an invalid solution.
            Dim col As Integer
            For col = 1 To SolutionListGrid.Columns.Count - 1
                SolutionListGrid.Splits(0).DisplayColumns(col).FetchStyle = True
            Next

            Grid.ColumnAutoSize(SolutionListGrid)
            ResizeGrid()
            EnableButtons()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Protected Sub FillRow(ByVal row As DataRow, ByVal sol As SuggestedSolution)
        Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)

        Try
            row.Item(IncludeColumn) = sol.Included
            row.Item(NameColumn) = sol.Name
            row.Item(FeasibleColumn) = rm.GetString("STR_" & sol.ConstraintFeasible.ToString())
            row.Item(TagColumn) = sol
            Dim col As Integer = TagColumn + 1
            For Each var As DecisionVariable In IncludedVars()
                row.Item(col) = sol.GetValue(var.VarID)
                col += 1
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Private Sub AddRow(ByVal sol As SuggestedSolution)
        Dim newRow As DataRow = m_GridData.NewRow
        FillRow(newRow, sol)
        m_GridData.Rows.Add(newRow)
    End Sub

    Public Sub ResizeForm(ByVal size As System.Drawing.Size)
        Me.Size = size
        ResizeGrid()
    End Sub

    Private Sub ResizeGrid()
        Grid.SetGridWidth(SolutionListGrid, MaxGridWidth)
        Grid.SetGridHeight(SolutionListGrid, m_GridData, MaxGridHeight)
    End Sub

    Public Sub AddSolutionToList(ByVal sol As SuggestedSolution)
        Try
            ' A table built for other included controls is rebuilt first, as Activated does.
            If VarKey() <> m_VarKey Then CreateSolutionDataTable()
            AddRow(sol)
            Grid.ColumnAutoSize(SolutionListGrid)
            ResizeGrid()
            EnableButtons()
            SetErrorProvider()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Matches by reference; returns Nothing when the solution is not listed.
    ''' </summary>
    Private Function FindSolutionInGrid(ByVal sol As SuggestedSolution) As DataRow
        For Each row As DataRow In m_GridData.Rows
            If row.Item(TagColumn) Is sol Then Return row
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' A solution that is not in the grid is ignored.
    ''' </summary>
    Public Sub UpdateSolutionInList(ByVal sol As SuggestedSolution)
        If VarKey() <> m_VarKey Then CreateSolutionDataTable()
        Dim row As DataRow = FindSolutionInGrid(sol)
        If Not row Is Nothing Then
            FillRow(row, sol)
            Grid.ColumnAutoSize(SolutionListGrid)
            ResizeGrid()
            SetErrorProvider()
        End If
    End Sub

    ''' <summary>
    ''' Shows the solution, adding its row when it is not listed (a deleted solution put back).
    ''' </summary>
    Public Sub UpdateSolution(ByVal sol As SuggestedSolution)
        If FindSolutionInGrid(sol) Is Nothing Then
            AddSolutionToList(sol)
        Else
            UpdateSolutionInList(sol)
        End If
    End Sub

    ''' <summary>
    ''' Rows are never accepted, so Delete takes the row out of Rows.
    ''' </summary>
    Public Sub DeleteSuggestedSolution(ByVal sol As SuggestedSolution)
        Dim row As DataRow = FindSolutionInGrid(sol)
        If Not row Is Nothing Then row.Delete()
        SetErrorProvider()
        EnableButtons()
        ResizeGrid()
    End Sub

    ''' <summary>
    ''' Grid checkbox changes reach the solutions only when this runs.
    ''' </summary>
    Public Sub UpdateIncludes()
        For Each row As DataRow In m_GridData.Rows
            CType(row.Item(TagColumn), SuggestedSolution).Included = System.Convert.ToBoolean(row.Item(IncludeColumn))
        Next
    End Sub

    Private Function SelectedSolution() As SuggestedSolution
        Return SolutionListGrid.Columns.Item(TagColumn).CellValue(SolutionListGrid.Row)
    End Function

    Private Sub SuggestedSolutionsForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
        LabelTitle.Text = rm.GetString("STR_TITLE")
        EnableButtons()
        Dim parent As ExplorerForm = MdiParent
        ResizeForm(parent.ChildSize)
    End Sub

    Private Sub AddBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddBtn.Click
        Dim parent As ExplorerForm = MdiParent
        parent.AddNewSuggestedSolution()
    End Sub

    Private Sub ModifyBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModifyBtn.Click
        Dim parent As ExplorerForm = MdiParent
        parent.EditSuggestedSolution(SelectedSolution())
    End Sub

    Private Sub DeleteBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteBtn.Click
        Dim parent As ExplorerForm = MdiParent
        parent.DeleteSuggestedSolution(SelectedSolution())
    End Sub

    Private Sub SolutionListGrid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles SolutionListGrid.DoubleClick
        If m_GridData.Rows.Count > 0 Then ModifyBtn_Click(sender, e)
    End Sub

    Private Sub SolutionListGrid_BeforeColEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColEditEventArgs) Handles SolutionListGrid.BeforeColEdit
        ' Only the include box is edited in the grid; values go through the solution editor.
        If e.ColIndex <> IncludeColumn Then e.Cancel = True
    End Sub

    Private Sub SolutionListGrid_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles SolutionListGrid.AfterColUpdate
        If e.ColIndex = IncludeColumn Then SetErrorProvider()
    End Sub

    Private Sub SolutionListGrid_ColResize(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColResizeEventArgs) Handles SolutionListGrid.ColResize
        Grid.SetGridHeight(SolutionListGrid, m_GridData, MaxGridHeight)
    End Sub

    Private Sub SolutionListGrid_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles SolutionListGrid.FetchCellStyle
        Try
            Dim sol As SuggestedSolution = SolutionListGrid.Columns.Item(TagColumn).CellValue(e.Row)
            If Not sol.Valid Then
                e.CellStyle.BackColor = Color.Yellow
                e.CellStyle.ForeColor = Color.Black
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Shows the error icon while some checked row holds an invalid solution.
    ''' </summary>
    Private Sub SetErrorProvider()
        Try
            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
            ErrorProvider1.SetIconAlignment(SolutionListGrid, System.Windows.Forms.ErrorIconAlignment.TopLeft)
            ErrorProvider1.SetError(SolutionListGrid, "")
            For Each row As DataRow In m_GridData.Rows
                If System.Convert.ToBoolean(row.Item(IncludeColumn)) AndAlso Not CType(row.Item(TagColumn), SuggestedSolution).Valid Then
                    ErrorProvider1.SetError(SolutionListGrid, rm.GetString("STR_INVALIDSOL"))
                    Exit For
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Public Sub Print()
        Try
            Dim parent As ExplorerForm = MdiParent
            Grid.PrintGrid(SolutionListGrid, parent.CurrentFile)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' The Add button stays enabled; Modify and Delete need at least one row.
    ''' </summary>
    Private Sub EnableButtons()
        Dim hasRows As Boolean = Not m_GridData Is Nothing AndAlso m_GridData.Rows.Count > 0
        ModifyBtn.Enabled = hasRows
        DeleteBtn.Enabled = hasRows
    End Sub

    ''' <summary>
    ''' Controls included or excluded since the table was built change the value columns.
    ''' </summary>
    Private Sub SuggestedSolutionsForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        If m_GridData Is Nothing Then Return
        If VarKey() <> m_VarKey Then CreateSolutionDataTable()
        SetErrorProvider()
        SolutionListGrid.Rebind(True)
    End Sub
End Class
