Imports System.Drawing.Printing
Imports Zendaria.Zendaria.ZendariaPrint

''' <summary>
''' The print part: the salary report (prTienLuong), the preview, page setup, the header/footer
''' editor, the print dialog and printing to the virtual PDF printer "PDF" (cups-pdf), read back
''' with pdftotext.
''' </summary>
Public Class PrintingTests

    ''' <summary>Runs f on the program's UI thread.</summary>
    Private Shared Function OnUi(Of T)(ByVal f As Func(Of T)) As T
        ' Gets the running main form and runs f through Invoke, which blocks until f has returned
        ' on the UI thread, so any control created or read inside f belongs to that thread; unlike
        ' a BeginInvoke helper, there is no timeout, and a dialog left open inside f keeps the
        ' test waiting.
        Dim form As MainForm = StartTests.StartProgram()
        Return CType(form.Invoke(f), T)
    End Function

    ''' <summary>Fresh print options, A4 portrait paper, no guides.</summary>
    Private Shared Sub ResetOptions()
        ' Print options, paper size, the guide flag and the document path are shared program state
        ' that every test here reads, so each test starts by replacing them; otherwise a landscape
        ' switch, a start page or a path set by one test would change the page sizes and texts
        ' that the next one expects.
        AppCore.AppState.CurrentPrintOptions = New Printing.PageLayout
        AppCore.AppState.CurrentPaperSize = AppCore.AppState.PaperSize_Default
        Reporting.Separators.ShowMarginGrids = False
        Reporting.Separators.DocumentPath = ""
    End Sub

    ''' <summary>
    ''' A table laid out as the grid's: title in row 0, headings in rows 3-4 (a group "Luong" over
    ''' "Co ban" and "Phu cap"), data from row 5; column 4 has no heading and is not printed.
    ''' </summary>
    Friend Shared Function SalaryTable(ByVal dataRows As Integer) As DataTable
        ' Every cell is a string column named k0 to k4, so the report sees text only; with
        ' dataRows = 0 the table still has its five layout rows (0 to 4) and no data.
        Dim t As New DataTable
        For c As Integer = 0 To 4
            t.Columns.Add("k" & c, GetType(String))
        Next
        t.Rows.Add("BANG LUONG", "", "", "", "")
        t.Rows.Add("", "", "", "", "")
        t.Rows.Add("", "", "", "", "")
        ' Row 3 heads only columns 0 to 2 and row 4 only columns 2 and 3, so column 4 stays
        ' without any heading; the report leaves it out, which gives the ColumnCount of 4 checked
        ' below.
        t.Rows.Add("STT", "Ho ten", "Luong", "", "")
        t.Rows.Add("", "", "Co ban", "Phu cap", "")
        For i As Integer = 1 To dataRows
            ' Column 4 holds "hidden1", "hidden2" and so on, so the printing test can check that
            ' an unheaded column never reaches the PDF.
            t.Rows.Add(CStr(i), "Nhan vien " & i, CStr(1000 + i), "200", "hidden" & i)
        Next
        Return t
    End Function

    <Fact>
    Public Sub PreviewShowsTheSalaryTableAndTurnsToLandscape()
        ResetOptions()
        Dim result As String = OnUi(Function()
                                        Dim f As New PrintPreviewUi.PrintPreviewForm
                                        Dim doc As New prTienLuong(SalaryTable(120))
                                        f.SetDocument(doc)
                                        f.Show()
                                        ' Pumps pending messages so the shown form has laid out
                                        ' and rendered its first page before the status text, page
                                        ' image and scroll bar are read.
                                        Application.DoEvents()
                                        ' The status reads like "Trang 1 / 5", with the image size
                                        ' appended, so splitting on spaces puts the page total at
                                        ' index 3; a portrait A4 page renders at 827 x 1169, one
                                        ' pixel per hundredth of an inch.
                                        Dim portrait As String = f.lb_Status.Text & " " & f.EtaPrintPreview1.pic_Main.Image.Size.ToString()
                                        Dim scrollMax As Integer = f.EtaPrintPreview1.VScrollBar1.Maximum
                                        f.cmd_Landscape.PerformClick()
                                        Dim landscape As String = f.lb_Status.Text & " " & f.EtaPrintPreview1.pic_Main.Image.Size.ToString()
                                        f.Close()
                                        ' The four results are joined with ";" so that a single
                                        ' Invoke can return them; the lambda closes the form
                                        ' itself, so no preview is left open for later tests.
                                        Return portrait & ";" & landscape & ";" & doc.ColumnCount & ";" & scrollMax
                                    End Function)
        Dim parts As String() = result.Split(";"c)
        Assert.StartsWith("Trang 1 / ", parts(0))
        Assert.EndsWith("{Width=827, Height=1169}", parts(0))
        Assert.EndsWith("{Width=1169, Height=827}", parts(1))
        ' Landscape pages hold fewer rows, so there are more of them.
        Assert.True(CInt(parts(1).Split(" "c)(3)) > CInt(parts(0).Split(" "c)(3)), result)
        ' Five table columns minus the unheaded column 4 gives 4.
        Assert.Equal("4", parts(2))
        ' One scroll position per page.
        Assert.Equal(CInt(parts(0).Split(" "c)(3)) - 1, CInt(parts(3)))
    End Sub

    <Fact>
    Public Sub PreviewZoomStartNumberAndMarginGuides()
        ResetOptions()
        Dim result As String = OnUi(Function()
                                        Dim f As New PrintPreviewUi.PrintPreviewForm
                                        f.SetDocument(New prTienLuong(SalaryTable(3)))
                                        f.Show()
                                        Application.DoEvents()
                                        f.cmd_Zoom.PerformClick()
                                        ' After the first zoom click the page is shown at full
                                        ' size, which means one pixel per unit and so a width of
                                        ' 827.
                                        Dim fullSize As Boolean = f.EtaPrintPreview1.pic_Main.Width = 827
                                        ' Back to fit mode: its sizing reads the page count by a hidden name
                                        ' and stops there (logged), so only the flag is checked.
                                        f.cmd_Zoom.PerformClick()
                                        Dim fitted As Boolean = f.EtaPrintPreview1._isLayoutCurrent
                                        ' A start page of 7 is expected to become PageNumberOffset
                                        ' 6, the number added to the page index when numbering.
                                        f.txt_StartPageNum.Text = "7"
                                        f.txt_StartPageNum.Focus()
                                        ' Focus is moved off the start-page box and messages are
                                        ' pumped before the offset is read, so whatever the box
                                        ' does on leaving focus has run by then.
                                        f.cmd_Zoom.Focus()
                                        Application.DoEvents()
                                        Dim offset As Integer = AppCore.AppState.CurrentPrintOptions.PageNumberOffset
                                        f.chk_ShowMarginGrids.Checked = True
                                        ' Ticking the box sets the shared
                                        ' Reporting.Separators.ShowMarginGrids flag, which the
                                        ' result string reports; the page image read next is
                                        ' expected to carry the guides.
                                        Dim img As Bitmap = CType(f.EtaPrintPreview1.pic_Main.Image, Bitmap)
                                        ' The left-margin guide runs down the page at 2 cm (79 units), the
                                        ' right one 1 cm from the right edge (827 - 39 = 788).
                                        Dim left As Color = img.GetPixel(79, 600)
                                        Dim right As Color = img.GetPixel(788, 600)
                                        f.Close()
                                        ' A pixel counts as a guide when it is strongly blue (B >
                                        ' 200, R < 100); together with the other values this gives
                                        ' one space-separated string to compare in one assertion.
                                        Return fullSize & " " & fitted & " " & offset & " " & Reporting.Separators.ShowMarginGrids & " " & (left.B > 200 AndAlso left.R < 100) & " " & (right.B > 200 AndAlso right.R < 100)
                                    End Function)
        ' Clears the shared flag on the test thread, after OnUi has returned, so that later tests
        ' do not render margin guides.
        Reporting.Separators.ShowMarginGrids = False
        Assert.Equal("True True 6 True True True", result)
    End Sub

    <Fact>
    Public Sub PageSetupStoresMarginsAndDrawsTheHeaderChoice()
        ResetOptions()
        Dim result As String = OnUi(Function()
                                        Dim f As New PageSetup.PageSetupForm
                                        ' ShowDialog blocks until the form closes, so the edits
                                        ' are made from its Shown event, which runs inside the
                                        ' dialog's own message loop.
                                        AddHandler f.Shown, Sub()
                                                                f.cb_Header.SelectedIndex = 1
                                                                f.txt_MarginLeft.Text = "1.5"
                                                                f.txt_MarginFooter.Text = "0.8"
                                                                f.cmd_OK.PerformClick()
                                                            End Sub
                                        Dim answer As DialogResult = f.ShowDialog()
                                        ' Reads the chosen header text and whether a header
                                        ' picture was drawn after the dialog has closed, from the
                                        ' fields the form keeps.
                                        Return answer.ToString() & " " & f._headerText & " " & (f.pic_Header.Image IsNot Nothing)
                                    End Function)
        ' Header choice 1 yields the header text "Kopfzeile 2"; the margins typed as "1.5" and
        ' "0.8" come back as the float factors 1.5 and 0.8.
        Assert.Equal("OK Kopfzeile 2 True", result)
        Assert.Equal(1.5F, AppCore.AppState.CurrentPrintOptions.LeftMarginFactor)
        Assert.Equal(0.8F, AppCore.AppState.CurrentPrintOptions.FooterFactor)
    End Sub

    <Fact>
    Public Sub HeaderFooterEditorInsertsTheCodesTheBandsReplace()
        Dim result As String = OnUi(Function()
                                        Dim texts As New List(Of String)
                                        ' The same steps run once as a header editor and once as a
                                        ' footer editor, so that the codes the two modes insert
                                        ' can be compared.
                                        For Each footer As Boolean In New Boolean() {False, True}
                                            Dim f As New App.HeaderFooter.HeaderFooterDialog
                                            f.IsFooter = footer
                                            AddHandler f.Shown, Sub()
                                                                    f.txt_Center.Focus()
                                                                    ' With the caret at the start of the centre box,
                                                                    ' each code button inserts at the caret; the codes
                                                                    ' end up in click order ahead of the existing "C".
                                                                    f.txt_Center.SelectionStart = 0
                                                                    f.cmdX_Page.PerformClick()
                                                                    f.cmdX_Pages.PerformClick()
                                                                    f.cmdX_Path.PerformClick()
                                                                    f.txt_Right.Text = "R"
                                                                    f.cmd_OK.PerformClick()
                                                                End Sub
                                            ' Format is set before ShowDialog, so the left text
                                            ' "L" and the centre text "C" are already loaded when
                                            ' Shown runs; sections are separated by "|".
                                            f.Format = "L|C"
                                            f.ShowDialog()
                                            texts.Add(f.Format)
                                        Next
                                        Return String.Join(" ", texts)
                                    End Function)
        ' The header run gives &P, &GTP and &FP, while the footer run gives #Row#, #Page# and a
        ' code taken from the string table for the path button.
        Assert.Equal("L|&P&GTP&FPC|R L|#Row##Page#" & Resources2.StringTable.GetString(75090) & "C|R", result)
    End Sub

    <Fact>
    Public Sub PrintDialogListsThePrinterAndTakesRangeAndCopies()
        ResetOptions()
        Dim result As String = OnUi(Function()
                                        Dim f As New PrintingUi.PrintDialog
                                        ' Starts the dialog from the settings that the freshly
                                        ' reset options build.
                                        f.SetPrinterSettings(AppCore.AppState.CurrentPrintOptions.BuildPrinterSettings())
                                        AddHandler f.Shown, Sub()
                                                                f.cb_Printers.SelectedItem = "PDF"
                                                                f.opt_PrintFromTo.Checked = True
                                                                ' The upper bound is set before the lower one; the
                                                                ' returned settings are expected to show 1-2 for
                                                                ' boxes set to 2 and 3, with 2 copies.
                                                                f.nud_ToPage.Value = 3
                                                                f.nud_FromPage.Value = 2
                                                                f.nud_Copies.Value = 2
                                                                f.cmd_OK.PerformClick()
                                                            End Sub
                                        Dim answer As DialogResult = f.ShowDialog()
                                        Dim ps As PrinterSettings = f.GetPrinterSettings()
                                        Return answer.ToString() & " " & ps.PrinterName & " " & ps.PrintRange.ToString() & " " & ps.FromPage & "-" & ps.ToPage & " x" & ps.Copies
                                    End Function)
        Assert.Equal("OK PDF SomePages 1-2 x2", result)
    End Sub

    <Fact>
    Public Sub PrintDialogShowsThePrintersDetailsFromTheManagementService()
        ResetOptions()
        Dim result As String = OnUi(Function()
                                        Dim f As New PrintingUi.PrintDialog
                                        Dim ps As New PrinterSettings With {.PrinterName = "PDF"}
                                        Dim details As String = Nothing
                                        ' The handler is added before ShowDialog, so it runs on a
                                        ' tick of the dialog's own printer-info timer; it copies
                                        ' the four detail labels and cancels. details stays
                                        ' Nothing if the timer never ticks.
                                        AddHandler f.Timer_GetPrinterInfo.Tick, Sub()
                                                                                    details = f.lb_prStatus.Text & "|" & f.lb_prType.Text & "|" & f.lb_prWhere.Text & "|" & f.lb_prComment.Text
                                                                                    f.cmd_Cancel.PerformClick()
                                                                                End Sub
                                        f.SetPrinterSettings(ps)
                                        f.ShowDialog()
                                        Return details
                                    End Function)
        ' These are the values reported for the cups-pdf queue named "PDF": its state, its driver,
        ' its device address and its comment.
        Assert.Equal("Idle|Generic CUPS-PDF Printer (w/ options)|cups-pdf:/|PDF", result)
    End Sub

    <Fact>
    Public Sub PrintingWritesThePagesWithHeaderAndFooterCodes()
        ResetOptions()
        Dim options As Printing.PageLayout = AppCore.AppState.CurrentPrintOptions
        options.StartPageNumber = 7
        ' The path printed by the &FP&FN codes; the assertions below look for it in full and for
        ' its file name alone.
        Reporting.Separators.DocumentPath = "/data/luong/thang12.xls"
        Dim doc As New prTienLuong(SalaryTable(80))
        ' A header with "|" sections: left holds the path codes, centre holds "Trang page /
        ' total", and right is empty.
        doc.txt_Month.Text = "&FP&FN|Trang &P / &GTP|"
        ' The footer text uses "^" between sections, as the FooterList check further down also
        ' shows; #Row# is the page number and #Page# the page total, as the editor test shows.
        doc.txt_Year.Text = "So #Row# cua #Page#^^Tep " & Resources2.StringTable.GetString(75106)
        ' The page count is taken before printing, so the PDF's page count can be compared with
        ' it.
        Dim pages As Integer = doc.PageCount
        ' The preview's print button: the dialog picks the PDF printer and all pages.
        Dim text As String = PrintAndRead(Sub() OnUi(Function()
                                                          ' Everything runs on the UI thread, because the
                                                          ' preview and the dialog are controls; OnUi returns
                                                          ' only once the print click and the Close have both
                                                          ' finished.
                                                          Dim f As New PrintPreviewUi.PrintPreviewForm
                                                          f.SetDocument(doc)
                                                          f.Show()
                                                          ' The print dialog is answered from inside the print
                                                          ' click, so this polling timer must already run
                                                          ' before the click; it stops itself once it finds
                                                          ' the dialog.
                                                          Dim t As New Timer With {.Interval = 200}
                                                          AddHandler t.Tick, Sub()
                                                                                 Dim dialog As PrintingUi.PrintDialog = Application.OpenForms.OfType(Of PrintingUi.PrintDialog)().FirstOrDefault()
                                                                                 If dialog Is Nothing Then Exit Sub
                                                                                 t.Stop()
                                                                                 dialog.cb_Printers.SelectedItem = "PDF"
                                                                                 dialog.opt_PrintAllPage.Checked = True
                                                                                 dialog.cmd_OK.PerformClick()
                                                                             End Sub
                                                          t.Start()
                                                          f.cmd_Print.PerformClick()
                                                          f.Close()
                                                          Return True
                                                      End Function))
        ' pdftotext ends each page with a form feed (character 12); splitting on it leaves an
        ' empty trailing piece, so only the non-blank pieces are counted as pages.
        Assert.Equal(pages, text.Split(ChrW(12)).Count(Function(p) p.Trim() <> ""))
        Assert.Contains("Trang 7 / " & pages, text)
        ' Page numbers start at 7 while the total stays unshifted: with 3 pages, the last page
        ' reads "Trang 9 / 3", that is 6 + 3.
        Assert.Contains("Trang " & (6 + pages) & " / " & pages, text)
        Assert.Contains("/data/luong/thang12.xls", text)
        Assert.Contains("Tep thang12.xls", text)
        Assert.Contains("So 7 cua " & pages, text)
        Assert.Contains("Nhan vien 80", text)
        Assert.Contains("Phu cap", text)
        ' Column 4 has no heading, so its "hidden" values must be absent from the printed text.
        Assert.DoesNotContain("hidden1", text)
    End Sub

    <Fact>
    Public Sub PrintingTheCurrentPagePrintsPageToPrintOnly()
        ResetOptions()
        Dim options As Printing.PageLayout = AppCore.AppState.CurrentPrintOptions
        ' Without any dialog, the PDF comes from ApplySettings alone, going to the printer named
        ' here.
        options.PrinterName = "PDF"
        Dim doc As New prTienLuong(SalaryTable(80))
        doc.txt_Month.Text = "Trang &P"
        ' PageToPrint 1 is expected to print the page numbered 2, so the index counts from 0, and
        ' exactly one page comes out.
        doc.PageToPrint = 1
        Dim text As String = PrintAndRead(Sub() doc.ApplySettings())
        Assert.Equal(1, text.Split(ChrW(12)).Count(Function(p) p.Trim() <> ""))
        Assert.Contains("Trang 2", text)
    End Sub

    <Fact>
    Public Sub PrintRectangleIsThePageLessTheMarginsAndTheUnprintableStrip()
        ResetOptions()
        Dim options As Printing.PageLayout = AppCore.AppState.CurrentPrintOptions
        ' No printer chosen: the print area is empty and adds no strip.
        Assert.Equal(New Rectangle(79, 20, 709, 1110), options.GetPrintRectangle())
        options.SetLandscape(True)
        ' In landscape the page is 1169 x 827, so 1169 - 79 - 39 = 1051 and 827 - 20 - 39 = 768,
        ' with the same left and top margins.
        Assert.Equal(New Rectangle(79, 20, 1051, 768), options.GetPrintRectangle())
        ' A printer whose printable area leaves 16 units on each side narrows it by that strip.
        options.SetPrintArea(New RectangleF(16, 16, 795, 1137))
        ' The 16-unit strip is taken off each size once: 1051 - 16 = 1035 and 768 - 16 = 752,
        ' while the origin stays at 79, 20.
        Assert.Equal(New Rectangle(79, 20, 1035, 752), options.GetPrintRectangle())
        ' With the same margin, the header guide lies on the top-margin guide.
        options.SetPrintArea(New RectangleF(16, 30, 795, 1137))
        options.HeaderFactor = options.TopMarginFactor
        ' The field table is rebuilt after the header factor changes; the two guide positions are
        ' then compared through their string-table keys.
        options.BuildPrintFields()
        Assert.Equal(options.PrintFields(Resources2.StringTable.GetString(64372)), options.PrintFields(Resources2.StringTable.GetString(64290)))
    End Sub

    <Fact>
    Public Sub ReportAlwaysHasAPageAndPrintsOnlyHeadedColumns()
        ResetOptions()
        ' A missing table, a table without columns, and a table with only its layout rows each
        ' still give exactly one blank A4 portrait page.
        For Each table As DataTable In New DataTable() {Nothing, New DataTable, SalaryTable(0)}
            Dim doc As New prTienLuong(table)
            Assert.Equal(1, doc.PageCount)
            Assert.Equal(New Size(827, 1169), doc.PageImage().Size)
        Next
        ' Even with a single data row, only the four headed columns are counted.
        Assert.Equal(4, New prTienLuong(SalaryTable(1)).ColumnCount)
        ' Without heading rows every column is printed.
        Dim plain As New DataTable
        plain.Columns.Add("a")
        plain.Columns.Add("b")
        plain.Rows.Add("x", "y")
        Assert.Equal(2, New prTienLuong(plain).ColumnCount)
        ' 200 rows need more pages than 20, so the data is split over pages by row count.
        Assert.True(New prTienLuong(SalaryTable(200)).PageCount > New prTienLuong(SalaryTable(20)).PageCount)
    End Sub

    <Fact>
    Public Sub FooterMadeInTheEditorKeepsItsThreeSections()
        ResetOptions()
        Dim result As String = OnUi(Function()
                                        Dim f As New PageSetup.PageSetupForm
                                        ' The editor opens from inside cmd_Footer's click, so this
                                        ' timer has to be started before that click in order to
                                        ' find and fill it.
                                        Dim t As New Timer With {.Interval = 200}
                                        AddHandler t.Tick, Sub()
                                                               Dim editor As App.HeaderFooter.HeaderFooterDialog = Application.OpenForms.OfType(Of App.HeaderFooter.HeaderFooterDialog)().FirstOrDefault()
                                                               If editor Is Nothing Then Exit Sub
                                                               t.Stop()
                                                               editor.txt_Left.Text = "A"
                                                               editor.txt_Center.Text = "B"
                                                               editor.txt_Right.Text = "C"
                                                               editor.cmd_OK.PerformClick()
                                                           End Sub
                                        AddHandler f.Shown, Sub()
                                                                f.TabControl1.SelectedTab = f.TabPage_HeaderFooter
                                                                t.Start()
                                                                f.cmd_Footer.PerformClick()
                                                                ' OK is clicked only after cmd_Footer returns, that
                                                                ' is, after the timer has closed the editor.
                                                                f.cmd_OK.PerformClick()
                                                            End Sub
                                        f.ShowDialog()
                                        Dim footer As New Zendaria.Zendaria.EtaPrint.cPageFooter
                                        footer.Sections = f._footerText
                                        ' The footer text the form kept is split back into its
                                        ' three sections through cPageFooter, and the shared
                                        ' FooterList is expected to end with the same sections
                                        ' joined by "^".
                                        Return footer.LeftSection & footer.CenterSection & footer.RightSection & " " & AppCore.AppState.CurrentPrintOptions.FooterList.EndsWith("A^B^C")
                                    End Function)
        Assert.Equal("ABC True", result)
    End Sub

    <Fact>
    Public Sub MenuPrintPreviewBuildsTheReportFromTheGridAndStopsAtAHiddenMemberName()
        ResetOptions()
        Dim log As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "error.log")
        ' Only the log text added after this point is checked, so older entries in error.log
        ' cannot satisfy the assertions.
        Dim before As Integer = If(File.Exists(log), File.ReadAllText(log).Length, 0)
        Dim open As Integer = OnUi(Function()
                                       Dim form As MainForm = StartTests.StartProgram()
                                       Dim kept As DataTable = form.UTienLuong1.GridTL1.GetTable()
                                       ' The grid's own table is swapped for a three-row salary
                                       ' table and then put back, so the main form is left as it
                                       ' was.
                                       form.UTienLuong1.GridTL1.SetTable(SalaryTable(3))
                                       form.mnuPrintPreview.PerformClick()
                                       form.UTienLuong1.GridTL1.SetTable(kept)
                                       Return Application.OpenForms.OfType(Of PrintPreviewUi.PrintPreviewForm)().Count()
                                   End Function)
        ' No preview form stays open after the menu click.
        Assert.Equal(0, open)
        ' The document is built from the grid's table; then AppState reads a document member whose
        ' name is a hidden string (74026) and returns before the preview is shown.
        Dim added As String = File.ReadAllText(log).Substring(before)
        Assert.Contains("74048", added)
        Assert.Contains("'74026' on type 'prTienLuong'", added)
    End Sub

    <Fact>
    Public Sub MenuPrintOpensThePrintDialog()
        Dim result As String = OnUi(Function()
                                        Dim form As MainForm = StartTests.StartProgram()
                                        Dim seen As String = ""
                                        Dim t As New Timer With {.Interval = 200}
                                        AddHandler t.Tick, Sub()
                                                               Dim dialog As PrintingUi.PrintDialog = Application.OpenForms.OfType(Of PrintingUi.PrintDialog)().FirstOrDefault()
                                                               If dialog Is Nothing Then Exit Sub
                                                               t.Stop()
                                                               ' The dialog opened from the menu is expected to
                                                               ' start with the current-page option checked, and
                                                               ' its settings report the range as Selection.
                                                               seen = dialog.opt_PrintCurrentPage.Checked & " " & dialog.GetPrinterSettings().PrintRange.ToString()
                                                               dialog.cmd_Cancel.PerformClick()
                                                           End Sub
                                        t.Start()
                                        ' The click returns once the dialog is closed, and by then
                                        ' the timer's tick has filled seen.
                                        form.mnuPrint.PerformClick()
                                        Return seen
                                    End Function)
        Assert.Equal("True Selection", result)
    End Sub

    ''' <summary>Runs print, waits for cups-pdf's new file in ~/PDF (its default Out folder) and gives its text.</summary>
    Friend Shared Function PrintAndRead(ByVal print As Action) As String
        Dim folder As String = Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.UserProfile), "PDF")
        ' Lists the PDFs that already exist, so that only a file that appears after print counts
        ' as its output.
        Dim before As New HashSet(Of String)(If(Directory.Exists(folder), Directory.GetFiles(folder, "*.pdf"), New String() {}))
        print()
        Dim found As String = Nothing
        ' A single deadline of 90 seconds covers both waits: the wait for the file to appear and
        ' the wait for it to stop growing.
        Dim until As Date = Now.AddSeconds(90)
        Do While found Is Nothing AndAlso Now < until
            Threading.Thread.Sleep(500)
            ' Polls every half second; FirstOrDefault returns Nothing until a PDF not in the
            ' earlier list shows up.
            If Directory.Exists(folder) Then found = Directory.GetFiles(folder, "*.pdf").FirstOrDefault(Function(p) Not before.Contains(p))
        Loop
        Assert.True(found IsNot Nothing, "no PDF appeared in " & folder)
        ' cups-pdf may still be writing: wait until the size stays the same.
        Dim size As Long = -1
        Do While size <> New FileInfo(found).Length AndAlso Now < until
            size = New FileInfo(found).Length
            Threading.Thread.Sleep(500)
        Loop
        ' The "-" output argument makes pdftotext write to standard output, and -layout keeps each
        ' line's columns in place.
        Dim psi As New Diagnostics.ProcessStartInfo("pdftotext", "-layout """ & found & """ -") With {.UseShellExecute = False, .RedirectStandardOutput = True}
        Using p As Diagnostics.Process = Diagnostics.Process.Start(psi)
            ' All output is read before WaitForExit, so a full output pipe cannot leave pdftotext
            ' waiting on a reader that is itself waiting for it to exit.
            Dim text As String = p.StandardOutput.ReadToEnd()
            p.WaitForExit()
            Return text
        End Using
    End Function

End Class
