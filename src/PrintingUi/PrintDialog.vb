' Presents a modal printer dialog that edits one PrinterSettings object in place.
' SetPrinterSettings stores the caller's object and copies its range, collate flag and printer
' name into the controls. Those assignments fire the control handlers, which write each change
' straight back into the same object, so the caller's instance is altered while the user works,
' whichever button closes the dialog. Choosing a printer arms a timer whose tick looks the printer
' up through WMI and fills the status labels. OK reapplies the range and page bounds before
' returning.
Imports System.Drawing.Printing

Namespace PrintingUi
    Friend Class PrintDialog

#Region "Members"
        ' Set before InitializeComponent runs: the designer checks a range option, and its handler
        ' writes into this object before any caller has passed one in.
        Private _printerSettings As PrinterSettings = New PrinterSettings
#End Region

#Region "Properties"
        ''' <summary>
        ''' Returns the same instance that SetPrinterSettings received, including every edit the
        ''' handlers have made to it.
        ''' </summary>
        Public Function GetPrinterSettings() As PrinterSettings
            Return _printerSettings
        End Function

        Public Sub SetPrinterSettings(ByVal value As PrinterSettings)
            Dim range As PrintRange

            ' Stored before any control is touched, because each assignment below raises a handler
            ' that writes into _printerSettings. With Nothing, the field is cleared and the
            ' controls keep their state.
            _printerSettings = value
            Try
                If value IsNot Nothing Then
                    range = value.PrintRange
                    ' CurrentPage and Selection both select the current-page option; any other
                    ' range leaves the options as they are.
                    If range = PrintRange.AllPages Then
                        opt_PrintAllPage.Checked = True
                    ElseIf range = PrintRange.CurrentPage OrElse range = PrintRange.Selection Then
                        opt_PrintCurrentPage.Checked = True
                    ElseIf range = PrintRange.SomePages Then
                        opt_PrintFromTo.Checked = True
                    End If

                    ' Resetting these to 1 fires ValueChanged where the value differs, so the
                    ' object gets Copies 1 and, after the 1-to-0 shift, FromPage and ToPage 0.
                    nud_Copies.Value = 1
                    nud_FromPage.Value = 1
                    nud_ToPage.Value = 1
                    chk_Collate.Checked = value.Collate
                    ' The printer list is filled only while it is empty, so it is loaded once.
                    If cb_Printers.Items.Count = 0 Then
                        cb_Printers.Items.AddRange(AppCore.AppState.Get_ListPrinter_SystemInstall())
                    End If
                    cb_Printers.Text = value.PrinterName
                    ' Setting Text selects a matching item; when none matches, the first printer
                    ' is chosen, and either selection runs cb_Printers_SelectedIndexChanged. An
                    ' empty list makes index 0 throw, which the Catch logs.
                    If cb_Printers.SelectedIndex = -1 Then
                        cb_Printers.SelectedIndex = 0
                    End If
                End If
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, "Lỗi tại Setting_to_Control", "")
            End Try
        End Sub
#End Region

#Region " -> Form_Events "
        Private Sub PrintDialog_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles Me.KeyDown
            ' Escape closes the dialog as Cancel, the same as cmd_Cancel_Click.
            If e.KeyCode = Keys.Escape Then
                Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
            End If
        End Sub
#End Region

#Region " -> Control_Events "
        Private Sub Collate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs)
            Try
                Dim isChecked As Boolean = chk_Collate.Checked
                If isChecked Then
                    pic_Collate.Image = ImageList1.Images.Item("Normal.bmp")
                Else
                    pic_Collate.Image = ImageList1.Images.Item("Collate.bmp")
                End If
                If cb_Printers.Items.Count = 0 Then
                    cb_Printers.Items.AddRange(AppCore.AppState.Get_ListPrinter_SystemInstall())
                End If
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, "Lỗi tại Collate_CheckedChanged", "")
            End Try
        End Sub

        ''' <summary>
        ''' Swaps the collate preview picture and copies the check state into Collate.
        ''' </summary>
        Private Sub chk_Collate_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles chk_Collate.CheckedChanged
            Try
                Dim isChecked As Boolean = chk_Collate.Checked
                If isChecked Then
                    pic_Collate.Image = ImageList1.Images.Item("Normal.bmp")
                Else
                    pic_Collate.Image = ImageList1.Images.Item("Collate.bmp")
                End If
                _printerSettings.Collate = chk_Collate.Checked
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, "Lỗi tại Collate_CheckedChanged_1", "")
            End Try
        End Sub

        Private Sub nud_Copies_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nud_Copies.ValueChanged
            Try
                ' Convert.ToInt16 rounds the decimal; a count beyond Int16 throws and is logged,
                ' leaving Copies unchanged.
                _printerSettings.Copies = Convert.ToInt16(nud_Copies.Value)
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, "Lỗi tại Copies_ValueChanged", "")
            End Try
        End Sub

        Private Sub cb_Printers_SelectedIndexChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles cb_Printers.SelectedIndexChanged
            Try
                ' The name is set first so that DefaultPageSettings belong to the newly chosen
                ' printer when the shared paper size is applied and its printable area is passed
                ' to the shared print options.
                _printerSettings.PrinterName = CStr(cb_Printers.Items(cb_Printers.SelectedIndex))
                _printerSettings.DefaultPageSettings.PaperSize = AppCore.AppState.CurrentPaperSize
                AppCore.AppState.CurrentPrintOptions.SetPrintArea(_printerSettings.DefaultPageSettings.PrintableArea)
                ' The WMI lookup is deferred to the timer so this handler returns before the query
                ' runs.
                Timer_GetPrinterInfo.Enabled = True
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, "Lỗi tại :  NamePrinters_SelectedIndexChanged", "")
            End Try
        End Sub

#Region " -> Timer_GetPrinterInfo_Tick "
        Private Sub Timer_GetPrinterInfo_Tick(ByVal sender As Object, ByVal e As System.EventArgs) Handles Timer_GetPrinterInfo.Tick
            Dim printers As Object
            Dim wmiPath As String
            Dim printerName As String
            Dim moniker As String

            ' Disabled first so each selection triggers one lookup, even when the query throws.
            Timer_GetPrinterInfo.Enabled = False

            Try
                wmiPath = "\\.\root\cimv2"
                printerName = cb_Printers.Text
                moniker = "winmgmts:" & wmiPath

                ' Late-bound WMI access: every installed printer is enumerated and matched by
                ' exact name against the combo text. With no match, the labels keep their previous
                ' text.
                Dim wmi As Object = GetObject(moniker)
                printers = wmi.ExecQuery("SELECT * FROM Win32_Printer")

                For Each printer As Object In printers
                    If printer.Name = printerName Then
                        ' ToInteger is given 0 as its fallback before the byte conversion and
                        ' status lookup.
                        lb_prStatus.Text = Zendaria.Zendaria.EtaPrint.prEnums.GetPrinterStatus(CByte(Converters.ValueConverter.ToInteger(printer.PrinterStatus, 0)))
                        lb_prType.Text = Converters.ValueConverter.ToText(printer.DriverName, "")
                        lb_prWhere.Text = Converters.ValueConverter.ToText(printer.PortName, "")
                        lb_prComment.Text = Converters.ValueConverter.ToText(printer.Comment, "")
                        Exit For
                    End If
                Next
                printers = Nothing
            Catch ex As Exception
                Logging.ErrorLogger.LogError(ex, "Lỗi tại TimerGetStatus_Tick", "")
            End Try
        End Sub
#End Region

        Private Sub cmd_Cancel_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_Cancel.Click
            ' Only closes the dialog; edits already written into the settings object stay.
            Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
        End Sub

        Private Sub cmd_OK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmd_OK.Click
            Try
                ' Reapplies the range from whichever option is checked, after the handlers have
                ' written it. An exception here is ignored and the dialog still returns OK.
                With _printerSettings
                    If opt_PrintCurrentPage.Checked Then
                        .PrintRange = PrintRange.Selection
                    ElseIf opt_PrintAllPage.Checked Then
                        .PrintRange = PrintRange.AllPages
                    ElseIf opt_PrintFromTo.Checked Then
                        .PrintRange = PrintRange.SomePages
                    End If
                    ' The controls count pages from 1 and the settings from 0: From 3 To 5 stores
                    ' FromPage 2 and ToPage 4.
                    .FromPage = Convert.ToInt32(nud_FromPage.Value - 1)
                    .ToPage = Convert.ToInt32(nud_ToPage.Value - 1)
                End With
            Catch ex As Exception
            End Try
            Me.DialogResult = System.Windows.Forms.DialogResult.OK
        End Sub

        Private Sub opt_PrintFromTo_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles opt_PrintFromTo.CheckedChanged
            ' The page panel is usable only while the from-to option is checked. Checking it
            ' writes the range and both current bounds at once.
            pn_FromTo.Enabled = opt_PrintFromTo.Checked
            If opt_PrintFromTo.Checked Then
                With _printerSettings
                    .PrintRange = PrintRange.SomePages
                    .FromPage = Convert.ToInt32(nud_FromPage.Value - 1)
                    .ToPage = Convert.ToInt32(nud_ToPage.Value - 1)
                End With
            End If
        End Sub

        Private Sub opt_PrintCurrentPage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles opt_PrintCurrentPage.CheckedChanged
            Dim isChecked As Boolean = opt_PrintCurrentPage.Checked
            If isChecked Then
                ' Mono's PrinterSettings takes no CurrentPage; Selection, which SetPrinterSettings reads as
                ' the current page too, carries it.
                _printerSettings.PrintRange = PrintRange.Selection
            End If
        End Sub

        Private Sub opt_PrintAllPage_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles opt_PrintAllPage.CheckedChanged
            Dim isChecked As Boolean = opt_PrintAllPage.Checked
            If isChecked Then
                _printerSettings.PrintRange = PrintRange.AllPages
            End If
        End Sub

        Private Sub nud_FromPage_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nud_FromPage.ValueChanged
            ' Same 1-to-0 shift as in cmd_OK_Click, applied as the user edits.
            _printerSettings.FromPage = Convert.ToInt32(nud_FromPage.Value - 1)
        End Sub

        Private Sub nud_ToPage_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles nud_ToPage.ValueChanged
            _printerSettings.ToPage = Convert.ToInt32(nud_ToPage.Value - 1)
        End Sub
#End Region

    End Class
End Namespace
