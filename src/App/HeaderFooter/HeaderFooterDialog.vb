' A dialog edits a header or footer layout held as one pipe-separated string of left, center and
' right parts. Setting Format fills the three boxes, the focused box becomes the target for the
' field buttons, and OK joins the boxes back into Format. IsFooter picks which codes the buttons
' insert, so it should be set before they are used.
Imports System.Windows.Forms
Namespace App.HeaderFooter
Partial Class HeaderFooterDialog

    Dim _format As String
    Public Property Format() As String
        Get
            Return _format
        End Get
        Set(ByVal value As String)
            _format = value
            Dim a() As String
            If _format <> "" Then
                ' For example "A|B" fills the left and center boxes and leaves the right box as it
                ' was. Parts past the third are ignored, and an empty string leaves every box
                ' unchanged.
                a = Split(_format, "|")
                txt_Left.Text = a(0)
                If a.Length() >= 2 Then
                    txt_Center.Text = a(1)
                End If
                If a.Length() >= 3 Then
                    txt_Right.Text = a(2)
                End If
            End If
        End Set
    End Property
    ''' <summary>
    ''' Starts as a new TextBox rather than one of the three boxes, so a field button pressed before
    ''' any box has had focus inserts into none of them.
    ''' </summary>
    Private _targetBox As TextBox = New TextBox()
    ''' <summary>
    ''' Set when the dialog edits a page footer, whose codes differ from the header's.
    ''' </summary>
    Friend IsFooter As Boolean = False
    ''' <summary>
    ''' The code a field button inserts (the part of its name after "cmdX_"): the codes cPageHeader
    ''' and cPageFooter replace when they draw.
    ''' </summary>
    Private Function FieldCode(ByVal field As String) As String
        ' Any name not listed falls through to the empty string.
        If IsFooter Then
            Select Case field
                Case "Page" : Return "#Row#"
                Case "Pages" : Return "#Page#"
                Case "Date" : Return "#Date#"
                Case "Time" : Return Resources2.StringTable.GetString(75068)
                Case "Path" : Return Resources2.StringTable.GetString(75090)
                Case "File" : Return Resources2.StringTable.GetString(75106)
            End Select
        Else
            Select Case field
                Case "Page" : Return "&P"
                Case "Pages" : Return "&GTP"
                Case "Date" : Return "&D"
                Case "Time" : Return "&N"
                Case "Path" : Return "&FP"
                Case "File" : Return "&FN"
            End Select
        End If
        Return ""
    End Function
    Private Sub cmdX_CRLF_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdX_Page.Click, cmdX_Pages.Click, cmdX_Date.Click, cmdX_File.Click, cmdX_Path.Click, cmdX_Time.Click
        Try
            Dim FldVariable As String = CStr(sender.Name)
            ' Drops the five-character "cmdX_" prefix, so "cmdX_Date" becomes "Date".
            FldVariable = FldVariable.Substring(5)
            Dim insertAt As Integer = _targetBox.SelectionStart
            _targetBox.SelectedText = FieldCode(FldVariable)
            ' Puts the caret after the inserted code: inserting "&GTP" at position 3 leaves it at
            ' 7.
            _targetBox.SelectionStart = insertAt + FieldCode(FldVariable).Length()
            _targetBox.SelectionLength = 0
            _targetBox.Focus()
        Catch ex As Exception
        End Try
    End Sub
 
    Private Sub cmd_Cancel_Click(ByVal sender As Object, ByVal e As EventArgs) Handles cmd_Cancel.Click
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub
    Private Sub cmd_OK_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_OK.Click
        ' Always writes two separators, so empty boxes give strings like "A||C".
        _format = (txt_Left.Text & "|" & txt_Center.Text & "|" & txt_Right.Text)
        Me.DialogResult = System.Windows.Forms.DialogResult.OK
    End Sub
    Private Sub txt_Left_GotFocus(ByVal sender As Object, ByVal e As EventArgs) Handles txt_Left.GotFocus, txt_Center.GotFocus, txt_Right.GotFocus
        ' Records the box that last had focus.
        _targetBox = CType(sender, TextBox)
    End Sub
    Private Sub Txt_Tr_Le_TextChanged(ByVal sender As Object, ByVal e As EventArgs) Handles txt_Left.TextChanged

    End Sub
End Class
End Namespace
