Imports C1.Win.C1TrueDBGrid

''' <summary>
''' Base form listing responses in a grid, the responses' counterpart of VariableListForm. Each row
''' keeps its OutputVariable in the hidden tag column; only the Include cell can be edited.
''' </summary>
Public Class OutputVariableListForm
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Created once in the constructor, filled by LoadGrid and bound as the grid's DataSource. Each
    ''' row stores the OutputVariable object itself in its tag column, so UpdateIncludes changes the
    ''' same objects that m_Outputs holds.
    ''' </summary>
    Protected m_GridData As DataTable
    ''' <summary>
    ''' Must be set through OutputVariables before the form loads. LoadGrid loops over it, and a
    ''' Nothing collection makes that loop throw, which is caught and reported through
    ''' OptQuestEx.ShowException.
    ''' </summary>
    Private m_Outputs As OutputVariableCollection

    Public Sub New(ByVal [parent] As ExplorerForm)
        MyBase.New()
        InitializeComponent()
        ' The table is built before Load fires, and its column headings come from the resource set
        ' named by MyStrings. A subclass that overrides MyStrings therefore changes the headings
        ' too.
        CreateOutputDataTable()
        ' Load and Print cast MdiParent back to ExplorerForm to read ChildSize and CurrentFile, so
        ' the parent must stay an ExplorerForm.
        Me.MdiParent = [parent]
    End Sub

    Public Property OutputVariables() As OutputVariableCollection
        Get
            Return m_Outputs
        End Get
        Set(ByVal Value As OutputVariableCollection)
            m_Outputs = Value
        End Set
    End Property

#Region " Overridable class elements "

    ' Column indices, matching the order of the columns added in CreateOutputDataTable.
    Protected Overridable ReadOnly Property IncludeColumn() As Integer
        Get
            Return 0
        End Get
    End Property
    Protected Overridable ReadOnly Property NameColumn() As Integer
        Get
            Return 1
        End Get
    End Property
    Protected Overridable ReadOnly Property TagColumn() As Integer
        Get
            Return 2
        End Get
    End Property

    ''' <summary>
    ''' The grid may grow down to 8 pixels above Panel1. With Panel1 at Y 300 and the grid top at
    ''' 40, the limit is 300 - 40 - 8 = 252.
    ''' </summary>
    Protected Overridable ReadOnly Property MaxGridHeight() As Integer
        Get
            Return Panel1.Location.Y - OutputListGrid.Top - 8
        End Get
    End Property

    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.OutputVariableListFormStrings"
        End Get
    End Property

    ''' <summary>
    ''' LoadGrid calls this filter for each output. Outputs it rejects get no row, so UpdateIncludes
    ''' never touches them.
    ''' </summary>
    Protected Overridable Function ShowOutput(ByVal outvar As OutputVariable) As Boolean
        Return True
    End Function

    ''' <summary>
    ''' The column order here must match IncludeColumn, NameColumn and TagColumn, because FillRow
    ''' and UpdateIncludes index rows by those numbers. A subclass that adds columns has to override
    ''' all of them together. If a resource lookup fails, the error is shown and m_GridData may be
    ''' left Nothing or only partly built.
    ''' </summary>
    Protected Overridable Sub CreateOutputDataTable()
        Try
            Dim Res As New Resources.ResourceManager(Me.MyStrings, Me.GetType.Assembly)
            m_GridData = New DataTable("OutputVariableGridList")
            m_GridData.Columns.Add(Res.GetString("STR_INCLUDED"), GetType(Boolean))
            m_GridData.Columns.Add(Res.GetString("STR_NAME"), GetType(String))
            ' The tag column is typed Object so it can hold the OutputVariable reference. Its
            ' heading is not localized.
            m_GridData.Columns.Add("Internal Tag", GetType(Object))
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Protected Overridable Sub FillRow(ByVal row As DataRow, ByVal outvar As OutputVariable)
        row(IncludeColumn) = outvar.Included
        row(NameColumn) = outvar.Name
        row(TagColumn) = outvar
    End Sub

    Public Overridable Sub AddOutputVariableToList(ByVal outvar As OutputVariable)
        ' Do nothing in base class
    End Sub

    Protected Overridable Sub InitForm()
        ' Do nothing in base class
    End Sub

    Protected Overridable Sub SetGridProperties()
        Try
            ' The Boolean Include column is drawn as a checkbox, and the tag column is hidden only
            ' in the first split.
            OutputListGrid.Columns(IncludeColumn).ValueItems.Presentation = PresentationEnum.CheckBox
            OutputListGrid.Splits(0).DisplayColumns(TagColumn).Visible = False
            ' FetchStyle must be on for a column to raise FetchCellStyle.
            For Index As Integer = 0 To OutputListGrid.Columns.Count - 1
                OutputListGrid.Splits(0).DisplayColumns(Index).FetchStyle = True
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Protected Overridable Sub ResizeGrid()
        ' The width fills the form to the right of the grid, leaving an 8-pixel margin.
        Grid.SetGridWidth(OutputListGrid, Me.Width - OutputListGrid.Left - 8)
        Grid.SetGridHeight(OutputListGrid, m_GridData, MaxGridHeight)
    End Sub

    Protected Overridable Sub ResizeGridHeight()
        Grid.SetGridHeight(OutputListGrid, m_GridData, MaxGridHeight)
    End Sub

    Protected Overridable Sub GridSelectChange()
        ' Do nothing in base class
    End Sub

    Protected Overridable Sub CellStyle(ByVal e As FetchCellStyleEventArgs)
        ' Do nothing in base class
    End Sub

    Protected Overridable Sub AddArrayElement()
        ' Do nothing in base class
    End Sub

#End Region

    ''' <summary>
    ''' Load calls this with the parent's ChildSize, and the parent can call it again to resize the
    ''' form.
    ''' </summary>
    Public Sub ResizeForm(ByVal size As System.Drawing.Size)
        Me.Size = size
        ResizeGrid()
    End Sub

    ''' <summary>
    ''' Copies the Include cells back into the outputs; True if any output changed.
    ''' </summary>
    Public Function UpdateIncludes() As Boolean
        Dim UpdatesMade As Boolean = False
        Try
            Dim outvar As OutputVariable
            Dim Include As Boolean
            ' Setting outvar.Included also sets outvar.Modified through the property setter. That
            ' lets callers tell which outputs the user changed.
            For Each row As DataRow In m_GridData.Rows
                outvar = CType(row(TagColumn), OutputVariable)
                Include = Convert.ToBoolean(row(IncludeColumn))
                If outvar.Included <> Include Then
                    outvar.Included = Include
                    UpdatesMade = True
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
        ' If an exception stops the loop, the rows handled before it keep their changes, and the
        ' result reflects only those rows.
        Return UpdatesMade
    End Function

    Public Sub Print()
        Try
            Grid.PrintGrid(OutputListGrid, CType(Me.MdiParent, ExplorerForm).CurrentFile)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Protected Sub SelectOutputVariable(ByVal outvar As OutputVariable)
        Try
            ' Returns early before LoadGrid has bound the grid, since there are no rows to match
            ' yet.
            If OutputListGrid.DataSource Is Nothing Then Return
            OutputListGrid.SelectedRows.Clear()
            For Idx As Integer = 0 To m_GridData.Rows.Count - 1
                ' Matches by reference, so a copy made with the OutputVariable copy constructor is
                ' never found. If nothing matches, the selection stays cleared and
                ' GridSelectChange is not called.
                If OutputListGrid.Columns(TagColumn).CellValue(Idx) Is outvar Then
                    OutputListGrid.SelectedRows.Add(Idx)
                    ' Selecting in code raises no SelChange.
                    GridSelectChange()
                    Return
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Private Sub OutputVariableListForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' InitForm runs before LoadGrid so subclass setup is in place before rows are built.
        ' ResizeForm runs last so the sizing sees the loaded rows.
        InitForm()
        LoadGrid()
        ResizeForm(CType(Me.MdiParent, ExplorerForm).ChildSize)
    End Sub

    Private Sub LoadGrid()
        Try
            Dim Row As DataRow
            For Each outvar As OutputVariable In m_Outputs
                If ShowOutput(outvar) Then
                    Row = m_GridData.NewRow
                    FillRow(Row, outvar)
                    m_GridData.Rows.Add(Row)
                End If
            Next
            ' Column settings apply only once the grid is bound.
            OutputListGrid.DataSource = m_GridData
            SetGridProperties()
            ' Columns are fitted to their content before ResizeGrid sets the overall grid size.
            Grid.ColumnAutoSize(OutputListGrid)
            ResizeGrid()
            ' The first row is selected by default. An empty list leaves nothing selected, and
            ' GridSelectChange is not called.
            If m_GridData.Rows.Count > 0 Then
                OutputListGrid.SelectedRows.Add(0)
                GridSelectChange()
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

#Region " Grid event handlers "

    Private Sub OutputListGrid_BeforeColEdit(ByVal sender As Object, ByVal e As BeforeColEditEventArgs) Handles OutputListGrid.BeforeColEdit
        Dim outvar As OutputVariable = CType(OutputListGrid.Columns(TagColumn).CellValue(OutputListGrid.Row), OutputVariable)
        ' Cancels edits in every column except Include, and cancels Include edits too when the
        ' row's SimulationOutput does not allow inclusion. The Name column is therefore always
        ' read-only.
        If e.ColIndex <> IncludeColumn OrElse Not outvar.SimulationOutput.AllowInclude Then e.Cancel = True
    End Sub

    Private Sub OutputListGrid_ColResize(ByVal sender As Object, ByVal e As ColResizeEventArgs) Handles OutputListGrid.ColResize
        ' Only the height is recomputed after a column resize; the grid width is left as it is.
        ResizeGridHeight()
    End Sub

    Private Sub OutputListGrid_FetchCellStyle(ByVal sender As Object, ByVal e As FetchCellStyleEventArgs) Handles OutputListGrid.FetchCellStyle
        ' Fires only for columns whose FetchStyle was turned on in SetGridProperties, and passes
        ' the work to the overridable CellStyle.
        CellStyle(e)
    End Sub

    Private Sub OutputListGrid_SelChange(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles OutputListGrid.SelChange
        ' Selection comes only from MouseUp, KeyUp and code, each of which calls GridSelectChange.
        e.Cancel = True
    End Sub

    Private Sub BtnAddArray_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAddArray.Click
        AddArrayElement()
    End Sub

    ''' <summary>
    ''' Click selects one row, Ctrl+click toggles a row, Shift+click selects from the first
    ''' selected row to the clicked one.
    ''' </summary>
    Private Sub OutputListGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles OutputListGrid.MouseUp
        Try
            ' A negative result means the click missed every row. Such clicks leave the selection
            ' as it was and skip GridSelectChange.
            Dim Target As Integer = OutputListGrid.RowContaining(e.Y)
            If Target < 0 Then Exit Sub
            With OutputListGrid.SelectedRows
                If (Control.ModifierKeys And Keys.Control) > 0 Then
                    If .IndexOf(Target) > -1 Then .RemoveAt(.IndexOf(Target)) Else .Add(Target)
                ElseIf (Control.ModifierKeys And Keys.Shift) > 0 AndAlso .Count > 0 Then
                    ' The anchor is the first entry in SelectedRows, which need not be the lowest
                    ' index. With anchor 5 and a click on row 2, the loop steps by -1 and selects
                    ' rows 5, 4, 3 and 2.
                    Dim Anchor As Integer = .Item(0)
                    .Clear()
                    For Idx As Integer = Anchor To Target Step CInt(IIf(Target < Anchor, -1, 1))
                        .Add(Idx)
                    Next
                Else
                    .Clear()
                    .Add(Target)
                End If
            End With
            GridSelectChange()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Private Sub OutputListGrid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles OutputListGrid.KeyUp
        Try
            ' Only these four keys move the selection; other navigation keys leave it unchanged.
            If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down Or e.KeyCode = Keys.PageDown Or e.KeyCode = Keys.PageUp Then
                ' The grid has already moved its current row; the selection follows it.
                Dim Index As Integer = OutputListGrid.Row
                OutputListGrid.SelectedRows.Clear()
                OutputListGrid.SelectedRows.Add(Index)
                GridSelectChange()
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

#End Region

End Class
