Option Explicit On
Option Strict On

Imports System
Imports System.Data
Imports System.Drawing
Imports System.Windows.Forms
Imports QualaVan.OptQuestNET
Imports System.Runtime.InteropServices
Imports C1.Win.C1TrueDBGrid
Imports Microsoft.Win32
Imports QualaVan.OptQuestNET.Interop


''' <summary>
''' Provides a base class for a form that displays a list of variables in a spreadsheet type format.
''' </summary>
Public Class VariableListForm
    Inherits System.Windows.Forms.Form

#Region " Class data "
    Protected m_MyStrings As String
    Protected m_Vars As DecisionVariableCollection
    Protected m_GridData As DataTable
#End Region ' Class data

#Region " Properties "

    Public Property Variables() As DecisionVariableCollection
        Get
            Return m_Vars
        End Get
        Set(ByVal Value As DecisionVariableCollection)
            m_Vars = Value
        End Set
    End Property

#End Region ' Properties

    ''' <summary>
    ''' CreateVariablesDataTable is overridable and runs inside this constructor. A derived override
    ''' therefore runs before the derived class's own field initializers and constructor code.
    ''' </summary>
    Public Sub New(ByVal [parent] As ExplorerForm)

        MyBase.new()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

        ' create the data table that holds the variable information
        CreateVariablesDataTable()

        ' Clear out the variables
        m_Vars = Nothing

        ' Make this an MDI window
        Me.MdiParent = [parent]

    End Sub

#Region " Protected class elements, to be overridden as necessary "

    ' These must be filled by the derived class. The values returned
    ' must be the column indices that match the column indices
    ' assigned in the Designer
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
    Protected Overridable ReadOnly Property TypeColumn() As Integer
        Get
            Return 2
        End Get
    End Property
    Protected Overridable ReadOnly Property LowerBoundColumn() As Integer
        Get
            Return 3
        End Get
    End Property
    Protected Overridable ReadOnly Property SuggestedValueColumn() As Integer
        Get
            Return 4
        End Get
    End Property
    Protected Overridable ReadOnly Property UpperBoundColumn() As Integer
        Get
            Return 5
        End Get

    End Property
    Protected Overridable ReadOnly Property StepSizeColumn() As Integer
        Get
            Return 6
        End Get
    End Property
    Protected Overridable ReadOnly Property DescrColumn() As Integer
        Get
            Return 7
        End Get
    End Property
    ''' <summary>
    ''' Every lookup of a variable from a row casts the value in this column, so it must always hold
    ''' a DecisionVariable.
    ''' </summary>
    Protected Overridable ReadOnly Property TagColumn() As Integer
        Get
            Return 8
        End Get
    End Property

#End Region ' Protected virtual class elements

#Region " Private class methods "

    Protected Overridable ReadOnly Property MyStrings() As String
        Get
            ' This is the base name of the resource table used for column headers and the error
            ' message. Derived forms can override it to use their own strings.
            Return "QualaVan.OptQuestNETApp.VariableListFormStrings"
        End Get
    End Property

    ''' <summary>
    ''' Specifies whether a given variable should be shown. Can be overridden to
    ''' selectively display only variables desired. Default is to show all variables.
    ''' </summary>
    ''' <param name="var">Decision variable</param>
    ''' <returns>True if the variable is to be shown, false if not</returns>
    ''' <remarks>Should be overridden for derived class</remarks>
    Protected Overridable Function ShowVariable(ByVal [var] As DecisionVariable) As Boolean

        Return True

    End Function

    ''' <summary>
    ''' Return the maximum grid height that can be displayed. Can be overridden
    ''' if your form has controls other than just the variable list and the list is
    ''' not the top-most control.
    ''' </summary>
    ''' <value>Maximum grid height if form is height of client area of MDI parent</value>
    Protected Overridable ReadOnly Property MaxGridHeight() As Integer
        Get
            ' Space from the grid's top to the top of the button panel, less an 8 pixel margin.
            ' For example, with Panel1 at Y 400 and the grid top at 8, this gives 384.
            Return (Panel1.Location.Y - VarListGrid.Top - 8)
        End Get
    End Property

    Protected ReadOnly Property MaxGridWidth() As Integer
        Get
            ' Form width from the grid's left edge, less an 8 pixel margin. For example, a width
            ' of 600 with the grid at left 8 gives 584.
            Return (Me.Width - VarListGrid.Left - 8)
        End Get
    End Property

    ''' <summary>
    ''' Create the data table that hold the variables. Can be changed in the future
    ''' to provide more specific variable information, but for now we put everything 
    ''' in the data table
    ''' </summary>
    Protected Overridable Sub CreateVariablesDataTable()

        Try

            Dim Column As DataColumn

            Dim Res As New Resources.ResourceManager(Me.MyStrings, Me.GetType.Assembly)

            ' create the data table
            m_GridData = New DataTable("VariableGridList")

            ' define the columns
            Column = New DataColumn(Res.GetString("STR_INCLUDED"), Type.GetType("System.Boolean"))
            ' Columns are added in the order 0 to 8, matching the default column index properties.
            m_GridData.Columns.Add(Column)
            Column = New DataColumn(Res.GetString("STR_NAME"), Type.GetType("System.String"))
            m_GridData.Columns.Add(Column)
            Column = New DataColumn(Res.GetString("STR_TYPE"), Type.GetType("System.String"))
            m_GridData.Columns.Add(Column)
            Column = New DataColumn(Res.GetString("STR_LB"), Type.GetType("System.Double"))
            m_GridData.Columns.Add(Column)
            Column = New DataColumn(Res.GetString("STR_SUGGVAL"), Type.GetType("System.Double"))
            m_GridData.Columns.Add(Column)
            Column = New DataColumn(Res.GetString("STR_UB"), Type.GetType("System.Double"))
            m_GridData.Columns.Add(Column)
            Column = New DataColumn(Res.GetString("STR_STEP"), Type.GetType("System.String"))
            m_GridData.Columns.Add(Column)
            Column = New DataColumn(Res.GetString("STR_DESCR"), Type.GetType("System.String"))
            m_GridData.Columns.Add(Column)
            ' The tag column holds the DecisionVariable object itself under a fixed, unlocalized
            ' name. SetGridProperties hides it.
            Column = New DataColumn("Internal Tag", Type.GetType("System.Object"))
            m_GridData.Columns.Add(Column)

        Catch e As Exception

            OptQuestEx.ShowException(e)

        End Try

    End Sub

    Public Sub ResizeForm(ByVal size As System.Drawing.Size)
        ' The size is set first because MaxGridWidth and MaxGridHeight are read from the new form
        ' and panel positions.
        Me.Size = size

        ResizeGrid()

    End Sub

#End Region ' Private class methods

#Region " Protected class methods "

    Public Overridable Sub AddVariableToList(ByVal [var] As DecisionVariable)

    End Sub

    Public Sub UpdateVariableInList(ByVal [var] As DecisionVariable)

        Dim DataRow As DataRow

        Try

            ' Variables hidden by ShowVariable were never put in the grid. Any variable not found
            ' in the grid is skipped with no message.
            If (Not Me.ShowVariable([var])) Then Return ' Nope - just exit

            DataRow = FindVariableInGrid([var])

            If Not DataRow Is Nothing Then

                ' Make sure this variable is selected
                SelectVariable([var])

                ' The row is overwritten in place, including the tag, so its position in the table
                ' does not change.
                FillRow(DataRow, [var])

                ' Resize the variable grid
                Grid.ColumnAutoSize(VarListGrid)
                ResizeGrid()

                ' Update error provider if necessary
                SetErrorProvider()

            End If

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Sub

    ''' <summary>
    ''' If one variable is selected, call the explorer form's EditVariable method.
    ''' Otherwise, call EditVariableList.
    ''' </summary>
    Private Sub EditSelectedVariable()

        Dim Form As ExplorerForm
        Dim DesVar As DecisionVariable
        Dim VarList As DecisionVariableCollection
        Dim Idx As Integer

        Try

            ' Get the explorer form
            Form = CType(Me.MdiParent, ExplorerForm)

            If VarListGrid.SelectedRows.Count > 1 Then

                ' Pass the variables to the explorer form for editing. Note that currently
                ' we cannot support making different variables discrete in a collection, since
                ' each variable has its own set of discrete values. So while we can change
                ' the LB and UB and SV for a group of variables, if one variable has a discrete
                ' value set, then there is no way to enter the values for those variables that
                ' will be appropriate for those variables as well.
                VarList = New DecisionVariableCollection
                For Idx = 0 To VarListGrid.SelectedRows.Count - 1
                    ' SelectedRows holds grid row indices, and the variable itself is read from
                    ' the hidden tag column of each one.
                    DesVar = CType(VarListGrid.Columns(TagColumn).CellValue( _
                        VarListGrid.SelectedRows(Idx)), DecisionVariable)
                    ' Variables that do not allow inclusion are left out of the list.
                    ' EditVariableList is still called, even with an empty list when every
                    ' selected row was excluded.
                    If DesVar.AllowInclude Then
                        VarList.Add(DesVar)
                    Else
                        ' Call GridSelectChange here - if we got here by the set of
                        ' selected rows containing a bad row, we must update the button status
                        ' to be sure they're up to date.
                        GridSelectChange()
                    End If
                Next Idx

                Form.EditVariableList(VarList)

            Else

                ' With zero or one selected rows, the grid's current row is edited, not the
                ' selected one.
                DesVar = CType(VarListGrid.Columns(TagColumn).CellValue(VarListGrid.Row), DecisionVariable)
                If DesVar.AllowInclude Then
                    Form.EditVariable(DesVar)
                Else
                    ' Call GridSelectChange here - if we got here by the row indicated by
                    '   the current row of the grid was bad, we must update the button status
                    '   to be sure they're up to date.
                    GridSelectChange()
                End If

            End If

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Fills the specified data row with the values from the specified variable
    ''' </summary>
    ''' <param name="row">Data row to be filled</param>
    ''' <param name="var">Decision variable</param>
    Protected Overridable Sub FillRow(ByVal row As DataRow, ByVal [var] As DecisionVariable)

        Dim Res As New Resources.ResourceManager(Me.MyStrings, Me.GetType.Assembly)

        Try

            ' These indices must match the column order created in CreateVariablesDataTable. A
            ' derived class that changes a column property must create its table to match.
            row(IncludeColumn) = [var].Included
            row(NameColumn) = [var].Name
            row(TypeColumn) = [var].TypeAsText
            row(LowerBoundColumn) = [var].LowerBound
            row(SuggestedValueColumn) = [var].SuggestedValue
            row(UpperBoundColumn) = [var].UpperBound
            row(DescrColumn) = [var].Description
            ' The step column is a string column, so the text form of the step size is stored.
            row(StepSizeColumn) = [var].DiscreteStepSizeAsText
            row(TagColumn) = [var]

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Find a decision variable in the grid
    ''' </summary>
    ''' <param name="var">Decision variable</param>
    ''' <returns>DataRow has the variable, or null if not found</returns>
    Private Function FindVariableInGrid(ByVal [var] As DecisionVariable) As DataRow

        Dim Row As DataRow
        Dim Idx As Integer

        For Idx = 0 To m_GridData.Rows.Count - 1

            Row = m_GridData.Rows(Idx)
            ' The match is by reference. A different DecisionVariable object with equal values is
            ' not found, and the first matching row is returned.
            If Row.Item(TagColumn) Is [var] Then Return Row

        Next Idx

        Return Nothing

    End Function

    ''' <summary>
    ''' Make the given variable selected in the grid
    ''' </summary>
    ''' <param name="var">Variable to be selected</param>
    Protected Sub SelectVariable(ByVal [var] As DecisionVariable)

        Dim rowVar As DecisionVariable
        Dim Idx As Integer

        Try

            ' Check if the grid is not yet populated
            If VarListGrid.DataSource Is Nothing Then Return

            ' Clear the currently selected rows
            VarListGrid.SelectedRows.Clear()

            For Idx = 0 To m_GridData.Rows.Count - 1

                rowVar = CType(VarListGrid.Columns(TagColumn).CellValue(Idx), DecisionVariable)
                If rowVar Is [var] Then

                    ' Select the row
                    VarListGrid.SelectedRows.Add(Idx)
                    ' We have to call GridSelectChange now since apparently assigning a row
                    ' in code doesn't produce a SelChange event
                    GridSelectChange()

                    ' Exit loop
                    Return

                End If

            Next Idx

        Catch e As Exception

            OptQuestEx.ShowException(e)

        End Try

    End Sub

    ''' <summary>
    ''' Copies the checkbox state from the grid back into each variable. Returns True if any
    ''' variable changed. If an exception is shown, it returns False.
    ''' </summary>
    Public Function UpdateIncludes() As Boolean

        Dim UpdatesMade As Boolean = False

        Try

            Dim Idx As Integer
            Dim DataRow As DataRow
            Dim Include As Boolean
            Dim VariableTag As DecisionVariable

            For Idx = 0 To m_GridData.Rows.Count - 1

                DataRow = m_GridData.Rows(Idx)

                ' Extract the variable objects from the row data object
                VariableTag = CType(DataRow.Item(TagColumn), DecisionVariable)

                ' Now extract the include flag from the data object
                Include = Convert.ToBoolean(DataRow.Item(IncludeColumn))

                ' Variables are only written when the flag differs, so the return value reports
                ' real changes only.
                If VariableTag.Included <> Include Then

                    ' Change the include values in the decision variables
                    VariableTag.Included = Include

                    UpdatesMade = True

                End If

            Next Idx

            Return UpdatesMade

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Function

    Private Sub VariableListForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Load

        ' InitForm runs before LoadGrid so derived setup is in place before rows are filled.
        InitForm()

        LoadGrid()

        ' Set the size of the form to be the child size from the parent
        Dim Explorer As ExplorerForm
        Explorer = CType(Me.MdiParent, ExplorerForm)
        ' Resizing comes last because ResizeGrid sizes the grid from the rows loaded above.
        ResizeForm(Explorer.ChildSize)

    End Sub

    Protected Overridable Sub InitForm()
        ' Do nothing in base class
    End Sub

    ''' <summary>
    ''' Loads the variables into the grid to be displayed. Can be overridden as necessary
    ''' </summary>
    Protected Sub LoadGrid()

        Dim Row As DataRow
        Dim [var] As DecisionVariable

        Try

            ' Add the rows to the data table
            For Each [var] In m_Vars

                ' Show only the variables that the derived class wants
                If ShowVariable([var]) Then

                    Row = m_GridData.NewRow

                    ' Fill in the values in the new row
                    FillRow(Row, [var])

                    ' Add the new row to the data table
                    m_GridData.Rows.Add(Row)

                End If

            Next [var]

            ' Set the data source and initialize the grid control
            VarListGrid.DataSource = m_GridData
            ' The grid's columns come from the bound table, so column settings can only be applied
            ' after DataSource is set.
            SetGridProperties()

            Grid.ColumnAutoSize(VarListGrid)

            ' Size the grid for the current number of variables
            ResizeGrid()

            ' Mark a list first shown with invalid variables in it
            SetErrorProvider()

            ' Select the first variable
            If m_GridData.Rows.Count > 0 Then
                ' Selecting a row in code raises no SelChange, so GridSelectChange is called
                ' directly. An empty list leaves nothing selected.
                VarListGrid.SelectedRows.Add(0)
                GridSelectChange()
            End If

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Sets some properties on the variable display grid. Can be overridden by
    ''' derived classes to have a different display for the derived class.
    ''' </summary>
    Protected Overridable Sub SetGridProperties()

        Dim Index As Integer

        Try

            ' Let the user include or exclude a variable by clicking in the variable grid
            VarListGrid.Columns(Me.IncludeColumn).ValueItems.Presentation = C1.Win.C1TrueDBGrid.PresentationEnum.CheckBox

            ' Turn on sorting so the user can sort the columns by name, lower bound, or upper bound
            VarListGrid.Columns(Me.NameColumn).SortDirection = C1.Win.C1TrueDBGrid.SortDirEnum.Ascending

            ' Align the step size values
            VarListGrid.Splits(0).DisplayColumns(Me.StepSizeColumn).Style.HorizontalAlignment = C1.Win.C1TrueDBGrid.AlignHorzEnum.Far

            ' Hide Tag column
            VarListGrid.Splits(0).DisplayColumns(Me.TagColumn).Visible = False

            ' Always fetch a cell style so that they can be changed as necessary in the grid events
            With VarListGrid.Splits(0)
                For Index = 0 To VarListGrid.Columns.Count - 1
                    ' FetchStyle must be on for a column to raise FetchCellStyle. Without it,
                    ' CellStyle would not highlight invalid variables in that column.
                    .DisplayColumns(Index).FetchStyle = True
                Next Index
            End With

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Sub

#End Region ' Protected class methods

#Region " Public Class methods "

    ''' <summary>
    ''' This method will resize the grid to the correct height and width
    ''' </summary>
    Protected Overridable Sub ResizeGrid()

        ' Set the height and width of the variable grid to fit its contents
        Grid.SetGridWidth(VarListGrid, MaxGridWidth)
        ' The height depends on the number of rows in the table, capped at MaxGridHeight.
        Grid.SetGridHeight(VarListGrid, m_GridData, MaxGridHeight)

    End Sub

#End Region ' Public class methods

#Region " Internal event handlers "

    Private Sub SelectAllBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles SelectAllBtn.Click
        SelectAllVariables()
    End Sub

    Protected Sub SelectAllVariables()

        Dim Idx As Integer
        Dim rowVar As DecisionVariable

        Try

            For Idx = 0 To m_GridData.Rows.Count - 1

                ' Get the variable from the grid
                rowVar = CType(m_GridData.Rows(Idx).Item(TagColumn), DecisionVariable)

                ' Only select the variable if it can be seleccted
                If rowVar.AllowInclude Then
                    ' Select the row
                    m_GridData.Rows(Idx).Item(IncludeColumn) = True
                End If

            Next Idx

        Catch e As Exception

            OptQuestEx.ShowException(e)

        End Try

    End Sub

    Private Sub ClearAllBtn_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ClearAllBtn.Click
        ClearAllVariables()
    End Sub

    Protected Overridable Sub ClearAllVariables()

        Dim Idx As Integer
        Dim rowVar As DecisionVariable

        Try

            For Idx = 0 To m_GridData.Rows.Count - 1

                ' Get the variable from the grid
                rowVar = CType(m_GridData.Rows(Idx).Item(TagColumn), DecisionVariable)

                ' Only clear the variable if its selection can be changed
                If rowVar.AllowInclude Then
                    ' Clear the selection
                    m_GridData.Rows(Idx).Item(IncludeColumn) = False
                End If

            Next Idx

        Catch e As Exception

            OptQuestEx.ShowException(e)

        End Try

    End Sub

    Private Sub ModifyBtn_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ModifyBtn.Click
        EditSelectedVariable()
    End Sub

    Private Sub VarListGrid_DoubleClick(ByVal sender As Object, ByVal e As System.EventArgs) Handles VarListGrid.DoubleClick

        ' EditSelectedVariable reads the current row's tag, so an empty grid must not reach it.
        If m_GridData.Rows.Count > 0 Then EditSelectedVariable()

    End Sub

    ''' <summary>
    ''' Do not allow editing of a column in a read-only variable.
    ''' </summary>
    Protected Sub VarListGrid_BeforeColEdit(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.BeforeColEditEventArgs) Handles VarListGrid.BeforeColEdit

        Dim Var As DecisionVariable

        ' Only the include column is editable.
        If e.ColIndex <> Me.IncludeColumn Then
            e.Cancel = True
        End If

        Var = CType(VarListGrid.Columns(TagColumn).CellValue(VarListGrid.Row), DecisionVariable)

        ' A variable that does not allow inclusion cannot have its checkbox changed.
        If Not Var.AllowInclude Then
            e.Cancel = True
        End If

        ' IncludeClicked is called even when the edit was cancelled above, so overrides should
        ' check e.Cancel.
        IncludeClicked(e)

    End Sub

    ''' <summary>
    ''' Handles the sub classed version of the event. Do nothing here
    ''' </summary>
    ''' <param name="e">Event arguments</param>
    ''' <remarks>Do nothing here</remarks>
    Protected Overridable Sub IncludeClicked(ByVal e As C1.Win.C1TrueDBGrid.BeforeColEditEventArgs)

        ' Deliberately empty

    End Sub

    Private Sub VarListGrid_ColResize(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.ColResizeEventArgs) Handles VarListGrid.ColResize
        ' Only the height is recomputed here; the column widths are left as the user set them.
        ResizeGridHeight()
    End Sub

    Protected Overridable Sub ResizeGridHeight()
        Grid.SetGridHeight(VarListGrid, m_GridData, MaxGridHeight)
    End Sub

    Private Sub VarListGrid_FetchCellStyle(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs) Handles VarListGrid.FetchCellStyle
        CellStyle(e)
    End Sub

    Protected Overridable Sub CellStyle(ByVal e As C1.Win.C1TrueDBGrid.FetchCellStyleEventArgs)

        Dim DesVar As DecisionVariable

        Try

            ' The include column keeps its normal style. Every other cell of an invalid variable
            ' turns yellow with black text.
            If e.Col = Me.IncludeColumn Then Return

            ' Get the variable
            DesVar = CType(VarListGrid.Columns(TagColumn).CellValue(e.Row), DecisionVariable)

            If Not DesVar.Valid Then
                e.CellStyle.BackColor = Color.Yellow
                e.CellStyle.ForeColor = Color.Black
            End If

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Checks if the variables in the variable list are
    ''' all valid. If one or more variables are not valid
    ''' then the error provider will display an error
    ''' </summary>
    Protected Sub SetErrorProvider()

        Dim Idx As Integer
        Dim Row As DataRow
        Dim rowVar As DecisionVariable
        Dim Res As System.Resources.ResourceManager

        Try

            ' The error is cleared first and set again only if an invalid variable is found, so a
            ' fixed list loses its error icon.
            ErrorProvider1.SetIconAlignment(Me.VarListGrid, ErrorIconAlignment.TopLeft)
            ErrorProvider1.SetError(Me.VarListGrid, "")

            For Idx = 0 To m_GridData.Rows.Count - 1

                Row = m_GridData.Rows(Idx)
                rowVar = CType(Row.Item(TagColumn), DecisionVariable)

                If Not rowVar.Valid Then

                    Res = New System.Resources.ResourceManager(Me.MyStrings, Me.GetType.Assembly)
                    ErrorProvider1.SetError(Me.VarListGrid, Res.GetString("STR_ERRORINVAR"))

                    ' One invalid variable is enough to show the message, so the scan stops there.
                    Exit For

                End If

            Next Idx

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Sub

    ''' <summary>
    ''' Prints the currently shown variable list
    ''' </summary>
    Public Sub Print()

        Try

            Dim Form As ExplorerForm

            Form = CType(Me.MdiParent, ExplorerForm)
            ' The parent's current file is passed along with the grid for printing.
            Grid.PrintGrid(VarListGrid, Form.CurrentFile)

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Sub

    Private Sub VarListGrid_SelChange(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.CancelEventArgs) Handles VarListGrid.SelChange
        ' Every selection change the grid would make by itself is cancelled. Row selection
        ' therefore comes only from MouseUp, KeyUp and the code in this class, and each of those
        ' calls GridSelectChange itself.
        e.Cancel = True
    End Sub

    ''' <summary>
    ''' Called when the user clicks on a grid cell. Handle selection here. Must only
    ''' modify control values, no data!
    ''' </summary>
    ''' <remarks>Do nothing in base class</remarks>
    Protected Overridable Sub GridSelectChange()

        ' Deliberately empty

    End Sub


    Private Sub BtnAddArray_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles BtnAddArray.Click
        AddArrayElement()
    End Sub

    ''' <summary>
    ''' User has clicked to add an array element
    ''' </summary>
    Protected Overridable Sub AddArrayElement()

        ' Deliberately empty

    End Sub

    ''' <summary>
    ''' Handle user clicking on a grid row
    ''' </summary>
    Private Sub VarListGrid_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles VarListGrid.MouseUp

        Dim Idx As Integer
        Dim TargetRow As Integer

        Try

            TargetRow = VarListGrid.RowContaining(e.Y)

            ' A negative row means the click hit no data row. The selection is left as it was and
            ' GridSelectChange is not called.
            If TargetRow < 0 Then
                Exit Sub
            End If

            ' Ctrl is tested before Shift, so Ctrl+Shift acts as a Ctrl toggle. Any other selected
            ' rows are kept.
            If (Control.ModifierKeys And Keys.Control) > 0 Then
                ' If the user holds down the control key, add to or remove from the selected rows
                ' If the row is not selected, add it to the selection
                If VarListGrid.SelectedRows.IndexOf(TargetRow) > -1 Then
                    VarListGrid.SelectedRows.RemoveAt(VarListGrid.SelectedRows.IndexOf(TargetRow))
                Else
                    VarListGrid.SelectedRows.Add(TargetRow)
                End If

            ElseIf (Control.ModifierKeys And Keys.Shift) > 0 Then
                ' If the user holds down the Shift key, select using shift-click rules.
                ' First keep only the first selected row
                For Idx = VarListGrid.SelectedRows.Count - 1 To 1 Step -1
                    VarListGrid.SelectedRows.RemoveAt(Idx)
                Next Idx
                ' Now see if we have a first row to work from
                If VarListGrid.SelectedRows.Count > 0 Then

                    ' After the loop above, the first selected row is the Shift anchor. For
                    ' example, with anchor 2, clicking row 5 selects 2, 3, 4, 5, and clicking row
                    ' 0 selects 2, 1, 0.
                    If VarListGrid.SelectedRows.Item(0) > TargetRow Then
                        ' Clicking on a row before the current selected row -
                        '   select from that row down to the previously selected row 
                        '   different if it's already selected
                        For Idx = VarListGrid.SelectedRows.Item(0) To TargetRow Step -1
                            ' Removing a row before adding it keeps each row in the selection only
                            ' once. The anchor is the first row re-added, so it stays at position
                            ' 0 for the next Shift-click.
                            If VarListGrid.SelectedRows.IndexOf(Idx) > -1 Then
                                VarListGrid.SelectedRows.RemoveAt(VarListGrid.SelectedRows.IndexOf(Idx))
                            End If
                            VarListGrid.SelectedRows.Add(Idx)
                        Next Idx
                    Else
                        ' Clicking on a row after the current selected row -
                        '   select from that row down to the previously selected row
                        '   different if it's already selected
                        For Idx = VarListGrid.SelectedRows.Item(0) To TargetRow
                            If VarListGrid.SelectedRows.IndexOf(Idx) > -1 Then
                                VarListGrid.SelectedRows.RemoveAt(VarListGrid.SelectedRows.IndexOf(Idx))
                            End If
                            VarListGrid.SelectedRows.Add(Idx)
                        Next Idx
                    End If

                End If    ' Only consider shift-select if rows are selected
            Else
                ' User clicked on an unselected row, select it
                VarListGrid.SelectedRows.Clear()
                VarListGrid.SelectedRows.Add(TargetRow)
            End If

            ' Since SelChange is cancelled, this call is the only notification derived forms get
            ' of a mouse selection.
            GridSelectChange()

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Sub


    ''' <summary>
    ''' Handle row changes in the spreadsheet
    ''' </summary>
    Private Sub VarListGrid_RowColChange(ByVal sender As Object, ByVal e As C1.Win.C1TrueDBGrid.RowColChangeEventArgs) Handles VarListGrid.RowColChange
    End Sub


    ''' <summary>
    ''' The user has pressed a key while the grid has the focus. Take note of up/down arrows
    ''' </summary>
    Private Sub VarListGrid_KeyUp(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) _
            Handles VarListGrid.KeyUp

        Try

            ' Only these four keys move the selection. Other navigation keys leave the selected
            ' rows unchanged.
            If e.KeyCode = Keys.Up Or e.KeyCode = Keys.Down _
                    Or e.KeyCode = Keys.PageDown Or e.KeyCode = Keys.PageUp Then

                Dim index As Integer
                ' On KeyUp the grid has already moved its current row, so the selection is reset
                ' to follow the cursor.
                index = VarListGrid.Row
                VarListGrid.SelectedRows.Clear()
                VarListGrid.SelectedRows.Add(index)
                GridSelectChange()

            End If

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Sub

#End Region ' Internal event handlers

End Class
