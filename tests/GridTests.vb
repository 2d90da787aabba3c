Imports Microsoft.Win32
Imports FarPoint.Win.Spread
Imports T = GARVAREN.milaBex.CellTypeConstants

''' <summary>The grid's features, one test each, through milaBex as a program calls it.</summary>
Public Class GridTests

    ''' <summary>
    ''' Shared so that RuleTests builds its grids the same way. The default of 4 columns by 6 rows
    ''' sets the bounds that the out-of-range reads elsewhere rely on, such as column 8, row 7 and
    ''' column 5.
    ''' </summary>
    Friend Shared Function NewGrid(Optional cols As Integer = 4, Optional rows As Integer = 6) As milaBex
        Dim g As New milaBex()
        g.MaxCols = cols
        g.MaxRows = rows
        Return g
    End Function

    <Fact>
    Public Sub ValuesFollowTheCellType()
        Dim g = NewGrid()
        Dim seen As New List(Of String)
        ' The handlers record the order of events, so the assertion below checks both that the
        ' events fire and that the before event comes ahead of the after event for the same column
        ' and row.
        AddHandler g.SetValueBeforeChange, Sub(s, c, r) seen.Add($"before {c},{r}")
        AddHandler g.SetValueAfterChange, Sub(s, c, r) seen.Add($"after {c},{r}")
        g.SetValue(1, 1, 42)
        Assert.Equal(42, g.GetValue(1, 1))
        Assert.Equal({"before 1,1", "after 1,1"}, seen)
        ' A check box cell stores True and False as the numbers 1 and 0, not as Booleans.
        g.Cell_Type(2, 1) = T.CellTypeCheckBox
        g.SetValue(2, 1, True)
        Assert.Equal(1, g.GetValue(2, 1))
        g.SetValue(2, 1, False)
        Assert.Equal(0, g.GetValue(2, 1))
        g.Cell_Type(3, 1) = T.CellTypeDate
        ' The test expects a date as early as 1890 to come back as 1/1/2000, while a recent date
        ' round-trips unchanged.
        g.SetValue(3, 1, #1/1/1890#)
        Assert.Equal(#1/1/2000#, g.GetValue(3, 1))
        g.SetValue(3, 2, #3/5/2026#)
        Assert.Equal(#3/5/2026#, g.GetValue(3, 2))
        ' DataRowCnt counts up to the last row holding data, so a value in row 4 makes it 4 even
        ' though rows 2 and 3 of column 1 are empty.
        g.SetValue(1, 4, "x")
        Assert.Equal(4, g.DataRowCnt())
        g.RemoveRows()
        Assert.Equal(0, g.MaxRows)
    End Sub

    <Fact>
    Public Sub TextAndCellText()
        Dim g = NewGrid()
        g.SetText(2, 2, "ciao")
        Assert.Equal("ciao", g.GetText(2, 2))
        Assert.Equal("ciao", g.CellText(2, 2))
        g.CellText(3, 3) = "mondo"
        Assert.Equal("mondo", g.GetText(3, 3))
        ' Once a list is set, the combo's current selection is written as an index, and GetText
        ' returns that index as the string "1" rather than the item "No".
        g.Cell_Type(1, 1) = T.CellTypeComboBox
        g.TypeComboBoxList(1, 1) = "Sì" & vbTab & "No"
        g.TypeComboBoxCurSel(1, 1) = 1
        Assert.Equal("1", g.GetText(1, 1))
    End Sub

    <Fact>
    Public Sub SizeOfTheGrid()
        Dim g = NewGrid()
        Dim changes As New List(Of String)
        ' The events carry the old and the new size, so the expected strings read 6>20 and 4>7, in
        ' the order the two properties were set.
        AddHandler g.MaxRowsChanged, Sub(s, o, n) changes.Add($"rows {o}>{n}")
        AddHandler g.MaxColsChanged, Sub(s, o, n) changes.Add($"cols {o}>{n}")
        g.MaxRows = 20
        g.MaxCols = 7
        Assert.Equal({"rows 6>20", "cols 4>7"}, changes)
        Assert.Equal(20, g.ActiveSheet.RowCount)
        g.ColWidth(2) = 150
        g.RowHeight(3) = 33
        Assert.Equal(150, g.ColWidth(2))
        Assert.Equal(33, g.RowHeight(3))
        ' A width of 0 is not applied, so the earlier 150 stays. Column 8 lies past MaxCols 7, and
        ' the test expects -1 for it.
        g.ColWidth(2) = 0
        Assert.Equal(150, g.ColWidth(2))
        Assert.Equal(-1, g.ColWidth(8))
        ' With Column_AutoSizeHeight on, setting a long text widens column 1 past 150.
        g.Column_AutoSizeHeight = True
        g.SetText(1, 1, "a text that is much wider than a column")
        Assert.True(g.ColWidth(1) > 150)
    End Sub

    <Fact>
    Public Sub Cursor()
        Dim g = NewGrid()
        g.GoToCell(3, 2)
        Assert.Equal(3, g.ActiveCol)
        Assert.Equal(2, g.ActiveRow)
        ' Col and Row are one-based, while the sheet's ActiveColumnIndex is zero-based, so Col 2
        ' reads back as index 1.
        g.Col = 2
        g.Row = 5
        Assert.Equal(1, g.ActiveSheet.ActiveColumnIndex)
        Assert.Equal(5, g.Row)
        ' Assigning cellGoto to the two-index Action moves the cursor to column 4, row 6.
        g.Action(4, 6) = milaBex.GridActionConstants.cellGoto
        Assert.Equal(4, g.Col)
        Assert.Equal(6, g.ActiveRow)
    End Sub

    <Fact>
    Public Sub RowActions()
        Dim g = NewGrid()
        For r = 1 To 3
            g.SetText(1, r, "r" & r)
        Next
        Dim seen As New List(Of String)
        ' The action handlers receive the action as a number, and RowDelete shows up as 5 in the
        ' recorded strings.
        AddHandler g.ActionBeforeExecution, Sub(s, c, r, a) seen.Add("before " & a)
        AddHandler g.ActionExecuted, Sub(s, c, r, a) seen.Add("done " & a)
        g.ActiveRow = 2
        ' RowDelete removes the active row 2, so MaxRows drops from 6 to 5 and "r3" moves up into
        ' row 2.
        g.Action = milaBex.GridActionConstants.RowDelete
        Assert.Equal(5, g.MaxRows)
        Assert.Equal("r3", g.GetText(1, 2))
        Assert.Equal({"before 5", "done 5"}, seen)
        ' rowAdd inserts a blank row at the active row 2 and pushes "r3" down to row 3, which
        ' brings MaxRows back to 6.
        g.Action = milaBex.GridActionConstants.rowAdd
        Assert.Equal(6, g.MaxRows)
        Assert.Equal("", g.GetText(1, 2))
        Assert.Equal("r3", g.GetText(1, 3))
        g.ActiveRow = 3
        ' RowClear empties the active row but keeps it, so MaxRows stays at 6.
        g.Action = milaBex.GridActionConstants.RowClear
        Assert.Equal(6, g.MaxRows)
        Assert.Equal("", g.GetText(1, 3))
        g.RemoveRows()
        ' After RemoveRows leaves 0 rows, rowAdd still adds one, giving MaxRows 1.
        g.Action = milaBex.GridActionConstants.rowAdd
        Assert.Equal(1, g.MaxRows)
    End Sub

    <Fact>
    Public Sub SearchInColumnAndGrid()
        Dim g = NewGrid()
        Dim words = {"alfa", "beta", "Alfa", "gamma", "alfa"}
        For r = 1 To 5
            g.SetText(2, r, words(r - 1))
        Next
        ' Rows 1 to 5 of column 2 hold alfa, beta, Alfa, gamma, alfa. With False, "Alfa" on row 3
        ' also matches, so Next visits rows 3 and 5 and then returns False. Previous steps back to
        ' 3.
        Assert.True(g.CercaInColonna("alfa", False, 0, 2))
        Assert.Equal(0, g.Search_FoundAtRow)
        Assert.True(g.CercaInColonna_Next(False))
        Assert.Equal(3, g.Search_FoundAtRow)
        Assert.True(g.CercaInColonna_Next(False))
        Assert.Equal(5, g.Search_FoundAtRow)
        Assert.False(g.CercaInColonna_Next(False))
        Assert.True(g.CercaInColonna_Previous(False))
        Assert.Equal(3, g.Search_FoundAtRow)
        ' With True, "Gamma" does not match "gamma" on row 4. A failed search sets
        ' Search_FoundAtRow to -1.
        Assert.False(g.CercaInColonna("Gamma", True, 0, 2))
        Assert.Equal(-1, g.Search_FoundAtRow)
        ' In this call the fifth argument True goes with the cursor moving to the hit at column 2,
        ' row 4.
        Assert.True(g.CercaInGriglia("gamma", True, 0, 1, True))
        Assert.Equal(2, g.Search_FoundAtCol)
        Assert.Equal(4, g.Search_FoundAtRow)
        Assert.Equal(2, g.ActiveCol)
        Assert.Equal(4, g.ActiveRow)
    End Sub

    <Fact>
    Public Sub GridSearchNextAndPrevious()
        Dim g = NewGrid()
        g.SetText(1, 3, "x1")
        g.SetText(2, 2, "x2")
        g.SetText(2, 5, "x3")
        ' The grid search scans column by column, so (1,3) is found before (2,2) even though row 2
        ' comes first.
        Assert.True(g.CercaInGriglia("x", False, 0, 1))
        Assert.Equal((1, 3), (g.Search_FoundAtCol, g.Search_FoundAtRow))
        Assert.True(g.CercaInGriglia_Next(False))
        Assert.Equal((2, 2), (g.Search_FoundAtCol, g.Search_FoundAtRow))
        ' The extra True goes with the cursor moving to the hit, as the ActiveRow of 5 shows.
        Assert.True(g.CercaInGriglia_Next(False, True))
        Assert.Equal((2, 5), (g.Search_FoundAtCol, g.Search_FoundAtRow))
        Assert.Equal(5, g.ActiveRow)
        Assert.True(g.CercaInGriglia_Previous(False))
        Assert.Equal((2, 2), (g.Search_FoundAtCol, g.Search_FoundAtRow))
        Assert.True(g.CercaInGriglia_Previous(False))
        Assert.Equal((1, 3), (g.Search_FoundAtCol, g.Search_FoundAtRow))
        ' The hit added at (1,6) is picked up by the next step from (1,3). The walk then goes to
        ' (1,6), then (2,2), and Previous from (2,2) returns to (1,6).
        g.SetText(1, 6, "x4")
        Assert.True(g.CercaInGriglia_Next(False))
        Assert.True(g.CercaInGriglia_Next(False))
        Assert.Equal((2, 2), (g.Search_FoundAtCol, g.Search_FoundAtRow))
        Assert.True(g.CercaInGriglia_Previous(False))
        Assert.Equal((1, 6), (g.Search_FoundAtCol, g.Search_FoundAtRow))
        Assert.True(g.CercaInGriglia_Next(False))
        Assert.True(g.CercaInGriglia_Next(False))
        ' Past the last hit (2,5), Next returns False and keeps the found position at (2,5), so
        ' Previous then goes to (2,2).
        Assert.False(g.CercaInGriglia_Next(False))
        Assert.Equal((2, 5), (g.Search_FoundAtCol, g.Search_FoundAtRow))
        Assert.True(g.CercaInGriglia_Previous(False))
        Assert.Equal((2, 2), (g.Search_FoundAtCol, g.Search_FoundAtRow))
        ' With 3 as the third argument, the test still expects the hit at column 2, row 2.
        Assert.True(g.CercaInGriglia("x2", False, 3, 1))
        Assert.Equal((2, 2), (g.Search_FoundAtCol, g.Search_FoundAtRow))
    End Sub

    <Fact>
    Public Sub ColumnHeaders()
        Dim g = NewGrid()
        g.ColHeader_SetText(2, "Nome")
        Assert.Equal("Nome", g.ColHeader_GetText(2))
        ' A header that was never set reads as an empty string.
        Assert.Equal("", g.ColHeader_GetText(3))
    End Sub

    <Fact>
    Public Sub Colours()
        Dim g = NewGrid()
        Dim seen As New List(Of Integer)
        ' The column handler negates its index so that row and column events can be told apart in
        ' the same list: 2 means row 2, and -3 means column 3.
        AddHandler g.RowColorChanged, Sub(s, row, i) seen.Add(i)
        AddHandler g.ColumnColorChanged, Sub(s, col, i) seen.Add(-i)
        g.rowColor(2, Color.Red, Color.White)
        g.colColor(3, Color.Blue, Color.Yellow)
        Assert.Equal({2, -3}, seen)
        ' A column index of -1 reads the colour of a whole row, and a row index of -1 reads the
        ' colour of a whole column.
        Assert.Equal(Color.Red, g.Cell_BackColor(-1, 2))
        Assert.Equal(Color.Blue, g.Cell_BackColor(3, -1))
        g.Cell_BackColor(1, 1) = Color.Green
        g.Cell_ForeColor(1, 1) = Color.Pink
        Assert.Equal(Color.Green, g.Cell_BackColor(1, 1))
        Assert.Equal(Color.Pink, g.Cell_ForeColor(1, 1))
        ' The four-index form colours a block, and the test reads its far corner (3,5) back.
        g.Cell_BackColor(2, 4, 3, 5) = Color.Orange
        Assert.Equal(Color.Orange, g.Cell_BackColor(3, 5))
        ' With BlockMode on, setting cell (4,5) colours the block up to Col2 4, Row2 6, so (4,6)
        ' turns grey too.
        g.BlockMode = True
        g.Col2 = 4
        g.Row2 = 6
        g.Cell_BackColor(4, 5) = Color.Gray
        Assert.Equal(Color.Gray, g.Cell_BackColor(4, 6))
        g.Col = 2
        g.Row = 3
        Assert.Equal(2, g.Col)
        g.BlockMode = False
        ' Without indices, Cell_BackColor works on the cursor's Col and Row. Col -1 targets the
        ' whole row, and Row -1 targets the whole column, as the next two cases show.
        g.Cell_BackColor = Color.Olive
        Assert.Equal(Color.Olive, g.Cell_BackColor(2, 3))
        g.Row = 2
        g.Col = -1
        g.Cell_BackColor = Color.Wheat
        Assert.Equal(Color.Wheat, g.Cell_BackColor(-1, 2))
        g.Row = -1
        g.Col = 4
        g.Cell_BackColor = Color.Tan
        Assert.Equal(Color.Tan, g.Cell_BackColor(4, -1))
    End Sub

    <Fact>
    Public Sub Fonts()
        Dim g = NewGrid()
        g.FontBold(1, 1) = True
        g.FontItalic(1, 1) = True
        g.FontSize(1, 1) = 14
        ' FontBold reads back as -1 for True, while FontItalic returns a Boolean.
        Assert.Equal(-1, g.FontBold(1, 1))
        Assert.True(g.FontItalic(1, 1))
        Assert.Equal(14.0, g.FontSize(1, 1))
        g.FontUnderline(-1, 2) = True
        g.FontStrikeOut(3, -1) = True
        Assert.True(g.FontUnderline(-1, 2))
        ' Underlining row 2 through the row index -1 is not seen when reading cell (1,2).
        Assert.False(g.FontUnderline(1, 2))
        Assert.True(g.FontStrikeOut(3, -1))
        ' Changing the size of column 3 keeps its strikeout, and turning italic off at (1,1) keeps
        ' the bold.
        g.FontSize(3, -1) = 12
        Assert.True(g.FontStrikeOut(3, -1))
        g.FontItalic(1, 1) = False
        Assert.Equal(-1, g.FontBold(1, 1))
        Assert.False(g.FontItalic(1, 1))
        Assert.Equal(g.Font.Name, g.FontName(2, 2))
        ' CreateFont builds the style from its three flags, here bold and italic without
        ' underline.
        Dim f = g.CreateFont(g.Font.Name, 10, True, True, False)
        Assert.Equal(FontStyle.Bold Or FontStyle.Italic, f.Style)
        Assert.Equal(10.0F, f.Size)
    End Sub

    <Fact>
    Public Sub CellTypes()
        Dim g = NewGrid()
        Assert.Equal(T.CellTypeGeneral, g.Cell_Type(1, 1))
        ' The default indexer returns the cell's type object, which is Nothing for a General cell.
        Assert.Null(g(1, 1))
        For Each v As T In [Enum].GetValues(GetType(T))
            ' Each type is written over a General cell, so that every case starts from the same
            ' state.
            g.Cell_Type(2, 2) = T.CellTypeGeneral
            g.Cell_Type(2, 2) = v
            Dim expected = v
            Select Case v
                ' Some types are not kept. Pic, StaticText, Scientific and Unknow read back as
                ' General, Time reads back as Date, and Float reads back as Number.
                Case T.CellTypePic, T.CellTypeStaticText, T.CellTypeScientific, T.CellTypeUnknow : expected = T.CellTypeGeneral
                Case T.CellTypeTime : expected = T.CellTypeDate
                Case T.CellTypeFloat : expected = T.CellTypeNumber
            End Select
            Assert.Equal(expected, g.Cell_Type(2, 2))
        Next
        g.Cell_Type(2, 2) = T.CellTypeNumber
        Assert.Equal("NumberCellType", g(2, 2).ToString())
        g.ActiveCol = 2
        g.ActiveRow = 2
        ' Without indices, Cell_Type reads the cell at ActiveCol and ActiveRow.
        Assert.Equal(T.CellTypeNumber, g.Cell_Type)
        g.Cell_Type(3, 3) = T.CellTypeTime
        g.SetText(3, 3, "14:35")
        Assert.Equal("14:35", g.GetText(3, 3))
        ' Without indices, these setters apply to the active cell (2,2), and the indexed getters
        ' read them back from there.
        g.TypeFloatDecimalPlaces = 3
        g.TypeNumberSeparator = "'"
        g.TypeNumberSeparatorShow = True
        Assert.Equal(3, g.TypeNumberDecPlaces(2, 2))
        Assert.Equal("'", g.TypeNumberSeparator(2, 2))
        Assert.True(g.TypeNumberSeparatorShow(2, 2))
        g.Cell_Type = T.CellTypeCurrency
        g.TypeCurrencyDecPlaces = 1
        Assert.Equal(1, g.TypeCurrencyDecPlaces(2, 2))
        ' After the cell turns into currency, TypeNumberDecimal reads 0.
        Assert.Equal(0, g.TypeNumberDecimal)
        ' Columns are zero-based in the sheet, so Columns(0) is grid column 1 and Columns(3) is
        ' grid column 4. Cells read through them pick up the column's type settings.
        g.ActiveSheet.Columns(0).CellType = New CellType.NumberCellType With {.DecimalPlaces = 4, .ShowSeparator = True}
        g.ActiveSheet.Columns(3).CellType = New CellType.CurrencyCellType With {.DecimalPlaces = 1}
        Assert.Equal(4, g.TypeFloatDecimalPlaces(1, 5))
        Assert.True(g.TypeNumberSeparatorShow(1, 5))
        Assert.Equal(1, g.TypeCurrencyDecPlaces(4, 2))
        g.Cell_Type(1, 3) = T.CellTypeCheckBox
        g.TypeCheckText(1, 3) = "Pagato"
        Assert.Equal("Pagato", g.TypeCheckText(1, 3))
        g.Cell_Type(4, 6) = T.CellTypeText
        g.TypeMaxEditLen(4, 6) = 5
        Assert.Equal(5, g.TypeMaxEditLen(4, 6))
        g.TypeHAlign = CellHorizontalAlignment.Right
        g.TypeVAlign(4, 6) = CellVerticalAlignment.Top
        Assert.Equal(CellHorizontalAlignment.Right, g.TypeHAlign(2, 2))
        Assert.Equal(CellVerticalAlignment.Top, g.TypeVAlign(4, 6))
        ' The HAlign set on the active cell does not reach (4,6), which keeps General.
        Assert.Equal(CellHorizontalAlignment.General, g.TypeHAlign(4, 6))
    End Sub

    <Fact>
    Public Sub LockAndHide()
        Dim g = NewGrid()
        Dim seen As New List(Of String)
        ' Only column locking, row hiding and column hiding raise events here. Locking a cell or a
        ' row is not recorded.
        AddHandler g.ColumnLockedChanged, Sub(s, c, i) seen.Add("lock col " & i)
        AddHandler g.RowHiddenChanged, Sub(s, r, i) seen.Add("hide row " & i)
        AddHandler g.ColumnHiddenChanged, Sub(s, c, i) seen.Add("hide col " & i)
        g.Locked(2, 2) = True
        Assert.True(g.Locked(2, 2))
        Assert.False(g.Locked(1, 1))
        g.colLocked(3) = True
        Assert.True(g.Locked(3, 5))
        g.rowLocked(4) = True
        Assert.True(g.Locked(1, 4))
        g.colHidden(2) = True
        g.rowHidden(5) = True
        ' Hiding grid column 2 and row 5 shows up on the zero-based sheet indices 1 and 4.
        Assert.False(g.ActiveSheet.Columns(1).Visible)
        Assert.False(g.ActiveSheet.Rows(4).Visible)
        Assert.Equal({"lock col 3", "hide col 2", "hide row 5"}, seen)
        g.Col = 1
        g.Row = 1
        ' Without indices, Locked applies to the cursor's Col and Row.
        g.Locked = True
        Assert.True(g.Locked(1, 1))
    End Sub

    <Fact>
    Public Sub Formulas()
        Dim g = NewGrid()
        Dim seen As New List(Of String)
        AddHandler g.FormulaBeforeChanged, Sub(s, c, r, v) seen.Add("before " & v)
        AddHandler g.FormulaChanged, Sub(s, c, r, v) seen.Add("after " & v)
        ' Both FormulaChanged handlers run in the order they were added. The column argument's
        ' Label matches the header text set just before.
        AddHandler g.FormulaChanged, Sub(s, c, r, v) seen.Add(c.Label)
        g.ColHeader_SetText(2, "B")
        g.Formula(2, 1) = "A1*2"
        Assert.Equal("A1*2", g.Formula(2, 1))
        Assert.Equal({"before A1*2", "after A1*2", "B"}, seen)
        g.Formula(4, 6) = "B2"
        Assert.Equal("B2", g.Formula(4, 6))
        g.Col = 3
        g.Row = 2
        g.Formula = "SUM(A1:A3)"
        Assert.Equal("SUM(A1:A3)", g.Formula(3, 2))
        Assert.Equal("SUM(A1:A3)", g.Formula)
        ' Row 0 directs the cursor-bound Formula at row 1 and leaves row 2 untouched.
        g.Row = 0
        g.Formula = "C2"
        Assert.Equal("C2", g.Formula(3, 1))
        Assert.Equal("SUM(A1:A3)", g.Formula(3, 2))
    End Sub

    <Fact>
    Public Sub ZoomIsClampedAndApplied()
        Dim g = NewGrid()
        Dim seen As New List(Of Integer)
        AddHandler g.Zoom_Change, Sub(s, v) seen.Add(v)
        ' Zoom is a percent, and ZoomFactor is the same value divided by 100. Values are clamped
        ' to 25 through 1000 and step by 25. Traced: 5 becomes 25, ZoomUp gives 50, 2000 becomes
        ' 1000, and ZoomDown gives 975. The event reports the clamped value each time.
        g.Zoom = 150
        Assert.Equal(1.5F, g.ZoomFactor)
        g.Zoom = 5
        g.ZoomUp()
        Assert.Equal(50, g.Zoom)
        g.Zoom = 2000
        g.ZoomDown()
        Assert.Equal(975, g.Zoom)
        Assert.Equal({150, 25, 50, 1000, 975}, seen)
    End Sub

    ''' <summary>
    ''' Puts the grid on a named form with a Name and an optional Tag, because the registry key is
    ''' built from the form, the grid and the tag.
    ''' </summary>
    Private Shared Function OnForm(formName As String, Optional tag As String = Nothing) As milaBex
        Dim g = NewGrid()
        g.Name = "grid"
        g.Tag = tag
        Dim f As New Form With {.Name = formName}
        f.Controls.Add(g)
        Return g
    End Function

    <Fact>
    Public Sub LayoutKeptInTheRegistry()
        ' A fresh form name per run gives each test its own registry key. The sheet zoom is reset
        ' directly, so only Zoom_Load can bring back 0.8.
        Dim g = OnForm("frmLayout_" & Guid.NewGuid().ToString("N"))
        g.ColWidth(2) = 123
        g.RowHeight(3) = 41
        g.Zoom = 80
        g.ColumnWidth_Save()
        g.RowHeight_Save()
        g.ColWidth(2) = 50
        g.RowHeight(3) = 15
        g.Zoom = 100
        g.Zoom = 80
        g.ActiveSheet.ZoomFactor = 1
        g.ColumnWidth_Load()
        g.RowHeight_Load()
        g.Zoom_Load()
        Assert.Equal(123, g.ColWidth(2))
        Assert.Equal(41, g.RowHeight(3))
        Assert.Equal(0.8F, g.ZoomFactor)
    End Sub

    <Fact>
    Public Sub KeysNameProductFormGridAndTag()
        Dim form = "frmKeys_" & Guid.NewGuid().ToString("N")
        Dim g = OnForm(form, "vendite")
        g.ColWidth(1) = 77
        g.ColumnWidth_Save()
        ' The key sits under the current user's Software key, followed by the product, the form,
        ' then the grid name joined to its tag with a dash. Value names are zero-based, and column
        ' 2 is saved too, with 80.
        Dim key = "HKEY_CURRENT_USER\Software\GARVAREN Informatica srl\" & g.Parent.ProductName.Trim() & "\" & form & "\grid-vendite"
        Assert.Equal("77", Registry.GetValue(key, "Colonna_0", Nothing))
        Assert.Equal("80", Registry.GetValue(key, "Colonna_1", Nothing))
        ' This grid has no tag, so its key differs and loading leaves its 99 in place.
        Dim other = OnForm(form)
        other.ColWidth(1) = 99
        other.ColumnWidth_Load()
        Assert.Equal(99, other.ColWidth(1))
    End Sub

    <Fact>
    Public Sub RedrawAndTextTip()
        Dim g = NewGrid()
        Dim count = 0
        ' RedrawExecuted fires on each assignment, whether False or True, so the count reaches 2.
        AddHandler g.RedrawExecuted, Sub(s) count += 1
        g.Redraw = False
        Assert.False(g.Redraw)
        g.Redraw = True
        Assert.True(g.Redraw)
        Assert.Equal(2, count)
        g.TextTip = "suggerimento"
        Assert.Equal("suggerimento", g.TextTip)
    End Sub

End Class
