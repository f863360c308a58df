' Lays out and prints a group header with several rows for a printed grid. CreateData builds a
' table whose first three columns are ColIndex, ColLeft and ColWidth, followed by one column per
' header column, and RowAdd fills it one header row at a time. InitCellsRectangle then reads each
' cell's span from its Note and computes its rectangle from _columnWidths and the row heights. It
' writes the result back into the table and marks covered cells with "*". Draw must run after
' that, because it only draws cells whose Note holds the six computed fields.
Imports Grid

Namespace Zendaria.Zendaria.ZendariaPrint
  Public Class cGroupHeader
    Friend IsInitialized As Boolean
    Public Left As Int32
    Public Top As Int32
    Public Width As Int32
    Public Height As Int32
    Private _data As DataTable
    ''' <summary>
    ''' Widths of the header columns, indexed from zero, where entry k belongs to table column k +
    ''' 3. It must be set before InitCellsRectangle, which returns False while it is Nothing.
    ''' </summary>
    Friend _columnWidths() As Int32
    Private _reserved As Int32

    Public Property Location() As Point
      Get
        Location = New Point(Left, Top)
      End Get
      Set(ByVal value As Point)
        Left = value.X
        Top = value.Y
      End Set
    End Property
    Public Property Size() As Size
      Get
        Size = New Size(Width, Height)
      End Get
      Set(ByVal value As Size)
        Width = value.Width
        Height = value.Height
      End Set
    End Property
    ''' <summary>
    ''' Of these bounds, only Top is read by the layout, as the top of the first header row. Cell
    ''' left edges start at the print rectangle's left instead.
    ''' </summary>
    Public Property Rectangle() As Rectangle
      Get
        Rectangle = New Rectangle(Left, Top, Width, Height)
      End Get
      Set(ByVal value As Rectangle)
        Left = value.Left
        Top = value.Top
        Width = value.Width
        Height = value.Height
      End Set
    End Property
    ''' <summary>
    ''' Rebuilds the table from scratch, so earlier rows are lost. With names {"A","B"} the table
    ''' has five columns, so each RowAdd needs five values. A Nothing argument leaves an empty table
    ''' with no columns and returns False.
    ''' </summary>
    Public Function CreateData(ByVal ColumnNames() As String) As Boolean
      Try
        _data = New DataTable()
        If ColumnNames Is Nothing Then
          CreateData = False
          Exit Function
        End If
        _data.Columns.Add("ColIndex", GetType(Int32))
        _data.Columns.Add("ColLeft", GetType(Int32))
        _data.Columns.Add("ColWidth", GetType(Int32))
        Dim i As Int32
        For i = 0 To ColumnNames.Length - 1
          _data.Columns.Add(ColumnNames(i), GetType(Object))
        Next
        Return True
      Catch ex As Exception
        Logging.ErrorLogger.LogError(ex, "CreateData", "")
        CreateData = False
      End Try
    End Function
    Public Function RowAdd(ByVal Values() As Object) As Boolean
      Try
        If Values Is Nothing Then
          MsgBox("Giá trị truy vào chưa xác định.")
          Return False
        End If
        ' Values map by position: ColIndex, ColLeft, ColWidth, then one per header column. A wrong
        ' count shows a message box and returns False through the function's default value.
        If Values.Length <> _data.Columns.Count Then
          MsgBox("Số lượng giá trị truy vào không đúng.")
          Exit Function
        End If
        _data.Rows.Add(Values)
        Return True
      Catch ex As Exception
        Logging.ErrorLogger.LogError(ex, "RowAdd", "")
        Return False
      End Try
    End Function

    ''' <summary>
    ''' Sets the cell's rectangle, mapping table column c to _columnWidths(c - 3). Example: widths
    ''' {100, 50, 80}, print left 20, Column 4 and ColumnSpan 2 give Left 120 and Width 130. Height
    ''' sums the ColWidth values of the spanned rows and skips negative ones.
    ''' </summary>
    Private Function CalculateCellBounds(ByRef cell As TableCell, ByVal rows() As DataRow, ByVal headerRowIndexStart As Int32, ByVal cellTop As Int32) As Boolean
      Dim bounds As Rectangle = AppCore.AppState.CurrentPrintOptions.GetPrintRectangle()
      Dim leftHeader As Int32 = bounds.Left
      cell.Width = 0
      Dim ColIndex As Int32
      For ColIndex = 0 To _columnWidths.Length - 1
        If ColIndex = cell.Column - 3 Then
          cell.Left = leftHeader
        End If
        If ColIndex >= cell.Column - 3 Then
          If ColIndex <= cell.Column - 3 + cell.ColumnSpan - 1 Then
            cell.Width += _columnWidths(ColIndex)
          End If
        End If
        leftHeader += _columnWidths(ColIndex)
      Next
      cell.Top = cellTop
      cell.Height = 0

      Dim rowIndex As Int32
      Dim rowHeight As Int32
      For rowIndex = headerRowIndexStart To headerRowIndexStart + cell.RowSpan - 1
        rowHeight = CInt(rows(rowIndex)("ColWidth"))
        If rowHeight >= 0 Then
          cell.Height += rowHeight
        End If
      Next

      ' Marks every covered cell with "*", the origin included, and the caller overwrites the
      ' origin afterwards. These DataRows belong to _data, so the marks stay in the table for
      ' Draw.
      For rowIndex = headerRowIndexStart To headerRowIndexStart + cell.RowSpan - 1
        For ColIndex = cell.Column To cell.Column + cell.ColumnSpan - 1
          rows(rowIndex)(ColIndex) = "*"
        Next
      Next
      Return True
    End Function

    Public Function InitCellsRectangle() As Boolean
      Try
        If _columnWidths Is Nothing Then
          InitCellsRectangle = False
          Exit Function
        End If
        If _data Is Nothing Then
          Return False
        End If
        If _data.Rows.Count = 0 Then
          Return False
        End If

        Dim rows As DataRow()
        ' Sorting by ColIndex fixes the vertical order of the header rows, and ColWidth serves as
        ' each row's height.
        rows = _data.Select("", "ColIndex")
        If rows Is Nothing Then
          Return False
        End If
        If rows.Length = 0 Then
          Return False
        End If

        Dim columnCount As Int32 = _data.Columns.Count
        Dim headerTop As Int32 = Me.Top
        Dim HeaderCell As TableCell
        Dim value As String
        Dim PreText() As String
        Dim rowHeight As Int32
        Dim rowIndex As Int32
        Dim colIndex As Int32

        For rowIndex = 0 To rows.Length - 1
          rowHeight = CInt(rows(rowIndex)("ColWidth"))
          ' Rows with a negative ColWidth are skipped entirely and add no height.
          If rowHeight >= 0 Then
            For colIndex = 3 To columnCount - 1
              value = CStr(rows(rowIndex)(colIndex))
              If value <> "" Then
                HeaderCell = New TableCell(-1, -1, 0, 0)
                HeaderCell.Load(1, 1, value)
                value = HeaderCell.Note
                If value = "*" Then
                  HeaderCell.Value = ""
                ElseIf value <> "" Then
                  ' Before layout the Note holds "rowSpan;colSpan". Afterwards it also holds the
                  ' rectangle, for example "1;2;120;40;130;25".
                  PreText = Split(value, ";")
                  HeaderCell.Column = colIndex
                  HeaderCell.RowSpan = CInt(PreText(0))
                  HeaderCell.ColumnSpan = CInt(PreText(1))
                  CalculateCellBounds(HeaderCell, rows, rowIndex, headerTop)
                  HeaderCell.Note = HeaderCell.RowSpan & ";" & HeaderCell.ColumnSpan & ";" & HeaderCell.Left & ";" & HeaderCell.Top & ";" & HeaderCell.Width & ";" & HeaderCell.Height
                  ' Written after CalculateCellBounds so the origin cell replaces the "*" just
                  ' stored there.
                  rows(rowIndex)(colIndex) = HeaderCell.Describe()
                End If
              End If
            Next
            ' The next row starts below this one, with heights accumulating from Me.Top.
            headerTop += rowHeight
          End If
        Next
        Return True
      Catch ex As Exception
        Logging.ErrorLogger.LogError(ex, "InitCellsRectangle", "")
        InitCellsRectangle = False
      End Try
    End Function

    ''' <summary>
    ''' Reads the rectangles that InitCellsRectangle stored in the table and recomputes nothing.
    ''' </summary>
    Friend Sub Draw(ByVal g As Graphics, ByVal Rowindex As Int32)
      Try
        Dim PreText() As String
        Dim rows As DataRow()
        Dim HeaderCell As TableCell
        Dim value As String
        Dim rowHeight As Int32
        Dim colIndex As Int32
        Dim r As Rectangle
        Dim headerRow As Int32

        If _data Is Nothing Then
          Exit Sub
        End If
        If _data.Rows.Count = 0 Then
          Exit Sub
        End If
        rows = _data.Select("", "ColIndex")
        If rows Is Nothing Then
          Exit Sub
        End If
        If rows.Length = 0 Then
          Exit Sub
        End If

        Dim colCount As Int32 = _data.Columns.Count
        For headerRow = 0 To rows.Length - 1
          rowHeight = CInt(rows(headerRow)("ColWidth"))
          If rowHeight >= 0 Then
            For colIndex = 3 To colCount - 1
              value = CStr(rows(headerRow)(colIndex))
              If value <> "" Then
                HeaderCell = New TableCell(-1, -1, 0, 0)
                HeaderCell.Load(1, 1, value)
                value = HeaderCell.Note
                If value <> "*" Then
                  If value <> "" Then
                    PreText = Split(value, ";")
                    ' Notes without all six fields, such as ones not yet laid out, are skipped.
                    If PreText.Length = 6 Then
                      r = New Rectangle(CInt(PreText(2)), CInt(PreText(3)), CInt(PreText(4)), CInt(PreText(5)))
                      ' An empty rectangle gets neither a border nor text.
                      If r.Width > 0 And r.Height > 0 Then
                        g.DrawRectangle(Pens.Black, r)
                        value = CStr(HeaderCell.Value)
                        If value <> "" Then
                          g.DrawString(value, Reporting.Separators.HeaderFont, Brushes.Black, r, Reporting.Separators.TextFormat)
                        End If
                      End If
                    End If
                  End If
                End If
              End If
            Next
          End If
        Next
      Catch ex As Exception
        Logging.ErrorLogger.LogError(ex, "Draw", "")
      End Try
    End Sub
  End Class
End Namespace
