' Paints the two-band column heading of a report grid from two rows selected out of the panel's
' data table, onto a Graphics surface passed in by the caller. The code first measures the heading
' texts to size an upper band and a lower band. It then walks left to right from TotalWidth,
' drawing each visible column and advancing a running x coordinate. Single columns get one cell
' the height of both bands, while the lead, group, summary and tail runs get one label per column
' in the lower band and one shared label across the run in the upper band. Afterwards both bands
' go to the shared painter, the strip at the top of the canvas is filled, and the caller's row
' position moves below the heading.
Imports Grid
Imports Reporting
Imports Resources2
Imports Spreadsheet.Rendering

Namespace App.Grid
    Partial Class ReportPanel
        Inherits UserControl

        ''' <summary>
        ''' Draws the heading starting at vertical position rowTop and, because rowTop is ByRef,
        ''' hands it back advanced by the combined band height so the caller can paint the next rows
        ''' below. Widths come from _columnWidths2: only columns whose index is at least ColumnCount
        ''' are drawn, and a width of zero skips a column entirely.
        ''' </summary>
        Private Sub PaintHeadingRows(ByRef e As Graphics, ByRef rowTop As Integer)
            Dim spanWidth, x As Integer
            Dim rows() As DataRow
            Dim cell As TableCell
            Dim rect As Rectangle
            Dim cellHeight, topHeight, bottomHeight As Integer
            Dim cellText As String
            Dim col, tallest, cellCol, dataCol, leadCol, groupCol, summaryCol, tailCol As Integer
            Dim textSize As SizeF

            ' The filter and sort expressions come from the string table; the first row of the
            ' result holds the upper-band texts and the second row the lower-band texts.
            rows = _dataTable.Select(StringTable.GetString(85032), StringTable.GetString(85054))
            ' Nothing is painted and rowTop is left unchanged when the selection yields no rows.
            If rows Is Nothing Then Exit Sub
            If rows.Length = 0 Then Exit Sub
            ' One TableCell is reused for every text: each raw value is loaded into it and read
            ' back through Value, so what is measured and drawn is the cell's converted value
            ' rather than the raw column text.
            cell = New TableCell(-1, -1, 0, 0)

            topHeight = 0
            bottomHeight = 0
            ' This pass only sizes the bands and draws nothing, because every cell rectangle drawn
            ' later depends on the final topHeight and bottomHeight.
            For col = 0 To TailThirdColumn
                With rows(0)
                    cellText = Converters.ValueConverter.ToText(.Item(col), "")
                    cell.Load(1, 1, cellText)
                    cellText = CStr(cell.Value())
                    If cellText <> "" Then
                        spanWidth = 0
                        ' Only the first column of each run adds to the upper band's height,
                        ' measured at the run's total width, since that label is later drawn
                        ' across the whole run. For example, lead widths 40, 30, 0, 20, 0 and 10
                        ' give a span of 100 pixels for wrapping the lead label. Other row 0
                        ' columns are not measured in this pass.
                        Select Case col
                            Case LeadColumn
                                spanWidth = _columnWidths2(LeadColumn) + _columnWidths2(SecondColumn) + _columnWidths2(ThirdColumn) + _columnWidths2(FourthColumn) + _columnWidths2(FifthColumn) + _columnWidths2(SixthColumn)
                            Case GroupStartColumn
                                spanWidth = _columnWidths2(GroupStartColumn) + _columnWidths2(GroupSecondColumn) + _columnWidths2(GroupThirdColumn) + _columnWidths2(GroupFourthColumn)
                            Case SummaryStartColumn
                                spanWidth = _columnWidths2(SummaryStartColumn) + _columnWidths2(SummarySecondColumn) + _columnWidths2(SummaryThirdColumn) + _columnWidths2(SummaryFourthColumn)
                            Case TailStartColumn
                                spanWidth = _columnWidths2(TailStartColumn) + _columnWidths2(TailSecondColumn) + _columnWidths2(TailThirdColumn)
                        End Select
                        If spanWidth > 0 Then
                            textSize = e.MeasureString(cellText, GridFont, New SizeF(spanWidth, 100), Separators.MiddleCenterFormat)
                            cellHeight = CInt(textSize.Height)
                            If cellHeight > topHeight Then topHeight = cellHeight
                        End If
                    End If
                End With
                ' Lower-band texts are measured at each column's own width, so a long label in a
                ' narrow column wraps and raises bottomHeight for the whole band.
                With rows(1)
                    cellText = Converters.ValueConverter.ToText(.Item(col), "")
                    cell.Load(1, 1, cellText)
                    cellText = CStr(cell.Value())
                    If cellText <> "" Then
                        cellHeight = CInt(e.MeasureString(cellText, GridFont, New SizeF(_columnWidths2(col), 100), Separators.MiddleCenterFormat).Height)
                        If cellHeight > bottomHeight Then bottomHeight = cellHeight
                    End If
                End With
            Next
            ' Both bands are at least LineHeight tall, even when every text is empty.
            If topHeight < LineHeight Then topHeight = LineHeight
            If bottomHeight < LineHeight Then bottomHeight = LineHeight

            With rows(0)
                cellHeight = CInt(.Item(StringTable.GetString(85074)))
                tallest = 0
                For cellCol = 0 To TailThirdColumn
                    cellText = Converters.ValueConverter.ToText(.Item(cellCol), "")
                    cell.Load(1, 1, cellText)
                    cellText = CStr(cell.Value())
                    If cellText <> "" Then
                        textSize = e.MeasureString(cellText, GridFont, New SizeF(_columnWidths2(cellCol), 100), Separators.MiddleCenterFormat)
                        cellHeight = CInt(textSize.Height)
                        If cellHeight > tallest Then tallest = cellHeight
                    End If
                Next
                cellHeight = tallest
                If cellHeight < LineHeight Then cellHeight = LineHeight
                ' Drawing starts at TotalWidth and moves right; x is the left edge of the next
                ' cell, and each drawn cell adds its width to it.
                x = TotalWidth
                cellHeight = topHeight + bottomHeight
                ' Columns drawn here take the full height of both bands and show the row 0 text.
                For dataCol = 0 To RowLimit
                    If dataCol >= ColumnCount Then
                        If _columnWidths2(dataCol) > 0 Then
                            cellText = Converters.ValueConverter.ToText(.Item(dataCol), "")
                            cell.Load(1, 1, cellText)
                            cellText = CStr(cell.Value())
                            ' The text rectangle starts one pixel lower and is one pixel shorter
                            ' than the cell, keeping the text off the top border. The full-height
                            ' rectangle after it only positions the right-hand border line, which
                            ' is also the left edge of the next cell.
                            rect = New Rectangle(x, rowTop + 1, _columnWidths2(dataCol), cellHeight - 1)
                            e.DrawString(cellText, GridFont, Brushes.Black, rect, Separators.MiddleCenterFormat)
                            rect = New Rectangle(x, rowTop, _columnWidths2(dataCol), cellHeight)
                            e.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)
                            x += rect.Width
                        End If
                    End If
                Next
            End With

            ' Lead run: each visible column gets its row 1 label in the lower band, starting
            ' topHeight below rowTop, and spanWidth collects the widths actually drawn.
            cellHeight = bottomHeight
            spanWidth = 0
            For leadCol = LeadColumn To SixthColumn
                If leadCol >= ColumnCount Then
                    If _columnWidths2(leadCol) > 0 Then
                        spanWidth += _columnWidths2(leadCol)
                        cellText = Converters.ValueConverter.ToText(rows(1)(leadCol), "")
                        cell.Load(1, 1, cellText)
                        cellText = CStr(cell.Value())
                        rect = New Rectangle(x, rowTop + topHeight + 1, _columnWidths2(leadCol), cellHeight - 1)
                        e.DrawString(cellText, GridFont, Brushes.Black, rect, Separators.MiddleCenterFormat)
                        rect = New Rectangle(x, rowTop + topHeight, _columnWidths2(leadCol), cellHeight)
                        e.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)
                        x += rect.Width
                    End If
                End If
            Next
            ' When any lead column was drawn, a horizontal line separates the two bands across the
            ' drawn run. The shared upper label is drawn only if LeadColumn itself is at or beyond
            ' ColumnCount. To draw it, x is stepped back by spanWidth to the run's left edge, the
            ' label is centered across the run, and x is restored. With drawn widths 40, 30 and 20
            ' from x = 200, x reaches 290, drops to 200 for the label and returns to 290.
            If spanWidth > 0 Then
                e.DrawLine(Pens.Black, x - spanWidth, rowTop + topHeight, x, rowTop + topHeight)
                If LeadColumn >= ColumnCount Then
                    cellHeight = topHeight
                    x -= spanWidth
                    cellText = Converters.ValueConverter.ToText(rows(0)(LeadColumn), "")
                    cell.Load(1, 1, cellText)
                    cellText = CStr(cell.Value())
                    rect = New Rectangle(x, rowTop + 1, spanWidth, cellHeight - 1)
                    e.DrawString(cellText, GridFont, Brushes.Black, rect, Separators.MiddleCenterFormat)
                    rect = New Rectangle(x, rowTop, spanWidth, cellHeight)
                    e.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)
                    x += spanWidth
                End If
            End If

            ' CurrentColumn and RangeStart are single full-height cells drawn from row 0, with the
            ' same one-pixel text inset as the columns drawn earlier.
            If _columnWidths2(CurrentColumn) > 0 Then
                If CurrentColumn >= ColumnCount Then
                    cellHeight = topHeight + bottomHeight
                    cellText = Converters.ValueConverter.ToText(rows(0)(CurrentColumn), "")
                    cell.Load(1, 1, cellText)
                    cellText = CStr(cell.Value())
                    rect = New Rectangle(x, rowTop + 1, _columnWidths2(CurrentColumn), cellHeight - 1)
                    e.DrawString(cellText, GridFont, Brushes.Black, rect, Separators.MiddleCenterFormat)
                    rect = New Rectangle(x, rowTop, _columnWidths2(CurrentColumn), cellHeight)
                    e.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)
                    x += _columnWidths2(CurrentColumn)
                End If
            End If

            If _columnWidths2(RangeStart) > 0 Then
                If RangeStart >= ColumnCount Then
                    cellHeight = topHeight + bottomHeight
                    cellText = Converters.ValueConverter.ToText(rows(0)(RangeStart), "")
                    cell.Load(1, 1, cellText)
                    cellText = CStr(cell.Value())
                    rect = New Rectangle(x, rowTop + 1, _columnWidths2(RangeStart), cellHeight - 1)
                    e.DrawString(cellText, GridFont, Brushes.Black, rect, Separators.MiddleCenterFormat)
                    rect = New Rectangle(x, rowTop, _columnWidths2(RangeStart), cellHeight)
                    e.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)
                    x += _columnWidths2(RangeStart)
                End If
            End If

            ' The group run repeats the lead run's steps. Here, though, the divider and shared
            ' label are gated on the width of GroupStartColumn alone rather than on spanWidth, so
            ' the check follows the start column and not the run's drawn width.
            cellHeight = bottomHeight
            spanWidth = 0
            For groupCol = GroupStartColumn To GroupFourthColumn
                If groupCol >= ColumnCount Then
                    If _columnWidths2(groupCol) > 0 Then
                        spanWidth += _columnWidths2(groupCol)
                        cellText = Converters.ValueConverter.ToText(rows(1)(groupCol), "")
                        cell.Load(1, 1, cellText)
                        cellText = CStr(cell.Value())
                        rect = New Rectangle(x, rowTop + topHeight + 1, _columnWidths2(groupCol), cellHeight - 1)
                        e.DrawString(cellText, GridFont, Brushes.Black, rect, Separators.MiddleCenterFormat)
                        rect = New Rectangle(x, rowTop + topHeight, _columnWidths2(groupCol), cellHeight)
                        e.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)
                        x += rect.Width
                    End If
                End If
            Next
            If _columnWidths2(GroupStartColumn) > 0 Then
                e.DrawLine(Pens.Black, x - spanWidth, rowTop + topHeight, x, rowTop + topHeight)
                If GroupStartColumn >= ColumnCount Then
                    cellHeight = topHeight
                    x -= spanWidth
                    cellText = Converters.ValueConverter.ToText(rows(0)(GroupStartColumn), "")
                    cell.Load(1, 1, cellText)
                    cellText = CStr(cell.Value())
                    rect = New Rectangle(x, rowTop + 1, spanWidth, cellHeight - 1)
                    e.DrawString(cellText, GridFont, Brushes.Black, rect, Separators.MiddleCenterFormat)
                    rect = New Rectangle(x, rowTop, spanWidth, cellHeight)
                    e.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)
                    x += spanWidth
                End If
            End If

            ' Summary run, drawn the same way as the group run and gated on the width of
            ' SummaryStartColumn.
            cellHeight = bottomHeight
            spanWidth = 0
            For summaryCol = SummaryStartColumn To SummaryFourthColumn
                If summaryCol >= ColumnCount Then
                    If _columnWidths2(summaryCol) > 0 Then
                        spanWidth += _columnWidths2(summaryCol)
                        cellText = Converters.ValueConverter.ToText(rows(1)(summaryCol), "")
                        cell.Load(1, 1, cellText)
                        cellText = CStr(cell.Value())
                        rect = New Rectangle(x, rowTop + topHeight + 1, _columnWidths2(summaryCol), cellHeight - 1)
                        e.DrawString(cellText, GridFont, Brushes.Black, rect, Separators.MiddleCenterFormat)
                        rect = New Rectangle(x, rowTop + topHeight, _columnWidths2(summaryCol), cellHeight)
                        e.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)
                        x += rect.Width
                    End If
                End If
            Next
            If _columnWidths2(SummaryStartColumn) > 0 Then
                e.DrawLine(Pens.Black, x - spanWidth, rowTop + topHeight, x, rowTop + topHeight)
                If SummaryStartColumn >= ColumnCount Then
                    cellHeight = topHeight
                    x -= spanWidth
                    cellText = Converters.ValueConverter.ToText(rows(0)(SummaryStartColumn), "")
                    cell.Load(1, 1, cellText)
                    cellText = CStr(cell.Value())
                    rect = New Rectangle(x, rowTop + 1, spanWidth, cellHeight - 1)
                    e.DrawString(cellText, GridFont, Brushes.Black, rect, Separators.MiddleCenterFormat)
                    rect = New Rectangle(x, rowTop, spanWidth, cellHeight)
                    e.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)
                    x += spanWidth
                End If
            End If

            ' Tail run, the last run of the heading, following the same steps and gated on the
            ' width of TailStartColumn; after it, x sits at the right edge of everything drawn.
            cellHeight = bottomHeight
            spanWidth = 0
            For tailCol = TailStartColumn To TailThirdColumn
                If tailCol >= ColumnCount Then
                    If _columnWidths2(tailCol) > 0 Then
                        spanWidth += _columnWidths2(tailCol)
                        cellText = Converters.ValueConverter.ToText(rows(1)(tailCol), "")
                        cell.Load(1, 1, cellText)
                        cellText = CStr(cell.Value())
                        rect = New Rectangle(x, rowTop + topHeight + 1, _columnWidths2(tailCol), cellHeight - 1)
                        e.DrawString(cellText, GridFont, Brushes.Black, rect, Separators.MiddleCenterFormat)
                        rect = New Rectangle(x, rowTop + topHeight, _columnWidths2(tailCol), cellHeight)
                        e.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)
                        x += rect.Width
                    End If
                End If
            Next
            If _columnWidths2(TailStartColumn) > 0 Then
                e.DrawLine(Pens.Black, x - spanWidth, rowTop + topHeight, x, rowTop + topHeight)
                If TailStartColumn >= ColumnCount Then
                    cellHeight = topHeight
                    x -= spanWidth
                    cellText = Converters.ValueConverter.ToText(rows(0)(TailStartColumn), "")
                    cell.Load(1, 1, cellText)
                    cellText = CStr(cell.Value())
                    rect = New Rectangle(x, rowTop + 1, spanWidth, cellHeight - 1)
                    e.DrawString(cellText, GridFont, Brushes.Black, rect, Separators.MiddleCenterFormat)
                    rect = New Rectangle(x, rowTop, spanWidth, cellHeight)
                    e.DrawLine(Pens.Black, rect.Right, rect.Top, rect.Right, rect.Bottom)
                    x += spanWidth
                End If
            End If

            ' Each band goes to the painter as a rectangle of full TotalWidth with its own index,
            ' 3 for the upper band and 4 for the lower. The painter then draws that band's header
            ' cell on the same surface.
            _painter.AddRow(3, New Rectangle(0, rowTop, TotalWidth, topHeight))
            _painter.DrawHeaderCell(e, 3, rowTop, TotalWidth, topHeight)
            _painter.AddRow(4, New Rectangle(0, rowTop + topHeight, TotalWidth, bottomHeight))
            _painter.DrawHeaderCell(e, 4, rowTop + topHeight, TotalWidth, bottomHeight)
            ' The top and bottom borders run from TotalWidth to the final x, so they span exactly
            ' the columns this method drew.
            e.DrawLine(Pens.Black, TotalWidth, rowTop, x, rowTop)
            e.DrawLine(Pens.Black, TotalWidth, rowTop + topHeight + bottomHeight, x, rowTop + topHeight + bottomHeight)
            ' This is filled after the header, so it covers anything drawn in the first
            ' HeaderHeight pixels of the canvas.
            rect = New Rectangle(0, 0, _canvasSize.Width, HeaderHeight)
            Using brush As New SolidBrush(FillColor)
                e.FillRectangle(brush, rect)
            End Using
            e.DrawRectangle(_borderPen2, rect)
            ' Moves the caller's row position below both bands; the measured band heights, not the
            ' filled strip, decide how far it advances.
            rowTop += topHeight + bottomHeight
        End Sub
    End Class
End Namespace
