' Carries a per-employee row by ShiftDate, employee id and code, with 31 separate string fields
' Day1 to Day31.
Namespace Data.Master
    Public Class ShiftSchedule
        Public ShiftDate As String
        Public EmployeeId As String
        Public EmployeeCode As String
        ''' <summary>
        ''' There is one field per day number up to 31, the longest month length. Each is
        ''' independent text that stays Nothing until set. With no indexed access, code that walks
        ''' the days must name each field.
        ''' </summary>
        Public Day1 As String
        Public Day2 As String
        Public Day3 As String
        Public Day4 As String
        Public Day5 As String
        Public Day6 As String
        Public Day7 As String
        Public Day8 As String
        Public Day9 As String
        Public Day10 As String
        Public Day11 As String
        Public Day12 As String
        Public Day13 As String
        Public Day14 As String
        Public Day15 As String
        Public Day16 As String
        Public Day17 As String
        Public Day18 As String
        Public Day19 As String
        Public Day20 As String
        Public Day21 As String
        Public Day22 As String
        Public Day23 As String
        Public Day24 As String
        Public Day25 As String
        Public Day26 As String
        Public Day27 As String
        Public Day28 As String
        Public Day29 As String
        Public Day30 As String
        Public Day31 As String
    End Class
End Namespace
