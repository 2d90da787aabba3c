Imports System.Globalization
Imports System.Threading
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports T = GARVAREN.milaBex.CellTypeConstants

''' <summary>The text that a cell shows follows its type, and the grid paints what the sheet holds.</summary>
Public Class DisplayTests
    Implements IDisposable

    ''' <summary>
    ''' The culture is read when the field initialiser runs, before the constructor body replaces
    ''' it, so Dispose can put back whatever the thread had before the test.
    ''' </summary>
    Private ReadOnly _culture As CultureInfo = Thread.CurrentThread.CurrentCulture

    Public Sub New()
        ' Invariant culture fixes "." as the decimal point, "," as the group separator, "¤" as the
        ' currency sign and month/day/year dates, so the strings asserted below do not depend on
        ' the machine's settings.
        Thread.CurrentThread.CurrentCulture = CultureInfo.InvariantCulture
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        ' xUnit disposes the test class instance after each test, so the thread's own culture is
        ' back in place for any other test.
        Thread.CurrentThread.CurrentCulture = _culture
    End Sub

    <Fact>
    Public Sub NumberTextFollowsDecimalPlacesAndSeparator()
        Dim g = GridTests.NewGrid()
        g.Cell_Type(2, 2) = T.CellTypeNumber
        g.SetValue(2, 2, 1234.5)
        ' The decimal places and separator below are set on the grid, not on a cell. The test
        ' expects them to act on cell 2,2, so that cell is made active first.
        g.ActiveCol = 2
        g.ActiveRow = 2
        g.TypeFloatDecimalPlaces = 3
        Assert.Equal("1234.500", g.GetText(2, 2))
        g.TypeNumberSeparatorShow = True
        Assert.Equal("1,234.500", g.GetText(2, 2))
        g.TypeNumberSeparator = "'"
        Assert.Equal("1'234.500", g.GetText(2, 2))
        ' Parsing has to strip the custom separator as well: "2'000.5" must be stored as the
        ' number 2000.5, not kept as text.
        g.SetText(2, 2, "2'000.5")
        Assert.Equal(2000.5, g.GetValue(2, 2))
    End Sub

    <Fact>
    Public Sub ComboShowsTheSelectedItem()
        Dim g = GridTests.NewGrid()
        g.Cell_Type(1, 2) = T.CellTypeComboBox
        ' The items are separated by a tab. Index 1 is the second item, "No".
        g.TypeComboBoxList(1, 2) = "Sì" & vbTab & "No"
        g.TypeComboBoxCurSel(1, 2) = 1
        Assert.Equal("No", g.TypeComboBoxCurSelText(1, 2))
        ' Setting the text selects the matching item, so "Sì" moves the selection back to index 0.
        g.SetText(1, 2, "Sì")
        Assert.Equal(0, g.TypeComboBoxCurSel(1, 2))
    End Sub

    <Fact>
    Public Sub FormatAndParse_ByType()
        Dim check As New CheckBoxCellType()
        Assert.Equal("True", check.Format(1))
        Assert.Equal("False", check.Format(False))
        Assert.Equal("", check.Format(Nothing))
        Assert.Equal(True, check.Parse("True"))
        Assert.Equal(False, check.Parse("0"))
        ' With EditorValue 0 the combo stores the item text, so "b" passes through both ways. With
        ' EditorValue 1, a value of 5 beyond the two items formats as "", and an unknown "z"
        ' parses back unchanged.
        Dim combo As New ComboBoxCellType With {.Items = {"a", "b"}, .EditorValue = 0}
        Assert.Equal("b", combo.Format("b"))
        Assert.Equal("b", combo.Parse("b"))
        combo.EditorValue = 1
        Assert.Equal("", combo.Format(5))
        Assert.Equal("z", combo.Parse("z"))
        ' With zero places, 2.6 rounds to "3". Non-numeric text formats as itself but parses to
        ' Nothing.
        Dim number As New NumberCellType With {.DecimalPlaces = 0}
        Assert.Equal("3", number.Format(2.6))
        Assert.Equal("abc", number.Format("abc"))
        Assert.Null(number.Parse("abc"))
        ' "¤" is the invariant currency sign. The percent type multiplies by 100 and adds " %", so
        ' 0.5 shows "50 %", and "25 %" parses back to 0.25.
        Assert.Equal("¤1.50", New CurrencyCellType With {.DecimalPlaces = 2}.Format(1.5))
        Assert.Equal(1.5, New CurrencyCellType().Parse("¤1.50"))
        Assert.Equal("50 %", New PercentCellType().Format(0.5))
        Assert.Equal(0.25, New PercentCellType().Parse("25 %"))
        Dim dates As New DateTimeCellType()
        ' A date at midnight shows only month/day/year; a time of day adds hours and minutes.
        ' Parse also accepts ISO text and returns text it cannot read as is.
        Assert.Equal("03/15/2026", dates.Format(#3/15/2026#))
        Assert.Equal("03/15/2026 10:30", dates.Format(#3/15/2026 10:30:00 AM#))
        Assert.Equal(#3/15/2026#, dates.Parse("2026-03-15"))
        Assert.Equal("x", dates.Parse("x"))
        Assert.Null(New GeneralCellType().Parse(""))
        Assert.Equal("TextCellType", New TextCellType().ToString())
    End Sub

    Private Shared Function Paint(g As milaBex) As Bitmap
        ' The control is sized to the bitmap so headers and cells land at the pixel positions the
        ' tests sample.
        g.Size = New Size(400, 200)
        Dim bmp As New Bitmap(400, 200)
        g.DrawToBitmap(bmp, New Rectangle(0, 0, 400, 200))
        Return bmp
    End Function

    <Fact>
    Public Sub PaintShowsColoursConditionsAndHidesColumns()
        Dim g = GridTests.NewGrid()
        g.SetValue(1, 1, 5)
        g.SetValue(1, 2, 50)
        ' Row -1 applies the rule to all of column 1. Row 1 (5) stays white, and row 2 (50 > 10)
        ' turns red.
        g.SetConditionalFormat(-1, 1, ComparisonOperator.GreaterThan, "10", "", Color.Red, Color.White)
        g.rowColor(3, Color.Blue, Color.White)
        g.ActiveRow = 6
        ' Column 1 begins at x 40 (the row header), row 1 at y 20 (the column header); both are 80 x 20.
        Dim bmp = Paint(g)
        Assert.Equal(Color.White.ToArgb(), bmp.GetPixel(45, 23).ToArgb())
        Assert.Equal(Color.Red.ToArgb(), bmp.GetPixel(45, 43).ToArgb())
        Assert.Equal(Color.Blue.ToArgb(), bmp.GetPixel(45, 63).ToArgb())
        g.SetValue(2, 1, 1)
        ' Hiding column 1 moves column 2 to x 40, so pixel (45,23) now samples cell 2,1 and its
        ' green.
        g.colHidden(1) = True
        g.Cell_BackColor(2, 1) = Color.Green
        bmp = Paint(g)
        Assert.Equal(Color.Green.ToArgb(), bmp.GetPixel(45, 23).ToArgb())
        g.Zoom = 200
        bmp = Paint(g)
        ' At zoom 200 the headers double: column 2 begins at x 80 and row 1 at y 40, so (85,45)
        ' again falls just inside cell 2,1.
        Assert.Equal(Color.Green.ToArgb(), bmp.GetPixel(85, 45).ToArgb())
    End Sub

    <Fact>
    Public Sub ConditionsCompareNumbersAsNumbersAndBetweenBothEnds()
        Dim g = GridTests.NewGrid(1, 6)
        Dim values = {"9", "100", "abc", "15", "20", "21"}
        For r = 1 To 6
            ' Numeric strings are stored as Double and "abc" as text, so the rules meet both kinds
            ' of value.
            g.SetValue(1, r, If(IsNumeric(values(r - 1)), CDbl(values(r - 1)), values(r - 1)))
        Next
        ' The expected colours trace as: 9 white; 100 white, because it is compared as a number,
        ' whereas as text it would sort between "10" and "20"; "abc" blue from its own rule; 15
        ' and 20 red, since Between includes both ends; 21 green via NotBetween.
        g.SetConditionalFormat(-1, 1, ComparisonOperator.Between, "10", "20", Color.Red, Color.White)
        g.SetConditionalFormat(3, 1, ComparisonOperator.EqualTo, "abc", "", Color.Blue, Color.White)
        g.SetConditionalFormat(6, 1, ComparisonOperator.NotBetween, "10", "20", Color.Green, Color.White)
        Dim bmp = Paint(g)
        ' y = 23 + 20 * i samples rows 1 to 6 of column 1, three pixels below each row's top edge.
        Dim shown = Enumerable.Range(0, 6).Select(Function(i) bmp.GetPixel(45, 23 + 20 * i).ToArgb()).ToArray()
        Assert.Equal({Color.White.ToArgb(), Color.White.ToArgb(), Color.Blue.ToArgb(), Color.Red.ToArgb(), Color.Red.ToArgb(), Color.Green.ToArgb()}, shown)
    End Sub

End Class
