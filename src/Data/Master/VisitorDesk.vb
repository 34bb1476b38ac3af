' Holds one visitor desk's identity, login name, password and location; only Id has a default
' ("0").
Namespace Data.Master
    Public Class VisitorDesk
        Public Id As String = "0"
        Public UUID As String
        Public Name As String
        Public LoginName As String
        Public LocationId As String
        Public Password As String
    End Class
End Namespace
