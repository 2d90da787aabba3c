''' <summary>
''' The calendar that F4 opens in a date cell: the person picks a day and confirms it with OK, which
''' closes the dialog with DialogResult.OK; Cancel or Escape closes it without a date.
''' </summary>
Public Class frmCalendario
    Inherits Form

    Private ReadOnly _calendar As New MonthCalendar With {.MaxSelectionCount = 1, .Location = New Point(4, 4)}

    Public Sub New(location As Point, grid As milaBex)
        Text = "Calendario"
        FormBorderStyle = FormBorderStyle.FixedDialog
        MinimizeBox = False
        MaximizeBox = False
        ShowInTaskbar = False
        StartPosition = FormStartPosition.Manual
        Me.Location = location
        Dim ok As New Button With {.Text = "OK", .DialogResult = DialogResult.OK}
        Dim cancel As New Button With {.Text = "Annulla", .DialogResult = DialogResult.Cancel}
        Controls.Add(_calendar)
        ok.Location = New Point(4, _calendar.Bottom + 6)
        cancel.Location = New Point(ok.Right + 6, ok.Top)
        Controls.AddRange({ok, cancel})
        AcceptButton = ok
        CancelButton = cancel
        ClientSize = New Size(Math.Max(_calendar.Right, cancel.Right) + 4, ok.Bottom + 6)
        AddHandler _calendar.DateSelected, Sub() DialogResult = DialogResult.OK
        If grid IsNot Nothing Then Font = grid.Font
    End Sub

    Public Property SelectedDate As Date
        Get
            Return _calendar.SelectionStart
        End Get
        Set(value As Date)
            ' A date that the calendar cannot show opens it on today.
            If value < _calendar.MinDate OrElse value > _calendar.MaxDate Then value = Today
            _calendar.SetDate(value)
        End Set
    End Property
End Class
