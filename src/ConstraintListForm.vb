Option Strict On
Option Explicit On
Imports System
Imports System.Windows.Forms
Imports System.Drawing
Imports System.Resources

Imports QualaVan.OptQuestNET


''' <summary>
''' MDI child form listing constraints in a grid bound to m_GridData; each row keeps its Constraint
''' object in a hidden column.
''' </summary>
Public Class ConstraintListForm
    Inherits System.Windows.Forms.Form

    Protected m_MyStrings As String
    Private m_problem As ProblemDefinition

#Region " Windows Form Designer generated code "

    Protected m_GridData As DataTable
    Public Sub New(ByVal parent As ExplorerForm)
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call
        CreateConstraintDataTable()
        ' Every handler casts MdiParent back to ExplorerForm, so the form must be hosted by an
        ' ExplorerForm.
        Me.MdiParent = parent

    End Sub

#End Region

    ' Indices of the columns
#Region "columns"
    ''' <summary>
    ''' These indices must match the order in which CreateConstraintDataTable adds the columns; an
    ''' override of one needs a table built to match.
    ''' </summary>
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

    Protected Overridable ReadOnly Property LinearColumn() As Integer
        Get
            Return 2
        End Get
    End Property

    Protected Overridable ReadOnly Property DescrColumn() As Integer
        Get
            Return 3
        End Get
    End Property

    Protected Overridable ReadOnly Property ExpressionColumn() As Integer
        Get
            Return 4
        End Get
    End Property

    Protected Overridable ReadOnly Property TagColumn() As Integer
        Get
            Return 5
        End Get
    End Property
#End Region

#Region "GridSpecificConstants"
    'Returns the namespace-qualified name of the form resource file. This is to
    'allow the base class library to be used for both OptQuestVB and OptParmsVB applications
    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            ' The strings are loaded from Me.GetType.Assembly, so a subclass in another assembly
            ' must override this with its own resource name.
            Return "QualaVan.OptQuestNETApp.ConstraintListFormStrings"
        End Get
    End Property
#End Region

#Region "Screen location constants"
    Protected ReadOnly Property MaxGridHeight() As Integer
        Get
            'gap below list is a little bit larger than gap above
            Return Panel1.Location.Y - ConstraintListGrid.Top - 8
        End Get
    End Property

    Protected ReadOnly Property MaxGridWidth() As Integer
        Get
            'gap to right of list box is a little bit larger than gap to left
            Return Me.Width - ConstraintListGrid.Left - 8
        End Get
    End Property
#End Region

    Public Property Problem() As ProblemDefinition
        Get
            Return m_problem
        End Get
        Set(ByVal Value As ProblemDefinition)
            m_problem = Value
        End Set
    End Property

    Protected Overridable Sub CreateConstraintDataTable()

        Dim thisColumn As DataColumn

        Try
            ' Create an instance of a ResourceManager
            Dim resLoader As ResourceManager = _
                New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)

            ' Column headers come from localized resources, so the code addresses columns by
            ' index, never by name.
            m_GridData = New DataTable("ConstraintList")
            ' Create the columns for the table.
            thisColumn = New DataColumn(resLoader.GetString("STR_INCLUDED"), Type.GetType("System.Boolean"))
            m_GridData.Columns.Add(thisColumn)

            thisColumn = New DataColumn(resLoader.GetString("STR_NAME"), Type.GetType("System.String"))
            m_GridData.Columns.Add(thisColumn)

            thisColumn = New DataColumn(resLoader.GetString("STR_TYPE"), Type.GetType("System.String"))
            m_GridData.Columns.Add(thisColumn)

            thisColumn = New DataColumn(resLoader.GetString("STR_DESCR"), Type.GetType("System.String"))
            m_GridData.Columns.Add(thisColumn)

            thisColumn = New DataColumn(resLoader.GetString("STR_EXPRESSION"), Type.GetType("System.String"))
            m_GridData.Columns.Add(thisColumn)

            'Add a tag column that holds the Constraint object
            thisColumn = New DataColumn("Internal Tag", Type.GetType("System.Object"))
            m_GridData.Columns.Add(thisColumn)

            ' The grid builds its columns from the data source, so binding must come before any
            ' Columns or Splits access below.
            ConstraintListGrid.DataSource = m_GridData

            ' Show the include column as check boxes
            ConstraintListGrid.Columns(IncludeColumn).ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.CheckBox

            ' The tag is not displayed as a column
            ConstraintListGrid.Splits(0).DisplayColumns(TagColumn).Visible = False

            'Sort by name by default
            ConstraintListGrid.Columns(NameColumn).SortDirection = C1.Win.C1TrueDBGrid.SortDirEnum.Ascending

            ' Cell styles are fetched so that invalid expressions can be colorized
            With ConstraintListGrid.Splits(0)
                Dim i As Integer
                ' Starts at 1, so the include check boxes are never recolored.
                For i = 1 To ConstraintListGrid.Columns.Count - 1
                    .DisplayColumns(i).FetchStyle = True
                Next
            End With

            'Fit the grid to the form
            ResizeGrid()
        Catch e As Exception
            OptQuestEx.ShowException(e)
        End Try
    End Sub

    Protected Overridable Sub FillRow(ByVal row As DataRow, ByVal con As Constraint)
        Dim resLoader As ResourceManager = _
          New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)

        ' A failure partway leaves earlier cells set, and the caller still adds or keeps the row.
        Try
            ' The Value property of the item is stored in the table.
            row(IncludeColumn) = con.Included
            row(NameColumn) = con.Name
            ' Stored as display text only; nothing reads this column back.
            If (con.LinearExpression) Then
                row(LinearColumn) = resLoader.GetString("STR_LINEAR")
            Else
                row(LinearColumn) = resLoader.GetString("STR_NONLINEAR")
            End If
            row(DescrColumn) = con.Description
            row(ExpressionColumn) = con.Expression
            row(TagColumn) = con
        Catch e As Exception
            OptQuestEx.ShowException(e)
        End Try

    End Sub

    Public Sub ResizeForm(ByVal size As System.Drawing.Size)
        Me.Size = size
        ResizeGrid()
    End Sub

    Private Sub ResizeGrid()
        Grid.SetGridWidth(ConstraintListGrid, MaxGridWidth)
        Grid.SetGridHeight(ConstraintListGrid, m_GridData, MaxGridHeight)

    End Sub

    ' Add a new entry to the constraint list
    Public Sub AddConstraintToList(ByVal con As Constraint)
        Try

            ' Create a row
            Dim newRow As DataRow = m_GridData.NewRow()
            FillRow(newRow, con)

            ' Add it to the table
            m_GridData.Rows.Add(newRow)

            ' Columns are sized before ResizeGrid so the fit uses the new widths.
            Grid.ColumnAutoSize(ConstraintListGrid)

            'Resize the grid to fit the current form size
            ResizeGrid()

            'Update buttons to reflect the presence of
            'an item in the list
            EnableButtons()

            SetErrorProvider()
        Catch e As Exception
            OptQuestEx.ShowException(e)
        End Try
    End Sub

    ' Update the data associated with an existing constraint in the
    ' list. Does nothing if the constraint is not in the list.
    Public Sub UpdateConstraintInList(ByVal con As Constraint)

        Dim row As DataRow = FindConstraintInGrid(con)
        If row IsNot Nothing Then
            ' Fill in data in row
            FillRow(row, con)
            Grid.ColumnAutoSize(ConstraintListGrid)
            ResizeGrid()
            SetErrorProvider()
        End If

    End Sub

    Private Function FindConstraintInGrid(ByVal con As Constraint) As DataRow
        Dim i As Integer
        For i = 0 To m_GridData.Rows.Count - 1
            Dim row As DataRow = m_GridData.Rows(i)
            ' Compared by reference, so two constraints with the same name stay separate rows; the
            ' first match is returned, Nothing if none.
            If row.Item(TagColumn) Is con Then
                Return row
            End If
        Next
        Return Nothing
    End Function

    Private Sub EditSelectedConstraint()
        ' Retrieve the selected constraint
        Dim constraint As Constraint
        Dim parent As ExplorerForm

        parent = CType(Me.MdiParent, ExplorerForm)
        ' A current row must exist; the buttons are disabled and double click is guarded while the
        ' table is empty.
        constraint = CType(ConstraintListGrid.Columns(TagColumn).CellValue(ConstraintListGrid.Row), Constraint)

        parent.EditConstraint(constraint)
    End Sub

    Private Sub ConstraintListForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        InitForm()

        EnableButtons()

        ' When the mdi parent changes size, mdi apps resize all child forms.
        ' At the time of the resize the mdiparent's size may be 0, so its
        ' current size cannot be used to compute the correct size for this form:
        ' the child size saved by the parent is used instead.
        Dim parent As ExplorerForm
        parent = CType(Me.MdiParent, ExplorerForm)
        ResizeForm(parent.ChildSize)

    End Sub

    ''' <summary>
    ''' Empty hook for subclasses, run on Load before the buttons are enabled.
    ''' </summary>
    Protected Overridable Sub InitForm()

    End Sub
    Private Sub AddBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles AddBtn.Click

        Dim parent As ExplorerForm
        parent = CType(Me.MdiParent, ExplorerForm)

        parent.AddNewConstraint()

    End Sub

    Private Sub ModifyBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ModifyBtn.Click
        EditSelectedConstraint()
    End Sub

    'Before closing this form this function must be called to set the values
    'of the includes flags in the relevant objects
    Public Sub UpdateIncludes()
        Dim i As Integer
        For i = 0 To m_GridData.Rows.Count - 1
            Dim row As DataRow = m_GridData.Rows(i)
            Dim con As Constraint = CType(row.Item(TagColumn), Constraint)
            ' Checking a box changes only the table; Included on the object is set only here.
            con.Included = Convert.ToBoolean(row.Item(IncludeColumn))
        Next
    End Sub

    Private Sub DeleteBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles DeleteBtn.Click
        ' Retrieve the selected constraint
        Dim constraint As Constraint
        Dim parent As ExplorerForm

        parent = CType(Me.MdiParent, ExplorerForm)
        constraint = CType(ConstraintListGrid.Columns(TagColumn).CellValue(ConstraintListGrid.Row), Constraint)

        ' The parent performs the deletion; this handler removes no row itself.
        parent.DeleteConstraint(constraint)
    End Sub

    ' Remove a constraint from the list
    Public Sub DeleteConstraint(ByVal con As Constraint)

        Dim row As DataRow = FindConstraintInGrid(con)
        ' Rows added by AddConstraintToList are in the Added state unless changes are accepted;
        ' Delete then removes them from Rows, so the loops over Rows do not meet deleted rows.
        row.Delete()

        EnableButtons()

        ResizeGrid()

        SetErrorProvider()
    End Sub

	Private Sub ConstraintListGrid_BeforeColEdit(ByVal sender As System.Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColEditEventArgs) Handles ConstraintListGrid.BeforeColEdit

		'Only the include column is editable
		If e.ColIndex <> IncludeColumn Then
			' Cancelling edits on every other column leaves the check boxes as the only editable
			' cells.
			e.Cancel = True
		End If
	End Sub

    Private Sub ConstraintListGrid_AfterColUpdate(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColEventArgs) Handles ConstraintListGrid.AfterColUpdate

        'The only editable column is the include column
        If e.ColIndex = IncludeColumn Then
            Dim conNew As Constraint
            ' Validation runs only when the box is being checked; clearing it skips validation.
            Dim include As Boolean = CType(ConstraintListGrid.Item(ConstraintListGrid.Row, IncludeColumn), Boolean)
            If include Then
                ' A COptQuestException is caught with no message; any other exception is shown.
                ' SetErrorProvider runs afterwards either way.
                Try
                    conNew = CType(ConstraintListGrid.Item(ConstraintListGrid.Row, TagColumn), Constraint)
                    'Bug 7475: need to validate new constraint before including in 
                    'the subset that is optimized
                    m_problem.ValidateConstraint(conNew)
                Catch excSet As com.qualavan.optquest.COptQuestException
                Catch exSet As System.Exception
                    OptQuestEx.ShowException(exSet)
                End Try
            End If

            SetErrorProvider()
        End If

    End Sub

    Private Sub ConstraintListGrid_ColResize(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColResizeEventArgs) Handles ConstraintListGrid.ColResize
        'Resize the grid to fit the new column widths.
        Grid.SetGridHeight(ConstraintListGrid, m_GridData, Panel1.Location.Y - ConstraintListGrid.Top - 8)

    End Sub

    Private Sub ConstraintListGrid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles ConstraintListGrid.DoubleClick
        Try
            ' Respond to double clicks in the same way as
            ' pressing the modify button.
            If m_GridData.Rows.Count > 0 Then
                EditSelectedConstraint()
            End If

        Catch exDbl As Exception
            OptQuestEx.ShowException(exDbl)
        End Try
    End Sub

    Private Sub ConstraintListGrid_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles ConstraintListGrid.FetchCellStyle

        ' Colorize columns containing expressions that are not well formed
        Try
            Dim con As Constraint
            con = CType(ConstraintListGrid.Columns(TagColumn).CellValue(e.Row), Constraint)
            ' Called for every column with FetchStyle set, so all cells of an invalid row except
            ' the check box turn yellow.
            If Not con.ValidExpression Then
                e.CellStyle.BackColor = System.Drawing.Color.Yellow
                e.CellStyle.ForeColor = System.Drawing.Color.Black
            End If
        Catch Exp As Exception
            OptQuestEx.ShowException(Exp)
        End Try

    End Sub

    Private Sub SetErrorProvider()
        Try
            ErrorProvider1.SetIconAlignment(ConstraintListGrid,
              System.Windows.Forms.ErrorIconAlignment.TopLeft)

            ' Clearing first hides the icon when no included row is invalid.
            ErrorProvider1.SetError(ConstraintListGrid, "")
            'If any rows are included and have invalid expressions,
            'post the error message
            Dim i As Integer
            For i = 0 To m_GridData.Rows.Count - 1
                Dim row As DataRow = m_GridData.Rows(i)
                Dim constraint As Constraint = CType(row.Item(TagColumn), Constraint)
                Dim include As Boolean = CType(row.Item(IncludeColumn), Boolean)
                If include AndAlso (Not constraint.ValidExpression) Then
                    Dim resLoader As ResourceManager = _
                     New System.Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
                    ' One message covers the whole grid, so the first match ends the scan.
                    ErrorProvider1.SetError(ConstraintListGrid, resLoader.GetString("STR_ERRORINEXP"))
                    'Exit loop
                    Return
                End If
            Next

        Catch Exp As Exception
            OptQuestEx.ShowException(Exp)
        End Try

    End Sub

    ' Send contents of grid to a printer
    Public Sub Print()
        Try
            Dim parent As ExplorerForm
            parent = CType(Me.MdiParent, ExplorerForm)
            Grid.PrintGrid(ConstraintListGrid, parent.CurrentFile)

        Catch Exp As Exception
            OptQuestEx.ShowException(Exp)
        End Try
    End Sub

    Private Sub EnableButtons()
        Dim enableButtonYes As Boolean
        ' We do not encapsulate the grid functionality in a class
        ' with properties other than the grid itself because 
        ' the column indexes for different grids will vary
        If (m_GridData Is Nothing) Then
            enableButtonYes = False
        Else
            If m_GridData.Rows.Count = 0 Then
                enableButtonYes = False
            Else
                enableButtonYes = True
            End If
        End If

        ModifyBtn.Enabled = enableButtonYes
        DeleteBtn.Enabled = enableButtonYes
    End Sub

    Private Sub ConstraintListForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        SetErrorProvider()
        ' True keeps the existing column layout, so the hidden tag column and check box
        ' presentation survive the rebind.
        ConstraintListGrid.Rebind(True)

    End Sub
End Class
