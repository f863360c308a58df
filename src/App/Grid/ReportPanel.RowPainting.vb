' Paints one data row of the report grid onto a Graphics surface and moves the caller's y down to
' the row's bottom. PaintRow first reads the row's type and measures wrapped text to settle a
' single row height, with LineHeight as the floor. It then fills the background for certain types,
' draws the row number in the left header strip and registers that strip with _painter. Next it
' walks the visible columns from left to right, passing the running x and the last cell rectangle
' from one column to the next, so the column blocks must stay in on-screen order. A two-part value
' is shown as an old value struck through above a new one, and a spanning description can jump
' past the group columns straight to the summary block.
Imports Converters
Imports Grid
Imports Logging
Imports Reporting
Imports Resources2

Namespace App.Grid
    Partial Class ReportPanel
        Inherits System.Windows.Forms.UserControl

#Region "Đổ dữ liệu"
        ''' <summary>
        ''' e is the target surface and o is the row to draw. y is the row's top on entry and its
        ''' bottom on return, so a caller can stack rows by passing the same variable to each call.
        ''' A negative stored height, or an exception raised before y is advanced, leaves y
        ''' unchanged.
        ''' </summary>
        Private Sub PaintRow(ByRef e As Graphics, ByVal o As DataRow, ByRef y As Integer)
            ' Holds the parts of a two-part value after Split: s(0) is shown as the old value and
            ' s(1) as the new one.
            Dim s() As String
            Dim mau, mau1 As Color
            ' Running horizontal position. It first holds the right edge of the data area, then
            ' the left edge of each cell in turn, and finally the right edge of the last drawn
            ' cell.
            Dim x As Integer
            ' Row type: the trimmed, uppercased type text, compared against table strings to
            ' choose fills, fonts, icons and layouts.
            Dim loai As String
            ' Current cell rectangle. After each drawn column it holds that full cell, and its
            ' Width is what the next column adds to x.
            Dim rec1 As Rectangle
            ' The cell's font before a two-part value restyles it, released once replaced.
            Dim oldFont As Font
            Dim h As Integer
            Dim add As Integer
            Dim ds1 As String
            ' Combined width of DescriptionColumn through GroupFourthColumn, which is the span a
            ' spanning description label occupies.
            Dim w As Integer
            ' Tallest text height found so far; it becomes the row height once LineHeight is
            ' applied as the floor.
            Dim maxh As Integer
            Dim img As Image
            Dim c As DataRow
            Try
                ' One TableCell is reused for every field. Each Load is followed by a read of
                ' rec.Value, and the drawing calls take rec.Font and rec.Format from the same
                ' object.
                Dim rec As New TableCell(-1, -1, 0, 0)
                ' mau and mau1 both hold RGB 255, 255, 255 here, so the two typed fill branches
                ' below paint the same color.
                mau = Color.FromArgb(255, 255, 255)
                mau1 = Color.FromArgb(255, 255, 255)
                c = o
                ' The stored height also acts as a skip flag: a negative value exits before
                ' anything is drawn and without moving y, so the next row paints at the same
                ' position.
                h = CInt(c(StringTable.GetString(85090)))
                add = CInt(c(StringTable.GetString(85106)))
                If h < 0 Then
                    Exit Sub
                End If

                ' The type text goes through rec.Load, so the value compared is what the cell
                ' reports as rec.Value rather than the raw field.
                ds1 = ValueConverter.ToText(c(StringTable.GetString(85126)), "")
                rec.Load(1, 1, ds1)
                ds1 = CStr(rec.Value)
                ' Trimming and uppercasing make every type comparison ignore case and surrounding
                ' spaces. A table string can therefore match only if it is itself uppercase with
                ' no leading or trailing spaces.
                loai = UCase(Trim(ds1))
                ' One type value is folded into another here, so every later comparison treats the
                ' two alike.
                If loai = StringTable.GetString(85138) Then
                    loai = StringTable.GetString(85144)
                End If

                ' After this loop x is the right edge of the data area and w is the span from
                ' DescriptionColumn through GroupFourthColumn. Columns below ColumnCount are not
                ' summed, which matches the index check in each column block. For example,
                ' TotalWidth 40 and widths 100, 60 and 80 from ColumnCount onward give x = 280.
                x = TotalWidth
                w = 0
                For i As Integer = ColumnCount To TailThirdColumn
                    x += _columnWidths2(i)
                    If i >= DescriptionColumn And i <= GroupFourthColumn Then
                        w += _columnWidths2(i)
                    End If
                Next

                maxh = 0
                ' The description height is measured first. For these four types the text wraps
                ' across the combined width w, the same span the spanning description label gets
                ' below; for other types it wraps within the description column alone.
                ds1 = ValueConverter.ToText(c(StringTable.GetString(85150)), "")
                rec.Load(1, 1, ds1)
                ds1 = ValueConverter.ToText(rec.Value, "")
                If ds1 <> "" Then
                    If loai = StringTable.GetString(85164) Or loai = StringTable.GetString(85172) Or loai = StringTable.GetString(85182) Or loai = StringTable.GetString(85188) Then
                        ' The 100-pixel layout height limits how tall a single wrapped value can
                        ' make the row. Heights are measured with _italicFont, not with the font
                        ' each cell is later drawn with.
                        h = CInt(e.MeasureString(ds1, _italicFont, New SizeF(w, 100)).Height)
                    Else
                        h = CInt(e.MeasureString(ds1, _italicFont, New SizeF(_columnWidths2(DescriptionColumn), 100)).Height)
                    End If
                End If
                ' If the description is empty, h still holds the stored height read at the start,
                ' so that value becomes the first candidate for maxh.
                If h > maxh Then
                    maxh = h
                End If

                ds1 = ValueConverter.ToText(c(RowLimit), "")
                rec.Load(1, 1, ds1)
                ds1 = ValueConverter.ToText(rec.Value, "")
                If ds1 <> "" Then
                    ' The RowLimit value is measured within its own column width and can also
                    ' raise the row height.
                    h = CInt(e.MeasureString(ds1, _italicFont, New SizeF(_columnWidths2(RowLimit), 100)).Height)
                    If h > maxh Then
                        maxh = h
                    End If
                End If
                ' LineHeight is the floor for the row height, so a row with short or empty text is
                ' still one standard line high.
                If maxh < LineHeight Then
                    maxh = LineHeight
                End If
                h = maxh

                ' Two-part values are measured here before they are split, as one string. Below,
                ' the new value is drawn at y + LineHeight with height LineHeight - 1, so it stays
                ' inside the row only when h is at least twice LineHeight.
                For i As Integer = RangeStart To GroupFourthColumn
                    ds1 = ValueConverter.ToText(c(i), "")
                    rec.Load(1, 1, ds1)
                    ds1 = ValueConverter.ToText(rec.Value, "")
                    If ds1 <> "" Then
                        h = CInt(e.MeasureString(ds1, _italicFont, New SizeF(_columnWidths2(i), 100)).Height)
                        If h > maxh Then
                            maxh = h
                        End If
                    End If
                Next
                If maxh < LineHeight Then
                    maxh = LineHeight
                End If
                h = maxh

                ' The fill rectangle starts one pixel right of TotalWidth and one pixel below y,
                ' and is h - 1 tall, so it stays between the grid lines drawn at y and y + h. Only
                ' rows whose type matches one of these pairs get a fill and the two horizontal
                ' lines; all other rows are left unfilled.
                rec1 = New Rectangle(TotalWidth + 1, y + 1, x - TotalWidth - 1, h - 1)
                If loai = StringTable.GetString(85196) Or loai = StringTable.GetString(85204) Then
                    Using brush As New SolidBrush(mau)
                        e.FillRectangle(brush, rec1)
                    End Using
                    e.DrawLine(_gridPen, TotalWidth + 1, y, x, y)
                    e.DrawLine(_gridPen, TotalWidth + 1, y + h, x, y + h)
                ElseIf loai = StringTable.GetString(85214) Or loai = StringTable.GetString(85220) Then
                    Using brush As New SolidBrush(mau1)
                        e.FillRectangle(brush, rec1)
                    End Using
                    e.DrawLine(_gridPen, TotalWidth + 1, y, x, y)
                    e.DrawLine(_gridPen, TotalWidth + 1, y + h, x, y + h)
                End If

                ' The number drawn is add + 1, so a stored 0 shows as 1. The header rectangle runs
                ' from -2 to TotalWidth + 2, which widens the 0 to TotalWidth strip by two pixels
                ' on each side before Separators.RowNumberFormat lays out the text.
                add = CInt(c(StringTable.GetString(85226)))
                rec1 = New Rectangle(-2, y, TotalWidth + 4, h)
                e.DrawString(CStr(add + 1), _headerFont, Brushes.Black, rec1, Separators.RowNumberFormat)
                ' The header strip for this row is recorded with _painter under add, using the
                ' final row height h.
                _painter.AddRow(add, New Rectangle(0, y, TotalWidth, h))
                ' x returns to the left edge of the data area, and rec1 is zeroed so that the
                ' first drawn column's x += rec1.Width adds nothing.
                x = TotalWidth
                rec1 = New Rectangle(0, 0, 0, 0)

                ' Every column block follows one pattern. It draws only when the column has width
                ' and its index is at least ColumnCount. It moves x right by the width rec1 was
                ' left with, inset-draws the text, then sets rec1 to the full cell and draws a
                ' right border at rec1.Right, which is where the next cell begins. A 20-pixel cell
                ' at x 40 leaves rec1.Width 20, so the next cell starts at 60.
                If _columnWidths2(StatusColumn) > 0 Then
                    If StatusColumn >= ColumnCount Then
                        x += rec1.Width
                        rec1 = New Rectangle(x, y + 1, _columnWidths2(StatusColumn), h - 1)
                        ' These four types leave the status cell empty, and so does a row with no
                        ' type. Any other type picks an icon from ImageList1 by the row's status
                        ' text, and a status that matches none of the three cases draws no icon.
                        If loai = StringTable.GetString(85246) Or loai = StringTable.GetString(85254) Or loai = StringTable.GetString(85264) Or loai = StringTable.GetString(85270) Then
                        ElseIf loai <> "" Then
                            ds1 = ValueConverter.ToText(c(StringTable.GetString(85278)), "")
                            rec.Load(1, 1, ds1)
                            ds1 = CStr(rec.Value)
                            img = Nothing
                            Select Case ds1
                                Case StringTable.GetString(85292)
                                    img = ImageList1.Images(StringTable.GetString(85306))
                                Case StringTable.GetString(85320)
                                    img = ImageList1.Images(StringTable.GetString(85340))
                                Case StringTable.GetString(85360)
                                    img = ImageList1.Images(StringTable.GetString(85368))
                            End Select
                            If img IsNot Nothing Then
                                ' The icon is centered from TotalWidth, which equals x here
                                ' because this is the first block after the reset, and sits 2
                                ' pixels below the row top. A 20-pixel column with a 16-pixel icon
                                ' gives an offset of (20 - 16) \ 2 = 2.
                                e.DrawImage(img, TotalWidth + (_columnWidths2(StatusColumn) - img.Width) \ 2, y + 2)
                            End If
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(StatusColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(FirstDataColumn) > 0 Then
                    If FirstDataColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85376)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        x += rec1.Width
                        rec1 = New Rectangle(x, y + 1, _columnWidths2(FirstDataColumn), h - 1)
                        ' One particular table string is treated as no value and is not drawn. Any
                        ' other text goes to DrawString, which draws nothing for an empty string.
                        If ds1 <> StringTable.GetString(85386) Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopLeftFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(FirstDataColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(TypeColumn) > 0 Then
                    If TypeColumn >= ColumnCount Then
                        ' The type cell shows loai itself, so it displays the trimmed, uppercased
                        ' form and, after the folding above, the replacement value.
                        ds1 = loai
                        x += rec1.Width
                        ' Text bounds are inset 3 pixels from the left border and narrowed by 3,
                        ' so their right edge stays on the cell's right edge. A column at x 60
                        ' with width 80 gives text bounds from 63 to 140.
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(TypeColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            ' These types show their label in blue in Separators.LabelFont; any
                            ' other non-empty type uses the cell font in black.
                            If loai = StringTable.GetString(85392) Or loai = StringTable.GetString(85400) Or loai = StringTable.GetString(85410) Or loai = StringTable.GetString(85416) Then
                                e.DrawString(ds1, Separators.LabelFont, Brushes.Blue, rec1, rec.Format)
                            Else
                                e.DrawString(ds1, rec.Font, Brushes.Black, rec1, rec.Format)
                            End If
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(TypeColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(DescriptionColumn) > 0 Then
                    If DescriptionColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85424)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(DescriptionColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            ' Rows with no type color the description by its ending: brown when it
                            ' ends with a particular table string, blue otherwise.
                            If Trim(loai) = "" Then
                                If ds1.EndsWith(StringTable.GetString(85438)) Then
                                    e.DrawString(ds1, rec.Font, Brushes.Brown, rec1, rec.Format)
                                Else
                                    e.DrawString(ds1, rec.Font, Brushes.Blue, rec1, rec.Format)
                                End If
                            ElseIf loai = StringTable.GetString(85444) Or loai = StringTable.GetString(85452) Or loai = StringTable.GetString(85462) Or loai = StringTable.GetString(85468) Then
                                ' For these types the label spans the whole width w, from
                                ' DescriptionColumn through GroupFourthColumn, gets one right
                                ' border at the end of that span, and then jumps to CotTongHop.
                                ' Because rec1 then has width w, the summary block's x +=
                                ' rec1.Width lands just past GroupFourthColumn; with x at 100 and
                                ' w at 300, the summary starts at 400. The jump skips every cell
                                ' in between, so none of their text or borders is drawn.
                                rec1 = New Rectangle(x + 3, y + 1, w - 3, h - 1)
                                e.DrawString(ds1, Separators.LabelFont, Brushes.Blue, rec1, rec.Format)
                                rec1 = New Rectangle(x, y, w, h)
                                e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                                GoTo CotTongHop
                            Else
                                e.DrawString(ds1, rec.Font, Brushes.Black, rec1, rec.Format)
                            End If
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(DescriptionColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(RowLimit) > 0 Then
                    If RowLimit >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85476)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        ' Splitting an empty string gives a single empty element, so a blank value
                        ' takes the one-part path and draws nothing. With two or more parts, only
                        ' the first two are shown: the old value struck through in red on the
                        ' first line, and the new one in blue one LineHeight lower.
                        s = Split(ds1, StringTable.GetString(85492))
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(RowLimit) - 3, h - 1)
                        ' A single part is drawn in black over the full row height; the split path
                        ' below draws two bands instead.
                        If s.Length = 1 Then
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopLeftFormat)
                            End If
                        Else
                            ds1 = s(0)
                            ' The strikeout font is built from the current rec.Font before that
                            ' font is disposed, because the Font(prototype, style) constructor
                            ' takes its family and size from the prototype.
                            oldFont = rec.Font
                            rec.Font = New Font(oldFont, FontStyle.Strikeout)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Red, rec1, Separators.TopLeftFormat)
                            End If
                            ds1 = s(1)
                            ' The new value sits one LineHeight below the row top, in a band
                            ' LineHeight - 1 tall.
                            rec1 = New Rectangle(x + 3, y + LineHeight + 1, _columnWidths2(RowLimit) - 3, LineHeight - 1)
                            oldFont = rec.Font
                            ' Switching back to FontStyle.Regular before the second line keeps the
                            ' strikeout off the new value and leaves rec.Font regular when the
                            ' next column reads it.
                            rec.Font = New Font(oldFont, FontStyle.Regular)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Blue, rec1, Separators.TopLeftFormat)
                            End If
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(RowLimit), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(LeadColumn) > 0 Then
                    If LeadColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85500)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(LeadColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, rec.Format)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(LeadColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(SecondColumn) > 0 Then
                    If SecondColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85514)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        x += rec1.Width
                        ' These columns use the Separators.TopRightFormat layout instead of the cell's own
                        ' Format.
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(SecondColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(SecondColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(ThirdColumn) > 0 Then
                    If ThirdColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85526)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(ThirdColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(ThirdColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(FourthColumn) > 0 Then
                    If FourthColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85536)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(FourthColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(FourthColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(FifthColumn) > 0 Then
                    If FifthColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85548)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(FifthColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(FifthColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(SixthColumn) > 0 Then
                    If SixthColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85558)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(SixthColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(SixthColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                ' The cell value is converted to a number with 0.0 as the fallback and then
                ' formatted with Separators.RangeDecimals.
                If _columnWidths2(CurrentColumn) > 0 Then
                    If CurrentColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85572)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.RangeDecimals, False, True)
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(CurrentColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(CurrentColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(RangeStart) > 0 Then
                    If RangeStart >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85586)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = ValueConverter.ToText(rec.Value, "")
                        s = Split(ds1, StringTable.GetString(85594))
                        If s.Length = 1 Then
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.RangeDecimals, False, True)
                            x += rec1.Width
                            rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(RangeStart) - 3, h - 1)
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Blue, rec1, Separators.TopRightFormat)
                            End If
                        Else
                            ' The old part passes True as the third NumberToString argument and
                            ' the new part passes False; the Group columns below pass True for
                            ' both parts.
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(s(0), 0.0), Separators.RangeDecimals, True, True)
                            x += rec1.Width
                            ' The first line is limited to LineHeight - 1 so that the
                            ' struck-through value does not run into the line of the new value.
                            rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(RangeStart) - 3, LineHeight - 1)
                            oldFont = rec.Font
                            rec.Font = New Font(oldFont, FontStyle.Strikeout)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Red, rec1, Separators.TopRightFormat)
                            End If
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(s(1), 0.0), Separators.RangeDecimals, False, True)
                            rec1 = New Rectangle(x + 3, y + LineHeight + 1, _columnWidths2(RangeStart) - 3, LineHeight - 1)
                            oldFont = rec.Font
                            rec.Font = New Font(oldFont, FontStyle.Regular)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Blue, rec1, Separators.TopRightFormat)
                            End If
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(RangeStart), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                ' The Group columns repeat the old and new pattern, formatted with Separators.GroupDecimals.
                If _columnWidths2(GroupStartColumn) > 0 Then
                    If GroupStartColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85602)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        ' The split result decides the layout: a one-element array takes the
                        ' single-value path in black at full height, and anything longer is drawn
                        ' as struck-through red over blue.
                        s = Split(ds1, StringTable.GetString(85614))
                        If s.Length = 1 Then
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.GroupDecimals, False, True)
                            x += rec1.Width
                            rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(GroupStartColumn) - 3, h - 1)
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                            End If
                        Else
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(s(0), 0.0), Separators.GroupDecimals, True, True)
                            x += rec1.Width
                            rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(GroupStartColumn) - 3, LineHeight - 1)
                            oldFont = rec.Font
                            rec.Font = New Font(oldFont, FontStyle.Strikeout)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Red, rec1, Separators.TopRightFormat)
                            End If
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(s(1), 0.0), Separators.GroupDecimals, True, True)
                            rec1 = New Rectangle(x + 3, y + LineHeight + 1, _columnWidths2(GroupStartColumn) - 3, LineHeight - 1)
                            oldFont = rec.Font
                            rec.Font = New Font(oldFont, FontStyle.Regular)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Blue, rec1, Separators.TopRightFormat)
                            End If
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(GroupStartColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(GroupSecondColumn) > 0 Then
                    If GroupSecondColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85622)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        s = Split(ds1, StringTable.GetString(85636))
                        If s.Length = 1 Then
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.GroupDecimals, False, True)
                            x += rec1.Width
                            rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(GroupSecondColumn) - 3, h - 1)
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                            End If
                        Else
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(s(0), 0.0), Separators.GroupDecimals, True, True)
                            x += rec1.Width
                            rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(GroupSecondColumn) - 3, LineHeight - 1)
                            oldFont = rec.Font
                            rec.Font = New Font(oldFont, FontStyle.Strikeout)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Red, rec1, Separators.TopRightFormat)
                            End If
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(s(1), 0.0), Separators.GroupDecimals, True, True)
                            rec1 = New Rectangle(x + 3, y + LineHeight + 1, _columnWidths2(GroupSecondColumn) - 3, LineHeight - 1)
                            oldFont = rec.Font
                            rec.Font = New Font(oldFont, FontStyle.Regular)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Blue, rec1, Separators.TopRightFormat)
                            End If
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(GroupSecondColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(GroupThirdColumn) > 0 Then
                    If GroupThirdColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85644)), "")
                        rec.Load(1, 1, ds1)
                        ' Here rec.Value is read through ValueConverter.ToText with an empty
                        ' fallback rather than CStr, as in the Range block.
                        ds1 = ValueConverter.ToText(rec.Value, "")
                        s = Split(ds1, StringTable.GetString(85656))
                        If s.Length = 1 Then
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.GroupDecimals, False, True)
                            x += rec1.Width
                            rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(GroupThirdColumn) - 3, h - 1)
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                            End If
                        Else
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(s(0), 0.0), Separators.GroupDecimals, True, True)
                            x += rec1.Width
                            rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(GroupThirdColumn) - 3, LineHeight - 1)
                            oldFont = rec.Font
                            rec.Font = New Font(oldFont, FontStyle.Strikeout)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Red, rec1, Separators.TopRightFormat)
                            End If
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(s(1), 0.0), Separators.GroupDecimals, True, True)
                            rec1 = New Rectangle(x + 3, y + LineHeight + 1, _columnWidths2(GroupThirdColumn) - 3, LineHeight - 1)
                            oldFont = rec.Font
                            rec.Font = New Font(oldFont, FontStyle.Regular)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Blue, rec1, Separators.TopRightFormat)
                            End If
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(GroupThirdColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(GroupFourthColumn) > 0 Then
                    If GroupFourthColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85664)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        s = Split(ds1, StringTable.GetString(85674))
                        If s.Length = 1 Then
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.GroupDecimals, False, True)
                            x += rec1.Width
                            rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(GroupFourthColumn) - 3, h - 1)
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                            End If
                        Else
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(s(0), 0.0), Separators.GroupDecimals, True, True)
                            x += rec1.Width
                            rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(GroupFourthColumn) - 3, LineHeight - 1)
                            oldFont = rec.Font
                            rec.Font = New Font(oldFont, FontStyle.Strikeout)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Red, rec1, Separators.TopRightFormat)
                            End If
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(s(1), 0.0), Separators.GroupDecimals, True, True)
                            rec1 = New Rectangle(x + 3, y + LineHeight + 1, _columnWidths2(GroupFourthColumn) - 3, LineHeight - 1)
                            oldFont = rec.Font
                            rec.Font = New Font(oldFont, FontStyle.Regular)
                            oldFont.Dispose()
                            If ds1 <> "" Then
                                e.DrawString(ds1, rec.Font, Brushes.Blue, rec1, Separators.TopRightFormat)
                            End If
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(GroupFourthColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

' CotTongHop is reached either by falling through after the group columns or by the jump from a
' spanning description. In both cases rec1 holds the rectangle whose width moves x to the left
' edge of the summary block.
CotTongHop:
                If _columnWidths2(SummaryStartColumn) > 0 Then
                    If SummaryStartColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85682)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        ' Summary amounts are never split and are formatted with Separators.SummaryDecimals.
                        ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.SummaryDecimals, False, True)
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(SummaryStartColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(SummaryStartColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(SummarySecondColumn) > 0 Then
                    If SummarySecondColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85694)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.SummaryDecimals, False, True)
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(SummarySecondColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(SummarySecondColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(SummaryThirdColumn) > 0 Then
                    If SummaryThirdColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85708)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.SummaryDecimals, False, True)
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(SummaryThirdColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(SummaryThirdColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(SummaryFourthColumn) > 0 Then
                    If SummaryFourthColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85720)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.SummaryDecimals, False, True)
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(SummaryFourthColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(SummaryFourthColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(TailStartColumn) > 0 Then
                    If TailStartColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85730)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        ' A value of exactly 1 is left blank; any other value is formatted with
                        ' Separators.TailDecimals, so 1 and 1.0 show nothing while 2 is printed.
                        If ValueConverter.ToDouble(ds1, 0.0) = 1 Then
                            ds1 = ""
                        Else
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.TailDecimals, False, True)
                        End If
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(TailStartColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(TailStartColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(TailSecondColumn) > 0 Then
                    If TailSecondColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85742)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        If ValueConverter.ToDouble(ds1, 0.0) = 1 Then
                            ds1 = ""
                        Else
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.TailDecimals, False, True)
                        End If
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(TailSecondColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(TailSecondColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                If _columnWidths2(TailThirdColumn) > 0 Then
                    If TailThirdColumn >= ColumnCount Then
                        ds1 = ValueConverter.ToText(c(StringTable.GetString(85754)), "")
                        rec.Load(1, 1, ds1)
                        ds1 = CStr(rec.Value)
                        If ValueConverter.ToDouble(ds1, 0.0) = 1 Then
                            ds1 = ""
                        Else
                            ds1 = ValueConverter.NumberToString(ValueConverter.ToDouble(ds1, 0.0), Separators.TailDecimals, False, True)
                        End If
                        x += rec1.Width
                        rec1 = New Rectangle(x + 3, y + 1, _columnWidths2(TailThirdColumn) - 3, h - 1)
                        If ds1 <> "" Then
                            e.DrawString(ds1, rec.Font, Brushes.Black, rec1, Separators.TopRightFormat)
                        End If
                        rec1 = New Rectangle(x, y, _columnWidths2(TailThirdColumn), h)
                        e.DrawLine(Pens.Black, rec1.Right, rec1.Top, rec1.Right, rec1.Bottom)
                    End If
                End If

                ' Setting c to Nothing drops only the local reference; the DataRow passed in as o
                ' is not changed.
                c = Nothing
                ' Advancing y through the ByRef parameter gives the next row its top edge. x then
                ' moves past the last drawn cell, so the bottom border ends at that cell's right
                ' edge.
                y += h
                x += rec1.Width
                ' The bottom border is drawn in two parts: _borderPen2 across the header strip
                ' from 1 to TotalWidth - 1, and _borderPen across the data cells from TotalWidth +
                ' 2 to x, leaving a gap around the header edge at TotalWidth.
                e.DrawLine(_borderPen2, 1, y, TotalWidth - 1, y)
                e.DrawLine(_borderPen, TotalWidth + 2, y, x, y)
            Catch ex As Exception
                ' Any exception stops the row at the point of failure: cells not yet drawn stay
                ' blank, and if it happened before y was advanced, the next row starts at the same
                ' y. The error is logged with a table-string message and is not rethrown.
                ErrorLogger.LogError(ex, StringTable.GetString(85764), "")
            End Try
        End Sub
#End Region

    End Class
End Namespace
