Namespace Data.Master
    ''' <summary>
    ''' A compensatory day off earned by an employee, and its approval.
    ''' </summary>
    Public Class CompOff
        Public Id As String
        Public EmployeeId As String
        Public EmployeeCode As String
        Public CompOffDate As String
        Public AppliedDate As String
        Public Duration As String
        Public Remarks As String
        Public Status As String
        Public ApprovedById As String
        Public ApprovedByCode As String
        Public ApprovedDate As String
    End Class
End Namespace
