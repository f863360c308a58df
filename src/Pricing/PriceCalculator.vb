' Keeps four groups of ModelNode price items, fills them by parsing one configuration entry, and
' derives totals, flattened lists and text reports from them. LoadItemsFromLine is the entry
' point: it clears the groups, splits the entry into lines and columns, and routes each line into
' one group. It then applies lookup values and, for each of the three price kinds, stores a group
' sum divided by 100 on a marker row in the first three groups. The Total*Rate and ApplyRatesTo*
' methods share one per-item summing rule, flattening and merging use only the first two groups,
' and the summary and report builders read all four. The Get/Set pairs hand out and take in the
' arrays themselves, so a node changed anywhere changes this object's state.
Imports App.Model
Imports App.Settings
Imports Zendaria.Enums
Imports Logging
Imports Reporting
Imports Resources2

Namespace Pricing
''' <summary>
''' Điều chỉnh giá
''' </summary>
''' <remarks></remarks>
Friend Class PriceCalculator

#Region "Tài sản cho Điều chỉnh giá"
    ''' <summary>
    ''' Primary group: LoadItemsFromLine fills it from lines whose group column matches string 2506
    ''' or 2512 and whose type column does not match string 2520. It never stores Nothing here
    ''' because a fallback node is created when lookup fails.
    ''' </summary>
    Private TSSanXuatCot() As ModelNode
    ''' <summary>
    ''' Secondary group: the same group columns as the primary group, but only lines whose type
    ''' column equals string 2520.
    ''' </summary>
    Private TSSuaChuaCot() As ModelNode
    ''' <summary>
    ''' Third group: LoadItemsFromLine fills it from lines whose group column equals string 2610.
    ''' Entries come straight from CreateItem with no fallback, so they may be Nothing.
    ''' </summary>
    Private TSAnCotBaoGia() As ModelNode
    ''' <summary>
    ''' Fourth group: LoadItemsFromLine fills it from lines whose group column equals string 2618.
    ''' Like the third group, entries may be Nothing. No rate row is ever derived for it.
    ''' </summary>
    Private TSKhongKhaoSat() As ModelNode

    ''' <summary>
    ''' Each getter returns the stored array itself, not a copy, so a caller that changes an element
    ''' or a node changes this object.
    ''' </summary>
    Friend Function GetPrimaryItems() As ModelNode()
        Return Me.TSSanXuatCot
    End Function
    ''' <summary>
    ''' Each setter keeps the caller's array reference as it is. Nothing is recomputed, so marker
    ''' rows keep whatever values the nodes already hold until ApplyRatesTo* is called again.
    ''' </summary>
    Friend Sub SetPrimaryItems(ByVal value() As ModelNode)
        Me.TSSanXuatCot = value
    End Sub
    Friend Function GetSecondaryItems() As ModelNode()
        Return Me.TSSuaChuaCot
    End Function
    Friend Sub SetSecondaryItems(ByVal value() As ModelNode)
        Me.TSSuaChuaCot = value
    End Sub
    Friend Function GetTertiaryItems() As ModelNode()
        Return Me.TSAnCotBaoGia
    End Function
    Friend Sub SetTertiaryItems(ByVal value() As ModelNode)
        Me.TSAnCotBaoGia = value
    End Sub
    Friend Function GetQuaternaryItems() As ModelNode()
        Return Me.TSKhongKhaoSat
    End Function
    Friend Sub SetQuaternaryItems(ByVal value() As ModelNode)
        Me.TSKhongKhaoSat = value
    End Sub
#End Region


#Region "Phương thức cho Điều chỉnh giá"
    ''' <summary>
    ''' Sums one price kind over the primary group. A node with a child array and a true flag adds
    ''' GetTermByKind. Any other node adds GetProductByKind. Nothing entries are skipped, and a
    ''' Nothing array gives 0. Example: a flagged group with children whose term is 40, plus a plain
    ''' item whose product is 15, gives 55.
    ''' </summary>
    Public Function TotalPrimaryRate(ByVal eKieuGia As mEnums.GiaEnum) As Double
        TotalPrimaryRate = 0
        If Not Me.TSSanXuatCot Is Nothing Then
            For i As Integer = 0 To Me.TSSanXuatCot.Length - 1
                If Not Me.TSSanXuatCot(i) Is Nothing Then
                    If Not Me.TSSanXuatCot(i).GetChildren() Is Nothing Then
                        ' GetFlag is only consulted when a child array exists. A node with no
                        ' child array always takes the product path, whatever its flag says.
                        If Me.TSSanXuatCot(i).GetFlag(True) Then
                            TotalPrimaryRate += Me.TSSanXuatCot(i).GetTermByKind(eKieuGia)
                        Else
                            TotalPrimaryRate += Me.TSSanXuatCot(i).GetProductByKind(eKieuGia)
                        End If
                    Else
                        TotalPrimaryRate += Me.TSSanXuatCot(i).GetProductByKind(eKieuGia)
                    End If
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Same summing rule as TotalPrimaryRate, applied to the secondary group.
    ''' </summary>
    Public Function TotalSecondaryRate(ByVal eKieuGia As mEnums.GiaEnum) As Double
        TotalSecondaryRate = 0
        If Not Me.TSSuaChuaCot Is Nothing Then
            For i As Integer = 0 To Me.TSSuaChuaCot.Length - 1
                If Not Me.TSSuaChuaCot(i) Is Nothing Then
                    If Not Me.TSSuaChuaCot(i).GetChildren() Is Nothing Then
                        If Me.TSSuaChuaCot(i).GetFlag(True) Then
                            TotalSecondaryRate += Me.TSSuaChuaCot(i).GetTermByKind(eKieuGia)
                        Else
                            TotalSecondaryRate += Me.TSSuaChuaCot(i).GetProductByKind(eKieuGia)
                        End If
                    Else
                        TotalSecondaryRate += Me.TSSuaChuaCot(i).GetProductByKind(eKieuGia)
                    End If
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Same summing rule as TotalPrimaryRate, applied to the third group.
    ''' </summary>
    Public Function TotalTertiaryRate(ByVal eKieuGia As mEnums.GiaEnum) As Double
        TotalTertiaryRate = 0
        If Not Me.TSAnCotBaoGia Is Nothing Then
            For i As Integer = 0 To Me.TSAnCotBaoGia.Length - 1
                If Not Me.TSAnCotBaoGia(i) Is Nothing Then
                    If Not Me.TSAnCotBaoGia(i).GetChildren() Is Nothing Then
                        If Me.TSAnCotBaoGia(i).GetFlag(True) Then
                            TotalTertiaryRate += Me.TSAnCotBaoGia(i).GetTermByKind(eKieuGia)
                        Else
                            TotalTertiaryRate += Me.TSAnCotBaoGia(i).GetProductByKind(eKieuGia)
                        End If
                    Else
                        TotalTertiaryRate += Me.TSAnCotBaoGia(i).GetProductByKind(eKieuGia)
                    End If
                End If
            Next
        End If
    End Function
    ''' <summary>
    ''' Same summing rule as TotalPrimaryRate, applied to the fourth group.
    ''' </summary>
    Public Function TotalQuaternaryRate(ByVal eKieuGia As mEnums.GiaEnum) As Double
        TotalQuaternaryRate = 0
        If Not Me.TSKhongKhaoSat Is Nothing Then
            For i As Integer = 0 To Me.TSKhongKhaoSat.Length - 1
                If Not Me.TSKhongKhaoSat(i) Is Nothing Then
                    If Not Me.TSKhongKhaoSat(i).GetChildren() Is Nothing Then
                        If Me.TSKhongKhaoSat(i).GetFlag(True) Then
                            TotalQuaternaryRate += Me.TSKhongKhaoSat(i).GetTermByKind(eKieuGia)
                        Else
                            TotalQuaternaryRate += Me.TSKhongKhaoSat(i).GetProductByKind(eKieuGia)
                        End If
                    Else
                        TotalQuaternaryRate += Me.TSKhongKhaoSat(i).GetProductByKind(eKieuGia)
                    End If
                End If
            Next
        End If
    End Function

    ''' <summary>
    ''' True as soon as any group array is assigned, even if that array is empty or holds only
    ''' Nothing entries. It is False only when all four are Nothing, which is the state Reset
    ''' leaves.
    ''' </summary>
    Public Function IsReady() As Boolean
        If Not Me.TSSanXuatCot Is Nothing Then Return True
        If Not Me.TSSuaChuaCot Is Nothing Then Return True
        If Not Me.TSAnCotBaoGia Is Nothing Then Return True
        If Not Me.TSKhongKhaoSat Is Nothing Then Return True
        Return False
    End Function

    ''' <summary>
    ''' Flattens the primary group into one list. A node with a true flag and a non-empty child
    ''' array is replaced by copies of its children, each with Number1 multiplied by the node's own
    ''' Number1. Every other non-Nothing node is passed through as the stored node itself. The
    ''' result grows one slot at a time with ReDim Preserve and keeps the source order.
    ''' </summary>
    Friend Function FilterPrimaryItems() As ModelNode()
        If Me.TSSanXuatCot Is Nothing Then Return Nothing
        If Me.TSSanXuatCot.Length = 0 Then Return Nothing
        Dim arrKetQua() As ModelNode = Nothing
        Dim n As Integer = 0
        Dim dHeSo As Double = 1
        For i As Integer = 0 To Me.TSSanXuatCot.Length - 1
            If Not Me.TSSanXuatCot(i) Is Nothing Then
                ' Both operands of And are evaluated, so GetChildren is called even when the flag
                ' is false. Length is only read after the Nothing test has passed.
                If Me.TSSanXuatCot(i).GetFlag(True) And Not Me.TSSanXuatCot(i).GetChildren() Is Nothing Then
                    If Me.TSSanXuatCot(i).GetChildren().Length > 0 Then
                        ' Example: a group with Number1 = 2 and children with Number1 3 and 5
                        ' yields two entries with Number1 6 and 10.
                        dHeSo = Me.TSSanXuatCot(i).GetNumber1()
                        For j As Integer = 0 To Me.TSSanXuatCot(i).GetChildren().Length - 1
                            ReDim Preserve arrKetQua(n)
                            ' The child is wrapped in a new ModelNode before scaling, so the
                            ' stored child keeps its own Number1.
                            arrKetQua(n) = New ModelNode(Me.TSSanXuatCot(i).GetChildren()(j))
                            arrKetQua(n).SetNumber1(arrKetQua(n).GetNumber1() * dHeSo)
                            n += 1
                        Next
                    Else
                        ' A flagged node whose child array exists but is empty is kept as a single
                        ' entry, like an unflagged one.
                        ReDim Preserve arrKetQua(n)
                        arrKetQua(n) = Me.TSSanXuatCot(i)
                        n += 1
                    End If
                Else
                    ' Unflagged nodes and nodes without a child array go in by reference, so later
                    ' changes to the result, such as MergeItems adding to Number1, reach the
                    ' stored node.
                    ReDim Preserve arrKetQua(n)
                    arrKetQua(n) = Me.TSSanXuatCot(i)
                    n += 1
                End If
            End If
        Next
        ' Returns Nothing when every entry was Nothing, as it does for a Nothing or empty group.
        ' Callers therefore see either Nothing or an array with at least one element.
        Return arrKetQua
    End Function

    ''' <summary>
    ''' Same flattening as FilterPrimaryItems, applied to the secondary group.
    ''' </summary>
    Friend Function FilterSecondaryItems() As ModelNode()
        If Me.TSSuaChuaCot Is Nothing Then Return Nothing
        If Me.TSSuaChuaCot.Length = 0 Then Return Nothing
        Dim arrKetQua() As ModelNode = Nothing
        Dim n As Integer = 0
        Dim dHeSo As Double = 1
        For i As Integer = 0 To Me.TSSuaChuaCot.Length - 1
            If Not Me.TSSuaChuaCot(i) Is Nothing Then
                If Me.TSSuaChuaCot(i).GetFlag(True) And Not Me.TSSuaChuaCot(i).GetChildren() Is Nothing Then
                    If Me.TSSuaChuaCot(i).GetChildren().Length > 0 Then
                        dHeSo = Me.TSSuaChuaCot(i).GetNumber1()
                        For j As Integer = 0 To Me.TSSuaChuaCot(i).GetChildren().Length - 1
                            ReDim Preserve arrKetQua(n)
                            ' Each child is wrapped in a new ModelNode before it is scaled, so the
                            ' group's own child keeps its Number1.
                            arrKetQua(n) = New ModelNode(Me.TSSuaChuaCot(i).GetChildren()(j))
                            arrKetQua(n).SetNumber1(arrKetQua(n).GetNumber1() * dHeSo)
                            n += 1
                        Next
                    Else
                        ReDim Preserve arrKetQua(n)
                        arrKetQua(n) = Me.TSSuaChuaCot(i)
                        n += 1
                    End If
                Else
                    ReDim Preserve arrKetQua(n)
                    arrKetQua(n) = Me.TSSuaChuaCot(i)
                    n += 1
                End If
            End If
        Next
        Return arrKetQua
    End Function

    ''' <summary>
    ''' Combines the flattened primary and secondary lists. Each primary entry that MatchesNode a
    ''' secondary entry has that entry's Number1 added to its own. Secondary entries are then
    ''' appended unless their Text1 equals string 2352. Finally one marker entry is moved to the
    ''' end.
    ''' </summary>
    Friend Function MergeItems() As ModelNode()
        Dim arrSanXuat() As ModelNode = Me.FilterPrimaryItems()
        Dim arrSuaChua() As ModelNode = Me.FilterSecondaryItems()
        ' When either side is Nothing, the other list is returned as it came from its filter, with
        ' no matching and no marker move.
        If arrSanXuat Is Nothing Then Return arrSuaChua
        If arrSuaChua Is Nothing Then Return arrSanXuat
        ' Starts as the primary array itself. The first ReDim Preserve below allocates a new,
        ' longer array.
        Dim arrKetQua() As ModelNode = arrSanXuat
        Dim n As Integer = arrKetQua.Length
        Dim nCount As Integer = arrKetQua.Length
        Dim nViTri As Integer = -1
        For i As Integer = 0 To nCount - 1
            ' If several primary entries carry this Text2, the last one checked wins.
            If arrKetQua(i).GetText2() = StringTable.GetString(2324) Then nViTri = i
            For j As Integer = 0 To arrSuaChua.Length - 1
                ' Each secondary item's Text1 is cleared once, with the first primary item, so a
                ' match against any primary item stays marked.
                If i = 0 Then arrSuaChua(j).SetText1("")
                ' A secondary entry can match several primary entries, and its Number1 is added to
                ' each of them. For pass-through entries this changes the stored primary node.
                If arrKetQua(i).MatchesNode(arrSuaChua(j), True, True, True) Then
                    ' Adds the matched secondary entry's Number1 to this primary entry's Number1.
                    arrKetQua(i).SetNumber1(arrKetQua(i).GetNumber1() + arrSuaChua(j).GetNumber1())
                    arrSuaChua(j).SetText1(StringTable.GetString(2338))
                End If
            Next
        Next
        ' Appended entries start right after the primary entries, since the array has not grown
        ' yet.
        n = arrKetQua.Length
        For j As Integer = 0 To arrSuaChua.Length - 1
            ' Secondary entries whose Text1 equals string 2352 are left out of the result. Their
            ' Text1 is reset to empty so the marker does not stay on the node.
            If arrSuaChua(j).GetText1() <> StringTable.GetString(2352) Then
                ReDim Preserve arrKetQua(n)
                arrKetQua(n) = arrSuaChua(j)
                ' An appended entry carrying this Text2 overrides any marker position found among
                ' the primary entries.
                If arrKetQua(n).GetText2() = StringTable.GetString(2366) Then nViTri = n
                n += 1
            Else
                arrSuaChua(j).SetText1("")
            End If
        Next
        ' Moves the marker entry to the end and shifts the entries after it left by one. Example:
        ' with four entries and the marker at index 1, the order becomes 0, 2, 3, 1. A marker
        ' already last is left in place.
        If nViTri >= 0 Then
            If nViTri < arrKetQua.Length - 1 Then
                Dim oTaiSan As ModelNode = arrKetQua(nViTri)
                For k As Integer = nViTri To arrKetQua.Length - 2
                    arrKetQua(k) = arrKetQua(k + 1)
                Next
                arrKetQua(arrKetQua.Length - 1) = oTaiSan
                oTaiSan = Nothing
            End If
        End If
        arrSanXuat = Nothing
        arrSuaChua = Nothing
        Return arrKetQua
    End Function

    ''' <summary>
    ''' Gathers, in order, the primary nodes whose Text6 equals string 2380 and then the secondary
    ''' nodes whose Text6 equals string 2386. It returns the stored nodes themselves, not copies.
    ''' </summary>
    Friend Function CollectMatchingItems() As ModelNode()
        Try
            ' The early exit happens only when both groups are Nothing. If just one is Nothing,
            ' that group is skipped below.
            If Me.TSSanXuatCot Is Nothing Then
                If Me.TSSuaChuaCot Is Nothing Then Return Nothing
            End If
            Dim arrKetQua() As ModelNode = Nothing
            Dim n As Integer = 0
            If Not Me.TSSanXuatCot Is Nothing Then
                If Me.TSSanXuatCot.Length > 0 Then
                    For i As Integer = 0 To Me.TSSanXuatCot.Length - 1
                        ' Entries are not tested for Nothing here. A Nothing entry would throw on
                        ' GetText6, which the Catch logs and turns into a Nothing result.
                        If Me.TSSanXuatCot(i).GetText6() = StringTable.GetString(2380) Then
                            ReDim Preserve arrKetQua(n)
                            arrKetQua(n) = Me.TSSanXuatCot(i)
                            n += 1
                        End If
                    Next
                End If
            End If
            If Not Me.TSSuaChuaCot Is Nothing Then
                If Me.TSSuaChuaCot.Length > 0 Then
                    For i As Integer = 0 To Me.TSSuaChuaCot.Length - 1
                        If Me.TSSuaChuaCot(i).GetText6() = StringTable.GetString(2386) Then
                            ReDim Preserve arrKetQua(n)
                            arrKetQua(n) = Me.TSSuaChuaCot(i)
                            n += 1
                        End If
                    Next
                End If
            End If
            ' Nothing when no node matched, as well as when both groups are absent.
            Return arrKetQua
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(2392), "")
            Return Nothing
        End Try
    End Function

    ''' <summary>
    ''' Clears all four groups, which makes IsReady return False.
    ''' </summary>
    Private Sub Reset()
        Me.TSSanXuatCot = Nothing
        Me.TSSuaChuaCot = Nothing
        Me.TSAnCotBaoGia = Nothing
        Me.TSKhongKhaoSat = Nothing
    End Sub

    ''' <summary>
    ''' Rebuilds all four groups from one configuration entry. The uppercased key is resolved to a
    ''' parent entry, whose value under that key is text made of lines. Each line is split into
    ''' columns: column 1 is the item key, column 2 a number, column 3 the type and column 4 the
    ''' group. It returns False on blank input, a missing store, an unresolved parent, an empty
    ''' entry text, or any exception.
    ''' </summary>
    Friend Function LoadItemsFromLine(ByVal sMa As String, Optional ByVal oCauHinh As SettingsStore = Nothing, Optional ByVal yGiaTri As Hashtable = Nothing) As Boolean
        Try
            ' Reset runs before any check, so every early False leaves all groups Nothing. An
            ' exception part way through leaves the groups partly built.
            Me.Reset()
            If sMa = "" Then Return False
            ' Uppercased before lookup, so the store is queried with the uppercase form of the
            ' key.
            sMa = sMa.ToUpper()
            If oCauHinh Is Nothing Then Return False
            ' An empty parent key means the value could not be resolved, and loading stops with
            ' False.
            Dim sMaCha As String = oCauHinh.FindInheritedValue(sMa)
            If sMaCha = "" Then Return False
            Dim sNoiDung As String = Converters.ValueConverter.ToText(oCauHinh.FindEntry(sMaCha).Values(sMa), "")
            If sNoiDung = "" Then Return False
            ' Lines are split on the same Separators.Separator that BuildItemReport uses to join
            ' its lines. Empty lines are skipped below.
            Dim vDong() As String = Split(sNoiDung, Separators.Separator)
            Dim nSX, nSC, nAn, nKS As Integer
            nSX = 0
            nSC = 0
            nAn = 0
            nKS = 0
            For i As Integer = 0 To vDong.Length - 1
                If vDong(i) <> "" Then
                    ' A non-empty line with fewer than five columns throws when column 4 is read.
                    ' The Catch logs it and the whole load returns False.
                    Dim vCot() As String = Split(vDong(i), StringTable.GetString(2500))
                    Dim sLoai As String = UCase(vCot(3))
                    Dim sNhom As String = UCase(vCot(4))
                    If sNhom = StringTable.GetString(2506) OrElse sNhom = StringTable.GetString(2512) Then
                        ' Only lines in the two shared groups are further split by type. Lines
                        ' whose group matches none of the four strings are ignored.
                        If sLoai = StringTable.GetString(2520) Then
                            ReDim Preserve Me.TSSuaChuaCot(nSC)
                            Me.TSSuaChuaCot(nSC) = oCauHinh.CreateItem(vCot(1), 0, sMaCha)
                            ' When the store cannot build the item, a bare node is made with the
                            ' key as Text2 and a fixed Text4. This is why these two groups never
                            ' hold Nothing.
                            If Me.TSSuaChuaCot(nSC) Is Nothing Then
                                Me.TSSuaChuaCot(nSC) = New ModelNode("")
                                Me.TSSuaChuaCot(nSC).SetText2(vCot(1))
                                Me.TSSuaChuaCot(nSC).SetText4(StringTable.GetString(2526))
                            End If
                            ' Column 2 becomes Number1, with 0 when it does not convert. It
                            ' overwrites whatever CreateItem set.
                            Me.TSSuaChuaCot(nSC).SetNumber1(Converters.ValueConverter.ToDouble(vCot(2), 0))
                            Me.TSSuaChuaCot(nSC).SetText7(StringTable.GetString(2562))
                            If Me.TSSuaChuaCot(nSC).GetText3() <> "" Then
                                ' A non-empty Text3 is used to build the child array. That array
                                ' is what makes the node a group for the summing, filtering and
                                ' update methods.
                                Me.TSSuaChuaCot(nSC).SetChildren(oCauHinh.BuildItems(Me.TSSuaChuaCot(nSC).GetText3(), sMaCha))
                            End If
                            nSC += 1
                        Else
                            ReDim Preserve Me.TSSanXuatCot(nSX)
                            Me.TSSanXuatCot(nSX) = oCauHinh.CreateItem(vCot(1), 0, sMaCha)
                            If Me.TSSanXuatCot(nSX) Is Nothing Then
                                Me.TSSanXuatCot(nSX) = New ModelNode("")
                                Me.TSSanXuatCot(nSX).SetText2(vCot(1))
                                Me.TSSanXuatCot(nSX).SetText4(StringTable.GetString(2568))
                            End If
                            Me.TSSanXuatCot(nSX).SetNumber1(Converters.ValueConverter.ToDouble(vCot(2), 0))
                            Me.TSSanXuatCot(nSX).SetText7(StringTable.GetString(2604))
                            If Me.TSSanXuatCot(nSX).GetText3() <> "" Then
                                Me.TSSanXuatCot(nSX).SetChildren(oCauHinh.BuildItems(Me.TSSanXuatCot(nSX).GetText3(), sMaCha))
                            End If
                            nSX += 1
                        End If
                    ElseIf sNhom = StringTable.GetString(2610) Then
                        ReDim Preserve Me.TSAnCotBaoGia(nAn)
                        ' Here column 2 goes straight into CreateItem, and there is no fallback. A
                        ' failed lookup leaves a Nothing entry, which the other methods skip.
                        Me.TSAnCotBaoGia(nAn) = oCauHinh.CreateItem(vCot(1), Converters.ValueConverter.ToDouble(vCot(2), 0), sMaCha)
                        nAn += 1
                    ElseIf sNhom = StringTable.GetString(2618) Then
                        ReDim Preserve Me.TSKhongKhaoSat(nKS)
                        Me.TSKhongKhaoSat(nKS) = oCauHinh.CreateItem(vCot(1), Converters.ValueConverter.ToDouble(vCot(2), 0), sMaCha)
                        nKS += 1
                    End If
                End If
            Next
            ' Lookup values are applied for the kind named by string 2624. A Nothing or empty
            ' table makes this return False, but the result is ignored.
            Me.ApplyLookupValues(yGiaTri, StringTable.GetString(2624))
            ' Derives the marker row for each price kind in the first three groups. The fourth
            ' group gets no marker row.
            Me.ApplyRatesToPrimary(mEnums.GiaEnum.GiaGoc)
            Me.ApplyRatesToPrimary(mEnums.GiaEnum.GiaTB)
            Me.ApplyRatesToPrimary(mEnums.GiaEnum.GiaHT)
            Me.ApplyRatesToSecondary(mEnums.GiaEnum.GiaGoc)
            Me.ApplyRatesToSecondary(mEnums.GiaEnum.GiaTB)
            Me.ApplyRatesToSecondary(mEnums.GiaEnum.GiaHT)
            Me.ApplyRatesToTertiary(mEnums.GiaEnum.GiaGoc)
            Me.ApplyRatesToTertiary(mEnums.GiaEnum.GiaTB)
            Me.ApplyRatesToTertiary(mEnums.GiaEnum.GiaHT)
            ' True once parsing and the follow-up steps finish, whether or not any lookup value
            ' was applied.
            Return True
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(2632), "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Sums one price kind over the primary group with the TotalPrimaryRate rule, skipping the
    ''' marker row whose uppercased Text2 equals string 2662. It then stores the sum divided by 100
    ''' on that marker row. Example: other rows summing to 250 set the marker value to 2.5. Without
    ''' a marker row nothing is written.
    ''' </summary>
    Friend Sub ApplyRatesToPrimary(ByVal eKieuGia As mEnums.GiaEnum)
        Dim dTong As Double = 0
        Dim nViTri As Integer = -1
        If Not Me.TSSanXuatCot Is Nothing Then
            For i As Integer = 0 To Me.TSSanXuatCot.Length - 1
                If Not Me.TSSanXuatCot(i) Is Nothing Then
                    ' When several rows match, each of them is left out of the sum, and only the
                    ' last one receives the value.
                    If Me.TSSanXuatCot(i).GetText2().ToUpper() = StringTable.GetString(2662) Then
                        nViTri = i
                    ElseIf Not Me.TSSanXuatCot(i).GetChildren() Is Nothing Then
                        If Me.TSSanXuatCot(i).GetFlag(True) Then
                            dTong += Me.TSSanXuatCot(i).GetTermByKind(eKieuGia)
                        Else
                            dTong += Me.TSSanXuatCot(i).GetProductByKind(eKieuGia)
                        End If
                    Else
                        dTong += Me.TSSanXuatCot(i).GetProductByKind(eKieuGia)
                    End If
                End If
            Next
        End If
        If nViTri >= 0 Then
            ' Because the marker row is excluded from the sum, repeated calls give the same result
            ' and do not feed the marker's own value back in.
            Me.TSSanXuatCot(nViTri).SetValueByKind(eKieuGia, dTong / 100)
        End If
    End Sub

    ''' <summary>
    ''' Same marker-row derivation as ApplyRatesToPrimary, applied to the secondary group, with
    ''' string 2676 as the marker text.
    ''' </summary>
    Friend Sub ApplyRatesToSecondary(ByVal eKieuGia As mEnums.GiaEnum)
        Dim dTong As Double = 0
        Dim nViTri As Integer = -1
        If Not Me.TSSuaChuaCot Is Nothing Then
            For i As Integer = 0 To Me.TSSuaChuaCot.Length - 1
                If Not Me.TSSuaChuaCot(i) Is Nothing Then
                    If Me.TSSuaChuaCot(i).GetText2().ToUpper() = StringTable.GetString(2676) Then
                        nViTri = i
                    ElseIf Not Me.TSSuaChuaCot(i).GetChildren() Is Nothing Then
                        If Me.TSSuaChuaCot(i).GetFlag(True) Then
                            dTong += Me.TSSuaChuaCot(i).GetTermByKind(eKieuGia)
                        Else
                            dTong += Me.TSSuaChuaCot(i).GetProductByKind(eKieuGia)
                        End If
                    Else
                        dTong += Me.TSSuaChuaCot(i).GetProductByKind(eKieuGia)
                    End If
                End If
            Next
        End If
        If nViTri >= 0 Then
            Me.TSSuaChuaCot(nViTri).SetValueByKind(eKieuGia, dTong / 100)
        End If
    End Sub

    ''' <summary>
    ''' Works like ApplyRatesToPrimary, but every non-marker row adds GetProductByKind. Child arrays
    ''' and flags are not consulted in this group.
    ''' </summary>
    Friend Sub ApplyRatesToTertiary(ByVal eKieuGia As mEnums.GiaEnum)
        Dim dTong As Double = 0
        Dim nViTri As Integer = -1
        If Not Me.TSAnCotBaoGia Is Nothing Then
            For i As Integer = 0 To Me.TSAnCotBaoGia.Length - 1
                If Not Me.TSAnCotBaoGia(i) Is Nothing Then
                    If Me.TSAnCotBaoGia(i).GetText2().ToUpper() = StringTable.GetString(2690) Then
                        nViTri = i
                    Else
                        dTong += Me.TSAnCotBaoGia(i).GetProductByKind(eKieuGia)
                    End If
                End If
            Next
        End If
        If nViTri >= 0 Then
            Me.TSAnCotBaoGia(nViTri).SetValueByKind(eKieuGia, dTong / 100)
        End If
    End Sub

    ''' <summary>
    ''' Copies numbers from the table into Number3 of nodes whose Text2 is a key, converting each
    ''' value with a default of 0. An empty kind updates all four groups. Otherwise only the groups
    ''' whose kind string matches are updated. Returns True whenever the table is non-empty, even if
    ''' no key matched.
    ''' </summary>
    Friend Function ApplyLookupValues(ByVal yGiaTri As Hashtable, Optional ByVal sLoai As String = "VL") As Boolean
        Try
            If yGiaTri Is Nothing Then Return False
            If yGiaTri.Count = 0 Then Return False

            ' Or evaluates every comparison. A kind that matches none of the strings changes
            ' nothing and still returns True.
            If sLoai = "" Or sLoai = StringTable.GetString(2704) Or sLoai = StringTable.GetString(2712) Then
                If Not Me.TSSanXuatCot Is Nothing Then
                    If Me.TSSanXuatCot.Length > 0 Then
                        For i As Integer = 0 To Me.TSSanXuatCot.Length - 1
                            If Not Me.TSSanXuatCot(i) Is Nothing Then
                                ' Matching uses the node's Text2 exactly as stored, with no case
                                ' change, unlike the marker tests in ApplyRatesTo*.
                                If yGiaTri.ContainsKey(Me.TSSanXuatCot(i).GetText2()) Then
                                    Me.TSSanXuatCot(i).SetNumber3(Converters.ValueConverter.ToDouble(yGiaTri(Me.TSSanXuatCot(i).GetText2()), 0))
                                End If
                                ' In the first two groups the children are also looked up by their
                                ' own Text2, independently of their parent.
                                If Not Me.TSSanXuatCot(i).GetChildren() Is Nothing Then
                                    If Me.TSSanXuatCot(i).GetChildren().Length > 0 Then
                                        For j As Integer = 0 To Me.TSSanXuatCot(i).GetChildren().Length - 1
                                            If yGiaTri.ContainsKey(Me.TSSanXuatCot(i).GetChildren()(j).GetText2()) Then
                                                Me.TSSanXuatCot(i).GetChildren()(j).SetNumber3(Converters.ValueConverter.ToDouble(yGiaTri(Me.TSSanXuatCot(i).GetChildren()(j).GetText2()), 0))
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            If sLoai = "" Or sLoai = StringTable.GetString(2722) Or sLoai = StringTable.GetString(2730) Then
                If Not Me.TSSuaChuaCot Is Nothing Then
                    If Me.TSSuaChuaCot.Length > 0 Then
                        For i As Integer = 0 To Me.TSSuaChuaCot.Length - 1
                            If Not Me.TSSuaChuaCot(i) Is Nothing Then
                                If yGiaTri.ContainsKey(Me.TSSuaChuaCot(i).GetText2()) Then
                                    Me.TSSuaChuaCot(i).SetNumber3(Converters.ValueConverter.ToDouble(yGiaTri(Me.TSSuaChuaCot(i).GetText2()), 0))
                                End If
                                If Not Me.TSSuaChuaCot(i).GetChildren() Is Nothing Then
                                    If Me.TSSuaChuaCot(i).GetChildren().Length > 0 Then
                                        For j As Integer = 0 To Me.TSSuaChuaCot(i).GetChildren().Length - 1
                                            If yGiaTri.ContainsKey(Me.TSSuaChuaCot(i).GetChildren()(j).GetText2()) Then
                                                Me.TSSuaChuaCot(i).GetChildren()(j).SetNumber3(Converters.ValueConverter.ToDouble(yGiaTri(Me.TSSuaChuaCot(i).GetChildren()(j).GetText2()), 0))
                                            End If
                                        Next
                                    End If
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            ' The last two groups have only their top-level nodes updated, with no child pass.
            If sLoai = "" Or sLoai = StringTable.GetString(2740) Then
                If Not Me.TSAnCotBaoGia Is Nothing Then
                    If Me.TSAnCotBaoGia.Length > 0 Then
                        For i As Integer = 0 To Me.TSAnCotBaoGia.Length - 1
                            If Not Me.TSAnCotBaoGia(i) Is Nothing Then
                                If yGiaTri.ContainsKey(Me.TSAnCotBaoGia(i).GetText2()) Then
                                    Me.TSAnCotBaoGia(i).SetNumber3(Converters.ValueConverter.ToDouble(yGiaTri(Me.TSAnCotBaoGia(i).GetText2()), 0))
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            If sLoai = "" Or sLoai = StringTable.GetString(2748) Then
                If Not Me.TSKhongKhaoSat Is Nothing Then
                    If Me.TSKhongKhaoSat.Length > 0 Then
                        For i As Integer = 0 To Me.TSKhongKhaoSat.Length - 1
                            If Not Me.TSKhongKhaoSat(i) Is Nothing Then
                                If yGiaTri.ContainsKey(Me.TSKhongKhaoSat(i).GetText2()) Then
                                    Me.TSKhongKhaoSat(i).SetNumber3(Converters.ValueConverter.ToDouble(yGiaTri(Me.TSKhongKhaoSat(i).GetText2()), 0))
                                End If
                            End If
                        Next
                    End If
                End If
            End If

            Return True
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(2754), "")
            Return False
        End Try
    End Function

    ''' <summary>
    ''' For primary and secondary nodes whose Text6 equals the group's string and which have a
    ''' non-empty child array, sets Number2 to the sum of each child's Number1 times Number2.
    ''' Returns True if at least one node was recomputed.
    ''' </summary>
    Friend Function UpdateItemValues(Optional ByVal bChiKhiRong As Boolean = False) As Boolean
        Dim bKetQua As Boolean = False
        Dim dTong As Double
        If Not Me.TSSanXuatCot Is Nothing Then
            If Me.TSSanXuatCot.Length > 0 Then
                For i As Integer = 0 To Me.TSSanXuatCot.Length - 1
                    If Not Me.TSSanXuatCot(i) Is Nothing Then
                        Dim oTaiSan As ModelNode = Me.TSSanXuatCot(i)
                        If oTaiSan.GetText6() = StringTable.GetString(2788) Then
                            If Not oTaiSan.GetChildren() Is Nothing Then
                                If oTaiSan.GetChildren().Length > 0 Then
                                    ' And binds tighter than Or, so this reads (bChiKhiRong And
                                    ' Number2 = 0) Or Not bChiKhiRong. With the default False
                                    ' every qualifying node is recomputed. With True only nodes
                                    ' whose Number2 is still 0 are recomputed.
                                    If bChiKhiRong And oTaiSan.GetNumber2() = 0 Or Not bChiKhiRong Then
                                        dTong = 0
                                        For j As Integer = 0 To oTaiSan.GetChildren().Length - 1
                                            ' Example: children with (Number1, Number2) of (2, 10)
                                            ' and (3, 4) give 2*10 + 3*4 = 32.
                                            dTong += oTaiSan.GetChildren()(j).GetNumber1() * oTaiSan.GetChildren()(j).GetNumber2()
                                        Next
                                        oTaiSan.SetNumber2(dTong)
                                        ' Number3 and Number5 take the new total only while they
                                        ' are 0, so values set earlier, such as by
                                        ' ApplyLookupValues, are kept.
                                        If oTaiSan.GetNumber3() = 0 Then oTaiSan.SetNumber3(dTong)
                                        If oTaiSan.GetNumber5() = 0 Then oTaiSan.SetNumber5(dTong)
                                        bKetQua = True
                                    End If
                                End If
                            End If
                        End If
                        oTaiSan = Nothing
                    End If
                Next
            End If
        End If
        If Not Me.TSSuaChuaCot Is Nothing Then
            If Me.TSSuaChuaCot.Length > 0 Then
                For i As Integer = 0 To Me.TSSuaChuaCot.Length - 1
                    If Not Me.TSSuaChuaCot(i) Is Nothing Then
                        Dim oTaiSan As ModelNode = Me.TSSuaChuaCot(i)
                        If oTaiSan.GetText6() = StringTable.GetString(2794) Then
                            If Not oTaiSan.GetChildren() Is Nothing Then
                                If oTaiSan.GetChildren().Length > 0 Then
                                    ' Same condition as in the primary loop: recompute always when
                                    ' bChiKhiRong is False, otherwise only while Number2 is 0.
                                    If bChiKhiRong And oTaiSan.GetNumber2() = 0 Or Not bChiKhiRong Then
                                        dTong = 0
                                        For j As Integer = 0 To oTaiSan.GetChildren().Length - 1
                                            dTong += oTaiSan.GetChildren()(j).GetNumber1() * oTaiSan.GetChildren()(j).GetNumber2()
                                        Next
                                        oTaiSan.SetNumber2(dTong)
                                        If oTaiSan.GetNumber3() = 0 Then oTaiSan.SetNumber3(dTong)
                                        If oTaiSan.GetNumber5() = 0 Then oTaiSan.SetNumber5(dTong)
                                        bKetQua = True
                                    End If
                                End If
                            End If
                        End If
                        oTaiSan = Nothing
                    End If
                Next
            End If
        End If
        Return bKetQua
    End Function

    ''' <summary>
    ''' Builds one text from the four groups in order. Each non-Nothing node contributes its
    ''' BuildTreeText after a group prefix, and the sections are joined by three fixed strings. Any
    ''' exception is logged and gives an empty string.
    ''' </summary>
    Public Function BuildItemSummary() As String
        Try
            Dim sKetQua As String = ""
            Dim sNhom As String = ""
            If Not Me.TSSanXuatCot Is Nothing Then
                For i As Integer = 0 To Me.TSSanXuatCot.Length - 1
                    If Not Me.TSSanXuatCot(i) Is Nothing Then
                        sNhom = sNhom & StringTable.GetString(2800) & Me.TSSanXuatCot(i).BuildTreeText()
                    End If
                Next
                ' Substring(2) drops the first two characters of the joined text. A group that
                ' holds no non-Nothing items gives an empty section.
                If sNhom <> "" Then sNhom = sNhom.Substring(2)
            End If
            sKetQua = sNhom
            sNhom = ""
            If Not Me.TSSuaChuaCot Is Nothing Then
                For i As Integer = 0 To Me.TSSuaChuaCot.Length - 1
                    If Not Me.TSSuaChuaCot(i) Is Nothing Then
                        sNhom = sNhom & StringTable.GetString(2808) & Me.TSSuaChuaCot(i).BuildTreeText()
                    End If
                Next
                If sNhom <> "" Then sNhom = sNhom.Substring(2)
            End If
            ' The section separators are added even when a section is empty, so the output always
            ' holds all three separators in the same positions.
            sKetQua = sKetQua & StringTable.GetString(2816) & sNhom
            sNhom = ""
            If Not Me.TSAnCotBaoGia Is Nothing Then
                For i As Integer = 0 To Me.TSAnCotBaoGia.Length - 1
                    If Not Me.TSAnCotBaoGia(i) Is Nothing Then
                        sNhom = sNhom & StringTable.GetString(2824) & Me.TSAnCotBaoGia(i).BuildTreeText()
                    End If
                Next
                If sNhom <> "" Then sNhom = sNhom.Substring(2)
            End If
            sKetQua = sKetQua & StringTable.GetString(2832) & sNhom
            sNhom = ""
            If Not Me.TSKhongKhaoSat Is Nothing Then
                For i As Integer = 0 To Me.TSKhongKhaoSat.Length - 1
                    If Not Me.TSKhongKhaoSat(i) Is Nothing Then
                        sNhom = sNhom & StringTable.GetString(2840) & Me.TSKhongKhaoSat(i).BuildTreeText()
                    End If
                Next
                If sNhom <> "" Then sNhom = sNhom.Substring(2)
            End If
            sKetQua = sKetQua & StringTable.GetString(2848) & sNhom
            Return sKetQua
        Catch ex As Exception
            ErrorLogger.LogError(ex, StringTable.GetString(2856), "")
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Writes one line for each node with non-blank Text2, over the four groups in order. Each line
    ''' holds Text1, Text2, Number1, Text7, Text6, Text8 and Text9, with fixed strings between them.
    ''' Lines are joined with Separators.Separator. Unlike BuildItemSummary, there is no Try here,
    ''' so exceptions reach the caller.
    ''' </summary>
    Public Function BuildItemReport() As String
        Dim sKetQua As String = ""
        Dim sDong As String
        If Not Me.TSSanXuatCot Is Nothing Then
            If Me.TSSanXuatCot.Length > 0 Then
                For i As Integer = 0 To Me.TSSanXuatCot.Length - 1
                    If Not Me.TSSanXuatCot(i) Is Nothing Then
                        Dim oTaiSan As ModelNode = Me.TSSanXuatCot(i)
                        ' Nodes whose Text2 is empty or only spaces are left out of the report.
                        If Trim(oTaiSan.GetText2()) <> "" Then
                            ' CStr formats Number1 with the current culture, so the decimal mark
                            ' in the output follows system settings.
                            sDong = oTaiSan.GetText1() & StringTable.GetString(2880) & oTaiSan.GetText2() & StringTable.GetString(2886) & CStr(oTaiSan.GetNumber1()) & StringTable.GetString(2892) & oTaiSan.GetText7() & StringTable.GetString(2898) & oTaiSan.GetText6() & StringTable.GetString(2904) & oTaiSan.GetText8() & StringTable.GetString(2910) & oTaiSan.GetText9()
                            sKetQua = sKetQua & Separators.Separator & sDong
                        End If
                        oTaiSan = Nothing
                    End If
                Next
            End If
        End If
        If Not Me.TSSuaChuaCot Is Nothing Then
            If Me.TSSuaChuaCot.Length > 0 Then
                For i As Integer = 0 To Me.TSSuaChuaCot.Length - 1
                    If Not Me.TSSuaChuaCot(i) Is Nothing Then
                        Dim oTaiSan As ModelNode = Me.TSSuaChuaCot(i)
                        If Trim(oTaiSan.GetText2()) <> "" Then
                            sDong = oTaiSan.GetText1() & StringTable.GetString(2916) & oTaiSan.GetText2() & StringTable.GetString(2922) & CStr(oTaiSan.GetNumber1()) & StringTable.GetString(2928) & oTaiSan.GetText7() & StringTable.GetString(2934) & oTaiSan.GetText6() & StringTable.GetString(2940) & oTaiSan.GetText8() & StringTable.GetString(2946) & oTaiSan.GetText9()
                            sKetQua = sKetQua & Separators.Separator & sDong
                        End If
                        oTaiSan = Nothing
                    End If
                Next
            End If
        End If
        If Not Me.TSAnCotBaoGia Is Nothing Then
            If Me.TSAnCotBaoGia.Length > 0 Then
                For i As Integer = 0 To Me.TSAnCotBaoGia.Length - 1
                    If Not Me.TSAnCotBaoGia(i) Is Nothing Then
                        Dim oTaiSan As ModelNode = Me.TSAnCotBaoGia(i)
                        If Trim(oTaiSan.GetText2()) <> "" Then
                            sDong = oTaiSan.GetText1() & StringTable.GetString(2952) & oTaiSan.GetText2() & StringTable.GetString(2958) & CStr(oTaiSan.GetNumber1()) & StringTable.GetString(2964) & oTaiSan.GetText7() & StringTable.GetString(2970) & oTaiSan.GetText6() & StringTable.GetString(2976) & oTaiSan.GetText8() & StringTable.GetString(2982) & oTaiSan.GetText9()
                            sKetQua = sKetQua & Separators.Separator & sDong
                        End If
                        oTaiSan = Nothing
                    End If
                Next
            End If
        End If
        If Not Me.TSKhongKhaoSat Is Nothing Then
            If Me.TSKhongKhaoSat.Length > 0 Then
                For i As Integer = 0 To Me.TSKhongKhaoSat.Length - 1
                    If Not Me.TSKhongKhaoSat(i) Is Nothing Then
                        Dim oTaiSan As ModelNode = Me.TSKhongKhaoSat(i)
                        If Trim(oTaiSan.GetText2()) <> "" Then
                            sDong = oTaiSan.GetText1() & StringTable.GetString(2988) & oTaiSan.GetText2() & StringTable.GetString(2994) & CStr(oTaiSan.GetNumber1()) & StringTable.GetString(3000) & oTaiSan.GetText7() & StringTable.GetString(3006) & oTaiSan.GetText6() & StringTable.GetString(3012) & oTaiSan.GetText8() & StringTable.GetString(3018) & oTaiSan.GetText9()
                            sKetQua = sKetQua & Separators.Separator & sDong
                        End If
                        oTaiSan = Nothing
                    End If
                Next
            End If
        End If
        ' Each line was added with a leading separator. Removing the first one leaves separators
        ' only between lines. With no lines the result is an empty string.
        If sKetQua <> "" Then
            If sKetQua.StartsWith(Separators.Separator) Then
                sKetQua = sKetQua.Substring(Separators.Separator.Length)
            End If
        End If
        Return sKetQua
    End Function
#End Region


End Class
End Namespace
