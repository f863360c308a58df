Namespace SheetUtils
    ''' <summary>Sheet column letters and the formula evaluator of the text cells.</summary>
    Public Module ColumnNames2

        ''' <summary>
        ''' Letters of a zero-based column index (bijective base 26): 0 gives "A", 25 "Z", 26
        ''' "AA", 27 "AB". A negative index (no column) gives "".
        ''' </summary>
        Public Function ToColumnName(ByVal index As Integer) As String
            Dim letters As String = ""
            Dim number As Integer = index
            Do While number >= 0
                letters = ChrW(AscW("A"c) + number Mod 26) & letters
                number = number \ 26 - 1
            Loop
            Return letters
        End Function

        ''' <summary>
        ''' Evaluates an arithmetic formula text, such as "2*(3+4.5)", with the framework's
        ''' expression engine (DataTable.Compute, "." as decimal mark). Gives the value as a
        ''' boxed Double, or Nothing when the text is not a formula with a finite numeric result.
        ''' allowOverwrite is not used by the evaluation.
        ''' </summary>
        Public Function Evaluate(ByVal expr As String, ByVal allowOverwrite As Boolean) As Object
            If expr Is Nothing OrElse expr.Trim() = "" Then Return Nothing
            Try
                Dim result As Object
                Using table As New DataTable()
                    table.Locale = Globalization.CultureInfo.InvariantCulture
                    result = table.Compute(expr, "")
                End Using
                If result Is Nothing OrElse TypeOf result Is DBNull Then Return Nothing
                If TypeOf result Is String OrElse TypeOf result Is Boolean OrElse TypeOf result Is Date OrElse TypeOf result Is Char Then Return Nothing
                Dim number As Double = Convert.ToDouble(result, Globalization.CultureInfo.InvariantCulture)
                If Double.IsNaN(number) OrElse Double.IsInfinity(number) Then Return Nothing
                Return number
            Catch ex As Exception
                Return Nothing
            End Try
        End Function

    End Module
End Namespace
