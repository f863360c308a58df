Imports Reporting

Namespace Catalogue
    ''' <summary>
    ''' One catalogue line: 11 fields joined by Separators.Separator. Field 1 is the item code (the
    ''' line's key), field 6 the price, field 7 the item's ConfigStore line; fields 0, 2-5, 9 and 10
    ''' are the node's Text1, Text3-Text6, Text8 and Text9.
    ''' </summary>
    Friend Class TextValue
        Private ReadOnly _fields(10) As String
        Private _config As ConfigStore

        ''' <summary>
        ''' Missing fields are "".
        ''' </summary>
        Public Sub New(ByVal text As String)
            Dim parts As String() = Split(text, Separators.Separator)
            For i As Integer = 0 To 10
                If i < parts.Length Then _fields(i) = parts(i) Else _fields(i) = ""
            Next
            _config = New ConfigStore(_fields(7))
        End Sub

        Public Sub New(ByVal f0 As String, ByVal f1 As String, ByVal f2 As String, ByVal f3 As String, ByVal f4 As String, ByVal f5 As String, ByVal f6 As String, ByVal f7 As String, ByVal f8 As String, ByVal f9 As String, ByVal f10 As String)
            Me.New(f0 & Separators.Separator & f1 & Separators.Separator & f2 & Separators.Separator & f3 & Separators.Separator & f4 & Separators.Separator & f5 & Separators.Separator & f6 & Separators.Separator & f7 & Separators.Separator & f8 & Separators.Separator & f9 & Separators.Separator & f10)
        End Sub

        ''' <summary>
        ''' The item code; "" marks a line that is no item.
        ''' </summary>
        Public Function GetKey() As String
            Return _fields(1)
        End Function

        Public Function GetValueText() As String
            Return _fields(6)
        End Function

        Public Sub SetValueText(ByVal text As String)
            _fields(6) = text
        End Sub

        ''' <summary>
        ''' Never Nothing: a line without settings gives an empty store.
        ''' </summary>
        Public Function GetConfig() As ConfigStore
            If _config Is Nothing Then _config = New ConfigStore("")
            Return _config
        End Function

        Public Sub SetConfig(ByVal config As ConfigStore)
            _config = config
        End Sub

        Public Function Serialize() As String
            _fields(7) = GetConfig().Serialize()
            Return String.Join(Separators.Separator, _fields)
        End Function

        ''' <summary>
        ''' A node built from the item's settings, with the line's fields and Number1 = quantity.
        ''' </summary>
        Public Function ToNode(ByVal quantity As Double) As App.Model.ModelNode
            Dim node As New App.Model.ModelNode(GetConfig().Serialize())
            node.SetText1(_fields(0))
            node.SetText2(_fields(1))
            node.SetText3(_fields(2))
            node.SetText4(_fields(3))
            node.SetText5(_fields(4))
            node.SetText6(_fields(5))
            node.SetNumber2(Converters.ValueConverter.ToDouble(_fields(6), 0))
            node.SetText8(_fields(9))
            node.SetText9(_fields(10))
            node.SetNumber1(quantity)
            Return node
        End Function
    End Class
End Namespace
