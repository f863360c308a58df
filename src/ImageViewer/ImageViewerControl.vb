' Shows one page image inside a scrolling panel, either fitted to the panel or at full page size,
' and steps through items with a vertical scroll bar. The item count and position live on a
' late-bound data object reached through CallByName, with property names taken from StringTable.
' Moving the bar writes the position back to that object and raises PositionChanged. A click on
' the picture switches between fit and full size, zooming around the click point, unless a print
' field is under the pointer; in that case a press and release moves the header guide and asks the
' host form to refresh. Every layout change goes through UpdateLayout, which redraws the frame
' with VeVuong and records the mode in _isLayoutCurrent, while _isUpdatingScroll and fi_IsDragging
' keep event handlers from re-entering.
Imports Logging
Imports PrintPreviewUi
Imports Reporting
Imports Resources2

Namespace ImageViewer
    Friend Class ImageViewerControl

#Region "Region Khai bao"
        ''' <summary>
        ''' Host form; used only to call RefreshPreview after a header guide is dropped, so SetHost
        ''' must run before such a drag ends.
        ''' </summary>
        Private fr_Anhdaco As PrintPreviewForm
        'Doi tuong anh dang duoc chon
        Private oPicData As Object
        ''' <summary>
        ''' Set only in Load outside design mode; the scroll and resize handlers ignore events until
        ''' then.
        ''' </summary>
        Private fi_IsLoaded As Boolean = False
        ''' <summary>
        ''' Page size from the print options: the aspect ratio in fit mode and the exact picture
        ''' size in full mode; 0 while there is no data source.
        ''' </summary>
        Private fi_ImageWidth As Integer = 0
        Private fi_ImageHeight As Integer = 0
        Public Event PositionChanged As PositionChangedHandler
        ''' <summary>
        ''' True means fit mode, False means full size; it gates the wheel handler and the refit on
        ''' resize.
        ''' </summary>
        Friend _isLayoutCurrent As Boolean = True
        ''' <summary>
        ''' Pixel margin kept around the picture in fit mode.
        ''' </summary>
        Private fi_Offset As Integer = 4
        'Identify Mouse X,Y
        Private pt_Mousedown As Point = Nothing
        ''' <summary>
        ''' True while SetItemCount resets the bar, so ValueChanged does not push interim values
        ''' back or raise PositionChanged.
        ''' </summary>
        Public _isUpdatingScroll As Boolean = False
        ''' <summary>
        ''' True during UpdateLayout so that SizeChanged events caused by the layout itself do not
        ''' re-run SetPicSize.
        ''' </summary>
        Private fi_IsDragging As Boolean = False
        ''' <summary>
        ''' Key of the print field under the pointer, or "" for none; a non-empty value turns
        ''' MouseDown from a zoom toggle into a drag start.
        ''' </summary>
        Private fi_PicSave As String = ""
#End Region

#Region "Phuong thuc thiet lap"
        Public Sub New()
            Me.InitializeComponent()
        End Sub
#End Region

#Region "Phuong thuc khai bao tham bien truyen vao"
        Public Function GetHost() As PrintPreviewForm
            Return fr_Anhdaco
        End Function

        Public Sub SetHost(ByVal value As PrintPreviewForm)
            fr_Anhdaco = value
        End Sub

        Public Function GetDataSource() As Object
            Return oPicData
        End Function

        ''' <summary>
        ''' Only stores the object and the sizes; nothing is re-laid out, so UpdateLayout must
        ''' follow to size the picture.
        ''' </summary>
        Public Sub SetDataSource(ByVal value As Object)
            oPicData = value
            If value IsNot Nothing Then
                fi_ImageWidth = AppCore.AppState.CurrentPrintOptions.GetPageHeight()
                fi_ImageHeight = AppCore.AppState.CurrentPrintOptions.GetPageWidth()
            Else
                fi_ImageWidth = 0
                fi_ImageHeight = 0
            End If
        End Sub
#End Region

#Region "Phuong Thuc lay gia tri cua Field-name 'PICNAME' "
        ''' <summary>
        ''' Returns the key of the first print field whose rectangle passes Separators.HitTest for the
        ''' point. Missing values use an empty Rectangle. Hashtable order is unspecified, so with
        ''' overlapping fields the winner is not fixed. An empty table or any error gives "".
        ''' </summary>
        Private Function GetPicName(ByVal pt_Point As Point) As String
            Dim fs_ArrayValue() As String
            Dim fi_Counter As Integer
            Dim rect_Return As Rectangle
            Dim ht_ As Hashtable
            Try
                ht_ = AppCore.AppState.CurrentPrintOptions.PrintFields
                If ht_ Is Nothing Then
                    Return ""
                End If
                If ht_.Count = 0 Then
                    Return ""
                End If
                '- Luu tru in Array
                ReDim fs_ArrayValue(ht_.Count - 1)
                ht_.Keys.CopyTo(fs_ArrayValue, 0)
                For fi_Counter = 0 To fs_ArrayValue.Length - 1
                    Dim ob_Value As Object = ht_(fs_ArrayValue(fi_Counter))
                    Dim rect_ As Rectangle = If(ob_Value Is Nothing, rect_Return, CType(ob_Value, Rectangle))
                    If Separators.HitTest(pt_Point, rect_) Then
                        Return fs_ArrayValue(fi_Counter)
                    End If
                Next
                Return ""
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(64824), "")
                Return ""
            End Try
        End Function
#End Region

#Region "Thuoc tinh INDEX cua Scroll bar"
        Public Function GetItemCount() As Integer
            If oPicData Is Nothing Then
                Return 0
            End If
            Return CInt(CallByName(oPicData, StringTable.GetString(64896), CallType.Get))
        End Function

        Public Sub SetItemCount(ByVal value As Integer)
            Try
                If oPicData Is Nothing Then Exit Sub
                ' The count goes to the data object first; the bar then spans 0 to value-1, so a
                ' value of 5 gives positions 0..4. Errors are logged, not thrown.
                CallByName(oPicData, StringTable.GetString(64918), CallType.Let, value)
                _isUpdatingScroll = True
                Me.VScrollBar1.Value = 0
                Me.VScrollBar1.Maximum = value - 1
                _isUpdatingScroll = False
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(64940), "")
            End Try
        End Sub

        Public Function GetScrollPosition() As Integer
            If oPicData Is Nothing Then
                Return 0
            End If
            Return CInt(CallByName(oPicData, StringTable.GetString(64994), CallType.Get))
        End Function

        Public Sub SetScrollPosition(ByVal value As Integer)
            If oPicData Is Nothing Then Exit Sub
            ' Setting Value raises ValueChanged when it changes, which writes the same position
            ' again and raises PositionChanged.
            CallByName(oPicData, StringTable.GetString(65016), CallType.Let, value)
            Me.VScrollBar1.Value = value
        End Sub
#End Region

#Region "Event thay doi SCROLL cua VScrollBar1"
        Public Sub ScrollForward()
            ' Stops at the last item: with a count of 3 and position 2, nothing happens. The next
            ' Value assignment repeats what SetScrollPosition already set.
            If GetScrollPosition() < GetItemCount() - 1 Then
                SetScrollPosition(GetScrollPosition() + 1)
                Me.VScrollBar1.Value = GetScrollPosition()
            End If
        End Sub

        Public Sub ScrollBackward()
            ' Stops at position 0; otherwise the same as ScrollForward.
            If GetScrollPosition() > 0 Then
                SetScrollPosition(GetScrollPosition() - 1)
                Me.VScrollBar1.Value = GetScrollPosition()
            End If
        End Sub
#End Region

#Region "Event Form load"
        Private Sub ImageViewerControl_Load(ByVal sender As Object, ByVal e As System.EventArgs) Handles Me.Load
            Me.pn_ScrollArea.BackColor = Me.pn_Main.BackColor
            ' txt_Focus sits just inside the picture's corner and is the focus target that
            ' receives mouse wheel events.
            Me.txt_Focus.Location = New Point(Me.pic_Main.Left + 1, Me.pic_Main.Top + 1)
            ' In the designer this exits before the cursor and loaded flag are set, so the other
            ' handlers stay idle.
            If Me.DesignMode Then Exit Sub
            Me.pic_Main.Cursor = Separators.PreviewCursor
            fi_IsLoaded = True
        End Sub

        Private Sub ImageViewerControl_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles Me.MouseDown
            Me.txt_Focus.Focus()
        End Sub
#End Region

#Region "Resize anh hien tai & Scroll-bar"
        Private Sub SetPicSize()
            Dim do_Ratio As Double
            Dim fi_Width, fi_Height, fi_Pos As Integer
            Try
                fi_Width = fi_ImageWidth
                fi_Height = fi_ImageHeight
                If oPicData IsNot Nothing Then
                    ' The bar is shown only when the property read here is greater than 1.
                    VScrollBar1.Visible = CallByName(oPicData, StringTable.GetString(65108), CallType.Get) > 1
                End If
                pn_ScrollArea.Top = fi_Offset
                pn_ScrollArea.Left = 0
                ' The panel is scrolled to the top and laid out before being measured, so the
                ' sizes below reflect the unscrolled panel.
                pn_Main.VerticalScroll.Value = 0
                pn_Main.PerformLayout()
                do_Ratio = (pn_Main.Width - fi_Offset) / (pn_Main.Height - fi_Offset)
                ' Worked case: panel 604x404, page 800x1000 gives a ratio of 1.5, which is at
                ' least 0.8, so the height is bound: height 404-8-5=391, width
                ' CInt(391*800/1000)=313, left (604-313)\2=145.
                If do_Ratio >= fi_Width / fi_Height Then
                    pic_Main.Top = fi_Offset
                    pic_Main.Height = pn_Main.Height - 2 * fi_Offset - 5
                    pic_Main.Width = CInt(pic_Main.Height * fi_Width / fi_Height)
                    pn_Main.PerformLayout()
                    fi_Pos = (pn_Main.Width - pic_Main.Width) \ 2
                    pic_Main.Left = fi_Pos
                Else
                    ' Page wider than the panel's ratio: for a 404x604 panel and a 1000x800 page,
                    ' width 396, height CInt(316.8)=317, top (604-317)\2=143.
                    With pic_Main
                        .Width = pn_Main.Width - 2 * fi_Offset
                        .Height = CInt(.Width * fi_Height / fi_Width)
                        .Left = fi_Offset
                        fi_Pos = (pn_Main.Height - pic_Main.Height) \ 2
                        Me.pic_Main.Top = fi_Pos
                    End With
                End If
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(65130), "")
            Finally
                ' Fit mode never scrolls. SetFullPicSize turns AutoScroll back on.
                pn_Main.AutoScroll = False
            End Try
        End Sub

        ''' <summary>
        ''' Errors are not caught here; they reach UpdateLayout, which logs them.
        ''' </summary>
        Private Sub SetFullPicSize(Optional ByVal doX As Double = 0, Optional ByVal doY As Double = 0)
            Dim vi_Width, vi_Height As Integer
            Dim iMargin, iCurrentLeft As Integer
            Dim iScrollMax As Integer
            Dim vi_PanelHeight, vi_PicHeight As Double
            Dim goldenTop As Double

            vi_Width = fi_ImageWidth
            vi_Height = fi_ImageHeight
            VScrollBar1.Visible = False
            pn_ScrollArea.Top = 0
            pn_ScrollArea.Left = 0
            pn_Main.VerticalScroll.Value = 0
            pn_Main.PerformLayout()

            'Do anh
            With pic_Main
                ' The picture is first shrunk to 1x1 at mid-panel, and pn_ScrollArea's bottom is
                ' placed at pn_Main.Height plus the image height. This gives AutoScroll room to
                ' bring the picture's lower edge up to the middle of the panel.
                .Width = 1
                .Height = 1
                .Top = CInt(pn_Main.Height / 2)
                pn_ScrollArea.Top = CInt(.Top + vi_Height + pn_Main.Height / 2 - pn_ScrollArea.Height)
                iMargin = 30
                ' The picture is centred horizontally; when it is too wide, the left is pinned at
                ' 30 and pn_ScrollArea's right edge is pushed 30 past it. Example: panel 600,
                ' image 800 gives left 30 and a right edge at 860.
                iCurrentLeft = (pn_Main.Width - vi_Width) \ 2
                If iCurrentLeft < iMargin Then
                    iCurrentLeft = iMargin
                    pn_ScrollArea.Left = iCurrentLeft + vi_Width + iMargin - pn_ScrollArea.Width
                End If
                .Left = iCurrentLeft
                .Width = vi_Width
                .Height = vi_Height
            End With

            pn_Main.AutoScroll = True
            'Set lai Scroll-bar
            With pn_Main
                ' doY defaults to 0, so only a negative value skips the vertical positioning.
                If doY >= 0 Then
                    iScrollMax = .VerticalScroll.Maximum - .VerticalScroll.LargeChange + 1
                    vi_PanelHeight = pn_Main.Height
                    vi_PicHeight = pic_Main.Height
                    ' Aims so the clicked fraction of the picture lands near mid-panel. With panel
                    ' 400, picture 1000 and doY 0.5: -4+200+0.5*608=500. If Maximum is 1400 and
                    ' LargeChange is 400, iScrollMax is 1001 and Value is CInt(500.5)=500.
                    goldenTop = 0 - fi_Offset + vi_PanelHeight / 2 + doY * (vi_PicHeight - vi_PanelHeight + 2 * fi_Offset)
                    .VerticalScroll.Value = CInt(goldenTop * iScrollMax / vi_PicHeight)
                End If
                .PerformLayout()
            End With
        End Sub

        ''' <summary>
        ''' blVertical True fits the page to the panel; False shows it at full size, using doX and
        ''' doY as the click fractions.
        ''' </summary>
        Public Sub UpdateLayout(Optional ByVal blVertical As Boolean = True, Optional ByVal doX As Double = 0, Optional ByVal doY As Double = 0)
            Try
                fi_IsDragging = True
                If blVertical Then
                    Call SetPicSize()
                Else
                    Call SetFullPicSize(doX, doY)
                End If
                fi_IsDragging = False
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(65180), "")
            Finally
                ' In Finally, so the frame is redrawn and the mode recorded even when a layout
                ' step threw.
                Me.VeVuong()
                _isLayoutCurrent = blVertical
            End Try
        End Sub
#End Region

#Region "pic_Main.LocationChanged"
        Private Sub pic_Main_LocationChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles pic_Main.LocationChanged
            ' Keeps the focus box at the picture's corner as the picture moves.
            Me.txt_Focus.Left = pic_Main.Left + 1
            Me.txt_Focus.Top = pic_Main.Top + 1
        End Sub
#End Region

#Region "pic_Main.MouseDown"
        Private Sub pic_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic_Main.MouseDown
            Try
                Me.txt_Focus.Focus()
                If Me.fi_PicSave = "" Then
                    ' A width equal to the page width means full size, so True passes back to fit
                    ' mode; otherwise this zooms to full size around the click. For example, e.Y
                    ' 195 on a 391-high picture gives doY of about 0.499.
                    Me.UpdateLayout(Me.pic_Main.Width = fi_ImageWidth, e.X / Me.pic_Main.Width, e.Y / Me.pic_Main.Height)
                Else
                    pt_Mousedown = e.Location
                End If
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(65230), "")
            End Try
        End Sub
#End Region

#Region "pic_Main.MouseMove"
        Private Sub pic_Main_MouseMove(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic_Main.MouseMove
            ' While no button is held, the guide under the pointer (in page units) is remembered, so
            ' a press on it keeps the press point and the release moves that guide.
            If Separators.CanDragGuides AndAlso e.Button = MouseButtons.None Then
                ' Pixel to page units: with a picture 313 wide, a page 800 wide and e.X 100, the
                ' result is CInt(255.59)=256.
                fi_PicSave = GetPicName(New Point(CInt(e.X * fi_ImageWidth / pic_Main.Width), CInt(e.Y * fi_ImageHeight / pic_Main.Height)))
            End If
        End Sub
#End Region

#Region "pic_Main.MouseUp"
        Private Sub pic_Main_MouseUp(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pic_Main.MouseUp
            Dim fi_Value As Integer
            If Not Separators.CanDragGuides Then Exit Sub
            ' Nothing happens unless a field was under the pointer when the button was pressed.
            If fi_PicSave = "" Then Exit Sub

            Try
                With AppCore.AppState.CurrentPrintOptions
                    ' Only the first key changes anything. Example: HeaderEdge 120, press Y 50,
                    ' release Y 80, portrait YOffset 20, UnitScale 2 gives (150-20)/2=65 as
                    ' HeaderFactor. The other listed keys and Case Else do nothing. If an
                    ' exception is swallowed, fi_PicSave keeps its key until the next button-free
                    ' move.
                    Select Case fi_PicSave
                        Case StringTable.GetString(65792)
                            fi_Value = CInt(.HeaderEdge() + e.Y - pt_Mousedown.Y)
                            If .IsLandscape() Then
                                fi_Value = CInt(fi_Value - .XOffset)
                            Else
                                fi_Value = CInt(fi_Value - .YOffset)
                            End If
                            fi_Value = CInt(fi_Value / .UnitScale)
                            .HeaderFactor = fi_Value
                            fr_Anhdaco.RefreshPreview()
                        Case StringTable.GetString(65808), StringTable.GetString(65824), StringTable.GetString(65846)
                        Case StringTable.GetString(65874), StringTable.GetString(65898)
                        Case Else
                    End Select
                End With
                fi_PicSave = ""
            Catch ex As Exception
            End Try
        End Sub
#End Region

#Region "Event xu ly thay doi gia tri ScrollBar1"
        Private Sub VScrollBar1_ValueChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles VScrollBar1.ValueChanged
            If Me.DesignMode Then Exit Sub
            If Not fi_IsLoaded Then Exit Sub
            ' Skips changes made while SetItemCount resets the bar.
            If _isUpdatingScroll Then Exit Sub
            Try
                CallByName(oPicData, StringTable.GetString(65378), CallType.Let, Me.VScrollBar1.Value)
                ' Passes back two properties read from the data object, as the value and maxValue
                ' of the delegate.
                RaiseEvent PositionChanged(CInt(CallByName(oPicData, StringTable.GetString(65400), CallType.Get)), CInt(CallByName(oPicData, StringTable.GetString(65422), CallType.Get)))
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(65444), "")
            End Try
        End Sub
#End Region

#Region "pn_Main.Paint"
        Private Sub pn_Main_Paint(ByVal sender As Object, ByVal e As System.Windows.Forms.PaintEventArgs) Handles pn_Main.Paint
            ' Every panel paint redraws the frame and shadow, since they are drawn straight on the
            ' panel.
            Me.VeVuong()
        End Sub
#End Region

#Region "Ham ve vuong si dung kem theo ham zoom anh"
        ''' <summary>
        ''' Draws on the panel through CreateGraphics, which Using disposes. It clears to gray,
        ''' outlines the picture one pixel outside its edge, and adds a 3-pixel shadow on the right
        ''' and bottom, offset by 2.
        ''' </summary>
        Private Sub VeVuong()
            Dim objGR As System.Drawing.Graphics
            Try
                objGR = pn_Main.CreateGraphics()
                Using objGR
                    With objGR
                        .Clear(Color.Gray)
                        .DrawRectangle(Pens.Black, New Rectangle(Me.pic_Main.Left - 1, Me.pic_Main.Top - 1, _
                                Me.pic_Main.Width + 1, Me.pic_Main.Height + 1))
                        .FillRectangle(Brushes.Black, New Rectangle(Me.pic_Main.Right + 1, Me.pic_Main.Top + 2, 3, Me.pic_Main.Height + 2))
                        .FillRectangle(Brushes.Black, New Rectangle(Me.pic_Main.Left + 2, Me.pic_Main.Bottom + 1, Me.pic_Main.Width, 3))
                    End With
                End Using
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(65038), "")
            End Try
        End Sub
#End Region

#Region "pn_Main.MouseEnter"
        Private Sub pn_Main_MouseEnter(ByVal sender As Object, ByVal e As System.EventArgs) Handles pn_Main.MouseEnter
            Me.txt_Focus.Focus()
        End Sub
#End Region

#Region "Bat su kien LON/NHO (MouseWheel)"
        Private Sub txt_Focus_MouseWheel(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles txt_Focus.MouseWheel
            Dim fi As Integer
            Try
                ' The wheel scrolls items only in fit mode with the bar showing; in full size the
                ' panel's own scrolling applies.
                If Not _isLayoutCurrent Then Exit Sub
                If Not Me.VScrollBar1.Visible Then Exit Sub
                fi = Me.VScrollBar1.Value
                ' One item per 120-unit notch, and wheel-up goes back. Value 3 with delta -240
                ' gives 5, clamped to Maximum; a delta of 60 gives 0, so nothing moves.
                fi = fi - e.Delta \ 120
                If fi > Me.VScrollBar1.Maximum Then
                    fi = Me.VScrollBar1.Maximum
                ElseIf fi < 0 Then
                    fi = 0
                End If
                ' This goes through ValueChanged, so the data object is updated and
                ' PositionChanged is raised.
                VScrollBar1.Value = fi
            Catch ex As Exception
                ErrorLogger.LogError(ex, StringTable.GetString(65302), "")
            End Try
        End Sub
#End Region

#Region "Su kien doi tuong lien quan toi form bi Resize"
        Private Sub pn_Main_SizeChanged(ByVal sender As Object, _
                                        ByVal e As System.EventArgs) Handles pn_Main.SizeChanged
            If Me.DesignMode Then Exit Sub
            If Not fi_IsLoaded Then Exit Sub
            If fi_IsDragging Then Exit Sub
            ' Refits only in fit mode, and only after load and outside UpdateLayout.
            If _isLayoutCurrent Then
                SetPicSize()
            End If
        End Sub
#End Region

#Region "Ham lay ven cua anh"
        Private Sub pn_Main_MouseDown(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs) Handles pn_Main.MouseDown
            ' A click on the panel outside the picture returns to fit mode when the picture width
            ' equals the page size read here, the same value SetDataSource stored as the width.
            If Me.pic_Main.Width = AppCore.AppState.CurrentPrintOptions.GetPageHeight() Then
                UpdateLayout(True, 0, 0)
            End If
        End Sub
#End Region

        ''' <summary>
        ''' Signature of PositionChanged: the current position and the second value read from the
        ''' data object.
        ''' </summary>
        Public Delegate Sub PositionChangedHandler(ByVal value As Integer, ByVal maxValue As Integer)

    End Class
End Namespace
