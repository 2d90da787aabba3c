' Adds helper routines and cell-format properties to the milaBex spreadsheet control. The helpers
' cover cell highlighting, clipboard copy, cut and paste, registry reads and writes, and row and
' column colouring. Highlighting relies on shared state: _bColor records whether colours have been
' saved, and _BackColor and _ForeColor hold the original colours of the one highlighted cell, so
' _CellColor and _CellColorDisable must work on the same cell history. The format properties read
' or change the decimal places, separator and show-separator settings of number and currency cell
' types. Each property without indexes forwards to its indexed twin using ActiveCol and ActiveRow,
' and the indexed forms shift those 1-based positions down by one. Nearly every member swallows
' exceptions, so a failure returns 0, "" or False, or leaves the sheet unchanged.
Imports Microsoft.Win32
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports FarPoint.Win.Spread.Model

Partial Public Class milaBex
  Inherits FarPoint.Win.Spread.FpSpread
  Implements FarPoint.Win.Spread.CellType.ICellType

  '---Variabili-------------------------------------------------------------------
  '_BackColor = default backColor
  '_ForeColor = default foreColor
  '_bColor = boolean color
  '_Col2 = end grid cell
  '_Row2 = end grid cell
  '_cell_Highlight = boolean highlight cell

  '---------------------------------------------------------------------------------------------------------------------------

  '---------------------------------------------------------------------------------------------------------------------------
  Private Sub _CellColor(ByVal icol As Integer, ByVal irow As Integer, ByVal inewcol As Integer, ByVal inewrow As Integer)

    ' Moves the yellow-on-black highlight from the old cell (icol, irow) to the new cell (inewcol,
    ' inewrow), putting back the old cell's saved colours. Note that the column comes before the
    ' row in each pair.
    Try
      ' Both positions go through _CheckRow and _CheckCol before they are used as
      ' ActiveSheet.Cells indexes, so callers pass the same kind of position they pass to the
      ' other helpers.
      Dim xRow As Integer = _CheckRow(irow)
      Dim xCol As Integer = _CheckCol(icol)

      Dim xnewRow As Integer = _CheckRow(inewrow)
      Dim xnewCol As Integer = _CheckCol(inewcol)

      ' When highlighting is off, no colours are touched and no saved state changes.
      If _cell_Highlight = True Then
        ' On the first call the old cell is not restored, because no colours have been saved yet;
        ' the new cell's colours are saved before it is painted.
        If Not _bColor Then
          _BackColor = Me.ActiveSheet.Cells(xnewRow, xnewCol).BackColor
          _ForeColor = Me.ActiveSheet.Cells(xnewRow, xnewCol).ForeColor
          Me.ActiveSheet.Cells(xnewRow, xnewCol).BackColor = Color.Yellow
          Me.ActiveSheet.Cells(xnewRow, xnewCol).ForeColor = Color.Black
          ' From now on every call takes the restore path, so the saved colours must always belong
          ' to the cell painted last.
          _bColor = True
        Else

          ' Restoring the old cell before reading the new one matters when both are the same cell:
          ' the original colours are put back first and then read again, instead of the yellow
          ' being saved as the cell's own colour.
          Me.ActiveSheet.Cells(xRow, xCol).BackColor = _BackColor
          Me.ActiveSheet.Cells(xRow, xCol).ForeColor = _ForeColor
          _BackColor = Me.ActiveSheet.Cells(xnewRow, xnewCol).BackColor
          _ForeColor = Me.ActiveSheet.Cells(xnewRow, xnewCol).ForeColor
          Me.ActiveSheet.Cells(xnewRow, xnewCol).BackColor = Color.Yellow
          Me.ActiveSheet.Cells(xnewRow, xnewCol).ForeColor = Color.Black
        End If
      End If
    Catch ex As Exception

    End Try

  End Sub
  '---------------------------------------------------------------------------------------------------------------------------
  Private Sub _CellColorDisable(ByVal icol As Integer, ByVal irow As Integer)

    ' Removes the highlight from one cell without painting another. It uses the same saved colours
    ' and flag as _CellColor.
    Try

      Dim xRow As Integer = _CheckRow(irow)
      Dim xCol As Integer = _CheckCol(icol)

      If _cell_Highlight = True Then
        ' If nothing has been saved yet, the cell's current colours are only recorded, so a later
        ' _CellColor call has something to restore.
        If Not _bColor Then
          _BackColor = Me.ActiveSheet.Cells(xRow, xCol).BackColor
          _ForeColor = Me.ActiveSheet.Cells(xRow, xCol).ForeColor
          _bColor = True
        Else
          ' _bColor stays True after the restore, so the next _CellColor call writes these same
          ' saved colours onto its old cell before it highlights the new one.
          Me.ActiveSheet.Cells(xRow, xCol).BackColor = _BackColor
          Me.ActiveSheet.Cells(xRow, xCol).ForeColor = _ForeColor
        End If
      End If
    Catch ex As Exception

    End Try

  End Sub

  '---------------------------------------------------------------------------------------------------------------------------
  Private Function _CellSelection(ByVal icol As Integer, ByVal irow As Integer, ByVal icol2 As Integer, ByVal irow2 As Integer) As FarPoint.Win.Spread.Model.CellRange

    ' The constructor takes the row first, while this method's parameters take the column first.
    ' If the constructor throws, the function ends without a Return and gives Nothing.
    Try
      Return New CellRange(irow, icol, irow2, icol2)
    Catch ex As Exception

    End Try

  End Function
  '---------------------------------------------------------------------------------------------------------------------------
  Private Function _CellSelection(ByVal icol As Integer, ByVal irow As Integer) As FarPoint.Win.Spread.Cell

    ' Turns 1-based positions into the sheet's 0-based indexes; for example, (1, 1) returns
    ' Cells(0, 0).
    Return Me.ActiveSheet.Cells(irow - 1, icol - 1)

  End Function
  '---------------------------------------------------------------------------------------------------------------------------
  Private Sub _CellCopy()

    ' With no selection, the copy covers the range that starts at the active Col and Row. With one
    ' or more selections, only the first, GetSelection(0), is copied.
    Try
      'ClipboardCopy
      If Me.ActiveSheet.SelectionCount = 0 Then
        Dim xCol As Integer = _CheckCol(Col)
        Dim xRow As Integer = _CheckRow(Row)
        ' _Col2 + 1 and _Row2 + 1 end up in the count positions of CellRange. For example, _Row2 =
        ' 9 gives 10 rows counted from the start row, whatever that start row is.
        Dim xCol2 As Integer = Me._Col2 + 1
        Dim xRow2 As Integer = Me._Row2 + 1
        Me.ActiveSheet.ClipboardCopy(_CellSelection(xCol, xRow, xCol2, xRow2))
      Else
        ' Selezione Verde (con touch CTRL + A e mouse)
        Me.ActiveSheet.ClipboardCopy(Me.ActiveSheet.GetSelection(0))
      End If
    Catch ex As Exception

    End Try

  End Sub
  '---------------------------------------------------------------------------------------------------------------------------
  Private Sub _CellCut()

    ' Copying runs first and outside the Try, so the clipboard already holds the range before it
    ' is cleared, and a copy failure is not caught here.
    _CellCopy()
    Try
      'ClearRange(startRow, startColumn, rowCount, columnCount, clearStyle)
      If Me.ActiveSheet.SelectionCount = 0 Then
        Dim xCol As Integer = _CheckCol(Col)
        Dim xRow As Integer = _CheckRow(Row)
        Dim xCol2 As Integer = Me._Col2 + 1
        Dim xRow2 As Integer = Me._Row2 + 1
        ' The arguments follow the same start and count pattern as _CellCopy, so the cleared area
        ' matches the copied one. Passing True also clears the cells' style, not only their
        ' values.
        Me.ActiveSheet.ClearRange(xRow, xCol, xRow2, xCol2, True)
      Else
        ' Selezione Verde (con touch CTRL + A e mouse)
        Me.ActiveSheet.ClearRange(Me.ActiveSheet.GetSelection(0).Row, Me.ActiveSheet.GetSelection(0).Column, Me.ActiveSheet.GetSelection(0).RowCount, Me.ActiveSheet.GetSelection(0).ColumnCount, True)

      End If
    Catch ex As Exception

    End Try

  End Sub
  '---------------------------------------------------------------------------------------------------------------------------
  Private Sub _CellPaste()

    Try
      ' The start cell is the active Col and Row after _CheckCol and _CheckRow. Pasted lines go
      ' down from that cell in a single column.
      Dim xCol As Integer = _CheckCol(Col)
      Dim xRow As Integer = _CheckRow(Row)

      Dim xCol2 As Integer = Me._Col2 + 1
      Dim xRow2 As Integer = Me._Row2 + 1

      ' When this flag is set, the clipboard text is written row by row with SetText. Otherwise
      ' the control's own paste is used.
      If Me._ClipboardPaste_SplitCR_MultiRow Then
        Dim xtext = Clipboard.GetText()
        If Not String.IsNullOrEmpty(xtext) Then
          ' Splitting on CR and then dropping LF makes CRLF and CR-only text give one row per
          ' line; LF-only text is not split, and its lines join in one cell. A trailing line break
          ' ends the last line and writes no further row.
          Dim strSplit = xtext.Split(vbCr)
          Dim xClip As String
          ' Example: the text "a" CR LF "b" CR LF splits into "a", LF "b" and LF. After LF is
          ' removed these become "a", "b" and "". The empty last part stops the loop, so two rows
          ' are written.
          For i As Integer = 0 To strSplit.Count - 1
            xClip = strSplit(i).Replace(vbLf, "")
            If i > 0 AndAlso i = strSplit.Count - 1 AndAlso xClip.Length = 0 Then Exit For
            ' Row i of the text goes to sheet row xRow + i, and any existing text there is
            ' overwritten.
            Me.ActiveSheet.SetText(xRow + i, xCol, xClip)
            ' The Change event gets positions one higher than the sheet indexes written, so a
            ' handler sees the same 1-based numbering for each pasted row.
            RaiseEvent Change(Me, xCol + 1, xRow + 1 + i)
          Next
          ' The clipboard is emptied after a split paste, so a second paste in this mode finds no
          ' text and writes nothing.
          Clipboard.Clear()
        End If
      Else
        ' The built-in paste uses the control's own handling of the clipboard and the current
        ' selection. No Change events are raised here.
        Me.ActiveSheet.ClipboardPaste()
      End If

    Catch ex As Exception

    End Try

  End Sub
  '---------------------------------------------------------------------------------------------------------------------------
  Private Function _Registry_Leggi(ByVal Campo As String, ByVal userRoot As String, ByVal subKey As String) As String

    ' Returns the named value under userRoot\subKey as text. It returns "" when nothing can be
    ' read.
    Dim xValore As Object
    Dim xRitorno As String = ""

    ' An empty userRoot or subKey is replaced by HKEY_CURRENT_USER or a fixed subkey. The reader
    ' and the writer share these defaults, so calls with empty arguments meet at the same key.
    If userRoot.Length = 0 Then userRoot = "HKEY_CURRENT_USER"
    If subKey.Length = 0 Then subKey = "Software\GARVAREN Informatica srl\garvarenTExtBox"
    Dim registry_key As String = userRoot + "\" + subKey

    Try
      ' Registry.GetValue returns Nothing when the key does not exist and the "" default when the
      ' value name is missing. Either way, the result becomes "".
      xValore = Registry.GetValue(registry_key, Campo, "")
      If Not IsNothing(xValore) Then
        xRitorno = xValore.ToString
      End If
    Catch ex As Exception
    End Try

    Return xRitorno

  End Function
  '---------------------------------------------------------------------------------------------------------------------------
  Private Sub _Registry_Scrivi(ByVal Campo As String, ByVal Valore As String, ByVal userRoot As String, ByVal subKey As String)

    ' Uses the same defaults as _Registry_Leggi, so a value written with empty root and subkey can
    ' be read back the same way.
    If userRoot.Length = 0 Then userRoot = "HKEY_CURRENT_USER"
    If subKey.Length = 0 Then subKey = "Software\GARVAREN Informatica srl\garvarenTExtBox"
    Dim registry_key As String = userRoot + "\" + subKey

    Try
      ' Registry.SetValue creates the key if it is missing. Any failure, such as denied access, is
      ' dropped silently.
      Registry.SetValue(registry_key, Campo, Valore)
    Catch ex As Exception
    End Try

  End Sub
  '********************************************************
  'caller = _Row_BackColor(2, Color.Yellow)
  '********************************************************
  Private Sub _Row_BackColor(ByVal iRow As Integer, ByVal iBackColor As Color)

    Try
      ' The guard compares the raw iRow, before _CheckRow, with Rows.Count. The row-colour helpers
      ' below have no guard and rely on the Try alone.
      If iRow <= Me.ActiveSheet.Rows.Count Then
        Me.ActiveSheet.Rows.Get(_CheckRow(iRow)).BackColor = iBackColor
      End If
    Catch ex As Exception

    End Try

  End Sub

  '********************************************************
  'caller = _Row_ForeColor(2, Color.Blue)
  '********************************************************
  Private Sub _Row_ForeColor(ByVal iRow As Integer, ByVal iForeColor As Color)

    Try
      ' A row that cannot be reached throws, and the Catch leaves the sheet unchanged.
      Me.ActiveSheet.Rows(_CheckRow(iRow)).ForeColor = iForeColor
    Catch ex As Exception

    End Try

  End Sub

  '********************************************************
  'caller = _Col_BackColor(2, Color.Yellow)
  '********************************************************
  Private Sub _Col_BackColor(ByVal iCol As Integer, ByVal iBackColor As Color)

    Try
      Me.ActiveSheet.Columns.Get(_CheckCol(iCol)).BackColor = iBackColor
    Catch ex As Exception

    End Try

  End Sub

  '********************************************************
  'caller = _Col_ForeColor(2, Color.Blue)
  '********************************************************
  Private Sub _Col_ForeColor(ByVal iCol As Integer, ByVal iForeColor As Color)

    Try
      Me.ActiveSheet.Columns(_CheckCol(iCol)).ForeColor = iForeColor
    Catch ex As Exception

    End Try

  End Sub

  '********************************************************
  'caller = _Row_Color(2, Color.Yellow, Color.Blue)
  '********************************************************
  Private Sub _Row_Color(ByVal iRow As Integer, ByVal iBackColor As Color, ByVal iForeColor As Color)

    Try
      ' The Row object is fetched once so that both colours are set on the same row.
      Dim xRow As Row = Me.ActiveSheet.Rows(_CheckRow(iRow))
      xRow.BackColor = iBackColor
      xRow.ForeColor = iForeColor
    Catch ex As Exception

    End Try

  End Sub

  '********************************************************
  'caller = _Col_Color(2, Color.Yellow, Color.Blue)
  '********************************************************
  Private Sub _Col_Color(ByVal iCol As Integer, ByVal iBackColor As Color, ByVal iForeColor As Color)

    Try
      Dim xCol As Column = Me.ActiveSheet.Columns(_CheckCol(iCol))
      xCol.BackColor = iBackColor
      xCol.ForeColor = iForeColor
    Catch ex As Exception

    End Try

  End Sub

  ''' <summary>
  ''' Forwards to the indexed property for the active cell. ActiveRow is above 0, so the cell branch
  ''' is used, never the column branch.
  ''' </summary>
  Public Property TypeFloatDecimalPlaces As Integer
    Get
      Try
        ' ActiveCol and ActiveRow are 1-based, as the indexed property takes them.
        Return Me.TypeFloatDecimalPlaces(Me.ActiveCol, Me.ActiveRow)
      Catch ex As Exception
        Return 0
      End Try
    End Get
    Set(value As Integer)
      Try
        Me.TypeFloatDecimalPlaces(Me.ActiveCol, Me.ActiveRow) = value
      Catch ex As Exception
      End Try
    End Set
  End Property
  '********************************************************
  'Get decimal places of FloatCellType
  'if iRow <= 0 use the celltype of the column
  '********************************************************
  Property TypeFloatDecimalPlaces(ByVal iCol As Long, ByVal iRow As Long) As Integer
    Get
      Try
        Dim xCellType As String
        ' A row of 0 or below switches to the column-wide cell type, so (3, 0) reads the type of
        ' column index 2.
        If iRow <= 0 Then
          xCellType = Me.ActiveSheet.Columns.Get(iCol - 1).CellType.ToString
          ' The check matches the cell type's ToString text exactly. Any other text, including a
          ' currency type, makes the getter return 0, even though the setter also handles
          ' currency.
          If xCellType = "NumberCellType" Then
            Dim xCellt As NumberCellType = Me.ActiveSheet.Columns.Get(iCol - 1).CellType
            Return xCellt.DecimalPlaces
          Else
            Return 0
          End If
        Else
          xCellType = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
          If xCellType = "NumberCellType" Then
            Dim xCellt As NumberCellType = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1)
            Return xCellt.DecimalPlaces
          Else
            Return 0
          End If
        End If
      Catch ex As Exception
        Return 0
      End Try
    End Get
    Set(ByVal value As Integer)
      Try
        ' The setter checks the sheet, the column range and a missing column type before use. A
        ' failed check exits without a change.
        If IsNothing(Me.ActiveSheet) Then Exit Property
        Dim xCellType As String
        If iRow <= 0 Then
          If iCol <= 0 Then Exit Property
          ' Example: with 5 columns, iCol 6 exits here, and iCol 5 changes column index 4.
          If iCol > Me.ActiveSheet.Columns.Count Then Exit Property
          If IsNothing(Me.ActiveSheet.Columns.Get(iCol - 1).CellType) Then Exit Property
          xCellType = Me.ActiveSheet.Columns.Get(iCol - 1).CellType.ToString
          ' Types other than number and currency fall through with no change.
          Select Case xCellType
            Case "NumberCellType"
              Dim xCellt As NumberCellType = Me.ActiveSheet.Columns.Get(iCol - 1).CellType
              xCellt.DecimalPlaces = value
              Me.ActiveSheet.Columns.Get(iCol - 1).CellType = xCellt
            Case "CurrencyCellType"
              Dim xCellt As CurrencyCellType = Me.ActiveSheet.Columns.Get(iCol - 1).CellType
              xCellt.DecimalPlaces = value
              Me.ActiveSheet.Columns.Get(iCol - 1).CellType = xCellt
          End Select
        Else
          ' No null check is made here: a missing cell type makes ToString throw, and the Catch
          ' leaves the cell as it was.
          xCellType = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
          Select Case xCellType
            Case "NumberCellType"
              Dim xCellt As NumberCellType = Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType
              ' The type check reads through GetCellType, while the change goes to
              ' Cells(...).CellType. When the latter is Nothing, a new type is created with only
              ' DecimalPlaces set, so other settings of the matched type are not copied over.
              If Not IsNothing(xCellt) Then
                xCellt.DecimalPlaces = value
                Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = xCellt
              Else
                xCellt = New NumberCellType
                xCellt.DecimalPlaces = value
                Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = xCellt
              End If

            Case "CurrencyCellType"
              Dim xCellt As CurrencyCellType = Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType
              If Not IsNothing(xCellt) Then
                xCellt.DecimalPlaces = value
                Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = xCellt
              Else
                xCellt = New CurrencyCellType
                xCellt.DecimalPlaces = value
                Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = xCellt
              End If
          End Select
        End If
      Catch ex As Exception
      End Try

    End Set
  End Property

  ''' <summary>
  ''' Another name for TypeFloatDecimalPlaces on the active cell. The getter has no Try of its own
  ''' because the indexed property already returns 0 on any error.
  ''' </summary>
  Public Property TypeNumberDecPlaces As Integer
    Get
      Return Me.TypeFloatDecimalPlaces(Me.ActiveCol, Me.ActiveRow)
    End Get
    Set(value As Integer)
      Try
        Me.TypeFloatDecimalPlaces(Me.ActiveCol, Me.ActiveRow) = value
      Catch ex As Exception
      End Try
    End Set
  End Property

  '********************************************************
  'Get decimal places of NumberCellType
  'if iRow <= 0 use the celltype of the column
  '********************************************************
  Property TypeNumberDecPlaces(ByVal iCol As Long, ByVal iRow As Long) As Integer
    Get
      Try
        Return Me.TypeFloatDecimalPlaces(iCol, iRow)
      Catch ex As Exception
        Return 0
      End Try
    End Get
    Set(ByVal value As Integer)
      Try
        Me.TypeFloatDecimalPlaces(iCol, iRow) = value
      Catch ex As Exception
      End Try
    End Set
  End Property

  ''' <summary>
  ''' A third name for the same decimal-places setting. Reads and writes go to
  ''' TypeFloatDecimalPlaces, so all three names always agree.
  ''' </summary>
  Public Property TypeNumberDecimal As Integer
    Get
      Try
        Return Me.TypeFloatDecimalPlaces(Me.ActiveCol, Me.ActiveRow)
      Catch ex As Exception
        Return 0
      End Try
    End Get
    Set(value As Integer)
      Try
        Me.TypeFloatDecimalPlaces(Me.ActiveCol, Me.ActiveRow) = value
      Catch ex As Exception
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Takes Integer positions and widens them to the Long parameters of TypeFloatDecimalPlaces, so
  ''' the column branch for rows of 0 or below still applies.
  ''' </summary>
  Property TypeNumberDecimal(ByVal iCol As Integer, ByVal iRow As Integer) As Integer
    Get
      Try
        Return Me.TypeFloatDecimalPlaces(iCol, iRow)
      Catch ex As Exception
        Return 0
      End Try
    End Get
    Set(ByVal value As Integer)
      Try
        Me.TypeFloatDecimalPlaces(iCol, iRow) = value
      Catch ex As Exception
      End Try
    End Set
  End Property


  '********************************************************
  'Get Separator of NumberCellType
  '********************************************************
  Property TypeNumberSeparator(ByVal iCol As Integer, ByVal iRow As Integer) As String
    Get
      Try
        ' There is no column branch: iRow is always shifted down by one and used as a cell row.
        Dim xCellType As String = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
        If xCellType = "NumberCellType" Then
          Dim xCellt As NumberCellType = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1)
          Return xCellt.Separator
        Else
          Return ""
        End If
      Catch ex As Exception
        Return ""
      End Try
    End Get
    Set(ByVal value As String)
      Try
        If IsNothing(Me.ActiveSheet) Then Exit Property
        Dim xCellType As String = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
        If xCellType = "NumberCellType" Then
          ' No new type is created here. If the cell holds no type of its own, setting Separator
          ' throws and the Catch leaves the cell unchanged.
          Dim xCellt As NumberCellType = Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType
          xCellt.Separator = value
          Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = xCellt
        End If
      Catch ex As Exception
      End Try
    End Set
  End Property

  Public Property TypeNumberSeparator As String
    Get
      Try
        Return Me.TypeNumberSeparator(Me.ActiveCol, Me.ActiveRow)
      Catch ex As Exception
        Return ""
      End Try
    End Get
    Set(value As String)
      Try
        Me.TypeNumberSeparator(Me.ActiveCol, Me.ActiveRow) = value
      Catch ex As Exception
      End Try
    End Set
  End Property

  '********************************************************
  'Get showSeparator of NumberCellType
  '********************************************************
  Property TypeNumberSeparatorShow(ByVal iCol As Integer, ByVal iRow As Integer) As Boolean
    Get
      Try
        ' Returns False for any type that is not a number type and for any error, so False cannot
        ' tell a hidden separator apart from a failed read.
        Dim xCellType As String = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
        If xCellType = "NumberCellType" Then
          Dim xCellt As NumberCellType = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1)
          Return xCellt.ShowSeparator
        Else
          Return False
        End If
      Catch ex As Exception
        Return False
      End Try
    End Get
    Set(ByVal value As Boolean)
      Try
        If IsNothing(Me.ActiveSheet) Then Exit Property
        Dim xCellType As String = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
        If xCellType = "NumberCellType" Then
          ' Like the separator setter, this only changes a number type already stored on the cell;
          ' otherwise the cell stays as it was.
          Dim xCellt As NumberCellType = Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType
          xCellt.ShowSeparator = value
          Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = xCellt
        End If
      Catch ex As Exception
      End Try
    End Set
  End Property

  Public Property TypeNumberSeparatorShow As Boolean
    Get
      Try
        Return Me.TypeNumberSeparatorShow(Me.ActiveCol, Me.ActiveRow)
      Catch ex As Exception
        Return False
      End Try
    End Get
    Set(value As Boolean)
      Try
        Me.TypeNumberSeparatorShow(Me.ActiveCol, Me.ActiveRow) = value
      Catch ex As Exception
      End Try
    End Set
  End Property

  '********************************************************
  'Get DecimalPlaces of CurrencyCellType
  '********************************************************
  Property TypeCurrencyDecPlaces(ByVal iCol As Integer, ByVal iRow As Integer) As Integer
    Get
      Try
        ' Only a cell whose type text is exactly "CurrencyCellType" gives its decimal places.
        ' Number cells give 0 here, even though TypeFloatDecimalPlaces can set currency places.
        Dim xCellType As String = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
        If xCellType = "CurrencyCellType" Then
          Dim xCellt As CurrencyCellType = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1)
          Return xCellt.DecimalPlaces
        Else
          Return 0
        End If
      Catch ex As Exception
        Return 0
      End Try
    End Get
    Set(ByVal value As Integer)
      Try
        If IsNothing(Me.ActiveSheet) Then Exit Property
        Dim xCellType As String = Me.ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
        If xCellType = "CurrencyCellType" Then
          ' Works only at cell level, with no column branch and no new type created, so a missing
          ' cell type leaves the setting unchanged.
          Dim xCellt As CurrencyCellType = Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType
          xCellt.DecimalPlaces = value
          Me.ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = xCellt
        End If
      Catch ex As Exception
      End Try
    End Set
  End Property

  ''' <summary>
  ''' Forwards to the indexed currency property for the active cell and returns 0 on any failure.
  ''' </summary>
  Public Property TypeCurrencyDecPlaces As Integer
    Get
      Try
        Return Me.TypeCurrencyDecPlaces(Me.ActiveCol, Me.ActiveRow)
      Catch ex As Exception
        Return 0
      End Try
    End Get
    Set(value As Integer)
      Try
        Me.TypeCurrencyDecPlaces(Me.ActiveCol, Me.ActiveRow) = value
      Catch ex As Exception
      End Try
    End Set
  End Property


End Class
