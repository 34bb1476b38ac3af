Namespace Data.Admin
    ''' <summary>
    ''' The licence state: the stored key, the activation code and what the licence allows.
    ''' </summary>
    Public Class MasterSettings
        Public LiecenecKey As String
        Public ActivationCode As String
        Public ActivationCodeFromFile As String
        Public License As String
        Public ServerName As String
        Public DBType As String
        Public IsValidLicense As Boolean
        Public LEmployees As Integer
        Public LDevices As Integer
    End Class
End Namespace
