''' <summary>
''' Saves connection settings through SettingsManagement, reads them back, and checks the field
''' order, the effect of the password-protection flag, and refusal of incomplete SQL settings. A
''' test that repoints the settings restores the fixture's own with DatabaseFixture.WriteSettings
''' before any assertion can fail.
''' </summary>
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
        ' GetDBSettings fills its outputs in a different order, so the values are regrouped into
        ' the save call's order: provider, server, database, port, user, password.
        Assert.Equal({"MySQL", "dbhost", "payroll", "3307", "admin", "secret"}, {Provider, Server, DataSource, Port, User, Password})
        Assert.True(IsPasswordProtected)
        SettingsManagement.SaveDBSettings("MS Access", "C:\Datatt.mdb", "False", "secret", objError)
        ' The same ByRef variables are reused, so the empty Server and Password expected below
        ' show that GetDBSettings overwrites every output, not only those the new provider uses.
        SettingsManagement.GetDBSettings(Provider, Server, DataSource, Authentication, IsPasswordProtected, User, Password, Port, Service, objError)
        ' The restore runs before the asserts so that a failed check cannot leave the library
        ' pointed at the file database for the rest of the collection.
        DatabaseFixture.WriteSettings()
        Assert.Equal("", objError.Message)
        ' With the protection flag saved as "False", the password handed to SaveDBSettings is not
        ' returned.
        Assert.Equal({"MS Access", "", "C:\Datatt.mdb", ""}, {Provider, Server, DataSource, Password})
        Assert.False(IsPasswordProtected)
    End Sub
End Class

<Collection("Database")>
Public Class OtherSettingsTests

    <Fact>
    Public Sub ParallelApiAndFileUploadSettingsAreKept()
        Dim objError As New ErrorObj
        SettingsManagement.saveParalellDBSettings({"MySQL", "logs-host", "attlogs", "3306", "reader"}, objError)
        SettingsManagement.saveAPISettings("api-user", "api-secret", objError)
        SettingsManagement.saveFileUploadSettings({"C:\Uploads", "2048"}, objError)
        Dim Parallel() As String = Nothing, Upload() As String = Nothing, ApiUser As String = ""
        SettingsManagement.GetParalellDBSettings(Parallel, objError)
        SettingsManagement.GetAPISettings(ApiUser, objError)
        SettingsManagement.GetFileUploadSettings(Upload, objError)
        ' One ErrorObj is shared by all six calls and checked once, after all of them.
        Assert.Equal("", objError.Message)
        Assert.Equal({"MySQL", "logs-host", "attlogs", "3306", "reader"}, Parallel)
        Assert.Equal("api-user", ApiUser)
        Assert.Equal({"C:\Uploads", "2048"}, Upload)
    End Sub

    <Fact>
    Public Sub SqlSettingsNeedServerDatabaseAndAuthentication()
        Dim objError As New ErrorObj
        SettingsManagement.SaveSqlDBSettings("MySQL", "", "ebio", "3306", "u", "p", objError)
        Assert.Equal("Please enter server name", objError.Message)
        ' A fresh ErrorObj for each call ties each message to that call alone.
        objError = New ErrorObj
        SettingsManagement.SaveSqlDBSettings("MySQL", "localhost", "", "3306", "u", "p", objError)
        Assert.Equal("Please enter database name", objError.Message)
        objError = New ErrorObj
        SettingsManagement.SaveSqlDBSettings("MySQL", "localhost", "ebio", "", "u", "p", objError)
        ' An empty fourth argument, which is read back as Port above, produces this message.
        Assert.Equal("Please enter Authentication type", objError.Message)
        ' Nothing was written: the library still reaches the test database.
        Dim objDataTable As New DataTable
        ' The message from the last refused save must still be there after this lookup.
        VerificationTypesManagement.GetVerificationTypes(objDataTable, objError)
        Assert.Equal("Please enter Authentication type", objError.Message)
    End Sub
End Class
