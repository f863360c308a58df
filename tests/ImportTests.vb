Imports System.Text
Imports NPOI.SS.UserModel
Imports NPOI.HSSF.UserModel
Imports NPOI.XSSF.UserModel

''' <summary>
''' The import part: reading workbooks (through the SpreadsheetGear stand-in over NPOI), fixed-record
''' files, the sheet picker, the progress window and the readers. Files are made here, with NPOI.
''' </summary>
Public Class ImportTests

    ' Some of these tests show forms on the test's own thread: the program is started first, so
    ' that its thread, not this one, is the first to use Windows Forms (under Mono the shared
    ' synchronization context posts to the thread that first used it).
    Public Sub New()
        StartTests.StartProgram()
    End Sub

    Private Shared Function TempFile(extension As String) As String
        Return Path.Combine(Path.GetTempPath(), "import-" & Guid.NewGuid().ToString("N") & "." & extension)
    End Function

    ''' <summary>Writes a workbook of the given kind; fill gets the new workbook and adds sheets and cells.</summary>
    Private Shared Function MakeWorkbook(extension As String, fill As Action(Of IWorkbook)) As String
        Dim book As IWorkbook = If(extension = "xls", CType(New HSSFWorkbook(), IWorkbook), New XSSFWorkbook())
        fill(book)
        book.GetCreationHelper().CreateFormulaEvaluator().EvaluateAll()
        Dim file As String = TempFile(extension)
        Using stream As New FileStream(file, FileMode.Create)
            book.Write(stream)
        End Using
        Return file
    End Function

    Private Shared Function Decoded(bytes As Byte(), key As String) As String()
        Return Encoding.UTF8.GetString(Security.BlobCodec.Decode(bytes, key, Nothing)).Split(New String() {Reporting.Separators.RecordSeparator}, StringSplitOptions.None)
    End Function

    Private Shared Function Fields(row As String) As String()
        Return row.Split(New String() {Reporting.Separators.Separator}, StringSplitOptions.None)
    End Function

    ''' <summary>Closes a modal dialog of type T from inside its own message loop.</summary>
    Private Shared Function CloseWhenShown(Of T As Form)(act As Action(Of T)) As Timer
        Dim tick As New Timer() With {.Interval = 100}
        AddHandler tick.Tick, Sub()
                                  Dim shown As T = Application.OpenForms.OfType(Of T)().FirstOrDefault(Function(f) f.Visible AndAlso f.Modal)
                                  If shown IsNot Nothing Then
                                      tick.Stop()
                                      act(shown)
                                  End If
                              End Sub
        tick.Start()
        Return tick
    End Function

    Private Shared Function LogAfter(before As Long) As String
        Dim log As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "error.log")
        Dim bytes As Byte() = IO.File.ReadAllBytes(log)
        Return Encoding.UTF8.GetString(bytes, CInt(before), bytes.Length - CInt(before))
    End Function

    Private Shared Function LogLength() As Long
        Dim log As String = Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "error.log")
        Return If(IO.File.Exists(log), New FileInfo(log).Length, 0)
    End Function

    ' J1 and J2, on the running program's thread: a data file is handed to DocumentLoader, whose
    ' reader is chosen by a hidden extension name, so no reader takes it; the user is told the
    ' file could not be read, it is logged, and the grid is left as it was.
    <Fact>
    Public Sub ImportFileTellsWhenNoReaderTakesTheFile()
        Dim form As MainForm = StartTests.StartProgram()
        Dim txt As String = TempFile("txt")
        IO.File.WriteAllText(txt, "NV01" & vbTab & "Lê Thị B" & vbCrLf, Encoding.UTF8)
        Dim before As Long = LogLength()
        Dim told As Boolean = False
        Dim imported As Boolean = CBool(form.Invoke(Function()
                                                         Dim tick As Timer = CloseWhenShown(Of Form)(Sub(box)
                                                                                                          told = True
                                                                                                          box.Close()
                                                                                                      End Sub)
                                                         Dim result As Boolean = Import.FileImporter.ImportFile(txt)
                                                         tick.Dispose()
                                                         Return result
                                                     End Function))
        Assert.False(imported)
        Assert.True(told)
        Assert.Contains("NapFileDMNVTongHop - Khong doc duoc so lieu" & vbTab & txt, LogAfter(before))
        IO.File.Delete(txt)
    End Sub

    ' J7, on the running program's thread: a saved table encoded with its key is decoded and split
    ' into settings and sections, then the grid's table is rebuilt, whose column types are hidden
    ' strings, so the load is logged and gives Nothing.
    <Fact>
    Public Sub LoadTableDecodesTheFileAndStopsAtHiddenColumnTypes()
        Dim form As MainForm = StartTests.StartProgram()
        Dim line As String = String.Join(Reporting.Separators.Separator, Enumerable.Repeat("x", 37))
        Dim section As String = "10326" & Reporting.Separators.TableKeyValueSeparator & line & Reporting.Separators.TablePairSeparator & "10364" & Reporting.Separators.TableKeyValueSeparator & "Tháng 1"
        Dim text As String = "BangLuong" & Reporting.Separators.TableHeaderSeparator & "" & Reporting.Separators.TableSettingsSeparator & section
        Dim file As String = TempFile("dat")
        IO.File.WriteAllBytes(file, Security.BlobCodec.Encode(Encoding.UTF8.GetBytes(text), Reporting.Separators.TableKeyPrefix & "2025"))
        Dim before As Long = LogLength()
        Dim table As Object = form.Invoke(Function() DataImport.TableImport.LoadTable(file, "2025"))
        Assert.Null(table)
        Dim added As String = LogAfter(before)
        Assert.Contains(vbTab & "10436" & vbTab, added)
        Assert.Contains("BuildTableColumns", added)
        IO.File.Delete(file)
    End Sub

    ' SheetHelpers through the workbook stand-in, on a real .xls and .xlsx: text (trimmed to ""
    ' when blank), numbers (default for a blank cell, a formula's cached value) and the deepest
    ' data row.
    <Theory>
    <InlineData("xls")>
    <InlineData("xlsx")>
    Public Sub SheetHelpersReadRealWorkbooks(extension As String)
        Dim file As String = MakeWorkbook(extension,
            Sub(book)
                Dim sheet As ISheet = book.CreateSheet("Lương")
                sheet.CreateRow(0).CreateCell(0).SetCellValue("Nguyễn Văn A")
                sheet.CreateRow(1).CreateCell(0).SetCellValue("   ")
                sheet.GetRow(1).CreateCell(1).SetCellValue(1234.5)
                sheet.CreateRow(2).CreateCell(0).SetCellValue("x")
                sheet.CreateRow(6).CreateCell(1).CellFormula = "B2*2"
                book.CreateSheet("Trống")
            End Sub)
        Dim book2 As SpreadsheetGear.IWorkbook = SpreadsheetGear.Factory.GetWorkbook(file, Globalization.CultureInfo.InvariantCulture)
        Dim ws As SpreadsheetGear.IWorksheet = book2.Worksheets(0)
        Assert.Equal("Nguyễn Văn A", SheetUtils.SheetHelpers.GetCellText(ws.Cells("A1")))
        Assert.Equal("", SheetUtils.SheetHelpers.GetCellText(ws.Cells(1, 0)))
        Assert.Equal(1234.5, SheetUtils.SheetHelpers.GetCellNumber(ws.Cells("B2"), 0))
        Assert.Equal(2469.0, SheetUtils.SheetHelpers.GetCellNumber(ws.Cells(6, 1), 0))
        Assert.Equal(7.0, SheetUtils.SheetHelpers.GetCellNumber(ws.Cells(40, 9), 7))
        Assert.Equal(6, SheetUtils.SheetHelpers.FindLastDataRow(ws))
        Assert.Equal(0, SheetUtils.SheetHelpers.FindLastDataRow(book2.Worksheets(1)))
        IO.File.Delete(file)
    End Sub

    ' The sheet picker lists the workbook's sheets and preselects the last one the filter names;
    ' handed no workbook it empties the list (the lock used to be taken before that check); a view
    ' whose listing fails gives its lock back.
    <Fact>
    Public Sub SheetPickerListsSheetsAndPreselectsFromFilter()
        Dim file As String = MakeWorkbook("xlsx", Sub(book)
                                                      book.CreateSheet("TongHop")
                                                      book.CreateSheet("Thang1")
                                                      book.CreateSheet("Thang2")
                                                  End Sub)
        Dim view As New SpreadsheetGear.Windows.Forms.WorkbookView()
        view.ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(file, Globalization.CultureInfo.InvariantCulture)
        Using picker As New SheetSelector.SheetSelectionForm()
            Dim open As String = Resources2.StringTable.GetString(29572), close As String = Resources2.StringTable.GetString(29578)
            picker.SetSheetFilter(open & "Thang1" & close & open & "Thang2" & close)
            picker.SetWorkbook(view)
            Assert.Equal(3, picker.cb_TenSheet.Items.Count)
            Assert.Equal(2, picker.GetSelectedSheetIndex())
            Assert.Equal("Thang2", picker.GetSelectedSheetName())
            picker.SetWorkbook(Nothing)
            Assert.Equal(0, picker.cb_TenSheet.Items.Count)
            Dim empty As New SpreadsheetGear.Windows.Forms.WorkbookView()
            picker.SetWorkbook(empty)
            Assert.True(Threading.Tasks.Task.Run(AddressOf empty.GetLock).Wait(2000))
        End Using
        IO.File.Delete(file)
    End Sub

    ' J3: a workbook whose sheets are not in the known list asks the user for a sheet, recognises
    ' the workbook-level layout (its texts are the stand-in's placeholders here), shows the progress
    ' window and starts reading rows; the layout's column letters are hidden strings, so the first
    ' cell address is not valid and the import gives Nothing, logged by ReadRows.
    <Fact>
    Public Sub WorkbookImportPicksSheetAndStopsAtHiddenColumnLetters()
        Dim file As String = MakeWorkbook("xls",
            Sub(book)
                Dim sheet As ISheet = book.CreateSheet("28942")
                Dim header As IRow = sheet.CreateRow(0)
                header.CreateCell(0).SetCellValue("28988")
                header.CreateCell(1).SetCellValue("29046")
                header.CreateCell(2).SetCellValue("29076")
                For r As Integer = 5 To 9
                    sheet.CreateRow(r).CreateCell(0).SetCellValue("NV" & r)
                Next
                book.CreateSheet("28966")
            End Sub)
        Dim before As Long = LogLength()
        Dim listed As Integer = -1
        Dim tick As Timer = CloseWhenShown(Of SheetSelector.SheetSelectionForm)(
            Sub(picker)
                listed = picker.cb_TenSheet.Items.Count
                picker.SetSelectedSheetIndex(0)
                picker.DialogResult = DialogResult.OK
            End Sub)
        Dim result As Byte() = Transfer.ByteHelpers.SerializeToBytes(file, Nothing)
        tick.Dispose()
        Assert.Equal(2, listed)
        Assert.Null(result)
        Dim added As String = LogAfter(before)
        Assert.Contains(vbTab & "22308" & vbTab, added)
        Assert.Contains("260866", added)
        IO.File.Delete(file)
    End Sub

    ' J4: fixed 286-character records after the marker become rows of 16 fields. The file is
    ' single-byte: "Ã©" (C3 A9) stays two characters (then converted by ConvertRecordText), so the fields after
    ' it keep their places.
    <Fact>
    Public Sub RecordFileRowsKeepTheirFieldsInSingleByteText()
        Dim record As Func(Of String, String, String) =
            Function(code, description) code.PadRight(10) & description.PadRight(200) & "01/25".PadRight(10) &
                "1500".PadRight(11) & "2500".PadRight(15) & "3500".PadRight(15) & "4500".PadRight(15) & "3".PadRight(5) & "4".PadRight(5)
        Dim text As String = "31176" & "31190" & record("NV01", "Cafe Ã©") & record("NV02", "Tra") & ChrW(26)
        Dim file As String = TempFile("dat")
        IO.File.WriteAllBytes(file, Encoding.GetEncoding(1252).GetBytes(text))
        Dim rows As String() = Decoded(Records.RecordFileReader.ReadRecordBytes(file), Resources2.StringTable.GetString(31238))
        Assert.Equal(2, rows.Length)
        Assert.Equal(New String() {"NV01", Converters.ValueConverter.ConvertRecordText("Cafe Ã©"), "01/25", "", "", "", "", "", "1500", "2500", "0", "3500", "4500", "1", "3", "4", ""}, Fields(rows(0)))
        Assert.Equal("NV02", Fields(rows(1))(0))
        IO.File.Delete(file)
    End Sub

    ' J5: the three readers that had no file: tab-separated text, comma-separated text (quoted
    ' fields) and a DataSet XML file, each to rows of 16 fields.
    <Fact>
    Public Sub TextCsvAndXmlReadersGiveRowsOf16Fields()
        Dim key As String = Resources2.StringTable.GetString(22120)
        Dim txt As String = TempFile("txt")
        IO.File.WriteAllText(txt, "NV01" & vbTab & "Lê Thị B" & vbTab & "Kế toán" & vbCrLf & vbCrLf & "NV02" & vbTab & "Trần C" & vbCrLf, Encoding.UTF8)
        Dim rows As String() = Decoded(FileReaders.ByteSource.ReadTextFile(txt), key)
        Assert.Equal(2, rows.Length)
        Assert.Equal(17, Fields(rows(0)).Length)
        Assert.Equal("Lê Thị B", Fields(rows(0))(1))
        Assert.Equal("", Fields(rows(1))(2))

        Dim csv As String = TempFile("csv")
        IO.File.WriteAllText(csv, "NV01,""Lê, Thị B"",1500" & vbCrLf, Encoding.UTF8)
        rows = Decoded(FileReaders.ResourceLoader.ReadCsvFile(csv), key)
        Assert.Equal(New String() {"NV01", "Lê, Thị B", "1500"}, Fields(rows(0)).Take(3).ToArray())

        Dim table As New DataTable("NhanVien")
        table.Columns.Add("Ma")
        table.Columns.Add("Ten")
        table.Rows.Add("NV01", "Lê Thị B")
        Dim xml As String = TempFile("xml")
        table.WriteXml(xml)
        rows = Decoded(FileReaders.ResourceReader.ReadXmlFile(xml), key)
        Assert.Equal(New String() {"NV01", "Lê Thị B", ""}, Fields(rows(0)).Take(3).ToArray())
        For Each f As String In {txt, csv, xml}
            IO.File.Delete(f)
        Next
    End Sub

    ' The progress window (OptionsForm) has its bar, and Escape closes it as Cancel.
    <Fact>
    Public Sub ProgressWindowClosesOnEscape()
        Using form As New Dialogs.OptionsForm()
            form.ProgressBar1.Maximum = 9
            form.ProgressBar1.Minimum = 5
            form.ProgressBar1.Value = 7
            GetType(Form).GetMethod("OnKeyDown", Reflection.BindingFlags.Instance Or Reflection.BindingFlags.NonPublic).Invoke(form, New Object() {New KeyEventArgs(Keys.Escape)})
            Assert.Equal(DialogResult.Cancel, form.DialogResult)
        End Using
    End Sub

End Class
