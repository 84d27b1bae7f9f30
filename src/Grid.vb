Imports C1.Win.C1TrueDBGrid
Imports com.qualavan.optquest

''' <summary>
''' Static helpers that size, print and export C1TrueDBGrid controls. Each sizing method looks only
''' at split 0.
''' </summary>
Public Class Grid
    ' Method for re-setting the C1TrueDBGrid grid height to maximum or minimum
    ' Controls what part of the grid is visible
    ' theGrid: C1TrueDBGrid to be resized
    ' data: database table holding the grid's contents
    ' maxHeight: The maximum height allowed - grid shrinks to fit its contents
    ' Note: call resize after grid contents are changed,
    '       The procedure will not run if the grid is not visible
    Public Shared Sub SetGridHeight(ByVal theGrid As C1TrueDBGrid, _
        ByVal data As DataTable, ByVal maxHeight As Integer)

        ' Any exception is shown through ShowException and not rethrown, so the grid keeps its
        ' previous height.
        Try
            Dim h As Integer
            Dim hscrollbarVisible As Boolean
            Dim row As Integer
            Dim numRows As Integer

            If data Is Nothing Then
                Return
            End If

            ' Don't resize if grid is not visible
            If Not theGrid.Visible Then
                Return
            End If

            ' Set left col to the first one if necessary
            ' Needed so width calculation includes rec selectors
            If theGrid.LeftCol > 0 Then
                theGrid.LeftCol = 0
            End If

            'save current row
            If theGrid.SelectedRows.Count = 0 Then
                row = theGrid.Row
            Else
                ' The first selected row wins over the current row, so the selection is what gets
                ' restored after the scroll to row 0.
                row = theGrid.SelectedRows(0)
            End If

            ' Moving to the beginning of the data accomplishes 2 things:
            ' It enables determining if the horizontal scrollbar is needed
            ' It sets the original reference point correctly when 
            ' ColCurrencyCell = False.
            theGrid.Row = 0
            ' Read only after moving to row 0, so the scrollbar state matches the top of the data.
            hscrollbarVisible = theGrid.HScrollBar.Visible

            'determine number of rows
            numRows = data.Rows.Count
            ' An empty table is still sized as one row, so the caption and a blank row stay
            ' visible.
            If numRows = 0 Then
                numRows = 1
            End If

            'set height
            h = theGrid.Frame.CaptionHeight + theGrid.Splits(0).CaptionHeight + CInt(numRows * (theGrid.RowHeight + 1.5))
            If hscrollbarVisible Then
                h = h + theGrid.HScrollBar.Height
            End If

            'set to minimum height
            If numRows = 1 Then
                ' One row gets 5 extra pixels, 2 to 10 rows get 4, and more than 10 rows get none.
                h = h + 5
            ElseIf numRows <= 10 Then
                h = h + 4
            End If

            ' Only an upper bound is applied here; a small table gives a short grid.
            theGrid.Height = Math.Min(maxHeight, h)

            ' return to row before the resize
            theGrid.Row = row
        Catch ex As Exception
            ShowException(ex)
        End Try

    End Sub


    ' Sets grid width to maximum or minimum,
    ' shrinking the grid to fit all visible columns.
    ' theGrid: C1TrueDBGrid to be resized
    ' maxwidth: The maximum width allowed - grid shrinks to fit its contents
    '           the minimum width is defined in this function
    ' Note: call ResizeWidth after grid contents are changed,
    '       The procedure will not run if the grid is not visible
    Public Shared Sub SetGridWidth(ByVal theGrid As C1TrueDBGrid, ByVal maxWidth As Integer)

        Try
            Dim width As Integer
            Const MIN_WIDTH As Integer = 200


            If Not theGrid.Visible Then
                Return
            End If

            'compute the space in the current window that the set of
            'columns currently displayed fill up
            width = CalculateWidth(theGrid)

            ' The 200 floor is applied before maxWidth, so a maxWidth below 200 still wins.
            width = Math.Max(width, MIN_WIDTH)

            theGrid.Width = Math.Min(width, maxWidth)

        Catch ex As Exception
            ShowException(ex)
        End Try

    End Sub


    ' Returns the width of the grid if it was resized to 
    ' minimum width required to see all non-hidden columns.
    ' theGrid: C1TrueDBGrid involved (By Value)
    Public Shared Function CalculateWidth(ByVal theGrid As C1TrueDBGrid) As Integer
        Dim width As Integer
        Dim i As Integer
        Dim numCols As Integer

        width = 0
        numCols = 0
        ' Hidden display columns add neither width nor padding.
        For i = 0 To theGrid.Splits(0).DisplayColumns.Count - 1
            If theGrid.Splits(0).DisplayColumns(i).Visible Then
                width += theGrid.Splits(0).DisplayColumns(i).Width
                numCols += 1
            End If
        Next

        'add padding to each column (approximately 3 characters)
        width += (numCols * 3)

        ' Example: three visible columns of 80 give 240 + 9 = 249, before selectors and scrollbar.
        If theGrid.RecordSelectors Then
            width += theGrid.RecordSelectorWidth
        End If

        ' The scrollbar width is added only while it is showing, so the result can change after a
        ' height change.
        If theGrid.VScrollBar.Visible Then
            width = width + theGrid.VScrollBar.Width
        End If


        CalculateWidth = width
    End Function


    ' Returns the height of the grid if it was resized
    ' to a minimum height to see numRows
    ' theGrid: C1TrueDBGrid involved (By Value)
    Public Shared Function CalculateHeight(ByVal theGrid As C1TrueDBGrid, ByVal numRows As Integer) As Integer
        Dim height As Integer
        Dim unTrimHeight As Integer

        Try

            ' Zero rows gives 0 here, unlike SetGridHeight, which sizes an empty table as one row.
            If numRows = 0 Then
                CalculateHeight = 0
                Exit Function
            End If

            ' Figure out the original height
            unTrimHeight = theGrid.Frame.CaptionHeight + theGrid.Splits(0).CaptionHeight + CInt(numRows * (theGrid.RowHeight + 1.5))

            If numRows = 1 Then
                unTrimHeight = unTrimHeight + 5
            ElseIf numRows <= 10 Then
                unTrimHeight = unTrimHeight + 4
            End If

            height = unTrimHeight
            CalculateHeight = height
        Catch ex As Exception
            ' After an exception the function returns 0, because no value was assigned.
            ShowException(ex)
        End Try

    End Function


    ' Enlarges grid to fit visible columns
    ' theGrid: C1TrueDBGrid to be resized
    ' Note: call Enlarge after grid contents are changed,
    '       The procedure will not run if the grid is not visible
    Public Shared Sub EnlargeGrid(ByVal theGrid As C1TrueDBGrid)
        Try

            Dim width As Integer

            If Not theGrid.Visible Then
                Return
            End If

            'compute the space in the current window that the set of 
            'columns currently displayed fill up
            width = CalculateWidth(theGrid)

            ' This only grows the grid and never shrinks it.
            If width > theGrid.Width Then
                theGrid.Width = width
            End If
        Catch ex As Exception
            ShowException(ex)
        End Try

    End Sub


    ' Auto sizes the columns of the object passed to it
    ' it autosizes the columns of the c1truedbgrid given as theGrid
    ' theGrid: c1truedbgrid to be modified
    Public Shared Sub ColumnAutoSize(ByVal theGrid As C1TrueDBGrid)

        Dim i As Integer

        Try

            For i = 0 To theGrid.Columns.Count - 1
                ' Assumes split 0 has a display column for every grid column. A shorter list
                ' throws, and the exception is shown.
                theGrid.Splits(0).DisplayColumns(i).AutoSize()
            Next

        Catch ex As Exception
            ShowException(ex)
        End Try

    End Sub


    ' Prints the grid with specification of the title and data
    Public Shared Sub PrintGrid(ByVal theGrid As C1TrueDBGrid, ByVal title As String)
        Try

            ' An invisible grid produces no preview.
            If Not theGrid.Visible Then
                Return
            End If

            With theGrid.PrintInfo

                'Set the font for the page header to italic:
                Dim topFont As New Font(.PageHeaderStyle.Font.Name, .PageHeaderStyle.Font.Size, FontStyle.Italic)
                .PageHeaderStyle.Font = topFont

                .PageHeader = title
                .RepeatColumnHeaders = True

                'Turn on the page footer, and insert page numbers:
                .PageFooter = "Page: \p"

                'Print in the grid colors:
                .UseGridColors = True

                .PrintPreview()
            End With

        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub


    ' Exports grid to an excel spreadsheet
    Public Shared Sub ExportGrid(ByVal theGrid As C1TrueDBGrid, ByVal title As String)
        Try

            If Not theGrid.Visible Then
                Return
            End If
            ' The relative file name resolves against the process's current directory.
            theGrid.ExportToExcel("best.xls")

        Catch ex As Exception
            ShowException(ex)
        End Try
    End Sub
End Class
