Namespace Formulas
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormulaPanel
    Inherits System.Windows.Forms.UserControl

    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing Then
                If Not (components Is Nothing) Then
                    components.Dispose()
                End If
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormulaPanel))
        GridTL1 = New App.Grid.ReportPanel
        UFormulaBar1 = New SearchBar.SearchBarControl
        SuspendLayout()
        GridTL1.Dock = System.Windows.Forms.DockStyle.Fill
        GridTL1.Location = New System.Drawing.Point(0, 23)
        GridTL1.Name = Resources2.StringTable.GetString(92562)
        GridTL1.Size = New System.Drawing.Size(699, 402)
        GridTL1.TabIndex = 1
        UFormulaBar1.SetAddressText("")
        UFormulaBar1.Dock = System.Windows.Forms.DockStyle.Top
        UFormulaBar1.SetFormulaText("")
        UFormulaBar1.Location = New System.Drawing.Point(0, 0)
        UFormulaBar1.Name = "UFormulaBar1"
        UFormulaBar1.SetSearchVisible(True)
        UFormulaBar1.SetSearchText("")
        UFormulaBar1.Size = New System.Drawing.Size(699, 23)
        UFormulaBar1.TabIndex = 0
        AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Controls.Add(GridTL1)
        Controls.Add(UFormulaBar1)
        Name = "FormulaPanel"
        Size = New System.Drawing.Size(699, 425)
        ResumeLayout(False)
    End Sub

    Friend WithEvents UFormulaBar1 As SearchBar.SearchBarControl
    Friend WithEvents GridTL1 As New App.Grid.ReportPanel
End Class
End Namespace
