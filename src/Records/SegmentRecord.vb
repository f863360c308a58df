Imports Reporting

Namespace Records
''' <summary>
''' Holds ten text fields. SegmentN accessors follow the constructor order: Segment1 is maSo and
''' Segment10 is expressionCMd.
''' </summary>
Friend Class SegmentRecord

    ''' <summary>
    ''' Each of the ten fields has a matching constructor parameter. The same order is used by
    ''' ComposeText, by the text constructor's split and by the Segment1 to Segment10 accessors.
    ''' </summary>
    Private _maso As String
    Private _ten As String
    Private _cell As String
    Private _trangTinh As String
    Private _sheetName As String
    Private _dongTinh As String
    Private _cotGiaTri As String
    Private _dongGiaTri As String
    Private _giaTriCell As String
    Private _expressionCMd As String

    Public Sub New(ByVal maSo As String, ByVal ten As String, ByVal cell As String, ByVal trangTinh As String, ByVal sheetName As String, _
                   ByVal dongTinh As String, ByVal cotGiaTri As String, ByVal dongGiaTri As String, ByVal giaTriCell As String, ByVal expressionCMd As String)

        ' Clear empties every field through the setters, but each field is assigned again just
        ' below. The record therefore holds the arguments exactly as passed, and a Nothing
        ' argument stays Nothing.
        Clear()
        _maso = maSo
        _ten = ten
        _cell = cell

        _trangTinh = trangTinh
        _sheetName = sheetName
        _dongTinh = dongTinh
        _cotGiaTri = cotGiaTri
        _dongGiaTri = dongGiaTri
        _giaTriCell = giaTriCell
        _expressionCMd = expressionCMd
    End Sub

    ''' <summary>
    ''' The inverse of ComposeText: the text split on the separator, missing fields "".
    ''' </summary>
    Public Sub New(ByVal text As String)
        ' Chaining to the ten-field constructor with empty strings sets up every field before the
        ' text is parsed.
        Me.New("", "", "", "", "", "", "", "", "", "")
        ' Splitting "" gives a single empty part, so an empty text yields ten empty fields.
        Dim parts As String() = Split(text, Separators.Separator)
        ' ReDim Preserve to upper bound 9 does two things. It pads short input with Nothing and
        ' drops every part after the tenth. For example, "A" & Separator & "B" gives {"A", "B"},
        ' padded to ten, so fields 3 to 10 come out empty. Twelve parts would lose the last two.
        ReDim Preserve parts(9)
        For i As Integer = 0 To 9
            ' The padded slots are Nothing; replacing them with "" makes every field read back as
            ' text.
            If parts(i) Is Nothing Then parts(i) = ""
        Next
        _maso = parts(0)
        _ten = parts(1)
        _cell = parts(2)
        _trangTinh = parts(3)
        _sheetName = parts(4)
        _dongTinh = parts(5)
        _cotGiaTri = parts(6)
        _dongGiaTri = parts(7)
        _giaTriCell = parts(8)
        _expressionCMd = parts(9)
    End Sub

    Private Sub Clear()
        SetSegment1("")
        SetSegment2("")
        SetSegment3("")
        SetSegment4("")
        SetSegment5("")
        SetSegment6("")
        SetSegment7("")
        SetSegment8("")
        SetSegment9("")
        SetSegment10("")
    End Sub

    ''' <summary>
    ''' Joins all ten fields in constructor order with nine separators. Empty fields still keep
    ''' their separators. A field that itself contains the separator makes the line split into more
    ''' than ten parts.
    ''' </summary>
    Public Function ComposeText() As String
        Dim s As String
        ' Ten empty fields compose to nine separators alone. Parsing that text with the text
        ' constructor gives ten empty fields again. A field set to Nothing is joined as empty
        ' text, because & treats Nothing as "".
        s = _maso & Separators.Separator & _ten & Separators.Separator & _cell & Separators.Separator & _trangTinh & Separators.Separator & _
            _sheetName & Separators.Separator & _dongTinh & Separators.Separator & _cotGiaTri & Separators.Separator & _
            _dongGiaTri & Separators.Separator & _giaTriCell & Separators.Separator & _expressionCMd
        Return s
    End Function

    ''' <summary>
    ''' Returns eight values. It leaves out _maso, _ten and _cotGiaTri, and places index at position
    ''' 5, between _dongGiaTri and _giaTriCell.
    ''' </summary>
    Public Function ToValues(Optional ByVal index As Integer = 0) As Object()
        ' A new array is built on each call, so a caller may change its items without changing the
        ' record. Position 5 holds index as an Integer, not as text.
        Dim values As Object() = New Object() {_cell, _trangTinh, _sheetName, _dongTinh, _dongGiaTri, index, _giaTriCell, _expressionCMd}
        Return values
    End Function

    Public Function GetSegment1() As String
        Return _maso
    End Function

    ''' <summary>
    ''' Setters store the value as given, with no check, so Nothing is accepted here as in the
    ''' ten-field constructor.
    ''' </summary>
    Public Sub SetSegment1(ByVal value As String)
        _maso = value
    End Sub

    Public Function GetSegment2() As String
        Return _ten
    End Function

    Public Sub SetSegment2(ByVal value As String)
        _ten = value
    End Sub

    Public Function GetSegment3() As String
        Return _cell
    End Function

    Public Sub SetSegment3(ByVal value As String)
        _cell = value
    End Sub

    Public Function GetSegment4() As String
        Return _trangTinh
    End Function

    Public Sub SetSegment4(ByVal value As String)
        _trangTinh = value
    End Sub

    Public Function GetSegment5() As String
        Return _sheetName
    End Function

    Public Sub SetSegment5(ByVal value As String)
        _sheetName = value
    End Sub

    Public Function GetSegment6() As String
        Return _dongTinh
    End Function

    Public Sub SetSegment6(ByVal value As String)
        _dongTinh = value
    End Sub

    Public Function GetSegment7() As String
        Return _cotGiaTri
    End Function

    Public Sub SetSegment7(ByVal value As String)
        _cotGiaTri = value
    End Sub

    Public Function GetSegment8() As String
        Return _dongGiaTri
    End Function

    Public Sub SetSegment8(ByVal value As String)
        _dongGiaTri = value
    End Sub

    Public Function GetSegment9() As String
        Return _giaTriCell
    End Function

    Public Sub SetSegment9(ByVal value As String)
        _giaTriCell = value
    End Sub

    Public Function GetSegment10() As String
        Return _expressionCMd
    End Function

    Public Sub SetSegment10(ByVal value As String)
        _expressionCMd = value
    End Sub

End Class
End Namespace
