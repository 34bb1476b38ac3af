' Describes one pay cycle by its period dates, pay date and status, all held as strings.
Namespace Data.Master
    Public Class PayCycle
        Public Id As String
        Public Name As String
        Public PayDate As String
        Public FromDate As String
        Public ToDate As String
        Public Status As String
    End Class
End Namespace
