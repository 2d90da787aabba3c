Imports System.ComponentModel
Imports Microsoft.Win32

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>A milaBex driven as a person drives it, through the grid's protected input methods.</summary>
Friend Class TestGrid
    Inherits milaBex

    ''' <summary>A point inside a cell, 1-based, at zoom 100 with the default sizes (80 x 20).</summary>
    Public Shared Function CellPoint(col As Integer, row As Integer) As Point
        ' The row header is 40 wide and the column header 20 high; cells are 80 x 20, and the +5
        ' lands inside the cell's top-left corner. For example, CellPoint(3, 2) = (40 + 160 + 5,
        ' 20 + 20 + 5) = (205, 45).
        Return New Point(40 + 80 * (col - 1) + 5, 20 + 20 * (row - 1) + 5)
    End Function

    Private Shared Function Mouse(p As Point, Optional delta As Integer = 0) As MouseEventArgs
        Return New MouseEventArgs(MouseButtons.Left, 1, p.X, p.Y, delta)
    End Function

    Public Sub ClickCell(col As Integer, row As Integer)
        Dim p = CellPoint(col, row)
        ' Down, up, then click, in the order Windows raises them for a real click.
        OnMouseDown(Mouse(p))
        OnMouseUp(Mouse(p))
        OnMouseClick(Mouse(p))
    End Sub

    Public Sub DoubleClickCell(col As Integer, row As Integer)
        ClickCell(col, row)
        ' The click before the double-click makes each DoubleClickCell log one more click, as in
        ' "click, click, double" below.
        OnMouseDoubleClick(Mouse(CellPoint(col, row)))
    End Sub

    Public Sub Drag(from As Point, [to] As Point)
        OnMouseDown(Mouse(from))
        ' A single move between down and up is enough for the grid to treat it as a drag to the
        ' target point.
        OnMouseMove(Mouse([to]))
        OnMouseUp(Mouse([to]))
    End Sub

    Public Sub Press(key As Keys)
        ' Both key-down and key-up are sent; KeyPress is not, so typed characters go through Type
        ' instead.
        OnKeyDown(New KeyEventArgs(key))
        OnKeyUp(New KeyEventArgs(key))
    End Sub

    Public Sub CtrlWheel(delta As Integer)
        ' Ctrl is held by a KeyDown before the wheel event and released by a KeyUp after it, as a
        ' real Ctrl+wheel would arrive.
        OnKeyDown(New KeyEventArgs(Keys.ControlKey Or Keys.Control))
        OnMouseWheel(Mouse(Point.Empty, delta))
        OnKeyUp(New KeyEventArgs(Keys.ControlKey))
    End Sub

    ''' <summary>Types a text on the active cell: the first character opens the editor, the rest fills it.</summary>
    Public Sub Type(text As String)
        ' Only the first character goes through KeyPress, and an empty text fails on text(0).
        OnKeyPress(New KeyPressEventArgs(text(0)))
        ' The whole text then replaces the editor's contents, so the first character is not
        ' doubled. When no editor opened, as on a locked cell or in read-only mode, the rest is
        ' dropped.
        If EditingControl IsNot Nothing Then EditingControl.Text = text
    End Sub

    ''' <summary>A key pressed in the cell editor.</summary>
    Public Sub EditorKey(key As Keys)
        ' OnKeyDown is protected on Control, so reflection calls it on the editing control itself,
        ' as if the key reached the editor. An editor must be open.
        GetType(Control).GetMethod("OnKeyDown", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(EditingControl, {New KeyEventArgs(key)})
    End Sub

    Public Sub Hover(col As Integer, row As Integer)
        ' No button and zero clicks make this a plain hover rather than a drag.
        OnMouseMove(New MouseEventArgs(MouseButtons.None, 0, CellPoint(col, row).X, CellPoint(col, row).Y, 0))
    End Sub
End Class

Public Class EventTests

    ''' <summary>A focused grid on a shown form, beside a text box that can take the focus.</summary>
    Friend Shared Function Shown(Optional formName As String = "frmEvents") As (Form As Form, Grid As TestGrid, Other As TextBox)
        ' The form name becomes part of the registry path where saved column widths are checked.
        Dim f As New Form With {.Name = formName, .ClientSize = New Size(500, 300)}
        Dim g As New TestGrid With {.Name = "grid", .Location = Point.Empty, .Size = New Size(450, 200)}
        Dim other As New TextBox With {.Location = New Point(0, 250)}
        f.Controls.Add(g)
        f.Controls.Add(other)
        ' Four columns and six rows are the bounds that Ctrl+A is expected to select below.
        g.MaxCols = 4
        g.MaxRows = 6
        f.Show()
        g.Focus()
        ' The form is shown and focused, then messages are pumped, so the focus has settled before
        ' any test checks g.Focused.
        Application.DoEvents()
        Return (f, g, other)
    End Function

    <Fact>
    Public Sub ActionsCopyCutAndPasteThroughTheClipboard()
        Dim g = GridTests.NewGrid()
        g.SetText(1, 1, "a")
        g.SetText(2, 1, "b")
        ' Col2 and Row2 end the block at column 2 of row 1, so the copy holds "a" and "b"
        ' separated by a tab.
        g.Col2 = 2
        g.Row2 = 1
        g.Action = milaBex.GridActionConstants.SelectionCopy
        Assert.Equal("a" & vbTab & "b", Clipboard.GetText())
        g.ActiveRow = 3
        g.Action = milaBex.GridActionConstants.SelectionPaste
        Assert.Equal({"a", "b"}, {g.GetText(1, 3), g.GetText(2, 3)})
        g.ActiveRow = 1
        ' Cut puts the same text on the clipboard and then clears both source cells.
        g.Action = milaBex.GridActionConstants.SelectionCut
        Assert.Equal("a" & vbTab & "b", Clipboard.GetText())
        Assert.Equal({"", ""}, {g.GetText(1, 1), g.GetText(2, 1)})
    End Sub

    <Fact>
    Public Sub SplitPasteWritesOneRowPerLineWithAChangeEach()
        Dim g = GridTests.NewGrid()
        Dim changes As New List(Of String)
        AddHandler g.Change, Sub(s, c, r) changes.Add($"{c},{r}")
        g.Cell_Highlight = True
        ' With this setting, each line of the clipboard goes down one row from the active cell.
        ' The trailing CRLF adds no fourth row, so "keep" at row 5 survives. A Change is raised
        ' for each row written, and the clipboard is emptied afterwards.
        g.ClipboardPaste_SplitCR_MultiRow = True
        g.ActiveCol = 2
        g.ActiveRow = 2
        g.SetText(2, 5, "keep")
        Clipboard.SetText("x" & vbCrLf & "y" & vbCrLf & "z" & vbCrLf)
        g.Action = milaBex.GridActionConstants.SelectionPaste
        Assert.Equal({"x", "y", "z", "keep"}, {g.GetText(2, 2), g.GetText(2, 3), g.GetText(2, 4), g.GetText(2, 5)})
        Assert.Equal({"2,2", "2,3", "2,4"}, changes)
        Assert.Equal("", Clipboard.GetText())
    End Sub

    <Fact>
    Public Sub KeysCopyAndPasteADraggedBlock()
        Dim s = Shown()
        Dim g = s.Grid
        g.SetText(1, 1, "a")
        g.SetText(2, 2, "d")
        Dim changes As New List(Of String)
        AddHandler g.Change, Sub(sender, c, r) changes.Add($"{c},{r}")
        g.Drag(TestGrid.CellPoint(1, 1), TestGrid.CellPoint(2, 2))
        Assert.Equal({1, 2, 1, 2}, {g.SelBlockCol, g.SelBlockCol2, g.SelBlockRow, g.SelBlockRow2})
        g.DrawToBitmap(New Bitmap(450, 200), New Rectangle(0, 0, 450, 200))
        g.Press(Keys.C Or Keys.Control)
        ' Rows are joined by CRLF and columns by tabs, with empty cells giving empty fields, so
        ' the block 1,1 to 2,2 reads "a", tab, newline, tab, "d".
        Assert.Equal("a" & vbTab & vbCrLf & vbTab & "d", Clipboard.GetText())
        g.ClickCell(3, 4)
        g.Press(Keys.V Or Keys.Control)
        ' The block is pasted with its top-left at the active cell 3,4, so "d" lands at 4,5. Only
        ' one Change is raised, for the anchor cell, unlike the split paste.
        Assert.Equal({"a", "d"}, {g.GetText(3, 4), g.GetText(4, 5)})
        Assert.Equal({"3,4"}, changes)
        g.Press(Keys.Right Or Keys.Shift)
        g.Press(Keys.Down Or Keys.Shift)
        ' Shift+arrows extend the selection from the anchor 3,4 by one column and one row.
        Assert.Equal({3, 4, 4, 5}, {g.SelBlockCol, g.SelBlockCol2, g.SelBlockRow, g.SelBlockRow2})
        g.Press(Keys.A Or Keys.Control)
        Assert.Equal({1, 4, 1, 6}, {g.SelBlockCol, g.SelBlockCol2, g.SelBlockRow, g.SelBlockRow2})
        g.Press(Keys.X Or Keys.Control)
        Assert.Equal("", g.GetText(1, 1))
        s.Form.Close()
    End Sub

    <Fact>
    Public Sub CellEventsAreOneBased()
        Dim s = Shown()
        Dim g = s.Grid
        Assert.True(g.Focused)
        Dim seen As New List(Of String)
        AddHandler g.LeaveCell, Sub(sender, cancel, c, r, nc, nr) seen.Add($"leave {c},{r}>{nc},{nr}")
        AddHandler g.Click, Sub(sender, c, r) seen.Add($"click {c},{r}")
        AddHandler g.DoubleClick, Sub(sender, c, r) seen.Add($"double {c},{r}")
        AddHandler g.ButtonClicked, Sub(sender, c, r, down) seen.Add($"button {c},{r}={g.GetValue(c, r)}")
        g.Cell_Type(2, 3) = milaBex.CellTypeConstants.CellTypeCheckBox
        g.ClickCell(3, 2)
        g.DoubleClickCell(3, 2)
        g.ClickCell(2, 3)
        g.Press(Keys.Tab)
        g.Press(Keys.Enter)
        ' The first click leaves the initial cell 1,1 before clicking 3,2, and clicks on the same
        ' cell raise no LeaveCell. Clicking the check box sets its value to 1 before ButtonClicked
        ' fires. Tab moves one column right and Enter one row down, each raising LeaveCell.
        Assert.Equal({"leave 1,1>3,2", "click 3,2", "click 3,2", "double 3,2", "leave 3,2>2,3", "click 2,3", "button 2,3=1",
                      "leave 2,3>3,3", "leave 3,3>3,4"}, seen)
        Assert.Equal(1, g.GetValue(2, 3))
        s.Form.Close()
    End Sub

    <Fact>
    Public Sub HighlightFollowsClicksAndIsPutBackOnLostFocus()
        Dim s = Shown()
        Dim g = s.Grid
        g.rowColor(3, Color.Blue, Color.White)
        g.Cell_Highlight = True
        g.Cell_HighlightDisableOnLostfocus = True
        g.Cell_BackColor(2, 2) = Color.LightGreen
        g.ClickCell(2, 2)
        ' The highlight shows yellow in the cell's back colour, and LightGreen is kept so it can
        ' be put back when the highlight moves.
        Assert.Equal(Color.Yellow, g.Cell_BackColor(2, 2))
        g.ClickCell(3, 3)
        Assert.Equal(Color.LightGreen, g.Cell_BackColor(2, 2))
        Assert.Equal(Color.Yellow, g.Cell_BackColor(3, 3))
        s.Other.Focus()
        Application.DoEvents()
        Assert.False(g.Focused)
        ' After focus is lost, the cell reads Color.Empty, not the blue of rowColor, so the row
        ' colour is not returned as the cell's own back colour.
        Assert.Equal(Color.Empty, g.Cell_BackColor(3, 3))
        s.Form.Close()
    End Sub

    <Fact>
    Public Sub CtrlWheelZooms()
        Dim g As New TestGrid()
        Dim seen As New List(Of Integer)
        AddHandler g.Zoom_Change, Sub(s, v) seen.Add(v)
        ' Each 120-unit notch changes the zoom by 10, raising Zoom_Change with the new value, and
        ' ZoomFactor is the zoom divided by 100.
        g.CtrlWheel(120)
        Assert.Equal(110, g.Zoom)
        g.CtrlWheel(-120)
        g.CtrlWheel(-120)
        Assert.Equal(90, g.Zoom)
        Assert.Equal(0.9F, g.ZoomFactor)
        Assert.Equal({110, 100, 90}, seen)
    End Sub

    <Fact>
    Public Sub HeaderDragSavesTheWidthAndHeight()
        ' A fresh form name gives a fresh registry key, so values left by earlier runs cannot
        ' satisfy the assertions.
        Dim form = "frmDrag_" & Guid.NewGuid().ToString("N")
        Dim s = Shown(form)
        Dim g = s.Grid
        Dim widths As New List(Of Integer)
        AddHandler g.ColumnWidthChanged, Sub(sender, e) widths.Add(e.Column)
        g.Column_AutoSaveWidth = True
        g.Row_AutoSaveHeight = True
        ' x 200 (40 + 80 * 2) is the border between columns 2 and 3 in the column header; dragging
        ' it 30 right widens column 2 from 80 to 110. The second drag moves the border under row
        ' 1, at y 40 in the row header, down 15, making row 1 35 high.
        g.Drag(New Point(40 + 160, 10), New Point(40 + 160 + 30, 10))
        g.Drag(New Point(20, 20 + 20), New Point(20, 20 + 35))
        Assert.Equal(110, g.ColWidth(2))
        Assert.Equal(35, g.RowHeight(1))
        ' The event and the registry names carry zero-based indices: column 2 is reported as 1 and
        ' saved as "Colonna_1", and row 1 is saved as "Riga_0".
        Assert.Equal({1}, widths)
        Dim key = "HKEY_CURRENT_USER\Software\GARVAREN Informatica srl\" & s.Form.ProductName.Trim() & "\" & form & "\grid"
        Assert.Equal("110", Registry.GetValue(key, "Colonna_1", Nothing))
        Assert.Equal("35", Registry.GetValue(key, "Riga_0", Nothing))
        s.Form.Close()
    End Sub

    <Fact>
    Public Sub TextTipFetchOnARestingMouse()
        ' The short delay lets the tip timer fire within the polling loop below.
        Dim g As New TestGrid With {.TextTipDelay = 10, .Size = New Size(400, 200)}
        Dim seen As New List(Of String)
        AddHandler g.TextTipFetch2, Sub(sender, e, c, r) e.ShowTip = False
        AddHandler g.TextTipFetch, Sub(sender, c, r, w, text, show) seen.Add($"{c},{r},{show}")
        g.Hover(2, 3)
        Dim until = Date.Now.AddSeconds(5)
        ' Messages are pumped for up to five seconds so the grid's timer can tick while the mouse
        ' rests.
        While seen.Count = 0 AndAlso Date.Now < until
            Application.DoEvents()
            Threading.Thread.Sleep(5)
        End While
        ' TextTipFetch still reports show as True, even though TextTipFetch2's handler set ShowTip
        ' to False.
        Assert.Equal({"2,3,True"}, seen)
    End Sub

    <Fact>
    Public Sub LayoutVisibleChangedAndBeginInitReachSubscribers()
        Dim g As New milaBex()
        Dim seen As New List(Of String)
        AddHandler g.Layout, Sub(s, e) seen.Add("layout")
        AddHandler g.VisibleChanged, Sub(s, e) seen.Add("visible")
        AddHandler g.BeginInit, Sub() seen.Add("init")
        ' BeginInit is called through the interface, and the grid is expected to raise its own
        ' BeginInit event in response. VisibleChanged and Layout arrive without the grid ever
        ' being shown.
        CType(g, ISupportInitialize).BeginInit()
        g.Visible = False
        g.PerformLayout()
        Assert.Equal({"init", "visible", "layout"}, seen)
    End Sub

End Class
