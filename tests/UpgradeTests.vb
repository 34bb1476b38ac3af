<Collection("Database")>
Public Class UpgradeTests

    <Fact>
    Public Sub UpgradeBringsA20DatabaseToTheNewestVersion()
        Dim Database As String = DatabaseFixture.Database & "_upgrade"
        DatabaseFixture.CreateDatabase(Database)
        Dim objError As New ErrorObj
        SettingsManagement.SaveSqlDBSettings("MySQL", "localhost", Database, "3306", "ebio", "ebio", objError)
        Try
            ' What the device server had written at 2.0: a device at a location and a face template.
            DatabaseFixture.Execute("insert into Devices (DeviceName, Location) values ('Gate reader', 'GATE-A')", Database)
            DatabaseFixture.Execute("insert into EmployeesBio (EmployeeCode, BioName, Bio) values ('E1', 'AI', 'face-template')", Database)
            Assert.Equal("eBio 2.0", CompanyManagement.GetSoftwareVersion())

            CompanyManagement.UpgradeSoftwareVersion()
            CompanyManagement.UpgradeSoftwareVersion()

            Assert.Equal("eBio 3.0", CompanyManagement.GetSoftwareVersion())
            Dim Row As DataRow = DatabaseFixture.Query("select l.Code, b.Bio from " & Database & ".Devices d join " & Database & ".Locations l on l.Id = d.LocationId, " & Database & ".EmployeesBio b").Rows(0)
            Assert.Equal("GATE-A", Row("Code"))
            Assert.Equal(Encryption64.Encrypt("face-template", "<ENCRYPTION_KEY>"), Row("Bio"))
            Assert.Equal(50L, DatabaseFixture.Query("select count(*) from " & Database & ".PayComponents").Rows(0)(0))
            Assert.Equal(2L, DatabaseFixture.Query("select count(*) from information_schema.tables where table_schema='" & Database & "' and table_name in ('payslips','visitorlogs')").Rows(0)(0))
        Finally
            DatabaseFixture.WriteSettings()
        End Try
    End Sub
End Class
