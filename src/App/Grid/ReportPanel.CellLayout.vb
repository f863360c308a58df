' Lays out and navigates the report grid: it paints the filtered rows of the panel's data table,
' maps mouse points to single cells or merged header and caption blocks, combines and measures
' cell ranges, and links the vertical scroll bar to row values. RebuildKeyMap fills _cellCache
' with scroll positions mapped to row values and sizes the scroll bar. Scrolling, by bar or wheel,
' then looks up the new position in that cache to set TopRow and repaint. Painting, hit testing
' and selection all rely on _painter for row and column geometry. The IsVerticalUpdate flag stops
' scroll-bar changes made by the code itself from moving TopRow.
Imports Converters
Imports Grid
Imports Logging
Imports Reporting
Imports Resources2
Imports Spreadsheet.Rendering

Namespace App.Grid
    Partial Friend Class ReportPanel
        Inherits UserControl

        Friend Event SelectionChanged As ActionHandler
        Friend Event CellChanged As CellChangedHandler

        ''' <summary>
        ''' Paints rows in filter order, with PaintRow advancing top, until top reaches the picture
        ''' box height. _selectedCount keeps the largest number of rows painted in any call.
        ''' _pendingHeight is the count painted in this call if the area fills, otherwise
        ''' _selectedCount. For example, with _selectedCount at 10 and the area full after the 4th
        ''' row, _pendingHeight is 4 and _selectedCount stays 10.
        ''' </summary>
        Private Sub PaintDataRows(ByRef g As Graphics, ByRef top As Integer)
            If _dataTable Is Nothing Then
                Return
            End If
            ' TopRow is joined into the filter expression text, so the rows returned depend on the
            ' scroll position; the second argument sets their sort order.
            Dim rows() As DataRow = _dataTable.Select(StringTable.GetString(85804) & TopRow & StringTable.GetString(85830), StringTable.GetString(85982))
            If rows Is Nothing Then
                Return
            End If
            If rows.Length = 0 Then
                Return
            End If
            For i As Integer = 0 To rows.Length - 1
                PaintRow(g, rows(i), top)
                If top >= Pic_Main.Height Then
                    _pendingHeight = i + 1
                    _selectedCount = Math.Max(_selectedCount, _pendingHeight)
                    Return
                End If
                _selectedCount = Math.Max(_selectedCount, i + 1)
                _pendingHeight = _selectedCount
            Next
        End Sub

        ''' <summary>
        ''' Reads the sorted rows as a sequence of opening and closing markers taken from one
        ''' column, passing each value through a TableCell and then trimming and upper-casing it. An
        ''' opening marker becomes parentRow and resets hasLevel. Any later row whose checked column
        ''' is zero or more sets hasLevel. On a closing marker, the opening and closing rows both
        ''' get 0 if such a row was seen and -1 if not. Fewer than two rows leaves everything
        ''' unchanged.
        ''' </summary>
        Private Sub UpdateGroupVisibility()
            If _dataTable Is Nothing Then
                Return
            End If
            If _dataTable.Rows.Count = 0 Then
                Return
            End If
            Dim rows() As DataRow = _dataTable.Select(StringTable.GetString(86032), StringTable.GetString(86052))
            If rows Is Nothing Then
                Return
            End If
            If rows.Length <= 1 Then
                Return
            End If
            Dim cell As New TableCell(-1, -1, 0, 0)
            Dim parentRow As DataRow = Nothing
            Dim childRow As DataRow = Nothing
            Dim hasLevel As Boolean = False
            Dim text As String
            For i As Integer = 0 To rows.Length - 1
                text = ValueConverter.ToText(rows(i)(StringTable.GetString(86072)), "")
                cell.Load(1, 1, text)
                text = ValueConverter.ToText(cell.Value, "").Trim().ToUpper()
                If text <> "" Then
                    If text = StringTable.GetString(86084) Then
                        parentRow = rows(i)
                        hasLevel = False
                    ElseIf text = StringTable.GetString(86092) Then
                        childRow = rows(i)
                        ' parentRow is not cleared after a closing marker, so a later closing
                        ' marker with no new opening one writes the same opening row again, using
                        ' hasLevel as it stands then.
                        If parentRow IsNot Nothing Then
                            parentRow(StringTable.GetString(86102)) = IIf(hasLevel, 0, -1)
                        End If
                        If childRow IsNot Nothing Then
                            childRow(StringTable.GetString(86118)) = IIf(hasLevel, 0, -1)
                        End If
                    ElseIf rows(i)(StringTable.GetString(86134)) >= 0 Then
                        hasLevel = True
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Returns TotalWidth for negative columns and for any column up to ColumnCount. Past that,
        ''' it adds _columnWidths2 entries from index ColumnCount through column-1. For example,
        ''' with ColumnCount 3 and column 5 the result is TotalWidth + _columnWidths2(3) +
        ''' _columnWidths2(4).
        ''' </summary>
        Private Function ComputeColumnOffset(ByVal column As Integer) As Integer
            If column < 0 Then
                Return TotalWidth
            End If
            If column <= ColumnCount Then
                Return TotalWidth
            End If
            Dim offset As Integer = TotalWidth
            For i As Integer = ColumnCount To column - 1
                offset += _columnWidths2(i)
            Next
            Return offset
        End Function

        ''' <summary>
        ''' Turns a point into a cell using _painter's row and column lookups, widens it to the
        ''' block it belongs to, then stores that block's bounds. If anything throws, the error is
        ''' logged and a -1,-1 cell is returned, so callers still get a cell.
        ''' </summary>
        Private Function HitTestCell(ByVal pt As Point, Optional ByVal o As Boolean = False) As TableCell
            Try
                Dim cell As New TableCell(-1, -1, 1, 1)
                cell.Row = _painter.FindRowAt(pt.Y, -1)
                cell.Column = _painter.FindColumnAt(pt.X, -1)
                ' Header rows 0 to 2 span from FirstDataColumn through TailThirdColumn. In rows 3 and 4,
                ' columns up to RangeStart become one two-row block starting at row 3, and other
                ' row 3 hits become the caption block (Group, Summary or Tail) under the click.
                If cell.Row <= 2 Then
                    cell.Column = FirstDataColumn
                    cell.ColumnSpan = TailThirdColumn - FirstDataColumn + 1
                ElseIf cell.Row <= 4 Then
                    If cell.Column <= RangeStart Then
                        cell.Row = 3
                        cell.RowSpan = 2
                    ElseIf cell.Row = 3 Then
                        If cell.Column >= TailStartColumn Then
                            cell.Column = TailStartColumn
                            cell.ColumnSpan = 3
                        ElseIf cell.Column >= SummaryStartColumn Then
                            cell.Column = SummaryStartColumn
                            cell.ColumnSpan = 4
                        Else
                            cell.Column = GroupStartColumn
                            cell.ColumnSpan = 4
                        End If
                    End If
                ElseIf cell.Column >= DescriptionColumn And cell.Column <= TailThirdColumn Then
                    ' In data rows, a hit between DescriptionColumn and TailThirdColumn widens to
                    ' that whole span only when the row's type value matches one of five listed
                    ' values. That value is normalized through a TableCell and upper-cased first.
                    ' Other rows keep the single cell.
                    Dim row As DataRow = FindRow(cell.Row)
                    If row IsNot Nothing Then
                        Dim text As String = ValueConverter.ToText(row(StringTable.GetString(86150)), "")
                        Dim textCell As New TableCell(-1, -1, 0, 0)
                        textCell.Load(1, 1, text)
                        text = ValueConverter.ToText(textCell.Value, "").ToUpper()
                        If text = StringTable.GetString(86162) Or text = StringTable.GetString(86170) Or text = StringTable.GetString(86180) Or text = StringTable.GetString(86186) Or text = StringTable.GetString(86192) Then
                            cell.Column = DescriptionColumn
                            cell.ColumnSpan = TailThirdColumn - DescriptionColumn + 1
                        End If
                    End If
                End If
                cell.Bounds = _painter.GetRangeBounds(cell)
                Return cell
            Catch ex As Exception
                ErrorLogger.LogError(ex, "", "")
                Return New TableCell(-1, -1, 1, 1)
            End Try
        End Function

        Private Function MergeCellRanges(ByVal first As TableCell, ByVal second As TableCell) As TableCell
            ' A missing or non-overlapping range is dropped, and the other is returned as is.
            If first Is Nothing OrElse Not first.Overlaps Then
                Return second
            End If
            If Not second.Overlaps Then
                Return first
            End If
            ' The result is the smallest box that covers both ranges. For example, rows 2..4 with
            ' columns 1..2 and rows 3..6 with columns 0..1 give top 2, bottom 6, left 0 and right
            ' 2, so the new cell starts at (2, 0) with the differences 4 and 2.
            Dim topRow As Integer = Math.Min(first.Row, second.Row)
            Dim bottomRow As Integer = Math.Max(first.EndRow, second.EndRow)
            Dim leftColumn As Integer = Math.Min(first.Column, second.Column)
            Dim rightColumn As Integer = Math.Max(first.EndColumn, second.EndColumn)
            Dim merged As New TableCell(topRow, leftColumn, bottomRow - topRow, rightColumn - leftColumn)
            merged.Bounds = _painter.GetRangeBounds(merged)
            Return merged
        End Function

        ''' <summary>
        ''' Measures bounds directly from _painter's edges, not through GetRangeBounds. For example,
        ''' column 2 with ColumnSpan 3 runs from GetColumnLeft(2) to GetColumnRight(4). A null or
        ''' non-overlapping cell gives an empty rectangle.
        ''' </summary>
        Private Function GetCellBounds(ByVal cell As TableCell) As Rectangle
            If cell Is Nothing Then
                Return New Rectangle
            End If
            If Not cell.Overlaps Then
                Return New Rectangle
            End If
            Dim x1 As Integer = _painter.GetColumnLeft(cell.Column, -1)
            Dim x2 As Integer = _painter.GetColumnRight(cell.Column + cell.ColumnSpan - 1, -1)
            Dim y1 As Integer = _painter.GetRowStart(cell.Row, -1)
            Dim y2 As Integer = _painter.GetRowEnd(cell.Row + cell.RowSpan - 1, -1)
            Return New Rectangle(x1, y1, x2 - x1, y2 - y1)
        End Function

        ''' <summary>
        ''' Replaces Cursor with a one-by-one cell and its bounds, and ignores negative coordinates.
        ''' When refresh is False the grid is not repainted. Errors are logged rather than raised.
        ''' </summary>
        Public Sub SelectCell(ByVal row As Integer, ByVal column As Integer, Optional ByVal refresh As Boolean = True)
            Try
                If row < 0 Then
                    Return
                End If
                If column < 0 Then
                    Return
                End If
                Cursor = New TableCell(row, column, 1, 1)
                Cursor.Bounds = _painter.GetRangeBounds(Cursor)
                If refresh Then
                    RepaintGrid()
                End If
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(86200), "")
            End Try
        End Sub

        ''' <summary>
        ''' Appends one value per visited row to _rowIndexes, growing the array by one element each
        ''' time. A marked row with a negative level starts an inner loop that moves i forward over
        ''' the rows that follow. For example, with groupKey 7 and keys 2 (the starting row), 3, 7,
        ''' 9, the rows keyed 3 and 7 get no index and the next index comes from the row keyed 9.
        ''' With keys 2, 3, 9, only the row keyed 3 is skipped.
        ''' </summary>
        Friend Sub LoadRowIndexes()
            Dim rows() As DataRow = _dataTable.Select(StringTable.GetString(86234), StringTable.GetString(86288))
            If rows Is Nothing Then
                Return
            End If
            If rows.Length = 0 Then
                Return
            End If
            Dim count As Integer = 0
            Dim groupKey As Integer
            Dim key As Integer
            For i As Integer = 0 To rows.Length - 1
                ReDim Preserve _rowIndexes(count)
                _rowIndexes(count) = CInt(rows(i)(StringTable.GetString(86308)))
                count += 1
                If rows(i)(StringTable.GetString(86328)) = StringTable.GetString(86340) Then
                    If rows(i)(StringTable.GetString(86346)) < 0 Then
                        groupKey = ValueConverter.ToInteger(rows(i)(StringTable.GetString(86362)), 0)
                        Do
                            key = CInt(rows(i)(StringTable.GetString(86378)))
                            If key = groupKey Then
                                Exit Do
                            End If
                            If key > groupKey Then
                                i -= 1
                                Exit Do
                            End If
                            i += 1
                            If i > rows.Length - 1 Then
                                ' Running past the last row ends the whole method, not just the
                                ' inner loop.
                                Return
                            End If
                        Loop
                    End If
                End If
            Next
        End Sub

        ''' <summary>
        ''' Does nothing unless Separators.IsActive. Otherwise it rebuilds _cellCache from scratch
        ''' and passes the same filtered rows to _painter.LoadRowKeys, so both follow one order.
        ''' </summary>
        Friend Sub RebuildKeyMap(Optional ByVal index As Integer = -1)
            If Not Separators.IsActive Then
                Return
            End If
            Try
                ' Keys are positions 0..n-1 in filter order, and each maps to a value from that
                ' row, which later becomes TopRow.
                _cellCache = New Hashtable
                If _dataTable IsNot Nothing Then
                    If _dataTable.Rows.Count > 0 Then
                        Dim rows() As DataRow = _dataTable.Select(StringTable.GetString(86398), StringTable.GetString(86420))
                        _painter.LoadRowKeys(rows)
                        If rows IsNot Nothing Then
                            If rows.Length > 0 Then
                                For i As Integer = 0 To rows.Length - 1
                                    _cellCache.Add(i, rows(i)(StringTable.GetString(86440)))
                                Next
                            End If
                        End If
                    End If
                End If
                ' The bar is enabled only when there are five or more positions. Value is clamped
                ' before Maximum shrinks, with IsVerticalUpdate set so the handler ignores the
                ' change. For example, with 3 entries and Value 6, Value becomes 2 and Maximum 2;
                ' an empty cache sets both to 0.
                VScrollBar1.Enabled = (_cellCache.Count >= 5)
                If VScrollBar1.Value > _cellCache.Count - 1 Then
                    IsVerticalUpdate = True
                    VScrollBar1.Value = Math.Max(_cellCache.Count - 1, 0)
                    IsVerticalUpdate = False
                End If
                VScrollBar1.Maximum = Math.Max(_cellCache.Count - 1, 0)
            Catch ex As Exception
            End Try
        End Sub

        ''' <summary>
        ''' Integer division by 40 turns one standard 120-unit wheel notch into 3 positions. Delta
        ''' 120 moves 3 toward 0 and delta -240 moves 6 away from it, and the result is clamped to
        ''' 0..Maximum. When the value changes, ValueChanged moves TopRow through
        ''' HandleScrollValueChanged.
        ''' </summary>
        Private Sub HandleMouseWheel(ByVal sender As Object, ByVal e As MouseEventArgs) Handles txt_Focus.MouseWheel
            Dim value As Integer = VScrollBar1.Value
            value -= e.Delta \ 40
            If value > VScrollBar1.Maximum Then
                value = VScrollBar1.Maximum
            ElseIf value < 0 Then
                value = 0
            End If
            VScrollBar1.Value = value
        End Sub

        ''' <summary>
        ''' Skips changes made while IsVerticalUpdate is set, and does nothing while _isDirty is
        ''' False or the cache is empty. Otherwise the scroll position becomes TopRow, which the
        ''' PaintDataRows filter then uses.
        ''' </summary>
        Private Sub HandleScrollValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles VScrollBar1.ValueChanged
            If IsVerticalUpdate Then
                Return
            End If
            Try
                If Not _isDirty Then
                    Return
                End If
                If _cellCache.Count = 0 Then
                    Return
                End If
                ' A missing key keeps the old TopRow, but the view is still refreshed.
                If _cellCache.ContainsKey(VScrollBar1.Value) Then
                    TopRow = CInt(_cellCache(VScrollBar1.Value))
                End If
                RepaintGrid()
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(86460), "")
            End Try
        End Sub
    End Class
End Namespace
