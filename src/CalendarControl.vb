''' <summary>
''' Re-raises MainCalendar's range selections as a DateSelected event with the start and end dates,
''' and bolds today's date on load.
''' </summary>
Public Class CalendarControl
  Public Delegate Sub DateSelectedEventHandler(startDate As Date, endDate As Date)
  Public Event DateSelected As DateSelectedEventHandler

  Public Property AllowMultiSelect As Boolean = False

  Private Sub MainCalendar_DateSelected(sender As Object, e As DateRangeEventArgs) Handles MainCalendar.DateSelected
    ' Subscribers get the two dates directly instead of DateRangeEventArgs.
    RaiseEvent DateSelected(e.Start, e.End)
  End Sub

  Private Sub CalendarControl_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' Replaces any bolded dates with only today.
    MainCalendar.BoldedDates = New DateTime() {Now}
  End Sub

End Class
