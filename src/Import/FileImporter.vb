' Loads a delimited data file into the grid on the main form: ImportFile picks the file, reads and
' decodes it, splits it into records and fields, and appends one row per record. Before any data
' row, AddTitleRows writes five fixed title and header rows. rowIndex is passed by reference, so
' data rows continue numbering after those five rows. Afterwards the grid's key map is rebuilt and
' both scroll bars return to the start. Failures are logged and returned as False instead of being
' thrown.
Imports System.IO
Imports Documents
Imports Grid
Imports Logging
Imports Reporting
Imports Security

Namespace Import
Friend Module FileImporter

    ''' <summary>
    ''' An empty filename opens a dialog, and filter picks its initial entry because FilterIndex is
    ''' 1-based (0 selects text, 1 selects Excel); isCancel lets the caller tell a user cancel from
    ''' a failure.
    ''' </summary>
    Friend Function ImportFile(Optional ByVal filename As String = "", Optional ByVal filter As Integer = 0, Optional ByRef isCancel As Boolean = False) As Boolean
        Try
            If filename = "" Then
                ' Reset first so that a True passed in by the caller does not survive a successful
                ' pick.
                isCancel = False
                Dim fDia As New OpenFileDialog
                fDia.Filter = "Text file|*.txt|Excel file|*.xls"
                fDia.FilterIndex = filter + 1
                If fDia.ShowDialog() <> Windows.Forms.DialogResult.OK Then
                    isCancel = True
                    Return False
                Else
                    filename = fDia.FileName
                End If
            End If
            If Not File.Exists(filename) Then
                MsgBox("File không tồn tại !", MsgBoxStyle.Exclamation, "Thông báo")
                Return False
            End If
            ' If ReadDocument returns something other than a byte array, DirectCast throws, and
            ' the Catch below turns that into False.
            Dim fileData() As Byte = DirectCast(DocumentLoader.ReadDocument(filename, Nothing), Byte())
            If fileData Is Nothing Then
                MsgBox("Không đọc được nội dung file.", MsgBoxStyle.Exclamation)
                ErrorLogger.LogError(Nothing, "NapFileDMNVTongHop - Khong doc duoc so lieu", filename)
                Return False
            End If

            ' The bytes are decoded with a key taken from the string table before being read as
            ' UTF-8 text.
            fileData = BlobCodec.Decode(fileData, Resources2.StringTable.GetString(22120), Nothing)
            Dim nData As String = System.Text.Encoding.UTF8.GetString(fileData)
            Dim data() As String = New String() {}
            ' An empty decoded text leaves data empty, so only the five title rows end up in the
            ' grid.
            If nData <> "" Then
                data = Split(nData, Separators.RecordSeparator)
            End If
            Dim rowIndex As Integer = 0, j As Integer = 0
            Dim i As Integer
            With My.Forms.MainForm.UTienLuong1.GridTL1
                ' Columns must be built before GetTable so the title rows and data rows fit the
                ' table's shape.
                .BuildTableColumns()
                Dim dt As DataTable = .GetTable()
                AddTitleRows(dt, rowIndex, "REPORT_TITLE")
                .SetTable(dt)

                For i = 0 To data.Length - 1
                    If data(i) <> "" Then
                        Dim rowData() As String = Split(data(i), Separators.Separator)
                        ' Lines with fewer than sixteen fields are skipped without a message.
                        If rowData.Length > 15 Then
                            Dim nhom As String = rowData(0).Trim
                            Dim stt As Integer = 0
                            ' stt numbering: a tntn group resets j and gets 0; tndk, and groups
                            ' starting with QLNG.tnnn_nghihuu or QLNG.tncl, get 0 without
                            ' advancing j; any other non-blank group advances j. For groups tntn,
                            ' A, B, tntn, C the numbers are 0, 1, 2, 0, 1.
                            If nhom <> "" Then
                                If nhom = tntn Then
                                    j = 0
                                ElseIf nhom <> tndk Then
                                    If Not nhom.StartsWith(QLNG.tnnn_nghihuu) Then
                                        If Not nhom.StartsWith(QLNG.tncl) Then
                                            j += 1
                                            stt = j
                                        End If
                                    End If
                                End If
                            End If
                            ' Source fields 0 to 15 are spread over the 37 columns with blank
                            ' gaps, with stt in column 2 and the running rowIndex in column 25.
                            Dim dr As Object() = New Object() {"", stt, rowData(0), rowData(1), rowData(2), "", rowData(3), rowData(4), rowData(5), rowData(6), rowData(7), "", rowData(8), rowData(9), rowData(10), rowData(11), rowData(12), "", "", "", "", rowData(13), rowData(14), rowData(15), rowIndex, 0, "", "", "", "", "", "", "", "", "", "", ""} '37
                            .GetTable().Rows.Add(dr)
                            rowIndex += 1
                        End If
                    End If
                Next
            End With

            With My.Forms.MainForm.UTienLuong1.GridTL1
                ' The key map is rebuilt only after every row is in the table, so it covers the
                ' title rows and the data rows.
                .RebuildKeyMap(-1)
                .VScrollBar1.Value = 0
                .HScrollBar1.Value = 0
            End With
            Return True
        Catch ex As Exception
            ' isCancel stays False here, so callers see a failure and not a cancel.
            ErrorLogger.LogError(ex, "NapFileDMNVTongHop", "")
            Return False
        Finally
        End Try
    End Function

    ''' <summary>
    ''' Adds five rows (title, subtitle, blank, header, subheader) and advances i by exactly five,
    ''' one step after each Add.
    ''' </summary>
    Private Sub AddTitleRows(ByRef dt As DataTable, ByRef i As Integer, ByVal title As String)
        Dim dr1 As Object()
        Dim dr As TableCell

        ' The formatted cell is serialised with Describe and stored as text in the row's second
        ' column.
        dr = New TableCell(-1, -1, 0, 0)
        With dr
            .Value = "HEADER_TITLE"
            .Font = Separators.TitleFont
            .Alignment = StringAlignment.Center
            .LineAlignment = StringAlignment.Far
        End With
        ' The second-to-last value tags the row's kind; here it is ROW_TITLE.
        dr1 = Separators.CreateRow("", dr.Describe(), "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, 1, 1, i, 0, "", "", "", "", "", "", "", "", "", "ROW_TITLE", "")
        dt.Rows.Add(dr1)
        i += 1

        dr = New TableCell(-1, -1, 0, 0)
        With dr
            ' The title argument is appended to the fixed subtitle prefix.
            .Value = "SUBTITLE_PREFIX" & title
            .Font = Separators.SubtitleFont
            .Alignment = StringAlignment.Center
            .LineAlignment = StringAlignment.Center
        End With
        dr1 = Separators.CreateRow("", dr.Describe(), "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, 1, 1, i, 0, "", "", "", "", "", "", "", "", "", "ROW_SUBTITLE", "")
        dt.Rows.Add(dr1)
        i += 1

        dr1 = Separators.CreateRow("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, 1, 1, i, 0, "", "", "", "", "", "", "", "", "", "ROW_BLANK", "")
        dt.Rows.Add(dr1)
        i += 1

        dr1 = Separators.CreateRow("HEADER_1", "HEADER_2", "HEADER_3", "HEADER_4", "HEADER_5", "HEADER_6", "", "", "", "", "", "HEADER_12", "HEADER_13", "HEADER_14", "", "", "", "HEADER_18", "", "", "", "HEADER_22", "", "", i, 0, "", "", "", "", "", "", "", "", "", "ROW_HEADER", "")
        dt.Rows.Add(dr1)
        i += 1

        dr1 = Separators.CreateRow("", "", "", "", "", "SUBHEADER_6", "SUBHEADER_7", "SUBHEADER_8", "SUBHEADER_9", "SUBHEADER_10", "SUBHEADER_11", "", "", "SUBHEADER_14", "SUBHEADER_15", "SUBHEADER_16", "SUBHEADER_17", "SUBHEADER_18", "SUBHEADER_19", "SUBHEADER_20", "SUBHEADER_21", "SUBHEADER_22", "SUBHEADER_23", "SUBHEADER_24", i, 0, "", "", "", "", "", "", "", "", "", "ROW_SUBHEADER", "")
        dt.Rows.Add(dr1)
        i += 1
    End Sub

End Module
End Namespace
