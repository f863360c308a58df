' Helpers over SpreadsheetGear worksheets that find how far data extends, create or check workbook
' names, and read cell text and numbers using a font-based format code of 0, 1 or 2. GetFormatKind
' computes that code per cell and GetCellText passes it to ValueConverter.ConvertText, while
' ClassifyFontName and GetMajorityFormatKind produce codes on the same scale. The methods share no
' state. Most of them catch exceptions and return a sentinel (-1, False or 2) instead of throwing.
' Row and column indices are zero-based, as in SpreadsheetGear's Cells and UsedRange.
Imports SpreadsheetGear

Namespace SheetUtils
    Friend Module SheetHelpers

        ''' <summary>
        ''' Returns the zero-based index of the lowest non-empty row reached by scanning columns
        ''' left to right. It returns -1 for Nothing or on error, and 0 when nothing is found, which
        ''' cannot be told apart from data only in row 0.
        ''' </summary>
        Friend Function FindLastDataRow(ByRef worksheet As IWorksheet) As Integer
            Dim result, foundRow, lastRow, startRow, col, row As Integer
            Dim sheet As IWorksheet
            Dim used As IRange
            Dim lastCol As Integer
            Try
                Dim flag As Boolean = worksheet Is Nothing
                If flag Then Return -1
                lastRow = 0
                foundRow = 0
                sheet = worksheet
                used = sheet.UsedRange
                ' UsedRange gives the first row and a count, so the last used row is first plus
                ' count minus one; for example, Row 2 with RowCount 5 gives lastRow 6.
                lastRow = used.Row + used.RowCount - 1
                used = Nothing
                lastCol = worksheet.UsedRange.Column + worksheet.UsedRange.ColumnCount - 1
                startRow = 0
                ' Each column is scanned only from the deepest row found so far, so foundRow never
                ' decreases and data above startRow in later columns is ignored. For example, if
                ' column 0 has data down to row 4, column 1 is scanned from row 4 and data at row
                ' 7 raises the result to 7.
                For col = 0 To lastCol
                    For row = startRow To lastRow
                        flag = Not (Converters.ValueConverter.ToText(sheet.Cells(row, col).Value, "") = "")
                        If flag Then foundRow = row
                    Next
                    ' foundRow is not reset per column, so a column with no data at or below
                    ' startRow keeps the previous depth.
                    startRow = foundRow
                    ' Once data has been found in the last used row, no deeper row exists, so the
                    ' remaining columns are skipped.
                    flag = startRow = lastRow
                    If flag Then Exit For
                Next
                sheet = Nothing
                result = foundRow
            Catch ex As Exception
                ' The error is logged with a resource message and the method reports -1, the same
                ' value as for a Nothing worksheet.
                Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(30582), "")
                result = -1
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Mirror of FindLastDataRow with rows and columns swapped. It returns a column
        ''' index: the rightmost non-empty column reached, scanning rows top down. Returns -1 for
        ''' Nothing or on error, and 0 when nothing is found.
        ''' </summary>
        Friend Function FindLastDataColumn(ByRef worksheet As IWorksheet) As Integer
            Dim result, foundCol, lastCol, startCol, lastRow, row, col As Integer
            Dim sheet As IWorksheet
            Dim used As IRange
            Try
                Dim flag As Boolean = worksheet Is Nothing
                If flag Then Return -1
                foundCol = 0
                lastCol = foundCol
                sheet = worksheet
                used = sheet.UsedRange
                lastCol = used.Column + used.ColumnCount - 1
                used = Nothing
                lastRow = sheet.UsedRange.Row + sheet.UsedRange.RowCount - 1
                startCol = 0
                ' Rows are walked top down, and each row is scanned from the rightmost column
                ' found so far, so foundCol only grows.
                For row = 0 To lastRow
                    For col = startCol To lastCol
                        flag = Not (Converters.ValueConverter.ToText(sheet.Cells(row, col).Value, "") = "")
                        If flag Then foundCol = col
                    Next
                    startCol = foundCol
                    flag = startCol = lastCol
                    ' Stops early once the last used column holds data, because no column further
                    ' right can exist.
                    If flag Then Exit For
                Next
                sheet = Nothing
                result = foundCol
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(30666), "")
                result = -1
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Defines or replaces a workbook name over a rectangle given by zero-based bounds, and
        ''' returns True on success. It returns False for negative bounds or empty names, and logs
        ''' and returns False if adding the name fails.
        ''' </summary>
        Friend Function AddNamedRange(ByRef book As IWorkbook, name As String, sheetName As String, firstRow As Long, firstCol As Long, lastRow As Long, lastCol As Long) As Boolean
            Dim result As Boolean
            Dim formula As String
            Dim existing As IName
            Try
                Dim parts As String()
                Dim flag As Boolean = firstRow < 0 Or lastRow < 0 Or firstCol < 0 Or lastCol < 0 Or name = "" Or sheetName = ""
                If flag Then Return False
                ' Only the rows are normalised: if firstRow is past lastRow, the range collapses
                ' to the single row firstRow. Columns are not reordered.
                flag = firstRow > lastRow
                If flag Then lastRow = firstRow
                ' Any existing definition is deleted first so that Add creates it fresh. Failures,
                ' such as the name not existing, are ignored on purpose by the empty handler.
                Try
                    existing = book.Names(name)
                    existing.Delete()
                Catch ex As Exception
                End Try
                ' The formula joins resource text fragments with the sheet name and the one-based
                ' bounds. For example, firstRow 0 and firstCol 2 are written as "1" and "3".
                parts = New String(10) {}
                parts(0) = Resources2.StringTable.GetString(30756)
                parts(1) = sheetName
                parts(2) = Resources2.StringTable.GetString(30764)
                parts(3) = CStr(firstRow + 1)
                parts(4) = Resources2.StringTable.GetString(30774)
                parts(5) = CStr(firstCol + 1)
                parts(6) = Resources2.StringTable.GetString(30780)
                parts(7) = CStr(lastRow + 1)
                parts(8) = Resources2.StringTable.GetString(30788)
                parts(9) = CStr(lastCol + 1)
                parts(10) = ""
                formula = String.Concat(parts)
                book.Names.Add(name, formula, ReferenceStyle.A1)
                result = True
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(30794), "")
                result = False
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Returns True only when the workbook returns a name object whose Name equals the
        ''' requested text. A missing name, a Nothing result or any exception gives False, and
        ''' nothing is logged.
        ''' </summary>
        Friend Function NameExists(ByRef book As IWorkbook, name As String) As Boolean
            Dim result, flag As Boolean
            Try
                Dim item As IName = book.Names(name)
                flag = item Is Nothing
                If flag Then Return False
                flag = Not (item.Name = name)
                If flag Then Return False
                result = True
            Catch ex As Exception
                result = False
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Returns 0, 1 or 2, the same scale used by GetFormatKind and GetMajorityFormatKind. Under VB
        ''' string comparison, Nothing equals "", so it returns 2 before ToLower is reached.
        ''' </summary>
        Friend Function ClassifyFontName(fontName As String) As Byte
            Dim code As String
            Dim flag As Boolean
            flag = fontName = ""
            If flag Then Return 2
            code = fontName.ToLower()
            Dim firstList As String = Resources2.StringTable.GetString(30834)
            Dim secondList As String = Resources2.StringTable.GetString(30860)
            ' The candidate is wrapped in delimiter strings before the Contains check, so it
            ' matches only a whole entry in the list and not part of a longer name. The first list
            ' is checked before the second, so a name in both gives 0.
            flag = firstList.ToLower().Contains(Resources2.StringTable.GetString(30866) & code & Resources2.StringTable.GetString(30872))
            If flag Then Return 0
            flag = secondList.ToLower().Contains(Resources2.StringTable.GetString(30878) & code & Resources2.StringTable.GetString(30884))
            If flag Then Return 1
            ' Prefix checks run only after both list lookups fail, so a listed name wins over its
            ' prefix.
            flag = code.StartsWith(Resources2.StringTable.GetString(30890))
            If flag Then Return 0
            flag = code.StartsWith(Resources2.StringTable.GetString(30900))
            If flag Then Return 1
            Return 2
        End Function

        ''' <summary>
        ''' Classifies a single cell by the prefix of its lower-cased font name: 0 or 1 for the two
        ''' prefixes, and 2 otherwise. It also returns 2 for a Nothing cell, an empty value, a
        ''' missing font or name, and any exception, so empty cells never count as 0 or 1.
        ''' </summary>
        Friend Function GetFormatKind(cell As IRange) As Integer
            Dim result As Integer
            Dim fontName As String
            Try
                Dim flag As Boolean = cell Is Nothing
                If flag Then Return 2
                flag = Converters.ValueConverter.ToText(cell.Value, "") = ""
                If flag Then Return 2
                flag = cell.Font Is Nothing
                If flag Then Return 2
                fontName = cell.Font.Name
                flag = fontName = ""
                If flag Then Return 2
                fontName = fontName.ToLower()
                flag = fontName.StartsWith(Resources2.StringTable.GetString(30910))
                If flag Then Return 0
                flag = fontName.StartsWith(Resources2.StringTable.GetString(30920))
                If flag Then Return 1
                result = 2
            Catch ex As Exception
                result = 2
            End Try
            Return result
        End Function

        ''' <summary>
        ''' Returns a cell's value as text converted according to its font format code. Nothing, a
        ''' Nothing value and whitespace-only text all give "". One specific displayed text is
        ''' mapped to a fixed resource string before the value is examined.
        ''' </summary>
        Friend Function GetCellText(cell As IRange) As String
            Dim result, text As String
            Dim flag As Boolean
            flag = cell Is Nothing
            If flag Then Return ""
            flag = cell.Text = Resources2.StringTable.GetString(30930)
            If flag Then Return Resources2.StringTable.GetString(30946)
            flag = cell.Value Is Nothing
            If flag Then Return ""
            text = Converters.ValueConverter.ToText(cell.Value, "")
            ' Trim is used only for the emptiness test, so the untrimmed text is what reaches
            ' ConvertText.
            flag = Trim(text) = ""
            If flag Then Return ""
            Dim kind As Integer = GetFormatKind(cell)
            result = Converters.ValueConverter.ConvertText(text, CByte(kind))
            Return result
        End Function

        Friend Function GetCellNumber(cell As IRange, Optional defaultValue As Double = 0) As Double
            Dim flag As Boolean
            flag = cell Is Nothing
            If flag Then Return defaultValue
            flag = cell.Text = Resources2.StringTable.GetString(30962)
            If flag Then Return 0
            flag = cell.Value Is Nothing
            If flag Then Return defaultValue
            Return Converters.ValueConverter.ToDouble(cell.Value, 0)
        End Function

        ''' <summary>
        ''' Estimates the sheet's predominant format code from at most ten sampled cells with text
        ''' and a font name, returning 0, 1 or 2. Any exception, including a Nothing worksheet,
        ''' gives 2.
        ''' </summary>
        Friend Function GetMajorityFormatKind(ByRef worksheet As IWorksheet) As Integer
            Dim countA As Integer = 0
            Dim result As Integer
            Dim fontName As String = ""
            Dim countC As Integer = 0
            Dim countB As Integer = 0
            Dim maxCount, i, j, k As Integer
            Dim diagonalCell, lowerCell As IRange
            Dim testA, testB As Boolean
            Dim found As Boolean
            Try
                found = False
                ' The first sample is the diagonal (1,1) to (10,10), zero-based, so row 0 and
                ' column 0 are never sampled.
                For i = 1 To 10
                    diagonalCell = worksheet.Cells(i, i)
                    testA = Not (Converters.ValueConverter.ToText(diagonalCell.Value, "") = "")
                    If testA Then
                        fontName = diagonalCell.Font.Name
                        testA = Not (fontName = "")
                        If testA Then
                            fontName = fontName.ToLower()
                            found = True
                            testA = fontName.StartsWith(Resources2.StringTable.GetString(30978))
                            If testA Then
                                countA += 1
                            Else
                                testA = fontName.StartsWith(Resources2.StringTable.GetString(30988))
                                If testA Then
                                    countB += 1
                                Else
                                    countC += 1
                                End If
                            End If
                        End If
                    End If
                    diagonalCell = Nothing
                Next
                ' The fallback samples (j, 2j) run only if no diagonal cell had both a value and a
                ' font name. The counts therefore always come from a single sampling pattern.
                testA = Not found
                If testA Then
                    For j = 1 To 10
                        Dim upperCell As IRange = worksheet.Cells(j, 2 * j)
                        testB = Not (Converters.ValueConverter.ToText(upperCell.Value, "") = "")
                        If testB Then
                            fontName = upperCell.Font.Name
                            testB = Not (fontName = "")
                            If testB Then
                                fontName = fontName.ToLower()
                                found = True
                                testB = fontName.StartsWith(Resources2.StringTable.GetString(30998))
                                If testB Then
                                    countA += 1
                                Else
                                    testB = fontName.StartsWith(Resources2.StringTable.GetString(31008))
                                    If testB Then
                                        countB += 1
                                    Else
                                        countC += 1
                                    End If
                                End If
                            End If
                        End If
                        upperCell = Nothing
                    Next
                End If
                ' The last fallback samples (2k, k), below the diagonal, and runs only if both
                ' earlier patterns found nothing.
                testB = Not found
                If testB Then
                    For k = 1 To 10
                        lowerCell = worksheet.Cells(2 * k, k)
                        testA = Not (Converters.ValueConverter.ToText(lowerCell.Value, "") = "")
                        If testA Then
                            fontName = lowerCell.Font.Name
                            testB = Not (fontName = "")
                            If testB Then
                                fontName = fontName.ToLower()
                                found = True
                                testB = fontName.StartsWith(Resources2.StringTable.GetString(31018))
                                If testB Then
                                    countA += 1
                                Else
                                    testB = fontName.StartsWith(Resources2.StringTable.GetString(31028))
                                    If testB Then
                                        countB += 1
                                    Else
                                        countC += 1
                                    End If
                                End If
                            End If
                        End If
                        lowerCell = Nothing
                    Next
                End If
                ' If nothing was counted, all three counts are 0 and the result is 2.
                maxCount = Math.Max(countA, countB)
                maxCount = Math.Max(countC, maxCount)
                ' Ties are settled in the order 2, then 0, then 1. For example, countA 3, countB 3
                ' and countC 1 give 0, while countA 2, countB 0 and countC 2 give 2.
                testB = maxCount = countC
                If testB Then
                    result = 2
                Else
                    testB = maxCount = countA
                    If testB Then
                        result = 0
                    Else
                        result = 1
                    End If
                End If
            Catch ex As Exception
                result = 2
            End Try
            Return result
        End Function

    End Module
End Namespace
