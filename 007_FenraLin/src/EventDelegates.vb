' Declares shared data shapes: a set of period flags, a job-kind enumeration, and a price-point
' contract with nullable values that can add or copy from another point.
Option Explicit On

Public Structure PeriodTable
    Public HistYear As Boolean
    Public HistInterim As Boolean
    Public ForecastYear As Boolean
    Public Current As Boolean
End Structure

Enum jobType
    xlPush
    rtdPush
    portfolio
    unkomn
End Enum

Interface IPrice
    Property [Date] As DateTime
    Property Open As Double?
    Property Low As Double?
    Property High As Double?
    Property Volume As Long?

    Sub AddValue(other As IPrice)
    Sub SetPoint(other As IPrice)
End Interface
