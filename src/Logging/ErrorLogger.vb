Imports System.IO

Namespace Logging
''' <summary>
''' Nhat ky loi cua chuong trinh: ghi thoi gian, noi xay ra, thong tin them va loi vao tap tin
''' canh chuong trinh. Khong bao gio nem loi, khong mo cua so.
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
