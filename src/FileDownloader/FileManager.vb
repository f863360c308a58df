Namespace FileDownloader
''' <summary>
''' What happens to a downloaded file: it is unpacked into its folder by the extraction dialog.
''' </summary>
Friend Module FileManager

    ''' <summary>
    ''' Unpacks the archive filePath into folder; True once every file in it is unpacked.
    ''' </summary>
    Friend Function ExtractArchive(ByVal filePath As String, ByVal folder As String) As Boolean
        Using form As New RarExtractor.ExtractionForm
            form.ArchivePath = filePath
            form.DestinationPath = folder
            Return form.ShowDialog() = DialogResult.OK
        End Using
    End Function

End Module
End Namespace
