Namespace Data.Admin
    ''' <summary>
    ''' A login of the server. Expiry is "days|date the password was changed".
    ''' </summary>
    Public Class User
        Public UserId As Integer
        Public Login As String
        Public Password As String
        Public RoleName As String
        Public Location As String
        Public PermissionList As String
        Public StrongPassword As String
        Public BlockInvalidLogin As String
        Public Expiry As String
    End Class
End Namespace
