Imports eBioServerLibrary.Utilities
Imports eBioServerLibrary.Data.Common
Namespace Manage

Public Class EmployeeLeaveManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Fills objdataview with every EmployeeLeaves row for one employee and leave year. On any
    ''' exception only objError.Message is set, and objdataview keeps whatever the caller passed in.
    ''' </summary>
    Public Shared Sub GetEmployeeLeaveSummary(ByVal EmployeeId As Integer, ByVal Year As String, ByRef objdataview As DataView, ByRef objError As ErrorObj)

        Try
            setupDB()

            Dim Command As New OleDb.OleDbCommand
            ' CInt(Year) turns the year text into a number before it is joined into the SQL. A
            ' non-numeric year string raises an exception, which the Catch reports through
            ' objError.
            Command.CommandText = "select * " & _
                                  "from EmployeeLeaves " & _
                                  "where EmployeeId=" & EmployeeId & " " & _
                                  "and LeaveYear=" & CInt(Year) & ""

            Dim ds As New DataSet()
            MyFill(Command, ds)
            ' Only the first table of the filled DataSet is used. Its DefaultView has no sort or
            ' row filter applied here.
            objdataview = ds.Tables(0).DefaultView()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            ' Because this call sits in Finally, UnloadDB runs after both a successful fill and a
            ' failed one.
            UnloadDB()
        End Try
    End Sub

    ''' <purpose>Add  Employee Leaves Details into master table</purpose>
    Public Shared Sub UpdateActualLeavesByEmployeeIdAndYear(ByVal EmployeeId As Integer, _
                                                      ByVal LeaveTypeId As Integer, _
                                                      ByVal Year As String, _
                                                      ByVal AllowedLeaves As Double, _
                                                      ByRef objErrorObj As ErrorObj)

        Try
            If Not CommonFunctions.ValidateNumeric(Trim(CStr(AllowedLeaves))) Then
                objErrorObj.Message = "Please enter Allowed Leaves as a Numeric value."
            End If

            setupDB()

            Dim Command As OleDb.OleDbCommand
            ' Looks up the row for this employee, year and leave type. Finding one leads to an
            ' update of that row, and finding none leads to an insert, so the method behaves as an
            ' upsert on that key.
            Command = New OleDb.OleDbCommand("Select EmployeeLeavesId from EmployeeLeaves where EmployeeId= " & _
                                              EmployeeId & " and LeaveYear=" & CInt(Year) & " and LeaveTypeId=" & LeaveTypeId)

            Dim DbReader As IDataReader = MyExecuteReader(Command)

            ' Only the first row returned is read. If several rows share the key, only that one's
            ' AllowedLeaves is changed.
            If DbReader.Read Then
                ' InvariantCulture always writes a period as the decimal separator. For example,
                ' 2.5 is written as 2.5 rather than 2,5 under a comma-decimal culture, so the
                ' number stays valid in the SQL text.
                Command = New OleDb.OleDbCommand("Update EmployeeLeaves set " & "AllowedLeaves=" & AllowedLeaves.ToString(Globalization.CultureInfo.InvariantCulture) & _
                                                    " where EmployeeLeavesId=" & DbReader("EmployeeLeavesId"))

            Else

                Command = New OleDb.OleDbCommand("Insert into EmployeeLeaves(EmployeeId,LeaveTypeId,LeaveYear,AllowedLeaves) " & _
                                                 "values(" & EmployeeId & "," & LeaveTypeId & "," & CInt(Year) & "," & AllowedLeaves.ToString(Globalization.CultureInfo.InvariantCulture) & ")")

            End If
            ' The reader is closed before the write is executed. The update text has already
            ' copied the EmployeeLeavesId it needed from the reader.
            DbReader.Close()


            MyExecuteNonQuery(Command)
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            ' This overload calls UnloadDB with True, while the list overload calls it with no
            ' argument.
            UnloadDB(True)
        End Try

    End Sub

    ''' <summary>
    ''' Pairs arrEmployeeId(i) with arrLeaveTypeId(i) and gives every pair the same AllowedLeaves
    ''' for one year. arrLeaveTypeId needs at least as many items as arrEmployeeId, and any extra
    ''' items are ignored.
    ''' </summary>
    Public Shared Sub UpdateActualLeavesByEmployeeIdAndYear(ByVal arrEmployeeId As ArrayList, _
                                                      ByVal arrLeaveTypeId As ArrayList, _
                                                      ByVal Year As String, _
                                                      ByVal AllowedLeaves As Double, _
                                                      ByRef objErrorObj As ErrorObj)

        Try
            If Not CommonFunctions.ValidateNumeric(Trim(CStr(AllowedLeaves))) Then
                objErrorObj.Message = "Please enter Allowed Leaves  a Numeric value."
            End If

            setupDB()
            ' Each pair gets its own lookup and write. If an exception occurs part-way, the pairs
            ' already written stay written, the remaining ones are skipped, and only the message
            ' reaches objErrorObj.
            For i As Integer = 0 To arrEmployeeId.Count - 1
                Dim Command As OleDb.OleDbCommand
                Command = New OleDb.OleDbCommand("Select EmployeeLeavesId from EmployeeLeaves where EmployeeId= " & arrEmployeeId(i) & " and LeaveYear=" & CInt(Year) & " and LeaveTypeId=" & arrLeaveTypeId(i))
                Dim DbReader As IDataReader = MyExecuteReader(Command)

                If DbReader.Read Then
                    Command = New OleDb.OleDbCommand("Update EmployeeLeaves set " & "AllowedLeaves=" & AllowedLeaves.ToString(Globalization.CultureInfo.InvariantCulture) & " where EmployeeLeavesId=" & DbReader("EmployeeLeavesId"))
                Else
                    Command = New OleDb.OleDbCommand("Insert into EmployeeLeaves(EmployeeId,LeaveTypeId,LeaveYear,AllowedLeaves) " & _
                                                    "values(" & arrEmployeeId(i) & "," & arrLeaveTypeId(i) & "," & CInt(Year) & "," & AllowedLeaves.ToString(Globalization.CultureInfo.InvariantCulture) & ")")
                End If
                ' Closed on every pass so that each iteration starts its lookup with no reader
                ' left open from the last one.
                DbReader.Close()

                MyExecuteNonQuery(Command)
            Next

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Returns the approved leave entries of one employee that touch the attendance year starting
    ''' in Year. Their dates are clipped to the bounds of that year in the returned view.
    ''' </summary>
    Public Shared Sub GetLeaveSummary(ByVal EmployeeId As Integer, ByVal Year As String, ByRef objdataview As DataView, ByRef objError As ErrorObj)
        Try

            ' Generate ToDate And FromDate -----------------------
            setupDB()
            Dim ObjReader1 As IDataReader

            ' Reads the attendance-year start month and day from MasterSettings. Each falls back
            ' to '01' when its setting row is missing, so the default year runs from the first of
            ' January to the thirty-first of December.
            Dim Command1 As New OleDb.OleDbCommand("Select coalesce((select Value From MasterSettings where Name='AttendanceMonth'), '01') as AttendanceYearStartMonth, coalesce((select Value From MasterSettings where Name='AttendanceDay'), '01') as AttendanceYearStartDate")
            ObjReader1 = MyExecuteReader(Command1)

            Dim R As Integer = 0
            Dim dDateFrom As String = ""
            Dim dDateTo As String = ""

            If ObjReader1.Read Then
                ' The year, month and day are joined with spaces, parsed by CDate, and formatted
                ' as yyyy-MM-dd text so the same string can be used in SQL and in comparisons.
                dDateFrom = CDate(Year & " " & ObjReader1("AttendanceYearStartMonth") & " " & ObjReader1("AttendanceYearStartDate")) _
                .ToString("yyyy-MM-dd")
                ' The end date is one year after the start, minus one day. A start of month 04,
                ' day 01 gives an end of 03-31 in the following year, and the default 01/01 start
                ' gives 12-31 of the same year.
                dDateTo = (DateAdd(DateInterval.Day, -1, DateAdd(DateInterval.Year, 1, CDate(dDateFrom)))).ToString("yyyy-MM-dd")
            End If
            ObjReader1.Close()

            Dim DateRangeCriteria As String
            ' The #...# delimiters mark date literals. A row matches when its FromDate or its
            ' ToDate lies within the computed year.
            DateRangeCriteria = "EmployeeId =" & EmployeeId & " " & "and (FromDate Between #" & dDateFrom & "# And #" & dDateTo & "# or ToDate  between #" & dDateFrom & "# And #" & dDateTo & "#)"

            Dim Command As New OleDb.OleDbCommand
            Command.CommandText = "select * " & _
                                  "from  ( " & vw_LeaveEntries & " )  a " & _
                                  " where " & _
                                   DateRangeCriteria & " and IsApproved=" & CInt(True)

            Dim ds As New DataSet()
            MyFill(Command, ds)
            objdataview = ds.Tables(0).DefaultView()

            ' Walks the view by index, moving any FromDate earlier than the year start forward to
            ' it and any ToDate later than the year end back to it. A leave running from late in
            ' the previous year is therefore reported as starting at the year start. These edits
            ' change only the in-memory rows, not the database.
            Do Until objdataview.Count = R

                If objdataview(R)("FromDate") < dDateFrom Then
                    objdataview(R)("FromDate") = dDateFrom
                End If
                If objdataview(R)("ToDate") > dDateTo Then
                    objdataview(R)("ToDate") = dDateTo
                End If
                R = R + 1
            Loop


        Catch ex As Exception
            ' Unlike the other methods, this one stores ex.ToString, which includes the exception
            ' type and stack trace, not just the message.
            objError.Message = ex.ToString
        Finally
            UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Lists active leave types (Recordstatus=1) whose Gender matches the given value or is 'All',
    ''' sorted by LeaveTypeSName. Single quotes in Gender are doubled so they stay inside the SQL
    ''' string literal.
    ''' </summary>
    Public Shared Sub GetLeaveTypeDetailsByGender(ByRef objdataView As DataView, ByVal Gender As String, ByRef objError As ErrorObj)
        Try
            setupDB()

            Dim Command As New OleDb.OleDbCommand
            Command.CommandText = "select * " & _
                                  "from LeaveTypes " & _
                                  "where Recordstatus=1 and (Gender = 'All' or Gender = '" & Replace(Gender, "'", "''") & "') order by LeaveTypeSName"

            Dim ds As New DataSet()
            MyFill(Command, ds)
            objdataView = ds.Tables(0).DefaultView()
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try

    End Sub

    Public Overloads Shared Function GetEmployeeLeaveLimitByLeaveTypeID(ByVal EmployeeId As Integer, _
                                                               ByVal LeaveTypeId As Integer, _
                                                               ByVal Year As String, _
                                                               ByRef objError As ErrorObj) As Double
        ' -1 is returned both when no row exists and when an exception occurs. Only objError tells
        ' these two cases apart.
        Dim lfEmployeeLeaves As Double = -1
        Try
            setupDB()
            Dim ObjReader As IDataReader
            Dim ObjCommand As New OleDb.OleDbCommand

            ObjCommand.CommandText = "select AllowedLeaves " & _
                                     "from EmployeeLeaves " & _
                                     "where EmployeeId=" & EmployeeId & " " & _
                                     "and LeaveYear=" & CInt(Year) & " " & _
                                     "and LeaveTypeId=" & LeaveTypeId

            ObjReader = MyExecuteReader(ObjCommand)

            If ObjReader.Read Then
                ' CDbl raises an exception on a DBNull AllowedLeaves. The Catch then records the
                ' message, and -1 is returned.
                lfEmployeeLeaves = CDbl(ObjReader("AllowedLeaves"))
            End If

            ObjReader.Close()

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB(True)
        End Try

        Return lfEmployeeLeaves

    End Function


End Class

End Namespace
