''' <summary>
''' Lists a problem's objectives in a data-bound grid inside an MDI parent, one table row per
''' objective, with the objective object itself kept in a hidden tag column. The parent form drives
''' the list: it calls AddObjectiveToList, UpdateObjectiveInList and DeleteObjective. The Add,
''' Modify and Delete buttons and double-click pass the chosen objective back to the parent. Only
''' the checkbox column is editable, and checking a row clears the checks on every other row;
''' UpdateIncludes later copies those checks onto the objects' Active flags. Rows with an invalid
''' expression are painted yellow, and an error icon flags a checked row whose expression is
''' invalid. The overridable column index properties let a derived form use its own table, but they
''' must match the order in which CreateObjectiveDataTable adds columns.
''' </summary>
Public Class ObjectiveListForm
    Inherits System.Windows.Forms.Form
    Protected m_MyStrings As String
    Protected m_Objs As ObjectiveCollection
    Protected m_Problem As ProblemDefinition
    ''' <summary>
    ''' Table bound to the grid; rows are matched to objectives by object identity in the tag
    ''' column, not by name.
    ''' </summary>
    Protected m_GridData As DataTable

    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        ' Runs after InitializeComponent because it binds and configures ObjectiveListGrid, which
        ' the designer creates.
        CreateObjectiveDataTable()
        m_Objs = Nothing
        ' Load, Print and the button handlers cast MdiParent back to ExplorerForm, so the parent
        ' set here is the one they call.
        MdiParent = parent

    End Sub

    ''' <summary>
    ''' Column indexes shared by the table and the grid; they must follow the add order in
    ''' CreateObjectiveDataTable, select at 0 through tag at 6.
    ''' </summary>
    Protected Overridable ReadOnly Property SelectColumn() As Integer
        Get
            Return 0
        End Get
    End Property
    Protected Overridable ReadOnly Property NameColumn() As Integer
        Get
            Return 1
        End Get
    End Property
    Protected Overridable ReadOnly Property LinearColumn() As Integer
        Get
            Return 2
        End Get
    End Property
    Protected Overridable ReadOnly Property GoalColumn() As Integer
        Get
            Return 3
        End Get
    End Property
    Protected Overridable ReadOnly Property DescrColumn() As Integer
        Get
            Return 4
        End Get
    End Property
    Protected Overridable ReadOnly Property ExpressionColumn() As Integer
        Get
            Return 5
        End Get
    End Property
    Protected Overridable ReadOnly Property TagColumn() As Integer
        Get
            Return 6
        End Get
    End Property
    ''' <summary>
    ''' Base name of the resource set that supplies localized headers and cell words; a derived form
    ''' can point at its own strings.
    ''' </summary>
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ObjectiveListFormStrings"
        End Get
    End Property
    ''' <summary>
    ''' Space from the grid's top down to Panel1, less an 8 pixel margin; e.g. a panel at Y=400 and
    ''' grid top 20 give 372.
    ''' </summary>
    Protected ReadOnly Property MaxGridHeight() As Integer
        Get
            Return Panel1.Location.Y - ObjectiveListGrid.Top - 8
        End Get
    End Property
    ''' <summary>
    ''' Form width left of the grid's left edge, less 8 pixels; e.g. width 600 and left 10 give 582.
    ''' </summary>
    Protected ReadOnly Property MaxGridWidth() As Integer
        Get
            Return Me.Width - ObjectiveListGrid.Left - 8
        End Get
    End Property

    ''' <summary>
    ''' Must be set before a user checks a row, since AfterColUpdate validates through it.
    ''' </summary>
    Public Property Problem() As ProblemDefinition
        Get
            Return m_Problem
        End Get
        Set(ByVal Value As ProblemDefinition)
            m_Problem = Value
        End Set
    End Property

    Protected Overridable Sub CreateObjectiveDataTable()
        Try

            ' Headers are localized resource text, so the code addresses columns by index rather
            ' than by name.
            Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)

            Dim newDataColumn As DataColumn

            m_GridData = New DataTable("ObjectiveList")

            newDataColumn = New DataColumn(rm.GetString("STR_SELECT"), _
                                Type.GetType("System.Boolean"))
            m_GridData.Columns.Add(newDataColumn)

            newDataColumn = New DataColumn(rm.GetString("STR_NAME"), _
                                Type.GetType("System.String"))
            m_GridData.Columns.Add(newDataColumn)

            newDataColumn = New DataColumn(rm.GetString("STR_LINEAR"), _
                                Type.GetType("System.String"))
            m_GridData.Columns.Add(newDataColumn)

            newDataColumn = New DataColumn(rm.GetString("STR_GOAL"), _
                                Type.GetType("System.String"))
            m_GridData.Columns.Add(newDataColumn)

            newDataColumn = New DataColumn(rm.GetString("STR_DESCR"), _
                                Type.GetType("System.String"))
            m_GridData.Columns.Add(newDataColumn)

            newDataColumn = New DataColumn(rm.GetString("STR_EXPRESSION"), _
                                Type.GetType("System.String"))
            m_GridData.Columns.Add(newDataColumn)

            ' Holds the Objective object itself so a row can be mapped back to it; typed Object
            ' and hidden from view below.
            newDataColumn = New DataColumn("Internal Tag", _
                                Type.GetType("System.Object"))
            m_GridData.Columns.Add(newDataColumn)

            ObjectiveListGrid.DataSource = m_GridData

            ObjectiveListGrid.Columns.Item(SelectColumn).ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.CheckBox
            ObjectiveListGrid.Splits(0).DisplayColumns(TagColumn).Visible = False
            ObjectiveListGrid.Columns.Item(NameColumn).SortDirection = C1.Win.C1TrueDBGrid.SortDirEnum.Ascending

            With ObjectiveListGrid.Splits(0)
                Dim col As Integer
                ' Starts at 1, so every column except the checkbox raises FetchCellStyle and can
                ' be highlighted.
                For col = 1 To ObjectiveListGrid.Columns.Count - 1
                    .DisplayColumns(col).FetchStyle = True
                Next
            End With

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ''' <summary>
    ''' Writes one objective into a row in column order, turning the linear and maximize flags into
    ''' localized words and storing the object in the tag column for later lookup.
    ''' </summary>
    Protected Overridable Sub FillRow(ByVal row As DataRow, ByVal obj As Objective)
        Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)

        Try
            row.Item(SelectColumn) = obj.Active
            row.Item(NameColumn) = obj.Name

            If obj.LinearExpression Then
                row.Item(LinearColumn) = rm.GetString("STR_LINEAR")
            Else
                row.Item(LinearColumn) = rm.GetString("STR_NONLINEAR")
            End If

            If obj.Maximize Then
                row.Item(GoalColumn) = rm.GetString("STR_MAX")
            Else
                row.Item(GoalColumn) = rm.GetString("STR_MIN")
            End If

            row.Item(DescrColumn) = obj.Description
            row.Item(ExpressionColumn) = obj.Expression
            row.Item(TagColumn) = obj

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub


    Public Sub ResizeForm(ByVal size As System.Drawing.Size)
        Me.Size = size
        ' The grid is resized after the form so MaxGridWidth and MaxGridHeight use the new form
        ' size.
        ResizeGrid()
    End Sub

    Private Sub ResizeGrid()
        Grid.SetGridWidth(ObjectiveListGrid, MaxGridWidth)
        Grid.SetGridHeight(ObjectiveListGrid, m_GridData, MaxGridHeight)
    End Sub

    ''' <summary>
    ''' Appends a row, sizes columns to the new content, then the grid, and enables Modify and
    ''' Delete now that a row exists.
    ''' </summary>
    Public Sub AddObjectiveToList(ByVal obj As Objective)
        Dim newRow As DataRow

        Try

            newRow = m_GridData.NewRow
            FillRow(newRow, obj)
            m_GridData.Rows.Add(newRow)

            ' Only objectives flagged NewObjective clear other rows' checks; others keep the
            ' Active value FillRow copied in.
            If obj.NewObjective Then
                ClearMultipleChecks(obj)
            End If

            Grid.ColumnAutoSize(ObjectiveListGrid)
            ResizeGrid()
            EnableButtons()

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Linear search using Is, so a different object with the same name won't match; returns
    ''' Nothing when the objective isn't listed.
    ''' </summary>
    Private Function FindObjectiveInGrid(ByVal obj As Objective) As DataRow
        Dim row As DataRow
        Dim rowIndex As Integer

        For rowIndex = 0 To m_GridData.Rows.Count - 1
            row = m_GridData.Rows(rowIndex)
            If row.Item(TagColumn) Is obj Then
                Return row
            End If
        Next
        Return Nothing
    End Function

    ''' <summary>
    ''' Does nothing when the objective isn't listed; otherwise refreshes the row in place and
    ''' recomputes the error icon, since its expression may have changed.
    ''' </summary>
    Public Sub UpdateObjectiveInList(ByVal obj As Objective)
        Dim row As DataRow
        row = FindObjectiveInGrid(obj)
        If Not row Is Nothing Then
            FillRow(row, obj)
            Grid.ColumnAutoSize(ObjectiveListGrid)
            ResizeGrid()
            SetErrorProvider()

        End If
    End Sub

    Private Sub ObjectiveListForm_Load( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' Derived forms' InitForm runs before buttons are enabled and the form is sized to the
        ' parent's child size.
        InitForm()

        Me.EnableButtons()

        Dim parent As ExplorerForm
        parent = MdiParent

        ResizeForm(parent.ChildSize)
    End Sub


    ''' <summary>
    ''' Empty hook for derived forms to run setup during Load.
    ''' </summary>
    Protected Overridable Sub InitForm()

    End Sub

    Private Sub AddBtn_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddBtn.Click

        Dim parent As ExplorerForm
        parent = MdiParent

        ' Creation is left to the parent form; this form only lists objectives it is given.
        parent.AddNewObjective()

    End Sub

    Private Sub ModifyBtn_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModifyBtn.Click

        EditSelectedObjective()

    End Sub

    Private Sub EditSelectedObjective()
        Dim parent As ExplorerForm
        parent = MdiParent

        Dim selectedObjective As Objective
        ' Takes the objective from the hidden tag column of the grid's current row.
        selectedObjective = ObjectiveListGrid.Columns.Item(TagColumn).CellValue(ObjectiveListGrid.Row)

        parent.EditObjective(selectedObjective)
    End Sub

    ''' <summary>
    ''' Checkbox edits change only the table, so objectives' Active flags stay stale until this
    ''' copies every row's check back onto them.
    ''' </summary>
    Public Sub UpdateIncludes()
        Dim row As DataRow
        Dim rowIndex As Integer

        Dim obj As Objective

        For rowIndex = 0 To m_GridData.Rows.Count - 1
            row = m_GridData.Rows(rowIndex)
            obj = row.Item(TagColumn)
            obj.Active = System.Convert.ToBoolean(row.Item(SelectColumn))
        Next
    End Sub

    Private Sub DeleteBtn_Click( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteBtn.Click

        Dim parent As ExplorerForm
        parent = MdiParent

        Dim selectedObjective As Objective
        selectedObjective = ObjectiveListGrid.Columns.Item(TagColumn).CellValue(ObjectiveListGrid.Row)

        ' Removal is left to the parent form; DeleteObjective below only drops the row from this
        ' list.
        parent.DeleteObjective(selectedObjective)
    End Sub


    Public Sub DeleteObjective(ByVal obj As Objective)
        Dim row As DataRow

        row = FindObjectiveInGrid(obj)
        row.Delete()
        ' Error icon, buttons and grid height are all refreshed because the set of rows changed.
        SetErrorProvider()
        EnableButtons()
        ResizeGrid()
    End Sub

    Private Sub ObjectiveListGrid_BeforeColEdit( _
           ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColEditEventArgs) _
           Handles ObjectiveListGrid.BeforeColEdit

        ' don't let them edit a cell unless it's the 'Active' column
        If e.ColIndex <> SelectColumn Then
            e.Cancel = True
        End If
    End Sub

    Private Sub ObjectiveListGrid_ColResize( _
        ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.ColResizeEventArgs) _
            Handles ObjectiveListGrid.ColResize
        ' Only the height is recomputed after a column is resized.
        ResizeGridHeight()
    End Sub

    Protected Overridable Sub ResizeGridHeight()
        Grid.SetGridHeight(ObjectiveListGrid, m_GridData, MaxGridHeight)
    End Sub

    Private Sub ObjectiveListGrid_DoubleClick( _
        ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ObjectiveListGrid.DoubleClick

        If m_GridData.Rows.Count > 0 Then
            ' edit only if there are rows on the grid
            EditSelectedObjective()
        End If

    End Sub

    Private Sub ObjectiveListGrid_AfterColUpdate( _
        ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles ObjectiveListGrid.AfterColUpdate

        Dim selected As Boolean
        Dim theObjective As Objective = Nothing

        ' Fires after a cell commits; only changes to the checkbox column matter here.
        If e.ColIndex = SelectColumn Then

            selected = ObjectiveListGrid(ObjectiveListGrid.Row, SelectColumn)
            If selected Then
                ' check if it has a valid expression
                Try
                    ' The optimization library's own exception is ignored, so the row stays
                    ' checked; SetErrorProvider below then decides the icon from ValidExpression.
                    theObjective = ObjectiveListGrid(ObjectiveListGrid.Row, TagColumn)
                    m_Problem.ValidateObjective(theObjective)

                Catch ex As com.qualavan.optquest.COptQuestException
                    ' do nothing
                Catch ex As Exception
                    OptQuestEx.ShowException(ex)
                End Try

                ' Unchecks every other row, leaving this objective as the only checked one.
                ClearMultipleChecks(theObjective)

            End If
            ' Also runs on an uncheck, so removing the check from an invalid objective clears the
            ' icon.
            SetErrorProvider()
        End If

    End Sub

    ''' <summary>
    ''' Compares by reference, so the row holding theObj keeps its check; passing Nothing would
    ''' clear every row.
    ''' </summary>
    Private Sub ClearMultipleChecks(ByVal theObj As Objective)
        Dim rowIndex As Integer
        Dim row As DataRow

        Try
            For rowIndex = 0 To m_GridData.Rows.Count - 1
                row = m_GridData.Rows(rowIndex)
                If row.Item(TagColumn) IsNot theObj Then
                    row.Item(SelectColumn) = False
                End If
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Private Sub ObjectiveListGrid_FetchCellStyle( _
        ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles ObjectiveListGrid.FetchCellStyle


        Dim selectedObjective As Objective

        Try
            ' Raised for each styled cell, so the whole row turns yellow when its objective's
            ' expression is invalid, checked or not.
            selectedObjective = ObjectiveListGrid.Columns.Item(TagColumn).CellValue(e.Row)
            If Not selectedObjective.ValidExpression Then
                e.CellStyle.BackColor = Color.Yellow
                e.CellStyle.ForeColor = Color.Black
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    ''' <summary>
    ''' Clears the icon, then sets it for the first checked row with an invalid expression; e.g. row
    ''' A unchecked and invalid plus row B checked and valid leaves no icon.
    ''' </summary>
    Private Sub SetErrorProvider()
        Dim rowIndex As Integer
        Dim selected As Boolean
        Dim obj As Objective

        Dim row As DataRow

        Try

            ErrorProvider1.SetIconAlignment( _
                        ObjectiveListGrid, System.Windows.Forms.ErrorIconAlignment.TopLeft)
            ' An empty message removes any icon shown before.
            ErrorProvider1.SetError(ObjectiveListGrid, "")

            For rowIndex = 0 To m_GridData.Rows.Count - 1
                row = m_GridData.Rows(rowIndex)
                obj = row.Item(TagColumn)
                selected = row.Item(SelectColumn)

                If selected Then
                    If Not obj.ValidExpression Then
                        Dim rm As New System.Resources.ResourceManager(MyStrings, Me.GetType().Assembly)
                        ErrorProvider1.SetError( _
                            ObjectiveListGrid, rm.GetString("STR_ERRORINEXP"))
                        ' One invalid checked row is enough for the single message, so the scan
                        ' stops here.
                        Exit For
                    End If
                End If
            Next

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub

    Public Sub Print()
        Try
            Dim parent As ExplorerForm
            parent = MdiParent
            ' Prints the grid with the parent's current file name.
            Grid.PrintGrid(ObjectiveListGrid, parent.CurrentFile)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Modify and Delete act on a current row, so they are enabled only when the table exists and
    ''' has rows; m_GridData stays Nothing if CreateObjectiveDataTable threw before creating it.
    ''' </summary>
    Private Sub EnableButtons()
        Dim hasRows As Boolean = True

        'Determine if there are any rows in the datatable
        If m_GridData Is Nothing Then
            hasRows = False
        ElseIf m_GridData.Rows.Count = 0 Then
            hasRows = False
        End If
        Me.ModifyBtn.Enabled = hasRows
        Me.DeleteBtn.Enabled = hasRows
    End Sub

    ''' <summary>
    ''' Each time the form is activated, the error icon is recomputed and the grid is rebound to the
    ''' table.
    ''' </summary>
    Private Sub ObjectiveListForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        SetErrorProvider()
        ObjectiveListGrid.Rebind(True)
    End Sub
End Class
