' Persists a payroll settings store as one encoded file and exposes its parts as hash tables and
' typed properties. LoadFile decodes the file by trying each of five stored keys. It then splits
' the text on the instance Separator into seven sections and fills ModuleName, Status, the
' EntryIndex document and the Aliases, Values, Headers and Cache tables. SaveFile writes them back
' in the same section order through a temporary file and re-encodes it. Values maps a name to a
' delimited list of records that the record and item methods edit as strings, and Cache maps codes
' to serialized TextValue items that those methods and CalculateSalary look up. CalculateSalary
' combines a cached item's rate with the allowance and wage settings kept in the document.
Imports System.IO
Imports System.Text
Imports App.Model
Imports Converters
Imports Cache
Imports Zendaria.Enums
Imports Catalogue
Imports Logging
Imports Pricing
Imports Records
Imports Reporting
Imports Resources2
Imports Security

Namespace Payroll
    ''' <summary>
    ''' Every table starts empty, so LoadFile must run, or the tables be filled by other calls,
    ''' before the lookup methods return anything but their defaults.
    ''' </summary>
    Friend Class SettingsStore
        ''' <summary>
        ''' ModuleName and Status come from the first two sections of a loaded file and are written
        ''' back first by SaveFile. Status is also copied into a default document entry, and its
        ''' prefix decides whether LoadFile rewrites section 3.
        ''' </summary>
        Public ModuleName, Status, Key As String
        ''' <summary>
        ''' When loaded, Aliases and Cache are keyed by the upper-cased second field of each item,
        ''' and Values and Headers by the upper-cased first part. The Hashtables use the default
        ''' comparer, so lookups by name are case-sensitive. Pending is only filled by ReloadIndex.
        ''' </summary>
        Public Aliases, Values, Headers, Cache, Pending As Hashtable
        ''' <summary>
        ''' Lines keeps the raw items of section 3 and SortedValues those of section 6, empty items
        ''' included. FilterLines and FilterSortedValues search them, and LoadAliases and
        ''' LoadCacheValues rebuild them sorted from the tables.
        ''' </summary>
        Public Lines, SortedValues As String()
        ''' <summary>
        ''' LastPath is the file last loaded or saved. SaveFile falls back to it when called without
        ''' a name, which is how LoadFile re-saves.
        ''' </summary>
        Public LastPath As String
        ''' <summary>
        ''' IsDirty is cleared by LoadFile and SaveFile and set by TrySetValue when it copies in a
        ''' default item. IsReadOnly only matters when SaveFile is called with checkReadOnly set.
        ''' </summary>
        Public IsDirty, IsReadOnly As Boolean
        ''' <summary>
        ''' Holds the decoding key from the last attempt in LoadFile, which is the key that
        ''' succeeded when one did.
        ''' </summary>
        Dim _currentKey As String
        ''' <summary>
        ''' Backs the Document property. The wage and allowance properties read this field directly,
        ''' without the defaults pass that the property getter runs.
        ''' </summary>
        Private _document As EntryIndex
        ''' <summary>
        ''' The five candidate decoding keys, tried in order by LoadFile.
        ''' </summary>
        Private _keys As String()
        ''' <summary>
        ''' Splits a file's top-level sections. It is distinct from Separators.Separator, which
        ''' splits fields inside items and records.
        ''' </summary>
        Friend Separator As String

        ''' <summary>
        ''' Gives every table an empty Hashtable so that the later Count, ContainsKey and Clear
        ''' calls have an object to work on, and starts the document as an empty EntryIndex.
        ''' </summary>
        Sub New()
            MyBase.New()
            Key = ""
            Aliases = New Hashtable
            Values = New Hashtable
            Headers = New Hashtable
            Cache = New Hashtable
            Pending = New Hashtable
            LastPath = ""
            IsDirty = False
            IsReadOnly = False
            _currentKey = ""
            _document = New EntryIndex("")
            _keys = New String(4) {StringTable.GetString(3328), StringTable.GetString(3360), StringTable.GetString(3404), StringTable.GetString(3438), StringTable.GetString(3472)}
            ' Two-character section delimiter shared by LoadFile and SaveFile. It must match the
            ' delimiter in a file's decoded text, because LoadFile splits on it to find the seven
            ' sections.
            Separator = Chr(166) & Chr(185)
        End Sub

        ''' <summary>
        ''' Each read runs EnsureDefaults first, so callers see the default entries added. If
        ''' _document is Nothing, the ByRef call replaces it with a new index before it is returned.
        ''' </summary>
        Public Property Document() As EntryIndex
            Get
                EnsureDefaults(_document)
                Return _document
            End Get
            Set(ByVal value As EntryIndex)
                _document = value
            End Set
        End Property

        ''' <summary>
        ''' Joins the six values into one item with Separators.Separator between them, the number
        ''' converted with CStr. For example, ("A", 3, "B", "C", "D", "E") gives A, 3, B, C, D and E
        ''' with the separator between each pair, six fields in all.
        ''' </summary>
        Friend Function FormatEntry(ByVal first As String, ByVal number As Integer, ByVal second As String, ByVal third As String, ByVal fourth As String, ByVal fifth As String) As String
            Return first & Separators.Separator & CStr(number) & Separators.Separator & second & Separators.Separator & third & Separators.Separator & fourth & Separators.Separator & fifth
        End Function

        ''' <summary>
        ''' Adds default settings records to the index in three groups of seven, four and eight
        ''' records. Each record is stored only when HasEntry reports its lookup key missing, so
        ''' values already in a loaded file are kept. ByRef lets a Nothing index be replaced with a
        ''' new one that the caller then holds. Any exception is logged and stops the remaining
        ''' additions.
        ''' </summary>
        Private Sub EnsureDefaults(ByRef index As EntryIndex)
            Dim group As String
            Try
                Dim record As New SegmentRecord("")
                If index Is Nothing Then index = New EntryIndex("")
                group = StringTable.GetString(3504)
                ' The first two defaults take their value segment from the current LastPath and
                ' Status, so their content depends on what was loaded before this runs.
                record = New SegmentRecord(group, StringTable.GetString(3544), "", StringTable.GetString(3552), StringTable.GetString(3572), LastPath, "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(3600)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(3620), "", StringTable.GetString(3628), StringTable.GetString(3642), Status, "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(3668)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(3682), "", StringTable.GetString(3690), StringTable.GetString(3712), "", "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(3754)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(3776), "", StringTable.GetString(3784), StringTable.GetString(3800), "", "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(3832)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(3848), "", StringTable.GetString(3856), StringTable.GetString(3886), "", "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(3922)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(3952), "", StringTable.GetString(3960), StringTable.GetString(3988), StringTable.GetString(4034), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(4050)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(4078), "", StringTable.GetString(4086), StringTable.GetString(4112), StringTable.GetString(4156), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(4172)) Then index.StoreEntry(record)
                ' Second group: each record here starts with the value "0".
                group = StringTable.GetString(4198)
                record = New SegmentRecord(group, StringTable.GetString(4290), "", StringTable.GetString(4298), StringTable.GetString(4316), CStr(0), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(4336)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(4354), "", StringTable.GetString(4362), StringTable.GetString(4380), CStr(0), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(4400)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(4418), "", StringTable.GetString(4426), StringTable.GetString(4448), CStr(0), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(4480)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(4502), "", StringTable.GetString(4510), StringTable.GetString(4530), CStr(0), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(4560)) Then index.StoreEntry(record)
                ' Third group, eight records with fixed default values.
                group = StringTable.GetString(4580)
                record = New SegmentRecord(group, StringTable.GetString(4624), "", StringTable.GetString(4632), StringTable.GetString(4652), StringTable.GetString(4686), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(4694)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(4714), "", StringTable.GetString(4722), StringTable.GetString(4744), StringTable.GetString(4780), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(4790)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(4812), "", StringTable.GetString(4820), StringTable.GetString(4848), StringTable.GetString(4890), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(4898)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(4926), "", StringTable.GetString(4934), StringTable.GetString(4954), StringTable.GetString(4988), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(4996)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(5016), "", StringTable.GetString(5024), StringTable.GetString(5044), StringTable.GetString(5066), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(5076)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(5096), "", StringTable.GetString(5104), StringTable.GetString(5126), StringTable.GetString(5160), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(5168)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(5190), "", StringTable.GetString(5198), StringTable.GetString(5226), StringTable.GetString(5274), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(5282)) Then index.StoreEntry(record)
                record = New SegmentRecord(group, StringTable.GetString(5310), "", StringTable.GetString(5318), StringTable.GetString(5338), StringTable.GetString(5372), "", "", "", "")
                If Not index.HasEntry(StringTable.GetString(5380)) Then index.StoreEntry(record)
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(5400), "")
            End Try
        End Sub

        ''' <summary>
        ''' Maps each of the eight allowance enum members to its document key, and reads that
        ''' record's segment 6 as a double. Any other enum value leaves the key empty and returns
        ''' defaultValue.
        ''' </summary>
        Public Property AllowanceRate(ByVal allowance As mEnums.PhuCapNCEnum, Optional ByVal defaultValue As Double = 0) As Double
            Get
                If _document Is Nothing Then Return defaultValue
                Dim entryKey As String = ""
                Select Case allowance
                    Case mEnums.PhuCapNCEnum.xPCKhuVuc
                        entryKey = StringTable.GetString(5434)
                    Case mEnums.PhuCapNCEnum.xPCLuuDong
                        entryKey = StringTable.GetString(5454)
                    Case mEnums.PhuCapNCEnum.xPCTrachNhiem
                        entryKey = StringTable.GetString(5476)
                    Case mEnums.PhuCapNCEnum.xPCDocHai
                        entryKey = StringTable.GetString(5504)
                    Case mEnums.PhuCapNCEnum.yLuongPhu
                        entryKey = StringTable.GetString(5524)
                    Case mEnums.PhuCapNCEnum.yPCKhoanTT
                        entryKey = StringTable.GetString(5544)
                    Case mEnums.PhuCapNCEnum.yPCKoOnDinhSX
                        entryKey = StringTable.GetString(5566)
                    Case mEnums.PhuCapNCEnum.yPCThuHut
                        entryKey = StringTable.GetString(5594)
                End Select
                ' A missing key, entry or record gives defaultValue. An entry whose text does not
                ' parse gives 0 instead, because the conversion below uses 0 as its fallback, not
                ' defaultValue.
                If entryKey = "" Then Return defaultValue
                If Not _document.HasEntry(entryKey) Then Return defaultValue
                Dim record As SegmentRecord = _document.GetEntry(entryKey)
                If record Is Nothing Then Return defaultValue
                ' The text is parsed, formatted with CStr and parsed again, each time with 0 as
                ' the fallback.
                Dim text As String = record.GetSegment6()
                text = CStr(ValueConverter.ToDouble(text, 0))
                Return ValueConverter.ToDouble(text, 0)
            End Get
            Set(ByVal value As Double)
                ' The setter only updates entries that already exist. An unknown enum value, or a
                ' key not in the document, exits without change, so EnsureDefaults or a loaded
                ' file must have created the entry first.
                Dim entryKey As String = ""
                Select Case allowance
                    Case mEnums.PhuCapNCEnum.xPCKhuVuc
                        entryKey = StringTable.GetString(5614)
                    Case mEnums.PhuCapNCEnum.xPCLuuDong
                        entryKey = StringTable.GetString(5634)
                    Case mEnums.PhuCapNCEnum.xPCTrachNhiem
                        entryKey = StringTable.GetString(5656)
                    Case mEnums.PhuCapNCEnum.xPCDocHai
                        entryKey = StringTable.GetString(5684)
                    Case mEnums.PhuCapNCEnum.yLuongPhu
                        entryKey = StringTable.GetString(5704)
                    Case mEnums.PhuCapNCEnum.yPCKhoanTT
                        entryKey = StringTable.GetString(5724)
                    Case mEnums.PhuCapNCEnum.yPCKoOnDinhSX
                        entryKey = StringTable.GetString(5746)
                    Case mEnums.PhuCapNCEnum.yPCThuHut
                        entryKey = StringTable.GetString(5774)
                End Select
                If entryKey = "" Then Exit Property
                ' A Nothing document is replaced by an empty index, which then fails the HasEntry
                ' check, so no value is stored in that case.
                If _document Is Nothing Then _document = New EntryIndex("")
                If Not _document.HasEntry(entryKey) Then Exit Property
                Dim record As SegmentRecord = _document.GetEntry(entryKey)
                If record IsNot Nothing Then
                    ' Stores the value as CStr text in segment 6 and writes the record back under
                    ' the same key through AddEntry.
                    record.SetSegment6(CStr(value))
                    _document.AddEntry(entryKey, record)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Reads segment 6 of the base wage entry as a double. It gives 0 when the document, entry
        ''' or record is missing or the text does not parse. CalculateSalary multiplies this by the
        ''' summed x allowances.
        ''' </summary>
        Public Property BaseWage() As Double
            Get
                If _document Is Nothing Then Return 0
                If Not _document.HasEntry(StringTable.GetString(5794)) Then Return 0
                Dim record As SegmentRecord = _document.GetEntry(StringTable.GetString(5822))
                If record Is Nothing Then Return 0
                Dim text As String = record.GetSegment6()
                Return ValueConverter.ToDouble(text, 0)
            End Get
            Set(ByVal value As Double)
                ' Like the allowance setter, this changes only an existing entry, but a Nothing
                ' document makes it exit instead of creating an index.
                If _document Is Nothing Then Exit Property
                If Not _document.HasEntry(StringTable.GetString(5850)) Then Exit Property
                Dim record As SegmentRecord = _document.GetEntry(StringTable.GetString(5878))
                If record Is Nothing Then Exit Property
                record.SetSegment6(CStr(value))
                _document.AddEntry(StringTable.GetString(5906), record)
            End Set
        End Property

        ''' <summary>
        ''' Same pattern as BaseWage for the daily wage entry. CalculateSalary multiplies it by the
        ''' item rate and the y factor.
        ''' </summary>
        Public Property DailyWage() As Double
            Get
                If _document Is Nothing Then Return 0
                If Not _document.HasEntry(StringTable.GetString(5934)) Then Return 0
                Dim record As SegmentRecord = _document.GetEntry(StringTable.GetString(5960))
                If record Is Nothing Then Return 0
                Dim text As String = record.GetSegment6()
                Return ValueConverter.ToDouble(text, 0)
            End Get
            Set(ByVal value As Double)
                If _document Is Nothing Then Exit Property
                If Not _document.HasEntry(StringTable.GetString(5986)) Then Exit Property
                Dim record As SegmentRecord = _document.GetEntry(StringTable.GetString(6012))
                If record Is Nothing Then Exit Property
                record.SetSegment6(CStr(value))
                _document.AddEntry(StringTable.GetString(6038), record)
            End Set
        End Property

        ''' <summary>
        ''' Generic form of the wage properties for any document key. An empty name or a missing
        ''' document, entry or record gives defaultValue, while text that does not parse gives 0.
        ''' </summary>
        Public Property NumericValue(ByVal name As String, Optional ByVal defaultValue As Double = 0) As Double
            Get
                If _document Is Nothing Then Return defaultValue
                If name = "" Then Return defaultValue
                If Not _document.HasEntry(name) Then Return defaultValue
                Dim record As SegmentRecord = _document.GetEntry(name)
                If record Is Nothing Then Return defaultValue
                Dim text As String = record.GetSegment6()
                text = CStr(ValueConverter.ToDouble(text, 0))
                Return ValueConverter.ToDouble(text, 0)
            End Get
            Set(ByVal value As Double)
                ' Updates only existing entries. As with AllowanceRate, a Nothing document is
                ' replaced by an empty one and the call then exits.
                If name = "" Then Exit Property
                If _document Is Nothing Then _document = New EntryIndex("")
                If Not _document.HasEntry(name) Then Exit Property
                Dim record As SegmentRecord = _document.GetEntry(name)
                If record Is Nothing Then Exit Property
                record.SetSegment6(CStr(value))
                _document.AddEntry(name, record)
            End Set
        End Property

        ''' <summary>
        ''' Empties the five tables in place rather than replacing them, so other references to
        ''' these Hashtable objects see the cleared contents.
        ''' </summary>
        Private Sub ClearTables()
            Aliases.Clear()
            Values.Clear()
            Headers.Clear()
            Cache.Clear()
            Pending.Clear()
        End Sub

        ''' <summary>
        ''' Returns True only after all seven sections have been parsed. A missing file, fewer than
        ''' 3 bytes, a failed decode, empty text or any exception gives False. Because ClearTables
        ''' runs first, a failed load leaves the tables empty, while fields assigned before the
        ''' failure keep their new values.
        ''' </summary>
        Public Function LoadFile(ByVal fileName As String) As Boolean
            Try
                ClearTables()
                If Not File.Exists(fileName) Then Return False
                Dim data As Byte() = File.ReadAllBytes(fileName)
                If data Is Nothing Then Return False
                If data.Length < 3 Then Return False
                Dim decoded As Byte() = Nothing
                ' Tries each key in order and stops at the first decode that yields more than 3
                ' bytes; if none does, decoded keeps the last attempt's result. Each attempt is
                ' given its own clone, so every key starts from the bytes as read.
                For i As Integer = 0 To _keys.Length - 1
                    _currentKey = _keys(i)
                    Dim decodeError As Exception = Nothing
                    decoded = BlobCodec.Decode(DirectCast(data.Clone(), Byte()), _currentKey, decodeError)
                    If decoded IsNot Nothing Then
                        If decoded.Length > 3 Then Exit For
                    End If
                Next
                ' A result of exactly 3 bytes passes these checks even though it did not stop the
                ' loop above.
                If decoded Is Nothing Then Return False
                If decoded.Length < 3 Then Return False
                data = DirectCast(decoded.Clone(), Byte())
                GC.SuppressFinalize(decoded)
                ' The decoded bytes are read as UTF-8 text.
                Dim content As String = Encoding.UTF8.GetString(data)
                If content = "" Then Return False
                ' Sections by index: 0 module name, 1 status, 2 document, 3 alias items, 4 values,
                ' 5 headers, 6 cache items. Text with fewer than seven sections throws at the
                ' first missing index and ends in the catch.
                Dim sections As String() = Split(content, Separator)
                ModuleName = sections(0)
                Status = sections(1)
                ' Assigning through the property and then passing it ByRef runs EnsureDefaults on
                ' the new index. VB writes a ByRef property argument back through the setter.
                Document = New EntryIndex(sections(2))
                EnsureDefaults(Document)
                Dim converted As Boolean = False
                ' Files whose status has this prefix get a fixed series of replacements on section
                ' 3 before parsing, and converted makes LoadFile save the rewritten text at the
                ' end. The replacements run in order, so each later one sees the output of the
                ' earlier ones.
                If Status.StartsWith(StringTable.GetString(6064)) Then
                    sections(3) = sections(3).Replace(StringTable.GetString(6086), StringTable.GetString(6098))
                    sections(3) = sections(3).Replace(StringTable.GetString(6110), StringTable.GetString(6116))
                    sections(3) = sections(3).Replace(StringTable.GetString(6122), StringTable.GetString(6130))
                    sections(3) = sections(3).Replace(StringTable.GetString(6138), StringTable.GetString(6144))
                    sections(3) = sections(3).Replace(StringTable.GetString(6150), StringTable.GetString(6158))
                    sections(3) = sections(3).Replace(StringTable.GetString(6166), StringTable.GetString(6176))
                    sections(3) = sections(3).Replace(StringTable.GetString(6186), StringTable.GetString(6196))
                    sections(3) = sections(3).Replace(StringTable.GetString(6206), StringTable.GetString(6224))
                    sections(3) = sections(3).Replace(StringTable.GetString(6242), StringTable.GetString(6248))
                    sections(3) = sections(3).Replace(StringTable.GetString(6254), StringTable.GetString(6260))
                    sections(3) = sections(3).Replace(StringTable.GetString(6266), StringTable.GetString(6272))
                    sections(3) = sections(3).Replace(StringTable.GetString(6278), StringTable.GetString(6286))
                    sections(3) = sections(3).Replace(StringTable.GetString(6294), StringTable.GetString(6302))
                    sections(3) = sections(3).Replace(StringTable.GetString(6310), StringTable.GetString(6322))
                    converted = True
                    sections(3) = sections(3).Replace(StringTable.GetString(6334), StringTable.GetString(6342))
                End If
                ' Lines keeps every raw item, empty ones included, while Aliases keeps only the
                ' first item for each upper-cased code in field 1. A non-empty item with no field
                ' separator throws on parts(1) and fails the whole load.
                Dim items As String() = Split(sections(3), Separators.ItemSeparator)
                Lines = items
                Dim found As Boolean = False
                Dim parts As String()
                For i As Integer = 0 To items.Length - 1
                    If items(i) <> "" Then
                        parts = Split(items(i), Separators.Separator)
                        If Not Aliases.ContainsKey(parts(1).ToUpper()) Then
                            Aliases.Add(parts(1).ToUpper(), items(i))
                        End If
                        ' found records whether one specific code is present, compared before
                        ' upper-casing.
                        If parts(1) = StringTable.GetString(6348) Then found = True
                    End If
                Next
                ' When that code is missing, a default alias is added and Lines grows by one slot
                ' for its line. The file is then saved so the addition persists.
                If Not found Then
                    Aliases.Add(StringTable.GetString(6356), StringTable.GetString(6364))
                    ReDim Preserve Lines(items.Length)
                    Lines(items.Length) = StringTable.GetString(6450)
                End If
                ' Each values item is split on its own delimiter into a name and a text. Only the
                ' first two parts are used, and the first item for a name wins.
                items = Split(sections(4), Separators.ItemSeparator)
                For i As Integer = 0 To items.Length - 1
                    If items(i) <> "" Then
                        parts = Split(items(i), StringTable.GetString(6536))
                        If Not Values.ContainsKey(parts(0).ToUpper()) Then
                            Values.Add(parts(0).ToUpper(), parts(1))
                        End If
                    End If
                Next
                ' The headers section is parsed only when it is not empty. SaveFile writes this
                ' section empty, so Headers stays empty after reloading a file saved by this
                ' class.
                If sections(5) <> "" Then
                    items = Split(sections(5), Separators.ItemSeparator)
                    For i As Integer = 0 To items.Length - 1
                        If items(i) <> "" Then
                            parts = Split(items(i), StringTable.GetString(6542))
                            If Not Headers.ContainsKey(parts(0).ToUpper()) Then
                                Headers.Add(parts(0).ToUpper(), parts(1))
                            End If
                        End If
                    Next
                End If
                ' Cache items are keyed like aliases, by upper-cased field 1, and SortedValues
                ' keeps the raw list.
                items = Split(sections(6), Separators.ItemSeparator)
                SortedValues = items
                For i As Integer = 0 To items.Length - 1
                    If items(i) <> "" Then
                        parts = Split(items(i), Separators.Separator)
                        If Not Cache.ContainsKey(parts(1).ToUpper()) Then
                            Cache.Add(parts(1).ToUpper(), items(i))
                        End If
                    End If
                Next
                ' LastPath must be set before the saves below, because SaveFile with an empty name
                ' writes to LastPath.
                LastPath = fileName
                ' Up to two saves can run: one for the added alias, one for the converted section.
                If Not found Then SaveFile("", True, False)
                ' SaveFile clears IsDirty itself; this reset covers the case where neither save
                ' runs.
                IsDirty = False
                If converted Then SaveFile("", True, False)
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(6568), "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Writes the seven sections to a temporary file named fileName plus a suffix, reads its
        ''' bytes back, encodes them with a fixed key and writes the result to fileName. It then
        ''' deletes the temporary file. Exceptions from writing are not caught here, so they reach
        ''' the caller.
        ''' </summary>
        Public Function SaveFile(Optional ByVal fileName As String = "", Optional ByVal overwrite As Boolean = True, Optional ByVal checkReadOnly As Boolean = False) As Boolean
            ' When checkReadOnly is True, a read-only store is not saved.
            If checkReadOnly And IsReadOnly Then Return False
            ' IsDirty is cleared up front, before the write is attempted.
            IsDirty = False
            ' An empty name reuses LastPath; a given name becomes the new LastPath.
            If fileName = "" Then
                fileName = LastPath
            Else
                LastPath = fileName
            End If
            Dim keys As String()
            Dim count As Integer
            Using writer As New StreamWriter(fileName & StringTable.GetString(6596), False, Encoding.UTF8)
                ' Sections 0 to 2: module name, status and the document text from BuildPath,
                ' separated by the section delimiter.
                writer.Write(ModuleName & Separator & Status & Separator & Document.BuildPath())
                writer.Write(Separator)
                ' Alias items are written in sorted key order, joined by the item separator. The
                ' key itself is not written, because on load each key is taken from field 1 of its
                ' item.
                count = Aliases.Count
                If count > 0 Then
                    ReDim keys(count - 1)
                    Aliases.Keys.CopyTo(keys, 0)
                    Array.Sort(keys)
                    writer.Write(Aliases(keys(0)))
                    For i As Integer = 1 To count - 1
                        writer.Write(Separators.ItemSeparator & Aliases(keys(i)))
                    Next
                End If
                writer.Write(Separator)
                ' Each value is written as key, a delimiter and then the text, sorted by key.
                count = Values.Count
                If count > 0 Then
                    ReDim keys(count - 1)
                    Values.Keys.CopyTo(keys, 0)
                    Array.Sort(keys)
                    writer.Write(keys(0) & StringTable.GetString(6610) & Values(keys(0)))
                    For i As Integer = 1 To count - 1
                        writer.Write(Separators.ItemSeparator & keys(i) & StringTable.GetString(6616) & Values(keys(i)))
                    Next
                End If
                ' Two section delimiters in a row leave section 5 empty before the cache items.
                writer.Write(Separator)
                writer.Write(Separator)
                ' Cache items are written like aliases, in sorted key order without their keys.
                count = Cache.Count
                If count > 0 Then
                    ReDim keys(count - 1)
                    Cache.Keys.CopyTo(keys, 0)
                    Array.Sort(keys)
                    writer.Write(Cache(keys(0)))
                    For i As Integer = 1 To count - 1
                        writer.Write(Separators.ItemSeparator & Cache(keys(i)))
                    Next
                End If
            End Using
            ' The Using block has closed the temporary file before its bytes are read back for
            ' encoding.
            Dim data As Byte() = File.ReadAllBytes(fileName & StringTable.GetString(6622))
            data = BlobCodec.Encode(data, StringTable.GetString(6636))
            File.WriteAllBytes(fileName, data)
            Try
                ' Errors from the delete are swallowed, so a leftover temporary file does not turn
                ' a save into a failure.
                Kill(fileName & StringTable.GetString(6670))
            Catch ex As Exception
            End Try
            Return True
        End Function

        ''' <summary>
        ''' Parses the cached item for name and returns its value text as a double, or 0 when that
        ''' text does not parse. An empty name, a missing table or a missing key gives defaultValue
        ''' instead. The key lookup is case-sensitive.
        ''' </summary>
        Public Function GetDouble(ByVal name As String, Optional ByVal defaultValue As Double = 0) As Double
            If name = "" Then Return defaultValue
            If Cache Is Nothing Then Return defaultValue
            If Not Cache.ContainsKey(name) Then Return defaultValue
            Dim item As New TextValue(CStr(Cache(name)))
            Return ValueConverter.ToDouble(item.GetValueText(), 0)
        End Function

        ''' <summary>
        ''' Sets an item's value only while its current value is not positive. A missing cache entry
        ''' is first copied from Separators.Defaults, which marks the store dirty. Returns False
        ''' when the item cannot be found, has an empty key or already holds a value above 0. It
        ''' also returns False when its value text is not numeric, since CDbl then throws into the
        ''' catch.
        ''' </summary>
        Friend Function TrySetValue(ByVal name As String, ByVal value As Double) As Boolean
            Try
                Dim item As TextValue
                If Not Cache.Contains(name) Then
                    item = Separators.Defaults.FindItem(name)
                    If item IsNot Nothing Then
                        If item.GetKey() <> "" Then
                            ' The default item is stored under its own key. If that key differs
                            ' from name, the check below still fails and the call returns False.
                            Cache.Add(item.GetKey(), item.Serialize())
                            IsDirty = True
                        End If
                    End If
                End If
                If Not Cache.Contains(name) Then Return False
                item = CacheItem(name)
                If item Is Nothing Then Return False
                If item.GetKey() = "" Then Return False
                If CDbl(item.GetValueText()) > 0 Then Return False
                ' CacheItem returns a fresh copy, so the change takes effect only when the next
                ' line writes it back through the setter.
                item.SetValueText(CStr(value))
                CacheItem(name) = item
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(6684), "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds nodes from the record list stored under name in Values. Entries are split on
        ''' Separators.Separator, and only those that split into exactly four parts are used, the
        ''' first part being a cache code for ParseSalaryItem. Returns Nothing for an empty or
        ''' unknown name or when nothing was built. It also returns Nothing when a non-numeric
        ''' amount makes CDbl throw.
        ''' </summary>
        Public Function ParseRecords(ByVal name As String) As ModelNode()
            Try
                If name = "" Then Return Nothing
                If Values Is Nothing Then Return Nothing
                If Not Values.ContainsKey(name) Then Return Nothing
                Dim text As String = CStr(Values(name))
                Dim entries As String() = Split(text, Separators.Separator)
                Dim nodes As ModelNode() = Nothing
                Dim count As Integer = 0
                Dim parts As String()
                For i As Integer = 0 To entries.Length - 1
                    text = entries(i)
                    If text <> "" Then
                        parts = Split(text, StringTable.GetString(6740))
                        If parts.Length = 4 Then
                            ' The array grows by one slot per candidate. A slot whose item was not
                            ' found is overwritten by the next candidate, because count does not
                            ' advance, and the final ReDim trims it.
                            ReDim Preserve nodes(count)
                            nodes(count) = ParseSalaryItem(parts(0), 0)
                            If nodes(count) IsNot Nothing Then
                                With nodes(count)
                                    .SetNumber1(CDbl(parts(1)))
                                    .SetText8(parts(2))
                                    .SetText9(parts(3))
                                End With
                                count += 1
                            End If
                        End If
                    End If
                Next
                If count = 0 Then Return Nothing
                ReDim Preserve nodes(count - 1)
                Return nodes
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(6746), "")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Adds or replaces one record in the list under name; name must be a cache key, and code
        ''' must be non-empty and differ from name. An empty list becomes this single record. A list
        ''' that already has the code gets those entries replaced, any other list gets the record
        ''' appended, and an unknown name gets a new list. Fields go in the order label, code,
        ''' amount, unit, group, note, extra.
        ''' </summary>
        Public Function AddRecord(ByVal name As String, ByVal label As String, ByVal code As String, ByVal amount As Double, ByVal unit As String, ByVal group As String, ByVal note As String, ByVal extra As String) As Boolean
            Try
                If name = "" Then Return False
                If code = name Then Return False
                If code = "" Then Return False
                If Not Cache.ContainsKey(name) Then Return False
                Dim text As String
                If Values.ContainsKey(name) Then
                    text = CStr(Values(name))
                    If text = "" Then
                        text = label & StringTable.GetString(6780) & code & StringTable.GetString(6786) & CStr(amount) & StringTable.GetString(6792) & unit & StringTable.GetString(6798) & group & StringTable.GetString(6804) & note & StringTable.GetString(6810) & extra
                        Values(name) = text
                    ElseIf text.Contains(code & StringTable.GetString(6816)) Then
                        ' The Contains check above is only a substring test, so this loop confirms
                        ' the match on field 1. If no entry matches exactly, the list is rebuilt
                        ' unchanged and the record is not added.
                        Dim entries As String() = Split(text, Separators.Separator)
                        text = ""
                        For i As Integer = 0 To entries.Length - 1
                            Dim fields As String() = Split(entries(i), StringTable.GetString(6822))
                            If fields.Length > 1 AndAlso fields(1) = code Then
                                entries(i) = label & StringTable.GetString(6828) & code & StringTable.GetString(6834) & CStr(amount) & StringTable.GetString(6840) & unit & StringTable.GetString(6846) & group & StringTable.GetString(6852) & note & StringTable.GetString(6858) & extra
                            End If
                            ' Each entry is prefixed with the separator, and the first one is cut
                            ' afterwards. With S as the separator, entries A and B become S+A+S+B
                            ' and then A+S+B.
                            text = text & Separators.Separator & entries(i)
                        Next
                        If text <> "" Then text = text.Substring(Separators.Separator.Length)
                        Values(name) = text
                    Else
                        text = text & Separators.Separator & label & StringTable.GetString(6864) & code & StringTable.GetString(6870) & CStr(amount) & StringTable.GetString(6876) & unit & StringTable.GetString(6882) & group & StringTable.GetString(6888) & note & StringTable.GetString(6894) & extra
                        Values(name) = text
                    End If
                Else
                    text = label & StringTable.GetString(6900) & code & StringTable.GetString(6906) & CStr(amount) & StringTable.GetString(6912) & unit & StringTable.GetString(6918) & group & StringTable.GetString(6924) & note & StringTable.GetString(6930) & extra
                    Values.Add(name, text)
                End If
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(6936), "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Changes one field in each record that has the given code, in the list under name. field
        ''' must appear, wrapped in the table's delimiters, in a fixed list of allowed names. The
        ''' Select maps those names to field 0 or fields 2 to 6, so field 1, the code, is never
        ''' changed. Only entries with at least seven fields are touched, and they are written back
        ''' with exactly seven. Returns True even when no entry matched exactly.
        ''' </summary>
        Public Function UpdateRecord(ByVal name As String, ByVal code As String, ByVal newValue As String, ByVal field As String) As Boolean
            Try
                If name = "" Then Return False
                If code = name Then Return False
                If code = "" Then Return False
                If Not StringTable.GetString(6978).Contains(StringTable.GetString(7060) & field & StringTable.GetString(7066)) Then Return False
                If Not Cache.ContainsKey(name) Then Return False
                If Not Values.ContainsKey(name) Then Return False
                Dim text As String = CStr(Values(name))
                If text = "" Then Return False
                If Not text.Contains(code & StringTable.GetString(7072)) Then Return False
                Dim entries As String() = Split(text, Separators.Separator)
                text = ""
                Dim parts As String()
                For i As Integer = 0 To entries.Length - 1
                    If entries(i) <> "" Then
                        parts = Split(entries(i), StringTable.GetString(7078))
                        If parts.Length >= 7 Then
                            If parts(1) = code Then
                                Select Case field
                                    Case StringTable.GetString(7084)
                                        parts(0) = newValue
                                    Case StringTable.GetString(7098)
                                        parts(2) = newValue
                                    Case StringTable.GetString(7106)
                                        parts(3) = newValue
                                    Case StringTable.GetString(7116)
                                        parts(4) = newValue
                                    Case StringTable.GetString(7132)
                                        parts(5) = newValue
                                    Case StringTable.GetString(7152)
                                        parts(6) = newValue
                                End Select
                                entries(i) = parts(0) & StringTable.GetString(7172) & parts(1) & StringTable.GetString(7178) & parts(2) & StringTable.GetString(7184) & parts(3) & StringTable.GetString(7190) & parts(4) & StringTable.GetString(7196) & parts(5) & StringTable.GetString(7202) & parts(6)
                            End If
                        End If
                    End If
                    ' Empty entries are kept in the rebuilt text here, unlike in RemoveRecord.
                    text = text & Separators.Separator & entries(i)
                Next
                If text <> "" Then text = text.Substring(Separators.Separator.Length)
                Values(name) = text
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(7208), "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Drops each entry that starts with the code wrapped in the table's delimiters, along with
        ''' any empty entries, and stores the rest. When nothing matches, the list is stored back
        ''' without its empty entries and True is still returned. A list emptied this way stays
        ''' under name as an empty string.
        ''' </summary>
        Public Function RemoveRecord(ByVal name As String, ByVal code As String) As Boolean
            Try
                If name = "" Then Return False
                If code = "" Then Return False
                If Not Cache.ContainsKey(name) Then Return False
                If Not Values.ContainsKey(name) Then Return False
                Dim text As String = CStr(Values(name))
                If text = "" Then Return False
                Dim entries As String() = Split(text, Separators.Separator)
                text = ""
                For i As Integer = 0 To entries.Length - 1
                    If entries(i) <> "" Then
                        If Not entries(i).StartsWith(StringTable.GetString(7250) & code & StringTable.GetString(7256)) Then
                            text = text & Separators.Separator & entries(i)
                        End If
                    End If
                Next
                If text <> "" Then text = text.Substring(Separators.Separator.Length)
                Values(name) = text
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(7262), "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Flattens a DataTable. Column names joined by Separators.Separator form the first item,
        ''' then each row forms one item, its values converted to text with an empty fallback. Items
        ''' are joined by Separators.ItemSeparator. A table with columns but no rows gives only the
        ''' header, and no table or no columns gives an empty string.
        ''' </summary>
        Private Function TableToText(ByVal table As DataTable) As String
            Try
                If table Is Nothing Then Return ""
                Dim columnCount As Integer = table.Columns.Count
                If columnCount <= 0 Then Return ""
                Dim text As String = table.Columns(0).ColumnName
                For col As Integer = 1 To columnCount - 1
                    text = text & Separators.Separator & table.Columns(col).ColumnName
                Next
                Dim rowCount As Integer = table.Rows.Count
                If rowCount <= 0 Then Return text
                For row As Integer = 0 To rowCount - 1
                    text = text & Separators.ItemSeparator & ValueConverter.ToText(table.Rows(row)(0), "")
                    For col As Integer = 1 To columnCount - 1
                        text = text & Separators.Separator & ValueConverter.ToText(table.Rows(row)(col), "")
                    Next
                Next
                Return text
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(7304), "")
                Return ""
            End Try
        End Function

        ''' <summary>
        ''' Searches Lines case-insensitively; an empty pattern returns the Lines array itself. A
        ''' pattern containing the word delimiter is split, and each non-blank word narrows the
        ''' result in turn, so every word must occur. Otherwise the whole pattern is a single
        ''' substring match. Returns Nothing on an exception.
        ''' </summary>
        Public Function FilterLines(ByVal pattern As String) As String()
            Try
                Dim words As String()
                Dim result As String()
                If pattern <> "" Then
                    words = Split(pattern, StringTable.GetString(7356))
                    If words.Length > 1 Then
                        result = Lines
                        For i As Integer = 0 To words.Length - 1
                            If Trim(words(i)) <> "" Then
                                result = Filter(result, Trim(words(i)), True, CompareMethod.Text)
                            End If
                        Next
                    Else
                        result = Filter(Lines, pattern, True, CompareMethod.Text)
                    End If
                    If result IsNot Nothing Then
                        If result.Length > 1 Then
                            pattern = pattern.ToUpper()
                            ' Applies only to two particular patterns with more than one hit. When
                            ' the last hit's second field equals one fixed code, the last and
                            ' first hits are swapped so that this item comes first.
                            If pattern.ToUpper() = StringTable.GetString(7362) Or pattern = StringTable.GetString(7368) Then
                                pattern = result(result.Length - 1)
                                words = Split(pattern, Separators.Separator)
                                If words(1) = StringTable.GetString(7376) Then
                                    result(result.Length - 1) = result(0)
                                    result(0) = pattern
                                End If
                            End If
                        End If
                    End If
                    Return result
                Else
                    Return Lines
                End If
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(7384), "")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Narrows SortedValues first by kind, then by each non-blank word of text, every match a
        ''' case-insensitive substring test. Three kinds keep only items containing a given field,
        ''' and the fourth removes items holding any of three fields; any other kind applies no kind
        ''' filter. Wrapping each field in Separators.Separator makes it match a whole field, not
        ''' part of a longer one. An empty text returns the kind-filtered array.
        ''' </summary>
        Public Function FilterSortedValues(ByVal text As String, Optional ByVal kind As String = "") As String()
            Dim result As String() = SortedValues
            Select Case kind
                Case StringTable.GetString(7420)
                    result = Filter(result, Separators.Separator & StringTable.GetString(7428) & Separators.Separator, True, CompareMethod.Text)
                Case StringTable.GetString(7436)
                    result = Filter(result, Separators.Separator & StringTable.GetString(7444) & Separators.Separator, True, CompareMethod.Text)
                Case StringTable.GetString(7452)
                    result = Filter(result, Separators.Separator & StringTable.GetString(7460) & Separators.Separator, True, CompareMethod.Text)
                Case StringTable.GetString(7468)
                    result = Filter(result, Separators.Separator & StringTable.GetString(7474) & Separators.Separator, False, CompareMethod.Text)
                    result = Filter(result, Separators.Separator & StringTable.GetString(7482) & Separators.Separator, False, CompareMethod.Text)
                    result = Filter(result, Separators.Separator & StringTable.GetString(7490) & Separators.Separator, False, CompareMethod.Text)
            End Select
            If text = "" Then Return result
            Dim words As String() = Split(text, StringTable.GetString(7498))
            For i As Integer = 0 To words.Length - 1
                If Trim(words(i)) <> "" Then
                    result = Filter(result, Trim(words(i)), True, CompareMethod.Text)
                End If
            Next
            Return result
        End Function

        Public ReadOnly Property AliasCount() As Integer
            Get
                Return Aliases.Count
            End Get
        End Property

        ''' <summary>
        ''' Rebuilds Lines from the alias items, sorted by their full text rather than by key. With
        ''' no aliases, the ReDim to index -1 leaves Lines as an empty array.
        ''' </summary>
        Friend Function LoadAliases() As Boolean
            Try
                If Aliases Is Nothing Then Lines = Nothing
                If Aliases.Count = 0 Then Lines = Nothing
                ReDim Lines(Aliases.Count - 1)
                Aliases.Values.CopyTo(Lines, 0)
                Array.Sort(Lines)
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(7504), "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Same as LoadAliases, rebuilding SortedValues from the cache items.
        ''' </summary>
        Friend Function LoadCacheValues() As Boolean
            Try
                If Cache Is Nothing Then SortedValues = Nothing
                If Cache.Count = 0 Then SortedValues = Nothing
                ReDim SortedValues(Cache.Count - 1)
                Cache.Values.CopyTo(SortedValues, 0)
                Array.Sort(SortedValues)
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(7542), "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Gets or replaces the ConfigStore embedded in the cached item under name. Both directions
        ''' do nothing for an empty name, a missing key, empty stored text or an item with an empty
        ''' key. The setter reserializes the item so the change is kept in Cache.
        ''' </summary>
        Public Property CacheEntry(ByVal name As String) As ConfigStore
            Get
                If name = "" Then Return Nothing
                If Not Cache.ContainsKey(name) Then Return Nothing
                Dim text As String = CStr(Cache(name))
                If text = "" Then Return Nothing
                Dim item As New TextValue(text)
                If item.GetKey() = "" Then Return Nothing
                Return item.GetConfig()
            End Get
            Set(ByVal value As ConfigStore)
                If name = "" Then Exit Property
                If Not Cache.ContainsKey(name) Then Exit Property
                Dim text As String = CStr(Cache(name))
                If text = "" Then Exit Property
                Dim item As New TextValue(text)
                If item.GetKey() = "" Then Exit Property
                item.SetConfig(value)
                Cache(name) = item.Serialize()
            End Set
        End Property

        ''' <summary>
        ''' Reads one config field of a cached item. It returns an empty string whenever the name,
        ''' field, item, key or config is missing.
        ''' </summary>
        Public Property CacheText(ByVal name As String, ByVal field As String) As String
            Get
                If name = "" Then Return ""
                If field = "" Then Return ""
                If Not Cache.ContainsKey(name) Then Return ""
                Dim text As String = CStr(Cache(name))
                If text = "" Then Return ""
                Dim item As New TextValue(text)
                If item.GetKey() = "" Then Return ""
                Dim config As ConfigStore = item.GetConfig()
                If config Is Nothing Then Return ""
                Return config.GetValue(field, "", True)
            End Get
            Set(ByVal value As String)
                ' The setter creates a config when the item has none, then updates the field if
                ' present or adds it. It reserializes the item into Cache and never creates a
                ' cache entry, because CacheItem returns Nothing for a missing name.
                If name = "" Then Exit Property
                If field = "" Then Exit Property
                Dim item As TextValue = CacheItem(name)
                If item Is Nothing Then Exit Property
                If item.GetKey() = "" Then Exit Property
                If item.GetConfig() Is Nothing Then item.SetConfig(New ConfigStore(""))
                Dim config As ConfigStore = item.GetConfig()
                With config
                    If .HasKey(field) Then
                        .SetValue(field, "", True, value)
                    Else
                        .AddValue(field, value)
                    End If
                End With
                item.SetConfig(config)
                Cache(name) = item.Serialize()
            End Set
        End Property

        ''' <summary>
        ''' Each get parses the stored string into a new TextValue, so edits to the returned object
        ''' are lost unless they are assigned back here. The setter serializes the value, adds the
        ''' key when missing and stores an empty string for Nothing.
        ''' </summary>
        Public Property CacheItem(ByVal name As String) As TextValue
            Get
                If Cache Is Nothing Then Return Nothing
                If Not Cache.ContainsKey(name) Then Return Nothing
                Return New TextValue(CStr(Cache(name)))
            End Get
            Set(ByVal value As TextValue)
                If Cache Is Nothing Then Cache = New Hashtable
                Dim text As String = ""
                If value IsNot Nothing Then text = value.Serialize()
                If Cache.ContainsKey(name) Then
                    Cache(name) = text
                Else
                    Cache.Add(name, text)
                End If
            End Set
        End Property

        ''' <summary>
        ''' Turns the cached item for name into a node with the given quantity. A name not in Cache
        ''' reads as Nothing, which CStr turns into an empty string, so the result is Nothing. An
        ''' item with an empty key also gives Nothing.
        ''' </summary>
        Friend Function ParseSalaryItem(ByVal name As String, Optional ByVal quantity As Double = 0) As ModelNode
            Try
                If name = "" Then Return Nothing
                Dim text As String = ""
                If text = "" Then text = CStr(Cache(name))
                If text <> "" Then
                    Dim item As New TextValue(text)
                    If item.GetKey() <> "" Then
                        Return item.ToNode(quantity)
                    End If
                End If
                Return Nothing
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(7580), "")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Reads or replaces the node list stored as text under name in Values, through ReadItems
        ''' and WriteItems.
        ''' </summary>
        Public Property Items(ByVal name As String) As ModelNode()
            Get
                Return ReadItems(name)
            End Get
            Set(ByVal value As ModelNode())
                WriteItems(name, value)
            End Set
        End Property

        ''' <summary>
        ''' Parses the list under name into one node per entry, with field 1 as the code and field 2
        ''' as the quantity. A code missing from Cache is created from Separators.Defaults, and its
        ''' item is stored in Cache. A code that still yields nothing leaves a Nothing slot in the
        ''' returned array. An unknown name or an empty list gives Nothing, as does an entry without
        ''' a field delimiter, since parts(1) then throws.
        ''' </summary>
        Private Function ReadItems(ByVal name As String) As ModelNode()
            Try
                Dim text As String = ""
                If text = "" Then text = ValueConverter.ToText(Values(name), "")
                If text = "" Then Return Nothing
                Dim needsReload As Boolean = False
                Dim entries As String() = Split(text, Separators.Separator)
                Dim parts As String()
                For i As Integer = 0 To entries.Length - 1
                    parts = Split(entries(i), StringTable.GetString(7610))
                    If parts(1) = "" Then
                        needsReload = True
                        Exit For
                    End If
                Next
                If needsReload Then text = ValueConverter.ToText(Values(name), "")
                entries = Split(text, Separators.Separator)
                text = ""
                Dim nodes(entries.Length - 1) As ModelNode
                Dim changed As Boolean = False
                Dim result As String = ""
                For i As Integer = 0 To entries.Length - 1
                    parts = Split(entries(i), StringTable.GetString(7616))
                    nodes(i) = ParseSalaryItem(parts(1), ValueConverter.ToDouble(parts(2), 0))
                    If nodes(i) Is Nothing Then
                        ' The flag passed to CreateItem is whether the stored quantity is
                        ' non-zero. The new item is cached under the node's own code, taken from
                        ' Text2.
                        nodes(i) = Separators.Defaults.CreateItem(parts(1), ValueConverter.ToDouble(parts(2), 0) <> 0, 0, Nothing, "")
                        If nodes(i) IsNot Nothing Then
                            With nodes(i)
                                CacheItem(nodes(i).GetText2()) = New TextValue(.GetText1(), .GetText2(), .GetText3(), .GetText4(), .GetText5(), .GetText6(), CStr(.GetNumber2()), "", "", .GetText8(), .GetText9())
                            End With
                        End If
                    End If
                    If nodes(i) Is Nothing Then
                        changed = True
                    Else
                        With nodes(i)
                            .SetNumber1(Math.Round(.GetNumber1(), 6))
                            .SetNumber2(Math.Round(.GetNumber2(), 6))
                            ' Numbers are rounded to 6 decimals, and the entry is rebuilt in the
                            ' order Text1, Text2, Number1, Text7, Text6, Text8, Text9, seven
                            ' fields in all.
                            result = result & Separators.Separator & .GetText1() & StringTable.GetString(7622) & .GetText2() & StringTable.GetString(7628) & CStr(.GetNumber1()) & StringTable.GetString(7634) & .GetText7() & StringTable.GetString(7640) & .GetText6() & StringTable.GetString(7646) & .GetText8() & StringTable.GetString(7652) & .GetText9()
                        End With
                    End If
                Next
                ' The list is rewritten only when some entry could not be built. The rewrite
                ' leaves those entries out, while an unchanged list keeps its original text.
                If changed Then
                    If result <> "" Then result = result.Substring(Separators.Separator.Length)
                    Values(name) = result
                End If
                Return nodes
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(7658), "")
                Return Nothing
            End Try
        End Function

        ''' <summary>
        ''' Serializes the nodes back into the list under name, each non-null node as seven fields
        ''' and entries joined by Separators.Separator. Nothing removes the list, and an array
        ''' holding only Nothing stores an empty string. The 6-decimal rounding is applied to the
        ''' caller's node objects themselves.
        ''' </summary>
        Private Function WriteItems(ByVal name As String, ByVal nodes As ModelNode()) As Boolean
            Try
                If name = "" Then Return False
                If Values Is Nothing Then Values = New Hashtable
                If nodes Is Nothing Then
                    If Values.ContainsKey(name) Then Values.Remove(name)
                    Return True
                End If
                Dim text As String = ""
                For i As Integer = 0 To nodes.Length - 1
                    If nodes(i) IsNot Nothing Then
                        With nodes(i)
                            .SetNumber1(Math.Round(.GetNumber1(), 6))
                            .SetNumber2(Math.Round(.GetNumber2(), 6))
                            text = text & Separators.Separator & .GetText1() & StringTable.GetString(7712) & .GetText2() & StringTable.GetString(7718) & CStr(.GetNumber1()) & StringTable.GetString(7724) & .GetText7() & StringTable.GetString(7730) & .GetText6() & StringTable.GetString(7736) & .GetText8() & StringTable.GetString(7742) & .GetText9()
                        End With
                    End If
                Next
                If text <> "" Then text = text.Substring(Separators.Separator.Length)
                If Values.ContainsKey(name) Then
                    Values(name) = text
                Else
                    Values.Add(name, text)
                End If
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(7748), "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Builds Pending as a reverse index from each trimmed code to the names of the Values
        ''' lists that contain it, with several names joined by a delimiter. For example, code X in
        ''' lists A and B maps to A, delimiter, B, in Hashtable key order. A list holding the same
        ''' code twice is named twice. Returns False when there are no lists, leaving Pending empty.
        ''' </summary>
        Friend Function ReloadIndex() As Boolean
            Try
                Pending = New Hashtable
                If Values Is Nothing Then Return False
                If Values.Count = 0 Then Return False
                Dim names(Values.Count - 1) As String
                Values.Keys.CopyTo(names, 0)
                For i As Integer = 0 To names.Length - 1
                    Dim name As String = names(i)
                    Dim text As String = CStr(Values(name))
                    If text <> "" Then
                        Dim entries As String() = Split(text, Separators.Separator)
                        For n As Integer = 0 To entries.Length - 1
                            If entries(n) <> "" Then
                                Dim parts As String() = Split(entries(n), StringTable.GetString(7802))
                                Dim code As String = Trim(parts(1))
                                If code <> "" Then
                                    If Pending.ContainsKey(code) Then
                                        Dim existing As String = CStr(Pending(code))
                                        Pending(code) = existing & StringTable.GetString(7808) & name
                                    Else
                                        Pending.Add(code, name)
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(7814), "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Returns the day amount for a cached item. The rate comes from the item's config; when
        ''' that is missing or 0, the default item's rate is used and copied into Cache. A rate of 0
        ''' gives 0. Otherwise the result is (BaseWage × sum of the four x allowances + rate ×
        ''' DailyWage × (1 + sum of the four y allowances)) / 26. For example, BaseWage 1000, x sum
        ''' 0.5, rate 2, DailyWage 100 and y sum 0.2 give (500 + 240) / 26, about 28.46.
        ''' </summary>
        Friend Function CalculateSalary(ByVal name As String, Optional ByVal defaultValue As Double = 0) As Double
            If name = "" Then Return defaultValue
            Dim item As TextValue = CacheItem(name)
            Dim rate As Double = 0
            If item IsNot Nothing Then
                rate = ValueConverter.ToDouble(item.GetConfig().GetValue(StringTable.GetString(7844), CStr(0), True), 0)
            End If
            If rate = 0 Then
                item = Separators.Defaults.FindItem(name)
                If item IsNot Nothing Then
                    rate = ValueConverter.ToDouble(item.GetConfig().GetValue(StringTable.GetString(7862), CStr(0), True), 0)
                    If rate <> 0 Then
                        ' A missing cached item receives the whole default item. An existing one
                        ' keeps its other data and only has its rate field set.
                        If CacheItem(name) Is Nothing Then
                            CacheItem(name) = item
                        Else
                            Dim cached As TextValue = CacheItem(name)
                            Dim config As ConfigStore = cached.GetConfig()
                            config.SetValue(StringTable.GetString(7880), "", True, CStr(rate))
                            cached.SetConfig(config)
                            CacheItem(name) = cached
                        End If
                    End If
                End If
            End If
            If rate = 0 Then Return 0
            Dim allowances As Double = AllowanceRate(mEnums.PhuCapNCEnum.xPCKhuVuc) + AllowanceRate(mEnums.PhuCapNCEnum.xPCLuuDong) + AllowanceRate(mEnums.PhuCapNCEnum.xPCTrachNhiem) + AllowanceRate(mEnums.PhuCapNCEnum.xPCDocHai)
            Dim factor As Double = 1 + AllowanceRate(mEnums.PhuCapNCEnum.yLuongPhu) + AllowanceRate(mEnums.PhuCapNCEnum.yPCKhoanTT) + AllowanceRate(mEnums.PhuCapNCEnum.yPCKoOnDinhSX) + AllowanceRate(mEnums.PhuCapNCEnum.yPCThuHut)
            Dim wage As Double = BaseWage
            Dim dayWage As Double = DailyWage
            ' Both sums read the document through AllowanceRate, so missing allowance entries
            ' count as 0.
            Return (wage * allowances + rate * dayWage * factor) / 26
        End Function

        ''' <summary>
        ''' Adds a cache item for each code in the calculator's four item lists that Cache does not
        ''' hold yet. Existing items are never overwritten, and the first list that contains a code
        ''' decides its item. Each new item has eleven fields: empty, code, prefix, Text4, Text5,
        ''' Text6, Number2 and four empty ones. Returns False when no calculator is given or on any
        ''' exception; items added before an exception stay.
        ''' </summary>
        Public Function AddCacheRows(ByVal calculator As PriceCalculator) As Boolean
            Dim code, prefix, text As String
            Try
                If calculator Is Nothing Then Return False
                With calculator
                    If .GetPrimaryItems() IsNot Nothing Then
                        If .GetPrimaryItems().Length > 0 Then
                            For i As Integer = 0 To .GetPrimaryItems().Length - 1
                                If .GetPrimaryItems()(i) IsNot Nothing Then
                                    With .GetPrimaryItems()(i)
                                        code = .GetText2()
                                        prefix = ""
                                        ' Only codes from the first two lists can get a prefix.
                                        ' The prefix is the code itself when the code starts with
                                        ' one of three fixed strings, and empty otherwise.
                                        If code.StartsWith(StringTable.GetString(7898)) Or code.StartsWith(StringTable.GetString(7904)) Or code.StartsWith(StringTable.GetString(7910)) Then
                                            prefix = code
                                        End If
                                        If Not Cache.ContainsKey(code) Then
                                            text = "" & Separators.Separator & code & Separators.Separator & prefix & Separators.Separator & .GetText4() & Separators.Separator & .GetText5() & Separators.Separator & .GetText6() & Separators.Separator & CStr(.GetNumber2()) & Separators.Separator & "" & Separators.Separator & "" & Separators.Separator & "" & Separators.Separator & ""
                                            Cache.Add(code, text)
                                        End If
                                    End With
                                End If
                            Next
                        End If
                    End If
                    If .GetSecondaryItems() IsNot Nothing Then
                        If .GetSecondaryItems().Length > 0 Then
                            For i As Integer = 0 To .GetSecondaryItems().Length - 1
                                If .GetSecondaryItems()(i) IsNot Nothing Then
                                    With .GetSecondaryItems()(i)
                                        code = .GetText2()
                                        prefix = ""
                                        If code.StartsWith(StringTable.GetString(7916)) Or code.StartsWith(StringTable.GetString(7922)) Or code.StartsWith(StringTable.GetString(7928)) Then
                                            prefix = code
                                        End If
                                        If Not Cache.ContainsKey(code) Then
                                            text = "" & Separators.Separator & code & Separators.Separator & prefix & Separators.Separator & .GetText4() & Separators.Separator & .GetText5() & Separators.Separator & .GetText6() & Separators.Separator & CStr(.GetNumber2()) & Separators.Separator & "" & Separators.Separator & "" & Separators.Separator & "" & Separators.Separator & ""
                                            Cache.Add(code, text)
                                        End If
                                    End With
                                End If
                            Next
                        End If
                    End If
                    If .GetTertiaryItems() IsNot Nothing Then
                        If .GetTertiaryItems().Length > 0 Then
                            For i As Integer = 0 To .GetTertiaryItems().Length - 1
                                If .GetTertiaryItems()(i) IsNot Nothing Then
                                    With .GetTertiaryItems()(i)
                                        code = .GetText2()
                                        ' Items from the third and fourth lists always get an
                                        ' empty prefix field.
                                        If Not Cache.ContainsKey(code) Then
                                            text = "" & Separators.Separator & code & Separators.Separator & "" & Separators.Separator & .GetText4() & Separators.Separator & .GetText5() & Separators.Separator & .GetText6() & Separators.Separator & CStr(.GetNumber2()) & Separators.Separator & "" & Separators.Separator & "" & Separators.Separator & "" & Separators.Separator & ""
                                            Cache.Add(code, text)
                                        End If
                                    End With
                                End If
                            Next
                        End If
                    End If
                    If .GetQuaternaryItems() IsNot Nothing Then
                        If .GetQuaternaryItems().Length > 0 Then
                            For i As Integer = 0 To .GetQuaternaryItems().Length - 1
                                If .GetQuaternaryItems()(i) IsNot Nothing Then
                                    With .GetQuaternaryItems()(i)
                                        code = .GetText2()
                                        If Not Cache.ContainsKey(code) Then
                                            text = "" & Separators.Separator & code & Separators.Separator & "" & Separators.Separator & .GetText4() & Separators.Separator & .GetText5() & Separators.Separator & .GetText6() & Separators.Separator & CStr(.GetNumber2()) & Separators.Separator & "" & Separators.Separator & "" & Separators.Separator & "" & Separators.Separator & ""
                                            Cache.Add(code, text)
                                        End If
                                    End With
                                End If
                            Next
                        End If
                    End If
                End With
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(7934), "")
                Return False
            End Try
        End Function
    End Class
End Namespace
