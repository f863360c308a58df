' Maps a file path to a byte array by dispatching on the file's extension. ReadDocument only
' forwards to LoadDocument, which turns the source into text and returns Nothing when no such file
' exists. It then normalizes the extension and compares it with strings from
' Resources2.StringTable to pick a reader. Only two branches receive the optional key. An
' unmatched extension gives Nothing, and any exception is logged and also gives Nothing.
Imports System.IO

Namespace Documents
    Module DocumentLoader
        Public Function ReadDocument(source As Object, Optional key As Object = Nothing) As Object
            Return LoadDocument(source, key)
        End Function

        Private Function LoadDocument(source As Object, Optional key As Object = Nothing) As Object
            Dim result As Object = Nothing
            Dim extension As String
            Dim data As Byte()
            Try
                Dim fileName As String = Converters.ValueConverter.ToText(source, "")
                ' A missing file returns Nothing before any reader runs, and nothing is logged.
                If Not File.Exists(fileName) Then
                    Return Nothing
                End If
                extension = Path.GetExtension(fileName)
                If extension <> "" Then
                    ' Upper-casing gives the same extension text whether the file name uses lower
                    ' or upper case letters.
                    extension = extension.ToUpper()
                End If
                ' Path.GetExtension includes the leading dot in its result. When the extension
                ' starts with this table string, Substring(1) removes exactly one character,
                ' whatever the length of that string.
                If extension.StartsWith(Resources2.StringTable.GetString(31038)) Then
                    extension = extension.Substring(1)
                End If
                data = Nothing
                If extension = Resources2.StringTable.GetString(31044) Then
                    data = FileReaders.ByteSource.ReadTextFile(fileName)
                ElseIf extension = Resources2.StringTable.GetString(31056) Then
                    data = FileReaders.ResourceLoader.ReadCsvFile(fileName)
                ElseIf extension = Resources2.StringTable.GetString(31066) OrElse extension = Resources2.StringTable.GetString(31076) Then
                    data = Transfer.ByteHelpers.SerializeToBytes(fileName, key)
                ElseIf extension = Resources2.StringTable.GetString(31088) Then
                    data = FileReaders.ResourceReader.ReadXmlFile(fileName)
                ElseIf extension = Resources2.StringTable.GetString(31098) Then
                    data = Records.RecordFileReader.ReadRecordBytes(fileName)
                ElseIf extension = Resources2.StringTable.GetString(31108) Then
                    data = Utf8Coding.Utf8Encoder.EncodeUtf8Bytes(fileName)
                ElseIf extension = Resources2.StringTable.GetString(31118) Then
                    data = KeyedBytes.KeyedBytesResolver.ResolveBytes(fileName, key)
                ElseIf extension = Resources2.StringTable.GetString(31130) Then
                    data = Utf8Payloads.Utf8PayloadEncoder.EncodeUtf8Value(fileName)
                Else
                    data = Nothing
                End If
                result = data
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(31140), "")
                result = Nothing
            End Try
            Return result
        End Function
    End Module
End Namespace
