Namespace Catalogue
    ''' <summary>
    ''' A store of string keys and string values that turns into one line of text (Serialize) and is
    ''' rebuilt from it (New(text)). The line is kept inside a field of a catalogue line, so it
    ''' holds only ASCII letters, digits, "%", "&amp;" and "=": pairs are joined by "&amp;", key and value
    ''' by "=", and every other character of a key or value is written as "%" and four hex digits.
    ''' </summary>
    Friend Class ConfigStore
        Private ReadOnly _values As New Hashtable

        ''' <summary>
        ''' "" gives an empty store; any other text is a Serialize() line.
        ''' </summary>
        Public Sub New(ByVal text As String)
            If text = "" Then Return
            For Each pair As String In Split(text, "&")
                Dim parts As String() = Split(pair, "=")
                If parts.Length = 2 Then _values(Unescape(parts(0))) = Unescape(parts(1))
            Next
        End Sub

        ''' <summary>
        ''' One pair per table entry: the key as text, and a SegmentRecord value as its
        ''' ComposeText, any other value as text.
        ''' </summary>
        Public Sub New(ByVal table As Hashtable, ByVal flag As Boolean)
            If table Is Nothing Then Return
            For Each entry As DictionaryEntry In table
                If TypeOf entry.Value Is Records.SegmentRecord Then
                    _values(CStr(entry.Key)) = DirectCast(entry.Value, Records.SegmentRecord).ComposeText()
                Else
                    _values(CStr(entry.Key)) = Convert.ToString(entry.Value)
                End If
            Next
        End Sub

        ''' <summary>
        ''' The stored value, or defaultValue when the key is missing or its value is empty.
        ''' </summary>
        Public Function GetValue(ByVal key As String, ByVal defaultValue As String, ByVal flag As Boolean) As String
            Dim value As String = CStr(_values(key))
            If value = "" Then Return defaultValue
            Return value
        End Function

        ''' <summary>
        ''' Sets the value, adding the key when it is missing.
        ''' </summary>
        Public Sub SetValue(ByVal key As String, ByVal defaultValue As String, ByVal flag As Boolean, ByVal value As String)
            _values(key) = value
        End Sub

        Public Function HasKey(ByVal key As String) As Boolean
            Return _values.ContainsKey(key)
        End Function

        Public Sub AddValue(ByVal key As String, ByVal value As String)
            _values(key) = value
        End Sub

        ''' <summary>
        ''' Number of keys.
        ''' </summary>
        Public Function Count() As Integer
            Return _values.Count
        End Function

        ''' <summary>
        ''' The store as one line, keys in sorted order; New(Serialize()) gives an equal store.
        ''' </summary>
        Public Function Serialize() As String
            Dim keys(_values.Count - 1) As String
            _values.Keys.CopyTo(keys, 0)
            Array.Sort(keys, StringComparer.Ordinal)
            Dim text As New System.Text.StringBuilder
            For i As Integer = 0 To keys.Length - 1
                If i > 0 Then text.Append("&")
                text.Append(Escape(keys(i))).Append("=").Append(Escape(CStr(_values(keys(i)))))
            Next
            Return text.ToString()
        End Function

        Private Shared Function Escape(ByVal text As String) As String
            Dim result As New System.Text.StringBuilder
            For Each c As Char In text
                If (c >= "0"c And c <= "9"c) Or (c >= "A"c And c <= "Z"c) Or (c >= "a"c And c <= "z"c) Then
                    result.Append(c)
                Else
                    result.Append("%").Append(Convert.ToInt32(c).ToString("X4"))
                End If
            Next
            Return result.ToString()
        End Function

        Private Shared Function Unescape(ByVal text As String) As String
            Dim result As New System.Text.StringBuilder
            Dim i As Integer = 0
            While i < text.Length
                If text(i) = "%"c And i + 4 < text.Length Then
                    result.Append(ChrW(Convert.ToInt32(text.Substring(i + 1, 4), 16)))
                    i += 5
                Else
                    result.Append(text(i))
                    i += 1
                End If
            End While
            Return result.ToString()
        End Function
    End Class
End Namespace
