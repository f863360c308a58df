Namespace PriceTool
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PriceListForm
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
        Me.components = New System.ComponentModel.Container()
        Me.Button1 = New System.Windows.Forms.Button()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.Tab_TinhTP = New System.Windows.Forms.TabPage()
        Me.pn_DSDonGia = New System.Windows.Forms.Panel()
        Me.lb_ConnectError = New System.Windows.Forms.Label()
        Me.Tab_DonGia = New System.Windows.Forms.TabPage()
        Me.Tab_GiaTB = New System.Windows.Forms.TabPage()
        Me.pn_Top = New System.Windows.Forms.Panel()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.lb_Status = New System.Windows.Forms.Label()
        Me.TimerStartUp = New System.Windows.Forms.Timer(Me.components)
        Me.ProgressBar1 = New System.Windows.Forms.ProgressBar()
        Me.TabControl1.SuspendLayout()
        Me.Tab_TinhTP.SuspendLayout()
        Me.pn_DSDonGia.SuspendLayout()
        Me.pn_Top.SuspendLayout()
        Me.SuspendLayout()
        '
        'Button1
        '
        Me.Button1.Location = New System.Drawing.Point(449, 454)
        Me.Button1.Name = "Button1"
        Me.Button1.Size = New System.Drawing.Size(82, 24)
        Me.Button1.TabIndex = 0
        Me.Button1.Text = "Đóng"
        Me.Button1.UseVisualStyleBackColor = True
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.Tab_TinhTP)
        Me.TabControl1.Controls.Add(Me.Tab_DonGia)
        Me.TabControl1.Controls.Add(Me.Tab_GiaTB)
        Me.TabControl1.Location = New System.Drawing.Point(3, 49)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(528, 396)
        Me.TabControl1.TabIndex = 1
        '
        'Tab_TinhTP
        '
        Me.Tab_TinhTP.Controls.Add(Me.pn_DSDonGia)
        Me.Tab_TinhTP.Location = New System.Drawing.Point(4, 22)
        Me.Tab_TinhTP.Name = "Tab_TinhTP"
        Me.Tab_TinhTP.Padding = New System.Windows.Forms.Padding(4, 4, 6, 0)
        Me.Tab_TinhTP.Size = New System.Drawing.Size(520, 370)
        Me.Tab_TinhTP.TabIndex = 0
        Me.Tab_TinhTP.Text = "Tính toán"
        Me.Tab_TinhTP.UseVisualStyleBackColor = True
        '
        'pn_DSDonGia
        '
        Me.pn_DSDonGia.AutoScroll = True
        Me.pn_DSDonGia.Controls.Add(Me.lb_ConnectError)
        Me.pn_DSDonGia.Dock = System.Windows.Forms.DockStyle.Fill
        Me.pn_DSDonGia.Location = New System.Drawing.Point(4, 4)
        Me.pn_DSDonGia.Name = "pn_DSDonGia"
        Me.pn_DSDonGia.Size = New System.Drawing.Size(510, 366)
        Me.pn_DSDonGia.TabIndex = 2
        '
        'lb_ConnectError
        '
        Me.lb_ConnectError.AutoSize = True
        Me.lb_ConnectError.Font = New System.Drawing.Font("Microsoft Sans Serif", 12.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.lb_ConnectError.ForeColor = System.Drawing.Color.Red
        Me.lb_ConnectError.Location = New System.Drawing.Point(16, 10)
        Me.lb_ConnectError.Name = "lb_ConnectError"
        Me.lb_ConnectError.Size = New System.Drawing.Size(328, 38)
        Me.lb_ConnectError.TabIndex = 0
        Me.lb_ConnectError.Text = "Kết nối mạng đến Google bị ngắt hoặc server bị quá tải." & Global.Microsoft.VisualBasic.ChrW(13) & Global.Microsoft.VisualBasic.ChrW(10) & "Xem tiến trình r" & _
            "ồi thực hiện lại sau!"
        Me.lb_ConnectError.Visible = False
        '
        'Tab_DonGia
        '
        Me.Tab_DonGia.Location = New System.Drawing.Point(4, 22)
        Me.Tab_DonGia.Name = "Tab_DonGia"
        Me.Tab_DonGia.Padding = New System.Windows.Forms.Padding(3)
        Me.Tab_DonGia.Size = New System.Drawing.Size(520, 370)
        Me.Tab_DonGia.TabIndex = 1
        Me.Tab_DonGia.Text = "Bảng đơn giá"
        Me.Tab_DonGia.UseVisualStyleBackColor = True
        '
        'Tab_GiaTB
        '
        Me.Tab_GiaTB.Location = New System.Drawing.Point(4, 22)
        Me.Tab_GiaTB.Name = "Tab_GiaTB"
        Me.Tab_GiaTB.Size = New System.Drawing.Size(520, 370)
        Me.Tab_GiaTB.TabIndex = 2
        Me.Tab_GiaTB.Text = "Bảng giá thị trường"
        Me.Tab_GiaTB.UseVisualStyleBackColor = True
        '
        'pn_Top
        '
        Me.pn_Top.BackColor = System.Drawing.Color.White
        Me.pn_Top.Controls.Add(Me.Label1)
        Me.pn_Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.pn_Top.Location = New System.Drawing.Point(0, 0)
        Me.pn_Top.Name = "pn_Top"
        Me.pn_Top.Size = New System.Drawing.Size(539, 47)
        Me.pn_Top.TabIndex = 2
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Segoe UI", 15.75!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.ForeColor = System.Drawing.Color.DimGray
        Me.Label1.Location = New System.Drawing.Point(7, 9)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(212, 24)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "Kết nối mạng đến Google"
        '
        'lb_Status
        '
        Me.lb_Status.AutoSize = True
        Me.lb_Status.Location = New System.Drawing.Point(12, 465)
        Me.lb_Status.Name = "lb_Status"
        Me.lb_Status.Size = New System.Drawing.Size(145, 13)
        Me.lb_Status.TabIndex = 3
        Me.lb_Status.Text = "Đang kiểm tra kết nối..."
        '
        'TimerStartUp
        '
        Me.TimerStartUp.Interval = 10
        '
        'ProgressBar1
        '
        Me.ProgressBar1.Location = New System.Drawing.Point(7, 447)
        Me.ProgressBar1.Name = "ProgressBar1"
        Me.ProgressBar1.Size = New System.Drawing.Size(426, 17)
        Me.ProgressBar1.TabIndex = 4
        Me.ProgressBar1.Visible = False
        '
        'PriceListForm
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(539, 487)
        Me.Controls.Add(Me.ProgressBar1)
        Me.Controls.Add(Me.lb_Status)
        Me.Controls.Add(Me.pn_Top)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.Button1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "PriceListForm"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Khai báo giá trị giới hạn thiết kế"
        Me.TabControl1.ResumeLayout(False)
        Me.Tab_TinhTP.ResumeLayout(False)
        Me.pn_DSDonGia.ResumeLayout(False)
        Me.pn_DSDonGia.PerformLayout()
        Me.pn_Top.ResumeLayout(False)
        Me.pn_Top.PerformLayout()
        Me.ResumeLayout(False)
        Me.PerformLayout()

    End Sub
    Friend WithEvents Button1 As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents Tab_TinhTP As System.Windows.Forms.TabPage
    Friend WithEvents Tab_DonGia As System.Windows.Forms.TabPage
    Friend WithEvents pn_Top As System.Windows.Forms.Panel
    Friend WithEvents Tab_GiaTB As System.Windows.Forms.TabPage
    Friend WithEvents pn_DSDonGia As System.Windows.Forms.Panel
    Friend WithEvents lb_Status As System.Windows.Forms.Label
    Friend WithEvents TimerStartUp As System.Windows.Forms.Timer
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents lb_ConnectError As System.Windows.Forms.Label
End Class
End Namespace
