' Holds one item of a tree whose values live in a key-value ConfigStore, and converts them between
' that store and strings, Doubles or Booleans, each key being fetched from StringTable. A GiaEnum
' kind picks one of three numbers: GiaGoc picks Number2, GiaTB picks Number3 and GiaHT picks
' Number5. The same kind picks which child sum or product is computed. The tree is linked only
' through the parent and children fields, which callers must set themselves. BuildTreeText turns a
' node and its descendants back into one string of serialized stores.
Imports Resources2

Namespace App.Model
''' <summary>
''' One appraisal item in a tree. Every property accessor reads or writes m_Store, which the
''' constructors create. Name, tag, parent and children are held in fields, not in the store.
''' </summary>
Friend Class ModelNode

    ''' <summary>
    ''' Every Get/Set accessor goes through this object, so setting it to Nothing through SetStore
    ''' makes all of them throw NullReferenceException.
    ''' </summary>
    Private m_Store As Catalogue.ConfigStore
    Private m_Name As String
    Private m_Tag As String
    ''' <summary>
    ''' Not kept in step with m_Children: SetChildren does not touch the children's parents, so
    ''' callers link both directions.
    ''' </summary>
    Private m_Parent As ModelNode
    ''' <summary>
    ''' May be Nothing, meaning a leaf; each sum method treats that as 0, and BuildTreeText adds
    ''' nothing for it.
    ''' </summary>
    Private m_Children() As ModelNode

    ''' <summary>
    ''' A node whose store is rebuilt from text, a ConfigStore line ("" gives an empty node).
    ''' </summary>
    Public Sub New(ByVal text As String)
        ' Resets every field first, so name, tag, parent and children are cleared even though the
        ' store is replaced on the next line.
        DelAllSubItems()
        Me.m_Store = New Catalogue.ConfigStore(text)
    End Sub

    ''' <summary>
    ''' An independent copy: its own copy of the store, the same name and tag, parent and children
    ''' array. Nothing gives an empty node.
    ''' </summary>
    Public Sub New(ByVal source As ModelNode)
        DelAllSubItems()
        If source Is Nothing Then Return
        ' Round-tripping through Serialize gives this node a separate store object, so later
        ' SetValue calls on either node do not reach the other.
        Me.m_Store = New Catalogue.ConfigStore(source.GetStore().Serialize())
        Me.m_Name = source.m_Name
        Me.m_Tag = source.m_Tag
        Me.m_Parent = source.m_Parent
        ' Parent and children are assigned by reference, so both nodes share one children array
        ' and its elements.
        Me.m_Children = source.m_Children
    End Sub

    ''' <summary>
    ''' Returns the live store, not a copy; writes made through it change this node's values
    ''' directly.
    ''' </summary>
    Public Function GetStore() As Catalogue.ConfigStore
        Return Me.m_Store
    End Function

    Public Sub SetStore(ByVal value As Catalogue.ConfigStore)
        Me.m_Store = value
    End Sub

#Region "Properties"

    Public Function GetText1() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1324), "", True)
    End Function

    Public Sub SetText1(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(1338), "", True, value)
    End Sub

    Public Function GetText2() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1352), "", True)
    End Function

    Public Sub SetText2(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(1364), "", True, value)
    End Sub

    Public Function GetText3() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1376), "", True)
    End Function

    Public Sub SetText3(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(1388), "", True, value)
    End Sub

    Public Function GetText4() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1400), "", True)
    End Function

    Public Sub SetText4(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(1414), "", True, value)
    End Sub

    Public Function GetText5() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1428), "", True)
    End Function

    Public Sub SetText5(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(1444), "", True, value)
    End Sub

    Public Function GetNumber1() As Double
        Return Converters.ValueConverter.ToDouble(Me.m_Store.GetValue(StringTable.GetString(1460), "", True), 0)
    End Function

    Public Sub SetNumber1(ByVal value As Double)
        Me.m_Store.SetValue(StringTable.GetString(1468), "", True, CStr(value))
    End Sub

    Public Function GetNumber2() As Double
        Return Converters.ValueConverter.ToDouble(Me.m_Store.GetValue(StringTable.GetString(1476), "", True), 0)
    End Function

    Public Sub SetNumber2(ByVal value As Double)
        Me.m_Store.SetValue(StringTable.GetString(1492), "", True, CStr(value))
    End Sub

    Public Function GetNumber3() As Double
        Return Converters.ValueConverter.ToDouble(Me.m_Store.GetValue(StringTable.GetString(1508), "", True), 0)
    End Function

    Public Sub SetNumber3(ByVal value As Double)
        Me.m_Store.SetValue(StringTable.GetString(1522), "", True, CStr(value))
    End Sub

    Public Function GetNumber4() As Double
        Return Converters.ValueConverter.ToDouble(Me.m_Store.GetValue(StringTable.GetString(1536), CStr(1), True), 1)
    End Function

    Public Sub SetNumber4(ByVal value As Double)
        Me.m_Store.SetValue(StringTable.GetString(1554), "", True, CStr(value))
    End Sub

    Public Function GetNumber5() As Double
        Return Converters.ValueConverter.ToDouble(Me.m_Store.GetValue(StringTable.GetString(1572), "", True), 0)
    End Function

    Public Sub SetNumber5(ByVal value As Double)
        Me.m_Store.SetValue(StringTable.GetString(1586), "", True, CStr(value))
    End Sub

    ''' <summary>
    ''' An unlisted kind falls back to Number2, as GiaGoc does; for example GiaTB with Number3 =
    ''' 12.5 returns 12.5.
    ''' </summary>
    Public Function GetValueByKind(ByVal GiaType As Zendaria.Enums.mEnums.GiaEnum) As Double
        Dim TT1 As Double
        Select Case GiaType
            Case Zendaria.Enums.mEnums.GiaEnum.GiaGoc
                TT1 = GetNumber2()
            Case Zendaria.Enums.mEnums.GiaEnum.GiaTB
                TT1 = GetNumber3()
            Case Zendaria.Enums.mEnums.GiaEnum.GiaHT
                TT1 = GetNumber5()
            Case Else
                TT1 = GetNumber2()
        End Select
        Return TT1
    End Function

    ''' <summary>
    ''' No Case Else here, so a kind other than the three listed writes nothing, whereas
    ''' GetValueByKind reads Number2 for it.
    ''' </summary>
    Public Sub SetValueByKind(ByVal GiaType As Zendaria.Enums.mEnums.GiaEnum, ByVal Value As Double)
        Select Case GiaType
            Case Zendaria.Enums.mEnums.GiaEnum.GiaGoc
                SetNumber2(Value)
            Case Zendaria.Enums.mEnums.GiaEnum.GiaTB
                SetNumber3(Value)
            Case Zendaria.Enums.mEnums.GiaEnum.GiaHT
                SetNumber5(Value)
        End Select
    End Sub

    Public Function GetText6() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1600), "", True)
    End Function

    Public Sub SetText6(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(1616), "", True, value)
    End Sub

    Public Function GetText7() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1632), "", True)
    End Function

    Public Sub SetText7(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(1642), "", True, value)
    End Sub

    Public Function GetText8() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1652), "", True)
    End Function

    Public Sub SetText8(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(1672), "", True, value)
    End Sub

    Public Function GetText9() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1692), "", True)
    End Function

    Public Sub SetText9(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(1712), "", True, value)
    End Sub

    ''' <summary>
    ''' Sums Number1 × Number2 over direct children only, without recursing. Children (2, 3) and (4,
    ''' 5) give 6 + 20 = 26. Any exception is logged and turned into 0.
    ''' </summary>
    Public Function SumNumber1TimesNumber2() As Double
        Try
            If Me.m_Children Is Nothing Then
                Return 0
            End If
            Dim sum_1 As Double = 0
            For i As Integer = 0 To Me.m_Children.Length - 1
                ' Nothing entries are skipped here; the three sibling sum methods have no such
                ' check.
                If Me.m_Children(i) IsNot Nothing Then
                    sum_1 += Me.m_Children(i).GetNumber1() * Me.m_Children(i).GetNumber2()
                End If
            Next
            Return sum_1
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, StringTable.GetString(1732), "")
            Return 0
        End Try
    End Function

    Public Function SumNumber1TimesNumber3() As Double
        Try
            If Me.m_Children Is Nothing Then
                Return 0
            End If
            Dim sum_1 As Double = 0
            For i As Integer = 0 To Me.m_Children.Length - 1
                ' A Nothing element throws here; the handler logs it and the whole sum becomes 0.
                sum_1 += Me.m_Children(i).GetNumber1() * Me.m_Children(i).GetNumber3()
            Next
            Return sum_1
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, StringTable.GetString(1760), "")
            Return 0
        End Try
    End Function

    Public Function SumNumber1TimesNumber3TimesFactor() As Double
        Try
            If Me.m_Children Is Nothing Then
                Return 0
            End If
            Dim sum_1 As Double = 0
            For i As Integer = 0 To Me.m_Children.Length - 1
                sum_1 += Me.m_Children(i).GetNumber1() * Me.m_Children(i).GetNumber3() * Converters.ValueConverter.ToDouble(Me.m_Children(i).GetStore().GetValue(StringTable.GetString(1786), CStr(1), True), 1)
            Next
            Return sum_1
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, StringTable.GetString(1804), "")
            Return 0
        End Try
    End Function

    Public Function SumNumber1TimesNumber5() As Double
        Try
            If Me.m_Children Is Nothing Then
                Return 0
            End If
            Dim sum_1 As Double = 0
            For i As Integer = 0 To Me.m_Children.Length - 1
                sum_1 += Me.m_Children(i).GetNumber1() * Me.m_Children(i).GetNumber5()
            Next
            Return sum_1
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, StringTable.GetString(1830), "")
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Picks the child sum matching GetValueByKind's choice of number, so a parent's total lines up
    ''' with its children's per-kind values.
    ''' </summary>
    Public Function GetSumByKind(ByVal GiaType As Zendaria.Enums.mEnums.GiaEnum) As Double
        Dim Sum_1 As Double
        Select Case GiaType
            Case Zendaria.Enums.mEnums.GiaEnum.GiaGoc
                Sum_1 = Me.SumNumber1TimesNumber2()
            Case Zendaria.Enums.mEnums.GiaEnum.GiaTB
                Sum_1 = Me.SumNumber1TimesNumber3()
            Case Zendaria.Enums.mEnums.GiaEnum.GiaHT
                Sum_1 = Me.SumNumber1TimesNumber5()
            Case Else
                Sum_1 = Me.SumNumber1TimesNumber2()
        End Select
        Return Sum_1
    End Function

    ''' <summary>
    ''' Works on this node's own numbers, not its children's; Number1 = 3 and Number5 = 7 with GiaHT
    ''' gives 21.
    ''' </summary>
    Public Function GetProductByKind(ByVal GiaType As Zendaria.Enums.mEnums.GiaEnum) As Double
        Dim TT1 As Double
        Select Case GiaType
            Case Zendaria.Enums.mEnums.GiaEnum.GiaGoc
                TT1 = GetNumber1() * GetNumber2()
            Case Zendaria.Enums.mEnums.GiaEnum.GiaTB
                TT1 = GetNumber1() * GetNumber3()
            Case Zendaria.Enums.mEnums.GiaEnum.GiaHT
                TT1 = GetNumber1() * GetNumber5()
            Case Else
                TT1 = GetNumber1() * GetNumber2()
        End Select
        Return TT1
    End Function

    ''' <summary>
    ''' Multiplies this node's Number1 by its children's sum. With Number1 = 3 and a GiaGoc child
    ''' sum of 26, the result is 78.
    ''' </summary>
    Public Function GetTermByKind(ByVal GiaType As Zendaria.Enums.mEnums.GiaEnum) As Double
        Dim TT1 As Double
        Select Case GiaType
            Case Zendaria.Enums.mEnums.GiaEnum.GiaGoc
                TT1 = GetNumber1() * Me.SumNumber1TimesNumber2()
            Case Zendaria.Enums.mEnums.GiaEnum.GiaTB
                TT1 = GetNumber1() * Me.SumNumber1TimesNumber3()
            Case Zendaria.Enums.mEnums.GiaEnum.GiaHT
                TT1 = GetNumber1() * Me.SumNumber1TimesNumber5()
            Case Else
                TT1 = GetNumber1() * Me.SumNumber1TimesNumber2()
        End Select
        Return TT1
    End Function

    Public Function CalcNumber1TimesNumber2() As Double
        Return GetNumber1() * GetNumber2()
    End Function

    Public Function CalcNumber1TimesNumber3() As Double
        Return GetNumber1() * GetNumber3()
    End Function

    Public Function CalcNumber3MinusNumber2() As Double
        Return GetNumber3() - GetNumber2()
    End Function

    Public Function CalcNumber1TimesNumber3MinusNumber2() As Double
        Return GetNumber1() * (GetNumber3() - GetNumber2())
    End Function

    Public Function CalcNumber3TimesNumber4MinusNumber2() As Double
        ' Number4 scales only Number3, not the difference; Number3 = 10, Number4 = 1.5 and Number2
        ' = 12 give 15 − 12 = 3.
        Return GetNumber3() * GetNumber4() - GetNumber2()
    End Function

    Public Function CalcNumber1TimesNumber3TimesNumber4MinusNumber2() As Double
        ' Same as above times Number1; Number1 = 2 turns 3 into 6.
        Return GetNumber1() * (GetNumber3() * GetNumber4() - GetNumber2())
    End Function

    Public Function CalcNumber5MinusNumber3() As Double
        Return GetNumber5() - GetNumber3()
    End Function

    Public Function CalcNumber1TimesNumber5MinusNumber3() As Double
        Return GetNumber1() * (GetNumber5() - GetNumber3())
    End Function

    Public Function CalcNumber1TimesNumber5() As Double
        Return GetNumber1() * GetNumber5()
    End Function

    Public Function CalcNumber5MinusNumber2() As Double
        Return GetNumber5() - GetNumber2()
    End Function

    Public Function CalcNumber1TimesNumber5MinusNumber2() As Double
        Return GetNumber1() * (GetNumber5() - GetNumber2())
    End Function

    Public Function GetText10() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1856), "", True)
    End Function

    Public Sub SetText10(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(1886), "", True, value)
    End Sub

    Public Function GetText11() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1916), "", True)
    End Function

    Public Sub SetText11(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(1944), "", True, value)
    End Sub

    Public Function GetText12() As String
        Return Me.m_Store.GetValue(StringTable.GetString(1972), "", True)
    End Function

    Public Sub SetText12(ByVal value As String)
        Me.m_Store.SetValue(StringTable.GetString(2000), "", True, value)
    End Sub

    Public Function GetTextByKind(ByVal GiaType As Zendaria.Enums.mEnums.GiaEnum) As String
        Dim Text1 As String
        ' GiaHT has no case here and is read through Case Else, while
        ' SetTextByKind handles it explicitly.
        Select Case GiaType
            Case Zendaria.Enums.mEnums.GiaEnum.GiaGoc
                Text1 = Me.m_Store.GetValue(StringTable.GetString(2028), "", True)
            Case Zendaria.Enums.mEnums.GiaEnum.GiaTB
                Text1 = Me.m_Store.GetValue(StringTable.GetString(2058), "", True)
            Case Else
                ' Any kind other than GiaGoc and GiaTB, GiaHT included, reads this key.
                Text1 = Me.m_Store.GetValue(StringTable.GetString(2086), "", True)
        End Select
        Return Text1
    End Function

    Public Sub SetTextByKind(ByVal GiaType As Zendaria.Enums.mEnums.GiaEnum, ByVal Value As String)
        Select Case GiaType
            Case Zendaria.Enums.mEnums.GiaEnum.GiaGoc
                Me.m_Store.SetValue(StringTable.GetString(2114), "", True, Value)
            Case Zendaria.Enums.mEnums.GiaEnum.GiaTB
                Me.m_Store.SetValue(StringTable.GetString(2144), "", True, Value)
            Case Zendaria.Enums.mEnums.GiaEnum.GiaHT
                ' As in SetValueByKind, a kind other than the three listed is ignored and nothing
                ' is stored.
                Me.m_Store.SetValue(StringTable.GetString(2172), "", True, Value)
        End Select
    End Sub

#End Region

#Region "---------> Sub Item Property"
    Public Function GetName() As String
        Return Me.m_Name
    End Function

    Public Sub SetName(ByVal value As String)
        Me.m_Name = value
    End Sub

    Public Function GetTag() As String
        Return Me.m_Tag
    End Function

    Public Sub SetTag(ByVal value As String)
        Me.m_Tag = value
    End Sub

    Public Function GetParent() As ModelNode
        Return Me.m_Parent
    End Function

    Public Sub SetParent(ByVal value As ModelNode)
        Me.m_Parent = value
    End Sub

    Public Function GetChildren() As ModelNode()
        Return Me.m_Children
    End Function

    Public Sub SetChildren(ByVal value() As ModelNode)
        ' Stores the caller's array as is, so later changes to that array's elements are seen by
        ' this node.
        Me.m_Children = value
    End Sub

    Public Function GetFlag(Optional ByVal defaultValue As Boolean = True) As Boolean
        ' Stored as the text CStr produces from a Boolean. If the key is absent, the default flag
        ' is formatted the same way first. Text that CBool cannot parse raises
        ' InvalidCastException to the caller.
        Return CBool(Me.m_Store.GetValue(StringTable.GetString(2200), CStr(defaultValue), True))
    End Function

    Public Sub SetFlag(ByVal defaultValue As Boolean, ByVal value As Boolean)
        ' Only value is written; defaultValue plays no part in the stored text.
        Me.m_Store.SetValue(StringTable.GetString(2250), "", True, CStr(value))
    End Sub

#End Region

#Region " Sub Procdure"
    ''' <summary>
    ''' Both constructors call this before anything else, leaving a fresh empty store and no name,
    ''' tag, parent or children.
    ''' </summary>
    Private Sub DelAllSubItems()
        Me.m_Store = New Catalogue.ConfigStore("")
        Me.m_Children = Nothing
        Me.m_Name = ""
        Me.m_Tag = ""
        Me.m_Parent = Nothing
    End Sub

#End Region

    Public Function BuildTreeText() As String
        ' Writes nodes depth-first in pre-order: the node's own serialized store, then, for each
        ' child in turn, the separator followed by that child's whole subtree.
        Dim text As String = Me.m_Store.Serialize()
        If Me.m_Children IsNot Nothing Then
            For i As Integer = 0 To Me.m_Children.Length - 1
                ' For a root with leaf children A and B this yields root & sep & A & sep & B;
                ' grandchildren follow their parent inline with the same separator, so depth is
                ' not marked in the text.
                text = text & StringTable.GetString(2316) & Me.m_Children(i).BuildTreeText()
            Next
        End If
        Return text
    End Function

    ''' <summary>
    ''' Compares Text6 and Text2 to Text5 exactly, then each enabled number with &lt;&gt;, returning
    ''' at the first mismatch. Text1, Number1, Number4 and the remaining texts are never compared.
    ''' </summary>
    Public Function MatchesNode(ByVal other As ModelNode, Optional ByVal checkNumber2 As Boolean = True, Optional ByVal checkNumber3 As Boolean = True, Optional ByVal checkNumber5 As Boolean = True) As Boolean
        If other Is Nothing Then
            Return False
        End If
        With other
            If GetText6() <> .GetText6() Then
                Return False
            End If
            If GetText2() <> .GetText2() Then
                Return False
            End If
            If GetText3() <> .GetText3() Then
                Return False
            End If
            If GetText4() <> .GetText4() Then
                Return False
            End If
            If GetText5() <> .GetText5() Then
                Return False
            End If
            ' And is not short-circuiting, so both numbers are still read when the check is off;
            ' the result is unaffected, since False And anything is False.
            If checkNumber2 And GetNumber2() <> .GetNumber2() Then
                Return False
            End If
            If checkNumber3 And GetNumber3() <> .GetNumber3() Then
                Return False
            End If
            If checkNumber5 And GetNumber5() <> .GetNumber5() Then
                Return False
            End If
        End With
        ' Reached only when every compared text and every enabled number is equal, so with all
        ' three flags off the match rests on the five texts alone.
        Return True
    End Function

End Class
End Namespace
