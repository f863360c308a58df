' Holds the settings for a printed page header: its position and size, and up to three text
' sections kept together in one pipe-separated string. The Location, Size and Rectangle properties
' are views over the same four integer fields. The section properties split and rebuild Sections
' on every get and set. DrawSections reads each section, expands its placeholder codes through
' ReplaceCodes using the shared print options and document path, and draws the results into the
' header rectangle.
Namespace Zendaria.Zendaria.ZendariaPrint
    ''' <summary>
    ''' Public class used to generate header settings
    ''' </summary>
    Partial Public Class cPageHeader
        Friend _useDefaultOrigin As Boolean
        ''' <summary>
        ''' These four fields are the only storage behind Location, Size and Rectangle, so writing
        ''' through any one of those properties changes what the others return.
        ''' </summary>
        Public Left, Top As Integer
        Public Width, Height As Integer
        ''' <summary>
        ''' Read by part count after splitting on "|": three or more parts are left|center|right,
        ''' two parts are center|right, and one part is the right section alone.
        ''' </summary>
        Public Sections As String
        Public Sub New()
            ' The instance is handed to the bootstrapper before any defaults are assigned, so at
            ' that moment its fields still hold their zero values.
            Bootstrap.AppBootstrap.RegisterInstance(Me)
            Me._useDefaultOrigin = True
            Me.Left = 0 : Me.Top = 0
            ' A new header is 1 unit wide and 20 high at the origin, with no section text.
            Me.Width = 1 : Me.Height = 20
            Me.Sections = ""
        End Sub
        ''' <summary>
        ''' Gets or sets location of the header
        ''' </summary>
        Public Property Location() As Point
            Get
                ' Point is a structure, so the caller gets a copy; changing the returned Point
                ' does not move the header unless it is assigned back.
                Return New Point(Me.Left, Me.Top)
            End Get
            Set(ByVal value As Point)
                Me.Left = value.X : Me.Top = value.Y
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets size of the header
        ''' </summary>
        Public Property Size() As Size
            Get
                Return New Size(Me.Width, Me.Height)
            End Get
            Set(ByVal value As Size)
                Me.Width = value.Width : Me.Height = value.Height
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets location and size of the header
        ''' </summary>
        Public Property Rectangle() As Rectangle
            Get
                Return New Rectangle(Me.Left, Me.Top, Me.Width, Me.Height)
            End Get
            Set(ByVal value As Rectangle)
                ' All four fields are overwritten together.
                Me.Left = value.Left : Me.Top = value.Top
                Me.Width = value.Width : Me.Height = value.Height
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets left section of the header
        ''' </summary>
        Public Property LeftSection() As String
            Get
                Dim parts As String() = Nothing
                Dim result As String
                Dim flag As Boolean
                flag = Me.Sections = ""
                If flag Then
                    result = ""
                Else
                    parts = Split(Me.Sections, "|")
                    ' Left exists only in the three-part form, so "a|b" returns an empty left
                    ' section even though it has text.
                    flag = parts.Length >= 3
                    If flag Then
                        result = parts(0)
                    Else
                        result = ""
                    End If
                End If
                Return result
            End Get
            Set(ByVal value As String)
                Dim parts As String()
                If Me.Sections = "" Then
                    ' On empty Sections this writes "value||", giving three parts whose center and
                    ' right read back as empty strings.
                    Me.Sections = value & "||"
                Else
                    parts = Split(Me.Sections, "|")
                    If parts.Length = 1 Then
                        ' A lone existing part was the right section and stays at the right; for
                        ' example "R" becomes "L||R".
                        Me.Sections = value & "||" & parts(0)
                    ElseIf parts.Length = 2 Then
                        Me.Sections = value & "|" & parts(0) & "|" & parts(1)
                    Else
                        ' Only the old center and right are kept, so any parts after the third are
                        ' dropped.
                        Me.Sections = value & "|" & parts(1) & "|" & parts(2)
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets center section of the header
        ''' </summary>
        Public Property CenterSection() As String
            Get
                Dim parts As String()
                Dim result As String
                Dim flag As Boolean
                flag = Me.Sections = ""
                If flag Then
                    result = ""
                Else
                    parts = Split(Me.Sections, "|")
                    ' A single part is the right section, so center reads as empty.
                    flag = parts.Length = 1
                    If flag Then
                        result = ""
                    ElseIf parts.Length = 2 Then
                        result = parts(0)
                    Else
                        result = parts(1)
                    End If
                End If
                Return result
            End Get
            Set(ByVal value As String)
                Dim parts As String()
                If Me.Sections = "" Then
                    ' On empty Sections this writes "value|", the two-part form whose right
                    ' section is empty.
                    Me.Sections = value & "|"
                Else
                    parts = Split(Me.Sections, "|")
                    If parts.Length = 1 Then
                        Me.Sections = value & "|" & parts(0)
                    ElseIf parts.Length = 2 Then
                        ' In the two-part form, parts(0) is the old center and is replaced; for
                        ' example "a|b" becomes "C|b".
                        Me.Sections = value & "|" & parts(1)
                    Else
                        ' Rebuilding keeps only three parts, so any text after a third separator
                        ' is discarded.
                        Me.Sections = parts(0) & "|" & value & "|" & parts(2)
                    End If
                End If
            End Set
        End Property
        ''' <summary>
        ''' Gets or sets right section of the header
        ''' </summary>
        Public Property RightSection() As String
            Get
                Dim parts As String() = Nothing
                Dim result As String
                Dim flag As Boolean
                flag = Me.Sections = ""
                If flag Then
                    result = ""
                Else
                    parts = Split(Me.Sections, "|")
                    flag = parts.Length = 1
                    If flag Then
                        ' One part always means the right section, matching the way the other
                        ' setters keep a lone part at the right.
                        result = parts(0)
                    ElseIf parts.Length = 2 Then
                        result = parts(1)
                    Else
                        result = parts(2)
                    End If
                End If
                Return result
            End Get
            Set(ByVal value As String)
                Dim parts As String()
                If Me.Sections = "" Then
                    Me.Sections = value
                Else
                    parts = Split(Me.Sections, "|")
                    If parts.Length = 1 Then
                        ' A lone part is the right section itself, so it is replaced outright.
                        Me.Sections = value
                    ElseIf parts.Length = 2 Then
                        Me.Sections = parts(0) & "|" & value
                    Else
                        ' The first two parts stay in place and everything from the third part on
                        ' is replaced by value.
                        Me.Sections = parts(0) & "|" & parts(1) & "|" & value
                    End If
                End If
            End Set
        End Property
        Private Function ReplaceCodes(ByVal value As String, ByVal page As Integer) As String
            Dim parts As String()
            Dim result As String
            Dim path As String
            Dim flag As Boolean
            ' Empty text returns at once, so DrawSections skips that section without any
            ' placeholder work.
            flag = value = ""
            If flag Then
                result = ""
            Else
                result = value
                ' The printed number is page plus PageNumberOffset, so page 2 with an offset of 10
                ' prints 12.
                result = result.Replace("&P", CStr(AppCore.AppState.CurrentPrintOptions.PageNumberOffset + page))
                ' Each Replace runs on the text built by the earlier ones, so inserted page or
                ' date text is searched by the later codes. "&GTP" does not contain "&P", so the
                ' page-number pass leaves it whole.
                result = result.Replace("&GTP", CStr(AppCore.AppState.CurrentPrintOptions.TotalPages))
                result = result.Replace("&D", Converters.DateFormatter.ToDateText(Now))
                result = result.Replace("&N", Converters.DateFormatter.ToDateTimeText(Now))
                path = Reporting.Separators.DocumentPath
                ' Both elements stay Nothing when there is no document path, and String.Replace
                ' with Nothing removes "&FP" and "&FN" instead of expanding them.
                parts = New String(1) {}
                If path <> "" Then
                    ' The folder keeps its trailing separator. For "/home/a/b.txt" the folder is the
                    ' first 13 - 5 = 8 characters, "/home/a/", and the file is "b.txt".
                    parts(1) = IO.Path.GetFileName(path)
                    parts(0) = path.Substring(0, Len(path) - Len(parts(1)))
                End If
                result = result.Replace("&FP", parts(0))
                result = result.Replace("&FN", parts(1))
            End If
            Return result
        End Function
        Friend Sub DrawSections(ByVal e As Graphics, ByVal page As Integer)
            Dim bounds As Rectangle
            Dim caption As String
            Dim hasText As Boolean
            ' All three sections share this one rectangle.
            bounds = Me.Rectangle
            caption = ReplaceCodes(Me.LeftSection, page)
            hasText = caption <> ""
            If hasText Then
                ' The three sections differ only in their string format, which aligns the text
                ' left, center or right and centers it vertically, so long texts can overlap
                ' inside the shared bounds.
                e.DrawString(caption, Reporting.Separators.HeaderFooterFont, Brushes.Black, bounds, Reporting.Separators.MiddleLeftFormat)
            End If
            caption = ReplaceCodes(Me.CenterSection, page)
            hasText = caption <> ""
            If hasText Then
                e.DrawString(caption, Reporting.Separators.HeaderFooterFont, Brushes.Black, bounds, Reporting.Separators.MiddleCenterFormat)
            End If
            ' Each section is expanded separately with the same page number, so "&P" prints the
            ' same value in every section of one page.
            caption = ReplaceCodes(Me.RightSection, page)
            hasText = caption <> ""
            If hasText Then
                e.DrawString(caption, Reporting.Separators.HeaderFooterFont, Brushes.Black, bounds, Reporting.Separators.MiddleRightFormat)
            End If
        End Sub
    End Class
End Namespace
