<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' Every test shows a real form and several move the system cursor, so test parallelization is
''' turned off for the assembly.
''' </summary>
Public Class ListTests

    ''' <summary>
    ''' Moves the real cursor to the same client point before raising the handler, so the list sees
    ''' one position whether it reads the event arguments or the cursor.
    ''' </summary>
    Private Shared Sub PointAt(ByVal lb As Control.MCListBox, ByVal x As Integer, ByVal y As Integer, ByVal handler As String)
        Cursor.Position = lb.PointToScreen(New Point(x, y))
        Raise(lb, handler, New MouseEventArgs(MouseButtons.Left, 1, x, y, 0))
    End Sub
    ''' <summary>
    ''' Sends the key through ProcessCmdKey with an empty message; the Boolean returned says whether
    ''' the key was handled.
    ''' </summary>
    Private Shared Function Key(ByVal lb As Control.MCListBox, ByVal k As Keys) As Boolean
        Return Raise(lb, "ProcessCmdKey", New Message, k)
    End Function
    ''' <summary>
    ''' Runs the message loop for ms milliseconds, so work queued to the UI thread, such as
    ''' scrolling repeated while a button is held, happens before the next step.
    ''' </summary>
    Private Shared Sub Pump(ByVal ms As Integer)
        Dim until As Date = Now.AddMilliseconds(ms)
        While Now < until
            Application.DoEvents()
        End While
    End Sub

    <Fact()> Public Sub ClickSelectsTheRowUnderThePointer()
        Dim lb = Show({"A", "B", "C"})
        Dim changes As New List(Of String)
        AddHandler lb.SelectedIndexChanged, Sub() changes.Add("index")
        AddHandler lb.SelectedValueChanged, Sub() changes.Add("value")
        ' Aims at the middle of the second row, taking rows to start 2 pixels down; with
        ' ItemHeight 13 this is 2 + 13 + 6 = 21.
        PointAt(lb, 20, 2 + lb.ItemHeight + lb.ItemHeight \ 2, "OnMouseDown")
        Assert.Equal(1, lb.SelectedIndex)
        Assert.Equal({"index", "value"}, changes)
        Assert.Equal("B", lb.SelectedText)
        Assert.Equal("vB", lb.SelectedValue)
        Assert.Equal("B|B1|B2", lb.SelectedTextRow("|"))
        Assert.Same(lb.Items(1), lb.SelectedItem)
        lb.ClearSelected()
        Assert.Equal(-1, lb.SelectedIndex)
        Assert.Equal("", lb.SelectedText)
        ' After ClearSelected, SelectedItem is an empty item rather than Nothing.
        Assert.Equal("", lb.SelectedItem.Text)
        lb.FindForm.Dispose()
    End Sub

    <Fact()> Public Sub FocusRedrawsTheSelectedRowWithItsFocusMark()
        Dim lb = Show({"A", "B", "C"})
        Dim drawn As New List(Of DrawItemEventArgs)
        lb.DrawMode = DrawMode.OwnerDrawFixed
        AddHandler lb.DrawItem, Sub(s, e) drawn.Add(e)
        lb.SelectedIndex = 2
        drawn.Clear()
        ' Gaining focus redraws the selected row with Selected and Focus; losing focus redraws it
        ' with Selected only.
        Raise(lb, "OnGotFocus", EventArgs.Empty)
        Assert.Equal(2, drawn.Last.Index)
        Assert.Equal(DrawItemState.Selected Or DrawItemState.Focus, drawn.Last.State)
        Raise(lb, "OnLostFocus", EventArgs.Empty)
        Assert.Equal(DrawItemState.Selected, drawn.Last.State)
        lb.Items.Clear()
        lb.Items.Add(New Control.MCListBoxItem)
        drawn.Clear()
        Raise(lb, "OnGotFocus", EventArgs.Empty)
        lb.SelectedIndex = -1
        ' With one blank row and the selection cleared, every recorded draw has index -1.
        Assert.Equal({-1}, drawn.Select(Function(d) d.Index))
        lb.FindForm.Dispose()
    End Sub

    <Fact()> Public Sub KeysMoveTheSelectionAndScrollItIntoView()
        Dim lb = Show(Enumerable.Range(0, 40).Select(Function(i) CStr(i)).ToArray())
        ' Whole rows inside a 2-pixel inset on each side; a height of 95 with ItemHeight 13 gives
        ' 91 \ 13 = 7.
        Dim rows As Integer = (lb.Height - 4) \ lb.ItemHeight
        Key(lb, Keys.Down)
        Assert.Equal(0, lb.SelectedIndex)
        Key(lb, Keys.Up)
        Assert.Equal(0, lb.SelectedIndex)
        Key(lb, Keys.PageDown)
        ' PageDown from row 0 moves to the last fully visible row without scrolling, so _SValue
        ' stays 0.
        Assert.Equal(rows - 1, lb.SelectedIndex)
        Assert.Equal(0, lb._SValue)
        Key(lb, Keys.End)
        Assert.Equal(39, lb.SelectedIndex)
        ' End selects row 39 and scrolls just enough to show it last; with 7 rows _SValue becomes
        ' 40 - 7 = 33.
        Assert.Equal(40 - rows, lb._SValue)
        Key(lb, Keys.Home)
        Assert.Equal(0, lb.SelectedIndex)
        Assert.Equal(0, lb._SValue)
        Dim saved As Boolean = False
        ' A key the list does not use must still reach the form's menu shortcut, and ProcessCmdKey
        ' then reports it handled.
        lb.FindForm.Menu = New MainMenu({New MenuItem("Save", Sub() saved = True, Shortcut.CtrlS)})
        Assert.True(Key(lb, Keys.Control Or Keys.S))
        Assert.True(saved)
        lb.FindForm.Dispose()
    End Sub

    <Fact()> Public Sub LetterSelectsTheNextMatchingRowAndWraps()
        Dim lb = Show({"Apple", "Banana", "avocado", "Cherry", "Apricot"})
        ' Each A press searches after the current row, ignoring case, as FindNext does: Apple,
        ' avocado, Apricot, then a wrap back to Apple.
        For Each expected As Integer In {0, 2, 4, 0}
            Raise(lb, "OnKeyDown", New KeyEventArgs(Keys.A))
            Assert.Equal(expected, lb.SelectedIndex)
        Next
        ' No row starts with Z, so the selection stays on row 0.
        Raise(lb, "OnKeyDown", New KeyEventArgs(Keys.Z))
        Assert.Equal(0, lb.SelectedIndex)
        lb.FindForm.Dispose()
    End Sub

    <Fact()> Public Sub ArrowAndTrackScrollTheList()
        Dim lb = Show(Enumerable.Range(0, 40).Select(Function(i) CStr(i)).ToArray())
        Dim rows As Integer = (lb.Height - 4) \ lb.ItemHeight
        Dim threads As New HashSet(Of Integer)
        lb.DrawMode = DrawMode.OwnerDrawFixed
        AddHandler lb.DrawItem, Sub() threads.Add(Threading.Thread.CurrentThread.ManagedThreadId)
        ' Holding the down arrow at the bottom right for half a second must scroll at least one
        ' row and at most a page.
        PointAt(lb, lb.Width - 10, lb.Height - 10, "OnMouseDown")
        Pump(500)
        PointAt(lb, lb.Width - 10, lb.Height - 10, "OnMouseUp")
        Pump(200)
        Dim afterArrow As Integer = lb._SValue
        Assert.InRange(afterArrow, 1, rows)
        ' A click 25 pixels above the bottom, on the track, must page down by at least rows - 1.
        PointAt(lb, lb.Width - 10, lb.Height - 25, "OnMouseDown")
        Pump(200)
        PointAt(lb, lb.Width - 10, lb.Height - 25, "OnMouseUp")
        Pump(200)
        Assert.True(lb._SValue >= afterArrow + rows - 1)
        ' Every DrawItem during held scrolling runs on the test's own thread.
        Assert.Equal({Threading.Thread.CurrentThread.ManagedThreadId}, threads)
        lb.FindForm.Dispose()
    End Sub

    <Fact()> Public Sub PagingUpByLessThanAPageDrawsOnlyRowsThatExist()
        Dim lb = Show({"A"})
        Dim rows As Integer = (lb.Height - 4) \ lb.ItemHeight
        lb.Items.Clear()
        ' Adds rows + 2 blank items, so End leaves _SValue at 2 and a page up from there is
        ' shorter than a full page.
        For i As Integer = 0 To rows + 1
            lb.Items.Add(New Control.MCListBoxItem)
        Next
        Dim drawn As New List(Of Integer)
        lb.DrawMode = DrawMode.OwnerDrawFixed
        AddHandler lb.DrawItem, Sub(s, e) drawn.Add(e.Index)
        Pump(100)
        Key(lb, Keys.End)
        ' A click on the track near the top pages up; the scroll must stop at 0, and no draw may
        ' ask for a row beyond rows + 1, the last one.
        PointAt(lb, lb.Width - 10, 22, "OnMouseDown")
        Pump(200)
        PointAt(lb, lb.Width - 10, 22, "OnMouseUp")
        Pump(100)
        Assert.Equal(0, lb._SValue)
        Assert.InRange(drawn.Max, 0, rows + 1)
        lb.FindForm.Dispose()
    End Sub

    <Fact()> Public Sub DraggingTheThumbScrollsTheList()
        Dim lb = Show(Enumerable.Range(0, 40).Select(Function(i) CStr(i)).ToArray())
        ' Dragging the thumb 30 pixels down over 40 rows must put _SValue between 10 and 25;
        ' dragging it back returns it to 0.
        PointAt(lb, lb.Width - 10, 22, "OnMouseDown")
        PointAt(lb, lb.Width - 10, 52, "OnMouseMove")
        PointAt(lb, lb.Width - 10, 52, "OnMouseUp")
        Assert.InRange(lb._SValue, 10, 25)
        PointAt(lb, lb.Width - 10, 52, "OnMouseDown")
        PointAt(lb, lb.Width - 10, 22, "OnMouseMove")
        PointAt(lb, lb.Width - 10, 22, "OnMouseUp")
        Assert.Equal(0, lb._SValue)
        lb.FindForm.Dispose()
    End Sub

    <Fact()> Public Sub AFullRepaintShowsTheScrolledRowsFromTheTop()
        Dim lb = Show(Enumerable.Range(0, 40).Select(Function(i) CStr(i)).ToArray())
        lb.DrawMode = DrawMode.OwnerDrawFixed
        ' Fills each row with a red level of index + 100, so a pixel read later names the row
        ' drawn there; indexes 0 to 39 keep it within 100 to 139.
        AddHandler lb.DrawItem, Sub(s, e) e.Graphics.FillRectangle(New SolidBrush(Color.FromArgb(e.Index + 100, 0, 0)), e.Bounds)
        Key(lb, Keys.End)
        Dim bmp As New Bitmap(lb.Width, lb.Height)
        Raise(lb, "OnPaint", New PaintEventArgs(Graphics.FromImage(bmp), lb.ClientRectangle))
        ' After End, a full paint must draw the first scrolled row, _SValue, at the top.
        Assert.Equal(lb._SValue + 100, CInt(bmp.GetPixel(10, 5).R))
        lb.FindForm.Dispose()
    End Sub

    <Fact()> Public Sub OwnerDrawHandsRowsAndHeightsToTheHost()
        Dim lb = Show({"A", "B", "C"})
        Dim drawn As New List(Of Integer)
        Dim measured As New List(Of Integer)
        AddHandler lb.DrawItem, Sub(s, e) drawn.Add(e.Index)
        AddHandler lb.MeasureItem, Sub(s, e)
                                       measured.Add(e.Index)
                                       e.ItemHeight = 20
                                   End Sub
        ' In the default mode neither event fires; OwnerDrawFixed raises DrawItem once per row
        ' without measuring, and OwnerDrawVariable asks MeasureItem for each row.
        lb.Refresh()
        Assert.Empty(drawn)
        Assert.Empty(measured)
        lb.DrawMode = DrawMode.OwnerDrawFixed
        lb.Refresh()
        Assert.Equal({0, 1, 2}, drawn)
        Assert.Empty(measured)
        lb.DrawMode = DrawMode.OwnerDrawVariable
        lb.Refresh()
        Assert.Equal({0, 1, 2}, measured)
        lb.FindForm.Dispose()
    End Sub

    <Fact()> Public Sub AddAndClearRepaintTheList()
        Dim lb = Show({"A"})
        Dim invalidated As Integer = 0
        ' Insert and clear raise the collection's Changed event, and the test expects the list to
        ' invalidate itself each time.
        AddHandler lb.Invalidated, Sub() invalidated += 1
        lb.Items.Add(New Control.MCListBoxItem)
        Assert.Equal(2, lb.Items.Count)
        Assert.True(invalidated > 0)
        invalidated = 0
        lb.Items.Clear()
        Assert.Equal(0, lb.Items.Count)
        Assert.True(invalidated > 0)
        lb.FindForm.Dispose()
    End Sub

    <Fact()> Public Sub ColumnWidthsArePaddedOrCutToOneLessThanColumns()
        Dim lb = Show({"A"})
        ' Widths are kept for Columns - 1 columns: a short array is padded with 50, a long one is
        ' cut, and Columns 0 is raised to 1 with no widths.
        lb.Columns = 4
        lb.ColumnWidths = {80}
        Assert.Equal({80, 50, 50}, lb.ColumnWidths)
        lb.ColumnWidths = {1, 2, 3, 4, 5}
        Assert.Equal({1, 2, 3}, lb.ColumnWidths)
        lb.Columns = 0
        Assert.Equal(1, lb.Columns)
        Assert.Empty(lb.ColumnWidths)
        lb.FindForm.Dispose()
    End Sub

    <Fact()> Public Sub BorderAndFontSnapTheHeightToWholeRows()
        Dim lb = Show({"A"})
        lb.BorderStyle = BorderStyle.None
        ' The height snaps to whole rows, exactly with no border and plus 2 pixels with a single
        ' border; a new font also sets ItemHeight to the font height.
        Assert.Equal(0, lb.Height Mod lb.ItemHeight)
        lb.BorderStyle = BorderStyle.FixedSingle
        Assert.Equal(0, (lb.Height - 2) Mod lb.ItemHeight)
        lb.Font = New Font(FontFamily.GenericSansSerif, 20)
        Assert.Equal(lb.Font.Height, lb.ItemHeight)
        Assert.Equal(0, (lb.Height - 2) Mod lb.ItemHeight)
        lb.FindForm.Dispose()
    End Sub

End Class
