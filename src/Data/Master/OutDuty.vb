
' Records one out-duty request for a single OutDutyDate with its duration, status and approval
' details, all as strings. Employee and approver each appear by id and code, and the approver also
' by name.
Namespace Data.Master
    Public Class OutDuty

        Public Id As String
        Public OutDutyDate As String
        Public EmployeeCode As String
        Public Duration As String
        Public Remarks As String
        Public ApprovedDate As String
        Public AppliedDate As String
        Public ApprovedByCode As String
        Public ApprovedBy As String
        Public Status As String
        Public EmployeeId As String
        Public ApprovedById As String

    End Class

End Namespace
