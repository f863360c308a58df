Namespace Dialogs
    ''' <summary>
    ''' Asks where new grid rows go (above or below the selected row) and how many; ReportPanel.InsertRowsAtCursor
    ''' reads AboveSelected and ChosenRowCount after OK.
    ''' </summary>
    Friend Class RowPlacementDialog
        Inherits Form

        ''' <summary>
        ''' rad_Above and rad_Below are both added straight to the form, so Windows Forms treats
        ''' them as one group and checking one clears the other. AboveSelected reads only rad_Above.
        ''' </summary>
        Friend WithEvents rad_Above As RadioButton
        Friend WithEvents rad_Below As RadioButton
        Friend WithEvents num_Count As NumericUpDown
        Friend WithEvents cmd_OK As Button
        Friend WithEvents cmd_Cancel As Button

        Public Sub New()
            rad_Above = New RadioButton With {.Text = "Chèn lên trên dòng đang chọn", .Location = New Point(12, 12), .AutoSize = True}
            ' rad_Below starts checked, so pressing OK without touching the choice inserts below
            ' the selected row.
            rad_Below = New RadioButton With {.Text = "Chèn xuống dưới dòng đang chọn", .Location = New Point(12, 36), .AutoSize = True, .Checked = True}
            ' Minimum and Maximum keep the user's choice between 1 and 1000. ChosenRowCount
            ' therefore never gives zero or a negative count.
            num_Count = New NumericUpDown With {.Location = New Point(12, 64), .Minimum = 1, .Maximum = 1000, .Value = 1}
            ' The buttons' DialogResult closes the dialog with OK or Cancel without a click
            ' handler. AcceptButton and CancelButton below tie Enter and Esc to the same results.
            cmd_OK = New Button With {.Text = "OK", .Location = New Point(12, 96), .DialogResult = DialogResult.OK}
            cmd_Cancel = New Button With {.Text = "Hủy", .Location = New Point(96, 96), .DialogResult = DialogResult.Cancel}
            Controls.AddRange(New Control() {rad_Above, rad_Below, num_Count, cmd_OK, cmd_Cancel})
            AcceptButton = cmd_OK
            CancelButton = cmd_Cancel
            FormBorderStyle = FormBorderStyle.FixedDialog
            StartPosition = FormStartPosition.CenterParent
            MaximizeBox = False
            MinimizeBox = False
            ClientSize = New Size(240, 132)
            Text = "Chèn dòng"
        End Sub

        Public ReadOnly Property AboveSelected As Boolean
            Get
                Return rad_Above.Checked
            End Get
        End Property

        Public ReadOnly Property ChosenRowCount As Integer
            Get
                ' NumericUpDown.Value is a Decimal. With the default of no decimal places the user
                ' can only set whole numbers, so CInt keeps the count as chosen.
                Return CInt(num_Count.Value)
            End Get
        End Property
    End Class
End Namespace
