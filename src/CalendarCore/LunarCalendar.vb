' Converts Gregorian dates to and from a lunisolar calendar using astronomical approximations for
' new moons and the sun's longitude, and builds a chart of derived fields for one date.
' GetNewMoonDay and the two sun-longitude functions feed GetLunarMonth11 and GetLeapMonthOffset,
' which find month 11 of a year and that year's leap month. SolarToLunar and LunarToSolar build on
' these, and BuildChart calls both many times to find month lengths, the leap-month range and the
' start of the current term. All values travel as Double, timeZone (in hours) shifts every day
' boundary, and the name arrays filled in the constructor are the only shared state, read only by
' BuildChart.
Namespace CalendarCore
Partial Friend Class LunarCalendar
    ''' <summary>
    ''' Stems cycle by 10 and branches by 12; BuildChart indexes them with Mod results, so their
    ''' lengths must stay 10 and 12. weekdayNames is indexed by day number plus one Mod 7, and
    ''' termNames by a 0 to 23 sector index.
    ''' </summary>
    Private stemNames(), branchNames(), weekdayNames(), termNames() As String

    Public Sub New()
        stemNames = New String() {"Giáp", "Ất", "Bính", "Đinh", "Mậu", "Kỷ", "Canh", "Tân", "Nhâm", "Quý"}
        branchNames = New String() {"Tý", "Sửu", "Dần", "Mão", "Thìn", "Tỵ", "Ngọ", "Mùi", "Thân", "Dậu", "Tuất", "Hợi"}
        weekdayNames = New String() {"Chủ nhật", "Thứ hai", "Thứ ba", "Thứ tư", "Thứ năm", "Thứ sáu", "Thứ bảy"}
        ' Exactly 24 entries, one per 15-degree sector returned by GetSolarTermIndex; removing one
        ' would make BuildChart read past the end.
        termNames = New String() {Resources2.StringTable.GetString(57798), Resources2.StringTable.GetString(57820), Resources2.StringTable.GetString(57844), Resources2.StringTable.GetString(57860), Resources2.StringTable.GetString(57876), Resources2.StringTable.GetString(57896), Resources2.StringTable.GetString(57920), Resources2.StringTable.GetString(57936), Resources2.StringTable.GetString(57956), Resources2.StringTable.GetString(57974), Resources2.StringTable.GetString(57992), Resources2.StringTable.GetString(58008), Resources2.StringTable.GetString(58026), Resources2.StringTable.GetString(58046), Resources2.StringTable.GetString(58062), Resources2.StringTable.GetString(58088), Resources2.StringTable.GetString(58108), Resources2.StringTable.GetString(58132), Resources2.StringTable.GetString(58154), Resources2.StringTable.GetString(58174), Resources2.StringTable.GetString(58194), Resources2.StringTable.GetString(58212), Resources2.StringTable.GetString(58232), Resources2.StringTable.GetString(58250)}
    End Sub

    ''' <summary>
    ''' Leap is never set by the Date constructor, so it stays 0 there; SolarToLunar sets it to 1
    ''' only for the repeated leap month.
    ''' </summary>
    Public Structure DateParts
        Public Day As Double
        Public Month As Double
        Public Year As Double
        Public Leap As Double

        ''' <summary>
        ''' Copies the calendar fields straight from the Date and leaves Leap at its default of 0.
        ''' </summary>
        Public Sub New(ByVal value As Date)
            Day = value.Day
            Month = value.Month
            Year = value.Year
        End Sub

        Public Function FormatDate() As String
            Return Day & Resources2.StringTable.GetString(58432) & Month & Resources2.StringTable.GetString(58438) & Year
        End Function
    End Structure

    ''' <summary>
    ''' Filled field by field by BuildChart. HasLeapMonth says whether a leap month was found, while
    ''' LeapFlag says whether the requested date falls inside it; LeapMonthStart and LeapMonthEnd
    ''' stay all zero when there is none.
    ''' </summary>
    Public Structure CalendarEntry
        Public Weekday As String
        Public LunarDate As DateParts
        Public LeapFlag As Double
        Public HasLeapMonth As Double
        Public LeapMonth As Double
        Public LeapMonthStart As DateParts
        Public LeapMonthEnd As DateParts
        Public MonthLength As Double
        Public MonthName As String
        Public DayPillar As String
        Public MonthPillar As String
        Public YearPillar As String
        Public HourPillar As String
        Public SolarTerm As String
        Public TermStart As DateParts
        Public TermStartLunar As DateParts

        Public Function FormatLunarLine() As String
            Return Resources2.StringTable.GetString(58444) & LunarDate.Day & Resources2.StringTable.GetString(58458) & LunarDate.Month & Resources2.StringTable.GetString(58476) & YearPillar
        End Function

        Public Function FormatTermText() As String
            Return TermStartLunar.Day & Resources2.StringTable.GetString(58490) & TermStartLunar.Month & Resources2.StringTable.GetString(58496) & YearPillar
        End Function
    End Structure

    ''' <summary>
    ''' k counts lunations from the epoch fixed by the constant in the Jd1 line. Result = mean new
    ''' moon plus periodic sine corrections C1, minus the deltat correction, shifted by timeZone/24
    ''' and rounded with Int(x + 0.5) to a whole local day number.
    ''' </summary>
    Private Function GetNewMoonDay(ByVal k As Double, ByVal timeZone As Double) As Double
        Dim T, T2, T3, dr, Jd1, M, Mpr, F, C1, deltat, JdNew As Double
        ' T is k expressed in centuries, at 1236.85 lunations per century; the polynomial terms
        ' below depend on it.
        T = k / 1236.85
        T2 = T * T
        T3 = T2 * T
        ' Degrees-to-radians factor (pi / 180), used in every Math.Sin call because the angles
        ' below are in degrees.
        dr = 0.017453292519943295
        Jd1 = 2415020.75933 + 29.53058868 * k + 0.0001178 * T2 - 1.55E-07 * T3
        Jd1 += 0.00033 * Math.Sin((166.56 + 132.87 * T - 0.009173 * T2) * dr)
        M = 359.2242 + 29.10535608 * k - 3.33E-05 * T2 - 3.47E-06 * T3
        Mpr = 306.0253 + 385.81691806 * k + 0.0107306 * T2 + 1.236E-05 * T3
        F = 21.2964 + 390.67050646 * k - 0.0016528 * T2 - 2.39E-06 * T3
        C1 = (0.1734 - 0.000393 * T) * Math.Sin(M * dr) + 0.0021 * Math.Sin(2 * dr * M)
        C1 = C1 - 0.4068 * Math.Sin(Mpr * dr) + 0.0161 * Math.Sin(dr * 2 * Mpr)
        C1 -= 0.0004 * Math.Sin(dr * 3 * Mpr)
        C1 = C1 + 0.0104 * Math.Sin(dr * 2 * F) - 0.0051 * Math.Sin(dr * (M + Mpr))
        C1 = C1 - 0.0074 * Math.Sin(dr * (M - Mpr)) + 0.0004 * Math.Sin(dr * (2 * F + M))
        C1 = C1 - 0.0004 * Math.Sin(dr * (2 * F - M)) - 0.0006 * Math.Sin(dr * (2 * F + Mpr))
        C1 = C1 + 0.001 * Math.Sin(dr * (2 * F - Mpr)) + 0.0005 * Math.Sin(dr * (2 * Mpr + M))
        ' deltat uses one polynomial for T below -11, that is more than 11 centuries before the
        ' epoch, and another for later dates.
        If T < -11 Then
            deltat = 0.001 + 0.000839 * T + 0.0002261 * T2 - 8.45E-06 * T3 - 8.1E-08 * T * T3
        Else
            deltat = -0.000278 + 0.000265 * T + 0.000262 * T2
        End If
        JdNew = Jd1 + C1 - deltat
        Return Int(JdNew + 0.5 + timeZone / 24)
    End Function

    ''' <summary>
    ''' Returns which 30-degree sector (0 to 11) the sun occupies at the local midnight starting day
    ''' jdn, not an angle; callers compare sectors only.
    ''' </summary>
    Private Function GetSunLongitude(ByVal jdn As Double, ByVal timeZone As Double) As Double
        Dim T, T2, dr, M, L0, DL, L As Double
        T = (jdn - 2451545.5 - timeZone / 24) / 36525
        T2 = T * T
        dr = 0.017453292519943295
        M = 357.5291 + 35999.0503 * T - 0.0001559 * T2 - 4.8E-07 * T * T2
        L0 = 280.46645 + 36000.76983 * T + 0.0003032 * T2
        DL = (1.9146 - 0.004817 * T - 0.000014 * T2) * Math.Sin(dr * M)
        DL = DL + (0.019993 - 0.000101 * T) * Math.Sin(dr * 2 * M) + 0.00029 * Math.Sin(dr * 3 * M)
        L = L0 + DL
        L *= dr
        ' Int floors toward negative infinity, so subtracting whole turns leaves L in [0, 2*pi)
        ' even when L is negative.
        L -= Math.PI * 2 * Int(L / (Math.PI * 2))
        ' L / pi * 6 maps [0, 2*pi) onto [0, 12); for example 280 degrees gives Int(9.33) = 9.
        Return Int(L / Math.PI * 6)
    End Function

    ''' <summary>
    ''' Same series as GetSunLongitude but with no time-zone shift, and it returns the angle in
    ''' radians so callers can choose their own sector size.
    ''' </summary>
    Private Function GetSunLongitudeRad(ByVal jdn As Double) As Double
        Dim T, T2, dr, M, L0, DL, L As Double
        T = (jdn - 2451545) / 36525
        T2 = T * T
        dr = 0.017453292519943295
        M = 357.5291 + 35999.0503 * T - 0.0001559 * T2 - 4.8E-07 * T * T2
        L0 = 280.46645 + 36000.76983 * T + 0.0003032 * T2
        DL = (1.9146 - 0.004817 * T - 0.000014 * T2) * Math.Sin(dr * M)
        DL = DL + (0.019993 - 0.000101 * T) * Math.Sin(dr * 2 * M) + 0.00029 * Math.Sin(dr * 3 * M)
        L = L0 + DL
        L *= dr
        L -= Math.PI * 2 * Int(L / (Math.PI * 2))
        Return L
    End Function

    ''' <summary>
    ''' Sector index 0 to 23, 15 degrees each; jdn - 0.5 - timeZone/24 moves to the local midnight
    ''' that starts day jdn, assuming day numbers mark noon as Julian day numbers do.
    ''' </summary>
    Private Function GetSolarTermIndex(ByVal jdn As Double, ByVal timeZone As Double) As Double
        Dim result As Double = Int(GetSunLongitudeRad(jdn - 0.5 - timeZone / 24) / Math.PI * 12)
        Return result
    End Function

    ''' <summary>
    ''' Finds the new moon that begins the lunar month containing the sun's sector 9 boundary (270
    ''' degrees) near the end of Gregorian year yy. It starts from the last lunation before 31
    ''' December; if the sun is already in sector 9 or later at that new moon, month 11 must have
    ''' begun one lunation earlier.
    ''' </summary>
    Private Function GetLunarMonth11(ByVal yy As Double, ByVal timeZone As Double) As Double
        Dim off, k, nm, sunLong As Double
        off = JdFromDate(31, 12, yy) - 2415021
        k = Int(off / 29.530588853)
        nm = GetNewMoonDay(k, timeZone)
        sunLong = GetSunLongitude(nm, timeZone)
        If sunLong >= 9 Then
            nm = GetNewMoonDay(k - 1, timeZone)
        End If
        Return nm
    End Function

    ''' <summary>
    ''' Walks the new moons after month 11 (starting at a11) and compares the sun's sector at each
    ''' one. The first month whose start and end fall in the same sector crosses no 30-degree
    ''' boundary and is taken as the leap month. Returns its offset from month 11; if two equal
    ''' sectors appear at k+1 and k+2, the result is 1. The loop caps i at 14, so the result is at
    ''' most 13.
    ''' </summary>
    Private Function GetLeapMonthOffset(ByVal a11 As Double, ByVal timeZone As Double) As Double
        Dim k, last, arc As Double
        Dim i As Integer
        ' Adding 0.5 before Int rounds a11 to the nearest lunation number, since a11 is a whole
        ' day and not an exact new-moon instant.
        k = Int((a11 - 2415021.07699869) / 29.530588853 + 0.5)
        last = 0
        i = 1
        arc = GetSunLongitude(GetNewMoonDay(k + i, timeZone), timeZone)
        Do
            last = arc
            i += 1
            arc = GetSunLongitude(GetNewMoonDay(k + i, timeZone), timeZone)
        Loop While arc <> last And i < 14
        Return i - 1
    End Function

#Region "Public"
    ''' <summary>
    ''' Returns lunar day, month, year and leap flag (1 only for the repeated month); Leap must be
    ''' passed back unchanged to LunarToSolar to round-trip a date in a leap month.
    ''' </summary>
    Public Function SolarToLunar(ByVal dd As Double, ByVal mm As Double, ByVal yy As Double, ByVal timeZone As Double) As DateParts
        Dim result As DateParts
        Dim dayNumber, k, monthStart, a11, b11, lunarYear, lunarDay, diff, lunarLeap, lunarMonth, leapMonthDiff As Double
        dayNumber = JdFromDate(dd, mm, yy)
        ' First estimate of the lunation; the next new moon is tried first and the code steps back
        ' one if it falls after the date, so monthStart is the new moon on or before dayNumber.
        k = Int((dayNumber - 2415024.07699869) / 29.530588853)
        monthStart = GetNewMoonDay(k + 1, timeZone)
        If monthStart > dayNumber Then
            monthStart = GetNewMoonDay(k, timeZone)
        End If
        a11 = GetLunarMonth11(yy, timeZone)
        b11 = a11
        ' If this year's month 11 starts after the date's month, the date belongs to the span that
        ' began with last year's month 11; otherwise the span runs from this year's month 11 to
        ' next year's.
        If a11 > monthStart Then
            lunarYear = yy
            a11 = GetLunarMonth11(yy - 1, timeZone)
        Else
            lunarYear = yy + 1
            b11 = GetLunarMonth11(yy + 1, timeZone)
        End If
        lunarDay = dayNumber - monthStart + 1
        ' Number of lunations since month 11. Dividing by 29 rather than the true month length is
        ' enough because Int drops the small excess; diff 0 gives month 11, diff 2 gives 13,
        ' wrapped to 1.
        diff = Int((monthStart - a11) / 29)
        lunarLeap = 0
        lunarMonth = diff + 11
        ' More than 365 days between two month-11 starts means 13 lunations, so one month is a
        ' leap month. Months from the leap month on are numbered one lower, and the leap month
        ' repeats its predecessor's number with Leap set to 1.
        If b11 - a11 > 365 Then
            leapMonthDiff = GetLeapMonthOffset(a11, timeZone)
            If diff >= leapMonthDiff Then
                lunarMonth = diff + 10
                If diff = leapMonthDiff Then
                    lunarLeap = 1
                End If
            End If
        End If
        If lunarMonth > 12 Then
            lunarMonth -= 12
        End If
        ' Months 11 and 12 reached within the first few lunations belong to the earlier lunar
        ' year, so the year set above is taken back by one.
        If lunarMonth >= 11 And diff < 4 Then
            lunarYear -= 1
        End If
        result.Day = lunarDay
        result.Month = lunarMonth
        result.Year = lunarYear
        result.Leap = lunarLeap
        Return result
    End Function

    ''' <summary>
    ''' Reverses SolarToLunar. It picks the month-11 span holding the lunar month, counts lunations
    ''' from month 11 (month 11 is 0, month 12 is 1, month 1 is 2, month 10 is 11), adds one past
    ''' the leap month, and converts the starting new moon plus lunarDay - 1 into a Gregorian date.
    ''' </summary>
    Public Function LunarToSolar(ByVal lunarDay As Double, ByVal lunarMonth As Double, ByVal lunarYear As Double, ByVal lunarLeap As Double, ByVal timeZone As Double) As DateParts
        Dim result As DateParts
        Dim a11, b11, off, leapOff, leapMonth, k, monthStart As Double
        If lunarMonth < 11 Then
            a11 = GetLunarMonth11(lunarYear - 1, timeZone)
            b11 = GetLunarMonth11(lunarYear, timeZone)
        Else
            a11 = GetLunarMonth11(lunarYear, timeZone)
            b11 = GetLunarMonth11(lunarYear + 1, timeZone)
        End If
        off = lunarMonth - 11
        If off < 0 Then
            off += 12
        End If
        If b11 - a11 > 365 Then
            leapOff = GetLeapMonthOffset(a11, timeZone)
            ' Converts the leap offset to the month number it repeats: offset 6 gives month 4,
            ' offset 1 gives -1, wrapped to 11.
            leapMonth = leapOff - 2
            If leapMonth < 0 Then
                leapMonth += 12
            End If
            ' Asking for a leap version of a month that is not the leap month returns an all-zero
            ' DateParts rather than a date.
            If lunarLeap <> 0 And lunarMonth <> leapMonth Then
                result.Day = 0
                result.Month = 0
                result.Year = 0
                Return result
            ElseIf lunarLeap <> 0 Or off >= leapOff Then
                off += 1
            End If
        End If
        k = Int(0.5 + (a11 - 2415021.07699869) / 29.530588853)
        monthStart = GetNewMoonDay(k + off, timeZone)
        Dim solar As DateParts = JdToDate(monthStart + lunarDay - 1)
        result.Day = solar.Day
        result.Month = solar.Month
        result.Year = solar.Year
        Return result
    End Function

    ''' <summary>
    ''' Everything is computed from the Gregorian date and timeZone; the repeated LunarToSolar,
    ''' SolarToLunar and JdToDate calls each recompute the same result, so the order of the fills
    ''' below matters only where jd and idx are reused.
    ''' </summary>
    Public Function BuildChart(ByVal dd As Double, ByVal mm As Double, ByVal yy As Double, ByVal timeZone As Double) As CalendarEntry
        Dim entry As CalendarEntry
        Dim jd, lunarDay, lunarMonth, lunarYear, leapMonth, leapFlag, offset As Double
        Dim startDay, startMonth, startYear As Double
        Dim dayIndex, stem, branch, idx As Integer
        Dim lunar As DateParts

        ' Day number plus one Mod 7 indexes weekdayNames, where index 0 is the first entry.
        idx = CInt((JdFromDate(dd, mm, yy) + 1) Mod 7)
        lunar = SolarToLunar(dd, mm, yy, timeZone)
        lunarDay = lunar.Day
        lunarMonth = lunar.Month
        lunarYear = lunar.Year
        ' Offset of the leap month counted from month 11 of lunarYear; offsets above 2 make it use
        ' the previous year's month 11 instead. Offset 13 (none found in the loop) stays above 12
        ' and later sets HasLeapMonth to 0.
        leapMonth = GetLeapMonthOffset(GetLunarMonth11(lunarYear, timeZone), timeZone)
        If leapMonth > 2 Then
            leapMonth = GetLeapMonthOffset(GetLunarMonth11(lunarYear - 1, timeZone), timeZone)
        End If
        If leapMonth < 13 Then leapMonth -= 2
        If leapMonth <= 0 Then
            leapMonth += 12
        End If
        leapFlag = CDbl(IIf(leapMonth > 12, 0, 1))
        startDay = LunarToSolar(1, lunarMonth, lunarYear, lunar.Leap, timeZone).Day
        startMonth = LunarToSolar(1, lunarMonth, lunarYear, lunar.Leap, timeZone).Month
        startYear = LunarToSolar(1, lunarMonth, lunarYear, lunar.Leap, timeZone).Year
        jd = JdFromDate(startDay, startMonth, startYear)
        ' Starting 25 days after lunar day 1, the first day whose lunar day is 1 again gives the
        ' month length, for example 30. If none is found in 25 to 31, the For loop leaves dayIndex
        ' at 32.
        For dayIndex = 25 To 31
            If Me.SolarToLunar(JdToDate(jd + dayIndex).Day, JdToDate(jd + dayIndex).Month, JdToDate(jd + dayIndex).Year, timeZone).Day = 1 Then Exit For
        Next
        offset = dayIndex
        entry.Weekday = weekdayNames(idx)
        entry.LunarDate.Day = lunarDay
        entry.LunarDate.Month = lunarMonth
        entry.LunarDate.Year = lunarYear
        entry.HasLeapMonth = leapFlag
        entry.LeapMonth = CDbl(IIf(leapMonth > 12, 0, leapMonth))
        entry.MonthLength = offset

        ' Day pillar comes straight from the day number: stem (jd + 9) Mod 10, branch (jd + 1) Mod
        ' 12.
        stem = CInt((JdFromDate(dd, mm, yy) + 9) Mod 10)
        branch = CInt((JdFromDate(dd, mm, yy) + 1) Mod 12)
        entry.DayPillar = stemNames(stem) & " " & branchNames(branch)
        ' Hour pillar is for branch 0 only, with its stem derived from the day stem as (stem * 2)
        ' Mod 10.
        stem = (stem * 2) Mod 10
        branch = 0
        entry.HourPillar = stemNames(stem) & " " & branchNames(branch)
        stem = CInt((lunarYear * 12 + lunarMonth + 3) Mod 10)
        ' Month branch: month 1 maps to index 2, months 1 to 10 to month + 1, and months 11 and 12
        ' to 0 and 1.
        branch = CInt(IIf(lunarMonth - 11 < 0, lunarMonth + 1, lunarMonth - 11))
        entry.MonthPillar = stemNames(stem) & " " & branchNames(branch)
        ' Year pillar example: 2024 gives stem (2030 Mod 10) = 0 and branch (2032 Mod 12) = 4.
        stem = CInt((lunarYear + 6) Mod 10)
        branch = CInt((lunarYear + 8) Mod 12)
        entry.YearPillar = stemNames(stem) & " " & branchNames(branch)
        entry.LeapFlag = 0

        ' Finds the leap month's first and last Gregorian days with the same 25-to-31-day scan as
        ' above; jd + dayIndex - 1 is the day before the next month's day 1.
        If leapFlag = 1 Then
            entry.LeapMonthStart.Day = LunarToSolar(1, entry.LeapMonth, lunarYear, leapFlag, timeZone).Day
            entry.LeapMonthStart.Month = LunarToSolar(1, entry.LeapMonth, lunarYear, leapFlag, timeZone).Month
            entry.LeapMonthStart.Year = LunarToSolar(1, entry.LeapMonth, lunarYear, leapFlag, timeZone).Year
            jd = JdFromDate(entry.LeapMonthStart.Day, entry.LeapMonthStart.Month, entry.LeapMonthStart.Year)
            For dayIndex = 25 To 31
                If Me.SolarToLunar(JdToDate(jd + dayIndex).Day, JdToDate(jd + dayIndex).Month, JdToDate(jd + dayIndex).Year, timeZone).Day = 1 Then Exit For
            Next
            jd = jd + dayIndex - 1
            entry.LeapMonthEnd.Day = JdToDate(jd).Day
            entry.LeapMonthEnd.Month = JdToDate(jd).Month
            entry.LeapMonthEnd.Year = JdToDate(jd).Year
            ' Only month and day are compared with the range ends, so the date counts as inside
            ' when it is on or after the start in the start's month, or on or before the end in
            ' the end's month.
            If mm = entry.LeapMonthStart.Month Then
                If dd >= entry.LeapMonthStart.Day Then
                    entry.LeapFlag = 1
                Else
                    entry.LeapFlag = 0
                End If
            ElseIf mm = entry.LeapMonthEnd.Month Then
                If dd <= entry.LeapMonthEnd.Day Then
                    entry.LeapFlag = 1
                Else
                    entry.LeapFlag = 0
                End If
            Else
                entry.LeapFlag = 0
            End If
        Else
            entry.LeapMonthStart.Day = 0
            entry.LeapMonthStart.Month = 0
            entry.LeapMonthStart.Year = 0
            entry.LeapMonthEnd.Day = 0
            entry.LeapMonthEnd.Month = 0
            entry.LeapMonthEnd.Year = 0
        End If

        ' jd is the day after the date, so the index reflects the sun at the local midnight ending
        ' the date. That index is 0 to 23 and matches the 24 termNames.
        idx = CInt(GetSolarTermIndex(JdFromDate(dd, mm, yy) + 1, timeZone))
        entry.SolarTerm = termNames(idx)
        jd = JdFromDate(dd, mm, yy) + 1
        ' Steps back until the index differs; because of the one-day shift, jd - dayIndex is then
        ' the date during which the sun entered the current sector. After 21 days with no change,
        ' dayIndex is 21.
        For dayIndex = 0 To 20
            If GetSolarTermIndex(jd - dayIndex, timeZone) <> idx Then Exit For
        Next
        entry.TermStart.Day = JdToDate(jd - dayIndex).Day
        entry.TermStart.Month = JdToDate(jd - dayIndex).Month
        entry.TermStart.Year = JdToDate(jd - dayIndex).Year
        entry.TermStartLunar.Day = SolarToLunar(entry.TermStart.Day, entry.TermStart.Month, entry.TermStart.Year, timeZone).Day
        entry.TermStartLunar.Month = SolarToLunar(entry.TermStart.Day, entry.TermStart.Month, entry.TermStart.Year, timeZone).Month
        entry.TermStartLunar.Year = SolarToLunar(entry.TermStart.Day, entry.TermStart.Month, entry.TermStart.Year, timeZone).Year
        entry.MonthName = GetMonthName(lunarMonth)
        Return entry
    End Function

    ''' <summary>
    ''' Splits one resource string on a separator resource and picks element monthValue - 1, so
    ''' month 1 reads element 0; the split must give at least 12 parts or months near the end go out
    ''' of range.
    ''' </summary>
    Private Function GetMonthName(ByVal monthValue As Double) As String
        Dim names() As String
        names = Split(Resources2.StringTable.GetString(58296), Resources2.StringTable.GetString(58410))
        Dim result As String = Resources2.StringTable.GetString(58416) & names(CInt(monthValue - 1))
        Return result
    End Function

#End Region

End Class
End Namespace
