' Shows a dialog that, after it loads, tests the Internet connection by asynchronously downloading
' a string from a configured URL, then lists one download row per province if that text parses to
' a late enough timestamp. Load sizes the tab control and starts a timer, the timer's single tick
' starts the check, and the WebClient's completion handler either builds the list or shows the
' disconnection warning. The Mode setter keeps the caption and the selected tab in step with the
' chosen enum value. Escape or the close button ends the dialog with Cancel.
Imports System.Net

Namespace PriceTool
Friend Class PriceListForm
    Friend Enum PageMode
        TienHanhKiemTra = 0
        Cancel = 1
        KhaiBao = 2
    End Enum
    ''' <summary>
    ''' Declared WithEvents so its completion event reaches the handler below; a single instance
    ''' serves every check, which is why callers test IsBusy first.
    ''' </summary>
    Private WithEvents WC_CheckInternet As New WebClient
#Region "new"
    Public Sub New()

        ' This call is required by the Windows Form Designer.
        InitializeComponent()

    End Sub
#End Region

#Region "Thuoc tinh"
    Public Property Mode As PageMode
        Get
            Return _TrangThai
        End Get
        Set(value As PageMode)
            _TrangThai = value
            ' Each enum value selects the tab of the same index; any other value keeps the old
            ' caption and tab.
            If value = PageMode.TienHanhKiemTra Then
                Me.Text = ""
                Me.TabControl1.SelectedIndex = 0
            ElseIf value = PageMode.Cancel Then
                Me.Text = "Hủy bỏ Khai báo giá trị giới hạn"
                Me.TabControl1.SelectedIndex = 1
            ElseIf value = PageMode.KhaiBao Then
                Me.Text = "Khai báo giá trị giới hạn thiết kế"
                Me.TabControl1.SelectedIndex = 2
            End If
        End Set
    End Property
    Private _TrangThai As PageMode
#End Region
#Region "Su kien"
    Private Sub PriceListForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then Me.DialogResult = DialogResult.Cancel
    End Sub
    Private Sub PriceListForm_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        Dim tab As TabControl
        tab = Me.TabControl1
        ' Places the tab headers just under the top panel, for example a panel bottom of 60 and an
        ' ItemSize height of 20 give a Top of 32.
        tab.Top = Me.pn_Top.Bottom - tab.ItemSize.Height - 8
        tab.Left = -4
        ' With Left at -4, the width becomes the form's width plus 8, so 4 pixels spill past each
        ' side.
        tab.Width = Me.Width - 2 * tab.Left
        tab.Height = Me.Height - tab.Top - 64
        tab = Nothing
        ' Starting the check from a timer lets Load finish and the form appear before any network
        ' work begins.
        Me.TimerStartUp.Enabled = True
    End Sub


    Private Sub pn_Top_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Top.Paint
        e.Graphics.DrawLine(Pens.Gray, 0, Me.pn_Top.Height - 1, Me.pn_Top.Width, Me.pn_Top.Height - 1)
    End Sub

    Private Sub ButtonClose_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles Button1.Click
        Me.DialogResult = DialogResult.Cancel
    End Sub
    Private Sub TimerStartUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerStartUp.Tick
        ' Disabled first so the check fires only once.
        Me.TimerStartUp.Enabled = False
        KiemTraKetNoiInternet()

    End Sub
#End Region
#Region "Kiem tra ket noi internet"
    Private Sub KiemTraKetNoiInternet()
        ' WebClient rejects a second async request while one is running, so an active check is
        ' left alone.
        If Me.WC_CheckInternet.IsBusy = True Then Exit Sub
        Me.WC_CheckInternet.DownloadStringAsync(New Uri(My.Settings.PriceListCheckUrl))
    End Sub
    Private Sub WC_CheckInternet_DownloadStringCompleted(ByVal sender As Object, ByVal e As System.Net.DownloadStringCompletedEventArgs) Handles WC_CheckInternet.DownloadStringCompleted
        Try
            ' Or evaluates both sides; an error or cancellation shows the warning, and e.Result is
            ' never read in that case.
            If Not e.Error Is Nothing Or e.Cancelled Then
                ControlDieuKhienNgatKetNoi()
            Else
                Dim strHtmlContent As String = e.Result
                Dim dtmThoiGianMayTinh As DateTime = Converters.DateFormatter.ChuyenChuoiThanhNgayThangNamGio(strHtmlContent)
                ' Only a parsed time later than this fixed threshold counts as a working
                ' connection; anything else is treated as disconnected.
                If dtmThoiGianMayTinh > New DateTime(2012, 1, 1) Then
                    Call KiemTraVaCapNhatKey()
                Else
                    ControlDieuKhienNgatKetNoi()
                End If
            End If
        Catch ex As Exception
            ' A failure here is only logged; neither the list nor the warning is shown.
            Logging.ErrorLogger.LogError(ex, "", "")
        End Try
    End Sub
    Private Sub KiemTraVaCapNhatKey()
        Call TaiBangDonGiaTheoKey()
    End Sub
#End Region
#Region "Load su phan lop"
    Private Sub TaiBangDonGiaTheoKey()
        Try
            Me.pn_DSDonGia.SuspendLayout()
            Me.pn_DSDonGia.Controls.Clear()
            Dim arrKey() As String = New String(Reporting.Separators.BangDonGia_ProvinceName.Count - 1) {}
            Dim i As Integer
            Reporting.Separators.BangDonGia_ProvinceName.Keys.CopyTo(arrKey, 0)
            ' Keys are sorted so rows follow key order rather than dictionary order.
            Array.Sort(arrKey)
            ' With an empty dictionary, Maximum becomes -1, which ProgressBar rejects by throwing,
            ' and the Catch below logs it and resumes the panel's layout.
            Me.ProgressBar1.Maximum = arrKey.Length - 1
            Me.ProgressBar1.Visible = True
            For i = 0 To arrKey.Length - 1
                Dim oThanhPho As FileDownloader.DownloadItem = New FileDownloader.DownloadItem
                Dim strProvinceName As String = CStr(Reporting.Separators.BangDonGia_ProvinceName.Item(arrKey(i)))
                Dim strKey As String = arrKey(i)
                ' The file name is the key plus ".rar", for example key "HN" gives the base URL
                ' followed by "HN.rar".
                oThanhPho.SetSourceUrl(My.Settings.PriceListDownloadUrl & strKey & ".rar")
                oThanhPho.SetTargetFolder(AppPaths.AppEnvironment.GetDataFolder() & "")
                oThanhPho.SetTitleText(strProvinceName)
                ' When no folder named after the key exists in the data folder, the row's
                ' existing-copy label is cleared.
                If Not System.IO.Directory.Exists(oThanhPho.GetTargetFolder() & IO.Path.DirectorySeparatorChar & strKey) Then oThanhPho.lb_DaCo.Text = ""

                oThanhPho.Dock = DockStyle.Top
                oThanhPho.Parent = Me.pn_DSDonGia
                oThanhPho.Visible = True
                ' With Dock set to Top, bringing each new row to the front docks it below the rows
                ' already added, so the sorted order reads top to bottom.
                oThanhPho.BringToFront()
                oThanhPho = Nothing
                Me.ProgressBar1.Value = i
                Me.lb_Status.Text = strProvinceName
                ' The loop runs on the UI thread, so Refresh forces the status label to repaint
                ' before the next row.
                Me.lb_Status.Refresh()
            Next
            Me.ProgressBar1.Visible = False
            Me.ProgressBar1.Value = 0
            Me.lb_Status.Text = ""
            Me.pn_DSDonGia.ResumeLayout()

        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "", "")
            Me.ProgressBar1.Visible = False
            Me.lb_Status.Text = ""
            Me.pn_DSDonGia.ResumeLayout()
        End Try

    End Sub
#End Region
#Region "xu ly hien thi cong cu canh bao"
    Private Sub ControlDieuKhienNgatKetNoi()
        Me.lb_Status.Text = "Kết nối Internet đang bị ngắt hoặc có vấn đề..."
        Me.lb_ConnectError.Visible = True
    End Sub

#End Region


End Class
End Namespace
