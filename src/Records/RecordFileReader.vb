' Extracts fixed-width 286-character records from a file and writes them out as
' separator-delimited text, which is UTF-8 encoded and passed through Security.BlobCodec.Encode.
' The file is decoded as Windows-1252 and the run of records is located from two marker strings.
' Records are then sliced into an array, and each is split at fixed offsets into text and numeric
' fields. Having no records, or hitting any exception, yields Nothing; only exceptions are logged.
Imports System.IO
Imports System.Text

Namespace Records
    Module RecordFileReader
        Friend Function ReadRecordBytes(filePath As String) As Byte()
            Dim result As Byte() = Nothing
            Dim lines As String() = Nothing
            Dim value4 As String
            Dim value3 As String
            Dim value2 As String
            Dim dateText As String
            Dim value6 As String
            Dim value5 As String
            Dim quantity As String
            Dim count As Integer
            Dim position As Integer
            Dim value1 As String
            Dim startIndex As Integer
            Dim row As String
            Dim code As String
            Dim content As String
            Dim output As String
            Dim description As String
            Dim i As Integer
            Try
                Dim bytes As Byte() = File.ReadAllBytes(filePath)
                ' Code page 1252 is a single-byte encoding, so each byte becomes one character and
                ' the fixed offsets below count bytes.
                content = Encoding.GetEncoding(1252).GetString(bytes)
                startIndex = content.IndexOf(Resources2.StringTable.GetString(31176))
                position = content.IndexOf(Resources2.StringTable.GetString(31190))
                lines = Nothing
                count = 0
                ' If the marker is not found (-1) or is found at index 0, lines stays Nothing and
                ' the function returns Nothing.
                If position > 0 Then
                    position = position + Resources2.StringTable.GetString(31214).Length
                    ' Steps back by whole records toward startIndex. For example, startIndex 100
                    ' and position 1000 go to 714, 428 and 142, stopping once one more step would
                    ' land at 100 or below.
                    If position - 286 >= startIndex Then
                        Do
                            position = position - 286
                        Loop Until position - 286 <= startIndex
                    End If
                    ' When the character at the aligned position lies outside printable ASCII 32
                    ' to 126, reading starts one record later.
                    If Asc(content(position)) < 32 Or Asc(content(position)) > 126 Then
                        position = position + 286
                    End If
                    ' A record is sliced only when at least one character follows it, so 287
                    ' characters must remain from position.
                    Do While position + 287 <= content.Length
                        ReDim Preserve lines(count)
                        lines(count) = content.Substring(position, 286)
                        position = position + 286
                        count = count + 1
                    Loop
                End If

                If lines Is Nothing Then
                    Return Nothing
                End If
                If lines.Length = 0 Then
                    Return Nothing
                End If

                output = ""
                quantity = CStr(1)
                For i = 0 To lines.Length - 1
                    If lines(i).Length = 286 Then
                        ' Field offsets are: code 0-9, description 10-209, date text 210-214,
                        ' numbers at 220, 231, 246 and 261, then two 5-character numbers at 276
                        ' and 281. Characters 215-219 are not read.
                        code = Trim(lines(i).Substring(0, 10))
                        description = Converters.ValueConverter.ConvertRecordText(Trim(lines(i).Substring(10, 200)))
                        dateText = CStr(Converters.ValueConverter.ConvertRecordText(Trim(lines(i).Substring(210, 5))))
                        value1 = CStr(Converters.ValueConverter.ToDouble(Trim(lines(i).Substring(220, 11)), 0))
                        value2 = CStr(Converters.ValueConverter.ToDouble(Trim(lines(i).Substring(231, 15)), 0))
                        value3 = CStr(Converters.ValueConverter.ToDouble(Trim(lines(i).Substring(246, 15)), 0))
                        value4 = CStr(Converters.ValueConverter.ToDouble(Trim(lines(i).Substring(261, 15)), 0))
                        quantity = CStr(1)
                        value5 = CStr(Converters.ValueConverter.ToDouble(Trim(lines(i).Substring(276, 5)), 0))
                        value6 = CStr(Converters.ValueConverter.ToDouble(Trim(lines(i).Substring(281, 5)), 0))

                        ' Each row holds 16 fields, every one followed by Separator, including the
                        ' last. Five fields are empty, one is a literal 0, and quantity is always
                        ' 1.
                        row = code & Reporting.Separators.Separator
                        row = row & description & Reporting.Separators.Separator
                        row = row & dateText & Reporting.Separators.Separator
                        row = row & "" & Reporting.Separators.Separator
                        row = row & "" & Reporting.Separators.Separator
                        row = row & "" & Reporting.Separators.Separator
                        row = row & "" & Reporting.Separators.Separator
                        row = row & "" & Reporting.Separators.Separator
                        row = row & value1 & Reporting.Separators.Separator
                        row = row & value2 & Reporting.Separators.Separator
                        row = row & CStr(0) & Reporting.Separators.Separator
                        row = row & value3 & Reporting.Separators.Separator
                        row = row & value4 & Reporting.Separators.Separator
                        row = row & quantity & Reporting.Separators.Separator
                        row = row & value5 & Reporting.Separators.Separator
                        row = row & value6 & Reporting.Separators.Separator

                        ' Rows are joined with RecordSeparator, with no joiner before the first row.
                        If i = 0 Then
                            output = row
                        Else
                            output = output & Reporting.Separators.RecordSeparator & row
                        End If
                    End If
                Next

                ' The joined text is UTF-8 encoded and handed to BlobCodec.Encode with a table
                ' string as its second argument.
                result = Security.BlobCodec.Encode(Encoding.UTF8.GetBytes(output), Resources2.StringTable.GetString(31238))
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(31278), "")
                result = Nothing
            End Try
            Return result
        End Function
    End Module
End Namespace
