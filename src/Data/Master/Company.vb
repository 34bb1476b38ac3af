Namespace Data.Master
    ''' <summary>
    ''' Company settings, each kept as one Name/Value row of MasterSettings.
    ''' </summary>
    Public Class Company
        Public Name As String
        Public Logo As String
        Public AttendanceDay As String
        Public AttendanceMonth As String
        Public WorkBeginTime As String
        Public WorkEndTime As String
        Public DuplicatePunchSeconds As String
        Public PunchBeginBefore As String
        Public PunchEndAfter As String
        Public FullDayDuration As String
    End Class
End Namespace
