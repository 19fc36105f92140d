' Resamples a price series onto a grid of reference dates chosen by the frequency option.
' GetReferenceListOfDates builds the grid from QuotesMinDate up to MaxDate, with the time dropped.
' Grid points sit at period ends, or on MaxDate's day or weekday, depending on IsEndOfPeriod.
' GetFilteredElements sorts the prices and hands each grid date to AddItemInterval with a shared
' cursor, so no price is folded into two points.
Imports Lantetix.Excel.Common
Public Class FrequencyFilter
    Private TSOptions As ClsTSOPtion
    ''' <summary>
    ''' The last allowed grid date, and, when IsEndOfPeriod is off, the source of the day-of-month
    ''' or weekday that every grid point copies.
    ''' </summary>
    Private ReadOnly RelativeDate As Date

    Friend Sub New(ByVal options As ClsTSOPtion)
        TSOptions = options
        RelativeDate = options.MaxDate.Date
    End Sub

    Private Function GetMonthlyDate(day As Date) As Date
        If TSOptions.IsEndOfPeriod Then
            Dim daysInMonth As Integer = DateTime.DaysInMonth(day.Year, day.Month)
            Return New Date(day.Year, day.Month, daysInMonth)
        End If
        Try
            ' When MaxDate's day doesn't exist in the given month, say day 31 in April, the
            ' constructor throws and the month's last day, April 30, is used instead.
            Return New Date(day.Year, day.Month, RelativeDate.Day)
        Catch ex As Exception
            Dim daysInMonth As Integer = DateTime.DaysInMonth(day.Year, day.Month)
            Return New Date(day.Year, day.Month, daysInMonth)
        End Try
    End Function

    Private Function GetAnnuallyDate(day As Date) As Date
        If TSOptions.IsEndOfPeriod Then
            ' Without end-of-period, annual points reuse the monthly anchor, meaning MaxDate's day
            ' in the given date's month.
            Return New Date(day.Year, 12, 31)
        End If
        Return GetMonthlyDate(day)
    End Function

    Friend Function GetReferenceListOfDates() As List(Of Date)
        Select Case TSOptions.Frequency
            Case ModEnumHelper.FrequencyEnum.DailyWithoutWeekend
                Return GetDailyWithoutWeekendDates()
            Case ModEnumHelper.FrequencyEnum.Daily
                Return GetDailyDates()
            Case ModEnumHelper.FrequencyEnum.Weekly
                Return GetWeeklyDates()
            Case ModEnumHelper.FrequencyEnum.Monthly
                Return GetMonthlyDates()
            Case ModEnumHelper.FrequencyEnum.Quarterly
                Return GetQuarterlyDates()
            Case ModEnumHelper.FrequencyEnum.Annually
                Return GetAnnuallyDates()
            Case Else
                Return GetDailyWithoutWeekendDates()
        End Select
    End Function

    Private Function GetDailyWithoutWeekendDates() As List(Of Date)
        Dim dtResponse As List(Of Date) = New List(Of Date)
        Dim day As Date = TSOptions.QuotesMinDate

        Do While day <= RelativeDate
            ' Saturday and Sunday both move to Monday, and that Monday is checked again so a range
            ' ending on a weekend adds nothing past RelativeDate.
            If day.DayOfWeek = DayOfWeek.Saturday Then
                day = day.AddDays(2)
            ElseIf day.DayOfWeek = DayOfWeek.Sunday Then
                day = day.AddDays(1)
            End If
            If day > RelativeDate Then
                Exit Do
            End If
            dtResponse.Add(day)
            day = day.AddDays(1)
        Loop

        Return dtResponse
    End Function

    Private Function GetDailyDates() As List(Of Date)
        Dim dtResponse As List(Of Date) = New List(Of Date)
        Dim day As Date = TSOptions.QuotesMinDate
        Do While day <= RelativeDate
            dtResponse.Add(day)
            day = day.AddDays(1)
        Loop
        Return dtResponse
    End Function

    Private Function GetWeeklyDates() As List(Of Date)
        Dim day As Date = TSOptions.QuotesMinDate
        Dim weekDay As DayOfWeek
        If TSOptions.IsEndOfPeriod Then
            ' A Wednesday MaxDate, for example, gives Wednesday points, found by stepping forward
            ' from QuotesMinDate.
            weekDay = DayOfWeek.Friday
        Else
            weekDay = RelativeDate.DayOfWeek
        End If

        Do While day.DayOfWeek <> weekDay
            day = day.AddDays(1)
        Loop
        Dim dtResponse As List(Of Date) = New List(Of Date)
        Do While day <= RelativeDate
            dtResponse.Add(day)
            day = day.AddDays(7)
        Loop
        Return dtResponse
    End Function

    Private Function GetMonthlyDates() As List(Of Date)
        ' The anchor is reapplied after each AddMonths because AddMonths clamps. Going from Jan 31
        ' by one month gives Feb 28, and re-anchoring restores Mar 31 on the next step.
        Dim day As Date = GetMonthlyDate(TSOptions.QuotesMinDate)
        Dim dtResponse As List(Of Date) = New List(Of Date)
        Do While day <= RelativeDate
            dtResponse.Add(day)
            day = GetMonthlyDate(day.AddMonths(1))
        Loop
        Return dtResponse
    End Function

    Private Function GetQuarterlyDates() As List(Of Date)
        Dim day As Date = TSOptions.QuotesMinDate
        If TSOptions.IsEndOfPeriod Then
            ' End-of-period quarters end in March, June, September or December, and the first such
            ' month on or after QuotesMinDate is then moved to its last day.
            Do While day.Month Mod 3 <> 0
                day = day.AddMonths(1)
            Loop
        Else
            Dim lastDay As Date = RelativeDate
            ' Steps back from MaxDate in whole quarters without passing QuotesMinDate. With
            ' MaxDate Nov 15 and QuotesMinDate Mar 1, the points are May 15, Aug 15 and Nov 15.
            Do While lastDay.AddMonths(-3) >= day
                lastDay = lastDay.AddMonths(-3)
            Loop
            day = lastDay
        End If
        day = GetMonthlyDate(day)
        Dim dtResponse As List(Of Date) = New List(Of Date)
        Do While day <= RelativeDate
            dtResponse.Add(day)
            day = GetMonthlyDate(day.AddMonths(3))
        Loop
        Return dtResponse
    End Function

    Private Function GetAnnuallyDates() As List(Of Date)
        Dim day As Date
        If TSOptions.IsEndOfPeriod Then
            day = GetAnnuallyDate(TSOptions.QuotesMinDate)
        Else
            Dim lastDay As Date = RelativeDate
            Do While GetAnnuallyDate(lastDay.AddYears(-1)) >= TSOptions.QuotesMinDate
                lastDay = GetAnnuallyDate(lastDay.AddYears(-1))
            Loop
            day = lastDay
        End If
        Dim dtResponse As List(Of Date) = New List(Of Date)
        Do While day <= RelativeDate
            dtResponse.Add(day)
            day = GetAnnuallyDate(day.AddYears(1))
        Loop
        Return dtResponse
    End Function

    Friend Function GetFilteredElements(Of T As {IPrice, New})(listItems As IEnumerable(Of T)) As List(Of T)
        ' Sorting lets the cursor num only move forward. Once every price is used the loop stops,
        ' so later grid dates produce no points.
        Dim listOrdered As List(Of T) = listItems.OrderBy(Function(price) price.Date).ToList
        Dim listResponse As List(Of T) = New List(Of T)
        Dim referenceDates As List(Of Date) = GetReferenceListOfDates()
        Dim num As Integer = 0 'Indice que guarda la posicion en listOrdered
        For Each day As Date In referenceDates
            If num >= listOrdered.Count Then
                Exit For
            End If
            AddItemInterval(listResponse, listOrdered, num, day)
        Next
        Return listResponse
    End Function

End Class
