' Stand-in for the commercial spreadsheet control that milaBex inherits, written from milaBex's
' calls alone: a Windows Forms control that holds one sheet and paints it plainly.
Imports System.ComponentModel
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model

Namespace FarPoint.Win.Spread

    Public Class FpSpread
        Inherits Control
        Implements ISupportInitialize

        Private Const HeaderHeight As Single = 20
        Private Const RowHeaderWidth As Single = 40
        Private _skin As SpreadSkin
        Private _topRow, _leftColumn As Integer
        Private ReadOnly _inputMaps As New Dictionary(Of InputMapMode, InputMap)

        ''' <summary>
        ''' The grid holds this one sheet, created with it and never replaced. The library's control
        ''' keeps a collection of sheets and lets the active one be set.
        ''' </summary>
        Public ReadOnly Property ActiveSheet As SheetView
        ''' <summary>
        ''' Neither bar is ever drawn, and the two policies below are never read. The view scrolls
        ''' only by the wheel, the keys and ShowActiveCell, whereas the library's control shows
        ''' scroll bars as its policies say.
        ''' </summary>
        Public ReadOnly Property HorizontalScrollBar As New FpScrollBar
        Public ReadOnly Property VerticalScrollBar As New FpScrollBar
        Public Property HorizontalScrollBarPolicy As ScrollBarPolicy
        Public Property VerticalScrollBarPolicy As ScrollBarPolicy
        Public Property BorderStyle As BorderStyle
        ''' <summary>
        ''' TextTipPolicy is never read, so tips are fetched for every cell the mouse rests on. In
        ''' the library, TextTipFetch comes only when the policy turns text tips on.
        ''' </summary>
        Public Property TextTipPolicy As TextTipPolicy
        ''' <summary>How long, in milliseconds, the mouse rests on a cell before its tip is fetched.</summary>
        Public Property TextTipDelay As Integer = 500

        Public Sub New()
            ActiveSheet = New SheetView(Me)
            SetStyle(ControlStyles.OptimizedDoubleBuffer Or ControlStyles.AllPaintingInWmPaint Or ControlStyles.UserPaint Or ControlStyles.Selectable Or ControlStyles.ResizeRedraw, True)
        End Sub

        ''' <summary>The skin gives the sheet its default style.</summary>
        Public Property Skin As SpreadSkin
            Get
                Return _skin
            End Get
            Set(value As SpreadSkin)
                _skin = value
                ActiveSheet.DefaultStyle = If(value Is Nothing, Nothing, value.DefaultStyle)
                Invalidate()
            End Set
        End Property

        Public ReadOnly Property ZoomFactor As Single
            Get
                Return ActiveSheet.ZoomFactor
            End Get
        End Property

        ''' <summary>The keys that start actions; F2 starts editing the active cell.</summary>
        Public Function GetInputMap(mode As InputMapMode) As InputMap
            If Not _inputMaps.ContainsKey(mode) Then
                _inputMaps(mode) = New InputMap()
                If mode = InputMapMode.WhenFocused Then _inputMaps(mode).Put(New Keystroke(Keys.F2, Keys.None), SpreadActions.StartEditing)
            End If
            Return _inputMaps(mode)
        End Function

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
            OnBeginInit()
        End Sub

        ''' <summary>Runs when the host starts initialising the grid.</summary>
        Protected Overridable Sub OnBeginInit()
        End Sub

        Private Sub EndInit() Implements ISupportInitialize.EndInit
            Invalidate()
        End Sub

#Region "Layout"

        Private Function Scaled(size As Single) As Integer
            Return CInt(Math.Round(size * ZoomFactor))
        End Function

        ''' <summary>The visible columns from the first scrolled one, with their left edge and width.</summary>
        Friend Iterator Function ShownColumns() As IEnumerable(Of (Index As Integer, Left As Integer, Width As Integer))
            Dim x = Scaled(RowHeaderWidth)
            For c = _leftColumn To ActiveSheet.ColumnCount - 1
                If x >= ClientSize.Width Then Exit For
                Dim d = ActiveSheet.ColumnData(c)
                If d.Visible Then
                    Yield (c, x, Scaled(d.Size))
                    x += Scaled(d.Size)
                End If
            Next
        End Function

        ''' <summary>The visible rows from the first scrolled one, with their top edge and height.</summary>
        Friend Iterator Function ShownRows() As IEnumerable(Of (Index As Integer, Top As Integer, Height As Integer))
            Dim y = Scaled(HeaderHeight)
            For r = _topRow To ActiveSheet.RowCount - 1
                If y >= ClientSize.Height Then Exit For
                Dim d = ActiveSheet.RowData(r)
                If d.Visible Then
                    Yield (r, y, Scaled(d.Size))
                    y += Scaled(d.Size)
                End If
            Next
        End Function

        ''' <summary>Scrolls so that the active cell shows.</summary>
        Public Sub ShowActiveCell(vertical As VerticalPosition, horizontal As HorizontalPosition)
            ' The two positions are ignored: the view scrolls only as far as it must to show the
            ' cell. The library's control places the cell at the top, centre, bottom or nearest
            ' edge as asked.
            Dim sheet = ActiveSheet
            If sheet.ActiveRowIndex < _topRow Then _topRow = sheet.ActiveRowIndex
            If sheet.ActiveColumnIndex < _leftColumn Then _leftColumn = sheet.ActiveColumnIndex
            While _topRow < sheet.ActiveRowIndex AndAlso Not FullyShown(ShownRows().Select(Function(r) (r.Index, r.Top + r.Height)), sheet.ActiveRowIndex, ClientSize.Height)
                _topRow += 1
            End While
            While _leftColumn < sheet.ActiveColumnIndex AndAlso Not FullyShown(ShownColumns().Select(Function(c) (c.Index, c.Left + c.Width)), sheet.ActiveColumnIndex, ClientSize.Width)
                _leftColumn += 1
            End While
            Invalidate()
        End Sub

        Private Shared Function FullyShown(items As IEnumerable(Of (Index As Integer, Far As Integer)), index As Integer, limit As Integer) As Boolean
            Return items.Any(Function(i) i.Index = index AndAlso i.Far <= limit)
        End Function

#End Region

#Region "Mouse and keyboard"

        ''' <summary>The cell events carry the 0-based cell.</summary>
        Public Event CellClick As EventHandler(Of EditorNotifyEventArgs)
        ''' <summary>
        ''' CellClick and CellDoubleClick carry only the cell here. The library's click arguments
        ''' also give the mouse button, the point and whether a header was hit.
        ''' </summary>
        Public Event CellDoubleClick As EventHandler(Of EditorNotifyEventArgs)
        ''' <summary>A click on a check box or button cell.</summary>
        Public Event ButtonClicked As EventHandler(Of EditorNotifyEventArgs)
        ''' <summary>Before the active cell moves; Cancel keeps it where it is.</summary>
        Public Event LeaveCell As EventHandler(Of LeaveCellEventArgs)
        Public Event ColumnWidthChanged As EventHandler(Of ColumnWidthChangedEventArgs)
        Public Event RowHeightChanged As EventHandler(Of RowHeightChangedEventArgs)
        Public Event ClipboardPasting As EventHandler(Of ClipboardPastingEventArgs)
        Public Event ClipboardPasted As EventHandler(Of ClipboardPastedEventArgs)
        ''' <summary>After the person changed the zoom with Ctrl and the mouse wheel.</summary>
        Public Event UserZooming As EventHandler(Of ZoomEventArgs)
        ''' <summary>When the mouse has rested on a cell for TextTipDelay.</summary>
        Public Event TextTipFetch As EventHandler(Of TextTipFetchEventArgs)

        Private Const Grip As Integer = 3
        Private _resizeColumn As Integer = -1, _resizeRow As Integer = -1
        Private _anchorRow, _anchorColumn As Integer
        Private _selecting, _controlDown As Boolean
        Private _pressed As (Row As Integer, Column As Integer) = (-1, -1)
        Private _tipCell As (Row As Integer, Column As Integer) = (-1, -1)
        Private WithEvents _tipTimer As New Timer()
        Private ReadOnly _tip As New ToolTip()

        ''' <summary>The text-tip timer stops with the grid, so that it never fires on a disposed one.</summary>
        Protected Overrides Sub Dispose(disposing As Boolean)
            If disposing Then
                _tipTimer.Dispose()
                _tip.Dispose()
            End If
            MyBase.Dispose(disposing)
        End Sub

        ''' <summary>The cell under a point, or (-1, -1).</summary>
        Private Function CellAt(p As Point) As (Row As Integer, Column As Integer)
            Dim row = ShownRows().Where(Function(r) p.Y >= r.Top AndAlso p.Y < r.Top + r.Height).Select(Function(r) r.Index).DefaultIfEmpty(-1).First()
            Dim col = ShownColumns().Where(Function(c) p.X >= c.Left AndAlso p.X < c.Left + c.Width).Select(Function(c) c.Index).DefaultIfEmpty(-1).First()
            Return If(row < 0 OrElse col < 0, (-1, -1), (row, col))
        End Function

        ''' <summary>The column whose right border in the column header is under a point, or -1.</summary>
        Private Function ColumnBorderAt(p As Point) As Integer
            If p.Y >= Scaled(HeaderHeight) Then Return -1
            Return ShownColumns().Where(Function(c) Math.Abs(p.X - (c.Left + c.Width)) <= Grip).Select(Function(c) c.Index).DefaultIfEmpty(-1).First()
        End Function

        ''' <summary>The row whose lower border in the row header is under a point, or -1.</summary>
        Private Function RowBorderAt(p As Point) As Integer
            If p.X >= Scaled(RowHeaderWidth) Then Return -1
            Return ShownRows().Where(Function(r) Math.Abs(p.Y - (r.Top + r.Height)) <= Grip).Select(Function(r) r.Index).DefaultIfEmpty(-1).First()
        End Function

        ''' <summary>Makes a cell the active one, raising LeaveCell for the old one first.</summary>
        Private Function MoveTo(row As Integer, column As Integer) As Boolean
            Dim sheet = ActiveSheet
            row = Math.Max(0, Math.Min(row, sheet.RowCount - 1))
            column = Math.Max(0, Math.Min(column, sheet.ColumnCount - 1))
            If row = sheet.ActiveRowIndex AndAlso column = sheet.ActiveColumnIndex Then Return True
            Dim e As New LeaveCellEventArgs(sheet.ActiveRowIndex, sheet.ActiveColumnIndex, row, column)
            RaiseEvent LeaveCell(Me, e)
            If e.Cancel Then Return False
            sheet.SetActiveCell(row, column)
            ShowActiveCell(VerticalPosition.Nearest, HorizontalPosition.Nearest)
            Return True
        End Function

        ''' <summary>Selects the block from the anchor to a cell; a single cell selects nothing.</summary>
        Private Sub SelectTo(row As Integer, column As Integer)
            Dim sheet = ActiveSheet
            row = Math.Max(0, Math.Min(row, sheet.RowCount - 1))
            column = Math.Max(0, Math.Min(column, sheet.ColumnCount - 1))
            sheet.Selections.Clear()
            If row <> _anchorRow OrElse column <> _anchorColumn Then
                sheet.Selections.Add(New CellRange(Math.Min(row, _anchorRow), Math.Min(column, _anchorColumn), Math.Abs(row - _anchorRow) + 1, Math.Abs(column - _anchorColumn) + 1))
            End If
            Invalidate()
        End Sub

        Private Sub StartSelection()
            _anchorRow = ActiveSheet.ActiveRowIndex
            _anchorColumn = ActiveSheet.ActiveColumnIndex
            ActiveSheet.Selections.Clear()
            Invalidate()
        End Sub

        Protected Overrides Sub OnMouseDown(e As MouseEventArgs)
            MyBase.OnMouseDown(e)
            Focus()
            _pressed = (-1, -1)
            If e.Button <> MouseButtons.Left Then Return
            _resizeColumn = ColumnBorderAt(e.Location)
            _resizeRow = If(_resizeColumn < 0, RowBorderAt(e.Location), -1)
            If _resizeColumn >= 0 OrElse _resizeRow >= 0 Then Return
            ' A click in a header, away from a border, hits no cell and does nothing. In the
            ' library's control, a header click selects the whole column or row.
            Dim cell = CellAt(e.Location)
            If cell.Row < 0 OrElse Not MoveTo(cell.Row, cell.Column) Then Return
            _pressed = cell
            StartSelection()
            _selecting = True
        End Sub

        Protected Overrides Sub OnMouseMove(e As MouseEventArgs)
            MyBase.OnMouseMove(e)
            If _resizeColumn >= 0 Then
                Dim left = ShownColumns().First(Function(c) c.Index = _resizeColumn).Left
                ActiveSheet.Columns(_resizeColumn).Width = Math.Max(1, e.X - left) / ZoomFactor
            ElseIf _resizeRow >= 0 Then
                Dim top = ShownRows().First(Function(r) r.Index = _resizeRow).Top
                ActiveSheet.Rows(_resizeRow).Height = Math.Max(1, e.Y - top) / ZoomFactor
            ElseIf _selecting AndAlso e.Button = MouseButtons.Left Then
                Dim cell = CellAt(e.Location)
                If cell.Row >= 0 Then SelectTo(cell.Row, cell.Column)
            Else
                Cursor = If(ColumnBorderAt(e.Location) >= 0, Cursors.VSplit, If(RowBorderAt(e.Location) >= 0, Cursors.HSplit, Cursors.Default))
                Dim cell = CellAt(e.Location)
                If Not cell.Equals(_tipCell) Then
                    _tipCell = cell
                    _tip.Hide(Me)
                    _tipTimer.Stop()
                    If cell.Row >= 0 Then
                        _tipTimer.Interval = Math.Max(1, TextTipDelay)
                        _tipTimer.Start()
                    End If
                End If
            End If
        End Sub

        Protected Overrides Sub OnMouseUp(e As MouseEventArgs)
            MyBase.OnMouseUp(e)
            If _resizeColumn >= 0 Then RaiseEvent ColumnWidthChanged(Me, New ColumnWidthChangedEventArgs(_resizeColumn))
            If _resizeRow >= 0 Then RaiseEvent RowHeightChanged(Me, New RowHeightChangedEventArgs(_resizeRow))
            _resizeColumn = -1
            _resizeRow = -1
            _selecting = False
        End Sub

        Protected Overrides Sub OnMouseLeave(e As EventArgs)
            MyBase.OnMouseLeave(e)
            _tipTimer.Stop()
            _tip.Hide(Me)
            _tipCell = (-1, -1)
        End Sub

        ''' <summary>A click on the cell that was pressed; a check box flips, a button is pressed.</summary>
        Protected Overrides Sub OnMouseClick(e As MouseEventArgs)
            MyBase.OnMouseClick(e)
            If _pressed.Row < 0 OrElse Not CellAt(e.Location).Equals(_pressed) Then Return
            Dim args As New EditorNotifyEventArgs(_pressed.Row, _pressed.Column)
            RaiseEvent CellClick(Me, args)
            Dim type = ActiveSheet.GetCellType(args.Row, args.Column)
            If TypeOf type Is CheckBoxCellType Then
                Dim value = ActiveSheet.GetValue(args.Row, args.Column)
                ActiveSheet.SetValue(args.Row, args.Column, Not (value IsNot Nothing AndAlso value.ToString() <> "" AndAlso CBool(value)))
                RaiseEvent ButtonClicked(Me, args)
            ElseIf TypeOf type Is ButtonCellType Then
                RaiseEvent ButtonClicked(Me, args)
            End If
        End Sub

        Protected Overrides Sub OnMouseDoubleClick(e As MouseEventArgs)
            MyBase.OnMouseDoubleClick(e)
            ' A double click only raises the event and never opens the editor. In the library, a
            ' double click on an editable cell starts editing it.
            Dim cell = CellAt(e.Location)
            If cell.Row >= 0 Then RaiseEvent CellDoubleClick(Me, New EditorNotifyEventArgs(cell.Row, cell.Column))
        End Sub

        ''' <summary>Ctrl with the wheel zooms by tenths; the wheel alone scrolls three rows.</summary>
        Protected Overrides Sub OnMouseWheel(e As MouseEventArgs)
            MyBase.OnMouseWheel(e)
            If _controlDown OrElse (ModifierKeys And Keys.Control) = Keys.Control Then
                ActiveSheet.ZoomFactor = CSng(Math.Max(0.25, Math.Min(10, Math.Round(ZoomFactor + Math.Sign(e.Delta) * 0.1, 2))))
                RaiseEvent UserZooming(Me, New ZoomEventArgs())
            Else
                _topRow = Math.Max(0, Math.Min(_topRow - Math.Sign(e.Delta) * 3, ActiveSheet.RowCount - 1))
                Invalidate()
            End If
        End Sub

        Private Sub TipTimerTick(sender As Object, e As EventArgs) Handles _tipTimer.Tick
            _tipTimer.Stop()
            If _tipCell.Row < 0 OrElse _tipCell.Row >= ActiveSheet.RowCount OrElse _tipCell.Column >= ActiveSheet.ColumnCount Then Return
            Dim args As New TextTipFetchEventArgs(_tipCell.Row, _tipCell.Column)
            RaiseEvent TextTipFetch(Me, args)
            If args.ShowTip AndAlso Not String.IsNullOrEmpty(args.TipText) Then
                Dim bounds = CellBounds(_tipCell.Row, _tipCell.Column)
                _tip.Show(args.TipText, Me, bounds.Left, bounds.Bottom)
            End If
        End Sub

        Protected Overrides Function IsInputKey(keyData As Keys) As Boolean
            Select Case keyData And Keys.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right, Keys.Tab, Keys.Enter : Return True
            End Select
            Return MyBase.IsInputKey(keyData)
        End Function

        ''' <summary>The selected block, or the active cell when none is selected.</summary>
        Private Function SelectionOrActiveCell() As CellRange
            If ActiveSheet.SelectionCount > 0 Then Return ActiveSheet.GetSelection(0)
            Return New CellRange(ActiveSheet.ActiveRowIndex, ActiveSheet.ActiveColumnIndex, 1, 1)
        End Function

        ''' <summary>Raises ClipboardPasting, pastes from the active cell and raises ClipboardPasted.</summary>
        Private Sub Paste()
            RaiseEvent ClipboardPasting(Me, New ClipboardPastingEventArgs())
            Dim range = ActiveSheet.ClipboardPaste()
            If range IsNot Nothing Then RaiseEvent ClipboardPasted(Me, New ClipboardPastedEventArgs(range))
        End Sub

        Protected Overrides Sub OnKeyDown(e As KeyEventArgs)
            If e.KeyCode = Keys.ControlKey Then _controlDown = True
            MyBase.OnKeyDown(e)
            If e.Handled Then Return
            Dim sheet = ActiveSheet
            Dim row = sheet.ActiveRowIndex, column = sheet.ActiveColumnIndex
            Dim action As SpreadActions
            If GetInputMap(InputMapMode.WhenFocused).Actions.TryGetValue(e.KeyData, action) AndAlso action = SpreadActions.StartEditing Then
                StartEditing(Nothing)
                e.Handled = True
                Return
            End If
            Select Case e.KeyCode
                Case Keys.Up, Keys.Down, Keys.Left, Keys.Right
                    Dim dr = If(e.KeyCode = Keys.Up, -1, If(e.KeyCode = Keys.Down, 1, 0))
                    Dim dc = If(e.KeyCode = Keys.Left, -1, If(e.KeyCode = Keys.Right, 1, 0))
                    If e.Shift Then
                        Dim block = SelectionOrActiveCell()
                        Dim farRow = If(block.Row < _anchorRow, block.Row, block.Row + block.RowCount - 1)
                        Dim farColumn = If(block.Column < _anchorColumn, block.Column, block.Column + block.ColumnCount - 1)
                        If sheet.SelectionCount = 0 Then StartSelection()
                        SelectTo(farRow + dr, farColumn + dc)
                    ElseIf MoveTo(row + dr, column + dc) Then
                        StartSelection()
                    End If
                Case Keys.Tab
                    If MoveTo(row, column + If(e.Shift, -1, 1)) Then StartSelection()
                Case Keys.Enter
                    If MoveTo(row + 1, column) Then StartSelection()
                Case Keys.A
                    If Not e.Control Then Return
                    sheet.Selections.Clear()
                    sheet.Selections.Add(New CellRange(0, 0, sheet.RowCount, sheet.ColumnCount))
                    Invalidate()
                Case Keys.C, Keys.X
                    If Not e.Control Then Return
                    Dim block = SelectionOrActiveCell()
                    sheet.ClipboardCopy(block)
                    If e.KeyCode = Keys.X Then sheet.ClearRange(block.Row, block.Column, block.RowCount, block.ColumnCount, False)
                Case Keys.V
                    If Not e.Control Then Return
                    Paste()
                Case Else
                    Return
            End Select
            e.Handled = True
        End Sub

        Protected Overrides Sub OnKeyUp(e As KeyEventArgs)
            If e.KeyCode = Keys.ControlKey Then _controlDown = False
            MyBase.OnKeyUp(e)
        End Sub

#End Region

#Region "Editing"

        ''' <summary>After the cell's text is committed.</summary>
        Public Event Change As EventHandler(Of ChangeEventArgs)
        Public Event EditModeOn As EventHandler
        Public Event EditModeOff As EventHandler
        ''' <summary>Before the editor closes on a text that the cell's type does not take.</summary>
        Public Event EditError As EventHandler(Of EditErrorEventArgs)

        ''' <summary>The EditError code of a text that is not a date.</summary>
        Private Const InvalidDate As Integer = 2
        Private _stopping As Boolean

        ''' <summary>The text box that edits the active cell; Nothing while no cell is edited.</summary>
        Public ReadOnly Property EditingControl As Control

        ''' <summary>Whether the active cell is being edited; False commits and closes the editor.</summary>
        Public Property EditMode As Boolean
            Get
                Return EditingControl IsNot Nothing
            End Get
            Set(value As Boolean)
                If value Then StartEditing(Nothing) Else StopEditing(True)
            End Set
        End Property

        ''' <summary>Opens the editor on the active cell, unless it is locked or the sheet is read-only.</summary>
        Private Sub StartEditing(typed As String)
            Dim sheet = ActiveSheet
            Dim row = sheet.ActiveRowIndex, column = sheet.ActiveColumnIndex
            If EditingControl IsNot Nothing OrElse sheet.RowCount = 0 OrElse sheet.ColumnCount = 0 Then Return
            If sheet.OperationMode = OperationMode.ReadOnly OrElse sheet.IsLocked(row, column) Then Return
            ShowActiveCell(VerticalPosition.Nearest, HorizontalPosition.Nearest)
            ' Every cell type is edited in this one text box, check box cells included. The
            ' library opens each type's own editor, such as a drop-down list for a combo box cell.
            Dim editor As New SuperEditBase With {.BorderStyle = BorderStyle.None, .Bounds = Rectangle.Inflate(CellBounds(row, column), -2, -2)}
            Dim text = TryCast(sheet.GetCellType(row, column), TextCellType)
            If text IsNot Nothing AndAlso text.MaxLength > 0 Then editor.MaxLength = text.MaxLength
            editor.Text = If(typed, sheet.GetText(row, column))
            editor.SelectionStart = editor.Text.Length
            AddHandler editor.KeyDown, AddressOf EditorKeyDown
            AddHandler editor.LostFocus, Sub() StopEditing(True)
            Controls.Add(editor)
            _EditingControl = editor
            editor.Focus()
            RaiseEvent EditModeOn(Me, EventArgs.Empty)
        End Sub

        ''' <summary>
        ''' Closes the editor. A commit stores the text through the cell type's Parse and raises
        ''' Change; a date cell whose text is no date raises EditError instead, before it closes.
        ''' </summary>
        Private Sub StopEditing(commit As Boolean)
            If EditingControl Is Nothing OrElse _stopping Then Return
            _stopping = True
            Dim sheet = ActiveSheet
            Dim row = sheet.ActiveRowIndex, column = sheet.ActiveColumnIndex
            Dim text = EditingControl.Text
            Dim changed = False
            If commit Then
                If TypeOf sheet.GetCellType(row, column) Is DateTimeCellType AndAlso text <> "" AndAlso Not IsDate(text) Then
                    RaiseEvent EditError(Me, New EditErrorEventArgs(row, column, InvalidDate))
                Else
                    sheet.SetText(row, column, text)
                    changed = True
                End If
            End If
            RaiseEvent EditModeOff(Me, EventArgs.Empty)
            Dim editor = EditingControl
            _EditingControl = Nothing
            Controls.Remove(editor)
            editor.Dispose()
            _stopping = False
            Focus()
            If changed Then RaiseEvent Change(Me, New ChangeEventArgs(row, column))
        End Sub

        Private Sub EditorKeyDown(sender As Object, e As KeyEventArgs)
            If e.KeyCode = Keys.Enter OrElse e.KeyCode = Keys.Escape Then
                StopEditing(e.KeyCode = Keys.Enter)
                e.Handled = True
                e.SuppressKeyPress = True
            End If
        End Sub

        ''' <summary>A character typed on the active cell opens the editor with it.</summary>
        Protected Overrides Sub OnKeyPress(e As KeyPressEventArgs)
            MyBase.OnKeyPress(e)
            If e.Handled OrElse Char.IsControl(e.KeyChar) Then Return
            StartEditing(e.KeyChar.ToString())
            e.Handled = EditingControl IsNot Nothing
        End Sub

#End Region

#Region "Painting"

        Protected Overrides Sub OnPaint(e As PaintEventArgs)
            Dim g = e.Graphics
            Dim sheet = ActiveSheet
            g.Clear(SystemColors.AppWorkspace)
            Dim cols = ShownColumns().ToList()
            Dim rows = ShownRows().ToList()
            Dim headerHeight = Scaled(FpSpread.HeaderHeight), rowHeaderWidth = Scaled(FpSpread.RowHeaderWidth)
            Using headerFont As New Font(Font.FontFamily, Font.Size * ZoomFactor)
                For Each c In cols
                    Dim label = sheet.ColumnData(c.Index).Label
                    PaintHeader(g, New Rectangle(c.Left, 0, c.Width, headerHeight), If(String.IsNullOrEmpty(label), ColumnLetters(c.Index), label), headerFont, c.Index = sheet.ActiveColumnIndex)
                Next
                For Each r In rows
                    PaintHeader(g, New Rectangle(0, r.Top, rowHeaderWidth, r.Height), (r.Index + 1).ToString(), headerFont, r.Index = sheet.ActiveRowIndex)
                Next
                PaintHeader(g, New Rectangle(0, 0, rowHeaderWidth, headerHeight), "", headerFont, False)
            End Using
            For Each r In rows
                For Each c In cols
                    PaintCell(g, r.Index, c.Index, New Rectangle(c.Left, r.Top, c.Width, r.Height))
                Next
            Next
            Dim active = CellBounds(sheet.ActiveRowIndex, sheet.ActiveColumnIndex)
            If Not active.IsEmpty Then
                Using pen As New Pen(Color.Black, 2)
                    g.DrawRectangle(pen, active.X + 1, active.Y + 1, active.Width - 2, active.Height - 2)
                End Using
            End If
            If BorderStyle <> BorderStyle.None Then ControlPaint.DrawBorder(g, ClientRectangle, SystemColors.ControlDark, ButtonBorderStyle.Solid)
        End Sub

        ''' <summary>Where a cell lies in the window; empty when it is hidden or scrolled away.</summary>
        Friend Function CellBounds(row As Integer, column As Integer) As Rectangle
            For Each r In ShownRows()
                If r.Index = row Then
                    For Each c In ShownColumns()
                        If c.Index = column Then Return New Rectangle(c.Left, r.Top, c.Width, r.Height)
                    Next
                End If
            Next
            Return Rectangle.Empty
        End Function

        Private Shared Function ColumnLetters(index As Integer) As String
            Dim s = ""
            index += 1
            While index > 0
                s = ChrW(AscW("A"c) + (index - 1) Mod 26) & s
                index = (index - 1) \ 26
            End While
            Return s
        End Function

        Private Shared Sub PaintHeader(g As Graphics, rect As Rectangle, text As String, font As Font, active As Boolean)
            Using back As New SolidBrush(If(active, Color.LightSkyBlue, SystemColors.Control))
                g.FillRectangle(back, rect)
            End Using
            g.DrawRectangle(SystemPens.ControlDark, rect.X, rect.Y, rect.Width - 1, rect.Height - 1)
            TextRenderer.DrawText(g, text, font, rect, SystemColors.ControlText, TextFormatFlags.HorizontalCenter Or TextFormatFlags.VerticalCenter Or TextFormatFlags.EndEllipsis)
        End Sub

        Private Sub PaintCell(g As Graphics, row As Integer, column As Integer, rect As Rectangle)
            Dim sheet = ActiveSheet
            Dim back = sheet.ShownBackColor(row, column), fore = sheet.ShownForeColor(row, column)
            For Each f In sheet.ConditionalFormats
                If (f.Row < 0 OrElse f.Row = row) AndAlso (f.Column < 0 OrElse f.Column = column) AndAlso Meets(sheet.GetValue(row, column), f) Then
                    back = f.Style.BackColor
                    fore = f.Style.ForeColor
                End If
            Next
            If sheet.Selections.Any(Function(s) row >= s.Row AndAlso row < s.Row + s.RowCount AndAlso column >= s.Column AndAlso column < s.Column + s.ColumnCount) Then
                back = Color.FromArgb((CInt(back.R) + Color.LightSkyBlue.R) \ 2, (CInt(back.G) + Color.LightSkyBlue.G) \ 2, (CInt(back.B) + Color.LightSkyBlue.B) \ 2)
            End If
            Using brush As New SolidBrush(back)
                g.FillRectangle(brush, rect)
            End Using
            g.DrawRectangle(Pens.Silver, rect.X, rect.Y, rect.Width - 1, rect.Height - 1)
            Dim value = sheet.GetValue(row, column)
            ' Only check boxes get their own look, and they are drawn without their caption.
            ' Button, image, progress and other cells show their value as plain text, whereas the
            ' library draws a button, picture or bar for them.
            If TypeOf sheet.GetCellType(row, column) Is CheckBoxCellType Then
                Dim side = Math.Min(13, rect.Height - 4)
                Dim state = If(value IsNot Nothing AndAlso value.ToString() <> "" AndAlso CBool(value), ButtonState.Checked, ButtonState.Normal)
                ControlPaint.DrawCheckBox(g, rect.X + (rect.Width - side) \ 2, rect.Y + (rect.Height - side) \ 2, side, side, state Or ButtonState.Flat)
                Return
            End If
            Dim text = sheet.GetText(row, column)
            If text = "" Then Return
            Dim flags = TextFormatFlags.EndEllipsis Or TextFormatFlags.SingleLine
            Select Case sheet.ShownAlignment(row, column)
                Case CellHorizontalAlignment.Center : flags = flags Or TextFormatFlags.HorizontalCenter
                Case CellHorizontalAlignment.Right : flags = flags Or TextFormatFlags.Right
                Case CellHorizontalAlignment.General : If IsNumeric(value) AndAlso Not TypeOf value Is String Then flags = flags Or TextFormatFlags.Right
            End Select
            Select Case sheet.ShownVerticalAlignment(row, column)
                Case CellVerticalAlignment.Top : flags = flags Or TextFormatFlags.Top
                Case CellVerticalAlignment.Bottom : flags = flags Or TextFormatFlags.Bottom
                Case Else : flags = flags Or TextFormatFlags.VerticalCenter
            End Select
            Dim font = sheet.ShownFont(row, column)
            Using zoomed As New Font(font.FontFamily, font.Size * ZoomFactor, font.Style)
                TextRenderer.DrawText(g, text, zoomed, Rectangle.Inflate(rect, -2, 0), fore, flags)
            End Using
        End Sub

        ''' <summary>
        ''' Whether a value meets a conditional format: numbers are compared as numbers when both
        ''' sides are numbers, anything else as text.
        ''' </summary>
        Friend Shared Function Meets(value As Object, f As ConditionalFormat) As Boolean
            If value Is Nothing Then Return False
            Dim first = Compare(value, f.FirstValue)
            Select Case f.Operator_
                Case ComparisonOperator.EqualTo : Return first = 0
                Case ComparisonOperator.NotEqualTo : Return first <> 0
                Case ComparisonOperator.GreaterThan : Return first > 0
                Case ComparisonOperator.GreaterThanOrEqualTo : Return first >= 0
                Case ComparisonOperator.LessThan : Return first < 0
                Case ComparisonOperator.LessThanOrEqualTo : Return first <= 0
                Case ComparisonOperator.Between : Return first >= 0 AndAlso Compare(value, f.LastValue) <= 0
                Case Else : Return first < 0 OrElse Compare(value, f.LastValue) > 0
            End Select
        End Function

        Private Shared Function Compare(value As Object, other As String) As Integer
            If IsNumeric(value) AndAlso IsNumeric(other) Then Return CDbl(value).CompareTo(CDbl(other))
            Return String.Compare(value.ToString(), If(other, ""), StringComparison.CurrentCulture)
        End Function

#End Region

    End Class

End Namespace
