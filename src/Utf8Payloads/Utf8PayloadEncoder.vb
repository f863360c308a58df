' Returns the result of Security.BlobCodec.Encode on the UTF-8 bytes of an empty string, using a
' different table string.
Imports System.Text

Namespace Utf8Payloads
    Module Utf8PayloadEncoder
        Friend Function EncodeUtf8Value(filePath As String) As Byte()
            Dim value As String = ""
            Return Security.BlobCodec.Encode(Encoding.UTF8.GetBytes(value), Resources2.StringTable.GetString(31362))
        End Function
    End Module
End Namespace
