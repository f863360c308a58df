' Stand-in for Visual Basic's run-time GetObject, which fails under Mono for every argument (there is
' no COM here). Written from its one caller, PrintingUi.PrintDialog: it makes the program's class
' whose ProgId attribute is the moniker's name before its first colon (or the class asked for), as
' CreateObject does here with a whole ProgId, and throws as the original does when none fits. It
' lives in the global namespace, so the program's unqualified calls bind to it before the run-time's.
Public Module GetObjectStandIn
    Public Function GetObject(Optional ByVal PathName As String = Nothing, Optional ByVal [Class] As String = Nothing) As Object
        If String.IsNullOrEmpty([Class]) Then [Class] = Split(PathName, ":")(0)
        Return CreateObject([Class])
    End Function
End Module
