' Stand-in for the program's hidden string table, not a decoder: each id comes back as its
' decimal digits, so hidden texts stay opaque and distinct.
Namespace Resources2
Friend Module StringTable

    Friend Function GetString(ByVal id As Integer) As String
        Return id.ToString(Globalization.CultureInfo.InvariantCulture)
    End Function

End Module
End Namespace
