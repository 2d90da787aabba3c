' Stand-in for the spreadsheet control's styles, skin, renderers and the small types around them,
' written from milaBex's calls alone. What InitializeComponent only configures is a plain holder.
Imports FarPoint.Win.Spread.CellType

Namespace FarPoint.Win.Spread

    Public Enum CellHorizontalAlignment
        General
        Left
        Center
        Right
    End Enum

    Public Enum CellVerticalAlignment
        General
        Top
        Center
        Bottom
    End Enum

    Public Enum OperationMode
        Normal = 0
        [ReadOnly] = 1
    End Enum

    Public Enum ComparisonOperator
        EqualTo
        NotEqualTo
        GreaterThan
        GreaterThanOrEqualTo
        LessThan
        LessThanOrEqualTo
        Between
        NotBetween
    End Enum

    Public Enum ScrollBarPolicy
        AsNeeded
    End Enum

    Public Enum TextTipPolicy
        Floating
    End Enum

    Public Enum VerticalPosition
        Nearest
    End Enum

    Public Enum HorizontalPosition
        Nearest
    End Enum

    ''' <summary>What a cell type is painted with; the stand-in paints from the sheet itself.</summary>
    Public Class Appearance
    End Class

    ''' <summary>A style: the defaults of the data area, or the colours of a conditional format.</summary>
    Public Class NamedStyle
        Public Property Name As String
        Public Property BackColor As Color
        Public Property ForeColor As Color
        Public Property HorizontalAlignment As CellHorizontalAlignment
        Public Property VerticalAlignment As CellVerticalAlignment
        Public Property Locked As Boolean
        Public Property NoteIndicatorColor As Color
        Public Property Renderer As Object
        Public Property CellType As ICellType

        Public Sub New()
        End Sub

        Public Sub New(name As String)
            Me.Name = name
        End Sub
    End Class

    Public Class SpreadSkin
        Public Property Name As String
        Public Property DefaultStyle As NamedStyle
        Public Property ColumnHeaderDefaultStyle As NamedStyle
        Public Property RowHeaderDefaultStyle As NamedStyle
        Public Property InterfaceRenderer As EnhancedInterfaceRenderer
        Public Property ScrollBarRenderer As DefaultScrollBarRenderer
        Public Property SelectionRenderer As DefaultSelectionRenderer
        Public Property FocusRenderer As EnhancedFocusIndicatorRenderer
    End Class

    Public Class DefaultScrollBarRenderer
    End Class

    Public Class DefaultSelectionRenderer
    End Class

    Public Class EnhancedFocusIndicatorRenderer
    End Class

    Public Class EnhancedInterfaceRenderer
        Public Enum SheetTabShape
            Square
        End Enum

        Public Enum ButtonStyles
            Classic
        End Enum

        Public Property GrayAreaColor As Color
        Public Property ScrollBoxBackgroundColor As Color
        Public Property SheetTabLowerActiveColor As Color
        Public Property SheetTabLowerNormalColor As Color
        Public Property SheetTabUpperActiveColor As Color
        Public Property SheetTabUpperNormalColor As Color
        Public Property TabShape As SheetTabShape
        Public Property TabStripBackgroundColor As Color
        Public Property TabStripButtonFlatStyle As FlatStyle
        Public Property TabStripButtonStyle As ButtonStyles
    End Class

    Public Class FpScrollBarButtonCollection
        Public ReadOnly Property Buttons As String

        Public Sub New(buttons As String)
            Me.Buttons = buttons
        End Sub
    End Class

    ''' <summary>The settings of a scroll bar; the stand-in grid scrolls with the wheel and the keys.</summary>
    Public Class FpScrollBar
        Public Property Buttons As FpScrollBarButtonCollection
        Public Property Name As String
        Public Property Renderer As DefaultScrollBarRenderer
        Public Property TabIndex As Integer
    End Class

End Namespace

Namespace FarPoint.Win.Spread.Model

    ''' <summary>A block of cells: its first row and column and how many of each it covers.</summary>
    Public Class CellRange
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer
        Public ReadOnly Property RowCount As Integer
        Public ReadOnly Property ColumnCount As Integer

        Public Sub New(row As Integer, column As Integer, rowCount As Integer, columnCount As Integer)
            Me.Row = row
            Me.Column = column
            Me.RowCount = rowCount
            Me.ColumnCount = columnCount
        End Sub
    End Class

End Namespace
