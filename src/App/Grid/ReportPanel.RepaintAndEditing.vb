Imports Converters
Imports Grid
Imports Logging
Imports Spreadsheet.Rendering

Namespace App.Grid
    Partial Friend Class ReportPanel
        Inherits UserControl

        ' Each undo step is a list of changes {row, column, old value, new value}.
        Private _undoSteps As New Stack(Of List(Of Object()))
        Private _redoSteps As New Stack(Of List(Of Object()))

        ''' <summary>
        ''' Start-up values. The column indexes follow the paint order of PaintRow and the 24 widths
        ''' that chk_HienCotHS swaps: 0 status icon, 1-4 plain columns up to RowLimit, 5-10 the factor
        ''' group (Lead..Sixth), 11 and 12 two single columns, 13-16, 17-20 and 21-23 the three
        ''' grouped blocks (the last, 21-23, is the coefficient block the check box shows).
        ''' </summary>
        Public Sub New()
            InitializeComponent()
            _painter = New SheetRenderer
            TotalWidth = 40
            HeaderHeight = 20
            LineHeight = 20
            GridFont = New Font("Arial", 9.0!)
            _italicFont = New Font("Arial", 9.0!, FontStyle.Italic)
            _headerFont = New Font("Arial", 8.25!)
            _gridPen = New Pen(Color.Silver)
            _borderPen = New Pen(Color.Black)
            _borderPen2 = New Pen(Color.Gray)
            FillColor = Color.FromArgb(238, 238, 238)

            StatusColumn = 0
            FirstDataColumn = 1
            TypeColumn = 2
            DescriptionColumn = 3
            RowLimit = 4
            LeadColumn = 5
            SecondColumn = 6
            ThirdColumn = 7
            FourthColumn = 8
            FifthColumn = 9
            SixthColumn = 10
            CurrentColumn = 11
            RangeStart = 12
            GroupStartColumn = 13
            GroupSecondColumn = 14
            GroupThirdColumn = 15
            GroupFourthColumn = 16
            SummaryStartColumn = 17
            SummarySecondColumn = 18
            SummaryThirdColumn = 19
            SummaryFourthColumn = 20
            TailStartColumn = 21
            TailSecondColumn = 22
            TailThirdColumn = 23
            _columnWidths2 = New Integer() {40, 35, 85, 540, 65, 0, 0, 0, 0, 0, 0, 0, 85, 80, 0, 80, 80, 0, 0, 0, 0, 0, 0, 0}
            _columnWidths = CType(_columnWidths2.Clone(), Integer())

            ' Data starts at row 5; Ctrl+End goes to the last column.
            FirstDataRow = 5
            LastColumn = TailThirdColumn
            TopRow = FirstDataRow
            ColumnCount = StatusColumn
            Cursor = New TableCell(FirstDataRow, FirstDataColumn, 1, 1)
            _painter._marginWidth = TotalWidth
            _painter._headerHeight = HeaderHeight
            ParkEditor()
        End Sub

        ''' <summary>
        ''' The one repaint: a back buffer the size of Pic_Main, the painter's rows and columns
        ''' rebuilt (ColumnCount is the first visible column), header band, title rows 0-2, heading
        ''' rows 3-4, data rows from TopRow, then the selection.
        ''' </summary>
        Friend Sub RepaintGrid()
            If _painter Is Nothing Then Return
            Try
                If Pic_Main.Width <= 0 OrElse Pic_Main.Height <= 0 Then Return
                _canvasSize = Pic_Main.Size
                _backBuffer = New Bitmap(_canvasSize.Width, _canvasSize.Height)
                _graphics = Graphics.FromImage(_backBuffer)
                _graphics.Clear(Pic_Main.BackColor)
                Pic_Main.Image = _backBuffer
                _painter.ResetRows()
                _painter.BuildColumns(_columnWidths2, TotalWidth, ColumnCount)
                _painter.LoadColumnKeys(_columnWidths2)
                IsHorizontalUpdate = True
                HScrollBar1.Maximum = Math.Max(_painter.ColumnKeyCount - 1, 0)
                IsHorizontalUpdate = False
                PaintGrid()
                Dim top As Integer = HeaderHeight
                If _dataTable IsNot Nothing Then
                    PaintTitleRows(top)
                    PaintHeadingRows(_graphics, top)
                    PaintDataRows(_graphics, top)
                End If
                _painter._rowCount = _painter._lastRowIndex + 1
                _isDirty = True
                _painter.PaintSheet(Pic_Main, _graphics, Cursor, TopRow, True, True)
            Catch ex As Exception
                ErrorLogger.LogError(ex, "RepaintGrid", "")
            Finally
                IsHorizontalUpdate = False
                Pic_Main.Invalidate()
            End Try
        End Sub

        ''' <summary>
        ''' Title rows 0-2 hold a TableCell.Describe() text in column 1 (the row id is at index 24, as
        ''' Separators.CreateRow lays rows out) and span columns 1 to TailThirdColumn.
        ''' </summary>
        Private Sub PaintTitleRows(ByRef top As Integer)
            Dim cell As New TableCell(-1, -1, 0, 0)
            Dim left As Integer = ComputeColumnOffset(FirstDataColumn)
            Dim width As Integer = ComputeColumnOffset(TailThirdColumn + 1) - left
            For Each row As DataRow In _dataTable.Rows
                Dim id As Integer = ValueConverter.ToInteger(row(24), -1)
                If id >= 0 AndAlso id <= 2 Then
                    cell.Load(id, FirstDataColumn, ValueConverter.ToText(row(FirstDataColumn), ""))
                    Dim height As Integer = CInt(_graphics.MeasureString(ValueConverter.ToText(cell.Value, ""), cell.Font, Math.Max(width, 1)).Height) + 4
                    If height < LineHeight Then height = LineHeight
                    cell.Bounds = New Rectangle(left, top, width, height)
                    cell.Draw(_graphics)
                    _painter.AddRow(id, New Rectangle(0, top, TotalWidth, height))
                    _painter.DrawHeaderCell(_graphics, id, top, TotalWidth, height)
                    top += height
                End If
            Next
        End Sub

        ''' <summary>
        ''' The visible column whose right border lies within 2 px of pt in the header band, or -1.
        ''' </summary>
        Private Function FindColumnBorder(ByVal pt As Point) As Integer
            If pt.Y >= HeaderHeight Then Return -1
            Dim x As Integer = TotalWidth
            For column As Integer = ColumnCount To Math.Min(TailThirdColumn, _columnWidths2.Length - 1)
                If _columnWidths2(column) > 0 Then
                    x += _columnWidths2(column)
                    If Math.Abs(pt.X - x) <= 2 Then Return column
                End If
            Next
            Return -1
        End Function

        Private Sub HScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As EventArgs) Handles HScrollBar1.ValueChanged
            If IsHorizontalUpdate Then Return
            Try
                If _painter.ColumnKeyCount = 0 Then Return
                ColumnCount = _painter._columnKeys(Math.Min(HScrollBar1.Value, _painter.ColumnKeyCount - 1))
                RepaintGrid()
            Catch ex As Exception
                ErrorLogger.LogError(ex, "HScrollBar1_ValueChanged", "")
            End Try
        End Sub

        Private Sub Pic_Main_SizeChanged(ByVal sender As Object, ByVal e As EventArgs) Handles Pic_Main.SizeChanged
            RepaintGrid()
        End Sub

#Region "In-place editing, clipboard and undo"
        ''' <summary>True when a typed key must not start an edit.</summary>
        Private Function IsEditBlocked() As Boolean
            Return _isEditing OrElse Cursor Is Nothing OrElse Cursor.Row < FirstDataRow OrElse CountRows() = 0
        End Function

        ''' <summary>
        ''' Starts editing the cursor cell in txt_Focus, placed over the cell. keepText (F2) starts from
        ''' the cell's value and lets Left/Right move the caret; a typed key starts from an empty box.
        ''' </summary>
        Private Sub BeginEdit(ByVal keepText As Boolean)
            If Cursor Is Nothing OrElse Cursor.Row < FirstDataRow Then Return
            If Cursor.Column < FirstDataColumn OrElse Cursor.Column > TailThirdColumn Then Return
            Dim row As DataRow = FindRow(Cursor.Row)
            If row Is Nothing Then Return
            Dim bounds As Rectangle = _painter.GetRangeBounds(New TableCell(Cursor.Row, Cursor.Column, 1, 1))
            If bounds.Width <= 0 OrElse bounds.Height <= 0 Then Return
            Dim cell As New TableCell(-1, -1, 0, 0)
            cell.Load(1, 1, ValueConverter.ToText(row(Cursor.Column), ""))
            txt_Focus.Bounds = bounds
            txt_Focus.Text = If(keepText, ValueConverter.ToText(cell.Value, ""), "")
            txt_Focus.SelectionStart = txt_Focus.TextLength
            txt_Focus.Modified = False
            _isEditing = True
            _isDirty2 = keepText
        End Sub

        ''' <summary>Cancels the edit; the cell keeps its value.</summary>
        Private Sub CancelEdit()
            _isEditing = False
            _isDirty2 = False
            ParkEditor()
        End Sub

        ''' <summary>Writes the edited text into the cursor cell (one undo step) and ends the edit.</summary>
        Private Sub CommitEdit()
            If Not _isEditing Then Return
            _isEditing = False
            _isDirty2 = False
            Try
                If txt_Focus.Modified Then
                    Dim row As DataRow = FindRow(Cursor.Row)
                    If row IsNot Nothing Then
                        Dim changes As New List(Of Object())
                        ChangeCell(changes, row, Cursor.Column, txt_Focus.Text)
                        PushUndoStep(changes)
                    End If
                End If
            Catch ex As Exception
                ErrorLogger.LogError(ex, "CommitEdit", "")
            End Try
            ParkEditor()
            RepaintGrid()
        End Sub

        ''' <summary>The focus box stays out of sight while no cell is edited.</summary>
        Private Sub ParkEditor()
            txt_Focus.Text = ""
            txt_Focus.Location = New Point(-txt_Focus.Width - 10, 0)
        End Sub

        Private Sub ChangeCell(ByVal changes As List(Of Object()), ByVal row As DataRow, ByVal column As Integer, ByVal value As Object)
            changes.Add(New Object() {row, column, row(column), value})
            row(column) = value
        End Sub

        Private Sub PushUndoStep(ByVal changes As List(Of Object()))
            If changes.Count = 0 Then Return
            _undoSteps.Push(changes)
            _redoSteps.Clear()
        End Sub

        ''' <summary>Data cells of the selection (rows from FirstDataRow, columns 1 to TailThirdColumn).</summary>
        Private Iterator Function SelectedCells() As IEnumerable(Of Object())
            If Cursor Is Nothing OrElse _dataTable Is Nothing Then Return
            For r As Integer = Math.Max(Cursor.Row, FirstDataRow) To Cursor.Row + Cursor.RowSpan - 1
                Dim row As DataRow = FindRow(r)
                If row IsNot Nothing Then
                    For c As Integer = Math.Max(Cursor.Column, FirstDataColumn) To Math.Min(Cursor.Column + Cursor.ColumnSpan - 1, TailThirdColumn)
                        Yield New Object() {row, c}
                    Next
                End If
            Next
        End Function

        ''' <summary>Clears the selected data cells; with recordUndo the clearing is one undo step.</summary>
        Private Sub ClearSelection(ByVal recordUndo As Boolean)
            Dim changes As New List(Of Object())
            For Each item As Object() In SelectedCells()
                ChangeCell(changes, CType(item(0), DataRow), CInt(item(1)), "")
            Next
            If recordUndo Then PushUndoStep(changes)
        End Sub

        ''' <summary>Copies the selection to the clipboard: tab between columns, a line per row.</summary>
        Private Sub CopySelection()
            Dim text As New System.Text.StringBuilder
            Dim cell As New TableCell(-1, -1, 0, 0)
            Dim lastRow As DataRow = Nothing
            For Each item As Object() In SelectedCells()
                Dim row As DataRow = CType(item(0), DataRow)
                If lastRow IsNot Nothing Then text.Append(If(row Is lastRow, vbTab, vbCrLf))
                lastRow = row
                cell.Load(1, 1, ValueConverter.ToText(row(CInt(item(1))), ""))
                text.Append(ValueConverter.ToText(cell.Value, ""))
            Next
            If text.Length > 0 Then Clipboard.SetText(text.ToString())
        End Sub

        ''' <summary>Pastes clipboard text (tabs and lines) from the cursor cell on, as one undo step.</summary>
        Private Sub PasteClipboard()
            If Cursor Is Nothing OrElse Not Clipboard.ContainsText() Then Return
            Dim lines() As String = Split(Clipboard.GetText().TrimEnd(ChrW(13), ChrW(10)), vbLf)
            Dim changes As New List(Of Object())
            For i As Integer = 0 To lines.Length - 1
                Dim row As DataRow = FindRow(Cursor.Row + i)
                If row IsNot Nothing AndAlso Cursor.Row + i >= FirstDataRow Then
                    Dim fields() As String = Split(lines(i).TrimEnd(ChrW(13)), vbTab)
                    For j As Integer = 0 To fields.Length - 1
                        If Cursor.Column + j >= FirstDataColumn AndAlso Cursor.Column + j <= TailThirdColumn Then
                            ChangeCell(changes, row, Cursor.Column + j, fields(j))
                        End If
                    Next
                End If
            Next
            PushUndoStep(changes)
        End Sub

        ''' <summary>Cut: copy, then clear.</summary>
        Private Sub CutSelection()
            CopySelection()
            ClearSelection(True)
        End Sub

        ''' <summary>Undo: puts back the old values of the last step. False when there is none.</summary>
        Private Function Undo() As Boolean
            If _undoSteps.Count = 0 Then Return False
            Dim changes As List(Of Object()) = _undoSteps.Pop()
            For i As Integer = changes.Count - 1 To 0 Step -1
                CType(changes(i)(0), DataRow)(CInt(changes(i)(1))) = changes(i)(2)
            Next
            _redoSteps.Push(changes)
            Return True
        End Function

        ''' <summary>Redo: writes the new values of the last undone step again.</summary>
        Private Function Redo() As Boolean
            If _redoSteps.Count = 0 Then Return False
            Dim changes As List(Of Object()) = _redoSteps.Pop()
            For Each change As Object() In changes
                CType(change(0), DataRow)(CInt(change(1))) = change(3)
            Next
            _undoSteps.Push(changes)
            Return True
        End Function
#End Region

    End Class
End Namespace
