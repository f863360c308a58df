' Refreshes the check results held in the shared _dataTable and moves the cell cursor around the
' custom-painted grid. RefreshGrid runs the two checks and the fill-down, then calls each
' CheckedChanged handler directly for a box left unchecked. Each handler writes a 0 or -1 flag
' into the rows its Select returns, then rebuilds group visibility, the painter's key map and the
' picture. ClearCheckResults resets the result columns of one row or of a selected set. The move
' methods change Cursor, TopRow, ColumnCount and the scroll bars and end with RepaintGrid; every
' method logs its own exceptions instead of raising them.
Imports Logging
Imports Resources2
Imports Converters
Imports Grid
Imports Spreadsheet.Rendering

Namespace App.Grid
Partial Friend Class ReportPanel
    Inherits System.Windows.Forms.UserControl

#Region "Khai bao bien chung"

#Region "Bo cuc"
#End Region

#End Region

#Region "CAP NHAT KET QUA CHI TIET"
    ''' <summary>
    ''' Steps run in a fixed order: the catalogue check, then the group totals, then FillDownValues,
    ''' and only then the filters. e is passed unchanged to both checks. Each filter called here
    ''' repaints on its own when its Select finds rows, so one refresh can repaint up to four times.
    ''' </summary>
    Friend Sub RefreshGrid(Optional ByVal e As String = "")
        ' The wait cursor is set outside the Try, and Finally restores it, also when one of the
        ' guards below leaves with Exit Sub.
        MyBase.Cursor = Cursors.WaitCursor
        Try
            If _dataTable Is Nothing Then Exit Sub
            If _dataTable.Columns.Count = 0 Then Exit Sub
            If Not _dataTable.Columns.Contains(StringTable.GetString(89622)) Then Exit Sub
            CheckAgainstCatalogue(e)
            CheckGroupTotals(e)
            FillDownValues()
            If Not chkHienCV_ChuaTD.Checked Then ApplyUnansweredFilter(Nothing, Nothing)
            If Not chkHienCV_Dung.Checked Then ApplyCorrectFilter(Nothing, Nothing)
            If Not chkHienCV_Sai.Checked Then ApplyWrongFilter(Nothing, Nothing)
            ' This runs again even when all three boxes are checked, so the group visibility and repaint
            ' always happen once after a refresh.
            UpdateGroupVisibility()
            RepaintGrid()
        Catch ex As Exception
            ' Errors are only logged, so the caller cannot tell a failed refresh from a successful
            ' one.
            ErrorLogger.LogError(ex, StringTable.GetString(89642), "")
        Finally
            MyBase.Cursor = Cursors.Default
        End Try
    End Sub

    ''' <summary>
    ''' With a row given, only that row is reset; with none, the rows come from a Select whose
    ''' filter and sort order are read from StringTable.
    ''' </summary>
    Friend Sub ClearCheckResults(Optional ByVal e As DataRow = Nothing)
        Dim parts() As String
        Dim temprows() As DataRow
        Dim cell As TableCell
        Dim row As DataRow
        Dim text As String
        Dim value As String
        Try
            If _dataTable Is Nothing Then Exit Sub
            If _dataTable.Rows.Count = 0 Then Exit Sub

            If Not e Is Nothing Then
                ReDim temprows(0)
                temprows(0) = e
                If temprows(0) Is Nothing Then Exit Sub
            Else
                temprows = _dataTable.Select(StringTable.GetString(89662), StringTable.GetString(89812))
            End If

            If temprows Is Nothing Then Exit Sub
            If temprows.Length = 0 Then Exit Sub

            ' One TableCell is reused as a parser for every value: Load(1, 1, value) followed by
            ' reading Value gives the cell's form of the raw text.
            cell = New TableCell(-1, -1, 0, 0)
            For i As Integer = 0 To temprows.Length - 1
                row = temprows(i)
                ' These two result columns are reset on every processed row, whatever the test
                ' below finds.
                row(StringTable.GetString(89832)) = ""
                row(StringTable.GetString(89846)) = 0

                value = ValueConverter.ToText(row(StringTable.GetString(89862)), "")
                cell.Load(1, 1, value)
                text = ValueConverter.ToText(cell.Value, "").Trim.ToUpper
                ' Only rows whose parsed text is non-empty after Trim get columns RangeStart
                ' through GroupFourthColumn cut back, and those columns are addressed by index.
                If text <> "" Then
                    For j As Integer = RangeStart To GroupFourthColumn
                        value = ValueConverter.ToText(row(j), "")
                        cell.Load(1, 1, value)
                        value = ValueConverter.ToText(cell.Value, "")
                        parts = Split(value, StringTable.GetString(89874))
                        ' Keeps only the text before the first separator: a value that splits into
                        ' three parts keeps parts(0), and a value with no separator gives one part
                        ' and is left as it was.
                        If parts.Length >= 2 Then
                            row(j) = parts(0)
                        End If
                    Next
                End If
                row = Nothing
            Next
            temprows = Nothing
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(89882), "")
        End Try
    End Sub

    ''' <summary>
    ''' Runs on the box's CheckedChanged and also from RefreshGrid with Nothing arguments. If the
    ''' table is empty or the Select finds no rows, it exits before anything is rebuilt or
    ''' repainted.
    ''' </summary>
    Private Sub ApplyCorrectFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHienCV_Dung.CheckedChanged
        Dim temprows() As DataRow
        Try
            If _dataTable Is Nothing Then Exit Sub
            If _dataTable.Rows.Count = 0 Then Exit Sub
            temprows = _dataTable.Select(StringTable.GetString(89914), StringTable.GetString(89938))
            If temprows Is Nothing Then Exit Sub
            If temprows.Length = 0 Then Exit Sub
            For i As Integer = 0 To temprows.Length - 1
                ' A checked box writes 0 and an unchecked box writes -1 to every matching row.
                ' Only then are the group visibility, key map and repaint rebuilt from those flags.
                temprows(i)(StringTable.GetString(89958)) = IIf(chkHienCV_Dung.Checked, 0, -1)
            Next
            temprows = Nothing
            UpdateGroupVisibility()
            RebuildKeyMap(0)
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(89974), "")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as ApplyCorrectFilter, with its own Select expression, flag column
    ''' and checkbox.
    ''' </summary>
    Private Sub ApplyWrongFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHienCV_Sai.CheckedChanged
        Dim temprows() As DataRow
        Try
            If _dataTable Is Nothing Then Exit Sub
            If _dataTable.Rows.Count = 0 Then Exit Sub
            temprows = _dataTable.Select(StringTable.GetString(90036), StringTable.GetString(90066))
            If temprows Is Nothing Then Exit Sub
            If temprows.Length = 0 Then Exit Sub
            For i As Integer = 0 To temprows.Length - 1
                temprows(i)(StringTable.GetString(90086)) = IIf(chkHienCV_Sai.Checked, 0, -1)
            Next
            temprows = Nothing
            UpdateGroupVisibility()
            RebuildKeyMap(0)
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90102), "")
        End Try
    End Sub

    ''' <summary>
    ''' Follows the same pattern as ApplyCorrectFilter, with its own Select expression, flag column
    ''' and checkbox.
    ''' </summary>
    Private Sub ApplyUnansweredFilter(ByVal sender As Object, ByVal e As System.EventArgs) Handles chkHienCV_ChuaTD.CheckedChanged
        Dim temprows() As DataRow
        Try
            If _dataTable Is Nothing Then Exit Sub
            If _dataTable.Rows.Count = 0 Then Exit Sub
            temprows = _dataTable.Select(StringTable.GetString(90162), StringTable.GetString(90198))
            If temprows Is Nothing Then Exit Sub
            If temprows.Length = 0 Then Exit Sub
            For i As Integer = 0 To temprows.Length - 1
                temprows(i)(StringTable.GetString(90218)) = IIf(chkHienCV_ChuaTD.Checked, 0, -1)
            Next
            temprows = Nothing
            UpdateGroupVisibility()
            RebuildKeyMap(0)
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90234), "")
        End Try
    End Sub
#End Region

#Region "Di chuyen o"
    ''' <summary>
    ''' Puts the cursor on FirstDataRow and StatusColumn and returns both scroll bars to position 0.
    ''' </summary>
    Private Sub MoveToFirstCell()
        Try
            Cursor.Row = FirstDataRow
            Cursor.Column = StatusColumn
            TopRow = FirstDataRow
            ColumnCount = StatusColumn
            ' The flag is True only while Value is being set, so any code that reacts to this
            ' scroll bar change sees it raised.
            IsVerticalUpdate = True
            VScrollBar1.Value = 0
            IsVerticalUpdate = False
            IsHorizontalUpdate = True
            HScrollBar1.Value = 0
            IsHorizontalUpdate = False
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90300), "")
        End Try
    End Sub

    ''' <summary>
    ''' Shows the last three keys in each direction. For example, with RowKeyCount 10 the cursor
    ''' goes to the key at index 9, TopRow to the key at index 7, and the vertical bar to 7. With
    ''' fewer than three keys an index drops below zero, and the exception is only logged.
    ''' </summary>
    Private Sub MoveToLastCell()
        Try
            Cursor.Row = _painter._rowKeys(_painter.RowKeyCount - 1)
            Cursor.Column = LastColumn
            TopRow = _painter._rowKeys(_painter.RowKeyCount - 3)
            ColumnCount = _painter._columnKeys(_painter.ColumnKeyCount - 3)
            IsVerticalUpdate = True
            VScrollBar1.Value = _painter.RowKeyCount - 3
            IsVerticalUpdate = False
            IsHorizontalUpdate = True
            ' The horizontal bar takes the column's position from GetColumnOrdinal, not the column
            ' key itself.
            HScrollBar1.Value = _painter.GetColumnOrdinal(ColumnCount)
            IsHorizontalUpdate = False
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90346), "")
        End Try
    End Sub

    ''' <summary>
    ''' Moves only vertically: Cursor.Column and the horizontal bar are left as they are.
    ''' </summary>
    Private Sub ResetToFirstRow()
        Try
            Cursor.Row = FirstDataRow
            TopRow = FirstDataRow
            IsVerticalUpdate = True
            VScrollBar1.Value = 0
            IsVerticalUpdate = False
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90390), "")
        End Try
    End Sub

    ''' <summary>
    ''' Does the row half of MoveToLastCell, with the same minimum of three row keys.
    ''' </summary>
    Private Sub MoveToLastRow()
        Try
            Cursor.Row = _painter._rowKeys(_painter.RowKeyCount - 1)
            TopRow = _painter._rowKeys(_painter.RowKeyCount - 3)
            IsVerticalUpdate = True
            VScrollBar1.Value = _painter.RowKeyCount - 3
            IsVerticalUpdate = False
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90444), "")
        End Try
    End Sub

    ''' <summary>
    ''' Scans leftward for the nearest column whose width in _columnWidths2 is above zero, so
    ''' zero-width columns are skipped. For example, from column 5 with width(4) = 0 and width(3) =
    ''' 40, the cursor lands on 3.
    ''' </summary>
    Private Sub MoveLeft()
        Dim i As Integer
        Try
            If Cursor Is Nothing Then Exit Sub
            If Cursor.Column = 0 Then Exit Sub
            For i = Cursor.Column - 1 To 0 Step -1
                If _columnWidths2(i) > 0 Then
                    Cursor.Column = i
                    Exit For
                End If
            Next
            ' Bounds are recomputed and the grid repainted even when no wider column was found and
            ' Cursor.Column stayed the same.
            Cursor.Bounds = GetCellBounds(Cursor)
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90496), "")
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors MoveLeft, scanning rightward and stopping at TailThirdColumn.
    ''' </summary>
    Private Sub MoveRight()
        Dim i As Integer
        Try
            If Cursor Is Nothing Then Exit Sub
            If Cursor.Column = TailThirdColumn Then Exit Sub
            For i = Cursor.Column + 1 To TailThirdColumn
                If _columnWidths2(i) > 0 Then
                    Cursor.Column = i
                    Exit For
                End If
            Next
            Cursor.Bounds = GetCellBounds(Cursor)
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90542), "")
        End Try
    End Sub

    ''' <summary>
    ''' Stops at row 0 and steps exactly one row, with no width or visibility test, unlike the
    ''' column moves.
    ''' </summary>
    Private Sub MoveUp()
        Try
            If Cursor Is Nothing Then Exit Sub
            If Cursor.Row = 0 Then Exit Sub
            Cursor.Row -= 1
            Cursor.Bounds = GetCellBounds(Cursor)
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90590), "")
        End Try
    End Sub

    Private Sub MoveDown()
        Try
            If Cursor Is Nothing Then Exit Sub
            ' GetLastId() is the bottom stop for stepping down.
            If Cursor.Row = GetLastId() Then Exit Sub
            ' The row changes by exactly one and the bounds follow it, so a hidden row is not
            ' skipped here.
            Cursor.Row += 1
            Cursor.Bounds = GetCellBounds(Cursor)
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90632), "")
        End Try
    End Sub

    ''' <summary>
    ''' The column key at index 0 becomes both the first shown column and the cursor column.
    ''' </summary>
    Private Sub MoveToFirstColumn()
        Try
            ColumnCount = _painter._columnKeys(0)
            Cursor.Column = ColumnCount
            IsHorizontalUpdate = True
            HScrollBar1.Value = 0
            IsHorizontalUpdate = False
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90678), "")
        End Try
    End Sub

    Private Sub MoveToLastColumn()
        Try
            ' ColumnCount takes the key three from the end, the cursor takes the last key, and the
            ' bar takes the matching position.
            ColumnCount = _painter._columnKeys(_painter.ColumnKeyCount - 3)
            Cursor.Column = _painter._columnKeys(_painter.ColumnKeyCount - 1)
            IsHorizontalUpdate = True
            HScrollBar1.Value = _painter.ColumnKeyCount - 3
            IsHorizontalUpdate = False
            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(90738), "")
        End Try
    End Sub
#End Region

End Class
End Namespace
