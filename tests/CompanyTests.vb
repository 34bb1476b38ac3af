''' <summary>
''' Exercises the company and webhook settings kept through CompanyManagement, checking both the
''' read-back methods and the raw MasterSettings rows by direct query. A company update changes
''' shared settings that other tests compute with, so the round-trip test restores a default company
''' in a Finally block. The refusal tests confirm that a refused update writes nothing. The last
''' tests cover the webhook sync date derived from DeviceLogs and the licence state this machine
''' reports.
''' </summary>
<Collection("Database")>
Public Class CompanyTests

    ''' <summary>
    ''' A fully valid baseline; FullDayDuration 540 equals the minutes from 09:30 to 18:30. Each
    ''' refusal case changes exactly one field of it.
    ''' </summary>
    Private Shared Function NewCompany(ByVal Name As String) As Company
        Return New Company With {.Name = Name, .Logo = "", .AttendanceDay = "01", .AttendanceMonth = "01", .WorkBeginTime = "09:30", .WorkEndTime = "18:30", .DuplicatePunchSeconds = "60", .PunchBeginBefore = "120", .PunchEndAfter = "480", .FullDayDuration = "540"}
    End Function

    ''' <summary>
    ''' Returns the fields in a fixed order so that two companies compare as arrays in one
    ''' assertion.
    ''' </summary>
    Private Shared Function Fields(ByVal objCompany As Company) As String()
        With objCompany
            Return {.Name, .Logo, .AttendanceDay, .AttendanceMonth, .WorkBeginTime, .WorkEndTime, .DuplicatePunchSeconds, .PunchBeginBefore, .PunchEndAfter, .FullDayDuration}
        End With
    End Function

    <Fact>
    Public Sub CompanySettingsAreSavedAndReadBack()
        Dim objError As New ErrorObj
        Try
            ' The apostrophe in the logo path shows that quoted text is stored and read back
            ' intact.
            Dim objCompany As New Company With {.Name = "CT Works Ltd", .Logo = "logos\o'neil.png", .AttendanceDay = "15", .AttendanceMonth = "04", .WorkBeginTime = "08:00", .WorkEndTime = "16:45", .DuplicatePunchSeconds = "30", .PunchBeginBefore = "90", .PunchEndAfter = "300", .FullDayDuration = "525"}
            CompanyManagement.UpdateCompany(objCompany, objError)
            ' Saving twice must update rather than add, since the count below expects a single
            ' FullDayDuration row.
            CompanyManagement.UpdateCompany(objCompany, objError)
            Assert.Equal("", objError.Message)
            Dim objRead As New Company
            CompanyManagement.GetCompanyDetails(objRead, objError)
            Assert.Equal("", objError.Message)
            Assert.Equal(Fields(objCompany), Fields(objRead))
            Assert.Equal(1, DatabaseFixture.Query("select count(*) from MasterSettings where Name='FullDayDuration'").Rows(0)(0))
            ' GetSoftwareVersion has to return exactly the stored Version setting.
            Assert.Equal(DatabaseFixture.Query("select Value from MasterSettings where Name='Version'").Rows(0)(0), CompanyManagement.GetSoftwareVersion())
        Finally
            ' Other tests calculate with the default working hours and leave year.
            CompanyManagement.UpdateCompany(NewCompany("CT Default Ltd"), objError)
            Assert.Equal("", objError.Message)
        End Try
    End Sub

    <Fact>
    Public Sub InvalidCompanySettingsAreRefusedAndNotSaved()
        ' Each case breaks one field of the baseline and names the exact message expected. End
        ' time 09:30 is well formed but is refused because it is not after the 09:30 begin time,
        ' and a 51-character name exceeds the name limit.
        Dim Cases As New List(Of Tuple(Of Action(Of Company), String)) From {
            Tuple.Create(Of Action(Of Company), String)(Sub(c) c.Name = " ", "Please enter Company Name."),
            Tuple.Create(Of Action(Of Company), String)(Sub(c) c.Name = New String("n"c, 51), "Please enter Company Name with less than 50 characters."),
            Tuple.Create(Of Action(Of Company), String)(Sub(c) c.AttendanceDay = "32", "Please select valid Attendance Day & Month"),
            Tuple.Create(Of Action(Of Company), String)(Sub(c) c.Name = "CT@Works", "Special characters are not allowed. [  ] ' ! @ % #"),
            Tuple.Create(Of Action(Of Company), String)(Sub(c) c.WorkBeginTime = " ", "Please enter valid Work Begin Time."),
            Tuple.Create(Of Action(Of Company), String)(Sub(c) c.PunchBeginBefore = "1441", "Please enter valid Punch Begin Before."),
            Tuple.Create(Of Action(Of Company), String)(Sub(c) c.WorkEndTime = "25:00", "Please enter valid Work End Time."),
            Tuple.Create(Of Action(Of Company), String)(Sub(c) c.WorkEndTime = "09:30", "Please enter valid Work End Time."),
            Tuple.Create(Of Action(Of Company), String)(Sub(c) c.PunchEndAfter = "-1", "Please enter valid Punch End After."),
            Tuple.Create(Of Action(Of Company), String)(Sub(c) c.FullDayDuration = "all day", "Please enter valid FullDay Duration."),
            Tuple.Create(Of Action(Of Company), String)(Sub(c) c.DuplicatePunchSeconds = "-5", "Please enter valid Min Punch Difference.")}
        For Each Item In Cases
            Dim objCompany As Company = NewCompany("CT Refused Ltd")
            ' Each case starts from a fresh baseline so changes never carry over between cases.
            Item.Item1.Invoke(objCompany)
            Dim objError As New ErrorObj
            CompanyManagement.UpdateCompany(objCompany, objError)
            Assert.Equal(Item.Item2, objError.Message)
        Next
        ' ValidateCompany returns the message without saving. The untouched baseline passes, so
        ' each refusal above comes from its single change.
        Assert.Equal("", CompanyManagement.ValidateCompany(NewCompany("CT Valid Ltd")))
        ' No setting value starts with the refused baseline's name, so none of the refused updates
        ' wrote to MasterSettings.
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from MasterSettings where Value like 'CT Refused%'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub WebhookSettingsAreSavedAndThePasswordKeptEncrypted()
        Dim objError As New ErrorObj
        ' The quotes in the URL show that it survives storage unchanged.
        CompanyManagement.UpdateWebhook(New Webhook With {.WebhookEnabled = "1", .WebhookURL = "https://hooks.example/ct?b='x'", .WebhookPassword = "ct-secret", .WebhookEnableEncryption = "1", .WebhookBatchsize = "250", .WebhookResponse = "ok", .WebhookType = "Custom", .WebhookAPIKey = "ct-key"}, objError)
        Assert.Equal("", objError.Message)
        ' The stored password is the input padded with '1' characters: 9 characters plus 23 gives
        ' 32, the password length limit.
        Dim Padded As String = "ct-secret" & New String("1"c, 23)
        ' The raw row holds the encrypted padded text rather than the plain input.
        Assert.Equal(Encryption64.Encrypt(Padded, "<ENCRYPTION_KEY>"), DatabaseFixture.Query("select Value from MasterSettings where Name='WebhookPassword'").Rows(0)(0))
        Dim objRead As New Webhook
        ' Read-back returns the decrypted padded password, not the stored ciphertext.
        CompanyManagement.GetWebhookDetails(objRead, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"1", "https://hooks.example/ct?b='x'", Padded, "1", "250", "ok", "Custom", "ct-key"},
                     {objRead.WebhookEnabled, objRead.WebhookURL, objRead.WebhookPassword, objRead.WebhookEnableEncryption, objRead.WebhookBatchsize, objRead.WebhookResponse, objRead.WebhookType, objRead.WebhookAPIKey})

        ' An empty password keeps the saved one.
        CompanyManagement.UpdateWebhook(New Webhook With {.WebhookEnabled = "0", .WebhookURL = "", .WebhookPassword = "", .WebhookBatchsize = "1000", .WebhookType = "Default"}, objError)
        ' The other fields are replaced: enabled becomes 0, the URL becomes empty and the batch
        ' size becomes 1000.
        CompanyManagement.GetWebhookDetails(objRead, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"0", "", Padded, "1000"}, {objRead.WebhookEnabled, objRead.WebhookURL, objRead.WebhookPassword, objRead.WebhookBatchsize})
    End Sub

    <Fact>
    Public Sub InvalidWebhookSettingsAreRefused()
        ' A URL or response of 251 characters and a 33-character password are refused. Batch size
        ' has to be a number from 1 to 1000, so both 0 and text fail. A blank URL is refused when
        ' enabled is 1, while the disabled cases leave the URL unset.
        Dim Cases As New List(Of Tuple(Of Webhook, String)) From {
            Tuple.Create(New Webhook With {.WebhookEnabled = "1", .WebhookURL = " ", .WebhookBatchsize = "10"}, "Please enter Webhook Post URL."),
            Tuple.Create(New Webhook With {.WebhookEnabled = "0", .WebhookURL = New String("u"c, 251), .WebhookBatchsize = "10"}, "Please enter Webhook Post URL with less than 250 characters."),
            Tuple.Create(New Webhook With {.WebhookEnabled = "0", .WebhookResponse = New String("r"c, 251), .WebhookBatchsize = "10"}, "Please enter Webhook Response with less than 250 characters."),
            Tuple.Create(New Webhook With {.WebhookEnabled = "0", .WebhookBatchsize = "0"}, "No. of Logs batch size shall be 1-1000"),
            Tuple.Create(New Webhook With {.WebhookEnabled = "0", .WebhookBatchsize = "many"}, "No. of Logs batch size shall be 1-1000"),
            Tuple.Create(New Webhook With {.WebhookEnabled = "0", .WebhookBatchsize = "10", .WebhookPassword = New String("p"c, 33)}, "Please enter Webhook Password with less than 32 characters.")}
        For Each Item In Cases
            Dim objError As New ErrorObj
            CompanyManagement.UpdateWebhook(Item.Item1, objError)
            Assert.Equal(Item.Item2, objError.Message)
        Next
        ' The boundaries themselves pass: batch size 1000 and a 32-character password.
        Assert.Equal("", CompanyManagement.ValidateWebhook(New Webhook With {.WebhookEnabled = "0", .WebhookBatchsize = "1000", .WebhookPassword = New String("p"c, 32)}))
        ' Neither refused batch size reached the stored settings.
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from MasterSettings where Name='WebhookBatchsize' and Value in ('0','many')").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub WebhookSyncDateFollowsTheSentLogsAndResetsThem()
        ' Each string closes the LogDate literal and supplies the status as a second value. This
        ' inserts three CT-W1 logs on consecutive days, with statuses 1, 1 and 0.
        For Each Log As String In {"2098-03-03 10:00','1", "2098-03-04 14:00','1", "2098-03-05 09:00','0"}
            DatabaseFixture.Execute("insert into DeviceLogs (DeviceId, EmployeeCode, LogDate, WebhookSyncStatus) values (0, 'CT-W1', '" & Log & "')")
        Next
        ' The last sync date is the latest day among the status-1 logs. That is the second log's
        ' day; the later status-0 log is ignored.
        Assert.Equal("2098-03-04", CompanyManagement.GetLastWebhookSyncDate())
        ' Setting the sync date to the second day resets that day's log to 0, so the latest
        ' status-1 log falls back to the first day, as the statuses 1, 0, 0 show.
        CompanyManagement.SetLastWebhookSyncDate("2098-03-04")
        Assert.Equal("2098-03-03", CompanyManagement.GetLastWebhookSyncDate())
        Assert.Equal({"1", "0", "0"}, DatabaseFixture.Query("select WebhookSyncStatus from DeviceLogs where EmployeeCode='CT-W1' order by LogDate").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
    End Sub

    <Fact>
    Public Sub ThisMachineHasNoValidLicence()
        Dim objSettings As eBioServerLibrary.Data.Admin.MasterSettings = Nothing
        Dim objError As New ErrorObj
        MasterSettingsManagement.GetMasterSettingsDetails(objSettings, objError)
        Assert.Equal("", objError.Message)
        ' With no valid licence, the settings report the limits of 200 employees and 5 devices.
        Assert.False(objSettings.IsValidLicense)
        Assert.Equal({200, 5}, {objSettings.LEmployees, objSettings.LDevices})

        Dim Employees As Integer = 200, Devices As Integer = 5
        ' An empty key, a short key and a key of the wrong shape are each refused.
        For Each Licence As String In {"", "12AB-3456", "1234-5678-9012-3456-7890-1234"}
            Assert.False(MasterSettingsManagement.ValidateLicense(Licence, objSettings.ActivationCode, Employees, Devices))
        Next
        ' The employee and device counts passed to the refused validations keep their values.
        Assert.Equal({200, 5}, {Employees, Devices})

        ' The device is added so the licence info can be shown to list registered devices by
        ' serial number.
        DatabaseFixture.Execute("insert into Devices (DeviceName, SerialNumber) values ('CT gate', 'CT-SN1')")
        Dim objData As New DataSet
        MasterSettingsManagement.GetLicenseInfo(objData, objError)
        Assert.Equal("", objError.Message)
        ' The licence info's Companies table has to carry an EmployeeCount column.
        Assert.Contains("EmployeeCount", objData.Tables("Companies").Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName))
        Assert.Single(objData.Tables("Devices").Select("SerialNumber='CT-SN1'"))
    End Sub
End Class
