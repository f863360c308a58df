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
                    Dim row As String = ""
                    For i As Integer = 0 To 15
                        row = row & If(i < table.Columns.Count, Converters.ValueConverter.ToText(record(i), "").Trim(), "") & Reporting.Separators.Separator
                    Next
                    rows.Add(row)
                Next
                If rows.Count = 0 Then Return Nothing
                Return Security.BlobCodec.Encode(System.Text.Encoding.UTF8.GetBytes(String.Join(Reporting.Separators.RecordSeparator, rows)), Resources2.StringTable.GetString(22120))
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, "FileReaders.ResourceReader.ReadXmlFile", filePath)
                Return Nothing
            End Try
        End Function
    End Module
End Namespace
