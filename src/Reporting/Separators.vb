Namespace Reporting
    ''' <summary>
    ''' The program's shared constants and settings: separators of the stored texts, the fonts,
    ''' text formats and cursors of the grid and the printout, column ids, flags and the grid
    ''' row builder.
    ''' </summary>
    Public Module Separators

        ' Separators. Each is a different control character that no user types, so none can occur
        ' inside a field, and texts joined with one can be nested inside texts joined with another.
        ''' <summary>Between the fields of a line, record or list.</summary>
        Public Const Separator As String = ChrW(1)
        ''' <summary>Between the rows of an imported table.</summary>
        Public Const RecordSeparator As String = ChrW(2)
        ''' <summary>Between the parts of a described table cell (stored inside Separator lines).</summary>
        Public Const CellPartSeparator As String = ChrW(3)
        ''' <summary>Between the lines inside a section of a settings file.</summary>
        Public Const ItemSeparator As String = ChrW(4)
        ''' <summary>Between the records of an entry index.</summary>
        Public Const EntrySeparator As String = ChrW(5)
        ' The saved-table format: header | payload, settings | sections, section, key-value pair,
        ' key | value.
        Public Const TableHeaderSeparator As String = ChrW(6)
        Public Const TableSettingsSeparator As String = ChrW(7)
        Public Const TableSectionSeparator As String = ChrW(14)
        Public Const TablePairSeparator As String = ChrW(15)
        Public Const TableKeyValueSeparator As String = ChrW(16)
        ''' <summary>Fixed first part of the saved-table file key.</summary>
        Public Const TableKeyPrefix As String = "TableKey"

        ' Decimals of the grid's number columns (passed to ValueConverter.NumberToString).
        Public Const RangeDecimals As Integer = 2
        Public Const GroupDecimals As Integer = 2
        Public Const SummaryDecimals As Integer = 0
        Public Const TailDecimals As Integer = 2

        ' Ids of the searchable grid columns, by their letter.
        Public Const ColumnA As Integer = 0
        Public Const ColumnB As Integer = 1
        Public Const ColumnC As Integer = 2
        Public Const ColumnD As Integer = 3
        Public Const ColumnE As Integer = 4
        Public Const ColumnN As Integer = 13
        Public Const ColumnO As Integer = 14
        Public Const ColumnP As Integer = 15
        Public Const ColumnQ As Integer = 16

        ''' <summary>Path of the current document, printed by the header and footer codes.</summary>
        Public DocumentPath As String = ""
        ''' <summary>When False the grid builds no key map and does not scroll.</summary>
        Public IsActive As Boolean = True
        ''' <summary>Whether the print preview shows the margin guides.</summary>
        Public ShowMarginGrids As Boolean = False
        ''' <summary>Whether the printer's hard-margin offsets are added to the margins.</summary>
        Public ApplyOffset As Boolean = False
        ''' <summary>Whether the guides of the print preview can be dragged.</summary>
        Public CanDragGuides As Boolean = True

        ''' <summary>Culture for reading workbooks.</summary>
        Public ReadOnly Property Culture As Globalization.CultureInfo
            Get
                Return Globalization.CultureInfo.CurrentCulture
            End Get
        End Property

        ' Fonts.
        Public ReadOnly TitleFont As New Font("Times New Roman", 14, FontStyle.Bold)
        Public ReadOnly SubtitleFont As New Font("Times New Roman", 12, FontStyle.Bold Or FontStyle.Italic)
        ''' <summary>Label font of the grid's typed rows.</summary>
        Public ReadOnly LabelFont As New Font("Microsoft Sans Serif", 8.25F, FontStyle.Italic)
        ''' <summary>Page header and footer font.</summary>
        Public ReadOnly HeaderFooterFont As New Font("Times New Roman", 10)
        ''' <summary>Group heading font.</summary>
        Public ReadOnly HeaderFont As New Font("Times New Roman", 10, FontStyle.Bold)

        ' Text formats.
        ''' <summary>Grid text: left, top.</summary>
        Public ReadOnly TopLeftFormat As StringFormat = MakeFormat(StringAlignment.Near, StringAlignment.Near)
        ''' <summary>Grid numbers: right, top.</summary>
        Public ReadOnly TopRightFormat As StringFormat = MakeFormat(StringAlignment.Far, StringAlignment.Near)
        ''' <summary>Left, middle.</summary>
        Public ReadOnly MiddleLeftFormat As StringFormat = MakeFormat(StringAlignment.Near, StringAlignment.Center)
        ''' <summary>Centre, middle.</summary>
        Public ReadOnly MiddleCenterFormat As StringFormat = MakeFormat(StringAlignment.Center, StringAlignment.Center)
        ''' <summary>Right, middle.</summary>
        Public ReadOnly MiddleRightFormat As StringFormat = MakeFormat(StringAlignment.Far, StringAlignment.Center)
        ''' <summary>Row numbers: centre, middle, one line.</summary>
        Public ReadOnly RowNumberFormat As StringFormat = MakeFormat(StringAlignment.Center, StringAlignment.Center, StringFormatFlags.NoWrap)
        Public ReadOnly CENTER_ALIGNED As StringFormat = MakeFormat(StringAlignment.Center, StringAlignment.Center)
        ''' <summary>Group heading text: centre, middle.</summary>
        Public ReadOnly TextFormat As StringFormat = MakeFormat(StringAlignment.Center, StringAlignment.Center)

        Private Function MakeFormat(ByVal alignment As StringAlignment, ByVal lineAlignment As StringAlignment, Optional ByVal flags As StringFormatFlags = 0) As StringFormat
            Dim result As New StringFormat(flags)
            result.Alignment = alignment
            result.LineAlignment = lineAlignment
            Return result
        End Function

        ' Cursors (read when used, so that loading this module needs no display).
        ''' <summary>Over a column border of the grid header.</summary>
        Public ReadOnly Property SplitCursor As Cursor
            Get
                Return Cursors.VSplit
            End Get
        End Property
        ''' <summary>Elsewhere in the grid header.</summary>
        Public ReadOnly Property HeaderCursor As Cursor
            Get
                Return Cursors.Hand
            End Get
        End Property
        ''' <summary>Over the grid cells.</summary>
        Public ReadOnly Property NormalCursor As Cursor
            Get
                Return Cursors.Default
            End Get
        End Property
        ''' <summary>Over the print preview picture.</summary>
        Public ReadOnly Property PreviewCursor As Cursor
            Get
                Return Cursors.Default
            End Get
        End Property

        ''' <summary>Whether the point lies in the rectangle (hit test of a print guide).</summary>
        Public Function HitTest(ByVal pt As Point, ByVal rect As Rectangle) As Boolean
            Return rect.Contains(pt)
        End Function

        ''' <summary>
        ''' The item array of one grid row, in column order: 24 display values, the row number,
        ''' 0, and 11 further texts (the 36th is the row kind).
        ''' </summary>
        Public Function CreateRow(ByVal a1 As String, ByVal a2 As String, ByVal a3 As String, ByVal a4 As String, ByVal a5 As String, ByVal a6 As String, ByVal a7 As String, ByVal a8 As String, ByVal a9 As String, ByVal a10 As String, ByVal a11 As String, ByVal a12 As String, ByVal a13 As String, ByVal a14 As String, ByVal a15 As String, ByVal a16 As String, ByVal a17 As String, ByVal a18 As String, ByVal a19 As String, ByVal a20 As String, ByVal a21 As String, ByVal a22 As String, ByVal a23 As String, ByVal a24 As String, ByVal rowNo As Integer, ByVal zero As Integer, ByVal a27 As String, ByVal a28 As String, ByVal a29 As String, ByVal a30 As String, ByVal a31 As String, ByVal a32 As String, ByVal a33 As String, ByVal a34 As String, ByVal a35 As String, ByVal a36 As String, ByVal a37 As String) As Object()
            Return New Object() {a1, a2, a3, a4, a5, a6, a7, a8, a9, a10, a11, a12, a13, a14, a15, a16, a17, a18, a19, a20, a21, a22, a23, a24, rowNo, zero, a27, a28, a29, a30, a31, a32, a33, a34, a35, a36, a37}
        End Function

        ''' <summary>
        ''' The unit-price catalogue ReportPanel.CheckAgainstCatalogue checks rows against: code -> fields joined
        ''' by Separator. A Hashtable, so a missing code reads as Nothing. Nothing fills it in the
        ''' program, so it starts empty.
        ''' </summary>
        Public Entries As New Hashtable

        ''' <summary>
        ''' The built-in default catalogue the templates fall back to: DefaultValues holds catalogue
        ''' lines by item code (as a template's Cache), DefaultFiles composition lists by list key (as
        ''' a template's Values). Nothing fills them in the program, so they start empty.
        ''' </summary>
        Friend NotInheritable Class Defaults
            Friend Shared ReadOnly DefaultValues As New Hashtable
            Friend Shared ReadOnly DefaultFiles As New Hashtable

            ''' <summary>The catalogue item of that code, or Nothing.</summary>
            Friend Shared Function FindItem(ByVal name As String) As Catalogue.TextValue
                Dim text As String = Convert.ToString(DefaultValues(name))
                If text = "" Then Return Nothing
                Dim item As New Catalogue.TextValue(text)
                If item.GetKey() = "" Then Return Nothing
                Return item
            End Function

            ''' <summary>
            ''' A node of the catalogue item of that code with Number1 = amount under parent, or
            ''' Nothing. flag and section are taken as the one caller passes them: no use of them
            ''' can be worked out from it, and the catalogue holds no templates.
            ''' </summary>
            Friend Shared Function CreateItem(ByVal code As String, ByVal flag As Boolean, ByVal amount As Double, ByVal parent As App.Model.ModelNode, ByVal section As String) As App.Model.ModelNode
                Dim item As Catalogue.TextValue = FindItem(code)
                If item Is Nothing Then Return Nothing
                Dim node As App.Model.ModelNode = item.ToNode(amount)
                node.SetParent(parent)
                Return node
            End Function
        End Class

        Private _bangDonGiaProvinceName As Dictionary(Of String, String)

        ''' <summary>
        ''' The province price tables the price-list dialog offers: table key (the download address
        ''' piece and folder name) -> province name. Read once from Data\BangDonGia_ProvinceName.txt,
        ''' which ships with the program: one table a line, key and name separated by a tab.
        ''' </summary>
        Public ReadOnly Property BangDonGia_ProvinceName As Dictionary(Of String, String)
            Get
                If _bangDonGiaProvinceName Is Nothing Then
                    Dim table As New Dictionary(Of String, String)
                    For Each line As String In IO.File.ReadAllLines(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "Data", "BangDonGia_ProvinceName.txt"), Text.Encoding.UTF8)
                        Dim fields() As String = line.Split(ControlChars.Tab)
                        If fields.Length = 2 Then table(fields(0)) = fields(1)
                    Next
                    _bangDonGiaProvinceName = table
                End If
                Return _bangDonGiaProvinceName
            End Get
        End Property

    End Module
End Namespace
