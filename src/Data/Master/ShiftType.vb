
' Defines one shift's begin and end times, a partial-day window with its own duration, and punch
' limits before and after, all as strings.
Namespace Data.Master
    Public Class ShiftType

        Public Id As String

        Public Code As String

        Public Name As String
        ''' <summary>
        ''' Only LocationId has a default ("0"); every other field starts as Nothing.
        ''' </summary>
        Public LocationId As String = "0"
        Public BeginTime As String
        Public EndTime As String
        Public PartialDay As String
        Public PartialDayBeginTime As String
        Public PartialDayEndTime As String
        Public FullDayDuration As String
        Public PartialDayDuration As String
        Public PunchBeginBefore As String
        Public PunchEndAfter As String


    End Class

End Namespace
