Imports System.Drawing.Printing

Namespace AppCore
Friend Module AppState

    ''' <summary>
    ''' Nếu là máy ảo, thì cần gọi màn hình xem trước kết quả in, rồi từ đó print tiếp.
    ''' </summary>
    Friend IS_VIRTUAL_MACHINE As Boolean = False
    Friend CurrentPrintOptions As Printing.PageLayout = New Printing.PageLayout
    ''' <summary>
    ''' Sizes are in hundredths of an inch, so 827 x 1169 is 8.27 x 11.69 inches, A4.
    ''' </summary>
    Friend PaperSize_Default As PaperSize = New PaperSize(Resources2.StringTable.GetString(73976), 827, 1169)
    ''' <summary>
    ''' The paper every page is laid out on. It starts as the built-in A4 above; the preview replaces it
    ''' with the A4 size the default printer reports, and the print dialog gives it to the printer.
    ''' </summary>
    Friend CurrentPaperSize As PaperSize = PaperSize_Default
    ''' <summary>
    ''' Set once the printer's A4 size has been found, so the preview looks it up only once.
    ''' </summary>
    Friend IsPaperSizeLoaded As Boolean = False
    ''' <summary>
    ''' The preview's "old-style group printing" check box. No page routine reads it.
    ''' </summary>
    Friend PrintGroupOldStyle As Boolean = False
    Friend KHONG_CO_PHAN_MEM_GO_CHU_THAP_PHAN_VAN_TAY As Boolean = False

    Private FLAG_CLOSE_AFTER_PRINT As Boolean = False

    Friend ReadOnly Property SelectedPrinter() As String
        Get
            ' A new PrinterSettings names the current default printer, read fresh on each access.
            Dim ppSetting As New PrinterSettings
            Return ppSetting.PrinterName
        End Get
    End Property

    Private Sub InTrucTiep()
        ' Runs at most once per session: the flag is set only after a run with no exception, so a
        ' failed run can be retried.
        If FLAG_CLOSE_AFTER_PRINT = True Then Exit Sub

        Try
            'Tạm thời nên in trực tiếp mỗi màn hình. Cần chú ý một chút.
            Dim fo_BaoCaoTuDo_View As New PrintPreviewUi.PrintPreviewForm

            CurrentPrintOptions.SetLandscape(True)
            fo_BaoCaoTuDo_View.SetDocument(New Zendaria.Zendaria.ZendariaPrint.prTienLuong(My.Forms.MainForm.UTienLuong1.GridTL1.GetTable()))
            ' The window is shown minimized and closed straight away, so it never stays on screen.
            fo_BaoCaoTuDo_View.WindowState = FormWindowState.Minimized
            fo_BaoCaoTuDo_View.Show()
            fo_BaoCaoTuDo_View.Close()

            FLAG_CLOSE_AFTER_PRINT = True
        Catch ex1 As Exception
            Logging.ErrorLogger.LogError(ex1, Resources2.StringTable.GetString(73984), "")
        End Try
    End Sub

    Friend Function IN_XU_LY_XEM_TRUOC() As Boolean
        Try
            ' The direct print happens only on the first call; every call still opens the preview
            ' dialog.
            Call _XuLy_InTrucTiep()

            Dim fo_BaoCaoTuDo_View As New PrintPreviewUi.PrintPreviewForm

            CurrentPrintOptions.SetLandscape(True)
            fo_BaoCaoTuDo_View.SetDocument(New Zendaria.Zendaria.ZendariaPrint.prTienLuong(My.Forms.MainForm.UTienLuong1.GridTL1.GetTable()))

            If fo_BaoCaoTuDo_View.GetDocument() IsNot Nothing Then
                CurrentPrintOptions.ColumnCount = CInt(CallByName(fo_BaoCaoTuDo_View.GetDocument(), Resources2.StringTable.GetString(74026), CallType.Get))
            End If

            fo_BaoCaoTuDo_View.ShowDialog()
            fo_BaoCaoTuDo_View.Dispose()
            ' True only means the dialog closed without an exception.
            Return True
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(74048), "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' In ấn sử dụng cách truyền thống (Cách cũ).
    ''' </summary>
    Friend Function INN2Paper_Use_Excel() As Boolean
        Try
            Dim fo As New PrintingUi.PrintDialog

            fo.ShowDialog()
            fo.Dispose()
            Return True
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(74086), "")
            Return False
        End Try
    End Function

    Friend Function Get_ListPrinter_SystemInstall() As String()
        Try
            ' Returns Nothing rather than an empty array when no printer is installed.
            If PrinterSettings.InstalledPrinters.Count = 0 Then Return Nothing

            Dim str As String() = New String(PrinterSettings.InstalledPrinters.Count - 1) {}

            ' Mono's printer list has no CopyTo (NotImplementedException), so the names are read through its enumerator.
            PrinterSettings.InstalledPrinters.Cast(Of String)().ToArray().CopyTo(str, 0)
            Return str
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(74140), "")
            Return Nothing
        End Try
    End Function

    Friend Sub _XuLy_InTrucTiep()
        Call InTrucTiep()
    End Sub
End Module
End Namespace
