Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.Model
Imports FarPoint.Win.Spread.CellType
Imports System.Runtime.InteropServices

Partial Public Class milaBex
    Inherits FarPoint.Win.Spread.FpSpread
    Implements FarPoint.Win.Spread.CellType.ICellType

#Region "Events"

    ''' <summary>
    ''' Viene scatenato prima del lancio di un ActionGriglia. La Cancel=True blocca l'esecuzione
    ''' </summary>
    Public Event ActionBeforeExecution As ActionBeforeExecutionEventHandler
    ''' <summary>
    ''' Viene scatenato dopo l'esecuzione di un ActionGriglia
    ''' </summary>
    Public Event ActionExecuted As ActionExecutedEventHandler

    ''' <summary>
    ''' Viene scatenato prima del change ed ha ron la possibilità di cambiare il valore, esso passato Passato a Spread e visualizzato
    ''' </summary>
    Public Event FormulaBeforeChanged As FormulaBeforeChangedEventHandler


    ''' <summary>
    ''' Viene sparata quando viene modificata una cella di testo.
    ''' </summary>
    Public Event FormulaChanged As FormulaChangedEventHandler

    ''' <summary>
    ''' Viene sparata se viene variato il colore di nuova cella
    ''' </summary>
    Public Event RowColorChanged As RowColorChangedEventHandler

    ''' <summary>
    ''' Viene sparata se viene variato il colore di nuova cella
    ''' </summary>
    Public Event ColumnColorChanged As ColumnColorChangedEventHandler

    ''' <summary>
    ''' Viene scatenato al termine della veicolazione dei dati alla griglia
    ''' </summary>
    Public Event RedrawExecuted As RedrawExecutedEventHandler

    ''' <summary>
    ''' Viene sparato quando viene aggiornato il Max colonna per tutto l'intervallo visualizzato di colonne
    ''' </summary>
    Public Event MaxColsChanged As MaxColsChangedEventHandler
    ''' <summary>
    ''' Viene sparato quando viene aggiornato il Max riga per tutto l'intervallo visualizzato di colonne
    ''' </summary>
    Public Event MaxRowsChanged As MaxRowsChangedEventHandler

    ''' <summary>
    ''' Evento sparato sul KeyDown 
    ''' </summary>
    Public Event KeyDown As KeyDownEventHandler
    ''' <summary>
    ''' Evento sparato sul KeyPress 
    ''' </summary>
    Public Event KeyPress As KeyPressEventHandler
    ''' <summary>
    ''' Evento sparato sul KeyUp 
    ''' </summary>
    Public Event KeyUp As KeyUpEventHandler

    ''' <summary>
    ''' Evento sparato al momento in cui una cella passa in modalità edit. Occhio che il tasto destro del mouse NON puo' essere bloccato. In quel caso utilizzare il blocco del proprio menu
    ''' </summary>
    Public Event EditModeOn As EditModeOnEventHandler

    ''' <summary>
    ''' Evento sparato al momento in cui una cella passa in modalità Testo
    ''' </summary>
    Public Event EditModeOff As EditModeOffEventHandler

    ''' <summary>
    ''' Viene sparato al MouseClick ma verificando che la trappola non deve bloccare il MouseClick
    ''' </summary>
    Public Event MouseClick As MouseClickEventHandler

    Public Event MouseDoubleClick As MouseDoubleClickEventHandler

    Public Event Zoom_Change As Zoom_ChangeEventHandler

#End Region

    ''' <summary>
    ''' Prima definizione dell'ICellType
    ''' </summary>
    Public Sub CancelEditing() Implements ICellType.CancelEditing
    End Sub

    Public Event EditingCanceled As System.EventHandler Implements FarPoint.Win.Spread.CellType.ICellType.EditingCanceled
    Public Event EditingStopped As System.EventHandler Implements FarPoint.Win.Spread.CellType.ICellType.EditingStopped


    ''' <summary>
    ''' Part of the ICellType contract that lets the control act as its own cell type.
    ''' </summary>
    Public Function GetEditorControl(appearance As Appearance, zoomFactor As Single) As Control Implements ICellType.GetEditorControl

    End Function


    Public Function GetEditorValue() As Object Implements ICellType.GetEditorValue

    End Function

    Public Function GetPreferredSize(editor As Control) As Size Implements ICellType.GetPreferredSize

    End Function

    Public Function GetReservedCursor(o As Object) As Cursor Implements ICellType.GetReservedCursor

    End Function

    ''' <summary>
    ''' Returns True for every key, whatever e holds, so Spread reports each key as reserved by this
    ''' cell type.
    ''' </summary>
    Public Function IsReservedKey(e As KeyEventArgs) As Boolean Implements ICellType.IsReservedKey
        Return True
    End Function

    Public Function IsReservedLocation(g As Graphics, x As Integer, y As Integer, rc As Rectangle, appearance As Appearance, value As Object, zoomFactor As Single) As Object Implements ICellType.IsReservedLocation

    End Function

    Public Function IsValid(value As Object) As Boolean Implements ICellType.IsValid

    End Function

    Public Sub SetEditorValue(value As Object) Implements ICellType.SetEditorValue
    End Sub

    Public Sub ShowSubEditor() Implements ICellType.ShowSubEditor
    End Sub

    Public Sub StartEditing(e As EventArgs, selectAll As Boolean, autoClipboard As Boolean) Implements ICellType.StartEditing
    End Sub


    Public Function StopEditing() As Boolean Implements ICellType.StopEditing

    End Function

    Public Function Format(o As Object) As String Implements ICellType.Format

    End Function

    Public Function Parse(s As String) As Object Implements ICellType.Parse

    End Function

    ''' <summary>
    ''' Always True, so text from a neighbouring cell may spill over into this cell.
    ''' </summary>
    Public Function CanBeOverflown() As Boolean Implements ICellType.CanBeOverflown
        Return True
    End Function

    ''' <summary>
    ''' Always True, so this cell's own text may spill over into neighbouring cells.
    ''' </summary>
    Public Function CanOverflow() As Boolean Implements ICellType.CanOverflow
        Return True
    End Function

    ''' <summary>
    ''' Overload of GetPreferredSize that sizes from the cell's graphics, appearance, value and zoom
    ''' rather than from an editor control.
    ''' </summary>
    Public Function GetPreferredSize(g As Graphics, size As Size, appearance As Appearance, value As Object, zoomFactor As Single) As Size Implements ICellType.GetPreferredSize

    End Function

    Public Sub PaintCell(g As Graphics, r As Rectangle, appearance As Appearance, value As Object, isSelected As Boolean, isLocked As Boolean, zoomFactor As Single) Implements ICellType.PaintCell

    End Sub

    ''' <summary>
    ''' Builds a font from the flags by OR-ing them onto Regular, so any mix is allowed and all
    ''' three False gives a plain Regular font. For example, isBold and isItalic set give Bold Or
    ''' Italic (1 Or 2 = 3).
    ''' </summary>
    Public Function CreateFont(fontName As String, fontSize As Integer, isBold As Boolean, isItalic As Boolean, isStrikeout As Boolean) As System.Drawing.Font
        Dim style As FontStyle = FontStyle.Regular
        ' Each flag is tested on its own, so setting one never clears another.
        If isBold Then
            style = style Or FontStyle.Bold
        End If
        If isItalic Then
            style = style Or FontStyle.Italic
        End If
        If isStrikeout Then
            style = style Or FontStyle.Strikeout
        End If
        ' The size is taken as a whole number of points and widened to Single, so 10 becomes
        ' 10.0F. A fractional size such as 8.25 cannot be asked for through this method.
        Return New Font(fontName, fontSize, style)
    End Function

    Private Sub EnhancedRowHeaderRenderer2_Click(sender As Object, e As EventArgs)

    End Sub
End Class
