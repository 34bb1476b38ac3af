
' Records a gross and a net salary for an employee with an EffectiveDate and remarks, every value
' as a string.
Namespace Data.Master
    Public Class SalaryStructure
        Public Id As String
        Public EmployeeId As String
        Public EmployeeCode As String
        Public EffectiveDate As String
        Public GrossSalary As String
        Public NetSalary As String
        Public Remarks As String
    End Class
End Namespace
