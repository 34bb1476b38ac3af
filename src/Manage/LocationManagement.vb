' Manages locations and the links from users, employees, visitor cards, devices, holidays and
' shift types to a location, all through shared methods. Each public method opens its own
' DBConnect, builds OleDb commands through BindCommand with positional "?" parameters, and unloads
' the connection in a Finally block. Most failures are caught and reported through an ErrorObj
' message rather than thrown. The link-setting methods take location codes, create any code not
' yet in Locations, then look up its Id before writing. Adding and updating both pass through
' ValidateLocation, which checks lengths, special characters and code uniqueness before anything
' is written.
Imports eBioServerLibrary.Utilities
Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Data.Master
Imports System.Data.OleDb

Namespace Manage
    ''' <summary>
    ''' All members are Shared, and each call creates and unloads its own DBConnect, so no
    ''' connection state carries over between calls.
    ''' </summary>
    Public Class LocationManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Fills the caller's table with every Locations row, ordered by Code. The return value is
        ''' always an empty string, so callers must check objError.Message to detect a failure.
        ''' </summary>
        Public Shared Function GetLocations(ByRef objDt As DataTable, ByRef objError As ErrorObj, Optional AscDesc As String = " asc")
            Dim DB As New DBConnect
            Try
                Dim Cmd As New OleDbCommand
                Cmd.CommandText = "SELECT *  FROM Locations  order by Code"
                DB.MyTableFill(Cmd, objDt)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                ' Finally unloads the connection whether the fill succeeded or threw.
                DB.UnloadDB()
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' An empty Location returns every location. Any other value restricts the result to
        ''' locations linked to UserId in UserLocations. For example, Location "X" with UserId "7"
        ''' returns only the rows whose Id appears against user 7. The Location text itself never
        ''' reaches the query; it only picks the branch.
        ''' </summary>
        Public Shared Function GetLocationsByUserId(ByRef objDt As DataTable, ByVal Location As String, ByVal UserId As String, ByRef objError As ErrorObj, Optional AscDesc As String = " asc")
            Dim DB As New DBConnect
            Try
                Dim Cmd As New OleDbCommand
                If Location = "" Then
                    Cmd.CommandText = "SELECT *  FROM Locations  order by Code"
                Else
                    BindCommand(Cmd, "SELECT *  FROM Locations where Id in (select LocationId from UserLocations where UserId=?) order by Code", UserId)
                End If

                DB.MyTableFill(Cmd, objDt)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Sets the SQL, clears any old parameters, then adds one "?" parameter per value in the
        ''' given order. OleDb binds by position, so Values must follow the order of the "?" marks
        ''' in Sql. A Nothing value is sent as an empty string. Clearing first lets one command
        ''' object run several statements in turn without the previous statement's parameters
        ''' leaking into the next. A call with no values leaves the command with no parameters.
        ''' </summary>
        Private Shared Sub BindCommand(ByVal Cmd As OleDbCommand, ByVal Sql As String, ByVal ParamArray Values() As Object)
            Cmd.CommandText = Sql
            Cmd.Parameters.Clear()
            For Each Value As Object In Values
                Cmd.Parameters.AddWithValue("?", If(Value, String.Empty))
            Next
        End Sub

        ''' <summary>
        ''' An Id of "0" or an empty string marks a location that has not been saved yet, so it is
        ''' inserted. Any other Id updates the existing row.
        ''' </summary>
        Public Shared Sub AddUpdateLocation(ByRef objLocation As Location, ByRef objErrorObj As ErrorObj)
            If objLocation.Id = "0" Or objLocation.Id = "" Then
                AddLocation(objLocation, objErrorObj)
            Else
                UpdateLocationById(objLocation, objErrorObj)
            End If
        End Sub

        ''' <summary>
        ''' Validates the location, inserts its Code and Description, then writes the new row's Id
        ''' back into objLocation so the caller can use it.
        ''' </summary>
        Public Shared Sub AddLocation(ByRef objLocation As Location, ByRef objErrorObj As ErrorObj)
            Dim DB As New DBConnect
            Try
                ' A non-empty message stops the insert and is passed back to the caller. On a
                ' duplicate code, ValidateLocation also sets objLocation.Id to the clashing row's
                ' Id.
                objErrorObj.Message = ValidateLocation(objLocation)
                If objErrorObj.Message <> "" Then
                    DB.UnloadDB()
                    Exit Sub
                End If
                Try
                    Dim Cmd As New OleDbCommand
                    ' On MySQL the new Id is read with last_insert_id(), which reports the last
                    ' insert on the same connection. The insert and the query must therefore run
                    ' on this same DB object, one after the other.
                    If DB.DBType.Contains("MYSQL") Then
                        BindCommand(Cmd, "Insert into Locations(Code,Description)   values(?,?) ", objLocation.Code, objLocation.Description)
                        DB.MyExecuteNonQuery(Cmd)
                        ' Called with no values, so the insert's two parameters are cleared before
                        ' the scalar query runs.
                        BindCommand(Cmd, "select last_insert_id() ")
                        objLocation.Id = DB.MyExecuteScalar(Cmd)
                    Else
                        ' Uses SQL Server's OUTPUT INSERTED.Id, so a single scalar call both
                        ' inserts the row and returns its new Id.
                        BindCommand(Cmd, "Insert into Locations(Code,Description)  output INSERTED.Id values(?,?)  ", objLocation.Code, objLocation.Description)
                        objLocation.Id = DB.MyExecuteScalar(Cmd)
                    End If

                Catch ex As Exception
                    objErrorObj.Message = ex.Message
                End Try
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Only Description is written. Code is still validated, including the duplicate check that
        ''' excludes this location's own Id.
        ''' </summary>
        Public Shared Sub UpdateLocationById(ByVal objLocation As Location, ByRef objErrorObj As ErrorObj)
            Dim DB As New DBConnect
            Try
                objErrorObj.Message = ValidateLocation(objLocation)
                If objErrorObj.Message <> "" Then
                    DB.UnloadDB()
                    Exit Sub
                End If
                Dim Cmd As New OleDbCommand
                Dim strSql As String
                strSql = "Update Locations set " & _
                       "   Description=?" & _
                         " where (Id = ?)"
                ' Values go in the same order as the "?" marks: Description first, then Id.
                BindCommand(Cmd, strSql, objLocation.Description, objLocation.Id)
                DB.MyExecuteNonQuery(Cmd)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Returns True only if every non-empty code in the comma-separated list exists in
        ''' Locations. When UserLocation is non-empty, each code must also be linked to UserId. For
        ''' example, "'A','B'" with B missing returns False. An empty list returns True, and any
        ''' error returns False with the message set.
        ''' </summary>
        Public Shared Function LocationExists(ByVal varLocations As String, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As ErrorObj) As Boolean
            Dim DB As New DBConnect
            Try
                ' Single quotes are stripped so "'A','B'" becomes A and B. Entries are not
                ' trimmed, so in "A, B" the code " B" is looked up with its leading space.
                Dim varArr() As String = varLocations.Replace("'", "").Split(",")
                For Each strcode In varArr
                    If strcode <> "" Then
                        Dim Dt As New DataTable
                        Dim Cmd As New OleDbCommand
                        BindCommand(Cmd, "select 1 from Locations where Code=?", strcode)
                        If UserLocation <> "" Then
                            ' The extra condition is appended after BindCommand, and its parameter
                            ' is added after Code's. This keeps the "?" positions as Code first,
                            ' UserId second.
                            Cmd.CommandText &= " and Id in (select LocationId from UserLocations where UserId=?) "
                            Cmd.Parameters.AddWithValue("?", If(UserId, String.Empty))
                        End If
                        DB.MyTableFill(Cmd, Dt)
                        If Dt.Rows.Count = 0 Then
                            DB.UnloadDB()
                            Return False
                        End If
                    End If
                Next
                DB.UnloadDB()
                Return True

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
            Return False
        End Function

        ''' <summary>
        ''' Replaces the employee's whole set of locations with the given codes. Any per-location
        ''' Settings the employee already had are carried over, and unknown codes are created in
        ''' Locations.
        ''' </summary>
        Public Shared Sub AddLocationEmployees(ByVal EmployeeId As String, ByVal varLocations As String, ByRef objErrorObj As ErrorObj)
            Dim DB As New DBConnect
            Try
                Dim Cmd As New OleDbCommand
                Dim varArr() As String = varLocations.Replace("'", "").Split(",")
                Dim LocationId As String
                Dim Dt As New DataTable
                ' Snapshots the existing rows before the delete below. Without this, the old
                ' Settings values would be lost when the rows are reinserted.
                BindCommand(Cmd, "select * from LocationEmployees where EmployeeId=?", EmployeeId)
                DB.MyTableFill(Cmd, Dt)

                BindCommand(Cmd, "delete from LocationEmployees where EmployeeId=?", EmployeeId)
                DB.MyExecuteNonQuery(Cmd)

                For Each strcode In varArr
                    If strcode <> "" Then
                        Dim Dt2 As New DataTable
                        BindCommand(Cmd, "select 1 from Locations where Code=?", strcode)
                        DB.MyTableFill(Cmd, Dt2)
                        If Dt2.Rows.Count = 0 Then
                            ' An unknown code becomes a new location row with only its Code set.
                            BindCommand(Cmd, "insert into Locations(Code)  values (?)", strcode)
                            DB.MyExecuteNonQuery(Cmd)
                        End If
                        Dt2 = New DataTable
                        BindCommand(Cmd, "select Id from Locations where Code=?", strcode)

                        DB.MyTableFill(Cmd, Dt2)
                        ' The row is certain to exist here, because a missing code was inserted
                        ' just above.
                        LocationId = Dt2.Rows(0)("Id")

                        Dim Settings As String = ""
                        ' Looks up the old Settings for this location in the snapshot. For
                        ' example, if location 5 previously had Settings "x", it is reinserted
                        ' with "x". A location with no earlier link, or a DBNull value, gets an
                        ' empty string.
                        Dim SettingsRows() As DataRow = Dt.Select("LocationId='" & LocationId & "'")
                        If SettingsRows.Length > 0 Then
                            Settings = IIf(IsDBNull(SettingsRows(0)("Settings")), "", SettingsRows(0)("Settings"))
                        End If

                        ' If the insert for one code fails, the failure is ignored and the loop
                        ' moves on to the next code.
                        Try
                            BindCommand(Cmd, "insert into LocationEmployees (EmployeeId,LocationId, Settings) values (?, ?,?)", EmployeeId, LocationId, Settings)
                            DB.MyExecuteNonQuery(Cmd)
                        Catch ex As Exception

                        End Try
                    End If
                Next
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Same replace-then-reinsert pattern as AddLocationEmployees, for a visitor card. There
        ''' are no Settings to preserve, so no snapshot is taken.
        ''' </summary>
        Public Shared Sub AddLocationVisitorCards(ByVal VisitorCardId As String, ByVal varLocations As String, ByRef objErrorObj As ErrorObj)
            Dim DB As New DBConnect
            Try
                Dim Cmd As New OleDbCommand
                Dim varArr() As String = varLocations.Replace("'", "").Split(",")
                Dim LocationId As String

                BindCommand(Cmd, "delete from LocationVisitorCards where VisitorCardId=?", VisitorCardId)
                DB.MyExecuteNonQuery(Cmd)

                For Each strcode In varArr
                    If strcode <> "" Then
                        Dim Dt As New DataTable
                        BindCommand(Cmd, "select 1 from Locations where Code=?", strcode)
                        DB.MyTableFill(Cmd, Dt)
                        If Dt.Rows.Count = 0 Then
                            BindCommand(Cmd, "insert into Locations(Code)  values (?)", strcode)
                            DB.MyExecuteNonQuery(Cmd)
                        End If
                        Dt = New DataTable
                        BindCommand(Cmd, "select Id from Locations where Code=?", strcode)
                        DB.MyTableFill(Cmd, Dt)
                        LocationId = Dt.Rows(0)("Id")
                        Try
                            BindCommand(Cmd, "insert into LocationVisitorCards (VisitorCardId,LocationId) values (?, ?)", VisitorCardId, LocationId)
                            DB.MyExecuteNonQuery(Cmd)
                        Catch ex As Exception

                        End Try
                    End If
                Next
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Rewrites the user's UserLocations rows. GetLocationsByUserId and LocationExists filter
        ''' on these rows when a user location is given.
        ''' </summary>
        Public Shared Sub AddUserLocations(ByVal UserId As String, ByVal varLocations As String, ByRef objErrorObj As ErrorObj)
            Dim DB As New DBConnect
            Try
                Dim Cmd As New OleDbCommand
                Dim varArr() As String = varLocations.Replace("'", "").Split(",")
                Dim LocationId As String

                BindCommand(Cmd, "delete from UserLocations where UserId=?", UserId)
                DB.MyExecuteNonQuery(Cmd)

                For Each strcode In varArr
                    If strcode <> "" Then
                        Dim Dt As New DataTable
                        BindCommand(Cmd, "select 1 from Locations where Code=?", strcode)
                        DB.MyTableFill(Cmd, Dt)
                        If Dt.Rows.Count = 0 Then
                            BindCommand(Cmd, "insert into Locations(Code)  values (?)", strcode)
                            DB.MyExecuteNonQuery(Cmd)
                        End If
                        Dt = New DataTable
                        BindCommand(Cmd, "select Id from Locations where Code=?", strcode)
                        DB.MyTableFill(Cmd, Dt)
                        LocationId = Dt.Rows(0)("Id")
                        Try
                            BindCommand(Cmd, "insert into UserLocations (UserId,LocationId) values (?, ?)", UserId, LocationId)
                            DB.MyExecuteNonQuery(Cmd)
                        Catch ex As Exception

                        End Try
                    End If
                Next
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
        End Sub


        ''' <summary>
        ''' Takes a location Id, not a code, so no lookup or creation of a location happens here.
        ''' </summary>
        Public Shared Sub UpdateDeviceLocation(ByVal DeviceId As String, ByVal varLocationId As String, ByRef objErrorObj As ErrorObj)
            Dim DB As New DBConnect
            Try
                Dim Cmd As New OleDbCommand
                BindCommand(Cmd, "Update Devices Set LocationId= ? where DeviceId=?", varLocationId, DeviceId)
                DB.MyExecuteNonQuery(Cmd)

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Turns the location code into an Id, creating the location if needed, and stores that Id
        ''' on the holiday. An empty code stores "0". For example, code "" sets LocationId to 0, and
        ''' an unknown code "N" first creates N and then stores its new Id.
        ''' </summary>
        Public Shared Sub UpdateHolidayLocation(ByVal HolidayId As String, ByVal varLocation As String, ByRef objErrorObj As ErrorObj)
            Dim DB As New DBConnect
            Try
                Dim Cmd As New OleDbCommand
                Dim Dt As New DataTable
                Dim LocationId As String = "0"
                If varLocation <> "" Then
                    BindCommand(Cmd, "select 1 from Locations where Code=?", varLocation)
                    DB.MyTableFill(Cmd, Dt)
                    If Dt.Rows.Count = 0 Then
                        BindCommand(Cmd, "insert into Locations(Code)  values (?)", varLocation)
                        DB.MyExecuteNonQuery(Cmd)
                    End If
                    Dt = New DataTable
                    BindCommand(Cmd, "select Id from Locations where Code=?", varLocation)
                    DB.MyTableFill(Cmd, Dt)
                    LocationId = Dt.Rows(0)("Id")
                End If
                BindCommand(Cmd, "Update Holidays Set LocationId= ? where Id=?", LocationId, HolidayId)
                DB.MyExecuteNonQuery(Cmd)

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Same code-to-Id resolution as UpdateHolidayLocation, applied to the ShiftTypes row
        ''' instead.
        ''' </summary>
        Public Shared Sub UpdateShiftTypeLocation(ByVal ShiftTypeId As String, ByVal varLocation As String, ByRef objErrorObj As ErrorObj)
            Dim DB As New DBConnect
            Try
                Dim Cmd As New OleDbCommand
                Dim Dt As New DataTable
                Dim LocationId As String = "0"
                If varLocation <> "" Then
                    BindCommand(Cmd, "select 1 from Locations where Code=?", varLocation)
                    DB.MyTableFill(Cmd, Dt)
                    If Dt.Rows.Count = 0 Then
                        BindCommand(Cmd, "insert into Locations(Code)  values (?)", varLocation)
                        DB.MyExecuteNonQuery(Cmd)
                    End If
                    Dt = New DataTable
                    BindCommand(Cmd, "select Id from Locations where Code=?", varLocation)
                    DB.MyTableFill(Cmd, Dt)
                    LocationId = Dt.Rows(0)("Id")
                End If
                BindCommand(Cmd, "Update ShiftTypes Set LocationId= ? where Id=?", LocationId, ShiftTypeId)
                DB.MyExecuteNonQuery(Cmd)

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
        End Sub


        ''' <summary>
        ''' Runs the checks in order and returns the first failure message. An empty string means
        ''' the location is valid. Code must be non-blank after trimming and at most 50 characters
        ''' long. Description may be at most 250 characters.
        ''' </summary>
        Public Shared Function ValidateLocation(ByRef objLocation As Location) As String
            If Trim(objLocation.Code) = "" Then
                Return ("Please enter Code.")
            End If
            If Len(objLocation.Code) > 50 Then
                Return ("Please enter Code with less than 50 characters.")
            End If
            If Len(objLocation.Description) > 250 Then
                Return ("Please enter Description with less than 250 characters.")
            End If
            If CommonFunctions.CheckSpecialCharacters(objLocation.Code) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            End If

            If CommonFunctions.CheckSpecialCharacters(objLocation.Description) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            End If

            ' Checks uniqueness by looking for another row with the same Code. The Id <> ?
            ' condition lets a location keep its own code when it is updated.
            Dim DB As New DBConnect

            Try
                Dim Cmd As New OleDbCommand
                BindCommand(Cmd, "Select Id From Locations Where Id <> ? and Code =? ", objLocation.Id, objLocation.Code)
                Dim DT As New DataTable
                DB.MyTableFill(Cmd, DT)
                If DT.Rows.Count > 0 Then
                    ' Overwrites the caller's Id with the clashing row's Id, so the caller can see
                    ' which existing location holds this code.
                    objLocation.Id = DT.Rows(0)("Id")
                    Return ("Location Code already exists.")
                End If

            Catch ex As Exception
                ' A database error is returned as the validation message, so AddLocation and
                ' UpdateLocationById stop without writing anything.
                Return (ex.Message)
            Finally
                DB.UnloadDB()
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Refuses to delete a location while any employee's AttendanceLocationId or any device
        ''' still points to it. Otherwise it deletes the dependent ShiftTypes, Holidays,
        ''' LocationEmployees and UserLocations rows first, and the Locations row last.
        ''' </summary>
        Public Shared Sub DeleteLocation(ByVal LocationId As String, ByRef objError As ErrorObj)
            Dim DB As New DBConnect, Dt As New DataTable
            Try
                Dim Cmd As New OleDbCommand
                BindCommand(Cmd, "select 1 from Employees where AttendanceLocationId= ?", LocationId)
                DB.MyTableFill(Cmd, Dt)
                If Dt.Rows.Count > 0 Then
                    objError.Message = "Employees exists in this Location."
                    DB.UnloadDB()
                    Exit Sub
                End If
                BindCommand(Cmd, "select 1 from Devices where LocationId= ?", LocationId)
                ' Dt is reused without being cleared. This only works because the employee check
                ' above must have returned no rows to reach this point, so Dt is still empty.
                DB.MyTableFill(Cmd, Dt)
                If Dt.Rows.Count > 0 Then
                    objError.Message = "Devices exists in this Location."
                    DB.UnloadDB()
                    Exit Sub
                End If
                BindCommand(Cmd, "Delete from ShiftTypes where LocationId= ?", LocationId)
                DB.MyExecuteNonQuery(Cmd)
                BindCommand(Cmd, "Delete from Holidays where LocationId= ?", LocationId)
                DB.MyExecuteNonQuery(Cmd)
                BindCommand(Cmd, "Delete from LocationEmployees where LocationId= ?", LocationId)
                DB.MyExecuteNonQuery(Cmd)
                BindCommand(Cmd, "Delete from UserLocations where LocationId= ?", LocationId)
                DB.MyExecuteNonQuery(Cmd)
                BindCommand(Cmd, "Delete from Locations where Id= ?", LocationId)
                DB.MyExecuteNonQuery(Cmd)

            Catch ex As Exception
                ' Replaces the caller's ErrorObj (passed ByRef) with a fresh object that carries
                ' the message.
                objError = New ErrorObj()
                objError.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Returns the Id for an exact Code match without creating anything. It returns 0 when the
        ''' code is not found or when the query fails. The string Id is converted to Integer on
        ''' return.
        ''' </summary>
        Public Shared Function GetLocationId(ByVal Location As String, ByRef objError As ErrorObj) As Integer
            Dim DB As New DBConnect
            Dim LocationId As String = "0"
            Try
                Dim Cmd As New OleDbCommand, Dt As New DataTable
                BindCommand(Cmd, "SELECT Id  FROM Locations  where Code=?", Location)
                DB.MyTableFill(Cmd, Dt)
                If Dt.Rows.Count > 0 Then
                    LocationId = Dt.Rows(0)("Id")
                End If
            Catch ex As Exception
                objError.Message = ex.Message
                Return 0
            Finally
                DB.UnloadDB()
            End Try
            Return LocationId
        End Function

    End Class

End Namespace
