' Shows a late-bound document page by page inside an ImageViewerControl and lets the user change
' orientation, header and footer, start page number, margin grids and printer settings before
' printing. Load picks an A4 paper size once into shared app state, then InitializePreview syncs
' the status label, scrollbar and image to the document, and only then is the viewer bound to it.
' Every handler that changes a layout setting calls RefreshPreview to resync. Print options are
' shared through AppCore.AppState.CurrentPrintOptions. SetDocument must run before the form loads,
' otherwise every late-bound access fails on the bare Object and is only logged.
Imports System.Drawing.Printing

Namespace PrintPreviewUi
Partial Friend Class PrintPreviewForm

    ''' <summary>
    ''' Members such as PageToPrint, CurrentPage, PageCount and PageImage are resolved by late
    ''' binding at run time. A missing member raises an exception, which each handler's Catch logs.
    ''' </summary>
    Private _document As Object = New Object
    ''' <summary>
    ''' Held True while Load writes chk_ShowMarginGrids.Checked, so CheckedChanged returns early
    ''' instead of refreshing a preview that is still being set up.
    ''' </summary>
    Private _isInitializing As Boolean = False

    Public Sub New()
        Bootstrap.AppBootstrap.RegisterInstance(Me)

        ' This call is required by the Windows Form Designer.
        InitializeComponent()
    End Sub

    Public Function GetDocument() As Object
        Return _document
    End Function

    ''' <summary>
    ''' No type check is made, so the value must expose every late-bound member the handlers use, or
    ''' each handler logs and returns.
    ''' </summary>
    Public Sub SetDocument(ByVal value As Object)
        _document = value
    End Sub

    Private Sub PrintPreviewForm_KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs) Handles MyBase.KeyDown
        If e.KeyCode = Keys.Escape Then
            ' Setting DialogResult on a form shown with ShowDialog closes it.
            DialogResult = DialogResult.Cancel
        End If
    End Sub

    ''' <summary>
    ''' pageIndex is zero-based. For pageIndex 0 and pageCount 5 the label reads 1 / 5, Next is
    ''' enabled (0 &lt; 4) and Prev is disabled. At pageIndex 4 Next is disabled instead.
    ''' </summary>
    Private Sub EtaPrintPreview1_PositionChanged(ByVal pageIndex As Integer, ByVal pageCount As Integer) Handles EtaPrintPreview1.PositionChanged
        Try

            lb_Status.Text = "Trang " & pageIndex + 1 & " / " & pageCount

            ' PageImage is indexed by page here, while the other paths read it with no argument
            ' after setting PageToPrint.
            EtaPrintPreview1.pic_Main.Image = _document.PageImage(pageIndex)
            cmd_NextPage.Enabled = pageIndex < pageCount - 1
            cmd_PrevPage.Enabled = pageIndex > 0

        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Lỗi xem trước trang in", "")
            Exit Sub
        End Try

    End Sub

    Private Sub InitializePreview()

        Dim obj As ImageViewer.ImageViewerControl

        Try

            ' PageToPrint must follow CurrentPage before PageImage is read further down.
            _document.PageToPrint = _document.CurrentPage
            AppCore.AppState.CurrentPrintOptions.ColumnCount = CInt(_document.ColumnCount)

            obj = EtaPrintPreview1
            obj._isUpdatingScroll = True
            obj.VScrollBar1.Value = 0

            ' With zero or one page, Maximum stays at 1 rather than 0 and both navigation buttons
            ' are disabled. For PageCount 5, Maximum becomes 4, giving positions 0 to 4, one per
            ' page.
            If _document.PageCount <= 1 Then
                obj.VScrollBar1.Maximum = 1
                cmd_NextPage.Enabled = False
                cmd_PrevPage.Enabled = False
            Else
                obj.VScrollBar1.Maximum = CInt(_document.PageCount - 1)
            End If

            obj._isUpdatingScroll = False
            obj = Nothing

            lb_Status.Text = "Trang " & _document.CurrentPage + 1 & " / " & _document.PageCount

            EtaPrintPreview1.pic_Main.Image = _document.PageImage
            ' BuildPrintFields runs last, after the image has been taken from the document.
            AppCore.AppState.CurrentPrintOptions.BuildPrintFields()

        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Lỗi: Cài đặt ban đầu của bản xem trước bản in", "")
            Exit Sub
        End Try

    End Sub

    Private Sub PrintPreviewForm_Load(ByVal sender As Object, ByVal e As EventArgs) Handles MyBase.Load

        Try
            Dim Pg As PaperSize
            Dim objEtaPrintPreview As ImageViewer.ImageViewerControl
            ' The A4 search runs against the default printer only until it succeeds. If no A4 size
            ' is listed, the flag stays False and the search repeats on the next load. Its own Try
            ' lets the rest of Load continue on printer errors.
            If AppCore.AppState.IsPaperSizeLoaded = False Then
                Try
                    With New PrinterSettings
                        For Each Pg In .PaperSizes
                            If Pg.Kind = PaperKind.A4 Then
                                AppCore.AppState.CurrentPaperSize = Pg
                                AppCore.AppState.IsPaperSizeLoaded = True
                                Exit For
                            End If
                        Next
                    End With
                Catch ex As Exception
                    Logging.ErrorLogger.LogError(ex, "Lỗi thiết lập in", "")
                End Try

            End If
            ' The host is set before InitializePreview and SetDataSource, which both drive the
            ' viewer.
            EtaPrintPreview1.SetHost(Me)


            InitializePreview()

            objEtaPrintPreview = EtaPrintPreview1
            objEtaPrintPreview.SetDataSource(_document)
            ' The first layout passes True. cmd_Zoom later inverts _isLayoutCurrent, and
            ' RefreshPreview passes the current value through unchanged.
            objEtaPrintPreview.UpdateLayout(True, 0, 0)
            objEtaPrintPreview = Nothing
            _isInitializing = True

            chk_ShowMarginGrids.Checked = Reporting.Separators.ShowMarginGrids

            _isInitializing = False

        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Lỗi load form hiển thị nội dung trước khi in", "")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' Differs from InitializePreview in three ways: the scrollbar is positioned at CurrentPage
    ''' instead of 0, the data source is rebound, and the current layout mode is kept. Landscape,
    ''' page setup and the margin-grid checkbox all call it.
    ''' </summary>
    Friend Sub RefreshPreview()
        Dim objEtaPrintPreview As ImageViewer.ImageViewerControl
        Dim singlePage As Boolean
        Try
            _document.PageToPrint = _document.CurrentPage

            lb_Status.Text = "Trang " & _document.CurrentPage + 1 & " / " & _document.PageCount

            objEtaPrintPreview = EtaPrintPreview1
            objEtaPrintPreview._isUpdatingScroll = True
            ' Value is written before Maximum, so CurrentPage must already fit the previous
            ' Maximum. Otherwise ScrollBar raises an out-of-range exception, which the Catch logs.
            objEtaPrintPreview.VScrollBar1.Value = CInt(_document.CurrentPage)

            singlePage = _document.PageCount <= 1

            If singlePage Then
                objEtaPrintPreview.VScrollBar1.Maximum = 1
                cmd_NextPage.Enabled = False
                cmd_PrevPage.Enabled = False
            Else
                objEtaPrintPreview.VScrollBar1.Maximum = CInt(_document.PageCount - 1)
            End If

            objEtaPrintPreview._isUpdatingScroll = False
            objEtaPrintPreview.SetDataSource(_document)
            objEtaPrintPreview.UpdateLayout(EtaPrintPreview1._isLayoutCurrent, 0, 0)
            objEtaPrintPreview.pic_Main.Image = _document.PageImage
            objEtaPrintPreview = Nothing

            AppCore.AppState.CurrentPrintOptions.BuildPrintFields()

        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Lỗi thay đổi các thiết lập trước khi in, zoom, ngày", "")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The Finally block returns focus to the viewer's txt_Focus even after an error.
    ''' </summary>
    Private Sub cmd_Landscape_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_Landscape.Click
        Try

            AppCore.AppState.CurrentPrintOptions.SetLandscape(Not AppCore.AppState.CurrentPrintOptions.IsLandscape())
            RefreshPreview()

        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Lỗi Zoom", "")
            Exit Sub
        Finally
            EtaPrintPreview1.txt_Focus.Focus()
        End Try
    End Sub

    ''' <summary>
    ''' The dialog is seeded with settings built from the shared options. Only on OK are six fields
    ''' copied back and the document told to ApplySettings. Cancel leaves everything unchanged.
    ''' </summary>
    Private Sub cmd_Print_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_Print.Click
        Dim oPS As Printing.PageLayout
        Dim PS As PrintingUi.PrintDialog
        Dim blRes As Boolean
        Try

            PS = New PrintingUi.PrintDialog


            PS.SetPrinterSettings(AppCore.AppState.CurrentPrintOptions.BuildPrinterSettings())

            blRes = PS.ShowDialog = Windows.Forms.DialogResult.OK

            If blRes = False Then Exit Sub

            oPS = AppCore.AppState.CurrentPrintOptions

            oPS.PrinterName = PS.GetPrinterSettings.PrinterName
            oPS.Collate = PS.GetPrinterSettings.Collate

            oPS.Copies = PS.GetPrinterSettings.Copies
            oPS.PrintRange = PS.GetPrinterSettings.PrintRange
            oPS.FromPage = PS.GetPrinterSettings.FromPage
            oPS.ToPage = PS.GetPrinterSettings.ToPage

            oPS = Nothing

            _document.ApplySettings()

        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Lỗi khổ giấy", "")
            Exit Sub
        End Try
    End Sub

    ''' <summary>
    ''' The flag is only stored in app state. The preview is not redrawn.
    ''' </summary>
    Private Sub chk_InNhomKieuCu_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_InNhomKieuCu.CheckedChanged
        Try
            AppCore.AppState.PrintGroupOldStyle = chk_InNhomKieuCu.Checked
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Lỗi check", "")
        End Try
    End Sub

    ''' <summary>
    ''' One handler serves both buttons by comparing the late-bound Name of the sender. Any sender
    ''' other than cmd_NextPage scrolls backward.
    ''' </summary>
    Private Sub cmd_PageNavigation_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_PrevPage.Click, cmd_NextPage.Click
        Dim objEtaPrintPreview As ImageViewer.ImageViewerControl
        objEtaPrintPreview = EtaPrintPreview1
        If sender.Name = cmd_NextPage.Name Then
            objEtaPrintPreview.ScrollForward()
        Else
            objEtaPrintPreview.ScrollBackward()
        End If

        objEtaPrintPreview = Nothing
    End Sub

    Private Sub txt_StartPageNum_KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs) Handles txt_StartPageNum.KeyPress
        ' Only digits and Backspace get through. Any other key becomes Chr(0). Pasted text skips
        ' this check, so LostFocus validates again.
        If "1234567890".Contains(e.KeyChar) = False AndAlso e.KeyChar <> ControlChars.Back Then
            e.KeyChar = Chr(0)
        End If
    End Sub

    ''' <summary>
    ''' Text that is not numeric, including empty or pasted text, is reset to 1 in the box. Numeric
    ''' text is converted but not written back to the box.
    ''' </summary>
    Private Sub txt_StartPageNum_LostFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txt_StartPageNum.LostFocus
        Try
            Dim str As String = Trim(txt_StartPageNum.Text)

            If Not IsNumeric(str) Then
                str = "1"
                txt_StartPageNum.Text = str
            Else
                str = CStr(Converters.ValueConverter.ToDouble(str, 1))
            End If

            ' The comparison is done as Double but the value is stored through CInt. For example,
            ' pasted 2.5 differs from a stored 3 and is saved as 2, because CInt rounds to even.
            If AppCore.AppState.CurrentPrintOptions.StartPageNumber <> CDbl(str) Then
                AppCore.AppState.CurrentPrintOptions.StartPageNumber = CInt(str)

                ' Only the image is redrawn here, without a full RefreshPreview.
                EtaPrintPreview1.pic_Main.Image = _document.PageImage
            End If
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Lỗi nhảy trang", "")
        End Try
    End Sub

    Private Sub cmd_Zoom_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_Zoom.Click
        Dim objEtaPrintPreview As ImageViewer.ImageViewerControl
        Try

            objEtaPrintPreview = EtaPrintPreview1
            ' Each click flips between the two layout modes tracked by _isLayoutCurrent.
            objEtaPrintPreview.UpdateLayout(Not objEtaPrintPreview._isLayoutCurrent, 0, 0)
            objEtaPrintPreview = Nothing

        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "lỗi form ngang ", "")
        End Try
    End Sub

    Private Sub cmd_Close_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_Close.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub

    ''' <summary>
    ''' The current orientation is passed in. On OK, the header and footer are copied both to the
    ''' shared options and to the document's txt_Month and txt_Year before refreshing. On any other
    ''' result the form is disposed and the handler exits, and the Finally still restores focus.
    ''' </summary>
    Private Sub cmd_Setup_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_Setup.Click
        Try

            With New PageSetup.PageSetupForm
                ._isLandscape = AppCore.AppState.CurrentPrintOptions.IsLandscape()
                If .ShowDialog <> Windows.Forms.DialogResult.OK Then .Dispose() : Exit Sub
                AppCore.AppState.CurrentPrintOptions.HeaderText = ._headerText
                AppCore.AppState.CurrentPrintOptions.FooterText = ._footerText
                _document.txt_Month.Text = ._headerText
                _document.txt_Year.Text = ._footerText
                RefreshPreview()
                .Dispose()
            End With
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "something missing", "")
            Exit Sub
        Finally
            EtaPrintPreview1.txt_Focus.Focus()
        End Try

    End Sub

    Private Sub chk_ShowMarginGrids_CheckedChanged(ByVal sender As Object, ByVal e As EventArgs) Handles chk_ShowMarginGrids.CheckedChanged
        ' Exceptions below are swallowed without logging, unlike the other handlers.
        If _isInitializing = True Then Exit Sub
        Try
            Reporting.Separators.ShowMarginGrids = chk_ShowMarginGrids.Checked

            RefreshPreview()

        Catch ex As Exception
        End Try
    End Sub
End Class
End Namespace
