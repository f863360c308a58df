Imports System.Net
Imports System.Threading
Imports CalendarCore

''' <summary>
''' Price-list downloads, archive extraction, lunar calendar and the budget-source form.
''' </summary>
Public Class MiscTests

#Region "Helpers"
    ''' <summary>Runs body on the program's UI thread; fails (after closing open dialogs) if it has not returned in time.</summary>
    Private Shared Function OnUi(Of T)(ByVal body As Func(Of T), Optional ByVal seconds As Integer = 30) As T
        Dim form As MainForm = StartTests.StartProgram()
        Dim call1 As IAsyncResult = form.BeginInvoke(body)
        If Not call1.AsyncWaitHandle.WaitOne(seconds * 1000) Then
            form.Invoke(Sub()
                            For Each f As Form In Application.OpenForms.Cast(Of Form)().ToArray()
                                If f IsNot form Then f.Close()
                            Next
                        End Sub)
            Assert.True(False, "the dialog did not close by itself")
        End If
        Return CType(form.EndInvoke(call1), T)
    End Function

    ''' <summary>Waits until test holds on the UI thread.</summary>
    Private Shared Sub WaitFor(ByVal test As Func(Of Boolean), ByVal what As String)
        Dim form As MainForm = StartTests.StartProgram()
        Dim until As Date = Now.AddSeconds(30)
        While Not CBool(form.Invoke(test))
            Assert.True(Now < until, "timed out waiting for " & what)
            Thread.Sleep(50)
        End While
    End Sub

    Private Shared Function Crc32(ByVal data As Byte()) As UInteger
        Dim c As UInteger = &HFFFFFFFFUI
        For Each b As Byte In data
            c = c Xor b
            For k As Integer = 1 To 8
                c = If((c And 1UI) <> 0, (c >> 1) Xor &HEDB88320UI, c >> 1)
            Next
        Next
        Return Not c
    End Function

    ''' <summary>One RAR4 block: CRC16 (low half of the CRC32 of the rest), type, flags, size, body.</summary>
    Private Shared Function RarBlock(ByVal type As Byte, ByVal flags As UShort, ByVal body As Byte()) As Byte()
        Dim rest As New MemoryStream()
        Dim w As New BinaryWriter(rest)
        w.Write(type) : w.Write(flags) : w.Write(CUShort(7 + body.Length)) : w.Write(body)
        Dim crc As UShort = CUShort(Crc32(rest.ToArray()) And &HFFFFUI)
        Return BitConverter.GetBytes(crc).Concat(rest.ToArray()).ToArray()
    End Function

    ''' <summary>Writes a RAR4 archive that stores (does not compress) the given files.</summary>
    Friend Shared Function StoredRar(ByVal files As Dictionary(Of String, String)) As Byte()
        Dim o As New MemoryStream()
        o.Write(New Byte() {&H52, &H61, &H72, &H21, &H1A, &H7, &H0}, 0, 7)
        Dim block As Byte() = RarBlock(&H73, 0, New Byte(5) {})
        o.Write(block, 0, block.Length)
        For Each kv In files
            Dim data As Byte() = Text.Encoding.ASCII.GetBytes(kv.Value)
            Dim name As Byte() = Text.Encoding.ASCII.GetBytes(kv.Key.Replace("/", "\"))
            Dim b As New MemoryStream()
            Dim w As New BinaryWriter(b)
            w.Write(CUInt(data.Length)) : w.Write(CUInt(data.Length)) : w.Write(CByte(2)) : w.Write(Crc32(data))
            w.Write(&H5A8E0000UI) : w.Write(CByte(29)) : w.Write(CByte(&H30)) : w.Write(CUShort(name.Length)) : w.Write(&H20UI) : w.Write(name)
            block = RarBlock(&H74, &H8000US, b.ToArray())
            o.Write(block, 0, block.Length)
            o.Write(data, 0, data.Length)
        Next
        block = RarBlock(&H7B, &H4000US, New Byte() {})
        o.Write(block, 0, block.Length)
        Return o.ToArray()
    End Function

    Private Shared Function NewFolder() As String
        Dim path As String = IO.Path.Combine(IO.Path.GetTempPath(), "misc-" & Guid.NewGuid().ToString("N"))
        Directory.CreateDirectory(path)
        Return path
    End Function

    ''' <summary>A small HTTP server on 127.0.0.1 answering each path from the table (404 otherwise).</summary>
    Friend Shared Function StartServer(ByVal pages As Dictionary(Of String, Byte())) As Sockets.TcpListener
        Dim server As New Sockets.TcpListener(IPAddress.Loopback, 0)
        server.Start()
        Dim t As New Thread(Sub()
                                Try
                                    While True
                                        Using client As Sockets.TcpClient = server.AcceptTcpClient()
                                            Dim stream As Sockets.NetworkStream = client.GetStream()
                                            Dim reader As New StreamReader(stream, Text.Encoding.ASCII)
                                            Dim path As String = reader.ReadLine().Split(" "c)(1)
                                            While reader.ReadLine() <> ""
                                            End While
                                            Dim body As Byte() = Nothing
                                            Dim head As String = If(pages.TryGetValue(path, body), "200 OK", "404 Not Found")
                                            If body Is Nothing Then body = New Byte() {}
                                            Dim header As Byte() = Text.Encoding.ASCII.GetBytes("HTTP/1.0 " & head & vbCrLf & "Content-Length: " & body.Length & vbCrLf & "Connection: close" & vbCrLf & vbCrLf)
                                            stream.Write(header, 0, header.Length)
                                            stream.Write(body, 0, body.Length)
                                        End Using
                                    End While
                                Catch
                                End Try
                            End Sub)
        t.IsBackground = True
        t.Start()
        Return server
    End Function

    Private Shared Function BaseUrl(ByVal server As Sockets.TcpListener) As String
        Return "http://127.0.0.1:" & CType(server.LocalEndpoint, IPEndPoint).Port & "/"
    End Function
#End Region

#Region "Jobs"
    <Fact>
    Public Sub DownloadedArchiveIsUnpackedByTheExtractionDialog()
        Dim folder As String = NewFolder()
        Dim archive As String = IO.Path.Combine(folder, "HaNoi.rar")
        File.WriteAllBytes(archive, StoredRar(New Dictionary(Of String, String) From {{"HaNoi/a.txt", "don gia"}, {"HaNoi/sub/b.txt", "vat lieu"}}))
        ' FileManager.def shows ExtractionForm modally; it closes itself with OK after the last file.
        Assert.True(OnUi(Function() ay.FileManager.def(archive, folder)))
        Assert.Equal("don gia", File.ReadAllText(IO.Path.Combine(folder, "HaNoi", "a.txt")))
        Assert.Equal("vat lieu", File.ReadAllText(IO.Path.Combine(folder, "HaNoi", "sub", "b.txt")))
    End Sub

    <Fact>
    Public Sub DownloadRowFetchesTheFileFromALoopbackServer()
        Dim payload As Byte() = StoredRar(New Dictionary(Of String, String) From {{"HaNoi/a.txt", "don gia"}})
        Dim server As Sockets.TcpListener = StartServer(New Dictionary(Of String, Byte()) From {{"/list42024HaNoi.rar", payload}})
        Try
            Dim folder As String = NewFolder()
            Dim row As FileDownloader.DownloadItem = OnUi(Function()
                                                              Dim item As New FileDownloader.DownloadItem
                                                              ' The file name is what follows the hidden separator 42024 in the address.
                                                              item.SetSourceUrl(BaseUrl(server) & "list42024HaNoi.rar")
                                                              item.SetTargetFolder(folder)
                                                              item.cmd_Download.PerformClick()
                                                              Return item
                                                          End Function)
            ' The target path joins folder and name with the hidden separator 42080.
            Dim target As String = folder & "42080HaNoi.rar"
            WaitFor(Function() row.ProgressBar1.Value = 100 AndAlso File.Exists(target) AndAlso New FileInfo(target).Length = payload.Length, "the download")
            Assert.Equal(payload, File.ReadAllBytes(target))
            Assert.False(CBool(StartTests.StartProgram().Invoke(Function() row.lb_Error.Visible)))
            StartTests.StartProgram().Invoke(Sub() row.Dispose())
        Finally
            server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub BudgetSourceMenuItemOpensItsForm()
        Dim main As MainForm = StartTests.StartProgram()
        main.BeginInvoke(Sub() main.BudgetSourceMenuItem.PerformClick())
        WaitFor(Function() Application.OpenForms.OfType(Of App.TrackedForms.TrackingForm)().Any(Function(f) f.Visible), "the budget-source form")
        main.Invoke(Sub() Application.OpenForms.OfType(Of App.TrackedForms.TrackingForm)().First().Close())
    End Sub

    <Fact>
    Public Sub LunarCalendarConvertsBothWaysAndCharts()
        Dim cal As New LunarCalendar()
        Dim lunar As LunarCalendar.DateParts = cal.ResolveTermDate(10, 2, 2024, 7)
        Assert.Equal({1.0, 1.0, 2024.0}, {lunar.Day, lunar.Month, lunar.Year})
        Dim solar As LunarCalendar.DateParts = cal.ComputeMidTerm(1, 1, 2024, 0, 7)
        Assert.Equal({10.0, 2.0, 2024.0}, {solar.Day, solar.Month, solar.Year})
        Dim chart As LunarCalendar.CalendarEntry = cal.BuildChart(10, 2, 2024, 7)
        Assert.Equal("Thứ bảy", chart.Weekday)
        Assert.Equal("Giáp Thìn", chart.YearPillar)
        Assert.Equal("Bính Dần", chart.LunarMonthPillar)
        Assert.Equal("Giáp Thìn", chart.DayPillar)
        Assert.Equal(29.0, chart.Offset)
    End Sub
#End Region

#Region "Rules"
    <Fact>
    Public Sub JulianDayNumbersSwitchCalendarsAtOctober1582()
        Dim cal As New LunarCalendar()
        Assert.Equal(2451545.0, cal.JdFromDate(1, 1, 2000))
        Assert.Equal(2299161.0, cal.JdFromDate(15, 10, 1582))
        Assert.Equal(2299160.0, cal.JdFromDate(4, 10, 1582))
        For Each jd As Double In {2299160.0, 2299161.0, 2451545.0, 2460351.0}
            Dim d As LunarCalendar.DateParts = cal.JdToDate(jd)
            Assert.Equal(jd, cal.JdFromDate(d.Day, d.Month, d.Year))
        Next
        Dim last As LunarCalendar.DateParts = cal.JdToDate(2299160)
        Assert.Equal({4.0, 10.0, 1582.0}, {last.Day, last.Month, last.Year})
    End Sub

    <Fact>
    Public Sub LeapYearMonthsMapToTheRightSolarDates()
        Dim cal As New LunarCalendar()
        ' 2023 has a leap second month: Tết falls on 22/1/2023, the leap month starts on 22/3/2023.
        Dim tet As LunarCalendar.DateParts = cal.ComputeMidTerm(1, 1, 2023, 0, 7)
        Assert.Equal({22.0, 1.0, 2023.0}, {tet.Day, tet.Month, tet.Year})
        Dim leap As LunarCalendar.DateParts = cal.ComputeMidTerm(1, 2, 2023, 1, 7)
        Assert.Equal({22.0, 3.0, 2023.0}, {leap.Day, leap.Month, leap.Year})
        Dim third As LunarCalendar.DateParts = cal.ComputeMidTerm(1, 3, 2023, 0, 7)
        Assert.Equal({20.0, 4.0, 2023.0}, {third.Day, third.Month, third.Year})
        ' Month 3 is not the leap month, so asking for a leap month 3 gives 0/0/0.
        Dim none As LunarCalendar.DateParts = cal.ComputeMidTerm(1, 3, 2023, 1, 7)
        Assert.Equal({0.0, 0.0, 0.0}, {none.Day, none.Month, none.Year})
        ' The chart measures Tết's own month (29 days), not the month after it, and finds the leap month.
        Dim chart As LunarCalendar.CalendarEntry = cal.BuildChart(22, 1, 2023, 7)
        Assert.Equal(29.0, chart.Offset)
        Assert.Equal(2.0, chart.HourIndex)
        Assert.Equal({22.0, 3.0, 2023.0}, {chart.TermStart.Day, chart.TermStart.Month, chart.TermStart.Year})
        Assert.Equal({19.0, 4.0, 2023.0}, {chart.TermEnd.Day, chart.TermEnd.Month, chart.TermEnd.Year})
    End Sub
#End Region

End Class
