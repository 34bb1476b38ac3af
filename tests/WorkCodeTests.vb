''' <summary>
''' Integration tests for WorkCodeManagement, run against the database shared by the "Database" test
''' collection. The first test adds, updates, lists, reads, rejects and deletes work codes. It
''' checks the deletion with a direct SQL query. The second test seeds two work codes, one location,
''' two employees and logs in DeviceLogs and two monthly DeviceLogs tables. It then checks the
''' gathered logs and the distinct codes for a date window.
''' </summary>
<Collection("Database")>
Public Class WorkCodeTests

    ''' <summary>
    ''' Asserts an empty error message, so a failed add stops the test at that code. It returns the
    ''' WorkCode held by the object after the call.
    ''' </summary>
    Private Shared Function AddWorkCode(ByVal Code As String, ByVal Name As String) As String
        Dim objError As New ErrorObj
        Dim objWorkCode As New WorkCode With {.WorkCode = Code, .WorkCodeName = Name, .Description = Name & " text"}
        WorkCodeManagement.AddWorkCode(objWorkCode, objError)
        Assert.Equal("", objError.Message)
        Return objWorkCode.WorkCode
    End Function

    <Fact>
    Public Sub WorkCodesAreAddedListedUpdatedAndDeleted()
        ' The padded " 9150 " must be stored as "9150". Codes holds the expected listing order,
        ' where "007" sorts before "7" as text.
        Dim Added As String() = {"9201", " 9150 ", "007", "7", "A1"}
        Dim Codes As String() = {"007", "7", "9150", "9201", "A1"}
        ' Each add gives back its own code, trimmed, though a larger one is stored; codes are text.
        Assert.Equal({"9201", "9150", "007", "7", "A1"}, Added.Select(Function(c) AddWorkCode(c, "WC Training " & c.Trim)).ToArray())
        Dim objError As New ErrorObj
        ' Uses the unpadded "9150", so it only finds the row if the add stored the trimmed code.
        WorkCodeManagement.UpdateWorkCode(New WorkCode With {.WorkCode = "9150", .WorkCodeName = "WC Course", .Description = "course"}, objError)
        Assert.Equal("", objError.Message)

        ' Both list calls below are filtered to the test codes, because the shared database may
        ' hold other rows. After filtering, they must return rows in this order with the updated
        ' name.
        Dim Expected As String() = {"007 WC Training 007", "7 WC Training 7", "9150 WC Course", "9201 WC Training 9201", "A1 WC Training A1"}
        Dim objView As DataView = Nothing
        WorkCodeManagement.GetWorkCodeList(objView, objError)
        Assert.Equal(Expected, objView.Cast(Of DataRowView).Where(Function(r) Codes.Contains(r("WorkCode"))).Select(Function(r) r("WorkCode") & " " & r("WorkCodeName")).ToArray())
        Dim objList As New ArrayList
        WorkCodeManagement.GetWorkCodeNamesList(objList, objError)
        Assert.Equal(Expected, objList.Cast(Of RecordList).Where(Function(r) Codes.Contains(r.Id)).Select(Function(r) r.Id & " " & r.Name).ToArray())
        Dim objRead As New WorkCode With {.WorkCode = "9150"}
        WorkCodeManagement.GetWorkCodeDetailsByWorkCode(objRead, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"WC Course", "course"}, {objRead.WorkCodeName, objRead.Description})

        ' A code that is only whitespace fails with the entry prompt.
        WorkCodeManagement.AddWorkCode(New WorkCode With {.WorkCode = " ", .WorkCodeName = "x"}, objError)
        Assert.Equal("Please enter WorkCode.", objError.Message)
        ' The expected duplicate message has two spaces between the words.
        WorkCodeManagement.AddWorkCode(New WorkCode With {.WorkCode = "9201", .WorkCodeName = "x"}, objError)
        Assert.Equal("WorkCode  already exists.", objError.Message)
        ' Starts the delete with an empty message instead of the duplicate message left by the
        ' previous call.
        objError = New ErrorObj
        WorkCodeManagement.DeleteWorkCode("9150", objError)
        Assert.Equal("", objError.Message)
        ' Reads the table directly, so the deletion is checked without going through the
        ' management methods.
        Assert.Equal({"007", "7", "9201", "A1"}, DatabaseFixture.Query("select WorkCode from WorkCodes where WorkCode in ('007','7','9150','9201','A1') order by WorkCode").Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0))).ToArray())
    End Sub

    Private Shared Sub SetUpDeviceLogs()
        AddWorkCode("9101", "WC Site")
        AddWorkCode("9102", "WC Client")
        ' A text code must not name the logs whose work code is 0.
        AddWorkCode("X9", "WC Other")
        Dim objError As New ErrorObj
        ' The employees below are attached to whatever Id objLocation carries after the add call.
        Dim objLocation As New Location With {.Id = "0", .Code = "WC-L"}
        LocationManagement.AddUpdateLocation(objLocation, objError)
        For Each Code As String In {"WC-E1", "WC-E2"}
            EmployeeManagement.AddEmployee(New Employee With {.EmployeeName = Code, .EmployeeCode = Code, .AttendanceLocationId = objLocation.Id}, objError)
            Assert.Equal("", objError.Message)
        Next
        Dim Insert As String = "insert into {0}(DeviceId,EmployeeCode,LogDate,Direction,WorkCode) values "
        ' Seeds E1 in DeviceLogs: March 2 09:00 with 9101, March 2 18:00 with 0, and March 3 09:00
        ' with null.
        DatabaseFixture.Execute(String.Format(Insert, "DeviceLogs") & "(1,'WC-E1','2030-03-02 09:00:00','in',9101),(1,'WC-E1','2030-03-02 18:00:00','out',0),(1,'WC-E1','2030-03-03 09:00:00','in',null)")
        For Each Month As String In {"3", "4"}
            ' The monthly tables copy the DeviceLogs structure. The "if not exists" clause lets a
            ' rerun on the same database proceed.
            DatabaseFixture.Execute("create table if not exists DeviceLogs_" & Month & "_2030 like DeviceLogs")
        Next
        ' The first March row repeats one in DeviceLogs.
        DatabaseFixture.Execute(String.Format(Insert, "DeviceLogs_3_2030") & "(1,'WC-E1','2030-03-02 09:00:00','in',9101),(1,'WC-E2','2030-03-05 09:00:00','in',9102)")
        DatabaseFixture.Execute(String.Format(Insert, "DeviceLogs_4_2030") & "(1,'WC-E2','2030-04-01 09:00:00','in',9102),(1,'WC-E2','2030-04-01 18:00:00','out',0)")
    End Sub

    Private Shared Function Logs(ByVal Filter As String) As String()
        Dim objError As New ErrorObj
        Dim objDataSet As New DataSet
        ' The window covers March through May 2030, so both monthly tables fall inside it.
        WorkCodeManagement.GetLogsforWorkCodeAttCalculation(objDataSet, Filter, objError, "2030-03-01", "2030-05-31")
        Assert.Equal("", objError.Message)
        ' Renders each row as user, month-day, hour, code and name. A null code prints as nothing,
        ' and 0 prints with no name.
        Return objDataSet.Tables(0).DefaultView.Cast(Of DataRowView).Select(Function(r) CStr(r("UserId") & " " & CDate(r("LogDate")).ToString("MM-dd HH") & " " & r("WorkCode") & r("WorkCodeName"))).ToArray()
    End Function

    Private Shared Function DistinctCodes(ByVal Filter As String) As Object()
        Dim objError As New ErrorObj
        Dim objList As New ArrayList
        ' This window ends April 30, so the April table is still included.
        WorkCodeManagement.GetDistinctWorkCodeFromDevicelogs(objList, Filter, objError, "2030-03-01", "2030-04-30")
        Assert.Equal("", objError.Message)
        ' Converts to Integer and sorts, so the check does not depend on the order in which the
        ' codes are returned.
        Return objList.Cast(Of Object).Select(Function(c) CInt(c)).OrderBy(Function(c) c).Cast(Of Object).ToArray()
    End Function

    <Fact>
    Public Sub WorkCodeLogsAndCodesAreGatheredFromDeviceLogsAndTheMonthlyTables()
        SetUpDeviceLogs()
        ' Seven rows were inserted for E1 and E2, but the repeated March 2 09:00 row appears once,
        ' giving six. Rows are grouped by user, newest first within each user.
        Assert.Equal({"WC-E1 03-03 09 ", "WC-E1 03-02 18 0", "WC-E1 03-02 09 9101WC Site", "WC-E2 04-01 18 0", "WC-E2 04-01 09 9102WC Client", "WC-E2 03-05 09 9102WC Client"},
                     Logs("EmployeeCode like 'WC-E%'"))
        ' E2 has one March row and two April rows.
        Assert.Equal({"WC-E2 04-01 18 0", "WC-E2 04-01 09 9102WC Client", "WC-E2 03-05 09 9102WC Client"}, Logs("EmployeeCode = 'WC-E2'"))

        ' A null work code counts as 0; 0 is listed once.
        Assert.Equal(New Object() {0, 9101, 9102}, DistinctCodes("EmployeeCode like 'WC-E%'"))
        ' For E2, 9102 appears twice and 0 once, giving {0, 9102}.
        Assert.Equal(New Object() {0, 9102}, DistinctCodes("EmployeeCode = 'WC-E2'"))
    End Sub
End Class
