' Adds properties to the spread control that read and write, on the active sheet, combobox item
' lists and selections, the edit length of text cells, cell alignment, and font name, size, bold
' and italic. The indexed properties take 1-based column and row numbers and subtract one before
' indexing the sheet, and the parameterless versions work on the active cell. Every getter and
' setter wraps its work in Try/Catch. On failure a getter returns a fixed fallback such as 0, -1,
' an empty string or the control's own font value, and a setter does nothing. Font setters rebuild
' a System.Drawing.Font from the target's old font, or from the control's Font when the target has
' none. The face or size the caller didn't change carries over, and the style comes through the
' _FontStyleGet and _FontSet helpers. The combobox list setter and the font accessors treat a
' negative index as a whole row, a whole column or the whole sheet.
Imports FarPoint.Win
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports System.Drawing
Imports System.Windows.Forms

Partial Public Class milaBex
    Inherits FarPoint.Win.Spread.FpSpread
    Implements FarPoint.Win.Spread.CellType.ICellType


#Region "Proprietà"

#Region "Proprietà specifiche tipo cella Combobox"

#End Region 'Proprietà specifiche tipo cella Combobox

#Region "Proprietà specifiche tipo cella Text"
    ''' <summary>
    ''' Recupero/impostazione contenuto lista combobox (semplice) per cella
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    ''' 
    Public Property TypeComboBoxList(ByVal iCol As Integer, ByVal iRow As Integer, Optional ByVal EditorValue As Integer = 1, Optional ByVal Editable As Boolean = False) As String
        Get
            Try
                ' Indices are 1-based, so column 3, row 2 reads sheet cell (1, 2). The string form
                ' of the cell type is compared with the text ComboBoxCellType. Any other text, and
                ' any exception, returns 0, which the String property gives back as "0".
                Dim typewk As String = ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
                If typewk = "ComboBoxCellType" Then
                    Dim SStr As String
                    Dim vComboType As ComboBoxCellType = ActiveSheet.Cells(iRow - 1, iCol - 1).CellType
                    ' A cell whose CellType reads as Nothing also returns "0", the same as a cell
                    ' of another type.
                    If Not IsNothing(vComboType) Then
                        Dim vSourceList() As String = vComboType.Items
                        SStr = ""
                        ' Items are joined with a tab character. For example, items A, B and C
                        ' give "A" & vbTab & "B" & vbTab & "C". An empty list gives "".
                        If vSourceList.Count > 0 Then
                            SStr = vSourceList(0).ToString
                        End If
                        For k As Integer = 1 To vSourceList.Count - 1
                            SStr = SStr & vbTab & vSourceList(k).ToString
                        Next
                        Return SStr 'valore di ritorno
                    Else
                        Return 0    'valore di ritorno
                    End If
                Else
                    Return 0
                End If
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal value As String)
            Try
                ' A negative row or column stands for all rows or all columns. The index is reset
                ' to 0 so that the later index - 1 becomes -1. For example, iRow -1 with iCol 3
                ' ends up setting ActiveSheet.Columns(2).
                Dim bAllRows As Boolean = False
                Dim bAllCols As Boolean = False
                If iRow < 0 Then
                    iRow = 0
                    bAllRows = True
                End If
                If iCol < 0 Then
                    iCol = 0
                    bAllCols = True
                End If
                If Not IsNothing(ActiveSheet) Then
                    ' The new list is applied only where the target already has a combobox type. A
                    ' text cell or a cell of another type is left as it is, so this setter
                    ' replaces items but never turns a cell into a combobox.
                    Dim typewk As String = ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
                    If typewk = "ComboBoxCellType" Then
                        ' Nothing becomes an empty string so that the Split call below has a
                        ' string to work on.
                        If IsNothing(value) Then
                            value = ""
                        End If
                        ' Items are separated by tabs, the same form the getter returns, so a
                        ' value that was read can be written back. For example, "Yes" & vbTab &
                        ' "No" gives two items, and an empty string gives one empty item.
                        Dim csource As String() = value.Split(vbTab)
                        Dim vComboType As New ComboBoxCellType With {.Items = csource}
                        ' Editable is assigned only when it is True. Passing False leaves whatever
                        ' the new cell type starts with.
                        If Editable = True Then
                            vComboType.Editable = Editable
                        End If
                        ' As the user types, autocomplete takes its suggestions from the
                        ' combobox's own item list and appends the completion inline.
                        vComboType.AutoCompleteSource = System.Windows.Forms.AutoCompleteSource.ListItems
                        vComboType.AutoCompleteMode = System.Windows.Forms.AutoCompleteMode.Append
                        ' EditorValue keeps the value 1 and maps any other number, for example 2
                        ' or -1, to 0.
                        If EditorValue = 1 Then
                            vComboType.EditorValue = EditorValue
                        Else
                            vComboType.EditorValue = 0
                        End If
                        ' A new ComboBoxCellType is built from vComboType, and that new object,
                        ' not vComboType, is the one assigned to the sheet.
                        Dim vComboTypeCopy As New ComboBoxCellType(vComboType)
                        ' The four branches cover both indices negative (Cells(-1, -1)), only the
                        ' row negative (the column iCol - 1), only the column negative (the row
                        ' iRow - 1), and a single cell.
                        If bAllRows And bAllCols Then
                            ActiveSheet.Cells(-1, -1).CellType = vComboTypeCopy
                        ElseIf bAllRows And Not bAllCols Then
                            ActiveSheet.Columns(iCol - 1).CellType = vComboTypeCopy
                        ElseIf Not bAllRows And bAllCols Then
                            ActiveSheet.Rows(iRow - 1).CellType = vComboTypeCopy
                        ElseIf Not bAllRows And Not bAllCols Then
                            If Not IsNothing(ActiveSheet) Then
                                ' A single cell is set only when its 0-based row and column are
                                ' below RowCount and ColumnCount. A caller passing row 0 lands in
                                ' the Else branch and writes sheet row 0 instead of index -1,
                                ' while row 5 writes sheet row 4.
                                If ActiveSheet.RowCount > iRow - 1 AndAlso ActiveSheet.ColumnCount > iCol - 1 Then
                                    If iRow > 0 Then
                                        ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = vComboTypeCopy
                                    Else
                                        ActiveSheet.Cells(iRow, iCol - 1).CellType = vComboTypeCopy
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            Catch ex As Exception
                'PROBLEMA IN SET Optype
            End Try
        End Set
    End Property


    ''' <summary>
    ''' Works on the active cell. Reading gives the tab-joined list, or "0" on failure. Writing uses
    ''' the defaults EditorValue 1 and Editable False.
    ''' </summary>
    Public Property TypeComboBoxList As String
        Get
            Try
                ' ActiveCol and ActiveRow are 1-based, as the indexed overload takes them.
                Return Me.TypeComboBoxList(ActiveCol, ActiveRow)
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal value As String)
            Try
                Me.TypeComboBoxList(ActiveCol, ActiveRow) = value
            Catch ex As Exception
            End Try
        End Set
    End Property


    ''' <summary>
    ''' recupera il testo visualizzato nel combo di una cella (associato all'item corrente)
    ''' </summary>
    ''' <param name="iCol"></param>
    ''' <param name="iRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public ReadOnly Property TypeComboBoxCurSelText(ByVal iCol As Integer, ByVal iRow As Integer) As String
        Get
            Try
                ' Returns the displayed text of a combobox cell. Empty text gives "0", and a cell
                ' of another type or an exception gives "-1". These numbers become strings because
                ' the property returns String.
                Dim typewk As String = ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
                If typewk = "ComboBoxCellType" Then
                    If ActiveSheet.Cells(iRow - 1, iCol - 1).Text.Length > 0 Then
                        Return ActiveSheet.Cells(iRow - 1, iCol - 1).Text    '0 valore di ritorno
                    Else
                        Return 0                         'valore di ritorno
                    End If
                Else
                    Return -1                                'valore di ritorno
                End If
            Catch ex As Exception
                Return -1                                    'valore di ritorno
            End Try
        End Get
    End Property

    ''' <summary>
    ''' recupera/imposta l'item corrente di un combobox
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Property TypeComboBoxCurSel(ByVal iCol As Integer, ByVal iRow As Integer) As Integer
        Get
            Try
                ' A combobox cell's Value is returned, converted to Integer, only when IsNumeric
                ' accepts it, so a value of 2 returns 2. A non-numeric or empty value returns 0,
                ' and a cell of another type or an exception returns -1.
                Dim typewk As String = ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
                If typewk = "ComboBoxCellType" Then
                    If IsNumeric(ActiveSheet.Cells(iRow - 1, iCol - 1).Value) Then
                        Return ActiveSheet.Cells(iRow - 1, iCol - 1).Value   'valore di ritorno
                    Else
                        Return 0                         'valore di ritorno
                    End If
                Else
                    Return -1                                'valore di ritorno
                End If

            Catch ex As Exception
                Return -1                                    'valore di ritorno
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                If Not IsNothing(ActiveSheet) Then
                    ' The number is written into the cell's Value only for a combobox cell. Other
                    ' cell types are left unchanged, and any exception is swallowed.
                    Dim typewk As String = ActiveSheet.GetCellType(iRow - 1, iCol - 1).ToString
                    If typewk = "ComboBoxCellType" Then
                        ActiveSheet.Cells(iRow - 1, iCol - 1).Value = value
                    End If
                End If

            Catch
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Active-cell form of the selection. It returns the same 0 and -1 fallbacks as the indexed
    ''' getter.
    ''' </summary>
    Public Property TypeComboBoxCurSel As Integer
        Get
            Try
                Return Me.TypeComboBoxCurSel(ActiveCol, ActiveRow)
            Catch ex As Exception
                Return -1
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                Me.TypeComboBoxCurSel(ActiveCol, ActiveRow) = value
            Catch ex As Exception
            End Try
        End Set
    End Property


    '_____________________________________________________________________________________________________________
    ''' <summary>
    ''' recupera/imposta il valore massimo di caratteri editabili per la cella
    ''' </summary>
    ''' <returns>Integer - Numero massimo di caratteri editabili</returns>
    ''' <remarks></remarks>
    Public Property TypeMaxEditLen(ByVal iCol As Integer, ByVal iRow As Integer) As Integer
        Get
            Try
                ' The conversion raises when the cell type is not a TextCellType. A cell with no type
                ' gives Nothing, so reading MaxLength raises inside the inner Try. Both cases read as 0.
                Dim vTextcell As TextCellType = ActiveSheet.Cells(iRow - 1, iCol - 1).CellType
                Try
                    Return vTextcell.MaxLength    'valore di ritorno
                Catch ex As Exception
                    Return 0  'valore di ritorno
                End Try
            Catch ex As Exception
                Return 0  'valore di ritorno
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                If Not IsNothing(ActiveSheet) Then
                    ' The limit is set only for a cell inside the sheet. Otherwise the call does
                    ' nothing.
                    If ActiveSheet.Columns.Count > iCol - 1 And ActiveSheet.Rows.Count > iRow - 1 Then
                        ' The cell's existing TextCellType has its MaxLength changed and is then
                        ' assigned back to the same cell. A cell with no type is skipped by the
                        ' Nothing test. A type of another kind raises on the conversion and is
                        ' swallowed, so only cells that are already text cells get a limit.
                        Dim vTextcell As TextCellType = ActiveSheet.Cells(iRow - 1, iCol - 1).CellType
                        If Not IsNothing(vTextcell) Then
                            vTextcell.MaxLength = value
                            ActiveSheet.Cells(iRow - 1, iCol - 1).CellType = vTextcell
                        End If
                    End If
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property



    Public Property TypeMaxEditLen As Integer
        Get
            Try
                ' Active-cell form. It reads 0 for non-text cells and on failure.
                Return Me.TypeMaxEditLen(ActiveCol, ActiveRow)
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal value As Integer)
            Try
                Me.TypeMaxEditLen(ActiveCol, ActiveRow) = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Recupera/imposta allineamento orizzontale dei dati presenti in cella
    ''' </summary>
    ''' <param name="iCol"></param>
    ''' <param name="iRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '_____________________________________________________________________________________________________________
    Public Property TypeHAlign(ByVal iCol As Integer, ByVal iRow As Integer) As CellHorizontalAlignment
        Get
            Try
                ' A cell whose alignment can't be read returns the enum value 0.
                Return ActiveSheet.Cells(iRow - 1, iCol - 1).HorizontalAlignment
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As CellHorizontalAlignment)
            Try
                If Not IsNothing(ActiveSheet) Then
                    ' Column 1, row 1 sets sheet cell (0, 0). A column or row beyond the sheet's
                    ' counts is ignored. With And, both comparisons are always evaluated.
                    If ActiveSheet.Columns.Count > iCol - 1 And ActiveSheet.Rows.Count > iRow - 1 Then
                        ActiveSheet.Cells(iRow - 1, iCol - 1).HorizontalAlignment = Value
                    End If
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property TypeHAlign As CellHorizontalAlignment
        Get
            Try
                ' Passes the active cell's 1-based numbers on unchanged, so the same count check
                ' applies.
                Return Me.TypeHAlign(ActiveCol, ActiveRow)
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal value As CellHorizontalAlignment)
            Try
                Me.TypeHAlign(ActiveCol, ActiveRow) = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Recupera/imposta allineamento verticale dei dati presenti in cella
    ''' </summary>
    ''' <param name="iCol"></param>
    ''' <param name="iRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '_____________________________________________________________________________________________________________
    Public Property TypeVAlign(ByVal iCol As Integer, ByVal iRow As Integer) As CellVerticalAlignment
        Get
            Try
                Return ActiveSheet.Cells(iRow - 1, iCol - 1).VerticalAlignment
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As CellVerticalAlignment)
            Try
                If Not IsNothing(ActiveSheet) Then
                    ' No count check is made here, so every index goes straight to Cells. Any
                    ' exception that raises is swallowed.
                    ActiveSheet.Cells(iRow - 1, iCol - 1).VerticalAlignment = Value
                End If
            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property TypeVAlign As CellVerticalAlignment
        Get
            Try
                ' Active-cell form of the vertical alignment, with 0 as the fallback.
                Return Me.TypeVAlign(ActiveCol, ActiveRow)
            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal value As CellVerticalAlignment)
            Try
                Me.TypeVAlign(ActiveCol, ActiveRow) = value
            Catch ex As Exception
            End Try
        End Set
    End Property

    '_____________________________________________________________________________________________________________


    '_____________________________________________________________________________________________________________
    ''' <summary>
    ''' recupera/imposta il font di una cella
    ''' </summary>
    ''' <param name="iCol"></param>
    ''' <param name="iRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '_____________________________________________________________________________________________________________
    Public Property FontName(ByVal iCol As Integer, ByVal iRow As Integer) As String
        Get
            Try
                Dim MyFont As System.Drawing.Font
                ' A negative column selects the whole row iRow. Otherwise a negative row selects
                ' the whole column iCol. For example, iCol -1 with iRow 3 reads the font of sheet
                ' row 2. The column test comes first, so when both are negative the row branch is
                ' taken.
                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        MyFont = ActiveSheet.Rows.Get(iRow - 1).Font
                    Else
                        MyFont = ActiveSheet.Columns.Get(iCol - 1).Font
                    End If
                Else
                    MyFont = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                End If
                ' A cell, row or column without a font of its own reports the control's Font name.
                ' An exception gives an empty string.
                If MyFont Is Nothing Then
                    Return Me.Font.Name
                Else
                    Return MyFont.Name
                End If

            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal Value As String)
            Try
                Dim OldFont, NewFont As System.Drawing.Font
                ' Only the face name changes. The size comes from the old font, or from the
                ' control's Font when the target has none. The style is whatever _FontStyleGet
                ' returns for the old font, which may be Nothing.
                Dim Size As Double = 0


                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        ' iRow is used as given, so row number 4 with a negative column rewrites
                        ' sheet row 3 as a whole.
                        OldFont = ActiveSheet.Rows.Get(iRow - 1).Font
                        If OldFont Is Nothing Then
                            Size = Me.Font.Size
                        Else
                            Size = OldFont.Size
                        End If
                        ' System.Drawing.Font properties are read-only, so a font with the new
                        ' face and the old size is built first, and a second one adds the style.
                        ' For example, "Arial" on a 10-point cell gives a 10-point Arial font.
                        NewFont = New System.Drawing.Font(Value, CSng(Size))
                        ActiveSheet.Rows.Get(iRow - 1).Font = New System.Drawing.Font(NewFont, _FontStyleGet(OldFont))
                    Else
                        ' iCol is used as given, so column number 2 with a negative row rewrites
                        ' sheet column 1 as a whole.
                        OldFont = ActiveSheet.Columns.Get(iCol - 1).Font
                        If OldFont Is Nothing Then
                            Size = Me.Font.Size
                        Else
                            Size = OldFont.Size
                        End If
                        NewFont = New System.Drawing.Font(Value, CSng(Size))
                        ActiveSheet.Columns.Get(iCol - 1).Font = New System.Drawing.Font(NewFont, _FontStyleGet(OldFont))
                    End If
                Else
                    ' The single-cell branch repeats the same rebuild on sheet cell (iRow - 1,
                    ' iCol - 1).
                    OldFont = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                    If OldFont Is Nothing Then
                        Size = Me.Font.Size
                    Else
                        Size = OldFont.Size
                    End If
                    NewFont = New System.Drawing.Font(Value, CSng(Size))
                    ActiveSheet.Cells(iRow - 1, iCol - 1).Font = New System.Drawing.Font(NewFont, _FontStyleGet(OldFont))
                End If


            Catch ex As Exception
            End Try
        End Set
    End Property

    Public Property FontName As String
        Get
            Try
                Dim MyFont As System.Drawing.Font
                ' Reads the active cell directly instead of going through the indexed FontName, so
                ' the row and column branches are never taken.
                MyFont = ActiveSheet.Cells(ActiveRow - 1, ActiveCol - 1).Font
                If MyFont Is Nothing Then
                    Return Me.Font.Name
                Else
                    Return MyFont.Name
                End If
            Catch ex As Exception
                Return ""
            End Try
        End Get
        Set(ByVal value As String)
            Try
                If Not IsNothing(ActiveSheet) Then
                    Dim MyFont As System.Drawing.Font
                    Dim Size As Double = 0

                    ' The active cell gets the same rebuild as the indexed setter. The setter
                    ' tests ActiveSheet for Nothing first, while the getter relies on its Catch.
                    MyFont = ActiveSheet.Cells(ActiveRow - 1, ActiveCol - 1).Font
                    If MyFont Is Nothing Then
                        Size = Font.Size
                    Else
                        Size = MyFont.Size
                    End If
                    Dim mt As New Font(value, CSng(Size))

                    ActiveSheet.Cells(ActiveRow - 1, ActiveCol - 1).Font = New System.Drawing.Font(mt, _FontStyleGet(MyFont))

                End If
            Catch ex As Exception
            End Try
        End Set
    End Property
    ''' <summary>
    ''' recupera/imposta la dimensione del font di una cella
    ''' </summary>
    ''' <param name="iCol"></param>
    ''' <param name="iRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '_____________________________________________________________________________________________________________

    Public Property FontSize(ByVal iCol As Integer, ByVal iRow As Integer) As Double
        Get
            Try
                Dim MyFont As System.Drawing.Font

                ' The row and column are chosen the same way as in FontName. A target without a
                ' font of its own reports the control's font size, and an exception gives 0. The
                ' Single size is widened to Double.
                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        MyFont = ActiveSheet.Rows.Get(iRow - 1).Font
                    Else
                        MyFont = ActiveSheet.Columns.Get(iCol - 1).Font
                    End If
                Else
                    MyFont = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                End If
                If MyFont Is Nothing Then
                    Return Me.Font.Size
                Else
                    Return MyFont.Size
                End If

            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As Double)

            Try
                Dim OldFont As System.Drawing.Font
                Dim NewFont As System.Drawing.Font
                ' Only the size changes. The face name comes from the old font or from the
                ' control's Font. The Double is narrowed with CSng, so 10.5 stays 10.5 but any
                ' precision beyond Single is lost.
                Dim FaceName As String = ""
                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        OldFont = ActiveSheet.Rows.Get(iRow - 1).Font
                        If OldFont Is Nothing Then
                            FaceName = Me.Font.Name
                        Else
                            FaceName = OldFont.Name
                        End If
                        NewFont = New System.Drawing.Font(FaceName, CSng(Value))
                        ActiveSheet.Rows.Get(iRow - 1).Font = New System.Drawing.Font(NewFont, _FontStyleGet(OldFont))

                    Else
                        OldFont = ActiveSheet.Columns.Get(iCol - 1).Font
                        If OldFont Is Nothing Then
                            FaceName = Me.Font.Name
                        Else
                            FaceName = OldFont.Name
                        End If
                        NewFont = New System.Drawing.Font(FaceName, CSng(Value))
                        ActiveSheet.Columns.Get(iCol - 1).Font = New System.Drawing.Font(NewFont, _FontStyleGet(OldFont))
                    End If
                Else
                    ' Single-cell branch. The cell's old style passes through _FontStyleGet, as in
                    ' the row and column branches.
                    OldFont = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                    If OldFont Is Nothing Then
                        FaceName = Me.Font.Name
                    Else
                        FaceName = OldFont.Name
                    End If
                    NewFont = New System.Drawing.Font(FaceName, CSng(Value))
                    ActiveSheet.Cells(iRow - 1, iCol - 1).Font = New System.Drawing.Font(NewFont, _FontStyleGet(OldFont))
                End If

            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' recupera/imposta lo stile grassetto di una cella
    ''' </summary>
    ''' <param name="iCol"></param>
    ''' <param name="iRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '_____________________________________________________________________________________________________________
    Public Property FontBold(ByVal iCol As Integer, ByVal iRow As Integer) As Integer
        Get
            Try
                Dim MyFont As System.Drawing.Font

                ' Row and column selection works as in FontName.
                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        MyFont = ActiveSheet.Rows.Get(iRow - 1).Font
                    Else
                        MyFont = ActiveSheet.Columns.Get(iCol - 1).Font
                    End If
                Else
                    MyFont = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                End If
                ' The Boolean Bold flag goes out through an Integer property, so True becomes -1
                ' and False becomes 0. An exception also gives 0, the same as not bold.
                If MyFont Is Nothing Then
                    Return Me.Font.Bold
                Else
                    Return MyFont.Bold
                End If

            Catch ex As Exception
                Return 0
            End Try
        End Get
        Set(ByVal Value As Integer)

            Try
                Dim OldFont As System.Drawing.Font
                ' When the target has no font, the control's Font is the base, and the result
                ' takes its face and size. The style given to the Font(Font, FontStyle)
                ' constructor is whatever _FontSet returns for the base font, the text "Bold" and
                ' Value.
                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        OldFont = ActiveSheet.Rows.Get(iRow - 1).Font
                        If OldFont Is Nothing Then
                            OldFont = Me.Font

                        End If
                        ActiveSheet.Rows.Get(iRow - 1).Font = New System.Drawing.Font(OldFont, _FontSet(OldFont, "Bold", Value))
                    Else
                        OldFont = ActiveSheet.Columns.Get(iCol - 1).Font
                        If OldFont Is Nothing Then
                            OldFont = Me.Font
                        End If
                        ActiveSheet.Columns.Get(iCol - 1).Font = New System.Drawing.Font(OldFont, _FontSet(OldFont, "Bold", Value))

                    End If
                Else
                    OldFont = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                    If OldFont Is Nothing Then
                        OldFont = Me.Font
                    End If
                    ActiveSheet.Cells(iRow - 1, iCol - 1).Font = New System.Drawing.Font(OldFont, _FontSet(OldFont, "Bold", Value))
                End If
            Catch
            End Try
        End Set
    End Property
    ''' <summary>
    ''' recupera/imposta lo stile corsivo
    ''' </summary>
    ''' <param name="iCol"></param>
    ''' <param name="iRow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    '_____________________________________________________________________________________________________________
    Public Property FontItalic(ByVal iCol As Integer, ByVal iRow As Integer) As Boolean
        Get
            Try
                Dim MyFont As System.Drawing.Font
                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        MyFont = ActiveSheet.Rows.Get(iRow - 1).Font
                    Else
                        MyFont = ActiveSheet.Columns.Get(iCol - 1).Font
                    End If
                Else
                    MyFont = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                End If
                ' Uses the same target selection and control-font fallback as FontBold, but
                ' returns the flag as a Boolean. An exception gives False.
                If MyFont Is Nothing Then Return Me.Font.Italic
                Return MyFont.Italic
            Catch ex As Exception
                Return False
            End Try
        End Get
        Set(ByVal Value As Boolean)
            Try
                Dim OldFont As System.Drawing.Font
                ' Mirrors the FontBold setter, with "Italic" passed to _FontSet and a Boolean
                ' Value. A target with no font starts from the control's Font, so it takes on that
                ' face and size.
                If iCol < 0 Or iRow < 0 Then
                    If iCol < 0 Then
                        OldFont = ActiveSheet.Rows.Get(iRow - 1).Font
                        If OldFont Is Nothing Then OldFont = Me.Font
                        ActiveSheet.Rows.Get(iRow - 1).Font = New System.Drawing.Font(OldFont, _FontSet(OldFont, "Italic", Value))
                    Else
                        OldFont = ActiveSheet.Columns.Get(iCol - 1).Font
                        If OldFont Is Nothing Then OldFont = Me.Font
                        ActiveSheet.Columns.Get(iCol - 1).Font = New System.Drawing.Font(OldFont, _FontSet(OldFont, "Italic", Value))
                    End If
                Else
                    ' Single-cell branch, working on sheet cell (iRow - 1, iCol - 1).
                    OldFont = ActiveSheet.Cells(iRow - 1, iCol - 1).Font
                    If OldFont Is Nothing Then OldFont = Me.Font
                    ActiveSheet.Cells(iRow - 1, iCol - 1).Font = New System.Drawing.Font(OldFont, _FontSet(OldFont, "Italic", Value))
                End If
            Catch
            End Try
        End Set
    End Property

#End Region 'Proprietà specifiche tipo cella Text


#End Region 'Proprietà

End Class
