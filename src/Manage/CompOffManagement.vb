' Reads, validates, inserts, updates and deletes comp-off records in the CompOffs table through
' OleDb commands run by DBConnect, joining Employees, Locations, UserLocations and
' EmployeeManagers to filter and label rows. Each public method creates its own DBConnect,
' releases it with UnloadDB in a Finally block, and reports failures by writing the exception text
' into the caller's ErrorObj instead of throwing. Saving goes through AddUpdateCompOff, which
' picks insert or update by Id. Both paths first run ValidateCompOff, which resolves codes to ids,
' checks location access and the approver, rejects a second non-rejected record on the same day
' and sets AppliedDate. Every query uses positional ? parameters, so the order of AddWithValue
' calls must match the order of placeholders in the final SQL text.
Imports System.Data.OleDb
Imports System.Globalization
Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Data.Master
Imports eBioServerLibrary.Utilities

Namespace Manage

    ''' <summary>
    ''' All members are Shared and keep no state between calls. Each call creates its own DBConnect
    ''' and releases it before returning.
    ''' </summary>
    Public Class CompOffManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Fills objdataview with one year's comp-offs. Each row carries the employee's code and
        ''' name, the employee's attendance location code, and the approver's name and code. The
        ''' approver join is a left outer join, so rows without an approver are kept with those
        ''' fields null. It returns an empty string on success, or False after copying the exception
        ''' message into objError.
        ''' </summary>
        Public Shared Function GetCompOffs(ByRef objdataview As DataView, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByVal Year As String, ByVal Status As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")

            Dim objDBConnect As New DBConnect
            Try
                Dim ObjOleDbCommand As New OleDbCommand

                ' DBType picks the SQL dialect: MySQL formats dates with DATE_FORMAT, and any
                ' other type uses CONVERT style 103. Both give day/month/year text, so callers get
                ' FDate and ADate in the same shape either way.
                If objDBConnect.DBType.Contains("MYSQL") Then
                    ObjOleDbCommand.CommandText = "SELECT CompOffs.*, " & _
                                                  "DATE_FORMAT(CompOffs.Date, ""%d/%m/%Y"") as FDate, " & _
                                                  " DATE_FORMAT(CompOffs.ApprovedDate, ""%d/%m/%Y"") as ADate, " & _
                                                    "e.EmployeeCode, e.EmployeeName,Locations.Code as AttendanceLocation, a.EmployeeName as ApprovedBy,a.EmployeeCode as  ApprovedByCode" & _
                                                   " from CompOffs inner join Employees as e on CompOffs.EmployeeId=e.EmployeeId " & _
                                                   " left outer join Employees as a on CompOffs.ApprovedById=a.EmployeeId " & _
                                                   " inner join Locations on e.AttendanceLocationId=Locations.Id " & _
                                                   " where ((Date between ? and ?) " & _
                                                   " ) "

                Else
                    ObjOleDbCommand.CommandText = "SELECT CompOffs.*, " & _
                                                  "CONVERT(varchar, CompOffs.Date, 103) as FDate ,  CONVERT(varchar, CompOffs.ApprovedDate, 103) as ADate, " & _
                                                  "e.EmployeeCode, e.EmployeeName, Locations.Code as AttendanceLocation, a.EmployeeName as ApprovedBy,a.EmployeeCode as  ApprovedByCode" & _
                                                  " from CompOffs inner join Employees as e on CompOffs.EmployeeId=e.EmployeeId " & _
                                                  " left outer join Employees as a on CompOffs.ApprovedById=a.EmployeeId " & _
                                                  " inner join Locations on e.AttendanceLocationId=Locations.Id  " & _
                                                  " where ((Date between ? and ?) ) "
                End If
                ' The two year bounds fill the first two placeholders of the base text, so they
                ' are bound first; for Year "2024" the range is "2024-01-01" to "2024-12-31". Each
                ' optional filter below appends its SQL text and its parameter together, which
                ' keeps the positions aligned.
                ObjOleDbCommand.Parameters.AddWithValue("?", Year & "-01-01")
                ObjOleDbCommand.Parameters.AddWithValue("?", Year & "-12-31")


                ' A LocationId of "0" means every location. Either way, if UserLocation is
                ' non-empty, the rows are limited to the locations linked to UserId in
                ' UserLocations.
                If LocationId <> "0" Then
                    ObjOleDbCommand.CommandText += " and e.AttendanceLocationId =? "
                    ObjOleDbCommand.Parameters.AddWithValue("?", LocationId)
                End If
                If UserLocation <> "" Then
                    ObjOleDbCommand.CommandText += " and  e.AttendanceLocationId in (select LocationId from UserLocations where UserId=? ) "
                    ObjOleDbCommand.Parameters.AddWithValue("?", UserId)

                End If
                ' An empty Status returns every status; any other value must match CompOffs.Status
                ' exactly.
                If Status <> "" Then
                    ObjOleDbCommand.CommandText += " and CompOffs.Status=? "
                    ObjOleDbCommand.Parameters.AddWithValue("?", Status)
                End If
                Dim objdataset As New DataSet
                objDBConnect.MyFill(ObjOleDbCommand, objdataset)
                ' Only the first table of the filled DataSet is exposed, through its DefaultView,
                ' so the caller can sort or filter it without another query.
                objdataview = objdataset.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
                Return False
            Finally
                ' Finally runs on the normal path and after the Return False in the handler, so
                ' the connection is released in both cases.
                objDBConnect.UnloadDB()
            End Try
            Return ""
        End Function


        ''' <summary>
        ''' Loads one comp-off by Id into objDataTable, with the employee's code and the approver's
        ''' name. The approver join is a left outer join, so a record without an approver still
        ''' comes back, with ApprovedBy null. Unlike GetCompOffs, it returns no formatted dates and
        ''' no approver code.
        ''' </summary>
        Public Shared Sub GetCompOffById(ByVal CompOffId As String, ByRef objDataTable As DataTable, ByRef objErrorObj As ErrorObj)

            Dim objDBConnect As New DBConnect

            Try
                Dim ObjOleDbCommand As New OleDbCommand
                Dim sqlstr As String = "select CompOffs.*,e.EmployeeCode, " & _
                                              " Employees.EmployeeName as ApprovedBy" & _
                                              " from CompOffs inner join Employees as e on CompOffs.EmployeeId = e.EmployeeId " & _
                                              " left outer join Employees on CompOffs.ApprovedById = Employees.EmployeeId where CompOffs.Id = ? "
                ObjOleDbCommand = New OleDbCommand(sqlstr)
                ObjOleDbCommand.Parameters.AddWithValue("?", CompOffId)
                objDBConnect.MyTableFill(ObjOleDbCommand, objDataTable)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try

        End Sub

        ' GetEmployee CompOff

        Public Shared Function GetEmployeeCompOffs(ByRef objdataTable As DataTable, ByVal EmployeeId As String, ByVal Year As String, ByVal Status As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
            ' Fills objdataTable with one employee's comp-offs for the given year, newest first.
            ' It returns CompOffs columns only, with no joins, and follows the same return
            ' convention as GetCompOffs.
            Dim objDBConnect As New DBConnect
            Try

                Dim ObjOleDbCommand As New OleDbCommand
                ' The employee filter is part of the base text, so EmployeeId is the third
                ' parameter, after the two year bounds. An optional Status then becomes the
                ' fourth.
                ObjOleDbCommand.CommandText = "SELECT CompOffs.* from CompOffs  where ((Date between ? and ?) " & _
                                               " ) and EmployeeId=? "
                ObjOleDbCommand.Parameters.AddWithValue("?", Year & "-01-01")
                ObjOleDbCommand.Parameters.AddWithValue("?", Year & "-12-31")
                ObjOleDbCommand.Parameters.AddWithValue("?", EmployeeId)

                If Status <> "" Then
                    ObjOleDbCommand.CommandText += " and CompOffs.Status=? "
                    ObjOleDbCommand.Parameters.AddWithValue("?", Status)
                End If
                ' The order by clause is appended after the optional Status filter, because a
                ' where condition cannot follow it.
                ObjOleDbCommand.CommandText += " order by Date desc "

                objDBConnect.MyTableFill(ObjOleDbCommand, objdataTable)
            Catch ex As Exception
                objError.Message = ex.Message
                Return False
            Finally
                objDBConnect.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Lists one year's comp-offs for every employee that EmployeeManagers maps to ManagerId,
        ''' with each employee's code and name, newest first.
        ''' </summary>
        Public Shared Function GetManagerCompOffs(ByRef objdataTable As DataTable, ByVal ManagerId As String, ByVal Year As String, ByVal Status As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
            Dim objDBConnect As New DBConnect
            Try

                Dim ObjOleDbCommand As New OleDbCommand
                ObjOleDbCommand.CommandText = "SELECT CompOffs.*, " & _
                                              " Employees.EmployeeCode, Employees.EmployeeName" & _
                                              " from CompOffs " & _
                                              " inner join Employees on CompOffs.EmployeeId = Employees.EmployeeId " & _
                                              " where ((Date between ? and ?) " & _
                                               " )  and ( CompOffs.EmployeeId in (select EmployeeId from EmployeeManagers where ManagerId=?) ) "
                ' The parameters are bound in this order: year start, year end, ManagerId for the
                ' subquery, then Status when one is given.
                ObjOleDbCommand.Parameters.AddWithValue("?", Year & "-01-01")
                ObjOleDbCommand.Parameters.AddWithValue("?", Year & "-12-31")
                ObjOleDbCommand.Parameters.AddWithValue("?", ManagerId)

                If Status <> "" Then
                    ObjOleDbCommand.CommandText += " and CompOffs.Status=? "
                    ObjOleDbCommand.Parameters.AddWithValue("?", Status)
                End If
                ObjOleDbCommand.CommandText += " order by CompOffs.Date desc"

                objDBConnect.MyTableFill(ObjOleDbCommand, objdataTable)
            Catch ex As Exception
                objError.Message = ex.Message
                Return False
            Finally
                objDBConnect.UnloadDB()
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' An Id of "0" or empty marks a new record; any other Id is treated as an existing record
        ''' and sent to UpdateCompOffById. ValidateCompOff uses the same test to decide whether to
        ''' leave the record's own row out of the same-day duplicate check.
        ''' </summary>
        Public Shared Sub AddUpdateCompOff(ByRef objCompOff As CompOff, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As ErrorObj)
            If objCompOff.Id = "0" Or objCompOff.Id = "" Then
                AddCompOff(objCompOff, UserLocation, UserId, objErrorObj)
            Else
                UpdateCompOffById(objCompOff, UserLocation, UserId, objErrorObj)
            End If
        End Sub

        ''' <summary>
        ''' Validates the record, inserts it, and writes the new row's Id back into objCompOff.
        ''' Validation also fills EmployeeId, ApprovedById and AppliedDate on the same object before
        ''' the insert reads them.
        ''' </summary>
        Public Shared Sub AddCompOff(ByRef objCompOff As CompOff, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As ErrorObj)

            Dim objDBConnect As New DBConnect
            Try

                ' A non-empty message means validation failed. Nothing is inserted, and the
                ' message reaches the caller through objErrorObj.
                objErrorObj.Message = ValidateCompOff(objCompOff, UserLocation, UserId)
                If objErrorObj.Message <> "" Then
                    objDBConnect.UnloadDB()
                    Exit Sub
                End If
                Try
                    Dim ObjOleDbCommand As New OleDbCommand
                    ' On MySQL the insert and the id lookup are two separate statements.
                    ' Parameters are cleared so the scalar query sends none. last_insert_id()
                    ' reports the id generated on the current connection, so both calls go through
                    ' the same objDBConnect.
                    If objDBConnect.DBType.Contains("MYSQL") Then
                        ObjOleDbCommand.CommandText = "INSERT INTO CompOffs" & _
                                                              " (EmployeeId,Date,Duration,Remarks,ApprovedById,ApprovedDate,Status,AppliedDate)" & _
                                                              " VALUES(?, ?, ?, ?, ?, ?, ?, ?) "
                        AddCompOffValues(ObjOleDbCommand, objCompOff)

                        objDBConnect.MyExecuteNonQuery(ObjOleDbCommand)
                        ObjOleDbCommand.Parameters.Clear()
                        ObjOleDbCommand.CommandText = "select last_insert_id() "
                        objCompOff.Id = objDBConnect.MyExecuteScalar(ObjOleDbCommand)
                    Else
                        ' On other databases the INSERT returns the new Id itself through OUTPUT
                        ' INSERTED.Id. That clause sits between the column list and VALUES, and
                        ' MyExecuteScalar reads the value it returns.
                        ObjOleDbCommand.CommandText = "INSERT INTO CompOffs" & _
                                                             " (EmployeeId,Date,Duration,Remarks,ApprovedById,ApprovedDate,Status,AppliedDate) " & _
                                                             " output INSERTED.Id " & _
                                                             " VALUES(?, ?, ?, ?, ?, ?, ?, ?) "
                        AddCompOffValues(ObjOleDbCommand, objCompOff)
                        objCompOff.Id = objDBConnect.MyExecuteScalar(ObjOleDbCommand)

                    End If
                Catch ex As Exception
                    objErrorObj.Message = ex.Message
                End Try
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Validates with the same rules as an insert, and only then updates. Validation resolves
        ''' EmployeeCode and ApprovedByCode into the ids that the update writes and matches on. The
        ''' same-day duplicate check leaves out this record's own Id.
        ''' </summary>
        Public Shared Sub UpdateCompOffById(ByVal objCompOff As CompOff, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As ErrorObj)
            Dim objDBConnect As New DBConnect
            Try
                objErrorObj.Message = ValidateCompOff(objCompOff, UserLocation, UserId)
                If objErrorObj.Message <> "" Then
                    objDBConnect.UnloadDB()
                    Exit Sub
                End If

                Dim ObjOleDbCommand As New OleDbCommand
                ' Only the approval fields and Remarks change here. EmployeeId, Date, Duration and
                ' AppliedDate keep their stored values, even though validation resolved EmployeeId
                ' and AppliedDate. The record must belong to the employee that validation checked,
                ' so an Id of another employee's record changes nothing.
                Dim sqlstr As String = "Update CompOffs set " & _
                                             " Status=?," & _
                                             "ApprovedById=?," & _
                                             "ApprovedDate=?," & _
                                             " Remarks=?" & _
                                             " where (Id = ?) and EmployeeId=?"

                ObjOleDbCommand = New OleDbCommand(sqlstr)
                ObjOleDbCommand.Parameters.AddWithValue("?", objCompOff.Status)
                ObjOleDbCommand.Parameters.AddWithValue("?", objCompOff.ApprovedById)
                ObjOleDbCommand.Parameters.AddWithValue("?", objCompOff.ApprovedDate)
                ObjOleDbCommand.Parameters.AddWithValue("?", objCompOff.Remarks)
                ObjOleDbCommand.Parameters.AddWithValue("?", objCompOff.Id)
                ObjOleDbCommand.Parameters.AddWithValue("?", objCompOff.EmployeeId)
                objDBConnect.MyExecuteNonQuery(ObjOleDbCommand)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Returns an empty string when the record may be saved, or the message of the first rule
        ''' that fails. Checks that need no database run first: date parsing and the Remarks rules.
        ''' Lookups then resolve EmployeeId and ApprovedById into objCompOff, which is why it is
        ''' passed ByRef, and the duplicate-day query runs last. On success it also sets
        ''' AppliedDate.
        ''' </summary>
        Public Shared Function ValidateCompOff(ByRef objCompOff As CompOff, ByVal UserLocation As String, ByVal UserId As String) As String
            Try
                ' CDate only tests that the text parses under the current culture. The parsed
                ' value is discarded, and the original string is what gets saved.
                Dim compOffDateCheck As Date = CDate(objCompOff.CompOffDate)
            Catch ex As Exception
                Return "Invalid Comp Off  Date."
            End Try
            Try
                ' ApprovedDate is parsed in the same way whether or not an approver code is given.
                Dim approvedDateCheck As Date = CDate(objCompOff.ApprovedDate)
            Catch ex As Exception
                Return "Invalid Approved  Date."
            End Try
            ' Len treats Nothing as zero. Remarks of exactly 500 characters pass; 501 are
            ' rejected.
            If Len(objCompOff.Remarks) > 500 Then
                Return "Please enter Remarks with less than 500 characters."
            End If
            ' The set of disallowed characters is decided by
            ' CommonFunctions.CheckSpecialCharacters; a True result rejects the Remarks.
            If CommonFunctions.CheckSpecialCharacters(objCompOff.Remarks) Then

                Return ("Special characters are not allowed. [  ] ' ! @ % #")
            End If
            Dim dtemployee As New DataTable
            Dim dtcompoff As New DataTable
            Dim objdbconnect As New DBConnect
            Dim sqlstr As String
            Try
                ' The employee is looked up by code to get the id and the attendance location. A
                ' code with no match fails. If several rows match, the first row is used.
                Dim objcommand As New OleDbCommand("Select EmployeeId, AttendanceLocationId, ReportingTo From Employees Where EmployeeCode = ? ")
                objcommand.Parameters.AddWithValue("?", objCompOff.EmployeeCode)
                objdbconnect.MyTableFill(objcommand, dtemployee)
                If dtemployee.Rows.Count <= 0 Then
                    Return "Invalid EmployeeCode."
                End If
                objCompOff.EmployeeId = dtemployee.Rows(0).Item("EmployeeId")
                Dim AttendanceLocationId = dtemployee.Rows(0).Item("AttendanceLocationId")

                ' With a non-empty UserLocation, the user must be linked in UserLocations to the
                ' employee's attendance location. GetCompOffs applies the same restriction when
                ' listing.
                If UserLocation <> "" Then
                    Dim dtUserLocations As New DataTable
                    objcommand = New OleDbCommand("Select 1 from UserLocations where LocationId=? and UserId=?")
                    objcommand.Parameters.AddWithValue("?", AttendanceLocationId)
                    objcommand.Parameters.AddWithValue("?", UserId)
                    objdbconnect.MyTableFill(objcommand, dtUserLocations)
                    If dtUserLocations.Rows.Count = 0 Then
                        objdbconnect.UnloadDB()
                        Return "No Access to Employee Code."
                    End If
                End If
                ' ApprovedById starts as "0" and keeps that value when ApprovedByCode is empty.
                ' The value "0" skips the manager check below and is the value that gets stored.
                objCompOff.ApprovedById = "0"
                If objCompOff.ApprovedByCode <> "" Then
                    Dim dtApprovedby As New DataTable
                    objcommand = New OleDbCommand("Select EmployeeId From Employees Where EmployeeCode = ? ")
                    objcommand.Parameters.AddWithValue("?", objCompOff.ApprovedByCode)
                    objdbconnect.MyTableFill(objcommand, dtApprovedby)
                    If dtApprovedby.Rows.Count > 0 Then
                        objCompOff.ApprovedById = dtApprovedby.Rows(0).Item("EmployeeId")
                    Else
                        objdbconnect.UnloadDB()
                        Return "Invalid Employee Approver."
                    End If
                End If
                ' A named approver must be one of the employee's managers in EmployeeManagers. A
                ' valid employee code that is not mapped as this employee's manager fails with the
                ' same message as an unknown code.
                If objCompOff.ApprovedById <> "0" Then
                    Dim dtapprovedbyemployee As New DataTable
                    objcommand = New OleDbCommand("Select 1 from EmployeeManagers  where EmployeeManagers.EmployeeId=? and EmployeeManagers.ManagerId=?")
                    objcommand.Parameters.AddWithValue("?", objCompOff.EmployeeId)
                    objcommand.Parameters.AddWithValue("?", objCompOff.ApprovedById)
                    objdbconnect.MyTableFill(objcommand, dtapprovedbyemployee)
                    If dtapprovedbyemployee.Rows.Count = 0 Then
                        objdbconnect.UnloadDB()
                        Return "Invalid Employee Approver."
                    End If
                End If

                ' A Rejected record does not block a new one on the same day; a record with any
                ' other status does. When editing, the record's own Id is left out, so saving it
                ' unchanged does not count as a duplicate of itself.
                sqlstr = "Select * from CompOffs where Status <> 'Rejected' and EmployeeId=?  and " & _
                        " Date = ?"
                If objCompOff.Id <> "0" And objCompOff.Id <> "" Then
                    sqlstr += " and Id <> ?"
                End If
                objcommand = New OleDbCommand(sqlstr)
                objcommand.Parameters.AddWithValue("?", objCompOff.EmployeeId)
                objcommand.Parameters.AddWithValue("?", objCompOff.CompOffDate)
                ' This repeats the Id test above, so the third parameter is added exactly when the
                ' third placeholder is in the text.
                If objCompOff.Id <> "0" And objCompOff.Id <> "" Then
                    objcommand.Parameters.AddWithValue("?", objCompOff.Id)
                End If
                objdbconnect.MyTableFill(objcommand, dtcompoff)
            Catch ex As Exception
                ' Any database error becomes the returned message, so callers treat it the same
                ' way as a failed rule.
                objdbconnect.UnloadDB()
                Return ex.Message
            Finally
                objdbconnect.UnloadDB()
            End Try

            ' The duplicate check runs after Finally has released the connection, using the table
            ' that was already filled.
            If dtcompoff.Rows.Count > 0 Then
                Return "Comp Off record already exists on same Day."
            End If
            ' AppliedDate is set only after every check passes. It uses yyyy-MM-dd with the
            ' invariant culture, so its format does not depend on the server's regional settings.
            objCompOff.AppliedDate = Now.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            Return ""
        End Function

        ''' <summary>
        ''' Deletes by Id only; an Id that matches no row deletes nothing. On failure it assigns a
        ''' new ErrorObj before setting the message, so the caller's variable gets a fresh object
        ''' even if it was Nothing.
        ''' </summary>
        Public Shared Sub DeleteCompOff(ByVal CompOffId As String, ByRef objError As ErrorObj)
            Dim objDBConnect As New DBConnect
            Try
                Dim ObjOleDbCommand As New OleDbCommand
                ObjOleDbCommand.CommandText = "Delete from CompOffs where Id= ?"
                ObjOleDbCommand.Parameters.AddWithValue("?", CompOffId)
                objDBConnect.MyExecuteNonQuery(ObjOleDbCommand)
            Catch ex As Exception
                objError = New ErrorObj()
                objError.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try

        End Sub

        ''' <summary>
        ''' Builds report data. It copies the company name, logo and attendance start day and month
        ''' from MasterSettings into objCompany. It then fills a new dtCompOffs table in
        ''' objGlobalDataSet with the comp-offs of one location within a date range. The table is
        ''' added before the Try block, so a DataSet that already holds dtCompOffs throws to the
        ''' caller instead of reporting through objError.
        ''' </summary>
        Public Shared Function GetCompOffDataSet(ByRef objCompany As Company, ByRef objGlobalDataSet As DataSet, ByVal LocationId As String, ByVal Status As String, ByVal EmployeeCode As String, ByVal FromDate As String, ByVal ToDate As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
            Dim dtsettings As New DataTable
            objGlobalDataSet.Tables.Add("dtCompOffs")
            Dim objDBConnect As New DBConnect
            Try
                Dim ObjOleDbCommand As New OleDbCommand

                'Settings
                ObjOleDbCommand.CommandText = "SELECT * from MasterSettings"
                objDBConnect.MyTableFill(ObjOleDbCommand, dtsettings)

                Dim Name As String = ""
                Dim Logo As String = ""
                ' These values are used when MasterSettings has no row with that name.
                Dim AttendanceDay As String = "01"
                Dim AttendanceMonth As String = "01"

                ' MasterSettings is read as name/value rows. Each DataView filters on Name and
                ' takes the Value of the first match.
                Dim dv As New DataView(dtsettings, "Name ='AttendanceDay'", "", DataViewRowState.CurrentRows)
                If dv.Count > 0 Then
                    AttendanceDay = dv(0)("Value")
                End If
                dv = New DataView(dtsettings, "Name ='AttendanceMonth'", "", DataViewRowState.CurrentRows)
                If dv.Count > 0 Then
                    AttendanceMonth = dv(0)("Value")
                End If
                dv = New DataView(dtsettings, "Name ='Logo'", "", DataViewRowState.CurrentRows)
                If dv.Count > 0 Then
                    Logo = dv(0)("Value")
                End If
                dv = New DataView(dtsettings, "Name ='Name'", "", DataViewRowState.CurrentRows)
                If dv.Count > 0 Then
                    Name = dv(0)("Value")
                End If


                If dtsettings.Rows.Count > 0 Then
                    objCompany.Logo = dtsettings.Rows(0).Item("Value")
                Else
                    objCompany.Logo = ""
                End If
                objCompany.AttendanceDay = AttendanceDay
                objCompany.AttendanceMonth = AttendanceMonth
                ' This assignment sets the Logo the caller sees, replacing the value taken from
                ' the first settings row above.
                objCompany.Logo = Logo
                objCompany.Name = Name


                ' Unlike the year-based lists, this query takes explicit FromDate and ToDate
                ' strings and always filters on a single location.
                ObjOleDbCommand.CommandText = "SELECT CompOffs.*, e.EmployeeCode,e.EmployeeName,e.Department,e.Designation" & _
                                              " from CompOffs inner join Employees as e on CompOffs.EmployeeId=e.EmployeeId  " & _
                                              " where  " & _
                                               " (Date between ? and ?) " & _
                                               " and e.AttendanceLocationId=? "
                ObjOleDbCommand.Parameters.AddWithValue("?", FromDate)
                ObjOleDbCommand.Parameters.AddWithValue("?", ToDate)
                ObjOleDbCommand.Parameters.AddWithValue("?", LocationId)


                If EmployeeCode <> "" Then
                    ObjOleDbCommand.CommandText += " and  e.EmployeeCode =? "
                    ObjOleDbCommand.Parameters.AddWithValue("?", EmployeeCode)
                End If
                ' The word All turns the status filter off here, where the other queries use an
                ' empty string.
                If Status <> "All" Then
                    ObjOleDbCommand.CommandText += " and  CompOffs.Status =? "
                    ObjOleDbCommand.Parameters.AddWithValue("?", Status)
                End If

                ' Only "desc", after trimming and ignoring case, gives descending order; anything
                ' else, including Nothing, gives ascending. The text appended to the SQL is always
                ' one of two fixed strings.
                Dim SortOrder As String = GetSortOrder(AscDesc)
                ' Rows are ordered by Date, which is always ascending, then by StringCode and
                ' NumericCode in the chosen direction. SortOrder starts with a space, so the
                ' clause becomes, for example, "order by Date, e.StringCode desc ,e.NumericCode
                ' desc".
                ObjOleDbCommand.CommandText += " order by Date, e.StringCode" & SortOrder & " ,e.NumericCode " & SortOrder

                ' Fills the table added at the start, so the caller finds the rows under the name
                ' dtCompOffs.
                objDBConnect.MyTableFill(ObjOleDbCommand, objGlobalDataSet.Tables("dtCompOffs"))
            Catch ex As Exception
                objError.Message = ex.Message
                Return False
            Finally
                objDBConnect.UnloadDB()
            End Try
            Return ""
        End Function

        Private Shared Function GetSortOrder(ByVal AscDesc As String) As String
            If AscDesc IsNot Nothing AndAlso AscDesc.Trim().Equals("desc", StringComparison.OrdinalIgnoreCase) Then
                Return " desc"
            End If
            Return " asc"
        End Function

        ''' <summary>
        ''' Adds the eight insert values in the column order that both INSERT statements use. OleDb
        ''' binds parameters by position, so a change to either column list must be matched here.
        ''' </summary>
        Private Shared Sub AddCompOffValues(ByVal objCommand As OleDbCommand, ByVal objCompOff As CompOff)
            objCommand.Parameters.AddWithValue("?", objCompOff.EmployeeId)
            objCommand.Parameters.AddWithValue("?", objCompOff.CompOffDate)
            objCommand.Parameters.AddWithValue("?", objCompOff.Duration)
            objCommand.Parameters.AddWithValue("?", objCompOff.Remarks)
            objCommand.Parameters.AddWithValue("?", objCompOff.ApprovedById)
            objCommand.Parameters.AddWithValue("?", objCompOff.ApprovedDate)
            objCommand.Parameters.AddWithValue("?", objCompOff.Status)
            objCommand.Parameters.AddWithValue("?", objCompOff.AppliedDate)
        End Sub
    End Class
End Namespace
