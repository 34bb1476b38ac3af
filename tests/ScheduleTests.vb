''' <summary>
''' Tests shift rosters, company department shift ranges, holidays and period settings against the
''' shared test database. Schedule builds a ShiftSchedule from a date and a list of day codes, and
''' Roster reads one month's roster for a location and user. AddDepartmentShift and DepartmentShifts
''' add and list ranges for the fixed company 9301. Codes carry SCH-, HOL or HOLV prefixes, and
''' queries filter on them because other tests in the "Database" collection write to the same
''' tables.
''' </summary>
<Collection("Database")>
Public Class ScheduleTests

    Private Shared Function AddEmployee(ByVal Code As String, ByVal LocationId As String) As String
        ' Only name, code and attendance location Id are set, and the add writes the new
        ' EmployeeId back.
        Dim objEmployee As New Employee With {.EmployeeName = Code & " name", .EmployeeCode = Code, .AttendanceLocationId = LocationId}
        Dim objError As New ErrorObj
        EmployeeManagement.AddEmployee(objEmployee, objError)
        Assert.Equal("", objError.Message)
        Return objEmployee.EmployeeId
    End Function

    Private Shared Function Schedule(ByVal EmployeeId As String, ByVal ParamArray Days() As String) As ShiftSchedule
        ' Days(0) is the schedule date, and Days(1) onward become Day1, Day2 and so on. Assigning
        ' to the function name sets its return value.
        Schedule = New ShiftSchedule With {.EmployeeId = EmployeeId, .ShiftDate = Days(0)}
        For Day As Integer = 1 To 31
            ' Day1 to Day31 are set by reflection. GetField finds only public fields, so if these
            ' were properties it would return Nothing and SetValue would throw. Days not given get
            ' Nothing, so Schedule(id, date, "GS", "N") sets Day1 to "GS", Day2 to "N" and Day3 to
            ' Day31 to Nothing.
            GetType(ShiftSchedule).GetField("Day" & Day).SetValue(Schedule, If(Day < Days.Length, Days(Day), Nothing))
        Next
    End Function

    Private Shared Function Roster(ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByVal Month As String) As DataRow()
        Dim objError As New ErrorObj
        Dim objView As DataView = Nothing
        ' GetShiftSchedule is expected to return an empty value on success, as well as leaving the
        ' error object empty. The year is fixed.
        Assert.Equal("", CStr(ShiftManagement.GetShiftSchedule(objView, LocationId, UserLocation, UserId, Month, "2031", objError)))
        Assert.Equal("", objError.Message)
        ' Only this test's employees are kept, sorted by code, so the rows come in a stable order.
        Return objView.Table.Select("EmployeeCode like 'SCH-E%'", "EmployeeCode")
    End Function

    <Fact>
    Public Sub RosterIsSavedUpdatedAndListedPerLocation()
        ' The second location holds an employee who must not appear in the first location's
        ' roster.
        Dim LocationId As String = LocationTests.AddLocation("SCH-L1", "SCH-L1").Id
        Dim OtherLocationId As String = LocationTests.AddLocation("SCH-L2", "SCH-L2").Id
        Dim EmployeeId As String = AddEmployee("SCH-E1", LocationId)
        AddEmployee("SCH-E2", LocationId)
        AddEmployee("SCH-E3", OtherLocationId)
        Dim objError As New ErrorObj
        ' The first save sets Day1 to "GS", Day2 to "N" and Day31 to "WO".
        Dim objSchedule As ShiftSchedule = Schedule(EmployeeId, "2031-03-01", "GS", "N")
        objSchedule.Day31 = "WO"
        ShiftManagement.UpdateShiftSchedule(objSchedule, objError)
        Assert.Equal("", objError.Message)
        ' A second save for the same employee and month replaces the whole row: Day1 becomes "A",
        ' Day2 is cleared and Day31 becomes "OF". The count below shows there is still only one
        ' row.
        objSchedule = Schedule(EmployeeId, "2031-03-01", "A")
        objSchedule.Day31 = "OF"
        ShiftManagement.UpdateShiftSchedule(objSchedule, objError)
        Assert.Equal("", objError.Message)

        Dim Rows() As DataRow = Roster(LocationId, "", "", "03")
        Assert.Equal({"SCH-E1", "SCH-E2"}, Rows.Select(Function(r) CStr(r("EmployeeCode"))).ToArray())
        ' Day2 reads back as an empty string, not DBNull, after the second save left it as
        ' Nothing. AttendanceLocation shows the location name.
        Assert.Equal({"A", "", "OF", "SCH-L1"}, {CStr(Rows(0)("Day1")), CStr(Rows(0)("Day2")), CStr(Rows(0)("Day31")), CStr(Rows(0)("AttendanceLocation"))})
        Assert.Equal(CInt(EmployeeId), CInt(Rows(0)("EmployeeId1")))
        ' SCH-E2 has no saved schedule but is still listed, with DBNull days.
        Assert.True(IsDBNull(Rows(1)("Day1")))
        ' April has no schedule for SCH-E1 either, so its days are DBNull.
        Assert.True(IsDBNull(Roster(LocationId, "", "", "04")(0)("Day1")))
        Assert.Equal(1, DatabaseFixture.Query("select count(*) from ShiftSchedule where EmployeeId=" & EmployeeId).Rows(0)(0))

        LocationManagement.AddUserLocations("9511", "SCH-L2", objError)
        ' With location "0", a user bound to SCH-L2 sees only that location's employee. Month "3"
        ' works the same as "03".
        Assert.Equal({"SCH-E3"}, Roster("0", "SCH-L2", "9511", "3").Select(Function(r) CStr(r("EmployeeCode"))).ToArray())
        ' Naming SCH-L1 gives that user none of its employees.
        Assert.Empty(Roster(LocationId, "SCH-L2", "9511", "3"))
        ' With location "0" and no user, employees of every location are listed, which gives all
        ' three.
        Assert.Equal(3, Roster("0", "", "", "3").Length)
    End Sub

    <Fact>
    Public Sub RosterRefusesLongOrSpecialShiftCodesAndValidationWritesNothing()
        Dim EmployeeId As String = AddEmployee("SCH-V1", LocationTests.AddLocation("SCH-V", "SCH-V").Id)
        Dim objError As New ErrorObj
        ' Day3 "ABC" has three characters and is refused with the message shown, while the empty
        ' Day2 passes.
        ShiftManagement.UpdateShiftSchedule(Schedule(EmployeeId, "2031-05-01", "GS", "", "ABC"), objError)
        Assert.Equal("Please enter Shift Code with less than 2 characters.", objError.Message)
        ' A "#" in a code triggers the special-character refusal.
        ShiftManagement.UpdateShiftSchedule(Schedule(EmployeeId, "2031-05-01", "GS", "G#"), objError)
        Assert.Equal("Special characters are not allowed. [  ] ' ! @ % #", objError.Message)
        ' With the extra True argument the schedule passes without error, yet the count below
        ' shows that none of the three calls wrote a row.
        ShiftManagement.UpdateShiftSchedule(Schedule(EmployeeId, "2031-05-01", "GS"), objError, True)
        Assert.Equal("", objError.Message)
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from ShiftSchedule where EmployeeId=" & EmployeeId).Rows(0)(0))
    End Sub

    Private Shared Function AddDepartmentShift(ByVal FromDate As String, ByVal ToDate As String, ByVal ShiftId As Integer) As ErrorObj
        Dim objError As New ErrorObj
        ' Every range goes to company 9301 and department 4, and ShiftType is "S" plus the shift
        ' Id, so the listing shows both values.
        CompanyDepartmentShiftManagement.AddCompanyDepartmentShift(New CompanyDepartmentShift With {.CompanyId = 9301, .DepartmentId = 4, .FromDate = CDate(FromDate), .ToDate = CDate(ToDate), .ShiftId = ShiftId, .ShiftType = "S" & ShiftId}, objError)
        Return objError
    End Function

    Private Shared Function DepartmentShifts() As String()
        Dim objError As New ErrorObj
        Dim objView As DataView = Nothing
        CompanyDepartmentShiftManagement.GetCompanyDepartmentShiftList(objView, "9301", objError)
        Assert.Equal("", objError.Message)
        ' Each range is written as "MM-dd..MM-dd=" followed by the shift Id and type, such as
        ' "03-01..03-31=2S2", so the whole list can be compared as strings.
        Return objView.Cast(Of DataRowView).Select(Function(r) CStr(CDate(r("FromDate")).ToString("MM-dd") & ".." & CDate(r("ToDate")).ToString("MM-dd") & "=" & r("ShiftId") & r("ShiftType"))).ToArray()
    End Function

    <Fact>
    Public Sub DepartmentShiftsAreAddedUpdatedReadAndDeleted()
        ' Company 9302 and departments 7 and 8 keep this test's rows apart from the overlap test,
        ' which uses company 9301.
        Dim objShift As New CompanyDepartmentShift With {.CompanyId = 9302, .DepartmentId = 7, .FromDate = #2031-01-01#, .ToDate = #2031-06-30#, .ShiftId = 3, .ShiftType = "S3"}
        Dim objError As New ErrorObj
        CompanyDepartmentShiftManagement.AddCompanyDepartmentShift(objShift, objError)
        CompanyDepartmentShiftManagement.AddCompanyDepartmentShift(New CompanyDepartmentShift With {.CompanyId = 9302, .DepartmentId = 8, .FromDate = #2031-01-01#, .ToDate = #2031-12-31#, .ShiftId = 5, .ShiftType = "S5"}, objError)
        Assert.Equal("", objError.Message)
        objShift.ToDate = #2031-03-31#
        objShift.ShiftId = 6
        ' The update changes the end date and shift Id of the row whose Id the add wrote back. The
        ' read-back shows that ShiftType stays "S3".
        CompanyDepartmentShiftManagement.UpdateCompanyDepartmentShift(objShift, objError)
        Assert.Equal("", objError.Message)

        Dim objRead As New CompanyDepartmentShift With {.CompanyDepartmentShiftId = objShift.CompanyDepartmentShiftId}
        CompanyDepartmentShiftManagement.GetCompanyDepartmentShiftDetailsById(objRead, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"7", "2031-03-31", "6", "S3"}, {CStr(objRead.DepartmentId), objRead.ToDate.ToString("yyyy-MM-dd"), CStr(objRead.ShiftId), objRead.ShiftType})
        Dim objView As DataView = Nothing
        ' The filter expression narrows company 9302's rows to department 8.
        CompanyDepartmentShiftManagement.GetDepartmentDetailsWithFilterExperession(objView, "9302", "DepartmentId=8", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({5}, objView.Cast(Of DataRowView).Select(Function(r) CInt(r("ShiftId"))).ToArray())

        ' Delete takes a list of Ids, so only the department 7 row is removed.
        CompanyDepartmentShiftManagement.DeleteCompanyDepartmentShift(New ArrayList From {objShift.CompanyDepartmentShiftId}, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({8}, DatabaseFixture.Query("select DepartmentId from CompanyDepartmentShifts where CompanyId=9302").Rows.Cast(Of DataRow).Select(Function(r) CInt(r(0))).ToArray())
    End Sub

    <Fact>
    Public Sub NewDepartmentShiftRangeSplitsTrimsOrReplacesTheRangesItOverlaps()
        Assert.Equal("", AddDepartmentShift("2031-01-01", "2031-12-31", 1).Message)
        ' Adding March inside the year-long range splits it. The old range now ends the day before
        ' March, and a second shift 1 range resumes the day after March ends.
        Assert.Equal("", AddDepartmentShift("2031-03-01", "2031-03-31", 2).Message)
        Assert.Equal({"01-01..02-28=1S1", "03-01..03-31=2S2", "04-01..12-31=1S1"}, DepartmentShifts())
        ' A range from mid-February to mid-April moves the first range's end back, replaces the
        ' whole March range, and moves the third range's start to the day after the new end.
        Assert.Equal("", AddDepartmentShift("2031-02-15", "2031-04-15", 3).Message)
        Assert.Equal({"01-01..02-14=1S1", "02-15..04-15=3S3", "04-16..12-31=1S1"}, DepartmentShifts())

        ' A to date before the from date is refused, and the count shows that nothing was split or
        ' added.
        Assert.Equal("ToDate Should be greater than FromDate.", AddDepartmentShift("2031-05-02", "2031-05-01", 4).Message)
        Assert.Equal(3, DepartmentShifts().Length)
    End Sub

    <Fact>
    Public Sub HolidaysAreKeptPerLocationAndListedByYear()
        Dim LocationId As String = LocationTests.AddLocation("HOL-L1", "HOL-L1").Id
        ' LocationId "0" marks a holiday not tied to one location, while the other holiday belongs
        ' to HOL-L1.
        Dim objLocal As New Holiday With {.Id = "0", .HolidayDate = "2031-01-26", .Name = "HOL Local", .LocationId = LocationId}
        Dim objGlobal As New Holiday With {.Id = "0", .HolidayDate = "2031-08-15", .Name = "HOL Global", .LocationId = "0"}
        Dim objError As New ErrorObj
        HolidayManagement.AddUpdateHoliday(objLocal, objError)
        HolidayManagement.AddUpdateHoliday(objGlobal, objError)
        Assert.Equal("", objError.Message)
        objLocal.Name = "HOL Local Day"
        ' Saving with the Id that the first add wrote back renames the holiday instead of adding
        ' another.
        HolidayManagement.AddUpdateHoliday(objLocal, objError)
        Assert.Equal("", objError.Message)

        Dim objView As DataView = Nothing
        ' Listing by location Id with no user returns only that location's own holidays, not the
        ' "0" one. FDate is day/month/year and Location is the location name.
        HolidayManagement.GetHolidays(objView, LocationId, "", "", "2031", objError)
        Assert.Equal({"HOL Local Day|26/01/2031|HOL-L1"}, objView.Cast(Of DataRowView).Select(Function(r) r("Name") & "|" & r("FDate") & "|" & r("Location")).ToArray())
        LocationManagement.AddUserLocations("9512", "HOL-L1", objError)
        ' With location "0", a user bound to HOL-L1 gets both the local holiday and the "0"
        ' holiday, local one first.
        HolidayManagement.GetHolidays(objView, "0", "HOL-L1", "9512", "2031", objError)
        Assert.Equal({objLocal.Id, objGlobal.Id}, objView.Cast(Of DataRowView).Where(Function(r) CStr(r("Name")).StartsWith("HOL ")).Select(Function(r) CStr(r("Id"))).ToArray())
        ' A user kept to another location who names HOL-L1 gets none of its holidays.
        LocationManagement.AddUserLocations("9513", "HOL-L3", objError)
        HolidayManagement.GetHolidays(objView, LocationId, "HOL-L3", "9513", "2031", objError)
        Assert.Equal(0, objView.Count)
        Dim objTable As New DataTable
        ' GetEmployeeHolidays for the location includes the "0" holidays along with the location's
        ' own.
        HolidayManagement.GetEmployeeHolidays(objTable, LocationId, "2031", objError)
        Assert.Equal({"HOL Local Day", "HOL Global"}, objTable.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Name"))).Where(Function(n) n.StartsWith("HOL ")).ToArray())
        Assert.Equal("", objError.Message)

        ' A user limited to HOL-L1 may not delete a "0" holiday.
        HolidayManagement.DeleteHoliday(objGlobal.Id, "HOL-L1", objError)
        Assert.Equal("No Permission.", objError.Message)
        ' Nor may they delete a holiday of a location they are not bound to.
        Dim objOther As New Holiday With {.Id = "0", .HolidayDate = "2031-03-08", .Name = "HOL Other", .LocationId = LocationTests.AddLocation("HOL-L2", "HOL-L2").Id}
        HolidayManagement.AddUpdateHoliday(objOther, objError)
        HolidayManagement.DeleteHoliday(objOther.Id, "HOL-L1", objError)
        Assert.Equal("No Permission.", objError.Message)
        ' A fresh error object keeps the earlier refusals out of the successful delete's
        ' assertion.
        objError = New ErrorObj
        HolidayManagement.DeleteHoliday(objLocal.Id, "HOL-L1", objError)
        Assert.Equal("", objError.Message)
        ' Only the local holiday is gone, and the refused deletes left the other two in place.
        Assert.Equal({"HOL Global", "HOL Other"}, DatabaseFixture.Query("select Name from Holidays where Name like 'HOL %' order by Name").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
    End Sub

    <Fact>
    Public Sub HolidaysNeedAValidDateAndTitleAndOneDayPerLocation()
        Dim objError As New ErrorObj
        ' The thirtieth of February is invalid, while the 29th is accepted below because the year
        ' is a leap year.
        Dim objHoliday As New Holiday With {.Id = "0", .HolidayDate = "2032-02-30", .Name = "HOLV One", .LocationId = "0"}
        HolidayManagement.AddHoliday(objHoliday, objError)
        Assert.Equal("Invalid Holiday Date.", objError.Message)
        objHoliday.HolidayDate = "2032-02-29"
        objHoliday.Name = " "
        HolidayManagement.AddHoliday(objHoliday, objError)
        Assert.Equal("Please enter Holiday Title.", objError.Message)
        ' A 101-character title is refused.
        objHoliday.Name = New String("h"c, 101)
        HolidayManagement.AddHoliday(objHoliday, objError)
        Assert.Equal("Please enter Holiday Title with less than 100 characters.", objError.Message)
        objHoliday.Name = "HOLV One"
        HolidayManagement.AddHoliday(objHoliday, objError)
        Assert.Equal("", objError.Message)
        ' This has the same date and the same "0" location as the saved holiday, so it is refused
        ' as a duplicate even with another title. The count confirms there is one row.
        HolidayManagement.AddHoliday(New Holiday With {.Id = "0", .HolidayDate = "2032-02-29", .Name = "HOLV Two", .LocationId = "0"}, objError)
        Assert.Equal("Holiday already exists.", objError.Message)
        Assert.Equal(1, DatabaseFixture.Query("select count(*) from Holidays where Date='2032-02-29'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PeriodSettingsAreSavedAndReadBackAndEnabledPeriodsAreChecked()
        Dim objError As New ErrorObj
        ' Only some fields are set, and an empty Period2Name and a Period2Status of "0" are stored
        ' as given.
        Dim objSaved As New PeriodSettings With {.Period1Name = "Early", .Period1BeginTime = "05:00", .Period2Name = "", .Period2Status = "0", .Period3Duration = "90"}
        PeriodSettingsManagement.SavePeriodSettings(objSaved, objError)
        Assert.Equal("", objError.Message)
        ' GetPeriodSettings fills the fields from the stored settings, so Period3Name, left unset
        ' here, reads back as "Night".
        Dim objRead As New PeriodSettings With {.Period1Name = "", .Period1BeginTime = "", .Period2Status = "", .Period3Duration = ""}
        PeriodSettingsManagement.GetPeriodSettings(objRead, objError)
        ' An object with no fields set is also accepted.
        PeriodSettingsManagement.SavePeriodSettings(New PeriodSettings, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"Early", "05:00", "", "0", "90", "Night"}, {objRead.Period1Name, objRead.Period1BeginTime, objRead.Period2Name, objRead.Period2Status, objRead.Period3Duration, objRead.Period3Name})

        ' A name of one space is refused.
        PeriodSettingsManagement.SavePeriodSettings(New PeriodSettings With {.Period2Name = " "}, objError)
        Assert.Equal("Please enter Period2 Name.", objError.Message)
        PeriodSettingsManagement.SavePeriodSettings(New PeriodSettings With {.Period3Name = New String("p"c, 51)}, objError)
        Assert.Equal("Please enter Period3 with less than 50 characters.", objError.Message)
        ' Hour 25 and minute 70 do not make a valid time.
        PeriodSettingsManagement.SavePeriodSettings(New PeriodSettings With {.Period1EndTime = "25:70"}, objError)
        Assert.Equal("Please enter valid Period1 End Time.", objError.Message)
        PeriodSettingsManagement.SavePeriodSettings(New PeriodSettings With {.Period2Duration = "two"}, objError)
        Assert.Equal("Please enter valid Period2 Duration.", objError.Message)
        ' At the end the stored Period2Name is "Noon", not the blank saved first, and none of the
        ' refused saves above changed it.
        Assert.Equal("Noon", DatabaseFixture.Query("select Value from MasterSettings where Name='Period2Name'").Rows(0)(0))
    End Sub
End Class
