' Keeps the pixel rectangles of a grid's rows and columns in two Hashtables keyed by index,
' answers geometry queries on them, and paints selection feedback onto a PictureBox. AddRow,
' BuildColumns and AddColumn fill the tables, and the Get and Find members read them, falling back
' to defaults or to neighbouring entries when a key is missing. PaintSheet ties these together: it
' takes a cell range's rectangle from GetRangeBounds, frames it on the bitmap with ApplyBevel,
' then redraws the matching column and row headers. LoadRowKeys and LoadColumnKeys separately
' build key-to-position lookups, and small shared helpers do the late-bound casts the other
' members use.
Namespace Spreadsheet.Rendering
    Partial Friend Class SheetRenderer

        Private _tag As Object
        ''' <summary>
        ''' Row index to Rectangle; AddRow ignores a row already present, so the first bounds stored
        ''' for a row win until ResetRows replaces the table.
        ''' </summary>
        Private _rowBounds As Hashtable
        ''' <summary>
        ''' Read by GetRowBounds, GetRowStart and GetRowEnd to choose the entry used for rows past
        ''' the end; the constructor sets it to 0, which turns that fallback off, and when it is
        ''' positive the table must hold key _rowCount - 1 for the fallback to find an entry.
        ''' </summary>
        Friend _rowCount As Integer
        ''' <summary>
        ''' Largest row key added since the last reset, or -1; FindRowAt returns it when no row
        ''' contains y, and DrawRowHeaders skips rows above it.
        ''' </summary>
        Friend _lastRowIndex As Integer
        ''' <summary>
        ''' Width of the row-number strip at the left; 0 makes DrawRowHeaders draw nothing, and
        ''' ApplyBevel leaves pixel columns at or left of it untouched.
        ''' </summary>
        Friend _marginWidth As Integer
        Private _columnBounds As Hashtable
        Friend _lastColumnIndex As Integer
        ''' <summary>
        ''' Height of the column-label strip at the top; 0 turns off column headers, and ApplyBevel
        ''' leaves pixel rows at or above it untouched.
        ''' </summary>
        Friend _headerHeight As Integer
        ''' <summary>
        ''' Count of leading columns that BuildColumns gives zero width, so they take no space and
        ''' are skipped when headers are drawn.
        ''' </summary>
        Friend _hiddenColumns As Integer
        ''' <summary>
        ''' Optional header texts indexed by column number; when Nothing, generated column names are
        ''' drawn instead.
        ''' </summary>
        Friend _columnLabels As String()
        Friend _headerFont As Font
        Friend _textColor As Color
        Friend _backColor As Color
        Friend _lineColor As Color
        Friend _selectionFill As Color
        Friend _selectionLine As Color
        Friend _focusColor As Color
        Friend _highlightColor As Color
        Friend _headerBackColor As Color
        ''' <summary>
        ''' Built once from _headerBackColor in the constructor, so later changes to that color do
        ''' not reach this brush.
        ''' </summary>
        Friend _headerBrush As SolidBrush
        ''' <summary>
        ''' Integer key of each loaded DataRow, in row order; _rowKeyIndex maps each key back to its
        ''' position here.
        ''' </summary>
        Friend _rowKeys As Integer()
        Private _rowKeyIndex As Hashtable
        ''' <summary>
        ''' Column numbers of positive-width columns in ascending order; _columnKeyIndex maps each
        ''' column number to its position here.
        ''' </summary>
        Friend _columnKeys As Integer()
        Private _columnKeyIndex As Hashtable

        Public Sub New()
            Bootstrap.AppBootstrap.SpreadsheetRefresh()
            Bootstrap.AppBootstrap.RegisterInstance(Me)
            _rowBounds = New Hashtable
            _rowCount = 0
            _lastRowIndex = -1
            _columnBounds = New Hashtable
            _lastColumnIndex = -1
            _hiddenColumns = 0
            _columnLabels = Nothing
            ' The font family name comes from the string table; the size is 10 points.
            _headerFont = New Font(Resources2.StringTable.GetString(3024), 10, FontStyle.Regular, GraphicsUnit.Point)
            _textColor = Color.Black
            _backColor = Color.FromArgb(239, 235, 222)
            _lineColor = Color.FromArgb(126, 125, 104)
            _selectionFill = Color.FromArgb(255, 192, 111)
            _selectionLine = MakeColor(0, 0, 128)
            _focusColor = Color.FromArgb(0, 63, 144)
            _highlightColor = Color.FromArgb(150, 182, 202, 234)
            _headerBackColor = Color.FromArgb(238, 238, 238)
            _headerBrush = New SolidBrush(_headerBackColor)
            _rowKeyIndex = New Hashtable
            _columnKeyIndex = New Hashtable
        End Sub

        Friend Function GetTag() As Object
            Return _tag
        End Function

        Friend Sub SetTag(ByVal value As Object)
            ' CopyValue returns its argument unchanged, so the tag holds the very object passed
            ' in.
            _tag = CopyValue(value)
        End Sub

        Public Sub ResetRows()
            ' Swaps in a new table rather than clearing the old one, and resets _lastRowIndex so
            ' FindRowAt's fallback starts over.
            _rowBounds = New Hashtable
            _lastRowIndex = -1
        End Sub

        Public ReadOnly Property TotalRows As Integer
            Get
                If _rowBounds Is Nothing Then
                    Return 0
                End If
                ' Counts the stored row entries, which can differ from _rowCount.
                Return CountOf(_rowBounds)
            End Get
        End Property

        Public Sub AddRow(ByVal row As Integer, ByVal bounds As Rectangle)
            ' A duplicate row is ignored silently, unlike AddColumn, where Hashtable.Add throws on
            ' a duplicate key.
            If Not HasKey(_rowBounds, row) Then
                _rowBounds.Add(row, bounds)
                _lastRowIndex = Math.Max(_lastRowIndex, row)
            End If
        End Sub

        Public Function GetRowBounds(ByVal row As Integer) As Rectangle
            If Not _rowBounds.ContainsKey(row) Then
                ' Asking for a row at or past _rowCount gives a zero-size rectangle placed from
                ' the entry for row _rowCount - 1. With _rowCount 0 it gives an empty rectangle.
                If row >= _rowCount And _rowCount > 0 Then
                    Return New Rectangle(0, ToInt(CallByName(_rowBounds(_rowCount - 1), Resources2.StringTable.GetString(3038), CallType.Get)), 0, 0)
                End If
                Return New Rectangle()
            End If
            Return CType(_rowBounds(row), Rectangle)
        End Function

        ''' <summary>
        ''' A stored row returns a property of its Rectangle, read by late binding through a name
        ''' from the string table. A missing row at or past _rowCount reads a property of the entry
        ''' for row _rowCount - 1 instead. Any other missing row returns defaultValue.
        ''' </summary>
        Public Function GetRowStart(ByVal row As Integer, Optional ByVal defaultValue As Integer = -1) As Integer
            If Not HasKey(_rowBounds, row) Then
                If row >= _rowCount Then
                    If _rowCount > 0 Then
                        Return CInt(CallByName(_rowBounds(_rowCount - 1), Resources2.StringTable.GetString(3054), CallType.Get))
                    End If
                    Return defaultValue
                End If
                Return defaultValue
            End If
            Return CInt(CallByName(_rowBounds(row), Resources2.StringTable.GetString(3070), CallType.Get))
        End Function

        ''' <summary>
        ''' Same lookup order as GetRowStart: the stored row, then the entry for _rowCount - 1 for
        ''' rows past the end, then defaultValue. It reads a different string-table-named property
        ''' of the Rectangle.
        ''' </summary>
        Public Function GetRowEnd(ByVal row As Integer, Optional ByVal defaultValue As Integer = -1) As Integer
            If Not HasKey(_rowBounds, row) Then
                If row >= _rowCount Then
                    If _rowCount > 0 Then
                        Return CInt(CallByName(_rowBounds(_rowCount - 1), Resources2.StringTable.GetString(3080), CallType.Get))
                    End If
                    Return defaultValue
                End If
                Return defaultValue
            End If
            Return ToInt(CallByName(_rowBounds(row), Resources2.StringTable.GetString(3096), CallType.Get))
        End Function

        ''' <summary>
        ''' Has no past-the-end fallback: any row without an entry returns defaultValue, which
        ''' DrawRowHeaders treats as not drawable because it is not positive.
        ''' </summary>
        Public Function GetRowHeight(ByVal row As Integer, Optional ByVal defaultValue As Integer = -1) As Integer
            If Not HasKey(_rowBounds, row) Then
                Return defaultValue
            End If
            Return ToInt(CallByName(GetItem(_rowBounds, row), Resources2.StringTable.GetString(3112), CallType.Get))
        End Function

        ''' <summary>
        ''' Scans the rows in Hashtable enumeration order, not row order, and both edges count as
        ''' inside. A y on the shared edge of two rows can therefore match either row, depending on
        ''' enumeration.
        ''' </summary>
        Public Function FindRowAt(ByVal y As Integer, Optional ByVal defaultValue As Integer = -1) As Integer
            If _rowBounds.Count = 0 Then
                Return defaultValue
            End If
            Dim keys As Integer() = New Integer(_rowBounds.Count - 1) {}
            CopyKeys(_rowBounds.Keys, keys, 0)
            For i As Integer = 0 To keys.Length - 1
                Dim bounds As Rectangle = CType(_rowBounds(keys(i)), Rectangle)
                If bounds.Top <= y And bounds.Bottom >= y Then
                    Return keys(i)
                End If
            Next
            ' No row contains y, for example above the first row or below the last one, so the
            ' largest added row index is returned rather than defaultValue.
            Return _lastRowIndex
        End Function

        Public Sub ResetColumns()
            _columnBounds = New Hashtable
            _lastColumnIndex = -1
        End Sub

        ''' <summary>
        ''' Rebuilds the column table from scratch by laying widths out left to right from startX;
        ''' the first hiddenColumns columns get zero width and do not advance x. For example, widths
        ''' {50, 60, 70}, startX 10 and hiddenColumns 1 give column 0 = (10,0,0,1), column 1 =
        ''' (10,0,60,1) and column 2 = (70,0,70,1), with _lastColumnIndex 2. The heights are 1
        ''' because only horizontal extents matter here.
        ''' </summary>
        Public Sub BuildColumns(ByVal widths() As Integer, ByVal startX As Integer, ByVal hiddenColumns As Integer)
            _hiddenColumns = hiddenColumns
            _columnBounds = New Hashtable
            If widths Is Nothing Then
                ' With no widths the table is left empty, and _lastColumnIndex keeps its previous
                ' value.
                Return
            End If
            Dim x As Integer = startX
            For column As Integer = 0 To widths.Length - 1
                Dim bounds As Rectangle
                If column < _hiddenColumns Then
                    bounds = New Rectangle(x, 0, 0, 1)
                Else
                    bounds = New Rectangle(x, 0, widths(column), 1)
                    x += widths(column)
                End If
                _columnBounds.Add(column, bounds)
            Next
            _lastColumnIndex = widths.Length - 1
        End Sub

        Public ReadOnly Property ColumnCount As Integer
            Get
                If _columnBounds Is Nothing Then
                    Return 0
                End If
                Return _columnBounds.Count
            End Get
        End Property

        Public Sub AddColumn(ByVal column As Integer, ByVal bounds As Rectangle)
            ' Throws ArgumentException if the column already exists.
            _columnBounds.Add(column, bounds)
            _lastColumnIndex = Math.Max(_lastColumnIndex, column)
        End Sub

        Public Function GetColumnBounds(ByVal column As Integer) As Rectangle
            If Not _columnBounds.ContainsKey(column) Then
                Return New Rectangle()
            End If
            Return CType(GetItem(_columnBounds, column), Rectangle)
        End Function

        ''' <summary>
        ''' Reads one property of the stored Rectangle by late binding, with the property name taken
        ''' from the string table; missing columns return defaultValue.
        ''' </summary>
        Public Function GetColumnLeft(ByVal column As Integer, Optional ByVal defaultValue As Integer = -1) As Integer
            If Not _columnBounds.ContainsKey(column) Then
                Return defaultValue
            End If
            Return CInt(CallByName(GetItem(_columnBounds, column), Resources2.StringTable.GetString(3128), CallType.Get))
        End Function

        Public Function GetColumnRight(ByVal column As Integer, Optional ByVal defaultValue As Integer = -1) As Integer
            If Not _columnBounds.ContainsKey(column) Then
                Return defaultValue
            End If
            Return CInt(CallByName(_columnBounds(column), Resources2.StringTable.GetString(3140), CallType.Get))
        End Function

        ''' <summary>
        ''' Hidden columns from BuildColumns are stored and return 0 here; callers test for a value
        ''' above 0 to skip them.
        ''' </summary>
        Public Function GetColumnWidth(ByVal column As Integer, Optional ByVal defaultValue As Integer = -1) As Integer
            If Not HasKey(_columnBounds, column) Then
                Return defaultValue
            End If
            Return CInt(CallByName(_columnBounds(column), Resources2.StringTable.GetString(3154), CallType.Get))
        End Function

        ''' <summary>
        ''' Returns defaultValue (0 unless given) when the range is reversed or either end column is
        ''' missing. Otherwise it subtracts a late-bound property of the first column's Rectangle
        ''' from one of the last column's, with both property names taken from the string table.
        ''' </summary>
        Public Function GetColumnSpan(ByVal firstColumn As Integer, ByVal lastColumn As Integer, Optional ByVal defaultValue As Integer = 0) As Integer
            If lastColumn < firstColumn Then
                Return defaultValue
            End If
            If Not _columnBounds.ContainsKey(firstColumn) Then
                Return defaultValue
            End If
            If Not _columnBounds.ContainsKey(lastColumn) Then
                Return defaultValue
            End If
            Return CInt(SubtractValues(CallByName(_columnBounds(lastColumn), Resources2.StringTable.GetString(3168), CallType.Get), CallByName(GetItem(_columnBounds, firstColumn), Resources2.StringTable.GetString(3182), CallType.Get)))
        End Function

        ''' <summary>
        ''' Scans the columns in Hashtable enumeration order with both edges inclusive. A zero-width
        ''' hidden column at x, or an x on a shared edge, can match more than one column, and the
        ''' one found first wins.
        ''' </summary>
        Public Function FindColumnAt(ByVal x As Integer, Optional ByVal defaultValue As Integer = -1) As Integer
            If _columnBounds.Count = 0 Then
                Return defaultValue
            End If
            Dim keys As Integer() = New Integer(_columnBounds.Count - 1) {}
            CopyKeys(_columnBounds.Keys, keys, 0)
            For i As Integer = 0 To keys.Length - 1
                Dim bounds As Rectangle = CType(_columnBounds(keys(i)), Rectangle)
                If bounds.Left <= x And bounds.Right >= x Then
                    Return keys(i)
                End If
            Next
            ' When x hits no column, the rightmost column with a positive width is returned. If
            ' _lastColumnIndex is 0 or less, defaultValue is returned instead.
            If _lastColumnIndex > 0 Then
                For column As Integer = _lastColumnIndex To 0 Step -1
                    If GetColumnWidth(column, -1) > 0 Then
                        Return column
                    End If
                Next
            End If
            Return defaultValue
        End Function

        ''' <summary>
        ''' Takes the horizontal extent from the column and the vertical extent from the row. A
        ''' missing row or column contributes zeros from an empty Rectangle, so column (70,0,70,1)
        ''' with row (0,20,100,18) gives (70,20,70,18).
        ''' </summary>
        Public Function GetCellBounds(ByVal row As Integer, ByVal column As Integer) As Rectangle
            Dim rowBounds As Rectangle = GetRowBounds(row)
            Dim columnBounds As Rectangle = GetColumnBounds(column)
            Return New Rectangle(columnBounds.Left, rowBounds.Top, columnBounds.Width, rowBounds.Height)
        End Function

        ''' <summary>
        ''' Covers the whole span of a possibly merged cell. The top comes from the first row in the
        ''' span that has bounds, the bottom from the span's last row, the left from its first
        ''' column and the right from its last column. For Row 2, RowSpan 3, Column 1, ColumnSpan 2,
        ''' it uses rows 2 and 4 and columns 1 and 2.
        ''' </summary>
        Public Function GetRangeBounds(ByVal cell As Grid.TableCell) As Rectangle
            If cell Is Nothing Then
                Return New Rectangle()
            End If
            Dim firstRow As Integer = -1
            For offset As Integer = 0 To GetRangeLength(cell) - 1
                If _rowBounds.ContainsKey(GetRangeRow(cell) + offset) Then
                    firstRow = cell.Row + offset
                    Exit For
                End If
            Next
            ' None of the span's rows has bounds, so the range is treated as off-screen and an
            ' empty Rectangle is returned.
            If firstRow = -1 Then
                Return New Rectangle()
            End If
            Dim topBounds As Rectangle = CType(_rowBounds(firstRow), Rectangle)
            Dim leftBounds As Rectangle = CType(GetItem(_columnBounds, GetRangeColumn(cell)), Rectangle)
            Dim bottomBounds As Rectangle = CType(GetItem(_rowBounds, cell.Row + cell.RowSpan - 1), Rectangle)
            Dim rightBounds As Rectangle = CType(GetItem(_columnBounds, cell.Column + cell.ColumnSpan - 1), Rectangle)
            Return New Rectangle(leftBounds.Left, topBounds.Top, rightBounds.Right - leftBounds.Left, bottomBounds.Bottom - topBounds.Top)
        End Function

        ''' <summary>
        ''' Frames rect by passing the pixels of four three-pixel bands through
        ''' ValueConverter.InvertColor, then adds a small mark at the bottom-right corner. For rect
        ''' (10,40,50,20), the bands are: top rows 39-41, x 12-61; bottom rows 59-61, x 12-56; left
        ''' x 9-11, rows 39-61; right x 59-61, rows 42-62. The offsets keep the four bands from
        ''' overlapping, so no edge pixel is transformed twice. Returns False, changing nothing, for
        ''' a rect with no width or height.
        ''' </summary>
        Friend Function ApplyBevel(ByRef canvas As Bitmap, ByVal rect As Rectangle) As Boolean
            Dim pixel As Color
            Dim x, y As Integer

            If rect.Width <= 0 Then
                Return False
            End If
            If rect.Height <= 0 Then
                Return False
            End If

            ' top edge
            For y = rect.Top - 1 To rect.Top + 1
                ' The top band skips pixel rows inside the column-header strip, so header drawing
                ' is not altered.
                If y > _headerHeight And y < canvas.Height Then
                    For x = rect.Left + 2 To rect.Right + 1
                        If x < GetImageWidth(canvas) Then
                            pixel = canvas.GetPixel(x, y)
                            pixel = Converters.ValueConverter.InvertColor(pixel)
                            canvas.SetPixel(x, y, pixel)
                        Else
                            Exit For
                        End If
                    Next
                End If
            Next

            ' bottom edge
            For y = rect.Bottom - 1 To rect.Bottom + 1
                ' Unlike the other bands, the bottom band has no header-strip check.
                If y < canvas.Height Then
                    For x = rect.Left + 2 To rect.Right - 4
                        If x < canvas.Width Then
                            pixel = GetBitmapPixel(canvas, x, y)
                            pixel = Darken(pixel)
                            canvas.SetPixel(x, y, pixel)
                        Else
                            Exit For
                        End If
                    Next
                End If
            Next

            ' A rect under 3 pixels high gets only its top and bottom bands.
            If rect.Height < 3 Then
                Return True
            End If

            ' left edge
            For x = rect.Left - 1 To rect.Left + 1
                ' Pixel columns inside the row-number strip are skipped, so the margin is left as
                ' drawn.
                If x > _marginWidth And x < canvas.Width Then
                    For y = rect.Top - 1 To rect.Bottom + 1
                        If y > _headerHeight Then
                            If y < canvas.Height Then
                                pixel = canvas.GetPixel(x, y)
                                pixel = Converters.ValueConverter.InvertColor(pixel)
                                canvas.SetPixel(x, y, pixel)
                            Else
                                Exit For
                            End If
                        End If
                    Next
                End If
            Next

            ' right edge
            For x = rect.Right - 1 To rect.Right + 1
                ' Once x passes the bitmap's width, every further x will too, so the whole right
                ' band stops.
                If x < canvas.Width Then
                    For y = rect.Top + 2 To rect.Bottom + 2
                        If y > _headerHeight Then
                            If y < canvas.Height Then
                                pixel = GetBitmapPixel(canvas, x, y)
                                pixel = Converters.ValueConverter.InvertColor(pixel)
                                canvas.SetPixel(x, y, pixel)
                            Else
                                Exit For
                            End If
                        End If
                    Next
                Else
                    Exit For
                End If
            Next

            ' corner handle
            y = rect.Bottom - 3
            ' Horizontal three-pixel segment at Bottom - 3 just inside the right edge. For rects
            ' at least 5 high, these pixels also lie in the right band's range, so they are
            ' transformed a second time.
            If y < canvas.Height Then
                If rect.Right - 2 < GetImageWidth(canvas) Then
                    For x = rect.Right - 1 To rect.Right + 1
                        If x < canvas.Width Then
                            pixel = canvas.GetPixel(x, y)
                            pixel = Converters.ValueConverter.InvertColor(pixel)
                            canvas.SetPixel(x, y, pixel)
                        End If
                    Next
                End If
            End If

            ' Short vertical segment two pixels left of the right edge, from Bottom - 2 to Bottom
            ' + 2.
            x = rect.Right - 2
            If x < canvas.Width Then
                If rect.Bottom - 2 < canvas.Height Then
                    For y = rect.Bottom - 2 To rect.Bottom + 2
                        If y < GetImageHeight(canvas) Then
                            pixel = GetBitmapPixel(canvas, x, y)
                            pixel = Converters.ValueConverter.InvertColor(pixel)
                            SetBitmapPixel(canvas, x, y, pixel)
                        Else
                            Exit For
                        End If
                    Next
                End If
            End If

            ' Matching vertical segment two pixels right of the right edge; together with the
            ' others it forms the corner mark.
            x = rect.Right + 2
            If x < canvas.Width Then
                If rect.Bottom - 2 < canvas.Height Then
                    For y = rect.Bottom - 2 To rect.Bottom + 2
                        If y < canvas.Height Then
                            pixel = canvas.GetPixel(x, y)
                            pixel = Converters.ValueConverter.InvertColor(pixel)
                            canvas.SetPixel(x, y, pixel)
                        Else
                            Exit For
                        End If
                    Next
                End If
            End If

            Return True
        End Function

        ''' <summary>
        ''' Repaints the row-number strip for a row range: it fills the band, draws the strip's
        ''' right border, then writes one-based row numbers with a divider under each row. Any
        ''' exception is logged and swallowed.
        ''' </summary>
        Friend Sub DrawRowHeaders(ByRef g As Graphics, ByVal firstRow As Integer, ByVal lastRow As Integer, ByVal scrollRow As Integer, Optional ByVal selected As Boolean = True)
            Dim startRow, endRow, top, bottom As Integer
            Dim linePen As Pen
            Dim bounds As Rectangle
            Dim y, row As Integer

            Try
                If _marginWidth = 0 Then
                    Return
                End If
                startRow = firstRow
                endRow = lastRow
                ' The bounds may come in either order; they are swapped so the loop runs upward.
                If startRow > endRow Then
                    startRow = lastRow
                    endRow = firstRow
                End If
                ' Beyond the first five rows, a range that ends above scrollRow is not drawn. A
                ' range that starts above scrollRow is clipped to begin there, so first 5, last
                ' 10, scroll 7 draws rows 7 to 10.
                If endRow > 4 And endRow < scrollRow Then
                    Return
                End If
                If startRow > 4 And startRow < scrollRow Then
                    startRow = scrollRow
                End If
                top = GetRowStart(startRow, -1)
                ' A missing start row gives -1 and a row starting at 0 gives 0; both skip drawing.
                If top > 0 Then
                    bottom = GetRowEnd(endRow, -1)
                    If bottom > top Then
                        bounds = New Rectangle(1, top + 1, _marginWidth - 1, bottom - top - 1)
                        If selected Then
                            linePen = New Pen(_selectionLine)
                            ' Same fill as the non-selected branch below, done through the
                            ' late-bound helper.
                            Using fill As New SolidBrush(_selectionFill)
                                FillGraphicsRect(g, fill, bounds)
                            End Using
                        Else
                            linePen = New Pen(_lineColor)
                            Using fill As New SolidBrush(_backColor)
                                g.FillRectangle(fill, bounds)
                            End Using
                        End If
                        g.DrawLine(linePen, _marginWidth, top + 1, _marginWidth, bottom)
                        y = top
                        For row = startRow To endRow
                            ' Rows past the last added row, or with no height, are skipped and do
                            ' not advance y, so the following rows pack up beneath the previous
                            ' one.
                            If row <= _lastRowIndex Then
                                If GetRowHeight(row, -1) > 0 Then
                                    bounds = New Rectangle(-2, y, _marginWidth + 4, GetRowHeight(row, -1))
                                    ' The label rectangle is 2 pixels wider on each side than the
                                    ' strip, and its text is row + 1, so row 0 is labelled 1.
                                    g.DrawString(CStr(row + 1), _headerFont, CType(GetTextBrush(), Brush), CType(bounds, RectangleF), Reporting.Separators.RowNumberFormat)
                                    y += GetRowHeight(row, -1)
                                    g.DrawLine(linePen, 1, y, _marginWidth - 1, y)
                                End If
                            End If
                        Next
                        linePen.Dispose()
                    End If
                End If
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, "", "")
            End Try
        End Sub

        ''' <summary>
        ''' Column counterpart of DrawRowHeaders: it fills the header band over the column range,
        ''' draws its bottom border, then writes each visible column's label with a divider after
        ''' it. There is no scroll clipping and no exception handler here.
        ''' </summary>
        Friend Sub DrawColumnHeaders(ByRef g As Graphics, ByVal firstColumn As Integer, ByVal lastColumn As Integer, Optional ByVal selected As Boolean = True)
            Dim startColumn, endColumn, leftX, rightX As Integer
            Dim linePen As Pen
            Dim bounds As Rectangle
            Dim x, column As Integer

            If _headerHeight = 0 Then
                Return
            End If
            startColumn = firstColumn
            endColumn = lastColumn
            If startColumn > endColumn Then
                startColumn = lastColumn
                endColumn = firstColumn
            End If
            leftX = GetColumnLeft(startColumn, -1)
            ' Unlike rows, a left edge of 0 is allowed; only a missing column, which gives -1,
            ' stops drawing.
            If leftX >= 0 Then
                rightX = GetColumnRight(endColumn, -1)
                If rightX > leftX Then
                    bounds = New Rectangle(leftX + 1, 1, rightX - leftX - 1, _headerHeight - 1)
                    If selected Then
                        linePen = New Pen(_selectionLine)
                        Using fill As New SolidBrush(_selectionFill)
                            g.FillRectangle(fill, bounds)
                        End Using
                    Else
                        linePen = New Pen(_lineColor)
                        Using fill As New SolidBrush(_backColor)
                            g.FillRectangle(fill, bounds)
                        End Using
                    End If
                    DrawGraphicsLine(g, linePen, leftX + 1, _headerHeight, rightX, _headerHeight)
                    x = leftX
                    For column = startColumn To endColumn
                        ' Zero-width hidden columns get no label or divider, and x does not move.
                        If GetColumnWidth(column, -1) > 0 Then
                            bounds = New Rectangle(x, 0, GetColumnWidth(column, -1), _headerHeight)
                            If _columnLabels Is Nothing Then
                                g.DrawString(DirectCast(FormatLabel(column), String), _headerFont, Brushes.Black, CType(bounds, RectangleF), Reporting.Separators.MiddleCenterFormat)
                            Else
                                ' _columnLabels is indexed by column number, so it must have an
                                ' entry for every column up to endColumn.
                                g.DrawString(_columnLabels(column), _headerFont, CType(GetTextBrush(), Brush), ToRectangleF(bounds), Reporting.Separators.MiddleCenterFormat)
                            End If
                            x += GetColumnWidth(column, -1)
                            g.DrawLine(linePen, x, 1, x, _headerHeight - 1)
                        End If
                    Next
                    linePen.Dispose()
                End If
            End If
        End Sub

        ''' <summary>
        ''' Shows the selection for a cell range on the picture's bitmap and updates the matching
        ''' headers. When recalculate is set, the range rectangle is recomputed and stored on the
        ''' cell; otherwise the cached cell.Bounds is used. The picture's Image must be a Bitmap.
        ''' </summary>
        Friend Sub PaintSheet(ByRef picture As PictureBox, ByRef g As Graphics, ByRef cell As Grid.TableCell, ByVal scrollRow As Integer, Optional ByVal selected As Boolean = True, Optional ByVal recalculate As Boolean = True)
            Dim bounds As Rectangle

            If cell Is Nothing Then
                Return
            End If
            If picture.Image Is Nothing Then
                Return
            End If
            If recalculate Then
                bounds = GetCellRectangle(Me, cell)
                SetCellRectangle(cell, bounds)
            Else
                bounds = cell.Bounds
            End If
            If bounds.Height > 0 And bounds.Width > 0 Then
                ' The framing is written into the bitmap itself, and the image is reassigned to
                ' the picture afterwards.
                Dim canvas As Bitmap = CType(GetPictureImage(picture), Bitmap)
                ApplyBevel(canvas, bounds)
                SetPictureImage(picture, canvas)
                ' g is ByRef, so the caller receives a Graphics on the current image, and the
                ' header drawing below uses it.
                g = Graphics.FromImage(picture.Image)
            End If
            If _headerHeight > 0 Then
                If bounds.Width > 0 Then
                    ' Column headers need a positive width and row headers a positive height, so a
                    ' range with no rows still updates its column labels.
                    DrawColumnHeaders(g, cell.Column, cell.Column + GetRangeWidth(cell) - 1, selected)
                End If
            End If
            If _marginWidth > 0 Then
                If bounds.Height > 0 Then
                    DrawRowHeaders(g, GetRangeRow(cell), cell.Row + GetRangeLength(cell) - 1, scrollRow, selected)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Draws one stand-alone row-number box at the given top, filled and outlined, with the
        ''' one-based number centred by the same format and the same 2-pixel widening as
        ''' DrawRowHeaders. A height of 0 draws nothing.
        ''' </summary>
        Public Sub DrawHeaderCell(ByRef g As Graphics, ByVal row As Integer, ByVal top As Integer, ByVal width As Integer, ByVal height As Integer)
            Dim bounds As Rectangle

            If height = 0 Then
                Return
            End If
            bounds = New Rectangle(0, top, width, height)
            Using fill As New SolidBrush(_backColor), border As New Pen(_lineColor)
                g.FillRectangle(fill, bounds)
                g.DrawRectangle(border, bounds)
            End Using
            bounds = New Rectangle(-2, top, width + 4, height)
            g.DrawString(DirectCast(FormatNumber(row + 1), String), _headerFont, Brushes.Black, CType(bounds, RectangleF), Reporting.Separators.RowNumberFormat)
        End Sub

        ''' <summary>
        ''' Rebuilds the row key lookup from a DataRow array, converting one column of each row
        ''' (named from the string table) to an integer key. Nothing or an empty array leaves
        ''' _rowKeys Nothing and the index empty. A duplicate key makes Hashtable.Add throw; the
        ''' exception is logged, leaving the index partial and the remaining array entries at 0.
        ''' </summary>
        Friend Sub LoadRowKeys(ByVal rows() As DataRow)
            Dim i As Integer

            Try
                _rowKeys = Nothing
                _rowKeyIndex = New Hashtable
                If rows Is Nothing Then
                    Return
                End If
                If rows.Length = 0 Then
                    Return
                End If
                _rowKeys = New Integer(rows.Length - 1) {}
                For i = 0 To rows.Length - 1
                    _rowKeys(i) = ToInt(rows(i)(Resources2.StringTable.GetString(3194)))
                    _rowKeyIndex.Add(_rowKeys(i), i)
                Next
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(3214), "")
            End Try
        End Sub

        Public ReadOnly Property RowKeyCount As Integer
            Get
                If _rowKeys Is Nothing Then
                    Return 0
                End If
                Return _rowKeys.Length
            End Get
        End Property

        ''' <summary>
        ''' Position of a key in the loaded rows, or -1 when the key is unknown.
        ''' </summary>
        Public ReadOnly Property GetRowOrdinal(ByVal key As Integer) As Integer
            Get
                If _rowKeyIndex Is Nothing Then
                    Return -1
                End If
                If Not _rowKeyIndex.ContainsKey(key) Then
                    Return -1
                End If
                Return CInt(_rowKeyIndex(key))
            End Get
        End Property

        ''' <summary>
        ''' Keeps only columns with positive width and numbers them compactly. Widths {0, 40, 0, 25}
        ''' give _columnKeys {1, 3}, map column 1 to 0 and column 3 to 1, and make ColumnKeyCount 2.
        ''' If no width is positive, _columnKeys stays Nothing.
        ''' </summary>
        Friend Sub LoadColumnKeys(ByVal widths() As Integer)
            Dim count, column As Integer

            Try
                _columnKeys = Nothing
                _columnKeyIndex = New Hashtable
                If widths Is Nothing Then
                    Return
                End If
                If widths.Length = 0 Then
                    Return
                End If
                count = 0
                For column = 0 To widths.Length - 1
                    If widths(column) > 0 Then
                        ' The array grows by one element for each kept column, and Preserve keeps
                        ' the entries already set.
                        ReDim Preserve _columnKeys(count)
                        _columnKeys(count) = column
                        _columnKeyIndex.Add(column, count)
                        count = count + 1
                    End If
                Next
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(3268), "")
            End Try
        End Sub

        Public ReadOnly Property ColumnKeyCount As Integer
            Get
                If _columnKeys Is Nothing Then
                    Return 0
                End If
                Return _columnKeys.Length
            End Get
        End Property

        ''' <summary>
        ''' Compact position of a column number among the positive-width columns, or -1 for hidden,
        ''' zero-width or unknown columns.
        ''' </summary>
        Public ReadOnly Property GetColumnOrdinal(ByVal key As Integer) As Integer
            Get
                If _columnKeyIndex Is Nothing Then
                    Return -1
                End If
                If Not _columnKeyIndex.ContainsKey(key) Then
                    Return -1
                End If
                Return ToInt(_columnKeyIndex(key))
            End Get
        End Property

        Friend Shared Function MakeColor(ByVal red As Integer, ByVal green As Integer, ByVal blue As Integer) As Color
            Return Color.FromArgb(red, green, blue)
        End Function

        ''' <summary>
        ''' Returns its argument unchanged.
        ''' </summary>
        Friend Shared Function CopyValue(ByVal value As Object) As Object
            Return value
        End Function

        ''' <summary>
        ''' This and the helpers below cast Object arguments to their concrete types with
        ''' DirectCast; an argument of another type throws InvalidCastException.
        ''' </summary>
        Friend Shared Function CountOf(ByVal table As Object) As Integer
            Return DirectCast(table, Hashtable).Count
        End Function

        Friend Shared Function HasKey(ByVal table As Object, ByVal key As Object) As Boolean
            Return DirectCast(table, Hashtable).ContainsKey(key)
        End Function

        Friend Shared Function ToInt(ByVal value As Object) As Integer
            Return CInt(value)
        End Function

        Friend Shared Function GetItem(ByVal table As Object, ByVal key As Object) As Object
            Return DirectCast(table, Hashtable)(key)
        End Function

        Friend Shared Sub CopyKeys(ByVal keys As Object, ByVal target As Object, ByVal index As Integer)
            DirectCast(keys, ICollection).CopyTo(DirectCast(target, Array), index)
        End Sub

        ''' <summary>
        ''' The subtraction is resolved at run time on the two boxed values, which is how
        ''' GetColumnSpan subtracts late-bound property results.
        ''' </summary>
        Friend Shared Function SubtractValues(ByVal value1 As Object, ByVal value2 As Object) As Object
            Return value1 - value2
        End Function

        Friend Shared Function GetRangeLength(ByVal cell As Object) As Integer
            Return DirectCast(cell, Grid.TableCell).RowSpan
        End Function

        Friend Shared Function GetRangeRow(ByVal cell As Object) As Integer
            Return DirectCast(cell, Grid.TableCell).Row
        End Function

        Friend Shared Function GetRangeColumn(ByVal cell As Object) As Integer
            Return DirectCast(cell, Grid.TableCell).Column
        End Function

        Friend Shared Function GetImageWidth(ByVal picture As Object) As Integer
            Return DirectCast(picture, Image).Width
        End Function

        Friend Shared Function GetBitmapPixel(ByVal picture As Object, ByVal x As Integer, ByVal y As Integer) As Color
            Return DirectCast(picture, Bitmap).GetPixel(x, y)
        End Function

        ''' <summary>
        ''' Applies the same InvertColor conversion used by the other bands.
        ''' </summary>
        Friend Shared Function Darken(ByVal value As Color) As Color
            Return Converters.ValueConverter.InvertColor(value)
        End Function

        Friend Shared Function GetImageHeight(ByVal picture As Object) As Integer
            Return DirectCast(picture, Image).Height
        End Function

        Friend Shared Sub SetBitmapPixel(ByVal picture As Object, ByVal x As Integer, ByVal y As Integer, ByVal value As Color)
            DirectCast(picture, Bitmap).SetPixel(x, y, value)
        End Sub

        Friend Shared Sub FillGraphicsRect(ByVal g As Object, ByVal brush As Object, ByVal rect As Rectangle)
            DirectCast(g, Graphics).FillRectangle(DirectCast(brush, Brush), rect)
        End Sub

        ''' <summary>
        ''' Returns the shared system brush, so callers use it without creating or disposing their
        ''' own.
        ''' </summary>
        Friend Shared Function GetTextBrush() As Object
            Return Brushes.Black
        End Function

        Friend Shared Sub DrawGraphicsLine(ByVal g As Object, ByVal pen As Object, ByVal x1 As Integer, ByVal y1 As Integer, ByVal x2 As Integer, ByVal y2 As Integer)
            DirectCast(g, Graphics).DrawLine(DirectCast(pen, Pen), x1, y1, x2, y2)
        End Sub

        Friend Shared Function FormatLabel(ByVal column As Integer) As Object
            Return SheetUtils.ColumnNames2.ToColumnName(column)
        End Function

        ''' <summary>
        ''' Relies on the implicit widening conversion from Rectangle to RectangleF.
        ''' </summary>
        Friend Shared Function ToRectangleF(ByVal rect As Rectangle) As RectangleF
            Return rect
        End Function

        ''' <summary>
        ''' Routes through the given renderer's GetRangeBounds, so PaintSheet gets the same
        ''' rectangle that GetRangeBounds computes.
        ''' </summary>
        Friend Shared Function GetCellRectangle(ByVal renderer As Object, ByVal cell As Object) As Rectangle
            Return DirectCast(renderer, SheetRenderer).GetRangeBounds(DirectCast(cell, Grid.TableCell))
        End Function

        Friend Shared Sub SetCellRectangle(ByVal cell As Object, ByVal rect As Rectangle)
            DirectCast(cell, Grid.TableCell).Bounds = rect
        End Sub

        Friend Shared Function GetPictureImage(ByVal picture As Object) As Object
            Return DirectCast(picture, PictureBox).Image
        End Function

        Friend Shared Sub SetPictureImage(ByVal picture As Object, ByVal value As Object)
            DirectCast(picture, PictureBox).Image = DirectCast(value, Image)
        End Sub

        Friend Shared Function GetRangeWidth(ByVal cell As Object) As Integer
            Return DirectCast(cell, Grid.TableCell).ColumnSpan
        End Function

        Friend Shared Function FormatNumber(ByVal value As Integer) As Object
            Return CStr(value)
        End Function

    End Class
End Namespace
