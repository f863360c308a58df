' Handles the report grid's keyboard input and builds row searches over its backing DataTable.
' OnGridKeyDown maps navigation, clipboard, undo/redo and edit keys onto the panel's cursor,
' painter and edit methods; any key it does not handle falls through to start an in-cell edit.
' FindRowIndex turns a search into a filter from string-table pieces, with BuildFindQuery joining
' column name and escaped text and EscapeFilterText escaping it. It runs the filter through
' DataTable.Select and returns the id read from the matching row. FindDown and FindUp pass their
' text to FindNextMatch with a fixed direction.
Imports Zendaria.Enums

Namespace App.Grid
    Partial Friend Class ReportPanel
        Inherits UserControl

        ''' <summary>
        ''' Each handled key ends in Exit Sub. A key that leaves the Select Case without exiting,
        ''' such as C, V, X, Y or Z pressed without Ctrl or any unlisted key, reaches the typing
        ''' path below and can open an edit.
        ''' </summary>
        Private Sub OnGridKeyDown(sender As Object, e As KeyEventArgs) Handles txt_Focus.KeyDown
            Dim nextRow As Integer
            Dim previousRow As Integer
            Try
                Select Case e.KeyCode
                    Case Keys.Enter
                        ' Suppressing the key keeps the Enter from also being typed into the focus
                        ' text box.
                        e.SuppressKeyPress = True
                        ' The edit is committed first, so MoveDown sees the edited value.
                        If _isEditing Then
                            CommitEdit()
                        End If
                        MoveDown()
                        Exit Sub
                    Case Keys.Escape
                        If _isEditing Then
                            CancelEdit()
                        End If
                        Exit Sub
                    Case Keys.PageUp
                        If Not _isEditing Then
                            ' Steps back one page of _pendingHeight rows from the cursor's row
                            ' ordinal, clamped at 0. For example, ordinal 5 with a height of 20
                            ' gives 0. The result is used both as an index into _painter._rowKeys
                            ' and as the scroll bar value.
                            previousRow = Math.Max(_painter.GetRowOrdinal(Cursor.Row) - _pendingHeight, 0)
                            Cursor.Row = _painter._rowKeys(previousRow)
                            ' Assigning an unchanged Value raises no ValueChanged event, so the
                            ' grid is repainted directly in that case.
                            If VScrollBar1.Value = previousRow Then
                                RepaintGrid()
                            Else
                                VScrollBar1.Value = previousRow
                            End If
                        End If
                        Exit Sub
                    Case Keys.PageDown
                        If Not _isEditing Then
                            ' Steps forward one page, clamped to the last ordinal. For example,
                            ' ordinal 90 with a height of 20 and 100 row keys gives Min(110, 99) =
                            ' 99.
                            nextRow = Math.Min(_painter.GetRowOrdinal(Cursor.Row) + _pendingHeight, _painter.RowKeyCount() - 1)
                            Cursor.Row = _painter._rowKeys(nextRow)
                            If VScrollBar1.Value = nextRow Then
                                RepaintGrid()
                            Else
                                VScrollBar1.Value = nextRow
                            End If
                        End If
                        Exit Sub
                    Case Keys.End
                        If Not _isEditing Then
                            ' Ctrl+End goes to the last cell, while plain End only goes to the
                            ' last column of the current row. Home mirrors this below.
                            If My.Computer.Keyboard.CtrlKeyDown Then
                                MoveToLastCell()
                            Else
                                MoveToLastColumn()
                            End If
                        End If
                        Exit Sub
                    Case Keys.Home
                        If Not _isEditing Then
                            If My.Computer.Keyboard.CtrlKeyDown Then
                                MoveToFirstCell()
                            Else
                                MoveToFirstColumn()
                            End If
                        End If
                        Exit Sub
                    Case Keys.Left
                        ' When an edit is in progress and _isDirty2 is set, the key is not
                        ' suppressed and no move happens, so the arrow reaches the focus text box.
                        ' In every other case the edit is committed and the cursor moves.
                        If Not (_isEditing And _isDirty2) Then
                            e.SuppressKeyPress = True
                            CommitEdit()
                            If My.Computer.Keyboard.CtrlKeyDown Then
                                MoveToFirstColumn()
                            Else
                                MoveLeft()
                            End If
                        End If
                        Exit Sub
                    Case Keys.Up
                        ' Up and Down always commit a running edit before moving, whatever
                        ' _isDirty2 holds. Ctrl sends the cursor to the first or last row.
                        e.SuppressKeyPress = True
                        If _isEditing Then
                            CommitEdit()
                        End If
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            ResetToFirstRow()
                        Else
                            MoveUp()
                        End If
                        Exit Sub
                    Case Keys.Right
                        If Not (_isEditing And _isDirty2) Then
                            e.SuppressKeyPress = True
                            CommitEdit()
                            If My.Computer.Keyboard.CtrlKeyDown Then
                                MoveToLastColumn()
                            Else
                                MoveRight()
                            End If
                        End If
                        Exit Sub
                    Case Keys.Down
                        e.SuppressKeyPress = True
                        If _isEditing Then
                            CommitEdit()
                        End If
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            MoveToLastRow()
                        Else
                            MoveDown()
                        End If
                        Exit Sub
                    ' Delete clears like Ctrl+X, without the copy.
                    Case Keys.Delete
                        ' Clears the selection with ClearSelection(True) and repaints. This runs
                        ' whether or not an edit is in progress.
                        ClearSelection(True)
                        RepaintGrid()
                        Exit Sub
                    Case Keys.C
                        ' During an edit, Ctrl+C and the other clipboard and undo keys leave the
                        ' key to the text box. Without Ctrl, C breaks out of the Select and is
                        ' treated as typing.
                        If _isEditing Then Exit Sub
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            CopySelection()
                            Exit Sub
                        End If
                    Case Keys.F
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            e.SuppressKeyPress = True
                            ' Ctrl+F moves focus to the search box on the main form, tints it and
                            ' selects its text so a new search term replaces the old one.
                            With My.Forms.MainForm.UTienLuong1.UFormulaBar1.txt_Search
                                .BackColor = Color.LightSalmon
                                .Focus()
                                .SelectAll()
                            End With
                            Exit Sub
                        End If
                    Case Keys.V
                        If _isEditing Then Exit Sub
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            PasteClipboard()
                            RepaintGrid()
                            Exit Sub
                        End If
                    Case Keys.X
                        If _isEditing Then Exit Sub
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            CutSelection()
                            RepaintGrid()
                            Exit Sub
                        End If
                    Case Keys.Y
                        If _isEditing Then Exit Sub
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            ' Redo returns False when there is nothing to redo. The grid is
                            ' repainted only when a step was actually applied, and Undo works the
                            ' same way.
                            If Redo() Then
                                RepaintGrid()
                            End If
                            Exit Sub
                        End If
                    Case Keys.Z
                        If _isEditing Then Exit Sub
                        If My.Computer.Keyboard.CtrlKeyDown Then
                            If Undo() Then
                                RepaintGrid()
                            End If
                            Exit Sub
                        End If
                    Case Keys.F2
                        If Not _isEditing Then
                            e.SuppressKeyPress = True
                            BeginEdit(True)
                        End If
                        Exit Sub
                    Case Keys.F5
                        ' F5 is swallowed so it has no effect on the grid or the text box.
                        e.SuppressKeyPress = True
                        Exit Sub
                End Select

                ' A typed key starts an edit only when editing is not blocked and neither Ctrl nor
                ' Alt is held. The cursor is first collapsed to a single cell and its bounds
                ' recomputed, so the editor covers one cell even if a range was selected.
                If Not IsEditBlocked() Then
                    If My.Computer.Keyboard.CtrlKeyDown Then Exit Sub
                    If My.Computer.Keyboard.AltKeyDown Then Exit Sub
                    Cursor.RowSpan = 1
                    Cursor.ColumnSpan = 1
                    Cursor.Bounds = _painter.GetRangeBounds(Cursor)
                    BeginEdit(False)
                End If
            Catch ex As Exception
                ' Errors are logged and not rethrown, so a failing key press leaves the grid as it
                ' was at the point of failure.
                Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(90796), "")
            End Try
        End Sub

        ''' <summary>
        ''' Returns a filter expression for the named column, built from string-table fragments
        ''' around the escaped search text or its words.
        ''' </summary>
        Private Function BuildFindQuery(columnName As String, searchText As String, _
            isText As Boolean, matchMode As mEnums.FindMatchEnum) As String
            Dim query As String
            Dim words() As String
            ' Text columns ignore the match mode and use the whole search text. Other columns
            ' split it into words. Leading separators give no word, so the first word is only
            ' empty when the text holds no word at all. The text and the words are escaped as
            ' literal pattern text.
            If isText Then
                query = Resources2.StringTable.GetString(90832) & columnName & Resources2.StringTable.GetString(90838) & EscapeFilterText(searchText) & Resources2.StringTable.GetString(90848)
            Else
                ' Words are split from the raw text and escaped one by one. For example,
                ' "<sep>ab<sep><sep>cd" splits into "", "ab", "", "cd". SkipWhile leaves "ab", "",
                ' "cd", and the loop adds a term only for "cd". DefaultIfEmpty keeps words(0)
                ' valid even when nothing remains.
                words = Split(searchText, Resources2.StringTable.GetString(90854))
                words = words.SkipWhile(Function(word) word = "").DefaultIfEmpty("").Select(AddressOf EscapeFilterText).ToArray()
                ' The whole text is escaped only after the split, and this escaped form is used by
                ' BeginWith and the Case Else branch.
                searchText = EscapeFilterText(searchText)
                Select Case matchMode
                    Case mEnums.FindMatchEnum.BeginWith
                        query = Resources2.StringTable.GetString(90860) & columnName & Resources2.StringTable.GetString(90866) & searchText & Resources2.StringTable.GetString(90878)
                    Case mEnums.FindMatchEnum.AnyMatch
                        ' Later empty words, from repeated separators, are skipped.
                        query = Resources2.StringTable.GetString(90886) & columnName & Resources2.StringTable.GetString(90892) & words(0) & Resources2.StringTable.GetString(90910)
                        If words.Length > 1 Then
                            ' AnyMatch, AllMatch and BeginFirstWord share this shape: one term for
                            ' the first word, then one term joined by a table string for each
                            ' later non-empty word. They differ only in the fragments fetched.
                            For i As Integer = 1 To words.Length - 1
                                If words(i) <> "" Then
                                    query = query & Resources2.StringTable.GetString(90920) & columnName & Resources2.StringTable.GetString(90932) & words(i) & Resources2.StringTable.GetString(90952)
                                End If
                            Next
                        End If
                    Case mEnums.FindMatchEnum.AllMatch
                        query = Resources2.StringTable.GetString(90962) & columnName & Resources2.StringTable.GetString(90968) & words(0) & Resources2.StringTable.GetString(90988)
                        If words.Length > 1 Then
                            For i As Integer = 1 To words.Length - 1
                                If words(i) <> "" Then
                                    query = query & Resources2.StringTable.GetString(90998) & columnName & Resources2.StringTable.GetString(91010) & words(i) & Resources2.StringTable.GetString(91030)
                                End If
                            Next
                        End If
                    Case mEnums.FindMatchEnum.BeginFirstWord
                        query = Resources2.StringTable.GetString(91040) & columnName & Resources2.StringTable.GetString(91046) & words(0) & Resources2.StringTable.GetString(91066)
                        If words.Length > 1 Then
                            For i As Integer = 1 To words.Length - 1
                                If words(i) <> "" Then
                                    query = query & Resources2.StringTable.GetString(91074) & columnName & Resources2.StringTable.GetString(91086) & words(i) & Resources2.StringTable.GetString(91106)
                                End If
                            Next
                        End If
                    Case Else
                        ' Any match mode not listed above falls back to a single term over the
                        ' whole escaped text.
                        query = Resources2.StringTable.GetString(91116) & columnName & Resources2.StringTable.GetString(91122) & searchText & Resources2.StringTable.GetString(91134)
                End Select
            End If
            Return query
        End Function

        ''' <summary>
        ''' Text as it stands inside a quoted LIKE pattern of a filter: a quote is doubled, and a
        ''' wildcard or bracket is put in brackets, so each matches only itself.
        ''' </summary>
        Private Function EscapeFilterText(text As String) As String
            Dim result As New System.Text.StringBuilder
            ' For example, a*b's becomes a[*]b''s. Characters other than the five listed are
            ' copied unchanged.
            For Each ch As Char In text
                Select Case ch
                    Case "'"c : result.Append("''")
                    Case "*"c, "%"c, "["c, "]"c : result.Append("[").Append(ch).Append("]")
                    Case Else : result.Append(ch)
                End Select
            Next
            Return result.ToString()
        End Function

        ''' <summary>
        ''' Returns the id read from a matching row, or -1 when nothing is found, the input is
        ''' unusable or an error occurs. Up going from row 0 returns 0.
        ''' </summary>
        Friend Function FindRowIndex(searchText As String, column As Integer, startRow As Integer, _
            matchMode As mEnums.FindMatchEnum, _
            direction As mEnums.VDirectionEnum) As Integer
            Dim isText As Boolean
            Dim rows() As DataRow
            Dim query As String
            Dim columnName As String
            Dim lastId As Integer
            Try
Retry:
                ' Checks run in order: empty text, negative column, missing table, then empty
                ' table, each returning -1 before any filter is built.
                If searchText = "" Then Return -1
                If column < 0 Then Return -1
                If _dataTable Is Nothing Then Return -1
                If _dataTable.Rows.Count = 0 Then Return -1

                ' The Down check compares startRow with the id from GetLastId and not with the row
                ' count.
                lastId = GetLastId()
                If direction = mEnums.VDirectionEnum.Down Then
                    ' Going down from the last id no later row can match, so nothing is found.
                    ' Going up from row 0 returns 0.
                    If startRow = lastId Then Return -1
                End If
                If direction = mEnums.VDirectionEnum.Up Then
                    If startRow = 0 Then Return 0
                End If

                columnName = ""
                isText = False
                ' Only the nine listed columns can be searched, and ColumnB is the only one
                ' searched as text. Any other column leaves columnName empty and returns -1.
                Select Case column
                    Case Reporting.Separators.ColumnA
                        columnName = Resources2.StringTable.GetString(91142)
                    Case Reporting.Separators.ColumnB
                        columnName = Resources2.StringTable.GetString(91156)
                        isText = True
                    Case Reporting.Separators.ColumnC
                        columnName = Resources2.StringTable.GetString(91166)
                    Case Reporting.Separators.ColumnD
                        columnName = Resources2.StringTable.GetString(91178)
                    Case Reporting.Separators.ColumnE
                        columnName = Resources2.StringTable.GetString(91192)
                    Case Reporting.Separators.ColumnN
                        columnName = Resources2.StringTable.GetString(91208)
                    Case Reporting.Separators.ColumnO
                        columnName = Resources2.StringTable.GetString(91220)
                    Case Reporting.Separators.ColumnP
                        columnName = Resources2.StringTable.GetString(91234)
                    Case Reporting.Separators.ColumnQ
                        columnName = Resources2.StringTable.GetString(91246)
                End Select
                If columnName = "" Then Return -1

                query = BuildFindQuery(columnName, searchText, isText, matchMode)
                If query = "" Then Return -1

                ' A negative startRow adds no bound, so the whole table is searched. Up uses one
                ' bound fragment, while Down and All share the other.
                If startRow >= 0 Then
                    If direction = mEnums.VDirectionEnum.Up Then
                        query = query & Resources2.StringTable.GetString(91256) & CStr(startRow) & Resources2.StringTable.GetString(91286)
                    Else
                        query = query & Resources2.StringTable.GetString(91292) & CStr(startRow) & Resources2.StringTable.GetString(91322)
                    End If
                End If

                ' The second argument gives the sort order of the result rows, which decides which
                ' row counts as first or last below.
                rows = _dataTable.Select(query, Resources2.StringTable.GetString(91328))

                ' For All, an empty result from a positive start restarts the search at row 0
                ' going Down, so the search wraps around to the top. On the retry the Down check
                ' returns -1 at once if the last id is 0.
                If direction = mEnums.VDirectionEnum.All Then
                    If startRow > 0 Then
                        If rows Is Nothing Then
                            startRow = 0
                            direction = mEnums.VDirectionEnum.Down
                            GoTo Retry
                        ElseIf rows.Length = 0 Then
                            startRow = 0
                            direction = mEnums.VDirectionEnum.Down
                            GoTo Retry
                        End If
                    End If
                Else
                    If rows Is Nothing Then Return -1
                    If rows.Length = 0 Then Return -1
                End If

                ' These checks catch the All case, which reaches this point with an empty result
                ' when startRow was 0 or negative.
                If rows Is Nothing Then Return -1
                If rows.Length = 0 Then Return -1

                If direction = mEnums.VDirectionEnum.Up Then
                    ' Up takes the last row of the sorted result and the other directions take the
                    ' first. 0 is passed to ToInteger as the fallback value.
                    Return Converters.ValueConverter.ToInteger(rows(rows.Length - 1)(Resources2.StringTable.GetString(91348)), 0)
                End If
                Return Converters.ValueConverter.ToInteger(rows(0)(Resources2.StringTable.GetString(91368)), 0)
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(91388), "")
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Passes the text on with the Down direction. FindUp below does the same with Up.
        ''' </summary>
        Friend Sub FindDown(searchText As String)
            FindNextMatch(searchText, mEnums.VDirectionEnum.Down)
        End Sub

        Friend Sub FindUp(searchText As String)
            FindNextMatch(searchText, mEnums.VDirectionEnum.Up)
        End Sub

    End Class
End Namespace
