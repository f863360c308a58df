' Stands in for SpreadsheetGear.Factory and the workbook it returns (SpreadsheetGear is
' commercial and not served here). The file is read whole into memory by NPOI (.xls and .xlsx),
' which gives the values, the formatted text and the font names.
Imports NpoiModel = NPOI.SS.UserModel

Namespace SpreadsheetGear

    Public NotInheritable Class Factory
        Private Sub New()
        End Sub

        ''' <summary>Reads the whole file and closes it; Text is formatted in the given culture.</summary>
        Public Shared Function GetWorkbook(fileName As String, culture As Globalization.CultureInfo) As IWorkbook
            Using stream As New System.IO.MemoryStream(System.IO.File.ReadAllBytes(fileName))
                Return New NpoiWorkbook(NpoiModel.WorkbookFactory.Create(stream), culture)
            End Using
        End Function
    End Class

    Friend Class NpoiWorkbook
        Implements IWorkbook, ISheets, IWorksheets, INames

        Friend ReadOnly Book As NpoiModel.IWorkbook
        Friend ReadOnly Formatter As NpoiModel.DataFormatter
        Private ReadOnly sheetList As New List(Of NpoiWorksheet)

        Friend Sub New(book As NpoiModel.IWorkbook, culture As Globalization.CultureInfo)
            Me.Book = book
            Formatter = New NpoiModel.DataFormatter(If(culture, Globalization.CultureInfo.CurrentCulture))
            For i As Integer = 0 To book.NumberOfSheets - 1
                sheetList.Add(New NpoiWorksheet(Me, book.GetSheetAt(i)))
            Next
        End Sub

        Public ReadOnly Property Sheets As ISheets Implements IWorkbook.Sheets
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Worksheets As IWorksheets Implements IWorkbook.Worksheets
            Get
                Return Me
            End Get
        End Property

        Public ReadOnly Property Names As INames Implements IWorkbook.Names
            Get
                Return Me
            End Get
        End Property

        ' There are no chart sheets, so Sheets and Worksheets are the same list.
        Public ReadOnly Property Count As Integer Implements ISheets.Count, IWorksheets.Count
            Get
                Return sheetList.Count
            End Get
        End Property

        Public ReadOnly Property SheetAt(index As Integer) As ISheet Implements ISheets.Item
            Get
                Return sheetList(index)
            End Get
        End Property

        Public ReadOnly Property WorksheetAt(index As Integer) As IWorksheet Implements IWorksheets.Item
            Get
                Return sheetList(index)
            End Get
        End Property

        ''' <summary>Nothing when the workbook defines no such name.</summary>
        Public ReadOnly Property NameAt(name As String) As IName Implements INames.Item
            Get
                Dim found As NpoiModel.IName = Book.GetName(name)
                If found Is Nothing Then Return Nothing
                Return New NpoiName(Book, found)
            End Get
        End Property

        Public Function Add(name As String, refersTo As String, referenceStyle As ReferenceStyle) As IName Implements INames.Add
            ' R1C1 text is refused in this stub, while SpreadsheetGear's INames.Add also accepts a
            ' formula in R1C1 style.
            If referenceStyle <> ReferenceStyle.A1 Then Throw New NotSupportedException("R1C1")
            Dim created As NpoiModel.IName = Book.CreateName()
            created.NameName = name
            created.RefersToFormula = refersTo.TrimStart("="c)
            Return New NpoiName(Book, created)
        End Function
    End Class

    Friend Class NpoiName
        Implements IName

        Private ReadOnly book As NpoiModel.IWorkbook
        Private ReadOnly item As NpoiModel.IName

        Friend Sub New(book As NpoiModel.IWorkbook, item As NpoiModel.IName)
            Me.book = book
            Me.item = item
        End Sub

        Public ReadOnly Property Name As String Implements IName.Name
            Get
                Return item.NameName
            End Get
        End Property

        Public Sub Delete() Implements IName.Delete
            book.RemoveName(item)
        End Sub
    End Class

    Friend Class NpoiWorksheet
        Implements IWorksheet

        Friend ReadOnly Owner As NpoiWorkbook
        Friend ReadOnly Sheet As NpoiModel.ISheet

        Friend Sub New(owner As NpoiWorkbook, sheet As NpoiModel.ISheet)
            Me.Owner = owner
            Me.Sheet = sheet
        End Sub

        Public ReadOnly Property Name As String Implements ISheet.Name
            Get
                Return Sheet.SheetName
            End Get
        End Property

        ''' <summary>All cells of the sheet, from A1.</summary>
        Public ReadOnly Property Cells As IRange Implements IWorksheet.Cells
            Get
                Return New NpoiRange(Me, 0, 0, 1048576, 16384)
            End Get
        End Property

        ''' <summary>The bounding box of the stored cells; A1 for an empty sheet.</summary>
        Public ReadOnly Property UsedRange As IRange Implements IWorksheet.UsedRange
            Get
                Dim firstRow As Integer = -1, lastRow As Integer = -1
                Dim firstCol As Integer = Integer.MaxValue, lastCol As Integer = -1
                For r As Integer = Sheet.FirstRowNum To Sheet.LastRowNum
                    Dim rowItem As NpoiModel.IRow = Sheet.GetRow(r)
                    If rowItem IsNot Nothing AndAlso rowItem.FirstCellNum >= 0 Then
                        If firstRow < 0 Then firstRow = r
                        lastRow = r
                        firstCol = Math.Min(firstCol, rowItem.FirstCellNum)
                        lastCol = Math.Max(lastCol, rowItem.LastCellNum - 1)
                    End If
                Next
                If firstRow < 0 Then Return New NpoiRange(Me, 0, 0, 1, 1)
                Return New NpoiRange(Me, firstRow, firstCol, lastRow - firstRow + 1, lastCol - firstCol + 1)
            End Get
        End Property
    End Class

    Friend Class NpoiFont
        Implements IFont

        Private ReadOnly fontName As String

        Friend Sub New(fontName As String)
            Me.fontName = fontName
        End Sub

        Public ReadOnly Property Name As String Implements IFont.Name
            Get
                Return fontName
            End Get
        End Property
    End Class

    ''' <summary>A block of cells; Value, Text and Font read its top-left cell.</summary>
    Friend Class NpoiRange
        Implements IRange

        Private ReadOnly owner As NpoiWorksheet
        Private ReadOnly firstRow, firstCol, rows, cols As Integer

        Friend Sub New(owner As NpoiWorksheet, row As Integer, column As Integer, rowCount As Integer, columnCount As Integer)
            Me.owner = owner
            firstRow = row
            firstCol = column
            rows = rowCount
            cols = columnCount
        End Sub

        ''' <summary>One cell at an A1 address such as "C6" (or "$C$6"); other text throws.</summary>
        Public ReadOnly Property ItemAt(address As String) As IRange Implements IRange.Item
            Get
                ' Only a single cell's address is read here, whereas SpreadsheetGear's
                ' Item(string) also takes a range such as "A1:C3" or a defined name.
                Dim m As System.Text.RegularExpressions.Match = System.Text.RegularExpressions.Regex.Match(If(address, ""), "^\$?([A-Za-z]{1,3})\$?([0-9]{1,7})$")
                If Not m.Success OrElse CInt(m.Groups(2).Value) < 1 Then
                    Throw New ArgumentException("Invalid cell address: " & address, NameOf(address))
                End If
                Dim column As Integer = 0
                For Each letter As Char In m.Groups(1).Value.ToUpperInvariant()
                    column = column * 26 + (AscW(letter) - AscW("A"c) + 1)
                Next
                Return ItemAt(CInt(m.Groups(2).Value) - 1, column - 1)
            End Get
        End Property

        ''' <summary>One cell, zero-based from the top-left of this range; never Nothing.</summary>
        Public ReadOnly Property ItemAt(row As Integer, column As Integer) As IRange Implements IRange.Item
            Get
                Return New NpoiRange(owner, firstRow + row, firstCol + column, 1, 1)
            End Get
        End Property

        Private Function GetCell() As NpoiModel.ICell
            Dim rowItem As NpoiModel.IRow = owner.Sheet.GetRow(firstRow)
            If rowItem Is Nothing Then Return Nothing
            Return rowItem.GetCell(firstCol)
        End Function

        ''' <summary>Nothing when blank; Double for numbers and dates, String, Boolean; a formula gives its cached result.</summary>
        Public ReadOnly Property Value As Object Implements IRange.Value
            Get
                Dim cell As NpoiModel.ICell = GetCell()
                If cell Is Nothing Then Return Nothing
                Dim kind As NpoiModel.CellType = cell.CellType
                If kind = NpoiModel.CellType.Formula Then kind = cell.CachedFormulaResultType
                Select Case kind
                    Case NpoiModel.CellType.Numeric
                        Return cell.NumericCellValue
                    Case NpoiModel.CellType.String
                        Dim s As String = cell.StringCellValue
                        If s = "" Then Return Nothing
                        Return s
                    Case NpoiModel.CellType.Boolean
                        Return cell.BooleanCellValue
                    Case NpoiModel.CellType.Error
                        ' An error cell gives its error text here, such as "#DIV/0!", unlike
                        ' SpreadsheetGear, whose Value gives a ValueError for it.
                        Return NpoiModel.FormulaError.ForInt(cell.ErrorCellValue).String
                    Case Else
                        Return Nothing
                End Select
            End Get
        End Property

        ''' <summary>The text as displayed with the cell's number format; "" when blank.</summary>
        Public ReadOnly Property Text As String Implements IRange.Text
            Get
                Dim cell As NpoiModel.ICell = GetCell()
                If cell Is Nothing Then Return ""
                If cell.CellType <> NpoiModel.CellType.Formula Then Return owner.Owner.Formatter.FormatCellValue(cell)
                Select Case cell.CachedFormulaResultType
                    Case NpoiModel.CellType.Numeric
                        Return owner.Owner.Formatter.FormatRawCellContents(cell.NumericCellValue, cell.CellStyle.DataFormat, cell.CellStyle.GetDataFormatString())
                    Case NpoiModel.CellType.String
                        Return cell.StringCellValue
                    Case NpoiModel.CellType.Boolean
                        Return If(cell.BooleanCellValue, "TRUE", "FALSE")
                    Case NpoiModel.CellType.Error
                        Return NpoiModel.FormulaError.ForInt(cell.ErrorCellValue).String
                    Case Else
                        Return ""
                End Select
            End Get
        End Property

        ''' <summary>The font of the cell's style; the workbook's default font for a cell not stored.</summary>
        Public ReadOnly Property Font As IFont Implements IRange.Font
            Get
                Dim cell As NpoiModel.ICell = GetCell()
                Dim book As NpoiModel.IWorkbook = owner.Owner.Book
                If cell Is Nothing Then Return New NpoiFont(book.GetFontAt(0).FontName)
                Return New NpoiFont(cell.CellStyle.GetFont(book).FontName)
            End Get
        End Property

        Public ReadOnly Property Row As Integer Implements IRange.Row
            Get
                Return firstRow
            End Get
        End Property

        Public ReadOnly Property Column As Integer Implements IRange.Column
            Get
                Return firstCol
            End Get
        End Property

        Public ReadOnly Property RowCount As Integer Implements IRange.RowCount
            Get
                Return rows
            End Get
        End Property

        Public ReadOnly Property ColumnCount As Integer Implements IRange.ColumnCount
            Get
                Return cols
            End Get
        End Property
    End Class

End Namespace
