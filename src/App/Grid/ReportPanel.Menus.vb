' Handles the report grid's text search and its context-menu actions. FindNextMatch searches the
' cursor's column with one wraparound and then moves the cursor to the match. MarkSelectedRows
' writes a state value into a range of rows in the backing data table. Other handlers pass cut,
' copy, paste and row edits to other methods of the class, and switch the column widths. Rows
' below 5 are never searched or marked, and several handlers end with RepaintGrid and swallow
' exceptions through SetProjectError.
Imports Zendaria.Enums
Imports Grid
Imports Resources2

Namespace App.Grid
Partial Friend Class ReportPanel
    Inherits UserControl

    ''' <summary>
    ''' Makes at most two passes: first from the cursor row, then from the wrap point, which is row
    ''' 5 going down or GetLastId going up. If the second pass also finds nothing, a message is
    ''' shown and the cursor is left unchanged.
    ''' </summary>
    Friend Sub FindNextMatch(ByVal text As String, ByVal direction As mEnums.VDirectionEnum)
        Dim startRow As Integer
        Dim passCount As Integer
        Dim foundRow As Integer
        Dim savedColumn As Integer

        If Cursor Is Nothing Then Exit Sub
        startRow = Cursor.Row()
        ' The search never starts above row 5; for example, a cursor on row 2 starts searching at
        ' row 5.
        If startRow < 5 Then
            startRow = 5
        End If
        passCount = 0
        Do
            Dim index As Integer = FindRowIndex(text, Cursor.Column(), startRow, mEnums.FindMatchEnum.Containts, direction)
            If index >= 0 Then
                foundRow = index
                Exit Do
            End If
            ' passCount allows exactly one wrap, so text that is not present cannot loop forever.
            If passCount <> 0 Then
                MsgBox(StringTable.GetString(91422), MsgBoxStyle.Information)
                Exit Sub
            End If
            passCount += 1
            ' For a direction other than Up or Down, startRow keeps its value and the second pass
            ' repeats the first.
            If direction = mEnums.VDirectionEnum.Down Then
                startRow = 5
            ElseIf direction = mEnums.VDirectionEnum.Up Then
                startRow = GetLastId()
            End If
        Loop

        ' The column is saved before Cursor is replaced. The new TableCell drops any multi-cell
        ' span, leaving a single selected cell on the found row.
        savedColumn = Cursor.Column
        Cursor = New TableCell(-1, -1, 0, 0)
        Cursor.Row = foundRow
        Cursor.Column = savedColumn
        Cursor.RowSpan = 1
        Cursor.ColumnSpan = 1
        ' Bounds are recomputed after Row and Column are set, so the repaint uses the new cell
        ' position.
        Cursor.Bounds = GetCellBounds(Cursor)
        IsVerticalUpdate = False
        TopRow = foundRow
        RepaintGrid()
        passCount = 0
    End Sub

    Private Sub CMS_Grid_Opening(ByVal sender As Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles CMS_Grid.Opening
        ' _contextMenuShown is a one-shot flag: the next menu opening is cancelled and the flag is
        ' cleared, so only that one opening is skipped.
        If _contextMenuShown Then
            _contextMenuShown = False
            e.Cancel = True
        End If
    End Sub

    ''' <summary>
    ''' Shared by four menu items. The sender's property value, read through CallByName, is compared
    ''' with each item's Name to choose the state string. The rows from firstRow to lastRow are then
    ''' selected with a filter built from string-table pieces, and each row gets that state plus one
    ''' further column value.
    ''' </summary>
    Private Sub MarkSelectedRows(ByVal sender As Object, ByVal e As EventArgs) Handles OkMenuItem.Click, mnuS_Warnning.Click, mnuS_Error.Click, mnus_Clear.Click
        Try
            If Cursor Is Nothing Then Exit Sub
            If Cursor.Row() <= 4 Then Exit Sub

            Dim state As String = StringTable.GetString(91496)
            Dim itemName As Object = CallByName(sender, StringTable.GetString(91516), CallType.Get)
            If itemName = OkMenuItem.Name Then
                state = StringTable.GetString(91528)
            ElseIf itemName = mnuS_Warnning.Name Then
                state = StringTable.GetString(91536)
            ElseIf itemName = mnuS_Error.Name Then
                state = StringTable.GetString(91556)
            ElseIf itemName = mnus_Clear.Name Then
                state = ""
            End If

            ' If the state still equals this string-table value, the handler exits without
            ' touching any rows.
            If state = StringTable.GetString(91570) Then Exit Sub
            If _dataTable Is Nothing Then Exit Sub
            If _dataTable.Rows.Count = 0 Then Exit Sub

            Dim firstRow As Integer = FindRowIndex(Cursor.Row())
            Dim lastRow As Integer = FindIndexBefore(Cursor.Row())
            If firstRow >= 5 Then
                ' A lastRow before firstRow is clamped so the range covers at least one row; for
                ' example, firstRow 8 and lastRow 6 become 8 to 8.
                If lastRow < firstRow Then
                    lastRow = firstRow
                End If
                Dim parts As String() = New String() {StringTable.GetString(91590), CStr(firstRow), StringTable.GetString(91616), CStr(lastRow), StringTable.GetString(91650)}
                Dim rows As DataRow() = _dataTable.Select(String.Concat(parts), StringTable.GetString(91656))
                If rows Is Nothing Then Exit Sub
                If rows.Length = 0 Then Exit Sub
                For i As Integer = 0 To rows.Length - 1
                    rows(i)(StringTable.GetString(91676)) = state
                    Select Case state
                        Case StringTable.GetString(91690)
                            ' IIf gives 0 when the matching checkbox is checked and -1 otherwise;
                            ' the clear case always writes 0.
                            rows(i)(StringTable.GetString(91698)) = IIf(chkHienCV_Dung.Checked, 0, -1)
                        Case StringTable.GetString(91714)
                            rows(i)(StringTable.GetString(91728)) = IIf(chkHienCV_Sai.Checked, 0, -1)
                        Case StringTable.GetString(91744)
                            rows(i)(StringTable.GetString(91764)) = IIf(chkHienCV_ChuaTD.Checked, 0, -1)
                        Case ""
                            rows(i)(StringTable.GetString(91780)) = 0
                    End Select
                Next
            End If
            RepaintGrid()
        Catch ex As Exception
            ' The exception is only recorded, so rows already changed stay changed and the repaint
            ' is skipped.
            CompilerServices.ProjectData.SetProjectError(ex)
        End Try
    End Sub

    Private Sub CutMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles CutMenuItem.Click
        Try
            CutSelection()
            RepaintGrid()
        Catch ex As Exception
            CompilerServices.ProjectData.SetProjectError(ex)
        End Try
    End Sub

    Private Sub mnu_Copy_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Copy.Click
        Try
            CopySelection()
        Catch ex As Exception
            CompilerServices.ProjectData.SetProjectError(ex)
        End Try
    End Sub

    Private Sub mnu_Paste_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_Paste.Click
        Try
            PasteClipboard()
            RepaintGrid()
        Catch ex As Exception
            CompilerServices.ProjectData.SetProjectError(ex)
        End Try
    End Sub

    Private Sub mnu_RowInsert_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_RowInsert.Click
        InsertRowsAtCursor(False)
    End Sub

    Private Sub mnu_RowRemove_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnu_RowRemove.Click
        DeleteSelectedRows()
    End Sub

    ''' <summary>
    ''' The two width arrays differ only in their last three entries, 50 each versus 0, so those
    ''' columns are shown only while chk_HienCotHS is checked. The painter's columns are rebuilt
    ''' first, then the key map, then the grid is repainted.
    ''' </summary>
    Private Sub ApplyColumnWidths(ByVal sender As Object, ByVal e As EventArgs) Handles chk_HienCotHS.CheckedChanged
        Try
            If chk_HienCotHS.Checked Then
                Me._columnWidths2 = New Integer() {40, 35, 85, 540, 65, 0, 0, 0, 0, 0, 0, 0, 85, 80, 0, 80, 80, 0, 0, 0, 0, 50, 50, 50}
            Else
                Me._columnWidths2 = New Integer() {40, 35, 85, 540, 65, 0, 0, 0, 0, 0, 0, 0, 85, 80, 0, 80, 80, 0, 0, 0, 0, 0, 0, 0}
            End If
            _painter.BuildColumns(_columnWidths2, TotalWidth, ColumnCount)
            RebuildKeyMap(-1)
            RepaintGrid()
        Catch ex As Exception
            CompilerServices.ProjectData.SetProjectError(ex)
        End Try
    End Sub

End Class
End Namespace
