' Stand-in for the RARNET library's Decompressor (a RAR unpacker that no registry here serves).
' Only what RarExtractor.ExtractionForm calls, written from that caller; the unpacking itself is
' handed to SharpCompress.
Imports SharpCompress.Archives
Imports SharpCompress.Common
Imports SharpCompress.Readers

Namespace RARNET
Public Class Decompressor
    Public Enum RarDisposition
        [Continue]
        Abort
    End Enum

    Public Class RAREntry
        Private ReadOnly _fileName As String
        Public Sub New(ByVal fileName As String)
            _fileName = fileName
        End Sub
        Public ReadOnly Property FileName As String
            Get
                Return _fileName
            End Get
        End Property
    End Class

    ''' <summary>Raised after each file with the bytes of all files and the bytes unpacked so far.</summary>
    Public Event Unpacking(ByVal total As Long, ByVal unpacked As Long, ByRef disposition As RarDisposition)
    ''' <summary>Raised once per unpacked file, RARTotalFiles times in all.</summary>
    Public Event OnUnpack(ByVal entry As RAREntry)

    Private ReadOnly _archivePath As String
    Private ReadOnly _totalFiles As Integer
    Private ReadOnly _totalBytes As Long

    Public Sub New(ByVal archivePath As String)
        _archivePath = archivePath
        Using archive As IArchive = ArchiveFactory.Open(archivePath)
            For Each entry As IArchiveEntry In archive.Entries
                If Not entry.IsDirectory Then
                    _totalFiles += 1
                    _totalBytes += entry.Size
                End If
            Next
        End Using
    End Sub

    Public ReadOnly Property RARTotalFiles As Integer
        Get
            Return _totalFiles
        End Get
    End Property

    ''' <summary>Unpacks every file into destinationPath on the calling thread, keeping folders.</summary>
    Public Sub UnPackAll(ByVal destinationPath As String)
        Dim options As New ExtractionOptions With {.ExtractFullPath = True, .Overwrite = True}
        Dim unpacked As Long = 0
        Using archive As IArchive = ArchiveFactory.Open(_archivePath)
            If archive.IsSolid Then
                ' Solid archives can only be read front to back.
                Using reader As IReader = archive.ExtractAllEntries()
                    While reader.MoveToNextEntry()
                        If Not reader.Entry.IsDirectory Then
                            reader.WriteEntryToDirectory(destinationPath, options)
                            unpacked += reader.Entry.Size
                            If Not Report(unpacked, reader.Entry.Key) Then Exit While
                        End If
                    End While
                End Using
            Else
                For Each entry As IArchiveEntry In archive.Entries
                    If Not entry.IsDirectory Then
                        entry.WriteToDirectory(destinationPath, options)
                        unpacked += entry.Size
                        If Not Report(unpacked, entry.Key) Then Exit For
                    End If
                Next
            End If
        End Using
    End Sub

    ''' <summary>Raises both events for one file; False when a handler asked to abort.</summary>
    Private Function Report(ByVal unpacked As Long, ByVal fileName As String) As Boolean
        Dim disposition As RarDisposition = RarDisposition.Continue
        RaiseEvent Unpacking(_totalBytes, Math.Min(unpacked, _totalBytes), disposition)
        RaiseEvent OnUnpack(New RAREntry(fileName))
        Return disposition <> RarDisposition.Abort
    End Function
End Class
End Namespace
