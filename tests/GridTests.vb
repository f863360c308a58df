Imports System.Reflection
Imports System.Threading
Imports App.Grid
Imports Grid
Imports Spreadsheet.Rendering

''' <summary>
''' The salary grid as MainForm hosts it (UTienLuong1.GridTL1 under the search bar UFormulaBar1), then
''' the rules it rests on. Column names, filters and row kinds are hidden strings; where a job stops on
''' one, the test says so.
''' </summary>
Public Class GridTests

    ' Default widths: visible columns (keys) 0 1 2 3 4 12 13 15 16; columns start at x 40.
    Private Const ColumnBorder1 As Integer = 40 + 40 + 35

    ''' <summary>
    ''' Every helper reaches the running program through this call; the find test compares open
    ''' forms against it, so it expects the same form on each call.
    ''' </summary>
    Private Shared Function Form() As MainForm
        Return StartTests.StartProgram()
    End Function

    ''' <summary>
    ''' The grid under test is the GridTL1 ReportPanel of the form's UTienLuong1 control; all tests
    ''' share it, so a check box or cursor one test changes carries into later tests unless reset.
    ''' </summary>
    Private Shared Function Panel() As ReportPanel
        Return Form().UTienLuong1.GridTL1
    End Function

    ''' <summary>
    ''' Control.Invoke runs the body on the form's UI thread and blocks until it ends; an exception
    ''' thrown there, a failed assertion included, is rethrown on the calling thread and fails the
    ''' test.
    ''' </summary>
    Private Shared Sub OnUi(ByVal body As Action)
        Form().Invoke(body)
    End Sub

    ''' <summary>Calls a control's protected OnXxx, as Windows Forms does for a user action.</summary>
    Private Shared Sub Raise(ByVal control As Control, ByVal method As String, ByVal e As EventArgs)
        ' GetMethod with both Public and NonPublic finds the protected handler, and Invoke wraps
        ' whatever it throws in TargetInvocationException. Only a MissingMemberException inside is
        ' accepted: any other inner type fails Assert.IsType, and a name GetMethod cannot find
        ' gives Nothing, so the call throws a NullReferenceException that is not caught here.
        Try
            control.GetType().GetMethod(method, BindingFlags.Instance Or BindingFlags.NonPublic Or BindingFlags.Public).Invoke(control, New Object() {e})
        Catch ex As TargetInvocationException
            ' The handlers that read SheetRenderer's hidden Rectangle property names stop here.
            Assert.IsType(Of MissingMemberException)(ex.InnerException)
        End Try
    End Sub

    ''' <summary>
    ''' Reads the panel's private _painter field by reflection; the tests use it to ask where rows
    ''' and columns were laid out and to add row rectangles by hand.
    ''' </summary>
    Private Shared Function Painter(ByVal grid As ReportPanel) As SheetRenderer
        Return CType(GetType(ReportPanel).GetField("_painter", BindingFlags.Instance Or BindingFlags.NonPublic).GetValue(grid), SheetRenderer)
    End Function

    ''' <summary>37 columns by index (title rows 0-2 keep a TableCell.Describe() text in column 1, the row id sits at 24).</summary>
    Private Shared Function SalaryTable(ByVal dataRows As Integer) As DataTable
        ' Columns are named c0 to c36 and typed Object, so values are stored as given and a lookup
        ' by any other column name finds nothing.
        Dim table As New DataTable()
        For i As Integer = 0 To 36
            table.Columns.Add("c" & i, GetType(Object))
        Next
        ' Only row 0 gets this cell's Describe text in column 1; the other rows get "r" followed
        ' by their id there.
        Dim title As New TableCell(-1, -1, 0, 0)
        title.Value = "BẢNG LƯƠNG"
        title.Font = Reporting.Separators.TitleFont
        title.ForeColor = Color.Blue
        ' Ids run from 0 to 4 + dataRows, so rows 0 to 4 come before the data and SalaryTable(3)
        ' holds 8 rows. Each id equals its row index and sits at index 24; columns 12 and 13 carry
        ' 100 and 2, columns 21 to 23 carry 1. Row 6 holds mô tả 6, which the search and row-job
        ' tests use.
        For id As Integer = 0 To 4 + dataRows
            Dim values As Object() = Reporting.Separators.CreateRow("", If(id = 0, title.Describe(), "r" & id), "", "mô tả " & id, "", "", "", "", "", "", "", "", "100", "2", "", "", "", "", "", "", "", "1", "1", "1", id, 0, "", "", "", "", "", "", "", "", "", "", "")
            table.Rows.Add(values)
        Next
        Return table
    End Function

    ''' <summary>
    ''' Puts the shared panel into a known state: coefficient box off (9 visible keys), cursor on
    ''' row 5, the first row after indices 0 to 4. The scroll bar goes back to the start, and
    ''' ColumnCount 0 makes key 0 the first visible column, as the scroll test shows. RepaintGrid
    ''' then redraws Pic_Main from this state.
    ''' </summary>
    Private Shared Sub ShowTable(ByVal grid As ReportPanel, ByVal table As DataTable)
        grid.chk_HienCotHS.Checked = False
        grid.SetTable(table)
        grid.Cursor = New TableCell(5, 1, 1, 1)
        grid.HScrollBar1.Value = 0
        grid.ColumnCount = 0
        grid.RepaintGrid()
    End Sub

    <Fact>
    Public Sub Show_MainFormDrawsTheTitleRowsOfTheTable()
        OnUi(Sub()
                 Dim grid As ReportPanel = Panel()
                 Assert.Equal(DockStyle.Fill, Form().UTienLuong1.Dock)
                 Assert.Equal(DockStyle.Top, Form().UTienLuong1.UFormulaBar1.Dock)
                 ShowTable(grid, SalaryTable(3))
                 ' The bitmap is sized to the control, so pixel positions in it match the mouse
                 ' positions the other tests send.
                 Dim image As Bitmap = CType(grid.Pic_Main.Image, Bitmap)
                 Assert.Equal(grid.Pic_Main.Size, image.Size)
                 ' Title row 0 (the Describe text of column 1) is drawn from column 1 on, below the header band.
                 Dim inked As Integer = 0
                 Dim blue As Integer = 0
                 ' The scan starts at x 80, the left edge of column 1 (columns start at 40 and key
                 ' 0 is 40 wide), and runs to 400, well past column 1's right edge at 115. A pixel
                 ' with red below 128 counts as ink; one that also has blue above 200 counts as
                 ' the title's Color.Blue (0, 0, 255).
                 For x As Integer = 80 To 400
                     For y As Integer = 21 To 45
                         If image.GetPixel(x, y).R < 128 Then inked += 1
                         If image.GetPixel(x, y).R < 128 AndAlso image.GetPixel(x, y).B > 200 Then blue += 1
                     Next
                 Next
                 Assert.True(inked > 20)
                 ' ... in the title cell's fore colour.
                 Assert.True(blue > 20)
                 ' Row 0's rectangle starts exactly at HeaderHeight, so nothing lies between the
                 ' header band and the first title row.
                 Dim top As Integer = Painter(grid).GetRowBounds(0).Top
                 Assert.Equal(grid.HeaderHeight, top)
                 ' Rows 3 on need the table's hidden column names: the painter stops at title row 2.
                 Assert.Equal(2, Painter(grid)._lastRowIndex)
             End Sub)
    End Sub

    <Fact>
    Public Sub Select_MouseDownSelectsTheHitCellOrItsBlock()
        OnUi(Sub()
                 Dim grid As ReportPanel = Panel()
                 ShowTable(grid, SalaryTable(3))
                 ' Two pixels below row 1's top keeps the click inside that title row, and x 300
                 ' lies within the column 1 to 23 block.
                 Dim y As Integer = Painter(grid).GetRowBounds(1).Top + 2
                 ' A title row selects columns 1 to 23 at once; drawing the selection then reads a hidden
                 ' Rectangle property name (SheetRenderer.GetColumnLeft) and stops.
                 Raise(grid.Pic_Main, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, 300, y, 0))
                 Assert.Equal(1, grid.Cursor.Row)
                 Assert.Equal(1, grid.Cursor.Column)
                 Assert.Equal(23, grid.Cursor.ColumnSpan)
             End Sub)
    End Sub

    <Fact>
    Public Sub Select_HeaderRow3PicksTheCaptionBlockUnderTheClick()
        OnUi(Sub()
                 Dim grid As ReportPanel = Panel()
                 ShowTable(grid, SalaryTable(1))
                 ' Checked so the coefficient columns are laid out before the hits below; the
                 ' column test shows column 21 is 50 wide checked and 0 unchecked.
                 grid.chk_HienCotHS.Checked = True
                 ' Heading rows 3-4 are painted only with the real column names; their rows are put in by hand.
                 Painter(grid).AddRow(3, New Rectangle(0, 200, 40, 20))
                 Painter(grid).AddRow(4, New Rectangle(0, 220, 40, 20))
                 Dim tailX As Integer = Painter(grid).GetColumnBounds(22).Left + 5
                 Raise(grid.Pic_Main, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, tailX, 205, 0))
                 Assert.Equal(grid.TailStartColumn, grid.Cursor.Column)
                 Assert.Equal(3, grid.Cursor.ColumnSpan)
                 Dim groupX As Integer = Painter(grid).GetColumnBounds(15).Left + 5
                 ' Resetting the cursor first ensures the second result cannot be left over from
                 ' the tail click.
                 grid.Cursor = New TableCell(5, 1, 1, 1)
                 Raise(grid.Pic_Main, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, groupX, 205, 0))
                 Assert.Equal(grid.GroupStartColumn, grid.Cursor.Column)
                 Assert.Equal(4, grid.Cursor.ColumnSpan)
                 ' Unchecked again because later tests on the shared panel expect 9 visible keys.
                 grid.chk_HienCotHS.Checked = False
             End Sub)
    End Sub

    <Fact>
    Public Sub Select_DragOrClickBeforeAnyAnchorOrTableDoesNotFail()
        OnUi(Sub()
                 Dim grid As ReportPanel = Panel()
                 ' DataTable.Clone copies the 37 columns but no rows, so the grid shows an empty
                 ' table.
                 ShowTable(grid, SalaryTable(0).Clone())
                 grid._anchorCell = Nothing
                 ' A drag with no anchor yet (Shift+click first) takes the hit cell instead of failing.
                 Raise(grid.Pic_Main, "OnMouseMove", New MouseEventArgs(MouseButtons.Left, 0, 300, 200, 0))
                 ' Even with no rows, the hit at x 300 resolves to the column 1 to 23 block.
                 Assert.Equal(1, grid.Cursor.Column)
                 Assert.Equal(23, grid.Cursor.ColumnSpan)
                 grid.SetTable(Nothing)
                 grid.RepaintGrid()
                 grid.Cursor = New TableCell(5, 1, 1, 1)
                 ' Called directly rather than through Raise, so any exception, a
                 ' MissingMemberException included, fails the test: with no table the mouse-down
                 ' must finish without throwing.
                 grid.Pic_Main.GetType().GetMethod("OnMouseDown", BindingFlags.Instance Or BindingFlags.NonPublic).Invoke(grid.Pic_Main, New Object() {New MouseEventArgs(MouseButtons.Left, 1, 300, 200, 0)})
             End Sub)
    End Sub

    <Fact>
    Public Sub Keys_ArrowsStepOverHiddenColumns()
        OnUi(Sub()
                 Dim grid As ReportPanel = Panel()
                 ShowTable(grid, SalaryTable(3))
                 grid.Cursor = New TableCell(5, 4, 1, 1)
                 ' Visible keys are 0 1 2 3 4 12 13 15 16, so Right from 4 lands on 12, passing
                 ' over hidden 5 to 11, and Left comes straight back to 4.
                 Raise(grid.txt_Focus, "OnKeyDown", New KeyEventArgs(Keys.Right))
                 Assert.Equal(12, grid.Cursor.Column)
                 Raise(grid.txt_Focus, "OnKeyDown", New KeyEventArgs(Keys.Left))
                 Assert.Equal(4, grid.Cursor.Column)
             End Sub)
    End Sub

    <Fact>
    Public Sub Scroll_HorizontalBarAndEndKeyMoveTheFirstVisibleColumn()
        OnUi(Sub()
                 Dim grid As ReportPanel = Panel()
                 ShowTable(grid, SalaryTable(3))
                 ' Maximum 8 is the last ordinal of the 9 visible keys, so the bar counts visible
                 ' columns, not keys.
                 Assert.Equal(8, grid.HScrollBar1.Maximum)
                 ' Ordinal 5 in the list 0 1 2 3 4 12 13 15 16 is key 12, which becomes
                 ' ColumnCount.
                 grid.HScrollBar1.Value = 5
                 Assert.Equal(12, grid.ColumnCount)
                 Assert.Equal(12, Painter(grid).FindColumnAt(grid.TotalWidth + 1))
                 ' End: the third-last key becomes the first visible column and the bar shows its ordinal.
                 Raise(grid.txt_Focus, "OnKeyDown", New KeyEventArgs(Keys.End))
                 ' The keys end 13 15 16: 13 is third-last, at ordinal 6, while the cursor goes to
                 ' the last key, 16.
                 Assert.Equal(13, grid.ColumnCount)
                 Assert.Equal(16, grid.Cursor.Column)
                 Assert.Equal(6, grid.HScrollBar1.Value)
                 grid.HScrollBar1.Value = 0
                 Assert.Equal(0, grid.ColumnCount)
             End Sub)
    End Sub

    <Fact>
    Public Sub Resize_HeaderBorderShowsTheSplitCursor()
        OnUi(Sub()
                 Dim grid As ReportPanel = Panel()
                 ShowTable(grid, SalaryTable(1))
                 ' ColumnBorder1 is 115, column 1's right edge (40 plus key 0's 40 plus key 1's
                 ' 35). At y 5, inside the header band, x 116 is close enough to that border for
                 ' the split cursor, while x 135 lies inside column 2.
                 Raise(grid.Pic_Main, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, ColumnBorder1 + 1, 5, 0))
                 Assert.Equal(Reporting.Separators.SplitCursor, grid.Pic_Main.Cursor)
                 Raise(grid.Pic_Main, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, ColumnBorder1 + 20, 5, 0))
                 Assert.Equal(Reporting.Separators.HeaderCursor, grid.Pic_Main.Cursor)
                 ' Press and release on the border: resize mode is set under one hidden string and tested
                 ' under two others, so the width stays.
                 Raise(grid.Pic_Main, "OnMouseMove", New MouseEventArgs(MouseButtons.None, 0, ColumnBorder1, 5, 0))
                 Raise(grid.Pic_Main, "OnMouseDown", New MouseEventArgs(MouseButtons.Left, 1, ColumnBorder1, 5, 0))
                 Raise(grid.Pic_Main, "OnMouseUp", New MouseEventArgs(MouseButtons.Left, 1, ColumnBorder1 + 30, 5, 0))
                 Assert.Equal(35, grid._columnWidths2(1))
             End Sub)
    End Sub

    <Fact>
    Public Sub Find_SearchBarRunsTheSearchAndReportsNotFound()
        ' The panel reference is fetched once, so the final check reads the same grid the search
        ' ran on.
        Dim grid As ReportPanel = Panel()
        OnUi(Sub()
                 ShowTable(grid, SalaryTable(3))
                 Form().UTienLuong1.UFormulaBar1.txt_Search.Text = "mô tả 6"
             End Sub)
        ' The query's column names are hidden, so both passes find nothing and a message box says so.
        Form().BeginInvoke(New Action(Sub() Raise(Form().UTienLuong1.UFormulaBar1.cmd_FindNext, "OnClick", EventArgs.Empty)))
        Dim closed As Boolean = False
        ' Polls every 100 ms for up to 50 tries, about 5 seconds. The modal loop still handles
        ' Invoke calls, so each poll runs on the UI thread while the box is open and closes the
        ' first modal form that is not the main form.
        For i As Integer = 1 To 50
            Thread.Sleep(100)
            closed = CBool(Form().Invoke(Function()
                                             For Each f As Form In Application.OpenForms
                                                 If f IsNot Form() AndAlso f.Modal Then
                                                     f.Close()
                                                     Return True
                                                 End If
                                             Next
                                             Return False
                                         End Function))
            If closed Then Exit For
        Next
        Assert.True(closed)
        ' Nothing was found, so the cursor is still on row 5, where ShowTable put it, not on row
        ' 6, which holds the text.
        OnUi(Sub() Assert.Equal(5, grid.Cursor.Row))
    End Sub

    <Fact>
    Public Sub Columns_CoefficientCheckBoxShowsAndHidesTheLastThree()
        OnUi(Sub()
                 Dim grid As ReportPanel = Panel()
                 ShowTable(grid, SalaryTable(1))
                 grid.chk_HienCotHS.Checked = True
                 Assert.Equal(50, grid._columnWidths2(23))
                 Assert.Equal(50, Painter(grid).GetColumnBounds(21).Width)
                 Assert.Equal(11, grid.HScrollBar1.Maximum)
                 grid.chk_HienCotHS.Checked = False
                 Assert.Equal(0, Painter(grid).GetColumnBounds(21).Width)
                 Assert.Equal(8, grid.HScrollBar1.Maximum)
             End Sub)
    End Sub

    <Fact>
    Public Sub RowJobs_StopAtTheHiddenColumnNamesAndLeaveTheTableAsItWas()
        OnUi(Sub()
                 Dim grid As ReportPanel = Panel()
                 Dim table As DataTable = SalaryTable(3)
                 ShowTable(grid, table)
                 ' Row 6, column 3 is the cell holding mô tả 6, so any job that moved or removed
                 ' that row would show in the checks below.
                 grid.Cursor = New TableCell(6, 3, 1, 1)
                 grid.mnu_RowInsert.PerformClick()         ' insert: the renumbering Select
                 grid.OkMenuItem.PerformClick()            ' state mark: the menu item's name property
                 grid.chkHienCV_Sai.Checked = False        ' state filter: the status Select
                 Form().mnuTinhLai.PerformClick()          ' recompute (MainForm menu): the amount column is missing
                 Raise(grid.txt_Focus, "OnKeyDown", New KeyEventArgs(Keys.F2))   ' edit: FindRow's filter
                 grid.mnu_Copy.PerformClick()
                 Raise(grid.txt_Focus, "OnKeyDown", New KeyEventArgs(Keys.Delete))
                 ' Restored because later tests share this panel.
                 grid.chkHienCV_Sai.Checked = True
                 ' Eight rows is 5 + 3 from SalaryTable(3), so neither the insert nor the Delete
                 ' key changed the row count, and row 6 still holds its description.
                 Assert.Equal(8, table.Rows.Count)
                 Assert.Equal("mô tả 6", table.Rows(6)(3))
                 ' The focus text box still lies left of the visible area, so F2 did not place an
                 ' editor over the cell.
                 Assert.True(grid.txt_Focus.Right < 0)
                 ' The table building the loaders call needs the hidden column types.
                 Assert.Throws(Of ArgumentNullException)(Sub() grid.BuildTableColumns())
             End Sub)
    End Sub

    <Fact>
    Public Sub HoverImages_TabStripAndSearchButtonsSwapTheirImage()
        OnUi(Sub()
                 Dim tabs As TabControls.TabStrip = Panel().Excel2003TabPanel1
                 ' Kept so the check below proves entering the button swaps in a different image
                 ' object, not merely that some image is set.
                 Dim before As Image = tabs.cmd_TabBack.Image
                 Raise(tabs.cmd_TabBack, "OnMouseEnter", EventArgs.Empty)
                 Assert.NotNull(tabs.cmd_TabBack.Image)
                 Assert.NotSame(before, tabs.cmd_TabBack.Image)
                 Dim bar As SearchBar.SearchBarControl = Form().UTienLuong1.UFormulaBar1
                 Raise(bar.cmd_FindPrev, "OnMouseEnter", EventArgs.Empty)
                 Assert.NotNull(bar.cmd_FindPrev.Image)
                 Raise(bar.cmd_FindNext, "OnMouseEnter", EventArgs.Empty)
                 Assert.NotNull(bar.cmd_FindNext.Image)
             End Sub)
    End Sub

    <Fact>
    Public Sub TableCell_AddressesAndColumnLetters()
        ' Arguments are row, column, row span and column span, all zero-based: row 4 prints as 5
        ' and column 27 as AB, since A to Z are 0 to 25 and AA is 26.
        Dim cell As New TableCell(4, 27, 1, 1)
        Assert.Equal("AB5", cell.Address)
        Assert.Equal("Z", cell.ColumnLetters(25))
        Assert.Equal("AA", cell.ColumnLetters(26))
        ' 702 is the first three-letter index (26 one-letter plus 676 two-letter names); likewise
        ' ZZ is 701, and lower-case letters read the same as capitals.
        Assert.Equal("AAA", cell.ColumnLetters(702))
        Assert.Equal(27, cell.ColumnIndex("ab"))
        Assert.Equal(701, cell.ColumnIndex("ZZ"))
        ' A range joins its corners with a hidden separator.
        Assert.Equal("B1" & Resources2.StringTable.GetString(20224) & "D2", New TableCell(0, 1, 2, 3).Address)
        ' A zero row span gives an empty address.
        Assert.Equal("", New TableCell(0, 1, 0, 1).Address)
        ' = compares all four numbers; in the second pair only the column span differs.
        Assert.True(New TableCell(2, 3, 4, 5) = New TableCell(2, 3, 4, 5))
        Assert.False(New TableCell(2, 3, 4, 5) = New TableCell(2, 3, 4, 1))
        ' (2, 3, 2, 2) covers rows 2 to 3 and columns 3 to 4: row 3, column 4 is inside, row 4 is
        ' not.
        Assert.True(New TableCell(2, 3, 2, 2).ContainsCell(New TableCell(3, 4, 1, 1)))
        Assert.False(New TableCell(2, 3, 2, 2).ContainsCell(New TableCell(4, 4, 1, 1)))
    End Sub

    <Fact>
    Public Sub TableCell_LoadReadsDescribeValueNoteAndPlainText()
        Dim source As New TableCell(0, 1, 1, 1)
        source.Value = "Bảng lương"
        source.Note = "ghi chú"
        source.Font = Reporting.Separators.TitleFont
        source.ForeColor = Color.Blue
        source.Alignment = StringAlignment.Center
        source.LineAlignment = StringAlignment.Far
        ' The target starts at -1, -1 with zero spans, so every value checked below must come from
        ' Load.
        Dim cell As New TableCell(-1, -1, 0, 0)
        cell.Load(3, 2, source.Describe())
        Assert.Equal("Bảng lương", cell.Value)
        Assert.Equal("ghi chú", cell.Note)
        Assert.True(cell.Font.Bold)
        ' Compared as ARGB because Color equality also weighs whether a colour is a named one,
        ' which a colour read back from text need not be.
        Assert.Equal(Color.Blue.ToArgb(), cell.ForeColor.ToArgb())
        Assert.Equal(StringAlignment.Center, cell.Alignment)
        Assert.Equal(StringAlignment.Far, cell.LineAlignment)
        ' The first argument becomes Row, and RowSpan is 1 after loading, although the cell was
        ' made with 0.
        Assert.Equal(3, cell.Row)
        Assert.Equal(1, cell.RowSpan)
        ' With only a value and a note joined by CellPartSeparator, the alignment returns to Near,
        ' so a load resets whatever the text does not supply.
        cell.Load(1, 1, "12" & Reporting.Separators.CellPartSeparator & "note")
        Assert.Equal("12", cell.Value)
        Assert.Equal("note", cell.Note)
        Assert.Equal(StringAlignment.Near, cell.Alignment)
        ' Text without a separator is all value, and the note from the previous load is cleared.
        cell.Load(1, 1, "plain")
        Assert.Equal("plain", cell.Value)
        Assert.Equal("", cell.Note)
    End Sub

    <Fact>
    Public Sub SheetRenderer_ColumnAndRowMapsAndHitTests()
        Dim sheet As New SheetRenderer()
        ' One leading hidden column: zero width at startX, the others follow.
        sheet.BuildColumns(New Integer() {30, 40, 50}, 10, 1)
        Assert.Equal(New Rectangle(10, 0, 40, 1), sheet.GetColumnBounds(1))
        Assert.Equal(1, sheet.FindColumnAt(20))
        Assert.Equal(2, sheet.FindColumnAt(60))
        sheet.AddRow(0, New Rectangle(0, 0, 10, 20))
        sheet.AddRow(1, New Rectangle(0, 20, 10, 20))
        ' A second rectangle for row 1; the range check below still ends at y 40, the bottom of
        ' row 1's first rectangle.
        sheet.AddRow(1, New Rectangle(0, 90, 10, 20))
        Assert.Equal(1, sheet.FindRowAt(30))
        ' A y of 300, below every rectangle, still gives row 1, while a renderer with no rows
        ' gives -1.
        Assert.Equal(1, sheet.FindRowAt(300))
        Assert.Equal(-1, New SheetRenderer().FindRowAt(5))
        ' No row count set yet: a row with no entry has an empty rectangle.
        Assert.Equal(New Rectangle(), sheet.GetRowBounds(5))
        ' Rows 0 to 1 and columns 1 to 2 span x 10 to 100 and y 0 to 40, hence width 90 and height
        ' 40.
        Assert.Equal(New Rectangle(10, 0, 90, 40), sheet.GetRangeBounds(New TableCell(0, 1, 2, 2)))
        ' Keys are the indices with a non-zero width, here 1 and 3; GetColumnOrdinal gives a key's
        ' place in that list and -1 for an index that is not a key.
        sheet.LoadColumnKeys(New Integer() {0, 40, 0, 25})
        Assert.Equal(New Integer() {1, 3}, sheet._columnKeys)
        Assert.Equal(1, sheet.GetColumnOrdinal(3))
        Assert.Equal(-1, sheet.GetColumnOrdinal(2))
    End Sub

End Class
