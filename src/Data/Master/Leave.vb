
' Carries one leave request spanning FromDate to ToDate, with its type, duration, status and
' approval details, all as strings. The leave type appears by both id and name, and the employee
' and approver by id and code.
Namespace Data.Master
    Public Class Leave

        Public Id As String
        Public FromDate As String
        Public ToDate As String
        Public EmployeeCode As String
        Public LeaveTypeId As String
        Public LeaveType As String
        Public Duration As String
        Public Remarks As String
        Public ApprovedDate As String
        Public AppliedDate As String
        Public ApprovedByCode As String
        Public Status As String
        Public EmployeeId As String
        Public ApprovedById As String
        Public ApprovedBy As String

    End Class

End Namespace
