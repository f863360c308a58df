Namespace PrintingUi
    <Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
    Partial Class PrintDialog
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
            Me.components = New System.ComponentModel.Container()
            Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(PrintDialog))
            Me.cb_Printers = New System.Windows.Forms.ComboBox()
            Me.GroupBox1 = New System.Windows.Forms.GroupBox()
            Me.lb_prComment = New System.Windows.Forms.Label()
            Me.lb_prWhere = New System.Windows.Forms.Label()
            Me.lb_prType = New System.Windows.Forms.Label()
            Me.lb_prStatus = New System.Windows.Forms.Label()
            Me.Label7 = New System.Windows.Forms.Label()
            Me.Label6 = New System.Windows.Forms.Label()
            Me.Label5 = New System.Windows.Forms.Label()
            Me.Label4 = New System.Windows.Forms.Label()
            Me.Label1 = New System.Windows.Forms.Label()
            Me.GroupBox2 = New System.Windows.Forms.GroupBox()
            Me.opt_PrintCurrentPage = New System.Windows.Forms.RadioButton()
            Me.pn_FromTo = New System.Windows.Forms.Panel()
            Me.nud_ToPage = New System.Windows.Forms.NumericUpDown()
            Me.Label2 = New System.Windows.Forms.Label()
            Me.nud_FromPage = New System.Windows.Forms.NumericUpDown()
            Me.opt_PrintFromTo = New System.Windows.Forms.RadioButton()
            Me.opt_PrintAllPage = New System.Windows.Forms.RadioButton()
            Me.GroupBox3 = New System.Windows.Forms.GroupBox()
            Me.chk_Collate = New System.Windows.Forms.CheckBox()
            Me.pic_Collate = New System.Windows.Forms.PictureBox()
            Me.nud_Copies = New System.Windows.Forms.NumericUpDown()
            Me.Label3 = New System.Windows.Forms.Label()
            Me.ImageList1 = New System.Windows.Forms.ImageList(Me.components)
            Me.cmd_OK = New System.Windows.Forms.Button()
            Me.cmd_Cancel = New System.Windows.Forms.Button()
            Me.Timer_GetPrinterInfo = New System.Windows.Forms.Timer(Me.components)
            Me.GroupBox1.SuspendLayout()
            Me.GroupBox2.SuspendLayout()
            Me.pn_FromTo.SuspendLayout()
            CType(Me.nud_ToPage, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.nud_FromPage, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.GroupBox3.SuspendLayout()
            CType(Me.pic_Collate, System.ComponentModel.ISupportInitialize).BeginInit()
            CType(Me.nud_Copies, System.ComponentModel.ISupportInitialize).BeginInit()
            Me.SuspendLayout()
            '
            'cb_Printers
            '
            Me.cb_Printers.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
            Me.cb_Printers.FormattingEnabled = True
            Me.cb_Printers.Location = New System.Drawing.Point(69, 19)
            Me.cb_Printers.Name = "cb_Printers"
            Me.cb_Printers.Size = New System.Drawing.Size(387, 21)
            Me.cb_Printers.TabIndex = 0
            '
            'GroupBox1
            '
            Me.GroupBox1.Controls.Add(Me.lb_prComment)
            Me.GroupBox1.Controls.Add(Me.lb_prWhere)
            Me.GroupBox1.Controls.Add(Me.lb_prType)
            Me.GroupBox1.Controls.Add(Me.lb_prStatus)
            Me.GroupBox1.Controls.Add(Me.Label7)
            Me.GroupBox1.Controls.Add(Me.Label6)
            Me.GroupBox1.Controls.Add(Me.Label5)
            Me.GroupBox1.Controls.Add(Me.Label4)
            Me.GroupBox1.Controls.Add(Me.Label1)
            Me.GroupBox1.Controls.Add(Me.cb_Printers)
            Me.GroupBox1.Location = New System.Drawing.Point(6, 7)
            Me.GroupBox1.Name = "GroupBox1"
            Me.GroupBox1.Size = New System.Drawing.Size(467, 125)
            Me.GroupBox1.TabIndex = 1
            Me.GroupBox1.TabStop = False
            Me.GroupBox1.Text = "Máy in"
            '
            'lb_prComment
            '
            Me.lb_prComment.Location = New System.Drawing.Point(66, 91)
            Me.lb_prComment.Name = "lb_prComment"
            Me.lb_prComment.Size = New System.Drawing.Size(390, 31)
            Me.lb_prComment.TabIndex = 8
            Me.lb_prComment.Text = ""
            '
            'lb_prWhere
            '
            Me.lb_prWhere.AutoSize = True
            Me.lb_prWhere.Location = New System.Drawing.Point(66, 75)
            Me.lb_prWhere.Name = "lb_prWhere"
            Me.lb_prWhere.Size = New System.Drawing.Size(39, 13)
            Me.lb_prWhere.TabIndex = 7
            Me.lb_prWhere.Text = ""
            '
            'lb_prType
            '
            Me.lb_prType.AutoSize = True
            Me.lb_prType.Location = New System.Drawing.Point(66, 59)
            Me.lb_prType.Name = "lb_prType"
            Me.lb_prType.Size = New System.Drawing.Size(31, 13)
            Me.lb_prType.TabIndex = 6
            Me.lb_prType.Text = "Type"
            '
            'lb_prStatus
            '
            Me.lb_prStatus.AutoSize = True
            Me.lb_prStatus.Location = New System.Drawing.Point(66, 43)
            Me.lb_prStatus.Name = "lb_prStatus"
            Me.lb_prStatus.Size = New System.Drawing.Size(37, 13)
            Me.lb_prStatus.TabIndex = 5
            Me.lb_prStatus.Text = ""
            '
            'Label7
            '
            Me.Label7.AutoSize = True
            Me.Label7.Location = New System.Drawing.Point(6, 91)
            Me.Label7.Name = "Label7"
            Me.Label7.Size = New System.Drawing.Size(54, 13)
            Me.Label7.TabIndex = 4
            Me.Label7.Text = "Comment:"
            '
            'Label6
            '
            Me.Label6.AutoSize = True
            Me.Label6.Location = New System.Drawing.Point(6, 75)
            Me.Label6.Name = "Label6"
            Me.Label6.Size = New System.Drawing.Size(42, 13)
            Me.Label6.TabIndex = 3
            Me.Label6.Text = "Where:"
            '
            'Label5
            '
            Me.Label5.AutoSize = True
            Me.Label5.Location = New System.Drawing.Point(6, 59)
            Me.Label5.Name = "Label5"
            Me.Label5.Size = New System.Drawing.Size(34, 13)
            Me.Label5.TabIndex = 2
            Me.Label5.Text = "Type:"
            '
            'Label4
            '
            Me.Label4.AutoSize = True
            Me.Label4.Location = New System.Drawing.Point(6, 43)
            Me.Label4.Name = "Label4"
            Me.Label4.Size = New System.Drawing.Size(40, 13)
            Me.Label4.TabIndex = 1
            Me.Label4.Text = "Status:"
            '
            'Label1
            '
            Me.Label1.AutoSize = True
            Me.Label1.Location = New System.Drawing.Point(6, 22)
            Me.Label1.Name = "Label1"
            Me.Label1.Size = New System.Drawing.Size(62, 13)
            Me.Label1.TabIndex = 0
            Me.Label1.Text = "Name:"
            '
            'GroupBox2
            '
            Me.GroupBox2.Controls.Add(Me.opt_PrintCurrentPage)
            Me.GroupBox2.Controls.Add(Me.pn_FromTo)
            Me.GroupBox2.Controls.Add(Me.opt_PrintFromTo)
            Me.GroupBox2.Controls.Add(Me.opt_PrintAllPage)
            Me.GroupBox2.Location = New System.Drawing.Point(6, 137)
            Me.GroupBox2.Name = "GroupBox2"
            Me.GroupBox2.Size = New System.Drawing.Size(256, 129)
            Me.GroupBox2.TabIndex = 2
            Me.GroupBox2.TabStop = False
            Me.GroupBox2.Text = "Trang"
            '
            'opt_PrintCurrentPage
            '
            Me.opt_PrintCurrentPage.AutoSize = True
            Me.opt_PrintCurrentPage.Checked = True
            Me.opt_PrintCurrentPage.Location = New System.Drawing.Point(9, 19)
            Me.opt_PrintCurrentPage.Name = "opt_PrintCurrentPage"
            Me.opt_PrintCurrentPage.Size = New System.Drawing.Size(103, 17)
            Me.opt_PrintCurrentPage.TabIndex = 4
            Me.opt_PrintCurrentPage.TabStop = True
            Me.opt_PrintCurrentPage.Text = "Trang hiện tại"
            Me.opt_PrintCurrentPage.UseVisualStyleBackColor = True
            '
            'pn_FromTo
            '
            Me.pn_FromTo.Controls.Add(Me.nud_ToPage)
            Me.pn_FromTo.Controls.Add(Me.Label2)
            Me.pn_FromTo.Controls.Add(Me.nud_FromPage)
            Me.pn_FromTo.Enabled = False
            Me.pn_FromTo.Location = New System.Drawing.Point(72, 65)
            Me.pn_FromTo.Name = "pn_FromTo"
            Me.pn_FromTo.Size = New System.Drawing.Size(172, 20)
            Me.pn_FromTo.TabIndex = 3
            '
            'nud_ToPage
            '
            Me.nud_ToPage.Location = New System.Drawing.Point(114, 0)
            Me.nud_ToPage.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
            Me.nud_ToPage.Name = "nud_ToPage"
            Me.nud_ToPage.Size = New System.Drawing.Size(50, 20)
            Me.nud_ToPage.TabIndex = 4
            Me.nud_ToPage.Value = New Decimal(New Integer() {1, 0, 0, 0})
            '
            'Label2
            '
            Me.Label2.AutoSize = True
            Me.Label2.Location = New System.Drawing.Point(59, 4)
            Me.Label2.Name = "Label2"
            Me.Label2.Size = New System.Drawing.Size(53, 13)
            Me.Label2.TabIndex = 3
            Me.Label2.Text = "To page:"
            '
            'nud_FromPage
            '
            Me.nud_FromPage.Location = New System.Drawing.Point(0, 0)
            Me.nud_FromPage.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
            Me.nud_FromPage.Name = "nud_FromPage"
            Me.nud_FromPage.Size = New System.Drawing.Size(50, 20)
            Me.nud_FromPage.TabIndex = 2
            Me.nud_FromPage.Value = New Decimal(New Integer() {1, 0, 0, 0})
            '
            'opt_PrintFromTo
            '
            Me.opt_PrintFromTo.AutoSize = True
            Me.opt_PrintFromTo.Location = New System.Drawing.Point(9, 65)
            Me.opt_PrintFromTo.Name = "opt_PrintFromTo"
            Me.opt_PrintFromTo.Size = New System.Drawing.Size(65, 17)
            Me.opt_PrintFromTo.TabIndex = 1
            Me.opt_PrintFromTo.Text = "Khoảng"
            Me.opt_PrintFromTo.UseVisualStyleBackColor = True
            '
            'opt_PrintAllPage
            '
            Me.opt_PrintAllPage.AutoSize = True
            Me.opt_PrintAllPage.Location = New System.Drawing.Point(9, 42)
            Me.opt_PrintAllPage.Name = "opt_PrintAllPage"
            Me.opt_PrintAllPage.Size = New System.Drawing.Size(56, 17)
            Me.opt_PrintAllPage.TabIndex = 0
            Me.opt_PrintAllPage.Text = "Toàn bộ"
            Me.opt_PrintAllPage.UseVisualStyleBackColor = True
            '
            'GroupBox3
            '
            Me.GroupBox3.Controls.Add(Me.chk_Collate)
            Me.GroupBox3.Controls.Add(Me.pic_Collate)
            Me.GroupBox3.Controls.Add(Me.nud_Copies)
            Me.GroupBox3.Controls.Add(Me.Label3)
            Me.GroupBox3.Location = New System.Drawing.Point(273, 137)
            Me.GroupBox3.Name = "GroupBox3"
            Me.GroupBox3.Size = New System.Drawing.Size(200, 130)
            Me.GroupBox3.TabIndex = 3
            Me.GroupBox3.TabStop = False
            Me.GroupBox3.Text = "Bản in"
            '
            'chk_Collate
            '
            Me.chk_Collate.AutoSize = True
            Me.chk_Collate.Location = New System.Drawing.Point(105, 64)
            Me.chk_Collate.Name = "chk_Collate"
            Me.chk_Collate.Size = New System.Drawing.Size(58, 17)
            Me.chk_Collate.TabIndex = 8
            Me.chk_Collate.Text = "Collate"
            Me.chk_Collate.UseVisualStyleBackColor = True
            '
            'pic_Collate
            '
            Me.pic_Collate.Location = New System.Drawing.Point(10, 55)
            Me.pic_Collate.Name = "pic_Collate"
            Me.pic_Collate.Size = New System.Drawing.Size(87, 32)
            Me.pic_Collate.TabIndex = 7
            Me.pic_Collate.TabStop = False
            '
            'nud_Copies
            '
            Me.nud_Copies.Location = New System.Drawing.Point(105, 19)
            Me.nud_Copies.Minimum = New Decimal(New Integer() {1, 0, 0, 0})
            Me.nud_Copies.Name = "nud_Copies"
            Me.nud_Copies.Size = New System.Drawing.Size(58, 20)
            Me.nud_Copies.TabIndex = 6
            Me.nud_Copies.Value = New Decimal(New Integer() {1, 0, 0, 0})
            '
            'Label3
            '
            Me.Label3.AutoSize = True
            Me.Label3.Location = New System.Drawing.Point(7, 21)
            Me.Label3.Name = "Label3"
            Me.Label3.Size = New System.Drawing.Size(70, 13)
            Me.Label3.TabIndex = 5
            Me.Label3.Text = "Số bản in:"
            '
            'ImageList1
            '
            Me.ImageList1.ImageStream = CType(resources.GetObject("ImageList1.ImageStream"), System.Windows.Forms.ImageListStreamer)
            Me.ImageList1.TransparentColor = System.Drawing.Color.Red
            Me.ImageList1.Images.SetKeyName(0, "Normal.bmp")
            Me.ImageList1.Images.SetKeyName(1, "Collate.bmp")
            '
            'cmd_OK
            '
            Me.cmd_OK.Location = New System.Drawing.Point(315, 282)
            Me.cmd_OK.Name = "cmd_OK"
            Me.cmd_OK.Size = New System.Drawing.Size(75, 23)
            Me.cmd_OK.TabIndex = 4
            Me.cmd_OK.Text = "OK"
            Me.cmd_OK.UseVisualStyleBackColor = True
            '
            'cmd_Cancel
            '
            Me.cmd_Cancel.Location = New System.Drawing.Point(397, 282)
            Me.cmd_Cancel.Name = "cmd_Cancel"
            Me.cmd_Cancel.Size = New System.Drawing.Size(75, 23)
            Me.cmd_Cancel.TabIndex = 5
            Me.cmd_Cancel.Text = "Đóng"
            Me.cmd_Cancel.UseVisualStyleBackColor = True
            '
            'PrintDialog
            '
            Me.AcceptButton = Me.cmd_OK
            Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
            Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
            Me.ClientSize = New System.Drawing.Size(480, 312)
            Me.Controls.Add(Me.cmd_Cancel)
            Me.Controls.Add(Me.cmd_OK)
            Me.Controls.Add(Me.GroupBox3)
            Me.Controls.Add(Me.GroupBox2)
            Me.Controls.Add(Me.GroupBox1)
            Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            Me.HelpButton = True
            Me.KeyPreview = True
            Me.MaximizeBox = False
            Me.MinimizeBox = False
            Me.Name = "frmPrintDialog"
            Me.ShowIcon = False
            Me.ShowInTaskbar = False
            Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
            Me.Text = "Printer Info"
            Me.GroupBox1.ResumeLayout(False)
            Me.GroupBox1.PerformLayout()
            Me.GroupBox2.ResumeLayout(False)
            Me.GroupBox2.PerformLayout()
            Me.pn_FromTo.ResumeLayout(False)
            Me.pn_FromTo.PerformLayout()
            CType(Me.nud_ToPage, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.nud_FromPage, System.ComponentModel.ISupportInitialize).EndInit()
            Me.GroupBox3.ResumeLayout(False)
            Me.GroupBox3.PerformLayout()
            CType(Me.pic_Collate, System.ComponentModel.ISupportInitialize).EndInit()
            CType(Me.nud_Copies, System.ComponentModel.ISupportInitialize).EndInit()
            Me.ResumeLayout(False)

        End Sub

        Friend WithEvents cb_Printers As System.Windows.Forms.ComboBox
        Friend WithEvents GroupBox1 As System.Windows.Forms.GroupBox
        Friend WithEvents Label1 As System.Windows.Forms.Label
        Friend WithEvents GroupBox2 As System.Windows.Forms.GroupBox
        Friend WithEvents opt_PrintCurrentPage As System.Windows.Forms.RadioButton
        Friend WithEvents pn_FromTo As System.Windows.Forms.Panel
        Friend WithEvents nud_ToPage As System.Windows.Forms.NumericUpDown
        Friend WithEvents Label2 As System.Windows.Forms.Label
        Friend WithEvents nud_FromPage As System.Windows.Forms.NumericUpDown
        Friend WithEvents opt_PrintFromTo As System.Windows.Forms.RadioButton
        Friend WithEvents opt_PrintAllPage As System.Windows.Forms.RadioButton
        Friend WithEvents GroupBox3 As System.Windows.Forms.GroupBox
        Friend WithEvents chk_Collate As System.Windows.Forms.CheckBox
        Friend WithEvents pic_Collate As System.Windows.Forms.PictureBox
        Friend WithEvents nud_Copies As System.Windows.Forms.NumericUpDown
        Friend WithEvents Label3 As System.Windows.Forms.Label
        Friend WithEvents ImageList1 As System.Windows.Forms.ImageList
        Friend WithEvents cmd_OK As System.Windows.Forms.Button
        Friend WithEvents cmd_Cancel As System.Windows.Forms.Button
        Friend WithEvents lb_prComment As System.Windows.Forms.Label
        Friend WithEvents lb_prWhere As System.Windows.Forms.Label
        Friend WithEvents lb_prType As System.Windows.Forms.Label
        Friend WithEvents lb_prStatus As System.Windows.Forms.Label
        Friend WithEvents Label7 As System.Windows.Forms.Label
        Friend WithEvents Label6 As System.Windows.Forms.Label
        Friend WithEvents Label5 As System.Windows.Forms.Label
        Friend WithEvents Label4 As System.Windows.Forms.Label
        Friend WithEvents Timer_GetPrinterInfo As System.Windows.Forms.Timer
    End Class
End Namespace
