Imports FarPoint.Win.Spread.CellType

Partial Public Class milaBex
    Inherits FarPoint.Win.Spread.FpSpread
    Implements FarPoint.Win.Spread.CellType.ICellType

    ''' <summary>
    ''' All event wiring happens after InitializeComponent has applied the skin, styles and scroll
    ''' bar settings, so none of these handlers sees events raised during that setup.
    ''' </summary>
    Public Sub New()
        InitializeComponent()
        AddHandler MyBase.MouseClick, AddressOf _MouseClick
        AddHandler MyBase.MouseDoubleClick, AddressOf _MouseDoubleClick
        AddHandler UserZooming, AddressOf _milaBex_UserZooming
        AddHandler MyBase.LostFocus, AddressOf _milaBex_LostFocus
        AddHandler MyBase.TextTipFetch, AddressOf _TextTipFetch
        AddHandler ClipboardPasted, AddressOf _Paste
        AddHandler ClipboardPasting, AddressOf milaBex_ClipboardPasting
        AddHandler MyBase.ButtonClicked, AddressOf _ButtonClicked
        AddHandler CellClick, AddressOf _Click
        AddHandler CellDoubleClick, AddressOf _DoubleClick
        AddHandler MyBase.LeaveCell, AddressOf _LeaveCell
        AddHandler MyBase.ColumnWidthChanged, AddressOf _ColumnWidthChanged
        AddHandler MyBase.RowHeightChanged, AddressOf _RowHeightChanged
        ' The base Layout and VisibleChanged events are passed on through this class's own events
        ' of the same names, with the original sender and arguments, so code subscribed to the
        ' class's events receives them.
        AddHandler MyBase.Layout, Sub(sender, e) RaiseEvent Layout(sender, e)
        AddHandler MyBase.VisibleChanged, Sub(sender, e) RaiseEvent VisibleChanged(sender, e)
        AddHandler MyBase.KeyDown, AddressOf _KeyDown
        ' Two handlers share KeyDown. They run in the order they were added, so _KeyDown always
        ' runs before milaBex_KeyDown.
        AddHandler MyBase.KeyDown, AddressOf milaBex_KeyDown
        AddHandler MyBase.KeyUp, AddressOf _KeyUp
        AddHandler MyBase.KeyPress, AddressOf _KeyPress
        ' As with KeyDown, _KeyPress runs first and milaBex_KeyPress second on every key press.
        AddHandler MyBase.KeyPress, AddressOf milaBex_KeyPress
        AddHandler MyBase.EditModeOn, AddressOf _EditModeOn
        AddHandler MyBase.EditModeOff, AddressOf _EditModeOff
        AddHandler MyBase.Change, AddressOf _Change
        AddHandler EditError, AddressOf milaBex_EditError
    End Sub

    ''' <summary>
    ''' The override only raises BeginInit. The base OnBeginInit is not called here.
    ''' </summary>
    Protected Overrides Sub OnBeginInit()
        RaiseEvent BeginInit()
    End Sub

    Private Sub InitializeComponent()
        Dim namedStyle1 As FarPoint.Win.Spread.NamedStyle = New FarPoint.Win.Spread.NamedStyle("IdeaAzienda2023_CH")
        Dim namedStyle2 As FarPoint.Win.Spread.NamedStyle = New FarPoint.Win.Spread.NamedStyle("IdeaAzienda2023_RH")
        Dim namedStyle3 As FarPoint.Win.Spread.NamedStyle = New FarPoint.Win.Spread.NamedStyle("DataAreaDefault")
        Dim defaultScrollBarRenderer1 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Dim defaultScrollBarRenderer2 As FarPoint.Win.Spread.DefaultScrollBarRenderer = New FarPoint.Win.Spread.DefaultScrollBarRenderer()
        Dim enhancedRowHeaderRenderer1 As FarPoint.Win.Spread.CellType.EnhancedRowHeaderRenderer = New FarPoint.Win.Spread.CellType.EnhancedRowHeaderRenderer()
        Dim enhancedRowHeaderRenderer2 As FarPoint.Win.Spread.CellType.EnhancedRowHeaderRenderer = New FarPoint.Win.Spread.CellType.EnhancedRowHeaderRenderer()
        Dim enhancedInterfaceRenderer1 As FarPoint.Win.Spread.EnhancedInterfaceRenderer = New FarPoint.Win.Spread.EnhancedInterfaceRenderer()
        Dim spreadSkin1 As FarPoint.Win.Spread.SpreadSkin = New FarPoint.Win.Spread.SpreadSkin()
        Dim generalCellType1 As FarPoint.Win.Spread.CellType.GeneralCellType = New FarPoint.Win.Spread.CellType.GeneralCellType()
        Dim enhancedFocusIndicatorRenderer1 As FarPoint.Win.Spread.EnhancedFocusIndicatorRenderer = New FarPoint.Win.Spread.EnhancedFocusIndicatorRenderer()
        Me.SuspendLayout()
        ' 
        ' IdeaAzienda2023_CH
        ' 
        namedStyle1.ForeColor = SystemColors.ControlText
        namedStyle1.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
        namedStyle1.Locked = False
        namedStyle1.NoteIndicatorColor = Color.Red
        namedStyle1.Renderer = enhancedRowHeaderRenderer1
        namedStyle1.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
        ' 
        ' IdeaAzienda2023_RH
        ' 
        namedStyle2.ForeColor = SystemColors.ControlText
        namedStyle2.HorizontalAlignment = FarPoint.Win.Spread.CellHorizontalAlignment.Center
        namedStyle2.Locked = False
        namedStyle2.NoteIndicatorColor = Color.Red
        namedStyle2.Renderer = enhancedRowHeaderRenderer2
        namedStyle2.VerticalAlignment = FarPoint.Win.Spread.CellVerticalAlignment.Center
        ' 
        ' enhancedRowHeaderRenderer1
        ' 
        enhancedRowHeaderRenderer1.ActiveBackgroundColor = Color.White
        enhancedRowHeaderRenderer1.BackColor = SystemColors.Control
        enhancedRowHeaderRenderer1.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        enhancedRowHeaderRenderer1.ForeColor = SystemColors.ControlText
        enhancedRowHeaderRenderer1.Name = ""
        enhancedRowHeaderRenderer1.NormalBackgroundColor = Color.White
        enhancedRowHeaderRenderer1.RightToLeft = RightToLeft.No
        enhancedRowHeaderRenderer1.SelectedActiveBackgroundColor = Color.FromArgb(158, 182, 206)
        enhancedRowHeaderRenderer1.SelectedBackgroundColor = Color.LightSkyBlue
        enhancedRowHeaderRenderer1.SelectedGridLineColor = Color.Empty
        enhancedRowHeaderRenderer1.TextRotationAngle = 0R
        ' 
        ' enhancedRowHeaderRenderer2
        ' 
        enhancedRowHeaderRenderer2.ActiveBackgroundColor = Color.White
        enhancedRowHeaderRenderer2.BackColor = SystemColors.Control
        enhancedRowHeaderRenderer2.Font = New Font("Microsoft Sans Serif", 8.25F, FontStyle.Regular, GraphicsUnit.Point, CType(0, Byte))
        enhancedRowHeaderRenderer2.ForeColor = SystemColors.ControlText
        enhancedRowHeaderRenderer2.Name = ""
        enhancedRowHeaderRenderer2.NormalBackgroundColor = Color.White
        enhancedRowHeaderRenderer2.NormalGridLineColor = Color.Silver
        enhancedRowHeaderRenderer2.RightToLeft = RightToLeft.No
        enhancedRowHeaderRenderer2.SelectedActiveBackgroundColor = Color.FromArgb(158, 182, 206)
        enhancedRowHeaderRenderer2.SelectedBackgroundColor = Color.LightSkyBlue
        enhancedRowHeaderRenderer2.SelectedGridLineColor = Color.Empty
        enhancedRowHeaderRenderer2.TextRotationAngle = 0R
        enhancedRowHeaderRenderer2.UseVisualStyleBackColor = False
        ' 
        ' IdeaAzienda2023
        ' 
        spreadSkin1.InterfaceRenderer = enhancedInterfaceRenderer1
        spreadSkin1.Name = "IdeaAzienda2023"
        spreadSkin1.RowHeaderDefaultStyle = namedStyle2
        spreadSkin1.ScrollBarRenderer = defaultScrollBarRenderer2
        spreadSkin1.SelectionRenderer = New FarPoint.Win.Spread.DefaultSelectionRenderer()
        spreadSkin1.ColumnHeaderDefaultStyle = namedStyle1
        spreadSkin1.DefaultStyle = namedStyle3
        spreadSkin1.FocusRenderer = enhancedFocusIndicatorRenderer1
        ' 
        ' DataAreaDefault
        ' 
        namedStyle3.BackColor = SystemColors.Window
        namedStyle3.CellType = generalCellType1
        namedStyle3.ForeColor = SystemColors.WindowText
        namedStyle3.NoteIndicatorColor = Color.Red
        namedStyle3.Renderer = generalCellType1
        ' 
        ' enhancedInterfaceRenderer1
        ' 
        enhancedInterfaceRenderer1.GrayAreaColor = Color.Transparent
        enhancedInterfaceRenderer1.ScrollBoxBackgroundColor = Color.FromArgb(161, 186, 221)
        enhancedInterfaceRenderer1.SheetTabLowerActiveColor = Color.FromArgb(183, 210, 244)
        enhancedInterfaceRenderer1.SheetTabLowerNormalColor = Color.FromArgb(217, 231, 249)
        enhancedInterfaceRenderer1.SheetTabUpperActiveColor = Color.FromArgb(216, 228, 244)
        enhancedInterfaceRenderer1.SheetTabUpperNormalColor = Color.FromArgb(213, 229, 249)
        enhancedInterfaceRenderer1.TabShape = FarPoint.Win.Spread.EnhancedInterfaceRenderer.SheetTabShape.Square
        enhancedInterfaceRenderer1.TabStripBackgroundColor = Color.FromArgb(161, 186, 221)
        enhancedInterfaceRenderer1.TabStripButtonFlatStyle = FlatStyle.Flat
        enhancedInterfaceRenderer1.TabStripButtonStyle = FarPoint.Win.Spread.EnhancedInterfaceRenderer.ButtonStyles.Classic
        ' 
        ' Griglia
        ' 
        BorderStyle = BorderStyle.FixedSingle
        HorizontalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        HorizontalScrollBar.Name = ""
        HorizontalScrollBar.Renderer = defaultScrollBarRenderer1
        HorizontalScrollBar.TabIndex = 0
        HorizontalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        Name = "Griglia"
        Skin = spreadSkin1
        VerticalScrollBar.Buttons = New FarPoint.Win.Spread.FpScrollBarButtonCollection("BackwardLineButton,ThumbTrack,ForwardLineButton")
        VerticalScrollBar.Name = ""
        VerticalScrollBar.Renderer = defaultScrollBarRenderer2
        VerticalScrollBar.TabIndex = 0
        VerticalScrollBarPolicy = FarPoint.Win.Spread.ScrollBarPolicy.AsNeeded
        CType(Me, ComponentModel.ISupportInitialize).EndInit()
        TextTipPolicy = FarPoint.Win.Spread.TextTipPolicy.Floating
        TextTipDelay = 1000
        Me.ResumeLayout(False)

    End Sub

    ''' <summary>
    ''' Zoom moves in fixed steps of 25, for example 100 becomes 125. There is no upper or lower
    ''' limit here.
    ''' </summary>
    Public Sub ZoomUp()
        Zoom += 25
    End Sub
    Public Sub ZoomDown()
        ' This undoes one ZoomUp step, so 125 goes back to 100.
        Zoom -= 25
    End Sub

    ''' <summary>
    ''' The zoom is stored as text under a per-user registry subkey built from application, form and
    ''' grid name. Zoom_Load reads it back from the same subkey.
    ''' </summary>
    Public Sub Zoom_Save()
        ' The grid part of the key starts as the control Name and may gain a suffix from Tag
        ' below.
        Dim mGridName As String = Me.Name
        Dim mFormName As String = ""
        Dim mApplicationName As String = ""
        ' Without a parent, the application and form parts of the key are empty strings, and the
        ' path keeps the empty segments between backslashes.
        If Not IsNothing(Me.Parent) Then
            mFormName = Me.Parent.Name
            mApplicationName = Me.Parent.ProductName
        End If
        ' The root hive is passed by name to _Registry_Scrivi and _Registry_Leggi and is not
        ' opened here.
        Dim userRoot As String = "HKEY_CURRENT_USER"

        Try
            ' Any exception from reading Tag is swallowed, and the key falls back to the plain
            ' Name.
            If Not IsNothing(Me.Tag) Then
                If Me.Tag.ToString.Length > 0 Then
                    ' The length test runs on the untrimmed Tag. A Tag of " A " gives "Griglia-A",
                    ' but a Tag of two spaces still appends and gives "Griglia-".
                    mGridName = mGridName & "-" & Me.Tag.ToString.Trim
                End If
            End If
        Catch ex As Exception

        End Try
        ' The six save and load methods build this subkey the same way. A save and its load only
        ' meet when Parent, Name and Tag are the same at both calls.
        Dim subName As String = "Software\GARVAREN Informatica srl\" & mApplicationName.Trim & "\" & mFormName.Trim & "\" & mGridName
        _Registry_Scrivi("Zoom", Zoom.ToString, userRoot, subName)
    End Sub
    Public Sub Zoom_Load()
        Dim mGridName As String = Me.Name
        ' Unlike Zoom_Save, this reads Parent with no check and outside any Try. Without a parent
        ' it throws to the caller before any registry read.
        Dim mFormName As String = Me.Parent.Name
        Dim mApplicationName As String = Me.Parent.ProductName
        Dim userRoot As String = "HKEY_CURRENT_USER"
        Try
            If Not IsNothing(Me.Tag) Then
                If Me.Tag.ToString.Length > 0 Then
                    mGridName = mGridName & "-" & Me.Tag.ToString.Trim
                End If
            End If
        Catch ex As Exception

        End Try
        Dim subName As String = "Software\GARVAREN Informatica srl\" & mApplicationName.Trim & "\" & mFormName.Trim & "\" & mGridName
        Dim mValue As String
        Dim mZoom As Integer
        Try
            ' If the read returns Nothing, the Length test below throws. The Catch then leaves
            ' Zoom as it was.
            mValue = _Registry_Leggi("Zoom", userRoot, subName)
            ' An empty read counts as no saved zoom and falls back to 100.
            If mValue.Length = 0 Then
                mValue = "100"
            End If
            ' A stored value outside the Int16 range, or one that is not a number, throws here.
            ' The Catch below then leaves Zoom unchanged.
            mZoom = Convert.ToInt16(mValue)
            Zoom = mZoom
        Catch ex As Exception

        End Try
    End Sub

    ''' <summary>
    ''' The width of each column of the active sheet is written under its own value name. Other
    ''' sheets are not saved.
    ''' </summary>
    Public Sub ColumnWidth_Save()
        Dim mGridName As String = Me.Name
        Dim mFormName As String = Me.Parent.Name
        Dim mApplicationName As String = Me.Parent.ProductName
        Dim i As Integer
        ' The count is taken once, before the loop. A sheet with no columns writes nothing.
        Dim c As Integer = Me.ActiveSheet.Columns.Count
        Dim userRoot As String = "HKEY_CURRENT_USER"
        Try
            If Not IsNothing(Me.Tag) Then
                If Me.Tag.ToString.Length > 0 Then
                    mGridName = mGridName & "-" & Me.Tag.ToString.Trim
                End If
            End If
        Catch ex As Exception

        End Try
        Dim subName As String = "Software\GARVAREN Informatica srl\" & mApplicationName.Trim & "\" & mFormName.Trim & "\" & mGridName
        Try
            ' Keys run from Colonna_0, so they use the zero-based index, not the one-based
            ' position used by GetValue and SetValue.
            For i = 0 To c - 1
                ' The whole loop is inside one Try, so a failed write at column i skips every
                ' later column. Columns already written stay in the registry.
                _Registry_Scrivi("Colonna_" & i.ToString, Me.ActiveSheet.Columns(i).Width, userRoot, subName)
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' This does the same as ColumnWidth_Save, but for row heights of the active sheet, under Riga_
    ''' value names.
    ''' </summary>
    Public Sub RowHeight_Save()
        Dim mGridName As String = Me.Name
        Dim mFormName As String = Me.Parent.Name
        Dim mApplicationName As String = Me.Parent.ProductName
        Dim i As Integer
        ' Only as many Riga_ keys as the sheet has rows now are written. Keys left from an
        ' earlier, longer sheet stay in the registry.
        Dim r As Integer = Me.ActiveSheet.Rows.Count
        Dim userRoot As String = "HKEY_CURRENT_USER"
        Try
            If Not IsNothing(Me.Tag) Then
                If Me.Tag.ToString.Length > 0 Then
                    mGridName = mGridName & "-" & Me.Tag.ToString.Trim
                End If
            End If
        Catch ex As Exception

        End Try
        Dim subName As String = "Software\GARVAREN Informatica srl\" & mApplicationName.Trim & "\" & mFormName.Trim & "\" & mGridName
        Try
            For i = 0 To r - 1
                ' A failing write ends the loop, so rows after it keep whatever was stored before.
                _Registry_Scrivi("Riga_" & i.ToString, Me.ActiveSheet.Rows(i).Height, userRoot, subName)
            Next
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' Widths are applied only to columns that exist when this runs, so it must be called after the
    ''' sheet has its columns. If five widths are stored and the sheet now has three columns, only
    ''' Colonna_0 to Colonna_2 are read.
    ''' </summary>
    Public Sub ColumnWidth_Load()
        Dim mGridName As String = Me.Name
        Dim mFormName As String = Me.Parent.Name
        Dim mApplicationName As String = Me.Parent.ProductName
        Dim i As Integer
        Dim c As Integer = Me.ActiveSheet.Columns.Count
        Dim userRoot As String = "HKEY_CURRENT_USER"
        Dim mValue As String
        Dim mcolonna As Integer
        Try
            If Not IsNothing(Me.Tag) Then
                If Me.Tag.ToString.Length > 0 Then
                    mGridName = mGridName & "-" & Me.Tag.ToString.Trim
                End If
            End If
        Catch ex As Exception

        End Try
        Dim subName As String = "Software\GARVAREN Informatica srl\" & mApplicationName.Trim & "\" & mFormName.Trim & "\" & mGridName
        Try
            ' Columns with no numeric stored value keep their current width. A value that passes
            ' IsNumeric but has a fraction or exceeds Int16 throws in Convert.ToInt16. The outer
            ' Catch then stops the loop for all later columns.
            For i = 0 To c - 1
                mValue = _Registry_Leggi("Colonna_" & i.ToString, userRoot, subName)
                If IsNumeric(mValue) Then
                    ' A stored "80" gives a width of 80.
                    mcolonna = Convert.ToInt16(mValue)
                    Try
                        ' This inner Try means a width the sheet rejects skips only this column,
                        ' not the rest.
                        Me.ActiveSheet.Columns(i).Width = mcolonna
                    Catch ex As Exception
                    End Try

                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' This mirrors ColumnWidth_Load for rows. The loop bound is the current row count, so stored
    ''' heights for rows beyond it are ignored.
    ''' </summary>
    Public Sub RowHeight_Load()
        Dim mGridName As String = Me.Name
        Dim mFormName As String = Me.Parent.Name
        Dim mApplicationName As String = Me.Parent.ProductName
        Dim i As Integer
        Dim r As Integer = Me.ActiveSheet.Rows.Count
        Dim userRoot As String = "HKEY_CURRENT_USER"
        Dim mValue As String
        Dim mRiga As Integer
        Try
            If Not IsNothing(Me.Tag) Then
                If Me.Tag.ToString.Length > 0 Then
                    mGridName = mGridName & "-" & Me.Tag.ToString.Trim
                End If
            End If
        Catch ex As Exception

        End Try
        Dim subName As String = "Software\GARVAREN Informatica srl\" & mApplicationName.Trim & "\" & mFormName.Trim & "\" & mGridName
        Try
            ' Rows with no numeric stored value keep their current height. A value that passes
            ' IsNumeric but has a fraction or exceeds Int16 throws in Convert.ToInt16. The outer
            ' Catch then stops the loop for all later rows.
            For i = 0 To r - 1
                mValue = _Registry_Leggi("Riga_" & i.ToString, userRoot, subName)
                If IsNumeric(mValue) Then
                    mRiga = Convert.ToInt16(mValue)
                    Try
                        ' A height the sheet rejects is skipped for this row only.
                        Me.ActiveSheet.Rows(i).Height = mRiga
                    Catch ex As Exception
                    End Try
                End If
            Next
        Catch ex As Exception
        End Try
    End Sub
    ''' <summary>
    ''' Returns Nothing when there is no sheet, the position is out of range, or an error is
    ''' swallowed. A null cell inside the range returns 0. A checkbox cell always returns 1 or 0.
    ''' </summary>
    Public Function GetValue(icol As Integer, irow As Integer) As Object
        ' The caller passes one-based positions. Only the values returned by _CheckRow and
        ' _CheckCol are used for the bounds test and cell access below.
        Dim myrow As Integer = _CheckRow(irow)
        Dim mycol As Integer = _CheckCol(icol)
        Dim ritorno As Object = Nothing
        Dim myvalue As Object
        Dim clickedCell As Boolean = False
        Try
            If Not IsNothing(Me.ActiveSheet) Then
                If Me.ActiveSheet.RowCount > myrow AndAlso Me.ActiveSheet.ColumnCount > mycol Then

                    ' The branch is chosen by matching the exact text of the cell type's ToString.
                    ' If GetCellType returns Nothing, ToString throws, and the Catch makes the
                    ' result Nothing.
                    If (Me.ActiveSheet.GetCellType(myrow, mycol)).ToString = "CheckBoxCellType" Then
                        ' _Row_Clicked and _Col_Clicked are compared with the raw irow and icol
                        ' arguments, not with the checked indices.
                        If _Row_Clicked = irow And _Col_Clicked = icol Then
                            clickedCell = True
                        End If
                        myvalue = Me.ActiveSheet.Cells(myrow, mycol).Value
                        ' The comparison is late-bound. A null value compares as not True and
                        ' gives 0. A value that cannot be compared with a Boolean throws, and the
                        ' function returns Nothing.
                        If myvalue = True Then
                            myvalue = 1
                        Else
                            myvalue = 0
                        End If
                        ritorno = Me.ActiveSheet.GetText(myrow, mycol)
                        ' The result is 1 if the value is True. It is also 1 if the text is
                        ' "True", unless this is the last clicked cell, where only the value
                        ' counts.
                        If (ritorno = "True" And clickedCell = False) Or myvalue = 1 Then
                            ritorno = 1
                        Else
                            ritorno = 0
                        End If
                    Else
                        ' All cell types other than checkbox return the sheet's stored value
                        ' unchanged, not its formatted text.
                        ritorno = Me.ActiveSheet.GetValue(myrow, mycol)
                    End If
                    If IsNothing(ritorno) Then ritorno = 0
                End If
            End If
        Catch ex As Exception
        End Try
        Return ritorno
    End Function

    ''' <summary>
    ''' Events fire only for positions inside the sheet. Any exception, including one thrown by a
    ''' handler, is swallowed without notice.
    ''' </summary>
    Public Sub SetValue(icol As Integer, irow As Integer, ivalue As Object)
        Try
            ' The checked indices are used for the bounds test and the writes. The cell type
            ' itself is read at irow - 1 and icol - 1.
            Dim myrow As Integer = _CheckRow(irow)
            Dim mycol As Integer = _CheckCol(icol)
            Dim type As String = ""
            If Not IsNothing(Me.ActiveSheet) Then
                If Me.ActiveSheet.Columns.Count > mycol AndAlso Me.ActiveSheet.Rows.Count > myrow Then
                    ' SetValueBeforeChange fires before the cell type is read. If reading the type
                    ' throws, the write and SetValueAfterChange are skipped, but the before event
                    ' has already fired.
                    RaiseEvent SetValueBeforeChange(Me, icol, irow)
                    type = (Me.ActiveSheet.GetCellType(irow - 1, icol - 1)).ToString
                    ' Each listed type gets the same plain write. The list only decides which
                    ' types skip the date handling in Case Else, so adding a type here removes it
                    ' from that handling.
                    Select Case type
                        Case "TextCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "BarCodeCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "CheckBoxCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "ColorPickerCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "ComboBoxCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "EditBaseCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "HyperLinkCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "ImageCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "ListBoxCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "MultiColumnComboBoxCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "MultiOptionCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "ProgressCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "RichTextCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "CurrencyCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "NumberCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "GeneralCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "PercentCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        Case "RegularExpressionCellType"
                            Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                        ' Cell types not listed above, date cells among them, end up here.
                        Case Else
                            ' IsDate also accepts strings that parse as dates. Values that are not
                            ' dates go to the plain write in the Else branch.
                            If IsDate(ivalue) Then
                                ' Any date up to and including 1 Jan 1900 is stored as 1 Jan 2000.
                                ' Both literals read the same whether the culture puts the day or
                                ' the month first.
                                If ivalue <= CDate("01/01/1900") Then
                                    ivalue = CDate("01/01/2000")
                                End If
                                Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                            Else
                                Me.ActiveSheet.SetValue(myrow, mycol, ivalue)
                            End If
                    End Select
                    ' Autosize runs after every successful write and before SetValueAfterChange,
                    ' so handlers see the new size.
                    CellAutoSize(mycol, myrow)
                    ' Both change events carry the one-based icol and irow exactly as the caller
                    ' passed them, not the checked indices.
                    RaiseEvent SetValueAfterChange(Me, icol, irow)
                End If
            End If
        Catch ex As Exception
        End Try
    End Sub

    ''' <summary>
    ''' This is the text counterpart of GetValue. It uses the same one-based positions, but returns
    ''' a String instead of an Object.
    ''' </summary>
    Public Function GetText(icol As Integer, irow As Integer) As String
        Dim myrow As Integer = _CheckRow(irow)
        Dim mycol As Integer = _CheckCol(icol)
        ' It starts as an empty string, so a position outside the sheet falls through and returns
        ' "".
        Dim ritorno As String = ""
        Dim mType As String
        Try
            If Not IsNothing(Me.ActiveSheet) Then
                ' The cell type is read before the bounds test on the next lines. Any exception
                ' from that read ends in the Catch, which also returns "".
                If Not IsNothing((Me.ActiveSheet.GetCellType(irow - 1, icol - 1)).ToString) Then
                    If Me.ActiveSheet.Columns.Count > mycol AndAlso Me.ActiveSheet.Rows.Count > myrow Then
                        mType = (Me.ActiveSheet.GetCellType(irow - 1, icol - 1)).ToString
                        ' For combo cells this returns the stored Value, which can differ from the
                        ' text shown in the cell.
                        If mType = "ComboBoxCellType" Then
                            ritorno = Me.ActiveSheet.Cells(irow - 1, icol - 1).Value
                        Else
                            ' Every other cell type returns the formatted text the sheet shows for
                            ' that cell.
                            ritorno = Me.ActiveSheet.GetText(myrow, mycol)
                        End If
                    End If
                Else
                    ritorno = ""
                End If
            End If
        Catch ex As Exception
            ' Any failure, including in GetCellType or in converting a combo value to a String,
            ' makes the result an empty string.
            ritorno = ""
        End Try
        ' Callers never receive Nothing. Errors, a missing sheet and an out-of-range position all
        ' return an empty string.
        If IsNothing(ritorno) Then ritorno = ""
        Return ritorno
    End Function

End Class
