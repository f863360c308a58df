' Builds a byte array for a file by setting the owner and path on a WorkbookImporter, then casting
' what its Load call returns.
Namespace Transfer
    Module ByteHelpers
        Friend Function SerializeToBytes(ByVal filePath As String, ByVal owner As Object) As Byte()

            Try
                Dim importer As SheetImport.WorkbookImporter = New SheetImport.WorkbookImporter
                With importer
                    WriteObject(importer, owner)

                    WriteString(importer, filePath)

                    ' Load must return a Byte array (or Nothing), otherwise DirectCast throws and
                    ' the catch below handles it.
                    Return DirectCast(.Load(), Byte())
                End With

            Catch ex As System.Exception
                Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(31832), "")

                ' Any failure is logged and yields Nothing, so callers must check the result for
                ' Nothing.
                Return Nothing
            End Try
        End Function

        Friend Sub WriteString(ByVal importer As Object, ByVal value As Object)
            ' value must be a String or Nothing, or the DirectCast throws.
            CType(importer, SheetImport.WorkbookImporter).FilePath = DirectCast(value, String)

        End Sub

        Friend Sub WriteObject(ByVal importer As Object, ByVal value As Object)
            CType(importer, SheetImport.WorkbookImporter).Owner = value

        End Sub

    End Module
End Namespace
