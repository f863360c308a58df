' Shows the tab's caption through the label and swaps the navigation buttons' images from
' ImageList1 as the mouse enters, leaves, presses and releases them. Resizing chains: the label's
' size sets pn_Tab's width, and pn_Tab's size sets this control's width.
Namespace TabControls
Partial Friend Class TabStrip
    Public Function GetTabText() As String
        Return lb_TabText.Text
    End Function

    Public Sub SetTabText(ByVal value As String)
        lb_TabText.Text = value
    End Sub

    ''' <summary>
    ''' The image key is the sender's name without its first four characters, plus "_Over". A name
    ''' of cmd_TabNext gives "TabNext_Over". The sender is late-bound, so any error is silently
    ''' swallowed.
    ''' </summary>
    Private Sub cmd_TabEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TabBack.MouseEnter, cmd_TabNext.MouseEnter, cmd_TabLast.MouseEnter, cmd_TabFirst.MouseEnter
        Try
            Dim tabName As String = CStr(sender.Name)

            tabName = tabName.Substring(4) & "_Over"

            sender.Image = ImageList1.Images(tabName)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The same key without the suffix restores the plain image, so a name of cmd_TabNext gives
    ''' "TabNext".
    ''' </summary>
    Private Sub cmd_TabLeave(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_TabBack.MouseLeave, cmd_TabNext.MouseLeave, cmd_TabLast.MouseLeave, cmd_TabFirst.MouseLeave
        Try
            Dim tabName As String = CStr(sender.Name)

            tabName = tabName.Substring(4)

            sender.Image = ImageList1.Images(tabName)
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Only the left button swaps the image.
    ''' </summary>
    Private Sub cmd_TabMouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmd_TabBack.MouseDown, cmd_TabNext.MouseDown, cmd_TabLast.MouseDown, cmd_TabFirst.MouseDown
        Try
            Dim tabName As String
            If e.Button = MouseButtons.Left Then
                tabName = CStr(sender.Name)
                tabName = tabName.Substring(4) & "_Over"

                sender.image = ImageList1.Images.Item(tabName)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Releasing the button also sets the "_Over" image. The plain image returns only on
    ''' MouseLeave.
    ''' </summary>
    Private Sub cmd_TabMouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles cmd_TabBack.MouseUp, cmd_TabNext.MouseUp, cmd_TabLast.MouseUp, cmd_TabFirst.MouseUp
        Try
            Dim tabName As String

            If e.Button = MouseButtons.Left Then
                tabName = CStr(sender.Name)
                tabName = tabName.Substring(4) & "_Over"

                sender.image = ImageList1.Images(tabName)
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Thay đổi chiều rộng của tab
    ''' </summary>
    Private Sub lb_TabText_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles lb_TabText.SizeChanged
        ' Adds an 18-pixel margin, so a label 60 wide gives a panel 78 wide. This raises
        ' pn_Tab.SizeChanged.
        pn_Tab.Width = lb_TabText.Width + 18
    End Sub

    ''' <summary>
    ''' The width ends at pn_Tab's right edge, so a Left of 5 and a Width of 78 give 83.
    ''' </summary>
    Private Sub Panel2_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles Panel2.SizeChanged
        Me.Width = pn_Tab.Right
    End Sub

    Private Sub pn_Tab_SizeChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles pn_Tab.SizeChanged
        Me.Width = pn_Tab.Right
    End Sub

End Class
End Namespace
