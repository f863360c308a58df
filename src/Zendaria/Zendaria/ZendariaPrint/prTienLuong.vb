Namespace Zendaria.Zendaria.ZendariaPrint
    ''' <summary>
    ''' The salary report: the grid's table laid out on pages of CurrentPrintOptions. Rows 0 to 2 of
    ''' the table are the title, rows 3 and 4 the column headings and rows from 5 on the data; cells
    ''' are read by ordinal and through TableCell.Load, as the grid reads them. One page routine
    ''' draws into any Graphics in hundredths of an inch: a Bitmap for the preview (PageImage), the
    ''' printer for ApplySettings. The preview and its viewer bind to the members below by name.
    ''' </summary>
    Public Class prTienLuong
        Private Const TitleRowCount As Integer = 3
        Private Const FirstDataRow As Integer = 5
        Private Const MinRowHeight As Integer = 20
        Private Const MaxColumnWidth As Integer = 300

        Private ReadOnly _table As DataTable
        ''' <summary>Current page, 0-based.</summary>
        Public CurrentPage As Integer = 0
        ''' <summary>The page "print this page" prints, 0-based.</summary>
        Public PageToPrint As Integer = 0
        ''' <summary>Page header text (starts as CurrentPrintOptions.HeaderText; page setup sets both).</summary>
        Public txt_Month As New TextBox
        ''' <summary>Page footer text (starts as CurrentPrintOptions.FooterText; page setup sets both).</summary>
        Public txt_Year As New TextBox

        ' The layout below is worked out again whenever the page geometry or the table changes.
        Private _layoutKey As String = Nothing
        Private _columns As Integer()
        Private _widths As Integer()
        Private _headings As String(,)
        Private _headingHeights As Integer()
        Private _rowHeights As New Dictionary(Of Integer, Integer)
        Private _pages As New List(Of Integer())

        ''' <summary>
        ''' Takes the table as it is (Nothing or no columns gives one blank page) and never changes it.
        ''' </summary>
        Public Sub New(ByVal table As DataTable)
            _table = table
            txt_Month.Text = AppCore.AppState.CurrentPrintOptions.HeaderText
            txt_Year.Text = AppCore.AppState.CurrentPrintOptions.FooterText
        End Sub

        ''' <summary>Page count.</summary>
        Public ReadOnly Property PageCount() As Integer
            Get
                Layout()
                Return _pages.Count
            End Get
        End Property

        ''' <summary>Number of table columns the report prints.</summary>
        Public ReadOnly Property ColumnCount() As Integer
            Get
                Layout()
                Return _columns.Length
            End Get
        End Property

        ''' <summary>
        ''' The page (CurrentPage when none is given) as an image of
        ''' CurrentPrintOptions.GetPageSize(), one pixel per hundredth of an inch.
        ''' </summary>
        Public Function PageImage(Optional ByVal page As Integer = -1) As Image
            If page < 0 Then page = CurrentPage
            Dim size As Size = AppCore.AppState.CurrentPrintOptions.GetPageSize()
            Dim bmp As New Bitmap(size.Width, size.Height)
            bmp.SetResolution(100, 100)
            Using g As Graphics = Graphics.FromImage(bmp)
                g.Clear(Color.White)
                DrawPage(g, page)
            End Using
            Return bmp
        End Function

        ''' <summary>
        ''' Prints through the printer, copies and collation of CurrentPrintOptions, on its paper and
        ''' orientation, the pages its PrintRange names: the page PageToPrint (current page, which Mono
        ''' carries as Selection), all pages, or FromPage to ToPage (0-based).
        ''' </summary>
        Public Sub ApplySettings()
            Dim options As Printing.PageLayout = AppCore.AppState.CurrentPrintOptions
            Dim first As Integer = 0
            Dim last As Integer = PageCount - 1
            Select Case options.PrintRange
                Case System.Drawing.Printing.PrintRange.CurrentPage, System.Drawing.Printing.PrintRange.Selection
                    first = PageToPrint
                    last = PageToPrint
                Case System.Drawing.Printing.PrintRange.SomePages
                    first = Math.Max(options.FromPage, 0)
                    last = Math.Min(options.ToPage, PageCount - 1)
            End Select
            If first > last Then Exit Sub
            Dim nextPage As Integer = first
            Using doc As New System.Drawing.Printing.PrintDocument
                doc.PrinterSettings = options.BuildPrinterSettings()
                doc.DefaultPageSettings.Landscape = options.IsLandscape()
                doc.DefaultPageSettings.PaperSize = AppCore.AppState.CurrentPaperSize
                AddHandler doc.PrintPage, Sub(sender As Object, e As System.Drawing.Printing.PrintPageEventArgs)
                                              ' Hundredths of an inch, as points scaled by 0.72: Mono's printer
                                              ' places text in points whatever the page unit, so this is the
                                              ' setting where text and lines agree (and the same on Windows).
                                              e.Graphics.PageUnit = GraphicsUnit.Point
                                              e.Graphics.ScaleTransform(0.72F, 0.72F)
                                              DrawPage(e.Graphics, nextPage)
                                              nextPage += 1
                                              e.HasMorePages = nextPage <= last
                                          End Sub
                doc.Print()
            End Using
        End Sub

        ''' <summary>
        ''' Draws one page: page header, title block (first page), column headings, the page's rows,
        ''' closing block (last page), page footer and, when Separators.ShowMarginGrids is set, the
        ''' margin guides.
        ''' </summary>
        Private Sub DrawPage(ByVal g As Graphics, ByVal page As Integer)
            Dim options As Printing.PageLayout = AppCore.AppState.CurrentPrintOptions
            Layout()
            If page < 0 OrElse page >= _pages.Count Then Exit Sub
            Dim r As Rectangle = options.GetPrintRectangle()
            Dim pageSize As Size = options.GetPageSize()
            options.TotalPages = _pages.Count

            Dim header As New cPageHeader
            header.Sections = txt_Month.Text
            header.Rectangle = New Rectangle(r.Left, CInt(options.HeaderEdge()), r.Width, 20)
            header.DrawSections(g, page + 1)

            Dim y As Integer = r.Top
            If page = 0 Then
                Dim title As cReportHeader = TitleBlock(r)
                title.PaintCells(g, page + 1)
                y += title.Height
            End If

            y += DrawHeadings(g, r.Left, y)

            Dim rowIndex As Integer
            For rowIndex = _pages(page)(0) To _pages(page)(1) - 1
                If _rowHeights.ContainsKey(rowIndex) Then
                    DrawRow(g, _table.Rows(rowIndex), r.Left, y, _rowHeights(rowIndex))
                    y += _rowHeights(rowIndex)
                End If
            Next

            If page = _pages.Count - 1 Then
                Dim closing As EtaPrint.cReportFooter = ClosingBlock(g, r.Left, y, r.Width)
                closing.DrawCells(g, y)
            End If

            Dim footer As New EtaPrint.cPageFooter
            footer.Sections = txt_Year.Text
            footer.Rectangle = New Rectangle(r.Left, CInt(pageSize.Height - options.GetFooterMargin() - 20), r.Width, 20)
            footer.DrawFooter(g, page + 1)

            If Reporting.Separators.ShowMarginGrids Then
                options.BuildPrintFields()
                Using guide As New Pen(Color.Blue)
                    guide.DashStyle = Drawing2D.DashStyle.Dash
                    For Each field As Rectangle In options.PrintFields.Values
                        If field.Width > field.Height Then
                            g.DrawLine(guide, field.Left, field.Top + 1, field.Right, field.Top + 1)
                        Else
                            g.DrawLine(guide, field.Left + 1, field.Top, field.Left + 1, field.Bottom)
                        End If
                    Next
                End Using
            End If
        End Sub

        ''' <summary>
        ''' Works out the printed columns, their widths, the heading cells and the pages, unless the
        ''' page geometry and the table are as they were at the last call.
        ''' </summary>
        Private Sub Layout()
            Dim options As Printing.PageLayout = AppCore.AppState.CurrentPrintOptions
            Dim r As Rectangle = options.GetPrintRectangle()
            Dim key As String = r.ToString() & options.IsLandscape() & RowCount() & ColumnTotal()
            If key = _layoutKey Then Exit Sub

            Using bmp As New Bitmap(1, 1)
                bmp.SetResolution(100, 100)
                Using g As Graphics = Graphics.FromImage(bmp)
                    ChooseColumns()
                    MeasureColumns(g, r.Width)
                    MeasureHeadings(g)
                    Paginate(g, r)
                End Using
            End Using
            _layoutKey = key
        End Sub

        Private Function RowCount() As Integer
            If _table Is Nothing Then Return 0
            Return _table.Rows.Count
        End Function

        Private Function ColumnTotal() As Integer
            If _table Is Nothing Then Return 0
            Return _table.Columns.Count
        End Function

        ''' <summary>The text a cell shows: the value TableCell.Load reads from what the table holds.</summary>
        Private Function CellText(ByVal rowIndex As Integer, ByVal column As Integer) As String
            Dim row As DataRow = _table.Rows(rowIndex)
            If row.RowState = DataRowState.Deleted Then Return ""
            Dim cell As New Grid.TableCell(-1, -1, 0, 0)
            cell.Load(1, 1, Converters.ValueConverter.ToText(row(column), ""))
            Return Converters.ValueConverter.ToText(cell.Value, "")
        End Function

        ''' <summary>
        ''' The columns that have a heading in rows 3 or 4; every column when none has one.
        ''' </summary>
        Private Sub ChooseColumns()
            Dim chosen As New List(Of Integer)
            Dim c As Integer
            For c = 0 To ColumnTotal() - 1
                If HeadingText(3, c) <> "" OrElse HeadingText(4, c) <> "" Then chosen.Add(c)
            Next
            If chosen.Count = 0 Then
                For c = 0 To ColumnTotal() - 1
                    chosen.Add(c)
                Next
            End If
            _columns = chosen.ToArray()
        End Sub

        Private Function HeadingText(ByVal rowIndex As Integer, ByVal column As Integer) As String
            If rowIndex >= RowCount() Then Return ""
            Return CellText(rowIndex, column)
        End Function

        ''' <summary>
        ''' Each column gets the width of its widest single-line text (its own headings and its data,
        ''' at most MaxColumnWidth), then all widths are scaled to fill the print width.
        ''' </summary>
        Private Sub MeasureColumns(ByVal g As Graphics, ByVal printWidth As Integer)
            Dim natural(_columns.Length - 1) As Double
            Dim total As Double = 0
            Dim k, rowIndex As Integer
            For k = 0 To _columns.Length - 1
                Dim widest As Double = MinRowHeight
                For rowIndex = TitleRowCount To RowCount() - 1
                    ' A group caption spans several columns, so it does not widen its first one.
                    If rowIndex = 3 AndAlso HeadingText(4, _columns(k)) <> "" Then Continue For
                    Dim text As String = CellText(rowIndex, _columns(k))
                    If text <> "" Then
                        Dim font As Font = If(rowIndex < FirstDataRow, Reporting.Separators.HeaderFont, Converters.ValueConverter.ToFont(""))
                        widest = Math.Max(widest, g.MeasureString(text, font).Width + 6)
                    End If
                Next
                natural(k) = Math.Min(widest, MaxColumnWidth)
                total += natural(k)
            Next
            ReDim _widths(_columns.Length - 1)
            Dim used As Integer = 0
            For k = 0 To _columns.Length - 1
                _widths(k) = CInt(Math.Floor(natural(k) * Math.Max(printWidth, 0) / total))
                used += _widths(k)
            Next
            ' The rounding remainder goes to the last column, so the grid ends at the right margin.
            If _columns.Length > 0 Then _widths(_columns.Length - 1) += Math.Max(printWidth, 0) - used
        End Sub

        ''' <summary>
        ''' Builds the heading cells as cGroupHeader takes them ("text" CellPartSeparator "rowSpan;colSpan"). A
        ''' row-3 text with nothing under it spans both rows; a row-3 text with row-4 texts under it
        ''' spans its column and the following columns that have only a row-4 text.
        ''' </summary>
        Private Sub MeasureHeadings(ByVal g As Graphics)
            Dim rowsUsed As Integer = 0
            If RowCount() > 3 Then rowsUsed = If(RowCount() > 4, 2, 1)
            ReDim _headings(1, Math.Max(_columns.Length - 1, 0))
            Dim spans(1, Math.Max(_columns.Length - 1, 0)) As Integer
            Dim heights(1) As Integer
            Dim k, j As Integer
            For k = 0 To _columns.Length - 1
                _headings(0, k) = ""
                _headings(1, k) = ""
            Next
            If rowsUsed = 0 OrElse _columns.Length = 0 Then
                _headingHeights = New Integer() {}
                Exit Sub
            End If
            Dim covered(_columns.Length - 1) As Boolean
            For k = 0 To _columns.Length - 1
                Dim top As String = HeadingText(3, _columns(k))
                Dim bottom As String = HeadingText(4, _columns(k))
                If top <> "" AndAlso bottom <> "" Then
                    Dim colSpan As Integer = 1
                    Do While k + colSpan < _columns.Length AndAlso HeadingText(3, _columns(k + colSpan)) = "" AndAlso HeadingText(4, _columns(k + colSpan)) <> ""
                        covered(k + colSpan) = True
                        colSpan += 1
                    Loop
                    SetHeading(0, k, top, 1, colSpan, spans)
                    SetHeading(1, k, bottom, 1, 1, spans)
                ElseIf top <> "" OrElse (bottom <> "" AndAlso Not covered(k)) Then
                    SetHeading(0, k, If(top <> "", top, bottom), rowsUsed, 1, spans)
                ElseIf bottom <> "" Then
                    SetHeading(1, k, bottom, 1, 1, spans)
                End If
            Next
            ' Each heading row is as high as its tallest one-row text at its span width; a text that
            ' spans both rows makes the second row taller when it needs more room.
            heights(0) = MinRowHeight
            heights(1) = If(rowsUsed = 2, MinRowHeight, 0)
            For j = 0 To rowsUsed - 1
                For k = 0 To _columns.Length - 1
                    If _headings(j, k) <> "" AndAlso spans(j, k) = 1 Then
                        heights(j) = Math.Max(heights(j), TextHeight(g, HeadingCaption(j, k), Reporting.Separators.HeaderFont, SpanWidth(k, HeadingColSpan(j, k))))
                    End If
                Next
            Next
            For k = 0 To _columns.Length - 1
                If rowsUsed = 2 AndAlso _headings(0, k) <> "" AndAlso spans(0, k) = 2 Then
                    heights(1) = Math.Max(heights(1), TextHeight(g, HeadingCaption(0, k), Reporting.Separators.HeaderFont, _widths(k)) - heights(0))
                End If
            Next
            _headingHeights = If(rowsUsed = 2, heights, New Integer() {heights(0)})
        End Sub

        Private Sub SetHeading(ByVal headingRow As Integer, ByVal k As Integer, ByVal text As String, ByVal rowSpan As Integer, ByVal colSpan As Integer, ByVal spans As Integer(,))
            _headings(headingRow, k) = text & Reporting.Separators.CellPartSeparator & rowSpan & ";" & colSpan
            spans(headingRow, k) = rowSpan
        End Sub

        Private Function HeadingCaption(ByVal headingRow As Integer, ByVal k As Integer) As String
            Return Split(_headings(headingRow, k), Reporting.Separators.CellPartSeparator)(0)
        End Function

        Private Function HeadingColSpan(ByVal headingRow As Integer, ByVal k As Integer) As Integer
            Return CInt(Split(Split(_headings(headingRow, k), Reporting.Separators.CellPartSeparator)(1), ";")(1))
        End Function

        Private Function SpanWidth(ByVal k As Integer, ByVal colSpan As Integer) As Integer
            Dim w As Integer = 0
            Dim i As Integer
            For i = k To Math.Min(k + colSpan, _columns.Length) - 1
                w += _widths(i)
            Next
            Return w
        End Function

        Private Function TextHeight(ByVal g As Graphics, ByVal text As String, ByVal font As Font, ByVal width As Integer) As Integer
            Return CInt(Math.Ceiling(g.MeasureString(text, font, Math.Max(width - 4, 1)).Height)) + 4
        End Function

        ''' <summary>
        ''' Puts rows on pages until each page's print rectangle is full; the first page also holds
        ''' the title block, every page the headings, and the last page the closing block.
        ''' </summary>
        Private Sub Paginate(ByVal g As Graphics, ByVal r As Rectangle)
            _rowHeights.Clear()
            _pages.Clear()
            Dim headingHeight As Integer = 0
            Dim h As Integer
            For Each h In _headingHeights
                headingHeight += h
            Next
            Dim y As Integer = r.Top + TitleBlock(r, g).Height + headingHeight
            Dim start As Integer = FirstDataRow
            Dim rowIndex As Integer
            For rowIndex = FirstDataRow To RowCount() - 1
                If _table.Rows(rowIndex).RowState = DataRowState.Deleted Then Continue For
                h = RowHeight(g, rowIndex)
                _rowHeights(rowIndex) = h
                If y + h > r.Bottom AndAlso rowIndex > start Then
                    _pages.Add(New Integer() {start, rowIndex})
                    start = rowIndex
                    y = r.Top + headingHeight
                End If
                y += h
            Next
            Dim lastRow As Integer = Math.Max(RowCount(), FirstDataRow)
            ' The closing block goes on a page of its own when it does not fit under the last rows.
            If y + ClosingBlock(g, r.Left, y, r.Width).Height > r.Bottom AndAlso lastRow > start Then
                _pages.Add(New Integer() {start, lastRow})
                start = lastRow
            End If
            _pages.Add(New Integer() {start, lastRow})
        End Sub

        Private Function RowHeight(ByVal g As Graphics, ByVal rowIndex As Integer) As Integer
            Dim h As Integer = MinRowHeight
            Dim k As Integer
            For k = 0 To _columns.Length - 1
                Dim cell As New Grid.TableCell(-1, -1, 0, 0)
                cell.Load(1, 1, Converters.ValueConverter.ToText(_table.Rows(rowIndex)(_columns(k)), ""))
                Dim text As String = Converters.ValueConverter.ToText(cell.Value, "")
                If text <> "" Then h = Math.Max(h, TextHeight(g, text, cell.Font, _widths(k)))
            Next
            Return h
        End Function

        Private Sub DrawRow(ByVal g As Graphics, ByVal row As DataRow, ByVal x As Integer, ByVal y As Integer, ByVal height As Integer)
            Dim k As Integer
            For k = 0 To _columns.Length - 1
                Dim bounds As New Rectangle(x, y, _widths(k), height)
                g.DrawRectangle(Pens.Black, bounds)
                Dim cell As New Grid.TableCell(-1, -1, 0, 0)
                cell.Load(1, 1, Converters.ValueConverter.ToText(row(_columns(k)), ""))
                Dim text As String = Converters.ValueConverter.ToText(cell.Value, "")
                If text <> "" Then
                    g.DrawString(text, cell.Font, Brushes.Black, New RectangleF(bounds.Left + 2, bounds.Top + 2, bounds.Width - 4, bounds.Height - 4), cell.Format)
                End If
                x += _widths(k)
            Next
        End Sub

        ''' <summary>Draws the column headings from y and gives their height.</summary>
        Private Function DrawHeadings(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer) As Integer
            If _headingHeights.Length = 0 Then Return 0
            Dim names(_columns.Length - 1) As String
            Dim k, j As Integer
            For k = 0 To _columns.Length - 1
                names(k) = "c" & k
            Next
            Dim headings As New cGroupHeader
            headings.CreateData(names)
            Dim height As Integer = 0
            For j = 0 To _headingHeights.Length - 1
                Dim values(_columns.Length + 2) As Object
                values(0) = j
                values(1) = 0
                values(2) = _headingHeights(j)
                For k = 0 To _columns.Length - 1
                    values(k + 3) = _headings(j, k)
                Next
                headings.RowAdd(values)
                height += _headingHeights(j)
            Next
            headings.Top = y
            headings._columnWidths = _widths
            headings.InitCellsRectangle()
            headings.Draw(g, 0)
            Return height
        End Function

        ''' <summary>
        ''' The title block: one line for each non-empty cell of rows 0 to 2, in order. With a
        ''' measuring Graphics it is painted there so that its Height is known.
        ''' </summary>
        Private Function TitleBlock(ByVal r As Rectangle, Optional ByVal measure As Graphics = Nothing) As cReportHeader
            Dim title As New cReportHeader
            title.Rectangle = New Rectangle(r.Left, r.Top, r.Width, 0)
            If title.CreateData(New String() {"Text"}) Then
                Dim rowIndex, c As Integer
                Dim order As Integer = 0
                For rowIndex = 0 To Math.Min(TitleRowCount, RowCount()) - 1
                    If _table.Rows(rowIndex).RowState = DataRowState.Deleted Then Continue For
                    For c = 0 To ColumnTotal() - 1
                        Dim text As String = Converters.ValueConverter.ToText(_table.Rows(rowIndex)(c), "")
                        If text <> "" Then
                            title.RowAdd(New Object() {order, 0, "", text})
                            order += 1
                        End If
                    Next
                Next
            End If
            If measure IsNot Nothing Then title.PaintCells(measure, 1)
            Return title
        End Function

        ''' <summary>
        ''' The closing block: the date of printing, right-aligned under the last rows. Its Height
        ''' is set to what it takes.
        ''' </summary>
        Private Function ClosingBlock(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer) As EtaPrint.cReportFooter
            Dim closing As New EtaPrint.cReportFooter
            Dim cell As New Grid.TableCell(-1, -1, 0, 0)
            cell.Load(1, 1, "")
            cell.Value = Converters.DateFormatter.ToDateText(Now)
            cell.Alignment = StringAlignment.Far
            closing.CreateData(New String() {"Text"})
            closing.RowAdd(New Object() {"0", "0", "", cell.Describe()})
            closing.Rectangle = New Rectangle(x, y + 10, width, Math.Max(TextHeight(g, CStr(cell.Value), cell.Font, width), MinRowHeight) + 10)
            Return closing
        End Function
    End Class
End Namespace
