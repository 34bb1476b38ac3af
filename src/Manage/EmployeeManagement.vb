' Creates, updates, deletes and queries employee records in the Employees table and its related
' tables, using OleDb commands whose "?" placeholders are bound by position. A save enters through
' AddUpdateEmployee or AddUpdateEmployeeForAttendance. These normalize the input, check location
' access, create a missing attendance location, and then hand off to an Add routine or an
' UpdateEmployeeById routine that validates, writes and reports whether device-relevant fields
' changed. When they changed, the employee's location links are rewritten first, and
' UpdateEmployeeAccess then rebuilds the pending DeviceEmployees rows from those links. Status
' travels in a ByRef ErrorObj whose empty Message means success, and every method that touches the
' database opens its own DBConnect and releases it in Finally. Where MySQL syntax differs, DBType
' is tested for "MYSQL"; otherwise SQL Server syntax such as OUTPUT INSERTED, TOP and with(nolock)
' is used.
Imports System.Data.OleDb
Imports System.Globalization
Imports eBioServerLibrary.Utilities


Namespace Manage


    ''' <summary>
    ''' Every member is Shared and builds its own DBConnect per call, so no state is kept between
    ''' calls. The inherited DatabaseConnection base is not used by any code shown here.
    ''' </summary>
    Public Class EmployeeManagement
        Inherits DatabaseConnection

        Private Shared Sub AddParameter(ByVal objCommand As OleDbCommand, ByVal Value As Object)
            objCommand.Parameters.AddWithValue("@p" & objCommand.Parameters.Count, If(Value, ""))
        End Sub

        ''' <summary>
        ''' Clearing first lets one command object be reused for a sequence of statements, as
        ''' DeleteEmployee and AddManagers do, without earlier values shifting the positions of the
        ''' new ones. When an Object() array is passed, VB uses it directly as the ParamArray, which
        ''' is how AddEmployee binds its prepared value list.
        ''' </summary>
        Private Shared Sub SetCommandText(ByVal objCommand As OleDbCommand, ByVal CommandText As String, ByVal ParamArray Values As Object())
            objCommand.CommandText = CommandText
            objCommand.Parameters.Clear()
            For Each objValue As Object In Values
                AddParameter(objCommand, objValue)
            Next
        End Sub

        Private Shared Function NewCommand(ByVal CommandText As String, ByVal ParamArray Values As Object()) As OleDbCommand
            Dim objCommand As New OleDbCommand
            SetCommandText(objCommand, CommandText, Values)
            Return objCommand
        End Function

        ''' <summary>
        ''' Only the literal " asc" or " desc" ever reaches the ORDER BY text, because caller text
        ''' is never concatenated. The input is trimmed and compared without regard to case: " DESC
        ''' " gives " desc", while Nothing, "", "descending" or any other text gives " asc".
        ''' </summary>
        Private Shared Function SortDirection(ByVal AscDesc As String) As String
            If AscDesc IsNot Nothing AndAlso AscDesc.Trim().Equals("desc", StringComparison.OrdinalIgnoreCase) Then
                Return " desc"
            End If
            Return " asc"
        End Function

        ''' <summary>
        ''' Entry point for saving an employee with device access fields. Dates, role and location
        ''' are normalized or checked first. The presence of an EmployeeId then chooses insert or
        ''' update, and on success the location links are rewritten and device enrollment is
        ''' re-queued. With ForValidation set, the checks run but nothing is written, and the
        ''' attendance location is not created. Because objEmployee is ByRef, the caller sees the
        ''' normalized dates, the coerced role, a newly assigned EmployeeId and any newly created
        ''' AttendanceLocationId.
        ''' </summary>
        Public Shared Sub AddUpdateEmployee(ByRef objEmployee As Data.Master.Employee, ByVal ForceAddLocation As Boolean, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)


            Dim tempDate As DateTime
            Dim AccessDetasilsChanged As Boolean

            ' CDate parses using the current culture, and the result is re-emitted as invariant
            ' "yyyy-MM-ddTHH:mm:ss" text, so the stored text does not depend on the server's
            ' regional settings. Any value CDate rejects, such as "abc", is replaced by the lower
            ' bound the code uses for an open-ended window.
            Try
                tempDate = CDate(objEmployee.ExpiryFrom)
                objEmployee.ExpiryFrom = tempDate.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
            Catch ex As Exception
                objEmployee.ExpiryFrom = "2000-01-01"
            End Try
            ' The same normalization for the end of the validity window; an unparseable value
            ' becomes the far-future upper bound set in the Catch.
            Try
                tempDate = CDate(objEmployee.ExpiryTo)
                objEmployee.ExpiryTo = tempDate.ToString("yyyy-MM-ddTHH:mm:ss", CultureInfo.InvariantCulture)
            Catch ex As Exception
                objEmployee.ExpiryTo = "3000-01-01"
            End Try
            ' The comparison is exact and case-sensitive, so "admin user" or "" becomes "Normal
            ' User". Only the two listed strings pass through unchanged.
            If objEmployee.Role <> "Normal User" And objEmployee.Role <> "Admin User" Then
                objEmployee.Role = "Normal User"
            End If

            ' Location holds a comma-separated list of location codes. When a new attendance
            ' location is being introduced by code (Id "0"), that code is appended so access to it
            ' is checked too; for example, Location "A,B" with AttendanceLocation "C" is checked
            ' as "A,B,C". ForceAddLocation skips the check entirely.
            If ForceAddLocation = False Then
                Dim strLocations As String
                strLocations = objEmployee.Location
                If objEmployee.AttendanceLocationId = "0" Then
                    strLocations = strLocations & "," & objEmployee.AttendanceLocation
                End If
                If LocationManagement.LocationExists(strLocations, UserLocation, UserId, objErrorObj) = False Then
                    objErrorObj.Message = "Location not accessible."
                    Exit Sub
                End If
            End If
            ' An AttendanceLocationId of "0" means the attendance location is given by code rather
            ' than by id. Without force, a blank code is rejected. With force, the first entry of
            ' the Location list is used, so "A,B" gives "A".
            If objEmployee.AttendanceLocationId = "0" Then
                If ForceAddLocation = False Then
                    If objEmployee.AttendanceLocation.Trim = "" Or objEmployee.AttendanceLocation.Trim = " " Then
                        objErrorObj.Message = "Invalid Location."
                        Exit Sub
                    End If
                Else
                    objEmployee.AttendanceLocation = objEmployee.Location.Split(",")(0)
                End If
                ' In validation mode no location row is created, so AttendanceLocationId is still
                ' "0" when validation runs; ValidateEmployee does not look at that field.
                If ForValidation = False Then
                    Dim objlocationdetails As New Data.Master.Location
                    objlocationdetails.Code = objEmployee.AttendanceLocation
                    LocationManagement.AddLocation(objlocationdetails, objErrorObj)
                    ' An existing code gives back its Id; any other failure leaves none and stops
                    ' the save.
                    If objErrorObj.Message <> "" And objlocationdetails.Id Is Nothing Then Exit Sub
                    objEmployee.AttendanceLocationId = objlocationdetails.Id
                End If
            End If
            AccessDetasilsChanged = False
            ' An EmployeeId of "0" or "" selects an insert. AddEmployee and UpdateEmployeeById
            ' both assign ValidateEmployee's result to objErrorObj.Message, so a message that
            ' AddLocation left for an existing code is overwritten there. The success tests that
            ' follow therefore see only the save result. After a successful insert the flag is set
            ' so the new employee is queued on devices; the update path sets it ByRef only when a
            ' tracked field differs.
            If objEmployee.EmployeeId = "0" Or objEmployee.EmployeeId = "" Then

                AddEmployee(objEmployee, objErrorObj, ForValidation)
                If objErrorObj.Message = "" Then
                    AccessDetasilsChanged = True
                End If

            Else
                UpdateEmployeeById(objEmployee, AccessDetasilsChanged, objErrorObj, ForValidation)
            End If
            ' AddLocationEmployees must run before UpdateEmployeeAccess, because
            ' UpdateEmployeeAccess reads LocationEmployees to decide which devices receive a
            ' pending Add. Reversing the order would queue against the old location set.
            If objErrorObj.Message = "" Then
                If ForValidation = False Then
                    LocationManagement.AddLocationEmployees(objEmployee.EmployeeId, objEmployee.Location, objErrorObj)
                    If AccessDetasilsChanged = True Then
                        UpdateEmployeeAccess(objEmployee, objErrorObj)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Overload that changes only the employee's location list; it is told apart from the
        ''' two-argument UpdateEmployeeAccess by its parameters. After the access check (and an exit
        ''' in validation mode), it reads the stored row, rewrites Location, and re-queues device
        ''' access only if the list text differs from what was stored.
        ''' </summary>
        Public Shared Sub UpdateEmployeeAccess(ByRef objEmployee As Data.Master.Employee, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
            Dim Locationschanged As Boolean

            If LocationManagement.LocationExists(objEmployee.Location, UserLocation, UserId, objErrorObj) = False Then
                objErrorObj.Message = "Location not accessible."
                Exit Sub
            End If
            If ForValidation Then Exit Sub
            Locationschanged = False
            Dim objDB As New DBConnect()


            Try
                Dim datEmployee As New DataTable
                ' The stored EmployeeCode and Role are copied into objEmployee, so the
                ' DeviceEmployees rows queued later carry the database values rather than whatever
                ' the caller passed. If no row matches the id, Rows(0) throws and the exception
                ' text becomes the error message.
                Dim OleDbCommand As OleDb.OleDbCommand = NewCommand("select EmployeeCode, Location, Role from Employees where EmployeeId=? ", objEmployee.EmployeeId)
                objDB.MyTableFill(OleDbCommand, datEmployee)
                Dim varLocation As String = IIf(IsDBNull(datEmployee.Rows(0).Item("Location")), "", datEmployee.Rows(0).Item("Location"))
                objEmployee.EmployeeCode = datEmployee.Rows(0).Item("EmployeeCode")
                objEmployee.Role = datEmployee.Rows(0).Item("Role")


                If varLocation <> objEmployee.Location Then
                    Locationschanged = True
                End If

                Dim strQuery As String
                strQuery = "Update Employees set   Location=?" _
                    & " where(EmployeeId = ?)"

                ' Parameter order is Location then EmployeeId, matching the two "?" in the text.
                ' The location list is trimmed before storing.
                OleDbCommand = NewCommand(strQuery, Trim(objEmployee.Location), objEmployee.EmployeeId)
                objDB.MyExecuteNonQuery(OleDbCommand)

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDB.UnloadDB()
            End Try
            ' This runs after the connection is released; AddLocationEmployees and
            ' UpdateEmployeeAccess each work through their own calls with the same ErrorObj.
            If Locationschanged = True Then
                LocationManagement.AddLocationEmployees(objEmployee.EmployeeId, objEmployee.Location, objErrorObj)
                UpdateEmployeeAccess(objEmployee, objErrorObj)
            End If
        End Sub
        ''' <summary>
        ''' Attendance-oriented save. The device-facing fields are pinned to fixed defaults (an open
        ''' validity window, "Normal User", verification "0", no RFID, no device password, group
        ''' "1"), the location accessibility check is not run, and a successful save also rewrites
        ''' the manager links from ReportingTo.
        ''' </summary>
        Public Shared Sub AddUpdateEmployeeForAttendance(ByRef objEmployee As Data.Master.Employee, ByVal ForceAddLocation As Boolean, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)

            objEmployee.ExpiryFrom = "2000-01-01"
            objEmployee.ExpiryTo = "3000-01-01"
            objEmployee.Role = "Normal User"
            objEmployee.VerificationType = "0"
            objEmployee.EmployeeRFIDNumber = ""
            objEmployee.EmployeeDevicePassword = ""
            objEmployee.GroupId = "1"
            Dim AccessDetasilsChanged As Boolean

            ' Unlike AddUpdateEmployee, there is no fallback to the first Location entry here: a
            ' blank attendance location code is rejected whenever the Id is "0".
            If objEmployee.AttendanceLocationId = "0" Then
                If objEmployee.AttendanceLocation.Trim = "" Or objEmployee.AttendanceLocation.Trim = " " Then
                    objErrorObj.Message = "Invalid Location."
                    Exit Sub
                End If
                If ForValidation = False Then
                    Dim objlocationdetails As New Data.Master.Location
                    objlocationdetails.Code = objEmployee.AttendanceLocation
                    LocationManagement.AddLocation(objlocationdetails, objErrorObj)
                    If objErrorObj.Message <> "" And objlocationdetails.Id Is Nothing Then Exit Sub
                    objEmployee.AttendanceLocationId = objlocationdetails.Id
                End If
            End If

            AccessDetasilsChanged = False
            If objEmployee.EmployeeId = "0" Or objEmployee.EmployeeId = "" Then

                AddEmployeeForAttendance(objEmployee, objErrorObj, ForValidation)
                If objErrorObj.Message = "" Then
                    AccessDetasilsChanged = True
                End If

            Else
                UpdateEmployeeByIdForAttendance(objEmployee, AccessDetasilsChanged, objErrorObj, ForValidation)
            End If
            If objErrorObj.Message = "" Then
                If ForValidation = False Then
                    LocationManagement.AddLocationEmployees(objEmployee.EmployeeId, objEmployee.Location, objErrorObj)
                    ' AddManagers needs the saved EmployeeId, so it runs after the insert or
                    ' update. It replaces the employee's existing manager links rather than adding
                    ' to them.
                    AddManagers(objEmployee.EmployeeId, objEmployee.ReportingTo, objErrorObj)
                    If AccessDetasilsChanged = True Then
                        UpdateEmployeeAccess(objEmployee, objErrorObj)
                    End If
                End If
            End If

        End Sub

        ''' <summary>
        ''' Inserts a row after validation and returns the new id through objEmployee. UnloadDB is
        ''' called on the early exits, and Finally also runs for an Exit Sub inside Try. Any
        ''' exception, including a database error, ends up as objErrorObj.Message.
        ''' </summary>
        Public Shared Sub AddEmployee(ByRef objEmployee As Data.Master.Employee, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
            Dim objDB As New DBConnect()
            Try

                objErrorObj.Message = ValidateEmployee(objEmployee)
                If objErrorObj.Message <> "" Then
                    objDB.UnloadDB()
                    Exit Sub
                End If
                If ForValidation = True Then
                    objDB.UnloadDB()
                    Exit Sub
                End If
                ' This fills StringCode and NumericCode from EmployeeCode; the list queries later
                ' sort by these two columns.
                CommonFunctions.BreakStringIntoStringandNumber(objEmployee.EmployeeCode, objEmployee.StringCode, objEmployee.NumericCode)

                Dim OleDbCommand As New OleDb.OleDbCommand
                ' The order of these twelve values must match the twelve "?" in the column list.
                ' WorkStatus is not bound and is written as the literal 'w'.
                Dim objValues As Object() = {Trim(objEmployee.EmployeeName), Trim(objEmployee.EmployeeCode), Trim(objEmployee.Location), Trim(objEmployee.Role), objEmployee.VerificationType, objEmployee.StringCode, objEmployee.NumericCode, objEmployee.EmployeeRFIDNumber, objEmployee.ExpiryFrom, objEmployee.ExpiryTo, objEmployee.GroupId, objEmployee.AttendanceLocationId}
                ' MySQL cannot return the new identity from the INSERT itself, so a second
                ' statement is issued on the same DBConnect. In MySQL, last_insert_id() is scoped
                ' to the connection, so both statements must share it. The other branch uses
                ' OUTPUT INSERTED.EmployeeId to get the id back as the scalar result of the single
                ' insert.
                If objDB.DBType.Contains("MYSQL") Then
                    SetCommandText(OleDbCommand, "Insert into Employees(EmployeeName,EmployeeCode,Location,Role,VerificationType,StringCode,NumericCode,EmployeeRFIDNumber, ExpiryFrom,ExpiryTo, GroupId, AttendanceLocationId,WorkStatus) " _
                    & "  values(?,?,?,?,?,?,?,?,?,?,?,?,'w' ) ", objValues)
                    objDB.MyExecuteNonQuery(OleDbCommand)
                    SetCommandText(OleDbCommand, "select last_insert_id() ")
                    objEmployee.EmployeeId = objDB.MyExecuteScalar(OleDbCommand)
                Else
                    SetCommandText(OleDbCommand, "Insert into Employees(EmployeeName,EmployeeCode,Location,Role,VerificationType,StringCode,NumericCode,EmployeeRFIDNumber, ExpiryFrom,ExpiryTo, GroupId, AttendanceLocationId,WorkStatus) " _
                                          & " output INSERTED.EmployeeId " _
                   & " values(?,?,?,?,?,?,?,?,?,?,?,?,'w' ) ", objValues)
                    objEmployee.EmployeeId = objDB.MyExecuteScalar(OleDbCommand)
                End If

                ' The device password is written only when one was supplied; an empty string
                ' leaves the column as the insert left it.
                If objEmployee.EmployeeDevicePassword <> "" Then
                    OleDbCommand = NewCommand("Update Employees set EmployeeDevicePassword=? where EmployeeId=?", objEmployee.EmployeeDevicePassword, objEmployee.EmployeeId)
                    objDB.MyExecuteNonQuery(OleDbCommand)
                End If
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Attendance variant of the insert, with 22 bound columns; WorkStatus comes from the input
        ''' here instead of the literal 'w'. ValidateEmployeeForAttendance has already restricted it
        ''' to "w" or "r".
        ''' </summary>
        Public Shared Sub AddEmployeeForAttendance(ByRef objEmployee As Data.Master.Employee, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
            Dim objDB As New DBConnect()
            Try

                objErrorObj.Message = ValidateEmployeeForAttendance(objEmployee)
                If objErrorObj.Message <> "" Then
                    objDB.UnloadDB()
                    Exit Sub
                End If
                If ForValidation = True Then
                    objDB.UnloadDB()
                    Exit Sub
                End If
                CommonFunctions.BreakStringIntoStringandNumber(objEmployee.EmployeeCode, objEmployee.StringCode, objEmployee.NumericCode)

                Dim OleDbCommand As New OleDb.OleDbCommand
                ' These 22 values line up with the 22 placeholders in both SQL branches: the first
                ' twelve as in AddEmployee, followed by Department through OverTimeApplicable in
                ' column-list order.
                Dim objValues As Object() = {Trim(objEmployee.EmployeeName), Trim(objEmployee.EmployeeCode), Trim(objEmployee.Location), Trim(objEmployee.Role), objEmployee.VerificationType, objEmployee.StringCode, objEmployee.NumericCode, objEmployee.EmployeeRFIDNumber, objEmployee.ExpiryFrom, objEmployee.ExpiryTo, objEmployee.GroupId, objEmployee.AttendanceLocationId, objEmployee.Department, objEmployee.Designation, objEmployee.DefaultShiftCode, objEmployee.ReportingTo, objEmployee.WeeklyOff1, objEmployee.WeeklyOff2, objEmployee.WeeklyOffDays, objEmployee.AllPunchConsideration, objEmployee.WorkStatus, objEmployee.OverTimeApplicable}
                If objDB.DBType.Contains("MYSQL") Then
                    SetCommandText(OleDbCommand, "Insert into Employees(EmployeeName,EmployeeCode,Location,Role,VerificationType,StringCode,NumericCode,EmployeeRFIDNumber, ExpiryFrom,ExpiryTo, GroupId, AttendanceLocationId,Department, Designation, DefaultShiftCode,ReportingTo,WeeklyOff1,WeeklyOff2,WeeklyOffDays,AllPunchConsideration,WorkStatus,OverTimeApplicable) " _
             & "  values(?,?,?,?,?,?,?,?,?,?,?,?,?, ?, ?,?,?,?,?,?,? ,? ) ", objValues)
                    objDB.MyExecuteNonQuery(OleDbCommand)
                    SetCommandText(OleDbCommand, "select last_insert_id() ")
                    objEmployee.EmployeeId = objDB.MyExecuteScalar(OleDbCommand)
                Else
                    SetCommandText(OleDbCommand, "Insert into Employees(EmployeeName,EmployeeCode,Location,Role,VerificationType,StringCode,NumericCode,EmployeeRFIDNumber, ExpiryFrom,ExpiryTo, GroupId, AttendanceLocationId,Department, Designation, DefaultShiftCode,ReportingTo,WeeklyOff1,WeeklyOff2,WeeklyOffDays,AllPunchConsideration,WorkStatus,OverTimeApplicable) " _
                                          & " output INSERTED.EmployeeId " _
                   & " values(?,?,?,?,?,?,?,?,?,?,?,?,?, ?, ?,?,?,?,?,?,?,?  ) ", objValues)
                    objEmployee.EmployeeId = objDB.MyExecuteScalar(OleDbCommand)
                End If

                ' The password is stored only after EncryptPassword.getEncryptedPassword converts
                ' it, and objEmployee.Password is replaced with that output, so the caller no
                ' longer holds the entered text. An empty password leaves the column untouched.
                If objEmployee.Password <> "" Then
                    objEmployee.Password = EncryptPassword.getEncryptedPassword(objEmployee.Password)
                    SetCommandText(OleDbCommand, "Update Employees set Password=? where EmployeeId=? ", objEmployee.Password, objEmployee.EmployeeId)
                    objDB.MyExecuteNonQuery(OleDbCommand)
                End If

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Updates the core and device fields of an existing employee and reports through
        ''' AccessDetasilsChanged whether anything that devices hold has changed. The flag is only
        ''' ever set to True here, never cleared, so the caller must initialise it.
        ''' </summary>
        Public Shared Sub UpdateEmployeeById(ByVal objEmployee As Data.Master.Employee, ByRef AccessDetasilsChanged As Boolean, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
            Dim objDB As New DBConnect()
            Try
                objErrorObj.Message = ValidateEmployee(objEmployee)
                If objErrorObj.Message <> "" Then
                    objDB.UnloadDB()
                    Exit Sub
                End If
                If ForValidation = True Then
                    objDB.UnloadDB()
                    Exit Sub
                End If

                CommonFunctions.BreakStringIntoStringandNumber(objEmployee.EmployeeCode, objEmployee.StringCode, objEmployee.NumericCode)

                Dim datEmployee As New DataTable
                ' Reads the current values of every field whose change must trigger re-queuing. A
                ' missing row makes Rows(0) throw, and the exception text becomes the error
                ' message.
                Dim OleDbCommand As OleDb.OleDbCommand = NewCommand("select EmployeeName,EmployeeCode,Location,VerificationType,Role,EmployeeRFIDNumber,EmployeeDevicePassword, ExpiryFrom, ExpiryTo, GroupId from Employees where EmployeeId=? ", objEmployee.EmployeeId)
                objDB.MyTableFill(OleDbCommand, datEmployee)

                ' DBNull columns are replaced with the same defaults the save path uses (empty
                ' text, the two window bounds and group "1"), so a null column compares equal to
                ' an input that was defaulted in the same way.
                Dim EmployeeNameOld As String = IIf(IsDBNull(datEmployee.Rows(0).Item("EmployeeName")), "", datEmployee.Rows(0).Item("EmployeeName"))
                Dim EmployeeCodeOld As String = IIf(IsDBNull(datEmployee.Rows(0).Item("EmployeeCode")), "", datEmployee.Rows(0).Item("EmployeeCode"))
                Dim LocationOld As String = IIf(IsDBNull(datEmployee.Rows(0).Item("Location")), "", datEmployee.Rows(0).Item("Location"))
                Dim VerificationTypeOld As String = IIf(IsDBNull(datEmployee.Rows(0).Item("VerificationType")), "", datEmployee.Rows(0).Item("VerificationType"))
                Dim RoleOld As String = IIf(IsDBNull(datEmployee.Rows(0).Item("Role")), "", datEmployee.Rows(0).Item("Role"))
                Dim EmployeeRFIDNumberOld As String = IIf(IsDBNull(datEmployee.Rows(0).Item("EmployeeRFIDNumber")), "", datEmployee.Rows(0).Item("EmployeeRFIDNumber"))
                Dim EmployeeDevicePasswordOld As String = IIf(IsDBNull(datEmployee.Rows(0).Item("EmployeeDevicePassword")), "", datEmployee.Rows(0).Item("EmployeeDevicePassword"))
                Dim ExpiryFromOld As String = IIf(IsDBNull(datEmployee.Rows(0).Item("ExpiryFrom")), "2000-01-01", datEmployee.Rows(0).Item("ExpiryFrom"))
                Dim ExpiryToOld As String = IIf(IsDBNull(datEmployee.Rows(0).Item("ExpiryTo")), "3000-01-01", datEmployee.Rows(0).Item("ExpiryTo"))
                Dim GroupIdOld As String = IIf(IsDBNull(datEmployee.Rows(0).Item("GroupId")), "1", datEmployee.Rows(0).Item("GroupId"))


                ' A single difference in any listed field sets the flag; for example, a GroupId
                ' going from "1" to "2" alone re-queues access. The name is compared untrimmed and
                ' the code trimmed. AttendanceLocationId is not part of the comparison.
                If EmployeeNameOld <> objEmployee.EmployeeName Or EmployeeCodeOld <> Trim(objEmployee.EmployeeCode) Or LocationOld <> objEmployee.Location Or VerificationTypeOld <> objEmployee.VerificationType Or RoleOld <> objEmployee.Role _
                   Or EmployeeRFIDNumberOld <> objEmployee.EmployeeRFIDNumber Or objEmployee.ExpiryFrom <> ExpiryFromOld Or objEmployee.ExpiryTo <> ExpiryToOld Or objEmployee.GroupId <> GroupIdOld Then
                    AccessDetasilsChanged = True
                End If


                ' A blank incoming device password means "keep the stored one", so it counts as a
                ' change only when a non-empty value differs from the stored value.
                If objEmployee.EmployeeDevicePassword <> "" And EmployeeDevicePasswordOld <> objEmployee.EmployeeDevicePassword Then
                    AccessDetasilsChanged = True
                End If

                Dim strQuery As String
                ' NewCommand binds the eleven base values as p0 to p10 in text order. The optional
                ' RFID and password clauses append their "?" and value in the same order, and
                ' EmployeeId is bound last to match the WHERE. For example, RFID "123" with no
                ' password gives p11 = RFID and p12 = EmployeeId. CommandText is reassigned at the
                ' end because NewCommand stored only the base text.
                strQuery = "Update Employees set    EmployeeName=?,EmployeeCode=?,StringCode=?,NumericCode=?,AttendanceLocationId=?,Location=?,Role=?,VerificationType=?,ExpiryFrom=?, ExpiryTo=?, GroupId = ? "
                OleDbCommand = NewCommand(strQuery, Trim(objEmployee.EmployeeName), Trim(objEmployee.EmployeeCode), objEmployee.StringCode, objEmployee.NumericCode, objEmployee.AttendanceLocationId, Trim(objEmployee.Location), objEmployee.Role, objEmployee.VerificationType, objEmployee.ExpiryFrom, objEmployee.ExpiryTo, objEmployee.GroupId)
                ' An empty or Nothing RFID leaves the stored number unchanged instead of clearing
                ' it.
                If String.IsNullOrEmpty(objEmployee.EmployeeRFIDNumber) = False Then
                    strQuery = strQuery & ",EmployeeRFIDNumber=? "
                    AddParameter(OleDbCommand, objEmployee.EmployeeRFIDNumber)
                End If
                If objEmployee.EmployeeDevicePassword <> "" Then
                    strQuery = strQuery & ",EmployeeDevicePassword=? "
                    AddParameter(OleDbCommand, objEmployee.EmployeeDevicePassword)
                End If
                strQuery = strQuery & " where(EmployeeId = ?)"
                AddParameter(OleDbCommand, objEmployee.EmployeeId)
                OleDbCommand.CommandText = strQuery
                objDB.MyExecuteNonQuery(OleDbCommand)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDB.UnloadDB()
            End Try

        End Sub
        ''' <summary>
        ''' Only a name or code change re-queues device access here. Location, role, expiry, RFID and device
        ''' password are not touched by this update.
        ''' </summary>
        Public Shared Sub UpdateEmployeeByIdForAttendance(ByVal objEmployee As Data.Master.Employee, ByRef AccessDetasilsChanged As Boolean, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
            Dim objDB As New DBConnect()
            Try
                objErrorObj.Message = ValidateEmployeeForAttendance(objEmployee)
                If objErrorObj.Message <> "" Then
                    objDB.UnloadDB()
                    Exit Sub
                End If
                If ForValidation = True Then
                    objDB.UnloadDB()
                    Exit Sub
                End If

                CommonFunctions.BreakStringIntoStringandNumber(objEmployee.EmployeeCode, objEmployee.StringCode, objEmployee.NumericCode)

                Dim datEmployee As New DataTable
                ' Only name and code are read, since those are the only fields this update
                ' compares.
                Dim OleDbCommand As OleDb.OleDbCommand = NewCommand("select EmployeeName,EmployeeCode from Employees where EmployeeId=? ", objEmployee.EmployeeId)
                objDB.MyTableFill(OleDbCommand, datEmployee)

                Dim EmployeeNameOld As String = IIf(IsDBNull(datEmployee.Rows(0).Item("EmployeeName")), "", datEmployee.Rows(0).Item("EmployeeName"))

                ' ToString turns a DBNull code into "", so a missing stored code differs from any
                ' non-empty input.
                If EmployeeNameOld <> objEmployee.EmployeeName Or datEmployee.Rows(0).Item("EmployeeCode").ToString <> Trim(objEmployee.EmployeeCode) Then
                    AccessDetasilsChanged = True
                End If


                Dim strQuery As String
                ' Sixteen placeholders: fifteen SET values in order, then EmployeeId for the
                ' WHERE. AttendanceLocationId is trimmed here, unlike in UpdateEmployeeById.
                strQuery = "Update Employees set    EmployeeName=?,EmployeeCode=?,StringCode=?,NumericCode=?,AttendanceLocationId=?,Department=?,Designation=?,DefaultShiftCode=?, ReportingTo=?, WeeklyOff1 = ?, WeeklyOff2 = ?, WeeklyOffDays = ?, AllPunchConsideration = ?, WorkStatus=?, OverTimeApplicable=? where (EmployeeId = ?)"
                OleDbCommand = NewCommand(strQuery, Trim(objEmployee.EmployeeName), Trim(objEmployee.EmployeeCode), objEmployee.StringCode, objEmployee.NumericCode, Trim(objEmployee.AttendanceLocationId), objEmployee.Department, objEmployee.Designation, objEmployee.DefaultShiftCode, objEmployee.ReportingTo, objEmployee.WeeklyOff1, objEmployee.WeeklyOff2, objEmployee.WeeklyOffDays, objEmployee.AllPunchConsideration, objEmployee.WorkStatus, objEmployee.OverTimeApplicable, objEmployee.EmployeeId)
                objDB.MyExecuteNonQuery(OleDbCommand)
                ' As on insert, the new password is stored only in the form returned by
                ' getEncryptedPassword, and an empty value keeps the existing one.
                If objEmployee.Password <> "" Then
                    objEmployee.Password = EncryptPassword.getEncryptedPassword(objEmployee.Password)
                    SetCommandText(OleDbCommand, "Update Employees set Password=? where EmployeeId=? ", objEmployee.Password, objEmployee.EmployeeId)
                    objDB.MyExecuteNonQuery(OleDbCommand)
                End If
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDB.UnloadDB()
            End Try

        End Sub
        ''' <summary>
        ''' Rebuilds the employee's device queue in DeviceEmployees. Unsent Adds are dropped, every
        ''' existing row is marked for deletion, and then, for each device at each location linked
        ''' in LocationEmployees, old rows are removed and one fresh pending Add is inserted. For
        ''' example, with links to L1 (devices D1 and D2) and an earlier enrollment on D3 elsewhere,
        ''' D1 and D2 end with a pending Add and D3 keeps a pending Delete. EmployeeCode and Role
        ''' must already be set on objEmployee, because they are copied into the new rows.
        ''' </summary>
        Public Shared Sub UpdateEmployeeAccess(ByVal objEmployee As Data.Master.Employee, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj)
            Dim objDb As New DBConnect
            Try
                ' An Add that is still Pending has not been sent, so it is removed outright
                ' instead of being turned into a Delete.
                Dim OledbCommand As OleDb.OleDbCommand = NewCommand("Delete from DeviceEmployees where Status='Pending' and Command='Add' and EmployeeId=?", objEmployee.EmployeeId)
                objDb.MyExecuteNonQuery(OledbCommand)
                ' Every remaining row becomes a pending Delete stamped with the local time in
                ' invariant "yyyy-MM-dd HH:mm:ss". Rows for devices the employee still uses are
                ' replaced in the loop below.
                OledbCommand = NewCommand("Update DeviceEmployees set Status='Pending', Command='Delete', IsDirtyDateTime=? where EmployeeId=?", DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), objEmployee.EmployeeId)
                objDb.MyExecuteNonQuery(OledbCommand)
                Dim objDevicesLocationsDT As New DataTable
                ' The device targets come from LocationEmployees, which is why callers rewrite
                ' those links before calling this.
                OledbCommand = NewCommand("select LocationId from LocationEmployees where EmployeeId=?", objEmployee.EmployeeId)
                objDb.MyTableFill(OledbCommand, objDevicesLocationsDT)
                For Each objDevicesLocationDR In objDevicesLocationsDT.Rows
                    Dim objDevicesDT As New DataTable
                    OledbCommand = NewCommand("select DeviceId from Devices where LocationId=? ", objDevicesLocationDR("LocationId"))
                    objDb.MyTableFill(OledbCommand, objDevicesDT)
                    For Each objDeviceDR In objDevicesDT.Rows
                        ' Rows are removed both by EmployeeId and by EmployeeCode for this device,
                        ' so a row held under the same code for a different id cannot remain next
                        ' to the new Add.
                        OledbCommand = NewCommand("Delete from  DeviceEmployees where EmployeeId=? and DeviceId=?", objEmployee.EmployeeId, objDeviceDR("DeviceId"))
                        objDb.MyExecuteNonQuery(OledbCommand)
                        OledbCommand = NewCommand("Delete from  DeviceEmployees where EmployeeCode=? and DeviceId=?", objEmployee.EmployeeCode, objDeviceDR("DeviceId"))
                        objDb.MyExecuteNonQuery(OledbCommand)

                        ' SyncDate is written as an empty string, and Command/Status are the fixed
                        ' 'Add'/'Pending' literals; only the device, id, code, role and timestamp
                        ' are bound.
                        OledbCommand = NewCommand("insert into DeviceEmployees (DeviceId,EmployeeId,EmployeeCode, Role, IsDirtyDateTime, SyncDate, Command, Status) values (?,?,?, ?, ?, '', 'Add', 'Pending')", objDeviceDR("DeviceId"), objEmployee.EmployeeId, objEmployee.EmployeeCode, objEmployee.Role, DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture))
                        objDb.MyExecuteNonQuery(OledbCommand)

                    Next
                Next
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDb.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Stores the face image as the single EmployeesBio row with BioName 'AI' for this code,
        ''' then re-queues device access so devices receive it.
        ''' </summary>
        Public Shared Sub UpdateEmployeePhoto(ByRef objEmployee As Data.Master.Employee, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj)
            Dim objDb As New DBConnect
            Try
                Dim OleDbcommand As New OleDb.OleDbCommand
                ' The count result is compared with the text "0": zero matches inserts a new row,
                ' any other count updates the existing 'AI' row.
                SetCommandText(OleDbcommand, "select count(1) from EmployeesBio where BioName='AI' and EmployeeCode=?", objEmployee.EmployeeCode)
                If objDb.MyExecuteScalar(OleDbcommand) = "0" Then
                    SetCommandText(OleDbcommand, "insert into EmployeesBio (EmployeeCode, BioName, BioDescription, Bio) values (?,'AI','AI Face',?)", objEmployee.EmployeeCode, objEmployee.Photo)
                    objDb.MyExecuteNonQuery(OleDbcommand)
                Else
                    SetCommandText(OleDbcommand, "Update  EmployeesBio set Bio=?  where EmployeeCode = ? and BioName = 'AI' ", objEmployee.Photo, objEmployee.EmployeeCode)
                    objDb.MyExecuteNonQuery(OleDbcommand)
                End If
                ' Errors inside UpdateEmployeeAccess are written to objErrorObj without throwing,
                ' so they do not reach the Catch here.
                UpdateEmployeeAccess(objEmployee, objErrorObj)
            Catch ex As Exception
                ' A new ErrorObj replaces the caller's object through ByRef, so an error object
                ' the caller kept elsewhere does not receive this message.
                objErrorObj = New eBioServerLibrary.Data.Common.ErrorObj
                objErrorObj.Message = ex.Message
            Finally
                objDb.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Returns the id of the first row with the given code as text. It returns "" both when no
        ''' row matches and when the query fails, so objError is the only way to tell the two apart.
        ''' The Return inside Try still runs Finally.
        ''' </summary>
        Public Shared Function GetEmployeeIdByCode(ByVal EmployeeCode As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj) As String
            Dim objDb As New DBConnect
            Try
                Dim objOleDbcommand As New OleDbCommand
                Dim objDataTable As New DataTable
                SetCommandText(objOleDbcommand, "select EmployeeId from Employees where EmployeeCode= ?", EmployeeCode)
                objDb.MyTableFill(objOleDbcommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    Return objDataTable.Rows(0).Item(0).ToString
                Else
                    Return ""
                End If

            Catch ex As Exception
                ' On failure a new ErrorObj is assigned through ByRef, and the final Return ""
                ' supplies the result.
                objError = New eBioServerLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Returns True if the code exists and, for a restricted user, if the employee's attendance
        ''' location is among that user's UserLocations. UserLocation acts only as a switch here:
        ''' any non-empty value turns on the filter, and UserId supplies its parameter.
        ''' </summary>
        Public Shared Function IsEmployeeAccessible(ByVal EmployeeCode As String, ByVal UserLocation As String, ByVal UserId As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj) As Boolean
            Dim objDb As New DBConnect
            Try
                Dim objOleDbcommand As New OleDbCommand
                Dim objDataTable As New DataTable
                SetCommandText(objOleDbcommand, "select 1 from Employees  where EmployeeCode= ? ", EmployeeCode)
                ' The clause and its parameter are appended together, so the UserId binds to the
                ' second "?" after the code.
                If UserLocation <> "" Then
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText & " and AttendanceLocationId in (select LocationId from UserLocations where UserId=?) "
                    AddParameter(objOleDbcommand, UserId)
                End If
                objDb.MyTableFill(objOleDbcommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    objDb.UnloadDB()
                    Return True
                Else
                    Return False
                End If

            Catch ex As Exception
                objError = New eBioServerLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return False
        End Function
        ''' <summary>
        ''' The reverse of GetEmployeeIdByCode, with the same convention: "" for both not found and
        ''' failure, with the error only in objError.
        ''' </summary>
        Public Shared Function GetEmployeeCodeById(ByVal EmployeeId As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj) As String
            Dim objDb As New DBConnect
            Try
                Dim objOleDbcommand As New OleDbCommand
                Dim objDataTable As New DataTable
                SetCommandText(objOleDbcommand, "select EmployeeCode from Employees where EmployeeId= ?", EmployeeId)
                objDb.MyTableFill(objOleDbcommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    Return objDataTable.Rows(0).Item(0).ToString
                Else
                    Return ""
                End If

            Catch ex As Exception
                objError = New eBioServerLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Returns the matching rows; the table is empty when the code is unknown or the query
        ''' fails, and a failure also replaces objError with a new instance.
        ''' </summary>
        Public Shared Function GetEmployeeDetails(ByVal EmployeeCode As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj) As DataTable
            Dim objDb As New DBConnect
            Dim objDatatable As New DataTable
            Try
                Dim objOleDbcommand As New OleDbCommand
                SetCommandText(objOleDbcommand, "select EmployeeId, EmployeeName,Location,Role, VerificationType, ExpiryFrom, ExpiryTo, GroupId from Employees where EmployeeCode= ?", EmployeeCode)
                objDb.MyTableFill(objOleDbcommand, objDatatable)

            Catch ex As Exception
                objError = New eBioServerLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return objDatatable
        End Function
        ''' <summary>
        ''' Removes an employee identified by code, together with dependent rows. Device rows are
        ''' not deleted; they are marked as pending Deletes so the devices are told to remove the
        ''' user. ForValidation stops after the access check. Each statement runs on its own, and an
        ''' exception ends the sequence at that step, with its message placed in a new ErrorObj.
        ''' </summary>
        Public Shared Sub DeleteEmployee(ByVal EmployeeCode As String, ByVal UserLocation As String, ByVal UserId As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
            Dim objDb As New DBConnect
            Try
                Dim objOleDbcommand As New OleDbCommand
                Dim objDatatable As New DataTable
                Dim EmployeeId As String = "0"
                Dim LocationId As String = "0"
                ' Id and attendance location default to "0" when the code is unknown; the access
                ' check and the id-keyed deletes below then use "0".
                SetCommandText(objOleDbcommand, "select EmployeeId, AttendanceLocationId from Employees  where EmployeeCode= ?", EmployeeCode)
                objDb.MyTableFill(objOleDbcommand, objDatatable)
                If objDatatable.Rows.Count > 0 Then
                    EmployeeId = objDatatable.Rows(0).Item("EmployeeId")
                    LocationId = objDatatable.Rows(0).Item("AttendanceLocationId")

                End If
                ' For a restricted user the employee's attendance location must appear in
                ' UserLocations; otherwise the method stops before any delete and sets the message
                ' on the caller's existing ErrorObj.
                If UserLocation <> "" Then
                    objDatatable = New DataTable
                    SetCommandText(objOleDbcommand, "select 1 from UserLocations  where UserId= ? and LocationId=?", UserId, LocationId)
                    objDb.MyTableFill(objOleDbcommand, objDatatable)
                    If objDatatable.Rows.Count = 0 Then
                        objError.Message = "Employee not accessible."
                        Exit Sub
                    End If
                End If
                If ForValidation = True Then
                    Exit Sub
                End If
                ' The link tables go first: location links, then manager links in both directions,
                ' so the employee is removed both as a subordinate and as a manager.
                SetCommandText(objOleDbcommand, "Delete from LocationEmployees where EmployeeId= ?", EmployeeId)
                objDb.MyExecuteNonQuery(objOleDbcommand)
                SetCommandText(objOleDbcommand, "Delete from EmployeeManagers where EmployeeId= ? or ManagerId=?", EmployeeId, EmployeeId)
                objDb.MyExecuteNonQuery(objOleDbcommand)
                ' The command is updated instead of deleted so device synchronisation still sees a
                ' pending Delete for this code after the employee row is gone.
                SetCommandText(objOleDbcommand, "Update DeviceEmployees set Status='Pending', Command='Delete'  where EmployeeCode= ?", EmployeeCode)
                objDb.MyExecuteNonQuery(objOleDbcommand)
                SetCommandText(objOleDbcommand, "Delete from EmployeesBio where EmployeeCode= ?", EmployeeCode)
                objDb.MyExecuteNonQuery(objOleDbcommand)
                ' The employee row is deleted by code, while the attendance tables that follow are
                ' keyed by the id captured before it was removed.
                SetCommandText(objOleDbcommand, "Delete from Employees where EmployeeCode= ?", EmployeeCode)
                objDb.MyExecuteNonQuery(objOleDbcommand)
                SetCommandText(objOleDbcommand, "Delete from AttendanceRegister where EmployeeId= ?", EmployeeId)
                objDb.MyExecuteNonQuery(objOleDbcommand)
                SetCommandText(objOleDbcommand, "Delete from EmployeeLeaveLimits where EmployeeId= ?", EmployeeId)
                objDb.MyExecuteNonQuery(objOleDbcommand)
                SetCommandText(objOleDbcommand, "Delete from Leaves where EmployeeId= ?", EmployeeId)
                objDb.MyExecuteNonQuery(objOleDbcommand)
                SetCommandText(objOleDbcommand, "Delete from OutDuties where EmployeeId= ?", EmployeeId)
                objDb.MyExecuteNonQuery(objOleDbcommand)
                SetCommandText(objOleDbcommand, "Delete from ShiftSchedule where EmployeeId= ?", EmployeeId)
                objDb.MyExecuteNonQuery(objOleDbcommand)
                SetCommandText(objOleDbcommand, "Delete from CompOffs where EmployeeId= ?", EmployeeId)
                objDb.MyExecuteNonQuery(objOleDbcommand)
            Catch ex As Exception
                objError = New eBioServerLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                objDb.UnloadDB()
            End Try

        End Sub
        ''' <summary>
        ''' Loads the employee list for a management grid into objdataview and returns "" on success
        ''' or the error text on failure. With no declared return type, the function returns Object.
        ''' Location "0" means all locations. For a restricted user, results are further limited to
        ''' that user's locations, so a requested location outside them yields an empty view.
        ''' </summary>
        Public Shared Function GetEmployeeDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal Location As String, ByVal UserLocation As String, ByVal UserId As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj, _
              Optional ByVal AscDesc As String = " asc")
            Dim objDb As New DBConnect

            Try
                Dim objOleDbcommand As New OleDbCommand
                ' The inner join on Locations leaves out employees whose AttendanceLocationId has
                ' no Locations row. The left join keeps employees whose verification type has no
                ' name, with VerificationTypeName as null.
                objOleDbcommand.CommandText = "SELECT Employees.EmployeeCode,Employees.Role,Employees.VerificationType,Employees.EmployeeName, Locations.Code as AttendanceLocation, Employees.AttendanceLocationId, Employees.Location,  Employees.EmployeeId,  Employees.EmployeeRFIDNumber,Employees.ExpiryFrom, Employees.ExpiryTo,Employees.GroupId, Employees.StringCode, Employees.NumericCode,VerificationType.Name as VerificationTypeName " _
                & " FROM Employees left outer join VerificationType on Employees.VerificationType=VerificationType.Code " _
                & " inner join Locations on  Employees.AttendanceLocationId=Locations.Id "
                ' Example: Location "5", a non-empty UserLocation and UserId "u1" give "where
                ' AttendanceLocationId=? and ... UserId=?" with p0 = "5" and p1 = "u1". With
                ' Location "0" and UserLocation "", no WHERE is added.
                If Location <> "0" Then
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText & " where Employees.AttendanceLocationId =? "
                    AddParameter(objOleDbcommand, Location)
                    If UserLocation <> "" Then
                        objOleDbcommand.CommandText = objOleDbcommand.CommandText & " and Employees.AttendanceLocationId in ( select LocationId from UserLocations where UserId=?) "
                        AddParameter(objOleDbcommand, UserId)
                    End If
                ElseIf UserLocation <> "" Then
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText & " where Employees.AttendanceLocationId in ( select LocationId from UserLocations where UserId=?) "
                    AddParameter(objOleDbcommand, UserId)
                End If
                ' Both sort keys take the same direction from SortDirection, ordering by the
                ' StringCode and NumericCode columns filled from EmployeeCode on save.
                objOleDbcommand.CommandText = objOleDbcommand.CommandText & " order by StringCode" & SortDirection(AscDesc) & " ,NumericCode " & SortDirection(AscDesc)
                Dim objdataset As New DataSet
                objDb.MyFill(objOleDbcommand, objdataset)
                objdataview = objdataset.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Attendance list variant with an optional WorkStatus filter and the same location and
        ''' user restrictions. Returns "" or the error text, and passes the data back through
        ''' objdataview.
        ''' </summary>
        Public Shared Function GetAttendanceEmployeeDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByVal Status As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj, _
              Optional ByVal AscDesc As String = " asc")
            Dim objDb As New DBConnect

            Try
                Dim objOleDbcommand As New OleDbCommand
                Dim Fields As String = "EmployeeId,EmployeeName,EmployeeCode,StringCode,NumericCode,Department,LastPunch,LastPunchDeviceId,LastPunchDirection,ExpiryFrom,ExpiryTo,GroupId,Designation,DefaultShiftCode,ReportingTo,WeeklyOff1,WeeklyOff2,WeeklyOffDays,AllPunchConsideration,WorkStatus,Password,OverTimeApplicable,AttendanceLocationId, Locations.Code as AttendanceLocation"
                ' Because each later clause checks whether "where" is already present, the filters
                ' can be combined in any subset. Parameters are appended in the same order as
                ' their clauses: Status, then LocationId, then UserId.
                If Status <> "" Then
                    objOleDbcommand.CommandText = "SELECT " & Fields & "  FROM Employees inner join Locations on Employees.AttendanceLocationId=Locations.Id where WorkStatus=?"
                    AddParameter(objOleDbcommand, Status)
                Else
                    objOleDbcommand.CommandText = "SELECT " & Fields & "  FROM Employees  inner join Locations on Employees.AttendanceLocationId=Locations.Id  "
                End If

                If LocationId <> "0" Then
                    ' The test is case-sensitive and relies on the base text containing lowercase
                    ' "where" only when the Status clause was added; the field list and joins
                    ' contain no such word.
                    If objOleDbcommand.CommandText.Contains("where") Then
                        objOleDbcommand.CommandText = objOleDbcommand.CommandText & " and AttendanceLocationId=? "
                    Else
                        objOleDbcommand.CommandText = objOleDbcommand.CommandText & " where AttendanceLocationId=? "
                    End If
                    AddParameter(objOleDbcommand, LocationId)
                End If
                If UserLocation <> "" Then
                    If objOleDbcommand.CommandText.Contains("where") Then
                        objOleDbcommand.CommandText = objOleDbcommand.CommandText & " and AttendanceLocationId  in ( select  LocationId from UserLocations where UserId=?) "
                    Else
                        objOleDbcommand.CommandText = objOleDbcommand.CommandText & " where AttendanceLocationId  in ( select  LocationId from UserLocations where UserId=?) "
                    End If
                    AddParameter(objOleDbcommand, UserId)

                End If

                objOleDbcommand.CommandText = objOleDbcommand.CommandText & " order by StringCode" & SortDirection(AscDesc) & " ,NumericCode " & SortDirection(AscDesc)
                Dim objdataset As New DataSet
                objDb.MyFill(objOleDbcommand, objdataset)
                objdataview = objdataset.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return ""
        End Function


        ''' <summary>
        ''' Returns full employee rows plus the attendance location code, filtered by location, user
        ''' restriction and optionally a single code. The result is a new DataTable assigned through
        ''' ByRef, and the function returns "" or the error text.
        ''' </summary>
        Public Shared Function GetAttendanceEmployees(ByRef dtEmployees As DataTable, ByVal EmployeeCode As String, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj, _
            Optional ByVal AscDesc As String = " asc")
            Dim objDb As New DBConnect

            Try
                Dim objOleDbcommand As New OleDbCommand
                objOleDbcommand.CommandText = "SELECT Locations.Code as AttendanceLocation, Employees.* " _
                & " FROM Employees inner join Locations on Employees.AttendanceLocationId=Locations.Id "
                If LocationId <> "0" Then
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText & " where AttendanceLocationId=? "
                    AddParameter(objOleDbcommand, LocationId)
                    If UserLocation <> "" Then
                        objOleDbcommand.CommandText = objOleDbcommand.CommandText & " and AttendanceLocationId  in ( select  LocationId from UserLocations where UserId=?) "
                        AddParameter(objOleDbcommand, UserId)
                    End If
                ElseIf UserLocation <> "" Then
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText & " where AttendanceLocationId  in ( select  LocationId from UserLocations where UserId=?) "
                    AddParameter(objOleDbcommand, UserId)
                End If
                ' The code filter is checked last, so its parameter follows any LocationId and
                ' UserId already bound, matching the order of the "?" in the text.
                If EmployeeCode <> "" Then
                    If objOleDbcommand.CommandText.Contains("where") Then
                        objOleDbcommand.CommandText = objOleDbcommand.CommandText & " and EmployeeCode=?"
                    Else
                        objOleDbcommand.CommandText = objOleDbcommand.CommandText & " where EmployeeCode=?"
                    End If
                    AddParameter(objOleDbcommand, EmployeeCode)

                End If
                objOleDbcommand.CommandText = objOleDbcommand.CommandText & " order by StringCode" & SortDirection(AscDesc) & " ,NumericCode " & SortDirection(AscDesc)
                ' The caller's table reference is replaced before filling, so rows from an earlier
                ' call are not carried over.
                dtEmployees = New DataTable
                objDb.MyTableFill(objOleDbcommand, dtEmployees)
            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return ""
        End Function


        ''' <summary>
        ''' Returns the first failing rule's message, or "" when all pass, including a uniqueness
        ''' check against the database. VB's Trim and Len treat Nothing as empty, so a missing name
        ''' fails the first rule instead of throwing.
        ''' </summary>
        Public Shared Function ValidateEmployee(ByRef objEmployee As Data.Master.Employee) As String
            If Trim(objEmployee.EmployeeName) = "" Then
                Return "Please enter Employee Full Name."
            ElseIf Len(objEmployee.EmployeeName) > 250 Then
                Return "Please enter Employee Full Name with less than 250 characters."
            ElseIf Trim(objEmployee.EmployeeCode) = "" Then
                Return "Please enter Employee Code ."
            ElseIf Len(objEmployee.EmployeeCode) > 50 Then
                Return "Please enter Employee Code with less than 50 characters."
            ElseIf Len(objEmployee.GroupId) > 25 Then
                Return "Please enter GroupId with less than 25 characters."
            ElseIf Trim(objEmployee.EmployeeCode) = "0" Then
                Return "Employee Code Can't be '0'."
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.EmployeeName) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.EmployeeCode) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.Location) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.GroupId) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.EmployeeRFIDNumber) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"

            Else
                Dim objDb As New DBConnect

                Try
                    ' Another row with the same trimmed code but a different id is a duplicate.
                    ' For a new employee the id is "0" or "", so any existing row with that code
                    ' counts. A database exception is returned as the validation message, so the
                    ' save stops in the same way.
                    Dim OleDbCommand As OleDb.OleDbCommand = NewCommand("Select EmployeeId From Employees Where ( EmployeeCode=  ? ) and EmployeeId <> ? ", Trim(objEmployee.EmployeeCode), objEmployee.EmployeeId)
                    Dim dt As New DataTable
                    objDb.MyTableFill(OleDbCommand, dt)
                    If dt.Rows.Count > 0 Then
                        Return "Employee Code or Device Code already exists."
                    End If
                Catch ex As Exception
                    Return ex.Message
                Finally
                    objDb.UnloadDB()
                End Try
            End If
            Return ""
        End Function
        ''' <summary>
        ''' Validation for the attendance fields. Length and special-character checks come first,
        ''' then the weekday and flag ranges, and last the database checks for a duplicate code and
        ''' for existing ReportingTo managers. The first failure's message is returned, and "" means
        ''' valid.
        ''' </summary>
        Public Shared Function ValidateEmployeeForAttendance(ByVal objEmployee As Data.Master.Employee) As String
            If Trim(objEmployee.EmployeeName) = "" Then
                Return "Please enter Employee Full Name."
            ElseIf Len(objEmployee.EmployeeName) > 250 Then
                Return "Please enter Employee Full Name with less than 250 characters."
            ElseIf Trim(objEmployee.EmployeeCode) = "" Then
                Return "Please enter Employee Code ."
            ElseIf Len(objEmployee.EmployeeCode) > 50 Then
                Return "Please enter Employee Code with less than 50 characters."
            ElseIf Trim(objEmployee.Department) = "" Then
                Return "Please enter Department ."
            ElseIf Len(objEmployee.Department) > 50 Then
                Return "Please enter Department with less than 50 characters."
            ElseIf Trim(objEmployee.Designation) = "" Then
                Return "Please enter Designation ."
            ElseIf Len(objEmployee.Designation) > 50 Then
                Return "Please enter Designation with less than 50 characters."
            ElseIf Len(objEmployee.EmployeeDevicePassword) > 6 Then
                Return "Please enter device Password with less than 6 characters."
            ElseIf Len(objEmployee.DefaultShiftCode) > 2 Then
                Return "Please enter Default Shift Code with less than 2 characters."
            ElseIf Len(objEmployee.ReportingTo) > 500 Then
                Return "Please enter ReportingTo with less than 500 characters."
            ElseIf Len(objEmployee.Password) > 50 Then
                Return "Please enter Password with less than 50 characters."
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.EmployeeName) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.EmployeeCode) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.Department) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.EmployeeDevicePassword) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.Designation) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.DefaultShiftCode) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objEmployee.ReportingTo) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"

            Else
                Dim intWeekday As Integer

                ' Each weekly off is optional; when given, it must convert with CInt and fall in 0
                ' to 6, so "7" or "x" is rejected.
                If objEmployee.WeeklyOff1 <> "" Then
                    Try
                        intWeekday = CInt(objEmployee.WeeklyOff1)
                    Catch ex As Exception
                        Return "Invalid Weekly Off1"
                    End Try
                    If intWeekday < 0 Or intWeekday > 6 Then
                        Return "Invalid Weekly Off1"
                    End If
                End If
                If objEmployee.WeeklyOff2 <> "" Then
                    Try
                        intWeekday = CInt(objEmployee.WeeklyOff2)
                    Catch ex As Exception
                        Return "Invalid Weekly Off2"
                    End Try
                    If intWeekday < 0 Or intWeekday > 6 Then
                        Return "Invalid Weekly Off2"
                    End If
                End If
                ' WeeklyOffDays is a comma list in which every non-empty entry must be one of "1"
                ' to "5". Empty entries are skipped, so "1,3," passes and "1,6" fails.
                Dim varWeekdays As String() = objEmployee.WeeklyOffDays.Split(",")
                Dim intDayCount As Integer = 0
                Do While intDayCount < varWeekdays.Length
                    If varWeekdays(intDayCount) <> "" Then
                        If varWeekdays(intDayCount) <> "1" And varWeekdays(intDayCount) <> "2" And varWeekdays(intDayCount) <> "3" And varWeekdays(intDayCount) <> "4" And varWeekdays(intDayCount) <> "5" Then
                            Return "Invalid Weekly Off 2 Weeks"
                        End If

                    End If
                    intDayCount = intDayCount + 1
                Loop

                ' AllPunchConsideration and OverTimeApplicable accept only "" or "1". WorkStatus
                ' has no empty option and must be exactly "w" or "r".
                If objEmployee.AllPunchConsideration <> "" And objEmployee.AllPunchConsideration <> "1" Then
                    Return "Invalid All Attendance Punch"
                ElseIf objEmployee.WorkStatus <> "w" And objEmployee.WorkStatus <> "r" Then
                    Return "Invalid Work Status"
                ElseIf objEmployee.OverTimeApplicable <> "" And objEmployee.OverTimeApplicable <> "1" Then
                    Return "Invalid Is Overtime Applicable"
                Else
                    Dim objDb As New DBConnect

                    Try
                        Dim OleDbCommand As OleDb.OleDbCommand = NewCommand("Select EmployeeId From Employees Where ( EmployeeCode=  ? ) and EmployeeId <> ? ", Trim(objEmployee.EmployeeCode), objEmployee.EmployeeId)
                        Dim dt As New DataTable
                        objDb.MyTableFill(OleDbCommand, dt)
                        If dt.Rows.Count > 0 Then
                            objDb.UnloadDB()
                            Return "Employee Code or Device Code already exists."
                        End If
                        ' Each non-empty code in ReportingTo must exist as an employee. "M1,,M2"
                        ' checks M1 and M2, and the first missing code stops validation.
                        Dim splManagers As String() = objEmployee.ReportingTo.Split(",")
                        For Each EachManager As String In splManagers
                            If EachManager <> "" Then
                                dt = New DataTable
                                SetCommandText(OleDbCommand, "Select 1 From Employees Where  EmployeeCode=  ? ", EachManager)
                                objDb.MyTableFill(OleDbCommand, dt)
                                If dt.Rows.Count = 0 Then
                                    objDb.UnloadDB()
                                    Return "ReportingTo Manager code does'nt exists."
                                End If

                            End If
                        Next

                    Catch ex As Exception
                        Return ex.Message
                    Finally
                        objDb.UnloadDB()
                    End Try
                End If
                Return ""
            End If
        End Function
        ''' <summary>
        ''' Returns the employee's biometric names as a comma-wrapped list. For example, rows AI and
        ''' FP give ",AI,FP,", and no rows give ",". The surrounding commas let a caller test a name
        ''' with Contains(",AI,") without matching part of a longer name. On failure the error text
        ''' is returned in the same string.
        ''' </summary>
        Public Shared Function GetEmployeeBiometricList(ByVal EmployeeCode As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj) As String
            Dim objDb As New DBConnect
            Dim strEmployeeBiometricList As String = ","
            Try
                Dim objOleDbcommand As New OleDbCommand
                SetCommandText(objOleDbcommand, "SELECT BioName  FROM EmployeesBio where EmployeeCode=?", EmployeeCode)
                Dim objDataTable As New DataTable
                objDb.MyTableFill(objOleDbcommand, objDataTable)

                For Each objDataRow In objDataTable.Rows
                    strEmployeeBiometricList = strEmployeeBiometricList + objDataRow(0) + ","
                Next

            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return strEmployeeBiometricList
        End Function

        ''' <summary>
        ''' Returns the Bio of the employee's 'AI' row, or "" when there is none. Failure returns
        ''' the error text through the same return value, so callers must check objError to tell it
        ''' apart from image data.
        ''' </summary>
        Public Shared Function GetEmployeeAIFace(ByVal EmployeeCode As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj) As String
            Dim objDb As New DBConnect
            Dim strAIFace As String = ""
            Try
                Dim objOleDbcommand As New OleDbCommand

                SetCommandText(objOleDbcommand, "SELECT Bio  FROM EmployeesBio where EmployeeCode=? and BioName='AI'", EmployeeCode)
                Dim objDataTable As New DataTable
                objDb.MyTableFill(objOleDbcommand, objDataTable)
                If objDataTable.Rows.Count > 0 Then
                    strAIFace = objDataTable.Rows(0)(0)
                Else
                    strAIFace = ""
                End If

            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return strAIFace
        End Function
        ''' <summary>
        ''' Code and name list with the same location and user filtering as the grid queries; the
        ''' table is replaced through ByRef, and the return is "" or the error text.
        ''' </summary>
        Public Shared Function GetEmployeeCodes(ByRef objDataTable As DataTable, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj)
            Dim objDb As New DBConnect

            Try
                Dim objOleDbcommand As New OleDbCommand
                objOleDbcommand.CommandText = "SELECT EmployeeCode,EmployeeName  FROM Employees"
                If LocationId <> "0" Then
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText & " where Employees.AttendanceLocationId =? "
                    AddParameter(objOleDbcommand, LocationId)
                    If UserLocation <> "" Then
                        objOleDbcommand.CommandText = objOleDbcommand.CommandText & " and Employees.AttendanceLocationId in ( select LocationId from UserLocations where UserId=?) "
                        AddParameter(objOleDbcommand, UserId)
                    End If
                ElseIf UserLocation <> "" Then
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText & " where Employees.AttendanceLocationId in ( select LocationId from UserLocations where UserId=?) "
                    AddParameter(objOleDbcommand, UserId)
                End If

                objDataTable = New DataTable
                objDb.MyTableFill(objOleDbcommand, objDataTable)

            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Finds employees whose code or name contains SearchText, capped at SearchCount rows and
        ''' ordered by code. SearchText is wrapped in "%", so "ab" becomes "%ab%"; under LIKE rules
        ''' any % or _ inside SearchText also act as wildcards.
        ''' </summary>
        Public Shared Function SearchEmployee(ByRef objDataTable As DataTable, ByVal SearchText As String, ByVal SearchCount As Integer, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj)
            Dim objDb As New DBConnect

            Try
                Dim objOleDbcommand As New OleDbCommand
                ' The row cap is placed differently per backend: TOP n at the start for SQL
                ' Server, LIMIT n appended after ORDER BY for MySQL. SearchCount is an Integer, so
                ' only digits are concatenated into the text.
                If objDb.DBType.Contains("MYSQL") Then
                    SetCommandText(objOleDbcommand, "SELECT  EmployeeCode,EmployeeName  FROM Employees where ((EmployeeCode like ?) or  (EmployeeName like ?))", "%" & SearchText & "%", "%" & SearchText & "%")
                Else
                    SetCommandText(objOleDbcommand, "SELECT Top " & SearchCount & " EmployeeCode,EmployeeName  FROM Employees  where ((EmployeeCode like ?) or  (EmployeeName like ?))", "%" & SearchText & "%", "%" & SearchText & "%")
                End If

                ' The base text already has a WHERE, so these filters always join with "and";
                ' their parameters follow the two LIKE patterns in order.
                If LocationId <> "0" Then
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText & " and Employees.AttendanceLocationId =? "
                    AddParameter(objOleDbcommand, LocationId)
                End If
                If UserLocation <> "" Then
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText & " and Employees.AttendanceLocationId in ( select LocationId from UserLocations where UserId=?) "
                    AddParameter(objOleDbcommand, UserId)
                End If
                If objDb.DBType.Contains("MYSQL") Then
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText & " order by EmployeeCode asc Limit " & SearchCount
                Else
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText & " order by EmployeeCode asc "
                End If

                objDataTable = New DataTable
                objDb.MyTableFill(objOleDbcommand, objDataTable)

            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Lists the employees linked to ManagerId in EmployeeManagers, the table AddManagers
        ''' maintains from ReportingTo codes.
        ''' </summary>
        Public Shared Function GetManagerEmployeeCodes(ByRef objDataTable As DataTable, ByVal ManagerId As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj)
            Dim objDb As New DBConnect

            Try
                Dim objOleDbcommand As New OleDbCommand
                SetCommandText(objOleDbcommand, "SELECT Employees.EmployeeCode,Employees.EmployeeName  FROM EmployeeManagers inner join Employees on EmployeeManagers.EmployeeId = Employees.EmployeeId where ManagerId=?", ManagerId)

                objDataTable = New DataTable
                objDb.MyTableFill(objOleDbcommand, objDataTable)
            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Returns the device logs of one code between the two bounds, inclusive as BETWEEN is, in
        ''' ascending log date. The dates are passed as text for the database to compare. If the
        ''' failure happens before the table is created, Nothing is returned; otherwise the table is
        ''' returned, possibly empty.
        ''' </summary>
        Public Shared Function GetEmployeeDeviceLogs(ByVal FromDate As String, ByVal ToDate As String, ByVal EmployeeCode As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj) As DataTable
            Dim objDb As New DBConnect
            Dim objDataTable As DataTable = Nothing
            Try
                Dim objOleDbcommand As New OleDbCommand
                ' with(nolock) is SQL Server table-hint syntax, so it is stripped from the text
                ' for MySQL.
                SetCommandText(objOleDbcommand, "SELECT * from DeviceLogs with(nolock)  where (Logdate  between ? and ?) and  EmployeeCode=? order by  Logdate asc", FromDate, ToDate, EmployeeCode)
                If objDb.DBType.Contains("MYSQL") Then
                    objOleDbcommand.CommandText = objOleDbcommand.CommandText.Replace("with(nolock)", "")
                End If
                objDataTable = New DataTable
                objDb.MyTableFill(objOleDbcommand, objDataTable)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return objDataTable
        End Function

        ''' <summary>
        ''' Returns one row per leave type, with the employee's allowed limit for the given year
        ''' where one exists.
        ''' </summary>
        Public Shared Function GetEmployeeLeaveLimits(ByRef objdataview As DataView, ByVal EmployeeId As String, ByVal Year As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj, Optional ByVal AscDesc As String = " asc")
            Dim objDb As New DBConnect
            Try
                Dim objOleDbcommand As New OleDbCommand
                ' EmployeeId and Year sit in the ON clause, not in a WHERE, so leave types without
                ' a limit row for that employee and year still appear with a null Id and
                ' AllowedLimit instead of being dropped.
                SetCommandText(objOleDbcommand, "select EmployeeLeaveLimits.Id,EmployeeLeaveLimits.AllowedLimit,LeaveTypes.Id as LeaveTypeId, LeaveTypes.Code, LeaveTypes.Name, LeaveTypes.YearlyLimit from LeaveTypes left outer join EmployeeLeaveLimits on (LeaveTypes.Id=EmployeeLeaveLimits.LeaveTypeId and EmployeeId=? and Year=?) order by Code", EmployeeId, Year)
                Dim objDatatset As New DataSet
                objDb.MyFill(objOleDbcommand, objDatatset)
                objdataview = objDatatset.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Unlike most list methods here, the caller's table is filled without first being
        ''' replaced, so the caller must supply it and any rows already in it stay.
        ''' </summary>
        Public Shared Function GetEmployeeLocations(ByRef objdatatable As DataTable, ByVal EmployeeId As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj)
            Dim objDb As New DBConnect
            Try
                Dim objOleDbcommand As New OleDbCommand
                SetCommandText(objOleDbcommand, "SELECT Locations.Code,LocationEmployees.Settings " _
                & " FROM LocationEmployees inner join Locations on LocationId=Locations.Id where LocationEmployees.EmployeeId=? order by Code", EmployeeId)
                objDb.MyTableFill(objOleDbcommand, objdatatable)

            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Returns the stored limit, or "0" when no row exists. A failure returns the error text
        ''' through the same value, so objError must be checked.
        ''' </summary>
        Public Shared Function GetEmployeeLeaveLimit(ByVal EmployeeId As String, ByVal LeaveTypeId As String, ByVal Year As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj) As String
            Dim objDb As New DBConnect
            Dim AllowedLimit As String = "0"
            Try
                Dim objOleDbcommand As New OleDbCommand
                Dim objDatatable As New DataTable
                SetCommandText(objOleDbcommand, "select AllowedLimit from EmployeeLeaveLimits  where LeaveTypeId=? and EmployeeId=? and Year=?", LeaveTypeId, EmployeeId, Year)
                objDb.MyTableFill(objOleDbcommand, objDatatable)
                If objDatatable.Rows.Count > 0 Then
                    AllowedLimit = objDatatable.Rows(0).Item(0)
                End If
            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                objDb.UnloadDB()
            End Try
            Return AllowedLimit
        End Function

        ''' <summary>
        ''' Upserts the allowed limit keyed by employee, year and leave type. The value must convert
        ''' with CInt and be at least 0, so "abc" and "-1" are rejected before any database work.
        ''' </summary>
        Public Shared Sub UpdateEmployeeLeaveLimit(ByRef objEmployeeLeaveLimit As Data.Master.EmployeeLeaveLimit, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj)
            Dim AllowedLimit As Integer
            Try
                AllowedLimit = CInt(objEmployeeLeaveLimit.AllowedLimit)
            Catch ex As Exception
                objErrorObj.Message = "Please enter valid Leave Limit"
                Exit Sub
            End Try

            ' The converted integer is used only for this check; the original AllowedLimit text is
            ' what the update or insert writes.
            If AllowedLimit < 0 Then
                objErrorObj.Message = "Please enter valid Leave Limit"
                Exit Sub
            End If

            Dim objDb As New DBConnect()
            Dim datLeaveLimit As New DataTable
            Try

                Dim OleDbCommand As New OleDb.OleDbCommand
                ' An existing row for the triple is updated by its Id; otherwise a new row is
                ' inserted. A single command object serves both, because SetCommandText resets its
                ' parameters.
                SetCommandText(OleDbCommand, "select Id from EmployeeLeaveLimits where EmployeeId=? and Year=? and LeaveTypeId=? ", objEmployeeLeaveLimit.EmployeeId, objEmployeeLeaveLimit.Year, objEmployeeLeaveLimit.LeaveTypeId)
                objDb.MyTableFill(OleDbCommand, datLeaveLimit)
                If datLeaveLimit.Rows.Count > 0 Then
                    objEmployeeLeaveLimit.Id = datLeaveLimit.Rows(0).Item(0)
                    SetCommandText(OleDbCommand, "Update EmployeeLeaveLimits set AllowedLimit = ? where Id=? ", objEmployeeLeaveLimit.AllowedLimit, objEmployeeLeaveLimit.Id)
                Else
                    SetCommandText(OleDbCommand, "insert into EmployeeLeaveLimits (EmployeeId, Year, LeaveTypeId, AllowedLimit) values (?,?,?,?)", objEmployeeLeaveLimit.EmployeeId, objEmployeeLeaveLimit.Year, objEmployeeLeaveLimit.LeaveTypeId, objEmployeeLeaveLimit.AllowedLimit)
                End If
                objDb.MyExecuteNonQuery(OleDbCommand)
            Catch ex As Exception
                objErrorObj = New eBioServerLibrary.Data.Common.ErrorObj
                objErrorObj.Message = ex.Message
            Finally
                objDb.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Updates the settings of one employee-location link by location code, then flags that
        ''' employee's DeviceEmployees rows on the location's devices as pending again with a new
        ''' timestamp.
        ''' </summary>
        Public Shared Sub UpdateEmployeeLocationSettings(ByVal LocationCode As String, ByVal EmployeeId As String, ByVal Settings As String, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj)
            Dim objDb As New DBConnect
            Try
                Dim OleDbCommand As New OleDbCommand
                SetCommandText(OleDbCommand, "SELECT Id  FROM Locations where Code=? ", LocationCode)
                Dim objdatatable As New DataTable
                objDb.MyTableFill(OleDbCommand, objdatatable)
                ' An unknown location code leaves the table empty, so Rows(0) throws and the
                ' exception text becomes the error message before anything is updated.
                Dim LocationId As String = objdatatable.Rows(0).Item("Id")
                SetCommandText(OleDbCommand, "Update LocationEmployees set Settings = ? where EmployeeId=? and LocationId=?", Settings, EmployeeId, LocationId)
                objDb.MyExecuteNonQuery(OleDbCommand)

                Dim objDevicesDT As New DataTable
                OleDbCommand = NewCommand("select DeviceId from Devices where LocationId=? ", LocationId)
                objDb.MyTableFill(OleDbCommand, objDevicesDT)
                ' Only Status and IsDirtyDateTime change, and Command keeps its current value, so
                ' each device is sent its existing command again.
                For Each objDeviceDR In objDevicesDT.Rows
                    OleDbCommand = NewCommand("Update  DeviceEmployees set Status='Pending',IsDirtyDateTime=? where EmployeeId=? and DeviceId=?", DateAndTime.Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture), EmployeeId, objDeviceDR("DeviceId"))
                    objDb.MyExecuteNonQuery(OleDbCommand)

                Next

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDb.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Replaces the employee's manager links with those named in varManagers, a comma list of
        ''' employee codes. Every existing link is deleted first, and then one link is inserted for
        ''' each code that resolves to an employee id.
        ''' </summary>
        Public Shared Sub AddManagers(ByVal EmployeeId As String, ByVal varManagers As String, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj)
            Dim objDb As New DBConnect
            Try
                Dim OleDbCommand As New OleDbCommand
                ' Single quotes are removed from each code before splitting, so "'M1',M2" resolves
                ' M1 and M2.
                Dim Managers = varManagers.Replace("'", "").Split(",")
                SetCommandText(OleDbCommand, "delete from EmployeeManagers where EmployeeId=?", EmployeeId)
                objDb.MyExecuteNonQuery(OleDbCommand)
                For Each manager As String In Managers
                    If manager <> "" Then
                        Dim managerId As String = "0"
                        Dim objdatatable As New DataTable
                        SetCommandText(OleDbCommand, "select EmployeeId from Employees where EmployeeCode=?", manager)
                        objDb.MyTableFill(OleDbCommand, objdatatable)
                        If objdatatable.Rows.Count > 0 Then
                            managerId = objdatatable.Rows(0).Item("EmployeeId")
                        End If
                        ' "0" marks an unresolved code, which is skipped. An exception from a
                        ' single insert is swallowed, so the remaining managers are still
                        ' processed.
                        If managerId <> "0" Then
                            Try
                                SetCommandText(OleDbCommand, "insert into EmployeeManagers (EmployeeId,ManagerId) values (?, ?)", EmployeeId, managerId)
                                objDb.MyExecuteNonQuery(OleDbCommand)
                            Catch ex As Exception

                            End Try
                        End If
                    End If
                Next

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDb.UnloadDB()
            End Try
        End Sub


    End Class

End Namespace
