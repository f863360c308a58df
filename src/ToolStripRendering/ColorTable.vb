Imports System.Drawing.Drawing2D

''' <summary>
''' Colours and the rounded outline that FlatToolStripRenderer draws with.
''' </summary>
Friend Class ColorTable

    ''' <summary>
    ''' Fixed RGB colours shared by all renderer calls; the two border pairs (ToolStripBorder and
    ''' MenuItemBorder, ButtonBorder and MenuItemSelectedBorder) use the same values.
    ''' </summary>
    Friend Shared ReadOnly ToolStripGradientBegin As Color = Color.FromArgb(250, 250, 250)
    Friend Shared ReadOnly ToolStripGradientEnd As Color = Color.FromArgb(225, 230, 240)
    Friend Shared ReadOnly ToolStripBorder As Color = Color.FromArgb(160, 170, 190)
    Friend Shared ReadOnly ButtonBorder As Color = Color.FromArgb(60, 127, 177)
    Friend Shared ReadOnly ButtonSelectedGradientBegin As Color = Color.FromArgb(229, 243, 251)
    Friend Shared ReadOnly ButtonPressedGradientBegin As Color = Color.FromArgb(194, 228, 246)
    Friend Shared ReadOnly ButtonPressedGradientEnd As Color = Color.FromArgb(146, 204, 235)
    Friend Shared ReadOnly MenuItemBorder As Color = Color.FromArgb(160, 170, 190)
    Friend Shared ReadOnly MenuItemSelectedBorder As Color = Color.FromArgb(60, 127, 177)
    Friend Shared ReadOnly MenuItemSelectedGradientBegin As Color = Color.FromArgb(229, 243, 251)
    Friend Shared ReadOnly MenuItemSelectedGradientEnd As Color = Color.FromArgb(194, 228, 246)

    ''' <summary>
    ''' d is the corner diameter. The four quarter arcs go clockwise from the top-left corner
    ''' (180°), to the top-right (270°), the bottom-right (0°) and the bottom-left (90°). The path
    ''' joins them with straight edges, and CloseFigure adds the left edge. For example, with x = 0,
    ''' width = 100 and radius = 5, the right-hand arcs start at x = 90. The corners come out right
    ''' only when width and height are at least d.
    ''' </summary>
    Friend Shared Sub DrawRoundedRectangle(ByVal g As Graphics, ByVal x As Integer, ByVal y As Integer, ByVal width As Integer, ByVal height As Integer, ByVal radius As Integer, ByVal color As Color)
        Dim d As Integer = radius * 2
        Using path As New GraphicsPath(), pen As New Pen(color)
            path.AddArc(x, y, d, d, 180, 90)
            path.AddArc(x + width - d, y, d, d, 270, 90)
            path.AddArc(x + width - d, y + height - d, d, d, 0, 90)
            path.AddArc(x, y + height - d, d, d, 90, 90)
            path.CloseFigure()
            g.DrawPath(pen, path)
        End Using
    End Sub

End Class
