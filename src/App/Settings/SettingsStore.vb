' Holds a keyed set of settings entries, one of them marked active, and answers lookups and edits
' against them. LoadEntries empties the table and then loads the requested file. When the path
' qualifies, it also loads up to four groups of sibling files from the same folder; otherwise it
' loads only the file itself. Each accepted entry is keyed by its Status, and two merged, sorted
' name lists are rebuilt for FilterNames and FilterChildNames to search. Most lookups walk
' EntryNames in Hashtable order and stop at the first entry holding the key, while the record
' methods rewrite delimited text in entries' Values and Commit saves entries back. LoadEntries has
' to run before anything else, because it is where the table is created.
Imports System.IO
Imports App.Model
Imports Logging
Imports Reporting
Imports Resources2

Namespace App.Settings
    ''' <summary>
    ''' Entries are Payroll.SettingsStore objects, a separate type that shares this class's simple
    ''' name. This class adds the active key, the active module name and two name arrays derived
    ''' from all entries.
    ''' </summary>
    Friend Class SettingsStore

        'Key: tên mẫu, Value: đối tượng mẫu
        Private _entries As Hashtable
        'Tên mô-đun của mẫu đang được sử dụng
        Private _activeName As String
        'Tên mẫu mặc định
        Private _activeKey As String
        ''' <summary>
        ''' Only IsLoaded and SetIsLoaded touch this flag. LoadEntries reports success through its
        ''' return value and leaves the flag as it was.
        ''' </summary>
        Private _isLoaded As Boolean
        'Mảng danh sách tên các mẫu
        Private _names() As String
        ''' <summary>
        ''' RefreshChildNames fills this from every entry's SortedValues, merged and sorted, and
        ''' FilterChildNames reads it through ChildNames.
        ''' </summary>
        Private _childNames() As String

        'Trả về đối tượng mẫu ứng với tên key
        Public Function FindEntry(Optional ByVal key As String = "") As Payroll.SettingsStore
            ' An empty key falls back to the active key, and when that is empty too there is
            ' nothing to look up. Keys are compared by the Hashtable as given, untrimmed and
            ' case-sensitive, so "A " and "a" do not find "A".
            If key = "" Then key = _activeKey 'Nếu không có tên mẫu: lấy mẫu mặc định
            If key = "" Then Return Nothing
            ' _entries is created only in LoadEntries, so any lookup made before the first load
            ' reaches a null table and throws.
            If Not _entries.ContainsKey(key) Then Return Nothing
            Return _entries(key)
        End Function

        'Gán đối tượng mẫu entry cho tên key
        Public Sub StoreEntry(Optional ByVal key As String = "", Optional ByVal entry As Payroll.SettingsStore = Nothing)
            ' Uses the same fallback to the active key as FindEntry, and with neither key the call
            ' does nothing. Storing Nothing makes the key present while FindEntry still returns
            ' Nothing for it.
            If key = "" Then key = _activeKey
            If key = "" Then Return
            ' Replaces the value when the key exists and adds it otherwise, because Hashtable.Add
            ' throws on a key that is already present.
            If _entries.ContainsKey(key) Then
                _entries(key) = entry
            Else
                _entries.Add(key, entry)
            End If
        End Sub

        Public Function CurrentValue() As String
            ' Returns the active entry's Status, which PutEntry uses as the table key, or "" when
            ' there is no active key or no entry under it.
            If _activeKey = "" Then Return ""
            Dim entry As Payroll.SettingsStore = FindEntry(_activeKey)
            If entry Is Nothing Then Return ""
            Return entry.Status
        End Function

        Public Sub SetCurrentValue(ByVal value As String)
            If _activeKey = "" Then Return
            Dim entry As Payroll.SettingsStore = FindEntry(_activeKey)
            If entry Is Nothing Then Return
            ' Only the Status field changes, and the entry is put back under _activeKey.
            ' Afterwards the table key and the entry's Status can differ.
            entry.Status = value
            StoreEntry(_activeKey, entry)
        End Sub

        ''' <summary>
        ''' Holds the ModuleName of the last entry LoadEntries accepted. It is informational only
        ''' and is never used as a lookup key here.
        ''' </summary>
        Public Function ActiveName() As String
            Return _activeName
        End Function

        Public Sub SetActiveName(ByVal value As String)
            _activeName = value
        End Sub

        'Tên mẫu mặc định
        Public Function ActiveKey() As String
            Return _activeKey
        End Function

        ''' <summary>
        ''' The new key decides what FindEntry(""), the Current* accessors, GetNumber, AddRecord's
        ''' precondition and CreateItem's default section refer to. Nothing checks that an entry
        ''' exists under it.
        ''' </summary>
        Public Sub SetActiveKey(ByVal value As String)
            _activeKey = value
        End Sub

        'Đếm số mẫu
        Public Function Count() As Integer
            ' Like every table access here, this needs LoadEntries to have created the table
            ' first.
            Return _entries.Count
        End Function

        'Các key (tên) mẫu
        Public Function EntryNames() As String()
            ' Returns Nothing rather than an empty array when the table is empty, which is why
            ' callers test for both. The key order is Hashtable enumeration order, neither
            ' insertion order nor sorted, and every "first match" search in this class depends on
            ' it.
            If _entries.Count = 0 Then Return Nothing
            Dim keys(_entries.Count - 1) As String
            _entries.Keys.CopyTo(keys, 0)
            Return keys
        End Function

        'Thêm mẫu entry
        Public Function PutEntry(ByVal entry As Payroll.SettingsStore) As Boolean
            ' Status is required because it becomes the table key. A Nothing entry, or a Status
            ' that is blank after Trim, is rejected with False.
            If entry Is Nothing Then Return False
            ' Trim is used only for the blank test, so the key is stored untrimmed. An entry whose
            ' Status matches an existing key replaces that entry.
            If Trim(entry.Status) = "" Then Return False
            If _entries.ContainsKey(entry.Status) Then
                _entries(entry.Status) = entry
            Else
                _entries.Add(entry.Status, entry)
            End If
            Return True
        End Function

        'Bỏ mẫu key
        Public Function RemoveEntry(ByVal key As String) As Boolean
            ' Rejects a blank key. Unlike ContainsEntry, the lookup itself uses the key untrimmed,
            ' so padded input only matches a padded stored key.
            If Trim(key) = "" Then Return False
            If Not _entries.ContainsKey(key) Then Return False
            _entries.Remove(key)
            Return True
        End Function

        Public Function ContainsEntry(ByVal key As String) As Boolean
            ' The key is trimmed before the lookup, so a stored key that itself has leading or
            ' trailing spaces cannot be found here.
            Return _entries.ContainsKey(Trim(key))
        End Function

        Public Function IsLoaded() As Boolean
            Return _isLoaded
        End Function

        Public Sub SetIsLoaded(ByVal value As Boolean)
            _isLoaded = value
        End Sub

        'Khởi gán các mẫu từ tập tin path
        Public Function LoadEntries(ByVal path As String) As Boolean
            Dim files() As String
            Dim entry As Payroll.SettingsStore
            Dim loaded As Boolean
            Dim version As String
            Dim prefix As String
            Dim head As String
            Dim folder As String
            Dim i As Integer
            Try
                ' Each call starts from a fresh table and a blank module name, which drops all
                ' earlier entries. _activeKey is not reset and keeps its previous value unless a
                ' loaded file sets it.
                _entries = New Hashtable
                _activeName = ""
                loaded = False
                version = ""
                ' A missing file returns False after the table has already been emptied.
                If Not File.Exists(path) Then Return False
                ' Group loading happens only when the path contains one of four fixed marker
                ' strings. Any other path goes straight to the single-file load further down.
                If path.Contains(StringTable.GetString(7966)) Or path.Contains(StringTable.GetString(7980)) Or path.Contains(StringTable.GetString(7994)) Or path.Contains(StringTable.GetString(8008)) Then
                    ' Keeps the text after the last occurrence of the first separator, then splits
                    ' that text on a second separator. Its first part becomes head.
                    files = Split(path, StringTable.GetString(8022), -1, CompareMethod.Binary)
                    files = Split(files(files.Length - 1), StringTable.GetString(8028), -1, CompareMethod.Binary)
                    head = files(0)
                    ' The sibling search needs exactly three parts. Any other count skips all four
                    ' groups and leaves loading to the single-file fallback.
                    If files.Length = 3 Then
                        ' prefix joins the first two parts with a fixed joiner and then drops its
                        ' last two characters. For example, "ab" + J + "cdef" becomes "abJcd". If
                        ' the joined text has fewer than two characters, Substring throws and the
                        ' catch returns False.
                        prefix = files(0) & StringTable.GetString(8034) & files(1)
                        prefix = prefix.Substring(0, prefix.Length - 2)
                        If files.Length >= 3 Then
                            ' The version comes from the third part. With 10 or more characters it
                            ' is the two characters at index 2 and 3, so "xx12345678" gives "12".
                            ' With 8 or 9 characters it is the single character at index 2, so
                            ' "xx3abcde" gives "3". Anything shorter gives "".
                            If files(2).Length >= 10 Then
                                version = files(2).Substring(2, 2)
                            ElseIf files(2).Length >= 8 Then
                                version = files(2).Substring(2, 1)
                            End If
                        End If
                        ' When head, lowercased, equals a fixed string, the version is cleared, so
                        ' the search patterns below are built with nothing between the marker and
                        ' the suffix.
                        If head.ToLower() = StringTable.GetString(8040) Then version = ""
                        folder = AppPaths.AppEnvironment.GetFolderPart(path)

                        ' First of four blocks that differ only in their pattern strings, each
                        ' collecting one group of sibling files beside path. When the specific
                        ' prefix-and-version pattern matches nothing, a broader fixed pattern is
                        ' tried instead.
                        files = Directory.GetFiles(folder, prefix & StringTable.GetString(8064) & version & StringTable.GetString(8078))
                        If files Is Nothing Then
                            files = Directory.GetFiles(folder, StringTable.GetString(8092))
                        ElseIf files.Length = 0 Then
                            files = Directory.GetFiles(folder, StringTable.GetString(8118))
                        End If
                        If files IsNot Nothing Then
                            If files.Length > 0 Then
                                ' A fresh entry is created for each group so that one group's
                                ' loaded data never leaks into the next.
                                entry = New Payroll.SettingsStore
                                ' Full paths are compared case-insensitively, so the requested
                                ' file itself is preferred whenever it belongs to this group.
                                For i = 0 To files.Length - 1
                                    If files(i).ToLower() = path.ToLower() Then
                                        entry.LoadFile(files(i))
                                        Exit For
                                    End If
                                Next
                                ' If the requested file was not in the list, or loaded without
                                ' aliases, the last name in the list is loaded instead.
                                ' Directory.GetFiles gives no ordering guarantee, so which file
                                ' that is depends on the file system.
                                If entry.AliasCount() = 0 Then entry.LoadFile(files(files.Length - 1))
                                ' An entry counts as loaded only if it has at least one alias.
                                ' Each loaded group overwrites _activeName, so the last group
                                ' wins. _activeKey is set when the loaded file is the requested path.
                                If entry.AliasCount() > 0 Then
                                    ' PutEntry keys by Status, so a later group whose Status
                                    ' equals an earlier one's replaces it in the table.
                                    PutEntry(entry)
                                    loaded = True
                                    _activeName = entry.ModuleName
                                    If entry.LastPath.ToLower() = path.ToLower() Then _activeKey = entry.Status
                                End If
                            End If
                        End If

                        ' Second group, with the same steps as the block above. loaded and
                        ' _activeName carry over from earlier groups, so one success is enough for
                        ' the method to return True.
                        files = Directory.GetFiles(folder, prefix & StringTable.GetString(8144) & version & StringTable.GetString(8158))
                        If files Is Nothing Then
                            files = Directory.GetFiles(folder, StringTable.GetString(8172))
                        ElseIf files.Length = 0 Then
                            files = Directory.GetFiles(folder, StringTable.GetString(8198))
                        End If
                        If files IsNot Nothing Then
                            If files.Length > 0 Then
                                entry = New Payroll.SettingsStore
                                For i = 0 To files.Length - 1
                                    If files(i).ToLower() = path.ToLower() Then
                                        entry.LoadFile(files(i))
                                        Exit For
                                    End If
                                Next
                                If entry.AliasCount() = 0 Then entry.LoadFile(files(files.Length - 1))
                                If entry.AliasCount() > 0 Then
                                    PutEntry(entry)
                                    loaded = True
                                    _activeName = entry.ModuleName
                                    If entry.LastPath.ToLower() = path.ToLower() Then _activeKey = entry.Status
                                End If
                            End If
                        End If

                        ' Third group, with the same steps and its own pattern strings.
                        files = Directory.GetFiles(folder, prefix & StringTable.GetString(8224) & version & StringTable.GetString(8238))
                        If files Is Nothing Then
                            files = Directory.GetFiles(folder, StringTable.GetString(8252))
                        ElseIf files.Length = 0 Then
                            files = Directory.GetFiles(folder, StringTable.GetString(8278))
                        End If
                        If files IsNot Nothing Then
                            If files.Length > 0 Then
                                entry = New Payroll.SettingsStore
                                For i = 0 To files.Length - 1
                                    If files(i).ToLower() = path.ToLower() Then
                                        entry.LoadFile(files(i))
                                        Exit For
                                    End If
                                Next
                                If entry.AliasCount() = 0 Then entry.LoadFile(files(files.Length - 1))
                                If entry.AliasCount() > 0 Then
                                    PutEntry(entry)
                                    loaded = True
                                    _activeName = entry.ModuleName
                                    If entry.LastPath.ToLower() = path.ToLower() Then _activeKey = entry.Status
                                End If
                            End If
                        End If

                        ' Fourth and last group. Its _activeName, if it loads, is the one that
                        ' remains.
                        files = Directory.GetFiles(folder, prefix & StringTable.GetString(8304) & version & StringTable.GetString(8318))
                        If files Is Nothing Then
                            files = Directory.GetFiles(folder, StringTable.GetString(8332))
                        ElseIf files.Length = 0 Then
                            files = Directory.GetFiles(folder, StringTable.GetString(8358))
                        End If
                        If files IsNot Nothing Then
                            If files.Length > 0 Then
                                entry = New Payroll.SettingsStore
                                For i = 0 To files.Length - 1
                                    If files(i).ToLower() = path.ToLower() Then
                                        entry.LoadFile(files(i))
                                        Exit For
                                    End If
                                Next
                                If entry.AliasCount() = 0 Then entry.LoadFile(files(files.Length - 1))
                                If entry.AliasCount() > 0 Then
                                    PutEntry(entry)
                                    loaded = True
                                    _activeName = entry.ModuleName
                                    If entry.LastPath.ToLower() = path.ToLower() Then _activeKey = entry.Status
                                End If
                            End If
                        End If
                    End If
                End If
                ' Fallback when no group produced an entry, including every path without a marker.
                ' Here the result of LoadFile decides success instead of the alias count, and
                ' _activeKey is set unconditionally to the loaded Status.
                If Not loaded Then
                    entry = New Payroll.SettingsStore
                    If entry.LoadFile(path) Then
                        PutEntry(entry)
                        loaded = True
                        If _activeName = "" Then _activeName = entry.ModuleName
                        _activeKey = entry.Status
                    End If
                End If
                ' Both name caches are rebuilt from whatever ended up in the table, even when
                ' nothing loaded.
                RefreshNames()
                RefreshChildNames()
                Return loaded
            Catch ex As Exception
                ' Any exception, for example from Directory.GetFiles or LoadFile, is logged and
                ' reported as False. Entries added before the failure stay in the table, and the
                ' name caches are not rebuilt.
                ErrorLogger.LogError(ex, StringTable.GetString(8384), "")
                Return False
            End Try
        End Function

        'Lưu mẫu key, hoặc tất cả các mẫu nếu key rỗng
        Public Function Commit(Optional ByVal key As String = "", Optional ByVal flag As Boolean = False) As Boolean
            Dim entry As Payroll.SettingsStore
            Dim keys() As String
            Try
                ' A non-blank key saves only that entry, looked up untrimmed. An unknown key
                ' returns False without saving anything.
                If Trim(key) <> "" Then
                    entry = FindEntry(key)
                    If entry Is Nothing Then Return False
                    Return entry.SaveFile("", True, flag)
                End If
                ' An empty key saves every entry, and an empty table returns False.
                keys = EntryNames()
                If keys Is Nothing Then Return False
                Dim saved As Boolean = True
                For i As Integer = 0 To keys.Length - 1
                    entry = FindEntry(keys(i))
                    ' VB's And evaluates both operands, and SaveFile sits on the left, so every
                    ' entry is saved even after an earlier failure. For example, results True,
                    ' False, True leave saved False, while all three files were still written.
                    If entry IsNot Nothing Then saved = entry.SaveFile("", True, flag) And saved
                Next
                Return saved
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(8432), "")
                Return False
            End Try
        End Function

        Public Function LookupValue(ByVal key As String) As String
            Dim keys() As String
            Dim entry As Payroll.SettingsStore
            ' Scans each entry's Aliases in EntryNames order and returns the first value stored
            ' under key. A miss returns "", which looks the same as a stored empty value.
            keys = EntryNames()
            If keys Is Nothing Then Return ""
            If keys.Length = 0 Then Return ""
            For i As Integer = 0 To keys.Length - 1
                entry = FindEntry(keys(i))
                If entry IsNot Nothing Then
                    If entry.Aliases IsNot Nothing Then
                        ' CStr turns a stored Nothing into "", so that case also reads as a miss.
                        If entry.Aliases.ContainsKey(key) Then Return CStr(entry.Aliases(key))
                    End If
                End If
            Next
            Return ""
        End Function

        Public Function ResolveValue(ByVal key As String, Optional ByRef section As String = "") As String
            Dim keys() As String
            Dim entry As Payroll.SettingsStore
            ' Works like LookupValue but searches Cache, and reports through the ByRef section
            ' which entry held the key. section keeps the caller's value when nothing matches.
            keys = EntryNames()
            If keys Is Nothing Then Return ""
            If keys.Length = 0 Then Return ""
            For i As Integer = 0 To keys.Length - 1
                entry = FindEntry(keys(i))
                If entry IsNot Nothing Then
                    If entry.Cache IsNot Nothing Then
                        If entry.Cache.ContainsKey(key) Then
                            ' section receives the entry's Status rather than the table key. The
                            ' two coincide for entries added through PutEntry, and SetNumber
                            ' relies on that to find the entry again.
                            section = entry.Status
                            Return CStr(entry.Cache(key))
                        End If
                    End If
                End If
            Next
            Return ""
        End Function

        Public Function AssignValue(ByVal key As String, ByVal value As String) As Boolean
            Dim keys() As String
            Dim entry As Payroll.SettingsStore
            keys = EntryNames()
            If keys Is Nothing Then Return False
            If keys.Length = 0 Then Return False
            ' Changes only the first entry whose Cache already holds the key, and never adds a
            ' key. Returns False when no entry has it.
            For i As Integer = 0 To keys.Length - 1
                entry = FindEntry(keys(i))
                If entry IsNot Nothing Then
                    If entry.Cache IsNot Nothing Then
                        If entry.Cache.ContainsKey(key) Then
                            entry.Cache(key) = value
                            ' StoreEntry puts the same entry object back under the key it was
                            ' found by.
                            StoreEntry(keys(i), entry)
                            Return True
                        End If
                    End If
                End If
            Next
            Return False
        End Function

        'Danh sách Values của mẫu mặc định
        Public Function CurrentAttributes() As Hashtable
            ' With no active entry a new empty Hashtable is returned, so anything a caller adds to
            ' it is not kept.
            Dim entry As Payroll.SettingsStore = FindEntry(_activeKey)
            If entry Is Nothing Then Return New Hashtable
            Return entry.Values
        End Function

        Public Sub SetCurrentAttributes(ByVal values As Hashtable)
            Dim entry As Payroll.SettingsStore = FindEntry(_activeKey)
            If entry Is Nothing Then Return
            ' Replaces the active entry's whole Values table. Does nothing when there is no active
            ' entry.
            entry.Values = values
            StoreEntry(_activeKey, entry)
        End Sub

        ''' <summary>
        ''' Returns the active entry's Cache, which GetNumber and AddRecord read. It can still be
        ''' Nothing when that entry has no Cache, which GetNumber checks for.
        ''' </summary>
        Public Function CurrentProperties() As Hashtable
            Dim entry As Payroll.SettingsStore = FindEntry(_activeKey)
            If entry Is Nothing Then Return New Hashtable
            Return entry.Cache
        End Function

        Public Sub SetCurrentProperties(ByVal values As Hashtable)
            Dim entry As Payroll.SettingsStore = FindEntry(_activeKey)
            If entry Is Nothing Then Return
            ' Replaces the active entry's whole Cache. Does nothing when there is no active entry.
            entry.Cache = values
            StoreEntry(_activeKey, entry)
        End Sub

        Public Function Names() As String()
            Return _names
        End Function

        ''' <summary>
        ''' A value set here lasts only until the next RefreshNames, which LoadEntries always runs
        ''' and FilterNames runs when the list is Nothing.
        ''' </summary>
        Public Sub SetNames(ByVal values() As String)
            _names = values
        End Sub

        Public Function ChildNames() As String()
            Return _childNames
        End Function

        Public Sub SetChildNames(ByVal values() As String)
            _childNames = values
        End Sub

        'Xác định danh sách các mẫu khớp với pattern
        Public Function FilterNames(ByVal pattern As String) As String()
            Dim parts() As String
            Dim matches() As String
            Try
                ' An empty pattern returns the cached list as it stands, possibly Nothing, without
                ' refreshing it.
                If pattern = "" Then Return Names()
                ' The list is rebuilt lazily, and only when it is Nothing. An empty array is kept
                ' as is.
                If Names() Is Nothing Then RefreshNames()
                If Names() Is Nothing Then Return Nothing
                ' A pattern containing the splitter is treated as several terms that must all
                ' appear. Filter with Include True and text comparison keeps the items containing
                ' a term case-insensitively, so terms "ab" and "x" keep "XAB1" and drop "AB1".
                parts = Split(pattern, StringTable.GetString(8480), -1, CompareMethod.Binary)
                If parts.Length > 1 Then
                    matches = Names()
                    For i As Integer = 0 To parts.Length - 1
                        If Trim(parts(i)) <> "" Then matches = Filter(matches, Trim(parts(i)), True, CompareMethod.Text)
                    Next
                Else
                    ' A single-term pattern is used untrimmed, unlike the split terms above.
                    matches = Filter(Names(), pattern, True, CompareMethod.Text)
                End If
                If matches IsNot Nothing Then
                    If matches.Length > 1 Then
                        ' Reordering happens only when there is more than one match and the
                        ' uppercased pattern equals one of two fixed strings.
                        pattern = pattern.ToUpper()
                        If pattern.ToUpper() = StringTable.GetString(8486) Or pattern = StringTable.GetString(8492) Then
                            pattern = matches(matches.Length - 1)
                            ' The last match is split on Separators.Separator and moved to the
                            ' front when its second field equals a fixed string. That match must
                            ' contain at least one separator; otherwise parts(1) throws and the
                            ' catch returns Nothing.
                            parts = Split(pattern, Separators.Separator, -1, CompareMethod.Binary)
                            If parts(1) = StringTable.GetString(8500) Then
                                Dim moved(matches.Length - 1) As String
                                moved(0) = pattern
                                ' For example, matches A, B, C with C qualifying become C, A, B.
                                ' Only the first Length-1 items are copied after C, so C does not
                                ' appear twice.
                                Array.Copy(matches, 0, moved, 1, matches.Length - 1)
                                matches = moved
                                moved = Nothing
                            End If
                        End If
                    End If
                End If
                Return matches
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(8508), "")
                Return Nothing
            End Try
        End Function

        Public Function FilterChildNames(ByVal text As String, Optional ByVal mode As String = "") As String()
            Dim lines() As String
            Dim tokens() As String
            ' mode narrows ChildNames before the text search. An empty or unrecognised mode leaves
            ' the list unchanged.
            lines = ChildNames()
            If mode = StringTable.GetString(8544) Then
                ' The token is wrapped in Separators.Separator on both sides, so it matches only a
                ' field bounded by separators on both sides, not a part of a longer field. The
                ' match ignores case.
                lines = Filter(lines, Separators.Separator & StringTable.GetString(8552) & Separators.Separator, True, CompareMethod.Text)
            ElseIf mode = StringTable.GetString(8560) Then
                lines = Filter(lines, Separators.Separator & StringTable.GetString(8568) & Separators.Separator, True, CompareMethod.Text)
            ElseIf mode = StringTable.GetString(8576) Then
                lines = Filter(lines, Separators.Separator & StringTable.GetString(8584) & Separators.Separator, True, CompareMethod.Text)
            ElseIf mode = StringTable.GetString(8592) Then
                ' This mode excludes rather than keeps (Include False): a line is dropped if it
                ' contains any of the three tokens in separator-bounded form.
                lines = Filter(lines, Separators.Separator & StringTable.GetString(8598) & Separators.Separator, False, CompareMethod.Text)
                lines = Filter(lines, Separators.Separator & StringTable.GetString(8606) & Separators.Separator, False, CompareMethod.Text)
                lines = Filter(lines, Separators.Separator & StringTable.GetString(8614) & Separators.Separator, False, CompareMethod.Text)
            End If
            ' With empty text, only the mode filter applies.
            If text = "" Then Return lines
            ' Each non-blank, trimmed token from text must appear in a line, ignoring case, as in
            ' FilterNames.
            tokens = Split(text, StringTable.GetString(8622), -1, CompareMethod.Binary)
            For i As Integer = 0 To tokens.Length - 1
                If Trim(tokens(i)) <> "" Then lines = Filter(lines, Trim(tokens(i)), True, CompareMethod.Text)
            Next
            Return lines
        End Function

        'Tập hợp danh sách tên từ tất cả các mẫu
        Friend Function RefreshNames() As Boolean
            Dim keys() As String
            Dim lines() As String
            Dim offset As Integer
            Dim entry As Payroll.SettingsStore
            Try
                ' The list is rebuilt from scratch on every call rather than added to.
                _names = Nothing
                keys = EntryNames()
                If keys IsNot Nothing Then
                    If keys.Length > 0 Then
                        For i As Integer = 0 To keys.Length - 1
                            entry = FindEntry(keys(i))
                            If entry IsNot Nothing Then
                                lines = entry.Lines
                                If lines IsNot Nothing Then
                                    ' The first entry's array is used as is, and later arrays are
                                    ' appended to it.
                                    If _names Is Nothing Then
                                        _names = lines
                                    Else
                                        offset = _names.Length
                                        ' For example, with 3 names held and 2 new lines, offset
                                        ' is 3, the upper bound becomes 4 (five slots) and the
                                        ' lines are copied to indices 3 and 4. An empty lines
                                        ' array leaves the size unchanged.
                                        ReDim Preserve _names(offset + lines.Length - 1)
                                        lines.CopyTo(_names, offset)
                                    End If
                                End If
                            End If
                        Next
                        entry = Nothing
                    End If
                End If
                ' Sorted with the default string comparer. Duplicate names coming from different
                ' entries are kept.
                Array.Sort(_names)
                lines = Nothing
                keys = Nothing
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(8628), "")
                Return False
            End Try
        End Function

        Friend Function RefreshChildNames() As Boolean
            Dim keys() As String
            Dim lines() As String
            Dim offset As Integer
            Dim entry As Payroll.SettingsStore
            Try
                ' Same merge-and-sort as RefreshNames, but it gathers each entry's SortedValues
                ' into _childNames.
                _childNames = Nothing
                keys = EntryNames()
                If keys IsNot Nothing Then
                    If keys.Length > 0 Then
                        For i As Integer = 0 To keys.Length - 1
                            entry = FindEntry(keys(i))
                            If entry IsNot Nothing Then
                                lines = entry.SortedValues
                                If lines IsNot Nothing Then
                                    If _childNames Is Nothing Then
                                        _childNames = lines
                                    Else
                                        offset = _childNames.Length
                                        ReDim Preserve _childNames(offset + lines.Length - 1)
                                        lines.CopyTo(_childNames, offset)
                                    End If
                                End If
                            End If
                        Next
                        entry = Nothing
                    End If
                End If
                Array.Sort(_childNames)
                lines = Nothing
                keys = Nothing
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(8662), "")
                Return False
            End Try
        End Function

        Public Function GetNumber(ByVal key As String, Optional ByVal defaultValue As Double = 0) As Double
            ' Reads only the active entry's Cache. A blank key, a missing Cache or a missing key
            ' all return defaultValue.
            If key = "" Then Return defaultValue
            If CurrentProperties() Is Nothing Then Return defaultValue
            If Not CurrentProperties().ContainsKey(key) Then Return defaultValue
            Dim item As New Catalogue.TextValue(CStr(CurrentProperties().Item(key)))
            ' Once the key exists, a value part that is not numeric gives 0 rather than
            ' defaultValue. For example, with defaultValue 5 and a non-numeric stored value, the
            ' result is 0.
            Return Converters.ValueConverter.ToDouble(item.GetValueText(), 0)
        End Function

        Public Function SetNumber(ByVal key As String, ByVal value As Double) As Boolean
            Dim item As Catalogue.TextValue
            Try
                Dim text As String
                Dim section As String = ""
                ' ResolveValue finds the first entry, in EntryNames order, whose Cache holds the
                ' key, and puts that entry's Status into section.
                text = ResolveValue(key, section)
                If text = "" Then Return False
                item = New Catalogue.TextValue(text)
                If item.GetKey() = "" Then Return False
                ' Only values that are not above zero get overwritten. A stored 5 returns False
                ' and stays 5, while a stored 0 or -1 becomes value. A value part CDbl cannot
                ' convert throws and ends in False.
                If CDbl(item.GetValueText()) > 0 Then Return False
                item.SetValueText(CStr(value))
                ' The entry is found again through section. If no entry is stored under that
                ' Status, the With block throws and the catch returns False.
                With FindEntry(section)
                    ' The Add branch covers an entry found under section whose Cache does not
                    ' itself hold the key.
                    If .Cache.ContainsKey(key) Then
                        .Cache(key) = item.Serialize()
                    Else
                        .Cache.Add(key, item.Serialize())
                    End If
                End With
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(8708), "")
                Return False
            End Try
        End Function

        Public Function FindInheritedValue(ByVal key As String) As String
            Dim keys() As String
            Dim entry As Payroll.SettingsStore
            Try
                ' Returns the table key of the first entry, in EntryNames order, whose Values
                ' contains the key, or "" when none does. Entries whose Aliases is Nothing are
                ' skipped, although Aliases is not otherwise read here.
                keys = EntryNames()
                If keys Is Nothing Then Return ""
                If keys.Length = 0 Then Return ""
                For i As Integer = 0 To keys.Length - 1
                    entry = FindEntry(keys(i))
                    If entry IsNot Nothing Then
                        If entry.Aliases IsNot Nothing Then
                            If entry.Values.ContainsKey(key) Then Return keys(i)
                        End If
                    End If
                Next
                Return ""
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(8764), "")
                Return ""
            End Try
        End Function

        Public Function FindMatchingNames(ByVal key As String) As String()
            Dim keys() As String
            Dim found As Integer
            Dim matches() As String
            Dim entry As Payroll.SettingsStore
            Try
                ' Collects, in EntryNames order, the table key of every entry with Aliases set
                ' whose Cache holds the key. Returns Nothing, not an empty array, when nothing
                ' matches.
                keys = EntryNames()
                If keys Is Nothing Then Return Nothing
                If keys.Length = 0 Then Return Nothing
                matches = Nothing
                found = 0
                For i As Integer = 0 To keys.Length - 1
                    entry = FindEntry(keys(i))
                    If entry IsNot Nothing Then
                        If entry.Aliases IsNot Nothing Then
                            If entry.Cache.ContainsKey(key) Then
                                ' The array grows by one slot per match, so found ends up equal to
                                ' its length.
                                ReDim Preserve matches(found)
                                matches(found) = keys(i)
                                found += 1
                            End If
                        End If
                    End If
                Next
                Return matches
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(8828), "")
                Return Nothing
            End Try
        End Function

        Public Function CreateItem(ByVal key As String, Optional ByVal amount As Double = 0, Optional ByVal section As String = "") As ModelNode
            Dim text As String
            Dim item As Catalogue.TextValue
            Try
                ' With an empty section the active entry is used. A key missing from the Hashtable
                ' reads as Nothing, and ToText is given "" as its fallback.
                If key = "" Then Return Nothing
                If section = "" Then
                    ' If no entry exists under the section, or no active entry exists, reading
                    ' .Cache throws and the catch returns Nothing.
                    text = Converters.ValueConverter.ToText(FindEntry("").Cache(key), "")
                Else
                    text = Converters.ValueConverter.ToText(FindEntry(section).Cache(key), "")
                End If
                ' When the entry has nothing for the key, the value from
                ' Separators.Defaults.DefaultValues is used instead.
                If text = "" Then text = CStr(Separators.Defaults.DefaultValues(key))
                If text = "" Then Return Nothing
                item = New Catalogue.TextValue(text)
                ' Only a parse that yields a non-empty key becomes a node, with amount passed to
                ' ToNode.
                If item.GetKey() <> "" Then Return item.ToNode(amount)
                Return Nothing
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(8892), "")
                Return Nothing
            End Try
        End Function

        Public Function BuildItems(ByVal key As String, Optional ByVal section As String = "") As ModelNode()
            Dim parts() As String
            Dim fields() As String
            Dim items() As ModelNode
            Dim text As String
            Dim hasEmpty As Boolean
            Dim hasMissing As Boolean
            Dim source As String
            Try
                source = ""
                ' With no section given, the first entry whose Values holds the key supplies the
                ' record list.
                If section = "" Then section = FindInheritedValue(key)
                ' The entry's text is tried first and then Separators.Defaults.DefaultFiles. With
                ' neither available, the call returns Nothing.
                If section <> "" Then source = Converters.ValueConverter.ToText(FindEntry(section).Values(key), "")
                If source = "" Then source = Converters.ValueConverter.ToText(Separators.Defaults.DefaultFiles(key), "")
                If source = "" Then Return Nothing
                hasEmpty = False
                ' First pass over the records, checking whether any record has an empty second
                ' field. Every record must have at least two fields, or the index throws.
                parts = Split(source, Separators.Separator, -1, CompareMethod.Binary)
                For i As Integer = 0 To parts.Length - 1
                    fields = Split(parts(i), StringTable.GetString(8930), -1, CompareMethod.Binary)
                    If fields(1) = "" Then
                        hasEmpty = True
                        Exit For
                    End If
                Next
                ' Second pass, which gives each record its own slot in items.
                parts = Split(source, Separators.Separator, -1, CompareMethod.Binary)
                source = ""
                ReDim items(parts.Length - 1)
                hasMissing = False
                text = ""
                ' Each record gets a slot. Records that CreateItem cannot build are left out of
                ' the returned array, and fields(1) and fields(2) must exist or the whole call
                ' returns Nothing.
                For i As Integer = 0 To parts.Length - 1
                    fields = Split(parts(i), StringTable.GetString(8936), -1, CompareMethod.Binary)
                    ' fields(1) is the item key and fields(2) the amount, which becomes 0 when not
                    ' numeric. section is passed along, so the item is looked up in the same entry
                    ' that supplied the records.
                    items(i) = CreateItem(fields(1), Converters.ValueConverter.ToDouble(fields(2), 0), section)
                    If items(i) Is Nothing Then
                        hasMissing = True
                    Else
                        With items(i)
                            ' Both numbers are rounded to six decimals with Math.Round's default
                            ' midpoint handling, so 1.23456789 becomes 1.234568.
                            .SetNumber1(Math.Round(.GetNumber1(), 6))
                            .SetNumber2(Math.Round(.GetNumber2(), 6))
                            text = text & Separators.Separator & .GetText1() & StringTable.GetString(8942) & .GetText2() & StringTable.GetString(8948) & CStr(.GetNumber1()) & StringTable.GetString(8954) & .GetText7() & StringTable.GetString(8960) & .GetText6() & StringTable.GetString(8966) & .GetText8() & StringTable.GetString(8972) & .GetText9()
                        End With
                    End If
                Next
                ' For example, with records R1, R2 and R3 where only R2 cannot be built, the
                ' result holds the nodes for R1 and R3, in that order.
                Return Array.FindAll(items, Function(node) node IsNot Nothing)
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(8978), "")
                Return Nothing
            End Try
        End Function

        Public Function LookupSection(ByVal key As String) As Catalogue.ConfigStore
            Dim keys() As String
            Dim section As Catalogue.ConfigStore
            ' Never returns Nothing. Every miss, including a blank key, yields a new empty
            ' ConfigStore("").
            If key = "" Then Return New Catalogue.ConfigStore("")
            keys = FindMatchingNames(key)
            If keys Is Nothing Then Return New Catalogue.ConfigStore("")
            If keys.Length = 0 Then Return New Catalogue.ConfigStore("")
            For i As Integer = 0 To keys.Length - 1
                ' The first non-empty section wins, so a matching entry that holds an empty
                ' section under the key is passed over.
                section = FindEntry(keys(i)).CacheEntry(key)
                If section IsNot Nothing Then
                    ' Returns the first section, in FindMatchingNames order, whose Count() is
                    ' positive.
                    If section.Count() > 0 Then Return section
                End If
            Next
            Return New Catalogue.ConfigStore("")
        End Function

        Public Sub AddSection(ByVal key As String, ByVal section As Catalogue.ConfigStore)
            Dim keys() As String
            ' Writes the given section under the key into every entry whose Cache holds the key. A
            ' blank key or no matching entry makes this a no-op.
            If key = "" Then Return
            keys = FindMatchingNames(key)
            If keys Is Nothing Then Return
            If keys.Length = 0 Then Return
            For i As Integer = 0 To keys.Length - 1
                FindEntry(keys(i)).CacheEntry(key) = section
            Next
        End Sub

        Public Function GetSectionValue(ByVal key As String, ByVal name As String) As String
            ' Safe to chain without a null check only because LookupSection always returns a
            ' store, empty on a miss.
            Return LookupSection(key).GetValue(name, "", True)
        End Function

        Public Sub SetSectionValue(ByVal key As String, ByVal name As String, ByVal value As String)
            Dim section As Catalogue.ConfigStore
            If key = "" Then Return
            ' Gets the first non-empty section or a fresh empty one, updates the name if present
            ' and adds it otherwise.
            section = LookupSection(key)
            If section Is Nothing Then Return
            With section
                If .HasKey(name) Then
                    .SetValue(name, "", True, value)
                Else
                    .AddValue(name, value)
                End If
            End With
            ' Writes the section back into every matching entry. When no entry's Cache holds the
            ' key, nothing is written and the change is lost.
            AddSection(key, section)
        End Sub

        Public Function GetItems(ByVal key As String) As ModelNode()
            Dim keys() As String
            Dim records() As String
            Dim fields() As String
            Dim items() As ModelNode
            Dim found As Integer
            Dim text As String
            Dim values As Hashtable
            Try
                ' Uses the first matching entry whose Values text for the key is non-empty. Later
                ' entries are ignored even if they also hold records.
                If key = "" Then Return Nothing
                keys = FindMatchingNames(key)
                If keys Is Nothing Then Return Nothing
                If keys.Length = 0 Then Return Nothing
                text = ""
                For i As Integer = 0 To keys.Length - 1
                    values = FindEntry(keys(i)).Values
                    If values.ContainsKey(key) Then
                        text = CStr(values(key))
                        If text <> "" Then Exit For
                    End If
                    values = Nothing
                Next
                If text = "" Then Return Nothing
                ' Records are split on Separators.Separator, and empty records are skipped.
                records = Split(text, Separators.Separator, -1, CompareMethod.Binary)
                items = Nothing
                found = 0
                For i As Integer = 0 To records.Length - 1
                    text = records(i)
                    If text <> "" Then
                        fields = Split(text, StringTable.GetString(9028), -1, CompareMethod.Binary)
                        ' Only records with exactly four fields are used. Others are skipped
                        ' without notice.
                        If fields.Length = 4 Then
                            ReDim Preserve items(found)
                            ' The item is built with an empty section, so from the active entry's
                            ' Cache, not from the entry that held the record text.
                            items(found) = CreateItem(fields(0), 0, "")
                            If items(found) IsNot Nothing Then
                                With items(found)
                                    ' A second field CDbl cannot convert throws, and the whole
                                    ' call returns Nothing.
                                    .SetNumber1(CDbl(fields(1)))
                                    .SetText8(fields(2))
                                    .SetText9(fields(3))
                                End With
                                ' The slot is allocated before the build, and found advances only
                                ' on success, so the next record reuses a slot whose build failed.
                                ' Returns Nothing when no record qualified.
                                found += 1
                            End If
                        End If
                    End If
                Next
                Return items
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(9034), "")
                Return Nothing
            End Try
        End Function

        Public Function AddRecord(ByVal key As String, ByVal category As String, ByVal code As String, ByVal amount As Double, ByVal unit As String, ByVal kind As String, ByVal note As String, ByVal extra As String) As Boolean
            Dim keys() As String
            Dim parts() As String
            Dim fields() As String
            Dim text As String
            Try
                ' Rejects an empty key or code and a code equal to the key.
                If key = "" Then Return False
                If code = key Then Return False
                If code = "" Then Return False
                ' The key must be present in the active entry's Cache, even though the writes
                ' below go to every entry FindMatchingNames returns.
                If Not CurrentProperties().ContainsKey(key) Then Return False
                keys = FindMatchingNames(key)
                If keys Is Nothing Then Return False
                If keys.Length = 0 Then Return False
                ' Every matching entry is updated, and True is returned once the loop completes,
                ' however many entries changed.
                For i As Integer = 0 To keys.Length - 1
                    With FindEntry(keys(i))
                        If .Values.ContainsKey(key) Then
                            text = CStr(.Values(key))
                            If text = "" Then
                                ' A record has seven fields: category, code, amount, unit, kind,
                                ' note and extra, joined by fixed delimiters. code is the second
                                ' field, which the replace branch, UpdateRecord and RemoveRecord
                                ' match on.
                                text = category & StringTable.GetString(9068) & code & StringTable.GetString(9074) & CStr(amount) & StringTable.GetString(9080) & unit & StringTable.GetString(9086) & kind & StringTable.GetString(9092) & note & StringTable.GetString(9098) & extra
                                .Values(key) = text
                            ElseIf text.Contains(code & StringTable.GetString(9104)) Then
                                parts = Split(text, Separators.Separator, -1, CompareMethod.Binary)
                                text = ""
                                For j As Integer = 0 To parts.Length - 1
                                    fields = Split(parts(j), StringTable.GetString(9110), -1, CompareMethod.Binary)
                                    If fields.Length > 1 AndAlso fields(1) = code Then
                                        parts(j) = category & StringTable.GetString(9116) & code & StringTable.GetString(9122) & CStr(amount) & StringTable.GetString(9128) & unit & StringTable.GetString(9134) & kind & StringTable.GetString(9140) & note & StringTable.GetString(9146) & extra
                                    End If
                                    text = text & Separators.Separator & parts(j)
                                Next
                                ' The loop puts a separator before every record, so one leading
                                ' separator is cut off. Records "a" and "b" give SEP a SEP b,
                                ' which becomes a SEP b.
                                If text <> "" Then text = text.Substring(Separators.Separator.Length)
                                .Values(key) = text
                            Else
                                ' No record mentions code, so the new record is appended at the
                                ' end.
                                text = text & Separators.Separator & category & StringTable.GetString(9152) & code & StringTable.GetString(9158) & CStr(amount) & StringTable.GetString(9164) & unit & StringTable.GetString(9170) & kind & StringTable.GetString(9176) & note & StringTable.GetString(9182) & extra
                                .Values(key) = text
                            End If
                        Else
                            ' This entry's Values lacks the key, so it is added holding just the
                            ' one record.
                            text = category & StringTable.GetString(9188) & code & StringTable.GetString(9194) & CStr(amount) & StringTable.GetString(9200) & unit & StringTable.GetString(9206) & kind & StringTable.GetString(9212) & note & StringTable.GetString(9218) & extra
                            .Values.Add(key, text)
                        End If
                    End With
                Next
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(9224), "")
                Return False
            End Try
        End Function

        Public Function UpdateRecord(ByVal key As String, ByVal code As String, ByVal value As String, ByVal kind As String) As Boolean
            Dim keys() As String
            Dim records() As String
            Dim fields() As String
            Dim text As String
            Try
                If key = "" Then Return False
                If code = key Then Return False
                If code = "" Then Return False
                ' kind must appear, wrapped in two fixed delimiters, inside a fixed list string,
                ' which restricts it to the listed names before any entry is touched.
                If Not StringTable.GetString(9266).Contains(StringTable.GetString(9348) & kind & StringTable.GetString(9354)) Then Return False
                keys = FindMatchingNames(key)
                If keys Is Nothing Then Return False
                If keys.Length = 0 Then Return False
                ' Every matching entry is edited, and True is returned even when no record carries
                ' the code.
                For i As Integer = 0 To keys.Length - 1
                    With FindEntry(keys(i))
                        If .Values.ContainsKey(key) Then
                            text = CStr(.Values(key))
                            If text <> "" Then
                                ' An entry whose text does not contain code followed by its
                                ' delimiter is left untouched.
                                If text.Contains(code & StringTable.GetString(9360)) Then
                                    records = Split(text, Separators.Separator, -1, CompareMethod.Binary)
                                    text = ""
                                    For j As Integer = 0 To records.Length - 1
                                        If records(j) <> "" Then
                                            fields = Split(records(j), StringTable.GetString(9366), -1, CompareMethod.Binary)
                                            ' Records with fewer than seven fields pass through
                                            ' unchanged.
                                            If fields.Length >= 7 Then
                                                If fields(1) = code Then
                                                    ' kind selects one field among index 0 and indexes 2
                                                    ' to 6, so the code in field 1 never changes. A
                                                    ' listed kind that matches no Case rebuilds the
                                                    ' record unchanged.
                                                    Select Case kind
                                                        Case StringTable.GetString(9372)
                                                            fields(0) = value
                                                        Case StringTable.GetString(9386)
                                                            fields(2) = value
                                                        Case StringTable.GetString(9394)
                                                            fields(3) = value
                                                        Case StringTable.GetString(9404)
                                                            fields(4) = value
                                                        Case StringTable.GetString(9420)
                                                            fields(5) = value
                                                        Case StringTable.GetString(9440)
                                                            fields(6) = value
                                                    End Select
                                                    ' The record is rebuilt from exactly seven fields,
                                                    ' so anything past the seventh is dropped. An
                                                    ' eight-field record whose code matches loses its
                                                    ' last field.
                                                    records(j) = fields(0) & StringTable.GetString(9460) & fields(1) & StringTable.GetString(9466) & fields(2) & StringTable.GetString(9472) & fields(3) & StringTable.GetString(9478) & fields(4) & StringTable.GetString(9484) & fields(5) & StringTable.GetString(9490) & fields(6)
                                                End If
                                            End If
                                        End If
                                        ' Every record, including empty and unmatched ones, is
                                        ' appended again in its original order.
                                        text = text & Separators.Separator & records(j)
                                    Next
                                    If text <> "" Then text = text.Substring(Separators.Separator.Length)
                                    .Values(key) = text
                                End If
                            End If
                        End If
                    End With
                Next
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(9496), "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' This removes from every matching entry each record that starts with
        ''' the marker and code prefix, then writes back what is left. It returns False as soon as
        ''' an entry's text is empty, and entries already visited stay modified.
        ''' </summary>
        Public Function RemoveRecord(ByVal key As String, ByVal code As String) As Boolean
            Dim keys() As String
            Dim records() As String
            Dim text As String
            Try
                If key = "" Then Return False
                If code = "" Then Return False
                keys = FindMatchingNames(key)
                If keys Is Nothing Then Return False
                If keys.Length = 0 Then Return False
                For i As Integer = 0 To keys.Length - 1
                    With FindEntry(keys(i))
                        If .Values.ContainsKey(key) Then
                            text = CStr(.Values(key))
                            If text = "" Then Return False
                            records = Split(text, Separators.Separator, -1, CompareMethod.Binary)
                            text = ""
                            For j As Integer = 0 To records.Length - 1
                                ' Empty records are dropped from the rewritten text.
                                If records(j) <> "" Then
                                    ' Keeps each record that does not start with the fixed marker,
                                    ' the code and a delimiter. String.StartsWith(String) compares
                                    ' using the current culture.
                                    If Not records(j).StartsWith(StringTable.GetString(9538) & code & StringTable.GetString(9544)) Then
                                        text = text & Separators.Separator & records(j)
                                    End If
                                End If
                            Next
                            If text <> "" Then text = text.Substring(Separators.Separator.Length)
                            ' When every record is removed, "" is written back and the key stays
                            ' in Values.
                            .Values(key) = text
                        End If
                    End With
                Next
                Return True
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(9550), "")
                Return False
            End Try
        End Function

        Friend Shared Sub ReleaseResources()
            ' Shared and independent of any instance state. It only calls SpreadsheetRefresh on
            ' Bootstrap.AppBootstrap.
            Bootstrap.AppBootstrap.SpreadsheetRefresh()
        End Sub

    End Class
End Namespace
