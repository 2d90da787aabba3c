Imports T = GARVAREN.milaBex.CellTypeConstants

''' <summary>The rules that the features rest on: indices, the combo list, the cursor-bound properties.</summary>
Public Class RuleTests

    <Fact>
    Public Sub IndexRules_ZeroAndNegativeMeanTheFirstCell()
        Dim g = GridTests.NewGrid()
        ' Zero and negative indices fall back to the first cell, so (0,0), (-3,-1) and (0,-2) all
        ' reach cell (1,1).
        g.SetText(0, 0, "a")
        Assert.Equal("a", g.GetText(1, 1))
        g.SetText(-3, -1, "b")
        Assert.Equal("b", g.GetText(0, -2))
        g.SetValue(0, 0, 5)
        Assert.Equal(5, g.GetValue(1, 1))
        g.ColHeader_SetText(0, "h")
        Assert.Equal("h", g.ColHeader_GetText(1))
        g.rowColor(0, Color.Red, Color.Black)
        Assert.Equal(Color.Red, g.Cell_BackColor(-1, 1))
        ' Row 7 and column 5 lie outside the 4 by 6 grid, and reads there give Nothing and an
        ' empty string.
        Assert.Null(g.GetValue(1, 7))
        Assert.Equal("", g.GetText(5, 1))
    End Sub

    <Fact>
    Public Sub ComboList_RoundTripsAndCoversLines()
        Dim g = GridTests.NewGrid()
        ' On a General cell the list reads "0", and setting a list does not turn the cell into a
        ' combo.
        Assert.Equal("0", g.TypeComboBoxList(1, 1))
        g.TypeComboBoxList(1, 1) = "a" & vbTab & "b"
        Assert.Equal(T.CellTypeGeneral, g.Cell_Type(1, 1))
        g.Cell_Type(1, 1) = T.CellTypeComboBox
        g.TypeComboBoxList(1, 1) = "Sì" & vbTab & "No" & vbTab & "Forse"
        Assert.Equal("Sì" & vbTab & "No" & vbTab & "Forse", g.TypeComboBoxList(1, 1))
        g.TypeComboBoxList(1, 1) = ""
        Assert.Equal("", g.TypeComboBoxList(1, 1))
        g.ActiveSheet.Columns(2).CellType = New FarPoint.Win.Spread.CellType.ComboBoxCellType()
        ' A row index of -1 writes the list to column 3's combo type, stored in Columns(2). It is
        ' split on tabs into items, and cells in that column then read as combo.
        g.TypeComboBoxList(3, -1) = "x" & vbTab & "y"
        Assert.Equal({"x", "y"}, CType(g.ActiveSheet.Columns(2).CellType, Object).Items)
        Assert.Equal(T.CellTypeComboBox, g.Cell_Type(3, 4))
    End Sub

    <Fact>
    Public Sub ComboCurSel_ReadsIndexAndText()
        Dim g = GridTests.NewGrid()
        ' A cell that is not a combo reports -1, both as an index and as text. Once a list is set,
        ' the selection text reads "0".
        Assert.Equal(-1, g.TypeComboBoxCurSel(1, 1))
        Assert.Equal("-1", g.TypeComboBoxCurSelText(1, 1))
        g.Cell_Type(1, 1) = T.CellTypeComboBox
        g.TypeComboBoxList(1, 1) = "Sì" & vbTab & "No"
        Assert.Equal("0", g.TypeComboBoxCurSelText(1, 1))
        g.ActiveCol = 1
        g.ActiveRow = 1
        ' Without indices, TypeComboBoxCurSel uses the active cell.
        g.TypeComboBoxCurSel = 1
        Assert.Equal(1, g.TypeComboBoxCurSel)
    End Sub

    <Fact>
    Public Sub DecimalPlaces_ColumnBranchAndOtherTypes()
        Dim g = GridTests.NewGrid()
        g.ActiveSheet.Columns(1).CellType = New FarPoint.Win.Spread.CellType.NumberCellType()
        ' Column 2 has a number type at the column level. Setting row 3 afterwards leaves the
        ' value read at row 0 unchanged, while the General cell (1,1) gives 0 and an empty
        ' separator.
        g.TypeFloatDecimalPlaces(2, 0) = 4
        Assert.Equal(4, g.TypeFloatDecimalPlaces(2, 0))
        g.TypeFloatDecimalPlaces(2, 3) = 1
        Assert.Equal(1, g.TypeFloatDecimalPlaces(2, 3))
        Assert.Equal(4, g.TypeFloatDecimalPlaces(2, 0))
        Assert.Equal(0, g.TypeFloatDecimalPlaces(1, 1))
        Assert.Equal("", g.TypeNumberSeparator(1, 1))
    End Sub

    <Fact>
    Public Sub Hidden_WithoutIndexTakesTheCursorColumn()
        Dim g = GridTests.NewGrid()
        Dim seen = 0
        AddHandler g.ColumnHiddenChanged, Sub(s, c, i) seen += 1
        g.Col = 3
        ' Without an index, colHidden uses the cursor's Col, so Col 3 hides Columns(2). The event
        ' fires on both hide and show.
        g.colHidden = True
        Assert.False(g.ActiveSheet.Columns(2).Visible)
        g.colHidden = False
        Assert.True(g.ActiveSheet.Columns(2).Visible)
        Assert.Equal(2, seen)
    End Sub

End Class
