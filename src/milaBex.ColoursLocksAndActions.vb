' Extends the FarPoint spreadsheet control with cell, row and column accessors for font style,
' colour, locking, visibility, grid actions and formulas, all working on the active sheet. Most
' accessors take 1-based column and row numbers and subtract one before indexing the sheet. A
' negative column or row number selects a whole row or column instead of a cell. The parameterless
' colour and formula properties act on the stored 0-based fields _column and _focusRow instead of
' arguments, and block-mode setters colour the range from there to _Row2/_Col2 and record the
' result in _BackColor or _ForeColor and _bColor. Lock, hide, formula and action changes raise
' events around the change, and failures are swallowed without reporting.
Imports System.ComponentModel

Partial Public Class milaBex
    Inherits FarPoint.Win.Spread.FpSpread
    Implements FarPoint.Win.Spread.CellType.ICellType

#Region "Property Changed"

#Region "Font"
    ''' <summary>
    ''' Reads or sets underline for one cell or a whole row or column, with 1-based iCol and iRow. A
    ''' negative iCol selects row iRow; otherwise a negative iRow selects column iCol. For example,
    ''' FontUnderline(-1, 3) works on the row at sheet index 2, and FontUnderline(2, -1) works on
    ''' the column at index 1. Where the target has no font of its own, the control's Font stands
    ''' in.
    ''' </summary>
    Overloads Property FontUnderline(ByVal iCol As Integer, ByVal iRow As Integer) As Boolean
        Get
            ' Any exception, such as an index outside the sheet, makes the getter return False.
            Try
                Dim font_ As Drawing.Font
                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        font_ = ActiveSheet.Rows.Get(iRow - 1).Font
                    Else
                        font_ = ActiveSheet.Columns.Get(iCol - 1).Font
                    End If
                Else
                    font_ = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                End If
                If font_ Is Nothing Then
                    Return Font.Underline
                Else
                    Return font_.Underline
                End If
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' A Font's style cannot be changed in place, so each branch builds a new Font from the
            ' current one, or from the control's Font, keeping its family and size and taking the
            ' style that _FontSet returns for the Underline flag. Exceptions are swallowed and
            ' leave the formatting as it was.
            Try
                Dim font_ As Drawing.Font
                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        font_ = ActiveSheet.Rows.Get(iRow - 1).Font
                        If font_ Is Nothing Then font_ = Font
                        ActiveSheet.Rows.Get(iRow - 1).Font = New Drawing.Font(font_, _FontSet(font_, "Underline", Value))
                    Else
                        font_ = ActiveSheet.Columns.Get(iCol - 1).Font
                        If font_ Is Nothing Then font_ = Font
                        ActiveSheet.Columns.Get(iCol - 1).Font = New Drawing.Font(font_, _FontSet(font_, "Underline", Value))
                    End If
                Else
                    font_ = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                    If font_ Is Nothing Then font_ = Font
                    ActiveSheet.Cells(iRow - 1, iCol - 1).Font = New Drawing.Font(font_, _FontSet(font_, "Underline", Value))
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Uses the same row, column and cell selection and the same font fallback as FontUnderline,
    ''' applied to the strikeout style.
    ''' </summary>
    Overloads Property FontStrikeOut(ByVal iCol As Integer, ByVal iRow As Integer) As Boolean
        Get
            Try
                Dim font_ As Drawing.Font
                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        font_ = ActiveSheet.Rows.Get(iRow - 1).Font
                    Else
                        font_ = ActiveSheet.Columns.Get(iCol - 1).Font
                    End If
                Else
                    font_ = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                End If
                If font_ Is Nothing Then
                    Return Font.Strikeout
                Else
                    Return font_.Strikeout
                End If
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' A target with no font of its own gains an explicit font copied from the control's
            ' Font with only the Strikeout flag changed.
            Try
                Dim font_ As Drawing.Font
                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        font_ = ActiveSheet.Rows.Get(iRow - 1).Font
                        If font_ Is Nothing Then font_ = Font
                        ActiveSheet.Rows.Get(iRow - 1).Font = New Drawing.Font(font_, _FontSet(font_, "Strikeout", Value))
                    Else
                        font_ = ActiveSheet.Columns.Get(iCol - 1).Font
                        If font_ Is Nothing Then font_ = Font
                        ActiveSheet.Columns.Get(iCol - 1).Font = New Drawing.Font(font_, _FontSet(font_, "Strikeout", Value))
                    End If
                Else
                    font_ = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                    If font_ Is Nothing Then font_ = Font
                    ActiveSheet.Cells(iRow - 1, iCol - 1).Font = New Drawing.Font(font_, _FontSet(font_, "Strikeout", Value))
                End If

            Catch ex As Exception

            End Try

        End Set

    End Property
#End Region


    ''' <summary>
    ''' Colours the block from (iRow, iCol) to (iRow2, iCol2). Unlike the public properties, these
    ''' indices are already 0-based and are used without subtracting one. _BackColor is read back
    ''' from the top-left cell, so it holds what the sheet stored.
    ''' </summary>
    Private Sub _Cell_BackColor(ByVal iCol As Integer, ByVal iRow As Integer, ByVal iCol2 As Integer, ByVal iRow2 As Integer, ByVal value As Color)
        Try
            ActiveSheet.Cells(iRow, iCol, iRow2, iCol2).BackColor = value
            _BackColor = ActiveSheet.Cells(iRow, iCol).BackColor
        Catch ex As Exception

        End Try
    End Sub
    ''' <summary>
    ''' Single-cell form of the helper above, also 0-based. An exception in the assignment leaves
    ''' _BackColor unchanged.
    ''' </summary>
    Private Sub _Cell_BackColor(ByVal iCol As Integer, ByVal iRow As Integer, ByVal value As Color)

        Try
            ActiveSheet.Cells(iRow, iCol).BackColor = value
            _BackColor = ActiveSheet.Cells(iRow, iCol).BackColor
        Catch ex As Exception

        End Try

    End Sub

    ''' <summary>
    ''' This property works on the stored 0-based _column and _focusRow. A negative _focusRow means
    ''' the whole column _column, and a negative _column means the whole row _focusRow (the setter
    ''' hands them on 1-based). On failure the getter returns the default Color, which is Color.Empty.
    ''' </summary>
    Property Cell_BackColor() As Color
        Get
            Try

                If _column < 0 Or _focusRow < 0 Then
                    If _focusRow < 0 Then
                        Return ActiveSheet.Columns.Get(_column).BackColor
                    Else
                        Return ActiveSheet.Rows.Get(_focusRow).BackColor
                    End If
                Else
                    Return ActiveSheet.Cells(_focusRow, _column).BackColor
                End If
            Catch ex As Exception
            End Try
        End Get
        Set(ByVal Value As Color)
            ' The getter tests _focusRow first and this setter tests _column first, so when both
            ' are negative the getter reads a column while the setter colours row _focusRow + 1,
            ' which is 0 when _focusRow is -1.
            If _column < 0 Or _focusRow < 0 Then
                Try
                    If _column < 0 Then
                        _Row_BackColor(_focusRow + 1, Value)
                    Else
                        _Col_BackColor(_column + 1, Value)
                    End If
                Catch ex As Exception
                End Try
            Else
                Try
                    If Not IsNothing(ActiveSheet) Then
                        ' In block mode the range runs from the focus cell to the stored 0-based
                        ' _Row2/_Col2, and _bColor is set to True. The single-cell branch records
                        ' Value directly in _BackColor.
                        If _BlockMode Then
                            ActiveSheet.Cells(_focusRow, _column, _Row2, _Col2).BackColor = Value
                            _BackColor = ActiveSheet.Cells(_focusRow, _column).BackColor
                            _bColor = True
                        Else
                            If Not IsNothing(ActiveSheet) Then
                                ActiveSheet.Cells(_focusRow, _column).BackColor = Value
                                _BackColor = Value
                            End If
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' This is the 1-based form of Cell_BackColor. The getter tests iRow first and reads column
    ''' iCol - 1 when iRow is negative. The setter tests iCol first, so with both negative the two
    ''' act on different targets. The getter returns Color.Empty on any failure.
    ''' </summary>
    Property Cell_BackColor(ByVal iCol As Integer, ByVal iRow As Integer) As Color
        Get
            Try
                If iCol < 0 Or iRow < 0 Then
                    If iRow < 0 Then
                        Return ActiveSheet.Columns.Get(iCol - 1).BackColor
                    Else
                        Return ActiveSheet.Rows.Get(iRow - 1).BackColor
                    End If
                Else
                    Return ActiveSheet.Cells(iRow - 1, iCol - 1).BackColor
                End If
            Catch ex As Exception

            End Try

        End Get
        Set(ByVal Value As Color)
            ' In the negative cases, iRow or iCol is passed to the row or column helper unchanged,
            ' still 1-based.
            If iCol < 0 Or iRow < 0 Then
                Try
                    If iCol < 0 Then
                        _Row_BackColor(iRow, Value)
                    Else
                        _Col_BackColor(iCol, Value)
                    End If
                Catch ex As Exception
                End Try
            Else
                Try
                    ' In block mode only the start is converted from 1-based, and the end uses the
                    ' stored 0-based _Row2 and _Col2. The single-cell branch leaves _BackColor
                    ' untouched.
                    If _BlockMode Then
                        ActiveSheet.Cells(iRow - 1, iCol - 1, _Row2, _Col2).BackColor = Value
                        _BackColor = ActiveSheet.Cells(iRow - 1, iCol - 1).BackColor
                        _bColor = True
                    Else
                        ActiveSheet.Cells(iRow - 1, iCol - 1).BackColor = Value
                    End If
                Catch ex As Exception
                End Try
            End If
        End Set

    End Property


    ''' <summary>
    ''' This is the range form, with all four indices 1-based. Cell_BackColor(2, 3, 4, 5) =
    ''' Color.Red colours sheet rows 2 to 4 and columns 1 to 3. The getter reads only the top-left
    ''' cell. When iCol or iRow is negative, the setter colours the whole row or column and ignores
    ''' iCol2 and iRow2.
    ''' </summary>
    Property Cell_BackColor(ByVal iCol As Integer, ByVal iRow As Integer, ByVal iCol2 As Integer, ByVal iRow2 As Integer) As Color
        Get
            Try
                Return ActiveSheet.Cells(iRow - 1, iCol - 1).BackColor
            Catch ex As Exception

            End Try
        End Get
        Set(ByVal Value As Color)
            If iCol < 0 Or iRow < 0 Then
                Try
                    If iCol < 0 Then
                        _Row_BackColor(iRow, Value)
                    Else
                        _Col_BackColor(iCol, Value)
                    End If
                Catch ex As Exception
                End Try
            Else
                Try
                    ' This overload colours the range whatever _BlockMode holds, and it sets
                    ' _bColor just as block mode does.
                    ActiveSheet.Cells(iRow - 1, iCol - 1, iRow2 - 1, iCol2 - 1).BackColor = Value
                    _BackColor = ActiveSheet.Cells(iRow - 1, iCol - 1).BackColor
                    _bColor = True
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' Unlike Cell_BackColor, this getter has no whole-row or whole-column branch. It reads the
    ''' cell at the stored 0-based _focusRow and _column and returns Color.Empty on failure.
    ''' </summary>
    Property Cell_ForeColor() As Color
        Get
            Try
                Return ActiveSheet.Cells(_focusRow, _column).ForeColor

            Catch ex As Exception

            End Try

        End Get
        Set(ByVal Value As Color)
            ' Dispatches like the Cell_BackColor setter. A negative _column colours row _focusRow
            ' + 1; otherwise a negative _focusRow colours column _column + 1. Adding one turns the
            ' stored 0-based index into the 1-based numbering the public overloads also pass to
            ' these helpers.
            If _column < 0 Or _focusRow < 0 Then
                Try
                    If _column < 0 Then
                        _Row_ForeColor(_focusRow + 1, Value)
                    Else
                        _Col_ForeColor(_column + 1, Value)
                    End If
                Catch ex As Exception
                End Try
            Else
                Try
                    ' Block mode colours up to the stored _Row2/_Col2 and reads _ForeColor back
                    ' from the focus cell. The single-cell branch stores Value directly.
                    If _BlockMode Then
                        If Not IsNothing(ActiveSheet) Then
                            ActiveSheet.Cells(_focusRow, _column, _Row2, _Col2).ForeColor = Value
                            _ForeColor = ActiveSheet.Cells(_focusRow, _column).ForeColor
                            _bColor = True
                        End If
                    Else
                        If Not IsNothing(ActiveSheet) Then
                            ActiveSheet.Cells(_focusRow, _column).ForeColor = Value
                            _ForeColor = Value
                        End If
                    End If
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property

    ''' <summary>
    ''' The getter reads only the cell at (iRow - 1, iCol - 1), with no row or column branch, and
    ''' returns Color.Empty on failure.
    ''' </summary>
    Property Cell_ForeColor(ByVal iCol As Integer, ByVal iRow As Integer) As Color
        Get
            Try
                Return ActiveSheet.Cells(iRow - 1, iCol - 1).ForeColor
            Catch ex As Exception

            End Try
        End Get
        Set(ByVal Value As Color)
            If iCol < 0 Or iRow < 0 Then
                Try
                    If iCol < 0 Then
                        _Row_ForeColor(iRow, Value)
                    Else
                        _Col_ForeColor(iCol, Value)
                    End If
                Catch ex As Exception
                End Try
            Else
                Try
                    ' Unlike the matching back-colour overload, both branches here update
                    ' _ForeColor. Block mode again ends at the stored 0-based _Row2/_Col2.
                    If _BlockMode Then
                        ActiveSheet.Cells(iRow - 1, iCol - 1, _Row2, _Col2).ForeColor = Value
                        _ForeColor = ActiveSheet.Cells(iRow - 1, iCol - 1).ForeColor
                        _bColor = True
                    Else
                        ActiveSheet.Cells(iRow - 1, iCol - 1).ForeColor = Value
                        _ForeColor = Value
                    End If
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property


    ''' <summary>
    ''' This is the range form with four 1-based indices, converted as in the matching
    ''' Cell_BackColor overload. The getter reports only the top-left cell's colour.
    ''' </summary>
    Property Cell_ForeColor(ByVal iCol As Integer, ByVal iRow As Integer, ByVal iCol2 As Integer, ByVal iRow2 As Integer) As Color
        Get
            Try
                Return ActiveSheet.Cells(iRow - 1, iCol - 1).ForeColor
            Catch ex As Exception

            End Try
        End Get
        Set(ByVal Value As Color)
            If iCol < 0 Or iRow < 0 Then
                Try
                    If iCol < 0 Then
                        _Row_ForeColor(iRow, Value)
                    Else
                        _Col_ForeColor(iCol, Value)
                    End If
                Catch ex As Exception
                End Try
            Else
                Try
                    ActiveSheet.Cells(iRow - 1, iCol - 1, iRow2 - 1, iCol2 - 1).ForeColor = Value
                    _ForeColor = ActiveSheet.Cells(iRow - 1, iCol - 1).ForeColor
                    _bColor = True
                Catch ex As Exception
                End Try
            End If
        End Set
    End Property
    '-------------------------------------- colonna locked
    Overloads WriteOnly Property colLocked(ByVal icol As Integer) As Object
        Set(ByVal Value As Object)
            ' CBool accepts a Boolean, a number (non-zero is True) or a string such as "True". A
            ' value it cannot convert throws; the exception is swallowed and ColumnLockedChanged
            ' is not raised. The event carries the column at the index _CheckCol returns and the
            ' caller's icol as given.
            Try
                ActiveSheet.Columns(_CheckCol(icol)).Locked = CBool(Value)
                RaiseEvent ColumnLockedChanged(Me, ActiveSheet.Columns(_CheckCol(icol)), icol)
            Catch ex As Exception

            End Try

        End Set
    End Property

    '-------------------------------------- riga locked
    Overloads WriteOnly Property rowLocked(ByVal irow As Integer) As Object
        Set(ByVal Value As Object)
            ' Works like colLocked for rows. The lock is set first, then RowLockedChanged receives
            ' the row object and the unchanged irow.
            Try
                ActiveSheet.Rows(_CheckRow(irow)).Locked = CBool(Value)
                RaiseEvent RowLockedChanged(Me, ActiveSheet.Rows(_CheckRow(irow)), irow)
            Catch ex As Exception
            End Try
        End Set
    End Property

    '-------------------------------------- colonna hidden
    Overloads WriteOnly Property colHidden(ByVal icol As Integer) As Object
        Set(ByVal Value As Object)
            Try
                ' Without an active sheet nothing changes and no event is raised.
                If Not IsNothing(ActiveSheet) Then
                    ' Visible is set to the negation of Value, so True hides the column. The count
                    ' check skips only the visibility change; ColumnHiddenChanged is still raised
                    ' for icol.
                    If icol <= ActiveSheet.Columns.Count Then
                        ActiveSheet.Columns(_CheckCol(icol)).Visible = Not Value
                    End If
                    RaiseEvent ColumnHiddenChanged(Me, ActiveSheet.Columns(_CheckCol(icol)), icol)

                End If
            Catch ex As Exception

            End Try

        End Set
    End Property

    Overloads WriteOnly Property colHidden() As Object
        Set(ByVal Value As Object)
            Try
                Dim icol As Integer
                ' Acts on the column Me.Col returns, without the column-count check of the indexed
                ' form.
                icol = Me.Col
                ActiveSheet.Columns(_CheckCol(icol)).Visible = Not Value
                RaiseEvent ColumnHiddenChanged(Me, ActiveSheet.Columns(_CheckCol(icol)), icol)
            Catch ex As Exception

            End Try
        End Set
    End Property

    '-------------------------------------- riga hidden
    Overloads WriteOnly Property rowHidden(ByVal irow As Integer) As Object
        Set(ByVal Value As Object)
            ' True in Value hides the row. The event follows the change and is skipped if either
            ' step throws.
            Try
                ActiveSheet.Rows(_CheckRow(irow)).Visible = Not Value
                RaiseEvent RowHiddenChanged(Me, ActiveSheet.Rows(_CheckRow(irow)), irow)
            Catch ex As Exception

            End Try
        End Set
    End Property

    Overloads WriteOnly Property rowHidden() As Object
        Set(ByVal Value As Object)
            Try
                Dim irow As Integer
                ' Targets the row Me.Row returns and otherwise behaves like rowHidden(irow).
                irow = Me.Row
                ActiveSheet.Rows(_CheckRow(irow)).Visible = Not Value
                RaiseEvent RowHiddenChanged(Me, ActiveSheet.Rows(_CheckRow(irow)), irow)
            Catch ex As Exception

            End Try
        End Set
    End Property
    '---------------------------- comandi 
    WriteOnly Property Action() As GridActionConstants
        Set(ByVal Value As GridActionConstants)

            Try
                ' Runs the indexed Action on the active cell, so a cellGoto here targets the cell
                ' that is already active.
                Me.Action(ActiveCol, ActiveRow) = Value
            Catch ex As Exception
            End Try

        End Set
    End Property

    WriteOnly Property Action(ByVal icol As Integer, ByVal irow As Integer) As GridActionConstants
        Set(ByVal Value As GridActionConstants)

            Try
                ' rw and cl capture the 1-based active position before any change. The row actions
                ' below work on this position, and the irw/icl values from the arguments are used
                ' only by cellGoto.
                Dim rw, cl As Integer
                rw = ActiveRow
                cl = ActiveCol
                Dim irw As Integer = _CheckRow(irow)
                Dim icl As Integer = _CheckCol(icol)
                ' Both events report the column and row that were active before the action, not
                ' the icol/irow target. For cellGoto the active cell changes in between, but
                ' ActionExecuted still reports the old position. A column or row that the sheet does
                ' not hold, as on an empty sheet, is reported as Nothing.
                RaiseEvent ActionBeforeExecution(Me, If(cl > 0 And cl <= ActiveSheet.ColumnCount, ActiveSheet.Columns(cl - 1), Nothing), If(rw > 0 And rw <= ActiveSheet.RowCount, ActiveSheet.Rows(rw - 1), Nothing), Value)
                Select Case Value
                    Case GridActionConstants.cellGoto
                        ' SetActiveCell takes the 0-based indices from _CheckRow and _CheckCol.
                        ' _CellColor then receives the old 1-based position and the new one
                        ' converted back by adding one, so going to sheet index (4, 1) passes 2 as
                        ' the new column and 5 as the new row.
                        ActiveSheet.SetActiveCell(irw, icl)
                        ShowActiveCell(FarPoint.Win.Spread.VerticalPosition.Nearest, FarPoint.Win.Spread.HorizontalPosition.Nearest)
                        _CellColor(cl, rw, icl + 1, irw + 1)
                    Case GridActionConstants.RowClear
                        ' Removing the row and inserting a new one at the same index replaces it
                        ' with an empty row and keeps the row count. Nothing happens when rw is 0
                        ' or less.
                        If rw > 0 Then
                            ActiveSheet.Rows.Remove(rw - 1, 1)
                            ActiveSheet.Rows.Add(rw - 1, 1)
                        End If
                    Case GridActionConstants.RowDelete
                        ' Deleting shifts every later row up by one index.
                        If rw > 0 Then
                            ActiveSheet.Rows.Remove(rw - 1, 1)
                        End If
                    Case GridActionConstants.rowAdd
                        ' Inserts a row above the active one and pushes it down. With rw = 0, the
                        ' new row goes at index 0.
                        If rw = 0 Then rw = 1
                        ActiveSheet.Rows.Add(rw - 1, 1)
                    Case GridActionConstants.SelectionCopy
                        ' The selection actions delegate to helpers that take no position
                        ' arguments, so icol and irow play no part in them.
                        _CellCopy()
                    Case GridActionConstants.SelectionPaste
                        _CellPaste()
                    Case GridActionConstants.SelectionCut
                        _CellCut()
                    Case GridActionConstants.RowMoveDown
                    ' These four cases do nothing, but both events are still raised for them.
                    Case GridActionConstants.RowMoveUp
                    Case GridActionConstants.SelectionDelete
                    Case GridActionConstants.SelectionInsertRow

                End Select

                ' rw holds the row from before the action, so after RowDelete this reports the row
                ' that has moved into that index, or Nothing when the last row was deleted. An
                ' exception in any step, including an ActionBeforeExecution handler, skips this
                ' event and is not reported to the caller.
                RaiseEvent ActionExecuted(Me, If(cl > 0 And cl <= ActiveSheet.ColumnCount, ActiveSheet.Columns(cl - 1), Nothing), If(rw > 0 And rw <= ActiveSheet.RowCount, ActiveSheet.Rows(rw - 1), Nothing), Value)
            Catch ex As Exception
            End Try

        End Set
    End Property

    '------------------------------------
    ReadOnly Property SelBlockCol() As Integer
        Get
            ' Returns the 1-based first column of the first selection range, so a range whose
            ' 0-based Column is 2 gives 3. With no block selected it returns ActiveCol. The result
            ' is also cached in _SelBlockCol, and 0 is returned on failure.
            Try
                If ActiveSheet.IsBlockSelected Then
                    Dim cellRanges As FarPoint.Win.Spread.Model.CellRange() = ActiveSheet.GetSelections()
                    _SelBlockCol = cellRanges(0).Column + 1
                Else
                    _SelBlockCol = ActiveCol
                End If
                Return _SelBlockCol
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    ReadOnly Property SelBlockCol2() As Integer
        Get
            ' Column + ColumnCount is the 1-based last column. A range starting at 0-based column
            ' 2 and three columns wide spans 1-based columns 3 to 5, giving 5.
            Try
                If ActiveSheet.IsBlockSelected Then
                    Dim cellRanges As FarPoint.Win.Spread.Model.CellRange() = ActiveSheet.GetSelections()
                    _SelBlockCol2 = cellRanges(0).Column + cellRanges(0).ColumnCount
                Else
                    _SelBlockCol2 = ActiveCol
                End If
                Return _SelBlockCol2
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    ReadOnly Property SelBlockRow() As Integer
        Get
            ' Row counterpart of SelBlockCol: the first range's 0-based Row plus one, or ActiveRow
            ' when no block is selected.
            Try
                If ActiveSheet.IsBlockSelected Then
                    Dim cellRanges As FarPoint.Win.Spread.Model.CellRange() = ActiveSheet.GetSelections()
                    _SelBlockRow = cellRanges(0).Row + 1
                Else
                    _SelBlockRow = ActiveRow
                End If
                Return _SelBlockRow
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property
    ReadOnly Property SelBlockRow2() As Integer
        Get
            ' Row + RowCount gives the 1-based last row, so a single selected row at 0-based index
            ' 7 yields 8 for both SelBlockRow and SelBlockRow2.
            Try
                If ActiveSheet.IsBlockSelected Then
                    Dim cellRanges As FarPoint.Win.Spread.Model.CellRange() = ActiveSheet.GetSelections()
                    _SelBlockRow2 = cellRanges(0).Row + cellRanges(0).RowCount
                Else
                    _SelBlockRow2 = ActiveRow
                End If
                Return _SelBlockRow2
            Catch ex As Exception
                Return 0
            End Try
        End Get
    End Property

    Property Formula() As String
        Get
            ' A negative _focusRow or _column is overwritten with the 0-based active index here,
            ' and the new value stays. Later calls to Cell_BackColor and Cell_ForeColor then no
            ' longer take the whole-row or whole-column branch.
            If _focusRow < 0 Then _focusRow = ActiveRow - 1
            If _column < 0 Then _column = ActiveCol - 1
            ' GetFormula takes the stored 0-based indices, and any failure returns an empty
            ' string.
            Try
                Return ActiveSheet.GetFormula(_focusRow, _column)

            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            ' The setter overwrites _focusRow and _column in the same lasting way as the getter.
            If _focusRow < 0 Then _focusRow = ActiveRow - 1
            If _column < 0 Then _column = ActiveCol - 1
            Try
                ' The change sits between its two events. An exception in a FormulaBeforeChanged
                ' handler stops the formula from being set and stops FormulaChanged from being
                ' raised.
                If Not IsNothing(ActiveSheet) Then
                    RaiseEvent FormulaBeforeChanged(Me, ActiveSheet.Columns(_column), ActiveSheet.Rows(_focusRow), Value)
                    ActiveSheet.SetFormula(_focusRow, _column, Value)
                    RaiseEvent FormulaChanged(Me, ActiveSheet.Columns(_column), ActiveSheet.Rows(_focusRow), Value)
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' The formula is read and written at the indices returned by _CheckRow and _CheckCol, and
    ''' both events receive the column and row at those indices. The getter returns "" on failure.
    ''' </summary>
    Property Formula(ByVal icol As Integer, ByVal irow As Integer) As String
        Get
            Try
                Return ActiveSheet.GetFormula(_CheckRow(irow), _CheckCol(icol))

            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                ' _CheckRow and _CheckCol are called again for each use. The formula is set only
                ' after FormulaBeforeChanged returns normally.
                RaiseEvent FormulaBeforeChanged(Me, ActiveSheet.Columns(_CheckCol(icol)), ActiveSheet.Rows(_CheckRow(irow)), Value)
                ActiveSheet.SetFormula(_CheckRow(irow), _CheckCol(icol), Value)
                RaiseEvent FormulaChanged(Me, ActiveSheet.Columns(_CheckCol(icol)), ActiveSheet.Rows(_CheckRow(irow)), Value)
            Catch ex As Exception

            End Try
        End Set
    End Property
#End Region


End Class
