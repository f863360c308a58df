Namespace FileReaders
    Module ResourceReader
        ''' <summary>
        ''' Reads an XML data file (a DataSet written with WriteXml): the rows of its first table,
        ''' the first 16 columns in order. Returns the rows as the other readers do: 16 fields a row,
        ''' each ended by Separator, rows joined by RecordSeparator, UTF-8, encoded. Nothing when
        ''' the file holds no table or row, or on an error.
        ''' </summary>
        Friend Function ReadXmlFile(filePath As String) As Byte()
            Try
                Dim data As New DataSet()
                data.ReadXml(filePath)
                If data.Tables.Count = 0 Then Return Nothing
                Dim table As DataTable = data.Tables(0)
                Dim rows As New List(Of String)
                For Each record As DataRow In table.Rows
                    rows.Add(ByteSource.FormatRow(Array.ConvertAll(record.ItemArray, Function(value) Converters.ValueConverter.ToText(value, ""))))
                Next
                Return ByteSource.EncodeRows(rows)
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, "FileReaders.ResourceReader.ReadXmlFile", filePath)
                Return Nothing
            End Try
        End Function
    End Module
End Namespace
