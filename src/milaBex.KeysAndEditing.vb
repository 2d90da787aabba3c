' Filters keyboard, mouse, zoom, focus and editing events of the spreadsheet grid and re-raises
' them through the control's own events. Key events reach subscribers only when the active sheet
' is in Normal operation mode, except where the _AllowKey flags let KeyDown through in other
' modes. Entering edit mode remaps F4 and F2 and attaches _KeyDown to the editing control, so keys
' typed inside the cell editor pass the same filter. Leaving edit mode detaches that handler, so
' the two handlers must stay paired. Edit errors on date cells are repaired by reformatting the
' editor text and writing it back to the active cell.
Imports System.Math
Imports FarPoint.Win.Spread
Imports FarPoint.Win.Spread.CellType
Imports System.ComponentModel
Imports Microsoft.Win32

Partial Public Class milaBex
    Inherits FarPoint.Win.Spread.FpSpread

  Implements FarPoint.Win.Spread.CellType.ICellType

#Region "Variabili Private usate dalle propieta'"
#End Region

#Region "Eventi"




  ''' <summary>
  ''' Decides whether a key press is forwarded to KeyDown subscribers, both for the grid and, during
  ''' editing, for the editing control. Returning without raising only hides the key from
  ''' subscribers, because e.Handled is not set here.
  ''' </summary>
  Private Sub _KeyDown(ByVal sender As Object, ByVal e As KeyEventArgs)

    ' The comparison binds before And, so this reads Control And (KeyCode = C). Ctrl+C is
    ' forwarded in every mode before the function-key checks run, and so is any key when
    ' _AllowKeyPress_InReadOnlyMode is True.
    If (e.Control And e.KeyCode = Keys.C) Or _AllowKeyPress_InReadOnlyMode Then
      RaiseEvent KeyDown(sender, e)
      Return
    End If
    Select Case e.KeyCode

      ' Every function-key case follows the same rule: forward the key in Normal mode, or in any
      ' other mode when that key's own _AllowKeyFn_InReadOnlyMode flag is set. Otherwise the
      ' Select ends with no event raised. For example, on a read-only sheet with only the F5 flag
      ' on, F5 is forwarded and F6 is dropped.
      Case Keys.F1
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF1_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      Case Keys.F2
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF2_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      Case Keys.F3
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF3_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      Case Keys.F4
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF4_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      Case Keys.F5
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF5_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      Case Keys.F6
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF6_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      Case Keys.F7
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF7_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      Case Keys.F8
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF8_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      Case Keys.F9
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF9_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      Case Keys.F10
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF10_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      Case Keys.F11
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF11_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      Case Keys.F12
        If Me.ActiveSheet.OperationMode = OperationMode.Normal Or _AllowKeyF12_InReadOnlyMode Then
          RaiseEvent KeyDown(sender, e)
          Exit Sub
        End If

      ' Keys other than F1 to F12 are always forwarded, whatever the operation mode.
      Case Else
        RaiseEvent KeyDown(sender, e)

    End Select
  End Sub


  ''' <summary>
  ''' Unlike KeyDown, key-up and character events have no per-key overrides and reach subscribers
  ''' only in Normal mode.
  ''' </summary>
  Private Sub _KeyUp(ByVal sender As Object, ByVal e As KeyEventArgs)
    If Me.ActiveSheet.OperationMode = OperationMode.Normal Then RaiseEvent KeyUp(sender, e)
  End Sub

  Private Sub _KeyPress(ByVal sender As Object, ByVal e As KeyPressEventArgs)
    If Me.ActiveSheet.OperationMode = OperationMode.Normal Then
      RaiseEvent KeyPress(sender, e)
    End If
  End Sub

  ''' <summary>
  ''' Runs when a cell editor opens.
  ''' </summary>
  Private Sub _EditModeOn(ByVal sender As Object, ByVal e As EventArgs)

    'riabilito il comportamento da tasto F4
    Dim inputMapAncestor As InputMap = Me.GetInputMap(InputMapMode.WhenAncestorOfFocused)
    ' In the ancestor-of-focused map, F4 is bound to no action, so the grid itself does nothing
    ' with F4 while the editor has focus.
    inputMapAncestor.Put(New Keystroke(Keys.F4, Keys.None), SpreadActions.None)

    'riabilito il comportamento da tasto F2
    Dim inputMapEditing As InputMap = Me.GetInputMap(InputMapMode.WhenFocused)
    ' In the focused map, F2 is bound to StartEditing.
    inputMapEditing.Put(New Keystroke(Keys.F2, Keys.None), SpreadActions.StartEditing)

    ' The editor receives keystrokes itself, so without this handler its keys would bypass the
    ' filter in _KeyDown. _EditModeOff removes the handler again, so each edit session adds only
    ' one subscription.
    AddHandler Me.EditingControl.KeyDown, AddressOf _KeyDown
    RaiseEvent EditModeOn(sender, e)
  End Sub

  Private Sub _EditModeOff(ByVal sender As Object, ByVal e As EventArgs)
    ' Must mirror the AddHandler in _EditModeOn; without it, each later edit session would raise
    ' KeyDown once more for every keystroke.
    RemoveHandler Me.EditingControl.KeyDown, AddressOf _KeyDown
    RaiseEvent EditModeOff(sender, e)
  End Sub

  ''' <summary>
  ''' Mouse events are forwarded unfiltered, with the original sender.
  ''' </summary>
  Private Sub _MouseClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    RaiseEvent MouseClick(sender, e)
  End Sub

  Private Sub _MouseDoubleClick(ByVal sender As Object, ByVal e As System.Windows.Forms.MouseEventArgs)
    RaiseEvent MouseDoubleClick(sender, e)
  End Sub

  Private Sub _milaBex_UserZooming(ByVal sender As Object, ByVal e As ZoomEventArgs)
    ' Converts the zoom factor to a whole percentage: a factor of 1.25 gives 125 and 0.5 gives 50,
    ' with CInt rounding any fraction to an integer.
    Zoom = CInt(Me.ZoomFactor * 100)
  End Sub
  Private Sub _milaBex_ColumnDragMove(ByVal sender As Object, ByVal e As DragMoveEventArgs)

  End Sub
  Private Sub _milaBex_ColumnDragMoveCompleted(ByVal sender As Object, ByVal e As DragMoveCompletedEventArgs)

  End Sub
  ''' <summary>
  ''' Removes the active cell's highlight through _CellColorDisable when
  ''' _cell_HighlightDisableOnLostfocus is set. The sender's active column and row are read
  ''' late-bound.
  ''' </summary>
  Private Sub _milaBex_LostFocus(ByVal sender As Object, ByVal e As EventArgs)
    ' Skips the reset while the control still reports focus at this point.
    If Me.Focused = False Then
      If _cell_HighlightDisableOnLostfocus Then
        _CellColorDisable(sender.activecol, sender.activerow)
      End If
    End If
  End Sub

  ''' <summary>
  ''' Looks up the type of the active cell on entry. The cast and the lookup run inside a Try whose
  ''' Catch discards any exception, so entering a cell never passes an error to the caller.
  ''' </summary>
  Private Sub _milaBex_EnterCell(ByVal sender As Object, ByVal e As EnterCellEventArgs)
    Try


      Dim g As milaBex = CType(sender, milaBex)

      'prendo il tipo di cella
      Select Case (g.Cell_Type(sender.activecol, sender.activerow))
        Case milaBex.CellTypeConstants.CellTypeDate


        Case milaBex.CellTypeConstants.CellTypeEdit


        Case milaBex.CellTypeConstants.CellTypeFloat


        Case milaBex.CellTypeConstants.CellTypeText


        Case milaBex.CellTypeConstants.CellTypePic


        Case milaBex.CellTypeConstants.CellTypeStaticText


        Case milaBex.CellTypeConstants.CellTypeTime


        Case milaBex.CellTypeConstants.CellTypeButton


        Case milaBex.CellTypeConstants.CellTypeComboBox


        Case milaBex.CellTypeConstants.CellTypePicture


        Case milaBex.CellTypeConstants.CellTypeCheckBox


        Case milaBex.CellTypeConstants.CellTypeCurrency


        Case milaBex.CellTypeConstants.CellTypePercent


        Case milaBex.CellTypeConstants.CellTypeNumber


        Case milaBex.CellTypeConstants.CellTypeScientific


        Case milaBex.CellTypeConstants.CellTypeBarcode


        Case milaBex.CellTypeConstants.CellTypeColorPicker


        Case milaBex.CellTypeConstants.CellTypeHyperLink


        Case milaBex.CellTypeConstants.CellTypeListBox


        Case milaBex.CellTypeConstants.CellTypeMultiOption


        Case milaBex.CellTypeConstants.CellTypeMultiColumnComboBox


        Case milaBex.CellTypeConstants.CellTypeProgressBar


        Case milaBex.CellTypeConstants.CellTypeRichText


        Case milaBex.CellTypeConstants.CellTypeSlider


        Case milaBex.CellTypeConstants.CellTypeGeneral


        Case milaBex.CellTypeConstants.CellTypeMask


        Case milaBex.CellTypeConstants.CellTypeRegularExpression


        Case milaBex.CellTypeConstants.CellTypeEmpty


        Case milaBex.CellTypeConstants.CellTypeUnknow


      End Select

    Catch ex As Exception

    End Try
  End Sub


  Private Sub milaBex_Validated(ByVal sender As System.Object, ByVal e As System.EventArgs)

  End Sub

  Private Sub milaBex_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs)

  End Sub

  Private Sub milaBex_EditChange(ByVal sender As Object, ByVal e As Spread.EditorNotifyEventArgs)

  End Sub



  ''' <summary>
  ''' Repairs date cells after an edit error by rebuilding the value from the editor's text. For
  ''' other cell types, nothing is changed here.
  ''' </summary>
  Private Sub milaBex_EditError(ByVal sender As Object, ByVal e As Spread.EditErrorEventArgs)
    Dim vCellTypeConstants As milaBex.CellTypeConstants
    Try


      ' sender is cast to milaBex for Cell_Type, but its activecol and activerow are read
      ' late-bound.
      vCellTypeConstants = CType(sender, milaBex).Cell_Type(sender.activecol, sender.activerow)
      Select Case vCellTypeConstants
        Case milaBex.CellTypeConstants.CellTypeDate
          ' When EditError equals 1, the date repair is skipped and the cell keeps its current
          ' value.
          If e.EditError = 1 Then
            Exit Select
          End If

          Dim wdata As Object
          ' FormatText is the text as shown in the editor. The cast requires the editor to derive
          ' from SuperEditBase; if it does not, the exception is caught below and nothing is
          ' written.
          wdata = CType(CType(sender, FpSpread).EditingControl(), FarPoint.Win.SuperEditBase).FormatText
          ' The result of _Check_Date replaces the raw text, and that result is what setvalue then
          ' writes into the active cell of the same grid.
          wdata = _Check_Date(wdata)
          CType(sender, milaBex).setvalue(sender.activecol, sender.activerow, wdata)

        Case milaBex.CellTypeConstants.CellTypeEdit


        Case milaBex.CellTypeConstants.CellTypeFloat


        Case milaBex.CellTypeConstants.CellTypeText


        Case milaBex.CellTypeConstants.CellTypePic


        Case milaBex.CellTypeConstants.CellTypeStaticText


        Case milaBex.CellTypeConstants.CellTypeTime


        Case milaBex.CellTypeConstants.CellTypeButton


        Case milaBex.CellTypeConstants.CellTypeComboBox


        Case milaBex.CellTypeConstants.CellTypePicture


        Case milaBex.CellTypeConstants.CellTypeCheckBox


        Case milaBex.CellTypeConstants.CellTypeCurrency


        Case milaBex.CellTypeConstants.CellTypePercent


        Case milaBex.CellTypeConstants.CellTypeNumber


        Case milaBex.CellTypeConstants.CellTypeScientific


        Case milaBex.CellTypeConstants.CellTypeBarcode


        Case milaBex.CellTypeConstants.CellTypeColorPicker


        Case milaBex.CellTypeConstants.CellTypeHyperLink


        Case milaBex.CellTypeConstants.CellTypeListBox


        Case milaBex.CellTypeConstants.CellTypeMultiOption


        Case milaBex.CellTypeConstants.CellTypeMultiColumnComboBox


        Case milaBex.CellTypeConstants.CellTypeProgressBar


        Case milaBex.CellTypeConstants.CellTypeRichText


        Case milaBex.CellTypeConstants.CellTypeSlider


        Case milaBex.CellTypeConstants.CellTypeGeneral


        Case milaBex.CellTypeConstants.CellTypeMask


        Case milaBex.CellTypeConstants.CellTypeRegularExpression


        Case milaBex.CellTypeConstants.CellTypeEmpty


        Case milaBex.CellTypeConstants.CellTypeUnknow


      End Select

    Catch ex As Exception

    End Try
  End Sub

  Private Sub milaBex_EditingCanceled(ByVal sender As System.Object, ByVal e As System.EventArgs)

  End Sub




  Private Sub milaBex_EditingStopped(ByVal sender As Object, ByVal e As EventArgs)

  End Sub


  Private Sub milaBex_Error(ByVal sender As System.Object, ByVal e As FarPoint.Win.Spread.ErrorEventArgs)


  End Sub


#End Region

End Class
