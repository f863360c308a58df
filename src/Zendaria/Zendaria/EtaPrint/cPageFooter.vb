' Holds a page footer's position and its three-part text template, and draws that footer onto a
' Graphics surface. The text lives in one Sections string split on "^". The Left, Center and Right
' properties read and rewrite that string: one part means right only, two parts mean center and
' right, and three parts mean left, center and right. DrawFooter passes each part through
' ForPrint, which swaps placeholders for the row, page total, dates and document path, and draws
' each non-empty result. The position and size are kept in four public fields, and Location, Size
' and Rectangle all view and set those fields.
Namespace Zendaria.Zendaria.EtaPrint
Partial Public Class cPageFooter
    Friend IsInitialized As Boolean = True
    Public Left As Integer = 0
    Public Top As Integer = 0
    Public Width As Integer = 1
    Public Height As Integer = 30
    ''' <summary>
    ''' Refresh runs before the instance is registered, so the shared refresh happens on every
    ''' construction.
    ''' </summary>
    Public Sub New()
        Refresh()
        Bootstrap.AppBootstrap.RegisterInstance(Me)
    End Sub
    ''' <summary>
    ''' Location, Size and Rectangle have no storage of their own, so setting one changes what the
    ''' others return; setting Size to 200x40 leaves Left and Top as they were.
    ''' </summary>
    Public Property Location() As Point
        Get
            Return New Point(Left, Top)
        End Get
        Set(ByVal Value As Point)
            Left = Value.X
            Top = Value.Y
        End Set
    End Property
    Public Property Size() As Size
        Get
            Return New Size(Width, Height)
        End Get
        Set(ByVal Value As Size)
            Width = Value.Width
            Height = Value.Height
        End Set
    End Property
    Public Property Rectangle() As Rectangle
        Get
            Return New Rectangle(Left, Top, Width, Height)
        End Get
        Set(ByVal value As Rectangle)
            Left = value.Left
            Top = value.Top
            Width = value.Width
            Height = value.Height
        End Set
    End Property
    Public Sections As String = "" ' chua 3 thanh phan trai ^ giua ^ phai
    Public Property LeftSection() As String
        Get
            Dim strArr() As String
            ' Only a string with at least three parts has a left part, so "a^b" reads as center a
            ' and right b, and this returns empty.
            If Me.Sections = "" Then Return ""
            strArr = Split(Me.Sections, "^")
            If strArr.Length >= 3 Then
                Return strArr(0)
            Else
                Return ""
            End If
        End Get
        Set(ByVal value As String)
            Dim strArr() As String
            ' An empty Sections gets the value followed by a string-table entry.
            If Me.Sections = "" Then
                Me.Sections = value & Resources2.StringTable.GetString(74900)
                Return
            End If
            strArr = Split(Me.Sections, "^")
            ' Existing parts move right so that they keep their roles: a lone "x" is the right
            ' part and becomes value^^x, and "c^r" becomes value^c^r.
            If strArr.Length = 1 Then
                Me.Sections = value & "^^" & strArr(0)
                Return
            ElseIf strArr.Length = 2 Then
                Me.Sections = value & "^" & strArr(0) & "^" & strArr(1)
            Else
                Me.Sections = value & "^" & strArr(1) & "^" & strArr(2)
            End If
        End Set
    End Property
    Public Property CenterSection() As String
        Get
            Dim strArr() As String
            If Me.Sections = "" Then Return ""
            strArr = Split(Me.Sections, "^")
            ' A single part is the right section alone, so there is no center; two parts read as
            ' center^right.
            If strArr.Length = 1 Then
                Return ""
            ElseIf strArr.Length = 2 Then
                Return strArr(0)
            Else
                Return strArr(1)
            End If
        End Get
        Set(ByVal value As String)
            Dim strArr() As String
            If Me.Sections = "" Then
                Me.Sections = value & Resources2.StringTable.GetString(74952)
                Return
            End If
            strArr = Split(Me.Sections, "^")
            ' "x" becomes value^x, which turns the lone right part into center^right; with two
            ' parts, only part 0 is replaced.
            If strArr.Length = 1 Then
                Me.Sections = value & "^" & strArr(0)
            ElseIf strArr.Length = 2 Then
                Me.Sections = value & "^" & strArr(1)
            Else
                Me.Sections = strArr(0) & "^" & value & "^" & strArr(2)
            End If
        End Set
    End Property
    Public Property RightSection() As String
        Get
            Dim strArr() As String
            If Me.Sections = "" Then Return ""
            strArr = Split(Me.Sections, "^")
            ' "x", "c^x" and "l^c^x" all return x; with more than three parts, part 2 is returned.
            If strArr.Length = 1 Then
                Return strArr(0)
            ElseIf strArr.Length = 2 Then
                Return strArr(1)
            End If
            Return strArr(2)
        End Get
        Set(ByVal value As String)
            Dim strArr() As String
            If Me.Sections = "" Then
                Me.Sections = value
                Return
            End If
            strArr = Split(Me.Sections, "^")
            ' A lone part is itself the right section, so it is replaced outright.
            If strArr.Length = 1 Then
                Me.Sections = value
            ElseIf strArr.Length = 2 Then
                Me.Sections = strArr(0) & "^" & value
            Else
                Me.Sections = strArr(0) & "^" & strArr(1) & "^" & value
            End If
        End Set
    End Property
    ''' <summary>
    ''' Expands one section template for printing; empty input returns empty, which makes DrawFooter
    ''' skip that section.
    ''' </summary>
    Private Function ForPrint(ByVal ln As String, ByVal ArgRow As Integer) As String
        Dim fm As String
        Dim middleLine As String
        Dim strArr() As String, Is_Run As Boolean
        Is_Run = (ln = "")
        If Is_Run Then Return ""
        fm = ln
        ' The printed row is the caller's row plus PageNumberOffset, not the raw ArgRow.
        fm = fm.Replace("#Row#", CStr(AppCore.AppState.CurrentPrintOptions.PageNumberOffset + ArgRow))
        ' With offset 0, row 2 and 5 total pages, "#Row#/#Page#" becomes "2/5".
        fm = fm.Replace("#Page#", CStr(AppCore.AppState.CurrentPrintOptions.TotalPages))
        fm = fm.Replace("#Date#", Converters.DateFormatter.ToDateText(Now))
        ' #Date# is replaced first, and this string-table placeholder then gets both date and
        ' time.
        fm = fm.Replace(Resources2.StringTable.GetString(75068), Converters.DateFormatter.ToDateTimeText(Now))
        middleLine = Reporting.Separators.DocumentPath
        ' Two empty slots let the two Replace calls below index safely when no path is set. A
        ' null replacement removes the placeholder.
        strArr = New String(1) {}
        Is_Run = (middleLine <> "")
        If Is_Run Then
            ' Part 0 is the folder with its trailing separator, part 1 the file name: "/home/a/b.txt"
            ' gives "/home/a/" and "b.txt".
            strArr(1) = IO.Path.GetFileName(middleLine)
            strArr(0) = middleLine.Substring(0, middleLine.Length - strArr(1).Length)
        End If
        fm = fm.Replace(Resources2.StringTable.GetString(75090), strArr(0))
        fm = fm.Replace(Resources2.StringTable.GetString(75106), strArr(1))
        Return fm
    End Function
    ''' <summary>
    ''' All three sections share one rectangle and differ only by their left, center and right
    ''' string formats; ArgRow goes on to ForPrint for #Row#.
    ''' </summary>
    Friend Sub DrawFooter(ByVal g As Graphics, ByVal ArgRow As Integer)
        Dim rect As Rectangle, CenterSection_ As String, is_run As Boolean
        rect = Me.Rectangle
        is_run = (AppCore.AppState.CurrentPrintOptions.FooterFactor = 0.0F)
        If is_run Then
            ' This lifts the footer about 2.85 units, only when FooterFactor is 0. CInt rounds, so Top 100
            ' becomes 97.
            rect.Location = New Point(rect.Left, CInt(rect.Top - 2.845275669629963))
        End If
        ' One variable holds each expanded section in turn, and each ForPrint call reads Now
        ' again.
        CenterSection_ = ForPrint(Me.LeftSection, ArgRow)
        is_run = (CenterSection_ <> "")
        If is_run Then
            g.DrawString(CenterSection_, Reporting.Separators.HeaderFooterFont, Brushes.Black, CType(rect, RectangleF), Reporting.Separators.MiddleLeftFormat)
        End If
        CenterSection_ = ForPrint(Me.CenterSection, ArgRow)
        is_run = (CenterSection_ <> "")
        If is_run Then
            g.DrawString(CenterSection_, Reporting.Separators.HeaderFooterFont, Brushes.Black, CType(rect, RectangleF), Reporting.Separators.MiddleCenterFormat)
        End If
        CenterSection_ = ForPrint(Me.RightSection, ArgRow)
        is_run = (CenterSection_ <> "")
        If is_run Then
            g.DrawString(CenterSection_, Reporting.Separators.HeaderFooterFont, Brushes.Black, CType(rect, RectangleF), Reporting.Separators.MiddleRightFormat)
        End If
    End Sub
    ''' <summary>
    ''' Shared, so the refresh does not depend on any footer instance.
    ''' </summary>
    Friend Shared Sub Refresh()
        Bootstrap.AppBootstrap.SpreadsheetRefresh()
    End Sub
End Class
End Namespace
