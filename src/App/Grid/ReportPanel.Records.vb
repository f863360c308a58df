' Adds, inserts, deletes and looks up records in the panel's backing DataTable, using filter and
' sort strings read from the string table. Inserts and deletes renumber the rows after them by
' adding or subtracting the count, and every edit ends with AcceptChanges. The cursor-driven
' commands then call RebuildKeyMap(-1) and RepaintGrid so the grid shows the renumbered table. The
' file also draws the expand icons and paints the header band and the left column.
Imports Converters
Imports Dialogs
Imports Grid
Imports Logging
Imports Reporting
Imports Resources2

Namespace App.Grid
Partial Friend Class ReportPanel
    Inherits UserControl

#Region "Khai bao bien"

    ''' <summary>
    ''' Shadows the inherited UserControl.Cursor, so Cursor in this class means the selected
    ''' TableCell; its Row and RowSpan drive the insert and delete commands, and it may be Nothing.
    ''' </summary>
    Friend Shadows Cursor As TableCell

#End Region

#Region "Methods"

    Private Function FindRow(ByVal rowId As Integer) As DataRow
        ' Returns the first match, or Nothing when the filter finds no row.
        Dim rows() As DataRow = _dataTable.Select(StringTable.GetString(84086) & rowId)
        If rows Is Nothing OrElse rows.Length = 0 Then
            Return Nothing
        End If
        Return rows(0)
    End Function

    Private Sub SetRow(ByVal rowId As Integer, ByVal row As DataRow)
        Dim rows() As DataRow = _dataTable.Select(StringTable.GetString(84108) & rowId)
        If rows Is Nothing OrElse rows.Length = 0 Then Return
        ' Copies the values into the existing row and does not add one, so an unmatched id is
        ' silently ignored.
        rows(0).ItemArray = row.ItemArray
    End Sub

    Friend Function GetLastId() As Integer
        If _dataTable Is Nothing Then Return -1

        ' An empty filter selects every current row; with the sort applied, the last element holds
        ' the value returned, so an empty table gives -1 and AddRecord then starts at 0.
        Dim rows() As DataRow = _dataTable.Select("", StringTable.GetString(84130))
        If rows Is Nothing OrElse rows.Length = 0 Then
            Return -1
        End If
        Return CInt(rows(rows.Length - 1)(StringTable.GetString(84150)))
    End Function

    Friend Function FindRowIndex(ByVal rowIndex As Integer) As Integer
        If _dataTable Is Nothing Then Return -1
        If _dataTable.Rows.Count = 0 Then Return -1

        Dim rows() As DataRow = _dataTable.Select(StringTable.GetString(84170) & rowIndex, StringTable.GetString(84194))
        If rows Is Nothing OrElse rows.Length = 0 Then Return -1

        Dim cellText As String = ""
        Dim cell As New TableCell(-1, -1, 0, 0)
        ' Walks the rows from last to first; each raw text is loaded into a scratch TableCell and
        ' its Value is read back, so the value is tested after the cell's own parsing.
        For i As Integer = rows.Length - 1 To 0 Step -1
            cellText = ValueConverter.ToText(rows(i)(StringTable.GetString(84214)), "")
            cell.Load(1, 1, cellText)
            Dim upperText As String = ValueConverter.ToText(cell.Value, "").Trim.ToUpper
            If upperText <> "" Then
                ' The first non-blank value decides the result: one of these four values gives -1,
                ' and any other value gives that row's number.
                If upperText = StringTable.GetString(84226) Or upperText = StringTable.GetString(84234) Or upperText = StringTable.GetString(84244) Or upperText = StringTable.GetString(84250) Then
                    Return -1
                End If
                Return CInt(rows(i)(StringTable.GetString(84258)))
            End If
        Next

        Return -1
    End Function

    Friend Function FindIndexBefore(ByVal rowIndex As Integer) As Integer
        If _dataTable Is Nothing Then Return -1
        If _dataTable.Rows.Count = 0 Then Return -1

        Dim rows() As DataRow = _dataTable.Select(StringTable.GetString(84278) & rowIndex, StringTable.GetString(84300))
        If rows Is Nothing OrElse rows.Length = 0 Then Return -1

        Dim cellText As String = ""
        Dim upperText As String
        Dim cell As New TableCell(-1, -1, 0, 0)
        ' Walks in ascending order and stops at the first non-blank cell, returning its number
        ' minus one; all blank gives -1.
        For i As Integer = 0 To rows.Length - 1
            cellText = ValueConverter.ToText(rows(i)(StringTable.GetString(84320)), "")
            cell.Load(1, 1, cellText)
            upperText = ValueConverter.ToText(cell.Value, "").Trim.ToUpper
            If upperText <> "" Then
                Return CInt(rows(i)(StringTable.GetString(84332)) - 1)
            End If
        Next

        Return -1
    End Function

    Public Function AddRecord() As Integer
        ' For example, if GetLastId returns 7, the new record gets 8.
        Dim newId As Integer = GetLastId() + 1
        ' The new id is the 25th argument; the three 1s before it and the 0 after it are fixed
        ' starting values.
        Dim values() As Object = Separators.CreateRow("", "", "", "", "", "", "", "", "", "",
                                                     "", "", "", "", "", "", "", "", "", "",
                                                     "", 1, 1, 1, newId, 0,
                                                     "", "", "", "", "", "", "", "", "", "", "")
        _dataTable.Rows.Add(values)
        ' Marks the added row unchanged, so the table carries no pending edits.
        _dataTable.AcceptChanges()

        Return newId
    End Function

    Public Sub InsertRecords(ByVal rowIndex As Integer, Optional ByVal count As Integer = 1)
        Dim rows() As DataRow = Nothing
        If _dataTable.Rows.Count > 0 Then
            ' Shifts the selected rows by count before the new rows are added, so the new numbers
            ' do not collide with existing ones.
            rows = _dataTable.Select(StringTable.GetString(84352) & rowIndex, StringTable.GetString(84376))
            If rows IsNot Nothing Then
                For i As Integer = 0 To rows.Length - 1
                    rows(i)(StringTable.GetString(84396)) += count
                Next
                rows = Nothing
            End If
        End If

        ' Clamps an index past the end; with a last id of 4 and rowIndex 9, the new rows become 5,
        ' 6 and so on.
        If rowIndex > GetLastId() Then
            rowIndex = GetLastId() + 1
        End If

        For i As Integer = 1 To count
            Dim values() As Object = Separators.CreateRow("", "", "", "", "", "", "", "", "", "",
                                                         "", "", "", "", "", "", "", "", "", "",
                                                         "", 1, 1, 1, rowIndex, 0,
                                                         "", "", "", "", "", "", "", "", "", "", "")
            _dataTable.Rows.Add(values)
            rowIndex = rowIndex + 1
        Next

        _dataTable.AcceptChanges()
    End Sub

    Public Sub DeleteRecords(ByVal rowIndex As Integer, Optional ByVal count As Integer = 1)
        ' The filter is built from rowIndex and rowIndex + count - 1; for rowIndex 3 and count 2
        ' the bounds are 3 and 4.
        Dim rows() As DataRow = _dataTable.Select(StringTable.GetString(84416) & rowIndex & StringTable.GetString(84442) & (rowIndex + count - 1) & StringTable.GetString(84480), StringTable.GetString(84486))
        If rows IsNot Nothing Then
            For i As Integer = 0 To rows.Length - 1
                rows(i).Delete()
            Next
        End If

        ' Rows marked Deleted are left out of Select until AcceptChanges, so only the remaining
        ' rows are shifted down by count.
        rows = _dataTable.Select(StringTable.GetString(84506) & (rowIndex + count - 1), StringTable.GetString(84528))
        If rows IsNot Nothing Then
            For i As Integer = 0 To rows.Length - 1
                rows(i)(StringTable.GetString(84548)) -= count
            Next
            rows = Nothing
        End If

        _dataTable.AcceptChanges()
    End Sub

    Friend Sub InsertRowsAtCursor(Optional ByVal askPlacement As Boolean = False)
        Dim offset As Integer
        Dim dialog As RowPlacementDialog
        Try
            If askPlacement Then
                dialog = New RowPlacementDialog()
                If dialog.ShowDialog() <> DialogResult.OK Then
                    dialog.Dispose()
                    Exit Sub
                End If
                ' Offset 1 inserts below the cursor row, and offset 0 inserts at it, pushing that
                ' row down.
                offset = 1
                If dialog.AboveSelected Then
                    offset = 0
                End If
                InsertRecords(Cursor.Row + offset, dialog.ChosenRowCount)
                dialog.Dispose()
            Else
                ' Without the dialog, exactly one row is inserted at the cursor row.
                InsertRecords(Cursor.Row, 1)
            End If

            RebuildKeyMap(-1)
            RepaintGrid()
        Catch ex As Exception
            ' Any failure during the insert or the redraw is logged rather than raised to the
            ' caller.
            ErrorLogger.LogError(ex, StringTable.GetString(84568), "")
        End Try
    End Sub

    Friend Sub DeleteSelectedRows()
        Try
            If Cursor Is Nothing Then
                Exit Sub
            End If

            Dim extraText As String = ""
            ' The extra wording is added only when the selection spans several rows.
            If Cursor.RowSpan > 1 Then
                extraText = StringTable.GetString(84604)
            End If
            If MsgBox(StringTable.GetString(84620) & extraText & StringTable.GetString(84676), MsgBoxStyle.YesNo Or MsgBoxStyle.Question) <> MsgBoxResult.Yes Then
                Exit Sub
            End If

            ' Deletes RowSpan rows starting at the cursor row, then collapses the selection to one
            ' row because the spanned rows no longer exist.
            DeleteRecords(Cursor.Row, Cursor.RowSpan)
            Cursor.RowSpan = 1

            RebuildKeyMap(-1)

            RepaintGrid()
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(84732), "")
        End Try
    End Sub

    Friend Sub ValidateTable()
        Dim rows() As DataRow
        Dim isEmpty As Boolean = False
        If _dataTable Is Nothing Then
            isEmpty = True
        Else
            If _dataTable.Rows.Count = 0 Then
                isEmpty = True
            End If
        End If
        If Not isEmpty Then
            ' The table counts as empty when there is no table, it has no rows, or this filtered
            ' select returns no rows.
            rows = _dataTable.Select(StringTable.GetString(84768), StringTable.GetString(84872))
            isEmpty = (rows Is Nothing)
            If Not isEmpty Then
                isEmpty = (rows.Length = 0)
            End If
        End If

    End Sub

    Private Sub CreateIcons()
        Dim g As Graphics
        ' CType does not copy the image, so the line is drawn onto the picture box's own image.
        _expandIcon = CType(Me.Pic_ExpandBG.Image, Bitmap)
        g = Graphics.FromImage(_expandIcon)
        g.DrawLine(Pens.Black, 2, 4, 6, 4)
        g.Dispose()

        ' The copy is taken after the horizontal line is drawn, so adding the vertical line at x =
        ' 4 leaves a cross in this image.
        _backupImage = New Bitmap(_expandIcon)
        g = Graphics.FromImage(_backupImage)
        g.DrawLine(Pens.Black, 4, 2, 4, 6)
        g.Dispose()
    End Sub

    ''' <summary>
    ''' Fills and outlines the header band across the full width and the left column down the full
    ''' height, then separates them with a line at HeaderHeight.
    ''' </summary>
    Private Sub PaintGrid()
        Dim area As New Rectangle(0, 0, _canvasSize.Width, HeaderHeight)
        ' One brush fills both areas; Using disposes it after the second fill.
        Using brush As New SolidBrush(FillColor)
            _graphics.FillRectangle(brush, area)
            _graphics.DrawRectangle(_borderPen2, area)
            area = New Rectangle(0, 0, TotalWidth, _canvasSize.Height)
            _graphics.FillRectangle(brush, area)
            _graphics.DrawRectangle(_borderPen2, area)
        End Using
        ' The line runs from x = 1 to TotalWidth - 1, so it stays inside the left column's
        ' outline.
        _graphics.DrawLine(_borderPen2, 1, HeaderHeight, TotalWidth - 1, HeaderHeight)
    End Sub

#End Region

End Class
End Namespace
