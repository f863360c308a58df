Namespace Bootstrap
''' <summary>
''' Shared start-up calls. No line reads any effect of them, so they do nothing.
''' </summary>
Friend Module AppBootstrap

    Friend Sub SpreadsheetRefresh()
    End Sub

    Friend Sub RegisterInstance(ByVal instance As Object)
    End Sub

End Module
End Namespace
