<Collection("Database")>
Public Class SettingsTests

    <Fact>
    Public Sub SqlSettingsAreReadBackInDBConnectOrder()
        Dim objError As New ErrorObj
        SettingsManagement.SaveSqlDBSettings("MySQL", "dbhost", "payroll", "3307", "admin", "secret", objError)
        Dim Provider As String = "", Server As String = "", DataSource As String = "", Authentication As String = ""
        Dim User As String = "", Password As String = "", Port As String = "", Service As String = ""
        Dim IsPasswordProtected As Boolean
        SettingsManagement.GetDBSettings(Provider, Server, DataSource, Authentication, IsPasswordProtected, User, Password, Port, Service, objError)
        DatabaseFixture.WriteSettings()
        Assert.Equal("", objError.Message)
        Assert.Equal({"MySQL", "dbhost", "payroll", "3307", "admin", "secret"}, {Provider, Server, DataSource, Port, User, Password})
        Assert.True(IsPasswordProtected)
    End Sub

    <Fact>
    Public Sub SettingsConnectTheLibrary()
        Dim objError As New ErrorObj
        Dim objDataTable As New DataTable
        VerificationTypesManagement.GetVerificationTypes(objDataTable, objError)
        Assert.Equal("", objError.Message)
    End Sub
End Class
