Imports System.Globalization
Imports BrateNo.Services
Imports DevExpress.XtraGauges.Win
Imports DevExpress.XtraGauges.Win.Gauges.Digital

Public Class DigitalClockTests
    Public Sub New()
        ' xUnit builds a new instance for each test, so this sets en-US before each one.
        ' Date.Parse of the gauge text and the month name in the date label both depend on it.
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
    End Sub

    Private Shared Function Gauge(clock As DigitalClock) As DigitalGauge
        ' Finds the gauge control by name at any depth and takes its only gauge. Single throws if
        ' there is not exactly one.
        Return DirectCast(clock.Controls.Find("gaugeControl1", True).Single(), GaugeControl).Gauges.Single()
    End Function

    <Fact>
    Public Sub LocalTimeShowsNowAndTheDayAndTheGaugeNeverShrinks()
        Using clock As New DigitalClock("", False)
            Dim shown As Date = Date.Parse(Gauge(clock).Text)
            Assert.InRange((Date.Now - shown).TotalSeconds, -1, 2)
            ' DigitCount fits the text without its colons, so a text of 10:30:15 would need 6.
            Assert.Equal(Gauge(clock).Text.Replace(":", "").Length, Gauge(clock).DigitCount)
            Assert.Equal($"{shown.DayOfWeek}, {CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(shown.Month)} {shown.Day}",
                         clock.Controls.Find("LabelDate", True).Single().Text)

            ' UpdateTime keeps a DigitCount larger than the text needs.
            Gauge(clock).DigitCount = 20
            clock.UpdateTime()
            Assert.Equal(20, Gauge(clock).DigitCount)
        End Using
    End Sub

    ''' <summary>
    ''' BRATENO_CONNECTION_STRING points at the PostgreSQL server on this machine.
    ''' </summary>
    <Fact>
    Public Sub ServerTimeIsAskedOnceThenMovesWithTheTimeElapsed()
        Dim connection As String = Environment.GetEnvironmentVariable("BRATENO_CONNECTION_STRING")
        Dim server As New UtilitiesService(connection)
        Dim before As Date = server.GetServerDateAndTime()
        Using clock As New DigitalClock(connection, True)
            Dim start As Date = Date.Parse(Gauge(clock).Text)
            Assert.InRange((start.TimeOfDay - before.TimeOfDay).TotalSeconds, -1, 2)

            ' A second query would fail on a port where nothing listens. Ticks that come in a
            ' burst, or late, do not move the clock away from the server's time.
            clock.DatabaseConnectionString = "Host=127.0.0.1;Port=1"
            For tick As Integer = 1 To 60
                clock.OnTimerTick(Nothing, Nothing)
            Next
            Threading.Thread.Sleep(2000)
            clock.OnTimerTick(Nothing, Nothing)
            Dim shown As Date = Date.Parse(Gauge(clock).Text)
            Assert.InRange((shown.TimeOfDay - server.GetServerDateAndTime().TimeOfDay).TotalSeconds, -1.5, 1)
        End Using
    End Sub
End Class
