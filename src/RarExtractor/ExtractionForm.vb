' Extracts a RAR archive into a destination folder while showing progress, then closes by setting
' DialogResult. Load checks that the archive exists and enables a startup timer, and the timer's
' tick runs Unpack once the form has loaded. The decompressor raises Unpacking with byte progress
' and OnUnpack once per entry. The entry count sets OK when it reaches the archive's file total,
' and an exception sets Cancel.
Imports System.IO
Imports Logging

Namespace RarExtractor
Friend Class ExtractionForm
    Public Property ArchivePath As String
    Public Property DestinationPath As String
    ''' <summary>
    ''' Counts entries reported by OnUnpack and is reset at the start of each Unpack.
    ''' </summary>
    Dim FileNumber As Integer


    Private WithEvents DC As RARNET.Decompressor

    Private Sub Unpack()
        Try
            FileNumber = 0
            DC = New RARNET.Decompressor(Me.ArchivePath)
            DC.UnPackAll(Me.DestinationPath)
        Catch ex As Exception
            ErrorLogger.LogError(ex, "650FDC02114D4E8485364B8ADFFF8E20", "")
            Me.DialogResult = Windows.Forms.DialogResult.Cancel
        End Try
    End Sub
    Private Sub DC_Unpack(ByVal total As Long, ByVal unpacked As Long, ByRef disposition As RARNET.Decompressor.RarDisposition) Handles DC.Unpacking
        Dim percent As Integer
        ' Skips the update when total is zero, so no division by zero occurs.
        If total = 0 Then Exit Sub

        ' For example, 250 of 1000 bytes gives 25.
        percent = CInt((100 * unpacked) / total)
        lb_Percent.Text = percent & "%"
        ProgressBar1.Value = percent
        Me.Refresh()

    End Sub

    Private Sub DC_OnUnpack(ByVal entry As RARNET.Decompressor.RAREntry) Handles DC.OnUnpack
        FileNumber += 1
        lb_Status.Text = "Đang giải nén (" & FileNumber & "/" & DC.RARTotalFiles & "): " & entry.FileName
        ' Status text is cut to 60 characters plus an ellipsis.
        If lb_Status.Text.Length > 60 Then
            lb_Status.Text = lb_Status.Text.Substring(0, 60) & "..."
        End If
        If FileNumber = DC.RARTotalFiles Then
            Me.DialogResult = DialogResult.OK
        End If
    End Sub

    Private Sub ExtractionForm_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
        Try
            If (Not System.IO.File.Exists(Me.ArchivePath)) Then
                MsgBox("File upadte này bị lỗi: " & Me.ArchivePath, MsgBoxStyle.OkOnly)
                Me.DialogResult = Windows.Forms.DialogResult.Cancel
                Exit Sub
            End If
            TimerStartUp.Enabled = True
        Catch ex As Exception
            ErrorLogger.LogError(ex, "FEA14E73147848CC9E1A61FA5356AC9E", "")
        End Try
    End Sub

    Private Sub TimerStartUp_Tick(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TimerStartUp.Tick
        ' Disabling the timer first makes the tick start Unpack only once.
        TimerStartUp.Enabled = False
        Unpack()
    End Sub
End Class
End Namespace
