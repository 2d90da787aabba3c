' Maps the spreadsheet control's zero-based active-sheet indices onto one-based row and column
' numbers, and on that basis exposes cell locking, cell types, the cursor position and the sheet
' size. ActiveCol, ActiveRow, Col and Row add 1 when read and subtract 1 when written, and Locked
' and Cell_Type subtract 1 again before they reach ActiveSheet.Cells, so every caller works in
' one-based numbers. Cell_Type converts in both directions between CellTypeConstants values and
' Spread cell type objects. Most accessors catch every exception and return a fallback value such
' as -1, False or CellTypeUnknow instead of raising it. The MaxRows and MaxCols setters raise a
' change event that carries the old and new counts.
Option Explicit On
Imports FarPoint.Win.Spread

Partial Public Class milaBex
    Inherits FarPoint.Win.Spread.FpSpread
    Implements FarPoint.Win.Spread.CellType.ICellType


    ''' <summary>
    ''' Without arguments, Locked acts on the cell at Row and Col, which both follow the sheet's
    ''' active cell, so moving the cursor changes which cell it reads or writes.
    ''' </summary>
    Public Property Locked() As Boolean
        Get
            ' set default value of row and col if it has not been set prior to calling this property
            If Row < 0 Then Row = ActiveRow
            If Col < 0 Then Col = ActiveCol

            Dim bReturn As Boolean

            Try
                ' Example: when the active cell is at zero-based row 4, column 2, Row is 5 and Col
                ' is 3, so this line reads Cells.Get(4, 2). With no active sheet the lookup fails
                ' and the catch returns False.
                bReturn = ActiveSheet.Cells.Get(Row - 1, Col - 1).Locked
            Catch ex As Exception
                'set other returns
                bReturn = False
            End Try

            Return bReturn

        End Get
        Set(bValue As Boolean)

            ' Any failure, including having no active sheet, is swallowed, so the lock state is
            ' then left unchanged without notice.
            Try

                ' set default value of row and col if it has not been set prior to calling this property
                If Row < 0 Then Row = ActiveRow
                If Col < 0 Then Col = ActiveCol

                ActiveSheet.Cells.Get(Row - 1, Col - 1).Locked = bValue

            Catch ex As Exception
            End Try

        End Set

    End Property

    '/////////////////////////////////////////////////////////////////////////////////////////////////

    Public Property Locked(iCol As Int32, iRow As Int32) As Boolean
        Get
            Dim bReturn As Boolean

            Try
                ' The getter passes the arguments through without clamping, so a 0 argument
                ' reaches Cells.Get as -1, unlike the setter below.
                bReturn = ActiveSheet.Cells.Get(iRow - 1, iCol - 1).Locked
            Catch ex As Exception
                'set other returns
                bReturn = False
            End Try

            Return bReturn

        End Get
        Set(bValue As Boolean)
            Try

                Dim xrow As Int32 = iRow - 1
                Dim xcol As Int32 = iCol - 1

                ' Indices below 1 are clamped to the first row or column, so iRow 0 and iRow 1
                ' both write to zero-based row 0.
                If xrow < 0 Then xrow = 0
                If xcol < 0 Then xcol = 0

                ActiveSheet.Cells.Get(xrow, xcol).Locked = bValue

            Catch ex As Exception
            End Try
        End Set
    End Property

    '/////////////////////////////////////////////////////////////////////////////////////////////////

    Public Property Redraw() As Boolean
        Get
            ' Redraw is backed by the control's inherited ResizeRedraw flag rather than by a field
            ' of its own.
            Return ResizeRedraw
        End Get
        Set(bShow As Boolean)
            Try
                ResizeRedraw = bShow
                ' The event is raised after every assignment, even when the value does not change,
                ' and handlers see the flag already updated.
                RaiseEvent RedrawExecuted(Me)

            Catch ex As Exception
            End Try

        End Set
    End Property

    '/////////////////////////////////////////////////////////////////////////////////////////////////

    Public Property BlockMode() As Boolean
        Get
            ' The value is only stored in _BlockMode here; nothing in this file reads it.
            Return _BlockMode
        End Get
        Set(bValue As Boolean)
            Try
                _BlockMode = bValue
            Catch ex As Exception
            End Try

        End Set
    End Property

    '/////////////////////////////////////////////////////////////////////////////////////////////////

    Public Property TextTip() As String
        Get
            ' TextTip only stores and returns _TextTip; no tooltip behaviour is tied to it in this
            ' file.
            Return _TextTip
        End Get
        Set(sValue As String)
            Try
                _TextTip = sValue

            Catch ex As Exception
            End Try

        End Set
    End Property


#Region "CellTypes Methods\Properties"

    ''' <summary>
    ''' This is the default indexed property, so instance(col, row) returns the cell's CellType
    ''' object directly. It has no Try block, so any exception from the lookup reaches the caller.
    ''' </summary>
    Default Public ReadOnly Property GetCellType(ByVal iCol As Int32, ByVal iRow As Int32) As Object
        Get
            Return ActiveSheet.Cells.Get(iRow - 1, iCol - 1).CellType
        End Get

    End Property

    '/////////////////////////////////////////////////////////////////////////////////////////////////

    Public Property Cell_Type(iCol As Int32, iRow As Int32) As CellTypeConstants
        Get
            ' Coordinates are one-based; a row or column below 1 returns CellTypeUnknow without
            ' touching the sheet.
            If iCol >= 1 And iRow >= 1 Then
                Try

                    ' The match is on the exact text that ToString returns. If GetCellType returns
                    ' Nothing, the ToString call throws and the catch returns CellTypeUnknow.
                    Select Case ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString()
                        Case "TextCellType" : Return CellTypeConstants.CellTypeText
                        Case "ButtonCellType" : Return CellTypeConstants.CellTypeButton
                        Case "BarCodeCellType" : Return CellTypeConstants.CellTypeBarcode
                        Case "CheckBoxCellType" : Return CellTypeConstants.CellTypeCheckBox
                        Case "ColorPickerCellType" : Return CellTypeConstants.CellTypeColorPicker
                        Case "ComboBoxCellType" : Return CellTypeConstants.CellTypeComboBox
                        Case "CellTypeTime" : Return CellTypeConstants.CellTypeTime
                        Case "EditBaseCellType" : Return CellTypeConstants.CellTypeEdit
                        Case "HyperLinkCellType" : Return CellTypeConstants.CellTypeHyperLink
                        Case "ImageCellType" : Return CellTypeConstants.CellTypePicture
                        Case "ListBoxCellType" : Return CellTypeConstants.CellTypeListBox
                        Case "MultiColumnComboBoxCellType" : Return CellTypeConstants.CellTypeMultiColumnComboBox
                        Case "MultiOptionCellType" : Return CellTypeConstants.CellTypeMultiOption
                        Case "ProgressCellType" : Return CellTypeConstants.CellTypeProgressBar
                        Case "RichTextCellType" : Return CellTypeConstants.CellTypeRichText
                        Case "SliderCellType" : Return CellTypeConstants.CellTypeSlider
                        Case "CurrencyCellType" : Return CellTypeConstants.CellTypeCurrency
                        Case "DateTimeCellType" : Return CellTypeConstants.CellTypeDate
                        Case "EmptyCellType" : Return CellTypeConstants.CellTypeEmpty
                        Case "GeneralCellType" : Return CellTypeConstants.CellTypeGeneral
                        Case "MaskCellType" : Return CellTypeConstants.CellTypeMask
                        Case "NumberCellType" : Return CellTypeConstants.CellTypeNumber
                        Case "PercentCellType" : Return CellTypeConstants.CellTypePercent
                        Case "RegularExpressionCellType" : Return CellTypeConstants.CellTypeRegularExpression

                        ' Any type name not listed above, including custom cell types, is reported
                        ' as CellTypeUnknow.
                        Case Else : Return CellTypeConstants.CellTypeUnknow
                    End Select

                Catch ex As Exception
                    Return CellTypeConstants.CellTypeUnknow
                End Try

            Else

                Return CellTypeConstants.CellTypeUnknow

            End If

        End Get
        Set(bValue As CellTypeConstants)
            Try
                ' Out-of-range coordinates skip the assignment, and no error is reported.
                If iRow >= 1 And iCol >= 1 Then

                    Select Case bValue

                        ' These four cases, including the literal 11 cast to the enum, have empty
                        ' bodies. VB Select Case runs only the first matching case and does not
                        ' fall through, so these values leave the cell's type unchanged. If one of
                        ' them shares a value with a constant further down, the later branch can
                        ' never run.
                        Case CellTypeConstants.CellTypePic
                        Case CellTypeConstants.CellTypeStaticText
                        Case CType(11, CellTypeConstants) 'reserved
                        Case CellTypeConstants.CellTypeScientific


                        Case CellTypeConstants.CellTypeText
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.TextCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeButton
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.ButtonCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeBarcode
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.BarCodeCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeCheckBox
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.CheckBoxCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeColorPicker
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.ColorPickerCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeComboBox
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.ComboBoxCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeTime
                            ' No separate time cell type is used: a time is a DateTimeCellType
                            ' that is given the 24-hour pattern HH:mm through its Format member.
                            Dim xType As FarPoint.Win.Spread.CellType.DateTimeCellType = New FarPoint.Win.Spread.CellType.DateTimeCellType
                            xType.Format("HH:mm")
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = xType
                            Exit Select

                        Case CellTypeConstants.CellTypeEdit
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.EditBaseCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeHyperLink
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.HyperLinkCellType
                            Exit Select

                        Case CellTypeConstants.CellTypePicture
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.ImageCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeListBox
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.ListBoxCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeMultiColumnComboBox
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.MultiColumnComboBoxCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeMultiOption
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.MultiOptionCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeProgressBar
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.ProgressCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeRichText
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.RichTextCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeSlider
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.SliderCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeCurrency
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.CurrencyCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeDate

                            ' Dates get a DateTimeCellType with SimpleEdit switched on. It is the
                            ' same class as the time case but without the HH:mm pattern.
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.DateTimeCellType With {.SimpleEdit = True}

                            Exit Select

                        Case CellTypeConstants.CellTypeEmpty
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.EmptyCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeGeneral
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.GeneralCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeMask
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.MaskCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeNumber
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.NumberCellType
                            Exit Select

                        ' CellTypeFloat creates the same default NumberCellType as CellTypeNumber,
                        ' so the two cannot be told apart once set, and the getter has no branch
                        ' that returns CellTypeFloat.
                        Case CellTypeConstants.CellTypeFloat
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.NumberCellType
                            Exit Select

                        Case CellTypeConstants.CellTypePercent
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.PercentCellType
                            Exit Select

                        Case CellTypeConstants.CellTypeRegularExpression
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = New FarPoint.Win.Spread.CellType.RegularExpressionCellType
                            Exit Select
                    End Select

                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    '/////////////////////////////////////////////////////////////////////////////////////////////////

    Public Property Cell_Type() As CellTypeConstants
        Get
            Try
                ' This delegates to the indexed form at the active cell. With no active sheet,
                ' ActiveCol and ActiveRow are -1, so the indexed getter returns CellTypeUnknow and
                ' the indexed setter does nothing.
                Return Cell_Type(ActiveCol, ActiveRow)
            Catch ex As Exception
                Return CellTypeConstants.CellTypeGeneral
            End Try
        End Get
        Set(bValue As CellTypeConstants)
            Try
                Cell_Type(ActiveCol, ActiveRow) = bValue
            Catch ex As Exception
            End Try
        End Set
    End Property

#End Region


#Region "Cursor Properties"

    Public Property ActiveCol() As Int32
        Get
            Try
                ' Example: when ActiveColumnIndex is 0, this returns 1. A missing sheet or an
                ' error gives -1, which the indexed members treat as out of range.
                If Not IsNothing(ActiveSheet) Then Return ActiveSheet.ActiveColumnIndex + 1
                Return -1
            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(iValue As Int32)
            Try
                ' The setter takes a one-based value: ActiveCol = 1 selects ActiveColumnIndex 0.
                ' With no sheet, the assignment is silently skipped.
                If Not IsNothing(ActiveSheet) Then ActiveSheet.ActiveColumnIndex = iValue - 1
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property ActiveRow() As Int32
        Get
            Try
                ' This uses the same one-based rule as ActiveCol: ActiveRowIndex 9 is reported as
                ' row 10, and -1 means there is no sheet or an error occurred.
                If Not IsNothing(ActiveSheet) Then Return ActiveSheet.ActiveRowIndex + 1
                Return -1
            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(iValue As Int32)
            Try
                If Not IsNothing(ActiveSheet) Then ActiveSheet.ActiveRowIndex = iValue - 1
            Catch ex As Exception
            End Try
        End Set
    End Property

#End Region


#Region "Row/Col Properties"

    Public Property MaxRows() As Int32
        Get
            Try

                ' No sheet returns 0 here, while an exception returns -1, so callers can tell the
                ' two cases apart.
                If Not IsNothing(ActiveSheet) Then Return ActiveSheet.Rows.Count
                Return 0

            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(lValue As Int32)
            Try
                If Not IsNothing(ActiveSheet) Then

                    ' The old count is captured before the resize so the event can report both
                    ' values.
                    Dim iOldValue As Long = ActiveSheet.Rows.Count

                    ActiveSheet.Rows.Count = lValue


                    ' The event is raised only after the assignment succeeds, so handlers see the
                    ' new row count; if the assignment throws, no event fires.
                    RaiseEvent MaxRowsChanged(Me, iOldValue, lValue)

                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    '/////////////////////////////////////////////////////////////////////////////////////////////////

    Public Property MaxCols() As Int32
        Get
            Try

                ' Unlike MaxRows, there is no Nothing check here, so a missing sheet surfaces as
                ' the caught exception and returns -1 rather than 0.
                Return ActiveSheet.Columns.Count

            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(lValue As Int32)
            Try
                If Not IsNothing(ActiveSheet) Then

                    Dim iOldValue As Long = ActiveSheet.Columns.Count

                    ActiveSheet.Columns.Count = lValue

                    ' As with MaxRows, the event follows a successful resize and fires even when
                    ' the count does not change.
                    RaiseEvent MaxColsChanged(Me, iOldValue, lValue)

                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    '/////////////////////////////////////////////////////////////////////////////////////////////////

    Public Property Col() As Int32
        Get
            Try
                ' The getter reports the same value as ActiveCol and returns -1 when there is no
                ' sheet. The field keeps the zero-based index, as the setter stores it.
                _column = ActiveSheet.ActiveColumnIndex

                Return _column + 1
            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(lValue As Int32)
            Try
                ' _column is stored zero-based even when there is no sheet, so the field can
                ' differ from the sheet until the next read of Col refreshes it.
                _column = lValue - 1

                If Not IsNothing(ActiveSheet) Then ActiveSheet.ActiveColumnIndex = _column

            Catch ex As Exception
            End Try
        End Set
    End Property

    '/////////////////////////////////////////////////////////////////////////////////////////////////

    Public Property Row() As Int32
        Get
            Try
                ' Each read copies the sheet's active row index into _focusRow. With no sheet the
                ' access throws first, so _focusRow keeps its earlier value and the getter returns
                ' -1.
                _focusRow = ActiveSheet.ActiveRowIndex
                Return _focusRow + 1
            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(lValue As Int32)
            Try
                _focusRow = lValue - 1 '-1 because active sheet start from 0
                ' The sheet's active row moves only when a sheet exists, but _focusRow is updated
                ' either way.
                If Not IsNothing(ActiveSheet) Then ActiveSheet.ActiveRowIndex = _focusRow
            Catch ex As Exception
            End Try
        End Set
    End Property


#End Region

End Class
