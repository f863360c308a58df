Namespace Bootstrap
''' <summary>
''' Diem goi khoi dong chung. Khong dong nao doc ket qua cua cac ham nay, nen chung khong lam gi.
''' </summary>
Friend Module AppBootstrap

    Friend Sub SpreadsheetRefresh()
    End Sub

    Friend Sub RegisterInstance(ByVal instance As Object)
    End Sub

End Module
End Namespace
