' Wraps a FarPoint spread grid so callers work with 1-based column and row numbers. Property
' getters and setters convert between those numbers and the grid's 0-based indices, and each
' private handler re-raises a grid event as a shadowing event with 1-based coordinates. Options
' kept in backing fields are read by those handlers: LeaveCell checks the highlight flag, and the
' width and height handlers check the save flags. Cell_Highlight gates its two dependent flags, so
' it must be set True before them. Nearly every member swallows exceptions, and getters fall back
' to -1, "" or False.
Imports FarPoint.Win.Spread

Partial Public Class milaBex
    Inherits FpSpread
    Implements CellType.ICellType

    ''' <summary>
    ''' implementa la 1a COLonna selezionata in modo da avere l'effetto come limite alla print method. pari a 0 implementa la griglia senza limite
    ''' </summary>
    Public Property Col2() As Integer
        Get
            ' The field holds a 0-based index, so the getter adds 1. Setting 5 stores 4 and reads
            ' back 5. A stored -1 reads as 0, the no-limit value. If the field holds
            ' Integer.MaxValue, the addition overflows and the catch returns -1.
            Try
                Return _Col2 + 1
            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(ByVal value As Integer)
            ' Setting 0 stores -1, which the getter turns back into 0. Passing Integer.MinValue
            ' overflows on the subtraction, and the field keeps its old value.
            Try
                ' solo se le modifiche vengono per forza date in sequenza positiva CrescCOLonna
                _Col2 = value - 1
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' implementa la last ROw selezionata in modo da avere l'effetto come limite alla print method. pari a 0 implementa la griglia senza limite
    ''' </summary>
    Public Property Row2() As Integer
        Get
            ' Uses the same 0-based storage as Col2: a stored -1 reads as 0, and an overflow
            ' returns -1.
            Try
                Return _Row2 + 1
            Catch ex As Exception
                Return -1
            End Try
        End Get

        Set(ByVal value As Integer)
            ' Setting 0 stores -1, the no-limit value. An overflowing value leaves the field
            ' unchanged.
            Try
                ' solo se le modifiche vengono per forza date in sequenza positiva CrescRiga
                _Row2 = value - 1
            Catch ex As Exception
            End Try
        End Set
    End Property

    ' definita per autosize e gestione zoom
    Public Property ColWidth(ByVal icol As Integer) As Integer
        Get
            ' icol is 1-based. With 3 columns, icol 3 checks 3 > 2 and reads index 2. icol 4 fails
            ' 3 > 3 and returns -1. An icol of 0 or less passes the check but throws on the
            ' negative index, so it also ends in -1.
            Try
                If Me.ActiveSheet.Columns.Count > icol - 1 Then
                    ' Width is floating point, and CInt rounds it to the nearest whole number
                    ' instead of truncating.
                    Return CInt(Me.ActiveSheet.Columns(icol - 1).Width)
                Else
                    Return -1
                End If
            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                ' A width of zero or less, or a column past the end, is ignored without any signal
                ' to the caller.
                If Me.ActiveSheet.Columns.Count > icol - 1 AndAlso value > 0 Then
                    Me.ActiveSheet.Columns.Get(icol - 1).Width = value
                End If

            Catch ex As Exception
            End Try
        End Set
    End Property

    ' definita per autosize e gestione zoom
    Public Property RowHeight(ByVal irow As Integer) As Integer
        Get
            Try
                ' Uses the same 1-based bounds check as ColWidth. With 10 rows, irow 11 returns
                ' -1, and irow 0 throws and also returns -1.
                If Me.ActiveSheet.Rows.Count > irow - 1 Then
                    Return CInt(Me.ActiveSheet.Rows(irow - 1).Height)
                Else
                    Return -1
                End If
            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                ' Unlike the ColWidth setter, this does not check the value, so zero or negative
                ' heights go to the grid as given. Any exception the grid raises is swallowed.
                If Me.ActiveSheet.Rows.Count > irow - 1 Then
                    Me.ActiveSheet.Rows(irow - 1).Height = value
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The index arguments come column first, then row, which is the reverse of the Cells(row,
    ''' column) order used inside.
    ''' </summary>
    Public Property TypeCheckText(ByVal iCol As Integer, ByVal iRow As Integer) As String
        Get
            Try
                ' A cell that is not a check box fails the conversion, and a cell with no type fails
                ' on Caption. Both cases return "".
                Dim checkType As CellType.CheckBoxCellType = Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType
                Return checkType.Caption
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            Try
                If Not IsNothing(Me.ActiveSheet) Then
                    ' The cell's current check box type is fetched, its caption changed, and the
                    ' same object assigned back to the cell. A cell of another type throws on the
                    ' conversion, so nothing changes. A cell with no type gives Nothing and is
                    ' skipped.
                    Dim tmp As CellType.CheckBoxCellType = Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType
                    If Not IsNothing(tmp) Then
                        tmp.Caption = value
                        Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = tmp
                    End If
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Works on the active cell by delegating to the indexed overload.
    ''' </summary>
    Public Property TypeCheckText() As String
        Get
            Try
                ' ActiveCol and ActiveRow are 1-based, as the indexed overload takes them.
                Return TypeCheckText(Me.ActiveCol, Me.ActiveRow)
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            Try
                TypeCheckText(Me.ActiveCol, Me.ActiveRow) = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property Cell_Highlight() As Boolean
        Get
            Return _cell_Highlight
        End Get
        Set(ByVal value As Boolean)
            Try
                _cell_Highlight = value
                ' Switching highlighting off also clears the lost-focus flag through its property.
                ' That setter would force False at this point anyway, because _cell_Highlight is
                ' already False.
                If value = False Then Cell_HighlightDisableOnLostfocus = False
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property Cell_HighlightDisableOnLostfocus() As Boolean
        Get
            Return _cell_HighlightDisableOnLostfocus
        End Get
        Set(ByVal value As Boolean)
            Try
                ' The value is kept only while highlighting is on. Setting this flag before
                ' Cell_Highlight = True stores False, so the order of assignments matters.
                If _cell_Highlight = True Then
                    _cell_HighlightDisableOnLostfocus = value
                Else
                    _cell_HighlightDisableOnLostfocus = False
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property
    '################################################################################################
    Public Property ClipboardPaste_SplitCR_MultiRow() As Boolean
        Get
            Return _ClipboardPaste_SplitCR_MultiRow
        End Get
        Set(ByVal value As Boolean)
            Try
                ' This flag is gated on _cell_Highlight like the lost-focus flag. However, turning
                ' highlighting off later does not reset it: the Cell_Highlight setter clears only
                ' Cell_HighlightDisableOnLostfocus.
                If _cell_Highlight = True Then
                    _ClipboardPaste_SplitCR_MultiRow = value
                Else
                    _ClipboardPaste_SplitCR_MultiRow = False
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property
    '*******************************************************************************
    ''' <summary>
    ''' Plain flags. The read-only key flags all start False, and their setters store any value as
    ''' given.
    ''' </summary>
    Public Property AllowKeyPress_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyPress_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyPress_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyPress_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF1_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF1_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF1_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF1_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF2_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF2_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF2_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF2_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF3_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF3_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF3_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF3_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF4_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF4_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF4_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF4_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF5_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF5_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF5_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF5_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF6_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF6_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF6_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF6_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF7_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF7_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF7_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF7_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF8_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF8_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF8_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF8_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF9_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF9_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF9_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF9_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF10_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF10_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF10_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF10_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF11_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF11_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF11_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF11_InReadOnlyMode = False
            End Try
        End Set
    End Property

    Public Property AllowKeyF12_InReadOnlyMode() As Boolean
        Get
            Try
                Return _AllowKeyF12_InReadOnlyMode
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _AllowKeyF12_InReadOnlyMode = value

            Catch ex As Exception
                _AllowKeyF12_InReadOnlyMode = False
            End Try
        End Set
    End Property
    '################################################################################################


    Public Property Column_AutoSaveWidth() As Boolean
        Get
            ' This flag backs _ColumnSaveWidth, which _ColumnWidthChanged reads to decide whether
            ' to call ColumnWidth_Save.
            Try
                Return _ColumnSaveWidth
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _ColumnSaveWidth = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This flag is read in _RowHeightChanged to decide whether heights are saved.
    ''' </summary>
    Public Property Row_AutoSaveHeight() As Boolean
        Get
            Try
                Return _Row_SaveHeight
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _Row_SaveHeight = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' This stores the row auto-size flag in its backing field and does nothing else.
    ''' </summary>
    Public Property Row_AutoSizeHeight() As Boolean
        Get
            Try
                Return _Row_AutoSizeHeight
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _Row_AutoSizeHeight = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The getter and setter read and write _Column_AutoSizeWidth.
    ''' </summary>
    Public Property Column_AutoSizeHeight() As Boolean
        Get
            Try
                Return _Column_AutoSizeWidth
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal value As Boolean)
            Try
                _Column_AutoSizeWidth = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property Zoom() As Integer
        Get
            Try
                Return _Zoom
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                ' The zoom is a percentage clamped to 25 through 1000. For example, 10 becomes 25,
                ' and 1500 becomes 1000.
                If value < 25 Then value = 25
                If value > 1000 Then value = 1000
                ' The clamped value is stored even when there is no active sheet, so the getter
                ' reports it although no sheet shows it.
                _Zoom = value
                If Not IsNothing(Me.ActiveSheet) Then
                    ' The / operator does floating-point division, so 150 gives a factor of 1.5
                    ' and is not truncated to 1. Zoom_Save runs only when a sheet exists to take
                    ' the factor.
                    Me.ActiveSheet.ZoomFactor = value / 100
                    Zoom_Save()
                End If
            Catch ex As Exception
            End Try
            ' The event is raised outside the Try, with the clamped value, even if applying the
            ' zoom or saving it threw.
            RaiseEvent Zoom_Change(Me, value)
        End Set
    End Property

#Region "CellType "

    ''' <summary>
    ''' Shadows the base event, so code holding the control as its own class type gets the 1-based
    ''' signature. Code holding it as FpSpread still sees the base event.
    ''' </summary>
    Public Shadows Event TextTipFetch As TextTipFetchEventHandler
    Private Sub _TextTipFetch(ByVal sender As Object, ByVal e As TextTipFetchEventArgs)
        ' TextTipFetch2 gets the raw argument object plus 1-based coordinates. Because ShowTip is
        ' forced True afterwards, any ShowTip value its handlers set is overwritten before
        ' TextTipFetch is raised.
        RaiseEvent TextTipFetch2(sender, e, e.Column + 1, e.Row + 1)
        e.ShowTip = True
        RaiseEvent TextTipFetch(sender, e.Column + 1, e.Row + 1, e.TipWidth, e.TipText, e.ShowTip)
    End Sub

    Public Shadows Event Change As ChangeEventHandler
    Private Sub _Change(ByVal sender As Object, ByVal e As ChangeEventArgs)
        ' Converts the grid's 0-based cell to 1-based. Grid cell (0, 0) is raised as column 1, row
        ' 1.
        RaiseEvent Change(sender, e.Column + 1, e.Row + 1)
    End Sub
    Private Sub _Paste(ByVal sender As Object, ByVal e As ClipboardPastedEventArgs)
        ' A paste raises the same Change event once, for the first cell of the pasted range only.
        ' For example, pasting into 0-based column 1, row 2 through column 3, row 4 raises
        ' Change(2, 3) and nothing for the other cells.
        RaiseEvent Change(sender, e.CellRange.Column + 1, e.CellRange.Row + 1)
    End Sub

    Public Shadows Event ButtonClicked As ButtonClickedEventHandler
    Private Sub _ButtonClicked(ByVal sender As System.Object, ByVal e As FarPoint.Win.Spread.EditorNotifyEventArgs)
        ' The 1-based clicked cell is held in these fields only while ButtonClicked runs, so
        ' handlers can read it during the event.
        _Row_Clicked = e.Row + 1
        _Col_Clicked = e.Column + 1
        ' Catching handler exceptions here makes sure the fields below are always reset to 0. A 0
        ' in them means no button click is in progress.
        Try
            RaiseEvent ButtonClicked(sender, e.Column + 1, e.Row + 1, 0)
        Catch ex As Exception
        End Try
        _Row_Clicked = 0
        _Col_Clicked = 0
    End Sub

    Public Shadows Event Click As ClickEventHandler
    Private Sub _Click(ByVal sender As System.Object, ByVal e As FarPoint.Win.Spread.EditorNotifyEventArgs)
        RaiseEvent Click(sender, e.Column + 1, e.Row + 1)
    End Sub

    Public Shadows Event DoubleClick As DoubleClickEventHandler
    Private Sub _DoubleClick(ByVal sender As System.Object, ByVal e As FarPoint.Win.Spread.EditorNotifyEventArgs)
        RaiseEvent DoubleClick(sender, e.Column + 1, e.Row + 1)
    End Sub

    Public Shadows Event LeaveCell As LeaveCellEventHandler
    Private Sub _LeaveCell(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.LeaveCellEventArgs)
        ' All of the steps below run only while the control has focus. A cell change made while
        ' focus is elsewhere gets no recoloring, no auto-size and no relay.
        If Me.Focused Then
            ' Recoloring gets both the old and the new cell as 1-based coordinates, so the
            ' highlight can move from one to the other.
            If _cell_Highlight Then _CellColor(e.Column + 1, e.Row + 1, e.NewColumn + 1, e.NewRow + 1)
            ' Unlike the other calls in this handler, CellAutoSize receives the raw 0-based column
            ' and row, without adding 1.
            CellAutoSize(e.Column, e.Row)
            RaiseEvent LeaveCell(sender, e.Cancel, e.Column + 1, e.Row + 1, e.NewColumn + 1, e.NewRow + 1)
        End If
    End Sub

    Public Shadows Event ColumnWidthChanged As ColumnWidthChangedEventHandler
    Private Sub _ColumnWidthChanged(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.ColumnWidthChangedEventArgs)
        ' When saving is on, widths are saved before the event is relayed. The event arguments are
        ' passed unchanged, so their indices stay 0-based, unlike the other relays.
        If _ColumnSaveWidth Then ColumnWidth_Save()


        RaiseEvent ColumnWidthChanged(sender, e)
    End Sub

    Public Shadows Event RowHeightChanged As RowHeightChangedEventHandler
    Private Sub _RowHeightChanged(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.RowHeightChangedEventArgs)
        ' Saving is controlled by Row_AutoSaveHeight. As with column widths, the save happens
        ' first, and the unchanged 0-based arguments are passed on.
        If _Row_SaveHeight Then RowHeight_Save()

        RaiseEvent RowHeightChanged(sender, e)
    End Sub
#End Region

End Class
