<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class MainForm
    Inherits System.Windows.Forms.Form

    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    Private components As System.ComponentModel.IContainer

    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.MenuStrip1 = New System.Windows.Forms.MenuStrip()
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.UTienLuong1 = New Formulas.FormulaPanel()
        Me.mnuTinhLai = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrintPreview = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuPrint = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuNapFile = New System.Windows.Forms.ToolStripMenuItem()
        Me.mnuMoBangLuong = New System.Windows.Forms.ToolStripMenuItem()
        Me.BudgetSourceMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.PriceListMenuItem = New System.Windows.Forms.ToolStripMenuItem()
        Me.MenuStrip1.SuspendLayout()
        Me.SuspendLayout()
        '
        'MenuStrip1
        '
        Me.MenuStrip1.Items.Add(Me.mnuTinhLai)
        Me.MenuStrip1.Location = New System.Drawing.Point(0, 0)
        Me.MenuStrip1.Name = "MenuStrip1"
        Me.MenuStrip1.Renderer = New ToolStripRendering.FlatToolStripRenderer()
        Me.MenuStrip1.Size = New System.Drawing.Size(984, 24)
        Me.MenuStrip1.TabIndex = 0
        Me.MenuStrip1.Items.Add(Me.mnuPrintPreview)
        Me.MenuStrip1.Items.Add(Me.mnuPrint)
        Me.MenuStrip1.Items.Add(Me.mnuNapFile)
        Me.MenuStrip1.Items.Add(Me.mnuMoBangLuong)
        '
        'mnuPrintPreview
        '
        Me.mnuPrintPreview.Name = "mnuPrintPreview"
        Me.mnuPrintPreview.Text = "Xem trước khi in"
        '
        'mnuPrint
        '
        Me.mnuPrint.Name = "mnuPrint"
        Me.mnuPrint.Text = "In"
        Me.MenuStrip1.Items.Add(Me.BudgetSourceMenuItem)
        Me.MenuStrip1.Items.Add(Me.PriceListMenuItem)
        '
        'BudgetSourceMenuItem
        '
        Me.BudgetSourceMenuItem.Name = "BudgetSourceMenuItem"
        Me.BudgetSourceMenuItem.Text = "Đăng ký nguồn ngân sách"
        '
        'PriceListMenuItem
        '
        Me.PriceListMenuItem.Name = "PriceListMenuItem"
        Me.PriceListMenuItem.Text = "Bảng đơn giá"
        '
        'mnuNapFile
        '
        Me.mnuNapFile.Name = "mnuNapFile"
        Me.mnuNapFile.Text = "Nạp file dữ liệu"
        '
        'mnuMoBangLuong
        '
        Me.mnuMoBangLuong.Name = "mnuMoBangLuong"
        Me.mnuMoBangLuong.Text = "Mở bảng lương đã lưu"
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.ProgressBar1.Location = New System.Drawing.Point(0, 647)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(984, 14)
        Me.ProgressBar1.TabIndex = 1
        Me.ProgressBar1.Visible = False
        '
        'mnuTinhLai
        '
        Me.mnuTinhLai.Name = "mnuTinhLai"
        Me.mnuTinhLai.Text = "Tính lại bảng lương"
        '
        'UTienLuong1
        '
        Me.UTienLuong1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.UTienLuong1.Name = "UTienLuong1"
        Me.UTienLuong1.TabIndex = 2
        '
        'MainForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(984, 661)
        Me.Controls.Add(Me.UTienLuong1)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.MenuStrip1)
        Me.MainMenuStrip = Me.MenuStrip1
        Me.Name = "MainForm"
        Me.Text = "MainForm"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.MenuStrip1.ResumeLayout(False)
        Me.MenuStrip1.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()
    End Sub

    Friend WithEvents MenuStrip1 As System.Windows.Forms.MenuStrip
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents UTienLuong1 As Formulas.FormulaPanel
    Friend WithEvents mnuTinhLai As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrintPreview As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuPrint As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuNapFile As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents mnuMoBangLuong As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents BudgetSourceMenuItem As System.Windows.Forms.ToolStripMenuItem
    Friend WithEvents PriceListMenuItem As System.Windows.Forms.ToolStripMenuItem

End Class
