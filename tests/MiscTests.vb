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
    Public Sub PriceListMenuItemChecksTheServerAndListsOneRowPerProvinceTable()
        Dim server As Sockets.TcpListener = StartServer(New Dictionary(Of String, Byte()) From {{"/", Text.Encoding.UTF8.GetBytes("<html>Cập nhật 14/12/2026 08:30</html>")}})
        Dim main As MainForm = StartTests.StartProgram()
        Try
            ' Nothing answers on the first address: the dialog says the connection is lost.
            My.MySettings.Default("PriceListCheckUrl") = "http://127.0.0.1:1/"
            main.BeginInvoke(Sub() main.mnuBangDonGia.PerformClick())
            WaitFor(Function() Application.OpenForms.OfType(Of PriceTool.PriceListForm)().Any(Function(f) f.lb_ConnectError.Visible), "the connection-lost label")
            main.Invoke(Sub() Application.OpenForms.OfType(Of PriceTool.PriceListForm)().First().Button1.PerformClick())
            ' The loopback server's page carries a date after 2012: one row per table, sorted by key.
            My.MySettings.Default("PriceListCheckUrl") = BaseUrl(server)
            My.MySettings.Default("PriceListDownloadUrl") = BaseUrl(server) & "tables/"
            main.BeginInvoke(Sub() main.mnuBangDonGia.PerformClick())
            WaitFor(Function() Application.OpenForms.OfType(Of PriceTool.PriceListForm)().Any(Function(f) f.pn_DSDonGia.Controls.OfType(Of FileDownloader.DownloadItem)().Count() = 63), "the province rows")
            Dim rows As FileDownloader.DownloadItem() = CType(main.Invoke(Function() Application.OpenForms.OfType(Of PriceTool.PriceListForm)().First().pn_DSDonGia.Controls.OfType(Of FileDownloader.DownloadItem)().OrderBy(Function(r) r.Top).ToArray()), FileDownloader.DownloadItem())
            Assert.Equal("An Giang", rows(0).GetTitleText())
            Assert.Equal(BaseUrl(server) & "tables/AnGiang.rar", rows(0).GetSourceUrl())
            Assert.Equal(AppPaths.AppEnvironment.GetDataFolder(), rows(0).GetTargetFolder())
            Assert.Equal("", rows(0).lb_DaCo.Text)
            Assert.Equal("Yên Bái", rows(62).GetTitleText())
            main.Invoke(Sub() Application.OpenForms.OfType(Of PriceTool.PriceListForm)().First().Button1.PerformClick())
        Finally
            server.Stop()
        End Try
    End Sub

    <Fact>
    Public Sub DownloadedArchiveIsUnpackedByTheExtractionDialog()
        Dim folder As String = NewFolder()
        Dim archive As String = IO.Path.Combine(folder, "HaNoi.rar")
        File.WriteAllBytes(archive, StoredRar(New Dictionary(Of String, String) From {{"HaNoi/a.txt", "don gia"}, {"HaNoi/sub/b.txt", "vat lieu"}}))
        ' FileManager.ExtractArchive shows ExtractionForm modally; it closes itself with OK after the last file.
        Assert.True(OnUi(Function() FileDownloader.FileManager.ExtractArchive(archive, folder)))
        Assert.Equal("don gia", File.ReadAllText(IO.Path.Combine(folder, "HaNoi", "a.txt")))
        Assert.Equal("vat lieu", File.ReadAllText(IO.Path.Combine(folder, "HaNoi", "sub", "b.txt")))
    End Sub

    <Fact>
    Public Sub DownloadRowFetchesTheFileFromALoopbackServer()
        Dim payload As Byte() = StoredRar(New Dictionary(Of String, String) From {{"HaNoi/a.txt", "don gia"}})
        Dim server As Sockets.TcpListener = StartServer(New Dictionary(Of String, Byte()) From {{"/list42024HaNoi.rar", payload}})
        Try
            Dim folder As String = NewFolder()
            Dim retry As Boolean = False
            Dim row As FileDownloader.DownloadItem = OnUi(Function()
                                                              Dim item As New FileDownloader.DownloadItem
                                                              ' An address without its scheme cannot be parsed: the row goes back to its download button.
                                                              item.SetSourceUrl("127.0.0.1/list42024HaNoi.rar")
                                                              item.cmd_Download.PerformClick()
                                                              retry = item.pn_Right.Visible AndAlso Not item.pn_Center.Visible
                                                              ' The file name is what follows the hidden separator 42024 in the address.
                                                              item.SetSourceUrl(BaseUrl(server) & "list42024HaNoi.rar")
                                                              item.SetTargetFolder(folder)
                                                              item.cmd_Download.PerformClick()
                                                              Return item
                                                          End Function)
            Assert.True(retry)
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
        main.BeginInvoke(Sub() main.mnuNguonNganSach.PerformClick())
        WaitFor(Function() Application.OpenForms.OfType(Of App.TrackedForms.TrackingForm)().Any(Function(f) f.Visible), "the budget-source form")
        main.Invoke(Sub() Application.OpenForms.OfType(Of App.TrackedForms.TrackingForm)().First().Close())
    End Sub

    <Fact>
    Public Sub LunarCalendarConvertsBothWaysAndCharts()
        Dim cal As New LunarCalendar()
        Dim lunar As LunarCalendar.DateParts = cal.SolarToLunar(10, 2, 2024, 7)
        Assert.Equal({1.0, 1.0, 2024.0}, {lunar.Day, lunar.Month, lunar.Year})
        Dim solar As LunarCalendar.DateParts = cal.LunarToSolar(1, 1, 2024, 0, 7)
        Assert.Equal({10.0, 2.0, 2024.0}, {solar.Day, solar.Month, solar.Year})
        Dim chart As LunarCalendar.CalendarEntry = cal.BuildChart(10, 2, 2024, 7)
        Assert.Equal("Thứ bảy", chart.Weekday)
        Assert.Equal("Giáp Thìn", chart.DayPillar)
        Assert.Equal("Bính Dần", chart.MonthPillar)
        Assert.Equal("Giáp Thìn", chart.YearPillar)
        Assert.Equal(29.0, chart.MonthLength)
    End Sub
#End Region

#Region "Price adjustment"
    ''' <summary>A catalogue line of template "A": code and price.</summary>
    Private Shared Function CatalogueLine(ByVal code As String, ByVal price As String) As String
        Return New Catalogue.TextValue("name " & code, code, "", "unit", "", "", price, "", "", "", "").Serialize()
    End Function

    ''' <summary>One price-adjustment line: item code, quantity, kind and group columns.</summary>
    Private Shared Function PriceLine(ByVal code As String, ByVal quantity As String, ByVal kind As String, ByVal group As String) As String
        Dim c As String = Resources2.StringTable.GetString(2500)
        Return "x" & c & code & c & quantity & c & kind & c & group
    End Function

    ''' <summary>Template "A" with the catalogue items VL01, VL02 and SC01; item DG1 holds the given lines.</summary>
    Private Shared Function PriceTemplates(ByVal lines As String()) As App.Settings.SettingsStore
        Dim e As New Payroll.SettingsStore
        e.Status = "A"
        For Each code As String In {"VL01", "VL02", "SC01"}
            e.Cache(code) = CatalogueLine(code, "100")
        Next
        e.Values("DG1") = String.Join(Reporting.Separators.Separator, lines)
        Dim store As New App.Settings.SettingsStore
        store.LoadEntries("")
        store.PutEntry(e)
        store.SetActiveKey("A")
        Return store
    End Function

    <Fact>
    Public Sub PriceAdjustmentLoadsTheGroupsAndMergesThem()
        Dim primary As String = Resources2.StringTable.GetString(2506)
        Dim repair As String = Resources2.StringTable.GetString(2520)
        Dim store As App.Settings.SettingsStore = PriceTemplates(New String() {
            PriceLine("VL01", "2", "K", primary), PriceLine("VL02", "1", "K", Resources2.StringTable.GetString(2512)),
            PriceLine("SC01", "3", repair, primary), PriceLine("VL01", "1", repair, primary),
            PriceLine("VL02", "5", "K", Resources2.StringTable.GetString(2610)), PriceLine("VL02", "4", "K", Resources2.StringTable.GetString(2618))})
        Dim calc As New Pricing.PriceCalculator
        Assert.True(calc.LoadItemsFromLine("dg1", store, New Hashtable From {{"VL02", 7}}))
        ' Lines go to the production, repair (by kind), third and fourth groups by their group column.
        Assert.Equal({2, 2, 1, 1}, {calc.GetPrimaryItems().Length, calc.GetSecondaryItems().Length, calc.GetTertiaryItems().Length, calc.GetQuaternaryItems().Length})
        Assert.Contains("VL02", calc.GetTertiaryItems()(0).GetStore().Serialize())
        ' Merging keeps the production items first, then the repair items.
        Dim merged As App.Model.ModelNode() = calc.MergeItems()
        Assert.Equal(calc.GetPrimaryItems().Concat(calc.GetSecondaryItems()).ToArray(), merged)
        ' Every node reads its values under other hidden keys than it writes them: from here on
        ' each value reads as empty, so nothing is collected, rolled up or reported.
        Assert.Equal(0.0, calc.TotalPrimaryRate(Zendaria.Enums.mEnums.GiaEnum.GiaGoc))
        Assert.Null(calc.CollectMatchingItems())
        Assert.False(calc.UpdateItemValues())
        Assert.NotEqual("", calc.BuildItemSummary())
        Assert.Equal("", calc.BuildItemReport())
    End Sub

    <Fact>
    Public Sub PriceLinesThatCannotBeReadStopTheLoad()
        Dim primary As String = Resources2.StringTable.GetString(2506)
        Dim calc As New Pricing.PriceCalculator
        ' A code no template lists, or no code, loads nothing.
        Assert.False(calc.LoadItemsFromLine("NONE", PriceTemplates(New String() {PriceLine("VL01", "1", "K", primary)})))
        Assert.False(calc.LoadItemsFromLine("", PriceTemplates(New String() {PriceLine("VL01", "1", "K", primary)})))
        Assert.False(calc.IsReady())
        ' An unknown item: a stand-in node in the production group, Nothing in the third group;
        ' lines of any other group are skipped.
        Assert.True(calc.LoadItemsFromLine("DG1", PriceTemplates(New String() {PriceLine("XX", "1", "K", primary), PriceLine("XX", "1", "K", Resources2.StringTable.GetString(2610)), PriceLine("VL01", "1", "K", "other")})))
        Assert.NotNull(calc.GetPrimaryItems()(0))
        Assert.Null(calc.GetTertiaryItems()(0))
        Assert.Null(calc.GetSecondaryItems())
        ' A group of Nothing entries gives an empty section, not an empty summary.
        Assert.NotEqual("", calc.BuildItemSummary())
        ' A line with fewer than five columns stops the load; the lines before it stay loaded.
        Assert.False(calc.LoadItemsFromLine("DG1", PriceTemplates(New String() {PriceLine("VL01", "1", "K", primary), "x" & Resources2.StringTable.GetString(2500) & "VL02"})))
        Assert.Single(calc.GetPrimaryItems())
        Assert.True(calc.IsReady())
    End Sub

    <Fact>
    Public Sub PriceAdjustmentStepsChangeOnlyTheirOwnGroup()
        Dim id As Func(Of Integer, String) = Function(n) Resources2.StringTable.GetString(n)
        ' The third group's total row (Text2 is the total code) takes the group's rate; the
        ' fourth group's total row is left alone.
        Dim third As New App.Model.ModelNode(""), fourth As New App.Model.ModelNode("")
        third.GetStore().SetValue(id(1352), "", True, id(2690))
        fourth.GetStore().SetValue(id(1352), "", True, id(2690))
        Dim calc As New Pricing.PriceCalculator
        calc.SetTertiaryItems({third})
        calc.SetQuaternaryItems({fourth})
        calc.ApplyRatesToTertiary(Zendaria.Enums.mEnums.GiaEnum.GiaGoc)
        Assert.True(third.GetStore().HasKey(id(1492)))
        Assert.False(fourth.GetStore().HasKey(id(1492)))
        ' Flattening the repair group scales copies of a flagged parent's children, not the children.
        Dim child As New App.Model.ModelNode("")
        Dim parent As New App.Model.ModelNode("")
        parent.SetChildren({child})
        calc.SetSecondaryItems({parent})
        Assert.Single(calc.FilterSecondaryItems())
        Assert.False(child.GetStore().HasKey(id(1468)))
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
        Dim tet As LunarCalendar.DateParts = cal.LunarToSolar(1, 1, 2023, 0, 7)
        Assert.Equal({22.0, 1.0, 2023.0}, {tet.Day, tet.Month, tet.Year})
        Dim leap As LunarCalendar.DateParts = cal.LunarToSolar(1, 2, 2023, 1, 7)
        Assert.Equal({22.0, 3.0, 2023.0}, {leap.Day, leap.Month, leap.Year})
        Dim third As LunarCalendar.DateParts = cal.LunarToSolar(1, 3, 2023, 0, 7)
        Assert.Equal({20.0, 4.0, 2023.0}, {third.Day, third.Month, third.Year})
        ' Month 3 is not the leap month, so asking for a leap month 3 gives 0/0/0.
        Dim none As LunarCalendar.DateParts = cal.LunarToSolar(1, 3, 2023, 1, 7)
        Assert.Equal({0.0, 0.0, 0.0}, {none.Day, none.Month, none.Year})
        ' The chart measures Tết's own month (29 days), not the month after it, and finds the leap month.
        Dim chart As LunarCalendar.CalendarEntry = cal.BuildChart(22, 1, 2023, 7)
        Assert.Equal(29.0, chart.MonthLength)
        Assert.Equal(2.0, chart.LeapMonth)
        Assert.Equal({22.0, 3.0, 2023.0}, {chart.LeapMonthStart.Day, chart.LeapMonthStart.Month, chart.LeapMonthStart.Year})
        Assert.Equal({19.0, 4.0, 2023.0}, {chart.LeapMonthEnd.Day, chart.LeapMonthEnd.Month, chart.LeapMonthEnd.Year})
    End Sub
#End Region

End Class
