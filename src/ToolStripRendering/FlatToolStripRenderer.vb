' Paints tool strips and their items in a flat, gradient style by overriding three paint hooks of
' ToolStripProfessionalRenderer. Each override first lets the base renderer draw, then paints over
' that result. Colors and the rounded-outline helper come from Global.ColorTable, with a few
' literal ARGB colors mixed in. Tool strip background, button background and menu item background
' are handled independently, with no shared state between them.
Imports System.Drawing.Drawing2D

Namespace ToolStripRendering
Friend Class FlatToolStripRenderer
    Inherits ToolStripProfessionalRenderer

    Protected Overrides Sub OnRenderToolStripBackground(ByVal e As System.Windows.Forms.ToolStripRenderEventArgs)
        MyBase.OnRenderToolStripBackground(e)
        ' The vertical gradient covers only the area being repainted, but the border line below is
        ' placed from the strip's full size.
        Dim g As New LinearGradientBrush(e.AffectedBounds, Global.ColorTable.ToolStripGradientBegin, Global.ColorTable.ToolStripGradientEnd, LinearGradientMode.Vertical)
        Dim b As New SolidBrush(Global.ColorTable.ToolStripBorder)
        ' A one-pixel-high band along the bottom row. For example, a 200x25 strip gives (0, 24,
        ' 200, 1).
        Dim r As New Rectangle(0, e.ToolStrip.Height - 1, e.ToolStrip.Width, 1)
        e.Graphics.FillRectangle(g, _
                        e.AffectedBounds)
        ' This is drawn after the gradient fill so the border line is not covered by it.
        e.Graphics.FillRectangle(b, r)
        g.Dispose()
        b.Dispose()
    End Sub

    Protected Overrides Sub OnRenderButtonBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)
        MyBase.OnRenderButtonBackground(e)
        If e.Item.Selected Or CType(e.Item, ToolStripButton).Checked Then
            ' For a 24x22 button, the outer rectangle is (0,0,23,21) and the inner one is
            ' (1,1,22,20). The inner fill starts one pixel in, so the border color stays visible
            ' along the top row and left column.
            Dim highlightOuterBorder As Rectangle = New Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1)
            Dim highlightInnerRect As Rectangle = New Rectangle(1, 1, e.Item.Width - 2, e.Item.Height - 2)
            Dim highlightFillGradient As LinearGradientBrush = New LinearGradientBrush(highlightInnerRect, Global.ColorTable.ButtonSelectedGradientBegin, Color.FromArgb(129, 192, 224), LinearGradientMode.Vertical)
            Dim br As SolidBrush = New SolidBrush(Global.ColorTable.ButtonBorder)
            e.Graphics.FillRectangle(br, highlightOuterBorder)
            e.Graphics.FillRectangle(highlightFillGradient, highlightInnerRect)
            highlightFillGradient.Dispose()
            br.Dispose()
        End If
        ' This is checked after the selected/checked block, so a pressed item has the pressed
        ' gradient painted over any highlight.
        If e.Item.Pressed Then
            Dim outerBorder As Rectangle = New Rectangle(0, 0, e.Item.Width - 1, e.Item.Height - 1)
            Dim innerRect As Rectangle = New Rectangle(1, 1, e.Item.Width - 2, e.Item.Height - 2)
            Dim fillGradient As LinearGradientBrush = New LinearGradientBrush(innerRect, Global.ColorTable.ButtonPressedGradientBegin, Global.ColorTable.ButtonPressedGradientEnd, LinearGradientMode.Vertical)
            Dim borderBrush As SolidBrush = New SolidBrush(Global.ColorTable.ButtonBorder)
            e.Graphics.FillRectangle(borderBrush, outerBorder)
            e.Graphics.FillRectangle(fillGradient, innerRect)
            fillGradient.Dispose()
            borderBrush.Dispose()
        End If
    End Sub

    Protected Overrides Sub OnRenderMenuItemBackground(ByVal e As System.Windows.Forms.ToolStripItemRenderEventArgs)
        MyBase.OnRenderMenuItemBackground(e)
        ' Disabled items keep only what the base renderer drew.
        If e.Item.Enabled Then
            If Not e.Item.IsOnDropDown AndAlso e.Item.Selected Then
                ' Inset 3 pixels horizontally and 2 vertically. A 60x22 top-level item gives
                ' (3,2,54,18).
                Dim highlightOuterBorder As Rectangle = New Rectangle(3, 2, e.Item.Width - 6, e.Item.Height - 4)
                Dim fillBrush As SolidBrush = New SolidBrush(Color.FromArgb(193, 210, 238))
                Dim borderBrush As SolidBrush = New SolidBrush(Global.ColorTable.ButtonBorder)
                e.Graphics.FillRectangle(fillBrush, highlightOuterBorder)
                fillBrush.Dispose()
                borderBrush.Dispose()
                ' The first outline sits one pixel up-left of the fill, at (2,1) with size 54x19
                ' for the 60x22 example. The white outline that follows is one pixel further out,
                ' at (1,0) with size 56x21, giving a double edge.
                Global.ColorTable.DrawRoundedRectangle(e.Graphics, highlightOuterBorder.Left - 1, highlightOuterBorder.Top - 1, highlightOuterBorder.Width, highlightOuterBorder.Height + 1, 4, Global.ColorTable.ButtonBorder)
                Global.ColorTable.DrawRoundedRectangle(e.Graphics, highlightOuterBorder.Left - 2, highlightOuterBorder.Top - 2, highlightOuterBorder.Width + 2, highlightOuterBorder.Height + 3, 4, Color.White)
                ' The text color is forced to black after highlighting and is not reset anywhere
                ' in this renderer.
                e.Item.ForeColor = Color.Black
            ElseIf e.Item.IsOnDropDown AndAlso e.Item.Selected Then
                ' Items on a dropdown start one pixel further right (x=4) than top-level items.
                Dim highlightRect As Rectangle = New Rectangle(4, 2, e.Item.Width - 6, e.Item.Height - 4)
                Dim fillGradient As LinearGradientBrush = New LinearGradientBrush(highlightRect, Global.ColorTable.MenuItemSelectedGradientBegin, Global.ColorTable.MenuItemSelectedGradientEnd, LinearGradientMode.Vertical)
                Dim borderBrush As SolidBrush = New SolidBrush(Global.ColorTable.MenuItemSelectedBorder)
                e.Graphics.FillRectangle(fillGradient, highlightRect)
                fillGradient.Dispose()
                borderBrush.Dispose()
                Global.ColorTable.DrawRoundedRectangle(e.Graphics, highlightRect.Left - 1, highlightRect.Top - 1, highlightRect.Width, highlightRect.Height + 1, 6, Global.ColorTable.MenuItemSelectedBorder)
                e.Item.ForeColor = Color.Black
            End If
            ' A top-level item whose dropdown is open is repainted last. Its near-white fill and
            ' outlines replace any selected highlight drawn above, because both blocks can run for
            ' the same item.
            If CType(e.Item, ToolStripMenuItem).DropDown.Visible AndAlso Not e.Item.IsOnDropDown Then
                Dim highlightOuterBorder As Rectangle = New Rectangle(3, 2, e.Item.Width - 6, e.Item.Height - 4)

                Dim fillBrush As SolidBrush = New SolidBrush(Color.FromArgb(251, 251, 247))
                Dim borderBrush As SolidBrush = New SolidBrush(Global.ColorTable.MenuItemBorder)
                e.Graphics.FillRectangle(fillBrush, highlightOuterBorder)
                fillBrush.Dispose()
                borderBrush.Dispose()

                Global.ColorTable.DrawRoundedRectangle(e.Graphics, highlightOuterBorder.Left - 1, highlightOuterBorder.Top - 1, highlightOuterBorder.Width, highlightOuterBorder.Height + 1, 4, Global.ColorTable.MenuItemBorder)

                Global.ColorTable.DrawRoundedRectangle(e.Graphics, highlightOuterBorder.Left - 2, highlightOuterBorder.Top - 2, highlightOuterBorder.Width + 2, highlightOuterBorder.Height + 3, 4, Color.White)
                e.Item.ForeColor = Color.Black
            End If
        End If
    End Sub

End Class
End Namespace
