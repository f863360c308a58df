Namespace Converters
    ''' <summary>
    ''' Tolerant conversions shared by the whole program: values read from tables, settings and
    ''' sheets may be Nothing, DBNull or text that is not a number, and then the caller's default
    ''' is returned instead of an exception.
    ''' </summary>
    Public Module ValueConverter

        ''' <summary>Nothing and DBNull give the default; anything else its text.</summary>
        Public Function ToText(ByVal value As Object, ByVal defaultValue As String) As String
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return defaultValue
            Try
                Return CStr(value)
            Catch ex As Exception
                Return defaultValue
            End Try
        End Function

        ''' <summary>
        ''' Numbers are taken as they are; text is read with the current culture's decimal mark
        ''' (the same culture CStr writes numbers with). Nothing, DBNull, blank or unreadable
        ''' text gives the default.
        ''' </summary>
        Public Function ToDouble(ByVal value As Object, ByVal defaultValue As Double) As Double
            If value Is Nothing OrElse TypeOf value Is DBNull Then Return defaultValue
            If TypeOf value Is String Then
                Dim text As String = DirectCast(value, String).Trim()
                Dim result As Double
                If Double.TryParse(text, Globalization.NumberStyles.Float Or Globalization.NumberStyles.AllowThousands, Globalization.CultureInfo.CurrentCulture, result) Then Return result
                Return defaultValue
            End If
            Try
                Return Convert.ToDouble(value, Globalization.CultureInfo.CurrentCulture)
            Catch ex As Exception
                Return defaultValue
            End Try
        End Function

        ''' <summary>Like ToDouble, rounded to the nearest Integer; out of range gives the default.</summary>
        Public Function ToInteger(ByVal value As Object, ByVal defaultValue As Integer) As Integer
            Dim number As Double = ToDouble(value, Double.NaN)
            If Double.IsNaN(number) Then Return defaultValue
            If number > Integer.MaxValue OrElse number < Integer.MinValue Then Return defaultValue
            Return CInt(Math.Round(number))
        End Function

        ''' <summary>
        ''' The grid's number formatter: at most <paramref name="decimals"/> decimals, trailing
        ''' zeros dropped, in the current culture. A zero gives "" unless showZero is set;
        ''' groupDigits adds the thousands separators.
        ''' </summary>
        Public Function NumberToString(ByVal value As Double, ByVal decimals As Integer, ByVal showZero As Boolean, ByVal groupDigits As Boolean) As String
            If value = 0 AndAlso Not showZero Then Return ""
            If decimals < 0 Then decimals = 0
            Dim pattern As String = If(groupDigits, "#,##0", "0")
            If decimals > 0 Then pattern &= "." & New String("#"c, decimals)
            Return value.ToString(pattern, Globalization.CultureInfo.CurrentCulture)
        End Function

        ''' <summary>
        ''' Inverts the colour channels (alpha kept). Applying it twice gives the colour back,
        ''' which is how a painted selection is erased.
        ''' </summary>
        Public Function InvertColor(ByVal value As Color) As Color
            Return Color.FromArgb(value.A, 255 - value.R, 255 - value.G, 255 - value.B)
        End Function

        ''' <summary>Font as invariant text, e.g. "Arial, 10pt, style=Bold"; read back by ToFont.</summary>
        Public Function FontToString(ByVal value As Font) As String
            If value Is Nothing Then Return ""
            Return New FontConverter().ConvertToInvariantString(value)
        End Function

        ''' <summary>Reads FontToString's text; "" or unreadable text gives the default font.</summary>
        Public Function ToFont(ByVal text As String) As Font
            If text <> "" Then
                Try
                    Dim result As Font = TryCast(New FontConverter().ConvertFromInvariantString(text), Font)
                    If result IsNot Nothing Then Return result
                Catch ex As Exception
                End Try
            End If
            Return New Font(SystemFonts.DefaultFont, FontStyle.Regular)
        End Function

        ''' <summary>Colour as its ARGB number, read back by ToColor.</summary>
        Public Function ColorToString(ByVal value As Color) As String
            Return value.ToArgb().ToString(Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>Reads ColorToString's text (or an HTML colour); anything else gives Color.Empty.</summary>
        Public Function ToColor(ByVal text As String) As Color
            If text = "" Then Return Color.Empty
            Dim argb As Integer
            If Integer.TryParse(text, Globalization.NumberStyles.Integer, Globalization.CultureInfo.InvariantCulture, argb) Then Return Color.FromArgb(argb)
            Try
                Return ColorTranslator.FromHtml(text)
            Catch ex As Exception
                Return Color.Empty
            End Try
        End Function

        ''' <summary>
        ''' Text written with a legacy Vietnamese font, to Unicode. The kind comes from the cell
        ''' font's class: 0 = TCVN3 (ABC, one code per letter), 1 = VNI (base letter followed by
        ''' mark codes), 2 = already Unicode, left unchanged.
        ''' </summary>
        Public Function ConvertText(ByVal text As String, ByVal kind As Byte) As String
            If text = "" Then Return text
            Select Case kind
                Case 0
                    Return FromTcvn3(text)
                Case 1
                    Return FromVni(text)
                Case Else
                    Return text
            End Select
        End Function

        ''' <summary>
        ''' Text of a fixed-width record file (one byte per character, so TCVN3), to Unicode.
        ''' </summary>
        Public Function ConvertRecordText(ByVal text As String) As String
            Return ConvertText(text, 0)
        End Function

        ' TCVN3 codes and the Unicode letters they stand for; other codes are kept as they are.
        Private ReadOnly Tcvn3Letters As New Dictionary(Of Integer, Char) From {
            {&HA1, "Ă"c}, {&HA2, "Â"c}, {&HA3, "Ê"c}, {&HA4, "Ô"c}, {&HA5, "Ơ"c}, {&HA6, "Ư"c}, {&HA7, "Đ"c}, {&HA8, "ă"c},
            {&HA9, "â"c}, {&HAA, "ê"c}, {&HAB, "ô"c}, {&HAC, "ơ"c}, {&HAD, "ư"c}, {&HAE, "đ"c}, {&HB5, "à"c}, {&HB6, "ả"c},
            {&HB7, "ã"c}, {&HB8, "á"c}, {&HB9, "ạ"c}, {&HBB, "ằ"c}, {&HBC, "ẳ"c}, {&HBD, "ẵ"c}, {&HBE, "ắ"c}, {&HC6, "ặ"c},
            {&HC7, "ầ"c}, {&HC8, "ẩ"c}, {&HC9, "ẫ"c}, {&HCA, "ấ"c}, {&HCB, "ậ"c}, {&HCC, "è"c}, {&HCE, "ẻ"c}, {&HCF, "ẽ"c},
            {&HD0, "é"c}, {&HD1, "ẹ"c}, {&HD2, "ề"c}, {&HD3, "ể"c}, {&HD4, "ễ"c}, {&HD5, "ế"c}, {&HD6, "ệ"c}, {&HD7, "ì"c},
            {&HD8, "ỉ"c}, {&HDC, "ĩ"c}, {&HDD, "í"c}, {&HDE, "ị"c}, {&HDF, "ò"c}, {&HE1, "ỏ"c}, {&HE2, "õ"c}, {&HE3, "ó"c},
            {&HE4, "ọ"c}, {&HE5, "ồ"c}, {&HE6, "ổ"c}, {&HE7, "ỗ"c}, {&HE8, "ố"c}, {&HE9, "ộ"c}, {&HEA, "ờ"c}, {&HEB, "ở"c},
            {&HEC, "ỡ"c}, {&HED, "ớ"c}, {&HEE, "ợ"c}, {&HEF, "ù"c}, {&HF1, "ủ"c}, {&HF2, "ũ"c}, {&HF3, "ú"c}, {&HF4, "ụ"c},
            {&HF5, "ừ"c}, {&HF6, "ử"c}, {&HF7, "ữ"c}, {&HF8, "ứ"c}, {&HF9, "ự"c}, {&HFA, "ỳ"c}, {&HFB, "ỷ"c}, {&HFC, "ỹ"c},
            {&HFD, "ý"c}, {&HFE, "ỵ"c}}

        Private Function FromTcvn3(ByVal text As String) As String
            Dim sb As New System.Text.StringBuilder(text.Length)
            For Each ch As Char In text
                Dim letter As Char
                If Tcvn3Letters.TryGetValue(AscW(ch), letter) Then
                    sb.Append(letter)
                Else
                    sb.Append(ch)
                End If
            Next
            Return sb.ToString()
        End Function

        ' VNI: letters standing alone, and the mark codes that follow a base letter, as Unicode
        ' combining marks (composed afterwards). Lower-case codes serve lower-case letters and
        ' the matching upper-case codes upper-case letters.
        Private ReadOnly VniLetters As New Dictionary(Of Char, String) From {
            {"ñ"c, "đ"}, {"Ñ"c, "Đ"}, {"ô"c, "ơ"}, {"Ô"c, "Ơ"}, {"ö"c, "ư"}, {"Ö"c, "Ư"},
            {"í"c, "í"}, {"Í"c, "Í"}, {"ì"c, "ì"}, {"Ì"c, "Ì"}, {"æ"c, "ỉ"}, {"Æ"c, "Ỉ"},
            {"ó"c, "ĩ"}, {"Ó"c, "Ĩ"}, {"ò"c, "ị"}, {"Ò"c, "Ị"}}
        Private ReadOnly VniMarks As New Dictionary(Of Char, String) From {
            {"ù"c, ChrW(&H301)}, {"ø"c, ChrW(&H300)}, {"û"c, ChrW(&H309)}, {"õ"c, ChrW(&H303)}, {"ï"c, ChrW(&H323)},
            {"â"c, ChrW(&H302)}, {"á"c, ChrW(&H302) & ChrW(&H301)}, {"à"c, ChrW(&H302) & ChrW(&H300)},
            {"å"c, ChrW(&H302) & ChrW(&H309)}, {"ã"c, ChrW(&H302) & ChrW(&H303)}, {"ä"c, ChrW(&H302) & ChrW(&H323)},
            {"ê"c, ChrW(&H306)}, {"é"c, ChrW(&H306) & ChrW(&H301)}, {"è"c, ChrW(&H306) & ChrW(&H300)},
            {"ú"c, ChrW(&H306) & ChrW(&H309)}, {"ü"c, ChrW(&H306) & ChrW(&H303)}, {"ë"c, ChrW(&H306) & ChrW(&H323)},
            {"î"c, ChrW(&H323)}}

        Private Function FromVni(ByVal text As String) As String
            Dim sb As New System.Text.StringBuilder(text.Length)
            Dim previousIsVowel As Boolean = False
            For Each ch As Char In text
                Dim lower As Char = Char.ToLowerInvariant(ch)
                Dim mark As String = Nothing
                If previousIsVowel AndAlso VniMarks.TryGetValue(lower, mark) Then
                    sb.Append(mark)
                    previousIsVowel = False
                    Continue For
                End If
                Dim letter As String = Nothing
                If VniLetters.TryGetValue(ch, letter) Then
                    sb.Append(letter)
                    previousIsVowel = "ơưƠƯ".Contains(letter)
                Else
                    sb.Append(ch)
                    previousIsVowel = "aeouyAEOUY".IndexOf(ch) >= 0
                End If
            Next
            Return sb.ToString().Normalize(System.Text.NormalizationForm.FormC)
        End Function

    End Module
End Namespace
