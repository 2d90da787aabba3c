Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model

Partial Public Class milaBex
    Inherits FarPoint.Win.Spread.FpSpread
    Implements FarPoint.Win.Spread.CellType.ICellType

    ''' <summary>
    ''' These public fields start at 0 and Nothing, and 0 is also a valid row or column index, so
    ''' the defaults cannot tell a hit at the top-left cell from no search.
    ''' </summary>
    Public Search_FoundAtCol As Integer
    ''' <summary>
    ''' Pairs with Search_FoundAtCol so that both fields together give the found cell as a row and
    ''' column index.
    ''' </summary>
    Public Search_FoundAtRow As Integer
    ''' <summary>
    ''' Starts as Nothing rather than an empty string, so code that reads it must allow for Nothing.
    ''' </summary>
    Public Search_Value As String

    Private _BackColor As Color ' Colore dello sfondo della cella
    Private _ForeColor As Color 'Colore del carattere a video (non stampato)
    Private _bColor As Boolean
    Private _fColor As Boolean
    Private _column As Integer
    Private _focusRow As Integer
    Private _Col2 As Integer
    Private _Row2 As Integer
    Private _ColumnSaveWidth As Boolean
    Private _Row_SaveHeight As Boolean
    Private _Column_AutoSizeWidth As Boolean
    Private _Row_AutoSizeHeight As Boolean
    Private _AllowKeyPress_InReadOnlyMode As Boolean
    ''' <summary>
    ''' Each function key from F1 to F12 has its own flag, twelve in all, alongside the general
    ''' key-press flag above, and every one of them starts False.
    ''' </summary>
    Private _AllowKeyF1_InReadOnlyMode As Boolean
    Private _AllowKeyF2_InReadOnlyMode As Boolean
    Private _AllowKeyF3_InReadOnlyMode As Boolean
    Private _AllowKeyF4_InReadOnlyMode As Boolean
    Private _AllowKeyF5_InReadOnlyMode As Boolean
    Private _AllowKeyF6_InReadOnlyMode As Boolean
    Private _AllowKeyF7_InReadOnlyMode As Boolean
    Private _AllowKeyF8_InReadOnlyMode As Boolean
    Private _AllowKeyF9_InReadOnlyMode As Boolean
    Private _AllowKeyF10_InReadOnlyMode As Boolean
    Private _AllowKeyF11_InReadOnlyMode As Boolean
    Private _AllowKeyF12_InReadOnlyMode As Boolean
    Private _TextTip As String
    ''' <summary>
    ''' Four integer bounds of a block, a column pair and a row pair, all starting at 0.
    ''' </summary>
    Private _SelBlockCol As Integer
    Private _SelBlockCol2 As Integer
    Private _SelBlockRow As Integer
    Private _SelBlockRow2 As Integer
    Private _BlockMode As Boolean
    Private _Zoom As Integer
    Private _cell_Highlight As Boolean
    Private _cell_HighlightDisableOnLostfocus As Boolean
    Private _ClipboardPaste_SplitCR_MultiRow As Boolean
    ''' <summary>
    ''' Like the search fields, these start at 0, which is also the first valid row and column
    ''' index.
    ''' </summary>
    Private _Row_Clicked As Integer
    Private _Col_Clicked As Integer

    ''' <summary>
    ''' In Visual Basic only this class can raise these events with RaiseEvent, and outside code can
    ''' only attach handlers to them.
    ''' </summary>
    Public Event SetValueBeforeChange As SetValueBeforeChangeEventHandler
    Public Event SetValueAfterChange As SetValueAfterChangeEventHandler
    Public Event TextTipFetch2 As TextTipFetch2EventHandler
    ''' <summary>
    ''' Layout and VisibleChanged reuse the names of events on the inherited control, so these
    ''' declarations hide the inherited ones by name whenever the control is used through a milaBex
    ''' reference.
    ''' </summary>
    Public Event Layout As LayoutEventHandler
    Public Event BeginInit As BeginInitEventHandler
    Public Event VisibleChanged As VisibleChangedEventHandler
    Public Event ColumnLockedChanged As ColumnLockedChangedEventHandler
    Public Event RowLockedChanged As RowLockedChangedEventHandler
    Public Event ColumnHiddenChanged As ColumnHiddenChangedEventHandler
    Public Event RowHiddenChanged As RowHiddenChangedEventHandler
End Class
