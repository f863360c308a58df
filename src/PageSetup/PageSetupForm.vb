' Implements a Windows Forms page setup dialog that edits the margin factors and the header and
' footer formats held in AppCore.AppState.CurrentPrintOptions. On load the options fill the margin
' text boxes, the two format combo boxes and the _headerText and _footerText fields. Choosing a
' combo entry or defining a format in HeaderFooterDialog replaces the matching field and calls
' DrawHeader or DrawFooter, which render that field into the preview picture boxes. A newly
' defined format is added to its combo box and the joined list is written to the options at once,
' while the margins are written only by the OK handler.
Namespace PageSetup
Friend Class PageSetupForm

    '=============================================================================
    '≡ Drucken ◦ Variablen
    '-----------------------------------------------------------------------------
    Friend _isLandscape As Boolean
    ''' <summary>
    ''' Current header format; it is read from HeaderText on load and replaced by a combo selection
    ''' or a newly defined format, and DrawHeader renders whatever it holds.
    ''' </summary>
    Friend _headerText As String
    ''' <summary>
    ''' Current footer format, kept in its stored form with "^" (see cmd_Footer_Click) and rendered
    ''' by DrawFooter.
    ''' </summary>
    Friend _footerText As String
    '=============================================================================

    Private Function DrawHeader() As Boolean
        Try
            ' Renders _headerText into a fresh bitmap and puts it in pic_Header; it returns True
            ' on success, or logs the error and returns False. The bitmap width comes from
            ' GetPageHeight, and the height keeps the picture box's aspect ratio.
            Dim w As Integer = AppCore.AppState.CurrentPrintOptions.GetPageHeight()
            ' Example: w = 1100 with a 400 x 40 picture box gives h = CInt(1100 * 40 / 400) = 110.
            Dim h As Integer = CInt(w * pic_Header.Height / pic_Header.Width)
            Dim b As New Bitmap(w, h)
            Dim ph As New Zendaria.Zendaria.ZendariaPrint.cPageHeader
            ph.Sections = _headerText
            ' The header band sits 17 pixels below the bitmap's top, is 20 pixels high and spans
            ' the print rectangle horizontally.
            ph.Rectangle = New System.Drawing.Rectangle(AppCore.AppState.CurrentPrintOptions.GetPrintRectangle().Left, 17, AppCore.AppState.CurrentPrintOptions.GetPrintRectangle().Width, 20)
            Dim g As Graphics = System.Drawing.Graphics.FromImage(b)
            g.Clear(System.Drawing.Color.White)
            ph.DrawSections(g, 1)
            ' The Graphics object and the previous bitmap are released here. The new bitmap must
            ' stay alive because the picture box shows it.
            g.Dispose()
            If pic_Header.Image IsNot Nothing Then pic_Header.Image.Dispose()
            pic_Header.Image = b
            DrawHeader = True
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Fehler beim Zeichnen der Kopfzeile", "")
            DrawHeader = False
        End Try
    End Function

    Private Function DrawFooter() As Boolean
        Try
            ' Same steps as DrawHeader, except that the band is anchored to the bottom of the
            ' bitmap and rendered by cPageFooter.DrawFooter.
            Dim w As Integer = AppCore.AppState.CurrentPrintOptions.GetPageHeight()
            Dim h As Integer = CInt(w * pic_Footer.Height / pic_Footer.Width)
            Dim b As New Bitmap(w, h)
            Dim pf As New Zendaria.Zendaria.EtaPrint.cPageFooter
            pf.Sections = _footerText
            ' The top is h - 37, so the 20-pixel band ends 17 pixels above the bottom; with h =
            ' 110 it covers rows 73 to 93.
            pf.Rectangle = New System.Drawing.Rectangle(AppCore.AppState.CurrentPrintOptions.GetPrintRectangle().Left, h - 17 - 20, AppCore.AppState.CurrentPrintOptions.GetPrintRectangle().Width, 20)
            Dim g As Graphics = System.Drawing.Graphics.FromImage(b)
            g.Clear(System.Drawing.Color.White)
            pf.DrawFooter(g, 1)
            g.Dispose()
            If pic_Footer.Image IsNot Nothing Then pic_Footer.Image.Dispose()
            pic_Footer.Image = b
            DrawFooter = True
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Fehler beim Zeichnen der Fußzeile", "")
            DrawFooter = False
        End Try
    End Function


    Private Sub cmd_Cancel_Click(ByVal Sender As Object, ByVal MyArgs As EventArgs) Handles cmd_Cancel.Click
        ' Setting DialogResult on a modally shown form closes it, and none of the options are
        ' written back on this path.
        Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub

    Private Sub frmPrint_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles MyBase.KeyDown
        ' The Escape key closes the dialog in the same way as the Cancel button.
        If e.KeyCode = Keys.Escape Then Me.DialogResult = System.Windows.Forms.DialogResult.Cancel
    End Sub



    Private Sub frmPrint_Load(ByVal Sender As Object, ByVal MyArgs As EventArgs) Handles MyBase.Load
        ' The empty Catch swallows any exception, so loading stops at the failing step and the
        ' remaining controls keep their designer state.
        Try
            With AppCore.AppState.CurrentPrintOptions
                ' Commas are shown as dots. The OK handler turns them back into the culture's
                ' decimal mark before parsing.
                txt_MarginLeft.Text = .LeftMarginFactor.ToString.Replace(",", ".")
                txt_MarginRight.Text = .RightMarginFactor.ToString.Replace(",", ".")
                txt_MarginTop.Text = .TopMarginFactor.ToString.Replace(",", ".")
                txt_MarginBottom.Text = .BottomMarginFactor.ToString.Replace(",", ".")
                txt_MarginHeader.Text = .HeaderFactor.ToString.Replace(",", ".")
                txt_MarginFooter.Text = .FooterFactor.ToString.Replace(",", ".")
                _headerText = .HeaderText
                Dim sa() As String
                ' A non-empty list replaces the combo items, with one item for each
                ' separator-delimited entry and empty entries kept.
                If Not (.HeaderList = "") Then
                    ' HeaderList holds the whole header list joined by the separator. When it is
                    ' empty, the designer's default items stay.
                    sa = Split(.HeaderList, Reporting.Separators.Separator)
                    cb_Header.Items.Clear()
                    Dim sd As Integer
                    For sd = 0 To sa.Length - 1
                        cb_Header.Items.Add(sa(sd))
                    Next sd
                End If
                ' The combo text is set after its items are filled, so the current format is shown
                ' even if it is not one of the list entries.
                cb_Header.Text = _headerText
                _footerText = .FooterText
                If Not (.FooterList = "") Then
                    sa = Split(.FooterList, Reporting.Separators.Separator)
                    cb_Footer.Items.Clear()
                    Dim sd As Integer
                    For sd = 0 To sa.Length - 1
                        cb_Footer.Items.Add(sa(sd))
                    Next sd
                End If
                cb_Footer.Text = _footerText
            End With
            ' SetupTabIndex holds the last open tab, which is stored by
            ' TabControl1_SelectedPageChanged.
            If TabControl1.SelectedIndex <> AppCore.AppState.CurrentPrintOptions.SetupTabIndex Then
                ' Assigning SelectedIndex raises TabControl1_SelectedPageChanged, which writes
                ' back the same value. An index out of range throws and ends up in the empty
                ' Catch.
                TabControl1.SelectedIndex = AppCore.AppState.CurrentPrintOptions.SetupTabIndex
            End If
        Catch ex As Exception
        End Try
    End Sub

    ' Die Werte werden hier gespeichert, OK
    '=============================================================================
    Private Sub cmd_OK_Click(ByVal Sender As Object, ByVal MyArgs As EventArgs) Handles cmd_OK.Click
        ' Only the six margin factors are written here. The header and footer lists are saved as
        ' soon as they change, and this handler does not write _headerText or _footerText.
        Try
            ' Seitenränder
            Dim s As String = txt_MarginLeft.Text
            ' An empty box stands for a factor of 10.
            If s = "" Then s = "10"
            ' Example under a culture that uses a comma: "12.5" becomes "12,5", then 12.5, then
            ' "12,5" through CStr, and finally 12.5F through CSng. Both conversions use the
            ' current culture, so the round trip agrees.
            s = s.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            s = CStr(Converters.ValueConverter.ToDouble(s, 0))
            AppCore.AppState.CurrentPrintOptions.LeftMarginFactor = CSng(s)
            s = txt_MarginRight.Text
            If s = "" Then s = "10"
            s = s.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            s = CStr(Converters.ValueConverter.ToDouble(s, 0))
            AppCore.AppState.CurrentPrintOptions.RightMarginFactor = CSng(s)
            s = txt_MarginTop.Text
            If s = "" Then s = "10"
            s = s.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            s = CStr(Converters.ValueConverter.ToDouble(s, 0))
            AppCore.AppState.CurrentPrintOptions.TopMarginFactor = CSng(s)
            s = txt_MarginBottom.Text
            If s = "" Then s = "10"
            s = s.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            s = CStr(Converters.ValueConverter.ToDouble(s, 0))
            AppCore.AppState.CurrentPrintOptions.BottomMarginFactor = CSng(s)
            s = txt_MarginHeader.Text
            If s = "" Then s = "10"
            s = s.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            s = CStr(Converters.ValueConverter.ToDouble(s, 0))
            AppCore.AppState.CurrentPrintOptions.HeaderFactor = CSng(s)
            s = txt_MarginFooter.Text
            If s = "" Then s = "10"
            s = s.Replace(".", Globalization.CultureInfo.CurrentCulture.NumberFormat.NumberDecimalSeparator)
            s = CStr(Converters.ValueConverter.ToDouble(s, 0))
            AppCore.AppState.CurrentPrintOptions.FooterFactor = CSng(s)
            ' This line runs only if all six conversions succeed. Otherwise the empty Catch leaves
            ' the dialog open, with the margins stored before the failure already changed.
            DialogResult = System.Windows.Forms.DialogResult.OK
        Catch ex As Exception
        End Try
    End Sub
    '=============================================================================


    Private Sub cb_Header_SelectedIndexChanged(ByVal Sender As Object, ByVal MyArgs As EventArgs) Handles cb_Header.SelectedIndexChanged
        ' Reads the chosen list entry itself rather than the combo's edit text and redraws the
        ' preview from it.
        _headerText = CStr(cb_Header.Items(cb_Header.SelectedIndex))
        If _headerText = "" Then _headerText = ""
        DrawHeader()
    End Sub



    Private Sub cb_Footer_SelectedIndexChanged(ByVal Sender As Object, ByVal MyArgs As EventArgs) Handles cb_Footer.SelectedIndexChanged
        _footerText = CStr(cb_Footer.Items(cb_Footer.SelectedIndex))
        If _footerText = "" Then _footerText = ""
        DrawFooter()
    End Sub

    Private Sub TabPage_HeaderFooter_Paint(ByVal Sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles TabPage_HeaderFooter.Paint
        Try
            ' Draws a vertical line along the right edge of the header preview, from just below
            ' its top down to one pixel above Panel1.
            Dim r As New System.Drawing.Rectangle(pic_Header.Left, pic_Header.Top, pic_Header.Width, Panel1.Top - pic_Header.Top - 1)
            e.Graphics.DrawLine(Pens.Black, r.Right, r.Top + 2, r.Right, r.Bottom)
            ' The second line runs along the right edge of the footer preview, from Panel1's
            ' bottom to one pixel above the preview's bottom.
            r = New System.Drawing.Rectangle(pic_Footer.Left, Panel1.Bottom, pic_Footer.Width, pic_Footer.Bottom - Panel1.Bottom - 1)
            e.Graphics.DrawLine(Pens.Black, r.Right, r.Top, r.Right, r.Bottom)
        Catch ex As Exception
        End Try
    End Sub

    Private Sub pic_Header_Click(ByVal Sender As Object, ByVal MyArgs As EventArgs) Handles pic_Header.Click
    End Sub


    Private Sub cmd_Header_Click(ByVal Sender As Object, ByVal MyArgs As EventArgs) Handles cmd_Header.Click
        Try
            ' Opens HeaderFooterDialog preloaded with the combo's current text, and only an OK
            ' result changes anything.
            Dim f As New App.HeaderFooter.HeaderFooterDialog()
            f.Text = "Kopfzeile definieren"
            f.Format = cb_Header.Text
            If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
                _headerText = f.Format()
                Dim found As Boolean = False
                Dim c As Integer
                ' Linear search, so an identical format is never added twice to the list.
                For c = 0 To cb_Header.Items.Count - 1
                    If _headerText = cb_Header.Items(c) Then
                        found = True
                        Exit For
                    End If
                Next c
                If Not found Then
                    cb_Header.Items.Add(_headerText)
                    Dim s As String = CStr(cb_Header.Items(0))
                    If cb_Header.Items.Count > 1 Then
                        Dim i As Integer
                        For i = 1 To cb_Header.Items.Count - 1
                            ' Rebuilds the whole list from Items(0) onward. With items "A", "B"
                            ' and a new "C", the result is "A", "B" and "C" joined by
                            ' Reporting.Separators.Separator, the same form that the Load handler
                            ' splits.
                            s = CStr(s + (Reporting.Separators.Separator & cb_Header.Items(i)))
                        Next i
                    End If
                    ' The list is stored at once and is not undone by Cancel.
                    AppCore.AppState.CurrentPrintOptions.HeaderList = s
                End If
                cb_Header.Text = _headerText
                DrawHeader()
            End If
        Catch ex As Exception
        End Try
    End Sub

    Private Sub cmd_Footer_Click(ByVal Sender As Object, ByVal MyArgs As EventArgs) Handles cmd_Footer.Click
        ' Follows the same steps as cmd_Header_Click, with a footer flag and a character swap
        ' added.
        Dim f As New App.HeaderFooter.HeaderFooterDialog()
        f.Text = "Fußline definieren"
        f.IsFooter = True
        f.Format = cb_Footer.Text.Replace("^", "|")
        If f.ShowDialog() = Windows.Forms.DialogResult.OK Then
            _footerText = f.Format().Replace("|", "^")
            Dim found As Boolean = False
            Dim c As Integer
            For c = 0 To cb_Footer.Items.Count - 1
                ' The comparison runs after the swap back, so duplicates are detected in the
                ' stored "^" form.
                If _footerText = cb_Footer.Items(c) Then
                    found = True
                    Exit For
                End If
            Next c
            If Not found Then
                cb_Footer.Items.Add(_footerText)
                ' Joins the items exactly as for the header list, so Load can split FooterList the
                ' same way.
                Dim s As String = CStr(cb_Footer.Items(0))
                If cb_Footer.Items.Count > 1 Then
                    Dim i As Integer
                    For i = 1 To cb_Footer.Items.Count - 1
                        s = CStr(s + (Reporting.Separators.Separator & cb_Footer.Items(i)))
                    Next i
                End If
                ' This is saved right away, just like HeaderList.
                AppCore.AppState.CurrentPrintOptions.FooterList = s
            End If
            cb_Footer.Text = _footerText
            DrawFooter()
        End If
    End Sub

    Private Sub pic_Header_MouseDoubleClick(ByVal Sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic_Footer.MouseDoubleClick, pic_Header.MouseDoubleClick
        Try
            ' Serves both previews. Sender is accessed late-bound for Image and Name, and the name
            ' decides the title and the offset.
            Dim f As New Form
            f.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
            f.MaximizeBox = False
            f.MinimizeBox = False
            f.BackColor = System.Drawing.Color.DimGray
            f.StartPosition = FormStartPosition.CenterParent
            f.ShowIcon = False
            f.ShowInTaskbar = False
            Dim p As New PictureBox
            p.BorderStyle = System.Windows.Forms.BorderStyle.FixedSingle
            ' The enlarged view shows the same Image object as the preview box, with no copy made
            ' here.
            p.Image = Sender.Image
            p.Parent = f
            If Sender.Name = pic_Header.Name Then
                p.Location = New Point(10, 30)
                f.Text = "Kopfzeile"
            Else
                p.Location = New Point(10, 10)
                f.Text = "Fußzeile"
            End If
            ' AutoSize resizes the box to the image, and this must happen before the next line
            ' reads p.Width and p.Height.
            p.SizeMode = PictureBoxSizeMode.AutoSize
            ' The client area is the image size plus 20 pixels in each direction.
            f.ClientSize = New System.Drawing.Size(p.Width + 20, p.Height + 20)
            ' The view is shown modally over this dialog and disposed once it closes.
            f.ShowDialog(Me)
            f.Dispose()
        Catch ex As Exception
            Logging.ErrorLogger.LogError(ex, "Im Moment kann die Vorschau nicht vergrößert werden!", "")
        End Try
    End Sub

    Private Sub TabControl1_SelectedPageChanged(ByVal Sender As Object, ByVal MyArgs As EventArgs) Handles TabControl1.SelectedIndexChanged
        ' The selected tab is kept in SetupTabIndex so the dialog reopens on the same tab.
        AppCore.AppState.CurrentPrintOptions.SetupTabIndex = TabControl1.SelectedIndex
    End Sub
End Class
End Namespace
