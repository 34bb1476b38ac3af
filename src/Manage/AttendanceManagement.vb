' Builds daily attendance records from employee, shift, holiday, leave, out-duty, comp-off, punch
' and approval data held in a database. A loader fills named tables of a caller's DataSet once for
' a date range and adds an empty dtAttendance table with the result columns. GetAttendanceDataSet
' is the loader for the full daily view, and GetPeriodAttendanceDataSet is the loader for the
' three-period view. A calculator is then called with one result row and one day.
' CalculateAttendance or CalculatePeriodwiseAttendance reads the loaded tables in memory with
' DataTable.Select and writes that row without touching the database. The loaders must run first,
' because the calculators look tables up by the names the loaders create, and GetAttendanceDataSet
' also fills the Company settings that CalculateAttendance falls back on. UpdateAttendanceRegister
' stores an approved duration and overtime for one day; the next load reads it back, and it then
' replaces the punch-derived duration.
Imports eBioServerLibrary.Data.Master
Imports eBioServerLibrary.Data.Common

Namespace Manage
''' <summary>
''' Every member is Shared, so callers use it without an instance. The two loaders and
''' UpdateAttendanceRegister each create and unload their own DBConnect, while the calculators work
''' only on tables passed in.
''' </summary>
Public Class AttendanceManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Loads everything CalculateAttendance needs for one date range into objGlobalDataSet and
    ''' copies the master settings into objCompany. FromDate and ToDate must be text that CDate can
    ''' read, since some queries bind them as parameters and others format them into the SQL text. A
    ''' failure inside the Try sets objError.Message, so objError must already be an object.
    ''' </summary>
    Public Shared Function GetAttendanceDataSet(ByRef objCompany As Company, ByRef objGlobalDataSet As DataSet, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByVal EmployeeCode As String, ByVal FromDate As String, ByVal ToDate As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
        Dim DTSettings As New DataTable
        ' Tables.Add throws if a table of that name already exists, and these calls run before the
        ' Try, so the DataSet passed in must hold none of these ten names; such an error reaches
        ' the caller rather than objError.
        objGlobalDataSet.Tables.Add("dtAttendance")
        objGlobalDataSet.Tables.Add("dtHolidays")
        objGlobalDataSet.Tables.Add("dtShiftSchedule")
        objGlobalDataSet.Tables.Add("dtShiftTypes")
        objGlobalDataSet.Tables.Add("dtLeaves")
        objGlobalDataSet.Tables.Add("dtOutDuties")
        objGlobalDataSet.Tables.Add("dtCompOffs")
        objGlobalDataSet.Tables.Add("dtPunches")
        objGlobalDataSet.Tables.Add("dtAttendanceRegister")
        objGlobalDataSet.Tables.Add("dtEmployees")
        Dim EmployeeId As String = ""
        Dim DBCon As New DBConnect
        ' Any value other than desc, in any case and with any spaces around it, becomes asc, so
        ' only one of two fixed strings is ever joined into the ORDER BY text.
        If LCase(Trim(AscDesc)) = "desc" Then
            AscDesc = " desc"
        Else
            AscDesc = " asc"
        End If
        Try
            ' Aliasing Locations.Code as AttendanceLocation puts each employee's location code
            ' beside its id; CalculateAttendance writes that code to the Location column.
            Dim EmployeeFields As String = "Employees.EmployeeId,Employees.EmployeeName,Employees.EmployeeCode,Employees.StringCode,Employees.NumericCode,Employees.EmployeeRFIDNumber,Employees.EmployeeDevicePassword,Employees.Location,Employees.VerificationType,Employees.Role,Employees.Department,Employees.LastPunch,Employees.LastPunchDeviceId,Employees.LastPunchDirection,Employees.ExpiryFrom,Employees.ExpiryTo,Employees.GroupId,Employees.Designation,Employees.DefaultShiftCode,Employees.ReportingTo,Employees.WeeklyOff1,Employees.WeeklyOff2,Employees.WeeklyOffDays,Employees.AllPunchConsideration,Employees.WorkStatus,Employees.Password,Employees.OverTimeApplicable,Employees.AttendanceLocationId, Locations.Code as AttendanceLocation "
            Dim cmd As New OleDb.OleDbCommand
            ' Only employees whose WorkStatus is 'w' are read, and the inner join drops any
            ' employee whose AttendanceLocationId has no Locations row.
            cmd.CommandText = "SELECT " & EmployeeFields & " from Employees inner join Locations on Employees.AttendanceLocationId=Locations.Id where WorkStatus='w' "
            If EmployeeCode <> "" Then
                ' OleDb binds '?' markers by position, not by name, so every AddTextParameter call
                ' in this method must come in the same order as the markers it appends; moving a
                ' clause without its parameter shifts every later value.
                cmd.CommandText = cmd.CommandText & " and EmployeeCode=?"
                AddTextParameter(cmd, EmployeeCode)
            End If
            ' A LocationId of "0" means no single location. A non-empty UserLocation limits the
            ' result to the user's locations either way; "0" with an empty UserLocation sets no
            ' location limit at all.
            If LocationId <> "0" Then
                cmd.CommandText = cmd.CommandText & " and AttendanceLocationId =?"
                AddTextParameter(cmd, LocationId)
            End If
            If UserLocation <> "" Then
                cmd.CommandText = cmd.CommandText & " and  AttendanceLocationId in (select LocationId from UserLocations where UserId=? ) "
                AddTextParameter(cmd, UserId)
            End If
            ' Both sort keys, StringCode then NumericCode, take the same direction, and this order
            ' is the row order of dtEmployees.
            cmd.CommandText = cmd.CommandText & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc

            DBCon.MyTableFill(cmd, objGlobalDataSet.Tables("dtEmployees"))
            ' EmployeeId and EmployeeCode are taken from the row only when exactly one employee
            ' matches. With zero or several matches, EmployeeId stays empty and the later queries
            ' are narrowed by location alone. A single match can also come from a location holding
            ' one working employee when no code was given.
            If objGlobalDataSet.Tables("dtEmployees").Rows.Count = 1 Then
                EmployeeId = objGlobalDataSet.Tables("dtEmployees").Rows(0)("EmployeeId")
                EmployeeCode = objGlobalDataSet.Tables("dtEmployees").Rows(0)("EmployeeCode")
            End If

            ' The same command object is reused for every query, so its parameters are cleared
            ' before each new one; leftover values would bind to the new markers.
            cmd.Parameters.Clear()
            cmd.CommandText = "SELECT * from MasterSettings"
            ' MasterSettings is read whole into the local DTSettings, which serves only to look up
            ' named values further down.
            DBCon.MyTableFill(cmd, DTSettings)

            cmd.Parameters.Clear()
            ' Holidays are read for the requested dates. Rows with LocationId '0' pass both
            ' location filters, so they apply to every location.
            cmd.CommandText = "SELECT * from Holidays where Date between ? and ? "
            AddTextParameter(cmd, FromDate)
            AddTextParameter(cmd, ToDate)
            If LocationId <> "0" Then
                cmd.CommandText = cmd.CommandText & " and (LocationId='0' or LocationId=?)"
                AddTextParameter(cmd, LocationId)
            End If
            If UserLocation <> "" Then
                cmd.CommandText = cmd.CommandText & " and ( LocationId='0' or LocationId in (select LocationId from UserLocations where UserId=? ) )"
                AddTextParameter(cmd, UserId)
            End If
            DBCon.MyTableFill(cmd, objGlobalDataSet.Tables("dtHolidays"))

            cmd.Parameters.Clear()
            ' A ShiftSchedule row is keyed by the first day of a month and holds a Day column per
            ' day, which CalculateAttendance reads by day number. Only the rows for FromDate's
            ' month and ToDate's month are read, so a range from the 20th of one month to the 5th
            ' of the next needs those two month rows. The two month dates are formatted into the
            ' SQL text rather than bound.
            cmd.CommandText = "SELECT * from ShiftSchedule inner join Employees on ShiftSchedule.EmployeeId=Employees.EmployeeId where  (Date = '" & CDate(FromDate).ToString("yyyy-MM") & "-01' or Date ='" & CDate(ToDate).ToString("yyyy-MM") & "-01')"
            If LocationId <> "0" Then
                cmd.CommandText = cmd.CommandText & " and Employees.AttendanceLocationId=? "
                AddTextParameter(cmd, LocationId)
            End If
            If UserLocation <> "" Then
                cmd.CommandText = cmd.CommandText & " and  AttendanceLocationId in (select LocationId from UserLocations where UserId=? ) "
                AddTextParameter(cmd, UserId)
            End If
            ' EmployeeId is set only by the single-employee case above, so this filter and the
            ' matching ones in the queries below apply only then.
            If EmployeeId <> "" Then
                cmd.CommandText = cmd.CommandText & " and  ShiftSchedule.EmployeeId =? "
                AddTextParameter(cmd, EmployeeId)
            End If
            DBCon.MyTableFill(cmd, objGlobalDataSet.Tables("dtShiftSchedule"))
            Try
                ' Setting a key on Date and EmployeeId throws if the filled rows hold a duplicate
                ' pair, a null, or no such column. The empty Catch then leaves the table unkeyed
                ' and the load goes on; the calculators search with Select either way.
                objGlobalDataSet.Tables("dtShiftSchedule").PrimaryKey = {objGlobalDataSet.Tables("dtShiftSchedule").Columns("Date"), objGlobalDataSet.Tables("dtShiftSchedule").Columns("EmployeeId")}
            Catch ex As Exception
            End Try

            cmd.Parameters.Clear()
            ' The where clause takes one of three shapes depending on LocationId and UserLocation,
            ' or is left out.
            cmd.CommandText = "SELECT * from ShiftTypes "
            If LocationId <> "0" Then
                cmd.CommandText = cmd.CommandText & " where LocationId='0' or LocationId=? "
                AddTextParameter(cmd, LocationId)
                If UserLocation <> "" Then
                    ' "and" binds first: shared types stay, the named location's only if it is the user's.
                    cmd.CommandText = cmd.CommandText & " and LocationId in (select LocationId from UserLocations where UserId=? ) "
                    AddTextParameter(cmd, UserId)
                End If
            Else
                If UserLocation <> "" Then
                    ' With no single location, shared types (LocationId '0') and those of the
                    ' user's locations are kept. With neither filter set, every shift type is
                    ' read.
                    cmd.CommandText = cmd.CommandText & " where  LocationId='0' or LocationId in (select LocationId from UserLocations where UserId=? ) "
                    AddTextParameter(cmd, UserId)
                End If
            End If
            ' Descending LocationId puts rows of a location whose id sorts above '0' ahead of the
            ' shared '0' rows. CalculateAttendance repeats this sort when it picks the first
            ' matching code.
            cmd.CommandText = cmd.CommandText & " order by LocationId desc"
            DBCon.MyTableFill(cmd, objGlobalDataSet.Tables("dtShiftTypes"))

            cmd.Parameters.Clear()
            ' Only approved leaves that overlap the range are read. The first pair of markers
            ' catches a leave that starts inside the range, the second a leave that ends inside
            ' it, and the third a leave that starts before it and ends after it. For example, a
            ' leave from three days before FromDate to three days after ToDate matches only the
            ' third test. The six parameters below alternate FromDate and ToDate to match the six
            ' markers.
            cmd.CommandText = "SELECT Leaves.*, l.Code as LeaveTypeCode from Leaves inner join Employees as e on Leaves.EmployeeId=e.EmployeeId  inner join LeaveTypes as l on Leaves.LeaveTypeId=l.Id   where Status='Approved' and ((FromDate between ? and ?) or (ToDate between ? and ?) or (FromDate < ? and ToDate >?) )"
            AddTextParameter(cmd, FromDate)
            AddTextParameter(cmd, ToDate)
            AddTextParameter(cmd, FromDate)
            AddTextParameter(cmd, ToDate)
            AddTextParameter(cmd, FromDate)
            AddTextParameter(cmd, ToDate)
            If LocationId <> "0" Then
                cmd.CommandText = cmd.CommandText & " and e.AttendanceLocationId=? "
                AddTextParameter(cmd, LocationId)
            End If
            If UserLocation <> "" Then
                cmd.CommandText = cmd.CommandText & " and  e.AttendanceLocationId in (select LocationId from UserLocations where UserId=? ) "
                AddTextParameter(cmd, UserId)
            End If
            If EmployeeId <> "" Then
                cmd.CommandText = cmd.CommandText & " and  Leaves.EmployeeId =? "
                AddTextParameter(cmd, EmployeeId)
            End If
            ' Each leave row carries LeaveTypeCode from the LeaveTypes join; CalculateAttendance
            ' appends it to the day's status text.
            DBCon.MyTableFill(cmd, objGlobalDataSet.Tables("dtLeaves"))

            cmd.Parameters.Clear()
            ' Only approved out-duties dated inside the range are read. CalculateAttendance adds
            ' their Duration, as minutes, to the punched time.
            cmd.CommandText = "SELECT OutDuties.* from OutDuties inner join Employees as e on OutDuties.EmployeeId=e.EmployeeId  where Status='Approved' and (Date between ? and ?) "
            AddTextParameter(cmd, FromDate)
            AddTextParameter(cmd, ToDate)
            If LocationId <> "0" Then
                cmd.CommandText = cmd.CommandText & " and e.AttendanceLocationId=? "
                AddTextParameter(cmd, LocationId)
            End If
            If UserLocation <> "" Then
                cmd.CommandText = cmd.CommandText & " and  e.AttendanceLocationId in (select LocationId from UserLocations where UserId=? ) "
                AddTextParameter(cmd, UserId)
            End If
            If EmployeeId <> "" Then
                cmd.CommandText = cmd.CommandText & " and  OutDuties.EmployeeId =? "
                AddTextParameter(cmd, EmployeeId)
            End If
            DBCon.MyTableFill(cmd, objGlobalDataSet.Tables("dtOutDuties"))

            cmd.Parameters.Clear()
            ' Approved comp-offs are read the same way. CalculateAttendance counts a Duration
            ' whose text contains Full as a whole day and any other value as half.
            cmd.CommandText = "SELECT CompOffs.* from CompOffs  inner join Employees as e on CompOffs.EmployeeId=e.EmployeeId where Status='Approved' and (Date between ? and ?) "
            AddTextParameter(cmd, FromDate)
            AddTextParameter(cmd, ToDate)
            If LocationId <> "0" Then
                cmd.CommandText = cmd.CommandText & "  and e.AttendanceLocationId=? "
                AddTextParameter(cmd, LocationId)
            End If
            If UserLocation <> "" Then
                cmd.CommandText = cmd.CommandText & " and  e.AttendanceLocationId in (select LocationId from UserLocations where UserId=? ) "
                AddTextParameter(cmd, UserId)
            End If
            If EmployeeId <> "" Then
                cmd.CommandText = cmd.CommandText & " and  CompOffs.EmployeeId =? "
                AddTextParameter(cmd, EmployeeId)
            End If
            DBCon.MyTableFill(cmd, objGlobalDataSet.Tables("dtCompOffs"))

            cmd.Parameters.Clear()
            ' Punches are read from one day before FromDate to two days after ToDate.
            ' CalculateAttendance looks from PunchBeginBefore minutes before a shift starts to
            ' PunchEndAfter minutes after it ends, and an overnight shift ends on the next day.
            ' With the default 09:30 to 18:30 shift and 480 minutes after, a day's window runs
            ' until 02:30 the next morning. The inner joins drop logs whose code, device or device
            ' location has no match, and only attendance devices count.
            cmd.CommandText = "SELECT DeviceLogs.LogDate, DeviceLogs.Direction, e.EmployeeId, d.DeviceName, d.DeviceDirection, Locations.Code as DeviceLocation from DeviceLogs inner join Employees as e on DeviceLogs.EmployeeCode=e.EmployeeCode inner join Devices as d on DeviceLogs.DeviceId=d.DeviceId inner join Locations on d.LocationId=Locations.Id   where (DeviceLogs.LogDate between '" & CDate(FromDate).AddDays(-1).ToString("yyyy-MM-dd") & "' and '" & CDate(ToDate).AddDays(2).ToString("yyyy-MM-dd") & "')  and d.IsAttendanceDevice='1'  "
            If LocationId <> "0" Then
                cmd.CommandText = cmd.CommandText & "  and e.AttendanceLocationId=? "
                AddTextParameter(cmd, LocationId)
            End If
            If UserLocation <> "" Then
                cmd.CommandText = cmd.CommandText & " and  e.AttendanceLocationId in (select LocationId from UserLocations where UserId=? ) "
                AddTextParameter(cmd, UserId)
            End If
            If EmployeeId <> "" Then
                ' DeviceLogs is joined by employee code, so the single-employee filter binds
                ' EmployeeCode rather than EmployeeId. That code was taken from the matched row
                ' above.
                cmd.CommandText = cmd.CommandText & " and  DeviceLogs.EmployeeCode =? "
                AddTextParameter(cmd, EmployeeCode)
            End If
            ' Ordering by LogDate makes the rows enter dtPunches in time order.
            cmd.CommandText = cmd.CommandText & "    order by DeviceLogs.LogDate "
            DBCon.MyTableFill(cmd, objGlobalDataSet.Tables("dtPunches"))
            Try
                ' A key on LogDate and EmployeeId cannot be set when one employee has two logs
                ' with the same timestamp, for example from two devices. The empty Catch then
                ' leaves dtPunches unkeyed.
                objGlobalDataSet.Tables("dtPunches").PrimaryKey = {objGlobalDataSet.Tables("dtPunches").Columns("LogDate"), objGlobalDataSet.Tables("dtPunches").Columns("EmployeeId")}
            Catch ex As Exception
            End Try

            cmd.Parameters.Clear()
            ' Approved duration and overtime saved by UpdateAttendanceRegister are read back for
            ' the range; CalculateAttendance uses them in place of the punch-derived values.
            cmd.CommandText = "SELECT AttendanceRegister.* from AttendanceRegister inner join Employees as e on AttendanceRegister.EmployeeId=e.EmployeeId  where (Date between ? and ?) "
            AddTextParameter(cmd, FromDate)
            AddTextParameter(cmd, ToDate)
            If LocationId <> "0" Then
                cmd.CommandText = cmd.CommandText & "  and e.AttendanceLocationId=? "
                AddTextParameter(cmd, LocationId)
            End If
            If UserLocation <> "" Then
                cmd.CommandText = cmd.CommandText & " and  e.AttendanceLocationId in (select LocationId from UserLocations where UserId=? ) "
                AddTextParameter(cmd, UserId)
            End If
            If EmployeeId <> "" Then
                cmd.CommandText = cmd.CommandText & " and  AttendanceRegister.EmployeeId =? "
                AddTextParameter(cmd, EmployeeId)
            End If
            DBCon.MyTableFill(cmd, objGlobalDataSet.Tables("dtAttendanceRegister"))
            Try
                objGlobalDataSet.Tables("dtAttendanceRegister").PrimaryKey = {objGlobalDataSet.Tables("dtAttendanceRegister").Columns("Date"), objGlobalDataSet.Tables("dtAttendanceRegister").Columns("EmployeeId")}
            Catch ex As Exception
            End Try


            'Attendancesettings
            Dim Name As String = ""
            Dim Logo As String = ""
            ' These are the defaults kept when MasterSettings has no row of that name.
            ' PunchBeginBefore and PunchEndAfter are minutes, since CalculateAttendance passes
            ' them to AddMinutes. FullDayDuration is compared with minutes of work, and
            ' DuplicatePunchSeconds is compared with seconds between punches.
            Dim WorkBeginTime As String = "09:30"
            Dim WorkEndTime As String = "18:30"
            Dim PunchBeginBefore As Integer = 120
            Dim PunchEndAfter As String = 480
            Dim FullDayDuration As String = 540
            Dim DuplicatePunchSeconds As Integer = 60
            Dim Dvtmp As DataView


            ' Each DataView filters the settings by Name, and when any row matches, the first
            ' match's Value replaces the default. A Value that cannot convert to the variable's
            ' type, such as text for DuplicatePunchSeconds, throws and ends in objError.
            Dvtmp = New DataView(DTSettings, "Name ='WorkBeginTime'", "", DataViewRowState.CurrentRows)
            If Dvtmp.Count > 0 Then
                WorkBeginTime = Dvtmp.Item(0).Item("Value")
            End If
            Dvtmp = New DataView(DTSettings, "Name ='WorkEndTime'", "", DataViewRowState.CurrentRows)
            If Dvtmp.Count > 0 Then
                WorkEndTime = Dvtmp.Item(0).Item("Value")
            End If
            Dvtmp = New DataView(DTSettings, "Name ='DuplicatePunchSeconds'", "", DataViewRowState.CurrentRows)
            If Dvtmp.Count > 0 Then
                DuplicatePunchSeconds = Dvtmp.Item(0).Item("Value")
            End If
            Dvtmp = New DataView(DTSettings, "Name ='PunchBeginBefore'", "", DataViewRowState.CurrentRows)
            If Dvtmp.Count > 0 Then
                PunchBeginBefore = Dvtmp.Item(0).Item("Value")
            End If
            Dvtmp = New DataView(DTSettings, "Name ='PunchEndAfter'", "", DataViewRowState.CurrentRows)
            If Dvtmp.Count > 0 Then
                PunchEndAfter = Dvtmp.Item(0).Item("Value")
            End If
            Dvtmp = New DataView(DTSettings, "Name ='FullDayDuration'", "", DataViewRowState.CurrentRows)
            If Dvtmp.Count > 0 Then
                FullDayDuration = Dvtmp.Item(0).Item("Value")
            End If
            Dvtmp = New DataView(DTSettings, "Name ='Logo'", "", DataViewRowState.CurrentRows)
            If Dvtmp.Count > 0 Then
                Logo = Dvtmp.Item(0).Item("Value")
            End If
            Dvtmp = New DataView(DTSettings, "Name ='Name'", "", DataViewRowState.CurrentRows)
            If Dvtmp.Count > 0 Then
                Name = Dvtmp.Item(0).Item("Value")
            End If
            If DTSettings.Rows.Count > 0 Then
                objCompany.Logo = DTSettings.Rows(0).Item("Value")
            Else
                objCompany.Logo = ""
            End If
            ' CalculateAttendance takes its fallback shift begin, end, margins and full-day
            ' length, and its duplicate-punch gap, from these Company fields.
            objCompany.WorkBeginTime = WorkBeginTime
            objCompany.WorkEndTime = WorkEndTime
            objCompany.PunchBeginBefore = PunchBeginBefore
            objCompany.PunchEndAfter = PunchEndAfter
            objCompany.FullDayDuration = FullDayDuration
            objCompany.DuplicatePunchSeconds = DuplicatePunchSeconds
            objCompany.Logo = Logo
            objCompany.Name = Name
            With objGlobalDataSet.Tables("dtAttendance")
                ' dtAttendance stays empty here and gets exactly the 29 columns that
                ' CalculateAttendance sets on each row it is given. Numbers written to the String
                ' columns are stored as text.
                .Columns.Add(New DataColumn("AttendanceDate", GetType(Date)))
                .Columns.Add(New DataColumn("EmployeeId", GetType(Integer)))
                .Columns.Add(New DataColumn("EmployeeCode", GetType(String)))
                .Columns.Add(New DataColumn("EmployeeName", GetType(String)))
                .Columns.Add(New DataColumn("Department", GetType(String)))
                .Columns.Add(New DataColumn("Designation", GetType(String)))
                .Columns.Add(New DataColumn("Location", GetType(String)))
                .Columns.Add(New DataColumn("Shift", GetType(String)))
                .Columns.Add(New DataColumn("ShiftCode", GetType(String)))
                .Columns.Add(New DataColumn("InTime", GetType(String)))
                .Columns.Add(New DataColumn("OutTime", GetType(String)))
                .Columns.Add(New DataColumn("Duration", GetType(String)))
                .Columns.Add(New DataColumn("OverTime", GetType(String)))
                .Columns.Add(New DataColumn("ApprovedDuration", GetType(String)))
                .Columns.Add(New DataColumn("ApprovedOverTime", GetType(String)))
                .Columns.Add(New DataColumn("Status", GetType(String)))
                .Columns.Add(New DataColumn("Punches", GetType(String)))
                .Columns.Add(New DataColumn("LateBy", GetType(String)))
                .Columns.Add(New DataColumn("EarlyBy", GetType(String)))
                .Columns.Add(New DataColumn("Present", GetType(String)))
                .Columns.Add(New DataColumn("Absent", GetType(String)))
                .Columns.Add(New DataColumn("WeeklyOff", GetType(String)))
                .Columns.Add(New DataColumn("Holiday", GetType(String)))
                .Columns.Add(New DataColumn("Leave", GetType(String)))
                .Columns.Add(New DataColumn("LeaveTypeCode", GetType(String)))
                .Columns.Add(New DataColumn("OutDuty", GetType(String)))
                .Columns.Add(New DataColumn("CompOff", GetType(String)))
                .Columns.Add(New DataColumn("WeeklyOffPresent", GetType(String)))
                .Columns.Add(New DataColumn("HolidayPresent", GetType(String)))
            End With
        Catch ex As Exception
            ' Only the message is kept; tables filled before the failure stay in objGlobalDataSet.
            objError.Message = ex.Message
            Return False
        Finally
            DBCon.UnloadDB()
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Loads the smaller set needed for the period view: the working employees of one location,
    ''' their punches, and an empty dtAttendance with an in, out, duration and status group for each
    ''' of three periods. Unlike GetAttendanceDataSet, the LocationId filter is always applied, so
    ''' '0' matches only employees whose AttendanceLocationId is '0'. No holiday, leave, schedule,
    ''' register or settings data is read. The same rules on table names and objError hold.
    ''' </summary>
    Public Shared Function GetPeriodAttendanceDataSet(ByRef objGlobalDataSet As DataSet, ByVal LocationId As String, ByVal EmployeeCode As String, ByVal FromDate As String, ByVal ToDate As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
        objGlobalDataSet.Tables.Add("dtAttendance")
        objGlobalDataSet.Tables.Add("dtPunches")
        objGlobalDataSet.Tables.Add("dtEmployees")
        Dim EmployeeId As String = ""
        Dim DBCon As New DBConnect
        If LCase(Trim(AscDesc)) = "desc" Then
            AscDesc = " desc"
        Else
            AscDesc = " asc"
        End If
        Try
            Dim cmd As New OleDb.OleDbCommand
            cmd.CommandText = "SELECT * from Employees where WorkStatus='w' "
            If EmployeeCode <> "" Then
                cmd.CommandText = cmd.CommandText & " and EmployeeCode=?"
                AddTextParameter(cmd, EmployeeCode)
            End If
            ' This clause and its parameter come after the optional code clause, so the markers
            ' and parameters stay in the same order.
            cmd.CommandText = cmd.CommandText & " and AttendanceLocationId =?"
            AddTextParameter(cmd, LocationId)
            cmd.CommandText = cmd.CommandText & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc

            DBCon.MyTableFill(cmd, objGlobalDataSet.Tables("dtEmployees"))
            ' As in GetAttendanceDataSet, a single match narrows the punch query to that
            ' employee's code.
            If objGlobalDataSet.Tables("dtEmployees").Rows.Count = 1 Then
                EmployeeId = objGlobalDataSet.Tables("dtEmployees").Rows(0)("EmployeeId")
                EmployeeCode = objGlobalDataSet.Tables("dtEmployees").Rows(0)("EmployeeCode")
            End If

            cmd.Parameters.Clear()
            ' This is the same widened window as in GetAttendanceDataSet, though
            ' CalculatePeriodwiseAttendance searches only between each period's own begin and end.
            cmd.CommandText = "SELECT DeviceLogs.LogDate, DeviceLogs.Direction, e.EmployeeId, d.DeviceName, d.DeviceDirection, Locations.Code as DeviceLocation from DeviceLogs inner join Employees as e on DeviceLogs.EmployeeCode=e.EmployeeCode inner join Devices as d on DeviceLogs.DeviceId=d.DeviceId  inner join Locations on d.LocationId=Locations.Id    where (DeviceLogs.LogDate between '" & CDate(FromDate).AddDays(-1).ToString("yyyy-MM-dd") & "' and '" & CDate(ToDate).AddDays(2).ToString("yyyy-MM-dd") & "')  and e.AttendanceLocationId=? and d.IsAttendanceDevice='1'"
            AddTextParameter(cmd, LocationId)
            If EmployeeId <> "" Then
                cmd.CommandText = cmd.CommandText & " and  DeviceLogs.EmployeeCode =? "
                AddTextParameter(cmd, EmployeeCode)
            End If
            cmd.CommandText = cmd.CommandText & "    order by DeviceLogs.LogDate "
            DBCon.MyTableFill(cmd, objGlobalDataSet.Tables("dtPunches"))
            Try
                objGlobalDataSet.Tables("dtPunches").PrimaryKey = {objGlobalDataSet.Tables("dtPunches").Columns("LogDate"), objGlobalDataSet.Tables("dtPunches").Columns("EmployeeId")}
            Catch ex As Exception
            End Try

            ' P1 to P3 form one group per period. CalculatePeriodwiseAttendance writes the
            ' duration and status of all three, but the in and out times only of periods that
            ' found punches.
            With objGlobalDataSet.Tables("dtAttendance")
                .Columns.Add(New DataColumn("AttendanceDate", GetType(Date)))
                .Columns.Add(New DataColumn("EmployeeId", GetType(Integer)))
                .Columns.Add(New DataColumn("EmployeeCode", GetType(String)))
                .Columns.Add(New DataColumn("EmployeeName", GetType(String)))
                .Columns.Add(New DataColumn("Department", GetType(String)))
                .Columns.Add(New DataColumn("Designation", GetType(String)))
                .Columns.Add(New DataColumn("Location", GetType(String)))
                .Columns.Add(New DataColumn("P1InTime", GetType(String)))
                .Columns.Add(New DataColumn("P1OutTime", GetType(String)))
                .Columns.Add(New DataColumn("P1Duration", GetType(String)))
                .Columns.Add(New DataColumn("P1Status", GetType(String)))
                .Columns.Add(New DataColumn("P2InTime", GetType(String)))
                .Columns.Add(New DataColumn("P2OutTime", GetType(String)))
                .Columns.Add(New DataColumn("P2Duration", GetType(String)))
                .Columns.Add(New DataColumn("P2Status", GetType(String)))
                .Columns.Add(New DataColumn("P3InTime", GetType(String)))
                .Columns.Add(New DataColumn("P3OutTime", GetType(String)))
                .Columns.Add(New DataColumn("P3Duration", GetType(String)))
                .Columns.Add(New DataColumn("P3Status", GetType(String)))
            End With
        Catch ex As Exception
            objError.Message = ex.Message
            Return False
        Finally
            DBCon.UnloadDB()
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Computes one employee's attendance for day tmpDay from the tables GetAttendanceDataSet
    ''' loaded, and writes it into DRAttendance, which needs the dtAttendance columns. It first
    ''' settles holiday and weekly-off status, the day's shift and its times, and any leave,
    ''' out-duty and comp-off. It then pairs the punches in the shift's window into worked minutes,
    ''' rates them against the shift length, and builds the Status text. FromDate and Todate are not
    ''' read.
    ''' </summary>
    Public Shared Sub CalculateAttendance(ByRef DRAttendance As DataRow, ByVal tmpDay As DateTime, objCompany As Company, objEmployee As Employee, ByVal objGlobalDataSet As DataSet, ByVal FromDate As String, ByVal Todate As String)
        Dim DtShiftSchedule As DataTable = objGlobalDataSet.Tables("dtShiftSchedule")
        Dim DtHolidays As DataTable = objGlobalDataSet.Tables("dtHolidays")
        Dim DtShiftTypes As DataTable = objGlobalDataSet.Tables("dtShiftTypes")
        Dim DtLeaves As DataTable = objGlobalDataSet.Tables("dtLeaves")
        Dim DtOutDuties As DataTable = objGlobalDataSet.Tables("dtOutDuties")
        Dim DtCompOffs As DataTable = objGlobalDataSet.Tables("dtCompOffs")
        Dim DtPunches As DataTable = objGlobalDataSet.Tables("dtPunches")
        Dim DtAttendanceRegister As DataTable = objGlobalDataSet.Tables("dtAttendanceRegister")
        Dim Holiday As Boolean = False
        Dim WeeklyOff As Boolean = False
        ' WeekNumber tells which occurrence of its weekday tmpDay is within its month, '1' to '5';
        ' only the second weekly off uses it.
        Dim WeekNumber As String = CalculateWeekNumberForAtt(tmpDay)
        ' 2000-01-01 marks "not set" for this and for the punch times below; the later tests
        ' compare against it.
        Dim ShiftBeginDateTime As DateTime = CDate("2000-01-01")
        Dim ShiftEndDateTime As DateTime
        Dim ShiftDuration As Integer
        Dim LeaveDuration As Decimal = 0
        Dim LeaveTypeCode As String = ""
        Dim LateBy As Integer = 0
        Dim EarlyBy As Integer = 0
        Dim Status As Decimal = 0
        Dim OutDutyDuration As Integer = 0
        Dim OverTime As Integer = 0
        Dim CompOffDuration As Decimal = 0


        ' A holiday row matches on the date and on either the shared location '0' or the
        ' employee's own location; any match makes the day a holiday.
        Dim HolidayRow() As DataRow = DtHolidays.Select("[Date]=#" & tmpDay.ToString("yyyy-MM-dd") & "# and (LocationId='0' or LocationId='" & objEmployee.AttendanceLocationId & "')")
        If HolidayRow.Count > 0 Then
            Holiday = True
        End If
        ' CStr of a DayOfWeek gives its number, 0 for Sunday to 6 for Saturday, so WeeklyOff1 and
        ' WeeklyOff2 are compared as such digits. The first off day applies every week.
        If objEmployee.WeeklyOff1 = CStr(tmpDay.DayOfWeek) Then
            WeeklyOff = True
        End If
        ' The second off day applies only in the listed weeks. WeeklyOffDays is searched as text
        ' for WeekNumber, so a value such as '2,4' makes it an off day on the second and fourth
        ' such weekday of the month.
        If objEmployee.WeeklyOff2 = CStr(tmpDay.DayOfWeek) AndAlso objEmployee.WeeklyOffDays.Contains(WeekNumber) Then
            WeeklyOff = True
        End If

        'Name Of the Shift If the week off code is in the ShiftSchedule it consider as Weekly Off status 0
        Dim MonthName As String = ""
        ' The month is padded to two digits so that the filter date below has the same yyyy-MM-01
        ' form the loader queried.
        If tmpDay.Month < 10 Then
            MonthName = "0" & tmpDay.Month
        Else
            MonthName = tmpDay.Month
        End If
        ' The schedule row is the one dated the first of tmpDay's month for this employee. Its
        ' column named Day plus the day number, such as Day7 on the 7th, holds that day's shift
        ' code.
        Dim SSRows() As DataRow = DtShiftSchedule.Select("[Date]=#" & tmpDay.Year & "-" & MonthName & "-01# and EmployeeId='" & objEmployee.EmployeeId & "'")
        Dim Shift As String = ""
        If SSRows.Count > 0 Then
            Shift = SSRows(0)("Day" & tmpDay.Day)
        End If
        ' The replacement of objEmployee.DefaultShiftCode is made on the object passed in and is
        ' not undone at the end of the day's calculation.
        If Shift.ToLower = "wo" Then
            WeeklyOff = True
        ElseIf Shift <> "" Then
            'The Default Shift is the Shift shedule Shift
            objEmployee.DefaultShiftCode = Shift
        End If
        ' A weekly off outranks a holiday, so from here on at most one of the two flags is true;
        ' the status branches below rely on that.
        If WeeklyOff Then
            Holiday = False
        End If
        ' Leaves
        Dim LeaveRows() As DataRow = DtLeaves.Select("ToDate>=#" & tmpDay.ToString("yyyy-MM-dd") & "# and FromDate <=#" & tmpDay.ToString("yyyy-MM-dd") & "# and EmployeeId='" & objEmployee.EmployeeId & "'")
        If LeaveRows.Count > 0 Then
            If LeaveRows(0)("Duration").ToString.Contains("Full") Then
                LeaveDuration = 1.0
            Else
                LeaveDuration = 0.5
            End If
            LeaveTypeCode = LeaveRows(0)("LeaveTypeCode")
        End If
        'OutDuties
        Dim OutDutyRows() As DataRow = DtOutDuties.Select("[Date]=#" & tmpDay.ToString("yyyy-MM-dd") & "#  and EmployeeId='" & objEmployee.EmployeeId & "'")
        If OutDutyRows.Count > 0 Then
            ' Out-duty Duration is taken as whole minutes and added to the punched time further
            ' down.
            OutDutyDuration = OutDutyRows(0)("Duration")
        End If

        Dim CompOffRows() As DataRow = DtCompOffs.Select("[Date]=#" & tmpDay.ToString("yyyy-MM-dd") & "#  and EmployeeId='" & objEmployee.EmployeeId & "'")
        If CompOffRows.Count > 0 Then
            If CompOffRows(0)("Duration").ToString.Contains("Full") Then
                CompOffDuration = 1.0
            Else
                CompOffDuration = 0.5
            End If
        End If

        'ShiftTiming
        Dim bCheckPartialDay As Boolean = False
        Dim DRShiftCode As DataRow()
        Dim PunchBeginBefore As Integer
        Dim PunchEndAfter As Integer
        If objEmployee.DefaultShiftCode <> "" Then
            ' The filter accepts the shared location or the employee's own, and the 'LocationId
            ' desc' sort puts the location's own definition first. DRShiftCode(0) therefore
            ' prefers it over a shared type with the same code.
            DRShiftCode = DtShiftTypes.Select("Code='" & objEmployee.DefaultShiftCode & "'  and (LocationId='0' or LocationId='" & objEmployee.AttendanceLocationId & "')", "LocationId desc")
            If DRShiftCode.Count > 0 Then
                PunchBeginBefore = CInt(DRShiftCode(0)("PunchBeginBefore"))
                PunchEndAfter = CInt(DRShiftCode(0)("PunchEndAfter"))
                If DRShiftCode(0)("PartialDay").ToString <> "" Then
                    If CStr(tmpDay.DayOfWeek) = DRShiftCode(0)("PartialDay").ToString Then
                        bCheckPartialDay = True
                    End If
                End If
                If bCheckPartialDay Then
                    ' Each time is built by joining tmpDay's date with the stored time text and
                    ' parsing the result, so the shift is anchored on tmpDay.
                    ShiftBeginDateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & DRShiftCode(0)("PartialDayBeginTime").ToString)
                    ShiftEndDateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & DRShiftCode(0)("PartialDayEndTime").ToString)
                    ShiftDuration = CInt(DRShiftCode(0)("PartialDayDuration"))
                Else
                    ShiftBeginDateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & DRShiftCode(0)("BeginTime").ToString)
                    ShiftEndDateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & DRShiftCode(0)("EndTime").ToString)
                    ShiftDuration = CInt(DRShiftCode(0)("FullDayDuration"))
                End If
            End If
        End If
        'if no shift is defined
        If ShiftBeginDateTime = CDate("2000-01-01") Then
            ' The begin time still equals the marker when no shift code was set or no shift type
            ' matched. The company defaults from GetAttendanceDataSet then apply, and the code
            ' becomes CS.
            objEmployee.DefaultShiftCode = "CS"
            ShiftBeginDateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & objCompany.WorkBeginTime)
            ShiftEndDateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & objCompany.WorkEndTime)
            PunchBeginBefore = CInt(objCompany.PunchBeginBefore)
            PunchEndAfter = CInt(objCompany.PunchEndAfter)
            ShiftDuration = CInt(objCompany.FullDayDuration)
        End If
        ' An end before the begin means the shift crosses midnight, so the end moves to the next
        ' day. For example, 22:00 to 06:00 becomes a 480-minute span ending the following morning.
        If ShiftBeginDateTime > ShiftEndDateTime Then
            ShiftEndDateTime = ShiftEndDateTime.AddDays(1)
        End If



        ' -1 means "no approved value"; an approved 0 is still a real value.
        Dim ApprovedDuration As Integer = -1
        Dim ApprovedOverTime As Integer = -1
        Dim PunchDuration As Integer = 0
        Dim StatusText As String = ""
        Dim InTime As String = ""
        Dim OutTime As String = ""
        Dim PunchList As String = ""
        ' Register values count only when their text is not empty.
        Dim AttendanceRegisterRows() As DataRow = DtAttendanceRegister.Select("[Date]=#" & tmpDay.ToString("yyyy-MM-dd") & "#  and EmployeeId='" & objEmployee.EmployeeId & "'")
        If AttendanceRegisterRows.Count > 0 Then
            If AttendanceRegisterRows(0)("ApprovedDuration").ToString <> "" Then
                ApprovedDuration = AttendanceRegisterRows(0)("ApprovedDuration")
            End If
            If AttendanceRegisterRows(0)("ApprovedOverTime").ToString <> "" Then
                ApprovedOverTime = AttendanceRegisterRows(0)("ApprovedOverTime")
            End If
        End If
        ' A punch counts when it falls between PunchBeginBefore minutes before the shift begins
        ' and PunchEndAfter minutes after it ends, and the rows are sorted by time. With the
        ' defaults of 09:30 to 18:30, 120 and 480, the window is 07:30 to 02:30 the next day. Both
        ' bounds are cut to the minute in the filter text.
        Dim PunchesRows() As DataRow = DtPunches.Select("LogDate>=#" & ShiftBeginDateTime.AddMinutes(-1 * PunchBeginBefore).ToString("yyyy-MM-dd HH:mm") & "# and LogDate<=#" & ShiftEndDateTime.AddMinutes(PunchEndAfter).ToString("yyyy-MM-dd HH:mm") & "#  and EmployeeId='" & objEmployee.EmployeeId & "'", "LogDate")
        Dim i As Integer = 0

        Dim Direction As String
        ' Starting from OUT makes the first punch on an INOUT device an IN, and it means a first
        ' punch read as OUT never closes a pair.
        Dim LastPunchDirection As String = "OUT"
        Dim LastPunchDateTime As DateTime = CDate("2000-01-01")
        Dim ValidOrders As Boolean = False
        Dim FirstPunchDateTime As DateTime = CDate("2000-01-01")
        Dim LastPunchDateTimeConsidered As DateTime = CDate("2000-01-01")
        Dim DeviceDirection As String
        Do While i < PunchesRows.Count
            Dim PunchDateTime As DateTime = PunchesRows(i)("LogDate")
            Direction = PunchesRows(i)("Direction")
            DeviceDirection = PunchesRows(i)("DeviceDirection")
            ' DEVICE keeps the direction recorded in the log, INOUT alternates with the previous
            ' punch, and any other value is used as the device's fixed direction.
            If DeviceDirection = "DEVICE" Then
                'Direction
            ElseIf DeviceDirection = "INOUT" Then
                If LastPunchDirection = "IN" Then
                    Direction = "OUT"
                Else
                    Direction = "IN"
                End If
            Else
                Direction = DeviceDirection
            End If

            ' A punch within DuplicatePunchSeconds of the last counted punch is skipped for
            ' pairing and duration. It still sets LastPunchDirection below and still appears in
            ' PunchList. The first punch always passes, because the marker start lies far in the
            ' past.
            If (PunchDateTime - LastPunchDateTime).TotalSeconds > CDbl(objCompany.DuplicatePunchSeconds) Then

                ' Only an IN followed by an OUT adds time, namely the minutes between them, and
                ' FirstPunchDateTime becomes the IN of the first such pair. Example: 09:00 IN,
                ' 13:00 OUT, 14:00 IN and 18:00 OUT give 240 plus 240, so 480 minutes, with in
                ' 09:00 and out 18:00. The 13:00 to 14:00 gap is not counted.
                If (LastPunchDirection = "IN") And (Direction = "OUT") Then
                    PunchDuration = PunchDuration + (PunchDateTime - LastPunchDateTime).TotalMinutes
                    ValidOrders = True
                    If FirstPunchDateTime = CDate("2000-01-01") Then
                        FirstPunchDateTime = LastPunchDateTime
                    End If
                Else
                    ValidOrders = False

                End If
                LastPunchDateTime = PunchDateTime

            End If

            LastPunchDirection = Direction

            PunchList = PunchList & PunchDateTime.ToString("HH:mm") & Direction & ";"

            ' ValidOrders keeps its value through skipped duplicates, so the out time is the last
            ' punch seen while the latest counted punch closed a pair.
            If ValidOrders Then
                LastPunchDateTimeConsidered = PunchDateTime
            End If

            i = i + 1
        Loop
        ' Unless AllPunchConsideration is '1', the pairing result is replaced. In and out become
        ' the first and last punches in the window whatever their directions, and the duration is
        ' the span between them, so 09:00 to 18:00 gives 540. One punch gives 0 minutes; with
        ' none, both times stay at the marker and the duration is 0.
        If objEmployee.AllPunchConsideration <> "1" Then
            If PunchesRows.Count = 1 Then
                FirstPunchDateTime = PunchesRows(0)("LogDate")
                LastPunchDateTimeConsidered = PunchesRows(0)("LogDate")
            ElseIf PunchesRows.Count > 1 Then
                FirstPunchDateTime = PunchesRows(0)("LogDate")
                LastPunchDateTimeConsidered = PunchesRows(PunchesRows.Count - 1)("LogDate")
            End If
            PunchDuration = (LastPunchDateTimeConsidered - FirstPunchDateTime).TotalMinutes
        End If


        ' Out-duty minutes appear in the punch list as OD: followed by the number.
        If OutDutyDuration > 0 Then
            PunchList = PunchList & "OD:" & OutDutyDuration
        End If
        If FirstPunchDateTime <> CDate("2000-01-01") Then
            InTime = FirstPunchDateTime.ToString("HH:mm")
            ' Late and early minutes are measured only when a real in or out time exists. Arriving
            ' before the begin or leaving after the end leaves them at 0.
            If FirstPunchDateTime > ShiftBeginDateTime Then
                LateBy = (FirstPunchDateTime - ShiftBeginDateTime).TotalMinutes
            End If
        End If
        If LastPunchDateTimeConsidered <> CDate("2000-01-01") Then
            OutTime = LastPunchDateTimeConsidered.ToString("HH:mm")
            If LastPunchDateTimeConsidered < ShiftEndDateTime Then
                EarlyBy = (ShiftEndDateTime - LastPunchDateTimeConsidered).TotalMinutes
            End If
        End If
        ' Out-duty minutes add to the punched time, and an approved duration, when present,
        ' replaces the whole sum.
        PunchDuration = PunchDuration + OutDutyDuration
        If ApprovedDuration > -1 Then
            PunchDuration = ApprovedDuration
        End If
        ' Status rates the day: the full shift length or more is 1, at least half is 0.5, and less
        ' is 0. With a 540-minute shift, 480 minutes gives 0.5 and 250 gives 0. A shift duration
        ' of 0 gives 0 whatever was worked.
        Status = 1
        If PunchDuration < ShiftDuration Then
            Status = 0.5
        End If
        If PunchDuration < ShiftDuration / 2 Then
            Status = 0
        End If
        If ShiftDuration = 0 Then
            Status = 0
        End If

        ' With overtime applicable, minutes beyond the shift length move from duration to
        ' overtime, so 600 worked on a 540 shift leaves 540 with 60 overtime. Status is set before
        ' this step, so it still sees the full 600.
        If objEmployee.OverTimeApplicable = "1" Then
            OverTime = PunchDuration - ShiftDuration
            If OverTime < 0 Then
                OverTime = 0
            End If
            PunchDuration = PunchDuration - OverTime

        End If

        ' Every one of the row's columns is set on each call, so a reused row keeps nothing from
        ' an earlier day.
        DRAttendance("AttendanceDate") = tmpDay
        DRAttendance("EmployeeId") = objEmployee.EmployeeId
        DRAttendance("EmployeeCode") = objEmployee.EmployeeCode
        DRAttendance("EmployeeName") = objEmployee.EmployeeName
        DRAttendance("Location") = objEmployee.AttendanceLocation
        DRAttendance("Department") = objEmployee.Department
        DRAttendance("Designation") = objEmployee.Designation

        DRAttendance("Leave") = LeaveDuration
        DRAttendance("LeaveTypeCode") = LeaveTypeCode
        DRAttendance("OutDuty") = OutDutyDuration
        DRAttendance("Holiday") = "0"
        DRAttendance("WeeklyOff") = "0"

        DRAttendance("LateBy") = LateBy
        DRAttendance("EarlyBy") = EarlyBy
        DRAttendance("Present") = "0"
        DRAttendance("Absent") = "0"
        DRAttendance("CompOff") = "0"
        DRAttendance("WeeklyOffPresent") = "0"
        DRAttendance("HolidayPresent") = "0"

        ' Holiday and weekly-off days show a fixed name and code instead of the shift and its
        ' times.
        If Holiday Then
            DRAttendance("Shift") = "Holiday"
            DRAttendance("Holiday") = "1"
            DRAttendance("ShiftCode") = "H"
        ElseIf WeeklyOff Then
            DRAttendance("Shift") = "Weekly Off"
            DRAttendance("WeeklyOff") = "1"
            DRAttendance("ShiftCode") = "WO"
        Else

            ' Other days show the shift code with its begin and end times, for example CS
            ' (09:30-18:30) when the defaults apply.
            DRAttendance("Shift") = objEmployee.DefaultShiftCode & " (" & ShiftBeginDateTime.ToString("HH:mm") & "-" & ShiftEndDateTime.ToString("HH:mm") & ")"
            DRAttendance("ShiftCode") = objEmployee.DefaultShiftCode
        End If
        DRAttendance("InTime") = InTime
        DRAttendance("OutTime") = OutTime
        DRAttendance("Punches") = PunchList
        DRAttendance("Duration") = PunchDuration
        DRAttendance("OverTime") = OverTime
        If ApprovedDuration > -1 Then
            DRAttendance("ApprovedDuration") = ApprovedDuration
        Else
            DRAttendance("ApprovedDuration") = ""
        End If
        If ApprovedOverTime > -1 Then
            DRAttendance("ApprovedOverTime") = ApprovedOverTime
        Else
            DRAttendance("ApprovedOverTime") = ""
        End If


        ' The status text starts as P, 0.5P or A, and each section below rewrites it in turn, so
        ' their order decides the result.
        If Status = 1 Then
            DRAttendance("Present") = "1"

            StatusText = "P"
        ElseIf Status = 0.5 Then
            DRAttendance("Present") = "0.5"
            DRAttendance("Absent") = "0.5"

            StatusText = "0.5P"
        Else
            DRAttendance("Absent") = "1"
            StatusText = "A"
        End If

        ' On a holiday no one is absent: P becomes HP, 0.5P becomes 0.5HP and A becomes H, and any
        ' presence is also kept in HolidayPresent. With overtime applicable, the whole of the
        ' day's duration turns into overtime.
        If Holiday Then
            StatusText = StatusText.Replace("P", "HP")
            StatusText = StatusText.Replace("A", "H")
            DRAttendance("Absent") = "0"

            If Status > 0 Then
                DRAttendance("HolidayPresent") = Status
            End If

            If objEmployee.OverTimeApplicable = "1" Then
                DRAttendance("OverTime") = CInt(DRAttendance("OverTime")) + CInt(DRAttendance("Duration"))
                DRAttendance("Duration") = "0"
            End If


        End If

        ' A weekly off is handled the same way, with WOP and WO in the text and the presence kept
        ' in WeeklyOffPresent.
        If WeeklyOff Then
            StatusText = StatusText.Replace("P", "WOP")
            StatusText = StatusText.Replace("A", "WO")
            DRAttendance("Absent") = "0"
            If Status > 0 Then
                DRAttendance("WeeklyOffPresent") = Status
            End If
            If objEmployee.OverTimeApplicable = "1" Then
                DRAttendance("OverTime") = CInt(DRAttendance("OverTime")) + CInt(DRAttendance("Duration"))
                DRAttendance("Duration") = "0"
            End If
        End If

        'Leaves
        If LeaveDuration <> 0 Then
            ' A full leave removes the A and clears Absent. A half leave turns A into 0.5A, and
            ' the half absence is dropped if the person was at least half present. Example with
            ' leave code XL: absent plus a half leave gives 0.5A0.5XL, shown as ½A½XL. Half
            ' present plus a half leave gives 0.5P0.5XL, shown as ½P½XL.
            If LeaveDuration = 1.0 Then
                StatusText = StatusText.Replace("A", "")
                DRAttendance("Absent") = 0
            Else
                StatusText = StatusText.Replace("A", "0.5A")
                DRAttendance("Absent") = 0.5
                If Status > 0 Then
                    DRAttendance("Absent") = 0
                    StatusText = StatusText.Replace("0.5A", "")
                End If
            End If
            ' The code goes on after the absent marker is changed, so an A in it stays.
            StatusText = StatusText & LeaveDuration & LeaveTypeCode
        End If

        'CompOff
        If CompOffDuration <> 0 Then
            ' Unlike leave, the comp-off amount is appended before the A is rewritten. An absent
            ' day with a half comp-off goes from A0.5CO to 0.5A0.5CO, shown as ½A½CO. A full
            ' comp-off on an absent day leaves 1CO, shown as CO.
            DRAttendance("CompOff") = CompOffDuration
            StatusText = StatusText & CompOffDuration & "CO"
            If CompOffDuration = 1.0 Then
                StatusText = StatusText.Replace("A", "")
                DRAttendance("Absent") = 0
            Else
                StatusText = StatusText.Replace("A", "0.5A")
                DRAttendance("Absent") = 0.5
                If Status > 0 Then
                    DRAttendance("Absent") = 0
                    StatusText = StatusText.Replace("0.5A", "")
                End If
            End If
        End If

        ' Halves are shown as ½ and every 1 is removed, so a full leave or comp-off appears as its
        ' code alone.
        StatusText = StatusText.Replace("0.5", "½")
        StatusText = StatusText.Replace("1", "")
        DRAttendance("Status") = StatusText


    End Sub

    ''' <summary>
    ''' Rates up to three fixed periods of tmpDay from dtPunches alone, as loaded by
    ''' GetPeriodAttendanceDataSet, and writes them with the employee fields into DRAttendance. Each
    ''' enabled period takes its first and last punch between its begin and end, the minutes between
    ''' them, and a status against that period's duration. FromDate and Todate are not read.
    ''' </summary>
    Public Shared Sub CalculatePeriodwiseAttendance(ByRef DRAttendance As DataRow, ByVal tmpDay As DateTime, objPeriodSettings As PeriodSettings, objEmployee As Employee, ByVal objGlobalDataSet As DataSet, ByVal FromDate As String, ByVal Todate As String)
        Dim DtPunches As DataTable = objGlobalDataSet.Tables("dtPunches")
        ' The status and duration of every period start at '0', so a disabled period, or one
        ' without punches, reads 0 while its in and out columns are left untouched.
        DRAttendance("P1Status") = "0"
        DRAttendance("P2Status") = "0"
        DRAttendance("P3Status") = "0"
        DRAttendance("P1Duration") = "0"
        DRAttendance("P2Duration") = "0"
        DRAttendance("P3Duration") = "0"
        If objPeriodSettings.Period1Status = "1" Then
            Dim ShiftBeginDateTime As DateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & objPeriodSettings.Period1BeginTime)
            Dim ShiftEndDateTime As DateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & objPeriodSettings.Period1EndTime)
            ' An end earlier than the begin moves to the next day, as for an overnight shift.
            If ShiftEndDateTime < ShiftBeginDateTime Then
                ShiftEndDateTime = ShiftEndDateTime.AddDays(1)
            End If
            ' Unlike CalculateAttendance, this adds no margin around the period and does not pair
            ' directions; the bounds are cut to the minute.
            Dim PunchesRows() As DataRow = DtPunches.Select("LogDate>=#" & ShiftBeginDateTime.ToString("yyyy-MM-dd HH:mm") & "# and LogDate<=#" & ShiftEndDateTime.ToString("yyyy-MM-dd HH:mm") & "#  and EmployeeId='" & objEmployee.EmployeeId & "'")
            Dim FirstPunchDateTime As DateTime = CDate("2000-01-01")
            Dim LastPunchDateTimeConsidered As DateTime = CDate("2000-01-01")
            ' One punch gives the same in and out time and 0 minutes; several give the first and
            ' last rows returned.
            If PunchesRows.Count > 0 Then
                FirstPunchDateTime = PunchesRows(0)("LogDate")
                LastPunchDateTimeConsidered = FirstPunchDateTime
            End If
            If PunchesRows.Count > 1 Then
                LastPunchDateTimeConsidered = PunchesRows(PunchesRows.Count - 1)("LogDate")
            End If
            If Not (FirstPunchDateTime = CDate("2000-01-01")) Then
                DRAttendance("P1InTime") = FirstPunchDateTime.ToString("HH:mm")
                DRAttendance("P1OutTime") = LastPunchDateTimeConsidered.ToString("HH:mm")
                DRAttendance("P1Duration") = CInt((LastPunchDateTimeConsidered - FirstPunchDateTime).TotalMinutes)
                ' Reaching the period's duration rates 1, reaching half of it rates 0.5, and
                ' anything less leaves 0. With a 60-minute period, punches at 08:00 and 08:40 give
                ' 40 minutes and 0.5. The half is rounded by CInt, which rounds to even, so a
                ' 45-minute period has a half of 22.
                If CInt(DRAttendance("P1Duration")) >= CInt(objPeriodSettings.Period1Duration) Then
                    DRAttendance("P1Status") = "1"
                ElseIf CInt(DRAttendance("P1Duration")) >= CInt(objPeriodSettings.Period1Duration / 2) Then
                    DRAttendance("P1Status") = "0.5"
                End If
            End If
        End If
        ' Period 2 repeats the period 1 steps with its own settings and the P2 columns.
        If objPeriodSettings.Period2Status = "1" Then
            Dim ShiftBeginDateTime As DateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & objPeriodSettings.Period2BeginTime)
            Dim ShiftEndDateTime As DateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & objPeriodSettings.Period2EndTime)
            If ShiftEndDateTime < ShiftBeginDateTime Then
                ShiftEndDateTime = ShiftEndDateTime.AddDays(1)
            End If
            Dim PunchesRows() As DataRow = DtPunches.Select("LogDate>=#" & ShiftBeginDateTime.ToString("yyyy-MM-dd HH:mm") & "# and LogDate<=#" & ShiftEndDateTime.ToString("yyyy-MM-dd HH:mm") & "#  and EmployeeId='" & objEmployee.EmployeeId & "'")
            Dim FirstPunchDateTime As DateTime = CDate("2000-01-01")
            Dim LastPunchDateTimeConsidered As DateTime = CDate("2000-01-01")
            If PunchesRows.Count > 0 Then
                FirstPunchDateTime = PunchesRows(0)("LogDate")
                LastPunchDateTimeConsidered = FirstPunchDateTime
            End If
            If PunchesRows.Count > 1 Then
                LastPunchDateTimeConsidered = PunchesRows(PunchesRows.Count - 1)("LogDate")
            End If
            If Not (FirstPunchDateTime = CDate("2000-01-01")) Then
                DRAttendance("P2InTime") = FirstPunchDateTime.ToString("HH:mm")
                DRAttendance("P2OutTime") = LastPunchDateTimeConsidered.ToString("HH:mm")
                DRAttendance("P2Duration") = CInt((LastPunchDateTimeConsidered - FirstPunchDateTime).TotalMinutes)
                If CInt(DRAttendance("P2Duration")) >= CInt(objPeriodSettings.Period2Duration) Then
                    DRAttendance("P2Status") = "1"
                ElseIf CInt(DRAttendance("P2Duration")) >= CInt(objPeriodSettings.Period2Duration / 2) Then
                    DRAttendance("P2Status") = "0.5"
                End If
            End If
        End If
        ' Period 3 repeats the same steps with its own settings and the P3 columns.
        If objPeriodSettings.Period3Status = "1" Then
            Dim ShiftBeginDateTime As DateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & objPeriodSettings.Period3BeginTime)
            Dim ShiftEndDateTime As DateTime = CDate(tmpDay.ToString("yyyy-MM-dd ") & objPeriodSettings.Period3EndTime)
            If ShiftEndDateTime < ShiftBeginDateTime Then
                ShiftEndDateTime = ShiftEndDateTime.AddDays(1)
            End If
            Dim PunchesRows() As DataRow = DtPunches.Select("LogDate>=#" & ShiftBeginDateTime.ToString("yyyy-MM-dd HH:mm") & "# and LogDate<=#" & ShiftEndDateTime.ToString("yyyy-MM-dd HH:mm") & "#  and EmployeeId='" & objEmployee.EmployeeId & "'")
            Dim FirstPunchDateTime As DateTime = CDate("2000-01-01")
            Dim LastPunchDateTimeConsidered As DateTime = CDate("2000-01-01")
            If PunchesRows.Count > 0 Then
                FirstPunchDateTime = PunchesRows(0)("LogDate")
                LastPunchDateTimeConsidered = FirstPunchDateTime
            End If
            If PunchesRows.Count > 1 Then
                LastPunchDateTimeConsidered = PunchesRows(PunchesRows.Count - 1)("LogDate")
            End If
            If Not (FirstPunchDateTime = CDate("2000-01-01")) Then
                DRAttendance("P3InTime") = FirstPunchDateTime.ToString("HH:mm")
                DRAttendance("P3OutTime") = LastPunchDateTimeConsidered.ToString("HH:mm")
                DRAttendance("P3Duration") = CInt((LastPunchDateTimeConsidered - FirstPunchDateTime).TotalMinutes)
                If CInt(DRAttendance("P3Duration")) >= CInt(objPeriodSettings.Period3Duration) Then
                    DRAttendance("P3Status") = "1"
                ElseIf CInt(DRAttendance("P3Duration")) >= CInt(objPeriodSettings.Period3Duration / 2) Then
                    DRAttendance("P3Status") = "0.5"
                End If
            End If
        End If
        ' The employee fields are written last, whichever periods are enabled.
        DRAttendance("AttendanceDate") = tmpDay
        DRAttendance("EmployeeId") = objEmployee.EmployeeId
        DRAttendance("EmployeeCode") = objEmployee.EmployeeCode
        DRAttendance("EmployeeName") = objEmployee.EmployeeName
        DRAttendance("Location") = objEmployee.AttendanceLocation
        DRAttendance("Department") = objEmployee.Department
        DRAttendance("Designation") = objEmployee.Designation
    End Sub

    ''' <summary>
    ''' Returns which occurrence of its weekday dateValue is within its month, '1' for the first up
    ''' to '5'. It finds the first date in the month with the same weekday and steps forward in
    ''' weeks. Example: in a month whose 1st is a Wednesday, a Monday on the 20th has its first
    ''' Monday on the 6th, then the 13th and the 20th, so the result is '3'. The equality tests need
    ''' dateValue to carry no time of day; otherwise no step matches and the result is empty.
    ''' </summary>
    Public Shared Function CalculateWeekNumberForAtt(dateValue As DateTime) As String
        Dim Week1Day As Integer = dateValue.DayOfWeek
        Dim Week1Start As Date
        ' dtTemp is the 1st of dateValue's month, built from a "year month 1" string converted to
        ' Date.
        Dim dtTemp As Date = dateValue.Year & " " & dateValue.Month & " 1"
        ' When this is positive, it is the day number of the matching weekday within the first
        ' seven days. Otherwise that weekday comes before the 1st's weekday, and adding 8 instead
        ' of 1 moves one week on.
        Dim Week1End As Integer = Week1Day - dtTemp.DayOfWeek + 1
        If Week1End > 0 Then
            Week1Start = CDate(dateValue.Year & " " & dateValue.Month & " " & Week1Day - dtTemp.DayOfWeek + 1)
        Else
            Week1Start = CDate(dateValue.Year & " " & dateValue.Month & " " & Week1Day - dtTemp.DayOfWeek + 8)
        End If
        If dateValue = Week1Start Then
            Return "1"
        ElseIf dateValue = DateAdd(DateInterval.Day, 7, Week1Start) Then
            Return "2"
        ElseIf dateValue = DateAdd(DateInterval.Day, 14, Week1Start) Then
            Return "3"
        ElseIf dateValue = DateAdd(DateInterval.Day, 21, Week1Start) Then
            Return "4"
        ElseIf dateValue = DateAdd(DateInterval.Day, 28, Week1Start) Then
            Return "5"
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Saves an approved duration and overtime for one employee and day into AttendanceRegister,
    ''' updating the row if one exists and inserting one otherwise. Each value must be blank or a
    ''' whole number from 0 to 1440 after CInt rounding, and both must be given or both left blank.
    ''' Any problem is reported through objErrorObj.Message and stops the method before a write.
    ''' </summary>
    Public Shared Sub UpdateAttendanceRegister(ByVal AttendanceDate As String, ByVal EmployeeId As String, ByVal ApprovedDuration As String, ByVal ApprovedOverTime As String, ByRef objErrorObj As ErrorObj)
        Dim i As Integer
        Try
            ' i starts at 0, so a blank duration passes the range check. CInt rounds text such as
            ' '12.6' to 13 and throws on text that is not a number, which the Catch turns into a
            ' message.
            If ApprovedDuration <> "" Then
                i = CInt(ApprovedDuration)
            End If
        Catch ex As Exception
            objErrorObj.Message = "Invalid Approved Duration."
            Exit Sub
        End Try
        If i > 1440 Or i < 0 Then
            objErrorObj.Message = "Invalid Approved Duration."
            Exit Sub
        End If
        Try
            ' i is reused here: with a blank overtime it still holds the duration, which has
            ' already passed the same check.
            If ApprovedOverTime <> "" Then
                i = CInt(ApprovedOverTime)
            End If
        Catch ex As Exception
            objErrorObj.Message = "Invalid Approved OverTime."
            Exit Sub
        End Try
        If i > 1440 Or i < 0 Then
            objErrorObj.Message = "Invalid Approved OverTime."
            Exit Sub
        End If
        ' When both values are blank, neither of these checks fires and the write goes ahead with
        ' both as empty text.
        If ApprovedDuration <> "" And ApprovedOverTime = "" Then
            objErrorObj.Message = "Please input Approved OverTime also."
            Exit Sub
        End If
        If ApprovedDuration = "" And ApprovedOverTime <> "" Then
            objErrorObj.Message = "Please input Approved Duration also."
            Exit Sub
        End If
        Dim DBCon As New DBConnect
        Try
            ' A message already on objErrorObj when the method was called also stops the write
            ' here.
            If objErrorObj.Message <> "" Then
                DBCon.UnloadDB()
                Exit Sub
            End If
            Try
                Dim cmd As New OleDb.OleDbCommand
                Dim dt As New DataTable
                ' Whether a row exists for this employee and date decides between update and
                ' insert. The parameters are cleared between the two steps because the command is
                ' reused.
                cmd.CommandText = "select 1 from AttendanceRegister where EmployeeId=? and Date=?"
                AddTextParameter(cmd, EmployeeId)
                AddTextParameter(cmd, AttendanceDate)
                DBCon.MyTableFill(cmd, dt)
                cmd.Parameters.Clear()
                If dt.Rows.Count > 0 Then
                    ' The update binds duration, overtime, employee and date in the order of its
                    ' markers; the insert below binds the same values in its own column order.
                    cmd.CommandText = "Update AttendanceRegister set ApprovedDuration=?,ApprovedOverTime=? where EmployeeId=? and Date=?"
                    AddTextParameter(cmd, ApprovedDuration)
                    AddTextParameter(cmd, ApprovedOverTime)
                    AddTextParameter(cmd, EmployeeId)
                    AddTextParameter(cmd, AttendanceDate)
                    DBCon.MyExecuteNonQuery(cmd)
                Else
                    cmd.CommandText = "insert into AttendanceRegister (EmployeeId,Date,ApprovedDuration,ApprovedOverTime) values (? ,?,?,?) "
                    AddTextParameter(cmd, EmployeeId)
                    AddTextParameter(cmd, AttendanceDate)
                    AddTextParameter(cmd, ApprovedDuration)
                    AddTextParameter(cmd, ApprovedOverTime)
                    DBCon.MyExecuteNonQuery(cmd)
                End If
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            End Try
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            DBCon.UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Adds a positional parameter: OleDb ignores the '?' name and binds by order of addition. If
    ''' turns a Nothing value into empty text, so every parameter carries a string.
    ''' </summary>
    Private Shared Sub AddTextParameter(ByVal cmd As OleDb.OleDbCommand, ByVal Value As String)
        cmd.Parameters.AddWithValue("?", If(Value, ""))
    End Sub

End Class
End Namespace
