' Stand-in for the spreadsheet control's event arguments, key maps and editor base, written from
' milaBex's calls alone.
Imports FarPoint.Win.Spread.Model

Namespace FarPoint.Win

    ''' <summary>The text box that edits a cell; FormatText is its text.</summary>
    Public Class SuperEditBase
        Inherits TextBox

        Public Property FormatText As String
            Get
                Return Text
            End Get
            Set(value As String)
                Text = value
            End Set
        End Property
    End Class

End Namespace

Namespace FarPoint.Win.Spread

    Public Enum InputMapMode
        WhenFocused
        WhenAncestorOfFocused
    End Enum

    Public Enum SpreadActions
        None
        StartEditing
    End Enum

    Public Class Keystroke
        Public ReadOnly Property KeyCode As Keys
        Public ReadOnly Property Modifiers As Keys

        Public Sub New(keyCode As Keys, modifiers As Keys)
            Me.KeyCode = keyCode
            Me.Modifiers = modifiers
        End Sub
    End Class

    ''' <summary>Which action a key starts in the grid.</summary>
    Public Class InputMap
        Friend ReadOnly Actions As New Dictionary(Of Keys, SpreadActions)

        Public Sub Put(key As Keystroke, action As SpreadActions)
            Actions(key.KeyCode Or key.Modifiers) = action
        End Sub
    End Class

    ''' <summary>Names the cell that an event is about, 0-based.</summary>
    Public Class EditorNotifyEventArgs
        Inherits EventArgs
        Public ReadOnly Property Row As Integer
        Public ReadOnly Property Column As Integer

        Public Sub New(row As Integer, column As Integer)
            Me.Row = row
            Me.Column = column
        End Sub
    End Class

    Public Class ChangeEventArgs
        Inherits EditorNotifyEventArgs

        Public Sub New(row As Integer, column As Integer)
            MyBase.New(row, column)
        End Sub
    End Class

    Public Class EnterCellEventArgs
        Inherits EditorNotifyEventArgs

        Public Sub New(row As Integer, column As Integer)
            MyBase.New(row, column)
        End Sub
    End Class

    Public Class LeaveCellEventArgs
        Inherits EditorNotifyEventArgs
        Public ReadOnly Property NewRow As Integer
        Public ReadOnly Property NewColumn As Integer
        Public Property Cancel As Boolean

        Public Sub New(row As Integer, column As Integer, newRow As Integer, newColumn As Integer)
            MyBase.New(row, column)
            Me.NewRow = newRow
            Me.NewColumn = newColumn
        End Sub
    End Class

    ''' <summary>Raised when a cell's text is not valid for its type; EditError tells why.</summary>
    Public Class EditErrorEventArgs
        Inherits EditorNotifyEventArgs
        Public ReadOnly Property EditError As Integer

        Public Sub New(row As Integer, column As Integer, editError As Integer)
            MyBase.New(row, column)
            Me.EditError = editError
        End Sub
    End Class

    Public Class TextTipFetchEventArgs
        Inherits EditorNotifyEventArgs
        Public Property TipWidth As Integer
        Public Property TipText As String = ""
        Public Property ShowTip As Boolean

        Public Sub New(row As Integer, column As Integer)
            MyBase.New(row, column)
        End Sub
    End Class

    Public Class ClipboardPastingEventArgs
        Inherits EventArgs
    End Class

    Public Class ClipboardPastedEventArgs
        Inherits EventArgs
        Public ReadOnly Property CellRange As CellRange

        Public Sub New(range As CellRange)
            CellRange = range
        End Sub
    End Class

    Public Class ColumnWidthChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Column As Integer

        Public Sub New(column As Integer)
            Me.Column = column
        End Sub
    End Class

    Public Class RowHeightChangedEventArgs
        Inherits EventArgs
        Public ReadOnly Property Row As Integer

        Public Sub New(row As Integer)
            Me.Row = row
        End Sub
    End Class

    Public Class ZoomEventArgs
        Inherits EventArgs
    End Class

    Public Class DragMoveEventArgs
        Inherits EventArgs
    End Class

    Public Class DragMoveCompletedEventArgs
        Inherits EventArgs
    End Class

    Public Class ErrorEventArgs
        Inherits EventArgs
    End Class

    Public Class SubEditorOpeningEventArgs
        Inherits EventArgs
        Public Property Cancel As Boolean
    End Class

End Namespace
