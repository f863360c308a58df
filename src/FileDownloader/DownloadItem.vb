' A user-control row that downloads one file from a URL into a target folder and then extracts it.
' The source URL and target folder must be set through the setters before the download button is
' clicked. The click swaps the right panel for the centre progress panel and starts an
' asynchronous WebClient download. Progress events drive the progress bar, and the completion
' handler either puts the row back to its download button through Cancel or shows a final coloured
' label through ShowResult. The currentFile field holds a marker string that is set before and
' during cancellation and checked first on completion.
Imports System.IO
Imports System.Net
Imports Logging
Imports Resources2

Namespace FileDownloader
Partial Friend Class DownloadItem

    ''' <summary>
    ''' Empty means no marker is set. cmd_Download_Click, cmd_BoQua_Click and Download_Complete each
    ''' write or compare it with a StringTable string.
    ''' </summary>
    Private currentFile As String = ""
    ''' <summary>
    ''' There is one WebClient per row, and it is reused across clicks. Its IsBusy flag is what
    ''' keeps a second click from starting an overlapping download.
    ''' </summary>
    Private WithEvents WC As WebClient = New WebClient
    Private _fileName As String
    Private _sourceUrl As String
    Private _targetFolder As String
    ''' <summary>
    ''' Starts True. In this class it is only read and written through GetIsPending and
    ''' SetIsPending.
    ''' </summary>
    Private _isPending As Boolean = True

    Public Sub New()
        Bootstrap.AppBootstrap.RegisterInstance(Me)
        InitializeComponent()
    End Sub

    Public Function GetFileName() As String
        Return _fileName
    End Function
    Public Sub SetFileName(value As String)
        _fileName = value
    End Sub

    Public Function GetSourceUrl() As String
        Return _sourceUrl
    End Function
    Public Sub SetSourceUrl(value As String)
        _sourceUrl = value
    End Sub

    Public Function GetTargetFolder() As String
        Return _targetFolder
    End Function
    Public Sub SetTargetFolder(value As String)
        _targetFolder = value
    End Sub

    Public Function GetIsPending() As Boolean
        Return _isPending
    End Function
    Public Sub SetIsPending(value As Boolean)
        _isPending = value
    End Sub

    Private ReadOnly Property WC_IsBusy As Boolean
        Get
            Return WC.IsBusy
        End Get
    End Property

    Public Function GetTitleText() As String
        Return lb_Title.Text
    End Function
    Public Sub SetTitleText(value As String)
        lb_Title.Text = value
    End Sub

    Private Sub cmd_Download_Click(sender As System.Object, e As System.EventArgs) Handles cmd_Download.Click
        Try
            pn_Center.Visible = True
            pn_Right.Visible = False
            currentFile = StringTable.GetString(41954)
            If _sourceUrl = "" Then
                MsgBox(StringTable.GetString(41974), vbOKOnly)
                currentFile = ""
                Cancel()
                Exit Sub
            End If

            If WC.IsBusy = False Then ' Đảm bảo là chương trình không trong trạng thái download -> ok
                ' The file name is the last element of the split. A URL that ends with the
                ' separator gives an empty last element, which the check below rejects.
                Dim arrTemp = Split(_sourceUrl, StringTable.GetString(42024))
                SetFileName(arrTemp(arrTemp.Length - 1))
                If GetFileName() = "" Then
                    MsgBox(StringTable.GetString(42030), vbOKOnly)
                    currentFile = ""
                    Cancel()
                    Exit Sub
                End If
                ' DownloadFileAsync returns at once and completion arrives in Download_Complete. A
                ' malformed address throws here; it is logged and the row goes back to its download
                ' button.
                WC.DownloadFileAsync(New Uri(_sourceUrl), _targetFolder & StringTable.GetString(42080) & GetFileName()) ' Start download
            End If
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(42096), "")
            Cancel()
        End Try
    End Sub

    Private Sub Me_MouseEnter(sender As System.Object, e As System.EventArgs) Handles MyBase.MouseEnter
        Me.BackColor = Color.WhiteSmoke
    End Sub

    Private Sub Me_MouseLeave(sender As System.Object, e As System.EventArgs) Handles MyBase.MouseLeave
        Me.BackColor = Color.White
    End Sub
    Private Sub Me_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles MyBase.Paint
        ' Draws the bottom, left and right edges in silver. No top edge is drawn.
        e.Graphics.DrawLine(Pens.Silver, 0, Me.Height - 1, Me.Width - 1, Me.Height - 1)
        e.Graphics.DrawLine(Pens.Silver, 0, 0, 0, Me.Height - 1)
        e.Graphics.DrawLine(Pens.Silver, Me.Width - 1, 0, Me.Width - 1, Me.Height - 1)
    End Sub

    Private Sub Me_Resize(sender As Object, e As System.EventArgs) Handles MyBase.Resize

    End Sub

    Private Sub size_Changed(sender As Object, e As System.EventArgs) Handles MyBase.SizeChanged
        ' Pins the row at 26 pixels whatever size a container tries to give it.
        Height = 26
    End Sub
    ''' <summary>
    ''' Child controls forward their MouseEnter so the hover colour stays while the pointer is over
    ''' them. Only the three panels forward MouseLeave.
    ''' </summary>
    Private Sub HoverContent(sender As Object, e As System.EventArgs) Handles lb_Title.MouseEnter, pic_Icon.MouseEnter, ProgressBar1.MouseEnter, cmd_Download.MouseEnter, lk_XemChiTiet.MouseEnter, pn_Right.MouseEnter, pn_Center.MouseEnter, pn_Left.MouseEnter
        Me.OnMouseEnter(e)
    End Sub

    Private Sub LeaveContent(sender As System.Object, e As System.EventArgs) Handles pn_Left.MouseLeave, pn_Center.MouseLeave, pn_Right.MouseLeave
        Me.OnMouseLeave(e)
    End Sub

    Private Sub cmd_BoQua_Click(sender As System.Object, e As System.EventArgs) Handles cmd_BoQua.Click
        Try
            ' The bar is reset even when no download is running.
            ProgressBar1.Value = 0

            If WC.IsBusy Then
                currentFile = StringTable.GetString(42166)
                ' CancelAsync does not stop at once. The end result still arrives through
                ' Download_Complete with Cancelled set.
                WC.CancelAsync()
            End If
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(42182), "")
        End Try
    End Sub

    Private Sub Download_Complete(sender As Object, e As System.ComponentModel.AsyncCompletedEventArgs) Handles WC.DownloadFileCompleted
        If currentFile = StringTable.GetString(42246) Then
            Cancel()
            Exit Sub
        End If
        ' The error check comes before the Cancelled check, so a failed transfer shows the red
        ' result instead of resetting the row.
        If e.Error IsNot Nothing Then
            ShowResult(True)
            Exit Sub
        End If
        If e.Cancelled Then
            Cancel()
            Exit Sub
        End If

        If Not File.Exists(_targetFolder & StringTable.GetString(42262) & GetFileName()) Then
            Cancel()
            Exit Sub
        End If
        ' The file is deleted only after this processing step returns True; otherwise the row goes
        ' back to its download button.
        If Not FileManager.ExtractArchive(_targetFolder & StringTable.GetString(42278) & GetFileName(), _targetFolder) Then
            Cancel()
            Exit Sub
        End If

        ' This pause runs on the thread that raised the completion event, so it blocks that thread
        ' for 100 ms before the archive is deleted.
        System.Threading.Thread.Sleep(100)

        Try
            ' A failed delete is ignored, so the row still reports success after a good
            ' extraction.
            Kill(_targetFolder & StringTable.GetString(42294) & GetFileName())
        Catch ex As Exception
        End Try

        ShowResult(False)
    End Sub

    Private Sub Progress(sender As Object, e As System.Net.DownloadProgressChangedEventArgs) Handles WC.DownloadProgressChanged
        ' ProgressPercentage is written straight into the bar, so the bar's range must accept 0 to
        ' 100.
        ProgressBar1.Value = e.ProgressPercentage
    End Sub
    Private Sub pn_Center_Paint(sender As Object, e As System.Windows.Forms.PaintEventArgs) Handles pn_Center.Paint

    End Sub
    Private Sub pn_Center_SizeChanged(sender As Object, e As System.EventArgs) Handles pn_Center.SizeChanged
        ' Keeps cmd_BoQua 4 pixels to the right of the progress bar whenever the centre panel
        ' resizes.
        cmd_BoQua.Left = ProgressBar1.Right + 4
    End Sub
    ''' <summary>
    ''' Only swaps the panels back. It leaves the progress bar value, currentFile and the error
    ''' label unchanged.
    ''' </summary>
    Private Sub Cancel()
        pn_Center.Visible = False
        pn_Right.Visible = True
    End Sub
    ''' <summary>
    ''' Both outcomes hide cmd_Download and lk_XemChiTiet, so the row cannot be started again. Only
    ''' success also sets lb_DaCo.
    ''' </summary>
    Private Sub ShowResult(Optional failed As Boolean = False)
        pn_Center.Visible = False
        pn_Right.Visible = True
        cmd_Download.Visible = False
        lk_XemChiTiet.Visible = False
        lb_Error.Visible = True
        If failed Then
            lb_Error.ForeColor = Color.Red
            lb_Error.Text = StringTable.GetString(42310)
        Else
            lb_Error.ForeColor = Color.Green
            lb_Error.Text = StringTable.GetString(42338)
            lb_DaCo.Text = StringTable.GetString(42370)
        End If
    End Sub

End Class
End Namespace
