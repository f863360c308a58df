' Keeps one DataTable in the shared _dataTable field and reports figures about it and about the
' column widths held in _columnWidths. BuildTableColumns creates a fresh table with its schema,
' SetTable swaps in a table built elsewhere, and GetTable and CountRows read whichever table was
' stored last. The two group totals read only _columnWidths and never touch the table.
Namespace App.Grid
Partial Friend Class ReportPanel
    Inherits System.Windows.Forms.UserControl

    ''' <summary>
    ''' Declared WithEvents so that methods in this class can attach to the scroll bar's events
    ''' through Handles clauses.
    ''' </summary>
    Public WithEvents HScrollBar1 As System.Windows.Forms.HScrollBar

    ''' <summary>
    ''' Sums the first three entries of _columnWidths, so the array must hold at least three
    ''' elements or an IndexOutOfRangeException is raised. For widths 50, 60 and 70 the result is
    ''' 180.
    ''' </summary>
    Public Function GetFirstGroupTotal() As Integer
        Return _columnWidths(0) + _columnWidths(1) + _columnWidths(2)
    End Function

    ''' <summary>
    ''' Sums entries 3 and 4, so _columnWidths needs at least five elements. For widths 80 and 90
    ''' the result is 170. The sum is an Integer, so very large widths can overflow.
    ''' </summary>
    Public Function GetSecondGroupTotal() As Integer
        Return _columnWidths(3) + _columnWidths(4)
    End Function

    ''' <summary>
    ''' Returns the same table object held in the field, so changes the caller makes to it show up
    ''' here. Before BuildTableColumns or SetTable has run, the result can be Nothing.
    ''' </summary>
    Public Function GetTable() As DataTable
        Return _dataTable
    End Function

    ''' <summary>
    ''' Replaces the stored table without checking its columns or whether it is Nothing. A later
    ''' BuildTableColumns call discards it.
    ''' </summary>
    Public Sub SetTable(ByVal table As DataTable)
        _dataTable = table
    End Sub

    ''' <summary>
    ''' Always starts from a new empty table, so any rows or table set earlier are dropped. It then
    ''' adds 37 columns, each with a name and a data type looked up by key in the string table. The
    ''' column order set here fixes each column's index.
    ''' </summary>
    Friend Sub BuildTableColumns()
        _dataTable = New DataTable()
        ' Column names within one DataTable must be distinct, so two lookups that return the same
        ' name make Columns.Add throw a DuplicateNameException.
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82480), Type.GetType(Resources2.StringTable.GetString(82494)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82524), Type.GetType(Resources2.StringTable.GetString(82534)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82564), Type.GetType(Resources2.StringTable.GetString(82576)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82606), Type.GetType(Resources2.StringTable.GetString(82620)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82650), Type.GetType(Resources2.StringTable.GetString(82666)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82696), Type.GetType(Resources2.StringTable.GetString(82710)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82740), Type.GetType(Resources2.StringTable.GetString(82752)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82782), Type.GetType(Resources2.StringTable.GetString(82792)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82822), Type.GetType(Resources2.StringTable.GetString(82834)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82864), Type.GetType(Resources2.StringTable.GetString(82874)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82904), Type.GetType(Resources2.StringTable.GetString(82918)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82948), Type.GetType(Resources2.StringTable.GetString(82962)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(82992), Type.GetType(Resources2.StringTable.GetString(83000)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83030), Type.GetType(Resources2.StringTable.GetString(83042)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83072), Type.GetType(Resources2.StringTable.GetString(83086)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83116), Type.GetType(Resources2.StringTable.GetString(83128)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83158), Type.GetType(Resources2.StringTable.GetString(83168)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83198), Type.GetType(Resources2.StringTable.GetString(83210)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83240), Type.GetType(Resources2.StringTable.GetString(83254)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83284), Type.GetType(Resources2.StringTable.GetString(83296)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83326), Type.GetType(Resources2.StringTable.GetString(83336)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83366), Type.GetType(Resources2.StringTable.GetString(83378)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83408), Type.GetType(Resources2.StringTable.GetString(83420)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83450), Type.GetType(Resources2.StringTable.GetString(83460)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83490), Type.GetType(Resources2.StringTable.GetString(83510)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83538), Type.GetType(Resources2.StringTable.GetString(83554)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83582), Type.GetType(Resources2.StringTable.GetString(83600)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83630), Type.GetType(Resources2.StringTable.GetString(83644)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83674), Type.GetType(Resources2.StringTable.GetString(83690)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83720), Type.GetType(Resources2.StringTable.GetString(83734)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83764), Type.GetType(Resources2.StringTable.GetString(83778)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83808), Type.GetType(Resources2.StringTable.GetString(83818)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83848), Type.GetType(Resources2.StringTable.GetString(83864)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83894), Type.GetType(Resources2.StringTable.GetString(83920)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83950), Type.GetType(Resources2.StringTable.GetString(83964)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(83994), Type.GetType(Resources2.StringTable.GetString(84006)))
        _dataTable.Columns.Add(Resources2.StringTable.GetString(84036), Type.GetType(Resources2.StringTable.GetString(84056)))
    End Sub

    ''' <summary>
    ''' Treats a table that was never built or set as empty and returns 0 instead of failing.
    ''' Otherwise it returns the current row count.
    ''' </summary>
    Friend Function CountRows() As Integer
        If _dataTable Is Nothing Then
            Return 0
        End If
        Return _dataTable.Rows.Count
    End Function
End Class
End Namespace
