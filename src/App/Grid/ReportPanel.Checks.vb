' Checks the rows of _dataTable and writes marks into their columns. One check compares each row
' against its catalogue entry in Separators.Entries, and another compares a row's own value with a
' sum taken over its group. A third pass carries a value down to the rows below it. Every pass
' reads a cell's text by loading it into a TableCell and reading back its Value, and two passes
' report progress on MainForm.ProgressBar1. CheckGroupTotals runs ComputeAmounts with the same
' filter text, then calls CheckGroupTotal on each row, and CheckGroupTotal in turn calls
' SumRowValues.
Imports SpreadsheetGear
Imports Grid
Imports Logging
Imports Reporting
Imports Resources2
Imports Converters

Namespace App.Grid
Partial Friend Class ReportPanel
    Inherits UserControl



#Region "Sub dung chung"

    ''' <summary>
    ''' Sums CurrentColumn over the rows that match groupId and itemIndex. Each row's text is loaded
    ''' into one reused TableCell, and the Value read back is converted with 0 as the default. If
    ''' the values read back are 2, an empty text and 3.5, the result is 5.5. No matching rows gives
    ''' 0.
    ''' </summary>
    Private Function SumRowValues(groupId As Integer, itemIndex As Integer) As Double
        Try

            ' The filter is built by joining string-table fragments around the two integers. The
            ' second argument only sets the order, which does not change the sum.
            Dim rows() As DataRow = _dataTable.Select(StringTable.GetString(88000) & groupId & StringTable.GetString(88026) & itemIndex & StringTable.GetString(88064), StringTable.GetString(88070))

            If rows Is Nothing Then Return 0

            If rows.Length = 0 Then Return 0

            Dim cell As New TableCell(-1, -1, 0, 0)

            Dim cellText As String = ""

            Dim tam As Double = 0.0

            For i = 0 To rows.Length - 1
                cellText = ValueConverter.ToText(rows(i)(CurrentColumn), "")
                cell.Load(1, 1, cellText)

                ' The value read back from the cell is what gets summed, not the raw text of the
                ' row.
                cellText = ValueConverter.ToText(cell.Value, "")

                tam += ValueConverter.ToDouble(cellText, 0)
            Next

            Return tam

        Catch ex As Exception
            ' A failure is logged and returns 0, the same as having no rows. CheckGroupTotal
            ' writes no mark when the sum is 0.
            ErrorLogger.LogError(ex, StringTable.GetString(88090), "")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' For each selected row, clears the earlier results and sets a flag from the row's item key.
    ''' It then compares the row with its catalogue entry: the item text and four numbers, each
    ''' scaled by a per-row factor. Every matching field gets its value, and every differing field
    ''' gets the text "current, separator, reference" and a flag. The method returns early when the
    ''' catalogue or the table is empty.
    ''' </summary>
    Private Sub CheckAgainstCatalogue(Optional s As String = "")
        Try
            If Separators.Entries Is Nothing Then Return
            If Separators.Entries.Count = 0 Then Return
            If _dataTable Is Nothing Then Return
            If _dataTable.Rows.Count = 0 Then Return

            Dim parts() As String
            Dim refValue1 As Double
            Dim refValue2 As Double
            Dim refValue3 As Double
            Dim refValue4 As Double
            Dim curValue1 As Double
            Dim curValue2 As Double
            Dim curValue3 As Double
            Dim curValue4 As Double
            Dim factor1 As Double
            Dim factor2 As Double
            Dim factor3 As Double

            Dim cellText As String
            Dim curItemStr As String
            Dim xitemStr As String
            Dim itemStr As String
            Dim r As DataRow

            ' With s empty, only the base filter is used. Otherwise s is wrapped in two fragments
            ' and appended to the filter as it stands.
            Dim rs() As DataRow = _dataTable.Select(StringTable.GetString(88106) & IIf(s = "", "", StringTable.GetString(88282) & s & StringTable.GetString(88294)), StringTable.GetString(88300))

            If rs Is Nothing Then Return
            If rs.Length = 0 Then Return

            ' One cell is reused for every row, and each Load replaces the text from the
            ' previous row.
            Dim cell As New TableCell(-1, -1, 0, 0)
            ' The bar's Maximum is the number of rows, and Value is set to i + 1 after each row,
            ' so the bar reaches Maximum on the last row.
            My.Forms.MainForm.ProgressBar1.Value = 0
            My.Forms.MainForm.ProgressBar1.Maximum = rs.Length
            My.Forms.MainForm.ProgressBar1.Visible = True

            For i As Integer = 0 To rs.Length - 1
                r = rs(i)
                cellText = ValueConverter.ToText(r(StringTable.GetString(88320)), "")
                cell.Load(1, 1, cellText)
                ' The lookup key is trimmed and upper-cased, so " ab " is looked up as "AB".
                itemStr = ValueConverter.ToText(cell.Value, "").Trim.ToUpper

                ' ClearCheckResults runs on the row in both branches before any mark is written. The
                ' branches differ only in what goes into the flag column.
                If itemStr = StringTable.GetString(88332) Then
                    ClearCheckResults(rs(i))
                    r(StringTable.GetString(88340)) = StringTable.GetString(88354)
                Else
                    ClearCheckResults(rs(i))
                    r(StringTable.GetString(88374)) = ""
                End If

                ' Rows with an empty key, or a key equal to the second special value, keep only
                ' the flag set above and are not compared.
                If itemStr <> "" And itemStr <> StringTable.GetString(88388) Then
                    cellText = Separators.Entries(itemStr)
                    ' An empty entry text gets its own mark, and no fields are compared.
                    If cellText = "" Then
                        ClearCheckResults(rs(i))
                        r(StringTable.GetString(88396)) = StringTable.GetString(88410)
                    Else
                        ' The entry is split on Separators.Separator. Part 3 is the reference item
                        ' text and parts 4 to 7 are the four reference numbers, where unparsable
                        ' text counts as 0. An entry with fewer than 8 parts is marked instead.
                        parts = Split(cellText, Separators.Separator)
                        If parts.Length < 8 Then
                            ClearCheckResults(rs(i))
                            r(StringTable.GetString(88430)) = StringTable.GetString(88444)
                        Else
                            xitemStr = parts(3)
                            refValue1 = ValueConverter.ToDouble(parts(4), 0)
                            refValue2 = ValueConverter.ToDouble(parts(5), 0)
                            refValue3 = ValueConverter.ToDouble(parts(6), 0)
                            refValue4 = ValueConverter.ToDouble(parts(7), 0)

                            cellText = ValueConverter.ToText(r(StringTable.GetString(88464)), "")
                            cell.Load(1, 1, cellText)
                            cellText = ValueConverter.ToText(cell.Value, "")
                            ' Only the text before the first fragment is used. Split returns at
                            ' least one element, so parts(0) exists even for empty text.
                            ' Unparsable text gives 1 and a parsed 0 is turned into 1, so none of
                            ' the divisions below divides by zero.
                            parts = Split(cellText, StringTable.GetString(88476))
                            factor1 = ValueConverter.ToDouble(parts(0), 1)
                            If factor1 = 0 Then factor1 = 1

                            cellText = ValueConverter.ToText(r(StringTable.GetString(88484)), "")
                            cell.Load(1, 1, cellText)
                            cellText = ValueConverter.ToText(cell.Value, "")
                            parts = Split(cellText, StringTable.GetString(88496))
                            factor2 = ValueConverter.ToDouble(parts(0), 1)
                            If factor2 = 0 Then factor2 = 1

                            cellText = ValueConverter.ToText(r(StringTable.GetString(88504)), "")
                            cell.Load(1, 1, cellText)
                            cellText = ValueConverter.ToText(cell.Value, "")
                            parts = Split(cellText, StringTable.GetString(88514))
                            factor3 = ValueConverter.ToDouble(parts(0), 1)
                            If factor3 = 0 Then factor3 = 1

                            cellText = ValueConverter.ToText(r(StringTable.GetString(88522)), "")
                            cell.Load(1, 1, cellText)
                            cellText = ValueConverter.ToText(cell.Value, "")
                            parts = Split(cellText, StringTable.GetString(88538))
                            curItemStr = parts(0)

                            cellText = ValueConverter.ToText(r(StringTable.GetString(88546)), "")
                            cell.Load(1, 1, cellText)
                            cellText = ValueConverter.ToText(cell.Value, "")
                            parts = Split(cellText, StringTable.GetString(88558))
                            ' Example: a cell value of 250 with factor1 = 5 gives curValue1 = 50.
                            ' With refValue1 = 50, the column gets back 250. With refValue1 = 48,
                            ' the column gets 250, the separator and 240, plus the flag.
                            curValue1 = CDbl(IIf(factor1 = 0, 0, ValueConverter.ToDouble(parts(0), 0) / factor1))

                            cellText = ValueConverter.ToText(r(StringTable.GetString(88566)), "")
                            cell.Load(1, 1, cellText)
                            cellText = ValueConverter.ToText(cell.Value, "")
                            parts = Split(cellText, StringTable.GetString(88580))
                            curValue2 = CDbl(IIf(factor1 = 0, 0, ValueConverter.ToDouble(parts(0), 0) / factor1))

                            cellText = ValueConverter.ToText(r(StringTable.GetString(88588)), "")
                            cell.Load(1, 1, cellText)
                            cellText = ValueConverter.ToText(cell.Value, "")
                            parts = Split(cellText, StringTable.GetString(88600))
                            curValue3 = CDbl(IIf(factor2 = 0, 0, ValueConverter.ToDouble(parts(0), 0) / factor2))

                            cellText = ValueConverter.ToText(r(StringTable.GetString(88608)), "")
                            cell.Load(1, 1, cellText)
                            cellText = ValueConverter.ToText(cell.Value, "")
                            parts = Split(cellText, StringTable.GetString(88618))
                            curValue4 = CDbl(IIf(factor3 = 0, 0, ValueConverter.ToDouble(parts(0), 0) / factor3))

                            ' This column is set for every row that reaches the comparisons,
                            ' whether or not any field differs.
                            r(StringTable.GetString(88626)) = StringTable.GetString(88640)

                            ' The item texts are compared ignoring case and surrounding spaces. On
                            ' a mismatch, the current text comes first and the catalogue text
                            ' second.
                            If xitemStr.Trim.ToLower <> curItemStr.Trim.ToLower Then
                                r(StringTable.GetString(88648)) = curItemStr & StringTable.GetString(88664) & xitemStr
                                r(StringTable.GetString(88672)) = StringTable.GetString(88686)
                            Else
                                r(StringTable.GetString(88700)) = curItemStr
                            End If

                            ' A difference of 0.0001 or more marks the row, as in CheckGroupTotal,
                            ' so a rounding rest of the division alone does not.
                            If Math.Abs(refValue1 - curValue1) >= 0.0001 Then
                                r(StringTable.GetString(88716)) = (curValue1 * factor1) & StringTable.GetString(88728) & (refValue1 * factor1)
                                r(StringTable.GetString(88736)) = StringTable.GetString(88750)
                            Else
                                r(StringTable.GetString(88764)) = curValue1 * factor1
                            End If

                            ' This compares both sides multiplied by factor1 (never 0), so here the
                            ' tolerance holds for the scaled values.
                            If Math.Abs(refValue2 * factor1 - curValue2 * factor1) >= 0.0001 Then
                                r(StringTable.GetString(88776)) = (curValue2 * factor1) & StringTable.GetString(88790) & (refValue2 * factor1)
                                r(StringTable.GetString(88798)) = StringTable.GetString(88812)
                            Else
                                r(StringTable.GetString(88826)) = curValue2 * factor1
                            End If

                            ' The third and fourth fields compare the quotients before scaling
                            ' back. With factor2 = 1000, a raw difference of 0.05 becomes 0.00005,
                            ' which is below the tolerance, so the row is not marked.
                            If Math.Abs(refValue3 - curValue3) >= 0.0001 Then
                                r(StringTable.GetString(88840)) = (curValue3 * factor2) & StringTable.GetString(88852) & (refValue3 * factor2)
                                r(StringTable.GetString(88860)) = StringTable.GetString(88874)
                            Else
                                r(StringTable.GetString(88888)) = curValue3 * factor2
                            End If

                            If Math.Abs(refValue4 - curValue4) >= 0.0001 Then
                                r(StringTable.GetString(88900)) = (curValue4 * factor3) & StringTable.GetString(88910) & (refValue4 * factor3)
                                r(StringTable.GetString(88918)) = StringTable.GetString(88932)
                            Else
                                r(StringTable.GetString(88946)) = curValue4 * factor3
                            End If
                        End If
                    End If
                End If

                r = Nothing
                My.Forms.MainForm.ProgressBar1.Value = i + 1
            Next

            My.Forms.MainForm.ProgressBar1.Visible = False

        Catch ex As Exception
            ' Rows handled before an exception keep the marks already written to them.
            ErrorLogger.LogError(ex, StringTable.GetString(88956), "")
        End Try
    End Sub

    ''' <summary>
    ''' Compares the row's own value in RangeStart with SumRowValues over its group at one item
    ''' index. The row is marked only when that sum is non-zero and differs by 0.0001 or more. The
    ''' method has no Try block of its own, so an exception here passes to CheckGroupTotals.
    ''' </summary>
    Private Sub CheckGroupTotal(row As DataRow)
        If row Is Nothing Then Return

        Dim rvNum As Double
        Dim totRevNum As Double

        Dim itemStr As String
        ' The key is trimmed but not case-folded, so the equality and StartsWith tests below are
        ' case-sensitive.
        itemStr = ValueConverter.ToText(row(StringTable.GetString(88988)), "").Trim

        If itemStr = StringTable.GetString(89000) Then Return
        If itemStr = StringTable.GetString(89008) Then Return
        If itemStr = StringTable.GetString(89018) Then Return
        If itemStr = StringTable.GetString(89024) Then Return
        If itemStr.StartsWith(StringTable.GetString(89032)) Then Return
        If itemStr.StartsWith(StringTable.GetString(89038)) Then Return

        ' A row whose group index is empty or not a number is skipped, so CheckGroupTotals goes on
        ' with the later rows.
        If Not IsNumeric(row(StringTable.GetString(89044))) Then Return
        Dim groupIdx As Integer = CInt(row(StringTable.GetString(89044)))
        Dim tourRows() As DataRow = _dataTable.Select(StringTable.GetString(89064) & groupIdx & StringTable.GetString(89088), StringTable.GetString(89120))

        If tourRows Is Nothing Then Return
        If tourRows.Length = 0 Then Return

        Dim tourIdx As Integer = -1
        Dim rvStr As String

        ' The index comes from the first row, in sort order, whose checked column has text, minus
        ' 1. If no row has text, the index of the last row is used as it is. Example: if the first
        ' row with text has index 3, tourIdx is 2. If none has text and the last row's index is 3,
        ' tourIdx is 3.
        For i = 0 To tourRows.Length - 1
            rvStr = Trim(ValueConverter.ToText(tourRows(i)(StringTable.GetString(89140)), ""))
            If rvStr <> "" Then
                tourIdx = CInt(tourRows(i)(StringTable.GetString(89152)) - 1)
                Exit For
            End If
        Next

        If tourIdx = -1 Then
            tourIdx = CInt(tourRows(tourRows.Length - 1)(StringTable.GetString(89172)))
        End If

        totRevNum = SumRowValues(groupIdx, tourIdx)

        Dim rvRg As New TableCell(-1, -1, 0, 0)
        rvStr = ValueConverter.ToText(row(RangeStart), "")
        rvRg.Load(1, 1, rvStr)
        rvNum = ValueConverter.ToDouble(rvRg.Value, 0)
        ' Example: a row value of 100 against a sum of 99.5 writes 100, the separator and 99.5,
        ' plus the flag. A sum of 0 (no rows, no values, or a failed sum) never marks the row.
        If totRevNum <> 0 And Math.Abs(totRevNum - rvNum) >= 0.0001 Then
            row(StringTable.GetString(89192)) = rvNum & StringTable.GetString(89200) & totRevNum
            row(StringTable.GetString(89208)) = StringTable.GetString(89222)
        End If
    End Sub

    ''' <summary>
    ''' Returns when the required column is missing. Otherwise it runs ComputeAmounts with the same
    ''' s before selecting rows, then checks each selected row in sort order.
    ''' </summary>
    Private Sub CheckGroupTotals(Optional s As String = "")
        Try
            If _dataTable Is Nothing Then
                Return
            End If

            If _dataTable.Columns.Count = 0 Then Return
            If _dataTable.Columns.Contains(StringTable.GetString(89236)) = False Then Return

            ComputeAmounts(s)

            Dim rs() As DataRow
            rs = _dataTable.Select(StringTable.GetString(89256) & IIf(s = "", "", StringTable.GetString(89312) & s & StringTable.GetString(89324)), StringTable.GetString(89330))

            If rs Is Nothing Then Return
            If rs.Length = 0 Then Return

            For i = 0 To rs.Length - 1
                CheckGroupTotal(rs(i))
            Next

        Catch ex As Exception
            ' An exception from any CheckGroupTotal call lands here and stops the rows after it.
            ErrorLogger.LogError(ex, StringTable.GetString(89350), "")
        End Try

    End Sub

    ''' <summary>
    ''' Walks the rows in sort order and remembers the text from one column of the last row whose
    ''' key column has a value. That text is written into the rows whose key is empty. With keys A,
    ''' empty, empty, B, empty and remembered texts x and y, rows 2 and 3 get x and row 5 gets y.
    ''' </summary>
    Private Sub FillDownValues()
        Try
            If _dataTable Is Nothing Then Return
            If _dataTable.Rows.Count = 0 Then Return

            ' Starting from an empty text means that rows before the first row with a key get an
            ' empty text.
            Dim botCmt As String = ""
            Dim mCenBut As String
            Dim rs() As DataRow = _dataTable.Select(StringTable.GetString(89388), StringTable.GetString(89538))

            If rs Is Nothing Then Return
            If rs.Length = 0 Then Return

            Dim botRevRg As New TableCell(-1, -1, 0, 0)
            Dim botRev As String
            Dim curRow As DataRow

            My.Forms.MainForm.ProgressBar1.Value = 0
            My.Forms.MainForm.ProgressBar1.Maximum = rs.Length
            My.Forms.MainForm.ProgressBar1.Visible = True

            For i = 0 To rs.Length - 1
                curRow = rs(i)
                botRev = ValueConverter.ToText(curRow(StringTable.GetString(89558)), "")

                botRevRg.Load(1, 1, botRev)
                mCenBut = Trim(ValueConverter.ToText(botRevRg.Value, "")).ToUpper

                ' A row that has a key only updates the remembered text, and its own target column
                ' is left unchanged.
                If mCenBut <> "" Then
                    botCmt = ValueConverter.ToText(curRow(StringTable.GetString(89570)), "")
                Else
                    curRow(StringTable.GetString(89584)) = botCmt
                End If

                curRow = Nothing
                My.Forms.MainForm.ProgressBar1.Value = i + 1
            Next

            My.Forms.MainForm.ProgressBar1.Visible = False
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(89598), "")
        End Try

    End Sub


#End Region 'Sub dung chung


End Class
End Namespace
