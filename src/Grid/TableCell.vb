' Holds one grid cell's position, span, pixel bounds, content (value, note, raw text, comment,
' tag) and drawing format (font, colors, StringFormat). Load fills a cell from a
' separator-delimited string, and Describe writes the eight-part form that Load's eight-part
' branch reads back, so the two must keep the same part order. Draw paints Value inside Bounds
' using the cell's font, fore color and StringFormat. Address, ColumnLetters, ColumnIndex and
' ParseLocation convert between zero-based indices and letter-plus-row addresses. The equality
' operators compare only position and span.
Option Explicit On
Imports System.Windows.Forms

Namespace Grid
	Friend Class TableCell
		'Class for a single GridCell, including size and formatting info for the cell

		'Private variables for the row and column (0-based) where this cell resides
		Private _column As Integer
		Private _row As Integer

		'Private variables for the number of columns and rows this cell spans, one for one; greater than
		'one is used in the case of a merged cell.
		Private _columnSpan As Integer
		Private _rowSpan As Integer


		Private _backColor As System.Drawing.Color
		Private _foreColor As System.Drawing.Color

		'Bounds of the cell in pixels
		Private _bounds As System.Drawing.Rectangle

		''' <summary>
		''' _value is what Draw renders and Describe writes second; _rawText is written first by
		''' Describe and chooses how Load converts the value; _renderedText is overwritten by each
		''' Draw call.
		''' </summary>
		Private _text As String
		Private _note As String
		Private _value As Object
		Private _rawText As String
		Private _renderedText As String
		Private _comment As String
		Private _tag As Object
		Private _isHidden As Boolean

		Private _font As System.Drawing.Font
		''' <summary>
		''' Alignment and LineAlignment are stored in this StringFormat rather than in fields of
		''' their own, so replacing Format also replaces both alignments.
		''' </summary>
		Private _format As StringFormat

		Private _parent As TableCell
		''' <summary>
		''' GetChild and SetChild forward to this cell, so it must be set before either is called.
		''' </summary>
		Private _childTable As TableCell

		'Default constructor creates a cell at position (-1;-1)
		Public Sub New(Optional ByVal row As Integer = -1, Optional ByVal column As Integer = -1, Optional ByVal rowSpan As Integer = 0, Optional ByVal columnSpan As Integer = 0)
			' Spans default to 0, not 1, so a cell built with defaults reports -1 from EndRow and
			' EndColumn, an empty Address and False from Overlaps until spans are set or Load
			' runs.
			Me._backColor = System.Drawing.Color.White
			Me._foreColor = System.Drawing.Color.Black
			Me._text = ""
			Me._font = New Font(Resources2.StringTable.GetString(20006), 11, FontStyle.Regular, GraphicsUnit.Point)
			Me._format = New StringFormat
			Me._row = row
			Me._column = column
			Me._rowSpan = rowSpan
			Me._columnSpan = columnSpan
			Me._isHidden = False
		End Sub

		'Copy constructor
		Public Sub New(ByVal source As TableCell)
			Me._backColor = System.Drawing.Color.White
			Me._foreColor = System.Drawing.Color.Black
			Me._text = ""
			Me._font = New Font(Resources2.StringTable.GetString(20108), 11, FontStyle.Regular, GraphicsUnit.Point)
			Me._format = New StringFormat
			' A null source is replaced by a default cell, so the copy then takes the default
			' position (-1,-1) and spans of 0.
			If source Is Nothing Then source = New TableCell()
			' The font and format just created are disposed because both fields are reassigned
			' from the source below.
			Me._font.Dispose()
			Me._format.Dispose()
			With source
				Me._row = .Row
				Me._column = .Column
				Me._rowSpan = .RowSpan
				Me._columnSpan = .ColumnSpan
				Me._isHidden = .IsHidden
				Me.Location = .Location
				Me.Size = .Size
				' The font is shared by reference with the source, while Format is cloned, so
				' changing alignment on the copy leaves the source unchanged. _childTable and
				' _renderedText are not copied.
				Me._font = .Font
				Me._foreColor = .ForeColor
				Me._backColor = .BackColor
				Me._value = .Value
				Me._note = .Note
				Me._text = .Text
				Me._comment = .Comment
				Me._parent = .Parent
				Me._format = CType(.Format.Clone(), StringFormat)
				Me._tag = .Tag
				Me._rawText = .RawText
			End With
		End Sub

		Public Sub Load(ByVal row As Integer, ByVal column As Integer, ByVal data As String)
			' Load always resets the position to the given row and column with spans of 1 and
			' clears bounds, whatever the data holds.
			Me._row = row
			Me._column = column
			Me._rowSpan = 1
			Me._columnSpan = 1
			Me._isHidden = False
			Me._bounds = New Rectangle
			Me._note = ""
			Me._value = ""

			' Empty data keeps Value as "" and falls through to the default formatting below.
			If data <> "" Then
				Dim parts As String() = Split(data, Reporting.Separators.CellPartSeparator)

				' The part count picks the layout: 2 parts are value and note (for example "x",
				' "y" gives Value "x" and Note "y"), 8 parts are the full form written by
				' Describe, and any other count keeps only the first part as Value.
				Select Case parts.Length
					Case 2
						Me._value = parts(0)
						Me._note = parts(1)

					Case 8
						Me._rawText = parts(0)
						' When the value part matches this string-table entry it is kept as text
						' and RawText is replaced by another entry, bypassing the typed conversion
						' below.
						If parts(1) = Resources2.StringTable.GetString(20142) Then
							Me._value = parts(1)
							Me._rawText = Resources2.StringTable.GetString(20158)
						Else
							' RawText selects the value's type: two entries convert numeric text
							' to Double, a third to Integer, and non-numeric text is kept as a
							' string.
							Select Case Me._rawText
								Case Resources2.StringTable.GetString(20174), Resources2.StringTable.GetString(20190)
									If IsNumeric(parts(1)) Then
										Me._value = Converters.ValueConverter.ToDouble(parts(1), 0)
									Else
										Me._value = parts(1)
									End If
								Case Resources2.StringTable.GetString(20206)
									If IsNumeric(parts(1)) Then
										Me._value = Converters.ValueConverter.ToInteger(parts(1), 0)
									Else
										Me._value = parts(1)
									End If
								Case Else
									Me._value = parts(1)
							End Select
						End If

						Me._note = parts(2)
						Me._font = Converters.ValueConverter.ToFont(parts(3))
						Me._foreColor = Converters.ValueConverter.ToColor(parts(4))
						Me._backColor = Converters.ValueConverter.ToColor(parts(5))
						' The alignment parts are read as integers; CInt throws on text that is
						' not numeric, and that exception is not caught here.
						Me.Alignment = CType(CInt(parts(6)), StringAlignment)
						Me.LineAlignment = CType(CInt(parts(7)), StringAlignment)
						' Returning here skips the default formatting below, so the parsed font,
						' colors and alignments survive.
						Return

					Case Else
						Me._value = parts(0)

				End Select
			End If

			' Reached for empty, two-part and other layouts; formatting is reset to defaults and
			' Comment is cleared.
			Me._comment = ""
			Me._font = Converters.ValueConverter.ToFont("")
			Me._foreColor = System.Drawing.Color.Black
			Me._backColor = System.Drawing.Color.White
			Me.Alignment = StringAlignment.Near
			Me.LineAlignment = StringAlignment.Near
		End Sub

		'Column is the column index this cell is located (0-based)
		Public Property Column() As Integer
			Get
				Return Me._column
			End Get
			Set(ByVal value As Integer)
				Me._column = value
			End Set
		End Property

		'Row is the row index this cell is located (0-based)
		Public Property Row() As Integer
			Get
				Return Me._row
			End Get
			Set(ByVal value As Integer)
				Me._row = value
			End Set
		End Property

		'Columns an Rows specifies the number of columns and rows the cell spans and should be 1 fore one for one

		Public Property ColumnSpan() As Integer
			Get
				Return Me._columnSpan
			End Get
			Set(ByVal value As Integer)
				Me._columnSpan = value
			End Set
		End Property

		Public Property RowSpan() As Integer
			Get
				Return Me._rowSpan
			End Get
			Set(ByVal value As Integer)
				Me._rowSpan = value
			End Set
		End Property

		Public ReadOnly Property EndRow() As Integer
			Get

				' The end is exclusive: row 2 with RowSpan 3 gives 5, one past the last covered
				' row 4. Unplaced cells or spans below 1 give -1.
				If Me._row < 0 Then Return -1
				If Me._rowSpan < 1 Then Return -1

				Return Me._row + Me._rowSpan

			End Get
		End Property

		Public ReadOnly Property EndColumn() As Integer
			Get

				If Me._column < 0 Then Return -1
				If Me._columnSpan < 1 Then Return -1

				Return Me._column + Me._columnSpan

			End Get
		End Property

		'Address of the cell using Excel A1 Notation
		Public ReadOnly Property Address() As String
			Get
				' Example: column 1, row 2, ColumnSpan 3, RowSpan 2 gives "B3", then a
				' string-table separator, then ColumnLetters(1 + 3 - 1 = 3) "D" and row 2 + 2 = 4,
				' so "D4".
				If Me._row < 0 Then Return ""
				If Me._column < 0 Then Return ""
				If Me._rowSpan < 1 Then Return ""
				If Me._columnSpan < 1 Then Return ""

				If Me._rowSpan = 1 And Me._columnSpan = 1 Then
					Return Me.ColumnLetters(Me._column) & CStr(Me._row + 1)
				End If

				Return Me.ColumnLetters(Me._column) & CStr(Me._row + 1) & Resources2.StringTable.GetString(20224) & Me.ColumnLetters(Me._column + Me._columnSpan - 1) & CStr(Me._row + Me._rowSpan)
			End Get
		End Property


		Public Property BackColor() As Color
			Get
				Return Me._backColor
			End Get
			Set(ByVal value As Color)
				Me._backColor = value
			End Set
		End Property

		Public Property ForeColor() As Color
			Get
				Return Me._foreColor
			End Get
			Set(ByVal value As Color)
				Me._foreColor = value
			End Set
		End Property

		Public Property Bounds() As Rectangle
			Get
				Return Me._bounds
			End Get
			Set(ByVal value As Rectangle)
				Me._bounds = value
			End Set
		End Property

		Public Property Location() As Point
			Get
				Return Me._bounds.Location
			End Get
			Set(ByVal value As Point)
				Me._bounds.Location = value
			End Set
		End Property

		Public Property Left() As Integer
			Get
				Return Me._bounds.Left
			End Get
			Set(ByVal value As Integer)
				' Only the position changes; width and height are kept, so Right moves along with
				' Left.
				Me._bounds.Location = New Point(value, Me._bounds.Top)
			End Set
		End Property

		Public Property Top() As Integer
			Get
				Return Me._bounds.Top
			End Get
			Set(ByVal value As Integer)
				Me._bounds.Location = New Point(Me._bounds.Left, value)
			End Set
		End Property

		Public ReadOnly Property Right() As Integer
			Get
				Return Me._bounds.Right
			End Get
		End Property

		Public ReadOnly Property Bottom() As Integer
			Get
				Return Me._bounds.Bottom
			End Get
		End Property

		Public Property Size() As Size
			Get
				Return Me._bounds.Size
			End Get
			Set(ByVal value As Size)
				Me._bounds.Size = value
			End Set
		End Property

		Public Property Width() As Integer
			Get
				Return Me._bounds.Width
			End Get
			Set(ByVal value As Integer)
				Me._bounds.Width = value
			End Set
		End Property

		Public Property Height() As Integer
			Get
				Return Me._bounds.Height
			End Get
			Set(ByVal value As Integer)
				Me._bounds.Height = value
			End Set
		End Property

		Friend Sub Draw(ByRef g As Graphics)

			' Nothing is drawn for an empty area or a Nothing value, and RenderedText keeps its
			' previous content in those cases.
			If Me._bounds.Width <= 0 Then Return
			If Me._bounds.Height <= 0 Then Return
			If Me._value Is Nothing Then Return
			Me._renderedText = CStr(Me.Value)
			' The brush is created per call and disposed by Using; the font and format belong to
			' the cell and are not disposed.
			Using brush As New SolidBrush(Me._foreColor)
				g.DrawString(Me._renderedText, Me._font, brush, Me._bounds, Me._format)
			End Using
		End Sub

		Public Property Text() As String
			Get
				Return Me._text
			End Get
			Set(ByVal value As String)
				Me._text = value
			End Set
		End Property

		Public Property Note() As String
			Get
				Return Me._note
			End Get
			Set(ByVal value As String)
				Me._note = value
			End Set
		End Property

		Public Property Value() As Object
			Get
				Return Me._value
			End Get
			Set(ByVal newValue As Object)
				Me._value = newValue
			End Set
		End Property

		Public Property RawText() As String
			Get
				Return Me._rawText
			End Get
			Set(ByVal value As String)
				Me._rawText = value
			End Set
		End Property

		Public Property RenderedText() As String
			Get
				Return Me._renderedText
			End Get
			Set(ByVal value As String)
				Me._renderedText = value
			End Set
		End Property

		Public Property Comment() As String
			Get
				Return Me._comment
			End Get
			Set(ByVal value As String)
				Me._comment = value
			End Set
		End Property

		Public Property Tag() As Object
			Get
				Return Me._tag
			End Get
			Set(ByVal value As Object)
				Me._tag = value
			End Set
		End Property

		Public Property IsHidden() As Boolean
			Get
				Return Me._isHidden
			End Get
			Set(ByVal value As Boolean)
				Me._isHidden = value
			End Set
		End Property

		Public Property Font() As Font
			Get
				Return Me._font
			End Get
			Set(ByVal value As Font)
				Me._font = value
			End Set
		End Property
		Public Property Bold() As Boolean
			Get
				Return Me._font.Bold
			End Get
			Set(ByVal value As Boolean)
				If Me._font.Bold = value Then Return
				' FontStyle is a bit set (Bold 1, Italic 2, Underline 4, Strikeout 8); the early
				' return above ensures the bit is added only when absent and subtracted only when
				' present. Example: an Italic font (2) set to Bold becomes 3. The same pattern is
				' used by the three setters below.
				Me._font = New Font(Me._font, Me._font.Style + CInt(IIf(Me._font.Bold, -1, 1)))
			End Set
		End Property

		Public Property Italic() As Boolean
			Get
				Return Me._font.Italic
			End Get
			Set(ByVal value As Boolean)
				If Me._font.Italic = value Then Return
				Me._font = New Font(Me._font, Me._font.Style + CInt(IIf(Me._font.Italic, -2, 2)))
			End Set
		End Property
		Public Property Underline() As Boolean
			Get
				Return Me._font.Underline
			End Get
			Set(ByVal value As Boolean)
				If Me._font.Underline = value Then Return
				Me._font = New Font(Me._font, Me._font.Style + CInt(IIf(Me._font.Underline, -4, 4)))
			End Set
		End Property
		Public Property Strikeout() As Boolean
			Get
				Return Me._font.Strikeout
			End Get
			Set(ByVal value As Boolean)
				If Me._font.Strikeout = value Then Return
				Me._font = New Font(Me._font, Me._font.Style + CInt(IIf(Me._font.Strikeout, -8, 8)))
			End Set
		End Property

		Public Property Format() As StringFormat
			Get
				Return Me._format
			End Get
			Set(ByVal value As StringFormat)
				Me._format = value
			End Set
		End Property

		Public Property Alignment() As StringAlignment
			Get
				Return Me._format.Alignment
			End Get
			Set(ByVal value As StringAlignment)
				Me._format.Alignment = value
			End Set
		End Property

		Public Property LineAlignment() As StringAlignment
			Get
				Return Me._format.LineAlignment
			End Get
			Set(ByVal value As StringAlignment)
				Me._format.LineAlignment = value
			End Set
		End Property

		Public ReadOnly Property HorizontalAlignment() As HorizontalAlignment
			Get
				' Any alignment outside the three listed values maps to Left.
				Select Case Me._format.Alignment
					Case StringAlignment.Near : Return HorizontalAlignment.Left
					Case StringAlignment.Center : Return HorizontalAlignment.Center
					Case StringAlignment.Far : Return HorizontalAlignment.Right
				End Select

				Return HorizontalAlignment.Left
			End Get
		End Property

		Public Property Parent() As TableCell
			Get
				Return Me._parent
			End Get
			Set(ByVal value As TableCell)
				Me._parent = value
			End Set
		End Property

		Public Function FindCell(ByVal name As String) As TableCell
			Dim location As Point
			Dim parts() As System.String
			Dim first As TableCell
			Dim second As TableCell

			' A name without the first string-table entry is treated as a single address;
			' ParseLocation returns (column, row), which is passed to GetChild as (x, y).
			If name = "" Then Return Nothing

			If Not name.Contains(Resources2.StringTable.GetString(20230)) Then
				location = Me.ParseLocation(name)
				If location.X >= 0 And location.Y >= 0 Then
					Return Me.GetChild(location.X, location.Y)
				End If
				Return Nothing
			End If

			' Names containing it are split on another entry; with exactly two halves, the second
			' is resolved only if the first is found, and the function then returns Nothing.
			parts = Split(name, Resources2.StringTable.GetString(20236))

			If parts.Length = 2 Then
				first = Me.FindCell(parts(0))
				If first IsNot Nothing Then
					second = Me.FindCell(parts(1))
				End If
			End If

			Return Nothing
		End Function

		Public Sub AddChild(ByVal name As String, ByVal cell As TableCell)
		End Sub

		Public Function GetChild(ByVal x As Integer, ByVal y As Integer) As TableCell
			Return Me._childTable.GetChild(x, y)
		End Function

		Public Sub SetChild(ByVal x As Integer, ByVal y As Integer, ByVal cell As TableCell)
			Me._childTable.SetChild(x, y, cell)
		End Sub

		Public Function Overlaps() As Boolean
			' Returns True exactly when the checks that make EndRow, EndColumn and Address
			' non-empty all pass; no other cell is compared.
			If Me._row < 0 Then Return False
			If Me._column < 0 Then Return False
			If Me._rowSpan < 1 Then Return False
			If Me._columnSpan < 1 Then Return False
			Return True
		End Function


		Public Overloads Shared Operator =(ByVal left As TableCell, ByVal right As TableCell) As Boolean
			' Is is used instead of = so that the null checks do not call this operator
			' recursively. Two Nothing cells are equal, and content, formatting and bounds never
			' affect the result.
			If left Is Nothing Then Return right Is Nothing
			If right Is Nothing Then Return False
			If left._row <> right._row Then Return False
			If left._column <> right._column Then Return False
			If left._rowSpan <> right._rowSpan Then Return False
			If left._columnSpan <> right._columnSpan Then Return False
			Return True
		End Operator
		Public Overloads Shared Operator <>(ByVal left As TableCell, ByVal right As TableCell) As Boolean
			Return Not left = right
		End Operator

		Public Function ColumnLetters(ByVal index As Integer) As String
			Dim number As Integer
			Dim remainder As Integer
			Dim letters As String
			' Letters form bijective base 26, where A is 0 and there is no zero digit, hence the
			' "- 1" after each division. Example: 27 gives remainder 1 ("B"), then 27 \ 26 - 1 = 0
			' gives "A", then -1 ends the loop, so "AB". Index 0 returns a string-table entry
			' instead.
			If index < 0 Then Return ""
			number = index
			letters = ""
			If number = 0 Then Return Resources2.StringTable.GetString(20242)
			Do While number >= 0
				remainder = number Mod 26

				letters = Chr(remainder + 65) & letters

				number = number \ 26 - 1
			Loop
			Return letters
		End Function

		Public Function ColumnIndex(ByVal name As String) As Integer
			Dim letter As String
			Dim length As Integer, total As Integer
			Dim upper As String
			Dim i As Integer
			Dim ch As Char

			' This reverses ColumnLetters: the last letter counts Asc - 65 (A = 0), and each
			' earlier letter counts (Asc - 64) times 26 to its distance from the end. Example:
			' "AB" gives B = 1 plus A = 1 × 26, so 27. Characters outside A to Z give other
			' numbers.
			If name = "" Then Return -1

			upper = name.ToUpper()
			total = 0
			length = upper.Length

			ch = upper.Chars(length - 1)
			letter = ch.ToString
			total += Asc(letter) - 65

			If length > 1 Then
				For i = length - 2 To 0 Step -1
					ch = upper.Chars(i)
					letter = ch.ToString

					' 26 ^ n is a Double, so CInt rounds the running total back to Integer.
					total = CInt(total + (Asc(letter) - 64) * 26 ^ (length - 1 - i))
				Next
			End If

			Return total
		End Function

#Region "ConvertLoc"
		Private Function ParseLocation(ByVal address As String) As Point
			Dim location As Point
			Dim columnPart As Object, rowPart As Object
			Dim i As Integer

			' (-1, -1) is the failure result; FindCell treats any negative coordinate as not
			' found. One-character addresses are rejected.
			location = New Point(-1, -1)

			If address = "" Then Return location
			If address.Length = 1 Then Return location

			address = address.ToUpper()
			columnPart = Nothing
			rowPart = Nothing

			For i = 0 To address.Length - 1
				' The first character that falls between two string-table bounds splits the
				' address; the text before it is the column part and the rest is the row part. A
				' match at index 0 fails because there is no column part.
				If Resources2.StringTable.GetString(20248) <= CStr(address.Chars(i)) And CStr(address.Chars(i)) <= Resources2.StringTable.GetString(20254) Then
					If i = 0 Then Return location
					columnPart = address.Substring(0, i)
					rowPart = address.Substring(i)
					If Not IsNumeric(rowPart) Then Return location
					Exit For
				End If
			Next

			' If no character matched, both parts are still Nothing and the address is rejected.
			If columnPart Is Nothing Or rowPart Is Nothing Then Return location
			' Rejects a row part that is numeric but not whole.
			If rowPart <> CInt(rowPart) Then Return location

			' Rows become zero-based. Example: column part "B" and row part "3" give Point(1, 2).
			rowPart -= 1
			location = New Point(Me.ColumnIndex(CStr(columnPart)), CInt(rowPart))
			columnPart = Nothing
			rowPart = Nothing

			Return location
		End Function

#End Region

#Region "Subs"
		''' <summary>
		''' Only the other cell's top-left position is tested, against this cell's inclusive range
		''' Row..Row+RowSpan-1 and Column..Column+ColumnSpan-1; its span is ignored. Example: a cell
		''' at row 2, column 1 with RowSpan 2 and ColumnSpan 3 contains (3, 3) but not (4, 1).
		''' </summary>
		Friend Function ContainsCell(ByVal cell As TableCell) As Boolean
			If cell Is Nothing Then
				Return False
			ElseIf Me.Row < 0 Then
				Return False
			ElseIf Me.Column < 0 Then
				Return False
			ElseIf cell.Row < Me.Row Then
				Return False
			ElseIf cell.Row > Me.Row + Me.RowSpan - 1 Then
				Return False
			ElseIf cell.Column < Me.Column Then
				Return False
			ElseIf cell.Column > Me.Column + Me.ColumnSpan - 1 Then
				Return False
			End If

			Return True
		End Function

		Public Function Describe() As String
			Try
				' The parts are written in the order Load's eight-part branch reads them; the
				' alignments are concatenated as their numeric enum values, which Load reads back
				' with CInt.
				Return Me._rawText & Reporting.Separators.CellPartSeparator & Me._value & Reporting.Separators.CellPartSeparator & Me._note & Reporting.Separators.CellPartSeparator & Converters.ValueConverter.FontToString(Me._font) & Reporting.Separators.CellPartSeparator & Converters.ValueConverter.ColorToString(Me._foreColor) & Reporting.Separators.CellPartSeparator & Converters.ValueConverter.ColorToString(Me._backColor) & Reporting.Separators.CellPartSeparator & Me.Alignment & Reporting.Separators.CellPartSeparator & Me.LineAlignment
			Catch ex As Exception
				' On any failure the error is logged and "" is returned, which Load treats as an
				' empty cell with default formatting.
				Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(20260), "")
				Return ""
			End Try
		End Function

#End Region

	End Class
End Namespace
