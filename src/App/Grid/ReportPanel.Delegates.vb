' Declares ReportPanel's two callback delegate types: a parameterless action and a per-cell change
' notification.
Namespace App.Grid
    Partial Class ReportPanel
        Inherits System.Windows.Forms.UserControl

        Friend Delegate Sub ActionHandler()
        Friend Delegate Sub CellChangedHandler(columnName As String, row As DataRow, cell As Global.Grid.TableCell)
    End Class
End Namespace
