' Plain location record; Description starts empty while Id and Code start as Nothing.
Namespace Data.Master
    Public Class Location
        Public Id As String
        Public Code As String
        Public Description As String = ""
    End Class
End Namespace
