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

        Public ReadOnly Property ActiveSheet As SheetView
        Public ReadOnly Property HorizontalScrollBar As New FpScrollBar
        Public ReadOnly Property VerticalScrollBar As New FpScrollBar
        Public Property HorizontalScrollBarPolicy As ScrollBarPolicy
        Public Property VerticalScrollBarPolicy As ScrollBarPolicy
        Public Property BorderStyle As BorderStyle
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

        ''' <summary>The text box that edits the active cell; Nothing while no cell is edited.</summary>
        Public ReadOnly Property EditingControl As Control

        ''' <summary>Whether the active cell is being edited.</summary>
        Public Property EditMode As Boolean
            Get
                Return EditingControl IsNot Nothing
            End Get
            Set(value As Boolean)
            End Set
        End Property

        Public Function GetInputMap(mode As InputMapMode) As InputMap
            If Not _inputMaps.ContainsKey(mode) Then _inputMaps(mode) = New InputMap()
            Return _inputMaps(mode)
        End Function

        Private Sub BeginInit() Implements ISupportInitialize.BeginInit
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
                back = Color.FromArgb((back.R + Color.LightSkyBlue.R) \ 2, (back.G + Color.LightSkyBlue.G) \ 2, (back.B + Color.LightSkyBlue.B) \ 2)
            End If
            Using brush As New SolidBrush(back)
                g.FillRectangle(brush, rect)
            End Using
            g.DrawRectangle(Pens.Silver, rect.X, rect.Y, rect.Width - 1, rect.Height - 1)
            Dim value = sheet.GetValue(row, column)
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
