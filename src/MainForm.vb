''' <summary>
''' The main window: the salary grid, and a menu that calls the program's functions.
''' </summary>
Friend Class MainForm

    ''' <summary>
    ''' Asks the grid to refresh itself, for example after its values have changed.
    ''' </summary>
    Private Sub mnuTinhLai_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuTinhLai.Click
        UTienLuong1.GridTL1.RefreshGrid()
    End Sub

    Private Sub mnuPrintPreview_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuPrintPreview.Click
        AppCore.AppState.IN_XU_LY_XEM_TRUOC()
    End Sub

    Private Sub mnuPrint_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuPrint.Click
        AppCore.AppState.INN2Paper_Use_Excel()
    End Sub

    Private Sub mnuNguonNganSach_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuNguonNganSach.Click
        Using form As New App.TrackedForms.TrackingForm
            form.ShowDialog(Me)
        End Using
    End Sub

    Private Sub mnuBangDonGia_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuBangDonGia.Click
        Using form As New PriceTool.PriceListForm
            form.ShowDialog(Me)
        End Using
    End Sub

    ''' <summary>
    ''' The grid is repainted only when ImportFile returns True, so a cancelled or failed import
    ''' leaves the grid as it was drawn.
    ''' </summary>
    Private Sub mnuNapFile_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuNapFile.Click
        If Import.FileImporter.ImportFile() Then UTienLuong1.GridTL1.RepaintGrid()
    End Sub

    Private Sub mnuMoBangLuong_Click(ByVal sender As Object, ByVal e As EventArgs) Handles mnuMoBangLuong.Click
        Using dialog As New OpenFileDialog()
            If dialog.ShowDialog(Me) <> DialogResult.OK Then Return
            ' Returns if the dialog is cancelled or LoadTable gives Nothing, and then the grid is
            ' left untouched. The Using block disposes the dialog before any grid work.
            If DataImport.TableImport.LoadTable(dialog.FileName) Is Nothing Then Return
        End Using
        ' The key map is rebuilt for the newly loaded table before the repaint. When
        ' Separators.IsActive is False, the grid builds no key map.
        UTienLuong1.GridTL1.RebuildKeyMap(-1)
        UTienLuong1.GridTL1.RepaintGrid()
    End Sub

End Class
