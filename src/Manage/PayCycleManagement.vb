' Manages pay cycles and the payslips that belong to them, reading and writing the PayCycles,
' Payslips, SalaryStructures and Employees tables through OleDb commands with positional "?"
' parameters. Each Shared method that touches the database opens its own DBConnect and releases it
' in a Finally block, so no connection or other state is kept between calls. Saving a cycle goes
' through AddUpdatePayCycle, which picks insert or update, and both of those validate first.
' GetPayslips both builds and lists a cycle's payslips, and UpdatePayslipComponent edits one
' payslip column and recomputes its totals. Where SQL differs, a DBType containing "MYSQL" selects
' MySQL syntax and anything else gets SQL Server syntax.
Imports eBioServerLibrary.Utilities
Imports eBioServerLibrary.Data
Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Data.Master
Imports System.Data.OleDb
Imports System.Globalization

Namespace Manage
    ''' <summary>
    ''' The database methods catch exceptions and hand back the message: most copy it into a ByRef
    ''' ErrorObj, while UpdatePayslipComponent returns it as a string. ValidatePayCycle also returns
    ''' a message string, and an empty string means success.
    ''' </summary>
    Public Class PayCycleManagement
        Inherits DatabaseConnection


        '''<summary>Retrieve the PayCycles list</summary>
        Public Shared Function GetPayCycles(ByRef objdataview As DataView, ByVal Year As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")

            ' The connection is created before the Try so the Finally block can always reach it
            ' and call UnloadDB, whether the query succeeds or throws.
            Dim objDBConnect As New DBConnect
            Try
                Dim objOleDbCommand As New OleDbCommand
                If objDBConnect.DBType.Contains("MYSQL") Then
                    ' DATE_FORMAT with %d/%m/%Y on MySQL and CONVERT style 103 on SQL Server both
                    ' yield day/month/year text, so callers see the same PDate, FDate and TDate
                    ' format on either database, next to the raw date columns.
                    objOleDbCommand.CommandText = "SELECT *, DATE_FORMAT(PayDate, ""%d/%m/%Y"") as PDate, DATE_FORMAT(FromDate, ""%d/%m/%Y"") as FDate, " &
                        " DATE_FORMAT(ToDate, ""%d/%m/%Y"") as TDate " &
                        "  from PayCycles "
                    ' The two branches differ only in how the dates are formatted; the PayDate
                    ' filter and the ordering are the same.
                    objOleDbCommand.CommandText = objOleDbCommand.CommandText & " where (PayDate between ? and ?) "
                    objOleDbCommand.CommandText = objOleDbCommand.CommandText + " order by PayDate"

                Else

                    objOleDbCommand.CommandText = "SELECT *, CONVERT(varchar, PayDate, 103) as PDate , CONVERT(varchar, FromDate, 103) as FDate ," &
                      " CONVERT(varchar, ToDate, 103) as TDate " &
                      " from PayCycles "

                    objOleDbCommand.CommandText = objOleDbCommand.CommandText & "   where (PayDate between ? and ?) "
                    objOleDbCommand.CommandText = objOleDbCommand.CommandText + "  order by PayDate"

                End If
                ' The placeholders take the year's first and last day as the strings Year &
                ' "-01-01" and Year & "-12-31". OleDb matches "?" by position, not by name, so
                ' they must be added in WHERE-clause order.
                objOleDbCommand.Parameters.AddWithValue("?", Year & "-01-01")
                objOleDbCommand.Parameters.AddWithValue("?", Year & "-12-31")


                Dim objDataSet As New DataSet
                objDBConnect.MyFill(objOleDbCommand, objDataSet)
                ' Only the first table of the filled DataSet is used. On failure objdataview keeps
                ' whatever the caller passed, because this assignment is the last step, and the
                ' function returns an empty string either way.
                objdataview = objDataSet.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try

            Return ""

        End Function
        ''' <summary>
        ''' Retrieve all details of PayCycle based on Id.
        ''' </summary>
        ''' <param name="dtPayCycle">Returns PayCycle details.</param>
        ''' <param name="PayCycleId">PayCycle Id.</param>
        ''' <param name="objError">returns errormessage </param>
        Public Shared Function GetPayCycleDetailsById(ByRef dtPayCycle As DataTable, ByVal PayCycleId As String, ByRef objError As ErrorObj)
            Dim objDBConnect As New DBConnect

            Try
                Dim objOleDbCommand As New OleDbCommand

                ' An unknown Id yields an empty table rather than an error. dtPayCycle is replaced
                ' by a fresh table before the fill, so rows from an earlier call never remain in
                ' it.
                objOleDbCommand.CommandText = "SELECT *  from PayCycles   " +
                                            " where Id=?"
                objOleDbCommand.Parameters.AddWithValue("?", PayCycleId)
                dtPayCycle = New DataTable
                objDBConnect.MyTableFill(objOleDbCommand, dtPayCycle)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Deletes PayCycle details.
        ''' </summary>
        ''' <param name="PayCycleId">PayCycle Id.</param>
        ''' <param name="objError">returns errormessage </param>
        Public Shared Sub DeletePayCycle(ByVal PayCycleId As String, ByRef objError As ErrorObj)
            Dim objDBConnect As New DBConnect()
            Try
                Dim objOleDbCommand As New OleDbCommand
                ' The cycle's Payslips rows are removed before the cycle itself, so no payslip is
                ' left referring to a deleted PayCycles Id.
                objOleDbCommand.CommandText = "Delete from Payslips where PayCycleId= ?"
                objOleDbCommand.Parameters.AddWithValue("?", PayCycleId)
                objDBConnect.MyExecuteNonQuery(objOleDbCommand)
                ' Only the command text changes here. The single PayCycleId parameter added above
                ' is reused, so both deletes bind the same value.
                objOleDbCommand.CommandText = "Delete from PayCycles where Id= ?"
                objDBConnect.MyExecuteNonQuery(objOleDbCommand)


            Catch ex As Exception
                ' This catch replaces the caller's ErrorObj with a new instance through ByRef
                ' before setting its message, which the other methods do not do.
                objError = New ErrorObj
                objError.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Adding the PayCycle details and based on Id update the PayCycle details .
        ''' </summary>
        ''' <param name="objPayCycle">PayCycle Object.</param>
        ''' <param name="objErrorObj">Return the respective Error Message.</param>
        Public Shared Sub AddUpdatePayCycle(ByRef objPayCycle As PayCycle, ByRef objErrorObj As ErrorObj)
            ' An Id of "0" or empty marks a cycle that is not stored yet, so it is inserted and
            ' receives its generated Id. Any other Id is updated in place.
            If objPayCycle.Id = "0" Or objPayCycle.Id = "" Then
                AddPayCycle(objPayCycle, objErrorObj)
            Else
                UpdatePayCycleById(objPayCycle, objErrorObj)
            End If
        End Sub


        '''<summary>Add the PayCycle details </summary>
        Public Shared Sub AddPayCycle(ByRef objPayCycle As PayCycle, ByRef objErrorObj As ErrorObj)
            Dim objDBConnect As New DBConnect

            Try

                ' Validation runs before any SQL. On success it writes an empty string, which
                ' clears any earlier message. A non-empty message stays in objErrorObj, and the
                ' method returns without touching the table.
                objErrorObj.Message = PayCycleManagement.ValidatePayCycle(objPayCycle)
                If objErrorObj.Message <> "" Then
                    objDBConnect.UnloadDB()
                    Exit Sub
                End If

                Try
                    Dim objOleDbCommand As New OleDbCommand
                    If objDBConnect.DBType.Contains("MYSQL") Then
                        objOleDbCommand.CommandText = "INSERT INTO PayCycles (Name,PayDate,FromDate,ToDate,Status) VALUES(?, ?, ?, ?,?) "
                        objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.Name)
                        objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.PayDate)
                        objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.FromDate)
                        objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.ToDate)
                        objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.Status)

                        objDBConnect.MyExecuteNonQuery(objOleDbCommand)
                        objOleDbCommand.Parameters.Clear()
                        ' On MySQL the new Id comes from a second statement. last_insert_id()
                        ' reports the value for the current connection, so it has to run on the
                        ' same objDBConnect right after the insert. The parameters are cleared
                        ' because this query takes none.
                        objOleDbCommand.CommandText = "select last_insert_id() "
                        objPayCycle.Id = objDBConnect.MyExecuteScalar(objOleDbCommand)


                    Else
                        ' OUTPUT INSERTED.Id makes the insert itself return the generated Id, so a
                        ' single MyExecuteScalar both inserts the row and fetches the Id.
                        objOleDbCommand.CommandText = "INSERT INTO PayCycles (Name,PayDate,FromDate,ToDate,Status)  output INSERTED.Id VALUES(?, ?, ?, ?,?) "
                        objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.Name)
                        objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.PayDate)
                        objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.FromDate)
                        objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.ToDate)
                        objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.Status)

                        objPayCycle.Id = objDBConnect.MyExecuteScalar(objOleDbCommand)
                    End If


                Catch ex As Exception
                    ' The inner Catch records insert failures and the outer one covers validation.
                    ' Both lead to the outer Finally, which unloads the connection.
                    objErrorObj.Message = ex.Message
                End Try
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try
        End Sub

        '''<summary>Based on PayCycle Id update the PayCycle details</summary>
        Public Shared Sub UpdatePayCycleById(ByVal objPayCycle As PayCycle, ByRef objErrorObj As ErrorObj)

            Dim objDBConnect As New DBConnect
            Try
                ' The update is keyed only by Id. The affected-row count is not checked, so an Id
                ' with no matching row changes nothing and sets no message.
                objErrorObj.Message = PayCycleManagement.ValidatePayCycle(objPayCycle)
                If objErrorObj.Message <> "" Then
                    objDBConnect.UnloadDB()
                    Exit Sub
                End If
                Dim strSql As String
                Dim objOleDbCommand As New OleDbCommand
                strSql = "Update PayCycles set  Name=?,PayDate=?,FromDate=?,ToDate=?,Status=? where (Id = ?)"

                ' The command declared above is replaced here. Parameters follow the SET list and
                ' then Id, matching the six placeholders by position.
                objOleDbCommand = New OleDbCommand(strSql)
                objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.Name)
                objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.PayDate)
                objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.FromDate)
                objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.ToDate)
                objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.Status)
                objOleDbCommand.Parameters.AddWithValue("?", objPayCycle.Id)
                objDBConnect.MyExecuteNonQuery(objOleDbCommand)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Checks run in a fixed order and the first failure is returned: pay date, then Name
        ''' (blank, over 50 characters, special characters), then From and To dates, then their
        ''' order. CDate parses with the current culture, so which date text is accepted depends on
        ''' that culture. For example, From later than To gives "Invalid Attendance From/To Date.",
        ''' while equal dates pass.
        ''' </summary>
        Public Shared Function ValidatePayCycle(ByRef objPayCycle As PayCycle) As String
            Dim dtPayDate As DateTime, dtFromDate As DateTime, dtTodate As DateTime
            Try

                dtPayDate = CDate(objPayCycle.PayDate)

            Catch ex As Exception
                Return "Invalid Pay Date."
            End Try

            If objPayCycle.Name.Trim() = "" Or objPayCycle.Name.Trim() = " " Then
                Return "Please enter Name."
            ElseIf Len(objPayCycle.Name) > 50 Then
                Return "Please enter Name with less than 50 characters."
            ElseIf CheckSpecialCharacters(objPayCycle.Name) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            Else
                Try

                    dtFromDate = CDate(objPayCycle.FromDate)

                Catch ex As Exception
                    Return "Invalid Attendance From Date."
                End Try
                Try

                    dtTodate = CDate(objPayCycle.ToDate)

                Catch ex As Exception
                    Return "Invalid Attendance To Date."
                End Try
                ' PayDate is only checked for parsing and is not compared against the From/To
                ' range.
                If dtTodate < dtFromDate Then
                    Return "Invalid Attendance From/To Date."
                End If
            End If
            Return ""

        End Function
        'Payslips
        Public Shared Function GetPayslips(ByRef DtPaySlips As DataTable, LocationId As String, UserLocation As String, UserId As String, PayCycleId As String, ByRef objError As ErrorObj, Optional ByVal EmployeeCode As String = "", Optional AscDesc As String = " asc")

            ' For a cycle whose Status is not "Freezed", this first brings its payslips in line
            ' with the employees in scope, then returns the listing in DtPaySlips. A frozen cycle
            ' skips that sync, and its stored payslips are listed unchanged. An unknown PayCycleId
            ' leaves dtCycle empty, so Rows(0) throws and only the message reaches objError.
            Dim objDBConnect As New DBConnect
            Try
                Dim objOleDbCommand As New OleDbCommand
                Dim dtCycle As New DataTable
                objOleDbCommand.CommandText = "SELECT * from PayCycles where Id=?  "
                objOleDbCommand.Parameters.AddWithValue("?", PayCycleId)
                objDBConnect.MyTableFill(objOleDbCommand, dtCycle)
                If dtCycle.Rows(0).Item("Status") <> "Freezed" Then
                    ' PayDate is turned into invariant yyyy-MM-dd text, so the EffectiveDate
                    ' comparison below receives the same string shape whatever the server culture.
                    Dim dtPayDate As DateTime = dtCycle.Rows(0).Item("PayDate")
                    Dim strPayDate As String = dtPayDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                    Dim dtEmployees As New DataTable
                    objOleDbCommand.Parameters.Clear()
                    objOleDbCommand.CommandText = "SELECT EmployeeId,WorkStatus from Employees "
                    ' A specific LocationId limits employees to it, and a non-empty UserLocation
                    ' to the user's locations as well; with neither, every employee is taken.
                    ' The listing query below repeats this filter, so keep both in step.
                    If LocationId <> "0" Then
                        objOleDbCommand.CommandText = objOleDbCommand.CommandText & " where AttendanceLocationId=? "
                        objOleDbCommand.Parameters.AddWithValue("?", LocationId)
                        If UserLocation <> "" Then
                            objOleDbCommand.CommandText = objOleDbCommand.CommandText & " and AttendanceLocationId  in ( select  LocationId from UserLocations where UserId=?) "
                            objOleDbCommand.Parameters.AddWithValue("?", UserId)
                        End If
                    ElseIf UserLocation <> "" Then
                        objOleDbCommand.CommandText = objOleDbCommand.CommandText & " where AttendanceLocationId  in ( select  LocationId from UserLocations where UserId=?) "
                        objOleDbCommand.Parameters.AddWithValue("?", UserId)

                    End If

                    objDBConnect.MyTableFill(objOleDbCommand, dtEmployees)
                    ' Employees are handled one by one. A WorkStatus of "w" makes sure a payslip
                    ' exists, and any other status removes that employee's payslip from this
                    ' cycle. For example, a "w" employee without a payslip gets one inserted,
                    ' while an employee with another status who has a payslip loses it.
                    For Each drEmp In dtEmployees.Rows
                        Dim EmpId As String = Convert.ToString(drEmp("EmployeeId"))
                        objOleDbCommand.Parameters.Clear()
                        If drEmp("WorkStatus") = "w" Then
                            objOleDbCommand.CommandText = "select count(1) from PaySlips where PayCycleId=? and EmployeeId=? "
                            objOleDbCommand.Parameters.AddWithValue("?", PayCycleId)
                            objOleDbCommand.Parameters.AddWithValue("?", EmpId)

                            ' Only employees with no payslip in this cycle yet get one, so
                            ' existing payslips, including components edited through
                            ' UpdatePayslipComponent, survive repeated calls.
                            If objDBConnect.MyExecuteScalar(objOleDbCommand) = "0" Then
                                Dim dtSalaryStructure As New DataTable
                                objOleDbCommand.Parameters.Clear()
                                If objDBConnect.DBType.Contains("MYSQL") Then
                                    ' The structure used is the latest one with EffectiveDate on
                                    ' or before the pay date. Limit 1 on MySQL and Top 1 on SQL
                                    ' Server both take the first row after sorting by
                                    ' EffectiveDate descending.
                                    objOleDbCommand.CommandText = "select  * from SalaryStructures where EffectiveDate <= ? and EmployeeId=? order by EffectiveDate desc Limit 1 "
                                Else
                                    objOleDbCommand.CommandText = "select Top 1 * from SalaryStructures where EffectiveDate <= ? and EmployeeId=? order by EffectiveDate desc"
                                End If
                                objOleDbCommand.Parameters.AddWithValue("?", strPayDate)
                                objOleDbCommand.Parameters.AddWithValue("?", EmpId)
                                objDBConnect.MyTableFill(objOleDbCommand, dtSalaryStructure)
                                objOleDbCommand.Parameters.Clear()
                                ' With no structure in force, the payslip is created with gross
                                ' and net "0" and empty Remarks. This statement does not set the
                                ' numbered component columns.
                                If dtSalaryStructure.Rows.Count = 0 Then
                                    objOleDbCommand.CommandText = "insert into PaySlips (EmployeeId, PayCycleId, GrossSalary, NetSalary, Remarks) values (?,?,'0','0','')"
                                    objOleDbCommand.Parameters.AddWithValue("?", EmpId)
                                    objOleDbCommand.Parameters.AddWithValue("?", PayCycleId)

                                    objDBConnect.MyExecuteNonQuery(objOleDbCommand)
                                Else
                                    objOleDbCommand.CommandText = "insert into PaySlips (EmployeeId, PayCycleId, GrossSalary, NetSalary,"
                                    ' Component columns are named 1 to 50 and quoted with
                                    ' backticks on MySQL or brackets on SQL Server. This gives
                                    ' "[1],[2],...,[50]," before Remarks.
                                    For ComponentId = 1 To 50
                                        If objDBConnect.DBType.Contains("MYSQL") Then
                                            objOleDbCommand.CommandText = objOleDbCommand.CommandText & "`" & ComponentId & "`,"
                                        Else
                                            objOleDbCommand.CommandText = objOleDbCommand.CommandText & "[" & ComponentId & "],"

                                        End If
                                    Next

                                    ' Placeholders follow the column list exactly: EmpId,
                                    ' PayCycleId, GrossSalary, NetSalary, then one per component
                                    ' column 1 to 50, then Remarks, 55 in all. Each component
                                    ' value comes from the structure column with the same name and
                                    ' is passed as a string.
                                    objOleDbCommand.CommandText = objOleDbCommand.CommandText & "Remarks) values (?,?, ?,?,"
                                    objOleDbCommand.Parameters.AddWithValue("?", EmpId)
                                    objOleDbCommand.Parameters.AddWithValue("?", PayCycleId)
                                    objOleDbCommand.Parameters.AddWithValue("?", Convert.ToString(dtSalaryStructure.Rows(0).Item("GrossSalary")))
                                    objOleDbCommand.Parameters.AddWithValue("?", Convert.ToString(dtSalaryStructure.Rows(0).Item("NetSalary")))
                                    For ComponentId = 1 To 50
                                        objOleDbCommand.CommandText = objOleDbCommand.CommandText & "?,"
                                        objOleDbCommand.Parameters.AddWithValue("?", Convert.ToString(dtSalaryStructure.Rows(0).Item(ComponentId.ToString())))
                                    Next
                                    objOleDbCommand.CommandText = objOleDbCommand.CommandText & "?)"
                                    objOleDbCommand.Parameters.AddWithValue("?", Convert.ToString(dtSalaryStructure.Rows(0).Item("Remarks")))
                                    objDBConnect.MyExecuteNonQuery(objOleDbCommand)

                                End If


                            End If
                        Else
                            objOleDbCommand.CommandText = "delete from PaySlips where PayCycleId=? and EmployeeId=? "
                            objOleDbCommand.Parameters.AddWithValue("?", PayCycleId)
                            objOleDbCommand.Parameters.AddWithValue("?", EmpId)
                            objDBConnect.MyExecuteNonQuery(objOleDbCommand)
                        End If

                    Next
                End If
                ' The listing runs for frozen and unfrozen cycles alike. Parameters are cleared
                ' because the command still holds those of the last sync statement.
                DtPaySlips = New DataTable
                objOleDbCommand.Parameters.Clear()
                objOleDbCommand.CommandText = "select PaySlips.*, Employees.EmployeeCode, Employees.EmployeeName, Employees.Department, Employees.Designation, Locations.Code as AttendanceLocation from PaySlips inner join Employees on PaySlips.EmployeeId=Employees.EmployeeId inner join Locations on Employees.AttendanceLocationId=Locations.Id where PayCycleId=?"
                objOleDbCommand.Parameters.AddWithValue("?", PayCycleId)
                ' Each optional filter appends its text and its parameter together, after
                ' PayCycleId, so placeholder order always matches parameter order. EmployeeCode
                ' narrows the result to a single employee.
                If LocationId <> "0" Then
                    objOleDbCommand.CommandText = objOleDbCommand.CommandText & "  and Employees.AttendanceLocationId=? "
                    objOleDbCommand.Parameters.AddWithValue("?", LocationId)
                End If
                If UserLocation <> "" Then
                    objOleDbCommand.CommandText = objOleDbCommand.CommandText & " and Employees.AttendanceLocationId  in ( select  LocationId from UserLocations where UserId=?) "
                    objOleDbCommand.Parameters.AddWithValue("?", UserId)
                End If
                If EmployeeCode <> "" Then
                    objOleDbCommand.CommandText = objOleDbCommand.CommandText & " and Employees.EmployeeCode =? "
                    objOleDbCommand.Parameters.AddWithValue("?", EmployeeCode)
                End If
                ' SortDirection only ever yields " asc" or " desc", so AscDesc never reaches the
                ' SQL as raw text. Both StringCode and NumericCode are sorted in that one
                ' direction.
                Dim SortOrder As String = SortDirection(AscDesc)
                objOleDbCommand.CommandText = objOleDbCommand.CommandText & " order by Employees.StringCode" & SortOrder & " , Employees.NumericCode " & SortOrder

                objDBConnect.MyTableFill(objOleDbCommand, DtPaySlips)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try
            Return ""
        End Function
        Public Shared Sub GetPayslipDetailsbyId(ByVal Id As String, PayCycleId As String, ByRef dtPayslip As DataTable,
                                                ByRef dtSalaryStructure As DataTable, ByRef PayCycleStatus As String, ByRef objErrorObj As ErrorObj)
            ' Returns the cycle's Status, the payslip row, and the salary structure in force for
            ' that payslip's employee on the cycle's pay date. It uses the same
            ' latest-EffectiveDate lookup as GetPayslips. The employee is taken from the payslip,
            ' not from the cycle. An unknown cycle or payslip Id makes Rows(0) throw, and the
            ' message goes to objErrorObj with the later outputs left unassigned.
            Dim objDBConnect As New DBConnect
            Try
                Dim objOleDbCommand As New OleDbCommand
                Dim dtCycle As New DataTable
                objOleDbCommand.CommandText = "SELECT * from PayCycles where Id=?  "
                objOleDbCommand.Parameters.AddWithValue("?", PayCycleId)
                objDBConnect.MyTableFill(objOleDbCommand, dtCycle)
                PayCycleStatus = dtCycle.Rows(0).Item("Status")
                Dim dtPayDate As DateTime = dtCycle.Rows(0).Item("PayDate")
                Dim strPayDate As String = dtPayDate.ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
                dtPayslip = New DataTable

                objOleDbCommand.Parameters.Clear()
                objOleDbCommand.CommandText = "SELECT * from Payslips  where Id=?"
                objOleDbCommand.Parameters.AddWithValue("?", Id)
                objDBConnect.MyTableFill(objOleDbCommand, dtPayslip)
                Dim EmployeeId As String = dtPayslip.Rows(0).Item("EmployeeId")
                dtSalaryStructure = New DataTable
                objOleDbCommand.Parameters.Clear()
                If objDBConnect.DBType.Contains("MYSQL") Then
                    objOleDbCommand.CommandText = "select * from SalaryStructures where EffectiveDate <= ? and EmployeeId=?  order by EffectiveDate desc Limit 1 "
                Else
                    objOleDbCommand.CommandText = "select Top 1 * from SalaryStructures where EffectiveDate <= ? and EmployeeId=?  order by EffectiveDate desc "
                End If
                objOleDbCommand.Parameters.AddWithValue("?", strPayDate)
                objOleDbCommand.Parameters.AddWithValue("?", EmployeeId)

                objDBConnect.MyTableFill(objOleDbCommand, dtSalaryStructure)
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try

        End Sub
        ''' <summary>
        ''' Stores one component as "Value|Remarks" in the payslip column named by PayComponentId,
        ''' then recomputes GrossSalary and NetSalary from all named PayComponents. Returns an empty
        ''' string on success, a message when Remarks is over 50 characters or contains special
        ''' characters, or the exception message.
        ''' </summary>
        Public Shared Function UpdatePayslipComponent(ByVal PayslipId As String, PayComponentId As String, Value As String, Remarks As String) As String
            If Len(Remarks) > 50 Then
                Return "Please enter Remarks with less than 30 characters."
            ElseIf CheckSpecialCharacters(Remarks) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            Else
                Dim objDBConnect As New DBConnect
                Try
                    Dim objOleDbCommand As New OleDbCommand
                    ' The parse result is discarded. NumberStyles.None accepts only digits, so any
                    ' other PayComponentId throws here and nothing is written; only a digit string
                    ' is spliced into the column name.
                    Integer.Parse(PayComponentId, NumberStyles.None, CultureInfo.InvariantCulture)
                    objOleDbCommand.CommandText = "Update Payslips set [" & PayComponentId & "] = ? where Id=?  "
                    ' The value and the remark share one column, joined by "|". For example, Value
                    ' "1500" with Remarks "bonus" stores "1500|bonus", and the total loop below
                    ' reads the text before the first "|".
                    objOleDbCommand.Parameters.AddWithValue("?", Value & "|" & Remarks)
                    objOleDbCommand.Parameters.AddWithValue("?", PayslipId)
                    If objDBConnect.DBType.Contains("MYSQL") Then
                        ' The column name is built with SQL Server brackets and converted to MySQL
                        ' backticks afterwards, so it is written only once.
                        objOleDbCommand.CommandText = objOleDbCommand.CommandText.Replace("[", "`")
                        objOleDbCommand.CommandText = objOleDbCommand.CommandText.Replace("]", "`")
                    End If

                    objDBConnect.MyExecuteNonQuery(objOleDbCommand)

                    Dim strSql As String
                    Dim dtPayComponent As New DataTable
                    Dim dtPaySlip As New DataTable
                    Dim TotalDeduction As Double = 0
                    Dim TotalAddition As Double = 0
                    strSql = "select * from Payslips where Id=?"
                    ' A fresh command is created for each later statement, so no parameters carry
                    ' over from the update above.
                    objOleDbCommand = New OleDbCommand(strSql)
                    objOleDbCommand.Parameters.AddWithValue("?", PayslipId)
                    objDBConnect.MyTableFill(objOleDbCommand, dtPaySlip)

                    ' Only components with a non-empty Name count toward the totals. Each
                    ' component's Id names its payslip column.
                    strSql = "SELECT *  FROM PayComponents  where Name !='' "
                    objOleDbCommand = New OleDbCommand(strSql)
                    objDBConnect.MyTableFill(objOleDbCommand, dtPayComponent)
                    For Each drPC In dtPayComponent.Rows
                        ' A NULL column counts as "0". Otherwise the text before the first "|" is
                        ' the value, and an empty value is skipped by the check below.
                        Dim ColValue As String = IIf(IsDBNull(dtPaySlip.Rows(0).Item(drPC("Id").ToString())), "0", dtPaySlip.Rows(0).Item(drPC("Id").ToString())).ToString().Split("|")(0)
                        If ColValue <> "" Then
                            If CStr(drPC("Type")) = "Addition" Then
                                ' The string is converted to Double by late binding, so text that
                                ' is not numeric throws here.
                                TotalAddition += ColValue
                            Else
                                ' Every Type other than "Addition" is counted as a deduction.
                                TotalDeduction += ColValue
                            End If
                        End If

                    Next
                    ' TotalDeduction is reused to hold the net, additions minus deductions. For
                    ' example, component 1 Addition "1000|x" and component 2 Deduction "200|" give
                    ' GrossSalary "1000" and NetSalary "800".
                    TotalDeduction = (TotalAddition - TotalDeduction)
                    strSql = "Update Payslips set  GrossSalary=?, NetSalary=? where Id = ? "
                    objOleDbCommand = New OleDbCommand(strSql)
                    ' CStr formats the totals with the current culture before they are bound as
                    ' strings.
                    objOleDbCommand.Parameters.AddWithValue("?", CStr(TotalAddition))
                    objOleDbCommand.Parameters.AddWithValue("?", CStr(TotalDeduction))
                    objOleDbCommand.Parameters.AddWithValue("?", PayslipId)
                    objDBConnect.MyExecuteNonQuery(objOleDbCommand)

                Catch ex As Exception
                    ' Returning from the Catch still runs the Finally block, so the connection is
                    ' unloaded on failure as well.
                    Return ex.Message
                Finally
                    objDBConnect.UnloadDB()
                End Try


                Return ""

            End If


        End Function


        ''' <summary>
        ''' Returns one employee's payslips whose cycle PayDate lies between FromDate and ToDate,
        ''' joined with the cycle's PayDate, Name (as PayCycle) and Id, and ordered by PayDate.
        ''' FromDate and ToDate are bound as given, so their text must be in a form the database
        ''' accepts as a date. With ShowAll False only frozen cycles are included, and the return
        ''' value is always an empty string.
        ''' </summary>
        Public Shared Function GetPayslipsByEmployeeId(ByRef dtPayslips As DataTable, FromDate As String, ToDate As String, EmployeeId As String, ByRef objError As ErrorObj, Optional ByVal ShowAll As Boolean = True)

            Dim objDBConnect As New DBConnect
            Try
                Dim objOleDbCommand As New OleDbCommand
                objOleDbCommand.CommandText = "SELECT  Payslips.*, PayCycles.PayDate,PayCycles.Name as PayCycle,PayCycles.Id as PayCycleId from Payslips inner join PayCycles on Payslips.PayCycleId=PayCycles.Id  " &
                    " where ( PayDate between ? and ? ) and EmployeeId=? "
                objOleDbCommand.Parameters.AddWithValue("?", FromDate)
                objOleDbCommand.Parameters.AddWithValue("?", ToDate)
                objOleDbCommand.Parameters.AddWithValue("?", EmployeeId)
                If Not ShowAll Then
                    ' The frozen filter is fixed text with no placeholder, so appending it after
                    ' the three parameters leaves their positions intact.
                    objOleDbCommand.CommandText = objOleDbCommand.CommandText & " and PayCycles.Status='Freezed' "
                End If
                objOleDbCommand.CommandText = objOleDbCommand.CommandText & "  order by PayDate"

                dtPayslips = New DataTable
                objDBConnect.MyTableFill(objOleDbCommand, dtPayslips)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Trims the input and compares it case-insensitively: only "desc" gives " desc", while
        ''' Nothing, "" or anything else gives " asc". The leading space is needed because the
        ''' result is appended straight after a column name.
        ''' </summary>
        Private Shared Function SortDirection(ByVal AscDesc As String) As String
            If AscDesc IsNot Nothing AndAlso AscDesc.Trim().Equals("desc", StringComparison.OrdinalIgnoreCase) Then
                Return " desc"
            End If
            Return " asc"
        End Function


    End Class

End Namespace
