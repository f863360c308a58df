' Mirrors grid cell changes into the formula bar by showing the address and the cell's row value,
' and forwards the bar's two search events to the grid's FindDown and FindUp.
Namespace Formulas
Friend Class FormulaPanel

    Private Sub GridTL1_CellChanged(ByVal address As String, ByVal row As DataRow, ByVal sourceCell As Grid.TableCell) Handles GridTL1.CellChanged
        Try
            UFormulaBar1.SetAddressText(address)
            Dim formulaText As String
            formulaText = ""
            Dim cell As Grid.TableCell = New Grid.TableCell(-1, -1, 0, 0)
            ' A null row still updates the address but clears the formula text.
            If row Is Nothing Then
                UFormulaBar1.SetFormulaText(formulaText)
                Return
            End If
            formulaText = Converters.ValueConverter.ToText(row.Item(sourceCell.Column()), "")
            ' Loading the raw text into a scratch cell makes the bar show that cell's Value, not
            ' the stored text.
            cell.Load(1, 1, formulaText)
            formulaText = CStr(cell.Value())
            UFormulaBar1.SetFormulaText(formulaText)
        Catch ex As Exception
            ' Errors are logged, not rethrown, so none escape into the grid's CellChanged event.
            Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(92632), "")
        End Try
    End Sub

    Private Sub UFormulaBar1_SearchRequested(ByVal text As String) Handles UFormulaBar1.SearchRequested
        GridTL1.FindDown(text)
    End Sub

    ''' <summary>
    ''' The two bar events map to opposite grid calls: SearchRequested goes to FindDown and this one
    ''' to FindUp.
    ''' </summary>
    Private Sub UFormulaBar1_FindRequested(ByVal Value As String) Handles UFormulaBar1.FindRequested
        GridTL1.FindUp(Value)
    End Sub
End Class
End Namespace
