' Reads, validates, saves and deletes out-duty records for employees, and builds a report dataset
' of them with company settings from MasterSettings. Every database method opens its own DBConnect
' and releases it in Finally. Each method builds OleDb text with positional "?" placeholders, so
' values must be added in the same order their placeholders appear. AddUpdateOutDuty sends an Id
' of "0" or "" to AddOutDuty and any other Id to UpdateOutDutyById. Both run ValidateOutDuty
' first, which also fills EmployeeId, ApprovedById and AppliedDate on the passed object before
' anything is written.
Imports System.Data.OleDb
Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Data.Master
Imports System.Web
Imports eBioServerLibrary.Utilities

Namespace Manage
Public Class OutDutyManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Returns a view of one year's out-duties joined with the employee, that employee's attendance
    ''' location code and the optional approver. Errors go into objError.Message, so the caller must
    ''' pass an ErrorObj that already exists.
    ''' </summary>
    Public Shared Function GetOutDuties(ByRef objdataview As DataView, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByVal Year As String, ByVal Status As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
        Dim DB As New DBConnect
        Try
            Dim myOleDbCommand As New OleDbCommand
            ' Both branches return Date and ApprovedDate as day/month/year text in FDate and
            ' ADate; only the formatting function differs between MySQL and the other server.
            If DB.DBType.Contains("MYSQL") Then
                myOleDbCommand.CommandText = "SELECT OutDuties.*, DATE_FORMAT(OutDuties.Date, ""%d/%m/%Y"") as FDate, " + _
                " DATE_FORMAT(OutDuties.ApprovedDate, ""%d/%m/%Y"") as ADate, e.EmployeeCode, e.EmployeeName, Locations.Code as AttendanceLocation, a.EmployeeName as ApprovedBy,a.EmployeeCode as " + _
                " ApprovedByCode from OutDuties inner join Employees as e on OutDuties.EmployeeId=e.EmployeeId " + _
                " left outer join Employees as a on OutDuties.ApprovedById=a.EmployeeId " + _
                " inner join Locations on e.AttendanceLocationId=Locations.Id " + _
                 " where ((Date between ? and ?) " + _
                 " ) "

            Else
                myOleDbCommand.CommandText = "SELECT OutDuties.*, CONVERT(varchar, OutDuties.Date, 103) as FDate , " + _
                " CONVERT(varchar, OutDuties.ApprovedDate, 103) as ADate, e.EmployeeCode, e.EmployeeName, Locations.Code as AttendanceLocation, a.EmployeeName as ApprovedBy,a.EmployeeCode as " + _
                " ApprovedByCode from OutDuties inner join Employees as e on OutDuties.EmployeeId=e.EmployeeId " + _
                " left outer join Employees as a on OutDuties.ApprovedById=a.EmployeeId " + _
                " inner join Locations on e.AttendanceLocationId=Locations.Id  " + _
                " where ((Date between ? and ?) ) "

            End If
            ' A Year of Y becomes the inclusive range Y-01-01 to Y-12-31. These two values bind to
            ' the first two placeholders, so they must be added before any filter below.
            AddParameter(myOleDbCommand, Year + "-01-01")
            AddParameter(myOleDbCommand, Year + "-12-31")

            ' A LocationId of "0" means every location. Either way, a non-empty UserLocation
            ' limits rows to the locations listed for UserId in UserLocations.
            If LocationId <> "0" Then
                myOleDbCommand.CommandText = myOleDbCommand.CommandText + " and e.AttendanceLocationId =? "
                AddParameter(myOleDbCommand, LocationId)
            End If

            If UserLocation <> "" Then
                myOleDbCommand.CommandText = myOleDbCommand.CommandText + " and  e.AttendanceLocationId in (select LocationId from UserLocations where UserId=? ) "
                AddParameter(myOleDbCommand, UserId)
            End If

            ' An empty Status returns every status; each filter appends its clause and its value
            ' together so placeholder order stays matched.
            If Status <> "" Then
                myOleDbCommand.CommandText = myOleDbCommand.CommandText + " and OutDuties.Status=? "
                AddParameter(myOleDbCommand, Status)
            End If
            Dim objDataSet As New DataSet
            DB.MyFill(myOleDbCommand, objDataSet)

            ' Only the first table of the filled set is exposed, as its default view with no sort
            ' applied.
            objdataview = objDataSet.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
            Return False
        Finally
            DB.UnloadDB()
        End Try
        Return ""

    End Function


    ''' <summary>
    ''' Fills objDataTable with the record whose Id matches, or leaves it empty. ApprovedBy comes
    ''' from a left join, so it is null when no approver is stored.
    ''' </summary>
    Public Shared Sub GetOutDutyById(ByVal OutDutyId As String, ByRef objDataTable As DataTable, ByRef objErrorObj As ErrorObj)
        Dim DB As New DBConnect
        Try
            Dim myOleDbCommand As New OleDbCommand
            Dim mySql As String = "select OutDuties.*,e.EmployeeCode, " + _
            " Employees.EmployeeName as ApprovedBy from OutDuties " + _
            " inner join Employees as e on OutDuties.EmployeeId = e.EmployeeId  " + _
            " left outer join Employees on OutDuties.ApprovedById = Employees.EmployeeId" + _
            " where OutDuties.Id = ? "
            myOleDbCommand = New OleDbCommand(mySql)
            AddParameter(myOleDbCommand, OutDutyId)
            DB.MyTableFill(myOleDbCommand, objDataTable)
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            DB.UnloadDB()
        End Try

    End Sub
    '-----------------------------

    Public Shared Function GetEmployeeOutDuties(ByRef objdataTable As DataTable, ByVal EmployeeId As String, ByVal Year As String, ByVal Status As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
        Dim DB As New DBConnect
        Try
            Dim myOleDbCommand As New OleDbCommand
            myOleDbCommand.CommandText = "SELECT OutDuties.* from OutDuties  " + _
                 " where ((Date between ? and ?) " + _
                 " ) " + _
                 " and EmployeeId=? "
            ' Parameter order here is the year start, the year end and then EmployeeId, matching
            ' the three placeholders in the fixed text.
            AddParameter(myOleDbCommand, Year + "-01-01")
            AddParameter(myOleDbCommand, Year + "-12-31")
            AddParameter(myOleDbCommand, EmployeeId)
            If Status <> "" Then
                myOleDbCommand.CommandText = myOleDbCommand.CommandText + " and OutDuties.Status=? "
                AddParameter(myOleDbCommand, Status)
            End If
            myOleDbCommand.CommandText = myOleDbCommand.CommandText + " order by Date desc "
            DB.MyTableFill(myOleDbCommand, objdataTable)

        Catch ex As Exception
            objError.Message = ex.Message
            Return False
        Finally
            DB.UnloadDB()
        End Try
        Return ""

    End Function


    ''' <summary>
    ''' Returns a year's out-duties for every employee that has an EmployeeManagers row naming
    ''' ManagerId, newest first, with the employee's code and name.
    ''' </summary>
    Public Shared Function GetManagerOutDuties(ByRef objdataTable As DataTable, ByVal ManagerId As String, ByVal Year As String, ByVal Status As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
        Dim DB As New DBConnect
        Try
            Dim myOleDbCommand As New OleDbCommand
            myOleDbCommand.CommandText = "SELECT OutDuties.*,  Employees.EmployeeCode, Employees.EmployeeName from OutDuties " + _
                 " inner join Employees on OutDuties.EmployeeId = Employees.EmployeeId " + _
                 " where ((Date between ? and ?) " + _
                 " ) " + _
                 " and ( OutDuties.EmployeeId in (select EmployeeId from EmployeeManagers where ManagerId=?) ) "
            AddParameter(myOleDbCommand, Year + "-01-01")
            AddParameter(myOleDbCommand, Year + "-12-31")
            AddParameter(myOleDbCommand, ManagerId)
            If Status <> "" Then
                myOleDbCommand.CommandText = myOleDbCommand.CommandText + " and OutDuties.Status=? "
                AddParameter(myOleDbCommand, Status)
            End If
            myOleDbCommand.CommandText = myOleDbCommand.CommandText + " order by OutDuties.Date desc"
            DB.MyTableFill(myOleDbCommand, objdataTable)

        Catch ex As Exception
            objError.Message = ex.Message
            Return False
        Finally
            DB.UnloadDB()
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' An Id of "0" or "" marks a new record; ValidateOutDuty uses the same test to decide whether
    ''' to exclude the record's own Id from its duplicate check.
    ''' </summary>
    Public Shared Sub AddUpdateOutDuty(ByRef objOutDuty As OutDuty, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As ErrorObj)
        If objOutDuty.Id = "0" Or objOutDuty.Id = "" Then
            AddOutDuty(objOutDuty, UserLocation, UserId, objErrorObj)
        Else
            UpdateOutDutyById(objOutDuty, UserLocation, UserId, objErrorObj)
        End If

    End Sub


    ''' <summary>
    ''' Validates, then inserts, and writes the new Id back into objOutDuty, which is why it is
    ''' passed ByRef. Validation failures and database errors both end up in objErrorObj.Message.
    ''' </summary>
    Public Shared Sub AddOutDuty(ByRef objOutDuty As OutDuty, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As ErrorObj)
        Dim DB As New DBConnect
        Try
            objErrorObj.Message = ValidateOutDuty(objOutDuty, UserLocation, UserId)
            If objErrorObj.Message <> "" Then
                DB.UnloadDB()
                Exit Sub
            End If
            Try
                Dim cmd As New OleDbCommand
                If DB.DBType.Contains("MYSQL") Then
                    cmd.CommandText = "INSERT INTO OutDuties (EmployeeId,Date,Duration,Remarks,ApprovedById,ApprovedDate,Status,AppliedDate)" + _
                " VALUES(?, ?, ?, ?, ?, ?, ?, ?) "
                    ' AddOutDutyValues adds the eight values in the same order as the column list
                    ' above.
                    AddOutDutyValues(cmd, objOutDuty)
                    DB.MyExecuteNonQuery(cmd)
                    ' The eight insert values are cleared so the identity query runs with no
                    ' leftover parameters. last_insert_id() is per connection in MySQL, so it must
                    ' run on this same DB before UnloadDB.
                    cmd.Parameters.Clear()
                    cmd.CommandText = "select last_insert_id() "
                    objOutDuty.Id = DB.MyExecuteScalar(cmd)

                Else
                    ' OUTPUT INSERTED.Id returns the new key as the scalar result of the insert
                    ' itself, so no second query is needed.
                    cmd.CommandText = "INSERT INTO OutDuties (EmployeeId,Date,Duration,Remarks,ApprovedById,ApprovedDate,Status,AppliedDate) " + _
                " output INSERTED.Id " + _
                " VALUES(?, ?, ?, ?, ?, ?, ?, ?) "
                    AddOutDutyValues(cmd, objOutDuty)
                    objOutDuty.Id = DB.MyExecuteScalar(cmd)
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
    ''' ValidateOutDuty must run first: it replaces objOutDuty.EmployeeId with the Id found for
    ''' EmployeeCode and resolves ApprovedById, and both values are used in the update below.
    ''' </summary>
    Public Shared Sub UpdateOutDutyById(ByVal objOutDuty As OutDuty, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As ErrorObj)
        Dim DB As New DBConnect
        Try
            objErrorObj.Message = ValidateOutDuty(objOutDuty, UserLocation, UserId)
            If objErrorObj.Message <> "" Then
                DB.UnloadDB()
                Exit Sub
            End If

            Dim myOleDbCommand As New OleDbCommand

            ' Only the approval fields and Remarks change. EmployeeId, Date, Duration and
            ' AppliedDate keep their stored values, even though validation checked them. The
            ' record must belong to the employee that validation checked.
            Dim mySql As String = "Update OutDuties set  Status=?,ApprovedById=?,ApprovedDate=?," + _
                                " Remarks=?" + _
                                " where (Id = ?) and EmployeeId=?"
            myOleDbCommand = New OleDbCommand(mySql)
            AddParameter(myOleDbCommand, objOutDuty.Status)
            AddParameter(myOleDbCommand, objOutDuty.ApprovedById)
            AddParameter(myOleDbCommand, objOutDuty.ApprovedDate)
            AddParameter(myOleDbCommand, objOutDuty.Remarks)
            AddParameter(myOleDbCommand, objOutDuty.Id)
            AddParameter(myOleDbCommand, objOutDuty.EmployeeId)
            DB.MyExecuteNonQuery(myOleDbCommand)

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            DB.UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" when the record is acceptable, otherwise the first error message found. Checks
    ''' run in order: out-duty date, duration, approved date, remarks, employee, location access,
    ''' approver, and same-day duplicate. As side effects it sets EmployeeId, ApprovedById and
    ''' AppliedDate on objOutDuty.
    ''' </summary>
    Public Shared Function ValidateOutDuty(ByRef objOutDuty As OutDuty, ByVal UserLocation As String, ByVal UserId As String) As String

        Try
            ' Only convertibility is tested. The parsed value is discarded and the original string
            ' is what gets stored.
            Dim d As Date = CDate(objOutDuty.OutDutyDate)
        Catch e As Exception
            Return ("Invalid Out Duty  Date.")

        End Try

        Dim Dur As Integer
        Try
            ' CInt accepts numeric text and rounds fractions. The range check that follows allows
            ' 0 through 1440 inclusive, so "1440" passes and "1441" fails.
            Dur = CInt(objOutDuty.Duration)

        Catch e As Exception
            Return "Invalid Duration."
        End Try
        If Dur < 0 Or Dur > 1440 Then
            Return "Invalid Duration."
        End If


        Try
            ' ApprovedDate must be convertible even when no approver is given, because an empty
            ' string makes CDate throw.
            Dim d As Date = CDate(objOutDuty.ApprovedDate)
        Catch e As Exception
            Return ("Invalid Approved  Date.")

        End Try
        ' A length of exactly 500 is still accepted; 501 is rejected.
        If Len(objOutDuty.Remarks) > 500 Then
            Return "Please enter Remarks with less than 500 characters."
        End If
        If CommonFunctions.CheckSpecialCharacters(objOutDuty.Remarks) Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        End If

        Dim dtEmployee As New DataTable
        Dim dtOutDuties As New DataTable
        Dim db As New DBConnect
        Try
            Dim cmd As New OleDbCommand("Select EmployeeId, AttendanceLocationId, ReportingTo From Employees " + _
                                        "Where EmployeeCode = ? ")
            AddParameter(cmd, objOutDuty.EmployeeCode)
            db.MyTableFill(cmd, dtEmployee)
            ' The employee is found by EmployeeCode. With several matches, the first row returned
            ' wins.
            If dtEmployee.Rows.Count <= 0 Then Return "Invalid EmployeeCode."
            objOutDuty.EmployeeId = dtEmployee.Rows(0).Item("EmployeeId")
            Dim AttLocId As Object = dtEmployee.Rows(0).Item("AttendanceLocationId")
            'Get Location for Employee is in User Role
            If (UserLocation <> "") Then
                Dim dtEmpLoc As New DataTable
                cmd = New OleDbCommand("Select 1 " + _
                                       "from UserLocations " + _
                                       "where LocationId=? and UserId=?")
                AddParameter(cmd, AttLocId)
                AddParameter(cmd, UserId)

                db.MyTableFill(cmd, dtEmpLoc)
                If dtEmpLoc.Rows.Count = 0 Then
                    db.UnloadDB()
                    Return "No Access to Employee Code."
                End If

            End If
            ' ApprovedById is reset to "0" so a stale Id on the object is never kept. Only a
            ' non-empty ApprovedByCode can set it again.
            objOutDuty.ApprovedById = "0"
            If objOutDuty.ApprovedByCode <> "" Then
                Dim dtApprover As New DataTable
                cmd = New OleDbCommand("Select EmployeeId From Employees " + _
                         "Where EmployeeCode = ? ")
                AddParameter(cmd, objOutDuty.ApprovedByCode)
                db.MyTableFill(cmd, dtApprover)
                If dtApprover.Rows.Count > 0 Then
                    objOutDuty.ApprovedById = dtApprover.Rows(0).Item("EmployeeId")
                Else
                    db.UnloadDB()
                    Return "Invalid Employee Approver."
                End If

            End If
            ' A resolved approver must also be one of this employee's managers in
            ' EmployeeManagers, otherwise the record is refused.
            If objOutDuty.ApprovedById <> "0" Then
                Dim dtApprover As New DataTable
                cmd = New OleDbCommand("Select 1 from EmployeeManagers  where EmployeeManagers.EmployeeId=? and EmployeeManagers.ManagerId=?")
                AddParameter(cmd, objOutDuty.EmployeeId)
                AddParameter(cmd, objOutDuty.ApprovedById)

                db.MyTableFill(cmd, dtApprover)
                If dtApprover.Rows.Count = 0 Then
                    db.UnloadDB()
                    Return "Invalid Employee Approver."
                End If

            End If

            ' Any record for the same employee and date blocks the save unless it is Rejected.
            ' When updating, the record's own Id is excluded so it does not count against itself.
            Dim mySql As String = "Select * from OutDuties where Status <> 'Rejected' and EmployeeId=? " + _
            " and  Date = ?"
            Dim hasId As Boolean = Not (objOutDuty.Id = "0" Or objOutDuty.Id = "")
            If hasId Then
                mySql = mySql + " and Id <> ?"
            End If

            cmd = New OleDbCommand(mySql)
            AddParameter(cmd, objOutDuty.EmployeeId)
            AddParameter(cmd, objOutDuty.OutDutyDate)
            If hasId Then AddParameter(cmd, objOutDuty.Id)
            db.MyTableFill(cmd, dtOutDuties)

        Catch ex As Exception
            db.UnloadDB()
            Return ex.Message
        Finally
            db.UnloadDB()
        End Try
        ' The duplicate result is checked after Finally has released the connection, since
        ' dtOutDuties stays filled in memory.
        If dtOutDuties.Rows.Count > 0 Then
            Return "Out Duty record already exists on same Day."
        End If
        ' AppliedDate is set to the server's current day in year-month-day form using the
        ' invariant culture. AddOutDuty stores this value; the update statement leaves the stored
        ' one unchanged.
        objOutDuty.AppliedDate = Now.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
        Return ""
    End Function

    ''' <summary>
    ''' Deletes by Id without checking that the record exists. On error a fresh ErrorObj is created,
    ''' so a Nothing argument still comes back holding the message.
    ''' </summary>
    Public Shared Sub DeleteOutDuty(ByVal OutDutyId As String, ByRef objError As ErrorObj)
        Dim DB As New DBConnect

        Try

            Dim myOleDbCommand As New OleDbCommand
            myOleDbCommand.CommandText = "Delete from OutDuties where Id= ?"
            AddParameter(myOleDbCommand, OutDutyId)
            DB.MyExecuteNonQuery(myOleDbCommand)

        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            DB.UnloadDB()
        End Try
    End Sub
    '-----------------

    Public Shared Function GetOutDutyDataSet(ByRef objCompany As Company, ByRef objGlobalDataSet As DataSet, ByVal LocationId As String, ByVal Status As String, ByVal EmployeeCode As String, ByVal FromDate As String, ByVal ToDate As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
        Dim dtCompany As New DataTable
        objGlobalDataSet.Tables.Add("dtOutDuties")

        Dim DB As New DBConnect
        Try
            Dim myOleDbCommand As New OleDbCommand

            'Get Master settings Data

            myOleDbCommand.CommandText = "SELECT * from MasterSettings"
            DB.MyTableFill(myOleDbCommand, dtCompany)
            Dim CompanyName As String = ""
            Dim Logo As String = ""
            Dim AttendanceDay As String = "01"
            Dim AttendanceMonth As String = "01"
            'get Setting
            Dim dvCompany As DataView = New DataView(dtCompany, "Name ='AttendanceDay'", "", DataViewRowState.CurrentRows)
            If dvCompany.Count > 0 Then
                AttendanceDay = dvCompany.Item(0).Item("Value")
            End If
            'get Setting
            dvCompany = New DataView(dtCompany, "Name ='AttendanceMonth'", "", DataViewRowState.CurrentRows)
            If dvCompany.Count > 0 Then
                AttendanceMonth = dvCompany.Item(0).Item("Value")
            End If
            'get Setting
            dvCompany = New DataView(dtCompany, "Name ='Logo'", "", DataViewRowState.CurrentRows)
            If dvCompany.Count > 0 Then
                Logo = dvCompany.Item(0).Item("Value")
            End If
            'get Setting
            dvCompany = New DataView(dtCompany, "Name ='Name'", "", DataViewRowState.CurrentRows)
            If dvCompany.Count > 0 Then
                CompanyName = dvCompany.Item(0).Item("Value")
            End If


            If dtCompany.Rows.Count > 0 Then
                objCompany.Logo = dtCompany.Rows(0).Item("Value")
            Else
                objCompany.Logo = ""
            End If
            ' These assignments set the final values for objCompany, including Logo from the
            ' 'Logo' setting.
            objCompany.AttendanceDay = AttendanceDay
            objCompany.AttendanceMonth = AttendanceMonth
            objCompany.Logo = Logo
            objCompany.Name = CompanyName

            myOleDbCommand.CommandText = "SELECT OutDuties.*, e.EmployeeCode,e.EmployeeName,e.Department,e.Designation from OutDuties" + _
            " inner join Employees as e on OutDuties.EmployeeId=e.EmployeeId  " + _
            " where   (Date between ? and ?) " + _
                 " and e.AttendanceLocationId=? "
            ' FromDate and ToDate bind to the two date placeholders as given, with no conversion,
            ' and LocationId binds to the third.
            AddParameter(myOleDbCommand, FromDate)
            AddParameter(myOleDbCommand, ToDate)
            AddParameter(myOleDbCommand, LocationId)

            If EmployeeCode <> "" Then
                myOleDbCommand.CommandText = myOleDbCommand.CommandText + " and  e.EmployeeCode =? "
                AddParameter(myOleDbCommand, EmployeeCode)
            End If


            ' Unlike the other list methods, this one treats the literal "All" as no status
            ' filter; an empty Status filters for records whose Status is empty.
            If Status <> "All" Then
                myOleDbCommand.CommandText = myOleDbCommand.CommandText + " and  OutDuties.Status =? "
                AddParameter(myOleDbCommand, Status)
            End If
            Dim sortDirection As String = SortOrderKeyword(AscDesc)
            ' Date always sorts ascending. Only the employee code parts take the chosen direction,
            ' e.g. AscDesc "DESC" gives "order by Date, e.StringCode desc ,e.NumericCode desc".
            myOleDbCommand.CommandText = myOleDbCommand.CommandText + " order by Date, e.StringCode" + sortDirection + " ,e.NumericCode " + sortDirection

            DB.MyTableFill(myOleDbCommand, objGlobalDataSet.Tables("dtOutDuties"))
        Catch ex As Exception
            objError.Message = ex.Message
            Return False
        Finally
            DB.UnloadDB()
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' OleDb binds parameters by position, so the "?" name is ignored and the order of calls
    ''' decides which placeholder each value fills. A Nothing value is sent as "" instead of a null.
    ''' </summary>
    Private Shared Sub AddParameter(ByVal cmd As OleDbCommand, ByVal value As Object)
        cmd.Parameters.AddWithValue("?", If(value, ""))
    End Sub

    Private Shared Sub AddOutDutyValues(ByVal cmd As OleDbCommand, ByVal objOutDuty As OutDuty)
        AddParameter(cmd, objOutDuty.EmployeeId)
        AddParameter(cmd, objOutDuty.OutDutyDate)
        AddParameter(cmd, objOutDuty.Duration)
        AddParameter(cmd, objOutDuty.Remarks)
        AddParameter(cmd, objOutDuty.ApprovedById)
        AddParameter(cmd, objOutDuty.ApprovedDate)
        AddParameter(cmd, objOutDuty.Status)
        AddParameter(cmd, objOutDuty.AppliedDate)
    End Sub

    ''' <summary>
    ''' Only "desc", compared after trimming and without regard to case, gives " desc". Anything
    ''' else, including Nothing or "descending", gives " asc". The leading space lets the result be
    ''' appended straight after a column name.
    ''' </summary>
    Private Shared Function SortOrderKeyword(ByVal AscDesc As String) As String
        If AscDesc IsNot Nothing AndAlso AscDesc.Trim().Equals("desc", StringComparison.OrdinalIgnoreCase) Then Return " desc"
        Return " asc"
    End Function
End Class
End Namespace
