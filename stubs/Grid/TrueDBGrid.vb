' A small stand-in for the commercial grid control, written for this project: a DataGridView bound
' to a DataTable, with only the members the program uses. Row numbers are rows of the grid's view.
Imports System.ComponentModel
Imports System.Drawing
Imports System.Linq
Imports System.Windows.Forms

Namespace C1.Win.C1TrueDBGrid

    Public Enum PresentationEnum
        Normal
        CheckBox
    End Enum

    Public Enum SortDirEnum
        None
        Ascending
        Descending
    End Enum

    Public Enum MarqueeEnum
        NoMarquee
        HighlightRow
    End Enum

    Public Enum MultiSelectEnum
        None
        Simple
    End Enum

    Public Enum AlignHorzEnum
        General
        Far
    End Enum

    Public Enum LineStyleEnum
        [Single]
        None
    End Enum

    Public Enum FlatModeEnum
        Standard
        Flat
    End Enum

    Public Enum ExposeCellModeEnum
        ScrollOnSelect
    End Enum

    Public Class CancelEventArgs
        Inherits System.ComponentModel.CancelEventArgs
    End Class

    Public Class ColEventArgs
        Inherits EventArgs
        Public ReadOnly Property ColIndex As Integer
        Public Sub New(col As Integer)
            ColIndex = col
        End Sub
    End Class

    Public Class BeforeColEditEventArgs
        Inherits CancelEventArgs
        Public ReadOnly Property ColIndex As Integer
        Public Sub New(col As Integer)
            ColIndex = col
        End Sub
    End Class

    Public Class ColResizeEventArgs
        Inherits BeforeColEditEventArgs
        Public Sub New(col As Integer)
            MyBase.New(col)
        End Sub
    End Class

    Public Class RowColChangeEventArgs
        Inherits EventArgs
        Public ReadOnly Property LastRow As Integer
        Public ReadOnly Property LastCol As Integer
        Public Sub New(row As Integer, col As Integer)
            LastRow = row
            LastCol = col
        End Sub
    End Class

    Public Class FetchCellStyleEventArgs
        Inherits EventArgs
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Col As Integer
        Public ReadOnly Property CellStyle As Style
        Public Sub New(row As Integer, col As Integer, style As Style)
            Me.Row = row
            Me.Col = col
            CellStyle = style
        End Sub
    End Class

    Public Class Style
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property Font As Font
        Public Property HorizontalAlignment As AlignHorzEnum
    End Class

    ''' <summary>The grid: a caption bar over a DataGridView that shows the bound table.</summary>
    Public Class C1TrueDBGrid
        Inherits UserControl
        Implements ISupportInitialize

        Private ReadOnly m_caption As New Label With {.Dock = DockStyle.Top, .Height = 17, .Visible = False,
            .TextAlign = ContentAlignment.MiddleCenter, .BackColor = SystemColors.ControlDark, .ForeColor = SystemColors.ControlLightLight}
        Friend WithEvents View As New DataGridView With {.AutoGenerateColumns = False, .ReadOnly = True, .AllowUserToAddRows = False,
            .AllowUserToDeleteRows = False, .AllowUserToResizeRows = False, .EditMode = DataGridViewEditMode.EditProgrammatically,
            .BorderStyle = BorderStyle.None, .RowHeadersWidth = 17, .Dock = DockStyle.Fill, .BackgroundColor = SystemColors.Window}
        Private m_table As DataTable
        Friend m_view As DataView
        Private m_lastRow As Integer = -1, m_lastCol As Integer = -1
        Private m_mouseDown As Boolean ' a user's column resize happens while the button is down (Mono: just after its release)

        Public Event BeforeColEdit As EventHandler(Of BeforeColEditEventArgs)
        Public Event AfterColUpdate As EventHandler(Of ColEventArgs)
        Public Event ColResize As EventHandler(Of ColResizeEventArgs)
        Public Event FetchCellStyle As EventHandler(Of FetchCellStyleEventArgs)
        Public Event SelChange As EventHandler(Of CancelEventArgs)
        Public Event RowColChange As EventHandler(Of RowColChangeEventArgs)

        Public ReadOnly Property Columns As New List(Of C1DataColumn)
        Public ReadOnly Property Splits As New List(Of Split)
        Public ReadOnly Property SelectedRows As SelectedRowCollection
        Public ReadOnly Property PrintInfo As PrintInfo
        Public ReadOnly Property PreviewInfo As New PreviewInfo
        Public ReadOnly Property RowDivider As GridLines
        Public ReadOnly Property Frame As GridFrame
        Public ReadOnly Property Images As New List(Of Image)
        Public Property MultiSelect As MultiSelectEnum
        Public Property MarqueeStyle As MarqueeEnum
        Public Property AllowUpdate As Boolean = True
        Public Property AllowSort As Boolean = True
        Public Property DefColWidth As Integer
        Public Property PropBag As String
        Public Property ChildGrid As C1TrueDBGrid

        ' Designer settings that this stand-in keeps without acting on them.
        Public Property AllowAddNew As Boolean
        Public Property AllowArrows As Boolean
        Public Property AllowColSelect As Boolean
        Public Property AllowDelete As Boolean
        Public Property AllowDrag As Boolean
        Public Property AllowFilter As Boolean
        Public Property AllowHorizontalSplit As Boolean
        Public Property AllowRowSelect As Boolean
        Public Property AllowUpdateOnBlur As Boolean
        Public Property AllowVerticalSplit As Boolean
        Public Property AlternatingRows As Boolean
        Public Property CellTipsDelay As Integer
        Public Property CellTipsWidth As Integer
        Public Property CollapseColor As Color
        Public Property ColumnFooters As Boolean
        Public Property EditDropDown As Boolean
        Public Property EmptyRows As Boolean
        Public Property ExpandColor As Color
        Public Property ExposeCellMode As ExposeCellModeEnum
        Public Property ExtendRightColumn As Boolean
        Public Property FetchRowStyles As Boolean
        Public Property FilterBar As Boolean
        Public Property FlatStyle As FlatModeEnum
        Public Property GroupByAreaVisible As Boolean
        Public Property GroupByCaption As String
        Public Property LinesPerRow As Integer
        Public Property PictureAddnewRow As Image
        Public Property PictureCurrentRow As Image
        Public Property PictureFilterBar As Image
        Public Property PictureFooterRow As Image
        Public Property PictureHeaderRow As Image
        Public Property PictureModifiedRow As Image
        Public Property PictureStandardRow As Image
        Public Property RowSubDividerColor As Color
        Public Property ScrollTips As Boolean
        Public Property ScrollTrack As Boolean
        Public Property SpringMode As Boolean
        Public Property TabAcrossSplits As Boolean
        Public Property ViewCaptionWidth As Integer
        Public Property ViewColumnWidth As Integer
        Public Property WrapCellPointer As Boolean

        Public Sub New()
            SelectedRows = New SelectedRowCollection(View)
            PrintInfo = New PrintInfo(Me)
            RowDivider = New GridLines(View)
            Frame = New GridFrame(Me)
            Splits.Add(New Split(Me))
            RowHeight = 15
            Controls.Add(View)
            Controls.Add(m_caption)
        End Sub

        Public Sub BeginInit() Implements ISupportInitialize.BeginInit
            SuspendLayout()
        End Sub

        Public Sub EndInit() Implements ISupportInitialize.EndInit
            ResumeLayout()
        End Sub

        ''' <summary>The bound DataTable; setting it builds one column per table column.</summary>
        Public Property DataSource As Object
            Get
                Return m_table
            End Get
            Set(value As Object)
                ' Only a DataTable or Nothing is accepted here, and any other source, such as a
                ' DataView, a DataSet or a list, fails this cast with an InvalidCastException; the
                ' library's grid binds to those kinds of source as well.
                m_table = CType(value, DataTable)
                m_view = If(m_table Is Nothing, Nothing, New DataView(m_table))
                BuildColumns()
            End Set
        End Property

        Private Sub BuildColumns()
            View.DataSource = Nothing
            View.Columns.Clear()
            Columns.Clear()
            Splits(0).DisplayColumns.Clear()
            If m_table Is Nothing Then Return
            View.DataSource = m_view
            For Each dc As DataColumn In m_table.Columns
                Dim c As New DataGridViewTextBoxColumn With {.Name = dc.ColumnName, .HeaderText = dc.ColumnName,
                    .DataPropertyName = dc.ColumnName, .SortMode = DataGridViewColumnSortMode.Programmatic}
                If DefColWidth > 0 Then c.Width = DefColWidth
                Splits(0).DisplayColumns.Add(New C1DisplayColumn(View, Columns.Count))
                Columns.Add(New C1DataColumn(Me, Columns.Count))
                View.Columns.Add(c)
            Next
        End Sub

        ''' <summary>Re-reads the data; holdFields keeps the column layout.</summary>
        Public Sub Rebind(holdFields As Boolean)
            If holdFields Then View.Invalidate() Else BuildColumns()
        End Sub

        Friend Sub ReplaceColumn(i As Integer, c As DataGridViewColumn)
            Dim old As DataGridViewColumn = View.Columns(i)
            c.Name = old.Name
            c.HeaderText = old.HeaderText
            c.DataPropertyName = old.DataPropertyName
            c.Width = old.Width
            c.Visible = old.Visible
            c.SortMode = old.SortMode
            c.ReadOnly = True
            View.Columns.RemoveAt(i)
            View.Columns.Insert(i, c)
        End Sub

        Default Public ReadOnly Property Item(row As Integer, col As Integer) As Object
            Get
                Return Columns(col).CellValue(row)
            End Get
        End Property

        ''' <summary>The current row (-1 when none); setting it moves the current cell.</summary>
        Public Property Row As Integer
            Get
                Return View.CurrentCellAddress.Y
            End Get
            Set(value As Integer)
                If value < 0 OrElse value >= View.RowCount Then Return
                Dim c As Integer = Col
                If c < 0 OrElse Not View.Columns(c).Visible Then
                    Dim first As DataGridViewColumn = View.Columns.Cast(Of DataGridViewColumn)().FirstOrDefault(Function(x) x.Visible)
                    If first Is Nothing Then Return
                    c = first.Index
                End If
                View.CurrentCell = View(c, value)
            End Set
        End Property

        Public ReadOnly Property Col As Integer
            Get
                Return View.CurrentCellAddress.X
            End Get
        End Property

        Public Property LeftCol As Integer
            Get
                Return View.FirstDisplayedScrollingColumnIndex
            End Get
            Set(value As Integer)
                If value >= 0 AndAlso value < View.ColumnCount AndAlso View.Columns(value).Visible Then View.FirstDisplayedScrollingColumnIndex = value
            End Set
        End Property

        ''' <summary>The row shown at client height y, or -1 when y is on no row.</summary>
        Public Function RowContaining(y As Integer) As Integer
            y -= View.Top
            For i As Integer = Math.Max(0, View.FirstDisplayedScrollingRowIndex) To View.RowCount - 1
                Dim r As Rectangle = View.GetRowDisplayRectangle(i, False)
                If r.Height = 0 Then Exit For
                If y >= r.Top AndAlso y < r.Bottom Then Return i
            Next
            Return -1
        End Function

        Public Sub RefreshCol(col As Integer)
            View.InvalidateColumn(col)
        End Sub

        Public Property Caption As String
            Get
                Return m_caption.Text
            End Get
            Set(value As String)
                m_caption.Text = value
                m_caption.Visible = Not String.IsNullOrEmpty(value)
            End Set
        End Property

        Public Property CaptionHeight As Integer
            Get
                Return m_caption.Height
            End Get
            Set(value As Integer)
                m_caption.Height = value
            End Set
        End Property

        ''' <summary>Row height without the divider; rows stay tall enough for the text to be drawn.</summary>
        Public Property RowHeight As Integer
            Get
                Return View.RowTemplate.Height - 1
            End Get
            Set(value As Integer)
                View.RowTemplate.Height = Math.Max(value + 1, Font.Height + 5)
                For Each r As DataGridViewRow In View.Rows
                    r.Height = View.RowTemplate.Height
                Next
            End Set
        End Property

        Public Property RecordSelectors As Boolean
            Get
                Return View.RowHeadersVisible
            End Get
            Set(value As Boolean)
                View.RowHeadersVisible = value
            End Set
        End Property

        Public Property RecordSelectorWidth As Integer
            Get
                Return View.RowHeadersWidth
            End Get
            Set(value As Integer)
                If value >= 4 Then View.RowHeadersWidth = value
            End Set
        End Property

        Public Property ColumnHeaders As Boolean
            Get
                Return View.ColumnHeadersVisible
            End Get
            Set(value As Boolean)
                View.ColumnHeadersVisible = value
            End Set
        End Property

        Public Property AllowColMove As Boolean
            Get
                Return View.AllowUserToOrderColumns
            End Get
            Set(value As Boolean)
                View.AllowUserToOrderColumns = value
            End Set
        End Property

        Public ReadOnly Property HScrollBar As New GridScrollBar(Me, True)
        Public ReadOnly Property VScrollBar As New GridScrollBar(Me, False)

        ''' <summary>Whether the rows and columns overflow the grid's present size (Mono's own scroll
        ''' bars only catch up when the view paints).</summary>
        Friend Function NeedsScrollBar(horizontal As Boolean) As Boolean
            Dim w As Integer = VisibleColumns().Sum(Function(c) c.Width) + If(View.RowHeadersVisible, View.RowHeadersWidth, 0)
            Dim h As Integer = View.RowCount * View.RowTemplate.Height + Splits(0).CaptionHeight
            Dim cw As Integer = ClientSize.Width, ch As Integer = ClientSize.Height - Frame.CaptionHeight
            Dim hs As Boolean = w > cw, vs As Boolean = h > ch
            hs = hs OrElse (vs AndAlso w > cw - SystemInformation.VerticalScrollBarWidth)
            vs = vs OrElse (hs AndAlso h > ch - SystemInformation.HorizontalScrollBarHeight)
            Return If(horizontal, hs, vs)
        End Function

        Protected Overrides Sub OnBackColorChanged(e As EventArgs)
            MyBase.OnBackColorChanged(e)
            View.BackgroundColor = BackColor
        End Sub

        ''' <summary>The colors of one cell: the grid's, then FetchCellStyle's where the column asks.</summary>
        Friend Function CellStyle(row As Integer, col As Integer) As Style
            Dim s As New Style With {.BackColor = View.DefaultCellStyle.BackColor, .ForeColor = View.DefaultCellStyle.ForeColor}
            If Splits(0).DisplayColumns(col).FetchStyle Then RaiseEvent FetchCellStyle(Me, New FetchCellStyleEventArgs(row, col, s))
            Return s
        End Function

        ''' <summary>A user's edit of the current row's cell: BeforeColEdit may refuse it, AfterColUpdate follows.</summary>
        Friend Sub EditCell(col As Integer, value As Object)
            If Not AllowUpdate OrElse Row < 0 Then Return
            Dim b As New BeforeColEditEventArgs(col)
            RaiseEvent BeforeColEdit(Me, b)
            If b.Cancel Then Return
            m_view(Row).Row(col) = value
            RaiseEvent AfterColUpdate(Me, New ColEventArgs(col))
        End Sub

        Friend Function VisibleColumns() As List(Of DataGridViewColumn)
            Return View.Columns.Cast(Of DataGridViewColumn)().Where(Function(c) c.Visible).OrderBy(Function(c) c.DisplayIndex).ToList()
        End Function

        ''' <summary>Writes the visible columns and rows as tab-separated text.</summary>
        Public Sub ExportToExcel(fileName As String)
            ' The library's grid saves an Excel workbook here, but this stub writes plain
            ' tab-separated text whatever the file name's extension is, and it writes the text of
            ' the visible columns only, in their display order.
            Dim cols As List(Of DataGridViewColumn) = VisibleColumns()
            Using w As New IO.StreamWriter(fileName)
                w.WriteLine(String.Join(vbTab, cols.Select(Function(c) c.HeaderText)))
                For Each r As Integer In Enumerable.Range(0, View.RowCount)
                    w.WriteLine(String.Join(vbTab, cols.Select(Function(c) Columns(c.Index).CellText(r))))
                Next
            End Using
        End Sub

        Private Sub View_CellFormatting(sender As Object, e As DataGridViewCellFormattingEventArgs) Handles View.CellFormatting
            If e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            Dim s As Style = CellStyle(e.RowIndex, e.ColumnIndex)
            If SelectedRows.Contains(e.RowIndex) OrElse (MarqueeStyle = MarqueeEnum.HighlightRow AndAlso e.RowIndex = Row) Then
                s.BackColor = SystemColors.Highlight
                s.ForeColor = SystemColors.HighlightText
            End If
            If Not TypeOf View.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then
                e.Value = Columns(e.ColumnIndex).CellText(e.RowIndex)
                e.FormattingApplied = True
            End If
            e.CellStyle.BackColor = s.BackColor
            e.CellStyle.SelectionBackColor = s.BackColor
            e.CellStyle.ForeColor = s.ForeColor
            e.CellStyle.SelectionForeColor = s.ForeColor
            If Splits(0).DisplayColumns(e.ColumnIndex).Style.HorizontalAlignment = AlignHorzEnum.Far Then e.CellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
        End Sub

        Private Sub View_CellMouseDown(sender As Object, e As DataGridViewCellMouseEventArgs) Handles View.CellMouseDown
            If e.RowIndex < 0 OrElse MultiSelect = MultiSelectEnum.None Then Return
            Dim c As New CancelEventArgs
            RaiseEvent SelChange(Me, c)
            If c.Cancel Then Return
            If SelectedRows.Contains(e.RowIndex) Then SelectedRows.Remove(e.RowIndex) Else SelectedRows.Add(e.RowIndex)
        End Sub

        Private Sub View_CellMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles View.CellMouseClick
            If e.Button <> MouseButtons.Left OrElse e.RowIndex < 0 OrElse e.ColumnIndex < 0 Then Return
            If Not TypeOf View.Columns(e.ColumnIndex) Is DataGridViewCheckBoxColumn Then Return
            Row = e.RowIndex
            EditCell(e.ColumnIndex, Not True.Equals(Columns(e.ColumnIndex).CellValue(e.RowIndex)))
        End Sub

        Private Sub View_ColumnHeaderMouseClick(sender As Object, e As DataGridViewCellMouseEventArgs) Handles View.ColumnHeaderMouseClick
            If Not AllowSort OrElse e.Button <> MouseButtons.Left Then Return
            Dim c As C1DataColumn = Columns(e.ColumnIndex)
            c.SortDirection = If(c.SortDirection = SortDirEnum.Ascending, SortDirEnum.Descending, SortDirEnum.Ascending)
        End Sub

        Private Sub View_ColumnWidthChanged(sender As Object, e As DataGridViewColumnEventArgs) Handles View.ColumnWidthChanged
            If m_mouseDown Then RaiseEvent ColResize(Me, New ColResizeEventArgs(e.Column.Index))
        End Sub

        Private Sub View_CurrentCellChanged(sender As Object, e As EventArgs) Handles View.CurrentCellChanged
            RaiseEvent RowColChange(Me, New RowColChangeEventArgs(m_lastRow, m_lastCol))
            m_lastRow = Row
            m_lastCol = Col
            View.Invalidate()
        End Sub

        ''' <summary>Mono's DataGridView shows each scroll bar also because the other one shows, so where
        ''' neither is needed on its own it turned them on and off without end, each change painting
        ''' again (a hang): there it gets none.</summary>
        Private Sub View_Paint(sender As Object, e As PaintEventArgs) Handles View.Paint
            Dim bars As ScrollBars = If(NeedsScrollBar(True) OrElse NeedsScrollBar(False), ScrollBars.Both, ScrollBars.None)
            If View.ScrollBars <> bars Then View.ScrollBars = bars
        End Sub

        Private Sub View_MouseDown(sender As Object, e As MouseEventArgs) Handles View.MouseDown
            m_mouseDown = True
        End Sub

        Private Sub View_MouseUp(sender As Object, e As MouseEventArgs) Handles View.MouseUp
            BeginInvoke(Sub() m_mouseDown = False)
            OnMouseUp(New MouseEventArgs(e.Button, e.Clicks, e.X + View.Left, e.Y + View.Top, e.Delta))
        End Sub

        Private Sub View_DoubleClick(sender As Object, e As EventArgs) Handles View.DoubleClick
            OnDoubleClick(e)
        End Sub

        Private Sub View_KeyUp(sender As Object, e As KeyEventArgs) Handles View.KeyUp
            OnKeyUp(e)
        End Sub

        Private Sub View_KeyPress(sender As Object, e As KeyPressEventArgs) Handles View.KeyPress
            OnKeyPress(e)
        End Sub
    End Class

    ''' <summary>Rows the program selects; the grid shows them highlighted.</summary>
    Public Class SelectedRowCollection
        Inherits ObjectModel.Collection(Of Integer)
        Private ReadOnly m_view As Control

        Friend Sub New(view As Control)
            m_view = view
        End Sub

        Protected Overrides Sub InsertItem(index As Integer, item As Integer)
            MyBase.InsertItem(index, item)
            m_view.Invalidate()
        End Sub

        Protected Overrides Sub RemoveItem(index As Integer)
            MyBase.RemoveItem(index)
            m_view.Invalidate()
        End Sub

        Protected Overrides Sub ClearItems()
            MyBase.ClearItems()
            m_view.Invalidate()
        End Sub
    End Class

    Public Class C1DataColumn
        Private ReadOnly m_grid As C1TrueDBGrid
        Private ReadOnly m_index As Integer
        Private m_sort As SortDirEnum
        Public ReadOnly Property ValueItems As ValueItems

        Friend Sub New(grid As C1TrueDBGrid, index As Integer)
            m_grid = grid
            m_index = index
            ValueItems = New ValueItems(grid, index)
        End Sub

        Public Function CellValue(row As Integer) As Object
            Return m_grid.m_view(row)(m_index)
        End Function

        Public Function CellText(row As Integer) As String
            Return Convert.ToString(CellValue(row))
        End Function

        ''' <summary>The current cell's text; setting it edits the cell as the user would.</summary>
        Public Property Text As String
            Get
                Return CellText(m_grid.Row)
            End Get
            Set(value As String)
                Dim v As Object
                Try
                    v = Convert.ChangeType(value, m_grid.m_view.Table.Columns(m_index).DataType)
                Catch ex As FormatException
                    Return
                End Try
                m_grid.EditCell(m_index, v)
            End Set
        End Property

        Public Property SortDirection As SortDirEnum
            Get
                Return m_sort
            End Get
            Set(value As SortDirEnum)
                For Each c As C1DataColumn In m_grid.Columns
                    c.m_sort = SortDirEnum.None
                    m_grid.View.Columns(c.m_index).HeaderCell.SortGlyphDirection = SortOrder.None
                Next
                m_sort = value
                m_grid.m_view.Sort = If(value = SortDirEnum.None, "", "[" & m_grid.View.Columns(m_index).DataPropertyName & "]" & If(value = SortDirEnum.Descending, " DESC", ""))
                m_grid.View.Columns(m_index).HeaderCell.SortGlyphDirection = CType(value, SortOrder)
            End Set
        End Property
    End Class

    Public Class ValueItems
        Private ReadOnly m_grid As C1TrueDBGrid
        Private ReadOnly m_index As Integer
        Private m_presentation As PresentationEnum

        Friend Sub New(grid As C1TrueDBGrid, index As Integer)
            m_grid = grid
            m_index = index
        End Sub

        ''' <summary>CheckBox shows the column as check boxes that a click toggles.</summary>
        Public Property Presentation As PresentationEnum
            Get
                Return m_presentation
            End Get
            Set(value As PresentationEnum)
                m_presentation = value
                m_grid.ReplaceColumn(m_index, If(value = PresentationEnum.CheckBox, New DataGridViewCheckBoxColumn, CType(New DataGridViewTextBoxColumn, DataGridViewColumn)))
            End Set
        End Property
    End Class

    Public Class Split
        Private ReadOnly m_grid As C1TrueDBGrid
        Public ReadOnly Property DisplayColumns As New List(Of C1DisplayColumn)

        Friend Sub New(grid As C1TrueDBGrid)
            m_grid = grid
        End Sub

        ''' <summary>Height of the split's heading: its column headers.</summary>
        Public ReadOnly Property CaptionHeight As Integer
            Get
                Return If(m_grid.ColumnHeaders, m_grid.View.ColumnHeadersHeight, 0)
            End Get
        End Property
    End Class

    Public Class C1DisplayColumn
        Private ReadOnly m_view As DataGridView
        Private ReadOnly m_index As Integer
        Private m_fetch As Boolean
        Public ReadOnly Property Style As New Style

        Friend Sub New(view As DataGridView, index As Integer)
            m_view = view
            m_index = index
        End Sub

        Public Property Visible As Boolean
            Get
                Return m_view.Columns(m_index).Visible
            End Get
            Set(value As Boolean)
                m_view.Columns(m_index).Visible = value
                ' Mono's DataGridView counts a hidden column's width when it judges whether a cell is in
                ' view, so a grid whose columns fit scrolled sideways to a clicked cell: it gets the least.
                If Not value Then m_view.Columns(m_index).MinimumWidth = 2 : m_view.Columns(m_index).Width = 2
            End Set
        End Property

        Public Property Width As Integer
            Get
                Return m_view.Columns(m_index).Width
            End Get
            Set(value As Integer)
                m_view.Columns(m_index).Width = value
            End Set
        End Property

        ''' <summary>When on, the grid raises FetchCellStyle for each cell of this column.</summary>
        Public Property FetchStyle As Boolean
            Get
                Return m_fetch
            End Get
            Set(value As Boolean)
                m_fetch = value
                m_view.InvalidateColumn(m_index)
            End Set
        End Property

        Public Sub AutoSize()
            If Visible Then m_view.AutoResizeColumn(m_index, DataGridViewAutoSizeColumnMode.AllCells)
        End Sub
    End Class

    Public Class GridScrollBar
        Private ReadOnly m_grid As C1TrueDBGrid
        Private ReadOnly m_horizontal As Boolean

        Friend Sub New(grid As C1TrueDBGrid, horizontal As Boolean)
            m_grid = grid
            m_horizontal = horizontal
        End Sub

        Public ReadOnly Property Visible As Boolean
            Get
                Return m_grid.NeedsScrollBar(m_horizontal)
            End Get
        End Property

        Public ReadOnly Property Height As Integer = SystemInformation.HorizontalScrollBarHeight
        Public ReadOnly Property Width As Integer = SystemInformation.VerticalScrollBarWidth
    End Class

    Public Class GridFrame
        Private ReadOnly m_grid As C1TrueDBGrid

        Friend Sub New(grid As C1TrueDBGrid)
            m_grid = grid
        End Sub

        ''' <summary>Height of the grid's caption bar, 0 when it has no caption.</summary>
        Public ReadOnly Property CaptionHeight As Integer
            Get
                Return If(String.IsNullOrEmpty(m_grid.Caption), 0, m_grid.CaptionHeight)
            End Get
        End Property
    End Class

    ''' <summary>The lines between rows.</summary>
    Public Class GridLines
        Private ReadOnly m_view As DataGridView
        Private m_style As LineStyleEnum

        Friend Sub New(view As DataGridView)
            m_view = view
        End Sub

        Public Property Color As Color
            Get
                Return m_view.GridColor
            End Get
            Set(value As Color)
                If Not value.IsEmpty Then m_view.GridColor = value
            End Set
        End Property

        Public Property Style As LineStyleEnum
            Get
                Return m_style
            End Get
            Set(value As LineStyleEnum)
                m_style = value
                m_view.CellBorderStyle = If(value = LineStyleEnum.None, DataGridViewCellBorderStyle.SingleVertical, DataGridViewCellBorderStyle.Single)
            End Set
        End Property
    End Class

    Public Class PreviewInfo
        Public Property AllowSizing As Boolean
        Public Property Caption As String
        Public Property Location As Point
        Public Property Size As Size
        Public Property ToolBars As Boolean
        Public ReadOnly Property UIStrings As New C1Input.UIStrings
        Public Property ZoomFactor As Double
    End Class

    ''' <summary>Printing: a print preview of the visible columns and rows under the page header.</summary>
    Public Class PrintInfo
        Private ReadOnly m_grid As C1TrueDBGrid
        Private m_page, m_nextRow As Integer
        Public Property PageHeader As String
        Public Property PageFooter As String
        Public ReadOnly Property PageHeaderStyle As New Style With {.Font = New Font(Control.DefaultFont.Name, 10)}
        Public Property RepeatColumnHeaders As Boolean
        Public Property UseGridColors As Boolean
        ' Designer settings that this stand-in keeps without acting on them.
        Public Property MaxRowHeight As Integer
        Public Property OwnerDrawPageFooter As Boolean
        Public Property OwnerDrawPageHeader As Boolean
        Public Property PageFooterHeight As Integer
        Public Property PageHeaderHeight As Integer
        Public Property PrintHorizontalSplits As Boolean
        Public Property ProgressCaption As String
        Public Property RepeatColumnFooters As Boolean
        Public Property RepeatGridHeader As Boolean
        Public Property RepeatSplitHeaders As Boolean
        Public Property ShowOptionsDialog As Boolean
        Public Property ShowProgressForm As Boolean
        Public Property ShowSelection As Boolean

        Friend Sub New(grid As C1TrueDBGrid)
            m_grid = grid
        End Sub

        ''' <summary>Shows the pages, drawn here as letter-size pages at 100 dots an inch (Mono's own
        ''' preview needs an installed printer).</summary>
        Public Sub PrintPreview()
            Dim pages As New List(Of Image)
            Dim p As PreviewInfo = m_grid.PreviewInfo, zoom As Double = If(p.ZoomFactor > 0, p.ZoomFactor, 0.75)
            m_page = 0
            m_nextRow = 0
            Do
                Dim bmp As New Bitmap(850, 1100)
                Using g As Graphics = Graphics.FromImage(bmp)
                    g.Clear(Color.White)
                    PrintPage(g, New Rectangle(100, 100, 650, 900))
                End Using
                pages.Add(bmp)
            Loop While m_nextRow < m_grid.View.RowCount
            Using f As New Form With {.Text = If(String.IsNullOrEmpty(p.Caption), "Print Preview", p.Caption), .ShowInTaskbar = False,
                    .Size = If(p.Size.IsEmpty, New Size(720, 800), p.Size), .StartPosition = FormStartPosition.CenterScreen},
                  panel As New FlowLayoutPanel With {.Dock = DockStyle.Fill, .AutoScroll = True, .FlowDirection = FlowDirection.TopDown,
                    .WrapContents = False, .BackColor = Color.Gray}
                For Each page As Image In pages
                    panel.Controls.Add(New PictureBox With {.Image = page, .SizeMode = PictureBoxSizeMode.Zoom,
                        .Size = New Size(CInt(850 * zoom), CInt(1100 * zoom)), .Margin = New Padding(10)})
                Next
                f.Controls.Add(panel)
                f.ShowDialog(m_grid.FindForm())
            End Using
            pages.ForEach(Sub(i) i.Dispose())
        End Sub

        Private Sub PrintPage(g As Graphics, b As Rectangle)
            Dim cols As List(Of DataGridViewColumn) = m_grid.VisibleColumns()
            Dim k As Single = Math.Min(1.0F, CSng(b.Width / Math.Max(1, cols.Sum(Function(c) c.Width))))
            g.ScaleTransform(k, k)
            b = New Rectangle(CInt(b.Left / k), CInt(b.Top / k), CInt(b.Width / k), CInt(b.Height / k))
            Dim h As Integer = m_grid.Font.Height + 4, y As Integer = b.Top
            m_page += 1
            If Not String.IsNullOrEmpty(PageHeader) Then
                g.DrawString(PageHeader, PageHeaderStyle.Font, Brushes.Black, b.Left, y)
                y += PageHeaderStyle.Font.Height + 8
            End If
            If m_page = 1 OrElse RepeatColumnHeaders Then y = PrintRow(g, cols, -1, b.Left, y, h)
            While m_nextRow < m_grid.View.RowCount AndAlso y + 2 * h <= b.Bottom
                y = PrintRow(g, cols, m_nextRow, b.Left, y, h)
                m_nextRow += 1
            End While
            If Not String.IsNullOrEmpty(PageFooter) Then g.DrawString(PageFooter.Replace("\p", CStr(m_page)), m_grid.Font, Brushes.Black, b.Left, b.Bottom - h)
        End Sub

        ''' <summary>Prints one row (row -1: the column headers) and returns the next row's top.</summary>
        Private Function PrintRow(g As Graphics, cols As List(Of DataGridViewColumn), row As Integer, x As Integer, y As Integer, h As Integer) As Integer
            For Each c As DataGridViewColumn In cols
                Dim r As New Rectangle(x, y, c.Width, h)
                Dim s As Style = If(row >= 0 AndAlso UseGridColors, m_grid.CellStyle(row, c.Index),
                    New Style With {.BackColor = If(row < 0, Color.LightGray, Color.White), .ForeColor = Color.Black})
                Using back As New SolidBrush(s.BackColor), fore As New SolidBrush(s.ForeColor)
                    g.FillRectangle(back, r)
                    If row >= 0 AndAlso TypeOf c Is DataGridViewCheckBoxColumn Then
                        ControlPaint.DrawCheckBox(g, x + (c.Width - 11) \ 2, y + (h - 11) \ 2, 11, 11,
                            If(True.Equals(m_grid.Columns(c.Index).CellValue(row)), ButtonState.Checked, ButtonState.Normal) Or ButtonState.Flat)
                    Else
                        g.DrawString(If(row < 0, c.HeaderText, m_grid.Columns(c.Index).CellText(row)), m_grid.Font, fore, r)
                    End If
                End Using
                g.DrawRectangle(Pens.Gray, r)
                x += c.Width
            Next
            Return y + h
        End Function
    End Class

End Namespace
