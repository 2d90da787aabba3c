' Stand-in for the spreadsheet control's sheet model, written from milaBex's calls alone: rows,
' columns and cells with their values, texts, types, colours, fonts, locks and sizes.
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model

Namespace FarPoint.Win.Spread

    ''' <summary>What a cell, a row or a column holds of its own; Nothing or Empty where none was set.</summary>
    Friend Class CellData
        Public Value As Object
        Public Formula As String
        Public CellType As ICellType
        Public BackColor As Color
        Public ForeColor As Color
        Public Font As Font
        Public HorizontalAlignment As CellHorizontalAlignment
        Public VerticalAlignment As CellVerticalAlignment
        Public Locked As Boolean?
        Public Size As Single
        Public Visible As Boolean = True
        Public Label As String
        ''' <summary>A row's cells by column index.</summary>
        Public Cells As Dictionary(Of Integer, CellData)
    End Class

    Friend Class ConditionalFormat
        Public Row, Column As Integer
        Public Style As NamedStyle
        Public Operator_ As ComparisonOperator
        Public FirstValue, LastValue As String
    End Class

    ''' <summary>
    ''' The style members that cells, rows and columns share. A getter reads the first target, a
    ''' setter writes every target.
    ''' </summary>
    Public MustInherit Class StyleTarget
        Friend MustOverride Function Targets() As IEnumerable(Of CellData)

        Public Property BackColor As Color
            Get
                Return Targets().First().BackColor
            End Get
            Set(value As Color)
                Apply(Sub(d) d.BackColor = value)
            End Set
        End Property

        Public Property ForeColor As Color
            Get
                Return Targets().First().ForeColor
            End Get
            Set(value As Color)
                Apply(Sub(d) d.ForeColor = value)
            End Set
        End Property

        Public Property Font As Font
            Get
                Return Targets().First().Font
            End Get
            Set(value As Font)
                Apply(Sub(d) d.Font = value)
            End Set
        End Property

        Public Property CellType As ICellType
            Get
                Return Targets().First().CellType
            End Get
            Set(value As ICellType)
                Apply(Sub(d) d.CellType = value)
            End Set
        End Property

        Public Property HorizontalAlignment As CellHorizontalAlignment
            Get
                Return Targets().First().HorizontalAlignment
            End Get
            Set(value As CellHorizontalAlignment)
                Apply(Sub(d) d.HorizontalAlignment = value)
            End Set
        End Property

        Public Property VerticalAlignment As CellVerticalAlignment
            Get
                Return Targets().First().VerticalAlignment
            End Get
            Set(value As CellVerticalAlignment)
                Apply(Sub(d) d.VerticalAlignment = value)
            End Set
        End Property

        Public Overridable Property Locked As Boolean
            Get
                Return Targets().First().Locked.GetValueOrDefault()
            End Get
            Set(value As Boolean)
                Apply(Sub(d) d.Locked = value)
            End Set
        End Property

        Friend Sub Apply(change As Action(Of CellData))
            For Each d In Targets().ToList()
                change(d)
            Next
            Sheet.Changed()
        End Sub

        Friend MustOverride ReadOnly Property Sheet As SheetView
    End Class

    ''' <summary>One cell, or every cell of a block; -1 as a row or column means all of them.</summary>
    Public Class Cell
        Inherits StyleTarget
        Private ReadOnly _sheet As SheetView
        Private ReadOnly _row, _column, _row2, _column2 As Integer

        Friend Sub New(sheet As SheetView, row As Integer, column As Integer, row2 As Integer, column2 As Integer)
            If row < -1 OrElse row >= sheet.RowCount OrElse row2 >= sheet.RowCount Then Throw New ArgumentOutOfRangeException(NameOf(row))
            If column < -1 OrElse column >= sheet.ColumnCount OrElse column2 >= sheet.ColumnCount Then Throw New ArgumentOutOfRangeException(NameOf(column))
            _sheet = sheet
            _row = row : _column = column : _row2 = row2 : _column2 = column2
        End Sub

        Friend Overrides ReadOnly Property Sheet As SheetView
            Get
                Return _sheet
            End Get
        End Property

        Friend Overrides Iterator Function Targets() As IEnumerable(Of CellData)
            Dim firstRow = Math.Max(_row, 0), lastRow = If(_row < 0, _sheet.RowCount - 1, Math.Max(_row, _row2))
            Dim firstCol = Math.Max(_column, 0), lastCol = If(_column < 0, _sheet.ColumnCount - 1, Math.Max(_column, _column2))
            For r = firstRow To lastRow
                For c = firstCol To lastCol
                    Yield _sheet.CellAt(r, c)
                Next
            Next
        End Function

        Public Property Value As Object
            Get
                Return _sheet.GetValue(Math.Max(_row, 0), Math.Max(_column, 0))
            End Get
            Set(value As Object)
                Apply(Sub(d) d.Value = value)
            End Set
        End Property

        Public Property Text As String
            Get
                Return _sheet.GetText(Math.Max(_row, 0), Math.Max(_column, 0))
            End Get
            Set(value As String)
                _sheet.SetText(Math.Max(_row, 0), Math.Max(_column, 0), value)
            End Set
        End Property

        ''' <summary>A cell is locked by its own setting, else by its row's, its column's, then the sheet's.</summary>
        Public Overrides Property Locked As Boolean
            Get
                Return _sheet.IsLocked(Math.Max(_row, 0), Math.Max(_column, 0))
            End Get
            Set(value As Boolean)
                MyBase.Locked = value
            End Set
        End Property
    End Class

    ''' <summary>A row, or with a count a run of rows that Remove takes away together.</summary>
    Public Class Row
        Inherits StyleTarget
        Private ReadOnly _sheet As SheetView
        Private ReadOnly _index, _count As Integer

        Friend Sub New(sheet As SheetView, index As Integer, count As Integer)
            If index < 0 OrElse index + count > sheet.RowCount Then Throw New ArgumentOutOfRangeException(NameOf(index))
            _sheet = sheet : _index = index : _count = count
        End Sub

        Friend Overrides ReadOnly Property Sheet As SheetView
            Get
                Return _sheet
            End Get
        End Property

        Friend Overrides Iterator Function Targets() As IEnumerable(Of CellData)
            Yield _sheet.RowData(_index)
        End Function

        Public Property Height As Single
            Get
                Return _sheet.RowData(_index).Size
            End Get
            Set(value As Single)
                Apply(Sub(d) d.Size = value)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _sheet.RowData(_index).Visible
            End Get
            Set(value As Boolean)
                Apply(Sub(d) d.Visible = value)
            End Set
        End Property

        Public Sub Remove()
            _sheet.Rows.Remove(_index, _count)
        End Sub

        ''' <summary>The height that shows the tallest text of the row's cells in their fonts.</summary>
        Public Function GetPreferredHeight() As Single
            Dim best As Single = 0
            For c = 0 To _sheet.ColumnCount - 1
                best = Math.Max(best, _sheet.MeasureText(_index, c).Height)
            Next
            Return best
        End Function
    End Class

    Public Class Column
        Inherits StyleTarget
        Private ReadOnly _sheet As SheetView
        Private ReadOnly _index As Integer

        Friend Sub New(sheet As SheetView, index As Integer)
            If index < 0 OrElse index >= sheet.ColumnCount Then Throw New ArgumentOutOfRangeException(NameOf(index))
            _sheet = sheet : _index = index
        End Sub

        Friend Overrides ReadOnly Property Sheet As SheetView
            Get
                Return _sheet
            End Get
        End Property

        Friend Overrides Iterator Function Targets() As IEnumerable(Of CellData)
            Yield _sheet.ColumnData(_index)
        End Function

        Public Property Width As Single
            Get
                Return _sheet.ColumnData(_index).Size
            End Get
            Set(value As Single)
                Apply(Sub(d) d.Size = value)
            End Set
        End Property

        Public Property Visible As Boolean
            Get
                Return _sheet.ColumnData(_index).Visible
            End Get
            Set(value As Boolean)
                Apply(Sub(d) d.Visible = value)
            End Set
        End Property

        ''' <summary>The text of the column's header.</summary>
        Public Property Label As String
            Get
                Return _sheet.ColumnData(_index).Label
            End Get
            Set(value As String)
                Apply(Sub(d) d.Label = value)
            End Set
        End Property

        ''' <summary>The width that shows the widest text of the column's cells in their fonts.</summary>
        Public Function GetPreferredWidth() As Single
            Dim best As Single = 0
            For r = 0 To _sheet.RowCount - 1
                best = Math.Max(best, _sheet.MeasureText(r, _index).Width)
            Next
            Return best
        End Function
    End Class

    Public Class Cells
        Private ReadOnly _sheet As SheetView

        Friend Sub New(sheet As SheetView)
            _sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(row As Integer, column As Integer) As Cell
            Get
                Return New Cell(_sheet, row, column, row, column)
            End Get
        End Property

        Default Public ReadOnly Property Item(row As Integer, column As Integer, row2 As Integer, column2 As Integer) As Cell
            Get
                Return New Cell(_sheet, row, column, row2, column2)
            End Get
        End Property

        Public Function [Get](row As Integer, column As Integer) As Cell
            Return Item(row, column)
        End Function
    End Class

    Public Class RowCollection
        Private ReadOnly _sheet As SheetView

        Friend Sub New(sheet As SheetView)
            _sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Row
            Get
                Return New Row(_sheet, index, 1)
            End Get
        End Property

        ''' <summary>The rows from first to last, both included.</summary>
        Default Public ReadOnly Property Item(first As Integer, last As Integer) As Row
            Get
                Return New Row(_sheet, first, last - first + 1)
            End Get
        End Property

        Public Function [Get](index As Integer) As Row
            Return Item(index)
        End Function

        Public Property Count As Integer
            Get
                Return _sheet.RowData.Count
            End Get
            Set(value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException(NameOf(value))
                If value > Count Then Add(Count, value - Count) Else Remove(value, Count - value)
            End Set
        End Property

        Public Sub Add(index As Integer, count As Integer)
            If index < 0 OrElse index > Me.Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
            For i = 1 To count
                _sheet.RowData.Insert(index, New CellData With {.Size = SheetView.DefaultRowHeight, .Cells = New Dictionary(Of Integer, CellData)})
            Next
            _sheet.Changed()
        End Sub

        Public Sub Remove(index As Integer, count As Integer)
            If index < 0 OrElse count < 0 OrElse index + count > Me.Count Then Throw New ArgumentOutOfRangeException(NameOf(index))
            _sheet.RowData.RemoveRange(index, count)
            _sheet.KeepActiveCellInside()
        End Sub
    End Class

    Public Class ColumnCollection
        Private ReadOnly _sheet As SheetView

        Friend Sub New(sheet As SheetView)
            _sheet = sheet
        End Sub

        Default Public ReadOnly Property Item(index As Integer) As Column
            Get
                Return New Column(_sheet, index)
            End Get
        End Property

        Public Function [Get](index As Integer) As Column
            Return Item(index)
        End Function

        Public Property Count As Integer
            Get
                Return _sheet.ColumnData.Count
            End Get
            Set(value As Integer)
                If value < 0 Then Throw New ArgumentOutOfRangeException(NameOf(value))
                While _sheet.ColumnData.Count < value
                    _sheet.ColumnData.Add(New CellData With {.Size = SheetView.DefaultColumnWidth})
                End While
                If _sheet.ColumnData.Count > value Then
                    _sheet.ColumnData.RemoveRange(value, _sheet.ColumnData.Count - value)
                    For Each r In _sheet.RowData
                        For Each c In r.Cells.Keys.Where(Function(k) k >= value).ToList()
                            r.Cells.Remove(c)
                        Next
                    Next
                End If
                _sheet.KeepActiveCellInside()
            End Set
        End Property
    End Class

    Public Class ColumnHeader
        Public ReadOnly Property Columns As ColumnCollection

        Friend Sub New(columns As ColumnCollection)
            Me.Columns = columns
        End Sub
    End Class

    Public Class SheetView
        Friend Const DefaultRowHeight As Single = 20
        Friend Const DefaultColumnWidth As Single = 80
        Friend ReadOnly RowData As New List(Of CellData)
        Friend ReadOnly ColumnData As New List(Of CellData)
        Friend ReadOnly ConditionalFormats As New List(Of ConditionalFormat)
        Friend ReadOnly Selections As New List(Of CellRange)
        Friend ReadOnly Owner As FpSpread
        ''' <summary>The data area's style, which the skin of the grid sets.</summary>
        Friend DefaultStyle As NamedStyle
        Private _activeRow, _activeColumn As Integer
        Private _zoomFactor As Single = 1

        Public ReadOnly Property Rows As RowCollection
        Public ReadOnly Property Columns As ColumnCollection
        Public ReadOnly Property Cells As Cells
        Public ReadOnly Property ColumnHeader As ColumnHeader
        Public Property OperationMode As OperationMode

        Friend Sub New(owner As FpSpread)
            Me.Owner = owner
            Rows = New RowCollection(Me)
            Columns = New ColumnCollection(Me)
            Cells = New Cells(Me)
            ColumnHeader = New ColumnHeader(Columns)
            Rows.Count = 10
            Columns.Count = 5
        End Sub

        Friend Sub Changed()
            If Owner IsNot Nothing Then Owner.Invalidate()
        End Sub

        Public ReadOnly Property RowCount As Integer
            Get
                Return Rows.Count
            End Get
        End Property

        Public ReadOnly Property ColumnCount As Integer
            Get
                Return Columns.Count
            End Get
        End Property

        Public Property ZoomFactor As Single
            Get
                Return _zoomFactor
            End Get
            Set(value As Single)
                _zoomFactor = value
                Changed()
            End Set
        End Property

        ''' <summary>A cell's own data, made when first asked for.</summary>
        Friend Function CellAt(row As Integer, column As Integer) As CellData
            Dim d = FindCell(row, column)
            If d Is Nothing Then
                d = New CellData()
                RowData(row).Cells(column) = d
            End If
            Return d
        End Function

        ''' <summary>A cell's own data, or Nothing when it has none yet.</summary>
        Friend Function FindCell(row As Integer, column As Integer) As CellData
            If column < 0 OrElse column >= ColumnCount Then Throw New ArgumentOutOfRangeException(NameOf(column))
            Dim d As CellData = Nothing
            RowData(row).Cells.TryGetValue(column, d)
            Return d
        End Function

        ''' <summary>The cell's own data, then its row's, then its column's.</summary>
        ''' A row or column of -1 stands for all of them, and leaves out the cell and that level.
        Friend Iterator Function Chain(row As Integer, column As Integer) As IEnumerable(Of CellData)
            Dim own = If(row < 0 OrElse column < 0, Nothing, FindCell(row, column))
            If own IsNot Nothing Then Yield own
            If row >= 0 Then Yield RowData(row)
            If column >= 0 Then Yield ColumnData(column)
        End Function

        Public Function GetCellType(row As Integer, column As Integer) As ICellType
            Dim own = Chain(row, column).Select(Function(d) d.CellType).FirstOrDefault(Function(t) t IsNot Nothing)
            If own Is Nothing AndAlso DefaultStyle IsNot Nothing Then Return DefaultStyle.CellType
            Return own
        End Function

        Friend Function IsLocked(row As Integer, column As Integer) As Boolean
            Dim own = Chain(row, column).FirstOrDefault(Function(d) d.Locked.HasValue)
            If own IsNot Nothing Then Return own.Locked.Value
            Return DefaultStyle IsNot Nothing AndAlso DefaultStyle.Locked
        End Function

        ''' <summary>The colours, font and alignment that a cell shows.</summary>
        Friend Function ShownBackColor(row As Integer, column As Integer) As Color
            Dim c = Chain(row, column).Select(Function(d) d.BackColor).FirstOrDefault(Function(x) Not x.IsEmpty)
            If c.IsEmpty AndAlso DefaultStyle IsNot Nothing Then c = DefaultStyle.BackColor
            Return If(c.IsEmpty, SystemColors.Window, c)
        End Function

        Friend Function ShownForeColor(row As Integer, column As Integer) As Color
            Dim c = Chain(row, column).Select(Function(d) d.ForeColor).FirstOrDefault(Function(x) Not x.IsEmpty)
            If c.IsEmpty AndAlso DefaultStyle IsNot Nothing Then c = DefaultStyle.ForeColor
            Return If(c.IsEmpty, SystemColors.WindowText, c)
        End Function

        Friend Function ShownFont(row As Integer, column As Integer) As Font
            Return If(Chain(row, column).Select(Function(d) d.Font).FirstOrDefault(Function(f) f IsNot Nothing), If(Owner IsNot Nothing, Owner.Font, Control.DefaultFont))
        End Function

        Friend Function ShownAlignment(row As Integer, column As Integer) As CellHorizontalAlignment
            Return Chain(row, column).Select(Function(d) d.HorizontalAlignment).FirstOrDefault(Function(a) a <> CellHorizontalAlignment.General)
        End Function

        Friend Function ShownVerticalAlignment(row As Integer, column As Integer) As CellVerticalAlignment
            Return Chain(row, column).Select(Function(d) d.VerticalAlignment).FirstOrDefault(Function(a) a <> CellVerticalAlignment.General)
        End Function

        ''' <summary>The size of a cell's text in its font, with a small margin.</summary>
        Friend Function MeasureText(row As Integer, column As Integer) As SizeF
            Dim text = GetText(row, column)
            If text = "" Then Return SizeF.Empty
            Dim s = TextRenderer.MeasureText(text, ShownFont(row, column))
            Return New SizeF(s.Width + 6, s.Height + 4)
        End Function

        Public Function GetValue(row As Integer, column As Integer) As Object
            Dim d = FindCell(row, column)
            Return If(d Is Nothing, Nothing, d.Value)
        End Function

        Public Sub SetValue(row As Integer, column As Integer, value As Object)
            CellAt(row, column).Value = value
            Changed()
        End Sub

        ''' <summary>The value as its cell type shows it.</summary>
        Public Function GetText(row As Integer, column As Integer) As String
            Dim value = GetValue(row, column)
            Dim type = GetCellType(row, column)
            If type Is Nothing Then Return If(value Is Nothing, "", value.ToString())
            Return type.Format(value)
        End Function

        ''' <summary>Stores the value that the cell type reads from the text.</summary>
        Public Sub SetText(row As Integer, column As Integer, value As String)
            Dim type = GetCellType(row, column)
            SetValue(row, column, If(type Is Nothing, value, type.Parse(value)))
        End Sub

        Public Function GetFormula(row As Integer, column As Integer) As String
            Dim f = CellAt(row, column).Formula
            Return If(f, "")
        End Function

        ''' <summary>The formula is kept as text; the stand-in has no calculation engine.</summary>
        Public Sub SetFormula(row As Integer, column As Integer, value As String)
            ' Only the formula text is stored here, so GetValue and GetText still return the value
            ' that was set before, whereas Spread calculates the formula and shows its result in
            ' the cell.
            CellAt(row, column).Formula = value
            Changed()
        End Sub

        ''' <summary>The number of rows up to the last one that holds a value.</summary>
        Public ReadOnly Property NonEmptyRowCount As Integer
            Get
                For r = RowData.Count - 1 To 0 Step -1
                    If RowData(r).Cells.Values.Any(Function(d) d.Value IsNot Nothing AndAlso d.Value.ToString() <> "") Then Return r + 1
                Next
                Return 0
            End Get
        End Property

        ''' <summary>Clears the values of a block, and with clearStyle its formatting too.</summary>
        Public Sub ClearRange(row As Integer, column As Integer, rowCount As Integer, columnCount As Integer, clearStyle As Boolean)
            For r = row To Math.Min(row + rowCount, Me.RowCount) - 1
                For c = column To Math.Min(column + columnCount, Me.ColumnCount) - 1
                    If clearStyle Then
                        RowData(r).Cells.Remove(c)
                    Else
                        CellAt(r, c).Value = Nothing
                    End If
                Next
            Next
            Changed()
        End Sub

        ''' <summary>Cells that meet the condition are painted in the style's colours.</summary>
        Public Sub SetConditionalFormat(row As Integer, column As Integer, style As NamedStyle, [operator] As ComparisonOperator, firstValue As String, lastValue As String)
            ConditionalFormats.Add(New ConditionalFormat With {.Row = row, .Column = column, .Style = style, .Operator_ = [operator], .FirstValue = firstValue, .LastValue = lastValue})
            Changed()
        End Sub

        Public Property ActiveRowIndex As Integer
            Get
                Return _activeRow
            End Get
            Set(value As Integer)
                _activeRow = value
                KeepActiveCellInside()
            End Set
        End Property

        Public Property ActiveColumnIndex As Integer
            Get
                Return _activeColumn
            End Get
            Set(value As Integer)
                _activeColumn = value
                KeepActiveCellInside()
            End Set
        End Property

        Public Sub SetActiveCell(row As Integer, column As Integer)
            _activeRow = row
            _activeColumn = column
            KeepActiveCellInside()
        End Sub

        Friend Sub KeepActiveCellInside()
            _activeRow = Math.Max(0, Math.Min(_activeRow, RowCount - 1))
            _activeColumn = Math.Max(0, Math.Min(_activeColumn, ColumnCount - 1))
            Changed()
        End Sub

        Public ReadOnly Property SelectionCount As Integer
            Get
                Return Selections.Count
            End Get
        End Property

        Public Function GetSelection(index As Integer) As CellRange
            Return Selections(index)
        End Function

        Public Function GetSelections() As CellRange()
            Return Selections.ToArray()
        End Function

        ''' <summary>True when a block of more than one cell is selected.</summary>
        Public ReadOnly Property IsBlockSelected As Boolean
            Get
                Return Selections.Any(Function(s) s.RowCount * s.ColumnCount > 1)
            End Get
        End Property

        ''' <summary>Puts a block's texts on the clipboard, a tab between cells and a line per row.</summary>
        Public Sub ClipboardCopy(range As CellRange)
            Dim lines As New List(Of String)
            For r = Math.Max(range.Row, 0) To Math.Min(range.Row + range.RowCount, RowCount) - 1
                Dim texts As New List(Of String)
                For c = Math.Max(range.Column, 0) To Math.Min(range.Column + range.ColumnCount, ColumnCount) - 1
                    texts.Add(GetText(r, c))
                Next
                lines.Add(String.Join(vbTab, texts))
            Next
            Dim text = String.Join(vbCrLf, lines)
            If text = "" Then Clipboard.Clear() Else Clipboard.SetText(text)
        End Sub

        ''' <summary>Pastes the clipboard's text from the active cell on and gives back the block it filled.</summary>
        Public Function ClipboardPaste() As CellRange
            Dim text = Clipboard.GetText()
            If String.IsNullOrEmpty(text) Then Return Nothing
            Dim lines = text.Replace(vbCrLf, vbLf).Replace(vbCr, vbLf).TrimEnd(ChrW(10)).Split(ChrW(10))
            Dim widest = 0
            For i = 0 To lines.Length - 1
                Dim parts = lines(i).Split(ChrW(9))
                widest = Math.Max(widest, parts.Length)
                For j = 0 To parts.Length - 1
                    If _activeRow + i < RowCount AndAlso _activeColumn + j < ColumnCount Then SetText(_activeRow + i, _activeColumn + j, parts(j))
                Next
            Next
            Return New CellRange(_activeRow, _activeColumn, lines.Length, widest)
        End Function
    End Class

End Namespace
