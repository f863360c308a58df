''' <summary>
''' Cua so chinh: bang luong va menu goi cac chuc nang.
''' </summary>
Friend Class MainForm

    Private Sub mnuTinhLai_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTinhLai.Click
        UTienLuong1.GridTL1.RefreshGrid()
    End Sub

    Private Sub mnuPrintPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuPrintPreview.Click
        bo.AppState.IN_XU_LY_XEM_TRUOC()
    End Sub

    Private Sub mnuPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuPrint.Click
        bo.AppState.INN2Paper_Use_Excel()
    End Sub

End Class
