' Lets the user pick one sheet of a SpreadsheetGear workbook from a combo box in a dialog. Setting
' a workbook view fills the combo with every sheet name. It also preselects a sheet whose name,
' wrapped in two resource strings, appears in the filter text. The filter is read only during that
' fill, so callers must set it before the workbook. OK and Cancel only set the dialog result, and
' the caller then reads the chosen index or name.
Imports SpreadsheetGear.Windows.Forms
Imports SpreadsheetGear
Namespace SheetSelector
Friend Class SheetSelectionForm
    Inherits System.Windows.Forms.Form

    Public Sub New()

        ' This call is required by the designer.
        InitializeComponent()

        ' Add any initialization after the InitializeComponent() call.
    End Sub

    Private _ThamDinhExcelWB As WorkbookView

    Public Function GetWorkbook() As WorkbookView
        Return Me._ThamDinhExcelWB
    End Function

    Public Sub SetWorkbook(ByVal value As WorkbookView)
        Me._ThamDinhExcelWB = value
        ' Refills the list at once, so a later filter change has no effect until the workbook is
        ' set again.
        Call setsheetTinh()
    End Sub

    Private _ChoPhep_Sheet_TinhTD As String = Resources2.StringTable.GetString(29306)

    Public Function GetSheetFilter() As String
        Return _ChoPhep_Sheet_TinhTD
    End Function

    Public Sub SetSheetFilter(ByVal value As String)
        _ChoPhep_Sheet_TinhTD = value
    End Sub

    Public Function GetSelectedSheetIndex() As Integer
        Return cb_TenSheet.SelectedIndex
    End Function

    Public Sub SetSelectedSheetIndex(ByVal value As Integer)
        cb_TenSheet.SelectedIndex = value
    End Sub

    Public Function GetSelectedSheetName() As String
        Dim selectedIndex As Integer
        Dim SheetName As String

        selectedIndex = cb_TenSheet.SelectedIndex

        ' With no selection this returns an empty string rather than failing.
        If selectedIndex < 0 Then
            SheetName = ""
        Else
            SheetName = CStr(cb_TenSheet.Items(selectedIndex))
        End If

        Return SheetName
    End Function

    Public Sub SetSelectedSheetName(ByVal value As String)
        cb_TenSheet.Text = value
    End Sub

    'Liet ke cac sheet tinh tham dinh
    Private Sub setsheetTinh()
        Try
            Dim i As Integer
            cb_TenSheet.Items.Clear()
            If _ThamDinhExcelWB Is Nothing Then Exit Sub
            ' The workbook lock is held while the sheets are read, and it is released on both the
            ' normal and the error path.
            _ThamDinhExcelWB.GetLock()

            ' Staying at -1 leaves nothing selected when no sheet matches the filter.
            i = -1

            With _ThamDinhExcelWB.ActiveWorkbook
                For j As Integer = 0 To .Sheets.Count - 1
                    cb_TenSheet.Items.Add(.Sheets(j).Name)

                    ' A later match overwrites an earlier one, so if sheets 0 and 2 both match,
                    ' index 2 is selected.
                    If _ChoPhep_Sheet_TinhTD.Contains(Resources2.StringTable.GetString(29572) & .Sheets(j).Name & Resources2.StringTable.GetString(29578)) Then i = j
                Next

            End With

            _ThamDinhExcelWB.ReleaseLock()
            cb_TenSheet.SelectedIndex = i
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(29584), "")
            If _ThamDinhExcelWB IsNot Nothing Then _ThamDinhExcelWB.ReleaseLock()
        End Try

    End Sub

    Private Sub cmd_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_OK.Click
        DialogResult = System.Windows.Forms.DialogResult.OK

    End Sub

    Private Sub cmd_Cancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_Cancel.Click
        DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
End Class
End Namespace
