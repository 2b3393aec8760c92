Imports Calendar
Imports Xunit

''' <summary>
''' The month grid that frmCalend's table is filled from.
''' </summary>
Public Class BuildCalendarTests

    <Fact>
    Public Sub MonthsAreLaidOutInWholeWeeksFromSunday()
        ' February 2026 begins on a Sunday and has 28 days.
        Dim arr(,) As Object = Nothing
        Dim row, col As Short
        BuildCalendar(#2/14/2026#, arr, row, col)
        Assert.Equal(6, UBound(arr, 1))
        Assert.Equal(3, UBound(arr, 2))
        Assert.Equal(1, arr(0, 0))
        Assert.Equal(7, arr(6, 0))
        Assert.Equal(28, arr(6, 3))
        If Today.Year <> 2026 Or Today.Month <> 2 Then
            Assert.Equal(-1S, row)
            Assert.Equal(-1S, col)
        End If

        ' August 2026 begins on a Saturday and has 31 days, so it needs six weeks.
        BuildCalendar(#8/1/2026#, arr, row, col)
        Assert.Equal(5, UBound(arr, 2))
        Assert.Null(arr(5, 0))
        Assert.Equal(1, arr(6, 0))
        Assert.Equal(2, arr(0, 1))
        Assert.Equal(31, arr(1, 5))
        Assert.Null(arr(2, 5))
    End Sub

    <Fact>
    Public Sub TodaysCellIsReturnedForTheCurrentMonth()
        Dim arr(,) As Object = Nothing
        Dim row, col As Short
        BuildCalendar(Today, arr, row, col)
        Assert.Equal(Today.Day, arr(col, row))
        Assert.Equal(CInt(Today.DayOfWeek), CInt(col))
    End Sub

End Class
