''' <summary>
''' Cua so chinh: bang luong va menu goi cac chuc nang.
''' </summary>
Friend Class MainForm

    Private Sub BudgetSourceMenuItem_Click(ByVal sender As Object, ByVal e As EventArgs) Handles BudgetSourceMenuItem.Click
        Using form As New App.TrackedForms.TrackingForm
            form.ShowDialog(Me)
        End Using
    End Sub

End Class
