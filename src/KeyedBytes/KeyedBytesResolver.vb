' Passes a file path and key unchanged to Transfer.ByteHelpers.SerializeToBytes and returns its
' bytes.
Namespace KeyedBytes
    Module KeyedBytesResolver
        Friend Function ResolveBytes(filePath As String, key As Object) As Byte()
            Dim result As Byte() = Transfer.ByteHelpers.SerializeToBytes(filePath, key)
            Return result
        End Function
    End Module
End Namespace
