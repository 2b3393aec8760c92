''' <summary>
''' Helpers shared by the sample forms: the program's folder and the day grid of a month.
''' </summary>
Public Module modCalendar

    ''' <summary>
    ''' The folder the program runs from; the samples read and write their files there.
    ''' </summary>
    Public Function GetPath() As String
        Return AppDomain.CurrentDomain.BaseDirectory.TrimEnd(System.IO.Path.DirectorySeparatorChar)
    End Function

    ''' <summary>
    ''' Lays out the month of d as arr(column, row): seven columns from Sunday to Saturday and one
    ''' row per week, holding the day numbers and Nothing before the first and after the last day.
    ''' row and col return today's zero-based cell, or -1 when today is not in that month.
    ''' </summary>
    Public Sub BuildCalendar(ByVal d As Date, ByRef arr(,) As Object, ByRef row As Short, ByRef col As Short)
        Dim first As New Date(d.Year, d.Month, 1)
        Dim offset As Integer = first.DayOfWeek
        Dim days As Integer = Date.DaysInMonth(d.Year, d.Month)
        Dim weeks As Integer = (offset + days + 6) \ 7

        ReDim arr(6, weeks - 1)
        For day As Integer = 1 To days
            arr((offset + day - 1) Mod 7, (offset + day - 1) \ 7) = day
        Next

        row = -1
        col = -1
        If Today.Year = d.Year And Today.Month = d.Month Then
            row = (offset + Today.Day - 1) \ 7
            col = (offset + Today.Day - 1) Mod 7
        End If
    End Sub

End Module
