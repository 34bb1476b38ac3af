''' <summary>
''' Drives the comp-off and out-duty management calls against the shared database fixture. Each test
''' creates employees, builds a record through a small factory with Id "0", and saves it through a
''' helper that returns only the error message, so an empty string means the save was accepted.
''' After a successful save the record object holds its assigned Id, and later calls reuse that Id
''' to approve, look up, list and delete the record. The two classes mirror each other step for
''' step. Each test uses its own employee codes, users and dates, so rows written by other tests in
''' the shared database do not meet its assertions.
''' </summary>
<Collection("Database")>
Public Class CompOffTests

    ''' <summary>
    ''' Id "0" marks a new record. ApprovedDate is filled with the comp-off date because an empty
    ''' approved date is refused, as the second test shows. Duration is always Full Day.
    ''' </summary>
    Private Shared Function NewCompOff(ByVal Code As String, ByVal CompOffDate As String, Optional ByVal Status As String = "Pending", Optional ByVal Approver As String = "") As CompOff
        Return New CompOff With {.Id = "0", .EmployeeCode = Code, .CompOffDate = CompOffDate, .Duration = "Full Day", .Remarks = "", .Status = Status, .ApprovedByCode = Approver, .ApprovedDate = CompOffDate}
    End Function

    ''' <summary>
    ''' Returns the message left in a fresh ErrorObj. With empty user location and user id the save
    ''' is not limited by location; passing both makes it check whether that user may reach the
    ''' employee.
    ''' </summary>
    Private Shared Function Save(ByVal objCompOff As CompOff, Optional ByVal UserLocation As String = "", Optional ByVal UserId As String = "") As String
        Dim objError As New ErrorObj
        CompOffManagement.AddUpdateCompOff(objCompOff, UserLocation, UserId, objError)
        Return objError.Message
    End Function

    <Fact>
    Public Sub CompOffsAreAppliedListedApprovedAndDeleted()
        ' AddEmployee returns the new employee's Id. The second argument makes CO-M1 the manager
        ' of CO-E1, which the approval and the manager listing below rely on.
        Dim ManagerId As String = AddEmployee("CO-M1")
        Dim EmployeeId As String = AddEmployee("CO-E1", "CO-M1")
        Dim objFirst As CompOff = NewCompOff("CO-E1", "2031-07-05")
        Dim objSecond As CompOff = NewCompOff("CO-E1", "2031-07-12")
        ' Both saves must succeed. Each object now holds the Id assigned to it, and every lookup
        ' below uses it.
        Assert.Equal("", Save(objFirst))
        Assert.Equal("", Save(objSecond))

        Dim objError As New ErrorObj
        Dim objView As DataView = Nothing
        ' Location "0" with empty user location and user id lists the year's pending comp offs
        ' across all locations. The view may also hold other tests' rows, hence the filter on
        ' EmployeeCode.
        CompOffManagement.GetCompOffs(objView, "0", "", "", "2031", "Pending", objError)
        Assert.Equal("", objError.Message)
        ' FDate is formatted day/month/year, so the earlier record gives 05/07/2031. Sorting the
        ' selection by the Date column keeps the check independent of the view's own order.
        Assert.Equal({"05/07/2031", "12/07/2031"}, objView.Table.Select("EmployeeCode='CO-E1'", "Date").Select(Function(r) CStr(r("FDate"))).ToArray())
        ' A user kept to another location who names LV-LOC gets none of its comp offs.
        LocationManagement.AddUserLocations("990004", "CO-LOC4", objError)
        CompOffManagement.GetCompOffs(objView, LocationManagement.GetLocationId("LV-LOC", objError), "CO-LOC4", "990004", "2031", "Pending", objError)
        Assert.Equal(0, objView.Count)
        Dim objTable As New DataTable
        ' An empty status filter still returns both pending records, newest date first, so
        ' objSecond's Id leads.
        CompOffManagement.GetEmployeeCompOffs(objTable, EmployeeId, "2031", "", objError)
        Assert.Equal({objSecond.Id, objFirst.Id}, objTable.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Id"))).ToArray())

        ' Approving reuses the same object, so the save updates the existing Id. The approver has
        ' to be the employee's manager; naming another employee is refused in the next test.
        objFirst.Status = "Approved"
        objFirst.ApprovedByCode = "CO-M1"
        Assert.Equal("", Save(objFirst))
        objTable = New DataTable
        ' The manager listing filtered on Approved holds only the approved first record. The
        ' second record is still pending and is left out.
        CompOffManagement.GetManagerCompOffs(objTable, ManagerId, "2031", "Approved", objError)
        Assert.Equal({objFirst.Id}, objTable.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Id"))).ToArray())
        objTable = New DataTable
        CompOffManagement.GetCompOffById(objFirst.Id, objTable, objError)
        ' ApprovedBy comes back as the approving manager's employee name, not the approver code.
        Assert.Equal("Name CO-M1", objTable.Rows(0)("ApprovedBy"))

        Dim objDataSet As New DataSet
        ' The report dataset for CO-E1 over the month with status All counts both records, the
        ' pending one and the approved one.
        CompOffManagement.GetCompOffDataSet(New Company, objDataSet, LocationManagement.GetLocationId("LV-LOC", objError), "All", "CO-E1", "2031-07-01", "2031-07-31", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(2, objDataSet.Tables("dtCompOffs").Rows.Count)
        ' Deleting the second record leaves one row in the employee listing.
        CompOffManagement.DeleteCompOff(objSecond.Id, objError)
        Assert.Equal("", objError.Message)
        objTable = New DataTable
        CompOffManagement.GetEmployeeCompOffs(objTable, EmployeeId, "2031", "", objError)
        Assert.Equal(1, objTable.Rows.Count)
    End Sub

    <Fact>
    Public Sub BadOrDuplicateCompOffsAreRefused()
        AddEmployee("CO-M2")
        AddEmployee("CO-X2")
        AddEmployee("CO-E2", "CO-M2")
        ' Each refused record differs from a valid one in a single field, so the returned message
        ' pins down which check fired.
        Dim objNoApprovedDate As CompOff = NewCompOff("CO-E2", "2031-08-01")
        objNoApprovedDate.ApprovedDate = ""
        Dim objLong As CompOff = NewCompOff("CO-E2", "2031-08-01")
        ' 501 characters trips the remarks length check.
        objLong.Remarks = New String("r"c, 501)
        ' Month 13 cannot be parsed, so the comp-off date check fires before any employee lookup.
        Assert.Equal("Invalid Comp Off  Date.", Save(NewCompOff("CO-E2", "2031-13-01")))
        Assert.Equal("Invalid Approved  Date.", Save(objNoApprovedDate))
        Assert.Equal("Please enter Remarks with less than 500 characters.", Save(objLong))
        Assert.Equal("Invalid EmployeeCode.", Save(NewCompOff("CO-NONE", "2031-08-01")))
        ' User 990001 working under LV-LOC may not reach CO-E2, so the save is refused at the
        ' access check.
        Assert.Equal("No Access to Employee Code.", Save(NewCompOff("CO-E2", "2031-08-01"), "LV-LOC", "990001"))
        ' CO-X2 exists but is not CO-E2's manager, so an approval that names it is refused. CO-M2
        ' passes in the rejection below.
        Assert.Equal("Invalid Employee Approver.", Save(NewCompOff("CO-E2", "2031-08-01", "Approved", "CO-X2")))

        Dim objFirst As CompOff = NewCompOff("CO-E2", "2031-08-01")
        Assert.Equal("", Save(objFirst))
        ' A second pending record for the same employee on the same day counts as a duplicate.
        Assert.Equal("Comp Off record already exists on same Day.", Save(NewCompOff("CO-E2", "2031-08-01")))
        ' Rejecting is an update of the existing Id and needs the real manager as approver.
        objFirst.Status = "Rejected"
        objFirst.ApprovedByCode = "CO-M2"
        Assert.Equal("", Save(objFirst))
        ' Once rejected, the first record no longer blocks its day, so a new pending record for
        ' the same date is accepted.
        Assert.Equal("", Save(NewCompOff("CO-E2", "2031-08-01")))
        Dim objError As New ErrorObj
        ' With Nothing for the company, the dataset call has to report an error message rather
        ' than let an exception escape.
        CompOffManagement.GetCompOffDataSet(Nothing, New DataSet, "0", "All", "", "2031-08-01", "2031-08-31", objError)
        Assert.NotEqual("", objError.Message)
        ' Exactly two rows exist for CO-E2: the rejected original and the later pending one. None
        ' of the refused saves wrote a row.
        Assert.Equal(2, DatabaseFixture.Query("select count(*) from CompOffs c join Employees e on e.EmployeeId=c.EmployeeId where e.EmployeeCode='CO-E2'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub AUserChangesOnlyCompOffsOfTheEmployeeTheyMayReach()
        AddEmployee("CO-E3")
        ' CO-F3 is placed at CO-LOC3, outside the single location linked to user 990003.
        AddEmployee("CO-F3", "", "CO-LOC3")
        Dim objError As New ErrorObj
        LocationManagement.AddUserLocations("990003", "LV-LOC", objError)
        Dim objOther As CompOff = NewCompOff("CO-F3", "2031-09-01")
        Assert.Equal("", Save(objOther))

        ' The employee code is one the user may reach, the Id is the other location's record.
        Dim objForged As CompOff = NewCompOff("CO-E3", "2031-09-01", "Rejected")
        objForged.Id = objOther.Id
        ' The save's message is not asserted. The check is only that the other location's row
        ' keeps its Pending status.
        Save(objForged, "LV-LOC", "990003")
        Assert.Equal("Pending", DatabaseFixture.Query("select Status from CompOffs where Id=" & objOther.Id).Rows(0)(0))
    End Sub
End Class

<Collection("Database")>
Public Class OutDutyTests

    ''' <summary>
    ''' Duration defaults to 240. The refusal cases below accept 1440, and refuse 1441 and
    ''' non-numeric text.
    ''' </summary>
    Private Shared Function NewOutDuty(ByVal Code As String, ByVal OutDutyDate As String, Optional ByVal Duration As String = "240", Optional ByVal Status As String = "Pending", Optional ByVal Approver As String = "") As OutDuty
        Return New OutDuty With {.Id = "0", .EmployeeCode = Code, .OutDutyDate = OutDutyDate, .Duration = Duration, .Remarks = "", .Status = Status, .ApprovedByCode = Approver, .ApprovedDate = OutDutyDate}
    End Function

    ''' <summary>
    ''' Same contract as the comp-off helper: the empty message means success, and passing a user
    ''' location and user id adds the access check.
    ''' </summary>
    Private Shared Function Save(ByVal objOutDuty As OutDuty, Optional ByVal UserLocation As String = "", Optional ByVal UserId As String = "") As String
        Dim objError As New ErrorObj
        OutDutyManagement.AddUpdateOutDuty(objOutDuty, UserLocation, UserId, objError)
        Return objError.Message
    End Function

    <Fact>
    Public Sub OutDutiesAreAppliedListedApprovedAndDeleted()
        Dim ManagerId As String = AddEmployee("OD-M1")
        Dim EmployeeId As String = AddEmployee("OD-E1", "OD-M1")
        Dim objFirst As OutDuty = NewOutDuty("OD-E1", "2031-09-02")
        ' 1440 is the largest duration that passes validation.
        Dim objSecond As OutDuty = NewOutDuty("OD-E1", "2031-09-09", "1440")
        Assert.Equal("", Save(objFirst))
        Assert.Equal("", Save(objSecond))

        Dim objError As New ErrorObj
        Dim objView As DataView = Nothing
        OutDutyManagement.GetOutDuties(objView, "0", "", "", "2031", "Pending", objError)
        Assert.Equal("", objError.Message)
        ' FDate is day/month/year, so the earlier out duty gives 02/09/2031.
        Assert.Equal({"02/09/2031", "09/09/2031"}, objView.Table.Select("EmployeeCode='OD-E1'", "Date").Select(Function(r) CStr(r("FDate"))).ToArray())
        ' A user kept to another location who names LV-LOC gets none of its out duties.
        LocationManagement.AddUserLocations("990005", "OD-LOC5", objError)
        OutDutyManagement.GetOutDuties(objView, LocationManagement.GetLocationId("LV-LOC", objError), "OD-LOC5", "990005", "2031", "Pending", objError)
        Assert.Equal(0, objView.Count)
        Dim objTable As New DataTable
        OutDutyManagement.GetEmployeeOutDuties(objTable, EmployeeId, "2031", "", objError)
        ' The newest date comes first, so the second out duty's Id leads.
        Assert.Equal({objSecond.Id, objFirst.Id}, objTable.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Id"))).ToArray())

        objFirst.Status = "Approved"
        objFirst.ApprovedByCode = "OD-M1"
        Assert.Equal("", Save(objFirst))
        objTable = New DataTable
        ' Only the approved first out duty matches the manager and the Approved filter.
        OutDutyManagement.GetManagerOutDuties(objTable, ManagerId, "2031", "Approved", objError)
        Assert.Equal({objFirst.Id}, objTable.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Id"))).ToArray())
        objTable = New DataTable
        OutDutyManagement.GetOutDutyById(objFirst.Id, objTable, objError)
        ' ApprovedBy resolves to the approving manager's employee name.
        Assert.Equal("Name OD-M1", objTable.Rows(0)("ApprovedBy"))

        Dim objDataSet As New DataSet
        ' Unlike the comp-off report, this call passes no employee code, so the dataset can hold
        ' other employees' approved rows. Filtering on OD-E1 leaves only the approved first
        ' record.
        OutDutyManagement.GetOutDutyDataSet(New Company, objDataSet, LocationManagement.GetLocationId("LV-LOC", objError), "Approved", "", "2031-09-01", "2031-09-30", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({objFirst.Id}, objDataSet.Tables("dtOutDuties").Select("EmployeeCode='OD-E1'").Select(Function(r) CStr(r("Id"))).ToArray())
        ' After the delete, the employee listing has one row left.
        OutDutyManagement.DeleteOutDuty(objSecond.Id, objError)
        Assert.Equal("", objError.Message)
        objTable = New DataTable
        OutDutyManagement.GetEmployeeOutDuties(objTable, EmployeeId, "2031", "", objError)
        Assert.Equal(1, objTable.Rows.Count)
    End Sub

    <Fact>
    Public Sub BadOrDuplicateOutDutiesAreRefused()
        AddEmployee("OD-M2")
        AddEmployee("OD-X2")
        AddEmployee("OD-E2", "OD-M2")
        Dim objSpecial As OutDuty = NewOutDuty("OD-E2", "2031-10-01")
        ' Square brackets are among the refused characters listed in the message.
        objSpecial.Remarks = "client [north]"
        Assert.Equal("Invalid Out Duty  Date.", Save(NewOutDuty("OD-E2", "2031-10-32")))
        ' Duration has to be numeric; "half" fails the same check as an out-of-range number.
        Assert.Equal("Invalid Duration.", Save(NewOutDuty("OD-E2", "2031-10-01", "half")))
        ' 1441 is one above the accepted maximum of 1440.
        Assert.Equal("Invalid Duration.", Save(NewOutDuty("OD-E2", "2031-10-01", "1441")))
        Assert.Equal("Special characters are not allowed. [  ] ' ! @ % #", Save(objSpecial))
        Assert.Equal("Invalid EmployeeCode.", Save(NewOutDuty("OD-NONE", "2031-10-01")))
        Assert.Equal("No Access to Employee Code.", Save(NewOutDuty("OD-E2", "2031-10-01"), "LV-LOC", "990001"))
        ' Duration 60 is valid, so only the approver check can fail.
        Assert.Equal("Invalid Employee Approver.", Save(NewOutDuty("OD-E2", "2031-10-01", "60", "Approved", "OD-X2")))

        Dim objFirst As OutDuty = NewOutDuty("OD-E2", "2031-10-01")
        Assert.Equal("", Save(objFirst))
        ' A second pending out duty on the same day for the same employee is refused as a
        ' duplicate.
        Assert.Equal("Out Duty record already exists on same Day.", Save(NewOutDuty("OD-E2", "2031-10-01")))
        objFirst.Status = "Rejected"
        objFirst.ApprovedByCode = "OD-M2"
        Assert.Equal("", Save(objFirst))
        ' The rejected record frees its day, so a new pending out duty on the same date is
        ' accepted.
        Assert.Equal("", Save(NewOutDuty("OD-E2", "2031-10-01")))
        ' Two rows remain for OD-E2, the rejected one and the new one. No refused save wrote a
        ' row.
        Assert.Equal(2, DatabaseFixture.Query("select count(*) from OutDuties o join Employees e on e.EmployeeId=o.EmployeeId where e.EmployeeCode='OD-E2'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub AUserChangesOnlyOutDutiesOfTheEmployeeTheyMayReach()
        AddEmployee("OD-E3")
        ' OD-F3 sits at OD-LOC3, which is not linked to user 990006.
        AddEmployee("OD-F3", "", "OD-LOC3")
        Dim objError As New ErrorObj
        LocationManagement.AddUserLocations("990006", "LV-LOC", objError)
        Dim objOther As OutDuty = NewOutDuty("OD-F3", "2031-11-01")
        Assert.Equal("", Save(objOther))

        ' The employee code is one the user may reach, the Id is the other location's record.
        Dim objForged As OutDuty = NewOutDuty("OD-E3", "2031-11-01", "240", "Rejected")
        objForged.Id = objOther.Id
        ' Whatever the save returns, the other location's row must still read Pending.
        Save(objForged, "LV-LOC", "990006")
        Assert.Equal("Pending", DatabaseFixture.Query("select Status from OutDuties where Id=" & objOther.Id).Rows(0)(0))
    End Sub
End Class
