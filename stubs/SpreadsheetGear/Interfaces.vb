' Stands in for the interfaces of SpreadsheetGear (a commercial spreadsheet component that no
' package registry here serves): only the members the program calls. Indexes are zero-based and
' addresses are A1 text, as the callers expect. Factory.vb hands the reading to NPOI.
Namespace SpreadsheetGear

    Public Enum ReferenceStyle
        A1
        R1C1
    End Enum

    Public Interface IWorkbook
        ReadOnly Property Sheets As ISheets
        ReadOnly Property Worksheets As IWorksheets
        ReadOnly Property Names As INames
    End Interface

    Public Interface ISheets
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(index As Integer) As ISheet
    End Interface

    Public Interface IWorksheets
        ReadOnly Property Count As Integer
        Default ReadOnly Property Item(index As Integer) As IWorksheet
    End Interface

    Public Interface ISheet
        ReadOnly Property Name As String
    End Interface

    Public Interface IWorksheet
        Inherits ISheet
        ReadOnly Property Cells As IRange
        ReadOnly Property UsedRange As IRange
    End Interface

    Public Interface IRange
        Default ReadOnly Property Item(address As String) As IRange
        Default ReadOnly Property Item(row As Integer, column As Integer) As IRange
        ReadOnly Property Value As Object
        ReadOnly Property Text As String
        ReadOnly Property Font As IFont
        ReadOnly Property Row As Integer
        ReadOnly Property Column As Integer
        ReadOnly Property RowCount As Integer
        ReadOnly Property ColumnCount As Integer
    End Interface

    Public Interface IFont
        ReadOnly Property Name As String
    End Interface

    Public Interface INames
        Default ReadOnly Property Item(name As String) As IName
        Function Add(name As String, refersTo As String, referenceStyle As ReferenceStyle) As IName
    End Interface

    Public Interface IName
        ReadOnly Property Name As String
        Sub Delete()
    End Interface

End Namespace
