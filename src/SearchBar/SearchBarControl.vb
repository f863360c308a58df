' Wraps an address box, a formula box and a search box, and turns user input in them into the
' control's events. The search panel can be shown or hidden, and each box's text can be read or
' set through matching Get and Set methods. Typing in the formula box raises FormulaChanged only
' while that box has focus, so text set from code is not echoed back. In the search box, Return
' and the Find Next button raise SearchRequested, the Find Prev button raises FindRequested, and
' both stay silent on empty text.
Namespace SearchBar
    Friend Class SearchBarControl

#Region "event"
        Public Event Cleared As ClearHandler
        Public Event FormulaChanged As FormulaChangedHandler
        Public Event EnterPressed As EnterPressedHandler
        Public Event EscapePressed As EscapePressedHandler
        Public Event SearchTextChanged As SearchTextChangedHandler
        Public Event SearchRequested As SearchRequestedHandler
        Public Event FindRequested As FindRequestedHandler

        ''' <summary>
        ''' Search visibility is held only by the search panel's Visible property, with no separate
        ''' flag.
        ''' </summary>
        Public Function IsSearchVisible() As Boolean
            Return Me.pn_Search.Visible
        End Function

        Public Sub SetSearchVisible(ByVal value As Boolean)
            Me.pn_Search.Visible = value
        End Sub

        Public Function GetAddressText() As String
            Return Me.txt_Address.Text
        End Function

        Public Sub SetAddressText(ByVal value As String)
            Me.txt_Address.Text = value
        End Sub

        Public Function GetFormulaText() As String
            Return Me.txt_Formular.Text
        End Function

        ''' <summary>
        ''' When the formula box lacks focus, setting its text from code raises no FormulaChanged,
        ''' because of the focus check in its TextChanged handler.
        ''' </summary>
        Public Sub SetFormulaText(ByVal value As String)
            Me.txt_Formular.Text = value
        End Sub

        Public Function GetSearchText() As String
            Return Me.txt_Search.Text
        End Function

        ''' <summary>
        ''' Unlike the formula box, setting the search text from code does raise SearchTextChanged
        ''' and resets the back colour.
        ''' </summary>
        Public Sub SetSearchText(ByVal value As String)
            Me.txt_Search.Text = value
        End Sub

        ''' <summary>
        ''' Every time the formula box gains focus, Cleared is raised with no arguments, before any
        ''' key is handled.
        ''' </summary>
        Private Sub txt_Formular_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Formular.GotFocus
            RaiseEvent Cleared()
        End Sub

        ''' <summary>
        ''' SuppressKeyPress keeps the box from also handling Escape or Return itself, so only the
        ''' raised event reacts.
        ''' </summary>
        Private Sub txt_Formular_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Formular.KeyDown
            If e.KeyCode = Keys.Escape Then
                e.SuppressKeyPress = True
                RaiseEvent EscapePressed()
            ElseIf e.KeyCode = Keys.Return Then
                e.SuppressKeyPress = True
                RaiseEvent EnterPressed()

            End If
        End Sub

        Private Sub txt_Formular_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Formular.TextChanged
            ' Without this guard, a SetFormulaText call made while the box is unfocused would
            ' raise FormulaChanged.
            If Not txt_Formular.Focused Then Exit Sub
            RaiseEvent FormulaChanged(txt_Formular.Text)
        End Sub

        Private Sub txt_Search_GotFocus(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Search.GotFocus

        End Sub

        Private Sub txt_Search_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txt_Search.KeyDown
            ' Return goes through the Find Next click handler with Nothing arguments, so the
            ' empty-text check applies to it as well.
            If e.KeyCode = Keys.Return Then
                e.SuppressKeyPress = True
                cmd_FindNext_Click(Nothing, Nothing)
            ElseIf e.KeyCode = Keys.Escape Then
                ' Escape is swallowed here but raises no event, unlike Escape in the formula box.
                e.SuppressKeyPress = True
            End If
        End Sub

        Private Sub txt_Search_TextChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles txt_Search.TextChanged
            ' The colour goes back to white on every text change.
            txt_Search.BackColor = Color.White
            RaiseEvent SearchTextChanged(txt_Search.Text)
        End Sub

        ''' <summary>
        ''' Mouse moves over these panels and boxes are passed on as the control's own MouseMove,
        ''' with coordinates still relative to the child under the cursor.
        ''' </summary>
        Private Sub Child_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pn_Search.MouseMove, _
        pn_Address.MouseMove, _
        pn_Formula.MouseMove, _
        pn_Main.MouseMove, _
        txt_Address.MouseMove, _
        txt_Formular.MouseMove, _
        txt_Search.MouseMove
            OnMouseMove(e)
        End Sub

        ''' <summary>
        ''' Hovering swaps the button image for another entry from ImageList1, and MouseLeave swaps
        ''' it back.
        ''' </summary>
        Private Sub cmd_FindPrev_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindPrev.MouseEnter
            cmd_FindPrev.Image = ImageList1.Images.Item("view-zoom-actual-24_94107.png")
        End Sub

        Private Sub cmd_FindPrev_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_FindPrev.MouseLeave
            cmd_FindPrev.Image = ImageList1.Images.Item("view-zoom-actual-11_94103.png")
        End Sub

        Private Sub cmd_FindPrev_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindPrev.Click
            Dim Partten As String
            Partten = txt_Search.Text
            ' A search text of "" raises nothing, so FindRequested handlers never get empty text.
            If Partten <> "" Then
                RaiseEvent FindRequested(Partten)
            End If
        End Sub

        Private Sub cmd_FindNext_MouseEnter(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindNext.MouseEnter
            cmd_FindNext.Image = ImageList1.Images.Item("view-zoom-actual_94104.png")
        End Sub

        Private Sub cmd_FindNext_MouseLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_FindNext.MouseLeave
            cmd_FindNext.Image = ImageList1.Images.Item("view-zoom-actual-11_94098.png")
        End Sub

        Private Sub cmd_FindNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles cmd_FindNext.Click
            Dim Partten As String
            Partten = txt_Search.Text
            ' The same empty-text rule applies to SearchRequested, whether the call comes from a
            ' click or from Return.
            If Partten <> "" Then
                RaiseEvent SearchRequested(Partten)
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Each event above uses the matching delegate below, and the String delegates pass the
        ''' current box text.
        ''' </summary>
        Public Delegate Sub ClearHandler()
        Public Delegate Sub FormulaChangedHandler(ByVal text As String)
        Public Delegate Sub EnterPressedHandler()
        Public Delegate Sub EscapePressedHandler()
        Public Delegate Sub SearchTextChangedHandler(ByVal text As String)
        Public Delegate Sub SearchRequestedHandler(ByVal text As String)
        Public Delegate Sub FindRequestedHandler(ByVal text As String)

    End Class
End Namespace
