''' <summary>
''' Checks dashboard counts and drill-down lists against a location built by SetUp, holding three
''' employees, two devices and four device logs spread over two days. The calls are made three ways:
''' with an explicit location Id and no user, with location "0" plus a user and that user's linked
''' location, and with an explicit location named by a user linked elsewhere, which must yield
''' nothing. The second test seeds leave, out-duty and comp-off requests and checks a manager's
''' pending counts per year.
''' </summary>
<Collection("Database")>
Public Class DashboardTests

    ''' <summary>
    ''' Adds an employee at the given location through the attendance employee save. ReportingTo
    ''' sets the manager that the pending-approval counts follow.
    ''' </summary>
    Private Shared Sub AddEmployee(ByVal Code As String, ByVal LocationId As String, Optional ByVal ReportingTo As String = "")
        Dim objEmployee As New Employee With {.EmployeeName = Code & " name", .EmployeeCode = Code, .AttendanceLocationId = LocationId, .Department = "Dash", .Designation = "Tester", .DefaultShiftCode = "", .ReportingTo = ReportingTo, .WeeklyOff1 = "", .WeeklyOff2 = "", .WeeklyOffDays = "", .AllPunchConsideration = "", .WorkStatus = "w", .OverTimeApplicable = ""}
        Dim objError As New ErrorObj
        EmployeeManagement.AddUpdateEmployeeForAttendance(objEmployee, False, "", "", objError)
        Assert.Equal("", objError.Message)
    End Sub

    ''' <summary>
    ''' Sorts the values so assertions do not depend on row order.
    ''' </summary>
    Private Shared Function Column(ByVal objTable As DataTable, ByVal Name As String) As String()
        Return objTable.Rows.Cast(Of DataRow).Select(Function(r) r(Name).ToString).OrderBy(Function(v) v).ToArray()
    End Function

    Private Shared Function SetUp() As String
        Dim LocationId As String = LocationTests.AddLocation("DSH-L1", "DSH-L1").Id
        For Each Code As String In {"DSH-E1", "DSH-E2", "DSH-E3"}
            AddEmployee(Code, LocationId)
        Next
        ' D1's time is now and D2's is ten minutes earlier; the checks below expect D1 online and
        ' D2 offline.
        Dim DeviceId As String = AttendanceTests.AddDevice("DSH-D1", "INOUT", LocationId, Now)
        AttendanceTests.AddDevice("DSH-D2", "INOUT", LocationId, Now.AddMinutes(-10))
        ' On the first day E1 has an IN and an OUT, E2 an IN, and E3 nothing. On the second day
        ' only E3 logs in.
        DatabaseFixture.Execute("insert into DeviceLogs (DeviceId, EmployeeCode, LogDate, Direction) values (" & DeviceId & ",'DSH-E1','2029-04-02 09:00','IN'), (" & DeviceId & ",'DSH-E1','2029-04-02 18:00','OUT'), (" & DeviceId & ",'DSH-E2','2029-04-02 10:00','IN'), (" & DeviceId & ",'DSH-E3','2029-04-03 09:00','IN')")
        Return LocationId
    End Function

    <Fact>
    Public Sub DashboardCountsEmployeesAndDevicesByStatus()
        Dim LocationId As String = SetUp()
        Dim Present As String = "", Absent As String = "", Online As String = "", Offline As String = ""
        Dim objError As New ErrorObj
        ' On the first day two of the three employees have logs, E1 once despite two logs, giving
        ' Present 2 and Absent 1. The devices split one online and one offline.
        DashboardManagement.GetDashboard("2029-04-02 00:00:00", "2029-04-02 23:59:59", LocationId, "", "", Present, Absent, Online, Offline, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"2", "1", "1", "1"}, {Present, Absent, Online, Offline})

        ' With no single location the user's linked locations count.
        LocationManagement.AddUserLocations("961", "DSH-L1", objError)
        ' On the second day only E3 logged in, so Present is 1 and Absent is 2. The location comes
        ' from the user's linked DSH-L1.
        DashboardManagement.GetDashboard("2029-04-03 00:00:00", "2029-04-03 23:59:59", "0", "961", "DSH-L1", Present, Absent, Online, Offline, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"1", "2", "1", "1"}, {Present, Absent, Online, Offline})

        Dim objEmployees As New DataTable
        DashboardManagement.GetEmployeeByStatus("2029-04-02 00:00:00", "2029-04-02 23:59:59", LocationId, "", "", "Present", objEmployees, objError)
        Assert.Equal({"DSH-E1", "DSH-E2"}, Column(objEmployees, "EmployeeCode"))
        objEmployees = New DataTable
        ' E3 is the only employee without a log on the first day, and its Location column carries
        ' the location name.
        DashboardManagement.GetEmployeeByStatus("2029-04-02 00:00:00", "2029-04-02 23:59:59", "0", "961", "DSH-L1", "Absent", objEmployees, objError)
        Assert.Equal({"DSH-E3"}, Column(objEmployees, "EmployeeCode"))
        Assert.Equal({"DSH-L1"}, Column(objEmployees, "Location"))

        Dim objDevices As New DataTable
        DashboardManagement.GetDeviceByStatus(LocationId, "", "", "Online", objDevices, objError)
        Assert.Equal({"DSH-D1"}, Column(objDevices, "DeviceName"))
        objDevices = New DataTable
        ' Through the user's linked location, D2 is the only offline device.
        DashboardManagement.GetDeviceByStatus("0", "961", "DSH-L1", "Offline", objDevices, objError)
        Assert.Equal({"DSH-D2"}, Column(objDevices, "DeviceName"))

        ' A user kept to another location who names DSH-L1 counts and lists none of it.
        LocationManagement.AddUserLocations("963", "DSH-L9", objError)
        DashboardManagement.GetDashboard("2029-04-02 00:00:00", "2029-04-02 23:59:59", LocationId, "963", "DSH-L9", Present, Absent, Online, Offline, objError)
        ' With the user linked only to DSH-L9, every count is zero even though the location Id
        ' names DSH-L1.
        Assert.Equal({"0", "0", "0", "0"}, {Present, Absent, Online, Offline})
        objEmployees = New DataTable
        DashboardManagement.GetEmployeeByStatus("2029-04-02 00:00:00", "2029-04-02 23:59:59", LocationId, "963", "DSH-L9", "Absent", objEmployees, objError)
        Assert.Empty(objEmployees.Rows)
        objDevices = New DataTable
        DashboardManagement.GetDeviceByStatus(LocationId, "963", "DSH-L9", "Online", objDevices, objError)
        Assert.Empty(objDevices.Rows)
        Assert.Equal("", objError.Message)
    End Sub

    <Fact>
    Public Sub ManagersSeeTheirPendingRequestsOfTheYear()
        Dim LocationId As String = LocationTests.AddLocation("DSH-L2", "DSH-L2").Id
        AddEmployee("DSH-M1", LocationId)
        AddEmployee("DSH-S1", LocationId, "DSH-M1")
        AddEmployee("DSH-S2", LocationId)
        Dim objError As New ErrorObj
        Dim objLeaveType As New LeaveType With {.Id = "0", .Code = "ZD", .Name = "Dash leave", .YearlyLimit = "10"}
        LeaveTypeManagement.AddUpdateLeaveType(objLeaveType, objError)
        ' Each subordinate gets one pending leave, one pending out duty and two pending comp offs.
        ' Only S1 reports to M1.
        For Each Code As String In {"DSH-S1", "DSH-S2"}
            LeaveManagement.AddUpdateLeave(New Leave With {.Id = "0", .EmployeeCode = Code, .FromDate = "2029-05-07", .ToDate = "2029-05-08", .LeaveTypeId = objLeaveType.Id, .Duration = "Full Day", .Remarks = "", .ApprovedByCode = "", .ApprovedDate = "2029-05-01", .Status = "Pending"}, "", "", objError)
            OutDutyManagement.AddUpdateOutDuty(New OutDuty With {.Id = "0", .EmployeeCode = Code, .OutDutyDate = "2029-05-09", .Duration = "120", .Remarks = "", .ApprovedByCode = "", .ApprovedDate = "2029-05-01", .Status = "Pending"}, "", "", objError)
            For Each CompOffDate As String In {"2029-05-10", "2029-05-11"}
                CompOffManagement.AddUpdateCompOff(New CompOff With {.Id = "0", .EmployeeCode = Code, .CompOffDate = CompOffDate, .Duration = "Full Day", .Remarks = "", .ApprovedByCode = "", .ApprovedDate = "2029-05-01", .Status = "Pending"}, "", "", objError)
            Next
        Next
        ' This approved out duty is not pending, so it must not raise the manager's count.
        OutDutyManagement.AddUpdateOutDuty(New OutDuty With {.Id = "0", .EmployeeCode = "DSH-S1", .OutDutyDate = "2029-05-14", .Duration = "120", .Remarks = "", .ApprovedByCode = "DSH-M1", .ApprovedDate = "2029-05-01", .Status = "Approved"}, "", "", objError)
        Assert.Equal("", objError.Message)

        Dim ManagerId As String = EmployeeManagement.GetEmployeeIdByCode("DSH-M1", objError)
        Dim Leaves, OutDuties, CompOffs As Integer
        DashboardManagement.GetManagerPendingApprovals("2029", ManagerId, Leaves, OutDuties, CompOffs, objError)
        Assert.Equal("", objError.Message)
        ' The counts cover S1's requests alone: 1 leave, 1 out duty with the approved one
        ' excluded, and 2 comp offs.
        Assert.Equal({1, 1, 2}, {Leaves, OutDuties, CompOffs})
        ' A year with no requests gives zeros, so the counts are assigned even when nothing
        ' matches.
        DashboardManagement.GetManagerPendingApprovals("2030", ManagerId, Leaves, OutDuties, CompOffs, objError)
        Assert.Equal({0, 0, 0}, {Leaves, OutDuties, CompOffs})
    End Sub
End Class
