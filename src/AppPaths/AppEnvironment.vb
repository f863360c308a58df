Namespace AppPaths
    ''' <summary>Folders of the program.</summary>
    Public Module AppEnvironment

        ''' <summary>
        ''' The folder part of a path, without the last separator ("\" or "/"): "C:\Data\a.txt"
        ''' gives "C:\Data". A bare file name gives "".
        ''' </summary>
        Public Function GetFolderPart(ByVal path As String) As String
            If path Is Nothing Then Return ""
            Dim index As Integer = path.LastIndexOfAny(New Char() {"\"c, "/"c})
            If index < 0 Then Return ""
            If index = 0 Then Return path.Substring(0, 1)
            Return path.Substring(0, index)
        End Function

        ''' <summary>The program's data folder (the price tables live under it), without a trailing separator.</summary>
        Public Function GetDataFolder() As String
            Return IO.Path.Combine(Application.StartupPath, "Data")
        End Function

    End Module
End Namespace
