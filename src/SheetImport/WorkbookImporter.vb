' Reads rows from a spreadsheet and returns them as one encoded text blob. Load calls ImportData,
' which gets a file path (asking the user when FilePath is empty), opens the workbook into a
' locked WorkbookView, and calls PrepareSheet to pick a worksheet and a SheetRecord layout.
' GetRecordForSheet chooses that layout: first a workbook-wide test (HasRelevantSheets), then a
' fixed series of header-matching detectors, and finally DetectColumns as a fallback. ReadRows
' turns each data row into a separator-joined line using the record's column letters, and
' ImportData joins those lines, converts them to UTF-8 and passes them to BlobCodec.Encode. Every
' failure ends in Nothing, and the workbookView field carries the opened workbook from ImportData
' into PrepareSheet.
Imports SpreadsheetGear
Imports SheetUtils
Imports Reporting
Imports Security
Imports Converters
Imports Logging
Imports Resources2
Imports Dialogs

Namespace SheetImport
    Partial Friend Class WorkbookImporter

#Region "Declare"

        ''' <summary>
        ''' Created anew on each ImportData call and shared with PrepareSheet, which reads its
        ''' ActiveWorkbook. ImportData takes the view's lock before loading and releases it in its
        ''' Finally block.
        ''' </summary>
        Private workbookView As SpreadsheetGear.Windows.Forms.WorkbookView
        Private currentSheet As IWorksheet
        ''' <summary>
        ''' Records whether the user dismissed the file dialog without choosing OK; it is set only
        ''' in ImportData.
        ''' </summary>
        Private cancelled As Boolean

        ''' <summary>
        ''' In the shown code this event is raised only on the cancel path of ImportData; successful
        ''' and failed imports report solely through the return value of Load.
        ''' </summary>
        Public Event ImportFinished As ImportFinishedHandler

#End Region

#Region "Properties"

        ''' <summary>
        ''' Used as the parent window for the progress form and the sheet picker through CType to
        ''' IWin32Window, so it must be Nothing or implement that interface; any other object makes
        ''' the cast throw, which ImportData catches and logs.
        ''' </summary>
        Public Property Owner As Object

        ''' <summary>
        ''' When empty, ImportData asks the user for a file and stores the choice here, so a later
        ''' Load reuses that path without prompting again.
        ''' </summary>
        Public Property FilePath As String

#End Region

#Region "Lấy Dữ Liệu Khách Hàng"

        '02.01. Hàm lấy dữ liệu TCKT
        Public Function Load() As Object
            ' Adds nothing of its own; the whole pipeline and all of its failure handling live in
            ' ImportData.
            Return ImportData()
        End Function

        Private Function ImportData() As Object
            Dim rows As String()
            Dim found As Boolean
            Dim record As SheetRecord
            Dim form As OptionsForm
            Dim text As String
            Dim sheet As IWorksheet
            Dim openDialog As OpenFileDialog
            Try
                ' The path is compared with the empty string only; a path made of spaces skips the
                ' dialog and then fails the existence check further down.
                If _FilePath = "" Then
                    openDialog = New OpenFileDialog()
                    ' The dialog filter comes from the string table, so the offered file types are
                    ' set there rather than in code.
                    openDialog.Filter = StringTable.GetString(22040)
                    ' Any result other than OK counts as a cancel: ImportFinished fires and
                    ' Nothing is returned before any workbook is opened.
                    cancelled = Not (openDialog.ShowDialog() = DialogResult.OK)
                    If cancelled Then
                        RaiseEvent ImportFinished()
                        Return Nothing
                    End If
                    _FilePath = openDialog.FileName
                End If

                ' Checked again after the dialog block, so an OK result that still left the path
                ' empty returns Nothing.
                If _FilePath = "" Then
                    Return Nothing
                End If

                ' A missing file returns Nothing without logging and without raising
                ' ImportFinished.
                If Not System.IO.File.Exists(_FilePath) Then
                    Return Nothing
                End If

                ' PrepareSheet reads the workbook through this field, so the view must be set here
                ' before PrepareSheet runs.
                workbookView = New SpreadsheetGear.Windows.Forms.WorkbookView()
                With workbookView
                    ' From this point every exit, the early returns just below included, passes
                    ' through Finally, where the lock is released.
                    .GetLock()
                    ' The workbook is loaded with the culture from Separators.Culture, which
                    ' SpreadsheetGear uses when interpreting culture-dependent content of the
                    ' file.
                    .ActiveWorkbook = SpreadsheetGear.Factory.GetWorkbook(_FilePath, Separators.Culture)
                    ' Three guards follow: a Nothing workbook, a Nothing Sheets collection and
                    ' zero sheets each return Nothing, with the lock still released in Finally.
                    If .ActiveWorkbook Is Nothing Then
                        Return Nothing
                    End If
                    If .ActiveWorkbook.Sheets Is Nothing Then
                        Return Nothing
                    End If
                    If .ActiveWorkbook.Sheets.Count = 0 Then
                        Return Nothing
                    End If
                End With

                ' found is set True just before the test, so PrepareSheet always runs here; it
                ' then overwrites found with whether a worksheet was obtained.
                found = True
                record = Nothing
                sheet = Nothing
                If found Then
                    PrepareSheet(record, sheet, found)
                End If

                ' PrepareSheet always assigns record through GetRecordForSheet, so Title can be
                ' read here; an empty Title means no layout was recognised and the import stops.
                If record.Title = "" Then
                    Return Nothing
                End If
                ' A layout can be recognised without a sheet, because the workbook-wide test in
                ' GetRecordForSheet ignores the index; this check stops the import when no sheet
                ' was chosen, for example after the picker was cancelled.
                If sheet Is Nothing Then
                    Return Nothing
                End If

                ' The progress form is shown modeless with Owner as parent, so ReadRows can move
                ' its bar during the read; it is closed as soon as ReadRows returns.
                form = New OptionsForm()
                form.Show(CType(_Owner, IWin32Window))
                rows = ReadRows(sheet, record, form)
                form.Close()

                ' ReadRows returns Nothing both on error and when there are no rows past StartRow;
                ' rows(0) below needs at least one element, which these two checks ensure.
                If rows Is Nothing Then
                    Return Nothing
                End If
                If rows.Length = 0 Then
                    Return Nothing
                End If

                ' Example: lines a, b and c become a, RecordSeparator, b, RecordSeparator, c; a
                ' single line is used as is, with no separator added.
                text = rows(0)
                If rows.Length > 1 Then
                    For i As Integer = 1 To rows.Length - 1
                        text = text & Separators.RecordSeparator & rows(i)
                    Next
                End If

                ' The joined text becomes UTF-8 bytes, which BlobCodec.Encode receives together
                ' with a string-table value; the encoded result is what Load returns.
                Return BlobCodec.Encode(System.Text.Encoding.UTF8.GetBytes(text), StringTable.GetString(22120))

            Catch ex As Exception
                ' Any exception, including a failed Owner cast or workbook load, is logged with a
                ' string-table message and reaches the caller only as Nothing.
                ErrorLogger.LogError(ex, StringTable.GetString(22160), "")
                Return Nothing
            Finally
                ' ReleaseLock sits in its own Try because workbookView is Nothing when the first
                ' call returns before creating it; any error here is discarded so it cannot
                ' replace the function's result.
                Try
                    workbookView.ReleaseLock()
                Catch ex2 As Exception
                End Try
            End Try
        End Function

        ''' <summary>
        ''' Builds one line per worksheet row from the record's column letters, in a fixed field
        ''' order: Column1, 2, 3, 8, 9, 10, 11 and 12 as cell text, then Column14, 4, 5, 6 and 7 as
        ''' numbers, then Column15, 16 and 17 as numbers with string-table defaults. Every field,
        ''' the last included, is followed by Separators.Separator, so each line holds sixteen
        ''' fields and ends with a separator.
        ''' </summary>
        Private Function ReadRows(ByVal worksheet As IWorksheet, ByVal record As SheetRecord, ByVal form As OptionsForm) As String()
            ' rows starts as Nothing; ReDim Preserve inside the loop creates the array on the
            ' first row and extends it afterwards.
            Dim rows As String() = Nothing
            Dim column As String = ""
            Dim line As String = ""
            Dim count As Integer = 0
            Dim cellText As String = ""
            Dim sheet As IWorksheet = Nothing
            Dim hasColumn As Boolean
            Dim lastRow As Integer
            Try
                ' The last row comes from SheetHelpers; when it does not exceed StartRow, Nothing
                ' is returned rather than an empty array.
                lastRow = SheetHelpers.FindLastDataRow(worksheet)
                If lastRow <= record.StartRow Then
                    Return Nothing
                End If

                rows = Nothing
                count = 0
                ' The bar's range equals the loop bounds, StartRow minus 1 through lastRow, so
                ' every Value assigned inside the loop stays within range.
                form.ProgressBar1.Maximum = lastRow
                form.ProgressBar1.Minimum = record.StartRow - 1
                sheet = worksheet

                ' rowIndex is zero-based, but cells are addressed in A1 form as the column letter
                ' plus rowIndex+1. Example: StartRow 6 and lastRow 10 give indices 5 through 10,
                ' read A1 rows 6 through 11 and produce six lines.
                For rowIndex As Integer = record.StartRow - 1 To lastRow
                    ' Column1 is read with no check for empty or a placeholder, so the record has
                    ' to name a real column for it; every later column is skipped when empty or
                    ' equal to its own string-table placeholder.
                    column = record.Column1
                    line = SheetHelpers.GetCellText(sheet.Cells(column & (rowIndex + 1))) & Separators.Separator

                    cellText = ""
                    column = record.Column2
                    ' And evaluates both comparisons; a skipped column still contributes an empty
                    ' field, so every field keeps its position in the line.
                    hasColumn = column <> "" And column <> StringTable.GetString(22200)
                    If hasColumn Then
                        cellText = SheetHelpers.GetCellText(sheet.Cells(column & (rowIndex + 1)))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = ""
                    column = record.Column3
                    hasColumn = column <> "" And column <> StringTable.GetString(22206)
                    If hasColumn Then
                        cellText = SheetHelpers.GetCellText(sheet.Cells(column & (rowIndex + 1)))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = ""
                    column = record.Column8
                    hasColumn = column <> "" And column <> StringTable.GetString(22212)
                    If hasColumn Then
                        cellText = SheetHelpers.GetCellText(sheet.Cells(column & (rowIndex + 1)))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = ""
                    column = record.Column9
                    hasColumn = column <> "" And column <> StringTable.GetString(22218)
                    If hasColumn Then
                        cellText = SheetHelpers.GetCellText(sheet.Cells(column & (rowIndex + 1)))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = ""
                    column = record.Column10
                    hasColumn = column <> "" And column <> StringTable.GetString(22224)
                    If hasColumn Then
                        cellText = SheetHelpers.GetCellText(sheet.Cells(column & (rowIndex + 1)))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = ""
                    column = record.Column11
                    hasColumn = column <> "" And column <> StringTable.GetString(22230)
                    If hasColumn Then
                        cellText = SheetHelpers.GetCellText(sheet.Cells(column & (rowIndex + 1)))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = ""
                    column = record.Column12
                    hasColumn = column <> "" And column <> StringTable.GetString(22236)
                    If hasColumn Then
                        cellText = SheetHelpers.GetCellText(sheet.Cells(column & (rowIndex + 1)))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = ""
                    column = record.Column14
                    hasColumn = column <> "" And column <> StringTable.GetString(22242)
                    If hasColumn Then
                        ' From here on the fields are read through GetCellNumber with 0 as its
                        ' second argument and then turned back into text with CStr.
                        cellText = CStr(SheetHelpers.GetCellNumber(sheet.Cells(column & (rowIndex + 1)), 0))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = ""
                    column = record.Column4
                    hasColumn = column <> "" And column <> StringTable.GetString(22248)
                    If hasColumn Then
                        cellText = CStr(SheetHelpers.GetCellNumber(sheet.Cells(column & (rowIndex + 1)), 0))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = ""
                    column = record.Column5
                    hasColumn = column <> "" And column <> StringTable.GetString(22254)
                    If hasColumn Then
                        cellText = CStr(SheetHelpers.GetCellNumber(sheet.Cells(column & (rowIndex + 1)), 0))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = ""
                    column = record.Column6
                    hasColumn = column <> "" And column <> StringTable.GetString(22260)
                    If hasColumn Then
                        cellText = CStr(SheetHelpers.GetCellNumber(sheet.Cells(column & (rowIndex + 1)), 0))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = ""
                    column = record.Column7
                    hasColumn = column <> "" And column <> StringTable.GetString(22266)
                    If hasColumn Then
                        cellText = CStr(SheetHelpers.GetCellNumber(sheet.Cells(column & (rowIndex + 1)), 0))
                    End If
                    line = line & cellText & Separators.Separator

                    ' Unlike the fields before it, each of the last three starts from a
                    ' string-table default instead of empty, so an absent column yields that
                    ' default rather than an empty field.
                    cellText = StringTable.GetString(22272)
                    column = record.Column15
                    hasColumn = column <> "" And column <> StringTable.GetString(22278)
                    If hasColumn Then
                        cellText = CStr(SheetHelpers.GetCellNumber(sheet.Cells(column & (rowIndex + 1)), 0))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = StringTable.GetString(22284)
                    column = record.Column16
                    hasColumn = column <> "" And column <> StringTable.GetString(22290)
                    If hasColumn Then
                        cellText = CStr(SheetHelpers.GetCellNumber(sheet.Cells(column & (rowIndex + 1)), 0))
                    End If
                    line = line & cellText & Separators.Separator

                    cellText = StringTable.GetString(22296)
                    column = record.Column17
                    hasColumn = column <> "" And column <> StringTable.GetString(22302)
                    If hasColumn Then
                        cellText = CStr(SheetHelpers.GetCellNumber(sheet.Cells(column & (rowIndex + 1)), 0))
                    End If
                    line = line & cellText & Separators.Separator

                    ' The array grows by one slot per row, keeping count equal to rows.Length;
                    ' every row in range yields a line, blank rows included.
                    ReDim Preserve rows(count)
                    rows(count) = line
                    count += 1

                    ' Value follows rowIndex and reaches Maximum on the last row.
                    form.ProgressBar1.Value = rowIndex
                Next

                sheet = Nothing
                Return rows
            Catch ex As Exception
                ' A failure on any row, such as an invalid cell address, discards all lines read
                ' so far and returns Nothing after logging.
                ErrorLogger.LogError(ex, StringTable.GetString(22308), "")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Picks the sheet: the first one named in the list, else the one the user chooses. record
        ''' gets its layout (Title "" when none is recognised); found tells whether a sheet was picked.
        ''' </summary>
        Private Sub PrepareSheet(ByRef record As SheetRecord, ByRef sheet As IWorksheet, ByRef found As Boolean)
            Dim book As IWorkbook = workbookView.ActiveWorkbook
            ' A sheet whose converted name appears in the string-table list is taken without
            ' asking; the picker is shown only when FindSheetIndex returns -1.
            Dim index As Integer = FindSheetIndex(book)
            If index < 0 Then
                Using picker As New SheetSelector.SheetSelectionForm()
                    picker.SetWorkbook(workbookView)
                    ' When the user cancels the picker, index stays -1 and no sheet is set,
                    ' although GetRecordForSheet may still return a layout from its workbook-wide
                    ' test.
                    If picker.ShowDialog(CType(_Owner, IWin32Window)) = DialogResult.OK Then index = picker.GetSelectedSheetIndex()
                End Using
            End If
            record = GetRecordForSheet(book, index)
            ' Any non-negative index from FindSheetIndex or from the picker is used directly to
            ' fetch the worksheet.
            If index > -1 Then sheet = book.Worksheets(index)
            ' found mirrors only whether a sheet object was obtained, independent of whether a
            ' layout was recognised.
            found = sheet IsNot Nothing
        End Sub

        ''' <summary>
        ''' Returns the zero-based index of the first worksheet, in workbook order, whose converted
        ''' and lower-cased name matches, or -1 when the workbook is Nothing, has no worksheets,
        ''' nothing matches, or an error occurs (the last one is logged). With name empty the match
        ''' is against a list from the string table; otherwise it is against name. book is passed
        ''' ByRef but never reassigned.
        ''' </summary>
        Friend Function FindSheetIndex(ByRef book As IWorkbook, Optional ByVal name As String = "") As Integer
            Dim kind As Integer
            Dim sheetNames As String
            Dim sheetName As String
            Dim sheet As IWorksheet
            Try
                If book Is Nothing Then
                    Return -1
                End If

                If book.Worksheets.Count < 1 Then
                    Return -1
                End If

                ' The candidate list is a single string; each sheet name is looked up wrapped in
                ' two delimiter strings, so a hit needs the name with those delimiters around it,
                ' not merely the bare text as a substring.
                sheetNames = StringTable.GetString(22506)
                For i As Integer = 0 To book.Worksheets.Count - 1
                    sheet = book.Worksheets(i)
                    ' The sheet's prevailing format kind decides how its name is converted before
                    ' comparison, so the same raw name can convert differently on two sheets.
                    kind = SheetHelpers.GetMajorityFormatKind(sheet)
                    ' Lower-casing happens after conversion, so the converted form, not the raw
                    ' name, is what gets compared.
                    sheetName = ValueConverter.ConvertText(book.Worksheets(i).Name, CByte(kind)).ToLower()

                    If name = "" Then
                        ' The list is lower-cased at comparison time to match the lower-cased
                        ' converted name; the first matching sheet returns at once.
                        If sheetNames.ToLower().Contains(StringTable.GetString(22864) & sheetName & StringTable.GetString(22870)) Then
                            Return i
                        End If
                    Else
                        ' An explicit name is only lower-cased and is compared against the
                        ' converted sheet name.
                        If name.ToLower() = sheetName Then
                            Return i
                        End If
                    End If
                Next

                Return -1
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(22876), "")
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Compares a cell's text with expected, trimmed and case-insensitive, after converting the
        ''' cell text by the kind SheetHelpers derives from the cell's font name. Without a font,
        ''' conversions with kinds 0 and 1 are tried and either may match. A Nothing cell or any
        ''' exception gives False.
        ''' </summary>
        Private Function CellMatches(ByVal cell As IRange, ByVal expected As String) As Boolean
            Dim text As String
            Dim kind As Integer
            Dim converted As String
            Try
                If cell IsNot Nothing Then
                    text = ValueConverter.ToText(cell.Value, "")
                    If text <> "" Then
                        If cell.Font IsNot Nothing Then
                            kind = SheetHelpers.ClassifyFontName(cell.Font.Name)
                            text = ValueConverter.ConvertText(text, CByte(kind))
                            ' With a font present only the converted text is compared; the raw
                            ' cell text is never tried against expected.
                            Return Trim(text.ToLower()) = Trim(expected.ToLower())
                        Else
                            ' The two kinds are tried in order and the first match returns True;
                            ' when neither matches, control falls through to the False below.
                            converted = ValueConverter.ConvertText(text, 0)
                            If Trim(converted.ToLower()) = Trim(expected.ToLower()) Then
                                Return True
                            End If
                            converted = ValueConverter.ConvertText(text, 1)
                            If Trim(converted.ToLower()) = Trim(expected.ToLower()) Then
                                Return True
                            End If
                        End If
                    Else
                        ' An empty cell matches only an empty expected; expected is not trimmed
                        ' here, so an expected made of spaces does not match an empty cell.
                        If expected = "" Then
                            Return True
                        End If
                    End If
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Recognises one header layout by fixed cells in zero-based rows 3 and 4, where some
        ''' columns accept any of two or three header texts. Each If o step runs only while every
        ''' earlier check has passed, and the last step requires format kind 2 at row 3, column 3.
        ''' The sheet name is not checked.
        ''' </summary>
        Private Function IsFirstLayout(ByVal e As IWorksheet) As Boolean
            Dim o As Boolean
            Dim row As Integer

            o = True
            row = 3
            If o Then o = CellMatches(e.Cells(row, 1), StringTable.GetString(22938))
            ' Or evaluates every alternative before storing the result, so all three cell
            ' comparisons run even when the first one matches.
            If o Then o = CellMatches(e.Cells(row, 2), StringTable.GetString(22948)) Or CellMatches(e.Cells(row, 2), StringTable.GetString(22960)) Or CellMatches(e.Cells(row, 2), StringTable.GetString(22974))
            If o Then o = CellMatches(e.Cells(row, 3), StringTable.GetString(22992))
            If o Then o = CellMatches(e.Cells(row, 4), StringTable.GetString(23022)) Or CellMatches(e.Cells(row, 4), StringTable.GetString(23040)) Or CellMatches(e.Cells(row, 4), StringTable.GetString(23056))
            If o Then o = CellMatches(e.Cells(row, 11), StringTable.GetString(23076))
            If o Then o = CellMatches(e.Cells(row, 12), StringTable.GetString(23092))
            If o Then o = CellMatches(e.Cells(row + 1, 5), StringTable.GetString(23116))
            If o Then o = CellMatches(e.Cells(row + 1, 6), StringTable.GetString(23132))
            If o Then o = CellMatches(e.Cells(row + 1, 7), StringTable.GetString(23146))
            If o Then o = CellMatches(e.Cells(row + 1, 8), StringTable.GetString(23156))
            If o Then o = CellMatches(e.Cells(row + 1, 9), StringTable.GetString(23168))
            If o Then o = CellMatches(e.Cells(row + 1, 10), StringTable.GetString(23178))
            If o Then o = CellMatches(e.Cells(row + 1, 13), StringTable.GetString(23194))
            ' The format-kind test runs only after every text check has passed.
            If o Then o = SheetHelpers.GetFormatKind(e.Cells(row, 3)) = 2

            If o Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Requires the sheet name to equal a string-table value exactly, with no lower-casing or
        ''' conversion, then six header cells in zero-based rows 4 and 5; the first mismatch returns
        ''' False. No format-kind test is made. e is ByRef but not reassigned.
        ''' </summary>
        Private Function IsThirdLayout(ByRef e As IWorksheet) As Boolean
            Dim row As Integer

            If e.Name <> StringTable.GetString(23214) Then Return False
            row = 4
            If Not CellMatches(e.Cells(row, 1), StringTable.GetString(23248)) Then Return False
            If Not CellMatches(e.Cells(row, 2), StringTable.GetString(23256)) Then Return False
            If Not CellMatches(e.Cells(row, 3), StringTable.GetString(23274)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 1), StringTable.GetString(23284)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 2), StringTable.GetString(23292)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 3), StringTable.GetString(23312)) Then Return False
            Return True
        End Function

        ''' <summary>
        ''' Requires an exact sheet name, six cells in zero-based rows 3 and 4, and format kind 0 at
        ''' row 4, column 13. IsFourthLayout and IsSixthLayout probe the same six positions, each
        ''' adding one cell and requiring kind 2 at that position instead.
        ''' </summary>
        Private Function IsSecondLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            If e.Name <> StringTable.GetString(23334) Then Return False
            row = 3
            If Not CellMatches(e.Cells(row, 0), StringTable.GetString(23358)) Then Return False
            If Not CellMatches(e.Cells(row, 1), StringTable.GetString(23368)) Then Return False
            If Not CellMatches(e.Cells(row, 5), StringTable.GetString(23382)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 1), StringTable.GetString(23398)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 2), StringTable.GetString(23418)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 13), StringTable.GetString(23436)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row + 1, 13)) = 0
        End Function

        ''' <summary>
        ''' Adds column 14 of row 4 to the second layout's positions and requires format kind 2 at
        ''' row 4, column 13. GetRecordForSheet tests it before IsSixthLayout, so that order decides
        ''' between them when both would accept a sheet.
        ''' </summary>
        Private Function IsFourthLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            If e.Name <> StringTable.GetString(23456) Then Return False
            row = 3
            If Not CellMatches(e.Cells(row, 0), StringTable.GetString(23480)) Then Return False
            If Not CellMatches(e.Cells(row, 1), StringTable.GetString(23490)) Then Return False
            If Not CellMatches(e.Cells(row, 5), StringTable.GetString(23504)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 1), StringTable.GetString(23520)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 2), StringTable.GetString(23540)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 13), StringTable.GetString(23558)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 14), StringTable.GetString(23578)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row + 1, 13)) = 2
        End Function

        ''' <summary>
        ''' Uses the fourth layout's positions with column 15 of row 4 in place of column 14, behind
        ''' its own exact sheet-name test, and also requires kind 2 at row 4, column 13.
        ''' </summary>
        Private Function IsSixthLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            If e.Name <> StringTable.GetString(23600) Then Return False
            row = 3
            If Not CellMatches(e.Cells(row, 0), StringTable.GetString(23624)) Then Return False
            If Not CellMatches(e.Cells(row, 1), StringTable.GetString(23634)) Then Return False
            If Not CellMatches(e.Cells(row, 5), StringTable.GetString(23648)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 1), StringTable.GetString(23664)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 2), StringTable.GetString(23684)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 13), StringTable.GetString(23702)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 15), StringTable.GetString(23722)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row + 1, 13)) = 2
        End Function

        ''' <summary>
        ''' Exact sheet name, five cells on the single zero-based row 4, and format kind 0 at column
        ''' 13. GetRecordForSheet splits this layout further by a cell in row 6, column 15.
        ''' </summary>
        Private Function IsFifthLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            If e.Name <> StringTable.GetString(23744) Then Return False
            row = 4
            If Not CellMatches(e.Cells(row, 1), StringTable.GetString(23768)) Then Return False
            If Not CellMatches(e.Cells(row, 2), StringTable.GetString(23778)) Then Return False
            If Not CellMatches(e.Cells(row, 4), StringTable.GetString(23792)) Then Return False
            If Not CellMatches(e.Cells(row, 6), StringTable.GetString(23808)) Then Return False
            If Not CellMatches(e.Cells(row, 13), StringTable.GetString(23824)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row, 13)) = 0
        End Function

        ''' <summary>
        ''' Exact sheet name, header cells on zero-based row 4 only, and format kind 2 at column 1
        ''' of that row.
        ''' </summary>
        Private Function IsSeventhLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            If e.Name <> StringTable.GetString(23848) Then Return False
            row = 4
            If Not CellMatches(e.Cells(row, 1), StringTable.GetString(23872)) Then Return False
            If Not CellMatches(e.Cells(row, 2), StringTable.GetString(23882)) Then Return False
            If Not CellMatches(e.Cells(row, 3), StringTable.GetString(23896)) Then Return False
            If Not CellMatches(e.Cells(row, 5), StringTable.GetString(23910)) Then Return False
            If Not CellMatches(e.Cells(row, 6), StringTable.GetString(23926)) Then Return False
            If Not CellMatches(e.Cells(row, 12), StringTable.GetString(23940)) Then Return False
            If Not CellMatches(e.Cells(row, 6), StringTable.GetString(23964)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row, 1)) = 2
        End Function

        ''' <summary>
        ''' Exact sheet name, cells in zero-based rows 4 and 5, and format kind 0 at row 4, column
        ''' 0.
        ''' </summary>
        Private Function IsEighthLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            If e.Name <> StringTable.GetString(23978) Then Return False
            row = 4
            If Not CellMatches(e.Cells(row, 0), StringTable.GetString(23996)) Then Return False
            If Not CellMatches(e.Cells(row, 3), StringTable.GetString(24006)) Then Return False
            If Not CellMatches(e.Cells(row, 5), StringTable.GetString(24024)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 1), StringTable.GetString(24040)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 2), StringTable.GetString(24050)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 3), StringTable.GetString(24070)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row, 0)) = 0
        End Function

        ''' <summary>
        ''' No sheet-name test; nine header cells over zero-based rows 4 and 5 and format kind 0 at
        ''' row 4, column 0. It is tried after IsEighthLayout, so a sheet that satisfies both gets
        ''' the eighth layout's record.
        ''' </summary>
        Private Function IsNinthLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            row = 4
            If Not CellMatches(e.Cells(row, 3), StringTable.GetString(24088)) Then Return False
            If Not CellMatches(e.Cells(row, 4), StringTable.GetString(24128)) Then Return False
            If Not CellMatches(e.Cells(row, 5), StringTable.GetString(24144)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 0), StringTable.GetString(24168)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 1), StringTable.GetString(24178)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 2), StringTable.GetString(24198)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 6), StringTable.GetString(24216)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 7), StringTable.GetString(24236)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 8), StringTable.GetString(24258)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row, 0)) = 0
        End Function

        ''' <summary>
        ''' No sheet-name test; eight cells across zero-based rows 4 and 5 and format kind 0 at row
        ''' 4, column 2. It is the second detector GetRecordForSheet tries, right after the first
        ''' layout.
        ''' </summary>
        Private Function IsTenthLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            row = 4
            If Not CellMatches(e.Cells(row, 1), StringTable.GetString(24268)) Then Return False
            If Not CellMatches(e.Cells(row, 2), StringTable.GetString(24278)) Then Return False
            If Not CellMatches(e.Cells(row, 4), StringTable.GetString(24292)) Then Return False
            If Not CellMatches(e.Cells(row, 6), StringTable.GetString(24308)) Then Return False
            If Not CellMatches(e.Cells(row, 7), StringTable.GetString(24324)) Then Return False
            If Not CellMatches(e.Cells(row, 13), StringTable.GetString(24338)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 8), StringTable.GetString(24362)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 14), StringTable.GetString(24372)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row, 2)) = 0
        End Function

        ''' <summary>
        ''' No sheet-name test; eight cells in zero-based rows 3 and 4 and format kind 0 at row 4,
        ''' column 2.
        ''' </summary>
        Private Function IsEleventhLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            row = 3
            If Not CellMatches(e.Cells(row, 0), StringTable.GetString(24392)) Then Return False
            If Not CellMatches(e.Cells(row, 1), StringTable.GetString(24402)) Then Return False
            If Not CellMatches(e.Cells(row, 5), StringTable.GetString(24420)) Then Return False
            If Not CellMatches(e.Cells(row, 12), StringTable.GetString(24436)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 2), StringTable.GetString(24460)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 3), StringTable.GetString(24478)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 7), StringTable.GetString(24496)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 13), StringTable.GetString(24506)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row + 1, 2)) = 0
        End Function

        ''' <summary>
        ''' No sheet-name test; eleven cells on zero-based row 4 (columns 0 through 10) plus row 5,
        ''' column 11, then format kind 2 at row 4, column 1. The checks are listed out of column
        ''' order, but all must pass, so the order affects only which mismatch stops the test first.
        ''' </summary>
        Private Function IsTwelfthLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            row = 4
            If Not CellMatches(e.Cells(row, 0), StringTable.GetString(24526)) Then Return False
            If Not CellMatches(e.Cells(row, 1), StringTable.GetString(24536)) Then Return False
            If Not CellMatches(e.Cells(row, 2), StringTable.GetString(24550)) Then Return False
            If Not CellMatches(e.Cells(row, 3), StringTable.GetString(24566)) Then Return False
            If Not CellMatches(e.Cells(row, 9), StringTable.GetString(24584)) Then Return False
            If Not CellMatches(e.Cells(row, 4), StringTable.GetString(24600)) Then Return False
            If Not CellMatches(e.Cells(row, 5), StringTable.GetString(24614)) Then Return False
            If Not CellMatches(e.Cells(row, 6), StringTable.GetString(24624)) Then Return False
            If Not CellMatches(e.Cells(row, 7), StringTable.GetString(24636)) Then Return False
            If Not CellMatches(e.Cells(row, 8), StringTable.GetString(24646)) Then Return False
            If Not CellMatches(e.Cells(row, 10), StringTable.GetString(24662)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 11), StringTable.GetString(24686)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row, 1)) = 2
        End Function

        ''' <summary>
        ''' Follows the first layout's pattern one row lower: zero-based rows 4 and 5, alternatives
        ''' joined by Or, and format kind 2 at row 4, column 11. HasRelevantSheets also calls it, so
        ''' a change here affects both the workbook-wide test and per-sheet detection.
        ''' </summary>
        Private Function IsThirteenthLayout(ByVal e As IWorksheet) As Boolean
            Dim o As Boolean
            Dim row As Integer

            o = True
            row = 4
            If o Then o = CellMatches(e.Cells(row, 0), StringTable.GetString(24706))
            If o Then o = CellMatches(e.Cells(row, 1), StringTable.GetString(24716)) Or CellMatches(e.Cells(row, 1), StringTable.GetString(24730))
            If o Then o = CellMatches(e.Cells(row, 2), StringTable.GetString(24748)) Or CellMatches(e.Cells(row, 2), StringTable.GetString(24764))
            If o Then o = CellMatches(e.Cells(row, 3), StringTable.GetString(24794)) Or CellMatches(e.Cells(row, 3), StringTable.GetString(24812)) Or CellMatches(e.Cells(row, 3), StringTable.GetString(24820))
            If o Then o = CellMatches(e.Cells(row, 10), StringTable.GetString(24836))
            If o Then o = CellMatches(e.Cells(row, 11), StringTable.GetString(24852)) Or CellMatches(e.Cells(row, 11), StringTable.GetString(24876)) Or CellMatches(e.Cells(row, 11), StringTable.GetString(24894))
            If o Then o = CellMatches(e.Cells(row + 1, 4), StringTable.GetString(24902))
            If o Then o = CellMatches(e.Cells(row + 1, 5), StringTable.GetString(24930))
            If o Then o = CellMatches(e.Cells(row + 1, 6), StringTable.GetString(24944))
            If o Then o = CellMatches(e.Cells(row + 1, 7), StringTable.GetString(24954))
            If o Then o = CellMatches(e.Cells(row + 1, 8), StringTable.GetString(24966))
            If o Then o = CellMatches(e.Cells(row + 1, 9), StringTable.GetString(24976))
            If o Then o = CellMatches(e.Cells(row + 1, 12), StringTable.GetString(24992))
            If o Then o = SheetHelpers.GetFormatKind(e.Cells(row, 11)) = 2

            If o Then
                Return True
            End If
            Return False
        End Function

        ''' <summary>
        ''' Four cells on zero-based row 4, one on row 5, and format kind 0 at row 4, column 2; it
        ''' is the last detector GetRecordForSheet tries before falling back to DetectColumns.
        ''' </summary>
        Private Function IsFourteenthLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            row = 4
            If Not CellMatches(e.Cells(row, 0), StringTable.GetString(25012)) Then Return False
            If Not CellMatches(e.Cells(row, 1), StringTable.GetString(25020)) Then Return False
            If Not CellMatches(e.Cells(row, 2), StringTable.GetString(25032)) Then Return False
            If Not CellMatches(e.Cells(row, 3), StringTable.GetString(25062)) Then Return False
            If Not CellMatches(e.Cells(row + 1, 5), StringTable.GetString(25078)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row, 2)) = 0
        End Function

        ''' <summary>
        ''' Four cells on zero-based row 5 and format kind 0 at row 5, column 2; no sheet-name test.
        ''' </summary>
        Private Function IsFifteenthLayout(ByVal e As IWorksheet) As Boolean
            Dim row As Integer

            row = 5
            If Not CellMatches(e.Cells(row, 1), StringTable.GetString(25098)) Then Return False
            If Not CellMatches(e.Cells(row, 2), StringTable.GetString(25112)) Then Return False
            If Not CellMatches(e.Cells(row, 3), StringTable.GetString(25142)) Then Return False
            If Not CellMatches(e.Cells(row, 4), StringTable.GetString(25158)) Then Return False
            Return SheetHelpers.GetFormatKind(e.Cells(row, 2)) = 0
        End Function

        ''' <summary>
        ''' Tells whether searchText contains the cell's text, as opposed to CellMatches, which requires
        ''' equality.
        ''' </summary>
        Private Function TextContainsCell(ByVal searchText As String, ByVal cell As IRange, Optional ByVal ignoreCase As Boolean = True) As Boolean
            Dim cellText As String
            Dim converted As String
            Dim kind As Integer
            Try
                ' Empty search text, a Nothing cell and an empty cell each give False, so an empty
                ' cell never counts as contained.
                If searchText = "" Then
                    Return False
                End If

                If cell Is Nothing Then
                    Return False
                End If

                cellText = ValueConverter.ToText(cell.Value, "")
                If cellText = "" Then
                    Return False
                End If

                ' With a font the cell text is converted by its font kind, and ignoreCase chooses
                ' between upper-cased Contains and an exact Contains.
                If cell.Font IsNot Nothing Then
                    kind = SheetHelpers.ClassifyFontName(cell.Font.Name)
                    cellText = ValueConverter.ConvertText(cellText, CByte(kind))
                    If ignoreCase Then
                        Return searchText.ToUpper().Contains(cellText.ToUpper())
                    End If
                    Return searchText.Contains(cellText)
                End If

                ' Without a font, kinds 0 and 1 are tried in turn and the comparison is always
                ' upper-cased, whatever ignoreCase says.
                converted = ValueConverter.ConvertText(cellText, 0)
                If searchText.ToUpper().Contains(converted.ToUpper()) Then
                    Return True
                End If
                converted = ValueConverter.ConvertText(cellText, 1)
                If searchText.ToUpper().Contains(converted.ToUpper()) Then
                    Return True
                End If
                Return False
            Catch ex As Exception
                ' Errors give False without logging.
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Scans rows firstRow through lastRow and, within each, columns firstColumn through
        ''' lastColumn, all inclusive and zero-based, returning the column of the first cell whose
        ''' converted text, wrapped in two delimiter strings, occurs in searchText, and writing its
        ''' row to foundRow. With the defaults the window is rows 0–10 by columns 0–12, 143 cells.
        ''' No hit sets foundRow to -1 and returns -1; an exception logs and returns -1 but leaves
        ''' foundRow as it was.
        ''' </summary>
        Private Function FindCellPosition(ByVal sheet As IWorksheet, ByVal searchText As String, ByRef foundRow As Integer, Optional ByVal firstRow As Integer = 0, Optional ByVal lastRow As Integer = 10, Optional ByVal firstColumn As Integer = 0, Optional ByVal lastColumn As Integer = 12) As Integer
            Dim column As Integer
            Dim text As String
            Dim kind As Integer
            Dim converted As String
            Try
                ' Row-major order means an earlier row wins whatever the columns: a hit at row 2,
                ' column 5 is returned before one at row 3, column 0.
                For row As Integer = firstRow To lastRow
                    For column = firstColumn To lastColumn
                        text = ValueConverter.ToText(sheet.Cells(row, column).Value, "")
                        If text <> "" Then
                            If sheet.Cells(row, column).Font IsNot Nothing Then
                                kind = SheetHelpers.ClassifyFontName(sheet.Cells(row, column).Font.Name)
                                text = ValueConverter.ConvertText(text, CByte(kind))
                                ' Case is ignored by upper-casing both sides; the delimiters
                                ' require the cell text to appear with them on both sides in
                                ' searchText, not just as any substring.
                                If searchText.ToUpper().Contains(StringTable.GetString(25182) & text.ToUpper() & StringTable.GetString(25188)) Then
                                    foundRow = row
                                    Return column
                                End If
                            Else
                                ' Cells without font information try conversion kinds 0 and 1 in
                                ' turn, as CellMatches does.
                                converted = ValueConverter.ConvertText(text, 0)
                                If searchText.ToUpper().Contains(StringTable.GetString(25194) & converted.ToUpper() & StringTable.GetString(25200)) Then
                                    foundRow = row
                                    Return column
                                End If
                                converted = ValueConverter.ConvertText(text, 1)
                                If searchText.ToUpper().Contains(StringTable.GetString(25206) & converted.ToUpper() & StringTable.GetString(25212)) Then
                                    foundRow = row
                                    Return column
                                End If
                            End If
                        End If
                    Next
                Next

                foundRow = -1
                Return -1
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(25218), "")
                Return -1
            End Try
        End Function

        ''' <summary>
        ''' Used when no known layout matches: locates four header texts with FindCellPosition, each
        ''' search after the first starting one column right of an earlier header, then fills
        ''' Column1, Column2, Column3 and Column14 with their letters and sets StartRow from the
        ''' header rows. The record starts from string-table defaults, and Title is set only when
        ''' the first, second and fourth headers are found, so otherwise ImportData rejects the
        ''' sheet. Errors are logged and the record as built so far is returned.
        ''' </summary>
        Private Function DetectColumns(ByVal sheet As IWorksheet) As SheetRecord
            Dim thirdColumn As Integer
            Dim fourthColumn As Integer
            Dim firstColumn As Integer
            Dim secondColumn As Integer
            ' Every default here comes from the string table, the last two parsed with CBool and
            ' CInt; only the three leading strings and the start row of 0 are fixed in code.
            Dim result As New SheetRecord("", "", "", 0, StringTable.GetString(25258), StringTable.GetString(25264), StringTable.GetString(25270), StringTable.GetString(25276), StringTable.GetString(25282), StringTable.GetString(25288), StringTable.GetString(25294), StringTable.GetString(25300), StringTable.GetString(25306), StringTable.GetString(25312), StringTable.GetString(25318), StringTable.GetString(25324), StringTable.GetString(25330), StringTable.GetString(25336), StringTable.GetString(25342), StringTable.GetString(25348), StringTable.GetString(25354), "", CBool(StringTable.GetString(25360)), CInt(StringTable.GetString(25366)))
            Try
                ' Dim rows(2) gives three slots, indices 0 through 2, filled by the searches
                ' below.
                Dim rows(2) As Integer

                ' The first header is sought in rows 0–9 and columns 0–6; the second in rows 0–10
                ' from one column past the first up to column 12; the third and fourth in rows 0–9
                ' from one column past the second up to column 15.
                firstColumn = FindCellPosition(sheet, StringTable.GetString(25372), rows(0), 0, 9, 0, 6)
                If firstColumn >= 0 Then
                    secondColumn = FindCellPosition(sheet, StringTable.GetString(25454), rows(1), 0, 10, firstColumn + 1, 12)
                End If
                If secondColumn >= 0 Then
                    ' The third and fourth searches both write their row into rows(2), so when
                    ' both run, the fourth's row is the one kept.
                    thirdColumn = FindCellPosition(sheet, StringTable.GetString(25720), rows(2), 0, 9, secondColumn + 1, 15)
                End If
                If secondColumn >= 0 Then
                    fourthColumn = FindCellPosition(sheet, StringTable.GetString(25816), rows(2), 0, 9, secondColumn + 1, 15)
                End If

                ' The third header does not gate the result; only the first, second and fourth
                ' must be found.
                If firstColumn >= 0 And secondColumn >= 0 And fourthColumn >= 0 Then
                    result.Column1 = ColumnNames2.ToColumnName(firstColumn)
                    result.Column2 = ColumnNames2.ToColumnName(secondColumn)
                    result.Column3 = ColumnNames2.ToColumnName(thirdColumn)
                    result.Column14 = ColumnNames2.ToColumnName(fourthColumn)
                    result.Title = StringTable.GetString(25894)
                    ' StartRow is one past the largest zero-based header row found. Example:
                    ' headers at rows 4, 4 and 5 give StartRow 6.
                    result.StartRow = Math.Max(rows(0), Math.Max(rows(1), rows(2))) + 1
                End If

                Return result
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(25922), "")
                Return result
            End Try
        End Function

#End Region

#Region "IMPORT DATA"

        ''' <summary>
        ''' Chooses the column layout for a workbook and a sheet index. The workbook-wide test is
        ''' tried first; otherwise the sheet at index goes through the detectors in a fixed order
        ''' (first, tenth, eleventh, twelfth, thirteenth, eighth, ninth, fifth, seventh, second,
        ''' fourth, sixth, third, fourteenth), the first that accepts it supplies the record, and
        ''' DetectColumns is the last resort. Each fixed layout record carries a start row of 5 or
        ''' 6.
        ''' </summary>
        Friend Function GetRecordForSheet(ByVal book As IWorkbook, ByVal index As Integer) As SheetRecord
            Dim record As SheetRecord
            Dim sheet As IWorksheet

            ' The default's column and flag values all come from the string table; only the three
            ' leading strings and the start row of 0 are fixed in code.
            record = New SheetRecord("", "", "", 0, StringTable.GetString(25968), StringTable.GetString(25974), StringTable.GetString(25980), StringTable.GetString(25986), StringTable.GetString(25992), StringTable.GetString(25998), StringTable.GetString(26004), StringTable.GetString(26010), StringTable.GetString(26016), StringTable.GetString(26022), StringTable.GetString(26028), StringTable.GetString(26034), StringTable.GetString(26040), "", "", "", "", "", CBool(StringTable.GetString(26046)), CInt(StringTable.GetString(26052)))

            ' A workbook-level match is checked first and takes priority over the sheet index.
            ' When it matches, the record is returned whatever index holds.
            If HasRelevantSheets(book) Then
                ' The workbook-wide record uses start row 6.
                record = New SheetRecord(StringTable.GetString(26058), StringTable.GetString(26078), "", 6, StringTable.GetString(26086), StringTable.GetString(26092), StringTable.GetString(26098), StringTable.GetString(26104), StringTable.GetString(26110), StringTable.GetString(26116), StringTable.GetString(26122), StringTable.GetString(26128), StringTable.GetString(26134), StringTable.GetString(26140), StringTable.GetString(26146), StringTable.GetString(26152), StringTable.GetString(26158), StringTable.GetString(26164), StringTable.GetString(26170), StringTable.GetString(26176), StringTable.GetString(26182), StringTable.GetString(26188), CBool(StringTable.GetString(26212)), CInt(StringTable.GetString(26220)))
                Return record
            End If

            ' When index is -1 and the workbook test above fails, the default record returned below
            ' has Title "".
            If index > -1 Then
                sheet = book.Worksheets(index)
                ' A fresh per-sheet default, built from its own string-table entries, is what the
                ' method returns when the sheet is Nothing.
                record = New SheetRecord("", "", "", 0, StringTable.GetString(26226), StringTable.GetString(26232), StringTable.GetString(26238), StringTable.GetString(26244), StringTable.GetString(26250), StringTable.GetString(26256), StringTable.GetString(26262), StringTable.GetString(26268), StringTable.GetString(26274), StringTable.GetString(26280), StringTable.GetString(26286), StringTable.GetString(26292), StringTable.GetString(26298), "", "", "", "", "", CBool(StringTable.GetString(26304)), CInt(StringTable.GetString(26310)))
                Try
                    If sheet Is Nothing Then
                        Return record
                    End If

                    ' Order matters here: the first detector that accepts the sheet decides the
                    ' record, so moving a test changes the layout given to a sheet that two
                    ' detectors would accept.
                    If IsFirstLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(26316), StringTable.GetString(26332), "", 5, StringTable.GetString(26340), StringTable.GetString(26346), StringTable.GetString(26352), StringTable.GetString(26358), StringTable.GetString(26364), StringTable.GetString(26370), StringTable.GetString(26376), StringTable.GetString(26382), StringTable.GetString(26388), StringTable.GetString(26394), StringTable.GetString(26400), StringTable.GetString(26406), StringTable.GetString(26412), StringTable.GetString(26418), StringTable.GetString(26424), StringTable.GetString(26430), StringTable.GetString(26436), StringTable.GetString(26442), CBool(StringTable.GetString(26466)), CInt(StringTable.GetString(26474)))
                    ElseIf IsTenthLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(26480), StringTable.GetString(26500), "", 6, StringTable.GetString(26508), StringTable.GetString(26514), StringTable.GetString(26520), StringTable.GetString(26526), StringTable.GetString(26532), StringTable.GetString(26538), StringTable.GetString(26544), StringTable.GetString(26550), StringTable.GetString(26556), StringTable.GetString(26562), StringTable.GetString(26568), StringTable.GetString(26574), StringTable.GetString(26580), StringTable.GetString(26586), StringTable.GetString(26592), StringTable.GetString(26598), StringTable.GetString(26604), StringTable.GetString(26610), CBool(StringTable.GetString(26634)), CInt(StringTable.GetString(26642)))
                    ElseIf IsEleventhLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(26648), StringTable.GetString(26672), "", 5, StringTable.GetString(26680), StringTable.GetString(26686), StringTable.GetString(26692), StringTable.GetString(26698), StringTable.GetString(26704), StringTable.GetString(26710), StringTable.GetString(26716), StringTable.GetString(26722), StringTable.GetString(26728), StringTable.GetString(26734), StringTable.GetString(26740), StringTable.GetString(26746), StringTable.GetString(26752), StringTable.GetString(26758), StringTable.GetString(26764), StringTable.GetString(26770), StringTable.GetString(26776), StringTable.GetString(26782), CBool(StringTable.GetString(26806)), CInt(StringTable.GetString(26814)))
                    ElseIf IsTwelfthLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(26820), StringTable.GetString(26840), "", 6, StringTable.GetString(26848), StringTable.GetString(26854), StringTable.GetString(26860), StringTable.GetString(26866), StringTable.GetString(26872), StringTable.GetString(26878), StringTable.GetString(26884), StringTable.GetString(26890), StringTable.GetString(26896), StringTable.GetString(26902), StringTable.GetString(26908), StringTable.GetString(26914), StringTable.GetString(26920), StringTable.GetString(26926), StringTable.GetString(26932), StringTable.GetString(26938), StringTable.GetString(26944), StringTable.GetString(26950), CBool(StringTable.GetString(26974)), CInt(StringTable.GetString(26982)))
                    ElseIf IsThirteenthLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(26988), StringTable.GetString(27008), "", 6, StringTable.GetString(27016), StringTable.GetString(27022), StringTable.GetString(27028), StringTable.GetString(27034), StringTable.GetString(27040), StringTable.GetString(27046), StringTable.GetString(27052), StringTable.GetString(27058), StringTable.GetString(27064), StringTable.GetString(27070), StringTable.GetString(27076), StringTable.GetString(27082), StringTable.GetString(27088), StringTable.GetString(27094), StringTable.GetString(27100), StringTable.GetString(27106), StringTable.GetString(27112), StringTable.GetString(27118), CBool(StringTable.GetString(27142)), CInt(StringTable.GetString(27150)))
                    ElseIf IsEighthLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(27156), StringTable.GetString(27174), StringTable.GetString(27182), 6, StringTable.GetString(27190), StringTable.GetString(27196), StringTable.GetString(27202), StringTable.GetString(27208), StringTable.GetString(27214), StringTable.GetString(27220), StringTable.GetString(27226), StringTable.GetString(27232), StringTable.GetString(27238), StringTable.GetString(27244), StringTable.GetString(27250), StringTable.GetString(27256), StringTable.GetString(27262), StringTable.GetString(27268), StringTable.GetString(27274), StringTable.GetString(27280), StringTable.GetString(27286), StringTable.GetString(27292), CBool(StringTable.GetString(27310)), CInt(StringTable.GetString(27316)))
                    ElseIf IsNinthLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(27322), StringTable.GetString(27346), StringTable.GetString(27354), 6, StringTable.GetString(27362), StringTable.GetString(27368), StringTable.GetString(27374), StringTable.GetString(27380), StringTable.GetString(27386), StringTable.GetString(27392), StringTable.GetString(27398), StringTable.GetString(27404), StringTable.GetString(27410), StringTable.GetString(27416), StringTable.GetString(27422), StringTable.GetString(27428), StringTable.GetString(27434), StringTable.GetString(27440), StringTable.GetString(27446), StringTable.GetString(27452), StringTable.GetString(27458), StringTable.GetString(27464), CBool(StringTable.GetString(27470)), CInt(StringTable.GetString(27476)))
                    ElseIf IsFifthLayout(sheet) Then
                        ' The fifth layout has two records; which applies depends on whether the
                        ' text in zero-based row 6, column 15 starts with a string-table prefix,
                        ' using the default StartsWith comparison, which is case- and
                        ' culture-sensitive.
                        If ValueConverter.ToText(sheet.Cells(6, 15).Value, "").StartsWith(StringTable.GetString(27482)) Then
                            record = New SheetRecord(StringTable.GetString(27496), StringTable.GetString(27518), "", 6, StringTable.GetString(27526), StringTable.GetString(27532), StringTable.GetString(27538), StringTable.GetString(27544), StringTable.GetString(27550), StringTable.GetString(27556), StringTable.GetString(27562), StringTable.GetString(27568), StringTable.GetString(27574), StringTable.GetString(27580), StringTable.GetString(27586), StringTable.GetString(27592), StringTable.GetString(27598), StringTable.GetString(27604), StringTable.GetString(27610), StringTable.GetString(27616), StringTable.GetString(27622), StringTable.GetString(27628), CBool(StringTable.GetString(27652)), CInt(StringTable.GetString(27660)))
                        Else
                            record = New SheetRecord(StringTable.GetString(27666), StringTable.GetString(27688), "", 6, StringTable.GetString(27696), StringTable.GetString(27702), StringTable.GetString(27708), StringTable.GetString(27714), StringTable.GetString(27720), StringTable.GetString(27726), StringTable.GetString(27732), StringTable.GetString(27738), StringTable.GetString(27744), StringTable.GetString(27750), StringTable.GetString(27756), StringTable.GetString(27762), StringTable.GetString(27768), StringTable.GetString(27774), StringTable.GetString(27780), StringTable.GetString(27786), StringTable.GetString(27792), StringTable.GetString(27798), CBool(StringTable.GetString(27822)), CInt(StringTable.GetString(27830)))
                        End If
                    ElseIf IsSeventhLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(27836), StringTable.GetString(27862), "", 6, StringTable.GetString(27870), StringTable.GetString(27876), StringTable.GetString(27882), StringTable.GetString(27888), StringTable.GetString(27894), StringTable.GetString(27900), StringTable.GetString(27906), StringTable.GetString(27912), StringTable.GetString(27918), StringTable.GetString(27924), StringTable.GetString(27930), StringTable.GetString(27936), StringTable.GetString(27942), StringTable.GetString(27948), StringTable.GetString(27954), StringTable.GetString(27960), StringTable.GetString(27966), StringTable.GetString(27972), CBool(StringTable.GetString(27996)), CInt(StringTable.GetString(28004)))
                    ElseIf IsSecondLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(28010), StringTable.GetString(28032), StringTable.GetString(28040), 5, StringTable.GetString(28048), StringTable.GetString(28054), StringTable.GetString(28060), StringTable.GetString(28066), StringTable.GetString(28072), StringTable.GetString(28078), StringTable.GetString(28084), StringTable.GetString(28090), StringTable.GetString(28096), StringTable.GetString(28102), StringTable.GetString(28108), StringTable.GetString(28114), StringTable.GetString(28120), StringTable.GetString(28126), StringTable.GetString(28132), StringTable.GetString(28138), StringTable.GetString(28144), StringTable.GetString(28150), CBool(StringTable.GetString(28174)), CInt(StringTable.GetString(28182)))
                    ElseIf IsFourthLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(28188), StringTable.GetString(28206), StringTable.GetString(28214), 5, StringTable.GetString(28222), StringTable.GetString(28228), StringTable.GetString(28234), StringTable.GetString(28240), StringTable.GetString(28246), StringTable.GetString(28252), StringTable.GetString(28258), StringTable.GetString(28264), StringTable.GetString(28270), StringTable.GetString(28276), StringTable.GetString(28282), StringTable.GetString(28288), StringTable.GetString(28294), StringTable.GetString(28300), StringTable.GetString(28306), StringTable.GetString(28312), StringTable.GetString(28318), StringTable.GetString(28324), CBool(StringTable.GetString(28348)), CInt(StringTable.GetString(28356)))
                    ElseIf IsSixthLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(28362), StringTable.GetString(28394), StringTable.GetString(28402), 5, StringTable.GetString(28410), StringTable.GetString(28416), StringTable.GetString(28422), StringTable.GetString(28428), StringTable.GetString(28434), StringTable.GetString(28440), StringTable.GetString(28446), StringTable.GetString(28452), StringTable.GetString(28458), StringTable.GetString(28464), StringTable.GetString(28470), StringTable.GetString(28476), StringTable.GetString(28482), StringTable.GetString(28488), StringTable.GetString(28494), StringTable.GetString(28500), StringTable.GetString(28506), StringTable.GetString(28512), CBool(StringTable.GetString(28536)), CInt(StringTable.GetString(28544)))
                    ElseIf IsThirdLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(28550), StringTable.GetString(28574), StringTable.GetString(28582), 6, StringTable.GetString(28590), StringTable.GetString(28596), StringTable.GetString(28602), StringTable.GetString(28608), StringTable.GetString(28614), StringTable.GetString(28620), StringTable.GetString(28626), StringTable.GetString(28632), StringTable.GetString(28638), StringTable.GetString(28644), StringTable.GetString(28650), StringTable.GetString(28656), StringTable.GetString(28662), StringTable.GetString(28668), StringTable.GetString(28674), StringTable.GetString(28680), StringTable.GetString(28686), StringTable.GetString(28692), CBool(StringTable.GetString(28726)), CInt(StringTable.GetString(28732)))
                    ElseIf IsFourteenthLayout(sheet) Then
                        record = New SheetRecord(StringTable.GetString(28738), StringTable.GetString(28774), StringTable.GetString(28782), 6, StringTable.GetString(28790), StringTable.GetString(28796), StringTable.GetString(28802), StringTable.GetString(28808), StringTable.GetString(28814), StringTable.GetString(28820), StringTable.GetString(28826), StringTable.GetString(28832), StringTable.GetString(28838), StringTable.GetString(28844), StringTable.GetString(28850), StringTable.GetString(28856), StringTable.GetString(28862), StringTable.GetString(28868), StringTable.GetString(28874), StringTable.GetString(28880), StringTable.GetString(28886), StringTable.GetString(28892), CBool(StringTable.GetString(28924)), CInt(StringTable.GetString(28930)))
                    Else
                        ' Column discovery runs only when every detector rejects the sheet; its
                        ' record has a Title only when the required headers were found.
                        record = DetectColumns(sheet)
                    End If
                Catch ex As Exception
                    ' Clearing Title after a detector throws makes ImportData stop, since it
                    ' treats an empty Title as no layout.
                    record.Title = ""
                End Try
            End If

            Return record
        End Function

        ''' <summary>
        ''' Tests the workbook as a whole: it needs two worksheets whose lower-cased names equal two
        ''' string-table values. The first of them then qualifies if it fits the thirteenth layout,
        ''' or if at least three of the first sixteen cells in its zero-based row 0 contain a
        ''' keyword, or if any of the first sixteen cells in its column 0 does. Nothing, an empty
        ''' workbook, a missing sheet or an exception give False.
        ''' </summary>
        Friend Function HasRelevantSheets(ByVal book As IWorkbook) As Boolean
            Dim matchCount As Integer
            Dim secondIndex As Integer
            Dim firstIndex As Integer
            Dim text As String
            Dim names As String
            Try
                If book Is Nothing Then
                    Return False
                End If

                If book.Worksheets.Count < 1 Then
                    Return False
                End If

                names = StringTable.GetString(28936)
                firstIndex = -1
                secondIndex = -1
                For i As Integer = 0 To book.Worksheets.Count - 1
                    ' Names are only lower-cased, not converted as in FindSheetIndex; when several
                    ' sheets share a matching name, the last one seen sets the index.
                    text = book.Worksheets(i).Name.ToLower()
                    If text = StringTable.GetString(28942) Then
                        firstIndex = i
                    ElseIf text = StringTable.GetString(28966) Then
                        secondIndex = i
                    End If
                    names = names & text & StringTable.GetString(28982)
                Next

                If firstIndex = -1 Then
                    Return False
                End If
                If secondIndex = -1 Then
                    Return False
                End If

                ' A sheet that fits the thirteenth layout qualifies at once, before any keyword
                ' counting.
                If IsThirteenthLayout(book.Worksheets(firstIndex)) Then
                    Return True
                End If

                matchCount = 0
                For column As Integer = 0 To 15
                    text = ValueConverter.ToText(book.Worksheets(firstIndex).Cells(0, column).Value, "")
                    If text <> "" Then
                        text = text.ToLower()
                        ' ElseIf makes each cell count at most once even when it contains several
                        ' keywords; the third branch accepts either of two strings.
                        If text.Contains(StringTable.GetString(28988)) Then
                            matchCount += 1
                        ElseIf text.Contains(StringTable.GetString(29046)) Then
                            matchCount += 1
                        ElseIf text.Contains(StringTable.GetString(29076)) Or text.Contains(StringTable.GetString(29094)) Then
                            matchCount += 1
                        End If
                    End If
                Next

                ' Example: three header cells each containing a keyword give matchCount 3 and
                ' True; two give 2, and the column scan below decides.
                If matchCount >= 3 Then
                    Return True
                End If

                ' The count is reset, so hits from the row scan do not carry over into the column
                ' test.
                matchCount = 0
                For row As Integer = 0 To 15
                    text = ValueConverter.ToText(book.Worksheets(firstIndex).Cells(row, 0).Value, "")
                    If text <> "" Then
                        text = text.ToLower()
                        If text.Contains(StringTable.GetString(29116)) Then
                            matchCount += 1
                        ElseIf text.Contains(StringTable.GetString(29142)) Then
                            matchCount += 1
                        ElseIf text.Contains(StringTable.GetString(29164)) Then
                            matchCount += 1
                        End If
                    End If
                Next

                ' The column test is looser: one matching cell among rows 0–15 is enough.
                If matchCount > 0 Then
                    Return True
                End If
                Return False
            Catch ex As Exception
                Return False
            End Try
        End Function

#End Region

        ''' <summary>
        ''' Takes no arguments, so handlers learn only that the event fired, not why.
        ''' </summary>
        Public Delegate Sub ImportFinishedHandler()
    End Class
End Namespace
