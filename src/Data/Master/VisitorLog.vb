' Records one visit at a desk: visitor contact details, purpose, the person met by id and code,
' the card issued, in and out dates, and status. Only Id defaults ("0"); everything else starts as
' Nothing.
Namespace Data.Master
    Public Class VisitorLog
        Public Id As String = "0"
        Public VisitorDeskId As String
        Public Name As String
        Public ContactNumber As String
        Public Email As String
        Public Purpose As String
        Public ToMeetId As String
        Public ToMeetCode As String
        Public Photo As String
        Public Company As String
        Public Designation As String
        Public VisitorCardId As String
        Public InDate As String
        Public OutDate As String
        Public Remarks As String
        Public Status As String
        Public LocationId As String
    End Class
End Namespace
