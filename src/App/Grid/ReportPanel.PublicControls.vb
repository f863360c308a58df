' Declares part of the ReportPanel user control: a public TextBox and VScrollBar, both declared
' WithEvents so Handles clauses can bind to their events.
Namespace App.Grid
Partial Friend Class ReportPanel
    Inherits System.Windows.Forms.UserControl

#Region " Windows Form Designer generated code "

    Public WithEvents txt_Focus As System.Windows.Forms.TextBox
    Public WithEvents VScrollBar1 As System.Windows.Forms.VScrollBar

#End Region

End Class
End Namespace
