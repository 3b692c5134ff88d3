Imports BrateNo.Common.Core.Extensions

Public Class CustomDatePickerTests
    ''' <summary>
    ''' Acts as a key typed in the picker: it puts the text in the inner box, raises that box's
    ''' protected OnKeyDown by reflection, and returns the picker's Text, which holds the expanded
    ''' date or is empty.
    ''' </summary>
    Private Shared Function Expand(picker As CustomDatePicker, text As String, key As Keys) As String
        picker.DateTextBox.Text = text
        Raise(picker.DateTextBox, "OnKeyDown", New KeyEventArgs(key))
        Return picker.Text
    End Function

    <Fact>
    Public Sub ShortcutsAndDigitsExpandOnTabEnterAndLeave()
        Dim picker As New CustomDatePicker
        Dim other As New TextBox With {.Top = 40}
        Using ShowOnForm(picker, other)
            Dim today As Date = Date.Today
            ' DayOfWeek as a number counts from Sunday as 0, so AddDays(-dow) is this week's
            ' Sunday and AddDays(3 - dow) is its Wednesday.
            Dim dow As Integer = today.DayOfWeek
            Dim month As New Date(today.Year, today.Month, 1)
            ' The suffix counts in the shortcut's own unit. On Wednesday 12/16/2026 (dow 3), SAT-1
            ' is 12/18, one day before Saturday, and EOW+1 is 12/26, next week's Saturday. Digits
            ' read as month and day with an optional two- or four-digit year, and a time is left
            ' out of the text.
            Dim expected As New Dictionary(Of String, Date) From {
                {"t", today}, {"T+3", today.AddDays(3)}, {"Y", today.AddDays(-1)},
                {"SUN", today.AddDays(-dow)}, {"WED", today.AddDays(3 - dow)}, {"SAT-1", today.AddDays(5 - dow)},
                {"SOY+1", New Date(today.Year + 1, 1, 1)}, {"EOY", New Date(today.Year, 12, 31)},
                {"SOW", today.AddDays(-dow)}, {"EOW+1", today.AddDays(13 - dow)},
                {"SOM-1", month.AddMonths(-1)}, {"EOM+2", month.AddMonths(3).AddDays(-1)},
                {"1225", New Date(today.Year, 12, 25)}, {"031526", #3/15/2026#}, {"03152027", #3/15/2027#},
                {"12/1/2026 10:30", #12/1/2026#}}
            For Each pair In expected
                Assert.Equal(pair.Value.ToShortDateString, Expand(picker, pair.Key, Keys.Tab))
            Next
            ' Text that reads as no date, such as these letters or February 30th in 0230, leaves
            ' the box empty.
            Assert.Equal("", Expand(picker, "abc", Keys.Tab))
            Assert.Equal("", Expand(picker, "0230", Keys.Tab))

            Assert.Equal(today.ToShortDateString, Expand(picker, "T", Keys.Enter))
            ' Leaving the box expands too: focus moves to the other box, and DoEvents lets the
            ' focus messages be handled before Text is read.
            picker.DateTextBox.Focus()
            picker.DateTextBox.Text = "Y"
            other.Focus()
            Application.DoEvents()
            Assert.Equal(today.AddDays(-1).ToShortDateString, picker.Text)
        End Using
    End Sub

    <Fact>
    Public Sub IconAndSpaceOpenTheCalendarAndAPickedDayFillsTheBox()
        Dim picker As New CustomDatePicker
        Dim senders As New List(Of Object)
        AddHandler picker.TextChanged, Sub(sender, e) senders.Add(sender)
        Using ShowOnForm(picker)
            Raise(picker.CalendarPictureBox, "OnClick", EventArgs.Empty)
            ' The calendar is hosted by the Popup, so its Parent is the drop-down, whose Visible
            ' shows whether it is open. The second icon click closes it, and Space in the text box
            ' opens it again.
            Dim popup As Control = picker._calendarControl.Parent
            Assert.IsType(Of Popup)(popup)
            Assert.True(popup.Visible)
            Raise(picker.CalendarPictureBox, "OnClick", EventArgs.Empty)
            Assert.False(popup.Visible)
            Raise(picker.DateTextBox, "OnKeyDown", New KeyEventArgs(Keys.Space))
            Assert.True(popup.Visible)

            ' A day picked in the month calendar is written as MM/dd/yyyy under the en-US culture
            ' that ShowOnForm sets. Picking also closes the drop-down and raises TextChanged with
            ' the picker, not its inner box, as sender.
            Raise(picker._calendarControl.Controls("MainCalendar"), "OnDateSelected", New DateRangeEventArgs(#12/24/2026#, #12/24/2026#))
            Assert.Equal("12/24/2026", picker.Text)
            Assert.False(popup.Visible)
            Assert.NotEmpty(senders)
            Assert.All(senders, Sub(sender) Assert.Same(picker, sender))
        End Using
    End Sub

    <Fact>
    Public Sub TextAndDateKeepTheRulesOfMaxDateTimeAndDefaultDate()
        ' DefaultDate fills the box when shown. A text after MaxDate is refused, leaving the box
        ' empty with HasDate False and Date Nothing.
        Dim picker As New CustomDatePicker With {.MaxDate = #12/31/2026#, .DefaultDate = "12/16/2026"}
        Dim longDate As New CustomDatePicker With {.AllowLongDate = True}
        Using ShowOnForm(picker, longDate)
            Assert.Equal("12/16/2026", picker.Text)

            picker.Text = "01/05/2027"
            Assert.Equal("", picker.Text)
            Assert.False(picker.HasDate)
            Assert.Null(picker.Date)

            ' The time is kept in Date but left out of the text unless AllowLongDate is set, as
            ' the second picker shows. DateOnly drops it.
            picker.Text = "12/16/2026 10:00:00"
            Assert.Equal("12/16/2026", picker.Text)
            Assert.Equal(#12/16/2026 10:00:00 AM#, picker.Date.Value)
            Assert.Equal(#12/16/2026#, picker.DateOnly.Value)
            Assert.True(picker.HasDate)

            picker.Date = #1/1/2027#
            Assert.Equal("", picker.Text)
            picker.Date = #12/20/2026 8:00:00 PM#
            ' Writing Date back to itself must keep its 8 PM time.
            picker.Date = picker.Date
            Assert.Equal(#12/20/2026 8:00:00 PM#, picker.Date.Value)

            longDate.Text = "12/16/2026 10:00:00 AM"
            Assert.Equal("12/16/2026 10:00:00 AM", longDate.Text)
        End Using
    End Sub

    <Fact>
    Public Sub DisablingHidesTheIconAndTheBoxFillsTheControl()
        Dim picker As New CustomDatePicker
        Using ShowOnForm(picker)
            picker.Enabled = False
            Assert.False(picker.CalendarPictureBox.Visible)
            Assert.Equal(picker.Width, picker.DateTextBox.Width)
            picker.Enabled = True
            Assert.True(picker.CalendarPictureBox.Visible)
            ' When enabled, the icon takes 23 pixels of the width; when disabled, it is hidden and
            ' the box spans the whole control.
            Assert.Equal(picker.Width - 23, picker.DateTextBox.Width)
        End Using
    End Sub

    <Fact>
    Public Sub CalendarRaisesTheChosenDayAndBoldsToday()
        Dim calendar As New CalendarControl
        Dim chosen As Date
        AddHandler calendar.DateSelected, Sub(startDate, endDate) chosen = startDate
        Using ShowOnForm(calendar)
            Dim month As MonthCalendar = calendar.Controls("MainCalendar")
            Assert.Equal(Date.Today, Assert.Single(month.BoldedDates).Date)
            Raise(month, "OnDateSelected", New DateRangeEventArgs(#12/3/2026#, #12/3/2026#))
            Assert.Equal(#12/3/2026#, chosen)
        End Using
    End Sub

    <Fact>
    Public Sub WeeksRunSundayToSaturdayAndMonthsEndOnTheirLastDay()
        Assert.Equal(#12/13/2026#, #12/16/2026 3:00:00 PM#.BeginningOfWeek)
        Assert.Equal(#12/19/2026#, #12/16/2026#.EndOfWeek)
        ' A Sunday stays where it is and a Saturday goes back six days, so a week runs Sunday to
        ' Saturday.
        Assert.Equal(#12/13/2026#, #12/13/2026#.BeginningOfWeek)
        Assert.Equal(#12/13/2026#, #12/19/2026#.BeginningOfWeek)
        Assert.Equal(#12/1/2026#, #12/16/2026#.BeginningOfMonth)
        Assert.Equal(#12/31/2026#, #12/16/2026#.EndOfMonth)
        Assert.Equal(#2/29/2028#, #2/10/2028#.EndOfMonth)
    End Sub
End Class
