''' <summary>
''' Tests the attendance calculation end to end against the shared database. Each test adds its own
''' location, shift types, employees and devices, and writes raw punch rows into DeviceLogs.
''' Calculate then loads the data set and fills one row per employee and day, as a report would, and
''' Cells reads chosen columns back as strings. The xUnit Collection attribute puts the class in the
''' Database collection, so its tests do not run in parallel with the other tests of that
''' collection. Each test uses its own location, employee and device codes, so lookups by code match
''' only its own rows.
''' </summary>
<Collection("Database")>
Public Class AttendanceTests

    ''' <summary>
    ''' Every shift type gets a 09:00–13:00 partial day of 240 minutes and opens its punch window 60
    ''' minutes before BeginTime. For Q1 that is 08:00, which is why the second test's 07:30 punch
    ''' is left out.
    ''' </summary>
    Private Shared Sub AddShiftType(ByVal Code As String, ByVal LocationId As String, ByVal BeginTime As String, ByVal EndTime As String, ByVal Duration As String, Optional ByVal PartialDay As String = "")
        Dim objShiftType As New ShiftType With {.Id = "0", .Code = Code, .Name = Code, .LocationId = LocationId, .BeginTime = BeginTime, .EndTime = EndTime, .PartialDay = PartialDay, .PartialDayBeginTime = "09:00", .PartialDayEndTime = "13:00", .PartialDayDuration = "240", .FullDayDuration = Duration, .PunchBeginBefore = "60", .PunchEndAfter = "240"}
        Dim objError As New ErrorObj
        ShiftTypeManagement.AddUpdateShiftType(objShiftType, objError)
        Assert.Equal("", objError.Message)
    End Sub

    ''' <summary>
    ''' The id is read from objEmployee after the call, so the test relies on
    ''' AddUpdateEmployeeForAttendance writing the stored EmployeeId back into the object it was
    ''' given.
    ''' </summary>
    Private Shared Function AddEmployee(ByVal Code As String, ByVal LocationCode As String, ByVal LocationId As String, ByVal ShiftCode As String, Optional ByVal AllPunches As String = "", Optional ByVal OverTime As String = "", Optional ByVal WeeklyOff1 As String = "", Optional ByVal WeeklyOff2 As String = "", Optional ByVal WeeklyOffDays As String = "") As String
        Dim objEmployee As New Employee With {.EmployeeName = Code & " name", .EmployeeCode = Code, .Location = LocationCode, .AttendanceLocationId = LocationId, .Department = "Att", .Designation = "Tester", .DefaultShiftCode = ShiftCode, .ReportingTo = "", .WeeklyOff1 = WeeklyOff1, .WeeklyOff2 = WeeklyOff2, .WeeklyOffDays = WeeklyOffDays, .AllPunchConsideration = AllPunches, .WorkStatus = "w", .OverTimeApplicable = OverTime}
        Dim objError As New ErrorObj
        EmployeeManagement.AddUpdateEmployeeForAttendance(objEmployee, False, "", "", objError)
        Assert.Equal("", objError.Message)
        Return objEmployee.EmployeeId
    End Function

    ''' <summary>Registers a device with its last ping as the device server would and links it to the location.</summary>
    Friend Shared Function AddDevice(ByVal Serial As String, ByVal Direction As String, ByVal LocationId As String, Optional ByVal LastPing As Date = #1/1/2000#) As String
        ' The serial is also used as the device name, and the id is read back by that serial. If
        ' another device had the same serial, Rows(0) could be that other device. LastPing is
        ' written as yyyy-MM-dd HH:mm:ss text.
        DatabaseFixture.Execute("insert into Devices (DeviceName, DeviceDirection, SerialNumber, IsAttendanceDevice, LastPing) values ('" & Serial & "','" & Direction & "','" & Serial & "',1,'" & LastPing.ToString("yyyy-MM-dd HH:mm:ss") & "')")
        Dim DeviceId As String = DatabaseFixture.Query("select DeviceId from Devices where SerialNumber='" & Serial & "'").Rows(0)(0).ToString
        Dim objError As New ErrorObj
        LocationManagement.UpdateDeviceLocation(DeviceId, LocationId, objError)
        Assert.Equal("", objError.Message)
        Return DeviceId
    End Function

    Private Shared Sub Punch(ByVal DeviceId As String, ByVal Code As String, ByVal Direction As String, ParamArray LogDates() As String)
        For Each LogDate As String In LogDates
            ' Each time becomes its own DeviceLogs row, keyed by employee code rather than id, and
            ' every time in one call gets the same direction. DeviceId goes in unquoted because it
            ' is the numeric id read back in AddDevice. Times may carry seconds, as "08:50:20"
            ' does.
            DatabaseFixture.Execute("insert into DeviceLogs (DeviceId, EmployeeCode, LogDate, Direction) values (" & DeviceId & ",'" & Code & "','" & LogDate & "','" & Direction & "')")
        Next
    End Sub

    ''' <summary>Loads the data set and fills one row per employee and day, as a report would.</summary>
    Private Shared Function Calculate(ByVal LocationId As String, ByVal EmployeeCode As String, ByVal FromDate As String, ByVal ToDate As String, Optional ByVal UserLocation As String = "", Optional ByVal UserId As String = "") As DataTable
        Dim objCompany As New Company, objDataSet As New DataSet, objError As New ErrorObj
        ' The returned string is checked before objError, and both must be empty, so a failed load
        ' stops the test before any table is read.
        Assert.Equal("", AttendanceManagement.GetAttendanceDataSet(objCompany, objDataSet, LocationId, UserLocation, UserId, EmployeeCode, FromDate, ToDate, objError))
        Assert.Equal("", objError.Message)
        Dim objAttendance As DataTable = objDataSet.Tables("dtAttendance")
        ' Employees form the outer loop and days the inner one, from FromDate to ToDate inclusive,
        ' so rows come out employee by employee. Three employees over 2029-03-05 to 2029-03-06
        ' give the 6 rows that the first test counts.
        For Each Row As DataRow In objDataSet.Tables("dtEmployees").Rows
            Dim Day As Date = CDate(FromDate)
            Do While Day <= CDate(ToDate)
                ' Only the fields copied here reach CalculateAttendance. A field the calculation
                ' reads but that is missing from this line would arrive empty.
                Dim objEmployee As New Employee With {.EmployeeId = Row("EmployeeId").ToString, .EmployeeCode = Row("EmployeeCode").ToString, .EmployeeName = Row("EmployeeName").ToString, .AttendanceLocationId = Row("AttendanceLocationId").ToString, .AttendanceLocation = Row("AttendanceLocation").ToString, .Department = Row("Department").ToString, .Designation = Row("Designation").ToString, .DefaultShiftCode = Row("DefaultShiftCode").ToString, .WeeklyOff1 = Row("WeeklyOff1").ToString, .WeeklyOff2 = Row("WeeklyOff2").ToString, .WeeklyOffDays = Row("WeeklyOffDays").ToString, .AllPunchConsideration = Row("AllPunchConsideration").ToString, .OverTimeApplicable = Row("OverTimeApplicable").ToString}
                Dim objRow As DataRow = objAttendance.NewRow
                AttendanceManagement.CalculateAttendance(objRow, Day, objCompany, objEmployee, objDataSet, FromDate, ToDate)
                objAttendance.Rows.Add(objRow)
                Day = Day.AddDays(1)
            Loop
        Next
        Return objAttendance
    End Function

    Private Shared Function Cells(ByVal objTable As DataTable, ByVal Code As String, ByVal Day As String, ByVal ParamArray Columns() As String) As String()
        ' The filter uses a DataTable expression date literal (#...#), and (0) takes the first
        ' match. A missing employee or day therefore throws IndexOutOfRangeException rather than
        ' failing an Assert.
        Dim objRow As DataRow = objTable.Select("EmployeeCode='" & Code & "' and AttendanceDate=#" & Day & "#")(0)
        ' Values come back as strings in the order the columns are named, so each expected array
        ' lines up with its Columns list position by position.
        Return Columns.Select(Function(c) objRow(c).ToString).ToArray()
    End Function

    <Fact>
    Public Sub AttendanceIsCalculatedFromDeviceLogs()
        Dim LocationId As String = LocationTests.AddLocation("ATT-L1", "ATT-L1").Id
        AddShiftType("Q1", LocationId, "09:00", "17:00", "480")
        AddEmployee("ATT-E1", "ATT-L1", LocationId, "Q1")
        AddEmployee("ATT-E2", "ATT-L1", LocationId, "Q1")
        AddEmployee("ATT-E0", "ATT-L1", LocationId, "")
        Dim DeviceId As String = AddDevice("ATT-D1", "INOUT", LocationId)
        ' Both punches are logged IN, yet the Punches column expects 08:55IN;17:05OUT. On this
        ' INOUT device, the direction comes from the order of the punches, not from what was
        ' logged.
        Punch(DeviceId, "ATT-E1", "IN", "2029-03-05 08:55", "2029-03-05 17:05")
        Punch(DeviceId, "ATT-E2", "IN", "2029-03-05 09:30", "2029-03-05 13:30")

        Dim objTable As DataTable = Calculate(LocationId, "", "2029-03-05", "2029-03-06")
        Assert.Equal(6, objTable.Rows.Count)
        Dim Columns() As String = {"Shift", "InTime", "OutTime", "Duration", "LateBy", "EarlyBy", "Status", "Present", "Absent", "Punches"}
        ' 08:55 to 17:05 is 490 minutes, ten more than Q1's 480. The employee is neither late nor
        ' early, so the status is P with Present 1.
        Assert.Equal({"Q1 (09:00-17:00)", "08:55", "17:05", "490", "0", "0", "P", "1", "0", "08:55IN;17:05OUT;"}, Cells(objTable, "ATT-E1", "2029-03-05", Columns))
        ' 09:30 to 13:30 is 240 minutes, half of 480, which gives ½P with 0.5 present and 0.5
        ' absent. LateBy is 30 (09:30 less 09:00) and EarlyBy is 210 (17:00 less 13:30).
        Assert.Equal({"Q1 (09:00-17:00)", "09:30", "13:30", "240", "30", "210", "½P", "0.5", "0.5", "09:30IN;13:30OUT;"}, Cells(objTable, "ATT-E2", "2029-03-05", Columns))
        ' With no punches on 03-06, the shift is still shown, and the day is A with Absent 1.
        Assert.Equal({"Q1 (09:00-17:00)", "", "", "0", "0", "0", "A", "0", "1", ""}, Cells(objTable, "ATT-E2", "2029-03-06", Columns))
        ' Without a shift the company's working hours apply.
        Dim objCompany As New Company, objError As New ErrorObj
        CompanyManagement.GetCompanyDetails(objCompany, objError)
        ' The expected text is built from the company's own WorkBeginTime and WorkEndTime
        ' formatted as HH:mm. The check therefore holds whatever working hours the database
        ' carries.
        Assert.Equal({"CS (" & CDate(objCompany.WorkBeginTime).ToString("HH:mm") & "-" & CDate(objCompany.WorkEndTime).ToString("HH:mm") & ")", "A"}, Cells(objTable, "ATT-E0", "2029-03-06", "Shift", "Status"))

        ' With no single location, a user sees the employees of the locations linked to them.
        LocationManagement.AddUserLocations("951", "ATT-L1", objError)
        ' The location id "0" is passed, with user 951 and user location ATT-L1. The employees of
        ' that linked location are expected to come back in code order.
        objTable = Calculate("0", "", "2029-03-05", "2029-03-05", "ATT-L1", "951")
        Assert.Equal({"ATT-E0", "ATT-E1", "ATT-E2"}, objTable.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("EmployeeCode"))).ToArray())
        ' Statuses line up with the codes above. ATT-E0 has no punches, and ATT-E1 and ATT-E2
        ' match their results from the first calculation.
        Assert.Equal({"A", "P", "½P"}, objTable.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Status"))).ToArray())
    End Sub

    <Fact>
    Public Sub PunchesArePairedByDirectionAndOvernightShiftsEndNextDay()
        Dim LocationId As String = LocationTests.AddLocation("ATT-L2", "ATT-L2").Id
        AddShiftType("Q1", LocationId, "09:00", "17:00", "480")
        ' Q2 runs from 22:00 to 06:00, so its day ends after midnight.
        AddShiftType("Q2", LocationId, "22:00", "06:00", "480")
        ' ATT-E3 has all-punch pairing and overtime. ATT-E4 gets the same punches with neither, so
        ' the two rows show what those settings change.
        AddEmployee("ATT-E3", "ATT-L2", LocationId, "Q1", AllPunches:="1", OverTime:="1")
        AddEmployee("ATT-E4", "ATT-L2", LocationId, "Q1")
        AddEmployee("ATT-E5", "ATT-L2", LocationId, "Q2")
        ' On this DEVICE-direction device, each punch keeps its logged IN or OUT. The Punches
        ' lists below show this, with 08:10OUT among the IN punches.
        Dim DeviceId As String = AddDevice("ATT-D2", "DEVICE", LocationId)
        For Each Code As String In {"ATT-E3", "ATT-E4"}
            ' 07:30 lies before the window (09:00 less 60 minutes); 08:50:20 repeats within 60 seconds.
            Punch(DeviceId, Code, "IN", "2029-03-07 07:30", "2029-03-07 08:50", "2029-03-07 08:50:20", "2029-03-07 13:00", "2029-03-07 19:00")
            Punch(DeviceId, Code, "OUT", "2029-03-07 08:10", "2029-03-07 12:00", "2029-03-07 18:30")
        Next
        Punch(AddDevice("ATT-D3", "INOUT", LocationId), "ATT-E5", "IN", "2029-03-07 21:45", "2029-03-08 06:10")

        Dim objTable As DataTable = Calculate(LocationId, "", "2029-03-07", "2029-03-07")
        ' For ATT-E3, the 520 paired minutes split into Duration 480, Q1's full day, and OverTime
        ' 40. The unpaired 08:10 OUT and 19:00 IN add nothing. The repeated 08:50 stays in Punches
        ' but opens only one pair.
        Dim Columns() As String = {"Shift", "InTime", "OutTime", "Duration", "OverTime", "LateBy", "EarlyBy", "Status", "Punches"}
        ' Pairs 08:50-12:00 and 13:00-18:30 give 520 minutes, 40 of them overtime.
        Assert.Equal({"Q1 (09:00-17:00)", "08:50", "18:30", "480", "40", "0", "0", "P", "08:10OUT;08:50IN;08:50IN;12:00OUT;13:00IN;18:30OUT;19:00IN;"}, Cells(objTable, "ATT-E3", "2029-03-07", Columns))
        ' ATT-E4 takes the first punch in the window (08:10) and the last (19:00), giving 650
        ' minutes. OverTime stays 0 because ATT-E4 has no overtime.
        Assert.Equal({"Q1 (09:00-17:00)", "08:10", "19:00", "650", "0", "0", "0", "P", "08:10OUT;08:50IN;08:50IN;12:00OUT;13:00IN;18:30OUT;19:00IN;"}, Cells(objTable, "ATT-E4", "2029-03-07", Columns))
        ' The 03-07 row takes the 06:10 punch of 03-08 because the shift began on 03-07. 21:45 to
        ' 06:10 is 505 minutes, with LateBy and EarlyBy both 0.
        Assert.Equal({"Q2 (22:00-06:00)", "21:45", "06:10", "505", "0", "0", "0", "P", "21:45IN;06:10OUT;"}, Cells(objTable, "ATT-E5", "2029-03-07", Columns))

        ' A single employee code narrows every table to that employee.
        objTable = Calculate(LocationId, "ATT-E5", "2029-03-07", "2029-03-08")
        ' Only ATT-E5's two rows come back, although ATT-E3 and ATT-E4 belong to the same
        ' location.
        Assert.Equal({"ATT-E5", "ATT-E5"}, objTable.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("EmployeeCode"))).ToArray())
    End Sub

    <Fact>
    Public Sub HolidaysWeeklyOffsAndTheRosterMarkTheDay()
        Dim LocationId As String = LocationTests.AddLocation("ATT-L3", "ATT-L3").Id
        ' The partial times set by AddShiftType are 09:00–13:00, which is why the short Saturday
        ' 03-17 below shows Q1 (09:00-13:00).
        AddShiftType("Q1", LocationId, "09:00", "17:00", "480", PartialDay:="6")
        AddShiftType("Q3", LocationId, "10:00", "14:00", "240")
        ' Sundays off, and Saturdays of the 2nd and 4th week; other Saturdays are short (Q1 PartialDay 6).
        Dim EmployeeId As String = AddEmployee("ATT-E6", "ATT-L3", LocationId, "Q1", OverTime:="1", WeeklyOff1:="0", WeeklyOff2:="6", WeeklyOffDays:="2,4")
        Dim objError As New ErrorObj
        ' 2029-03-04 is a Sunday, already a weekly off. 2029-03-14 is a Wednesday.
        For Each HolidayDate As String In {"2029-03-04", "2029-03-14"}
            HolidayManagement.AddUpdateHoliday(New Holiday With {.Id = "0", .HolidayDate = HolidayDate, .Name = "ATT holiday", .LocationId = LocationId}, objError)
            Assert.Equal("", objError.Message)
        Next
        Dim objSchedule As New ShiftSchedule
        ' A roster form sends every day, empty where no shift is set.
        For Each objField In GetType(ShiftSchedule).GetFields()
            ' SetValue with "" needs every public field of ShiftSchedule to be a String, or
            ' reflection throws ArgumentException.
            objField.SetValue(objSchedule, "")
        Next
        ' With ShiftDate 2029-03-01, Day13 "wo" makes 03-13 a weekly off and Day15 "Q3" moves
        ' 03-15 to shift Q3.
        objSchedule.ShiftDate = "2029-03-01" : objSchedule.EmployeeId = EmployeeId : objSchedule.Day13 = "wo" : objSchedule.Day15 = "Q3"
        ShiftManagement.UpdateShiftSchedule(objSchedule, objError)
        Assert.Equal("", objError.Message)
        Dim DeviceId As String = AddDevice("ATT-D4", "INOUT", LocationId)
        ' On 03-14, 09:00–17:30 is 510 minutes worked on the holiday. On 03-15, 10:00–14:00 is
        ' exactly Q3's 240 minutes.
        Punch(DeviceId, "ATT-E6", "IN", "2029-03-14 09:00", "2029-03-14 17:30", "2029-03-15 10:00", "2029-03-15 14:00")

        Dim objTable As DataTable = Calculate(LocationId, "ATT-E6", "2029-03-04", "2029-03-17")
        Dim Columns() As String = {"Shift", "Status", "Holiday", "WeeklyOff", "HolidayPresent", "Absent", "Duration", "OverTime"}
        ' 03-04 is both a holiday and a Sunday, and it is expected as WO with Holiday 0.
        Assert.Equal({"Weekly Off", "WO", "0", "1", "0", "0", "0", "0"}, Cells(objTable, "ATT-E6", "2029-03-04", Columns))
        ' 03-10 is the second Saturday of March, 03-11 a Sunday, and 03-13 the roster's wo day.
        Assert.Equal({"Weekly Off", "WO", "0", "1", "0", "0", "0", "0"}, Cells(objTable, "ATT-E6", "2029-03-10", Columns))
        Assert.Equal({"Weekly Off", "WO", "0", "1", "0", "0", "0", "0"}, Cells(objTable, "ATT-E6", "2029-03-11", Columns))
        Assert.Equal({"Weekly Off", "WO", "0", "1", "0", "0", "0", "0"}, Cells(objTable, "ATT-E6", "2029-03-13", Columns))
        ' On a holiday the whole 510 minutes count as overtime.
        Assert.Equal({"Holiday", "HP", "1", "0", "1", "0", "0", "510"}, Cells(objTable, "ATT-E6", "2029-03-14", Columns))
        ' The roster's Q3 replaces Q1 on 03-15. 240 minutes fill Q3 exactly, so there is no
        ' overtime.
        Assert.Equal({"Q3 (10:00-14:00)", "P", "0", "0", "0", "0", "240", "0"}, Cells(objTable, "ATT-E6", "2029-03-15", Columns))
        ' 03-17 is the third Saturday, so it is a short working day rather than an off day. With
        ' no punches it is A.
        Assert.Equal({"Q1 (09:00-13:00)", "A", "0", "0", "0", "1", "0", "0"}, Cells(objTable, "ATT-E6", "2029-03-17", Columns))
    End Sub

    <Fact>
    Public Sub LeavesOutDutiesCompOffsAndApprovedHoursCompleteTheDay()
        Dim LocationId As String = LocationTests.AddLocation("ATT-L4", "ATT-L4").Id
        AddShiftType("Q1", LocationId, "09:00", "17:00", "480")
        Dim EmployeeId As String = AddEmployee("ATT-E7", "ATT-L4", LocationId, "Q1")
        Dim objError As New ErrorObj
        Dim objLeaveType As New LeaveType With {.Id = "0", .Code = "ZQ", .Name = "ATT leave", .YearlyLimit = "10"}
        LeaveTypeManagement.AddUpdateLeaveType(objLeaveType, objError)
        Assert.Equal("", objError.Message)
        EmployeeManagement.UpdateEmployeeLeaveLimit(New EmployeeLeaveLimit With {.EmployeeId = EmployeeId, .LeaveTypeId = objLeaveType.Id, .Year = "2029", .AllowedLimit = "10"}, objError)
        ' A leave type code may hold an A, as ZA does.
        Dim objLeaveTypeA As New LeaveType With {.Id = "0", .Code = "ZA", .Name = "ATT leave A", .YearlyLimit = "10"}
        LeaveTypeManagement.AddUpdateLeaveType(objLeaveTypeA, objError)
        EmployeeManagement.UpdateEmployeeLeaveLimit(New EmployeeLeaveLimit With {.EmployeeId = EmployeeId, .LeaveTypeId = objLeaveTypeA.Id, .Year = "2029", .AllowedLimit = "10"}, objError)
        ' Each array holds a date, a duration and a leave type id. Every leave covers one day
        ' (FromDate equals ToDate) and is stored already Approved.
        For Each Leave As String() In {({"2029-03-19", "Half Day", objLeaveType.Id}), ({"2029-03-20", "Full Day", objLeaveType.Id}), ({"2029-03-24", "Full Day", objLeaveTypeA.Id}), ({"2029-03-26", "Half Day", objLeaveTypeA.Id})}
            LeaveManagement.AddUpdateLeave(New Leave With {.Id = "0", .EmployeeCode = "ATT-E7", .FromDate = Leave(0), .ToDate = Leave(0), .LeaveTypeId = Leave(2), .Duration = Leave(1), .Remarks = "", .ApprovedByCode = "", .ApprovedDate = "2029-03-01", .Status = "Approved"}, "", "", objError)
            Assert.Equal("", objError.Message)
        Next
        ' The 240 minutes of out duty on 03-21 are half of Q1's 480.
        OutDutyManagement.AddUpdateOutDuty(New OutDuty With {.Id = "0", .EmployeeCode = "ATT-E7", .OutDutyDate = "2029-03-21", .Duration = "240", .Remarks = "", .ApprovedByCode = "", .ApprovedDate = "2029-03-01", .Status = "Approved"}, "", "", objError)
        Assert.Equal("", objError.Message)
        CompOffManagement.AddUpdateCompOff(New CompOff With {.Id = "0", .EmployeeCode = "ATT-E7", .CompOffDate = "2029-03-22", .Duration = "Full Day", .Remarks = "", .ApprovedByCode = "", .ApprovedDate = "2029-03-01", .Status = "Approved"}, "", "", objError)
        Assert.Equal("", objError.Message)
        ' A holiday on the Sunday and an empty roster, which the days checked below do not use.
        HolidayManagement.AddUpdateHoliday(New Holiday With {.Id = "0", .HolidayDate = "2029-03-25", .Name = "ATT holiday", .LocationId = LocationId}, objError)
        Dim objSchedule As New ShiftSchedule With {.ShiftDate = "2029-03-01", .EmployeeId = EmployeeId}
        ShiftManagement.UpdateShiftSchedule(objSchedule, objError)
        Assert.Equal("", objError.Message)
        Dim DeviceId As String = AddDevice("ATT-D5", "INOUT", LocationId)
        ' 03-19 and 03-21 each have 09:00–13:00, which is 240 minutes. 03-23 has 09:00–14:00,
        ' which is 300 minutes.
        Punch(DeviceId, "ATT-E7", "IN", "2029-03-19 09:00", "2029-03-19 13:00", "2029-03-21 09:00", "2029-03-21 13:00", "2029-03-23 09:00", "2029-03-23 14:00")

        ' Each array holds a duration, an overtime and the expected message. Text, 1441 (one more
        ' than the 1440 minutes of a day), a negative overtime, and either value given without the
        ' other are each rejected.
        For Each Wrong As String() In {({"abc", "0", "Invalid Approved Duration."}), ({"1441", "0", "Invalid Approved Duration."}), ({"480", "-5", "Invalid Approved OverTime."}), ({"480", "", "Please input Approved OverTime also."}), ({"", "30", "Please input Approved Duration also."})}
            ' A fresh ErrorObj for each case stops one message from carrying over into the next
            ' check.
            objError = New ErrorObj
            AttendanceManagement.UpdateAttendanceRegister("2029-03-23", EmployeeId, Wrong(0), Wrong(1), objError)
            Assert.Equal(Wrong(2), objError.Message)
        Next
        objError = New ErrorObj
        AttendanceManagement.UpdateAttendanceRegister("2029-03-23", EmployeeId, "420", "0", objError)
        ' The second call for the same day replaces the first. The query below expects one row of
        ' 480 and 30, not also the 420.
        AttendanceManagement.UpdateAttendanceRegister("2029-03-23", EmployeeId, "480", "30", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"480", "30"}, DatabaseFixture.Query("select ApprovedDuration, ApprovedOverTime from AttendanceRegister where EmployeeId=" & EmployeeId).Rows.Cast(Of DataRow).SelectMany(Function(r) r.ItemArray.Select(Function(v) v.ToString)).ToArray())

        Dim objTable As DataTable = Calculate(LocationId, "ATT-E7", "2029-03-19", "2029-03-26")
        Dim Columns() As String = {"Status", "Present", "Absent", "Leave", "LeaveTypeCode", "OutDuty", "CompOff", "Duration", "ApprovedDuration", "ApprovedOverTime", "Punches"}
        ' Half a day punched (240) plus half a day of ZQ leave gives ½P½ZQ with Absent 0. No
        ' approved hours were set for this day, so those cells are empty.
        Assert.Equal({"½P½ZQ", "0.5", "0", "0.5", "ZQ", "0", "0", "240", "", "", "09:00IN;13:00OUT;"}, Cells(objTable, "ATT-E7", "2029-03-19", Columns))
        Assert.Equal({"ZQ", "0", "0", "1", "ZQ", "0", "0", "0", "", "", ""}, Cells(objTable, "ATT-E7", "2029-03-20", Columns))
        ' The 240 punched minutes plus 240 of out duty give Duration 480 and a full P. The out
        ' duty is appended to Punches as OD:240.
        Assert.Equal({"P", "1", "0", "0", "", "240", "0", "480", "", "", "09:00IN;13:00OUT;OD:240"}, Cells(objTable, "ATT-E7", "2029-03-21", Columns))
        Assert.Equal({"CO", "0", "0", "0", "", "0", "1", "0", "", "", ""}, Cells(objTable, "ATT-E7", "2029-03-22", Columns))
        ' The register's 480 shows as Duration instead of the 300 punched minutes, with
        ' ApprovedOverTime 30 beside it.
        Assert.Equal({"P", "1", "0", "0", "", "0", "0", "480", "480", "30", "09:00IN;14:00OUT;"}, Cells(objTable, "ATT-E7", "2029-03-23", Columns))
        ' The A inside the code ZA is not read as absent: the status is ZA and Absent is 0.
        Assert.Equal({"ZA", "0", "0", "1", "ZA"}, Cells(objTable, "ATT-E7", "2029-03-24", "Status", "Present", "Absent", "Leave", "LeaveTypeCode"))
        ' 03-26 has half a day of ZA and no punches, so the other half counts as absent: ½A½ZA
        ' with Absent 0.5.
        Assert.Equal({"½A½ZA", "0", "0.5", "0.5", "ZA"}, Cells(objTable, "ATT-E7", "2029-03-26", "Status", "Present", "Absent", "Leave", "LeaveTypeCode"))

        ' A user kept to another location who names ATT-L4 loads nothing of it: no employee,
        ' roster, shift type, holiday, leave, out duty, comp off, punch or approved hours.
        LocationManagement.AddUserLocations("952", "ATT-L7", objError)
        Dim objDataSet As New DataSet
        ' Asking for a location outside the user's own returns an empty string and no error, while
        ' loading none of its rows.
        Assert.Equal("", AttendanceManagement.GetAttendanceDataSet(New Company, objDataSet, LocationId, "ATT-L7", "952", "", "2029-03-19", "2029-03-26", objError))
        For Each objLoaded As DataTable In objDataSet.Tables
            ' Tables with a LocationId column count only rows of ATT-L4, and tables without one
            ' must be empty. The table name is put into both strings, so a failing table is named
            ' in the message.
            Assert.Equal(objLoaded.TableName & ": 0", objLoaded.TableName & ": " & If(objLoaded.Columns.Contains("LocationId"), objLoaded.Select("LocationId='" & LocationId & "'"), objLoaded.Select()).Length)
        Next
    End Sub

    <Fact>
    Public Sub PeriodsTakeTheirOwnFirstAndLastPunch()
        Dim LocationId As String = LocationTests.AddLocation("ATT-L5", "ATT-L5").Id
        AddEmployee("ATT-E8", "ATT-L5", LocationId, "")
        AddEmployee("ATT-E9", "ATT-L5", LocationId, "")
        Dim DeviceId As String = AddDevice("ATT-D6", "INOUT", LocationId)
        Punch(DeviceId, "ATT-E8", "IN", "2029-03-26 07:00", "2029-03-26 10:00", "2029-03-26 11:00", "2029-03-26 14:30", "2029-03-26 22:30", "2029-03-27 01:30")
        ' Only period 3 is set here, 22:00 to 02:00 across midnight. Periods 1 and 2 keep whatever
        ' a new PeriodSettings holds.
        Dim objPeriods As New PeriodSettings With {.Period3BeginTime = "22:00", .Period3EndTime = "02:00"}

        Dim objDataSet As New DataSet, objError As New ErrorObj
        Assert.Equal("", AttendanceManagement.GetPeriodAttendanceDataSet(objDataSet, LocationId, "", "2029-03-26", "2029-03-26", objError))
        Dim objTable As DataTable = objDataSet.Tables("dtAttendance")
        For Each Row As DataRow In objDataSet.Tables("dtEmployees").Rows
            Dim objRow As DataRow = objTable.NewRow
            ' The Employee carries only its id and code for the period calculation.
            AttendanceManagement.CalculatePeriodwiseAttendance(objRow, #3/26/2029#, objPeriods, New Employee With {.EmployeeId = Row("EmployeeId").ToString, .EmployeeCode = Row("EmployeeCode").ToString}, objDataSet, "2029-03-26", "2029-03-26")
            objTable.Rows.Add(objRow)
        Next
        ' Period 1 takes 07:00–10:00 (180 minutes, status 0.5), and period 2 takes 11:00–14:30
        ' (210 minutes, status 1). Period 3 reaches into 03-27 for the 01:30 punch: 22:30 to 01:30
        ' is 180 minutes.
        Dim Columns() As String = {"P1InTime", "P1OutTime", "P1Duration", "P1Status", "P2Duration", "P2Status", "P3InTime", "P3OutTime", "P3Duration", "P3Status"}
        ' 180 minutes of 200 reach half (100); 210 are a full period.
        Assert.Equal({"07:00", "10:00", "180", "0.5", "210", "1", "22:30", "01:30", "180", "0.5"}, Cells(objTable, "ATT-E8", "2029-03-26", Columns))
        ' With no punches, every time is empty and every duration and status is 0.
        Assert.Equal({"", "", "0", "0", "0", "0", "", "", "0", "0"}, Cells(objTable, "ATT-E9", "2029-03-26", Columns))

        ' A location with one working employee loads that employee's punches without a code.
        Dim SoleLocationId As String = LocationTests.AddLocation("ATT-L6", "ATT-L6").Id
        AddEmployee("ATT-E10", "ATT-L6", SoleLocationId, "")
        Punch(AddDevice("ATT-D7", "INOUT", SoleLocationId), "ATT-E10", "IN", "2029-03-26 07:00", "2029-03-26 10:00")
        objDataSet = New DataSet
        ' No employee code is given, yet both of ATT-E10's punches load, because it is the only
        ' employee of ATT-L6.
        Assert.Equal("", AttendanceManagement.GetPeriodAttendanceDataSet(objDataSet, SoleLocationId, "", "2029-03-26", "2029-03-26", objError))
        Assert.Equal(2, objDataSet.Tables("dtPunches").Rows.Count)
    End Sub

    <Fact>
    Public Sub WeekNumberCountsTheWeekdayWithinItsMonth()
        ' March 2029 starts on a Thursday.
        Assert.Equal({"1", "1", "2", "5", "1"}, {#3/1/2029#, #3/5/2029#, #3/8/2029#, #3/29/2029#, #4/2/2029#}.Select(Function(d) AttendanceManagement.CalculateWeekNumberForAtt(d)).ToArray())
        ' A Date carrying a time of day gives an empty string, so callers pass the date alone.
        Assert.Equal("", AttendanceManagement.CalculateWeekNumberForAtt(#3/8/2029 9:00:00 AM#))
    End Sub
End Class
