Imports System.ComponentModel

Namespace Dialogs
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class OptionsForm
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <DebuggerNonUserCode()>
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
    Private components As IContainer

    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPage1 As System.Windows.Forms.TabPage

    Friend WithEvents TabPage2 As System.Windows.Forms.TabPage
    Friend WithEvents cmd_OK As System.Windows.Forms.Button
    Friend WithEvents cmd_Cancel As System.Windows.Forms.Button
    Friend WithEvents ProgressBar1 As System.Windows.Forms.ProgressBar

    <DebuggerStepThrough()>
    Private Sub InitializeComponent()
        TabControl1 = New System.Windows.Forms.TabControl()
        TabPage1 = New System.Windows.Forms.TabPage()
        TabPage2 = New System.Windows.Forms.TabPage()
        cmd_OK = New System.Windows.Forms.Button()
        cmd_Cancel = New System.Windows.Forms.Button()
        ProgressBar1 = New System.Windows.Forms.ProgressBar()
        TabControl1.SuspendLayout()
        SuspendLayout()
        ' 
        ' TabControl1
        ' 
        TabControl1.Controls.Add(TabPage1)
        TabControl1.Controls.Add(TabPage2)
        TabControl1.Location = New System.Drawing.Point(6, 10)
        TabControl1.Name = "TabControl1"
        TabControl1.SelectedIndex = 0
        TabControl1.Size = New System.Drawing.Size(451, 292)
        TabControl1.TabIndex = 0
        ' 
        ' TabPage1
        ' 
        TabPage1.Location = New System.Drawing.Point(4, 22)
        TabPage1.Name = "TabPage1"
        TabPage1.Padding = New System.Windows.Forms.Padding(3)
        TabPage1.Size = New System.Drawing.Size(443, 266)
        TabPage1.TabIndex = 0
        TabPage1.Text = "Setup Date"
        TabPage1.UseVisualStyleBackColor = True
        ' 
        ' TabPage2
        ' 
        TabPage2.Location = New System.Drawing.Point(4, 22)
        TabPage2.Name = "TabPage2"
        TabPage2.Padding = New System.Windows.Forms.Padding(3)
        TabPage2.Size = New System.Drawing.Size(182, 106)
        TabPage2.TabIndex = 1
        TabPage2.Text = "TabPage2"
        TabPage2.UseVisualStyleBackColor = True
        ' 
        ' cmd_OK
        ' 
        cmd_OK.Location = New System.Drawing.Point(303, 308)
        cmd_OK.Name = "cmd_OK"
        cmd_OK.Size = New System.Drawing.Size(74, 23)
        cmd_OK.TabIndex = 1
        cmd_OK.Text = "Accept All"
        cmd_OK.UseVisualStyleBackColor = True
        ' 
        ' cmd_Cancel
        ' 
        cmd_Cancel.Location = New System.Drawing.Point(383, 308)
        cmd_Cancel.Name = "cmd_Cancel"
        cmd_Cancel.Size = New System.Drawing.Size(74, 23)
        cmd_Cancel.TabIndex = 2
        cmd_Cancel.Text = "Cancel"
        cmd_Cancel.UseVisualStyleBackColor = True
        ' 
        ' ProgressBar1
        ' 
        ProgressBar1.Location = New System.Drawing.Point(6, 308)
        ProgressBar1.Name = "ProgressBar1"
        ProgressBar1.Size = New System.Drawing.Size(291, 23)
        ProgressBar1.TabIndex = 3
        ' 
        ' OptionsForm
        ' 
        AutoScaleDimensions = New System.Drawing.SizeF(6.0F, 13.0F)
        AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        ClientSize = New System.Drawing.Size(462, 337)
        Controls.Add(ProgressBar1)
        Controls.Add(cmd_Cancel)
        Controls.Add(cmd_OK)
        Controls.Add(TabControl1)
        FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        KeyPreview = True
        MaximizeBox = False
        MinimizeBox = False
        Name = "ebSetupNgay"
        ShowIcon = False
        ShowInTaskbar = False
        StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Text = "Định nghĩa ngày"
        TabControl1.ResumeLayout(False)
        ResumeLayout(False)

    End Sub
End Class
End Namespace
