Imports System.Runtime.CompilerServices

Namespace Common.Core
    ''' <summary>
    ''' Date shortcuts for CustomDatePicker. Weeks run Sunday to Saturday, as the SUN…SAT shortcuts
    ''' take them.
    ''' </summary>
    Public Module Extensions
        <Extension()>
        Public Function BeginningOfWeek(value As DateTime) As DateTime
            ' DayOfWeek counts from Sunday as 0, so stepping back that many days lands on Sunday.
            ' For example, Wednesday 12/16/2026 at 3 PM gives 12/13/2026, and Date drops the time.
            Return value.Date.AddDays(-value.DayOfWeek)
        End Function

        <Extension()>
        Public Function EndOfWeek(value As DateTime) As DateTime
            Return value.BeginningOfWeek.AddDays(6)
        End Function

        <Extension()>
        Public Function BeginningOfMonth(value As DateTime) As DateTime
            Return New DateTime(value.Year, value.Month, 1)
        End Function

        <Extension()>
        Public Function EndOfMonth(value As DateTime) As DateTime
            ' Taking the day before the next month's first handles every month length: 2/10/2028
            ' goes to 3/1/2028, then to 2/29/2028.
            Return value.BeginningOfMonth.AddMonths(1).AddDays(-1)
        End Function
    End Module
End Namespace
