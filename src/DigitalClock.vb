Imports System.ComponentModel

''' <summary>
''' Shows the time in the digital gauge and the weekday, month and day in the label above it, from
''' local time or from the database server.
''' </summary>
Public Class DigitalClock
    <Browsable(True), EditorBrowsable(EditorBrowsableState.Always), Category("Data"), Description("The start date/time you want the clock to use"), DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)>
    Public Property UseServerDateAndTime As Boolean
    Private _lockTimerCounter As Integer = 0
    Private _serverTimeRetrieved As Boolean
    Private _startTime As DateTime
    Private _sinceStartTime As Stopwatch
    Public Property DatabaseConnectionString As String

    Public Sub New(connection As String, useServerTime As Boolean)
        ' This call is required by the designer.
        InitializeComponent()
        ' Add any initialization after the InitializeComponent() call.
        DatabaseConnectionString = connection
        UseServerDateAndTime = useServerTime
        ' The designer's 500 ms is overridden: the clock shows whole seconds.
        clockTimer.Interval = 1000
        clockTimer.Start()
        ' Runs one tick at once so the display, and the single server query, do not wait for the
        ' first interval.
        OnTimerTick(Nothing, Nothing)
    End Sub
    Public Sub OnTimerTick(sender As Object, e As EventArgs) Handles clockTimer.Tick
        ' A tick that arrives while UpdateTime is still running is skipped.
        If _lockTimerCounter = 0 Then
            _lockTimerCounter += 1
            UpdateTime()
            _lockTimerCounter -= 1
        End If
    End Sub
    Public Sub UpdateTime()
        Dim theTime As DateTime = _GetTime()
        Dim dateString As String = theTime.ToLongTimeString()
        ' Grows the gauge to fit the culture's time format and never shrinks it; "2:05:09 PM"
        ' counts 8.
        If GetStringLength(dateString) > digitalGauge2.DigitCount Then
            digitalGauge2.DigitCount = GetStringLength(dateString)
        End If
        digitalGauge2.Text = dateString

        LabelDate.Text = $"{theTime.DayOfWeek.ToString()}, {MonthName(theTime.Month)} {theTime.Day}"
    End Sub
    Public Function GetStringLength(str As String) As Integer
        Dim count As Integer = 0
        For i As Integer = 0 To str.Length - 1
            If str(i) <> ":"c Then
                count += 1
            End If
        Next
        Return count
    End Function
    ''' <summary>
    ''' In server mode the server is queried only once. Later values are that reply plus the time
    ''' elapsed since, however late the ticks come, so 09:59:30 plus 45 seconds gives 10:00:15.
    ''' </summary>
    Private Function _GetTime() As DateTime
        Dim todaysDate As DateTime = DateTime.Now
        If UseServerDateAndTime Then
            If (_serverTimeRetrieved) Then
                todaysDate = _startTime.Add(_sinceStartTime.Elapsed)
            Else
                Dim util As New Services.UtilitiesService(DatabaseConnectionString)
                todaysDate = util.GetServerDateAndTime()
                _startTime = todaysDate
                _sinceStartTime = Stopwatch.StartNew()
                _serverTimeRetrieved = True
            End If
        End If
        Return todaysDate
    End Function

    Private Sub DigitalClock_Disposed(sender As Object, e As EventArgs) Handles Me.Disposed
        clockTimer.Stop()
        clockTimer = Nothing
    End Sub
End Class
