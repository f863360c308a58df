' Stands in for SpreadsheetGear.Windows.Forms.WorkbookView (commercial, not served here). The
' program never shows it: it only holds the active workbook and guards it with a lock.
Namespace SpreadsheetGear.Windows.Forms

    Public Class WorkbookView
        Private ReadOnly sync As New Object()

        Public Property ActiveWorkbook As IWorkbook

        Public Sub GetLock()
            System.Threading.Monitor.Enter(sync)
        End Sub

        ' Callers may skip GetLock on an error path, so releasing a lock not held does nothing.
        Public Sub ReleaseLock()
            If System.Threading.Monitor.IsEntered(sync) Then System.Threading.Monitor.Exit(sync)
        End Sub
    End Class

End Namespace
