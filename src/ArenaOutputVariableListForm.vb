' Shows Arena simulation output variables in a grid, limited to one category and optionally one
' data type given at construction, where an empty string removes that limit. CreateOutputDataTable
' builds six columns whose order must match the column index properties. FillRow writes an
' OutputVariable into a row and keeps the object itself in the tag column. Selection, cell
' styling, the activation refresh and the add-array action all read that tag back. The add-array
' button works on a single selected ARRAY output and passes the chosen element to the Arena
' explorer parent.
Option Explicit On 
Option Strict On
Imports System.Resources
Imports C1.Win.C1TrueDBGrid

Public Class ArenaOutputVariableListForm
    Inherits OutputVariableListForm


    ''' <summary>
    ''' Category filter. An empty string shows every output and also turns off the data type filter
    ''' in ShowOutput.
    ''' </summary>
    Private _category As String
    ''' <summary>
    ''' Data type filter, applied only to outputs whose category already matches.
    ''' </summary>
    Private _dataType As String


    Public Sub New(ByVal parent As ExplorerForm, ByVal category As String, ByVal dataType As String)
        MyBase.New(parent)
        _category = category
        _dataType = dataType
    End Sub


    ''' <summary>
    ''' Columns 0 to 5 must follow the order in which CreateOutputDataTable adds columns, because
    ''' FillRow, the duplicate check and the tag lookups index rows by these numbers.
    ''' </summary>
    Protected Overrides ReadOnly Property IncludeColumn() As Integer
        Get
            Return 0
        End Get
    End Property

    Protected ReadOnly Property CategoryColumn() As Integer
        Get
            Return 1
        End Get
    End Property

    Protected ReadOnly Property DataTypeColumn() As Integer
        Get
            Return 2
        End Get
    End Property

    Protected Overrides ReadOnly Property NameColumn() As Integer
        Get
            Return 3
        End Get
    End Property

    Protected ReadOnly Property ResponseTypeColumn() As Integer
        Get
            Return 4
        End Get
    End Property

    Protected Overrides ReadOnly Property TagColumn() As Integer
        Get
            Return 5
        End Get
    End Property


    Protected Overrides ReadOnly Property MyStrings() As String
        Get
            Return "QualaVan.OptQuestNETApp.ArenaOutputVariableListFormStrings"
        End Get
    End Property


    ''' <summary>
    ''' Leaves room under the grid for the add-array button and a 16 pixel gap above Panel1. For
    ''' example, Panel1 at Y 400, a grid top of 40 and a 24 pixel button give 320.
    ''' </summary>
    Protected Overrides ReadOnly Property MaxGridHeight() As Integer
        Get
            Return Panel1.Location.Y - OutputListGrid.Top - BtnAddArray.Height - 16
        End Get
    End Property


    ''' <summary>
    ''' With category "Queue" and data type "", any output whose category is exactly "Queue" passes.
    ''' With both set, category and data type must both match. The comparisons are ordinal and
    ''' case-sensitive.
    ''' </summary>
    Protected Overrides Function ShowOutput(ByVal outvar As OutputVariable) As Boolean

        If (_category.Length = 0) Then Return True

        If (String.Equals(outvar.SimulationOutput.Category, _category)) Then

            If (_dataType.Length = 0) Then Return True

            If (String.Equals(outvar.SimulationOutput.DataType, _dataType)) Then Return True

        End If

        Return False
    End Function


    ''' <summary>
    ''' Visible headers come from the resource set named by MyStrings. The tag column has a fixed
    ''' name and Object type so it can hold the OutputVariable reference.
    ''' </summary>
    Protected Overrides Sub CreateOutputDataTable()
        Try
            Dim column As DataColumn
            Dim Rm As ResourceManager = New ResourceManager(MyStrings, [GetType]().Assembly)
            m_GridData = New DataTable("OutputVariableGridList")
            column = New DataColumn(Rm.GetString("STR_INCLUDED"), Type.GetType("System.Boolean"))
            m_GridData.Columns.Add(column)
            column = New DataColumn(Rm.GetString("STR_CATEGORY"), Type.GetType("System.String"))
            m_GridData.Columns.Add(column)
            column = New DataColumn(Rm.GetString("STR_DATATYPE"), Type.GetType("System.String"))
            m_GridData.Columns.Add(column)
            column = New DataColumn(Rm.GetString("STR_NAME"), Type.GetType("System.String"))
            m_GridData.Columns.Add(column)
            column = New DataColumn(Rm.GetString("STR_RESPONSETYPE"), Type.GetType("System.String"))
            m_GridData.Columns.Add(column)
            column = New DataColumn("Internal Tag", Type.GetType("System.Object"))
            m_GridData.Columns.Add(column)
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub


    ''' <summary>
    ''' The tag cell stores a reference to outvar, so later reads through it see the live object.
    ''' </summary>
    Protected Overrides Sub FillRow(ByVal row As DataRow, ByVal outvar As OutputVariable)
        Dim Rm As ResourceManager = New ResourceManager(MyStrings, [GetType]().Assembly)
        Try
            row(IncludeColumn) = outvar.Included
            row(CategoryColumn) = outvar.SimulationOutput.Category
            row(DataTypeColumn) = outvar.SimulationOutput.DataType
            row(NameColumn) = outvar.Name
            row(ResponseTypeColumn) = outvar.SimulationOutput.ResponseTypeAsText
            row(TagColumn) = outvar
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Nothing is added if the filter rejects the variable or the grid has no data source yet. A
    ''' variable already present, matched by object identity, is only selected again, so two
    ''' distinct objects with equal contents each get a row.
    ''' </summary>
    Public Overrides Sub AddOutputVariableToList(ByVal outvar As OutputVariable)

        Try

            If (Not ShowOutput(outvar)) Then Return

            If (OutputListGrid.DataSource Is Nothing) Then Return

            Dim row As DataRow
            '
            ' check for duplicate
            '
            For Each row In m_GridData.Rows
                If (CType(row(TagColumn), OutputVariable) Is outvar) Then
                    SelectOutputVariable(outvar)
                    Exit Sub
                End If
            Next
            '
            ' Add new row to data table
            '
            row = m_GridData.NewRow
            FillRow(row, outvar)
            m_GridData.Rows.Add(row)

            SelectOutputVariable(outvar)
            ResizeGrid()

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try

    End Sub


    ''' <summary>
    ''' With neither filter set, the label and caption use the responses string. With only a
    ''' category, e.g. "Queue", the label reads responses plus Queue and the caption reads Queue
    ''' plus the summary string. Otherwise the data type leads the caption.
    ''' </summary>
    Protected Overrides Sub InitForm()

        Try

            Dim Rm As ResourceManager = New ResourceManager(MyStrings, [GetType]().Assembly)
            Dim strResponses As String = Rm.GetString("STR_RESPONSES")

            If (_category.Length = 0 And _dataType.Length = 0) Then
                LabelOutputs.Text = strResponses
                OutputListGrid.Caption = strResponses + " " + Rm.GetString("STR_SUMMARY")
            ElseIf (_dataType.Length = 0) Then
                LabelOutputs.Text = strResponses + " " + _category
                OutputListGrid.Caption = _category + " " + Rm.GetString("STR_SUMMARY")
            Else
                LabelOutputs.Text = strResponses + " " + _category + " " + _dataType
                OutputListGrid.Caption = _dataType + " " + Rm.GetString("STR_SUMMARY")
            End If

            BtnAddArray.Visible = True

        Catch ex As Exception

            OptQuestEx.ShowException(ex)

        End Try
    End Sub


    ''' <summary>
    ''' Runs the base grid setup first, then hides each column whose filter is set.
    ''' </summary>
    Protected Overrides Sub SetGridProperties()
        Try
            MyBase.SetGridProperties()

            If  (_category.Length > 0) Then
                OutputListGrid.Splits(0).DisplayColumns(CategoryColumn).Visible = False
            End If

            If  (_dataType.Length > 0) Then
                OutputListGrid.Splits(0).DisplayColumns(DataTypeColumn).Visible = False
            End If
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Keeps the add-array button left-aligned with the grid and 8 pixels below its bottom.
    ''' ResizeGridHeight repeats this because either resize path moves the grid's bottom edge.
    ''' </summary>
    Protected Overrides Sub ResizeGrid()
        MyBase.ResizeGrid()
        BtnAddArray.Location = New Point(OutputListGrid.Location.X, OutputListGrid.Top + OutputListGrid.Height + 8)
    End Sub


    Protected Overrides Sub ResizeGridHeight()
        MyBase.ResizeGridHeight()
        BtnAddArray.Location = New Point(OutputListGrid.Location.X, OutputListGrid.Top + OutputListGrid.Height + 8)
    End Sub


    ''' <summary>
    ''' Re-reads Included from every tagged OutputVariable, so the check box column shows changes
    ''' made to those objects while the form was inactive.
    ''' </summary>
    Private Sub ArenaOutputVariableListForm_Activated(ByVal sender As Object, ByVal e As System.EventArgs) Handles MyBase.Activated
        Try
            Dim row As DataRow
            Dim outvar As OutputVariable

            For Each row In m_GridData.Rows
                outvar = CType(row(TagColumn), OutputVariable)
                row(IncludeColumn) = outvar.Included
            Next

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Add-array is enabled only when exactly one row is selected and its output is an ARRAY.
    ''' </summary>
    Protected Overrides Sub GridSelectChange()

        Try

            If OutputListGrid.SelectedRows.Count <> 1 Then
                BtnAddArray.Enabled = False
                Exit Sub
            End If

            Dim outvar As OutputVariable = CType(OutputListGrid.Columns(TagColumn).CellValue(OutputListGrid.SelectedRows(0)), OutputVariable)

            If (outvar.SimulationOutput.ArrayType = SimulationOutput.ArenaOutElementType.ARRAY) Then
                BtnAddArray.Enabled = True
            Else
                BtnAddArray.Enabled = False
            End If

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try

    End Sub


    ''' <summary>
    ''' Greys the Include cell of ARRAY rows, in line with SimulationOutput.AllowInclude refusing
    ''' inclusion for whole arrays.
    ''' </summary>
    Protected Overrides Sub CellStyle(ByVal e As FetchCellStyleEventArgs)
        Try
            If e.Col <> IncludeColumn Then Exit Sub

            Dim outvar As OutputVariable = CType(OutputListGrid.Columns(TagColumn).CellValue(e.Row), OutputVariable)

            If (outvar.SimulationOutput.ArrayType = SimulationOutput.ArenaOutElementType.ARRAY) Then e.CellStyle.BackColor = Color.LightGray

        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub


    ''' <summary>
    ''' Repeats the checks made in GridSelectChange, then opens the element picker. On OK, both
    ''' chosen dimensions go to the MDI parent, which must be an ArenaExplorerForm or the cast
    ''' throws into the handler. The dialog is then closed and disposed.
    ''' </summary>
    Protected Overrides Sub AddArrayElement()

        Try
            If OutputListGrid.SelectedRows.Count > 1 Then
                BtnAddArray.Enabled = False
                Exit Sub
            End If

            Dim outvar As OutputVariable = CType(OutputListGrid.Columns(TagColumn).CellValue(OutputListGrid.SelectedRows(0)), OutputVariable)
            If (outvar.SimulationOutput.ArrayType <> SimulationOutput.ArenaOutElementType.ARRAY) Then
                BtnAddArray.Enabled = False
                Exit Sub
            End If

            Dim selectForm As New ArenaSelectArrayElementForm(outvar)
            If selectForm.ShowDialog() = DialogResult.OK Then
                Dim myParent As ArenaExplorerForm = CType(MdiParent, ArenaExplorerForm)
                myParent.AddArrayElementOutputVariable(outvar, selectForm.Dimension1, selectForm.Dimension2)
            End If

            selectForm.Close()
            selectForm.Dispose()
        Catch ex As Exception
            OptQuestEx.ShowException(ex)
        End Try
    End Sub

End Class
