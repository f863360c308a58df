Namespace SheetImport
    ''' <summary>
    ''' The layout of a recognised sheet: its title ("" when no layout was recognised), the 1-based
    ''' sheet row of the first line to read, and the column letters of the fields ("" or the
    ''' column's own sentinel when absent). Built by WorkbookImporter's layout checks.
    ''' </summary>
    Friend Class SheetRecord
        Public Property Title As String
        Public Property StartRow As Integer
        Public Property Column1 As String
        Public Property Column2 As String
        Public Property Column3 As String
        Public Property Column4 As String
        Public Property Column5 As String
        Public Property Column6 As String
        Public Property Column7 As String
        Public Property Column8 As String
        Public Property Column9 As String
        Public Property Column10 As String
        Public Property Column11 As String
        Public Property Column12 As String
        Public Property Column14 As String
        Public Property Column15 As String
        Public Property Column16 As String
        Public Property Column17 As String

        ' The second and third texts, column13 and the last three arguments are not read anywhere.
        Public Sub New(title As String, text2 As String, text3 As String, startRow As Integer,
                       column1 As String, column2 As String, column3 As String, column4 As String, column5 As String,
                       column6 As String, column7 As String, column8 As String, column9 As String, column10 As String,
                       column11 As String, column12 As String, column13 As String, column14 As String, column15 As String,
                       column16 As String, column17 As String, text22 As String, flag23 As Boolean, number24 As Integer)
            Me.Title = title
            Me.StartRow = startRow
            Me.Column1 = column1
            Me.Column2 = column2
            Me.Column3 = column3
            Me.Column4 = column4
            Me.Column5 = column5
            Me.Column6 = column6
            Me.Column7 = column7
            Me.Column8 = column8
            Me.Column9 = column9
            Me.Column10 = column10
            Me.Column11 = column11
            Me.Column12 = column12
            Me.Column14 = column14
            Me.Column15 = column15
            Me.Column16 = column16
            Me.Column17 = column17
        End Sub
    End Class
End Namespace
