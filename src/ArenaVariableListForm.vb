' Shows decision variables in a grid, optionally limited to one category, and manages the extra
' button that adds elements of an array variable. CreateVariablesDataTable builds an 11-column
' table whose column order must match the index properties in the "Instance Variables" region.
' FillRow fills one row per variable. The last column keeps the DecisionVariable object itself,
' and GridSelectChange, CellStyle, AddArrayElement and the Activated handler read it back to
' decide button states, cell colours and the variable to act on. Rows for whole arrays cannot be
' modified directly; instead AddArrayElement opens a dialog and passes the chosen element to the
' parent explorer form.
Imports C1.Win.C1TrueDBGrid
Imports System.Math

Partial Public Class ArenaVariableListForm
    Inherits VariableListForm

#Region "Class data"
    ''' <summary>
    ''' Category filter given at construction; an empty string means every category is shown. Its
    ''' Length is read directly in several places, so it must not be Nothing.
    ''' </summary>
    Protected m_category As String
#End Region

#Region "Instance Properties"
    ''' <summary>
    ''' Base name passed to ResourceManager for this form's localized labels, captions and column
    ''' headers.
    ''' </summary>
    Protected Overrides ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ArenaVariableListFormStrings"
        End Get
    End Property
#End Region

#Region "Constructor"
    ''' <summary>
    ''' Passing "" as category lists variables of all categories and keeps the category column
    ''' visible.
    ''' </summary>
    Public Sub New(ByVal parent As ExplorerForm, ByVal category As String)
        MyBase.New(parent)
        m_category = category
    End Sub
#End Region

#Region "Instance Variables"
    ' Class representing columns in table
    ' This could be reduced, but spacing is left
    ' in case a column or two should be added in the future.
    Protected Overrides ReadOnly Property IncludeColumn() As Integer
        Get
            ' These indexes address both the DataTable columns and the grid columns, so they must
            ' stay in the same order in which CreateVariablesDataTable adds the columns; index 0
            ' is the Boolean include column.
            Return 0
        End Get
    End Property
    ''' <summary>
    ''' Column 1 holds the variable's category; SetGridProperties hides it when the form is fixed to
    ''' one category.
    ''' </summary>
    Protected ReadOnly Property CategoryColumn() As Integer
        Get
            Return 1
        End Get
    End Property
    Protected Overrides ReadOnly Property NameColumn() As Integer
        Get
            Return 2
        End Get
    End Property
    ''' <summary>
    ''' Column 3 receives ControlTypeAsText, the resource or variable kind of the underlying
    ''' control.
    ''' </summary>
    Protected ReadOnly Property ArenaControlTypeColumn() As Integer
        Get
            Return 3
        End Get
    End Property

    ''' <summary>
    ''' For whole-array rows, FillRow puts the localized array text here instead of the variable's
    ''' own type text.
    ''' </summary>
    Protected Overrides ReadOnly Property TypeColumn() As Integer
        Get
            Return 4
        End Get
    End Property

    Protected Overrides ReadOnly Property LowerBoundColumn() As Integer
        Get
            Return 5
        End Get
    End Property

    Protected Overrides ReadOnly Property SuggestedValueColumn() As Integer
        Get
            Return 6
        End Get
    End Property

    Protected Overrides ReadOnly Property UpperBoundColumn() As Integer
        Get
            Return 7
        End Get
    End Property

    Protected Overrides ReadOnly Property StepSizeColumn() As Integer
        Get
            Return 8
        End Get
    End Property
    Protected Overrides ReadOnly Property DescrColumn() As Integer
        Get
            Return 9
        End Get
    End Property

    ''' <summary>
    ''' Column 10 stores the DecisionVariable object, which lets any grid row be mapped back to its
    ''' variable.
    ''' </summary>
    Protected Overrides ReadOnly Property TagColumn() As Integer
        Get
            Return 10
        End Get
    End Property


    Protected Overrides ReadOnly Property MaxGridHeight() As Integer
        Get
            ' Leaves room between the grid top and Panel1 for the add-array button plus a 16-pixel
            ' margin, so the button placed under the grid never overlaps the panel.
            Return Panel1.Location.Y - VarListGrid.Top - BtnAddArray.Height - 16
        End Get
    End Property

#End Region

#Region "Initialize form"
    ''' <summary>
    ''' The labels and the grid caption are set before the base initialization runs.
    ''' </summary>
    Protected Overrides Sub InitForm()
        Try
            ' Setup form and labels ---------------
            Dim strings As New Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
            Dim strControls As String = strings.GetString("STR_CONTROLS")
            ' With no category the caption joins the controls text and the summary text; with
            ' category "X" it is "X" followed by the summary text.
            If m_category.Length = 0 Then
                LabelVariable.Text = strControls
                VarListGrid.Caption = strControls & " " & strings.GetString("STR_SUMMARY")
            Else
                LabelVariable.Text = strControls & " " & m_category
                VarListGrid.Caption = m_category & " " & strings.GetString("STR_SUMMARY")
            End If
            BtnAddArray.Visible = True

            MyBase.InitForm()

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
#End Region

#Region "Inherited from VariableListForm"

    Protected Overrides Sub ResizeGrid()
        MyBase.ResizeGrid()
        ' Keeps the add-array button left-aligned with the grid and 8 pixels below its bottom
        ' edge; this must run after the base resize has changed the grid height.
        BtnAddArray.Location = New System.Drawing.Point(VarListGrid.Location.X, VarListGrid.Top + VarListGrid.Height + 8)
    End Sub

    Protected Overrides Sub ResizeGridHeight()
        ' Replaces the base height logic so the button is moved again each time the grid height is
        ' recomputed.
        Grid.SetGridHeight(VarListGrid, m_GridData, MaxGridHeight)
        BtnAddArray.Location = New System.Drawing.Point(VarListGrid.Location.X, VarListGrid.Top + VarListGrid.Height + 8)
    End Sub


    ' This function will determine if a variable should be displayed on this page.
    Protected Overrides Function ShowVariable(ByVal var As DecisionVariable) As Boolean
        ' If not category specified, show everything
        If m_category.Length = 0 Then
            Return True
        Else
            ' String.Equals is case-sensitive and ordinal, so a category differing only in letter
            ' case is not shown.
            If String.Equals(m_category, var.SimulationVar.Category) Then
                Return True
            Else
                Return False
            End If
        End If
    End Function

    Protected Overrides Sub FillRow(ByVal row As System.Data.DataRow, ByVal var As DecisionVariable)
        Dim strings As New Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
        Try

            row(Me.IncludeColumn) = var.Included
            row(Me.CategoryColumn) = var.SimulationVar.Category
            row(Me.NameColumn) = var.Name
            row(Me.ArenaControlTypeColumn) = var.SimulationVar.ControlTypeAsText
            ' A whole array shows the array label in the type column, because its own numeric type
            ' does not apply to a single value.
            If var.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAY Then
                row(Me.TypeColumn) = strings.GetString("STR_ARRAY")
            Else
                row(Me.TypeColumn) = var.TypeAsText
            End If
            row(Me.LowerBoundColumn) = var.LowerBound
            row(Me.SuggestedValueColumn) = var.SuggestedValue
            row(Me.UpperBoundColumn) = var.UpperBound
            row(Me.StepSizeColumn) = var.DiscreteStepSizeAsText
            row(Me.DescrColumn) = var.Description
            ' The variable object itself goes into the hidden tag column so later handlers can
            ' retrieve it from the row index.
            row(TagColumn) = var
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Protected Overrides Sub GridSelectChange()
        Try
            ' With exactly one row selected, Add Array is enabled only for an array row and Modify
            ' only for a non-array row.
            If VarListGrid.SelectedRows.Count = 1 Then
                Dim selected As Integer = VarListGrid.SelectedRows.Item(0)
                Dim var As DecisionVariable = CType(VarListGrid.Columns(Me.TagColumn).CellValue(selected), DecisionVariable)
                If var.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAY Then
                    BtnAddArray.Enabled = True
                    ModifyBtn.Enabled = False
                Else
                    BtnAddArray.Enabled = False
                    ModifyBtn.Enabled = True
                End If
            Else
                ' With zero or several rows selected, Add Array is always off. Modify is turned
                ' off as soon as any selected row is an array; with zero rows the loop does
                ' nothing, so Modify ends enabled.
                BtnAddArray.Enabled = False
                For i As Integer = 0 To VarListGrid.SelectedRows.Count - 1
                    Dim selected As Integer = VarListGrid.SelectedRows.Item(i)
                    Dim var As DecisionVariable = CType(VarListGrid.Columns(Me.TagColumn).CellValue(selected), DecisionVariable)
                    If (var.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAY) Then
                        ModifyBtn.Enabled = False
                        Exit Sub
                    End If
                Next
                ModifyBtn.Enabled = True
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ' This function used to add variables from the Selected variables window
    Public Overrides Sub AddVariableToList(ByVal var As DecisionVariable)
        Try
            ' Variables outside this form's category are ignored.
            If Me.ShowVariable(var) = False Then Return

            ' Before the grid is bound there is no table to add to, so the call does nothing.
            If Me.VarListGrid.DataSource Is Nothing Then Return

            Dim drow As DataRow
            Dim rowVar As DecisionVariable
            ' Duplicates are detected by reference (Is), so an existing row is selected rather
            ' than added twice; a separate object with equal values still gets its own row.
            For Each drow In m_GridData.Rows
                rowVar = drow(Me.TagColumn)

                ' If variable already exists, select it in grid
                If rowVar Is var Then
                    SelectVariable(var)
                    Exit Sub
                End If
            Next

            ' Add new row to grid's internal data
            drow = m_GridData.NewRow()
            ' Fill data into grid's internal data
            FillRow(drow, var)
            ' After the row is added it is selected, the grid is resized to fit, and the error
            ' markers are refreshed.
            m_GridData.Rows.Add(drow)
            SelectVariable(var)
            ' Automatically resize the grid if it's the right thing to do
            ResizeGrid()
            SetErrorProvider()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    ' This sub-routine also creates a variable table.  However, for arena, there may be an additional
    ' column added to the table which indicates the category of the variable.  This category is used
    ' to link the variable with a control, and will not be shown since the control itself is shown
    ' in the grid.
    Protected Overrides Sub CreateVariablesDataTable()
        Try
            Dim strings As New Resources.ResourceManager(MyStrings, Me.GetType.Assembly)
            Dim col As DataColumn
            ' Replaces any earlier table. Columns are added in index order 0 to 10 with localized
            ' headers; bounds and suggested value are Double, the step size is text.
            m_GridData = New DataTable("VariableGridList")

            col = New DataColumn(strings.GetString("STR_INCLUDED"), Type.GetType("System.Boolean"))
            m_GridData.Columns.Add(col)
            col = New DataColumn(strings.GetString("STR_CATEGORY"), Type.GetType("System.String"))
            m_GridData.Columns.Add(col)
            col = New DataColumn(strings.GetString("STR_NAME"), Type.GetType("System.String"))
            m_GridData.Columns.Add(col)
            col = New DataColumn(strings.GetString("STR_ELEMENT"), Type.GetType("System.String"))
            m_GridData.Columns.Add(col)
            col = New DataColumn(strings.GetString("STR_TYPE"), Type.GetType("System.String"))
            m_GridData.Columns.Add(col)
            col = New DataColumn(strings.GetString("STR_LB"), Type.GetType("System.Double"))
            m_GridData.Columns.Add(col)
            col = New DataColumn(strings.GetString("STR_SUGGVAL"), Type.GetType("System.Double"))
            m_GridData.Columns.Add(col)
            col = New DataColumn(strings.GetString("STR_UB"), Type.GetType("System.Double"))
            m_GridData.Columns.Add(col)
            col = New DataColumn(strings.GetString("STR_STEP"), Type.GetType("System.String"))
            m_GridData.Columns.Add(col)
            col = New DataColumn(strings.GetString("STR_DESCR"), Type.GetType("System.String"))
            m_GridData.Columns.Add(col)
            ' The tag column uses a fixed, non-localized name and Object type so it can hold the
            ' DecisionVariable.
            col = New DataColumn("Internal Tag", Type.GetType("System.Object"))
            m_GridData.Columns.Add(col)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Protected Overrides Sub SetGridProperties()
        MyBase.SetGridProperties()
        ' When only one category is listed every row would repeat it, so its display column is
        ' hidden.
        If m_category.Length > 0 Then
            VarListGrid.Splits(0).DisplayColumns(CategoryColumn).Visible = False
        End If
    End Sub


    ''' <summary>
    ''' On each activation, the include checkbox of every row is reloaded from its variable's
    ''' Included value, so the grid shows the variables' current state.
    ''' </summary>
    Private Sub ArenaVariableListForm_Activated(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Me.Activated
        Try
            Dim drow As DataRow
            Dim rowVar As DecisionVariable
            For Each drow In m_GridData.Rows
                rowVar = CType(drow(Me.TagColumn), DecisionVariable)
                drow(Me.IncludeColumn) = rowVar.Included
            Next
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub


    ' This function allows the user to change the cell background colors of the grid.
    Protected Overrides Sub CellStyle(ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs)
        Try

            ' The row's variable is read from the tag column for the row being painted.
            Dim var As DecisionVariable = CType(VarListGrid.Columns(TagColumn).CellValue(e.Row), DecisionVariable)
            ' Whole arrays only get a grey include cell. For other rows, an invalid variable turns
            ' every cell except the include cell yellow with black text.
            If var.SimulationVar.ArrayType = SimulationVariable.ArenaVarElementType.ARRAY Then
                If e.Col = IncludeColumn Then
                    e.CellStyle.BackColor = Color.LightGray
                End If
            Else
                If e.Col <> IncludeColumn Then
                    If Not var.Valid Then
                        e.CellStyle.BackColor = Color.Yellow
                        e.CellStyle.ForeColor = Color.Black
                    End If
                End If
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

    Protected Overrides Sub AddArrayElement()
        Try
            ' Adding an element needs exactly one selected array row; otherwise the button is
            ' disabled and nothing else happens.
            If VarListGrid.SelectedRows.Count > 1 Then
                BtnAddArray.Enabled = False
                Exit Sub
            End If
            Dim selected As Integer = VarListGrid.SelectedRows.Item(0)
            Dim var As DecisionVariable = CType(VarListGrid.Columns(Me.TagColumn).CellValue(selected), DecisionVariable)
            If var.SimulationVar.ArrayType <> SimulationVariable.ArenaVarElementType.ARRAY Then
                BtnAddArray.Enabled = False
                Exit Sub
            End If

            ' The dialog picks the element indexes. Only on OK does the MDI parent, cast to
            ' ArenaExplorerForm, add the element variable using Dimension1 and Dimension2.
            Dim form As ArenaSelectArrayElementForm = New ArenaSelectArrayElementForm(var)
            If form.ShowDialog() = DialogResult.OK Then
                Dim mainFrm As ArenaExplorerForm = CType(Me.MdiParent, ArenaExplorerForm)
                mainFrm.AddArrayElementVariable(var, form.Dimension1, form.Dimension2)
            End If
            ' The dialog is closed and released whatever the user chose.
            form.Close()
            form.Dispose()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub
#End Region

End Class
