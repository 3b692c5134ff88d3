Imports System.Globalization
Imports BrateNo.Services
Imports DevExpress.XtraGauges.Win
Imports DevExpress.XtraGauges.Win.Gauges.Digital

Public Class DigitalClockTests
    Public Sub New()
        Threading.Thread.CurrentThread.CurrentCulture = New CultureInfo("en-US")
    End Sub

    Private Shared Function Gauge(clock As DigitalClock) As DigitalGauge
        Return DirectCast(clock.Controls.Find("gaugeControl1", True).Single(), GaugeControl).Gauges.Single()
    End Function

    <Fact>
    Public Sub LocalTimeShowsNowAndTheDayAndTheGaugeNeverShrinks()
        Using clock As New DigitalClock("", False)
            Dim shown As Date = Date.Parse(Gauge(clock).Text)
            Assert.InRange((Date.Now - shown).TotalSeconds, -1, 2)
            Assert.Equal(Gauge(clock).Text.Replace(":", "").Length, Gauge(clock).DigitCount)
            Assert.Equal($"{shown.DayOfWeek}, {CultureInfo.CurrentCulture.DateTimeFormat.GetMonthName(shown.Month)} {shown.Day}",
                         clock.Controls.Find("LabelDate", True).Single().Text)

            Gauge(clock).DigitCount = 20
            clock.UpdateTime()
            Assert.Equal(20, Gauge(clock).DigitCount)
        End Using
    End Sub

    ''' <summary>
    ''' BRATENO_CONNECTION_STRING points at the PostgreSQL server on this machine.
    ''' </summary>
    <Fact>
    Public Sub ServerTimeIsAskedOnceThenCountedOnEachTick()
        Dim connection As String = Environment.GetEnvironmentVariable("BRATENO_CONNECTION_STRING")
        Dim before As Date = New UtilitiesService(connection).GetServerDateAndTime()
        Using clock As New DigitalClock(connection, True)
            Dim start As Date = Date.Parse(Gauge(clock).Text)
            Assert.InRange((start.TimeOfDay - before.TimeOfDay).TotalSeconds, -1, 2)

            ' A second query would fail on a port where nothing listens.
            clock.DatabaseConnectionString = "Host=127.0.0.1;Port=1"
            For tick As Integer = 1 To 3661
                clock.OnTimerTick(Nothing, Nothing)
            Next
            Assert.Equal(start.AddSeconds(3661).ToLongTimeString, Gauge(clock).Text)
        End Using
    End Sub
End Class
