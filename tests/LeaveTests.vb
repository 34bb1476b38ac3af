''' <summary>
''' Checks leave types, leave records and yearly leave limits against the shared database. The
''' helpers in this module create employees through the attendance save with new locations allowed,
''' leave types with Id "0" so the library assigns one, per-year limits, and leave records. Every
''' helper except ApplyLeave asserts that it succeeded; ApplyLeave returns the message so tests can
''' check refusals. Tests use their own type codes and employee code prefixes (LV-, LT-, EL-), so
''' their rows stay apart. One test changes the company's attendance month and restores it in
''' Finally, so the change does not carry over to other tests that share the database.
''' </summary>
Friend Module LeaveTestData
    ''' <summary>
    ''' Passes True as the second argument, so the location comes into being on first use. Managers
    ''' is a comma list of codes that must already be saved. Returns the EmployeeId the save writes
    ''' back.
    ''' </summary>
    Friend Function AddEmployee(ByVal Code As String, Optional ByVal Managers As String = "", Optional ByVal Location As String = "LV-LOC") As String
        Dim objEmployee As New Employee With {.EmployeeCode = Code, .EmployeeName = "Name " & Code, .Location = Location, .AttendanceLocation = Location, .Department = "Ops", .Designation = "Staff", .ReportingTo = Managers, .DefaultShiftCode = "", .WeeklyOffDays = "", .WorkStatus = "w"}
        Dim objError As New ErrorObj
        EmployeeManagement.AddUpdateEmployeeForAttendance(objEmployee, True, "", "", objError)
        Assert.Equal("", objError.Message)
        Return objEmployee.EmployeeId
    End Function

    ''' <summary>
    ''' The returned object carries the id the library assigned, which later calls need.
    ''' </summary>
    Friend Function AddLeaveType(ByVal Code As String, ByVal Name As String, ByVal YearlyLimit As String) As LeaveType
        Dim objLeaveType As New LeaveType With {.Id = "0", .Code = Code, .Name = Name, .YearlyLimit = YearlyLimit}
        Dim objError As New ErrorObj
        LeaveTypeManagement.AddUpdateLeaveType(objLeaveType, objError)
        Assert.Equal("", objError.Message)
        Return objLeaveType
    End Function

    Friend Sub SetLimit(ByVal EmployeeId As String, ByVal LeaveTypeId As String, ByVal Year As String, ByVal Limit As String)
        Dim objError As New ErrorObj
        EmployeeManagement.UpdateEmployeeLeaveLimit(New EmployeeLeaveLimit With {.EmployeeId = EmployeeId, .LeaveTypeId = LeaveTypeId, .Year = Year, .AllowedLimit = Limit}, objError)
        Assert.Equal("", objError.Message)
    End Sub

    ''' <summary>
    ''' ApprovedDate defaults to FromDate so the approved-date check passes. Duration defaults to
    ''' "Full Day", and "Half Day" counts as half a day against the limit.
    ''' </summary>
    Friend Function NewLeave(ByVal Code As String, ByVal TypeId As String, ByVal FromDate As String, ByVal ToDate As String, ByVal Status As String, Optional ByVal Approver As String = "", Optional ByVal Duration As String = "Full Day") As Leave
        Return New Leave With {.Id = "0", .EmployeeCode = Code, .LeaveTypeId = TypeId, .FromDate = FromDate, .ToDate = ToDate, .Status = Status, .ApprovedByCode = Approver, .ApprovedDate = FromDate, .Duration = Duration, .Remarks = ""}
    End Function

    ''' <summary>
    ''' A leave with Id "0" is inserted and its id written back into the object, while one with an
    ''' existing Id updates that record. The user arguments restrict which employees may be reached.
    ''' </summary>
    Friend Function ApplyLeave(ByVal objLeave As Leave, Optional ByVal UserLocation As String = "", Optional ByVal UserId As String = "") As String
        Dim objError As New ErrorObj
        LeaveManagement.AddUpdateLeave(objLeave, UserLocation, UserId, objError)
        Return objError.Message
    End Function
End Module

<Collection("Database")>
Public Class LeaveTypeTests

    <Fact>
    Public Sub LeaveTypesAreAddedUpdatedListedAndDeleted()
        ' A yearly limit of "1.5" is accepted and read back as 1.5, so fractional limits are kept.
        Dim objAnnual As LeaveType = AddLeaveType("QA", "Annual", "12")
        Dim objSick As LeaveType = AddLeaveType("QB", "Sick", "1.5")
        Dim objError As New ErrorObj
        objAnnual.Name = "Annual paid"
        LeaveTypeManagement.AddUpdateLeaveType(objAnnual, objError)
        Dim objView As DataView = Nothing
        LeaveTypeManagement.GetLeaveTypes(objView, objError)
        Assert.Equal("", objError.Message)
        ' Rows are picked by code so that types from other tests are ignored, and they are sorted
        ' by code for a fixed order.
        Dim Rows() As DataRow = objView.Table.Select("Code in ('QA','QB')", "Code")
        Assert.Equal({"Annual paid", "Sick"}, Rows.Select(Function(r) CStr(r("Name"))).ToArray())
        Assert.Equal(1.5D, CDec(Rows(1)("YearlyLimit")))
        Assert.Equal(objSick.Id, LeaveTypeManagement.GetLeaveTypeId("QB", objError))
        ' An unknown code gives "0", not "".
        Assert.Equal("0", LeaveTypeManagement.GetLeaveTypeId("Q?", objError))

        LeaveTypeManagement.DeleteLeaveType(objSick.Id, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("0", LeaveTypeManagement.GetLeaveTypeId("QB", objError))
    End Sub

    <Fact>
    Public Sub BadOrDuplicateTypesAreRefusedAndTypesInUseKept()
        Dim objError As New ErrorObj
        ' Each entry holds code, name, yearly limit and the expected message. A three-character
        ' code is refused while the two-character codes used elsewhere pass, and "-1" is refused
        ' while "0" passes below.
        For Each Item In {({"", "Casual", "1", "Please enter Code."}), ({"QXY", "Casual", "1", "Please enter Code less than 2 chars."}),
                          ({"QC", " ", "1", "Please enter Name."}), ({"Q#", "Casual", "1", "Special chars are not allowed. [  ] ' ! @ % #"}),
                          ({"QC", "Casual", "many", "Please enter Valid Yearly Limit."}), ({"QC", "Casual", "-1", "Please enter Valid Yearly Limit."})}
            LeaveTypeManagement.AddUpdateLeaveType(New LeaveType With {.Id = "0", .Code = Item(0), .Name = Item(1), .YearlyLimit = Item(2)}, objError)
            Assert.Equal(Item(3), objError.Message)
        Next
        Dim objCasual As LeaveType = AddLeaveType("QC", "Casual", "0")
        Dim objOther As LeaveType = AddLeaveType("QD", "Other", "5")
        ' Renaming QD to a code already taken is refused.
        objOther.Code = "QC"
        LeaveTypeManagement.AddUpdateLeaveType(objOther, objError)
        Assert.Equal("Leave Type Code already exists.", objError.Message)

        Dim EmployeeId As String = AddEmployee("LT-E1")
        ' Both types get a limit, but only the casual type gets a leave, so the two deletes below
        ' take different paths.
        SetLimit(EmployeeId, objCasual.Id, "2031", "4")
        SetLimit(EmployeeId, objOther.Id, "2031", "4")
        Assert.Equal("", ApplyLeave(NewLeave("LT-E1", objCasual.Id, "2031-02-03", "2031-02-03", "Pending")))
        ' A type with a leave is kept and can still be found by its code. A separate ErrorObj is
        ' passed to that lookup so the refusal message stays readable.
        LeaveTypeManagement.DeleteLeaveType(objCasual.Id, objError)
        Assert.Equal("Leaves of this Leave Type exists", objError.Message)
        Assert.Equal(objCasual.Id, LeaveTypeManagement.GetLeaveTypeId("QC", New ErrorObj))
        objError = New ErrorObj
        LeaveTypeManagement.DeleteLeaveType(objOther.Id, objError)
        Assert.Equal("", objError.Message)
        ' Deleting an unused type also removes its limit rows, while the kept type's limit row
        ' remains.
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from EmployeeLeaveLimits where LeaveTypeId=" & objOther.Id).Rows(0)(0))
        Assert.Equal(1, DatabaseFixture.Query("select count(*) from EmployeeLeaveLimits where LeaveTypeId=" & objCasual.Id).Rows(0)(0))
    End Sub
End Class

<Collection("Database")>
Public Class LeaveTests

    <Fact>
    Public Sub LeaveIsAppliedListedApprovedAndDeleted()
        ' The manager is saved first so the employee's ReportingTo can be resolved.
        Dim ManagerId As String = AddEmployee("LV-M1")
        AddEmployee("LV-E1", "LV-M1")
        Dim TypeId As String = AddLeaveType("QE", "Earned", "10").Id
        Dim objFirst As Leave = NewLeave("LV-E1", TypeId, "2031-05-05", "2031-05-06", "Pending")
        Dim objSecond As Leave = NewLeave("LV-E1", TypeId, "2031-06-01", "2031-06-01", "Pending")
        Assert.Equal("", ApplyLeave(objFirst))
        Assert.Equal("", ApplyLeave(objSecond))
        Assert.NotEqual("0", objFirst.Id)

        Dim objError As New ErrorObj
        Dim objView As DataView = Nothing
        ' Location "0" and empty user arguments mean no location filter. The year and status
        ' narrow the list.
        LeaveManagement.GetLeaves(objView, "0", "", "", "2031", "Pending", objError)
        Assert.Equal("", objError.Message)
        Dim Rows() As DataRow = objView.Table.Select("EmployeeCode='LV-E1'", "FromDate")
        ' FDate is rendered day first, as the June leave shows.
        Assert.Equal({"05/05/2031", "01/06/2031"}, Rows.Select(Function(r) CStr(r("FDate"))).ToArray())
        Assert.Equal("Earned", Rows(0)("LeaveType"))
        ' A user kept to other locations gets none of LV-E1's leaves by naming LV-E1's location.
        Dim LocationId As String = DatabaseFixture.Query("select AttendanceLocationId from Employees where EmployeeCode='LV-E1'").Rows(0)(0).ToString()
        ' User 4998 was never granted LV-E1's location.
        LeaveManagement.GetLeaves(objView, LocationId, "LV-ELSEWHERE", "4998", "2031", "Pending", objError)
        Assert.Equal(0, objView.Count)
        Dim objEmployeeLeaves As New DataTable
        ' The employee's leaves come back newest first. objFirst.EmployeeId was filled in when the
        ' leave was saved.
        LeaveManagement.GetEmployeeLeaves(objEmployeeLeaves, objFirst.EmployeeId, "2031", "", objError)
        Assert.Equal({objSecond.Id, objFirst.Id}, objEmployeeLeaves.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Id"))).ToArray())

        ' A limit is set before approving because approved leaves are checked against the year's
        ' limit. The two days fit within 10.
        SetLimit(objFirst.EmployeeId, TypeId, "2031", "10")
        objFirst.Status = "Approved"
        objFirst.ApprovedByCode = "LV-M1"
        ' objFirst now has a real Id, so this call updates the record instead of adding one.
        Assert.Equal("", ApplyLeave(objFirst))
        Dim objManagerLeaves As New DataTable
        ' Only the approved leave of an employee reporting to the manager is listed.
        LeaveManagement.GetManagerLeaves(objManagerLeaves, ManagerId, "2031", "Approved", objError)
        Assert.Equal({objFirst.Id}, objManagerLeaves.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Id"))).ToArray())
        Dim objLeave As New DataTable
        LeaveManagement.GetLeaveById(objFirst.Id, objLeave, objError)
        ' ApprovedBy holds the approver's name, and LeaveType here holds the type code, whereas
        ' GetLeaves gave the type name.
        Assert.Equal("Name LV-M1", objLeave.Rows(0)("ApprovedBy"))
        Assert.Equal("QE", objLeave.Rows(0)("LeaveType"))

        LeaveManagement.DeleteLeave(objSecond.Id, objError)
        Assert.Equal("", objError.Message)
        objEmployeeLeaves = New DataTable
        LeaveManagement.GetEmployeeLeaves(objEmployeeLeaves, objFirst.EmployeeId, "2031", "", objError)
        ' Only objFirst remains after the delete.
        Assert.Equal(1, objEmployeeLeaves.Rows.Count)
    End Sub

    <Fact>
    Public Sub ApprovedLeavesStayWithinYearlyLimitsAndAreSummarised()
        Dim EmployeeId As String = AddEmployee("LV-E2")
        Dim TypeId As String = AddLeaveType("QF", "Festival", "3").Id
        SetLimit(EmployeeId, TypeId, "2031", "3")
        ' Two full days use 2 of the limit of 3. Two more would make 4, so they are refused. The
        ' message shows the limit with two decimals and the total that would result.
        Assert.Equal("", ApplyLeave(NewLeave("LV-E2", TypeId, "2031-03-01", "2031-03-02", "Approved")))
        Assert.Equal("Allowed Limit (3.00 Days > 4 Days) Exceeded for Year 2031", ApplyLeave(NewLeave("LV-E2", TypeId, "2031-03-10", "2031-03-11", "Approved")))
        ' A half day brings the total to 2.5, which fits.
        Assert.Equal("", ApplyLeave(NewLeave("LV-E2", TypeId, "2031-03-10", "2031-03-10", "Approved", "", "Half Day")))
        ' A range that overlaps existing leaves is refused even when pending.
        Assert.Equal("Leave record already exists between dates.", ApplyLeave(NewLeave("LV-E2", TypeId, "2031-02-27", "2031-03-04", "Pending")))
        ' Two days fall in 2031 (limit left 0.5) and two in 2032 (no limit).
        Assert.Equal("Allowed Limit (3.00 Days > 4.5 Days) Exceeded for Year 2031", ApplyLeave(NewLeave("LV-E2", TypeId, "2031-12-30", "2032-01-02", "Approved")))
        ' With a limit of 5 the earlier year passes (2.5 + 2 = 4.5). The check moves on to the
        ' next year, which has no limit row and so reads as 0 Days.
        SetLimit(EmployeeId, TypeId, "2031", "5")
        Assert.Equal("Allowed Limit (0 Days > 2 Days) Exceeded for Year 2032", ApplyLeave(NewLeave("LV-E2", TypeId, "2031-12-30", "2032-01-02", "Approved")))
        SetLimit(EmployeeId, TypeId, "2032", "2")
        ' With 2 allowed in the next year, both halves of the cross-year leave fit.
        Assert.Equal("", ApplyLeave(NewLeave("LV-E2", TypeId, "2031-12-30", "2032-01-02", "Approved")))

        Dim objError As New ErrorObj
        Dim objCompany As New Company
        Dim objDataSet As New DataSet
        LeaveManagement.GetLeaveSummaryDataSet(objCompany, objDataSet, "", "LV-E2", "2031", objError)
        Assert.Equal("", objError.Message)
        Dim dtSummary As DataTable = objDataSet.Tables("dtLeaveSummary")
        ' Taken is 2 + 0.5 + 2 = 4.5, counting only the part of the cross-year leave that falls in
        ' the year. Allotted is 5 and balance 0.5. The values are compared as strings, so the
        ' two-decimal format of the last two matters.
        LeaveManagement.CalculateLeaveSummary(objCompany, dtSummary, EmployeeId, objDataSet, "2031")
        Dim Row As DataRow = dtSummary.Select("LeaveTypeCode='QF'").Single()
        Assert.Equal({"4.5", "5.00", "0.50"}, {Row("LeavesTaken"), Row("LeavesAlloted"), Row("LeavesBalance")})
    End Sub

    <Fact>
    Public Sub BadLeavesAreRefusedWithTheirMessage()
        AddEmployee("LV-M3")
        AddEmployee("LV-X3")
        AddEmployee("LV-E3", "LV-M3")
        Dim TypeId As String = AddLeaveType("QG", "General", "3").Id
        Dim objLong As Leave = NewLeave("LV-E3", TypeId, "2031-01-01", "2031-01-01", "Pending")
        objLong.Remarks = New String("r"c, 501)
        Dim objSpecial As Leave = NewLeave("LV-E3", TypeId, "2031-01-01", "2031-01-01", "Pending")
        objSpecial.Remarks = "50% paid"
        Dim objNoApprovedDate As Leave = NewLeave("LV-E3", TypeId, "2031-01-01", "2031-01-01", "Pending")
        objNoApprovedDate.ApprovedDate = ""
        ' February 30 is not a real date and is refused. The next cases refuse a To date before
        ' the From date and a span of more than 365 days.
        Assert.Equal("Invalid From Date.", ApplyLeave(NewLeave("LV-E3", TypeId, "2031-02-30", "2031-03-01", "Pending")))
        Assert.Equal("Invalid To Date.", ApplyLeave(NewLeave("LV-E3", TypeId, "2031-03-02", "2031-03-01", "Pending")))
        Assert.Equal("Maximum 365 days allowed in a Leave Record.", ApplyLeave(NewLeave("LV-E3", TypeId, "2031-01-01", "2032-01-02", "Pending")))
        Assert.Equal("Invalid Approved Date.", ApplyLeave(objNoApprovedDate))
        Assert.Equal("Please enter Remarks with less than 500 characters.", ApplyLeave(objLong))
        Assert.Equal("Special characters are not allowed. [  ] ' ! @ % #", ApplyLeave(objSpecial))
        Assert.Equal("Invalid EmployeeCode.", ApplyLeave(NewLeave("LV-NONE", TypeId, "2031-01-01", "2031-01-01", "Pending")))
        ' User 990001 is never granted any location here, so naming the employee's location does
        ' not give access.
        Assert.Equal("No Access to Employee Code.", ApplyLeave(NewLeave("LV-E3", TypeId, "2031-01-01", "2031-01-01", "Pending"), "LV-LOC", "990001"))
        ' The approver must exist and must be one of the employee's managers; LV-X3 exists but is
        ' not LV-E3's manager.
        Assert.Equal("Invalid Employee Approver.", ApplyLeave(NewLeave("LV-E3", TypeId, "2031-01-01", "2031-01-01", "Pending", "LV-NONE")))
        Assert.Equal("Invalid Employee Approver.", ApplyLeave(NewLeave("LV-E3", TypeId, "2031-01-01", "2031-01-01", "Pending", "LV-X3")))
        ' No limit was set for LV-E3, so approval meets a limit of 0.
        Assert.Equal("Allowed Limit (0 Days > 1 Days) Exceeded for Year 2031", ApplyLeave(NewLeave("LV-E3", TypeId, "2031-01-01", "2031-01-01", "Approved", "LV-M3")))
        ' None of the refused leaves was stored.
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from Leaves l join Employees e on e.EmployeeId=l.EmployeeId where e.EmployeeCode='LV-E3'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub AUserChangesOnlyLeavesOfTheEmployeeTheyMayReach()
        AddEmployee("LV-E5")
        AddEmployee("LV-F5", "", "LV-LOC5")
        Dim TypeId As String = AddLeaveType("QJ", "Journey", "3").Id
        Dim objError As New ErrorObj
        ' User 990007 may reach only LV-LOC, while LV-F5 lives at LV-LOC5.
        LocationManagement.AddUserLocations("990007", "LV-LOC", objError)
        Dim objOther As Leave = NewLeave("LV-F5", TypeId, "2031-11-03", "2031-11-03", "Pending")
        Assert.Equal("", ApplyLeave(objOther))

        ' The employee code is one the user may reach, the Id is the other location's record.
        Dim objForged As Leave = NewLeave("LV-E5", TypeId, "2031-11-03", "2031-11-03", "Rejected")
        objForged.Id = objOther.Id
        ' The returned message is not checked. What matters is that the other location's record is
        ' still Pending.
        ApplyLeave(objForged, "LV-LOC", "990007")
        Assert.Equal("Pending", DatabaseFixture.Query("select Status from Leaves where Id=" & objOther.Id).Rows(0)(0))
    End Sub
End Class

<Collection("Database")>
Public Class EmployeeLeaveTests

    <Fact>
    Public Sub YearlyAllowancesAreStoredAndRead()
        Dim FirstId As String = AddEmployee("EL-E1")
        Dim SecondId As String = AddEmployee("EL-E2")
        Dim objType As LeaveType = AddLeaveType("QH", "Holiday", "6")
        Dim objError As New ErrorObj
        ' The second call for the same employee, type and year replaces the first, so 12.5 is read
        ' back.
        EmployeeLeaveManagement.UpdateActualLeavesByEmployeeIdAndYear(CInt(FirstId), CInt(objType.Id), "2031", 10, objError)
        EmployeeLeaveManagement.UpdateActualLeavesByEmployeeIdAndYear(CInt(FirstId), CInt(objType.Id), "2031", 12.5, objError)
        ' The ArrayList overload pairs employees and types by index and writes the same allowance
        ' for each pair.
        EmployeeLeaveManagement.UpdateActualLeavesByEmployeeIdAndYear(New ArrayList({FirstId, SecondId}), New ArrayList({objType.Id, objType.Id}), "2032", 7, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(12.5, EmployeeLeaveManagement.GetEmployeeLeaveLimitByLeaveTypeID(CInt(FirstId), CInt(objType.Id), "2031", objError))
        Assert.Equal(7.0, EmployeeLeaveManagement.GetEmployeeLeaveLimitByLeaveTypeID(CInt(SecondId), CInt(objType.Id), "2032", objError))
        ' A year with no allowance gives -1.0 here, unlike GetEmployeeLeaveLimit, which gives "0".
        Assert.Equal(-1.0, EmployeeLeaveManagement.GetEmployeeLeaveLimitByLeaveTypeID(CInt(SecondId), CInt(objType.Id), "2031", objError))
        Dim objView As DataView = Nothing
        EmployeeLeaveManagement.GetEmployeeLeaveSummary(CInt(FirstId), "2031", objView, objError)
        Assert.Equal(1, objView.Count)
        ' The summary's AllowedLeaves holds the replaced allowance of 12.5.
        Assert.Equal(12.5, objView(0)("AllowedLeaves"))
        EmployeeLeaveManagement.GetLeaveTypeDetailsByGender(objView, "Female", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(1, objView.Table.Select("Code='QH'").Length)
    End Sub

    <Fact>
    Public Sub LeaveSummaryHoldsApprovedLeavesClippedToTheYear()
        Dim EmployeeId As String = AddEmployee("EL-E3")
        Dim TypeId As String = AddLeaveType("QI", "Inland", "9").Id
        ' Limits in each year let the approved leave that crosses the year boundary pass the limit
        ' check for both years.
        SetLimit(EmployeeId, TypeId, "2030", "9")
        SetLimit(EmployeeId, TypeId, "2031", "9")
        SetLimit(EmployeeId, TypeId, "2032", "9")
        Assert.Equal("", ApplyLeave(NewLeave("EL-E3", TypeId, "2030-12-30", "2031-01-02", "Approved")))
        Assert.Equal("", ApplyLeave(NewLeave("EL-E3", TypeId, "2031-04-01", "2031-04-01", "Pending")))
        Assert.Equal("", ApplyLeave(NewLeave("EL-E3", TypeId, "2032-04-01", "2032-04-01", "Approved")))
        Dim objError As New ErrorObj
        Dim objView As DataView = Nothing
        ' Only approved leaves that overlap the year are listed, so the pending leave and the
        ' leave in the later year drop out. The cross-year leave's FromDate is clipped to the
        ' first day of the year.
        EmployeeLeaveManagement.GetLeaveSummary(CInt(EmployeeId), "2031", objView, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(1, objView.Count)
        Assert.Equal(#2031-01-01#, CDate(objView(0)("FromDate")))
        Assert.Equal(#2031-01-02#, CDate(objView(0)("ToDate")))
        Assert.Equal("EL-E3", objView(0)("EmployeeCode"))

        ' With attendance month "04", the year named "2030" starts in that month. The cross-year
        ' leave then falls wholly inside it, so its end date is not clipped and it is the only
        ' leave found.
        Dim objCompany As New Company With {.Name = "EL Works", .Logo = "", .AttendanceDay = "01", .AttendanceMonth = "04", .WorkBeginTime = "09:30", .WorkEndTime = "18:30", .DuplicatePunchSeconds = "60", .PunchBeginBefore = "120", .PunchEndAfter = "480", .FullDayDuration = "540"}
        CompanyManagement.UpdateCompany(objCompany, objError)
        Try
            EmployeeLeaveManagement.GetLeaveSummary(CInt(EmployeeId), "2030", objView, objError)
            Assert.Equal({#2031-01-02#}, objView.Cast(Of DataRowView).Select(Function(r) CDate(r("ToDate"))).ToArray())
        Finally
            ' Sets the month back to "01", under which the calendar-year assertions above held.
            ' Finally makes this happen even when the assertion fails.
            objCompany.AttendanceMonth = "01"
            CompanyManagement.UpdateCompany(objCompany, objError)
        End Try
    End Sub
End Class
