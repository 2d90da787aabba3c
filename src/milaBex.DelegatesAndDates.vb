Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType

Partial Public Class milaBex
    Inherits FarPoint.Win.Spread.FpSpread
    Implements ICellType

    Public Delegate Sub ActionExecutedEventHandler(ByVal Sender As Object, ByVal eCol As Column, ByVal eRow As Row, ByVal iAction As Integer)

    Public Delegate Sub ActionBeforeExecutionEventHandler(ByVal Sender As Object, ByVal eCol As Column, ByVal eRow As Row, ByVal iAction As Integer)

    Public Delegate Sub BeginInitEventHandler()

    ''' <summary>
    ''' The coordinate-style events (ButtonClicked, Change, Click, DoubleClick, SetValue*,
    ''' TextTipFetch) pass column and row as Long. The Column/Row change events pass the object and
    ''' an Integer index.
    ''' </summary>
    Public Delegate Sub ButtonClickedEventHandler(sender As Object, iCol As Long, iRow As Long, ButtonDown As Integer)

    Public Delegate Sub ChangeEventHandler(sender As Object, ByVal iCol As Long, ByVal iRow As Long)

    Public Delegate Sub ClickEventHandler(sender As Object, iCol As Long, iRow As Long)

    Public Delegate Sub ColumnColorChangedEventHandler(ByVal sender As Object, ByVal e As Column, ByVal index As Integer)

    Public Delegate Sub ColumnHiddenChangedEventHandler(ByVal sender As Object, ByVal e As Column, ByVal index As Integer)

    Public Delegate Sub ColumnLockedChangedEventHandler(ByVal sender As Object, ByVal e As Column, ByVal index As Integer)

    Public Delegate Sub ColumnWidthChangedEventHandler(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.ColumnWidthChangedEventArgs)

    Public Delegate Sub DoubleClickEventHandler(sender As Object, iCol As Long, iRow As Long)

    Public Delegate Sub EditModeOffEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Delegate Sub EditModeOnEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Delegate Sub FormulaBeforeChangedEventHandler(ByVal Sender As Object, ByVal eCol As Column, ByVal eRow As Row, ByVal eValue As String)

    Public Delegate Sub FormulaChangedEventHandler(ByVal Sender As Object, ByVal eCol As Column, ByVal eRow As Row, ByVal eValue As String)

    Public Delegate Sub KeyDownEventHandler(sender As Object, e As System.Windows.Forms.KeyEventArgs)

    Public Delegate Sub KeyPressEventHandler(sender As Object, e As System.Windows.Forms.KeyPressEventArgs)

    Public Delegate Sub KeyUpEventHandler(sender As Object, e As System.Windows.Forms.KeyEventArgs)

    Public Delegate Sub LayoutEventHandler(ByVal sender As Object, ByVal e As System.Windows.Forms.LayoutEventArgs)

    Public Delegate Sub LeaveCellEventHandler(ByVal sender As Object, ByVal cancel As Boolean, ByVal icol As Integer, ByVal irow As Integer, ByVal inewCol As Integer, ByVal inewRow As Integer)

    Public Delegate Sub MaxColsChangedEventHandler(sender As Object, ByVal oldMaxCols As Long, ByVal newMaxCols As Long)

    Public Delegate Sub MaxRowsChangedEventHandler(sender As Object, ByVal oldMaxRows As Long, ByVal newMaxRows As Long)

    Public Delegate Sub MouseClickEventHandler(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    Public Delegate Sub MouseDoubleClickEventHandler(sender As Object, e As System.Windows.Forms.MouseEventArgs)

    Public Delegate Sub RedrawExecutedEventHandler(ByVal sender As Object)

    Public Delegate Sub RowColorChangedEventHandler(ByVal sender As Object, ByVal e As Row, ByVal index As Integer)

    Public Delegate Sub RowHeightChangedEventHandler(ByVal sender As Object, ByVal e As RowHeightChangedEventArgs)

    Public Delegate Sub RowHiddenChangedEventHandler(ByVal sender As Object, ByVal e As Row, ByVal index As Integer)

    Public Delegate Sub RowLockedChangedEventHandler(ByVal sender As Object, ByVal e As Row, ByVal index As Integer)

    Public Delegate Sub SetValueAfterChangeEventHandler(sender As Object, iCol As Long, iRow As Long)

    Public Delegate Sub SetValueBeforeChangeEventHandler(sender As Object, iCol As Long, iRow As Long)

    Public Delegate Sub TextTipFetch2EventHandler(ByVal sender As Object, ByVal e As TextTipFetchEventArgs, ByVal iCol As Long, ByVal iRow As Long)

    Public Delegate Sub TextTipFetchEventHandler(sender As Object, iCol As Long, iRow As Long, ByVal TipWidth As Long, ByVal TipText As String, ByVal ShowTip As Boolean)

    Public Delegate Sub VisibleChangedEventHandler(ByVal sender As Object, ByVal e As System.EventArgs)

    Public Delegate Sub Zoom_ChangeEventHandler(ByVal sender As Object, ByVal value As Integer)

    ''' <summary>
    ''' The codes are sparse and do not follow declaration order; the clipboard and row operations
    ''' sit in 22 to 28.
    ''' </summary>
    Public Enum GridActionConstants As Integer
        cellGoto = 0
        RowClear = 3
        RowDelete = 5
        rowAdd = 7
        SelectionCopy = 22
        SelectionPaste = 24
        SelectionCut = 23
        RowMoveDown = 25
        RowMoveUp = 26
        SelectionDelete = 27
        SelectionInsertRow = 28

    End Enum


    ''' <summary>
    ''' The values are fixed explicitly: 11 is unused, Number (13) is declared after Percent (14),
    ''' and Empty and Unknow sit at 90 and 99, apart from the real types.
    ''' </summary>
    Public Enum CellTypeConstants As Integer
        CellTypeDate = 0
        CellTypeEdit = 1
        CellTypeFloat = 2
        CellTypeText = 3
        CellTypePic = 4
        CellTypeStaticText = 5
        CellTypeTime = 6
        CellTypeButton = 7
        CellTypeComboBox = 8
        CellTypePicture = 9
        CellTypeCheckBox = 10
        CellTypeCurrency = 12
        CellTypePercent = 14
        CellTypeNumber = 13
        CellTypeScientific = 15
        CellTypeBarcode = 16
        CellTypeColorPicker = 17
        CellTypeHyperLink = 18
        CellTypeListBox = 19
        CellTypeMultiOption = 20
        CellTypeMultiColumnComboBox = 21
        CellTypeProgressBar = 22
        CellTypeRichText = 23
        CellTypeSlider = 24
        CellTypeGeneral = 25
        CellTypeMask = 26
        CellTypeRegularExpression = 27
        CellTypeEmpty = 90
        CellTypeUnknow = 99
    End Enum

    Private Sub milaBex_KeyPress(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyPressEventArgs)
        Try
            ' Shortcuts apply only when the sheet's OperationMode is Normal. The members on sender
            ' are resolved at run time, so sender must expose Cell_Type, activecol, activerow,
            ' getvalue and setvalue.
            If sender.ActiveSheet.OperationMode = OperationMode.Normal Then
                ' Only the CellTypeDate code (0) enables the letter shortcuts; every other cell
                ' type lets the key pass through untouched.
                Dim _Type As CellTypeConstants = sender.Cell_Type(sender.activecol, sender.activerow)
                If _Type = CellTypeConstants.CellTypeDate Then
                    Dim _Value As String = ""
                    ' Upper-casing the key makes lowercase and uppercase letters act the same.
                    Select Case e.KeyChar.ToString().ToUpper
                        Case "A"
                            _Value = sender.getvalue(sender.activecol, sender.activerow)
                            ' A stored value shorter than 6 characters counts as no date, so the
                            ' addition starts from the current date and time.
                            If _Value.ToString.Length < 6 Then
                                _Value = Now().ToString()
                            End If

                            ' Val reads the leading number of the reply, so "10abc" adds 10 days
                            ' and an empty or cancelled prompt adds 0. For example, 15 March plus
                            ' 20 gives 4 April.
                            _Value = DateAdd("D", Val(InputBox("Digitare il numero di giorni da sommare", "Aggiungi giorni", "")), _Value).ToString
                            sender.setvalue(sender.activecol, sender.activerow, _Value)

                            e.KeyChar = ""

                            ' Change is raised by hand after the value is written, so listeners
                            ' see the shortcut as an edit.
                            RaiseEvent Change(sender, sender.activecol, sender.activerow)

                        Case "F"

                            ' The first day of next month minus one day is the last day of this
                            ' month. In December, month 13 rolls into January of the next year, so
                            ' the result is 31 December.
                            _Value = DateAdd("D", -1, DateSerial(Year(Now()), Month(Now()) + 1, 1)).ToString
                            sender.setvalue(sender.activecol, sender.activerow, _Value)

                            e.KeyChar = ""

                            RaiseEvent Change(sender, sender.activecol, sender.activerow)

                        Case "I"

                            ' First day of the current month, at midnight.
                            _Value = DateSerial(Year(Now()), Month(Now()), 1).ToString
                            sender.setvalue(sender.activecol, sender.activerow, _Value)

                            e.KeyChar = ""

                            RaiseEvent Change(sender, sender.activecol, sender.activerow)

                        Case "O"
                            _Value = Now().ToString()
                            sender.setvalue(sender.activecol, sender.activerow, _Value)

                            e.KeyChar = ""

                            RaiseEvent Change(sender, sender.activecol, sender.activerow)

                    End Select
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    Private Sub milaBex_KeyDown(sender As Object, e As System.Windows.Forms.KeyEventArgs)
        Try
            Select Case e.KeyCode
                Case Keys.F4
                    ' The zero-based active indices are made one-based before _CheckRow and
                    ' _CheckCol. Their results are passed straight to the sheet's GetCellType,
                    ' GetValue and SetValue.
                    Dim _Row As Integer = _CheckRow(Me.ActiveSheet.ActiveRowIndex + 1)
                    Dim _Col As Integer = _CheckCol(Me.ActiveSheet.ActiveColumnIndex + 1)
                    Dim _EditMode As Boolean = Me.EditMode
                    ' The cell type is matched by its ToString text, so only a type reporting
                    ' "DateTimeCellType" opens the calendar.
                    Select Case Me.ActiveSheet.GetCellType(_Row, _Col).ToString
                        Case "DateTimeCellType"
                            Me.EditMode = False
                            ' An empty cell converts to Date.MinValue, which ShowCalendar treats
                            ' as no date.
                            Dim _Date As Date = Me.ActiveSheet.GetValue(_Row, _Col)
                            ' _Date is passed ByRef into an Object parameter, so the string the
                            ' dialog produces is converted back into _Date on return.
                            ShowCalendar(sender, _Date)
                            ' Only dates after 1 January 1900 are written back. A cancelled dialog
                            ' on an empty cell leaves MinValue, so nothing is stored.
                            If _Date > DateSerial(1900, 1, 1) Then
                                Me.ActiveSheet.SetValue(_Row, _Col, _Date)
                            End If
                            ' Restores whatever edit mode was active before F4, saved above.
                            Me.EditMode = _EditMode
                    End Select
            End Select
        Catch ex As Exception

        End Try
    End Sub

    Private Sub milaBex_KeyUp(sender As Object, e As System.Windows.Forms.KeyEventArgs)

    End Sub

    ''' <summary>
    ''' _Value is in/out: it changes only when the dialog closes with OK, and then it becomes a
    ''' string from _Check_Date.
    ''' </summary>
    Private Sub ShowCalendar(ByVal sender As Object, ByRef _Value As Object)
        Try
            ' The control's top-left corner in screen coordinates is handed to the calendar form.
            Dim _Point As Point = Me.PointToScreen(Point.Empty)
            Dim _Calendar As New frmCalendario(_Point, Me)
            ' With no current value, or the default Date of an empty cell, the calendar opens on
            ' today.
            If Not (IsNothing(_Value)) AndAlso CDate(_Value) <> Date.MinValue Then
                _Calendar.SelectedDate = CDate(_Value)
            Else
                _Calendar.SelectedDate = Now()
            End If
            ' Any result other than OK leaves _Value as passed in.
            If (_Calendar.ShowDialog(Me) = Windows.Forms.DialogResult.OK) Then
                _Value = _Check_Date(_Calendar.SelectedDate.ToString)
            End If
            ' Disposed explicitly because a form shown with ShowDialog is hidden, not disposed,
            ' when it closes.
            _Calendar.Dispose()
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Turns a date or a compact digit string into a date string in the current culture's format,
    ''' or "" when no date can be built. Parts that remain unset fall back to today's day, month or
    ''' year.
    ''' </summary>
    Private Function _Check_Date(ByVal Stringa As Object) As String
        Dim _Parti(3) As String
        Dim _giorni As Integer
        Dim _mesi As Integer
        Dim _anno As Long
        Dim _return As String = ""

        ' For a parseable date its own parts are used. If the conversion still throws, the parts
        ' stay 0 and are replaced with today's.
        If IsDate(Stringa) Then
            Try
                _giorni = CDate(Stringa).Day
                _mesi = CDate(Stringa).Month
                _anno = CDate(Stringa).Year
            Catch ex As Exception

            End Try
            If _giorni = 0 Then _giorni = Today.Day
            If _mesi = 0 Then _mesi = Today.Month
            If _anno = 0 Then _anno = Today.Year
        Else
            Try
                ' Non-date text is read as packed digits chosen by trimmed length. For example,
                ' "1503" gives day 15 and month 3 in the current year. "15032024" gives 15 March
                ' 2024.
                Select Case Len(Trim(Stringa))
                    Case 1
                        _giorni = Val(Mid(Stringa, 1, 1))

                    Case 2
                        _giorni = Val(Mid(Stringa, 1, 1))
                        _mesi = Val(Mid(Stringa, 2, 1))

                    Case 3
                        _giorni = Val(Mid(Stringa, 1, 1))
                        _mesi = Val(Mid(Stringa, 2, 1))
                        _anno = Val(Mid(Stringa, 3, 1))

                    Case 4
                        _giorni = Val(Mid(Stringa, 1, 2))
                        _mesi = Val(Mid(Stringa, 3, 2))

                    ' From 5 to 8 characters, everything after the first four characters is the
                    ' year.
                    Case 5, 6, 7, 8
                        _giorni = Val(Mid(Stringa, 1, 2))
                        _mesi = Val(Mid(Stringa, 3, 2))
                        _anno = Val(Mid(Stringa, 5))

                    ' Reached only when the trimmed text is empty; a failed conversion here leaves
                    ' all parts at 0.
                    Case 0
                        If Stringa.ToString.Length > 0 Then
                            _giorni = CDate(Stringa).Day
                            _mesi = CDate(Stringa).Month
                            _anno = CDate(Stringa).Year
                            If _giorni = 0 Then _giorni = Today.Day
                            If _mesi = 0 Then _mesi = Today.Month
                            If _anno = 0 Then _anno = Today.Year
                        End If

                End Select
            Catch ex As Exception

            End Try
        End If
        Try
            ' Empty input returns "". Nothing also ends as "", because its ToString throws into
            ' the Catch blocks.
            If Stringa.ToString.Length > 0 Then
                If _giorni = 0 Then _giorni = Now.Day
                ' The month is range-checked but the day is not. "1513" becomes the 15th of the
                ' current month. "3102" asks for 31 February, which DateSerial rolls into early
                ' March.
                If _mesi < 1 Or _mesi > 12 Then _mesi = Month(Today)
                If _anno = 0 Then _anno = Year(Today)
                ' Assigning the Date to a String formats it with the current culture.
                _return = DateSerial(_anno, _mesi, _giorni)
                If Not (IsDate(_return)) Then
                    _return = ""
                End If
            Else
                _return = ""
            End If
        Catch ex As Exception

        End Try
        Return _return
    End Function

    ''' <summary>
    ''' Cancelling every sub-editor opening suppresses any pop-up sub-editor a cell type would show.
    ''' </summary>
    Private Sub milaBex_SubEditorOpening(sender As Object, e As FarPoint.Win.Spread.SubEditorOpeningEventArgs)
        e.Cancel = True
    End Sub

    Private Sub milaBex_AutoSizeChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

    Private Sub milaBex_BeginInit()

    End Sub

    Private Sub milaBex_CausesValidationChanged(sender As Object, e As System.EventArgs)

    End Sub

    Private Sub milaBex_ClipboardPasting(ByVal sender As Object, ByVal e As FarPoint.Win.Spread.ClipboardPastingEventArgs)
        ' The custom paste in _CellPaste runs only while _ClipboardPaste_SplitCR_MultiRow is set.
        If _ClipboardPaste_SplitCR_MultiRow Then
            Me._CellPaste()
        End If
    End Sub

    Private Sub milaBex_ActiveSheetChanged(ByVal sender As Object, ByVal e As System.EventArgs)

    End Sub

End Class
