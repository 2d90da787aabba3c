' Stand-in for the spreadsheet control's cell types, written from milaBex's calls alone: each type
' keeps the settings milaBex reads and writes and turns a cell's value into its text and back.
Imports System.Globalization

Namespace FarPoint.Win.Spread.CellType

    Public Interface ICellType
        Event EditingCanceled As EventHandler
        Event EditingStopped As EventHandler
        Sub CancelEditing()
        Function GetEditorControl(appearance As Appearance, zoomFactor As Single) As Control
        Function GetEditorValue() As Object
        Function GetPreferredSize(editor As Control) As Size
        Function GetPreferredSize(g As Graphics, size As Size, appearance As Appearance, value As Object, zoomFactor As Single) As Size
        Function GetReservedCursor(o As Object) As Cursor
        Function IsReservedKey(e As KeyEventArgs) As Boolean
        Function IsReservedLocation(g As Graphics, x As Integer, y As Integer, rc As Rectangle, appearance As Appearance, value As Object, zoomFactor As Single) As Object
        Function IsValid(value As Object) As Boolean
        Sub SetEditorValue(value As Object)
        Sub ShowSubEditor()
        Sub StartEditing(e As EventArgs, selectAll As Boolean, autoClipboard As Boolean)
        Function StopEditing() As Boolean
        Function Format(o As Object) As String
        Function Parse(s As String) As Object
        Function CanBeOverflown() As Boolean
        Function CanOverflow() As Boolean
        Sub PaintCell(g As Graphics, r As Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single)
    End Interface

    ''' <summary>
    ''' Carries the ICellType members, so that each type below adds only its own settings. The text
    ''' of a value is its ToString, and a text is kept as it is typed; ToString gives the short
    ''' class name, which milaBex matches on.
    ''' </summary>
    Public MustInherit Class BaseCellType
        Implements ICellType

        Public Event EditingCanceled As EventHandler Implements ICellType.EditingCanceled
        Public Event EditingStopped As EventHandler Implements ICellType.EditingStopped

        Public Overridable Function Format(o As Object) As String Implements ICellType.Format
            If o Is Nothing OrElse IsDBNull(o) Then Return ""
            Return o.ToString()
        End Function

        Public Overridable Function Parse(s As String) As Object Implements ICellType.Parse
            If String.IsNullOrEmpty(s) Then Return Nothing
            Return s
        End Function

        Public Overrides Function ToString() As String
            Return Me.GetType().Name
        End Function

        ''' <summary>
        ''' These ICellType members do nothing or give fixed values in this stub. There is no editor
        ''' control, every value is valid, editing always stops and nothing is painted, so FpSpread
        ''' paints and edits every cell itself. In the library, each cell type supplies its own
        ''' editor and renders its own cells.
        ''' </summary>
        Private Sub CancelEditing() Implements ICellType.CancelEditing
        End Sub
        Private Function GetEditorControl(appearance As Appearance, zoomFactor As Single) As Control Implements ICellType.GetEditorControl
            Return Nothing
        End Function
        Private Function GetEditorValue() As Object Implements ICellType.GetEditorValue
            Return Nothing
        End Function
        Private Function GetPreferredSize(editor As Control) As Size Implements ICellType.GetPreferredSize
            Return editor.PreferredSize
        End Function
        Private Function GetPreferredSize(g As Graphics, size As Size, appearance As Appearance, value As Object, zoomFactor As Single) As Size Implements ICellType.GetPreferredSize
            Return size
        End Function
        Private Function GetReservedCursor(o As Object) As Cursor Implements ICellType.GetReservedCursor
            Return Nothing
        End Function
        Private Function IsReservedKey(e As KeyEventArgs) As Boolean Implements ICellType.IsReservedKey
            Return False
        End Function
        Private Function IsReservedLocation(g As Graphics, x As Integer, y As Integer, rc As Rectangle, appearance As Appearance, value As Object, zoomFactor As Single) As Object Implements ICellType.IsReservedLocation
            Return Nothing
        End Function
        Private Function IsValid(value As Object) As Boolean Implements ICellType.IsValid
            Return True
        End Function
        Private Sub SetEditorValue(value As Object) Implements ICellType.SetEditorValue
        End Sub
        Private Sub ShowSubEditor() Implements ICellType.ShowSubEditor
        End Sub
        Private Sub StartEditing(e As EventArgs, selectAll As Boolean, autoClipboard As Boolean) Implements ICellType.StartEditing
        End Sub
        Private Function StopEditing() As Boolean Implements ICellType.StopEditing
            Return True
        End Function
        Private Function CanBeOverflown() As Boolean Implements ICellType.CanBeOverflown
            Return False
        End Function
        Private Function CanOverflow() As Boolean Implements ICellType.CanOverflow
            Return False
        End Function
        Private Sub PaintCell(g As Graphics, r As Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single) Implements ICellType.PaintCell
        End Sub
    End Class

    Public Class GeneralCellType : Inherits BaseCellType : End Class
    Public Class ButtonCellType : Inherits BaseCellType : End Class
    Public Class BarCodeCellType : Inherits BaseCellType : End Class
    Public Class ColorPickerCellType : Inherits BaseCellType : End Class
    Public Class EditBaseCellType : Inherits BaseCellType : End Class
    Public Class HyperLinkCellType : Inherits BaseCellType : End Class
    Public Class ImageCellType : Inherits BaseCellType : End Class
    Public Class ListBoxCellType : Inherits BaseCellType : End Class
    Public Class MultiColumnComboBoxCellType : Inherits BaseCellType : End Class
    Public Class MultiOptionCellType : Inherits BaseCellType : End Class
    Public Class ProgressCellType : Inherits BaseCellType : End Class
    Public Class RichTextCellType : Inherits BaseCellType : End Class
    Public Class SliderCellType : Inherits BaseCellType : End Class
    Public Class EmptyCellType : Inherits BaseCellType : End Class
    Public Class MaskCellType : Inherits BaseCellType : End Class
    Public Class RegularExpressionCellType : Inherits BaseCellType : End Class

    Public Class TextCellType
        Inherits BaseCellType
        ''' <summary>The longest text the cell editor takes; 0 sets no limit.</summary>
        Public Property MaxLength As Integer
    End Class

    Public Class CheckBoxCellType
        Inherits BaseCellType
        ''' <summary>
        ''' Caption is only stored. FpSpread paints the box alone, whereas the library's check box
        ''' cell shows its caption beside the box.
        ''' </summary>
        Public Property Caption As String = ""

        ''' <summary>The text of a check box is True or False.</summary>
        Public Overrides Function Format(o As Object) As String
            If o Is Nothing OrElse IsDBNull(o) OrElse o.ToString() = "" Then Return ""
            Return CBool(o).ToString()
        End Function

        Public Overrides Function Parse(s As String) As Object
            Dim b As Boolean
            If Boolean.TryParse(s, b) Then Return b
            If IsNumeric(s) Then Return CDbl(s) <> 0
            Return Nothing
        End Function
    End Class

    Public Class ComboBoxCellType
        Inherits BaseCellType
        ''' <summary>
        ''' Items serve only Format and Parse here, to turn an index into text and back. The cell is
        ''' edited in a plain text box with no list, unlike the library's combo box cell, which
        ''' drops down its items.
        ''' </summary>
        Public Property Items As String() = New String() {}
        Public Property Editable As Boolean
        Public Property AutoCompleteSource As AutoCompleteSource = AutoCompleteSource.None
        Public Property AutoCompleteMode As AutoCompleteMode = AutoCompleteMode.None
        ''' <summary>1: the value is the index of the item; 0: the value is the item's text.</summary>
        Public Property EditorValue As Integer

        Public Sub New()
        End Sub

        Public Sub New(other As ComboBoxCellType)
            Items = CType(other.Items.Clone(), String())
            Editable = other.Editable
            AutoCompleteSource = other.AutoCompleteSource
            AutoCompleteMode = other.AutoCompleteMode
            EditorValue = other.EditorValue
        End Sub

        Public Overrides Function Format(o As Object) As String
            If EditorValue = 1 AndAlso o IsNot Nothing AndAlso IsNumeric(o) Then
                Dim i As Integer = CInt(o)
                If i >= 0 AndAlso i < Items.Length Then Return Items(i)
                Return ""
            End If
            Return MyBase.Format(o)
        End Function

        Public Overrides Function Parse(s As String) As Object
            If EditorValue = 1 AndAlso s IsNot Nothing Then
                Dim i As Integer = Array.IndexOf(Items, s)
                If i >= 0 Then Return i
            End If
            Return MyBase.Parse(s)
        End Function
    End Class

    Public Class DateTimeCellType
        Inherits BaseCellType
        Public Property SimpleEdit As Boolean
        Private _pattern As String

        ''' <summary>Gives the type a pattern, such as "HH:mm", that its values show with.</summary>
        Public Overloads Sub Format(pattern As String)
            _pattern = pattern
        End Sub

        ''' <summary>A date shows with the type's pattern; without one, as the culture's short date, with the time when it has one.</summary>
        Public Overrides Function Format(o As Object) As String
            If o Is Nothing OrElse Not IsDate(o) Then Return MyBase.Format(o)
            Dim d As Date = CDate(o)
            If _pattern IsNot Nothing Then Return d.ToString(_pattern)
            Return If(d.TimeOfDay = TimeSpan.Zero, d.ToShortDateString(), d.ToString("g"))
        End Function

        Public Overrides Function Parse(s As String) As Object
            If IsDate(s) Then Return CDate(s)
            Return MyBase.Parse(s)
        End Function
    End Class

    Public Class NumberCellType
        Inherits BaseCellType
        Public Property DecimalPlaces As Integer = 2
        Public Property Separator As String = CultureInfo.CurrentCulture.NumberFormat.NumberGroupSeparator
        Public Property ShowSeparator As Boolean

        Public Overrides Function Format(o As Object) As String
            If o Is Nothing OrElse Not IsNumeric(o) Then Return MyBase.Format(o)
            Dim nf As NumberFormatInfo = CType(CultureInfo.CurrentCulture.NumberFormat.Clone(), NumberFormatInfo)
            nf.NumberGroupSeparator = Separator
            Return CDbl(o).ToString(If(ShowSeparator, "N", "F") & DecimalPlaces, nf)
        End Function

        Public Overrides Function Parse(s As String) As Object
            If String.IsNullOrEmpty(s) Then Return Nothing
            If Not String.IsNullOrEmpty(Separator) Then s = s.Replace(Separator, "")
            Dim d As Double
            If Double.TryParse(s, NumberStyles.Float, CultureInfo.CurrentCulture, d) Then Return d
            Return Nothing
        End Function
    End Class

    Public Class CurrencyCellType
        Inherits NumberCellType

        Public Overrides Function Format(o As Object) As String
            If o Is Nothing OrElse Not IsNumeric(o) Then Return MyBase.Format(o)
            Return CDbl(o).ToString("C" & DecimalPlaces, CultureInfo.CurrentCulture)
        End Function

        Public Overrides Function Parse(s As String) As Object
            If s IsNot Nothing Then s = s.Replace(CultureInfo.CurrentCulture.NumberFormat.CurrencySymbol, "").Trim()
            Return MyBase.Parse(s)
        End Function
    End Class

    Public Class PercentCellType
        Inherits BaseCellType

        ''' <summary>The value 0.5 shows as 50 %, in the culture's form.</summary>
        Public Overrides Function Format(o As Object) As String
            If o Is Nothing OrElse Not IsNumeric(o) Then Return MyBase.Format(o)
            Return CDbl(o).ToString("P0", CultureInfo.CurrentCulture)
        End Function

        Public Overrides Function Parse(s As String) As Object
            If s Is Nothing Then Return Nothing
            Dim d As Double
            If Double.TryParse(s.Replace(CultureInfo.CurrentCulture.NumberFormat.PercentSymbol, "").Trim(), NumberStyles.Float, CultureInfo.CurrentCulture, d) Then Return d / 100
            Return Nothing
        End Function
    End Class

    ''' <summary>Configured by InitializeComponent only: a plain holder of its settings.</summary>
    Public Class EnhancedRowHeaderRenderer
        ''' <summary>
        ''' FpSpread here never reads these settings and paints every row header in the same system
        ''' colours, whereas the library's renderer draws row headers with these colours, this font
        ''' and this text angle.
        ''' </summary>
        Public Property ActiveBackgroundColor As Color
        Public Property BackColor As Color
        Public Property Font As Font
        Public Property ForeColor As Color
        Public Property Name As String
        Public Property NormalBackgroundColor As Color
        Public Property NormalGridLineColor As Color
        Public Property RightToLeft As RightToLeft
        Public Property SelectedActiveBackgroundColor As Color
        Public Property SelectedBackgroundColor As Color
        Public Property SelectedGridLineColor As Color
        Public Property TextRotationAngle As Double
        Public Property UseVisualStyleBackColor As Boolean
    End Class

End Namespace
