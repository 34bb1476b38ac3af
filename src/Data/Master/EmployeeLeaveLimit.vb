' Holds one leave-type allowance for an employee in a given year, every value as a string.
Namespace Data.Master
    Public Class EmployeeLeaveLimit


        Public Id As String
        Public LeaveTypeId As String
        Public AllowedLimit As String
        Public EmployeeId As String
        Public Year As String


    End Class

End Namespace
