''' <summary>A host program: a form with a milaBex grid holding a few columns and rows.</summary>
Module Program
    Sub Main()
        Application.EnableVisualStyles()
        Dim form As New Form With {.Text = "milaBex", .Name = "frmExample", .ClientSize = New Size(560, 300)}
        Dim grid As New milaBex With {.Dock = DockStyle.Fill}
        form.Controls.Add(grid)
        grid.MaxCols = 4
        grid.MaxRows = 8
        ' ColHeader_SetText discards any exception, so the column count is set before the labels
        ' are written.
        grid.ColHeader_SetText(1, "Codice")
        grid.ColHeader_SetText(2, "Descrizione")
        grid.ColHeader_SetText(3, "Prezzo")
        grid.ColHeader_SetText(4, "Consegna")
        grid.ColWidth(2) = 200
        For r = 1 To grid.MaxRows
            grid.Cell_Type(3, r) = milaBex.CellTypeConstants.CellTypeNumber
            grid.Cell_Type(4, r) = milaBex.CellTypeConstants.CellTypeDate
        Next
        grid.SetValue(1, 1, "A-001") : grid.SetValue(2, 1, "Vite a brugola") : grid.SetValue(3, 1, 0.35) : grid.SetValue(4, 1, #3/15/2026#)
        grid.SetValue(1, 2, "A-002") : grid.SetValue(2, 2, "Dado M6") : grid.SetValue(3, 2, 0.12) : grid.SetValue(4, 2, #4/2/2026#)
        grid.SetValue(1, 3, "B-100") : grid.SetValue(2, 3, "Rondella") : grid.SetValue(3, 3, 1.5) : grid.SetValue(4, 3, #5/20/2026#)
        grid.rowColor(2, Color.LightYellow, Color.DarkBlue)
        grid.FontBold(2, 1) = True
        ' A negative row is passed on as -1 rather than clamped, while column 3 becomes zero-based
        ' 2, the Prezzo column; with GreaterThan and "1", a price such as 1.5 in row 3 matches and
        ' 0.35 does not.
        grid.SetConditionalFormat(-1, 3, FarPoint.Win.Spread.ComparisonOperator.GreaterThan, "1", "", Color.MistyRose, Color.DarkRed)
        ' The column count grows after the data is written, so the header for column 5 can only be
        ' set after this line.
        grid.MaxCols = 5
        grid.ColHeader_SetText(5, "Note interne")
        grid.colHidden(5) = True
        Application.Run(form)
    End Sub
End Module
