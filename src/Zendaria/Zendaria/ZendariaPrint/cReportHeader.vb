' Holds a report header's bounds and a table of text cells, then draws those cells stacked
' downward inside the bounds. CreateData must run first: it builds the table with three fixed
' columns followed by the caller's columns. RowAdd then appends rows, and PaintCells reads the
' rows in sorted order. PaintCells turns each row's text into a Grid.TableCell, measures it to the
' header width, draws it, and finally resets Height to the total drawn height. The shared helpers
' below wrap casts of Object arguments for these methods.
Option Explicit On
Option Strict Off
Imports System.Drawing

Namespace Zendaria.Zendaria.ZendariaPrint
Public Class cReportHeader
    Friend IsModified As Boolean
    Public Left As Integer, Top As Integer, Width As Integer, Height As Integer
    Public Property Location() As Point
        Get
            Return New Point(Left, Top)
        End Get
        Set(ByVal value As Point)

            Left = value.X
            Top = value.Y
        End Set
    End Property
    Public Property Size() As Size
        Get
            Return New Size(Width, Height)
        End Get
        Set(ByVal value As Size)
            Width = value.Width
            Height = value.Height
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes all four bound fields at once, so it stays in step with Location and Size.
    ''' </summary>
    Public Property Rectangle() As Rectangle
        Get
            Return New Rectangle(Left, Top, Width, Height)
        End Get
        Set(ByVal value As Rectangle)
            With value
                Left = .Left
                Top = .Top
                Width = .Width
                Height = .Height
            End With
        End Set
    End Property
    Private cellTable As DataTable, rowHeight As Integer '行高度
    Public Function CreateData(ByVal ColumnNames() As String) As Boolean
        Try
            cellTable = New DataTable
            ' cellTable is replaced before this check, so a call with Nothing still discards any
            ' earlier rows and returns False.
            If ColumnNames Is Nothing Then Return False
            ' The three fixed columns take indexes 0 to 2, so the first name in ColumnNames lands
            ' at index 3.
            CType(GetColumns(cellTable), DataColumnCollection).Add(Resources2.StringTable.GetString(75880), Type.GetType(Resources2.StringTable.GetString(75900)))
            AddColumn(GetColumns(cellTable), Resources2.StringTable.GetString(75928), Type.GetType(Resources2.StringTable.GetString(75944)))
            AddColumn(cellTable.Columns, Resources2.StringTable.GetString(75972), Type.GetType(Resources2.StringTable.GetString(75992)))
            ' All caller columns share the one type parsed from the string table.
            For ix As Integer = 0 To ColumnNames.Length - 1
                cellTable.Columns.Add(ColumnNames(ix), ParseType(Resources2.StringTable.GetString(76022)))
            Next
            Return True
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(76052), "")
            Return False
        End Try

    End Function

    Public Function RowAdd(ByVal Values() As Object) As Boolean
        Try
            If Values Is Nothing Then
                MsgBox(Resources2.StringTable.GetString(76104))
                Return False
            End If
            ' The count includes the three fixed columns. For example, CreateData with two names
            ' makes five columns, so Values needs five items. Calling this before CreateData
            ' leaves cellTable as Nothing, which throws here; the Catch logs it and returns False.
            If Values.Length <> CType(GetColumns(cellTable), InternalDataCollectionBase).Count Then
                ShowMessage(Resources2.StringTable.GetString(76144), MsgBoxStyle.OkOnly, Nothing)
                Return False
            End If
            cellTable.Rows.Add(Values)
            Return True
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(76202), "")
            Return False
        End Try

    End Function

    Public Function InitCellsRectangle() As Boolean
        Try
            Return True
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(76246), "")
            Return False
        End Try
    End Function

    Friend Sub PaintCells(ByVal e As System.Drawing.Graphics, ByVal pageNo As Integer)
        Try
            With Rectangle
                If cellTable Is Nothing Then Exit Sub
                If cellTable.Rows.Count = 0 Then Exit Sub
                ' An empty filter selects every row, and the string-table expression sets the
                ' drawing order.
                Dim rows As DataRow() = cellTable.Select("", Resources2.StringTable.GetString(76314))
                If rows Is Nothing Then Exit Sub
                If rows.Length = 0 Then Exit Sub
                ' y starts at the header's top edge and advances by each row's height.
                Dim y As Integer = Top
                For ix As Integer = 0 To rows.Length - 1
                    ' Under Option Strict Off the stored value is converted to Integer. A negative
                    ' height skips the row without moving y.
                    Dim h As Integer = rows(ix)(Resources2.StringTable.GetString(76334))
                    If h < 0 Then Continue For
                    Dim val As String = ""
                    ' Index 3 is the first caller-named column from CreateData.
                    val = GetRowValue(rows(ix), 3)
                    ' A blank row still advances y by its stored height, so it keeps its vertical
                    ' space.
                    If val = "" Then GoTo ly
                    Dim cell As Grid.TableCell = New Grid.TableCell(-1, -1, 0, 0)
                    cell.Load(1, 1, val)
                    val = GetCellValue(cell)
                    If val = "" Then GoTo ly
                    ' The width is capped at the header width so long text wraps, and the
                    ' 100-pixel height limits the measured area. The measured height replaces the
                    ' stored one. For example, 14.6 rounds to 15, and it is raised to rowHeight if
                    ' that is larger.
                    Dim sz As SizeF = e.MeasureString(val, cell.Font(), New SizeF(Width, 100.0F))
                    h = CInt(sz.Height)
                    If h < rowHeight Then h = rowHeight
                    ' .Left and .Width come from the copy of Rectangle taken at the With, while y
                    ' supplies each row's top.
                    DrawText(e, val, cell.Font(), Brushes.Black, ToRectangleF(New Rectangle(.Left, y, .Width, h)), GetStringFormat(cell))
ly:
                    y = y + h
                Next
                ' For example, with Top 10 and drawn rows of 15 and 20, y ends at 45, so Height
                ' becomes 45 - 10 + 1 + 8 = 44.
                Height = y - Top + 1 + 8 '加一点富余的像素
            End With
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(76350), "")
        End Try
    End Sub
    '底层函数，减少代码
    Friend Shared Function IsAlwaysTrue() As Boolean
        Return True
    End Function

    Friend Shared Function IsAlwaysFalse() As Boolean
        Return False
    End Function

    Friend Shared Function GetColumns(ByVal table As Object) As Object
        Return DirectCast(table, DataTable).Columns()
    End Function

    Friend Shared Function AddColumn(ByVal columns As Object, ByVal columnName As Object, ByVal columnType As Type) As Object
        Return DirectCast(columns, DataColumnCollection).Add(DirectCast(columnName, String), columnType)
    End Function

    Friend Shared Function ParseType(ByVal typeName As Object) As System.Type
        Return Type.GetType(DirectCast(typeName, String))
    End Function

    Friend Shared Function ShowMessage(ByVal prompt As Object, ByVal buttons As Microsoft.VisualBasic.MsgBoxStyle, ByVal title As Object) As Microsoft.VisualBasic.MsgBoxResult
        Return MsgBox(prompt, buttons, title)
    End Function

    Friend Shared Sub ClearError()
        Err.Clear
    End Sub

    Friend Shared Function GetRowValue(ByVal row As Object, ByVal index As Integer) As Object
        Return DirectCast(row, DataRow)(index)
    End Function

    Friend Shared Function GetCellValue(ByVal cell As Object) As Object
        Return DirectCast(cell, Grid.TableCell).Value()
    End Function

    Friend Shared Function ToRectangleF(ByVal rect As System.Drawing.Rectangle) As System.Drawing.RectangleF
        ' Uses the widening conversion from integer Rectangle to RectangleF.
        Return CType(rect, System.Drawing.RectangleF)
    End Function

    Friend Shared Function GetStringFormat(ByVal cell As Object) As Object
        Return DirectCast(cell, Grid.TableCell).Format()
    End Function

    Friend Shared Sub DrawText(ByVal graphics As Object, ByVal text As Object, ByVal textFont As Object, ByVal textBrush As Object, ByVal rect As System.Drawing.RectangleF, ByVal textFormat As Object)
        ' Every argument must already be of the matching System.Drawing type, or the DirectCast
        ' throws.
        DirectCast(graphics, System.Drawing.Graphics).DrawString(DirectCast(text, String), DirectCast(textFont, System.Drawing.Font), DirectCast(textBrush, System.Drawing.Brush), rect, DirectCast(textFormat, System.Drawing.StringFormat))
    End Sub

End Class
End Namespace
