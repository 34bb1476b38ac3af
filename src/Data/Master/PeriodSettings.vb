
' Holds names, status, time spans and durations for three day periods, with defaults that stay in
' force until a caller overwrites them.
Namespace Data.Master
    Public Class PeriodSettings

        Public Period1Name As String = "Morning"
        Public Period2Name As String = "Noon"
        Public Period3Name As String = "Night"
        Public Period1Status As String = "1"
        Public Period2Status As String = "1"
        Public Period3Status As String = "1"
        ''' <summary>
        ''' Default spans are four hours each (06:30–10:30, 11:00–15:00 and 15:30–19:30) with
        ''' 30-minute gaps between them. Each duration is a separate "200" string, not derived from
        ''' its begin and end times.
        ''' </summary>
        Public Period1BeginTime As String = "06:30"
        Public Period1EndTime As String = "10:30"
        Public Period1Duration As String = "200"
        Public Period2BeginTime As String = "11:00"
        Public Period2EndTime As String = "15:00"
        Public Period2Duration As String = "200"
        Public Period3BeginTime As String = "15:30"
        Public Period3EndTime As String = "19:30"
        Public Period3Duration As String = "200"


    End Class
End Namespace
