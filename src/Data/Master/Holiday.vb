' Describes a dated holiday tied to a location, all fields as strings.
Namespace Data.Master
    Public Class Holiday


        Public Id As String
        Public HolidayDate As String
        Public Name As String
        Public LocationId As String


    End Class

End Namespace
