Namespace Converters
    ''' <summary>Date texts of the page header and footer, and reading a date out of a text.</summary>
    Public Module DateFormatter

        ''' <summary>The date, day first: "25/12/2024" (the header/footer date code).</summary>
        Public Function ToDateText(ByVal value As Date) As String
            Return value.ToString("dd/MM/yyyy", Globalization.CultureInfo.InvariantCulture)
        End Function

        ''' <summary>The date and time: "25/12/2024 14:05" (the header/footer date-and-time code).</summary>
        Public Function ToDateTimeText(ByVal value As Date) As String
            Return value.ToString("dd/MM/yyyy HH:mm", Globalization.CultureInfo.InvariantCulture)
        End Function

        ' A date day/month/year (or year-month-day) with an optional time after it.
        Private ReadOnly DatePattern As New Text.RegularExpressions.Regex(
            "(?<!\d)(?:(?<d>\d{1,2})[/.-](?<m>\d{1,2})[/.-](?<y>\d{4})|(?<y>\d{4})-(?<m>\d{1,2})-(?<d>\d{1,2}))(?!\d)" &
            "(?:[T ,]{1,3}(?<h>\d{1,2}):(?<n>\d{2})(?::(?<s>\d{2}))?(?!\d))?")

        ''' <summary>
        ''' Finds the first valid date (with its time, if one follows) in a text, e.g. in a
        ''' downloaded page "Updated 15/03/2024 08:30:00", and gives it as a Date. A text with
        ''' no date gives Date.MinValue.
        ''' </summary>
        Public Function ChuyenChuoiThanhNgayThangNamGio(ByVal source As String) As Date
            If source = "" Then Return Date.MinValue
            For Each found As Text.RegularExpressions.Match In DatePattern.Matches(source)
                Dim g As Text.RegularExpressions.GroupCollection = found.Groups
                Dim year As Integer = CInt(g("y").Value)
                Dim month As Integer = CInt(g("m").Value)
                Dim day As Integer = CInt(g("d").Value)
                If month < 1 OrElse month > 12 OrElse year < 1 Then Continue For
                If day < 1 OrElse day > Date.DaysInMonth(year, month) Then Continue For
                Dim result As New Date(year, month, day)
                If g("h").Success Then
                    Dim hour As Integer = CInt(g("h").Value)
                    Dim minute As Integer = CInt(g("n").Value)
                    Dim second As Integer = If(g("s").Success, CInt(g("s").Value), 0)
                    If hour < 24 AndAlso minute < 60 AndAlso second < 60 Then
                        result = result.Add(New TimeSpan(hour, minute, second))
                    End If
                End If
                Return result
            Next
            Return Date.MinValue
        End Function

    End Module
End Namespace
