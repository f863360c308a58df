Imports System.Text
Imports Reporting
Imports Resources2

''' <summary>
''' The settings part: templates (App.Settings / Payroll.SettingsStore), their catalogue and lists,
''' ModelNode, EntryIndex and the stores under them. Keys and delimiters the code hides behind the
''' string table are taken from the same table here, so the data fits what the code looks for.
''' </summary>
Public Class SettingsTests

    Private Shared ReadOnly Folder As String = Path.Combine(Path.GetTempPath(), "settingstests")

    Private Shared Function Sep() As String
        Return Separators.Separator
    End Function

    ''' <summary>A catalogue line: 11 fields, code in field 1, price in field 6.</summary>
    Private Shared Function CacheLine(ByVal code As String, ByVal price As String) As String
        Return New Catalogue.TextValue("name " & code, code, "", "unit", "", "group", price, "", "", "", "").Serialize()
    End Function

    ''' <summary>
    ''' Writes an encrypted template file in the layout LoadFile reads: module, status, entry
    ''' index, alias lines (one with the alias LoadFile requires), values, headers, cache lines.
    ''' </summary>
    Private Shared Function WriteTemplate(ByVal fileName As String, ByVal status As String, ByVal aliasText As String, ByVal cacheCodes As String()) As String
        ' CreateDirectory does nothing when the folder already exists, so every test can call this
        ' helper without checking first.
        Directory.CreateDirectory(Folder)
        Dim file As String = Path.Combine(Folder, fileName)
        ' The section delimiter comes from a fresh Payroll.SettingsStore, so the file is split on
        ' the same separator that the loader uses.
        Dim sections As String = New Payroll.SettingsStore().Separator
        Dim lines As New List(Of String)
        ' Every cache code gets the price "10". That is why the open test expects
        ' GetNumber("VL01") to return 10.0.
        For Each code As String In cacheCodes
            lines.Add(CacheLine(code, "10"))
        Next
        ' The eight sections are joined in order: the module line, the status again, an empty
        ' section, the alias line ending in the required string-table text, the "LIST" line, two
        ' empty sections, and then the cache lines joined by the item separator.
        Dim text As String = "Module " & status & sections & status & sections & "" & sections &
            aliasText & Sep() & StringTable.GetString(6348) & sections &
            "LIST" & StringTable.GetString(6536) & "" & sections & "" & sections & String.Join(Separators.ItemSeparator, lines)
        ' The text is UTF-8 encoded and passed through BlobCodec.Encode with a key from the string
        ' table, so LoadEntries can only read it with the matching key.
        IO.File.WriteAllBytes(file, Security.BlobCodec.Encode(Encoding.UTF8.GetBytes(text), StringTable.GetString(3328)))
        Return file
    End Function

    ''' <summary>
    ''' An in-memory template is keyed by its status, uses lines as its name list, and gets a cache
    ''' line priced "0" for each code. LoadCacheValues runs only after all codes have been put into
    ''' the cache.
    ''' </summary>
    Private Shared Function Entry(ByVal status As String, ByVal lines As String(), ByVal codes As String()) As Payroll.SettingsStore
        Dim e As New Payroll.SettingsStore
        e.Status = status
        e.Lines = lines
        For Each code As String In codes
            e.Cache(code) = CacheLine(code, "0")
        Next
        e.LoadCacheValues()
        Return e
    End Function

    ''' <summary>A set of templates built in memory; the first one is active.</summary>
    Private Shared Function TwoTemplates(ByVal first As Payroll.SettingsStore, ByVal second As Payroll.SettingsStore) As App.Settings.SettingsStore
        ' The store is started with an empty path before any entries are put into it.
        Dim store As New App.Settings.SettingsStore
        store.LoadEntries("")
        store.PutEntry(first)
        store.PutEntry(second)
        ' After the first template is made active, both name lists are refreshed so that
        ' FilterNames and FilterChildNames see the lines of both templates.
        store.SetActiveKey(first.Status)
        store.RefreshNames()
        store.RefreshChildNames()
        Return store
    End Function

    ' ---- Jobs ----

    <Fact>
    Public Sub OpenTemplateMakesItActiveAndSaveGetsAsFarAsItsSideFile()
        Dim file As String = WriteTemplate("open.tpl", "T1", "Site alias", New String() {"VL01"})
        Dim store As New App.Settings.SettingsStore
        ' Loading the file makes its status "T1" both the active key and the current value.
        Assert.True(store.LoadEntries(file))
        Assert.Equal("T1", store.ActiveKey())
        Assert.Equal("T1", store.CurrentValue())
        Assert.Equal(10.0, store.GetNumber("VL01"))
        Assert.Contains(store.Names(), Function(line) line.StartsWith("Site alias"))
        ' Save: the plain text goes to the side file; reading it back uses another hidden suffix.
        store.Commit()
        ' The side file's path is the template path plus a string-table suffix. Its text starts
        ' with the module line, the template's separator and the status.
        Dim side As String = IO.File.ReadAllText(file & StringTable.GetString(6596))
        Assert.StartsWith("Module T1" & store.FindEntry().Separator & "T1", side)
        ' A template that refuses its save makes the save of all templates fail.
        store.FindEntry().IsReadOnly = True
        Assert.False(store.Commit("", True))
    End Sub

    <Fact>
    Public Sub WageSettingsGiveTheDailyLabourCost()
        Dim store As New Payroll.SettingsStore
        Dim doc As Cache.EntryIndex = store.Document
        ' The wage accessors read records by their keys; put one record under each key they read.
        For Each id As Integer In New Integer() {5434, 5524, 5794, 5822, 5934, 5960}
            doc.AddEntry(StringTable.GetString(id), New Records.SegmentRecord(""))
        Next
        doc.GetEntry(StringTable.GetString(5434)).SetSegment6("0.5")
        doc.GetEntry(StringTable.GetString(5524)).SetSegment6("0.2")
        doc.GetEntry(StringTable.GetString(5822)).SetSegment6("1000000")
        doc.GetEntry(StringTable.GetString(5960)).SetSegment6("100000")
        ' The allowance rate for this enum member is read back as the 0.5 stored under key 5434.
        Assert.Equal(0.5, store.AllowanceRate(Zendaria.Enums.mEnums.PhuCapNCEnum.xPCKhuVuc))
        Assert.Equal(1000000.0, store.BaseWage)
        Assert.Equal(100000.0, store.DailyWage)
        store.CacheItem("NC1") = New Catalogue.TextValue(CacheLine("NC1", "0"))
        store.CacheText("NC1", StringTable.GetString(7844)) = "2"
        ' The expected cost is 740000 / 26, compared to six decimal places. It comes from the wage
        ' records above and the "2" written into a field of NC1.
        Assert.Equal(740000.0 / 26, store.CalculateSalary("NC1"), 6)
        ' A wage setting by name: set and read back.
        Dim name As String = doc.GetKeys()(0)
        store.NumericValue(name) = 7
        Assert.Equal(7.0, store.NumericValue(name))
    End Sub

    <Fact>
    Public Sub CatalogueItemsAndListsAreReadAndEdited()
        Dim e As New Payroll.SettingsStore
        e.CacheItem("DM1") = New Catalogue.TextValue(CacheLine("DM1", "0"))
        e.CacheItem("VL01") = New Catalogue.TextValue(CacheLine("VL01", "12.5"))
        ' GetDouble reads the price field, so "12.5" gives 12.5.
        Assert.Equal(12.5, e.GetDouble("VL01"))
        Assert.True(e.TrySetValue("DM1", 3))
        Assert.Equal(3.0, e.GetDouble("DM1"))
        ' A second TrySetValue on the same code returns False.
        Assert.False(e.TrySetValue("DM1", 4))
        ' AddRecord returns True for the known list code DM1 and writes a record that contains
        ' VL01. The unknown code XX gives False.
        Assert.True(e.AddRecord("DM1", "Cement", "VL01", 2, "kg", "VL", "", ""))
        Assert.Contains("VL01", CStr(e.Values("DM1")))
        Assert.False(e.AddRecord("XX", "Cement", "VL01", 2, "kg", "VL", "", ""))
        ' A stored record with the code in field 1, after the label, is replaced (the list also
        ' holds the code before the other hidden delimiter the search looks for).
        e.Values("DM1") = "Old" & StringTable.GetString(6822) & "VL01" & StringTable.GetString(6822) & "VL01" & StringTable.GetString(6816)
        Assert.True(e.AddRecord("DM1", "Cement", "VL01", 2, "kg", "VL", "", ""))
        Assert.DoesNotContain("Old", CStr(e.Values("DM1")))
        ' A list in the layout Items reads gives one node per known code.
        e.Values("DM2") = "Cement" & StringTable.GetString(7610) & "x" & StringTable.GetString(7616) & "VL01" & StringTable.GetString(7616) & "2"
        Assert.Single(e.Items("DM2"))
        ' The same lists across templates: AddRecord adds the record where the key lives.
        Dim store As App.Settings.SettingsStore = TwoTemplates(Entry("A", Nothing, New String() {"DM1"}), Entry("B", Nothing, New String() {}))
        Assert.True(store.AddRecord("DM1", "Cement", "VL01", 2, "kg", "VL", "", ""))
        Assert.Contains("VL01", CStr(store.FindEntry("A").Values("DM1")))
        ' FindInheritedValue returns the key of the template that holds DM1, here "A".
        Assert.Equal("A", store.FindInheritedValue("DM1"))
        ' The store-level replacement is found through string-table entries 9110 and 9104, not the
        ' 6822 and 6816 used on a single template.
        store.FindEntry("A").Values("DM1") = "Old" & StringTable.GetString(9110) & "VL01" & StringTable.GetString(9110) & "VL01" & StringTable.GetString(9104)
        Assert.True(store.AddRecord("DM1", "Cement", "VL01", 2, "kg", "VL", "", ""))
        Assert.DoesNotContain("Old", CStr(store.FindEntry("A").Values("DM1")))
    End Sub

    <Fact>
    Public Sub NameListsAreSearchedByText()
        Dim store As App.Settings.SettingsStore = TwoTemplates(
            Entry("A", New String() {"a" & Sep() & "Wall plaster", "a" & Sep() & "Floor tiles"}, New String() {"VL01"}),
            Entry("B", New String() {"b" & Sep() & "Wall paint"}, New String() {"NC01"}))
        ' The search for "WALL" matches regardless of case. It keeps template A's line before
        ' template B's and leaves out "Floor tiles".
        Assert.Equal(New String() {"a" & Sep() & "Wall plaster", "b" & Sep() & "Wall paint"}, store.FilterNames("WALL"))
        ' Only one line matches the lower-case "nc01", and it comes from template B's cache.
        Assert.Single(store.FilterChildNames("nc01"))
    End Sub

    <Fact>
    Public Sub ItemNodesAndTheirTreeTextAreBuilt()
        Dim store As App.Settings.SettingsStore = TwoTemplates(Entry("A", Nothing, New String() {"DM1", "VL01"}), Entry("B", Nothing, New String() {}))
        ' CreateItem returns a node for a code cached in template A and Nothing for an unknown
        ' code.
        Dim parent As App.Model.ModelNode = store.CreateItem("DM1", 2, "A")
        Assert.NotNull(parent)
        Assert.Null(store.CreateItem("NONE", 2, "A"))
        ' A list of one known and one unknown code gives only the known item.
        Dim a As String = StringTable.GetString(8930)
        Dim d As String = StringTable.GetString(8936)
        ' The two records are separated by Sep. The second one refers to NONE, which is not
        ' cached, so BuildItems keeps only the first.
        store.FindEntry("A").Values("DM1") = a & "x" & d & "VL01" & d & "3" & Sep() & a & "y" & d & "NONE" & d & "1"
        Dim children As App.Model.ModelNode() = store.BuildItems("DM1", "A")
        Assert.Single(children)
        parent.SetChildren(children)
        ' Splitting the tree text gives the parent part followed by the single child part. The
        ' child part, parsed back into a ModelNode, must serialize exactly like the child's own
        ' store.
        Dim parts As String() = Split(parent.BuildTreeText(), StringTable.GetString(2316))
        Assert.Equal(2, parts.Length)
        Assert.Equal(children(0).GetStore().Serialize(), New App.Model.ModelNode(parts(1)).GetStore().Serialize())
    End Sub

    <Fact>
    Public Sub EntryIndexIsKeptThroughItsText()
        ' Empty text gives an empty index, which is then filled by hand.
        Dim index As New Cache.EntryIndex("")
        index.SetRootName("root")
        index.CreateEntry("g", "name", "", "K1", "label", "42", "", "", "", "")
        index.CreateEntry("g", "name2", "", "K2", "label2", "7", "", "", "", "x")
        ' K3 is added with Nothing. The copy counts two entries, so K3 does not survive the text
        ' round trip.
        index.AddEntry("K3", Nothing)
        ' Passing the text from BuildPath to the constructor rebuilds the index, including its
        ' root name.
        Dim copy As New Cache.EntryIndex(index.BuildPath())
        Assert.Equal("root", copy.GetRootName())
        Assert.Equal(2, copy.CountEntries())
        Assert.Equal(index.GetValue("K2"), copy.GetValue("K2"))
        ' The "42" passed to CreateEntry comes back from the copy through GetSegment6.
        Assert.Equal("42", copy.GetEntry("K1").GetSegment6())
    End Sub

    ' ---- Rules the jobs rest on ----

    <Fact>
    Public Sub ConfigStoreRoundTripsAnyTextAndHidesTheSeparators()
        Dim store As New Catalogue.ConfigStore("")
        ' The text mixes "=", "&", "%", a space, both separators, ChrW(166), ChrW(185) and
        ' accented letters. This shows that escaping covers every one of them.
        Dim awkward As String = "a=b&c%d " & Sep() & Separators.ItemSeparator & ChrW(166) & ChrW(185) & "Đơn giá"
        store.SetValue(awkward, "", True, awkward)
        store.AddValue("k", "")
        Dim text As String = store.Serialize()
        ' The serialized text contains neither separator nor ChrW(166), so it can sit inside a
        ' catalogue line without breaking the split.
        Assert.DoesNotContain(Sep(), text)
        Assert.DoesNotContain(Separators.ItemSeparator, text)
        Assert.DoesNotContain(CStr(ChrW(166)), text)
        Dim copy As New Catalogue.ConfigStore(text)
        ' The copy holds two keys: the awkward one and "k" with an empty value.
        Assert.Equal(2, copy.Count())
        Assert.Equal(awkward, copy.GetValue(awkward, "", True))
        ' Serializing the parsed copy gives exactly the same text, so the round trip is stable.
        Assert.Equal(text, copy.Serialize())
        ' Within a catalogue line the store survives the line's own split.
        Dim line As New Catalogue.TextValue(CacheLine("VL01", "5"))
        line.SetConfig(copy)
        Dim back As New Catalogue.TextValue(line.Serialize())
        Assert.Equal("VL01", back.GetKey())
        Assert.Equal("5", back.GetValueText())
        Assert.Equal(awkward, back.GetConfig().GetValue(awkward, "", True))
    End Sub

    <Fact>
    Public Sub MissingAndEmptyKeysGiveTheDefault()
        Dim store As New Catalogue.ConfigStore("")
        ' A key stored with an empty value counts as present for HasKey, but GetValue still
        ' returns the default.
        store.SetValue("empty", "", True, "")
        Assert.Equal("d", store.GetValue("missing", "d", True))
        Assert.Equal("d", store.GetValue("empty", "d", True))
        Assert.True(store.HasKey("empty"))
        Assert.False(store.HasKey("missing"))
        ' A node built from empty text returns the default passed to GetFlag.
        Assert.True(New App.Model.ModelNode("").GetFlag(True))
        Assert.NotNull(New Catalogue.TextValue("").GetConfig())
        ' A two-field line has no value field, so GetValueText gives "" rather than failing.
        Assert.Equal("", New Catalogue.TextValue("a" & Sep() & "b").GetValueText())
        Assert.Equal("", New Records.SegmentRecord("").GetSegment4())
        Assert.Equal("", New Records.SegmentRecord("1" & Sep() & "2").GetSegment10())
    End Sub

    <Fact>
    Public Sub NodeCopyIsIndependentOfItsSource()
        Dim source As New App.Model.ModelNode("")
        source.SetNumber1(3)
        Dim before As String = source.GetStore().Serialize()
        ' The copy constructor gives the copy its own store, so changing the copy leaves the
        ' source's serialized text unchanged.
        Dim copy As New App.Model.ModelNode(source)
        copy.SetNumber1(6)
        copy.SetText2("other")
        Assert.Equal(before, source.GetStore().Serialize())
        Assert.NotEqual(before, copy.GetStore().Serialize())
    End Sub

    ' ---- Mended slips ----

    <Fact>
    Public Sub SectionValueIsWrittenToTheTemplateHoldingTheItem()
        Dim store As App.Settings.SettingsStore = TwoTemplates(Entry("A", Nothing, New String() {"VL01"}), Entry("B", Nothing, New String() {"NC01"}))
        ' NC01 is cached only in template B, so the section value lands there and template A still
        ' reads "".
        store.SetSectionValue("NC01", "rate", "2")
        Assert.Equal("2", store.GetSectionValue("NC01", "rate"))
        Assert.Equal("", store.FindEntry("A").CacheText("NC01", "rate"))
    End Sub

    <Fact>
    Public Sub MergedNameListsHaveNoEmptySlots()
        Dim store As App.Settings.SettingsStore = TwoTemplates(
            Entry("A", New String() {"a" & Sep() & "one"}, New String() {"VL01"}),
            Entry("B", New String() {"b" & Sep() & "two"}, New String() {"NC01"}))
        ' The merged lists hold exactly one line from each template and no Nothing slots.
        Assert.Equal(2, store.FilterNames("").Length)
        Assert.All(store.FilterNames(""), Sub(line) Assert.NotNull(line))
        Assert.Equal(2, store.FilterChildNames("").Length)
        Assert.All(store.FilterChildNames(""), Sub(line) Assert.NotNull(line))
    End Sub

    <Fact>
    Public Sub OneUnknownCodeDropsOnlyItsOwnRecordFromAList()
        Dim e As New Payroll.SettingsStore
        e.CacheItem("VL01") = New Catalogue.TextValue(CacheLine("VL01", "1"))
        Dim a As String = StringTable.GetString(7610)
        Dim b As String = StringTable.GetString(7616)
        ' The two records share the layout that Items reads. The second names NONE, which is not
        ' cached.
        e.Values("DM1") = "x" & a & "y" & b & "VL01" & b & "2" & Sep() & "x" & a & "y" & b & "NONE" & b & "1"
        Dim nodes As App.Model.ModelNode() = e.Items("DM1")
        Assert.NotNull(nodes)
        Assert.NotNull(nodes(0))
        ' Besides returning the known node, Items rewrites the stored list without the record for
        ' NONE.
        Assert.DoesNotContain("NONE", CStr(e.Values("DM1")))
    End Sub

    <Fact>
    Public Sub RequestedFileBecomesActiveWhereverItIsListed()
        ' A file name holding the sibling-search markers: the search lists every file whose name
        ' ends in tail. More siblings are added until the requested file is not the last listed.
        Dim s8034 As String = StringTable.GetString(8034)
        ' The tail is built from string-table pieces, and the first piece loses its last
        ' character. Every sibling file ends in this tail, so the search finds them all.
        Dim tail As String = s8034.Substring(0, s8034.Length - 1) & StringTable.GetString(8064) & "VV" & StringTable.GetString(8078)
        Dim name As String = StringTable.GetString(8022) & "*" & StringTable.GetString(8028) & "*" & StringTable.GetString(8028) & "QQVV" & StringTable.GetString(7966) & tail
        Directory.CreateDirectory(Folder)
        ' Files ending in the tail from earlier runs are deleted, so the sibling count starts from
        ' zero.
        For Each old As String In Directory.GetFiles(Folder, "*" & tail)
            IO.File.Delete(old)
        Next
        Dim file As String = WriteTemplate(name, "T1", "one", New String() {"VL01"})
        Dim n As Integer = 0
        ' Siblings named "s0", "s1" and so on plus the tail are added until the requested file is
        ' no longer last in the GetFiles listing.
        Do
            WriteTemplate("s" & n & tail, "S" & n, "other", New String() {"VL02"})
            n += 1
        Loop While Directory.GetFiles(Folder, "*" & tail).Last() = file
        Dim store As New App.Settings.SettingsStore
        Assert.True(store.LoadEntries(file))
        Assert.Equal("T1", store.ActiveKey())
        ' LastPath must be the requested file, whatever its position among the listed siblings.
        Assert.Equal(file, store.FindEntry().LastPath)
    End Sub

End Class
