' Mouse handling and amount calculation for the report grid drawn on Pic_Main. A mouse-down sets
' the selection anchor and Cursor, or starts a column resize when pressed on a header border.
' Mouse-move then either draws a resize guide line or extends the selection from _anchorCell, and
' mouse-up applies the new width or reports the selected cell. The painter draws each selection
' change, and CellChanged reports it to listeners. ComputeAmounts fills computed columns for the
' filtered rows, using ComputeRowValue's factor product when a row's text label does not load.
Imports Grid
Imports Spreadsheet.Rendering
Imports Resources2
Imports Reporting
Imports Logging
Imports Converters
Imports SheetUtils
Imports TextDrawing

Namespace App.Grid
Partial Friend Class ReportPanel
    Inherits UserControl

    ''' <summary>
    ''' Fixed corner of a range selection, set on every unshifted mouse-down; shift-click and
    ''' left-drag merge it with the cell under the mouse to form the new Cursor range.
    ''' </summary>
    Friend _anchorCell As TableCell

    Private Sub HandleMouseDown(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseDown
        Dim clickedCell As TableCell
        ' A right-click on the already selected cell keeps the selection: in column 0 it opens the
        ' state menu, and in any column it returns before anything below runs.
        If e.Button = MouseButtons.Right Then
            clickedCell = HitTestCell(e.Location, False)
            If Cursor IsNot Nothing Then
                If Cursor = clickedCell Then
                    If Cursor.Column() = 0 Then
                        _contextMenuShown = True
                        CMS_State.Show(Pic_Main, e.Location)
                    End If
                    Exit Sub
                End If
            End If
        End If

        RaiseEvent SelectionChanged()

        ' A pending edit is committed before the selection moves, so the typed value belongs to
        ' the old cell.
        If _isEditing Then
            CommitEdit()
        End If

        ' Uses the same erase-then-paint pair of PaintSheet calls as HandleMouseMove, so the old
        ' selection is cleared before Cursor changes.
        _painter.PaintSheet(Pic_Main, _graphics, Cursor, TopRow, False, True)

        If My.Computer.Keyboard.ShiftKeyDown Then
            ' Shift-click leaves _anchorCell as it is and extends the range to the clicked cell.
            Cursor = MergeCellRanges(_anchorCell, HitTestCell(e.Location, False))
        Else
            _dragStart = e.Location
            _anchorCell = HitTestCell(e.Location, False)
            ' A press in the header while the split cursor shows (set by HandleMouseMove over a
            ' column border) starts a resize. It records the column and its left limit and exits
            ' before Cursor, painting and focus change.
            If e.Y < HeaderHeight Then
                If Pic_Main.Cursor = Separators.SplitCursor Then
                    _inputText = StringTable.GetString(86822)
                    _activeColumn = FindColumnBorder(e.Location)
                    _columnLimit = ComputeColumnOffset(_activeColumn)
                    Exit Sub
                End If
            End If
            Cursor = HitTestCell(e.Location, False)
        End If

        _painter.PaintSheet(Pic_Main, _graphics, Cursor, TopRow, True, True)
        ' Moves keyboard focus to the text box after every selection change.
        txt_Focus.Focus()
        Dim rowAtMouse As Integer = _painter.FindRowAt(e.Y, -1)

        ' Column 0 of a data row gets a status tooltip. The status text is parsed through a
        ' scratch TableCell, then upper-cased and trimmed, and empty text or any of the four
        ' excluded values shows nothing.
        If CountRows() > 0 Then
            If Cursor IsNot Nothing Then
                If Cursor.Column() = 0 Then
                    Dim row As DataRow = FindRow(Cursor.Row())
                    If row IsNot Nothing Then
                        Dim cell As New TableCell(-1, -1, 0, 0)
                        Dim text As String = ValueConverter.ToText(row(StringTable.GetString(86852)), "")
                        cell.Load(1, 1, text)
                        text = ValueConverter.ToText(cell.Value(), "").ToUpper.Trim
                        If text <> "" And text <> StringTable.GetString(86864) And text <> StringTable.GetString(86872) And text <> StringTable.GetString(86882) And text <> StringTable.GetString(86888) Then
                            text = ValueConverter.ToText(row(StringTable.GetString(86896)), "")
                            ' Hides any earlier tooltip first, so a row whose second value matches
                            ' none of the three cases shows no tooltip from an earlier row.
                            ToolTip1.Hide(Pic_Main)
                            If text = StringTable.GetString(86910) Then
                                With ToolTip1
                                    .SetToolTip(Pic_Main, StringTable.GetString(86918))
                                    .ToolTipIcon = ToolTipIcon.Info
                                    .ToolTipTitle = StringTable.GetString(87036)
                                End With
                            ElseIf text = StringTable.GetString(87066) Then
                                With ToolTip1
                                    .SetToolTip(Pic_Main, StringTable.GetString(87080))
                                    .ToolTipIcon = ToolTipIcon.Error
                                    .ToolTipTitle = StringTable.GetString(87192)
                                End With
                            ElseIf text = StringTable.GetString(87226) Then
                                With ToolTip1
                                    .SetToolTip(Pic_Main, StringTable.GetString(87246))
                                    .ToolTipIcon = ToolTipIcon.Warning
                                    .ToolTipTitle = StringTable.GetString(87404)
                                End With
                            End If
                        End If
                    End If
                ElseIf Cursor.Row() > 0 Then
                    RaiseEvent CellChanged(CStr(Cursor.RowSpan()) & StringTable.GetString(87464) & CStr(Cursor.ColumnSpan()) & StringTable.GetString(87476), FindRow(Cursor.Row()), Cursor)
                End If
            End If
        End If

        ' After the selection moves, a right-click in column 0 opens the state menu only on rows 5
        ' and above.
        If e.Button = MouseButtons.Right Then
            If Cursor.Column() = 0 Then
                If Cursor.Row() >= 5 Then
                    _contextMenuShown = True
                    CMS_State.Show(Pic_Main, e.Location)
                End If
            End If
        End If
    End Sub

    Private Sub HandleMouseMove(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseMove
        ' Calls the base OnMouseMove handler first.
        OnMouseMove(e)
        Try
            ' In the header, a left-drag with resize mode set draws a guide line. Without a
            ' button, it only switches the mouse pointer between the split and header cursors.
            If e.Y < HeaderHeight Then
                If e.Button = MouseButtons.Left Then
                    If _inputText = StringTable.GetString(87482) Then
                        ' Uses a temporary Graphics object that is disposed once the line is
                        ' drawn. Refresh repaints the control, which removes the line from the
                        ' previous move before the new one is drawn.
                        Dim g As Graphics = Pic_Main.CreateGraphics()
                        If _lastMouseX > 0 Then
                            Pic_Main.Refresh()
                        End If
                        ' The guide line is drawn only right of _columnLimit, so the drag cannot
                        ' cross the column's left edge.
                        If e.X > _columnLimit Then
                            _lastMouseX = e.X
                            g.DrawLine(_borderPen, e.X, 0, e.X, Pic_Main.Height - 1)
                        End If
                        g.Dispose()
                    End If
                Else
                    Dim borderIndex As Integer = FindColumnBorder(e.Location)
                    If borderIndex >= 0 Then
                        If Pic_Main.Cursor <> Separators.SplitCursor Then
                            Pic_Main.Cursor = Separators.SplitCursor
                        End If
                    ElseIf Pic_Main.Cursor <> Separators.HeaderCursor Then
                        Pic_Main.Cursor = Separators.HeaderCursor
                    End If
                End If
            Else
                If Pic_Main.Cursor <> Separators.NormalCursor Then
                    Pic_Main.Cursor = Separators.NormalCursor
                End If
                If e.Button = MouseButtons.Left Then
                    ' In the body, a left-drag rebuilds the range from _anchorCell to the cell
                    ' under the mouse.
                    Dim hoverCell As TableCell = MergeCellRanges(_anchorCell, HitTestCell(e.Location, True))
                    ' A span sum of 2, as for a 1-by-1 range, is reported as a single address. Any
                    ' larger range is reported by its spans, and both reports happen only for rows
                    ' above 4.
                    If hoverCell.ColumnSpan() + hoverCell.RowSpan() = 2 Then
                        If CountRows() > 0 Then
                            If Cursor IsNot Nothing Then
                                If Cursor.Row() > 4 Then
                                    ' The address is the column name plus the 1-based row number,
                                    ' so row index 4 is reported with the number 5.
                                    RaiseEvent CellChanged(ColumnNames2.ToColumnName(Cursor.Column()) & CStr(Cursor.Row() + 1), FindRow(Cursor.Row()), Cursor)
                                End If
                            End If
                        End If
                    ElseIf CountRows() > 0 Then
                        If Cursor IsNot Nothing Then
                            If Cursor.Row() > 4 Then
                                RaiseEvent CellChanged(CStr(Cursor.RowSpan()) & StringTable.GetString(87512) & CStr(Cursor.ColumnSpan()) & StringTable.GetString(87524), FindRow(Cursor.Row()), Cursor)
                            End If
                        End If
                    End If

                    If Cursor IsNot Nothing Then
                        ' Repaints only when some edge of the range differs from the current
                        ' Cursor, which keeps repeated moves within one cell from redrawing.
                        If hoverCell.Row() <> Cursor.Row() Or hoverCell.RowSpan() <> Cursor.RowSpan() Or hoverCell.Column() <> Cursor.Column() Or hoverCell.ColumnSpan() <> Cursor.ColumnSpan() Then
                            ' Inside rows 5 to TopRow - 1 the Refresh below redraws the
                            ' selection. Elsewhere the old selection is erased and the new one
                            ' painted explicitly.
                            If hoverCell.Row() > 4 And hoverCell.Row() < TopRow Then
                                Cursor = hoverCell
                            Else
                                _painter.PaintSheet(Pic_Main, _graphics, Cursor, TopRow, False, True)
                                Cursor = hoverCell
                                _painter.PaintSheet(Pic_Main, _graphics, Cursor, TopRow, True, True)
                            End If
                            Pic_Main.Refresh()
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ' Exceptions are logged and swallowed, so an error in the mouse handler does not reach
            ' the message loop.
            ErrorLogger.LogError(ex, StringTable.GetString(87530), "")
        End Try
    End Sub

    Private Sub HandleMouseUp(ByVal sender As Object, ByVal e As MouseEventArgs) Handles Pic_Main.MouseUp
        Dim newWidth As Integer
        Try
            If e.Button = MouseButtons.Left Then
                ' Finishes a header resize. The new width is the old width plus the horizontal
                ' drag distance. With width 80, a press at X 200 and release at 150 gives 30, and
                ' release at 100 gives -20, which is clamped to 1.
                If _inputText = StringTable.GetString(87588) Then
                    newWidth = _columnWidths2(_activeColumn) + e.X - _dragStart.X
                    If newWidth <= 0 Then
                        newWidth = 1
                    End If
                    _columnWidths2(_activeColumn) = newWidth
                    ' Rebuilding the column layout and row indexes before repainting makes the new
                    ' width take effect. Clearing _inputText ends resize mode, so later moves draw
                    ' no guide line.
                    _painter.BuildColumns(_columnWidths2, TotalWidth, ColumnCount)
                    LoadRowIndexes()
                    RepaintGrid()
                    _inputText = ""
                End If

                ' A release without Shift reports the top-left address of the Cursor range, for
                ' any row index of 0 or more.
                If Not My.Computer.Keyboard.ShiftKeyDown Then
                    If Cursor IsNot Nothing Then
                        If CountRows() > 0 Then
                            If Cursor.Row() >= 0 Then
                                RaiseEvent CellChanged(ColumnNames2.ToColumnName(Cursor.Column()) & CStr(Cursor.Row() + 1), FindRow(Cursor.Row()), Cursor)
                            End If
                        End If
                    End If
                End If
            End If
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(87618), "")
        End Try
    End Sub

    ''' <summary>
    ''' Multiplies the nonzero numeric values of the second to sixth columns, parsing each through a
    ''' scratch TableCell, where 0 means missing. The formula text gets each factor with its own
    ''' prefix. Errors are logged and return 0.
    ''' </summary>
    Private Function ComputeRowValue(ByVal row As DataRow, Optional ByRef formula As String = "") As Double
        Try
            Dim cell As New TableCell(-1, -1, 0, 0)
            Dim total As Double
            Dim hasFactor As Boolean
            Dim factor As Double
            Dim text As String

            ' Starts at 1 so the first factor is taken as is.
            total = 1
            hasFactor = False
            formula = ""

            text = ValueConverter.ToText(row(SecondColumn), "")
            cell.Load(1, 1, text)
            factor = ValueConverter.ToDouble(cell.Value(), 0.0)
            If factor <> 0 Then
                total *= factor
                hasFactor = True
                formula = formula & StringTable.GetString(87672) & CStr(factor)
            End If

            text = ValueConverter.ToText(row(ThirdColumn), "")
            cell.Load(1, 1, text)
            factor = ValueConverter.ToDouble(cell.Value(), 0.0)
            If factor <> 0 Then
                total *= factor
                hasFactor = True
                formula = formula & StringTable.GetString(87678) & CStr(factor)
            End If

            text = ValueConverter.ToText(row(FourthColumn), "")
            cell.Load(1, 1, text)
            factor = ValueConverter.ToDouble(cell.Value(), 0.0)
            If factor <> 0 Then
                total *= factor
                hasFactor = True
                formula = formula & StringTable.GetString(87684) & CStr(factor)
            End If

            text = ValueConverter.ToText(row(FifthColumn), "")
            cell.Load(1, 1, text)
            factor = ValueConverter.ToDouble(cell.Value(), 0.0)
            If factor <> 0 Then
                total *= factor
                hasFactor = True
                formula = formula & StringTable.GetString(87690) & CStr(factor)
            End If

            text = ValueConverter.ToText(row(SixthColumn), "")
            cell.Load(1, 1, text)
            factor = ValueConverter.ToDouble(cell.Value(), 0.0)
            If factor <> 0 Then
                total *= factor
                hasFactor = True
                formula = formula & StringTable.GetString(87696) & CStr(factor)
            End If

            ' Drops the first character of the formula, which belongs to the first factor's
            ' prefix.
            If formula <> "" Then
                formula = formula.Substring(1)
            End If

            ' With no nonzero factor the result is 0, not the starting 1. Values 2, 0, 3, 0, 0
            ' give 6, and all zeros give 0.
            If Not hasFactor Then
                total = 0
            End If
            Return total
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(87702), "")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Returns False when there is no table, no columns, the required column is missing, or an
    ''' exception is logged. It returns True when the select finds no rows and after all rows are
    ''' written.
    ''' </summary>
    Private Function ComputeAmounts(Optional ByVal filter As String = "") As Boolean
        Dim label As TextLabel
        Dim rows() As DataRow
        Dim cell As TableCell
        Dim loaded As Boolean
        Dim row As DataRow
        Dim text As String
        Try
            If _dataTable Is Nothing Then
                Return False
            End If

            If _dataTable.Columns.Count = 0 Then
                Return False
            End If

            If Not _dataTable.Columns.Contains(StringTable.GetString(87774)) Then
                Return False
            End If

            ' The optional filter is wrapped in the looked-up prefix and suffix and appended to
            ' the base condition. The rows come back in the looked-up sort order.
            rows = _dataTable.Select(CStr(StringTable.GetString(87794) & IIf(filter = "", "", StringTable.GetString(87848) & filter & StringTable.GetString(87860))), StringTable.GetString(87866))

            If rows Is Nothing Then
                Return True
            End If

            If rows.Length = 0 Then
                Return True
            End If

            cell = New TableCell(-1, -1, 0, 0)
            loaded = False
            For i As Integer = 0 To rows.Length - 1
                row = rows(i)
                ' Reset for each row so one row's loaded label does not stop the next row from
                ' falling back to the computed product.
                loaded = False
                text = Trim(ValueConverter.ToText(row(StringTable.GetString(87886)), ""))
                cell.Load(1, 1, text)
                text = ValueConverter.ToText(cell.Value(), "")
                If text <> "" Then
                    ' A non-empty label always rewrites the description column. Its Amount is
                    ' written only when the label reports that it loaded.
                    label = New TextLabel(text)
                    row(StringTable.GetString(87900)) = label.BuildDescription()
                    loaded = label.IsLoaded
                    If loaded Then
                        row(StringTable.GetString(87914)) = label.Amount
                    End If
                End If
                ' Rows with empty text or a label that did not load get ComputeRowValue's product
                ' instead.
                If Not loaded Then
                    row(StringTable.GetString(87928)) = ComputeRowValue(rows(i), "")
                End If
                row = Nothing
            Next i

            rows = Nothing
            Return True
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(87942), "")
            Return False
        End Try
    End Function

End Class
End Namespace
