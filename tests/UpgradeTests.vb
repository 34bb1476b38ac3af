''' <summary>
''' Builds a separate database in its 2.0 shape, seeds rows as an older device server left them,
''' runs the upgrade under a comma-decimal culture, and checks the version and the migrated data.
''' Devices must end up linked to a Locations table, bio templates must be encrypted,
''' comma-separated location lists must be split into link tables, and the pay component and new
''' tables must exist. The Finally block restores the thread culture and the fixture's settings
''' whether or not the upgrade throws.
''' </summary>
<Collection("Database")>
Public Class UpgradeTests

    <Fact>
    Public Sub UpgradeBringsA20DatabaseToTheNewestVersion()
        ' The suffix keeps the upgrade away from the database the other tests in the collection
        ' share.
        Dim Database As String = DatabaseFixture.Database & "_upgrade"
        DatabaseFixture.CreateDatabase(Database)
        Dim objError As New ErrorObj
        SettingsManagement.SaveSqlDBSettings("MySQL", "localhost", Database, "3306", "ebio", "ebio", objError)
        ' The culture is captured first so that both the normal path and Finally can put it back.
        Dim Culture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        Try
            ' What the device server had written at 2.0: a device at a location and a face template.
            DatabaseFixture.Execute("insert into Devices (DeviceName, Location) values ('Gate reader', 'GATE-A')", Database)
            DatabaseFixture.Execute("insert into EmployeesBio (EmployeeCode, BioName, Bio) values ('E1', 'AI', 'face-template')", Database)
            ' Location lists as a person types them, with a space after the comma.
            DatabaseFixture.Execute("insert into Employees (EmployeeCode, EmployeeName, Location, AttendanceLocation) values ('E1', 'E1', 'GATE-A, GATE-B', 'GATE-A')", Database)
            DatabaseFixture.Execute("insert into Users (LoginName, Locations) values ('gate-admin', 'GATE-B, GATE-A')", Database)
            ' A freshly created database must report the starting version, or the upgrade steps
            ' below would not run from 2.0.
            Assert.Equal("eBio 2.0", CompanyManagement.GetSoftwareVersion())

            ' The fixture upgrades under the invariant culture; this one where the decimal separator is a comma.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            ' Two upgrade calls must together reach the newest version; the version is checked
            ' only after both.
            CompanyManagement.UpgradeSoftwareVersion()
            CompanyManagement.UpgradeSoftwareVersion()
            Threading.Thread.CurrentThread.CurrentCulture = Culture

            Assert.Equal("eBio 3.0", CompanyManagement.GetSoftwareVersion())
            ' One device and one bio row exist, so the comma cross join yields a single row that
            ' pairs the device's new location with the stored template.
            Dim Row As DataRow = DatabaseFixture.Query("select l.Code, b.Bio from " & Database & ".Devices d join " & Database & ".Locations l on l.Id = d.LocationId, " & Database & ".EmployeesBio b").Rows(0)
            Assert.Equal("GATE-A", Row("Code"))
            ' The expected ciphertext is recomputed here, which works only because Encrypt gives
            ' the same output for the same text and key.
            Assert.Equal(Encryption64.Encrypt("face-template", "<ENCRYPTION_KEY>"), Row("Bio"))
            ' Three lists name GATE-A and GATE-B with stray spaces, yet only two codes exist:
            ' entries are trimmed and shared codes become one Locations row.
            Assert.Equal({"GATE-A", "GATE-B"}, DatabaseFixture.Query("select Code from " & Database & ".Locations order by Code").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
            ' Each list becomes one link row per code; ordering by the prefixed text makes the
            ' user's reversed list compare the same way.
            Assert.Equal({"E GATE-A", "E GATE-B", "U GATE-A", "U GATE-B"}, DatabaseFixture.Query("select concat('E ', l.Code) from " & Database & ".LocationEmployees x join " & Database & ".Locations l on l.Id = x.LocationId union all select concat('U ', l.Code) from " & Database & ".UserLocations x join " & Database & ".Locations l on l.Id = x.LocationId order by 1").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
            ' count(*) comes back as a 64-bit value, hence the Long literals.
            Assert.Equal(50L, DatabaseFixture.Query("select count(*) from " & Database & ".PayComponents").Rows(0)(0))
            Assert.Equal(2L, DatabaseFixture.Query("select count(*) from information_schema.tables where table_schema='" & Database & "' and table_name in ('payslips','visitorlogs')").Rows(0)(0))
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = Culture
            DatabaseFixture.WriteSettings()
        End Try
    End Sub
End Class
