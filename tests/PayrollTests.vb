''' <summary>
''' Exercises payroll storage end to end against the shared test database: pay components, salary
''' structures, pay cycles, payslips and loan repayments. Four helpers create a component, employee,
''' structure or cycle, assert that the call reported no error, and return the object with the Id
''' that the call wrote into it. Each test then checks its data through the same management calls
''' that built it. Every test uses its own name prefix, such as PAY-A or PAY-S, because the
''' "Database" collection shares one database and runs its tests one at a time, and the queries
''' filter on that prefix.
''' </summary>
<Collection("Database")>
Public Class PayrollTests

    Private Shared Function AddComponent(ByVal Name As String, ByVal Type As String, ByVal SortOrder As String) As PayComponent
        ' An Id of "0" makes the management call add a new component, and the tests rely on that
        ' call writing the assigned Id back into the object.
        Dim objComponent As New PayComponent With {.Id = "0", .Name = Name, .Type = Type, .SortOrder = SortOrder}
        Dim objError As New ErrorObj
        PayComponentManagement.AddUpdatePayComponents(objComponent, objError)
        Assert.Equal("", objError.Message)
        Return objComponent
    End Function

    Private Shared Function AddEmployee(ByVal Code As String, ByVal WorkStatus As String) As Employee
        ' The location name is the first five characters of the code plus "LOC", so "PAY-S1" gets
        ' "PAY-SLOC" and codes with the same prefix, such as PAY-P1 to PAY-P3, share a location. A
        ' code shorter than five characters makes Substring throw. The other fields are blank, so
        ' only code, name, location and work status matter.
        Dim objEmployee As New Employee With {.EmployeeName = Code & " name", .EmployeeCode = Code, .AttendanceLocation = Code.Substring(0, 5) & "LOC",
            .Location = Code.Substring(0, 5) & "LOC", .Department = "Accounts", .Designation = "Clerk", .DefaultShiftCode = "", .ReportingTo = "",
            .WeeklyOff1 = "", .WeeklyOff2 = "", .WeeklyOffDays = "", .AllPunchConsideration = "", .WorkStatus = WorkStatus, .OverTimeApplicable = ""}
        Dim objError As New ErrorObj
        EmployeeManagement.AddUpdateEmployeeForAttendance(objEmployee, True, "", "", objError)
        Assert.Equal("", objError.Message)
        Return objEmployee
    End Function

    ''' <summary>Adds a salary structure and sets component values, each given as component and value.</summary>
    Private Shared Function AddStructure(ByVal EmployeeCode As String, ByVal EffectiveDate As String, ParamArray Values() As Object) As SalaryStructure
        ' Remarks are "from " plus the effective date, and later assertions read them back to tell
        ' which structure was used.
        Dim objStructure As New SalaryStructure With {.Id = "0", .EmployeeCode = EmployeeCode, .EffectiveDate = EffectiveDate, .Remarks = "from " & EffectiveDate}
        Dim objError As New ErrorObj
        SalaryStructureManagement.AddUpdateSalaryStructure(objStructure, "", "", objError)
        ' Values alternate component and value, so index i holds a PayComponent and i + 1 holds
        ' its value, and an odd count would index past the end. One ErrorObj serves every call and
        ' is checked once, after the loop.
        For i As Integer = 0 To Values.Length - 1 Step 2
            ' The structure Id is the one the add above wrote back, so each value lands on the new
            ' structure.
            SalaryStructureManagement.UpdateSalaryStructureComponent(objStructure.Id, CType(Values(i), PayComponent).Id, Values(i + 1), objError)
        Next
        Assert.Equal("", objError.Message)
        Return objStructure
    End Function

    Private Shared Function AddCycle(ByVal Name As String, ByVal PayDate As String, ByVal FromDate As String) As PayCycle
        ' ToDate is set equal to PayDate, so the attendance period runs from FromDate up to the
        ' pay date.
        Dim objCycle As New PayCycle With {.Id = "0", .Name = Name, .PayDate = PayDate, .FromDate = FromDate, .ToDate = PayDate, .Status = "Open"}
        Dim objError As New ErrorObj
        PayCycleManagement.AddUpdatePayCycle(objCycle, objError)
        Assert.Equal("", objError.Message)
        Return objCycle
    End Function

    <Fact>
    Public Sub PayComponentsTakeFreeSlotsAndAreListedInSortOrder()
        ' PF is added before Basic but has the higher sort order, so the listing below shows
        ' ordering by SortOrder, not by insertion.
        Dim objPf As PayComponent = AddComponent("PAY-A PF", "Deduction", "2")
        Dim objBasic As PayComponent = AddComponent("PAY-A Basic", "Addition", "1")
        Assert.NotEqual(objPf.Id, objBasic.Id)
        Dim objError As New ErrorObj
        Dim objDt As New DataTable
        PayComponentManagement.GetPayComponents(objDt, objError)
        Assert.Equal("", objError.Message)
        ' Only rows with this test's prefix are compared, because the table also holds components
        ' from other tests.
        Assert.Equal({"PAY-A Basic", "PAY-A PF"}, objDt.Select("Name like 'PAY-A %'").Select(Function(r) CStr(r("Name"))).ToArray())

        objBasic.Name = "PAY-A Basic pay"
        ' Sending the object with its assigned Id updates the existing row instead of adding a new
        ' one.
        PayComponentManagement.AddUpdatePayComponents(objBasic, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("PAY-A Basic pay", DatabaseFixture.Query("select Name from PayComponents where Id=" & objBasic.Id).Rows(0)(0))

        ' A second component with an existing name is refused even though its sort order differs.
        PayComponentManagement.AddUpdatePayComponents(New PayComponent With {.Id = "0", .Name = "PAY-A PF", .Type = "Deduction", .SortOrder = "3"}, objError)
        Assert.Equal("Pay Components already Exists.", objError.Message)
        ' A name of one space counts as empty.
        PayComponentManagement.AddUpdatePayComponents(New PayComponent With {.Id = "0", .Name = " ", .SortOrder = "3"}, objError)
        Assert.Equal("Please enter Pay Component Name.", objError.Message)
        ' A sort order that is not a number is refused, and the count below shows nothing was
        ' written.
        PayComponentManagement.AddUpdatePayComponents(New PayComponent With {.Id = "0", .Name = "PAY-A Bonus", .SortOrder = "first"}, objError)
        Assert.Equal("Please enter valid Sort Order value.", objError.Message)
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from PayComponents where Name='PAY-A Bonus'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PayComponentInUseStaysAndAFreedSlotIsReused()
        AddEmployee("PAY-B1", "w")
        Dim objUsed As PayComponent = AddComponent("PAY-B Used", "Addition", "1")
        Dim objSpare As PayComponent = AddComponent("PAY-B Spare", "Addition", "2")
        ' Giving the component a value in a salary structure is what makes it count as in use.
        AddStructure("PAY-B1", "2030-01-01", objUsed, "100")
        Dim objError As New ErrorObj
        PayComponentManagement.DeletePayComponent(objUsed.Id, objError)
        Assert.Equal("Pay Component is in Use.", objError.Message)

        ' A fresh error object keeps the refusal message above from reaching the next assertion.
        objError = New ErrorObj
        PayComponentManagement.DeletePayComponent(objSpare.Id, objError)
        Assert.Equal("", objError.Message)
        ' Deleting keeps the row and clears its Name, which leaves a free slot with the same Id.
        Assert.Equal("", DatabaseFixture.Query("select Name from PayComponents where Id=" & objSpare.Id).Rows(0)(0))
        ' The next component added takes that freed slot, so it gets the deleted component's Id.
        Assert.Equal(objSpare.Id, AddComponent("PAY-B Next", "Addition", "3").Id)
    End Sub

    <Fact>
    Public Sub SalaryStructuresTotalTheirComponentsAndTheOneInForceIsFound()
        Dim objEmployee As Employee = AddEmployee("PAY-S1", "w")
        Dim objBasic As PayComponent = AddComponent("PAY-S Basic", "Addition", "1")
        Dim objHra As PayComponent = AddComponent("PAY-S HRA", "Addition", "2")
        Dim objPf As PayComponent = AddComponent("PAY-S PF", "Deduction", "3")
        ' With Basic 5000, HRA 1500 and PF 600, gross starts at 6500 and net at 5900. The later
        ' structure sets only Basic.
        Dim objOld As SalaryStructure = AddStructure("PAY-S1", "2029-01-01", objBasic, "5000", objHra, "1500", objPf, "600")
        Dim objNew As SalaryStructure = AddStructure("PAY-S1", "2029-07-01", objBasic, "6000")
        Dim objError As New ErrorObj
        ' Setting PF to 650 recomputes the stored totals. Additions are summed and deductions
        ' subtracted, so gross stays 5000 + 1500 = 6500 and net becomes 6500 - 650 = 5850.
        SalaryStructureManagement.UpdateSalaryStructureComponent(objOld.Id, objPf.Id, "650", objError)
        Dim objDt As DataTable = DatabaseFixture.Query("select GrossSalary, NetSalary from SalaryStructures where Id=" & objOld.Id)
        Assert.Equal({"6500", "5850"}, {objDt.Rows(0)(0), objDt.Rows(0)(1)})
        ' A fraction in a component is kept in the totals.
        SalaryStructureManagement.UpdateSalaryStructureComponent(objOld.Id, objHra.Id, "1500.5", objError)
        ' With HRA at 1500.5, gross is 5000 + 1500.5 = 6500.5 and net is 6500.5 - 650 = 5850.5.
        objDt = DatabaseFixture.Query("select GrossSalary, NetSalary from SalaryStructures where Id=" & objOld.Id)
        Assert.Equal({"6500.5", "5850.5"}, {objDt.Rows(0)(0), objDt.Rows(0)(1)})

        ' The lookup returns the structure in force on the given date, so the day before the later
        ' structure starts still gets the older one.
        SalaryStructureManagement.GetSalaryStructureByEmployeeId(objDt, "2029-06-30", objEmployee.EmployeeId, objError)
        Assert.Equal(objOld.Id, CStr(objDt.Rows(0)("Id")))
        ' From its effective date on, the later structure applies. It has only Basic 6000, so
        ' gross and net are both 6000.
        SalaryStructureManagement.GetSalaryStructureByEmployeeId(objDt, "2029-07-01", objEmployee.EmployeeId, objError)
        Assert.Equal({objNew.Id, "6000", "6000"}, {CStr(objDt.Rows(0)("Id")), objDt.Rows(0)("GrossSalary"), objDt.Rows(0)("NetSalary")})

        objNew.EffectiveDate = "2029-08-01"
        objNew.Remarks = "August rise"
        ' The Id is unchanged, so this updates the date and remarks of the later structure instead
        ' of adding a third.
        SalaryStructureManagement.AddUpdateSalaryStructure(objNew, "", "", objError)
        Dim objView As DataView = Nothing
        ' An empty user location and user Id list every structure of the location for the year.
        ' The rows have no set order, which is why the view is sorted before comparing.
        SalaryStructureManagement.GetSalaryStructures(objView, objEmployee.AttendanceLocationId, "", "", "2029", objError)
        Assert.Equal("", objError.Message)
        objView.Sort = "EffectiveDate"
        ' EDate holds the effective date written as day/month/year.
        Assert.Equal({"01/01/2029", "01/08/2029"}, objView.Cast(Of DataRowView).Select(Function(r) CStr(r("EDate"))).ToArray())
        Assert.Equal("August rise", objView(1)("Remarks"))
        ' A user kept to another location who names PAY-S1's location gets none of its structures.
        LocationManagement.AddUserLocations("9603", "PAY-OLOC", objError)
        SalaryStructureManagement.GetSalaryStructures(objView, objEmployee.AttendanceLocationId, "PAY-OLOC", "9603", "2029", objError)
        Assert.Equal(0, objView.Count)

        ' "Remarks2" is not a component Id, so the call refuses it instead of writing a column
        ' with that name.
        SalaryStructureManagement.UpdateSalaryStructureComponent(objOld.Id, "Remarks2", "1", objError)
        Assert.Equal("Invalid Component.", objError.Message)
        ' The thirtieth of February is refused as a date.
        SalaryStructureManagement.AddUpdateSalaryStructure(New SalaryStructure With {.Id = "0", .EmployeeCode = "PAY-S1", .EffectiveDate = "2029-02-30", .Remarks = ""}, "", "", objError)
        Assert.Equal("Invalid Effective Date.", objError.Message)
        SalaryStructureManagement.AddUpdateSalaryStructure(New SalaryStructure With {.Id = "0", .EmployeeCode = "PAY-NONE", .EffectiveDate = "2029-02-01", .Remarks = ""}, "", "", objError)
        Assert.Equal("Invalid EmployeeCode.", objError.Message)
        ' User 9601 is bound only to PAY-OTHER, which does not cover PAY-S1's location, so the add
        ' is refused.
        SalaryStructureManagement.AddUpdateSalaryStructure(New SalaryStructure With {.Id = "0", .EmployeeCode = "PAY-S1", .EffectiveDate = "2029-02-01", .Remarks = ""}, "PAY-OTHER", "9601", objError)
        Assert.Equal("No Access to Employee Code.", objError.Message)
        ' A user's own employee code does not reach another location's structure by its Id.
        AddEmployee("PAY-T1", "w")
        LocationManagement.AddUserLocations("9602", "PAY-TLOC", objError)
        ' The test expects this update to leave the older structure untouched, as the unchanged
        ' remarks below show. It targets that structure's Id but names an employee of the user's
        ' own location.
        SalaryStructureManagement.AddUpdateSalaryStructure(New SalaryStructure With {.Id = objOld.Id, .EmployeeCode = "PAY-T1", .EffectiveDate = "2029-02-01", .Remarks = "moved"}, "PAY-TLOC", "9602", objError)
        Assert.Equal("from 2029-01-01", DatabaseFixture.Query("select Remarks from SalaryStructures where Id=" & objOld.Id).Rows(0)(0))

        ' A fresh error object keeps the earlier refusal from hiding the result of the delete.
        objError = New ErrorObj
        SalaryStructureManagement.DeleteSalaryStructure(objNew.Id, objError)
        Assert.Equal("", objError.Message)
        ' Only the older structure remains for the employee.
        Assert.Equal(1, DatabaseFixture.Query("select count(*) from SalaryStructures where EmployeeId=" & objEmployee.EmployeeId).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PayCyclesAreAddedListedUpdatedAndValidated()
        Dim objJan As PayCycle = AddCycle("PAY-C Jan", "2032-01-31", "2032-01-01")
        AddCycle("PAY-C Feb", "2032-02-29", "2032-02-01")
        Dim objError As New ErrorObj
        Dim objView As DataView = Nothing
        ' Listing by year returns the January cycle before the February one.
        PayCycleManagement.GetPayCycles(objView, "2032", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"PAY-C Jan", "PAY-C Feb"}, objView.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))).ToArray())
        ' PDate, FDate and TDate are the pay, from and to dates written as day/month/year. TDate
        ' equals PDate because AddCycle sets ToDate to the pay date.
        Assert.Equal({"31/01/2032", "01/01/2032", "31/01/2032"}, {objView(0)("PDate"), objView(0)("FDate"), objView(0)("TDate")})

        objJan.Name = "PAY-C January"
        objJan.Status = "Freezed"
        ' "Freezed" is the status value the code stores and compares. The same call both renames
        ' the cycle and freezes it.
        PayCycleManagement.AddUpdatePayCycle(objJan, objError)
        Dim objDt As DataTable = Nothing
        PayCycleManagement.GetPayCycleDetailsById(objDt, objJan.Id, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"PAY-C January", "Freezed"}, {objDt.Rows(0)("Name"), objDt.Rows(0)("Status")})

        ' Month 13 makes the pay date invalid.
        PayCycleManagement.AddUpdatePayCycle(New PayCycle With {.Id = "0", .Name = "PAY-C X", .PayDate = "2032-13-01", .FromDate = "2032-01-01", .ToDate = "2032-01-31"}, objError)
        Assert.Equal("Invalid Pay Date.", objError.Message)
        PayCycleManagement.AddUpdatePayCycle(New PayCycle With {.Id = "0", .Name = "  ", .PayDate = "2032-03-31", .FromDate = "2032-03-01", .ToDate = "2032-03-31"}, objError)
        Assert.Equal("Please enter Name.", objError.Message)
        ' A from date after the to date is refused. This call carries the January cycle's Id, so
        ' the count below also shows that the refused update did not rename it.
        PayCycleManagement.AddUpdatePayCycle(New PayCycle With {.Id = objJan.Id, .Name = "PAY-C X", .PayDate = "2032-03-31", .FromDate = "2032-03-31", .ToDate = "2032-03-01"}, objError)
        Assert.Equal("Invalid Attendance From/To Date.", objError.Message)
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from PayCycles where Name='PAY-C X'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PayslipsComeFromTheStructureInForceAndTotalTheirComponents()
        Dim objBasic As PayComponent = AddComponent("PAY-P Basic", "Addition", "1")
        Dim objHra As PayComponent = AddComponent("PAY-P HRA", "Addition", "2")
        Dim objPf As PayComponent = AddComponent("PAY-P PF", "Deduction", "3")
        Dim objPaid As Employee = AddEmployee("PAY-P1", "w")
        AddEmployee("PAY-P2", "w")
        AddEmployee("PAY-P3", "r")
        ' The structure that starts at the beginning of the year is the one in force for the June
        ' cycle, because the July structure starts after the cycle ends. P3 has a structure but
        ' work status "r".
        Dim objInForce As SalaryStructure = AddStructure("PAY-P1", "2031-01-01", objBasic, "5000", objHra, "1500", objPf, "600")
        AddStructure("PAY-P1", "2031-07-01", objBasic, "6000")
        AddStructure("PAY-P3", "2031-01-01", objBasic, "4000")
        Dim objCycle As PayCycle = AddCycle("PAY-P Jun", "2031-06-30", "2031-06-01")
        Dim LocationId As String = objPaid.AttendanceLocationId

        Dim objError As New ErrorObj
        Dim objDt As DataTable = Nothing
        ' A user kept to another location who names this one gets no payslips, and none are made.
        LocationManagement.AddUserLocations("9604", "PAY-OLOC", objError)
        ' Listing is what generates payslips. A user bound to another location gets an empty
        ' table, and the count confirms that no payslip rows were created.
        PayCycleManagement.GetPayslips(objDt, LocationId, "PAY-OLOC", "9604", objCycle.Id, objError)
        Assert.Equal(0, objDt.Rows.Count)
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from PaySlips where PayCycleId=" & objCycle.Id).Rows(0)(0))
        ' The listing is called twice to check that a repeat call returns the same two rows
        ' without adding duplicates.
        PayCycleManagement.GetPayslips(objDt, LocationId, "", "", objCycle.Id, objError)
        PayCycleManagement.GetPayslips(objDt, LocationId, "", "", objCycle.Id, objError)
        Assert.Equal("", objError.Message)
        ' Only employees with status "w" get payslips. P3 is left out despite having a structure,
        ' and P2 is listed although it has none.
        Assert.Equal({"PAY-P1", "PAY-P2"}, objDt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("EmployeeCode"))).ToArray())
        Dim objRow As DataRow = objDt.Rows(0)
        ' Components are columns named by component Id. Gross is 5000 + 1500 = 6500, net is 6500 -
        ' 600 = 5900, and the remarks come from the structure in force.
        Assert.Equal({"6500", "5900", "5000", "1500", "600", "from 2031-01-01"}, {objRow("GrossSalary"), objRow("NetSalary"), objRow(objBasic.Id), objRow(objHra.Id), objRow(objPf.Id), objRow("Remarks")})
        ' P2 has no structure, so both of its totals are "0".
        Assert.Equal({"0", "0"}, {objDt.Rows(1)("GrossSalary"), objDt.Rows(1)("NetSalary")})
        Dim PayslipId As String = CStr(objRow("Id"))

        ' A 51-character remark is refused with the message shown. UpdatePayslipComponent returns
        ' its error text instead of filling an ErrorObj.
        Assert.Equal("Please enter Remarks with less than 30 characters.", PayCycleManagement.UpdatePayslipComponent(PayslipId, objPf.Id, "700", New String("r"c, 51)))
        Assert.Equal("", PayCycleManagement.UpdatePayslipComponent(PayslipId, objPf.Id, "700", "arrears"))
        ' Backticks quote the numeric component Id, which is used as a column name.
        Dim objSlip As DataTable = DatabaseFixture.Query("select GrossSalary, NetSalary, `" & objPf.Id & "` from PaySlips where Id=" & PayslipId)
        ' The value and the remark are stored together, split by a pipe, and net becomes 6500 -
        ' 700 = 5800.
        Assert.Equal({"6500", "5800", "700|arrears"}, {objSlip.Rows(0)(0), objSlip.Rows(0)(1), objSlip.Rows(0)(2)})

        PayCycleManagement.GetPayslipsByEmployeeId(objDt, "2031-01-01", "2031-12-31", objPaid.EmployeeId, objError)
        Assert.Equal({"5800"}, objDt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("NetSalary"))).ToArray())
        ' A fraction is kept in the totals, and a value that is no number is reported.
        Assert.Equal("", PayCycleManagement.UpdatePayslipComponent(PayslipId, objPf.Id, "700.5", "arrears"))
        objSlip = DatabaseFixture.Query("select GrossSalary, NetSalary from PaySlips where Id=" & PayslipId)
        ' With PF at 700.5, net is 6500 - 700.5 = 5799.5 and gross does not change.
        Assert.Equal({"6500", "5799.5"}, {objSlip.Rows(0)(0), objSlip.Rows(0)(1)})
        ' "7OO" uses the letter O, so it is not a number and a message comes back.
        Assert.NotEqual("", PayCycleManagement.UpdatePayslipComponent(PayslipId, objPf.Id, "7OO", "arrears"))
        ' With the extra False argument, no payslip is returned while the cycle is open. After the
        ' freeze below, the same call returns one row.
        PayCycleManagement.GetPayslipsByEmployeeId(objDt, "2031-01-01", "2031-12-31", objPaid.EmployeeId, objError, False)
        Assert.Equal(0, objDt.Rows.Count)

        ' A frozen cycle keeps its payslips: a new employee gets none.
        objCycle.Status = "Freezed"
        PayCycleManagement.AddUpdatePayCycle(objCycle, objError)
        AddEmployee("PAY-P4", "w")
        ' After the freeze, listing makes no payslip for PAY-P4, who was added later. The "PAY-P1"
        ' argument narrows the result to one employee.
        PayCycleManagement.GetPayslips(objDt, LocationId, "", "", objCycle.Id, objError, "PAY-P1")
        Assert.Equal(1, objDt.Rows.Count)
        ' There are still two payslip rows, so the freeze stopped further generation.
        Assert.Equal(2, DatabaseFixture.Query("select count(*) from PaySlips where PayCycleId=" & objCycle.Id).Rows(0)(0))
        PayCycleManagement.GetPayslipsByEmployeeId(objDt, "2031-01-01", "2031-12-31", objPaid.EmployeeId, objError, False)
        Assert.Equal(1, objDt.Rows.Count)

        Dim objStructure As DataTable = Nothing, Status As String = ""
        ' The payslip row, the structure in force for the cycle and the cycle status all come back
        ' through ByRef arguments.
        PayCycleManagement.GetPayslipDetailsbyId(PayslipId, objCycle.Id, objDt, objStructure, Status, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"Freezed", objInForce.Id, objPaid.EmployeeId}, {Status, CStr(objStructure.Rows(0)("Id")), CStr(objDt.Rows(0)("EmployeeId"))})

        ' Deleting a cycle also removes its payslips, as the two counts below show.
        PayCycleManagement.DeletePayCycle(objCycle.Id, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from PaySlips where PayCycleId=" & objCycle.Id).Rows(0)(0))
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from PayCycles where Id=" & objCycle.Id).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub LoanRepaymentsAreKeptPerLoan()
        ' Both repayments share loan Id 9901, so the listings by loan below find them together.
        ' The amount has a fraction.
        Dim objFirst As New LoanRepayment With {.LoanId = 9901, .RepaymentMonth = "3", .RepaymentYear = "2031", .TotalAmount = "1500.5", .IsAutoDeduct = True, .Remarks = "first"}
        Dim objSecond As New LoanRepayment With {.LoanId = 9901, .RepaymentMonth = "4", .RepaymentYear = "2031", .TotalAmount = "1500.5", .Remarks = "second"}
        Dim objError As New ErrorObj
        LoanRepaymentManagement.AddLoanRepayment(objFirst, objError)
        LoanRepaymentManagement.AddLoanRepayment(objSecond, objError)
        Assert.Equal("", objError.Message)
        ' Each add writes its own new LoanRepaymentId back into its object.
        Assert.NotEqual(objFirst.LoanRepaymentId, objSecond.LoanRepaymentId)

        objFirst.TotalAmount = "1200"
        objFirst.IsAutoDeduct = False
        ' A remark containing an apostrophe must be stored and read back unchanged.
        objFirst.Remarks = "paid by O'Neil"
        LoanRepaymentManagement.UpdateLoanRepayment(objFirst, objError)
        ' Only the Id is set here, and GetLoanRepaymentDetailsById fills in the rest from the
        ' stored row.
        Dim objRead As New LoanRepayment With {.LoanRepaymentId = objFirst.LoanRepaymentId}
        LoanRepaymentManagement.GetLoanRepaymentDetailsById(objRead, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"9901", "3", "2031", "1200", "False", "paid by O'Neil"}, {CStr(objRead.LoanId), objRead.RepaymentMonth, objRead.RepaymentYear, objRead.TotalAmount, CStr(objRead.IsAutoDeduct), objRead.Remarks})

        ' An empty amount is refused.
        LoanRepaymentManagement.AddLoanRepayment(New LoanRepayment With {.LoanId = 9901, .TotalAmount = ""}, objError)
        Assert.Equal("Please enter LoanRepayment Amount.", objError.Message)
        ' "12a" is refused as not numeric.
        LoanRepaymentManagement.UpdateLoanRepayment(New LoanRepayment With {.LoanRepaymentId = objFirst.LoanRepaymentId, .TotalAmount = "12a"}, objError)
        Assert.Equal("LoanRepayment Amount should be Numeric only.", objError.Message)

        ' A fresh error object keeps the refusal above out of the delete's assertion.
        objError = New ErrorObj
        LoanRepaymentManagement.DeleteLoanRepayment(objSecond.LoanRepaymentId, objError)
        Dim objView As DataView = Nothing
        ' After the second repayment is deleted, only the first remains, with amount 1200.
        LoanRepaymentManagement.GetLoanRepaymentsByLoanId(9901, objView, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"1200"}, objView.Cast(Of DataRowView).Select(Function(r) CStr(r("TotalAmount"))).ToArray())
        ' The filter expression selects the same loan's rows as the lookup by loan Id.
        LoanRepaymentManagement.GetLoanRepaymentsWithFilterExpression(objView, "LoanId=9901", objError)
        Assert.Equal({"1200"}, objView.Cast(Of DataRowView).Select(Function(r) CStr(r("TotalAmount"))).ToArray())

        ' On a server whose culture writes a decimal comma the amount is stored the same.
        Dim objCulture As Globalization.CultureInfo = Threading.Thread.CurrentThread.CurrentCulture
        ' "1500,5" uses a comma as the decimal separator, as the German culture writes numbers.
        Dim objThird As New LoanRepayment With {.LoanId = 9902, .RepaymentMonth = "5", .RepaymentYear = "2031", .TotalAmount = "1500,5", .Remarks = "third"}
        Try
            ' The culture is changed only around the add, and Finally restores it even if the add
            ' throws, so later tests run under the original culture.
            Threading.Thread.CurrentThread.CurrentCulture = New Globalization.CultureInfo("de-DE")
            LoanRepaymentManagement.AddLoanRepayment(objThird, objError)
        Finally
            Threading.Thread.CurrentThread.CurrentCulture = objCulture
        End Try
        Assert.Equal("", objError.Message)
        ' The stored amount is read as a Double and printed with the invariant culture, so the
        ' check does not depend on the test machine's culture. "1500,5" entered under de-DE must
        ' come back as 1500.5.
        Assert.Equal({"1500.5"}, DatabaseFixture.Query("select TotalAmount from LoanRepayments where LoanId=9902").Rows.Cast(Of DataRow).Select(Function(r) CDbl(r(0)).ToString(Globalization.CultureInfo.InvariantCulture)).ToArray())
    End Sub
End Class
