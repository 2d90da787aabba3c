' Extends the Spread grid control with one-based cell and header access, text searches over a
' column or the whole grid, row and column colouring, conditional formats and font-style helpers.
' Public row and column numbers are one-based. _CheckRow and _CheckCol turn them into the sheet's
' zero-based indices and map 0 and negatives to the first row or column, while CellAutoSize and
' the search loops use the indices they are handed as they are. The search functions share
' Search_FoundAtCol, Search_FoundAtRow and Search_Value, so CercaInColonna or CercaInGriglia must
' run first to seed the state that their _Next and _Previous partners continue from. Most members
' wrap their work in Try blocks that discard exceptions, so a failed call returns a default or
' changes nothing instead of throwing.
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports System.Drawing.Printing
Imports System.Runtime.InteropServices
Imports System.Drawing

Partial Public Class milaBex
    Inherits FarPoint.Win.Spread.FpSpread
    Implements ICellType

#Region "CheckRow/CheckCol"

    ''' <summary>
    ''' Converts a one-based row number to the sheet's zero-based index and clamps anything not
    ''' positive to the first row: 5 gives 4, 1 gives 0, and 0 or -3 also give 0, so no negative row
    ''' index reaches the sheet through this helper.
    ''' </summary>
    Private Function _CheckRow(irow As Integer) As Integer
        If irow > 0 Then Return irow - 1
        Return 0
    End Function
    ''' <summary>
    ''' Same conversion for columns: 3 gives 2, while 1, 0 and any negative all give 0, so column
    ''' numbers 0 and 1 reach the same sheet column.
    ''' </summary>
    Private Function _CheckCol(icol As Integer) As Integer
        If icol > 0 Then Return icol - 1
        Return 0
    End Function

#End Region
#Region "Properties, Events, ..."

#End Region

#Region "Rows and Cols"

    ''' <summary>
    ''' Writes text at a one-based column and row; the sheet call needs them converted to zero-based
    ''' and passed in row-then-column order.
    ''' </summary>
    Public Sub SetText(icol As Integer, irow As Integer, value As String)
        Dim iIrow As Integer = _CheckRow(irow)
        Dim iIcol As Integer = _CheckCol(icol)
        ' Both events carry the caller's one-based indices and fire on every call, even when the
        ' cell is out of range and nothing is written, or when the write throws.
        RaiseEvent SetValueBeforeChange(Me, icol, irow)
        Try
            ' Out-of-range indices are skipped silently: with 10 rows, irow 11 gives index 10,
            ' which fails RowCount > 10, and the sheet is left as it was.
            If Not IsNothing(ActiveSheet) AndAlso
                ActiveSheet.RowCount > iIrow AndAlso
                ActiveSheet.ColumnCount > iIcol Then
                ActiveSheet.SetText(iIrow, iIcol, value)
                ' CellAutoSize receives the zero-based indices, not the caller's one-based ones,
                ' because it addresses ActiveSheet.Cells directly.
                CellAutoSize(iIcol, iIrow)
            End If
        Catch ex As Exception
        End Try
        RaiseEvent SetValueAfterChange(Me, icol, irow)
    End Sub

    ''' <summary>
    ''' Grows the row and/or column holding one cell so its text fits, using zero-based sheet
    ''' indices; the _Row_AutoSizeHeight and _Column_AutoSizeWidth flags choose which dimension is
    ''' adjusted, and with both off nothing happens.
    ''' </summary>
    Public Sub CellAutoSize(icol As Integer, irow As Integer)
        Try
            If _Row_AutoSizeHeight Or _Column_AutoSizeWidth Then
                ' Only text longer than 10 characters triggers resizing; shorter or empty text
                ' leaves both sizes untouched.
                If Not String.IsNullOrEmpty(ActiveSheet.Cells(irow, icol).Text) AndAlso ActiveSheet.Cells(irow, icol).Text.Length > 10 Then
                    Dim rowToSize As FarPoint.Win.Spread.Row = ActiveSheet.Rows(irow)
                    Dim colToSize As FarPoint.Win.Spread.Column = ActiveSheet.Columns(icol)
                    If _Row_AutoSizeHeight Then
                        Dim size As Single = rowToSize.GetPreferredHeight()
                        ' Sizes only grow here: with height 20 and a preferred height of 30 the
                        ' row becomes 30, but a preferred height of 15 keeps it at 20, so shorter
                        ' content never shrinks a row.
                        If size > rowToSize.Height Then
                            rowToSize.Height = size
                        End If
                    End If
                    ' Width follows the same grow-only rule, comparing the column's preferred
                    ' width with its current width.
                    If _Column_AutoSizeWidth Then
                        Dim size As Single = colToSize.GetPreferredWidth()
                        If size > colToSize.Width Then
                            colToSize.Width = size
                        End If
                    End If
                End If
            End If
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' Reads a column header label by one-based column number; a Nothing label, or any exception in
    ''' the lookup, yields an empty string, so callers never receive Nothing.
    ''' </summary>
    Public Function ColHeader_GetText(icol As Integer) As String
        Dim iReturn As String = ""
        Try
            Dim iIcol As Integer = _CheckCol(icol)
            iReturn = ActiveSheet.ColumnHeader.Columns(iIcol).Label
            If IsNothing(iReturn) Then iReturn = ""
        Catch ex As Exception
        End Try
        Return iReturn
    End Function

    ''' <summary>
    ''' Sets a column header label by one-based number; 0 and 1 both target the first column, and a
    ''' failed assignment is discarded.
    ''' </summary>
    Public Sub ColHeader_SetText(icol As Integer, value As String)
        Dim iIcol As Integer = _CheckCol(icol)
        Try
            ActiveSheet.ColumnHeader.Columns(iIcol).Label = value
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Removes the active sheet's rows as one range from index 0 to Count - 1; any exception from
    ''' building or removing the range is discarded, so the caller gets no signal of failure.
    ''' </summary>
    Public Sub RemoveRows()
        Try
            MyBase.ActiveSheet.Rows(0, MyBase.ActiveSheet.Rows.Count - 1).Remove()
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Returns the sheet's NonEmptyRowCount as the library reports it, with none of the one-based
    ''' adjustment applied elsewhere in this file.
    ''' </summary>
    Public Function DataRowCnt() As Integer
        Return MyBase.ActiveSheet.NonEmptyRowCount
    End Function

    ''' <summary>
    ''' Proprieta testo di una cella
    ''' </summary>
    ''' <param name="iCol">indice colonna (>0)</param>
    ''' <param name="iRow">indice riga (>0)</param>
    ''' <value>Valore da scrivere nella cella</value>
    Public Property CellText(ByVal iCol As Integer, ByVal iRow As Integer) As String
        Get
            ' The getter only subtracts one and does no range or null check, unlike SetText, so an
            ' iCol or iRow of 0 passes -1 to the sheet.
            Return MyBase.ActiveSheet.GetText(iRow - 1, iCol - 1)
        End Get
        Set(ByVal value As String)
            ' The range is checked before any event is raised, so an out-of-range write fires
            ' neither event, unlike SetText where both events always fire; this setter also never
            ' calls CellAutoSize.
            If Not IsNothing(ActiveSheet) AndAlso ActiveSheet.RowCount > iRow - 1 AndAlso ActiveSheet.ColumnCount > iCol - 1 Then
                RaiseEvent SetValueBeforeChange(Me, iCol, iRow)
                Try
                    MyBase.ActiveSheet.SetText(iRow - 1, iCol - 1, value)
                Catch ex As Exception
                    ' If the write throws, the cell is cleared to an empty string instead of
                    ' keeping its old text, and the after event still fires.
                    MyBase.ActiveSheet.SetText(iRow - 1, iCol - 1, "")
                End Try
                RaiseEvent SetValueAfterChange(Me, iCol, iRow)
            End If
        End Set
    End Property

    ''' <summary>
    ''' Cursore su una cella
    ''' </summary>
    ''' <param name="iCol">indice colonna (>0)</param>
    ''' <param name="iRow">indice riga (>0)</param>
    Public Sub GoToCell(iCol As Integer, iRow As Integer)
        Dim dCol As Integer = 0
        Dim dRow As Integer = 0
        Try
            ' dCol and dRow are captured from ActiveCol and ActiveRow before the sheet's active
            ' indices are changed, and _CellColor receives these earlier values alongside the new
            ' one-based target.
            dCol = ActiveCol
            dRow = ActiveRow
            ' iCol and iRow are one-based, as SetText takes them.
            MyBase.ActiveSheet.ActiveColumnIndex = iCol - 1
            ' Unlike SetText there is no clamping, so 0 becomes -1; if setting an index throws,
            ' _CellColor and Action are skipped.
            MyBase.ActiveSheet.ActiveRowIndex = iRow - 1
            _CellColor(dCol, dRow, iCol, iRow)
            ' Action is set last, after the colouring, with the same one-based indices and the
            ' cellGoto constant.
            Action(iCol, iRow) = GridActionConstants.cellGoto
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Scans the single column startColIndex from row 0 through MaxRows and stops at the first cell
    ''' whose text contains the trimmed Value, then records the hit for CercaInColonna_Next and
    ''' CercaInColonna_Previous. Only the search value is trimmed, not the cell text, and the match
    ''' is a substring test, so " ab " matches a cell holding "cab".
    ''' </summary>
    Public Function CercaInColonna(Value As String, caseSensitive As Boolean, startRowIndex As Int32, startColIndex As Int32, Optional ByVal gotoFoundValue As Boolean = False) As Boolean
        Dim rowIndex As Integer, colIndex As Integer, i As Integer
        Dim trovato As Boolean = False
        ' If Value is Nothing, the first Trim throws inside the loop, the Catch skips the result
        ' block, and False is returned with every Search_ field unchanged.
        Try
            ' An empty or all-space Value trims to "", which String.Contains always accepts, so
            ' the first row scanned, row 0, is reported as the hit.
            For i = 0 To MaxRows
                If caseSensitive Then
                    If GetText(startColIndex, i).ToString.Contains(Value.Trim()) Then
                        colIndex = startColIndex
                        rowIndex = i
                        trovato = True : Exit For
                    End If
                Else
                    ' Case-insensitive mode lowercases both sides with the current culture before
                    ' the substring test; case-sensitive mode uses the ordinal String.Contains on
                    ' the raw text.
                    If GetText(startColIndex, i).ToString.ToLower.Contains(Value.ToLower.Trim()) Then
                        colIndex = startColIndex
                        rowIndex = i
                        trovato = True : Exit For
                    End If
                End If
            Next
            If trovato Then
                Search_FoundAtCol = colIndex
                Search_FoundAtRow = rowIndex
                ' Search_Value is written only on a hit, so a miss keeps the value stored by the
                ' last successful search.
                Search_Value = Value
                If Search_FoundAtCol >= 0 Then
                    If gotoFoundValue Then GoToCell(Search_FoundAtCol, Search_FoundAtRow)
                End If
            Else
                ' A miss sets both positions to -1; a following CercaInColonna_Previous then loops
                ' from -2 down to 0, runs no iterations and returns False.
                Search_FoundAtCol = -1
                Search_FoundAtRow = -1
            End If
        Catch ex As Exception
        End Try
        Return trovato
    End Function

    ''' <summary>
    ''' Continues a column search below the last hit, in Search_FoundAtCol, using the stored
    ''' Search_Value; the case option may differ from the one used to seed the search. The scan
    ''' stops at MaxRows and does not wrap back to the top.
    ''' </summary>
    Public Function CercaInColonna_Next(caseSensitive As Boolean, Optional ByVal gotoFoundValue As Boolean = False) As Boolean
        Dim rowIndex As Integer, colIndex As Integer, i As Integer
        Dim trovato As Boolean = False

        ' A stored row of 0 is raised to 1 and kept, so after a hit at row 0 the scan resumes at
        ' row 2; a hit at row 5 resumes at row 6.
        If Search_FoundAtRow = 0 Then
            Search_FoundAtRow = 1
        End If

        Try
            For i = Search_FoundAtRow + 1 To MaxRows
                If caseSensitive Then
                    If GetText(Search_FoundAtCol, i).ToString.Contains(Search_Value.Trim()) Then
                        colIndex = Search_FoundAtCol
                        rowIndex = i
                        trovato = True : Exit For
                    End If
                Else
                    If GetText(Search_FoundAtCol, i).ToString.ToLower.Contains(Search_Value.ToLower.Trim()) Then
                        colIndex = Search_FoundAtCol
                        rowIndex = i
                        trovato = True : Exit For
                    End If
                End If
            Next
            ' A miss leaves both positions at the last hit, apart from the 0-to-1 raise above, so
            ' repeated calls past the last match keep returning False until a new search is
            ' seeded.
            If trovato Then
                Search_FoundAtCol = colIndex
                Search_FoundAtRow = rowIndex
                ' Column 0 moves the cursor too, as in CercaInColonna.
                If Search_FoundAtCol >= 0 Then
                    If gotoFoundValue Then GoToCell(Search_FoundAtCol, Search_FoundAtRow)
                End If
            End If
        Catch ex As Exception
        End Try
        Return trovato
    End Function

    ''' <summary>
    ''' Steps upward in Search_FoundAtCol from the row above the last hit to row 0 and stops at the
    ''' first match, which is the nearest one above. A hit at row 5 scans rows 4, 3, 2, 1, 0 in that
    ''' order. Unlike the _Next variant a stored row of 0 is not raised, so the loop runs from -1 to
    ''' 0 with Step -1, executes no iterations and returns False.
    ''' </summary>
    Public Function CercaInColonna_Previous(caseSensitive As Boolean, Optional ByVal gotoFoundValue As Boolean = False) As Boolean
        Dim rowIndex As Integer, colIndex As Integer, i As Integer
        Dim trovato As Boolean = False
        Try
            For i = Search_FoundAtRow - 1 To 0 Step -1
                If caseSensitive Then
                    If GetText(Search_FoundAtCol, i).ToString.Contains(Search_Value.Trim()) Then
                        colIndex = Search_FoundAtCol
                        rowIndex = i
                        trovato = True : Exit For
                    End If
                Else
                    If GetText(Search_FoundAtCol, i).ToString.ToLower.Contains(Search_Value.ToLower.Trim()) Then
                        colIndex = Search_FoundAtCol
                        rowIndex = i
                        trovato = True : Exit For
                    End If
                End If
            Next
            ' A miss keeps the fields at the last hit, so _Previous and _Next can be alternated
            ' from the same position.
            If trovato Then
                Search_FoundAtCol = colIndex
                Search_FoundAtRow = rowIndex
                If Search_FoundAtCol >= 0 Then
                    If gotoFoundValue Then GoToCell(Search_FoundAtCol, Search_FoundAtRow)
                End If
            End If
        Catch ex As Exception
        End Try
        Return trovato
    End Function

    ''' <summary>
    ''' Scans the grid column by column from startColIndex through MaxCols, each column top to
    ''' bottom, so a match in column 2, row 90 wins over one in column 3, row 1. It seeds the shared
    ''' state like CercaInColonna: a hit stores column, row and Value, and a miss sets both
    ''' positions to -1.
    ''' </summary>
    Public Function CercaInGriglia(Value As String, caseSensitive As Boolean, startRowIndex As Int32, startColIndex As Int32, Optional ByVal gotoFoundValue As Boolean = False) As Boolean
        Dim rowIndex As Integer, colIndex As Integer, i As Integer, j As Integer
        Dim trovato As Boolean = False

        ' Both outcomes of the result block below assign Search_FoundAtRow, so this raise persists
        ' only when an exception ends the scan.
        If Search_FoundAtRow = 0 Then
            Search_FoundAtRow = 1
        End If

        Try
            For j = startColIndex To MaxCols
                ' The first column starts at startRowIndex + 1, and the row at startRowIndex itself
                ' is not examined; every later column starts at row 1. Search_FoundAtRow, set above,
                ' does not affect this loop.
                For i = startRowIndex + 1 To MaxRows
                    If caseSensitive Then
                        If GetText(j, i).ToString.Contains(Value.Trim()) Then
                            colIndex = j
                            rowIndex = i
                            trovato = True : Exit For
                        End If
                    Else
                        If GetText(j, i).ToString.ToLower.Contains(Value.ToLower.Trim()) Then
                            colIndex = j
                            rowIndex = i
                            trovato = True : Exit For
                        End If
                    End If
                Next
                ' The inner Exit For leaves only the row loop, so this check is what ends the
                ' column loop on a hit; startRowIndex is ByVal, so resetting it changes only this
                ' call's copy.
                If trovato Then Exit For Else startRowIndex = 0
            Next
            If trovato Then
                Search_FoundAtCol = colIndex
                Search_FoundAtRow = rowIndex
                Search_Value = Value
                If Search_FoundAtCol >= 0 Then
                    If gotoFoundValue Then GoToCell(Search_FoundAtCol, Search_FoundAtRow)
                End If
            Else
                Search_FoundAtCol = -1
                Search_FoundAtRow = -1
            End If
        Catch ex As Exception
        End Try
        Return trovato
    End Function

    ''' <summary>
    ''' Resumes the grid search after the last hit with the stored Search_Value, moving down the
    ''' hit's column and then on through later columns up to MaxCols, without wrapping back to the
    ''' first column.
    ''' </summary>
    Public Function CercaInGriglia_Next(caseSensitive As Boolean, Optional ByVal gotoFoundValue As Boolean = False) As Boolean
        Dim rowIndex As Integer, colIndex As Integer, i As Integer, j As Integer
        Dim trovato As Boolean = False

        If Search_FoundAtRow = 0 Then
            Search_FoundAtRow = 1
        End If

        ' A stored column of 0 is raised to 1 and kept, so a hit at column 0, row 5 resumes at
        ' column 1, row 6 rather than in column 0.
        If Search_FoundAtCol = 0 Then
            Search_FoundAtCol = 1
        End If
        ' The start row is a local copy, so the reset further down changes only the loop, and
        ' Search_FoundAtRow keeps the last hit when nothing more is found.
        Dim startRow As Integer = Search_FoundAtRow

        Try
            For j = Search_FoundAtCol To MaxCols
                For i = startRow + 1 To MaxRows
                    If caseSensitive Then
                        If GetText(j, i).ToString.Contains(Search_Value.Trim()) Then
                            colIndex = j
                            rowIndex = i
                            trovato = True : Exit For
                        End If
                    Else
                        If GetText(j, i).ToString.ToLower.Contains(Search_Value.ToLower.Trim()) Then
                            colIndex = j
                            rowIndex = i
                            trovato = True : Exit For
                        End If
                    End If
                Next
                ' Resetting the start row to 0 makes every later column start at row 1. After a hit
                ' at column 3, row 7, the scan covers column 3 rows 8 to MaxRows, then column 4 rows
                ' 1 to MaxRows, so row 0 of later columns is not examined. A miss leaves the Search_
                ' fields at the last hit.
                If trovato Then Exit For Else startRow = 0
            Next
            If trovato Then
                Search_FoundAtCol = colIndex
                Search_FoundAtRow = rowIndex
                If Search_FoundAtCol >= 0 Then
                    If gotoFoundValue Then GoToCell(Search_FoundAtCol, Search_FoundAtRow)
                End If
            End If
        Catch ex As Exception
        End Try
        Return trovato
    End Function

    ''' <summary>
    ''' Walks the grid backwards from the last hit: up its column, then through each earlier column
    ''' down to column 0, each from the bottom. No 0-to-1 raise happens here, so after a miss has
    ''' set both positions to -1 the column loop from -1 down to 0 runs no iterations and the call
    ''' returns False.
    ''' </summary>
    Public Function CercaInGriglia_Previous(caseSensitive As Boolean, Optional ByVal gotoFoundValue As Boolean = False) As Boolean
        Dim rowIndex As Integer, colIndex As Integer, i As Integer, j As Integer
        Dim trovato As Boolean = False
        ' A local copy again, so resetting it to MaxRows + 1 for later columns leaves
        ' Search_FoundAtRow at the last hit when nothing is found.
        Dim startRow As Integer = Search_FoundAtRow
        Try
            For j = Search_FoundAtCol To 0 Step -1
                For i = startRow - 1 To 0 Step -1
                    If caseSensitive Then
                        If GetText(j, i).ToString.Contains(Search_Value.Trim()) Then
                            colIndex = j
                            rowIndex = i
                            trovato = True : Exit For
                        End If
                    Else
                        If GetText(j, i).ToString.ToLower.Contains(Search_Value.ToLower.Trim()) Then
                            colIndex = j
                            rowIndex = i
                            trovato = True : Exit For
                        End If
                    End If
                Next
                ' After the first column the inner loop starts at MaxRows. A hit at column 3, row 7
                ' scans column 3 rows 6 down to 0, then column 2 rows MaxRows down to 0. A miss
                ' leaves the Search_ fields at the last hit.
                If trovato Then Exit For Else startRow = MaxRows + 1
            Next
            If trovato Then
                Search_FoundAtCol = colIndex
                Search_FoundAtRow = rowIndex
                If Search_FoundAtCol >= 0 Then
                    If gotoFoundValue Then GoToCell(Search_FoundAtCol, Search_FoundAtRow)
                End If
            End If
        Catch ex As Exception
        End Try
        Return trovato
    End Function

#End Region
#Region "ROwColor/ColLColor"
    ''' <summary>
    ''' Colours a row through _Row_Color with the caller's own index, then raises RowColorChanged
    ''' with the sheet Row picked by _CheckRow and the original number; an exception from _Row_Color
    ''' skips the event.
    ''' </summary>
    Public Sub rowColor(iRow As Int32, iBackColor As Color, iForeColor As Color)
        Try
            _Row_Color(iRow, iBackColor, iForeColor)
            RaiseEvent RowColorChanged(Me, ActiveSheet.Rows(_CheckRow(iRow)), iRow)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Column counterpart: _Col_Color runs first, and ColumnColorChanged fires only if it returns
    ''' normally, carrying the Column at the clamped zero-based index and the original iCol.
    ''' </summary>
    Public Sub colColor(iCol As Int32, iBackColor As Color, iForeColor As Color)
        Try
            _Col_Color(iCol, iBackColor, iForeColor)
            RaiseEvent ColumnColorChanged(Me, ActiveSheet.Columns(_CheckCol(iCol)), iCol)
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Adds a conditional format through the sheet whose style sets only back and fore colours,
    ''' applied when the cell value meets iCondition against iFirstValue and iLastValue.
    ''' </summary>
    Public Sub SetConditionalFormat(iRow As Int32, iCol As Int32, iCondition As ComparisonOperator, iFirstValue As String, iLastValue As String, iStyleBackColor As Color, iStyleForeColor As Color)
        Dim iRowIndex As Integer
        Dim iColIndex As Integer
        ' Negative numbers are passed on as -1 instead of being clamped: iRow -5 gives -1, while 0
        ' and 1 both give 0 and 3 gives 2.
        If iRow < 0 Then iRowIndex = -1 Else iRowIndex = _CheckRow(iRow)
        If iCol < 0 Then iColIndex = -1 Else iColIndex = _CheckCol(iCol)
        ' A new NamedStyle is built for each call and handed to the sheet; any failure while
        ' setting it up or applying it is discarded.
        Dim style As NamedStyle = New NamedStyle
        Try
            style.BackColor = iStyleBackColor
            style.ForeColor = iStyleForeColor
            ActiveSheet.SetConditionalFormat(iRowIndex, iColIndex, style, iCondition, iFirstValue, iLastValue)
        Catch ex As Exception
        End Try

    End Sub
#End Region
#Region "Griglia: font"

    ''' <summary>
    ''' Computes a FontStyle that sets or clears one flag, chosen by Proprietà, while keeping the
    ''' other three flags from defFont. Each branch starts from the requested flag, or from Regular,
    ''' which is zero and adds nothing, and its seven If blocks cover every non-empty combination of
    ''' the other three flags, each adding exactly those set on defFont; the flag being changed is
    ''' never copied from the font. For a bold, underlined font, ("italic", True) gives Bold Or
    ''' Underline Or Italic and ("bold", False) gives Underline.
    ''' </summary>
    Private Function _FontSet(defFont As Font, Proprietà As String, Value As Boolean) As FontStyle
        Dim iReturn As FontStyle
        ' A missing font falls back to a new 10-point Century Gothic with no style flags, so the
        ' result is then just the requested flag or Regular.
        If defFont Is Nothing Then defFont = New Font("Century Gothic", 10)
        Try
            ' The name is compared in lower case, so "Bold" and "BOLD" both match; an unrecognised
            ' name matches no case and yields Regular, and a Nothing name throws on ToLower, which
            ' is caught with the same Regular result.
            Select Case Proprietà.ToLower
                Case "bold"
                    If Value Then
                        iReturn = iReturn Or Drawing.FontStyle.Bold
                        ' The conditions within a branch are mutually exclusive, so at most one
                        ' block adds flags; when italic, underline and strikeout are all off, none
                        ' does and only Bold is returned.
                        If defFont.Italic And defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Bold
                        End If
                        If defFont.Italic And Not defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Bold
                        End If
                        If Not defFont.Italic And defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Bold
                        End If
                        If defFont.Italic And defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Bold
                        End If
                        If defFont.Italic And Not defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Bold
                        End If
                        If Not defFont.Italic And defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Bold
                        End If
                        If Not defFont.Italic And Not defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Bold
                        End If
                    Else
                        ' Clearing ORs in Regular, which is zero, so the result is only what the
                        ' blocks below copy from defFont; a font with only bold set returns
                        ' Regular here.
                        iReturn = iReturn Or Drawing.FontStyle.Regular
                        If defFont.Italic And defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout
                        End If
                        If defFont.Italic And Not defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Strikeout
                        End If
                        If Not defFont.Italic And defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout
                        End If
                        If defFont.Italic And defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline
                        End If
                        If defFont.Italic And Not defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic
                        End If
                        If Not defFont.Italic And defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Underline
                        End If
                        If Not defFont.Italic And Not defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Strikeout
                        End If
                    End If
                ' Same pattern for italic: this branch never reads defFont.Italic, so an italic
                ' font with ("italic", False) loses the flag and an upright one with True gains
                ' it.
                Case "italic"
                    If Value Then
                        iReturn = iReturn Or Drawing.FontStyle.Italic
                        If defFont.Bold And defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Italic
                        End If
                        If defFont.Bold And Not defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Italic
                        End If
                        If Not defFont.Bold And defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Italic
                        End If
                        If defFont.Bold And defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Italic
                        End If
                        If defFont.Bold And Not defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic
                        End If
                        If Not defFont.Bold And defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Italic
                        End If
                        If Not defFont.Bold And Not defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Italic
                        End If
                    Else
                        iReturn = iReturn Or Drawing.FontStyle.Regular
                        If defFont.Bold And defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout
                        End If
                        If defFont.Bold And Not defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Strikeout
                        End If
                        If Not defFont.Bold And defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout
                        End If
                        If defFont.Bold And defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Underline
                        End If
                        If defFont.Bold And Not defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold
                        End If
                        If Not defFont.Bold And defFont.Underline And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Underline
                        End If
                        If Not defFont.Bold And Not defFont.Underline And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Strikeout
                        End If
                    End If
                ' Underline branch, keeping bold, italic and strikeout from defFont: a bold,
                ' struck-out font with ("underline", True) gives Bold Or Strikeout Or Underline.
                Case "underline"
                    If Value Then
                        iReturn = iReturn Or Drawing.FontStyle.Underline
                        If defFont.Bold And defFont.Italic And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Underline
                        End If
                        If defFont.Bold And Not defFont.Italic And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Underline
                        End If
                        If Not defFont.Bold And defFont.Italic And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Underline
                        End If
                        If defFont.Bold And defFont.Italic And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline
                        End If
                        If defFont.Bold And Not defFont.Italic And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Underline
                        End If
                        If Not defFont.Bold And defFont.Italic And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline
                        End If
                        If Not defFont.Bold And Not defFont.Italic And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Strikeout Or Drawing.FontStyle.Underline
                        End If
                    Else
                        iReturn = iReturn Or Drawing.FontStyle.Regular
                        If defFont.Bold And defFont.Italic And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Strikeout
                        End If
                        If defFont.Bold And Not defFont.Italic And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Strikeout
                        End If
                        If Not defFont.Bold And defFont.Italic And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Strikeout
                        End If
                        If defFont.Bold And defFont.Italic And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic
                        End If
                        If defFont.Bold And Not defFont.Italic And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold
                        End If
                        If Not defFont.Bold And defFont.Italic And Not defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic
                        End If
                        If Not defFont.Bold And Not defFont.Italic And defFont.Strikeout Then
                            iReturn = iReturn Or Drawing.FontStyle.Strikeout
                        End If
                    End If
                ' Strikeout branch, keeping bold, italic and underline: an italic, underlined font
                ' with ("strikeout", False) gives Italic Or Underline.
                Case "strikeout"
                    If Value Then
                        iReturn = iReturn Or Drawing.FontStyle.Strikeout
                        If defFont.Bold And defFont.Italic And defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout
                        End If
                        If defFont.Bold And Not defFont.Italic And defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout
                        End If
                        If Not defFont.Bold And defFont.Italic And defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout
                        End If
                        If defFont.Bold And defFont.Italic And Not defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Strikeout
                        End If
                        If defFont.Bold And Not defFont.Italic And Not defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Strikeout
                        End If
                        If Not defFont.Bold And defFont.Italic And Not defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Strikeout
                        End If
                        If Not defFont.Bold And Not defFont.Italic And defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Underline Or Drawing.FontStyle.Strikeout
                        End If
                    Else
                        iReturn = iReturn Or Drawing.FontStyle.Regular
                        If defFont.Bold And defFont.Italic And defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline
                        End If
                        If defFont.Bold And Not defFont.Italic And defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Underline
                        End If
                        If Not defFont.Bold And defFont.Italic And defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic Or Drawing.FontStyle.Underline
                        End If
                        If defFont.Bold And defFont.Italic And Not defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold Or Drawing.FontStyle.Italic
                        End If
                        If defFont.Bold And Not defFont.Italic And Not defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Bold
                        End If
                        If Not defFont.Bold And defFont.Italic And Not defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Italic
                        End If
                        If Not defFont.Bold And Not defFont.Italic And defFont.Underline Then
                            iReturn = iReturn Or Drawing.FontStyle.Underline
                        End If
                    End If
            End Select
        Catch ex As Exception
        End Try
        ' An exception returns whatever flags were accumulated before it; if nothing was added the
        ' value is zero, which is Regular.
        Return iReturn
    End Function

    ''' <summary>
    ''' Rebuilds the style from the Italic, Underline, Bold and Strikeout flags of defFont. A missing
    ''' font gives Regular.
    ''' </summary>
    Private Function _FontStyleGet(defFont As Font) As FontStyle
        Dim iReturn As FontStyle
        Try
            If defFont Is Nothing Then defFont = New Font("Century Gothic", 10)
            ' Regular is zero, so OR-ing it in leaves iReturn at zero until the checks below add
            ' the font's own flags; a bold italic font returns Bold Or Italic.
            iReturn = iReturn Or Drawing.FontStyle.Regular
            If defFont.Italic Then iReturn = iReturn Or Drawing.FontStyle.Italic
            If defFont.Underline Then iReturn = iReturn Or Drawing.FontStyle.Underline
            If defFont.Bold Then iReturn = iReturn Or Drawing.FontStyle.Bold
            If defFont.Strikeout Then iReturn = iReturn Or Drawing.FontStyle.Strikeout
        Catch ex As Exception
        End Try
        Return iReturn
    End Function

#End Region

End Class
