Namespace PrintPreviewUi
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Friend Class PrintPreviewForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.pn_Top = New System.Windows.Forms.Panel
        Me.chk_ShowMarginGrids = New System.Windows.Forms.CheckBox
        Me.Panel1 = New System.Windows.Forms.Panel
        Me.cmd_GopY = New System.Windows.Forms.Button
        Me.cmd_Close = New System.Windows.Forms.Button
        Me.cmd_Setup = New System.Windows.Forms.Button
        Me.cmd_Zoom = New System.Windows.Forms.Button
        Me.cmd_Landscape = New System.Windows.Forms.Button
        Me.txt_StartPageNum = New System.Windows.Forms.TextBox
        Me.Label1 = New System.Windows.Forms.Label
        Me.cmd_NextPage = New System.Windows.Forms.Button
        Me.cmd_PrevPage = New System.Windows.Forms.Button
        Me.chk_InNhomKieuCu = New System.Windows.Forms.CheckBox
        Me.cmd_Print = New System.Windows.Forms.Button
        Me.pn_Bottom = New System.Windows.Forms.Panel
        Me.lb_Status = New System.Windows.Forms.Label
        Me.EtaPrintPreview1 = New ImageViewer.ImageViewerControl
        Me.pn_Top.SuspendLayout()
        Me.Panel1.SuspendLayout()
        Me.pn_Bottom.SuspendLayout()
        Me.SuspendLayout()
        '
        'pn_Top
        '
        Me.pn_Top.Controls.Add(Me.chk_ShowMarginGrids)
        Me.pn_Top.Controls.Add(Me.Panel1)
        Me.pn_Top.Controls.Add(Me.cmd_Close)
        Me.pn_Top.Controls.Add(Me.cmd_Setup)
        Me.pn_Top.Controls.Add(Me.cmd_Zoom)
        Me.pn_Top.Controls.Add(Me.cmd_Landscape)
        Me.pn_Top.Controls.Add(Me.txt_StartPageNum)
        Me.pn_Top.Controls.Add(Me.Label1)
        Me.pn_Top.Controls.Add(Me.cmd_NextPage)
        Me.pn_Top.Controls.Add(Me.cmd_PrevPage)
        Me.pn_Top.Controls.Add(Me.chk_InNhomKieuCu)
        Me.pn_Top.Controls.Add(Me.cmd_Print)
        Me.pn_Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.pn_Top.Location = New System.Drawing.Point(0, 0)
        Me.pn_Top.Name = "pn_Top"
        Me.pn_Top.Size = New System.Drawing.Size(977, 28)
        Me.pn_Top.TabIndex = 0
        '
        'chk_ShowMarginGrids
        '
        Me.chk_ShowMarginGrids.AutoSize = True
        Me.chk_ShowMarginGrids.Location = New System.Drawing.Point(711, 7)
        Me.chk_ShowMarginGrids.Name = "chk_ShowMarginGrids"
        Me.chk_ShowMarginGrids.Size = New System.Drawing.Size(84, 17)
        Me.chk_ShowMarginGrids.TabIndex = 11
        Me.chk_ShowMarginGrids.Text = "Hiện Lề  dòng"
        Me.chk_ShowMarginGrids.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmd_GopY)
        Me.Panel1.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel1.Location = New System.Drawing.Point(897, 0)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(80, 28)
        Me.Panel1.TabIndex = 10
        Me.Panel1.Visible = False
        '
        'cmd_GopY
        '
        Me.cmd_GopY.Location = New System.Drawing.Point(3, 3)
        Me.cmd_GopY.Name = "cmd_GopY"
        Me.cmd_GopY.Size = New System.Drawing.Size(65, 22)
        Me.cmd_GopY.TabIndex = 10
        Me.cmd_GopY.Text = "Góp ý"
        Me.cmd_GopY.UseVisualStyleBackColor = True
        '
        'cmd_Close
        '
        Me.cmd_Close.Location = New System.Drawing.Point(644, 3)
        Me.cmd_Close.Name = "cmd_Close"
        Me.cmd_Close.Size = New System.Drawing.Size(47, 22)
        Me.cmd_Close.TabIndex = 9
        Me.cmd_Close.Text = "Đóng"
        Me.cmd_Close.UseVisualStyleBackColor = True
        '
        'cmd_Setup
        '
        Me.cmd_Setup.Location = New System.Drawing.Point(98, 3)
        Me.cmd_Setup.Name = "cmd_Setup"
        Me.cmd_Setup.Size = New System.Drawing.Size(97, 22)
        Me.cmd_Setup.TabIndex = 8
        Me.cmd_Setup.Text = "Khổ giấy in"
        Me.cmd_Setup.UseVisualStyleBackColor = True
        '
        'cmd_Zoom
        '
        Me.cmd_Zoom.Location = New System.Drawing.Point(578, 3)
        Me.cmd_Zoom.Name = "cmd_Zoom"
        Me.cmd_Zoom.Size = New System.Drawing.Size(47, 22)
        Me.cmd_Zoom.TabIndex = 7
        Me.cmd_Zoom.Text = "Zoom"
        Me.cmd_Zoom.UseVisualStyleBackColor = True
        '
        'cmd_Landscape
        '
        Me.cmd_Landscape.Location = New System.Drawing.Point(201, 3)
        Me.cmd_Landscape.Name = "cmd_landscape"
        Me.cmd_Landscape.Size = New System.Drawing.Size(77, 22)
        Me.cmd_Landscape.TabIndex = 0
        Me.cmd_Landscape.Text = "Khuôn ngang"
        Me.cmd_Landscape.UseVisualStyleBackColor = True
        '
        'txt_StartPageNum
        '
        Me.txt_StartPageNum.Font = New System.Drawing.Font("Verdana", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_StartPageNum.Location = New System.Drawing.Point(375, 5)
        Me.txt_StartPageNum.Name = "txt_StartPageNum"
        Me.txt_StartPageNum.Size = New System.Drawing.Size(31, 20)
        Me.txt_StartPageNum.TabIndex = 5
        Me.txt_StartPageNum.Text = "1"
        Me.txt_StartPageNum.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Location = New System.Drawing.Point(288, 8)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(89, 13)
        Me.Label1.TabIndex = 6
        Me.Label1.Text = "Trang bắt đầu in"
        '
        'cmd_NextPage
        '
        Me.cmd_NextPage.Location = New System.Drawing.Point(495, 3)
        Me.cmd_NextPage.Name = "cmd_NextPage"
        Me.cmd_NextPage.Size = New System.Drawing.Size(77, 22)
        Me.cmd_NextPage.TabIndex = 4
        Me.cmd_NextPage.Text = "Trang kế >>"
        Me.cmd_NextPage.UseVisualStyleBackColor = True
        '
        'cmd_PrevPage
        '
        Me.cmd_PrevPage.Enabled = False
        Me.cmd_PrevPage.Location = New System.Drawing.Point(412, 3)
        Me.cmd_PrevPage.Name = "cmd_PrevPage"
        Me.cmd_PrevPage.Size = New System.Drawing.Size(77, 22)
        Me.cmd_PrevPage.TabIndex = 3
        Me.cmd_PrevPage.Text = "<< Trang trước"
        Me.cmd_PrevPage.UseVisualStyleBackColor = True
        '
        'chk_InNhomKieuCu
        '
        Me.chk_InNhomKieuCu.AutoSize = True
        Me.chk_InNhomKieuCu.Location = New System.Drawing.Point(774, 5)
        Me.chk_InNhomKieuCu.Name = "chk_InNhomKieuCu"
        Me.chk_InNhomKieuCu.Size = New System.Drawing.Size(102, 17)
        Me.chk_InNhomKieuCu.TabIndex = 2
        Me.chk_InNhomKieuCu.Text = "Khổ giấy"
        Me.chk_InNhomKieuCu.UseVisualStyleBackColor = True
        Me.chk_InNhomKieuCu.Visible = False
        '
        'cmd_Print
        '
        Me.cmd_Print.Location = New System.Drawing.Point(12, 3)
        Me.cmd_Print.Name = "cmd_Print"
        Me.cmd_Print.Size = New System.Drawing.Size(80, 22)
        Me.cmd_Print.TabIndex = 1
        Me.cmd_Print.Text = "In trang này"
        Me.cmd_Print.UseVisualStyleBackColor = True
        '
        'pn_Bottom
        '
        Me.pn_Bottom.Controls.Add(Me.lb_Status)
        Me.pn_Bottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.pn_Bottom.Location = New System.Drawing.Point(0, 470)
        Me.pn_Bottom.Name = "pn_Bottom"
        Me.pn_Bottom.Size = New System.Drawing.Size(977, 20)
        Me.pn_Bottom.TabIndex = 1
        '
        'lb_Status
        '
        Me.lb_Status.AutoSize = True
        Me.lb_Status.Location = New System.Drawing.Point(3, 3)
        Me.lb_Status.Name = "lb_Status"
        Me.lb_Status.Size = New System.Drawing.Size(39, 13)
        Me.lb_Status.TabIndex = 0
        Me.lb_Status.Text = "lb_Status"
        '
        'EtaPrintPreview1
        '
        Me.EtaPrintPreview1.BackColor = System.Drawing.Color.Gray
        Me.EtaPrintPreview1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.EtaPrintPreview1.Location = New System.Drawing.Point(0, 28)
        Me.EtaPrintPreview1.Name = "EtaPrintPreview1"
        Me.EtaPrintPreview1.SetItemCount(0)
        Me.EtaPrintPreview1.SetScrollPosition(0)
        Me.EtaPrintPreview1.SetDataSource(Nothing)
        Me.EtaPrintPreview1.Size = New System.Drawing.Size(977, 442)
        Me.EtaPrintPreview1.TabIndex = 2
        '
        'PrintPreviewForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(977, 490)
        Me.Controls.Add(Me.EtaPrintPreview1)
        Me.Controls.Add(Me.pn_Bottom)
        Me.Controls.Add(Me.pn_Top)
        Me.KeyPreview = True
        Me.MinimizeBox = False
        Me.MinimumSize = New System.Drawing.Size(300, 250)
        Me.Name = "PrintPreviewForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Xem trước trang in"
        Me.WindowState = System.Windows.Forms.FormWindowState.Maximized
        Me.pn_Top.ResumeLayout(False)
        Me.pn_Top.PerformLayout()
        Me.Panel1.ResumeLayout(False)
        Me.pn_Bottom.ResumeLayout(False)
        Me.pn_Bottom.PerformLayout()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents pn_Top As System.Windows.Forms.Panel
    Friend WithEvents pn_Bottom As System.Windows.Forms.Panel
    Friend WithEvents EtaPrintPreview1 As ImageViewer.ImageViewerControl
    Friend WithEvents lb_Status As System.Windows.Forms.Label
    Friend WithEvents cmd_Landscape As System.Windows.Forms.Button
    Friend WithEvents cmd_Print As System.Windows.Forms.Button
    Friend WithEvents chk_InNhomKieuCu As System.Windows.Forms.CheckBox
    Friend WithEvents cmd_NextPage As System.Windows.Forms.Button
    Friend WithEvents cmd_PrevPage As System.Windows.Forms.Button
    Friend WithEvents txt_StartPageNum As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents cmd_Zoom As System.Windows.Forms.Button
    Friend WithEvents cmd_Close As System.Windows.Forms.Button
    Friend WithEvents cmd_Setup As System.Windows.Forms.Button
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmd_GopY As System.Windows.Forms.Button
    Friend WithEvents chk_ShowMarginGrids As System.Windows.Forms.CheckBox
End Class
End Namespace
