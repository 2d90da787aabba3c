Imports FarPoint.Win.Spread
Imports T = GARVAREN.milaBex.CellTypeConstants

''' <summary>The cell editor, the key filters, the date keys, the F4 calendar and shorthand dates.</summary>
Public Class EditTests

    <Fact>
    Public Sub KeysAreFilteredInReadOnlyMode()
        Dim g As New TestGrid()
        Dim seen As New List(Of String)
        AddHandler g.KeyDown, Sub(s, e) seen.Add("down " & e.KeyCode.ToString())
        AddHandler g.KeyUp, Sub(s, e) seen.Add("up " & e.KeyCode.ToString())
        AddHandler g.KeyPress, Sub(s, e) seen.Add("press " & e.KeyChar)
        ' In read-only mode, F5, F6 and typed characters are swallowed and no editor opens. Ctrl+C
        ' reaches only KeyDown, logged as "C" because KeyCode drops the modifiers. F5 gets
        ' through, again key-down only, once AllowKeyF5_InReadOnlyMode is set.
        g.ActiveSheet.OperationMode = OperationMode.ReadOnly
        g.Press(Keys.F5)
        g.Press(Keys.F6)
        g.Press(Keys.C Or Keys.Control)
        g.Type("x")
        g.AllowKeyF5_InReadOnlyMode = True
        g.Press(Keys.F5)
        Assert.Equal({"down C", "down F5"}, seen)
        Assert.False(g.EditMode)
        seen.Clear()
        g.ActiveSheet.OperationMode = OperationMode.Normal
        ' Back in normal mode, the same F6 reaches both KeyDown and KeyUp.
        g.Press(Keys.F6)
        Assert.Equal({"down F6", "up F6"}, seen)
    End Sub

    <Fact>
    Public Sub EditCommitRaisesOneBasedChangeButNotOnALockedCell()
        Dim s = EventTests.Shown()
        Dim g = s.Grid
        Dim seen As New List(Of String)
        AddHandler g.Change, Sub(sender, c, r) seen.Add($"change {c},{r}")
        AddHandler g.EditModeOn, Sub(sender, e) seen.Add("on")
        AddHandler g.EditModeOff, Sub(sender, e) seen.Add("off")
        AddHandler g.KeyDown, Sub(sender, e) seen.Add("key " & e.KeyCode.ToString())
        ' Cell 1,1 is the active cell of a freshly shown grid, so typing there tests the lock: no
        ' editor opens.
        g.Locked(1, 1) = True
        g.Type("x")
        Assert.False(g.EditMode)
        g.ClickCell(3, 2)
        g.Type("hello")
        Assert.True(g.EditMode)
        Assert.IsType(Of FarPoint.Win.SuperEditBase)(g.EditingControl)
        ' F5 pressed inside the editor still reaches the grid's KeyDown. Enter commits and closes
        ' the editor, raising EditModeOff before Change, with the 1-based column and row 3,2.
        ' Enter's own KeyDown entry is filtered out because the assertion does not pin it.
        g.EditorKey(Keys.F5)
        g.EditorKey(Keys.Enter)
        Assert.False(g.EditMode)
        Assert.Equal("hello", g.GetText(3, 2))
        Assert.Equal({"on", "key F5", "off", "change 3,2"}, seen.Where(Function(x) x <> "key Enter"))
        ' F2 reopens the editor with the stored text. Escape then discards the edit, so "bye"
        ' never reaches the cell.
        g.Press(Keys.F2)
        Assert.Equal("hello", g.EditingControl.Text)
        g.EditingControl.Text = "bye"
        g.EditorKey(Keys.Escape)
        Assert.Equal("hello", g.GetText(3, 2))
        g.Cell_Type(4, 4) = T.CellTypeText
        ' The test expects the per-cell limit to be copied to the editor TextBox's MaxLength when
        ' the editor opens.
        g.TypeMaxEditLen(4, 4) = 3
        g.ClickCell(4, 4)
        g.Press(Keys.F2)
        Assert.Equal(3, CType(g.EditingControl, TextBox).MaxLength)
        s.Form.Close()
    End Sub

    ''' <summary>
    ''' Gives a shown grid whose active cell, 2,2, is a date cell, as the date-key tests below need.
    ''' </summary>
    Private Shared Function DateCell() As (Form As Form, Grid As TestGrid)
        Dim s = EventTests.Shown()
        s.Grid.Cell_Type(2, 2) = T.CellTypeDate
        s.Grid.ClickCell(2, 2)
        Return (s.Form, s.Grid)
    End Function

    <Fact>
    Public Sub DateKeysFIAndO()
        Dim s = DateCell()
        Dim g = s.Grid
        Dim changes = 0
        AddHandler g.Change, Sub(sender, c, r) changes += 1
        ' "f" writes the last day of the current month. DateSerial rolls Month + 1 past December
        ' into the next year, and AddDays(-1) steps back to the month's end. "I" (upper case
        ' accepted) writes the first day, and "o" writes the current date and time. Each key
        ' writes straight into the cell, raises one Change, and leaves no editor open.
        g.Type("f")
        Assert.Equal(DateSerial(Today.Year, Today.Month + 1, 1).AddDays(-1), CDate(g.GetValue(2, 2)))
        g.Type("I")
        Assert.Equal(DateSerial(Today.Year, Today.Month, 1), CDate(g.GetValue(2, 2)))
        g.Type("o")
        Assert.True(Math.Abs((CDate(g.GetValue(2, 2)) - Now).TotalMinutes) < 1)
        Assert.Equal(3, changes)
        Assert.False(g.EditMode)
        s.Form.Close()
    End Sub

    <Fact>
    Public Sub F4OpensTheCalendarAndWritesTheChosenDate()
        Dim s = DateCell()
        Dim g = s.Grid
        ' F4 shows frmCalendario modally, so Press does not return until the dialog closes. A
        ' WinForms timer still ticks inside the dialog's message loop, so it can choose the date
        ' and confirm.
        Dim closer As New Timer With {.Interval = 50}
        AddHandler closer.Tick, Sub()
                                    For Each f In Application.OpenForms.OfType(Of frmCalendario)().ToList()
                                        ' The timer is stopped first so that a later tick cannot
                                        ' act on another calendar.
                                        closer.Stop()
                                        f.SelectedDate = #4/10/2026#
                                        ' Setting DialogResult on a modal form closes it, and
                                        ' control returns to the grid, which writes the chosen
                                        ' date.
                                        f.DialogResult = DialogResult.OK
                                    Next
                                End Sub
        closer.Start()
        g.Press(Keys.F4)
        Assert.Equal(#4/10/2026#, CDate(g.GetValue(2, 2)))
        s.Form.Close()
    End Sub

    <Fact>
    Public Sub ShorthandTypedInADateCellIsExpanded()
        Dim s = DateCell()
        Dim g = s.Grid
        ' Each text is typed into a fresh editor and committed with Enter, and the stored date is
        ' read back.
        Dim typed = Function(text As String) As Date
                        g.Type(text)
                        g.EditorKey(Keys.Enter)
                        Return CDate(g.GetValue(2, 2))
                    End Function
        ' Digits are read as day, then month, then year. "1503" is 15 March this year, "5" is the
        ' 5th of this month, "52" is 5 February, and eight digits carry the year. Month 13 falls
        ' back to the current month, 31 April rolls to 1 May, nine digits give today, and ISO text
        ' is parsed as written.
        Assert.Equal(DateSerial(Today.Year, 3, 15), typed("1503"))
        Assert.Equal(DateSerial(Today.Year, Today.Month, 5), typed("5"))
        Assert.Equal(DateSerial(Today.Year, 2, 5), typed("52"))
        Assert.Equal(DateSerial(2027, 3, 15), typed("15032027"))
        Assert.Equal(DateSerial(Today.Year, Today.Month, 13), typed("1313"))
        Assert.Equal(DateSerial(Today.Year, 5, 1), typed("3104"))
        Assert.Equal(Today, typed("123456789"))
        Assert.Equal(#3/15/2026#, typed("2026-03-15"))
        Assert.False(g.EditMode)
        s.Form.Close()
    End Sub

End Class
