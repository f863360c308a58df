' Holds a label's text, a formula source and the numeric amount the formula evaluates to, and
' draws a description of them into a cell rectangle. The constructor stores the formula and runs
' TryLoad at once. TryLoad trims the formula, passes it to SheetUtils.ColumnNames2.Evaluate and
' keeps the result as Amount only when its type name has the expected suffix. BuildDescription
' joins text, source and amount, and Draw renders that string with one of three brushes. The class
' never assigns _font, _normalBrush or _fallbackBrush itself, so they must be set before Draw
' picks them. The shared members are thin wrappers over string, color, refresh and Err operations.
Option Strict On

Namespace TextDrawing
    Friend Class TextLabel
        ''' <summary>
        ''' Of these brushes the class assigns only _highlightBrush, and only inside Draw.
        ''' </summary>
        Friend _normalBrush, _highlightBrush, _fallbackBrush As SolidBrush
        Dim _value As String
        Dim _formula As String
        Dim _numval As Double
        ''' <summary>
        ''' Only TryLoad sets this flag, and only to True after a numeric result has been stored in
        ''' _numval.
        ''' </summary>
        Dim _isLoaded As Boolean
        Friend _font As Font

        Public Property Text() As String
            Get
                Return _value
            End Get
            Set(ByVal Value As String)
                _value = Value
            End Set
        End Property

        Public Property Source() As String
            Get
                Return _formula
            End Get
            Set(ByVal Value As String)
                _formula = Value
            End Set
        End Property

        Public ReadOnly Property Amount() As Double
            Get
                Return _numval
            End Get
        End Property

        Public ReadOnly Property IsLoaded() As Boolean
            Get
                Return _isLoaded
            End Get
        End Property

        ''' <summary>
        ''' Takes the formula text as Source and evaluates it at once, so BuildDescription, IsLoaded
        ''' and Amount can be read straight after.
        ''' </summary>
        Public Sub New(ByVal text As String)
            ' Initialize must run before _formula is set, or it would blank the formula again.
            Initialize()
            _formula = text
            TryLoad()
        End Sub

        ''' <summary>
        ''' _isLoaded is not touched here, so it keeps its default False until TryLoad runs.
        ''' </summary>
        Private Sub Initialize()
            _value = ""
            _formula = ""
            _numval = 0
        End Sub

        ''' <summary>
        ''' Evaluates the source expression and stores its numeric result.
        ''' Returns True if the result is a number.
        ''' </summary>
        Friend Function TryLoad(Optional ByVal AllowOverwrite As Boolean = True) As Boolean
            Try
                ' The state is reset first, so every path that returns False leaves IsLoaded False
                ' and Amount 0.
                _isLoaded = False
                _numval = 0
                ' The trimmed formula is written back, so Source and BuildDescription show the
                ' trimmed form. A Nothing Source makes Trim throw, and the Catch turns that into a
                ' logged False.
                _formula = _formula.Trim
                If _formula = "" Then
                    TryLoad = False
                    Exit Function
                End If

                Dim retValue As Object
                ' One string-table text is replaced with another before the formula is evaluated,
                ' and AllowOverwrite is passed through unchanged.
                retValue = SheetUtils.ColumnNames2.Evaluate(_formula.Replace(Resources2.StringTable.GetString(1194), Resources2.StringTable.GetString(1200)), AllowOverwrite)
                If retValue Is Nothing Then
                    TryLoad = False
                ElseIf retValue.GetType.ToString.EndsWith(Resources2.StringTable.GetString(1206)) Then
                    ' _isLoaded is set only after CDbl succeeds, so a conversion exception leaves
                    ' it False.
                    _numval = CDbl(retValue)
                    _isLoaded = True
                    TryLoad = True
                Else
                    TryLoad = False
                End If
            Catch ex As Exception
                ' The error is logged with an empty third argument, and failure is reported as
                ' False instead of being rethrown.
                Logging.ErrorLogger.LogError(ex, Resources2.StringTable.GetString(1222), "")
                Return False
            End Try
        End Function

        ''' <summary>
        ''' Draws the cell's text into the given rectangle.
        ''' </summary>
        ''' <param name="Gr">Graphics to draw on</param>
        ''' <param name="cellRec">Rectangle of the cell</param>
        ''' <param name="bIsWriteable">Whether the cell is writable.</param>
        Public Function Draw(ByRef Gr As System.Drawing.Graphics, ByVal cellRec As Rectangle, Optional ByVal bIsWriteable As Boolean = False) As Boolean
            Dim str As String
            Dim startWMem As Boolean
            ' The description is rebuilt on every call from the current text, source and amount.
            str = BuildDescription
            ' A fresh brush is made on each call, so writable cells always use RGB(0, 0, 200)
            ' whatever the field held before; the one it held is disposed.
            If _highlightBrush IsNot Nothing Then _highlightBrush.Dispose()
            _highlightBrush = New SolidBrush(Color.FromArgb(0, 0, 200))
            ' An empty description draws nothing but still returns True.
            If "" <> str Then
                ' The suffix check is made before bIsWriteable, so a matching string uses the
                ' fallback brush even in a writable cell.
                startWMem = str.EndsWith(Resources2.StringTable.GetString(1284))
                If startWMem Then
                    Gr.DrawString(str, _font, _fallbackBrush, cellRec, Reporting.Separators.CENTER_ALIGNED)
                Else
                    If bIsWriteable Then ' If writable cell
                        Gr.DrawString(str, _font, _highlightBrush, cellRec, Reporting.Separators.CENTER_ALIGNED)
                    Else ' Not writable cell.
                        Gr.DrawString(str, _font, _normalBrush, cellRec, Reporting.Separators.CENTER_ALIGNED)
                    End If
                End If
            End If
            Return True
        End Function

        ''' <summary>
        ''' Returns the text to draw for the cell, built from its text, source and amount.
        ''' </summary>
        Public ReadOnly Property BuildDescription() As String
            Get
                Dim s As String
                Dim strMem() As String
                ' There are four cases. With both empty the result is "". With only a source it is
                ' the source, a separator and the amount. With only text it is the text plus a
                ' suffix. With both it is text, separator, source, separator and amount.
                s = _formula
                If _value = "" Then
                    If s = "" Then
                        ' Return blank if no output available.
                        Return ""
                    End If
                    ' Amount is 0 when loading failed, so an unevaluated source is still shown
                    ' with the formatted number 0.
                    Return s & Resources2.StringTable.GetString(1290) & Converters.ValueConverter.NumberToString(_numval, 4, True, False)
                ElseIf s = "" Then
                    Return _value & Resources2.StringTable.GetString(1300)
                Else
                    ' ReDim strMem(4) makes five slots, indices 0 to 4, which String.Concat joins
                    ' in order.
                    ReDim strMem(4)
                    strMem(0) = _value
                    strMem(1) = Resources2.StringTable.GetString(1306)
                    strMem(2) = s
                    strMem(3) = Resources2.StringTable.GetString(1314)
                    strMem(4) = Converters.ValueConverter.NumberToString(_numval, 4, True, False)
                    Return String.Concat(strMem)
                End If
            End Get
        End Property

        ''' <summary>
        ''' These two always return constant values.
        ''' </summary>
        Friend Shared Function IsReady() As Boolean
            Return True
        End Function
        Friend Shared Function IsDisabled() As Boolean
            Return False
        End Function
        Friend Shared Function MakeColor(ByVal Red As Integer, ByVal Green As Integer, ByVal Blue As Integer) As Color
            Return Color.FromArgb(Red, Green, Blue)
        End Function
        Friend Shared Sub Refresh()
            Bootstrap.AppBootstrap.SpreadsheetRefresh()
        End Sub
        Friend Shared Function GetBlue() As Color
            Return Color.Blue
        End Function
        Friend Shared Function GetRed() As Color
            Return Color.Red
        End Function
        ''' <summary>
        ''' DirectCast throws InvalidCastException for non-string arguments. StrComp returns -1, 0
        ''' or 1, and a True textCompare ignores case.
        ''' </summary>
        Friend Shared Function CompareText(ByVal value1 As Object, ByVal value2 As Object, ByVal textCompare As Boolean) As Integer
            Return StrComp(DirectCast(value1, String), DirectCast(value2, String), If(textCompare, CompareMethod.Text, CompareMethod.Binary))
        End Function
        ''' <summary>
        ''' The String array from Split is returned as an Object. A limit of -1 returns every piece.
        ''' </summary>
        Friend Shared Function SplitText(ByVal value1 As Object, ByVal value2 As Object, ByVal limit As Integer, ByVal compare As CompareMethod) As Object
            Return Split(DirectCast(value1, String), DirectCast(value2, String), limit, compare)
        End Function
        Friend Shared Function JoinText(ByVal value1 As Object, ByVal value2 As Object, ByVal value3 As Object) As Object
            Return String.Concat(DirectCast(value1, String), DirectCast(value2, String), DirectCast(value3, String))
        End Function
        ''' <summary>
        ''' A Nothing argument passes DirectCast but then throws on Trim.
        ''' </summary>
        Friend Shared Function TrimText(ByVal value1 As Object) As Object
            Return DirectCast(value1, String).Trim
        End Function
        Friend Shared Function ReplaceText(ByVal value1 As Object, ByVal value2 As Object, ByVal value3 As Object) As Object
            Return DirectCast(value1, String).Replace(DirectCast(value2, String), DirectCast(value3, String))
        End Function
        Friend Shared Function EndsWithText(ByVal value1 As Object, ByVal value2 As Object) As Boolean
            Return DirectCast(value1, String).EndsWith(DirectCast(value2, String))
        End Function
        ''' <summary>
        ''' CDbl throws for values that cannot be converted to a Double.
        ''' </summary>
        Friend Shared Function ToDoubleValue(ByVal value1 As Object) As Double
            Return CDbl(value1)
        End Function
        ''' <summary>
        ''' Clears the state of the Visual Basic Err object.
        ''' </summary>
        Friend Shared Sub ClearError()
            Err.Clear()
        End Sub
    End Class
End Namespace
