''' <summary>
''' Tests the helper modules with plain calls and no form. Culture-sensitive number cases run inside
''' WithCulture, which sets the thread's culture only for the body and then restores it. The other
''' checks cover round trips that must give back their input: codec with its key, colour and font
''' through text, a printed date read back. They also cover what each helper returns on bad or empty
''' input: Nothing, a default, an empty string or Date.MinValue.
''' </summary>
Public Class HelperModulesTests

    ''' <summary>
    ''' The culture is restored in Finally, so a failing assertion inside body does not leave its
    ''' culture set on the test thread for later tests.
    ''' </summary>
    Private Shared Sub WithCulture(ByVal name As String, ByVal body As Action)
        Dim saved As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo(name)
        Try
            body()
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = saved
        End Try
    End Sub

    <Fact>
    Public Sub BlobCodec_RoundTripsWithItsKeyAndRefusesOthers()
        Dim data As Byte() = Text.Encoding.UTF8.GetBytes("Bảng lương" & Reporting.Separators.Separator & "12")
        Dim encoded As Byte() = Security.BlobCodec.Encode(data, "key A")
        Dim err As Exception = Nothing
        Assert.NotEqual(data, encoded)
        Assert.Equal(data, Security.BlobCodec.Decode(encoded, "key A", err))
        Assert.Null(err)
        ' A wrong key (the settings loader tries several in turn) and foreign bytes give Nothing and an error.
        Assert.Null(Security.BlobCodec.Decode(encoded, "key B", err))
        Assert.NotNull(err)
        ' Cleared so the next check shows that bytes never encoded set err themselves, rather than
        ' leaving the error from the wrong-key call.
        err = Nothing
        Assert.Null(Security.BlobCodec.Decode(data, "key A", err))
        Assert.NotNull(err)
    End Sub

    <Fact>
    Public Sub ValueConverter_ReadsNumbersInTheCurrentCultureAndFallsBackToDefaults()
        WithCulture("vi-VN", Sub()
                                 Assert.Equal(1.5, Converters.ValueConverter.ToDouble("1,5", 0))
                                 ' CStr formats 1.5 with the current culture, giving 1,5 under
                                 ' vi-VN, so what the program writes it can read back.
                                 Assert.Equal(1.5, Converters.ValueConverter.ToDouble(CStr(1.5), 0))
                                 ' Two decimals round .891 to ,89; with the fourth argument True
                                 ' this result is grouped with dots, while the en-US case below
                                 ' with False has no grouping and no trailing zero.
                                 Assert.Equal("1.234.567,89", Converters.ValueConverter.NumberToString(1234567.891, 2, False, True))
                             End Sub)
        WithCulture("en-US", Sub()
                                 Assert.Equal(1.5, Converters.ValueConverter.ToDouble(" 1.5 ", 0))
                                 Assert.Equal("1234.5", Converters.ValueConverter.NumberToString(1234.5, 2, False, False))
                             End Sub)
        ' Text that does not parse and DBNull give the default; a number is taken as it is.
        Assert.Equal(7.0, Converters.ValueConverter.ToDouble("abc", 7))
        Assert.Equal(3.0, Converters.ValueConverter.ToDouble(DBNull.Value, 3))
        Assert.Equal(2.0, Converters.ValueConverter.ToDouble(2, 0))
        Assert.Equal(12, Converters.ValueConverter.ToInteger("12", 0))
        Assert.Equal(4, Converters.ValueConverter.ToInteger(Nothing, 4))
        Assert.Equal("d", Converters.ValueConverter.ToText(Nothing, "d"))
        Assert.Equal("d", Converters.ValueConverter.ToText(DBNull.Value, "d"))
        Assert.Equal("5", Converters.ValueConverter.ToText(5, "d"))
        ' Zero is blank unless asked for.
        Assert.Equal("", Converters.ValueConverter.NumberToString(0, 2, False, True))
        ' With the third argument True, zero prints as 0; with False, as in the case above, it
        ' prints nothing.
        Assert.Equal("0", Converters.ValueConverter.NumberToString(0, 4, True, False))
    End Sub

    <Fact>
    Public Sub ValueConverter_TextAndStyleConversions()
        ' Kind 2 (Unicode font) keeps the text; 0 reads TCVN3 codes, 1 reads VNI letter-and-mark codes.
        Assert.Equal("Vieät", Converters.ValueConverter.ConvertText("Vieät", 2))
        Assert.Equal("Việt đá", Converters.ValueConverter.ConvertText("Vi" & ChrW(&HD6) & "t " & ChrW(&HAE) & ChrW(&HB8), 0))
        Assert.Equal("Việt Trường", Converters.ValueConverter.ConvertText("Vieät Tröôøng", 1))
        ' Painting the selection twice erases it.
        Dim c As Color = Color.FromArgb(200, 10, 120, 250)
        Assert.NotEqual(c, Converters.ValueConverter.InvertColor(c))
        Assert.Equal(c, Converters.ValueConverter.InvertColor(Converters.ValueConverter.InvertColor(c)))
        Assert.Equal(c, Converters.ValueConverter.ToColor(Converters.ValueConverter.ColorToString(c)))
        Dim f As Font = Converters.ValueConverter.ToFont(Converters.ValueConverter.FontToString(New Font(FontFamily.GenericSerif, 12, FontStyle.Bold)))
        Assert.Equal(12.0F, f.Size)
        Assert.Equal(FontStyle.Bold, f.Style)
        ' Empty text still gives a font, not Nothing.
        Assert.NotNull(Converters.ValueConverter.ToFont(""))
    End Sub

    <Fact>
    Public Sub Separators_AreDistinctUntypedCharacters()
        Dim all As String() = {Reporting.Separators.Separator, Reporting.Separators.RecordSeparator, Reporting.Separators.CellPartSeparator,
                               Reporting.Separators.ItemSeparator, Reporting.Separators.EntrySeparator, Reporting.Separators.TableHeaderSeparator,
                               Reporting.Separators.TableSettingsSeparator, Reporting.Separators.TableSectionSeparator, Reporting.Separators.TablePairSeparator, Reporting.Separators.TableKeyValueSeparator}
        ' Distinct() dropping nothing means no two separators are the same string.
        Assert.Equal(all.Length, all.Distinct().Count())
        For Each s As String In all
            ' Each character must be a control character other than tab, CR or LF, so it cannot
            ' clash with typed text or line breaks; the failure message gives the first
            ' character's code.
            Assert.True(s.Length > 0 AndAlso s.All(Function(ch) Char.IsControl(ch) AndAlso ch <> vbTab AndAlso ch <> vbCr AndAlso ch <> vbLf), "separator " & AscW(s(0)))
        Next
    End Sub

    <Fact>
    Public Sub ColumnNames2_LettersAndFormulas()
        Assert.Equal("A", SheetUtils.ColumnNames2.ToColumnName(0))
        Assert.Equal("Z", SheetUtils.ColumnNames2.ToColumnName(25))
        Assert.Equal("AB", SheetUtils.ColumnNames2.ToColumnName(27))
        Assert.Equal("AAA", SheetUtils.ColumnNames2.ToColumnName(702))
        ' Indices are zero-based, so 27 is AB and 702 is AAA; a negative index gives an empty
        ' name.
        Assert.Equal("", SheetUtils.ColumnNames2.ToColumnName(-1))
        Assert.Equal(15.0, SheetUtils.ColumnNames2.Evaluate("2*(3+4.5)", False))
        Assert.Equal(3.5, SheetUtils.ColumnNames2.Evaluate("7/2", False))
        ' Evaluate returns Nothing, not a number, for text that is no expression, for empty text
        ' and for division by zero.
        Assert.Null(SheetUtils.ColumnNames2.Evaluate("abc", False))
        Assert.Null(SheetUtils.ColumnNames2.Evaluate("", False))
        Assert.Null(SheetUtils.ColumnNames2.Evaluate("1/0", False))
    End Sub

    <Fact>
    Public Sub DateFormatter_FindsDatesInTextAndPrintsThem()
        Assert.Equal(New Date(2024, 3, 15, 8, 30, 5), Converters.DateFormatter.ChuyenChuoiThanhNgayThangNamGio("<td>Cập nhật 15/03/2024 08:30:05</td>"))
        ' Day comes before month: 31/02/2024 is no valid date, so the search moves on to 1/2/2013,
        ' 1 February.
        Assert.Equal(New Date(2013, 2, 1), Converters.DateFormatter.ChuyenChuoiThanhNgayThangNamGio("31/02/2024 is no date; 1/2/2013 is"))
        ' The year-first form with T is read too, with seconds defaulting to 0.
        Assert.Equal(New Date(2020, 12, 31, 23, 59, 0), Converters.DateFormatter.ChuyenChuoiThanhNgayThangNamGio("at 2020-12-31T23:59"))
        Assert.Equal(Date.MinValue, Converters.DateFormatter.ChuyenChuoiThanhNgayThangNamGio("no date here 123"))
        Dim d As New Date(2024, 12, 25, 14, 5, 0)
        Assert.Equal("25/12/2024", Converters.DateFormatter.ToDateText(d))
        Assert.Equal("25/12/2024 14:05", Converters.DateFormatter.ToDateTimeText(d))
        ' The printed date reads back as the same day at midnight.
        Assert.Equal(d.Date, Converters.DateFormatter.ChuyenChuoiThanhNgayThangNamGio(Converters.DateFormatter.ToDateText(d)))
    End Sub

End Class
