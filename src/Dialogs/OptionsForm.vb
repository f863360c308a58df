' Gives the options dialog a Cancel result, which closes it when shown modally, whether the user
' clicks the cancel button or presses Escape.
Namespace Dialogs
Partial Friend Class OptionsForm
    Private Sub cmd_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_Cancel.Click
        DialogResult = DialogResult.Cancel

    End Sub
    Private Sub OptionsForm_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
        If e.KeyCode = Keys.Escape Then DialogResult = DialogResult.Cancel
    End Sub

End Class
End Namespace
