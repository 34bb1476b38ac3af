' Reads, checks, inserts, updates and deletes rows of the Leaves table, and builds the data sets
' behind leave reports and per-employee leave balances. Every database member creates its own
' DBConnect, sends OleDb commands with positional "?" placeholders through AddParam, and releases
' the connection in Finally through UnloadDB. New and changed leaves go through AddUpdateLeave to
' AddLeave or UpdateLeaveById. Both call ValidateLeave first, which writes resolved ids and the
' applied date back onto the Leave object before the write uses them. GetLeaveSummaryDataSet fills
' named tables that CalculateLeaveSummary later reads for one employee, and both use GetLeaveCount
' to clip leave days to a leave year that starts on the AttendanceMonth and AttendanceDay
' settings.
Imports System.Data.OleDb

Imports eBioServerLibrary.Utilities.CommonFunctions
Imports eBioServerLibrary.Data


Namespace Manage
''' <summary>
''' Every member is Shared and works through a local DBConnect, so callers never create an instance
''' of the class.
''' </summary>
Public Class LeaveManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' The declared return type is implicit, so the result is an Object: "" on success and False
    ''' after a caught exception, with the message in objError. Rows are leaves whose FromDate or
    ''' ToDate falls inside calendar year Year. The result is handed back through the ByRef
    ''' objdataview.
    ''' </summary>
    Public Shared Function GetLeaves(ByRef objdataview As DataView, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByVal Year As String, ByVal Status As String, ByRef objError As Data.Common.ErrorObj, Optional ByVal AscDesc As String = " asc")
        Dim DBCon As New DBConnect
        Try

            Dim MyCom As New OleDbCommand

            ' Both branches build the same FDate, TDate and ADate text in dd/mm/yyyy form:
            ' DATE_FORMAT for MySQL, and CONVERT style 103 for the other database type.
            If DBCon.DBType.Contains("MYSQL") Then
                MyCom.CommandText = "SELECT Leaves.*, DATE_FORMAT(Leaves.FromDate, ""%d/%m/%Y"") as FDate, DATE_FORMAT(Leaves.ToDate, ""%d/%m/%Y"") as TDate, DATE_FORMAT(Leaves.ApprovedDate, ""%d/%m/%Y"") as ADate, e.EmployeeCode, e.EmployeeName, Locations.Code as AttendanceLocation, a.EmployeeName as ApprovedBy,a.EmployeeCode as  ApprovedByCode, l.Name as LeaveType from Leaves inner join Employees as e on Leaves.EmployeeId=e.EmployeeId  left outer join Employees as a on Leaves.ApprovedById=a.EmployeeId inner join LeaveTypes as l on Leaves.LeaveTypeId=l.Id inner join Locations on e.AttendanceLocationId=Locations.Id where ((FromDate between ? and ?) or (ToDate between ? and ?) ) "
            Else
                MyCom.CommandText = "SELECT Leaves.*, CONVERT(varchar, FromDate, 103) as FDate , CONVERT(varchar, Leaves.ToDate, 103) as TDate, CONVERT(varchar, Leaves.ApprovedDate, 103) as ADate, e.EmployeeCode, e.EmployeeName, Locations.Code as AttendanceLocation, a.EmployeeName as ApprovedBy,a.EmployeeCode as  ApprovedByCode, l.Name as LeaveType from Leaves inner join Employees as e on Leaves.EmployeeId=e.EmployeeId  left outer join Employees as a on Leaves.ApprovedById=a.EmployeeId inner join LeaveTypes as l on Leaves.LeaveTypeId=l.Id  inner join Locations on e.AttendanceLocationId=Locations.Id   where ((FromDate between ? and ?) or (ToDate between ? and ?) ) "
            End If
            ' OleDb binds "?" placeholders by position, so these four values must be added in the
            ' same order as the two BETWEEN pairs. For example, Year "2024" binds "2024-01-01" and
            ' "2024-12-31" twice.
            AddParam(MyCom, Year & "-01-01")
            AddParam(MyCom, Year & "-12-31")
            AddParam(MyCom, Year & "-01-01")
            AddParam(MyCom, Year & "-12-31")


            ' LocationId "0" means all locations. A location-restricted user is limited to the
            ' locations listed for UserId either way.
            If LocationId <> "0" Then
                MyCom.CommandText += " and e.AttendanceLocationId =? "
                AddParam(MyCom, LocationId)
            End If
            If UserLocation <> "" Then
                ' Each optional clause is appended together with its own parameter. This keeps
                ' every placeholder lined up with its value whichever filters are present.
                MyCom.CommandText += " and  e.AttendanceLocationId in (select LocationId from UserLocations where UserId=? ) "
                AddParam(MyCom, UserId)
            End If

            If Status <> "" Then
                MyCom.CommandText += " and Leaves.Status=? "
                AddParam(MyCom, Status)
            End If

            Dim objDataSet As New DataSet
            DBCon.MyFill(MyCom, objDataSet)

            ' Only the first table of the filled DataSet is used, and its DefaultView goes back to
            ' the caller.
            objdataview = objDataSet.Tables(0).DefaultView


        Catch ex As Exception
            objError.Message = ex.Message
            Return False
        Finally
            DBCon.UnloadDB()
        End Try
        ' Callers must tell success from failure by comparing with "" and False, because neither
        ' value is typed.
        Return ""

    End Function

    ''' <summary>
    ''' Returns one employee's leaves that touch calendar year Year, newest first. Here LeaveType is
    ''' the leave type's Code, while GetLeaves returns its Name under the same alias.
    ''' </summary>
    Public Shared Function GetEmployeeLeaves(ByRef objdataTable As DataTable, ByVal EmployeeId As String, ByVal Year As String, ByVal Status As String, ByRef objError As Data.Common.ErrorObj, Optional ByVal AscDesc As String = " asc")
        Dim DBCon As New DBConnect
        Try

            Dim MyCom As New OleDbCommand
            MyCom.CommandText = "SELECT Leaves.*, l.Code as LeaveType from Leaves  inner join LeaveTypes as l on Leaves.LeaveTypeId=l.Id where ((FromDate between ? and ?) or (ToDate between ? and ?) ) and EmployeeId=?"
            AddParam(MyCom, Year & "-01-01")
            AddParam(MyCom, Year & "-12-31")
            AddParam(MyCom, Year & "-01-01")
            AddParam(MyCom, Year & "-12-31")
            ' EmployeeId is the fifth value because its placeholder follows the four date
            ' placeholders in the fixed text.
            AddParam(MyCom, EmployeeId)
            If Status <> "" Then
                MyCom.CommandText += " and Leaves.Status=? "
                AddParam(MyCom, Status)
            End If

            ' The ORDER BY is appended only after the optional status clause, so the WHERE
            ' conditions stay ahead of it in the SQL.
            MyCom.CommandText = MyCom.CommandText & " order by Leaves.FromDate desc"
            DBCon.MyTableFill(MyCom, objdataTable)

        Catch ex As Exception
            objError.Message = ex.Message
            Return False
        Finally
            DBCon.UnloadDB()
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' Returns leaves in calendar year Year for every employee that EmployeeManagers lists under
    ''' ManagerId, newest first, with each employee's code and name.
    ''' </summary>
    Public Shared Function GetManagerLeaves(ByRef objdataTable As DataTable, ByVal ManagerId As String, ByVal Year As String, ByVal Status As String, ByRef objError As Data.Common.ErrorObj, Optional ByVal AscDesc As String = " asc")
        Dim DBCon As New DBConnect
        Try

            Dim MyCom As New OleDbCommand
            MyCom.CommandText = "SELECT Leaves.*, l.Code as LeaveType, Employees.EmployeeCode, Employees.EmployeeName from Leaves  inner join LeaveTypes as l on Leaves.LeaveTypeId=l.Id inner join Employees on Leaves.EmployeeId = Employees.EmployeeId where ((FromDate between ? and ?) or (ToDate between ? and ?) ) and ( Leaves.EmployeeId in (select EmployeeId from EmployeeManagers where ManagerId=?) ) "
            AddParam(MyCom, Year & "-01-01")
            AddParam(MyCom, Year & "-12-31")
            AddParam(MyCom, Year & "-01-01")
            AddParam(MyCom, Year & "-12-31")
            AddParam(MyCom, ManagerId)
            If Status <> "" Then
                MyCom.CommandText += " and Leaves.Status=? "
                AddParam(MyCom, Status)
            End If

            MyCom.CommandText = MyCom.CommandText & " order by Leaves.FromDate desc"
            DBCon.MyTableFill(MyCom, objdataTable)

        Catch ex As Exception
            objError.Message = ex.Message
            Return False
        Finally
            DBCon.UnloadDB()
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' An Id of "0" or "" marks a new leave. ValidateLeave uses the same test to decide whether to
    ''' exclude the leave's own row from the overlap check.
    ''' </summary>
    Public Shared Sub AddUpdateLeave(ByRef objLeave As Master.Leave, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As Data.Common.ErrorObj)

        If objLeave.Id = "0" Or objLeave.Id = "" Then
            AddLeave(objLeave, UserLocation, UserId, objErrorObj)
        Else
            UpdateLeaveById(objLeave, UserLocation, UserId, objErrorObj)
        End If

    End Sub

    ''' <summary>
    ''' Validation runs before any write because it fills EmployeeId, ApprovedById and AppliedDate
    ''' on objLeave, and the INSERT reads those fields. On success the new row's id is written back
    ''' to objLeave.Id through ByRef.
    ''' </summary>
    Public Shared Sub AddLeave(ByRef objLeave As Master.Leave, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As Data.Common.ErrorObj)
        Dim DBCon As New DBConnect
        Try


            objErrorObj.Message = ValidateLeave(objLeave, UserLocation, UserId)

            If objErrorObj.Message <> "" Then
                ' Exit Sub inside Try still runs the Finally block, so the connection is released
                ' there as well.
                DBCon.UnloadDB()
                Exit Sub
            End If
            Try
                Dim MyCom As New OleDbCommand
                ' The parameters are added before the command text exists. They bind in this order
                ' to the ten columns of the INSERT list, so the two lists must change together.
                AddParam(MyCom, objLeave.EmployeeId)
                AddParam(MyCom, objLeave.FromDate)
                AddParam(MyCom, objLeave.ToDate)
                AddParam(MyCom, objLeave.LeaveTypeId)
                AddParam(MyCom, objLeave.Duration)
                AddParam(MyCom, objLeave.Remarks)
                AddParam(MyCom, objLeave.ApprovedById)
                AddParam(MyCom, objLeave.ApprovedDate)
                AddParam(MyCom, objLeave.Status)
                AddParam(MyCom, objLeave.AppliedDate)
                If DBCon.DBType.Contains("MYSQL") Then
                    MyCom.CommandText = "INSERT INTO Leaves (EmployeeId,FromDate,ToDate,LeaveTypeId,Duration,Remarks,ApprovedById,ApprovedDate,Status,AppliedDate) VALUES(?, ?, ?, ?, ?, ?, ?, ?, ?, ?) "
                    DBCon.MyExecuteNonQuery(MyCom)
                    ' The insert's parameters are cleared so that the follow-up query carries
                    ' none. MySQL's LAST_INSERT_ID is per connection, so this relies on DBCon
                    ' running both statements on one connection.
                    MyCom.Parameters.Clear()
                    MyCom.CommandText = "select last_insert_id() "
                    objLeave.Id = DBCon.MyExecuteScalar(MyCom)
                Else
                    ' OUTPUT INSERTED.Id returns the generated id as a result row, so one scalar
                    ' call both inserts the row and reads its id.
                    MyCom.CommandText = "INSERT INTO Leaves (EmployeeId,FromDate,ToDate,LeaveTypeId,Duration,Remarks,ApprovedById,ApprovedDate,Status,AppliedDate)  output INSERTED.Id VALUES(?, ?, ?, ?, ?, ?, ?, ?, ?, ?) "
                    objLeave.Id = DBCon.MyExecuteScalar(MyCom)
                End If
            Catch ex As Exception
                ' The inner handler catches failures of the insert itself. The outer handler
                ' catches failures raised while ValidateLeave runs.
                objErrorObj.Message = ex.Message
            End Try

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            DBCon.UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Runs the same validation as AddLeave, including the overlap check that skips this leave's
    ''' own Id. This code does not check the affected-row count, so an Id that does not match the
    ''' resolved employee changes nothing and reports no message.
    ''' </summary>
    Public Shared Sub UpdateLeaveById(ByVal objLeave As Master.Leave, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As Data.Common.ErrorObj)
        Dim DBCon As New DBConnect

        Try
            objErrorObj.Message = ValidateLeave(objLeave, UserLocation, UserId)

            If objErrorObj.Message <> "" Then
                DBCon.UnloadDB()
                Exit Sub
            End If

            Dim MyCom As New OleDbCommand
            Dim StrQuery As String

            ' Only status, approval and remarks change on update; dates, type and duration keep
            ' their stored values. The leave must belong to the employee that validation checked.
            StrQuery = "Update Leaves set  Status=?,ApprovedById=?,ApprovedDate=?, Remarks=? where (Id = ?) and EmployeeId=?"

            MyCom = New OleDbCommand(StrQuery)
            AddParam(MyCom, objLeave.Status)
            AddParam(MyCom, objLeave.ApprovedById)
            AddParam(MyCom, objLeave.ApprovedDate)
            AddParam(MyCom, objLeave.Remarks)
            AddParam(MyCom, objLeave.Id)
            AddParam(MyCom, objLeave.EmployeeId)
            DBCon.MyExecuteNonQuery(MyCom)

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            DBCon.UnloadDB()
        End Try

    End Sub
    ''' <summary>
    ''' The outer join on the approver keeps leaves whose ApprovedById matches no employee;
    ''' ApprovedBy is then null. Results fill the caller's objDataTable.
    ''' </summary>
    Public Shared Sub GetLeaveById(ByVal LeaveId As String, ByRef objDataTable As DataTable, ByRef objErrorObj As Data.Common.ErrorObj)
        Dim DBCon As New DBConnect

        Try

            Dim MyCom As New OleDbCommand

            Dim StrQuery As String

            StrQuery = "select Leaves.*,e.EmployeeCode, LeaveTypes.Code as LeaveType, Employees.EmployeeName as ApprovedBy from Leaves inner join LeaveTypes on Leaves.LeaveTypeId=LeaveTypes.Id  inner join Employees as e on e.EmployeeId=Leaves.EmployeeId  left outer join Employees on Leaves.ApprovedById = Employees.EmployeeId where Leaves.Id = ? "

            MyCom = New OleDbCommand(StrQuery)
            AddParam(MyCom, LeaveId)
            DBCon.MyTableFill(MyCom, objDataTable)

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            DBCon.UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" when the leave passes, or else the first failing message. The checks run in
    ''' order: local date and remark checks, then database lookups for employee, access, approver,
    ''' overlap and yearly limits. As a side effect it overwrites objLeave.EmployeeId, ApprovedById
    ''' and AppliedDate.
    ''' </summary>
    Public Shared Function ValidateLeave(ByRef objLeave As Master.Leave, ByVal UserLocation As String, ByVal UserId As String) As String

        Dim LeaveFrom As Date
        Dim LeaveTo As Date

        Try
            LeaveFrom = CType(objLeave.FromDate, Date)
        Catch ex As Exception
            Return "Invalid From Date."
        End Try

        Try
            LeaveTo = CType(objLeave.ToDate, Date)
        Catch ex As Exception
            Return "Invalid To Date."
        End Try

        ' Equal dates pass, so a one-day leave has FromDate equal to ToDate.
        If LeaveFrom > LeaveTo Then
            Return "Invalid To Date."
        End If


        ' A span of 365 days passes and 366 fails; for example, 2023-01-01 to 2024-01-01 passes,
        ' while 2024-01-01 to 2025-01-01 fails because 2024 is a leap year. This bound also keeps
        ' a leave within at most two leave years, which the two-part limit check below depends on.
        If (LeaveTo - LeaveFrom).TotalDays > 365 Then
            Return "Maximum 365 days allowed in a Leave Record."
        End If

        Try
            Dim ApprovedDate As Date
            ApprovedDate = CType(objLeave.ApprovedDate, Date)
        Catch ex As Exception
            Return "Invalid Approved Date."
        End Try

        ' Len returns 0 for Nothing, so missing remarks pass. Exactly 500 characters is also
        ' accepted.
        If Len(objLeave.Remarks) > 500 Then
            Return "Please enter Remarks with less than 500 characters."
        End If


        If Utilities.CommonFunctions.CheckSpecialCharacters(objLeave.Remarks) Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        End If

        Dim dtEmployees As New DataTable
        Dim dtCheck As New DataTable
        Dim DBCon As New DBConnect
        Dim MyCom As New OleDbCommand
        Dim strQuery As String

        Try

            'check if employee exists
            MyCom = New OleDbCommand("Select EmployeeId, AttendanceLocationId, ReportingTo From Employees Where EmployeeCode = ? ")
            AddParam(MyCom, objLeave.EmployeeCode)
            DBCon.MyTableFill(MyCom, dtEmployees)

            ' If several employees share the code, the first row is used. The employee id always
            ' comes from the database, replacing any EmployeeId the caller supplied.
            If dtEmployees.Rows.Count <= 0 Then
                DBCon.UnloadDB()
                Return "Invalid EmployeeCode."
            Else
                objLeave.EmployeeId = dtEmployees.Rows(0).Item("EmployeeId")
            End If

            Dim AttendanceLocationId = dtEmployees.Rows(0).Item("AttendanceLocationId")

            'check if UserHas Access to Employee
            If UserLocation <> "" Then
                ' The access check runs only for location-restricted users. It needs a
                ' UserLocations row pairing the employee's attendance location with UserId.
                Dim dtUserLocations = New DataTable()
                MyCom = New OleDbCommand("Select 1 from UserLocations where LocationId=? and UserId=?")
                AddParam(MyCom, AttendanceLocationId)
                AddParam(MyCom, UserId)
                DBCon.MyTableFill(MyCom, dtUserLocations)
                If dtUserLocations.Rows.Count = 0 Then
                    DBCon.UnloadDB()
                    Return "No Access to Employee Code."
                End If
            End If


            'check if EmployeeApprover Exists
            objLeave.ApprovedById = "0"
            ' ApprovedById was reset to "0" just above, so an id supplied by the caller is
            ' ignored. With no approver code the value stays "0", and the manager check below is
            ' skipped.
            If objLeave.ApprovedByCode <> "" Then
                Dim dtApprover = New DataTable()
                MyCom = New OleDbCommand("Select EmployeeId From Employees Where EmployeeCode = ? ")
                AddParam(MyCom, objLeave.ApprovedByCode)
                DBCon.MyTableFill(MyCom, dtApprover)

                If dtApprover.Rows.Count > 0 Then
                    objLeave.ApprovedById = dtApprover.Rows(0).Item("EmployeeId")
                Else
                    DBCon.UnloadDB()
                    Return "Invalid Employee Approver."
                End If
            End If


            ' A named approver must appear as a manager of this employee in EmployeeManagers;
            ' being any existing employee is not enough.
            If objLeave.ApprovedById <> "0" Then
                'check if approver is  ReportingTo and if Access Exists for ApproverId
                Dim dtApprover = New DataTable()
                MyCom = New OleDbCommand("Select 1 from EmployeeManagers  where EmployeeManagers.EmployeeId=? and EmployeeManagers.ManagerId=?")
                AddParam(MyCom, objLeave.EmployeeId)
                AddParam(MyCom, objLeave.ApprovedById)
                DBCon.MyTableFill(MyCom, dtApprover)

                If dtApprover.Rows.Count = 0 Then
                    DBCon.UnloadDB()
                    Return "Invalid Employee Approver."
                End If
            End If


            ' The three conditions cover an existing leave that starts inside the new range, one
            ' that ends inside it, and one that encloses it. For example, an existing leave from
            ' the 10th to the 20th and a new one from the 12th to the 15th match only the third
            ' condition. Rejected leaves never count as overlaps.
            strQuery = "Select * from Leaves where Status <> 'Rejected' and EmployeeId=? " & " and ((FromDate between ? and ?) or (ToDate between ? and ?) or (FromDate < ? and ToDate >?) )"
            ' When updating, the leave's own row is excluded so that it cannot clash with itself.
            If objLeave.Id <> "0" And objLeave.Id <> "" Then 'for Update
                strQuery += " and Id <> ?"
            End If
            MyCom = New OleDbCommand(strQuery)
            AddParam(MyCom, objLeave.EmployeeId)
            AddParam(MyCom, objLeave.FromDate)
            AddParam(MyCom, objLeave.ToDate)
            AddParam(MyCom, objLeave.FromDate)
            AddParam(MyCom, objLeave.ToDate)
            AddParam(MyCom, objLeave.FromDate)
            AddParam(MyCom, objLeave.ToDate)
            If objLeave.Id <> "0" And objLeave.Id <> "" Then
                AddParam(MyCom, objLeave.Id)
            End If
            ' The overlap result is read only after the Finally block. A limit failure below is
            ' therefore reported ahead of an overlap.
            DBCon.MyTableFill(MyCom, dtCheck)

            ' Yearly limits are enforced only when the leave is saved as Approved.
            If objLeave.Status = "Approved" Then

                Dim CurrentLeaveFromDate As Date = CType(objLeave.FromDate, Date)
                Dim CurrentLeaveToDate As Date = CType(objLeave.ToDate, Date)

                ' Without these settings the leave year starts on 1 January.
                Dim AttendanceDay As String = "01"
                Dim AttendanceMonth As String = "01"
                Dim dtMasterSettingDetails As DataTable = New DataTable()

                strQuery = "select Value from MasterSettings where Name='AttendanceDay'"
                MyCom = New OleDbCommand(strQuery)
                DBCon.MyTableFill(MyCom, dtMasterSettingDetails)
                If dtMasterSettingDetails.Rows.Count > 0 Then
                    AttendanceDay = dtMasterSettingDetails.Rows(0).Item(0)
                End If


                dtMasterSettingDetails = New DataTable()
                strQuery = "select Value from MasterSettings where Name='AttendanceMonth'"
                MyCom = New OleDbCommand(strQuery)
                DBCon.MyTableFill(MyCom, dtMasterSettingDetails)
                If dtMasterSettingDetails.Rows.Count > 0 Then
                    AttendanceMonth = dtMasterSettingDetails.Rows(0).Item(0)
                End If


                Dim Factor As Decimal = 1
                ' Any Duration containing "Half" counts each day as half a day, both here and in
                ' GetLeaveCount.
                If objLeave.Duration.Contains("Half") Then
                    Factor = 0.5
                End If

                ' The leave year containing FromDate is found from FromDate's year and the
                ' settings. With month 04 and day 01, a FromDate of 2024-02-10 first gives
                ' 2024-04-01; that is after FromDate, so the start moves back to 2023-04-01.
                Dim LeaveYearStartDate As Date = CType(CurrentLeaveFromDate.Year & "-" & AttendanceMonth & "-" & AttendanceDay, Date)
                Dim DaysPart1 As Decimal = 0


                If CurrentLeaveFromDate < LeaveYearStartDate Then
                    LeaveYearStartDate = LeaveYearStartDate.AddYears(-1)
                End If

                ' If the leave runs into the next leave year, part 1 counts days from FromDate up
                ' to that year's start, excluding the start. Otherwise it counts the whole
                ' inclusive range. For example, with start 2023-04-01 and a leave from 2024-03-30
                ' to 2024-04-02, part 1 is 2 days and part 2 is 2 days, 4 in total.
                If LeaveYearStartDate.AddYears(1) <= CurrentLeaveToDate Then
                    DaysPart1 = (LeaveYearStartDate.AddYears(1) - CurrentLeaveFromDate).Days * Factor
                Else
                    DaysPart1 = ((CurrentLeaveToDate - CurrentLeaveFromDate).Days + 1) * Factor
                End If

                Dim LeaveYearStartDate2 As Date = LeaveYearStartDate.AddYears(1)
                Dim DaysPart2 As Decimal = 0

                If LeaveYearStartDate2 <= CurrentLeaveToDate Then
                    DaysPart2 = ((CurrentLeaveToDate - LeaveYearStartDate2).TotalDays + 1) * Factor
                End If


                Dim dtCheck1 As New DataTable
                Dim dtCheck2 As New DataTable

                ' The other approved leaves of the same employee and type are those whose FromDate
                ' or ToDate falls in this leave year. The year bounds are inserted as yyyy-MM-dd
                ' text built from computed dates, not from input.
                If DaysPart1 > 0 Then


                    strQuery = "select * from Leaves where Id <> ? and Status ='Approved' and EmployeeId=? and LeaveTypeId =? and ((FromDate between '" & LeaveYearStartDate.ToString("yyyy-MM-dd") & "' and '" & LeaveYearStartDate.AddYears(1).AddDays(-1).ToString("yyyy-MM-dd") & "') or ( ToDate between '" & LeaveYearStartDate.ToString("yyyy-MM-dd") & "' and '" & LeaveYearStartDate.AddYears(1).AddDays(-1).ToString("yyyy-MM-dd") & "' ))"
                    MyCom = New OleDbCommand(strQuery)
                    AddParam(MyCom, objLeave.Id)
                    AddParam(MyCom, objLeave.EmployeeId)
                    AddParam(MyCom, objLeave.LeaveTypeId)
                    DBCon.MyTableFill(MyCom, dtCheck1)

                    Dim MyAllowedLimit1 As Decimal = 0
                    Dim dtEmployeeLeaveLimits1 As New DataTable
                    ' Limits are keyed by the calendar year in which the leave year starts. With
                    ' no limit row the limit stays 0, so any approved day fails. For example, a
                    ' limit of 10 with 8 days taken and a part of 3 gives 10 < 11 and returns the
                    ' exceeded message.
                    strQuery = "select AllowedLimit from EmployeeLeaveLimits where  EmployeeId=? and LeaveTypeId =? and  Year= '" & LeaveYearStartDate.Year & "'"
                    MyCom = New OleDbCommand(strQuery)
                    AddParam(MyCom, objLeave.EmployeeId)
                    AddParam(MyCom, objLeave.LeaveTypeId)
                    DBCon.MyTableFill(MyCom, dtEmployeeLeaveLimits1)

                    If dtEmployeeLeaveLimits1.Rows.Count > 0 Then
                        MyAllowedLimit1 = dtEmployeeLeaveLimits1.Rows(0).Item(0)
                    End If

                    ' GetLeaveCount clips each existing leave to this leave year, so leaves that
                    ' cross a year boundary count only their days inside it.
                    Dim MyTotalLeaves1 As Decimal = GetLeaveCount(dtCheck1, LeaveYearStartDate)

                    If MyAllowedLimit1 < MyTotalLeaves1 + DaysPart1 Then
                        DBCon.UnloadDB()
                        Return "Allowed Limit (" & MyAllowedLimit1 & " Days > " & MyTotalLeaves1 + DaysPart1 & " Days) Exceeded for Year " & LeaveYearStartDate.Year
                    End If

                End If

                ' Applies the same limit check to the following leave year, for the days the leave
                ' carries into it.
                If DaysPart2 > 0 Then

                    strQuery = "select * from Leaves where  Id <> ? and Status ='Approved' and EmployeeId=? and LeaveTypeId =? and ((FromDate between '" & LeaveYearStartDate2.ToString("yyyy-MM-dd") & "' and '" & LeaveYearStartDate2.AddYears(1).AddDays(-1).ToString("yyyy-MM-dd") & "') or ( ToDate between '" & LeaveYearStartDate2.ToString("yyyy-MM-dd") & "' and '" & LeaveYearStartDate2.AddYears(1).AddDays(-1).ToString("yyyy-MM-dd") & "' ))"
                    MyCom = New OleDbCommand(strQuery)
                    AddParam(MyCom, objLeave.Id)
                    AddParam(MyCom, objLeave.EmployeeId)
                    AddParam(MyCom, objLeave.LeaveTypeId)
                    DBCon.MyTableFill(MyCom, dtCheck2)

                    Dim MyAllowedLimit2 As Decimal = 0
                    Dim dtEmployeeLeaveLimits2 As New DataTable
                    strQuery = "select AllowedLimit from EmployeeLeaveLimits where  EmployeeId=? and LeaveTypeId =? and  Year= '" & LeaveYearStartDate2.Year & "'"
                    MyCom = New OleDbCommand(strQuery)
                    AddParam(MyCom, objLeave.EmployeeId)
                    AddParam(MyCom, objLeave.LeaveTypeId)
                    DBCon.MyTableFill(MyCom, dtEmployeeLeaveLimits2)


                    If dtEmployeeLeaveLimits2.Rows.Count > 0 Then
                        MyAllowedLimit2 = dtEmployeeLeaveLimits2.Rows(0).Item(0)
                    End If


                    Dim MyTotalLeaves2 As Decimal = GetLeaveCount(dtCheck2, LeaveYearStartDate2)


                    If MyAllowedLimit2 < MyTotalLeaves2 + DaysPart2 Then
                        DBCon.UnloadDB()
                        Return "Allowed Limit (" & MyAllowedLimit2 & " Days > " & MyTotalLeaves2 + DaysPart2 & " Days) Exceeded for Year " & LeaveYearStartDate2.Year
                    End If

                End If

            End If

        Catch ex As Exception
            ' Database errors come back as the validation message, so callers show them the same
            ' way as rule failures.
            Return ex.Message
        Finally
            DBCon.UnloadDB()
        End Try

        If dtCheck.Rows.Count > 0 Then
            Return "Leave record already exists between dates."
        End If

        ' AppliedDate is reset to today on every successful validation, including updates, but the
        ' UPDATE in UpdateLeaveById does not write this column.
        objLeave.AppliedDate = Now.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)

        Return ""

    End Function

    ''' <summary>
    ''' Sums the inclusive day counts of every row after clipping each row to the year from
    ''' CheckYear to one day before its anniversary; Half durations count 0.5 per day. For example,
    ''' with CheckYear 2024-04-01, a full-day leave from 2024-03-28 to 2024-04-03 counts 3. The
    ''' callers here pass rows selected for overlap with that year.
    ''' </summary>
    Public Shared Function GetLeaveCount(ByVal dtCheck As DataTable, ByVal CheckYear As Date) As Decimal

        Dim i As Integer = 0
        Dim LeaveCount As Decimal = 0


        While i < dtCheck.Rows.Count

            Dim FromDate As Date = CDate(dtCheck.Rows(i).Item("FromDate"))
            Dim ToDate As Date = CDate(dtCheck.Rows(i).Item("ToDate"))

            Dim Factor As Decimal = 1
            If dtCheck.Rows(i).Item("Duration").ToString.Contains("Half") Then
                Factor = 0.5
            End If

            If FromDate < CheckYear Then
                FromDate = CheckYear
            End If

            If ToDate > CheckYear.AddYears(1).AddDays(-1) Then
                ToDate = CheckYear.AddYears(1).AddDays(-1)
            End If

            LeaveCount += ((ToDate - FromDate).Days + 1) * Factor

            i += 1

        End While

        Return LeaveCount

    End Function

    ''' <summary>
    ''' Deletes by Id alone. On failure it assigns a new ErrorObj rather than writing into the one
    ''' passed in, so a caller may pass Nothing.
    ''' </summary>
    Public Shared Sub DeleteLeave(ByVal LeaveId As String, ByRef objError As Data.Common.ErrorObj)
        Dim DBCon As New DBConnect

        Try
            Dim MyCom As New OleDbCommand

            MyCom.CommandText = "Delete from Leaves where Id= ?"
            AddParam(MyCom, LeaveId)
            DBCon.MyExecuteNonQuery(MyCom)

        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            DBCon.UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Adds five named tables to the caller's DataSet before the Try block. Passing a DataSet that
    ''' already holds any of these names makes DataSet.Tables.Add throw, and that exception is not
    ''' caught here. On success, dtLeaveSummary has columns but no rows, ready for
    ''' CalculateLeaveSummary.
    ''' </summary>
    Public Shared Function GetLeaveSummaryDataSet(ByRef objCompany As Master.Company, ByRef objGlobalDataSet As DataSet, ByVal LocationId As String, ByVal EmployeeCode As String, ByVal FromYear As String, ByRef objError As Data.Common.ErrorObj, Optional ByVal AscDesc As String = " asc")

        Dim dtCompanySettings As DataTable = New DataTable

        objGlobalDataSet.Tables.Add("dtLeaves")
        objGlobalDataSet.Tables.Add("dtLeavesTypes")
        objGlobalDataSet.Tables.Add("dtEmployees")
        objGlobalDataSet.Tables.Add("dtEmployeeLeaveLimits")
        objGlobalDataSet.Tables.Add("dtLeaveSummary")

        Dim EmployeeId As String = ""
        Dim DBCon As New DBConnect
        Try

            Dim MyCom As New OleDbCommand

            ' Only employees with WorkStatus 'w' are listed, optionally narrowed to one code or
            ' location.
            MyCom.CommandText = "SELECT * from Employees where WorkStatus='w' "
            If EmployeeCode <> "" Then
                MyCom.CommandText += " and EmployeeCode=?"
                AddParam(MyCom, EmployeeCode)
            End If

            If LocationId <> "" Then
                MyCom.CommandText += " and AttendanceLocationId =?"
                AddParam(MyCom, LocationId)
            End If

            ' SortDirection reduces AscDesc to " asc" or " desc" before it is placed into the SQL
            ' text.
            MyCom.CommandText += " order by StringCode" & SortDirection(AscDesc) & " ,NumericCode " & SortDirection(AscDesc)

            DBCon.MyTableFill(MyCom, objGlobalDataSet.Tables("dtEmployees"))

            ' The leaves and limits queries below are narrowed to one employee only when exactly
            ' one employee matched. Otherwise they cover everyone in the location filter.
            If objGlobalDataSet.Tables("dtEmployees").Rows.Count = 1 Then
                EmployeeId = objGlobalDataSet.Tables("dtEmployees").Rows(0).Item("EmployeeId")
            End If


            ' The same command object is reused, so its earlier parameters are cleared before each
            ' new query that must start without them.
            MyCom.Parameters.Clear()
            MyCom.CommandText = "SELECT * from MasterSettings"
            DBCon.MyTableFill(MyCom, dtCompanySettings)

            Dim CompName As String = ""
            Dim CompLogo As String = ""
            Dim AttendanceDay As String = "01"
            Dim AttendanceMonth As String = "01"

            Dim drCompany As DataView

            ' Each setting is picked by Name through a DataView filter. A missing setting keeps
            ' its default.
            drCompany = New DataView(dtCompanySettings, "Name ='AttendanceDay'", "", DataViewRowState.CurrentRows)
            If drCompany.Count > 0 Then
                AttendanceDay = drCompany(0).Item("Value")
            End If

            drCompany = New DataView(dtCompanySettings, "Name ='AttendanceMonth'", "", DataViewRowState.CurrentRows)
            If drCompany.Count > 0 Then
                AttendanceMonth = drCompany(0).Item("Value")
            End If

            drCompany = New DataView(dtCompanySettings, "Name ='Logo'", "", DataViewRowState.CurrentRows)
            If drCompany.Count > 0 Then
                CompLogo = drCompany(0).Item("Value")
            End If

            drCompany = New DataView(dtCompanySettings, "Name ='Name'", "", DataViewRowState.CurrentRows)
            If drCompany.Count > 0 Then
                CompName = drCompany(0).Item("Value")
            End If

            If dtCompanySettings.Rows.Count > 0 Then
                objCompany.Logo = dtCompanySettings.Rows(0).Item("Value")
            Else
                objCompany.Logo = ""
            End If


            ' Logo set just above from the first settings row is overwritten on the next lines, so
            ' objCompany.Logo ends up holding the Logo setting or "".
            objCompany.AttendanceDay = AttendanceDay
            objCompany.AttendanceMonth = AttendanceMonth
            objCompany.Logo = CompLogo
            objCompany.Name = CompName

            ' The report window is one leave year. For example, FromYear 2024 with month 04 and
            ' day 01 gives 2024-04-01 to 2025-03-31.
            Dim StrFromDate = FromYear & "-" & objCompany.AttendanceMonth & "-" & objCompany.AttendanceDay
            Dim StrToDate = CType(StrFromDate, Date).AddYears(1).AddDays(-1).ToString("yyyy-MM-dd")

            ' Unlike the calendar-year lists, this query also catches approved leaves that enclose
            ' the whole window, through the third condition.
            MyCom.CommandText = "SELECT Leaves.* from Leaves inner join Employees as e on Leaves.EmployeeId=e.EmployeeId  inner join LeaveTypes as l on Leaves.LeaveTypeId=l.Id   where Status='Approved' and ((FromDate between ? and ?) or (ToDate between ? and ?) or (FromDate < ? and ToDate >?) ) "
            AddParam(MyCom, StrFromDate)
            AddParam(MyCom, StrToDate)
            AddParam(MyCom, StrFromDate)
            AddParam(MyCom, StrToDate)
            AddParam(MyCom, StrFromDate)
            AddParam(MyCom, StrToDate)

            If LocationId <> "" Then
                MyCom.CommandText += " and e.AttendanceLocationId=? "
                AddParam(MyCom, LocationId)
            End If

            If EmployeeId <> "" Then
                MyCom.CommandText += " and  Leaves.EmployeeId =? "
                AddParam(MyCom, EmployeeId)
            End If

            DBCon.MyTableFill(MyCom, objGlobalDataSet.Tables("dtLeaves"))

            MyCom.Parameters.Clear()
            MyCom.CommandText = "SELECT * from LeaveTypes"
            DBCon.MyTableFill(MyCom, objGlobalDataSet.Tables("dtLeavesTypes"))

            MyCom.CommandText = "SELECT EmployeeLeaveLimits.* from EmployeeLeaveLimits inner join Employees as e on EmployeeLeaveLimits.EmployeeId=e.EmployeeId   where Year=? "
            ' Limits use FromYear, the same key that ValidateLeave uses: the calendar year in
            ' which the leave year starts.
            AddParam(MyCom, FromYear)

            If LocationId <> "" Then
                MyCom.CommandText += " and e.AttendanceLocationId=? "
                AddParam(MyCom, LocationId)
            End If

            If EmployeeId <> "" Then
                MyCom.CommandText += " and  EmployeeLeaveLimits.EmployeeId =? "
                AddParam(MyCom, EmployeeId)
            End If


            DBCon.MyTableFill(MyCom, objGlobalDataSet.Tables("dtEmployeeLeaveLimits"))

            ' Every summary column is String, so the decimal figures are stored as text.
            objGlobalDataSet.Tables("dtLeaveSummary").Columns.Add(New DataColumn("EmployeeId", GetType(String)))
            objGlobalDataSet.Tables("dtLeaveSummary").Columns.Add(New DataColumn("LeaveTypeCode", GetType(String)))
            objGlobalDataSet.Tables("dtLeaveSummary").Columns.Add(New DataColumn("LeavesTaken", GetType(String)))
            objGlobalDataSet.Tables("dtLeaveSummary").Columns.Add(New DataColumn("LeavesAlloted", GetType(String)))
            objGlobalDataSet.Tables("dtLeaveSummary").Columns.Add(New DataColumn("LeavesBalance", GetType(String)))

        Catch ex As Exception
            objError.Message = ex.Message
            Return False
        Finally
            DBCon.UnloadDB()
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' Builds one summary row per leave type for a single employee from tables that
    ''' GetLeaveSummaryDataSet has already filled. Taken days are clipped to the same leave year
    ''' used for the query window. A type with both allowed and taken equal to zero adds no row.
    ''' </summary>
    Public Shared Sub CalculateLeaveSummary(ByVal objCompany As Master.Company, ByRef dtLeaveSummary As DataTable, ByVal EmployeeId As String, ByVal objGlobalDataSet As DataSet, ByVal FromYear As String)

        Dim dtLeaves As DataTable = objGlobalDataSet.Tables("dtLeaves")
        Dim dtLeavesTypes As DataTable = objGlobalDataSet.Tables("dtLeavesTypes")
        Dim dtEmployeeLeaveLimits As DataTable = objGlobalDataSet.Tables("dtEmployeeLeaveLimits")

        Dim drView As DataView


        Dim i As Integer
        i = 0

        While i < dtLeavesTypes.Rows.Count

            Dim LeaveType As String = dtLeavesTypes.Rows(i).Item("Code")
            Dim LeaveTypeId As String = dtLeavesTypes.Rows(i).Item("Id")

            Dim AvailedLeaves As Decimal = 0
            Dim AllowedLeaves As Decimal = 0

            ' Apostrophes are doubled so that an id cannot break the DataView filter expression.
            ' If(EmployeeId, "") turns Nothing into an empty match.
            drView = New DataView(dtEmployeeLeaveLimits, "LeaveTypeId='" & LeaveTypeId.Replace("'", "''") & "' and EmployeeId='" & If(EmployeeId, "").Replace("'", "''") & "'", "", DataViewRowState.CurrentRows)
            If drView.Count > 0 Then
                AllowedLeaves = drView(0).Item("AllowedLimit")
            End If

            drView = New DataView(dtLeaves, "LeaveTypeId='" & LeaveTypeId.Replace("'", "''") & "' and EmployeeId='" & If(EmployeeId, "").Replace("'", "''") & "'", "", DataViewRowState.CurrentRows)
            If drView.Count > 0 Then
                ' The year start is built exactly as StrFromDate in GetLeaveSummaryDataSet, so
                ' clipping lines up with the rows that were loaded.
                AvailedLeaves = GetLeaveCount(drView.ToTable(), CType(FromYear & "-" & objCompany.AttendanceMonth & "-" & objCompany.AttendanceDay, Date))
            End If

            If (AllowedLeaves <> 0) Or (AvailedLeaves <> 0) Then

                Dim dr As DataRow
                dr = dtLeaveSummary.NewRow

                dr("EmployeeId") = EmployeeId
                dr("LeaveTypeCode") = LeaveType
                dr("LeavesTaken") = AvailedLeaves
                dr("LeavesAlloted") = AllowedLeaves
                ' The balance goes negative when more days were taken than allowed.
                dr("LeavesBalance") = AllowedLeaves - AvailedLeaves

                dtLeaveSummary.Rows.Add(dr)

            End If


            i += 1

        End While

    End Sub

    ''' <summary>
    ''' Returns leaves that overlap the FromDate to ToDate range in one location. Here Status "All"
    ''' removes the status filter, while "" filters for an empty status, unlike the other lists. As
    ''' in GetLeaveSummaryDataSet, dtLeaves is added outside the Try block.
    ''' </summary>
    Public Shared Function GetLeavesDataSet(ByRef objCompany As Master.Company, ByRef objGlobalDataSet As DataSet, ByVal LocationId As String, ByVal Status As String, ByVal EmployeeCode As String, ByVal FromDate As String, ByVal ToDate As String, ByRef objError As Data.Common.ErrorObj, Optional ByVal AscDesc As String = " asc")

        Dim dtCompanySettings As DataTable = New DataTable

        objGlobalDataSet.Tables.Add("dtLeaves")

        Dim DBCon As New DBConnect
        Try

            Dim MyCom As New OleDbCommand

            MyCom.CommandText = "SELECT * from MasterSettings"
            DBCon.MyTableFill(MyCom, dtCompanySettings)

            Dim CompName As String = ""
            Dim CompLogo As String = ""
            Dim AttendanceDay As String = "01"
            Dim AttendanceMonth As String = "01"

            Dim drCompany As DataView

            drCompany = New DataView(dtCompanySettings, "Name ='AttendanceDay'", "", DataViewRowState.CurrentRows)
            If drCompany.Count > 0 Then
                AttendanceDay = drCompany(0).Item("Value")
            End If

            drCompany = New DataView(dtCompanySettings, "Name ='AttendanceMonth'", "", DataViewRowState.CurrentRows)
            If drCompany.Count > 0 Then
                AttendanceMonth = drCompany(0).Item("Value")
            End If

            drCompany = New DataView(dtCompanySettings, "Name ='Logo'", "", DataViewRowState.CurrentRows)
            If drCompany.Count > 0 Then
                CompLogo = drCompany(0).Item("Value")
            End If

            drCompany = New DataView(dtCompanySettings, "Name ='Name'", "", DataViewRowState.CurrentRows)
            If drCompany.Count > 0 Then
                CompName = drCompany(0).Item("Value")
            End If

            If dtCompanySettings.Rows.Count > 0 Then
                objCompany.Logo = dtCompanySettings.Rows(0).Item("Value")
            Else
                objCompany.Logo = ""
            End If


            objCompany.AttendanceDay = AttendanceDay
            objCompany.AttendanceMonth = AttendanceMonth
            objCompany.Logo = CompLogo
            objCompany.Name = CompName

            MyCom.Parameters.Clear()
            MyCom.CommandText = "SELECT Leaves.*, l.Code as LeaveTypeCode, e.EmployeeCode,e.EmployeeName,e.Department,e.Designation from Leaves inner join Employees as e on Leaves.EmployeeId=e.EmployeeId  inner join LeaveTypes as l on Leaves.LeaveTypeId=l.Id   where ((FromDate between ? and ?) or (ToDate between ? and ?) or (FromDate < ? and ToDate >?) ) and e.AttendanceLocationId=? "
            AddParam(MyCom, FromDate)
            AddParam(MyCom, ToDate)
            AddParam(MyCom, FromDate)
            AddParam(MyCom, ToDate)
            AddParam(MyCom, FromDate)
            AddParam(MyCom, ToDate)
            AddParam(MyCom, LocationId)

            If EmployeeCode <> "" Then
                MyCom.CommandText += " and  e.EmployeeCode =? "
                AddParam(MyCom, EmployeeCode)
            End If

            If Status <> "All" Then
                MyCom.CommandText += " and  Leaves.Status =? "
                AddParam(MyCom, Status)
            End If

            ' Rows are ordered by FromDate first; the sort direction applies only to the employee
            ' code parts.
            MyCom.CommandText += " order by FromDate, e.StringCode" & SortDirection(AscDesc) & " ,e.NumericCode " & SortDirection(AscDesc)
            DBCon.MyTableFill(MyCom, objGlobalDataSet.Tables("dtLeaves"))

        Catch ex As Exception
            objError.Message = ex.Message
            Return False
        Finally
            DBCon.UnloadDB()
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' Every value is passed as a string, with Nothing sent as "", so the database converts dates
    ''' and numbers from text. The "?" name does not matter because OleDb binds by position.
    ''' </summary>
    Private Shared Sub AddParam(ByVal MyCom As OleDbCommand, ByVal Value As Object)
        MyCom.Parameters.AddWithValue("?", If(Value Is Nothing, "", Value.ToString()))
    End Sub

    Private Shared Function SortDirection(ByVal AscDesc As String) As String
        ' Only "desc", trimmed and in any case, gives a descending sort. Any other text, including
        ' Nothing, gives " asc", so free text from callers never reaches the SQL.
        If AscDesc IsNot Nothing AndAlso AscDesc.Trim().Equals("desc", StringComparison.OrdinalIgnoreCase) Then
            Return " desc"
        End If
        Return " asc"
    End Function

End Class
End Namespace
