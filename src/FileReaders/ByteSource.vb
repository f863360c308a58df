Namespace FileReaders
    Module ByteSource
        ''' <summary>
        ''' Reads a text file (UTF-8): one row a line, fields separated by tabs. Returns the rows as
        ''' the other readers do: 16 fields a row, each ended by Separator, rows joined by
        ''' RecordSeparator, UTF-8, encoded. Nothing when no line has text or on an error.
        ''' </summary>
        Friend Function ReadTextFile(filePath As String) As Byte()
            Try
                Dim rows As New List(Of String)
                For Each line As String In System.IO.File.ReadAllLines(filePath, System.Text.Encoding.UTF8)
                    If line.Trim() <> "" Then
                        rows.Add(FormatRow(line.Split(ControlChars.Tab)))
                    End If
                Next
                Return EncodeRows(rows)
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, "FileReaders.ByteSource.ReadTextFile", filePath)
                Return Nothing
            End Try
        End Function

        ''' <summary>One row in the readers' form: the first 16 fields, trimmed, missing ones empty, each ended by Separator.</summary>
        Friend Function FormatRow(fields As String()) As String
            Dim row As String = ""
            For i As Integer = 0 To 15
                row = row & If(i < fields.Length, fields(i).Trim(), "") & Reporting.Separators.Separator
            Next
            Return row
        End Function

        ''' <summary>The rows joined by RecordSeparator, UTF-8, encoded; Nothing when there is no row.</summary>
        Friend Function EncodeRows(rows As List(Of String)) As Byte()
            If rows.Count = 0 Then Return Nothing
            Return Security.BlobCodec.Encode(System.Text.Encoding.UTF8.GetBytes(String.Join(Reporting.Separators.RecordSeparator, rows)), Resources2.StringTable.GetString(22120))
        End Function
    End Module
End Namespace
