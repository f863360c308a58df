Namespace CalendarCore
Partial Friend Class LunarCalendar

    ''' <summary>
    ''' Julian day number of a calendar date: Gregorian from 15/10/1582 on, Julian before.
    ''' </summary>
    Public Function JdFromDate(ByVal dd As Double, ByVal mm As Double, ByVal yy As Double) As Double
        Dim a, y, m, jd As Double
        a = Int((14 - mm) / 12)
        y = yy + 4800 - a
        m = mm + 12 * a - 3
        jd = dd + Int((153 * m + 2) / 5) + 365 * y + Int(y / 4) - Int(y / 100) + Int(y / 400) - 32045
        If jd < 2299161 Then
            jd = dd + Int((153 * m + 2) / 5) + 365 * y + Int(y / 4) - 32083
        End If
        Return jd
    End Function

    ''' <summary>
    ''' Calendar date of a Julian day number, the inverse of JdFromDate.
    ''' </summary>
    Public Function JdToDate(ByVal jd As Double) As DateParts
        Dim a, b, c, d, e, m As Double
        Dim result As DateParts
        If jd > 2299160 Then
            a = jd + 32044
            b = Int((4 * a + 3) / 146097)
            c = a - Int(146097 * b / 4)
        Else
            b = 0
            c = jd + 32082
        End If
        d = Int((4 * c + 3) / 1461)
        e = c - Int(1461 * d / 4)
        m = Int((5 * e + 2) / 153)
        result.Day = e - Int((153 * m + 2) / 5) + 1
        result.Month = m + 3 - 12 * Int(m / 10)
        result.Year = 100 * b + d - 4800 + Int(m / 10)
        Return result
    End Function

End Class
End Namespace
