' Holds a report footer as a rectangle plus a table of string rows, and paints those rows as
' stacked text cells. CreateData must run first to build the table, RowAdd then appends rows, and
' DrawCells sorts the rows by "Column A", reads each row's height from "Column B" and its text
' from the fourth column, and draws them downward from Top. Failures are logged and reported as
' False, or end the drawing early.
Namespace Zendaria.Zendaria.EtaPrint

Public Class cReportFooter

#Region "Properties"

    Friend Initialized As Boolean = True

    Public Left As Integer = 0
    Public Top As Integer = 0
    Public Width As Integer = 1
    Public Height As Integer = 110

    Private SourceData As New DataTable
    Private MinCellHeight As Integer = 20

#End Region

#Region "Location, size, rectangle"

    Public Property Location() As Point
        Get
            Return New Point(Left, Top)
        End Get
        Set(ByVal Value As Point)
            Left = Value.X
            Top = Value.Y
        End Set
    End Property

    Public Property Size() As Size
        Get
            Return New Size(Width, Height)
        End Get
        Set(ByVal Value As Size)
            Width = Value.Width
            Height = Value.Height
        End Set
    End Property

    ''' <summary>
    ''' DrawCells reads this once to get each cell's left edge and width, and the size that measured
    ''' text wraps within.
    ''' </summary>
    Public Property Rectangle() As Rectangle
        Get
            Return New Rectangle(Left, Top, Width, Height)
        End Get
        Set(ByVal Value As Rectangle)
            Left = Value.Left
            Top = Value.Top
            Width = Value.Width
            Height = Value.Height
        End Set
    End Property

#End Region

#Region "CreateSourceData"

    ''' <summary>
    ''' The table is replaced before the null check, so a Nothing argument leaves an empty table
    ''' with no columns. The three fixed columns always come first; for example, {"Text"} yields
    ''' four columns, so RowAdd then needs four values. A caller name equal to an existing column
    ''' makes Columns.Add throw, leaving the table partly built and returning False.
    ''' </summary>
    Public Function CreateData(ByVal ColumnNames() As String) As Boolean
        Try
            SourceData = New DataTable
            If ColumnNames Is Nothing Then
                Return False
            End If
            SourceData.Columns.Add("Column A", System.Type.GetType("System.String"))
            SourceData.Columns.Add("Column B", System.Type.GetType("System.String"))
            SourceData.Columns.Add("Column C", System.Type.GetType("System.String"))
            Dim i As Integer
            For i = 0 To ColumnNames.Length - 1
                SourceData.Columns.Add(ColumnNames(i), System.Type.GetType("System.String"))
            Next i
            Return True
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Error", "")
            Return False
        End Try
    End Function

    Public Function RowAdd(ByVal Values() As Object) As Boolean
        Try
            If Values Is Nothing Then
                MsgBox("The added row is Nothing", , Nothing)
                Return False
            End If
            ' Rows must supply one value per column, in column order, including the three fixed
            ' ones.
            If Values.Length <> SourceData.Columns.Count Then
                MsgBox("The added row has a different number of cells than the table has columns", , Nothing)
                Return False
            End If
            SourceData.Rows.Add(Values)
            Return True
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Error", "")
            Return False
        End Try
    End Function

#End Region

#Region "InitCellsRectangle"

    Public Function InitCellsRectangle() As Boolean
        Try
            Return True
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Error", "")
            Return False
        End Try
    End Function

#End Region

#Region "DrawCells"

    Friend Sub DrawCells(ByVal ReportGraphics As Graphics, ByVal Y As Integer)
        Try
            Dim r As Rectangle = Rectangle

            Dim cell As Grid.TableCell
            Dim cellData As String
            Dim sortedSourceData() As DataRow
            Dim row As Integer
            Dim rowTop As Integer
            Dim locate As Boolean
            Dim cellHeight As Integer

            If SourceData Is Nothing Then Exit Sub
            If SourceData.Rows.Count = 0 Then Exit Sub

            ' An empty filter keeps every row; the sort compares strings, so "10" comes before
            ' "9".
            sortedSourceData = SourceData.Select("", "Column A")
            If sortedSourceData Is Nothing Then Exit Sub
            If sortedSourceData.Length = 0 Then Exit Sub
            rowTop = Top
            For row = 0 To sortedSourceData.Length - 1
                ' "Column B" holds the row height as text. A negative height skips the row without
                ' moving rowTop. Non-numeric text or DBNull makes CInt throw, which ends drawing
                ' for all remaining rows.
                cellHeight = CInt(sortedSourceData(row)("Column B"))
                If cellHeight >= 0 Then
                    ' Index 3 is the first caller-named column, which holds the row's text.
                    cellData = CStr(sortedSourceData(row)(3))
                    locate = cellData <> ""
                    If locate Then
                        cell = New Grid.TableCell(-1, -1, 0, 0)
                        cell.Load(1, 1, cellData)
                        ' The drawn text is the cell's Value after Load, so it is tested for empty
                        ' again.
                        cellData = CStr(cell.Value)
                        locate = cellData <> ""
                        If locate Then
                            ' A zero height means the height is measured instead. For example, a
                            ' measured 14.6 rounds to 15, and the MinCellHeight floor raises it to
                            ' 20. Explicit heights below 20 are kept as given.
                            If cellHeight = 0 Then
                                Dim sizeString As SizeF = ReportGraphics.MeasureString( _
                                    cellData, _
                                    cell.Font, _
                                    r.Size)
                                cellHeight = CInt(sizeString.Height)
                                If cellHeight < MinCellHeight Then cellHeight = MinCellHeight
                            End If
                            ' Paint the cell
                            ReportGraphics.DrawString( _
                                cellData, _
                                cell.Font, _
                                Brushes.Black, _
                                New Rectangle(r.Left, rowTop, r.Width, cellHeight), _
                                cell.Format)
                        End If
                    End If
                    ' This runs even when the text is empty, so a blank row with an explicit
                    ' height leaves a gap. A blank row with height 0 adds nothing.
                    rowTop += cellHeight
                End If
            Next row
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Error", "")
        End Try
    End Sub

#End Region

End Class

End Namespace
