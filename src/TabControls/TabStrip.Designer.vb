Namespace TabControls
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class TabStrip
    Inherits System.Windows.Forms.UserControl

    'UserControl ghi đè lên phương thức Dispose để dọn dẹp danh sách thành phần.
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

    'Yêu cầu của Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'Lưu ý: Thủ tục sau là bắt buộc đối với Windows Form Designer
    'Có thể sửa đổi nó bằng cách sử dụng Windows Form Designer.  
    'Không sửa đổi nó bằng cách sử dụng trình biên tập mã.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(TabStrip))
        Me.cmd_TabFirst = New System.Windows.Forms.PictureBox()
        Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
        Me.cmd_TabBack = New System.Windows.Forms.PictureBox()
        Me.cmd_TabNext = New System.Windows.Forms.PictureBox()
        Me.cmd_TabLast = New System.Windows.Forms.PictureBox()
        Me.pn_Tab = New System.Windows.Forms.Panel()
        Me.Panel3 = New System.Windows.Forms.Panel()
        Me.Panel2 = New System.Windows.Forms.Panel()
        Me.lb_TabText = New System.Windows.Forms.Label()
        CType(Me.cmd_TabFirst, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmd_TabBack, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmd_TabNext, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.cmd_TabLast, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.pn_Tab.SuspendLayout()
        Me.SuspendLayout()
        '
        'cmd_TabFirst
        '
        Me.cmd_TabFirst.Image = CType(resources.GetObject("cmd_TabFirst.Image"), System.Drawing.Image)
        Me.cmd_TabFirst.Location = New System.Drawing.Point(1, 1)
        Me.cmd_TabFirst.Name = "cmd_TabFirst"
        Me.cmd_TabFirst.Size = New System.Drawing.Size(16, 16)
        Me.cmd_TabFirst.TabIndex = 0
        Me.cmd_TabFirst.TabStop = False
        '
        'ImageList1
        '
        Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
        Me.ImageList1.TransparentColor = System.Drawing.Color.Transparent
        Me.ImageList1.Images.SetKeyName(0, "TabFirst")
        Me.ImageList1.Images.SetKeyName(1, "TabFirst_Over")
        Me.ImageList1.Images.SetKeyName(2, "TabBack")
        Me.ImageList1.Images.SetKeyName(3, "TabBack_Over")
        Me.ImageList1.Images.SetKeyName(4, "TabNext")
        Me.ImageList1.Images.SetKeyName(5, "TabNext_Over")
        Me.ImageList1.Images.SetKeyName(6, "TabLast")
        Me.ImageList1.Images.SetKeyName(7, "TabLast_Over")
        Me.ImageList1.Images.SetKeyName(8, "Icon_Control_Search.png")
        Me.ImageList1.Images.SetKeyName(9, "Icon_Form_Control_Close.png")
        Me.ImageList1.Images.SetKeyName(10, "Icon_Form_Control_Normal.png")
        Me.ImageList1.Images.SetKeyName(11, "Icon_Form_Control_Maximize.png")
        '
        'cmd_TabBack
        '
        Me.cmd_TabBack.Image = CType(resources.GetObject("cmd_TabBack.Image"), System.Drawing.Image)
        Me.cmd_TabBack.Location = New System.Drawing.Point(18, 1)
        Me.cmd_TabBack.Name = "cmd_TabBack"
        Me.cmd_TabBack.Size = New System.Drawing.Size(16, 16)
        Me.cmd_TabBack.TabIndex = 1
        Me.cmd_TabBack.TabStop = False
        '
        'cmd_TabNext
        '
        Me.cmd_TabNext.Image = CType(resources.GetObject("cmd_TabNext.Image"), System.Drawing.Image)
        Me.cmd_TabNext.Location = New System.Drawing.Point(34, 1)
        Me.cmd_TabNext.Name = "cmd_TabNext"
        Me.cmd_TabNext.Size = New System.Drawing.Size(16, 16)
        Me.cmd_TabNext.TabIndex = 2
        Me.cmd_TabNext.TabStop = False
        '
        'cmd_TabLast
        '
        Me.cmd_TabLast.Image = CType(resources.GetObject("cmd_TabLast.Image"), System.Drawing.Image)
        Me.cmd_TabLast.Location = New System.Drawing.Point(50, 1)
        Me.cmd_TabLast.Name = "cmd_TabLast"
        Me.cmd_TabLast.Size = New System.Drawing.Size(16, 16)
        Me.cmd_TabLast.TabIndex = 3
        Me.cmd_TabLast.TabStop = False
        '
        'pn_Tab
        '
        Me.pn_Tab.BackgroundImage = CType(resources.GetObject("pn_Tab.BackgroundImage"), System.Drawing.Image)
        Me.pn_Tab.Controls.Add(Me.Panel3)
        Me.pn_Tab.Controls.Add(Me.Panel2)
        Me.pn_Tab.Controls.Add(Me.lb_TabText)
        Me.pn_Tab.Location = New System.Drawing.Point(66, 0)
        Me.pn_Tab.Name = "pn_Tab"
        Me.pn_Tab.Size = New System.Drawing.Size(166, 17)
        Me.pn_Tab.TabIndex = 4
        '
        'Panel3
        '
        Me.Panel3.BackgroundImage = CType(resources.GetObject("Panel3.BackgroundImage"), System.Drawing.Image)
        Me.Panel3.Dock = System.Windows.Forms.DockStyle.Left
        Me.Panel3.Location = New System.Drawing.Point(0, 0)
        Me.Panel3.Name = "Panel3"
        Me.Panel3.Size = New System.Drawing.Size(8, 17)
        Me.Panel3.TabIndex = 6
        '
        'Panel2
        '
        Me.Panel2.BackgroundImage = CType(resources.GetObject("Panel2.BackgroundImage"), System.Drawing.Image)
        Me.Panel2.Dock = System.Windows.Forms.DockStyle.Right
        Me.Panel2.Location = New System.Drawing.Point(158, 0)
        Me.Panel2.Name = "Panel2"
        Me.Panel2.Size = New System.Drawing.Size(8, 17)
        Me.Panel2.TabIndex = 5
        '
        'lb_TabText
        '
        Me.lb_TabText.AutoSize = True
        Me.lb_TabText.BackColor = System.Drawing.Color.White
        Me.lb_TabText.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_TabText.Location = New System.Drawing.Point(10, 0)
        Me.lb_TabText.Name = "lb_TabText"
        Me.lb_TabText.Size = New System.Drawing.Size(72, 14)
        Me.lb_TabText.TabIndex = 5
        Me.lb_TabText.Text = "ab_TabText"
        '
        'TabStrip
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.BackgroundImage = CType(resources.GetObject("$this.BackgroundImage"), System.Drawing.Image)
        Me.BackgroundImageLayout = System.Windows.Forms.ImageLayout.None
        Me.Controls.Add(Me.pn_Tab)
        Me.Controls.Add(Me.cmd_TabLast)
        Me.Controls.Add(Me.cmd_TabNext)
        Me.Controls.Add(Me.cmd_TabBack)
        Me.Controls.Add(Me.cmd_TabFirst)
        Me.Name = "TabStrip"
        Me.Size = New System.Drawing.Size(457, 38)
        CType(Me.cmd_TabFirst, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmd_TabBack, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmd_TabNext, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.cmd_TabLast, System.ComponentModel.ISupportInitialize).EndInit()
        Me.pn_Tab.ResumeLayout(False)
        Me.pn_Tab.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents cmd_TabFirst As System.Windows.Forms.PictureBox
    Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
    Friend WithEvents cmd_TabBack As System.Windows.Forms.PictureBox
    Friend WithEvents cmd_TabNext As System.Windows.Forms.PictureBox
    Friend WithEvents cmd_TabLast As System.Windows.Forms.PictureBox
    Friend WithEvents pn_Tab As System.Windows.Forms.Panel
    Friend WithEvents Panel3 As System.Windows.Forms.Panel
    Friend WithEvents Panel2 As System.Windows.Forms.Panel
    Friend WithEvents lb_TabText As System.Windows.Forms.Label
End Class
End Namespace
