
' Defines a leave type by code and name, with its YearlyLimit kept as a string.
Namespace Data.Master
    Public Class LeaveType


        Public Id As String

        Public Code As String

        Public Name As String
        Public YearlyLimit As String


    End Class

End Namespace
