' Keeps a root name plus a Hashtable of SegmentRecord objects keyed by string, and turns the whole
' set into one delimited text and back. BuildPath writes the root and then each record's
' ComposeText, joined by Reporting.Separators.EntrySeparator. LoadFrom, which the constructor
' calls, splits such text, takes the first field as the root and keys each remaining record by its
' GetSegment4 value. Callers can also add, replace, read and remove records directly, and
' CreateWriter hands the table to a Catalogue.ConfigStore. The table can be Nothing after
' SetEntries, so most members treat Nothing as empty or create a table on demand.
Imports Records

Namespace Cache
    Friend Class EntryIndex
        Private mRootName As String
        ''' <summary>
        ''' Keys are Segment4 values when filled by StoreEntry or LoadFrom, but any caller-chosen
        ''' string when filled through AddEntry or SetValue.
        ''' </summary>
        Private mEntries As Hashtable

        ''' <summary>
        ''' Rebuilt from a BuildPath text through LoadFrom; "" gives an empty index.
        ''' </summary>
        Public Sub New(ByVal text As String)
            Me.LoadFrom(text)
        End Sub

        Public Function GetRootName() As String
            Return Me.mRootName
        End Function
        Public Sub SetRootName(ByVal value As String)
            Me.mRootName = value
        End Sub
        Public Function GetEntries() As Hashtable
            Return Me.mEntries
        End Function
        Public Sub SetEntries(ByVal value As Hashtable)
            Me.mEntries = value
        End Sub

        Public Function GetEntry(ByVal MaCauHoi As String) As SegmentRecord
            Return If(Me.mEntries Is Nothing, Nothing, If(Me.mEntries.ContainsKey(MaCauHoi) = True, CType(mEntries.Item(key:=MaCauHoi), SegmentRecord), Nothing))
        End Function
        Public Sub AddEntry(ByVal MaCauHoi As String, ByVal value As SegmentRecord)
            If Me.mEntries Is Nothing Then Me.mEntries = New Hashtable
            If Me.mEntries.ContainsKey(key:=MaCauHoi) = True Then
                Me.mEntries.Item(key:=MaCauHoi) = value
            Else
                Me.mEntries.Add(MaCauHoi, value)
            End If
        End Sub

        Public Function GetValue(ByVal MaCauHoi As String) As String
            If Me.mEntries Is Nothing Then Return Nothing
            ' A missing key returns Nothing, while a key that maps to Nothing returns an empty
            ' string, so callers can tell an absent entry from a blank one.
            If Me.mEntries.ContainsKey(MaCauHoi) = False Then Return Nothing
            Dim record As SegmentRecord = CType(mEntries.Item(key:=MaCauHoi), SegmentRecord)
            If record Is Nothing Then Return ""
            Return record.ComposeText()
        End Function
        Public Sub SetValue(ByVal MaCauHoi As String, ByVal text As String)
            If Me.mEntries Is Nothing Then Me.mEntries = New Hashtable
            ' The text is parsed into a new record and stored under the given key, not under its
            ' Segment4, so the key and the record's own Segment4 can differ.
            Dim record As SegmentRecord = New SegmentRecord(text)
            If Me.mEntries.ContainsKey(MaCauHoi) = True Then
                Me.mEntries.Item(key:=MaCauHoi) = record
            Else
                Me.mEntries.Add(key:=MaCauHoi, value:=record)
            End If
        End Sub

        Public Function CountEntries() As Integer
            Return If(Me.mEntries Is Nothing, 0, Me.mEntries.Count)
        End Function

        Public Function GetKeys() As String()
            ' An empty or missing table yields Nothing, not a zero-length array; GetEntryArray and
            ' GetValues do the same.
            If Me.CountEntries() = 0 Then Return Nothing
            Dim result((Me.CountEntries()) - 1) As String
            ' Keys here and Values in the next two methods enumerate the same unchanged Hashtable
            ' in matching order, so index i lines up across the three arrays.
            Me.mEntries.Keys.CopyTo(result, 0)
            Return result
        End Function
        Public Function GetEntryArray() As SegmentRecord()
            If Me.CountEntries() = 0 Then Return Nothing
            Dim result((Me.CountEntries()) - 1) As SegmentRecord
            Me.mEntries.Values.CopyTo(result, 0)
            Return result
        End Function
        Public Function GetValues() As String()
            Dim arr As SegmentRecord() = Nothing
            Dim result As String() = Nothing

            If Me.CountEntries() = 0 Then Return Nothing
            ReDim arr((Me.CountEntries()) - 1)
            Me.mEntries.Values.CopyTo(arr, 0)
            ReDim result(0 To (arr.Length - 1))

            For i As Integer = 0 To arr.Length - 1
                ' A Nothing record becomes an empty string, so BuildPath still writes a field for
                ' it.
                result(i) = If(arr(i) Is Nothing, "", arr(i).ComposeText())
            Next
            arr = Nothing
            Return result
        End Function


        Private Sub Reset()
            Me.mRootName = ""
            Me.mEntries = New Hashtable
        End Sub

        Public Function StoreEntry(ByVal record As SegmentRecord) As Boolean
            If record Is Nothing Then Return False
            ' Segment4 is the key, so a record with an empty Segment4 is refused with False; an
            ' existing key is overwritten, so storing the same Segment4 twice keeps the later
            ' record.
            If record.GetSegment4() = "" Then Return False
            If Me.mEntries Is Nothing Then Me.mEntries = New Hashtable
            If Me.mEntries.ContainsKey(record.GetSegment4()) = True Then
                Me.mEntries.Item(key:=record.GetSegment4()) = record
            Else
                Me.mEntries.Add(key:=record.GetSegment4(), value:=record)
            End If
            Return True
        End Function
        Public Function CreateEntry(ByVal maSo As String, ByVal ten As String, ByVal cell As String, ByVal trangTinh As String, ByVal sheetName As String, ByVal dongTinh As String, ByVal cotGiaTri As String, ByVal dongGiaTri As String, ByVal giaTriCell As String, ByVal expressionCMd As String) As Object
            Dim rec As SegmentRecord = New SegmentRecord(maSo, ten, cell, trangTinh, sheetName, dongTinh, cotGiaTri, dongGiaTri, giaTriCell, expressionCMd)
            ' Returns StoreEntry's Boolean boxed as Object, False when the new record's Segment4
            ' is empty.
            Return Me.StoreEntry(rec)
        End Function
        Public Function RemoveEntry(ByVal info As String) As Boolean
            If Me.mEntries Is Nothing Then Return False
            If Me.mEntries.ContainsKey(info) = False Then Return False
            Me.mEntries.Remove(info)
            Return True
        End Function
        Public Function HasEntry(ByVal info As String) As Boolean
            If Me.mEntries Is Nothing Then Return False
            Return Me.mEntries.ContainsKey(info)
        End Function


        ''' <summary>
        ''' Root "R" with answers "A" and "B" gives R, an empty field, A, B, because EntrySeparator follows the
        ''' root and also precedes each answer. Answer order follows the Hashtable and is not fixed.
        ''' </summary>
        Public Function BuildPath() As String
            Dim arr As String()
            ' The separator after the root is written even when there are no entries, so an index
            ' with root "R" and no records gives "R" followed by one separator.
            Dim result As String = Me.mRootName & Reporting.Separators.EntrySeparator

            arr = Me.GetValues()
            If arr Is Nothing Then Return result
            If arr.Length = 0 Then Return result

            For i As Integer = 0 To arr.Length - 1
                result &= Reporting.Separators.EntrySeparator & arr(i)
            Next
            Return result
        End Function


        Public Function LoadFrom(ByVal Info As String) As Boolean
            ' Reset runs before the empty check, so even a False return leaves the root as "" and
            ' a fresh empty table, discarding earlier content.
            Me.Reset()
            Dim arr As String()
            Dim record As SegmentRecord
            If Info = "" Then Return False
            arr = Split(Info, Reporting.Separators.EntrySeparator)
            Me.mRootName = arr(0)
            If arr.Length > 1 Then
                For i As Integer = 1 To arr.Length - 1
                    record = New SegmentRecord(arr(i))
                    If record.GetSegment4() <> "" Then
                        ' Add is used rather than the overwrite path of StoreEntry, so two fields
                        ' with the same Segment4 make Hashtable.Add throw; fields whose Segment4
                        ' is empty are skipped.
                        Me.mEntries.Add(record.GetSegment4(), record)
                    End If
                Next
            End If
            Return True
        End Function

        Public Function CreateWriter() As Catalogue.ConfigStore
            ' With no table the store is built from an empty string; otherwise the table object
            ' itself is passed, with no copy made here.
            If Me.mEntries Is Nothing Then Return New Catalogue.ConfigStore("")
            Return New Catalogue.ConfigStore(Me.mEntries, True)
        End Function
    End Class
End Namespace
