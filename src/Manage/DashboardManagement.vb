Imports System.Globalization
Imports System.Data.OleDb
Imports eBioServerLibrary.Data.Common

Namespace Manage
''' <summary>
''' Shared methods only; each call opens its own DBConnect, builds SQL text by concatenating escaped
''' arguments, runs it, hands results back through ByRef parameters, puts any exception message into
''' objError and then calls UnloadDB.
''' </summary>
Public Class DashboardManagement
    ''' <summary>
    ''' Escapes a value before it goes between single quotes in SQL text. Nothing comes back as
    ''' Nothing. Single quotes are doubled for every database. On MySQL, backslashes are doubled
    ''' too, because MySQL reads a backslash inside a string literal as an escape character. For
    ''' example, O'Neil\x becomes O''Neil\\x on MySQL and O''Neil\x elsewhere.
    ''' </summary>
    Private Shared Function SqlText(ByVal DataConnect As DBConnect, ByVal Value As String) As String
        If Value Is Nothing Then
            Return Value
        End If
        ' DBType is searched for the substring MYSQL, so any type name that contains it takes the
        ' MySQL path.
        If DataConnect.DBType.Contains("MYSQL") Then
            Value = Value.Replace("\", "\\")
        End If
        Return Value.Replace("'", "''")
    End Function

    ''' <summary>
    ''' Fills four counts: employees who have at least one DeviceLogs entry between FromDate and
    ''' ToDate, employees who have none, devices that pinged in the last 300 seconds, and devices
    ''' that did not. Location "0" means every location; any other value limits the result to that
    ''' AttendanceLocationId or LocationId. A non-empty UserLocation also limits rows to the
    ''' locations listed in UserLocations for UserId. Both filters can apply at once.
    ''' </summary>
    Public Shared Sub GetDashboard(ByVal FromDate As String, ByVal ToDate As String, ByVal Location As String, ByVal UserId As String, ByVal UserLocation As String, ByRef PresetEmployees As String, ByRef AbsentEmployees As String, ByRef OnlineDevices As String, ByRef OfflineDevices As String, ByRef objError As Data.Common.ErrorObj)
        ' One connection per call; it is released by the UnloadDB call after the Try block, which
        ' runs on success and after a caught exception.
        Dim DataConnect As New DBConnect
        Try
            ' Each value placed in the SQL is escaped first. UserLocation is not escaped because
            ' it is only ever compared with an empty string and never goes into a query.
            FromDate = SqlText(DataConnect, FromDate)
            ToDate = SqlText(DataConnect, ToDate)
            Location = SqlText(DataConnect, Location)
            UserId = SqlText(DataConnect, UserId)
            Dim Query As String = ""
            Dim EmployeeQuery As String = ""
            Dim AbsentQuery As String = ""
            ' The date range is inclusive at both ends, and the dates are compared exactly as the
            ' caller formatted them. DISTINCT lists each employee code once, so neither the IN
            ' test nor the join below can count an employee twice.
            Query = "select distinct DeviceLogs.EmployeeCode from DeviceLogs with(nolock)  where DeviceLogs.LogDate between '" & FromDate & "' and '" & ToDate & "' "
            If DataConnect.DBType.Contains("MYSQL") Then
                ' with(nolock) is a SQL Server table hint; MySQL does not accept it, so it is
                ' removed from the text.
                Query = Query.Replace("with(nolock)", "")
            End If
            ' Location "0" means no single location was chosen, so only the optional user
            ' restriction applies.
            If Location = "0" Then
                If UserLocation = "" Then
                    EmployeeQuery = "select count(1) from Employees where EmployeeCode in (" & Query & ")"
                    ' The left join keeps every employee; those with no matching log in the range
                    ' have a null a.EmployeeCode, so this counts the absent ones.
                    AbsentQuery = "select count(1) from Employees left outer join (" & Query & ") as a on Employees.EmployeeCode = a.EmployeeCode where a.EmployeeCode is null  "
                Else
                    EmployeeQuery = "select count(1) from Employees where EmployeeCode in (" & Query & ") and (AttendanceLocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                    AbsentQuery = "select count(1) from Employees left outer join (" & Query & ") as a on Employees.EmployeeCode = a.EmployeeCode where a.EmployeeCode is null   and (AttendanceLocationId in (select LocationId from UserLocations where UserId='" & UserId & "') ) "
                End If
            Else
                ' Location is compared as a quoted string against AttendanceLocationId.
                EmployeeQuery = "select count(1) from Employees where EmployeeCode in (" & Query & ") and AttendanceLocationId = '" & Location & "'"
                AbsentQuery = "select count(1) from Employees  left outer join (" & Query & ")  as a on Employees.EmployeeCode = a.EmployeeCode where a.EmployeeCode is null and AttendanceLocationId = '" & Location & "' "
                ' The user restriction is added after the location test, so an employee must be at
                ' the chosen location and also at one of the user's locations.
                If UserLocation <> "" Then
                    EmployeeQuery = EmployeeQuery & " and (AttendanceLocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                    AbsentQuery = AbsentQuery & " and (AttendanceLocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                End If
            End If

            ' One command object is reused for all four scalars; only CommandText changes between
            ' executions.
            Dim Cmd As New OleDbCommand

            Cmd.CommandText = EmployeeQuery
            ' If an earlier query succeeds and a later one throws, the outputs already assigned
            ' keep their values and the rest stay unchanged.
            PresetEmployees = DataConnect.MyExecuteScalar(Cmd)
            Cmd.CommandText = AbsentQuery
            AbsentEmployees = DataConnect.MyExecuteScalar(Cmd)


            'Devices
            Dim OnlineQuery As String = ""
            Dim OfflineQuery As String = ""
            ' Base text shared by the online and offline device counts; each branch below appends
            ' its own WHERE clause.
            Query = "select count(1)  from Devices "
            If Location <> "0" Then
                If DataConnect.DBType.Contains("MYSQL") Then
                    ' A device counts as online when the absolute gap between LastPing and the
                    ' application server's current time is under 300 seconds. A ping 299 seconds
                    ' ago counts as online, and one 300 seconds ago counts as offline. Because of
                    ' abs, a LastPing up to 299 seconds ahead of the server clock also counts as
                    ' online. A null LastPing is replaced by the fixed fallback date in the query,
                    ' which is far more than 300 seconds in the past, so that device counts as
                    ' offline.
                    OnlineQuery = Query & "  where Devices.LocationId = '" & Location & "' and abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300 "
                    OfflineQuery = Query & "  where Devices.LocationId = '" & Location & "' and abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300 "
                Else
                    ' The SQL Server form of the same test uses DateDiff and ISNULL instead of the
                    ' MySQL timestampdiff and IFNULL; the threshold and time format are the same.
                    OnlineQuery = Query & "  where Devices.LocationId = '" & Location & "' and abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300 "
                    OfflineQuery = Query & "  where Devices.LocationId = '" & Location & "' and abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300 "
                End If
                ' For a named location the user filter is appended afterwards. In the Location "0"
                ' branch below it is written inline instead.
                If UserLocation <> "" Then
                    OnlineQuery = OnlineQuery & " and (Devices.LocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                    OfflineQuery = OfflineQuery & " and (Devices.LocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                End If
            Else
                If UserLocation = "" Then
                    If DataConnect.DBType.Contains("MYSQL") Then
                        OnlineQuery = Query & " where abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300  "
                        OfflineQuery = Query & " where abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300  "
                    Else
                        OnlineQuery = Query & " where abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300  "
                        OfflineQuery = Query & " where abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300  "
                    End If
                Else
                    If DataConnect.DBType.Contains("MYSQL") Then
                        OnlineQuery = Query & " where abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300     and (Devices.LocationId in (select LocationId from UserLocations where UserId='" & UserId & "') ) "
                        OfflineQuery = Query & " where abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300     and (Devices.LocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                    Else
                        OnlineQuery = Query & " where abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300   and (Devices.LocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                        OfflineQuery = Query & " where abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300    and (Devices.LocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                    End If
                End If
            End If
            ' The online and offline conditions are complements of each other, so for the same
            ' filters the two counts together cover every matching device, except that Now is read
            ' separately for each string.
            Cmd.CommandText = OnlineQuery
            OnlineDevices = DataConnect.MyExecuteScalar(Cmd)
            Cmd.CommandText = OfflineQuery
            OfflineDevices = DataConnect.MyExecuteScalar(Cmd)


        Catch ex As Exception
            ' Only the message is kept; the exception itself is not rethrown, so callers must
            ' check objError to tell a failure from a zero count.
            objError.Message = ex.Message
        End Try
        DataConnect.UnloadDB()
    End Sub

    ''' <summary>
    ''' Returns the employee rows behind the dashboard's present or absent count, using the same
    ''' date, location and user filters as GetDashboard. Status "Present" selects employees who have
    ''' logs in the range; any other value selects those who have none.
    ''' </summary>
    Public Shared Sub GetEmployeeByStatus(ByVal FromDate As String, ByVal ToDate As String, ByVal Location As String, ByVal UserId As String, ByVal UserLocation As String, ByVal Status As String, ByRef Employees As DataTable, ByRef objError As Data.Common.ErrorObj)
        Dim DataConnect As New DBConnect
        Try
            FromDate = SqlText(DataConnect, FromDate)
            ToDate = SqlText(DataConnect, ToDate)
            Location = SqlText(DataConnect, Location)
            UserId = SqlText(DataConnect, UserId)
            Dim Query As String = ""
            Dim EmployeeQuery As String = ""
            Dim AbsentQuery As String = ""
            ' Columns shared by both lists. The trailing comma is deliberate, because the
            ' dialect-specific DeviceLocation subquery is appended below.
            Dim SelectFields As String = " Employees.EmployeeId, Employees.EmployeeName, Employees.EmployeeCode, Employees.EmployeeRFIDNumber, Employees.EmployeeDevicePassword, " &
            " Locations.Code  as Location, Employees.VerificationType, Employees.Role, Employees.Department, Employees.LastPunch,Employees.LastPunchDeviceId, Employees.LastPunchDirection , Devices.DeviceDirection, Devices.DeviceName,  "
            Query = "select distinct DeviceLogs.EmployeeCode from DeviceLogs with(nolock)  where DeviceLogs.LogDate between '" & FromDate & "' and '" & ToDate & "' "
            If DataConnect.DBType.Contains("MYSQL") Then
                Query = Query.Replace("with(nolock)", "")
                ' The subquery returns the location code of the device that recorded the
                ' employee's last punch. LIMIT 1 on MySQL and TOP 1 on SQL Server cap it at one
                ' row, so the scalar subquery cannot return several values.
                SelectFields = SelectFields & "(select Locations.Code from Devices inner join Locations on Devices.LocationId   =Locations.Id where Devices.DeviceId = Employees.LastPunchDeviceId Limit 1) as DeviceLocation "
            Else
                SelectFields = SelectFields & "(select Top 1 Locations.Code from Devices inner join Locations on Devices.LocationId   =Locations.Id where Devices.DeviceId = Employees.LastPunchDeviceId ) as DeviceLocation"
            End If
            ' The branching follows GetDashboard, but here the queries return rows instead of
            ' count(1).
            If Location = "0" Then
                If UserLocation = "" Then
                    ' The inner join to Locations drops employees whose AttendanceLocationId has
                    ' no Locations row. The left join to Devices keeps employees whose last punch
                    ' device is missing, leaving their device columns null.
                    EmployeeQuery = "select " & SelectFields & " from Employees inner join Locations on Locations.Id=Employees.AttendanceLocationId  left outer join Devices on Employees.LastPunchDeviceId=Devices.DeviceId    " &
                        " where EmployeeCode in (" & Query & ")"
                    ' Absent employees are found through a left join with a null check, as in
                    ' GetDashboard.
                    AbsentQuery = "select " & SelectFields & " from Employees inner join Locations on Locations.Id=Employees.AttendanceLocationId  left outer join Devices on Employees.LastPunchDeviceId=Devices.DeviceId    " &
                        " left outer join (" & Query & ") as a on Employees.EmployeeCode = a.EmployeeCode where a.EmployeeCode is null  "
                Else
                    EmployeeQuery = "select " & SelectFields & " from Employees inner join Locations on Locations.Id=Employees.AttendanceLocationId   left outer join Devices on Employees.LastPunchDeviceId=Devices.DeviceId    " &
                        " where EmployeeCode in (" & Query & ")  and (AttendanceLocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                    AbsentQuery = "select " & SelectFields & " from Employees inner join Locations on Locations.Id=Employees.AttendanceLocationId  left outer join Devices on Employees.LastPunchDeviceId=Devices.DeviceId     " &
                        "  left outer join (" & Query & ") as a on Employees.EmployeeCode = a.EmployeeCode where a.EmployeeCode is null   and (AttendanceLocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                End If
            Else
                EmployeeQuery = "select " & SelectFields & " from Employees inner join Locations on Locations.Id=Employees.AttendanceLocationId   left outer join Devices on Employees.LastPunchDeviceId=Devices.DeviceId    " &
                        " where EmployeeCode in (" & Query & ") and Employees.AttendanceLocationId = '" & Location & "'"
                AbsentQuery = "select " & SelectFields & " from Employees inner join Locations on Locations.Id=Employees.AttendanceLocationId   left outer join Devices on Employees.LastPunchDeviceId=Devices.DeviceId    left outer join (" & Query & ")  as a on Employees.EmployeeCode = " &
                    "a.EmployeeCode where a.EmployeeCode is null and Employees.AttendanceLocationId = '" & Location & "' "
                If UserLocation <> "" Then
                    EmployeeQuery = EmployeeQuery & " and (AttendanceLocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                    AbsentQuery = AbsentQuery & " and (AttendanceLocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                End If
            End If
            ' Any Status other than exactly "Present", including Nothing or a different letter
            ' case, returns the absent list.
            If Status = "Present" Then
                Query = EmployeeQuery
            Else
                Query = AbsentQuery
            End If
            ' The ordering is appended after all WHERE conditions, so it must stay the last step
            ' in building the text.
            Query = Query & " order by StringCode  ,NumericCode "
            Dim Cmd As New OleDbCommand

            Cmd.CommandText = Query
            ' MyTableFill loads the rows into the caller's Employees table.
            DataConnect.MyTableFill(Cmd, Employees)
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
        DataConnect.UnloadDB()
    End Sub

    ''' <summary>
    ''' Returns device rows joined to their location code, filtered to online (Status "Online") or
    ''' offline (any other value) with the same 300-second LastPing test used by GetDashboard.
    ''' Location "0" means every location, and a non-empty UserLocation limits rows to the user's
    ''' locations.
    ''' </summary>
    Public Shared Sub GetDeviceByStatus(ByVal Location As String, ByVal UserId As String, ByVal UserLocation As String, ByVal Status As String, ByRef Devices As DataTable, ByRef objError As Data.Common.ErrorObj)
        Dim DataConnect As New DBConnect
        Try
            Location = SqlText(DataConnect, Location)
            UserId = SqlText(DataConnect, UserId)
            Dim Query As String = ""
            Query = "select Devices.DeviceId,Devices.DeviceName,Devices.DeviceDirection,Devices.SerialNumber,Devices.TransactionStamp,Devices.LastPing," &
                "Devices.OpStamp,Devices.Timezone,Devices.ActivationCode,Devices.LastReset,Devices.DeviceType,Devices.IsAttendanceDevice,Devices.LocationId,Devices.SerialNumber as SerialNumber1, " &
                "Locations.Code as Location  from Devices  inner join Locations on Devices.LocationId=Locations.Id  "
            ' Only the exact string "Online" selects the under-300-second test; everything else
            ' gets the >= 300 test.
            If Status = "Online" Then
                If Location <> "0" Then
                    If DataConnect.DBType.Contains("MYSQL") Then
                        ' In the named-location branches the user filter is not added here; it is
                        ' appended once after the whole Online/Offline block.
                        Query = Query & "  where Devices.LocationId = '" & Location & "' and abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300 "
                    Else
                        Query = Query & "  where Devices.LocationId = '" & Location & "' and abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300 "
                    End If
                Else
                    If UserLocation = "" Then
                        If DataConnect.DBType.Contains("MYSQL") Then
                            Query = Query & " where abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300  "
                        Else
                            Query = Query & " where abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300  "
                        End If
                    Else
                        If DataConnect.DBType.Contains("MYSQL") Then
                            Query = Query & " where abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300     and (Devices.LocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                        Else
                            Query = Query & " where abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) < 300     and (Devices.LocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                        End If
                    End If
                End If
            Else
                If Location <> "0" Then
                    If DataConnect.DBType.Contains("MYSQL") Then
                        Query = Query & "  where Devices.LocationId  ='" & Location & "' and abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300 "
                    Else
                        Query = Query & "  where Devices.LocationId  ='" & Location & "' and abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300 "
                    End If
                Else
                    If UserLocation = "" Then
                        If DataConnect.DBType.Contains("MYSQL") Then
                            Query = Query & " where abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300  "
                        Else
                            Query = Query & " where abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300  "
                        End If
                    Else
                        If DataConnect.DBType.Contains("MYSQL") Then
                            Query = Query & " where abs(timestampdiff(second, IFNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300     and (Devices.LocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                        Else
                            Query = Query & " where abs(DateDiff(second, ISNULL(Devices.LastPing,'2000-01-01'), '" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "')) >= 300     and (Devices.LocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
                        End If
                    End If
                End If
            End If
            ' A named location is still kept to the user's own locations.
            If Location <> "0" And UserLocation <> "" Then
                ' This runs for both statuses, because neither named-location branch above adds
                ' the user filter, while the Location "0" branches already include it in their
                ' text.
                Query = Query & " and (Devices.LocationId in (select LocationId from UserLocations where UserId='" & UserId & "') )"
            End If

            Dim Cmd As New OleDbCommand

            Cmd.CommandText = Query
            ' The inner join to Locations means a device without a matching Locations row does not
            ' appear in either list.
            DataConnect.MyTableFill(Cmd, Devices)
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
        DataConnect.UnloadDB()
    End Sub

    ''' <summary>
    ''' Counts pending leaves, out-duties and comp-offs in Year for employees linked to ManagerId in
    ''' EmployeeManagers. The year is turned into a range from its first to its last day by
    ''' appending month and day text to Year.
    ''' </summary>
    Public Shared Sub GetManagerPendingApprovals(ByVal Year As String, ByVal ManagerId As String, ByRef PendingLeaves As Integer, ByRef PendingOutDuties As Integer, ByRef PendingCompOffs As Integer, ByRef objError As Data.Common.ErrorObj)
        Dim DataConnect As New DBConnect
        Try
            Year = SqlText(DataConnect, Year)
            ManagerId = SqlText(DataConnect, ManagerId)

            Dim Cmd As New OleDbCommand
            ' A leave counts if either its FromDate or its ToDate falls in the year, so a leave
            ' running from late December into January is counted for both years. Only rows whose
            ' Status is exactly 'Pending' are counted.
            Cmd.CommandText = "SELECT count(1) from Leaves  where ((FromDate between '" & Year & "-01-01' and '" & Year & "-12-31') or (ToDate between '" & Year & "-01-01' and '" & Year & "-12-31') ) and" &
                " ( Leaves.EmployeeId in (select EmployeeId from EmployeeManagers where ManagerId='" & ManagerId & "') )  and Leaves.Status='Pending' "
            ' CInt converts the scalar; if the conversion throws, the exception is caught below
            ' and the remaining counts are not assigned.
            PendingLeaves = CInt(DataConnect.MyExecuteScalar(Cmd))

            ' Out-duties and comp-offs have a single Date column, so only that one date is tested
            ' against the year.
            Cmd.CommandText = "SELECT count(1) from OutDuties   where ((Date between '" & Year & "-01-01' and '" & Year & "-12-31')  )  and" &
                " ( OutDuties.EmployeeId in (select EmployeeId from EmployeeManagers where ManagerId='" & ManagerId & "') )  and OutDuties.Status='Pending' "
            PendingOutDuties = CInt(DataConnect.MyExecuteScalar(Cmd))

            Cmd.CommandText = "SELECT count(1) from CompOffs    where ((Date between '" & Year & "-01-01' and '" & Year & "-12-31')  )  and" &
                " ( CompOffs.EmployeeId in (select EmployeeId from EmployeeManagers where ManagerId='" & ManagerId & "') )  and CompOffs.Status='Pending' "
            PendingCompOffs = CInt(DataConnect.MyExecuteScalar(Cmd))

        Catch ex As Exception
            objError.Message = ex.Message
        End Try
        ' The connection is released here whether the counts were all assigned or an exception was
        ' caught part way through.
        DataConnect.UnloadDB()

    End Sub
End Class
End Namespace
