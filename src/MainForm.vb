''' <summary>
''' Cua so chinh: bang luong va menu goi cac chuc nang.
''' </summary>
Friend Class MainForm

    Private Sub mnuTinhLai_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTinhLai.Click
        UTienLuong1.GridTL1.RefreshGrid()
    End Sub

End Class
