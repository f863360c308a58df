''' <summary>
''' Group codes that FileImporter finds in the first field of an imported row: tntn restarts the
''' running number, the others are numbered 0 (tnnn_nghihuu and tncl as prefixes).
''' </summary>
Friend Module QLNG
    Friend Const tntn As String = "tntn"
    Friend Const tndk As String = "tndk"
    Friend Const tnnn_nghihuu As String = "tnnn_nghihuu"
    Friend Const tncl As String = "tncl"
End Module
