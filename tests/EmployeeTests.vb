''' <summary>
''' Checks the employee library against the database that the shared Database collection fixture
''' prepares. Each test builds Employee objects and saves them through AddUpdateEmployee or
''' AddUpdateEmployeeForAttendance. It then checks the results two ways: through the library's
''' getters and through raw SQL run with DatabaseFixture.Query. Device access is checked by reading
''' the DeviceEmployees queue, and the tests also update that queue directly, doing the device
''' server's part. Every employee code begins with EMT- and each test uses location codes of its
''' own, and Codes keeps only EMT- rows, so list assertions are not disturbed by rows that other
''' test classes add.
''' </summary>
<Collection("Database")>
Public Class EmployeeTests

    ''' <summary>
    ''' The attendance location is the first entry of the comma list, so "EMT-L1,EMT-L2" gives
    ''' EMT-L1, and an empty Locations string gives an empty attendance location.
    ''' </summary>
    Private Shared Function NewEmployee(ByVal Code As String, ByVal Name As String, ByVal Locations As String) As Employee
        Return New Employee With {.EmployeeCode = Code, .EmployeeName = Name, .Location = Locations, .AttendanceLocation = Locations.Split(","c)(0)}
    End Function

    ''' <summary>
    ''' Returns the message from ErrorObj, so "" means the save went through. Tests keep the default
    ''' ForceAddLocation of True on the first save that brings in a new location code, and pass
    ''' False afterwards. UserLocation and UserId restrict the save to what that user may reach.
    ''' ForValidation runs the checks without writing.
    ''' </summary>
    Private Shared Function Save(ByVal objEmployee As Employee, Optional ByVal ForceAddLocation As Boolean = True, Optional ByVal UserLocation As String = "", Optional ByVal UserId As String = "", Optional ByVal ForValidation As Boolean = False) As String
        Dim objError As New ErrorObj
        EmployeeManagement.AddUpdateEmployee(objEmployee, ForceAddLocation, UserLocation, UserId, objError, ForValidation)
        Return objError.Message
    End Function

    ''' <summary>
    ''' Fills every field the attendance save checks with values these tests expect it to accept.
    ''' These include weekly offs 0 and 6, weekly-off days "1,3" and work status "w". ReportingTo
    ''' holds a comma list of manager codes, or "" for none.
    ''' </summary>
    Private Shared Function NewAttendanceEmployee(ByVal Code As String, ByVal Name As String, ByVal ReportingTo As String) As Employee
        Return New Employee With {.EmployeeCode = Code, .EmployeeName = Name, .AttendanceLocation = "EMT-AL", .Department = "Stores", .Designation = "Clerk",
            .DefaultShiftCode = "G", .ReportingTo = ReportingTo, .WeeklyOff1 = "0", .WeeklyOff2 = "6", .WeeklyOffDays = "1,3", .AllPunchConsideration = "1", .WorkStatus = "w", .OverTimeApplicable = ""}
    End Function

    ''' <summary>
    ''' Saves with no user restriction and False for the second argument, and returns the message so
    ''' that "" means saved.
    ''' </summary>
    Private Shared Function SaveForAttendance(ByVal objEmployee As Employee) As String
        Dim objError As New ErrorObj
        EmployeeManagement.AddUpdateEmployeeForAttendance(objEmployee, False, "", "", objError)
        Return objError.Message
    End Function

    ''' <summary>
    ''' Inserts the device row directly as the device server would and reads back the highest
    ''' DeviceId for the serial, which is the newest if a serial repeats. It then links the device
    ''' to the location through LocationManagement so the library's queueing can see it. The id is
    ''' returned as a string so it compares with query results.
    ''' </summary>
    Private Shared Function AddDevice(ByVal Serial As String, ByVal LocationCode As String) As String
        DatabaseFixture.Execute("insert into Devices (DeviceName, SerialNumber, Location) values ('" & Serial & "','" & Serial & "','" & LocationCode & "')")
        Dim DeviceId As String = DatabaseFixture.Query("select max(DeviceId) from Devices where SerialNumber='" & Serial & "'").Rows(0)(0).ToString
        Dim objError As New ErrorObj
        LocationManagement.UpdateDeviceLocation(DeviceId, LocationManagement.GetLocationId(LocationCode, objError), objError)
        Return DeviceId
    End Function

    ''' <summary>
    ''' Renders each queue row as "Command/Status", for example "Add/Pending", so a test can compare
    ''' an employee's whole queue as one array.
    ''' </summary>
    Private Shared Function Queue(ByVal EmployeeId As String) As String()
        Return DatabaseFixture.Query("select Command, Status from DeviceEmployees where EmployeeId=" & EmployeeId).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)) & "/" & CStr(r(1))).ToArray()
    End Function

    ''' <summary>
    ''' Takes either a DataRowCollection or a DataView, because both enumerate items that are
    ''' indexed late-bound by column name. It keeps only EMT- codes and keeps their order, so tests
    ''' can assert sort order.
    ''' </summary>
    Private Shared Function Codes(ByVal Rows As IEnumerable) As String()
        Return Rows.Cast(Of Object).Select(Function(r) CStr(r("EmployeeCode"))).Where(Function(c) c.StartsWith("EMT-")).ToArray()
    End Function

    <Fact>
    Public Sub EmployeesAreAddedUpdatedAndFoundByCodeAndId()
        Dim objAsha As Employee = NewEmployee("EMT-A1", "Asha", "EMT-L1,EMT-L2")
        objAsha.EmployeeDevicePassword = "1234"
        Dim objRavi As Employee = NewEmployee("EMT-A2", "Ravi", "EMT-L1")
        ' The first save uses ForceAddLocation to bring in EMT-L1 and EMT-L2. The second passes
        ' False and relies on EMT-L1 now existing.
        Assert.Equal("", Save(objAsha))
        Assert.Equal("", Save(objRavi, False))
        Dim objError As New ErrorObj
        ' Save writes the new EmployeeId back into the object, which is what lets the ids be
        ' compared here.
        Assert.Equal(objAsha.EmployeeId, EmployeeManagement.GetEmployeeIdByCode("EMT-A1", objError))
        Assert.Equal("EMT-A2", EmployeeManagement.GetEmployeeCodeById(objRavi.EmployeeId, objError))
        ' An unknown code gives "" rather than an error message.
        Assert.Equal("", EmployeeManagement.GetEmployeeIdByCode("EMT-NONE", objError))
        Dim objRow As DataRow = EmployeeManagement.GetEmployeeDetails("EMT-A1", objError).Rows(0)
        ' Role was never set on the object, and the stored employee reads back as "Normal User".
        Assert.Equal({"Asha", "EMT-L1,EMT-L2", "Normal User"}, {objRow("EmployeeName"), objRow("Location"), objRow("Role")})
        ' AttendanceLocationId holds the id of the first listed location, as NewEmployee chose it.
        Assert.Equal(CStr(LocationManagement.GetLocationId("EMT-L1", objError)), DatabaseFixture.Query("select AttendanceLocationId from Employees where EmployeeCode='EMT-A2'").Rows(0)(0).ToString)
        Dim objLocations As New DataTable
        EmployeeManagement.GetEmployeeLocations(objLocations, objAsha.EmployeeId, objError)
        Assert.Equal({"EMT-L1", "EMT-L2"}, objLocations.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Code"))).ToArray())

        objAsha.EmployeeName = "Asha K"
        objAsha.Location = "EMT-L2"
        objAsha.ExpiryTo = "2030-12-31"
        ' An empty device password on update must leave the stored one in place, as the query of
        ' EmployeeDevicePassword below checks.
        objAsha.EmployeeDevicePassword = ""
        Assert.Equal("", Save(objAsha, False))
        objRow = EmployeeManagement.GetEmployeeDetails("EMT-A1", objError).Rows(0)
        ' ExpiryTo comes back as a date with a midnight time part, not as the string that was
        ' given.
        Assert.Equal({"Asha K", "EMT-L2", "2030-12-31T00:00:00"}, {objRow("EmployeeName"), objRow("Location"), objRow("ExpiryTo")})
        Assert.Equal("1234", DatabaseFixture.Query("select EmployeeDevicePassword from Employees where EmployeeCode='EMT-A1'").Rows(0)(0))
        ' Renaming a saved employee updates the same row by EmployeeId. The new code is split into
        ' its non-numeric prefix and trailing number: "EMT-A12" gives "EMT-A" and "12".
        objRavi.EmployeeCode = "EMT-A12"
        Assert.Equal("", Save(objRavi, False))
        Assert.Equal({"EMT-A12", "EMT-A", "12"}, DatabaseFixture.Query("select EmployeeCode, StringCode, NumericCode from Employees where EmployeeId=" & objRavi.EmployeeId).Rows(0).ItemArray.Select(Function(v) v.ToString).ToArray())
        ' The same ErrorObj went to every getter above, so an empty message shows none of them
        ' reported an error.
        Assert.Equal("", objError.Message)
    End Sub

    <Fact>
    Public Sub InvalidEmployeesAndInaccessibleLocationsAreRefused()
        ' Saving EMT-V1 first gives the duplicate-code case below something to clash with, and
        ' brings in EMT-VL.
        Assert.Equal("", Save(NewEmployee("EMT-V1", "Vani", "EMT-VL")))
        Assert.Equal("Please enter Employee Full Name.", Save(NewEmployee("EMT-V2", " ", "EMT-VL")))
        ' 251 characters is over the name limit. The code case below is "EMT-" plus 47 nines,
        ' which is 51 characters.
        Assert.Equal("Please enter Employee Full Name with less than 250 characters.", Save(NewEmployee("EMT-V2", New String("n"c, 251), "EMT-VL")))
        Assert.Equal("Please enter Employee Code with less than 50 characters.", Save(NewEmployee("EMT-" & New String("9"c, 47), "Vani", "EMT-VL")))
        Assert.Equal("Employee Code Can't be '0'.", Save(NewEmployee("0", "Vani", "EMT-VL")))
        Assert.Equal("Special characters are not allowed. [  ] ' ! @ % #", Save(NewEmployee("EMT-V#2", "Vani", "EMT-VL")))
        Assert.Equal("Employee Code or Device Code already exists.", Save(NewEmployee("EMT-V1", "Other", "EMT-VL")))
        ' A 51-character location code is refused with the location code message, not the employee
        ' code message.
        Assert.Equal("Please enter Code with less than 50 characters.", Save(NewEmployee("EMT-V2", "Vani", New String("L"c, 51))))
        Dim objNoPlace As Employee = NewEmployee("EMT-V2", "Vani", "EMT-VL")
        ' Without ForceAddLocation, an empty attendance location is refused as an invalid
        ' location.
        objNoPlace.AttendanceLocation = ""
        Assert.Equal("Invalid Location.", Save(objNoPlace, False))
        Dim objError As New ErrorObj
        ' User 4161 may reach only EMT-VU, so an employee at EMT-VL is refused for that user while
        ' one at EMT-VU passes.
        LocationManagement.AddUserLocations("4161", "EMT-VU", objError)
        Assert.Equal("Location not accessible.", Save(NewEmployee("EMT-V2", "Vani", "EMT-VL"), False, "EMT-VU", "4161"))
        ' ForValidation True runs the checks only. The count below shows that neither this call
        ' nor any refused save wrote EMT-V2.
        Assert.Equal("", Save(NewEmployee("EMT-V2", "Vani", "EMT-VU"), False, "EMT-VU", "4161", True))
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from Employees where EmployeeCode='EMT-V2'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub DeviceAccessIsQueuedForTheDevicesAtTheEmployeesLocations()
        ' The setup employee brings in both locations, so the device can be linked to EMT-QD and
        ' later saves can pass False.
        Assert.Equal("", Save(NewEmployee("EMT-Q0", "Setup", "EMT-QP,EMT-QD")))
        ' The device sits only at EMT-QD, so the employee's two locations still yield a single
        ' queue row.
        Dim DeviceId As String = AddDevice("EMT-SN1", "EMT-QD")
        Dim objEmployee As Employee = NewEmployee("EMT-Q1", "Queued", "EMT-QP,EMT-QD")
        Assert.Equal("", Save(objEmployee, False))
        Assert.Equal({"Add/Pending"}, Queue(objEmployee.EmployeeId))
        Assert.Equal(DeviceId, DatabaseFixture.Query("select DeviceId from DeviceEmployees where EmployeeId=" & objEmployee.EmployeeId).Rows(0)(0).ToString)

        ' The device server marks the row as taken.
        DatabaseFixture.Execute("update DeviceEmployees set Status='Success' where EmployeeId=" & objEmployee.EmployeeId)
        ' Saving with nothing changed leaves the Success row alone, so nothing is queued again.
        Assert.Equal("", Save(objEmployee, False))
        Assert.Equal({"Add/Success"}, Queue(objEmployee.EmployeeId))
        ' Changing the RFID number sets the same row back to Add/Pending, so the device is sent
        ' the employee again.
        objEmployee.EmployeeRFIDNumber = "778899"
        Assert.Equal("", Save(objEmployee, False))
        Assert.Equal({"Add/Pending"}, Queue(objEmployee.EmployeeId))

        DatabaseFixture.Execute("update DeviceEmployees set Status='Success' where EmployeeId=" & objEmployee.EmployeeId)
        Dim objError As New ErrorObj
        ' Dropping EMT-QD from the employee's locations turns the device row into Delete/Pending,
        ' and restoring it turns the row back into Add/Pending.
        objEmployee.Location = "EMT-QP"
        EmployeeManagement.UpdateEmployeeAccess(objEmployee, "", "", objError)
        Assert.Equal({"Delete/Pending"}, Queue(objEmployee.EmployeeId))
        objEmployee.Location = "EMT-QP,EMT-QD"
        EmployeeManagement.UpdateEmployeeAccess(objEmployee, "", "", objError)
        Assert.Equal({"Add/Pending"}, Queue(objEmployee.EmployeeId))
        ' A validation-only update checks access and writes nothing.
        objEmployee.Location = "EMT-QP"
        ' With the validation flag, the queue and the stored locations must stay as they were,
        ' which the two checks below confirm.
        EmployeeManagement.UpdateEmployeeAccess(objEmployee, "", "", objError, True)
        Assert.Equal({"Add/Pending"}, Queue(objEmployee.EmployeeId))
        objEmployee.Location = "EMT-QP,EMT-QD"
        Assert.Equal("EMT-QP,EMT-QD", EmployeeManagement.GetEmployeeDetails("EMT-Q1", objError).Rows(0)("Location"))
        ' User 4191 may reach only EMT-QP, so it may not change an employee who is also at EMT-QD.
        ' The refusal comes back in objError.
        LocationManagement.AddUserLocations("4191", "EMT-QP", objError)
        EmployeeManagement.UpdateEmployeeAccess(objEmployee, "EMT-QP", "4191", objError)
        Assert.Equal("Location not accessible.", objError.Message)

        DatabaseFixture.Execute("update DeviceEmployees set Status='Success' where EmployeeId=" & objEmployee.EmployeeId)
        ' A fresh ErrorObj is needed because objError still holds the refusal from the previous
        ' call.
        objError = New ErrorObj
        ' Changing the per-location settings for EMT-QD queues the employee for that location's
        ' device again, and the settings read back through GetEmployeeLocations.
        EmployeeManagement.UpdateEmployeeLocationSettings("EMT-QD", objEmployee.EmployeeId, "door=1", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"Add/Pending"}, Queue(objEmployee.EmployeeId))
        Dim objLocations As New DataTable
        EmployeeManagement.GetEmployeeLocations(objLocations, objEmployee.EmployeeId, objError)
        Assert.Equal("door=1", objLocations.Select("Code='EMT-QD'")(0)("Settings"))
    End Sub

    <Fact>
    Public Sub AttendanceFormSavesItsFieldsManagersAndPassword()
        Dim objManager As Employee = NewAttendanceEmployee("EMT-M1", "Manager", "")
        Dim objClerk As Employee = NewAttendanceEmployee("EMT-M2", "Clerk", "EMT-M1")
        objClerk.Password = "pw1"
        objClerk.Role = "Admin User"
        ' The manager is saved first so the clerk's ReportingTo code can be resolved.
        Assert.Equal("", SaveForAttendance(objManager))
        Assert.Equal("", SaveForAttendance(objClerk))
        Dim objRow As DataRow = DatabaseFixture.Query("select Department, WeeklyOffDays, WorkStatus, Role, Password from Employees where EmployeeCode='EMT-M2'").Rows(0)
        ' The object asks for Admin User, but the test expects the stored role to stay Normal
        ' User. The password is stored as the output of EncryptPassword.getEncryptedPassword, not
        ' as given.
        Assert.Equal({"Stores", "1,3", "w", "Normal User", EncryptPassword.getEncryptedPassword("pw1")}, objRow.ItemArray)
        Dim objError As New ErrorObj
        Dim objTeam As New DataTable
        EmployeeManagement.GetManagerEmployeeCodes(objTeam, objManager.EmployeeId, objError)
        Assert.Equal({"EMT-M2"}, Codes(objTeam.Rows))

        ' Clearing ReportingTo removes the manager link, which the empty team below checks. The
        ' same save renames the clerk and changes the designation.
        objClerk.ReportingTo = ""
        objClerk.Designation = "Senior clerk"
        objClerk.Password = ""
        objClerk.EmployeeCode = "EMT-M22"
        Assert.Equal("", SaveForAttendance(objClerk))
        objTeam = New DataTable
        EmployeeManagement.GetManagerEmployeeCodes(objTeam, objManager.EmployeeId, objError)
        Assert.Empty(objTeam.Rows)
        Assert.Equal("Senior clerk", DatabaseFixture.Query("select Designation from Employees where EmployeeCode='EMT-M22'").Rows(0)(0))

        ' Each case starts from a valid employee and breaks one field, and its key is the expected
        ' message. "7" is refused as a weekly off while 0 and 6 pass. One unknown code in the
        ' ReportingTo list fails the whole list.
        Dim Cases As New Dictionary(Of String, Action(Of Employee)) From {
            {"Please enter Department .", Sub(e) e.Department = ""},
            {"Invalid Weekly Off1", Sub(e) e.WeeklyOff1 = "7"},
            {"Invalid Weekly Off2", Sub(e) e.WeeklyOff2 = "x"},
            {"Invalid Weekly Off 2 Weeks", Sub(e) e.WeeklyOffDays = "1,6"},
            {"Invalid Work Status", Sub(e) e.WorkStatus = "x"},
            {"ReportingTo Manager code does'nt exists.", Sub(e) e.ReportingTo = "EMT-M1,EMT-NOBODY"},
            {"Employee Code or Device Code already exists.", Sub(e) e.EmployeeCode = "EMT-M1"},
            {"Please enter Code with less than 50 characters.", Sub(e) e.AttendanceLocation = New String("L"c, 51)}}
        For Each objCase In Cases
            Dim objEmployee As Employee = NewAttendanceEmployee("EMT-M3", "Third", "")
            objCase.Value.Invoke(objEmployee)
            Assert.Equal(objCase.Key, SaveForAttendance(objEmployee))
        Next
        ' None of the refused cases wrote an EMT-M3 row.
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from Employees where EmployeeCode='EMT-M3'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PhotoIsKeptAsOneAIFace()
        Dim objEmployee As Employee = NewEmployee("EMT-P1", "Photo", "EMT-PL")
        Assert.Equal("", Save(objEmployee))
        Dim objError As New ErrorObj
        ' With no biometrics the list is just ","; it is comma-delimited and wrapped in commas, as
        ' ",AI," shows below.
        Assert.Equal(",", EmployeeManagement.GetEmployeeBiometricList("EMT-P1", objError))
        objEmployee.Photo = "face-1"
        EmployeeManagement.UpdateEmployeePhoto(objEmployee, objError)
        ' A second photo replaces the first, so only one AI face is kept and it holds the latest
        ' content.
        objEmployee.Photo = "face-2"
        EmployeeManagement.UpdateEmployeePhoto(objEmployee, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("face-2", EmployeeManagement.GetEmployeeAIFace("EMT-P1", objError))
        Assert.Equal(",AI,", EmployeeManagement.GetEmployeeBiometricList("EMT-P1", objError))
        ' An unknown code gives "" for its AI face.
        Assert.Equal("", EmployeeManagement.GetEmployeeAIFace("EMT-P2", objError))
    End Sub

    <Fact>
    Public Sub ListsAndSearchFollowLocationUserAndOrder()
        ' F10 and F2 are chosen so that numeric order, with F2 first, differs from text order,
        ' with F10 first.
        For Each Code As String In {"EMT-F10", "EMT-F2"}
            Assert.Equal("", Save(NewEmployee(Code, "Filter " & Code, "EMT-FL")))
        Next
        Assert.Equal("", Save(NewEmployee("EMT-F3", "Other", "EMT-GL")))
        Dim objError As New ErrorObj
        ' User 4171 may reach only EMT-GL, where only EMT-F3 lives.
        LocationManagement.AddUserLocations("4171", "EMT-GL", objError)
        Dim FL As String = LocationManagement.GetLocationId("EMT-FL", objError)

        Dim objView As DataView = Nothing
        EmployeeManagement.GetEmployeeDetailsWithFilterExperession(objView, FL, "", "", objError)
        ' The default ascending order puts EMT-F2 before EMT-F10, so the list orders by the
        ' numeric part rather than as text. "desc" reverses it.
        Assert.Equal({"EMT-F2", "EMT-F10"}, Codes(objView))
        EmployeeManagement.GetEmployeeDetailsWithFilterExperession(objView, FL, "", "", objError, "desc")
        Assert.Equal({"EMT-F10", "EMT-F2"}, Codes(objView))
        ' Location "0" applies no single-location filter, so the user's own locations decide and
        ' only EMT-F3 is returned.
        EmployeeManagement.GetEmployeeDetailsWithFilterExperession(objView, "0", "EMT-GL", "4171", objError)
        Assert.Equal({"EMT-F3"}, Codes(objView))
        EmployeeManagement.GetAttendanceEmployeeDetailsWithFilterExperession(objView, "0", "EMT-GL", "4171", "w", objError)
        Assert.Equal({"EMT-F3"}, Codes(objView))
        ' For work status "r", none of the EMT-FL employees are returned.
        EmployeeManagement.GetAttendanceEmployeeDetailsWithFilterExperession(objView, FL, "", "", "r", objError)
        Assert.Empty(Codes(objView))

        Dim objDt As New DataTable
        EmployeeManagement.GetAttendanceEmployees(objDt, "EMT-F2", FL, "", "", objError)
        Assert.Equal({"EMT-F2"}, Codes(objDt.Rows))
        Assert.Equal("EMT-FL", objDt.Rows(0)("AttendanceLocation"))
        EmployeeManagement.GetEmployeeCodes(objDt, FL, "", "", objError)
        ' This list's order is not asserted, so the codes are sorted before comparing.
        Assert.Equal({"EMT-F10", "EMT-F2"}, Codes(objDt.Rows).OrderBy(Function(c) c).ToArray())
        ' The search compares codes as text. It returns EMT-F10 then EMT-F2 and cuts EMT-F3 at the
        ' limit of 2.
        EmployeeManagement.SearchEmployee(objDt, "EMT-F", 2, "0", "", "", objError)
        Assert.Equal({"EMT-F10", "EMT-F2"}, Codes(objDt.Rows))
        EmployeeManagement.SearchEmployee(objDt, "EMT-F", 5, "0", "EMT-GL", "4171", objError)
        Assert.Equal({"EMT-F3"}, Codes(objDt.Rows))
        Assert.Equal("", objError.Message)
        ' A user kept to EMT-GL who asks for EMT-FL by its id gets none of its employees.
        EmployeeManagement.GetEmployeeDetailsWithFilterExperession(objView, FL, "EMT-GL", "4171", objError)
        Assert.Empty(Codes(objView))
        EmployeeManagement.GetAttendanceEmployeeDetailsWithFilterExperession(objView, FL, "EMT-GL", "4171", "w", objError)
        Assert.Empty(Codes(objView))
        EmployeeManagement.GetAttendanceEmployees(objDt, "", FL, "EMT-GL", "4171", objError)
        Assert.Empty(Codes(objDt.Rows))
        EmployeeManagement.GetEmployeeCodes(objDt, FL, "EMT-GL", "4171", objError)
        Assert.Empty(Codes(objDt.Rows))
        EmployeeManagement.SearchEmployee(objDt, "EMT-F", 5, FL, "EMT-GL", "4171", objError)
        Assert.Empty(Codes(objDt.Rows))
        Assert.Equal("", objError.Message)
        ' Empty user location and id mean no restriction, so EMT-F2 is reachable then but not for
        ' user 4171.
        Assert.True(EmployeeManagement.IsEmployeeAccessible("EMT-F3", "EMT-GL", "4171", objError))
        Assert.False(EmployeeManagement.IsEmployeeAccessible("EMT-F2", "EMT-GL", "4171", objError))
        Assert.True(EmployeeManagement.IsEmployeeAccessible("EMT-F2", "", "", objError))
    End Sub

    <Fact>
    Public Sub DeviceLogsAreReadForTheEmployeeWithinTheRange()
        ' The EMT-G2 row checks the filter by employee code. The row one second after the upper
        ' bound checks that the range is inclusive at both ends and excludes anything later.
        DatabaseFixture.Execute("insert into DeviceLogs (DeviceId, EmployeeCode, LogDate, Direction) values (1,'EMT-G1','2024-03-01 08:00:00','in'), (1,'EMT-G1','2024-03-02 18:00:00','out'), (1,'EMT-G1','2024-03-02 18:00:01','in'), (1,'EMT-G2','2024-03-01 09:00:00','in')")
        Dim objError As New ErrorObj
        Dim objLogs As DataTable = EmployeeManagement.GetEmployeeDeviceLogs("2024-03-01 08:00:00", "2024-03-02 18:00:00", "EMT-G1", objError)
        Assert.Equal("", objError.Message)
        ' The rows come back in log-time order.
        Assert.Equal({"in", "out"}, objLogs.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Direction"))).ToArray())
    End Sub

    <Fact>
    Public Sub LeaveLimitsAreKeptPerEmployeeTypeAndYear()
        Dim objEmployee As Employee = NewEmployee("EMT-LL", "Limits", "EMT-LLL")
        Assert.Equal("", Save(objEmployee))
        Dim objError As New ErrorObj
        ' Id "0" makes AddUpdateLeaveType insert the type and write the new id back into
        ' objType.Id.
        Dim objType As New LeaveType With {.Id = "0", .Code = "XE", .Name = "EMT leave", .YearlyLimit = "12"}
        LeaveTypeManagement.AddUpdateLeaveType(objType, objError)
        Assert.Equal("", objError.Message)
        ' A second limit for the same employee, type and year replaces the first, so the stored
        ' limit is 7, not 12.
        For Each Limit As String In {"5", "7"}
            EmployeeManagement.UpdateEmployeeLeaveLimit(New EmployeeLeaveLimit With {.EmployeeId = objEmployee.EmployeeId, .LeaveTypeId = objType.Id, .Year = "2024", .AllowedLimit = Limit}, objError)
        Next
        EmployeeManagement.UpdateEmployeeLeaveLimit(New EmployeeLeaveLimit With {.EmployeeId = objEmployee.EmployeeId, .LeaveTypeId = objType.Id, .Year = "2025", .AllowedLimit = "3"}, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(7D, CDec(EmployeeManagement.GetEmployeeLeaveLimit(objEmployee.EmployeeId, objType.Id, "2024", objError)))
        ' A year with no limit row gives "0".
        Assert.Equal("0", EmployeeManagement.GetEmployeeLeaveLimit(objEmployee.EmployeeId, objType.Id, "2023", objError))
        Dim objView As DataView = Nothing
        EmployeeManagement.GetEmployeeLeaveLimits(objView, objEmployee.EmployeeId, "2024", objError)
        ' The view lists leave types beyond this test's, so only the XE row is checked.
        Dim objRows() As DataRowView = objView.Cast(Of DataRowView).Where(Function(r) CStr(r("Code")) = "XE").ToArray()
        Assert.Equal(7D, CDec(Assert.Single(objRows)("AllowedLimit")))

        ' Non-numeric and negative limits are both refused. The count of 2 below shows they wrote
        ' nothing and that the two updates for the first year made one row.
        For Each Bad As String In {"many", "-1"}
            EmployeeManagement.UpdateEmployeeLeaveLimit(New EmployeeLeaveLimit With {.EmployeeId = objEmployee.EmployeeId, .LeaveTypeId = objType.Id, .Year = "2024", .AllowedLimit = Bad}, objError)
            Assert.Equal("Please enter valid Leave Limit", objError.Message)
        Next
        Assert.Equal(2, DatabaseFixture.Query("select count(*) from EmployeeLeaveLimits where EmployeeId=" & objEmployee.EmployeeId).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub DeleteChecksAccessThenRemovesTheEmployeeAndQueuesDeviceDeletes()
        ' The setup employee brings in EMT-DL so the device can be linked there and the deleted
        ' employee's removal gets queued.
        Assert.Equal("", Save(NewEmployee("EMT-D0", "Setup", "EMT-DL")))
        AddDevice("EMT-SN2", "EMT-DL")
        Dim objManager As Employee = NewAttendanceEmployee("EMT-D1", "Boss", "")
        Assert.Equal("", SaveForAttendance(objManager))
        Dim objEmployee As Employee = NewEmployee("EMT-D2", "Leaving", "EMT-DL")
        Assert.Equal("", Save(objEmployee))
        Dim objError As New ErrorObj
        ' AddManagers takes the manager codes already wrapped in single quotes.
        EmployeeManagement.AddManagers(objEmployee.EmployeeId, "'EMT-D1'", objError)
        objEmployee.Photo = "face"
        EmployeeManagement.UpdateEmployeePhoto(objEmployee, objError)
        LocationManagement.AddUserLocations("4181", "EMT-DU", objError)

        ' User 4181 may reach only EMT-DU, so deleting an employee at EMT-DL is refused and the
        ' employee remains.
        EmployeeManagement.DeleteEmployee("EMT-D2", "EMT-DU", "4181", objError)
        Assert.Equal("Employee not accessible.", objError.Message)
        Assert.Equal(objEmployee.EmployeeId, EmployeeManagement.GetEmployeeIdByCode("EMT-D2", objError))

        objError = New ErrorObj
        ' The validate-only delete leaves the employee in place, as the id lookup confirms.
        EmployeeManagement.DeleteEmployee("EMT-D2", "", "", objError, True)
        Assert.Equal(objEmployee.EmployeeId, EmployeeManagement.GetEmployeeIdByCode("EMT-D2", objError))
        EmployeeManagement.DeleteEmployee("EMT-D2", "", "", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("", EmployeeManagement.GetEmployeeIdByCode("EMT-D2", objError))
        Dim Id As String = objEmployee.EmployeeId
        ' The three counts are summed, so one assertion covers location links, manager links and
        ' biometric rows.
        Assert.Equal(0, DatabaseFixture.Query("select (select count(*) from LocationEmployees where EmployeeId=" & Id & ") + (select count(*) from EmployeeManagers where EmployeeId=" & Id & ") + (select count(*) from EmployeesBio where EmployeeCode='EMT-D2')").Rows(0)(0))
        ' Deleting the employee turns the device row into Delete/Pending.
        Assert.Equal({"Delete/Pending"}, Queue(Id))
    End Sub
End Class
