' Reads an encoded table file and turns it into a DataTable shaped like the main form's salary
' grid. LoadTable checks and decodes the file bytes with a key built from a fixed prefix plus BG.
' It then splits the text into a settings block and a sections block. It adds five heading rows
' and then, for each section, a start row, that section's records via AppendRows, and an end row.
' A running RowID is kept in element 24 of every row, and AppendRows advances it through a ByRef
' parameter. The remaining small helpers wrap casts, form lookups and row building.
Imports System.IO
Imports System.Text
Imports App.Grid
Imports Formulas
Imports Grid
Imports Logging
Imports Reporting
Imports Resources2
Imports Security
Imports Catalogue

Namespace DataImport
''' <summary>
''' Every member returns Nothing or False on missing or bad input, so callers cannot tell a failed
''' load from an absent file.
''' </summary>
Module TableImport

    ' Thêm các dòng dữ liệu trong chuỗi vào DataTable
    Private Function AppendRows(ByVal chuoi As String, ByRef o As DataTable, ByRef s As Integer) As Boolean
        Try
            ' An empty string, or one with no field separator at all, holds no usable record, so
            ' nothing is added and False is returned.
            Dim kt As Boolean = (chuoi = "")
            If kt Then Return False
            kt = Not chuoi.Contains(Separators.Separator)
            If kt Then Return False
            Dim D() As String = Split(chuoi, Separators.RecordSeparator, -1, CompareMethod.Binary)
            Dim m As Integer = o.Columns.Count
            For j As Integer = 0 To (D.Length - 1)
                Dim S3() As String = Split(D(j), Separators.Separator, -1, CompareMethod.Binary)
                ' Records with the wrong field count are skipped silently. This also makes the
                ' write to index 24 below safe only when the table has at least 25 columns.
                kt = S3.Length = m
                If kt Then
                    ' Whatever is stored in field 24 is replaced with the running row number,
                    ' matching the RowID slot the heading rows fill. For example, s = 6 with three
                    ' good records stamps 6, 7 and 8 and leaves s at 9.
                    S3(24) = CStr(s)
                    AddRow(GetRows(o), S3)
                    s = s + 1
                End If
            Next
            Return True
        Catch ex As Exception
            ' Any exception is logged and reported as False. Rows added before the failure stay in
            ' the table.
            ErrorLogger.LogError(ex, StringTable.GetString(9636), "")
            Return False
        End Try
    End Function

    ''' <param name="nguon">Đường dẫn file dữ liệu</param>
    ''' <param name="BG">Chuỗi bổ sung vào khóa giải mã</param>
    Friend Function LoadTable(Optional ByVal nguon As String = "", Optional ByVal BG As String = "") As DataTable
        Try
            ' A missing file, empty bytes, or an empty decode result each end the load with
            ' Nothing, before any table is built.
            If Not File.Exists(nguon) Then Return Nothing
            Dim M1 As Byte() = CType(ReadFileBytes(nguon), Byte())
            If M1 Is Nothing Then Return Nothing
            If M1.Length = 0 Then Return Nothing
            ' The decode key is the fixed table prefix joined with BG. A different BG therefore
            ' decodes the same file differently, and a Nothing result is treated as failure.
            M1 = BlobCodec.Decode(M1, Separators.TableKeyPrefix & BG, Nothing)
            If M1 Is Nothing Then Return Nothing
            If M1.Length = 0 Then Return Nothing
            Dim GetStr As String = Encoding.UTF8.GetString(M1)
            Dim M2 As String() = Split(GetStr, Separators.TableHeaderSeparator, -1, CompareMethod.Binary)
            ' The decrypted text must contain TableHeaderSeparator. The part after it holds the
            ' settings and the sections, and any further TableHeaderSeparator-separated parts are ignored.
            If M2.Length = 1 Then Return Nothing
            If M2(1) = "" Then Return Nothing
            ' Element 0 of this split is the settings text and element 1 is the sections text. The
            ' settings store is built before checking that sections exist, but it is only used
            ' later for the subtitle.
            M2 = Split(M2(1), Separators.TableSettingsSeparator, -1, CompareMethod.Binary)
            Dim cauHinh As New ConfigStore(M2(0))
            If M2.Length = 1 Then Return Nothing
            If CompareStrings(M2(1), "", False) = 0 Then Return Nothing

            Dim S As DataTable = Nothing
            ' The column layout comes from the salary grid on the application's main form, so the
            ' main form must already exist when this runs.
            Dim bang As ReportPanel = CType(GetGridSalary(GetSalary(ResolveItem(GetSource()))), ReportPanel)
            BuildTableColumns(bang)
            S = bang.GetTable()
            bang = Nothing
            ' From here, each added row carries RowID in element 24, and RowID is incremented
            ' after each add. After the five heading rows it equals 5.
            If S Is Nothing Then Return Nothing

            Dim RowID As Integer = 0
            Dim cell As TableCell = New TableCell(-1, -1, 0, 0)
            SetCaption(cell, StringTable.GetString(9680))
            SetFont(cell, Separators.TitleFont)
            SetHorizontalAlignment(cell, StringAlignment.Center)
            SetVerticalAlignment(cell, StringAlignment.Far)
            ' Title row with a centred, bottom-aligned caption; elements 21 to 23 are set to 1
            ' here and in every heading row.
            Dim dong As Object() = CType(CreateRow("", GetCellValue(cell), "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", CStr(1), CStr(1), CStr(1), RowID, 0, "", "", "", "", "", "", "", "", "", StringTable.GetString(9766), ""), Object())
            S.Rows.Add(dong)
            RowID = RowID + 1

            cell = New TableCell(-1, -1, 0, 0)
            ' The subtitle caption is a fixed text followed by a value read from the decoded
            ' settings, defaulting to an empty string.
            SetCaption(cell, StringTable.GetString(9774) & cauHinh.GetValue(StringTable.GetString(9800), "", True))
            cell.Font = Separators.SubtitleFont
            SetHorizontalAlignment(cell, StringAlignment.Center)
            cell.LineAlignment = StringAlignment.Center
            dong = Separators.CreateRow("", CStr(GetCellValue(cell)), "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", CStr(IntToText(1)), CStr(1), CStr(1), RowID, 0, "", "", "", "", "", "", "", "", "", StringTable.GetString(9814), "")
            S.Rows.Add(dong)
            RowID = RowID + 1

            dong = CType(CreateRow("", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", CStr(1), IntToText(1), IntToText(1), RowID, 0, "", "", "", "", "", "", "", "", "", StringTable.GetString(9822), ""), Object())
            AddRow(S.Rows, dong)
            RowID = RowID + 1
            ' The two rows that follow lay out the column captions over two lines, with fixed
            ' texts placed in chosen columns.
            dong = Separators.CreateRow(StringTable.GetString(9830), StringTable.GetString(9844), StringTable.GetString(9854), StringTable.GetString(9866), StringTable.GetString(9896), StringTable.GetString(9912), "", "", "", "", "", StringTable.GetString(9956), StringTable.GetString(9972), StringTable.GetString(9996), "", "", "", StringTable.GetString(10014), "", "", "", StringTable.GetString(10038), "", "", RowID, 0, "", "", "", "", "", "", "", "", "", StringTable.GetString(10074), "")
            AddRow(GetRows(S), dong)
            RowID = RowID + 1
            dong = Separators.CreateRow("", "", "", "", "", StringTable.GetString(10082), StringTable.GetString(10098), StringTable.GetString(10112), StringTable.GetString(10122), StringTable.GetString(10134), StringTable.GetString(10144), "", "", StringTable.GetString(10160), StringTable.GetString(10180), StringTable.GetString(10196), StringTable.GetString(10218), StringTable.GetString(10228), StringTable.GetString(10248), StringTable.GetString(10264), StringTable.GetString(10286), StringTable.GetString(10296), StringTable.GetString(10304), StringTable.GetString(10312), RowID, 0, "", "", "", "", "", "", "", "", "", StringTable.GetString(10318), "")
            S.Rows.Add(dong)
            RowID = RowID + 1

            ' Sections are split on TableSectionSeparator, each section into pairs on
            ' TablePairSeparator, and each pair into key and value on TableKeyValueSeparator.
            Dim M3 As String() = CType(SplitText(M2(1), Separators.TableSectionSeparator, -1, CompareMethod.Binary), String())
            For i As Integer = 0 To M3.Length - 1
                Dim noiDung As String = ""
                Dim tieuDe As String = ""
                If M3(i) <> "" Then
                    Dim M4 As String() = CType(SplitText(M3(i), Separators.TablePairSeparator, -1, CompareMethod.Binary), String())
                    Dim dem As Integer = 0
                    For j As Integer = 0 To M4.Length - 1
                        Dim M5 As String() = CType(SplitText(M4(j), Separators.TableKeyValueSeparator, -1, CompareMethod.Binary), String())
                        ' Pairs with no value part are ignored. Only two keys are recognised: one
                        ' for the section content and one for its title.
                        If M5.Length >= 2 Then
                            If M5(0) = StringTable.GetString(10326) Then
                                noiDung = M5(1)
                                dem = dem + 1
                            ElseIf CompareStrings(M5(0), StringTable.GetString(10364), False) = 0 Then
                                tieuDe = M5(1)
                                ' Only the part before the first Separator is kept as the title.
                                ' For example, "A<Separator>B" becomes "A", while a value with no
                                ' Separator is kept whole.
                                M5 = CType(SplitText(tieuDe, Separators.Separator, -1, CompareMethod.Binary), String())
                                If M5.Length >= 2 Then
                                    tieuDe = M5(0)
                                End If
                                dem = dem + 1
                            End If
                            ' Scanning stops once two recognised keys are seen. A repeated key
                            ' also counts, so a duplicate content key can end the scan before the
                            ' title is read.
                            If dem >= 2 Then Exit For
                        End If
                    Next
                End If

                ' Sections with no content, including empty sections, add no rows at all, even if
                ' they have a title.
                If noiDung <> "" Then
                    ' Section start row carrying the title. For example, RowID 5 gives start row
                    ' 5, three records 6 to 8, and end row 9, leaving RowID at 10.
                    dong = New Object() {"", 0, StringTable.GetString(10388), tieuDe, "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, 1, 1, RowID, 0, "", "", "", "", "", "", "", "", "", "", ""}
                    AddRow(S.Rows, dong)
                    RowID = RowID + 1
                    ' The Boolean result is not checked, so a section whose content yields no
                    ' valid record still gets its start and end rows.
                    AppendRows(noiDung, S, RowID)
                    dong = New Object() {"", 0, StringTable.GetString(10396), StringTable.GetString(10406), "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", "", 1, 1, 1, RowID, 0, "", "", "", "", "", "", "", "", "", "", ""}
                    S.Rows.Add(dong)
                    RowID = RowID + 1
                End If
            Next
            Return S
        Catch ex As Exception
            ' Any failure while decoding or building is logged, and Nothing is returned instead of
            ' a partly filled table.
            ErrorLogger.LogError(ex, StringTable.GetString(10436), "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Late-bound wrapper; the argument must be a DataTable or the cast throws.
    ''' </summary>
    Friend Function GetRows(ByVal Du_lieu As Object) As Object
        Return CType(Du_lieu, DataTable).Rows
    End Function

    Friend Function AddRow(ByVal ngoai_le As Object, ByVal du_lieu As Object) As Object
        ' The array's values are placed into the row in column order.
        Return CType(ngoai_le, DataRowCollection).Add(CType(du_lieu, Object()))
    End Function

    Friend Function ReadFileBytes(ByVal Du_lieu As Object) As Object
        ' Reads the whole file into memory at once.
        Return File.ReadAllBytes(CStr(Du_lieu))
    End Function

    ''' <summary>
    ''' ignoreCase True compares case-insensitively. The result is -1, 0 or 1, and only 0 means equal.
    ''' </summary>
    Friend Function CompareStrings(ByVal Du_lieu As Object, ByVal Du_lieu2 As Object, ByVal ignoreCase As Boolean) As Integer
        ' With Binary the strings are compared by character code, so "a" and "A" are unequal.
        Return StrComp(CStr(Du_lieu), CStr(Du_lieu2), If(ignoreCase, CompareMethod.Text, CompareMethod.Binary))
    End Function

    Friend Function GetSource() As Object
        Return My.Forms
    End Function

    Friend Function ResolveItem(ByVal du_lieu As Object) As Object
        ' Returns the application's main form regardless of the argument.
        Return My.Forms.MainForm
    End Function

    Friend Function GetSalary(ByVal du_lieu As Object) As Object
        ' The argument must be the main form; this returns its salary panel.
        Return CType(du_lieu, MainForm).UTienLuong1
    End Function

    Friend Function GetGridSalary(ByVal du_lieu As Object) As Object
        Return CType(du_lieu, FormulaPanel).GridTL1
    End Function

    Friend Sub BuildTableColumns(ByVal du_lieu As Object)
        ' Rebuilds the panel's table columns; LoadTable calls it before reading the table so the
        ' columns are in place.
        CType(du_lieu, ReportPanel).BuildTableColumns()
    End Sub

    Friend Sub SetCaption(ByVal du_lieu As Object, ByVal du_lieu2 As Object)
        CType(du_lieu, TableCell).Value = du_lieu2
    End Sub

    Friend Sub SetFont(ByVal du_lieu As Object, ByVal du_lieu2 As Object)
        CType(du_lieu, TableCell).Font = CType(du_lieu2, Font)
    End Sub

    Friend Sub SetHorizontalAlignment(ByVal du_lieu As Object, ByVal du_lieu2 As StringAlignment)
        CType(du_lieu, TableCell).Alignment = du_lieu2
    End Sub

    Friend Sub SetVerticalAlignment(ByVal du_lieu As Object, ByVal du_lieu2 As StringAlignment)
        CType(du_lieu, TableCell).LineAlignment = du_lieu2
    End Sub

    Friend Function GetCellValue(ByVal du_lieu As Object) As Object
        ' The cell's Describe result becomes the caption value stored in a heading row.
        Return CType(du_lieu, TableCell).Describe()
    End Function

    Friend Function CreateRow(ByVal du_lieu As Object, ByVal du_lieu2 As Object, ByVal du_lieu3 As Object, ByVal du_lieu4 As Object, ByVal du_lieu5 As Object, ByVal du_lieu6 As Object, ByVal du_lieu7 As Object, ByVal du_lieu8 As Object, ByVal du_lieu9 As Object, ByVal du_lieu10 As Object, ByVal du_lieu11 As Object, ByVal du_lieu12 As Object, ByVal du_lieu13 As Object, ByVal du_lieu14 As Object, ByVal du_lieu15 As Object, ByVal du_lieu16 As Object, ByVal du_lieu17 As Object, ByVal du_lieu18 As Object, ByVal du_lieu19 As Object, ByVal du_lieu20 As Object, ByVal du_lieu21 As Object, ByVal du_lieu22 As Object, ByVal du_lieu23 As Object, ByVal du_lieu24 As Object, ByVal du_lieu25 As Integer, ByVal du_lieu26 As Integer, ByVal du_lieu27 As Object, ByVal du_lieu28 As Object, ByVal du_lieu29 As Object, ByVal du_lieu30 As Object, ByVal du_lieu31 As Object, ByVal du_lieu32 As Object, ByVal du_lieu33 As Object, ByVal du_lieu34 As Object, ByVal du_lieu35 As Object, ByVal du_lieu36 As Object, ByVal du_lieu37 As Object) As Object
        ' Converts each Object argument with CStr and passes all 37 on. The two Integer slots, the
        ' RowID and the 0 that follows it, are passed unchanged.
        Return Separators.CreateRow(CStr(du_lieu), CStr(du_lieu2), CStr(du_lieu3), CStr(du_lieu4), CStr(du_lieu5), CStr(du_lieu6), CStr(du_lieu7), CStr(du_lieu8), CStr(du_lieu9), CStr(du_lieu10), CStr(du_lieu11), CStr(du_lieu12), CStr(du_lieu13), CStr(du_lieu14), CStr(du_lieu15), CStr(du_lieu16), CStr(du_lieu17), CStr(du_lieu18), CStr(du_lieu19), CStr(du_lieu20), CStr(du_lieu21), CStr(du_lieu22), CStr(du_lieu23), CStr(du_lieu24), du_lieu25, du_lieu26, CStr(du_lieu27), CStr(du_lieu28), CStr(du_lieu29), CStr(du_lieu30), CStr(du_lieu31), CStr(du_lieu32), CStr(du_lieu33), CStr(du_lieu34), CStr(du_lieu35), CStr(du_lieu36), CStr(du_lieu37))
    End Function

    Friend Function IntToText(ByVal du_lieu As Integer) As Object
        Return CStr(du_lieu)
    End Function

    Friend Function SplitText(ByVal du_lieu As Object, ByVal du_lieu2 As Object, ByVal du_lieu3 As Integer, ByVal du_lieu4 As CompareMethod) As Object
        ' A limit of -1 returns every substring. Adjacent separators yield empty strings, which
        ' the section loop skips.
        Return Split(CStr(du_lieu), CStr(du_lieu2), du_lieu3, du_lieu4)
    End Function

End Module
End Namespace
