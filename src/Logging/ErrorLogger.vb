Imports System.IO

Namespace Logging
''' <summary>
''' The program's error log: appends the time, where, extra and the exception to a file beside
''' the program. It never throws and opens no window.
''' </summary>
Friend Module ErrorLogger

    Friend Sub LogError(ByVal ex As Exception, ByVal where As String, ByVal extra As String)
        Try
            Dim path As String = IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "error.log")
            File.AppendAllText(path, String.Format("{0:yyyy-MM-dd HH:mm:ss}{4}{1}{4}{2}{4}{3}{5}", Now, where, extra, If(ex Is Nothing, "", ex.ToString()), vbTab, Environment.NewLine))
        Catch
        End Try
    End Sub

End Module
End Namespace
