Namespace PageSetup
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class PageSetupForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()> _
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPage2 = New System.Windows.Forms.TabPage()
        Me.txt_MarginFooter = New System.Windows.Forms.TextBox()
        Me.Label8 = New System.Windows.Forms.Label()
        Me.txt_MarginHeader = New System.Windows.Forms.TextBox()
        Me.Label7 = New System.Windows.Forms.Label()
        Me.txt_MarginBottom = New System.Windows.Forms.TextBox()
        Me.Label4 = New System.Windows.Forms.Label()
        Me.txt_MarginRight = New System.Windows.Forms.TextBox()
        Me.Label3 = New System.Windows.Forms.Label()
        Me.txt_MarginTop = New System.Windows.Forms.TextBox()
        Me.Label2 = New System.Windows.Forms.Label()
        Me.txt_MarginLeft = New System.Windows.Forms.TextBox()
        Me.Label1 = New System.Windows.Forms.Label()
        Me.TabPage_HeaderFooter = New System.Windows.Forms.TabPage()
        Me.Panel1 = New System.Windows.Forms.Panel()
        Me.cmd_Footer = New System.Windows.Forms.Button()
        Me.cmd_Header = New System.Windows.Forms.Button()
        Me.Label6 = New System.Windows.Forms.Label()
        Me.cb_Footer = New System.Windows.Forms.ComboBox()
        Me.Label5 = New System.Windows.Forms.Label()
        Me.cb_Header = New System.Windows.Forms.ComboBox()
        Me.pic_Footer = New System.Windows.Forms.PictureBox()
        Me.pic_Header = New System.Windows.Forms.PictureBox()
        Me.cmd_Cancel = New System.Windows.Forms.Button()
        Me.cmd_OK = New System.Windows.Forms.Button()
        Me.TabControl1.SuspendLayout()
        Me.TabPage2.SuspendLayout()
        Me.TabPage_HeaderFooter.SuspendLayout()
        Me.Panel1.SuspendLayout()
        CType(Me.pic_Footer, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.pic_Header, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPage2)
        Me.TabControl1.Controls.Add(Me.TabPage_HeaderFooter)
        Me.TabControl1.Location = New System.Drawing.Point(6, 8)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(450, 292)
        Me.TabControl1.TabIndex = 0
        '
        'TabPage2
        '
        Me.TabPage2.Controls.Add(Me.txt_MarginFooter)
        Me.TabPage2.Controls.Add(Me.Label8)
        Me.TabPage2.Controls.Add(Me.txt_MarginHeader)
        Me.TabPage2.Controls.Add(Me.Label7)
        Me.TabPage2.Controls.Add(Me.txt_MarginBottom)
        Me.TabPage2.Controls.Add(Me.Label4)
        Me.TabPage2.Controls.Add(Me.txt_MarginRight)
        Me.TabPage2.Controls.Add(Me.Label3)
        Me.TabPage2.Controls.Add(Me.txt_MarginTop)
        Me.TabPage2.Controls.Add(Me.Label2)
        Me.TabPage2.Controls.Add(Me.txt_MarginLeft)
        Me.TabPage2.Controls.Add(Me.Label1)
        Me.TabPage2.Location = New System.Drawing.Point(4, 22)
        Me.TabPage2.Name = "TabPage2"
        Me.TabPage2.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPage2.Size = New System.Drawing.Size(442, 266)
        Me.TabPage2.TabIndex = 1
        Me.TabPage2.Text = "Ausrichtung und Seitenränder"
        Me.TabPage2.UseVisualStyleBackColor = True
        '
        'txt_MarginFooter
        '
        Me.txt_MarginFooter.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginFooter.ForeColor = System.Drawing.Color.Gray
        Me.txt_MarginFooter.Location = New System.Drawing.Point(340, 176)
        Me.txt_MarginFooter.Name = "txt_MarginFooter"
        Me.txt_MarginFooter.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginFooter.TabIndex = 11
        Me.txt_MarginFooter.Text = "1.5"
        Me.txt_MarginFooter.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label8
        '
        Me.Label8.AutoSize = True
        Me.Label8.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label8.ForeColor = System.Drawing.Color.Gray
        Me.Label8.Location = New System.Drawing.Point(280, 179)
        Me.Label8.Name = "Label8"
        Me.Label8.Size = New System.Drawing.Size(51, 14)
        Me.Label8.TabIndex = 10
        Me.Label8.Text = "unten (cm)"
        '
        'txt_MarginHeader
        '
        Me.txt_MarginHeader.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginHeader.ForeColor = System.Drawing.Color.Gray
        Me.txt_MarginHeader.Location = New System.Drawing.Point(340, 25)
        Me.txt_MarginHeader.Name = "txt_MarginHeader"
        Me.txt_MarginHeader.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginHeader.TabIndex = 9
        Me.txt_MarginHeader.Text = "1.5"
        Me.txt_MarginHeader.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label7
        '
        Me.Label7.AutoSize = True
        Me.Label7.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label7.ForeColor = System.Drawing.Color.Gray
        Me.Label7.Location = New System.Drawing.Point(280, 28)
        Me.Label7.Name = "Label7"
        Me.Label7.Size = New System.Drawing.Size(54, 14)
        Me.Label7.TabIndex = 8
        Me.Label7.Text = "oben (cm)"
        '
        'txt_MarginBottom
        '
        Me.txt_MarginBottom.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginBottom.Location = New System.Drawing.Point(206, 176)
        Me.txt_MarginBottom.Name = "txt_MarginBottom"
        Me.txt_MarginBottom.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginBottom.TabIndex = 7
        Me.txt_MarginBottom.Text = "1.9"
        Me.txt_MarginBottom.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label4
        '
        Me.Label4.AutoSize = True
        Me.Label4.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label4.Location = New System.Drawing.Point(145, 179)
        Me.Label4.Name = "Label4"
        Me.Label4.Size = New System.Drawing.Size(57, 14)
        Me.Label4.TabIndex = 6
        Me.Label4.Text = "unten (cm) "
        '
        'txt_MarginRight
        '
        Me.txt_MarginRight.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginRight.Location = New System.Drawing.Point(340, 93)
        Me.txt_MarginRight.Name = "txt_MarginRight"
        Me.txt_MarginRight.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginRight.TabIndex = 5
        Me.txt_MarginRight.Text = "1.9"
        Me.txt_MarginRight.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label3
        '
        Me.Label3.AutoSize = True
        Me.Label3.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label3.Location = New System.Drawing.Point(279, 96)
        Me.Label3.Name = "Label3"
        Me.Label3.Size = New System.Drawing.Size(55, 14)
        Me.Label3.TabIndex = 4
        Me.Label3.Text = "rechts (cm)"
        '
        'txt_MarginTop
        '
        Me.txt_MarginTop.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginTop.Location = New System.Drawing.Point(206, 22)
        Me.txt_MarginTop.Name = "txt_MarginTop"
        Me.txt_MarginTop.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginTop.TabIndex = 3
        Me.txt_MarginTop.Text = "1.9"
        Me.txt_MarginTop.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label2
        '
        Me.Label2.AutoSize = True
        Me.Label2.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label2.Location = New System.Drawing.Point(145, 25)
        Me.Label2.Name = "Label2"
        Me.Label2.Size = New System.Drawing.Size(55, 14)
        Me.Label2.TabIndex = 2
        Me.Label2.Text = "oben (cm)"
        '
        'txt_MarginLeft
        '
        Me.txt_MarginLeft.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.txt_MarginLeft.Location = New System.Drawing.Point(75, 90)
        Me.txt_MarginLeft.Name = "txt_MarginLeft"
        Me.txt_MarginLeft.Size = New System.Drawing.Size(48, 22)
        Me.txt_MarginLeft.TabIndex = 1
        Me.txt_MarginLeft.Text = "1.9"
        Me.txt_MarginLeft.TextAlign = System.Windows.Forms.HorizontalAlignment.Center
        '
        'Label1
        '
        Me.Label1.AutoSize = True
        Me.Label1.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.0!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(0, Byte))
        Me.Label1.Location = New System.Drawing.Point(19, 93)
        Me.Label1.Name = "Label1"
        Me.Label1.Size = New System.Drawing.Size(50, 14)
        Me.Label1.TabIndex = 0
        Me.Label1.Text = "links (cm)"
        '
        'TabPage_HeaderFooter
        '
        Me.TabPage_HeaderFooter.Controls.Add(Me.Panel1)
        Me.TabPage_HeaderFooter.Controls.Add(Me.pic_Footer)
        Me.TabPage_HeaderFooter.Controls.Add(Me.pic_Header)
        Me.TabPage_HeaderFooter.Location = New System.Drawing.Point(4, 22)
        Me.TabPage_HeaderFooter.Name = "TabPage_HeaderFooter"
        Me.TabPage_HeaderFooter.Size = New System.Drawing.Size(442, 266)
        Me.TabPage_HeaderFooter.TabIndex = 2
        Me.TabPage_HeaderFooter.Text = "Kopf- und Fußzeile"
        Me.TabPage_HeaderFooter.UseVisualStyleBackColor = True
        '
        'Panel1
        '
        Me.Panel1.Controls.Add(Me.cmd_Footer)
        Me.Panel1.Controls.Add(Me.cmd_Header)
        Me.Panel1.Controls.Add(Me.Label6)
        Me.Panel1.Controls.Add(Me.cb_Footer)
        Me.Panel1.Controls.Add(Me.Label5)
        Me.Panel1.Controls.Add(Me.cb_Header)
        Me.Panel1.Location = New System.Drawing.Point(3, 64)
        Me.Panel1.Name = "Panel1"
        Me.Panel1.Size = New System.Drawing.Size(436, 141)
        Me.Panel1.TabIndex = 3
        '
        'cmd_Footer
        '
        Me.cmd_Footer.Location = New System.Drawing.Point(274, 54)
        Me.cmd_Footer.Name = "cmd_Footer"
        Me.cmd_Footer.Size = New System.Drawing.Size(148, 27)
        Me.cmd_Footer.TabIndex = 5
        Me.cmd_Footer.Text = "Anpassen..."
        Me.cmd_Footer.UseVisualStyleBackColor = True
        '
        'cmd_Header
        '
        Me.cmd_Header.Location = New System.Drawing.Point(15, 54)
        Me.cmd_Header.Name = "cmd_Header"
        Me.cmd_Header.Size = New System.Drawing.Size(163, 27)
        Me.cmd_Header.TabIndex = 4
        Me.cmd_Header.Text = "Anpassen..."
        Me.cmd_Header.UseVisualStyleBackColor = True
        '
        'Label6
        '
        Me.Label6.AutoSize = True
        Me.Label6.Location = New System.Drawing.Point(12, 94)
        Me.Label6.Name = "Label6"
        Me.Label6.Size = New System.Drawing.Size(40, 13)
        Me.Label6.TabIndex = 2
        Me.Label6.Text = "Footer:"
        '
        'cb_Footer
        '
        Me.cb_Footer.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Footer.FormattingEnabled = True
        Me.cb_Footer.Items.AddRange(New Object() {"Fußzeile 1", "Fußzeile 2", "Fußzeile 3", "Fußzeile 4", "Fußzeile 5", "Fußzeile 6", "Fußzeile 7"})
        Me.cb_Footer.Location = New System.Drawing.Point(15, 110)
        Me.cb_Footer.Name = "cb_Footer"
        Me.cb_Footer.Size = New System.Drawing.Size(408, 21)
        Me.cb_Footer.TabIndex = 3
        '
        'Label5
        '
        Me.Label5.AutoSize = True
        Me.Label5.Location = New System.Drawing.Point(12, 4)
        Me.Label5.Name = "Label5"
        Me.Label5.Size = New System.Drawing.Size(45, 13)
        Me.Label5.TabIndex = 0
        Me.Label5.Text = "Header:"
        '
        'cb_Header
        '
        Me.cb_Header.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.cb_Header.FormattingEnabled = True
        Me.cb_Header.Items.AddRange(New Object() {"Kopfzeile 1", "Kopfzeile 2", "Kopfzeile 3", "Kopfzeile 4", "Kopfzeile 5", "Kopfzeile 6"})
        Me.cb_Header.Location = New System.Drawing.Point(15, 20)
        Me.cb_Header.Name = "cb_Header"
        Me.cb_Header.Size = New System.Drawing.Size(408, 21)
        Me.cb_Header.TabIndex = 1
        '
        'pic_Footer
        '
        Me.pic_Footer.BackColor = System.Drawing.Color.White
        Me.pic_Footer.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_Footer.Location = New System.Drawing.Point(18, 198)
        Me.pic_Footer.Name = "pic_Footer"
        Me.pic_Footer.Size = New System.Drawing.Size(408, 56)
        Me.pic_Footer.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic_Footer.TabIndex = 2
        Me.pic_Footer.TabStop = False
        '
        'pic_Header
        '
        Me.pic_Header.BackColor = System.Drawing.Color.White
        Me.pic_Header.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
        Me.pic_Header.Location = New System.Drawing.Point(18, 14)
        Me.pic_Header.Name = "pic_Header"
        Me.pic_Header.Size = New System.Drawing.Size(408, 56)
        Me.pic_Header.SizeMode = System.Windows.Forms.PictureBoxSizeMode.StretchImage
        Me.pic_Header.TabIndex = 0
        Me.pic_Header.TabStop = False
        '
        'cmd_Cancel
        '
        Me.cmd_Cancel.Location = New System.Drawing.Point(383, 306)
        Me.cmd_Cancel.Name = "cmd_Cancel"
        Me.cmd_Cancel.Size = New System.Drawing.Size(72, 22)
        Me.cmd_Cancel.TabIndex = 1
        Me.cmd_Cancel.Text = "Abbrechen"
        Me.cmd_Cancel.UseVisualStyleBackColor = True
        '
        'cmd_OK
        '
        Me.cmd_OK.Location = New System.Drawing.Point(305, 306)
        Me.cmd_OK.Name = "cmd_OK"
        Me.cmd_OK.Size = New System.Drawing.Size(72, 22)
        Me.cmd_OK.TabIndex = 2
        Me.cmd_OK.Text = "OK"
        Me.cmd_OK.UseVisualStyleBackColor = True
        '
        'frmPrint
        '
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.ClientSize = New System.Drawing.Size(462, 334)
        Me.Controls.Add(Me.cmd_OK)
        Me.Controls.Add(Me.cmd_Cancel)
        Me.Controls.Add(Me.TabControl1)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.KeyPreview = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "frmPrint"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Drucken: Seiteneinrichtung"
        Me.TabControl1.ResumeLayout(False)
        Me.TabPage2.ResumeLayout(False)
        Me.TabPage2.PerformLayout()
        Me.TabPage_HeaderFooter.ResumeLayout(False)
        Me.Panel1.ResumeLayout(False)
        Me.Panel1.PerformLayout()
        CType(Me.pic_Footer, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.pic_Header, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents cmd_Cancel As System.Windows.Forms.Button
    Friend WithEvents cmd_OK As System.Windows.Forms.Button
    Friend WithEvents txt_MarginBottom As System.Windows.Forms.TextBox
    Friend WithEvents Label4 As System.Windows.Forms.Label
    Friend WithEvents txt_MarginRight As System.Windows.Forms.TextBox
    Friend WithEvents Label3 As System.Windows.Forms.Label
    Friend WithEvents txt_MarginTop As System.Windows.Forms.TextBox
    Friend WithEvents Label2 As System.Windows.Forms.Label
    Friend WithEvents txt_MarginLeft As System.Windows.Forms.TextBox
    Friend WithEvents Label1 As System.Windows.Forms.Label
    Friend WithEvents TabPage_HeaderFooter As System.Windows.Forms.TabPage
    Friend WithEvents Panel1 As System.Windows.Forms.Panel
    Friend WithEvents cmd_Footer As System.Windows.Forms.Button
    Friend WithEvents cmd_Header As System.Windows.Forms.Button
    Friend WithEvents Label6 As System.Windows.Forms.Label
    Friend WithEvents cb_Footer As System.Windows.Forms.ComboBox
    Friend WithEvents Label5 As System.Windows.Forms.Label
    Friend WithEvents cb_Header As System.Windows.Forms.ComboBox
    Friend WithEvents pic_Footer As System.Windows.Forms.PictureBox
    Friend WithEvents pic_Header As System.Windows.Forms.PictureBox
    Friend WithEvents txt_MarginFooter As System.Windows.Forms.TextBox
    Friend WithEvents Label8 As System.Windows.Forms.Label
    Friend WithEvents txt_MarginHeader As System.Windows.Forms.TextBox
    Friend WithEvents Label7 As System.Windows.Forms.Label

End Class
End Namespace
