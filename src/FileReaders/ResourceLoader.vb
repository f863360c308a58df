Namespace FileReaders
    Module ResourceLoader
        ''' <summary>
        ''' Reads a comma-separated file (UTF-8, fields may be quoted). Returns the rows as the other
        ''' readers do: 16 fields a row, each ended by Separator, rows joined by RecordSeparator,
        ''' UTF-8, encoded. Nothing when no line has text or on an error.
        ''' </summary>
        Friend Function ReadCsvFile(filePath As String) As Byte()
            Try
                Dim rows As New List(Of String)
                Using parser As New Microsoft.VisualBasic.FileIO.TextFieldParser(filePath, System.Text.Encoding.UTF8)
                    parser.TextFieldType = Microsoft.VisualBasic.FileIO.FieldType.Delimited
                    parser.SetDelimiters(",")
                    parser.HasFieldsEnclosedInQuotes = True
                    While Not parser.EndOfData
                        Dim fields As String() = parser.ReadFields()
                        If fields IsNot Nothing AndAlso String.Join("", fields).Trim() <> "" Then
                            rows.Add(ByteSource.FormatRow(fields))
                        End If
                    End While
                End Using
                Return ByteSource.EncodeRows(rows)
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, "FileReaders.ResourceLoader.ReadCsvFile", filePath)
                Return Nothing
            End Try
        End Function
    End Module
End Namespace
