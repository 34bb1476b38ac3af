Imports eBioServerLibrary.Data.Master
Imports eBioServerLibrary.Data.Common

Namespace Manage
    ''' <summary>
    ''' Keeps a table of date ranges that assign a shift to a company's department, and reads them
    ''' back through a view query. Add and Update first call ValidateCompanyDepartmentShift with
    ''' KeepTransaction set. That call opens the connection, begins a transaction and clears room
    ''' for the new range by deleting, trimming or splitting the department's other ranges. The
    ''' caller's own insert or update then runs in that same open transaction and issues COMMIT, or
    ''' RollbackShiftChanges undoes everything. Methods that open the connection close it with
    ''' UnloadDB in a Finally block, except a successful CheckCompanyDepartmentShift with
    ''' KeepTransaction, which leaves that to its caller.
    ''' </summary>
    Public Class CompanyDepartmentShiftManagement : Inherits DatabaseConnection

        ''' <summary>
        ''' On success the object's CompanyDepartmentShiftId holds the new row's key. On failure
        ''' objError.Message carries the validation text or the exception message, and no other
        ''' field of the object is changed.
        ''' </summary>
        Public Shared Sub AddCompanyDepartmentShift(ByRef objCompanyDepartmentShift As CompanyDepartmentShift, ByRef objError As ErrorObj)

            ' The validation leaves its changes to the other ranges in a transaction open on the
            ' connection; the insert runs in it and commits them together.
            objError.Message = ValidateCompanyDepartmentShift(objCompanyDepartmentShift, True)
            ' A validation failure has already rolled back and closed the connection inside
            ' CheckCompanyDepartmentShift, or never opened it for a reversed range, so there is
            ' nothing to commit or close here.
            If objError.Message <> "" Then
                Exit Sub
            End If

            Try
                Dim cmd As OleDb.OleDbCommand
                Dim MyReader As IDataReader
                Dim cmdToExecute As OleDb.OleDbCommand

                cmd = New OleDb.OleDbCommand("Insert into CompanyDepartmentShifts(CompanyId,DepartmentId,FromDate,ToDate,ShiftId,ShiftType,LastModifiedDate)" & _
                                            " values('" & objCompanyDepartmentShift.CompanyId & "','" & objCompanyDepartmentShift.DepartmentId & "','" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & _
                                            "','" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "','" & _
                                            objCompanyDepartmentShift.ShiftId & "',?,'" & Now.ToString("yyyy-MM-dd HH:mm:ss") & "')")
                ' ShiftType is the only value bound as a parameter, and a Nothing type is stored
                ' as an empty string rather than NULL. OleDb binds ? placeholders by position, so
                ' adding another one means keeping the order in step.
                cmd.Parameters.AddWithValue("?", If(objCompanyDepartmentShift.ShiftType, ""))
                MyExecuteNonQuery(cmd)

                ' MySQL's last_insert_id() returns the key generated on this connection. Other
                ' databases take the largest key in the table, read while the transaction is still
                ' open.
                cmdToExecute = New OleDb.OleDbCommand(If(objConnection.DBType = "MYSQL", "select last_insert_id()", "Select max(CompanyDepartmentShiftId) From CompanyDepartmentShifts"))
                MyReader = MyExecuteReader(cmdToExecute)
                If MyReader.Read Then
                    objCompanyDepartmentShift.CompanyDepartmentShiftId = MyReader.Item(0)
                End If
                ' This COMMIT ends the transaction begun during validation, making the overlap
                ' adjustments and the new row permanent together.
                MyExecuteNonQuery(New OleDb.OleDbCommand("COMMIT"))

            Catch ex As Exception
                objError.Message = ex.Message
                ' Rolling back also discards the deletes, trims and splits made for this range, so
                ' a failed insert leaves the other ranges as they were.
                RollbackShiftChanges()
            Finally
                ' Closes the connection that validation left open.
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' Runs the same validate, write and commit sequence as the insert. The overlap queries
        ''' exclude this row's own id, so moving a range reshapes only its neighbours. If no row has
        ''' that id, the UPDATE changes nothing but the neighbour adjustments are still committed.
        ''' </summary>
        Public Shared Sub UpdateCompanyDepartmentShift(ByRef objCompanyDepartmentShift As CompanyDepartmentShift, ByRef objError As ErrorObj)

            objError.Message = ValidateCompanyDepartmentShift(objCompanyDepartmentShift, True)
            If objError.Message <> "" Then
                Exit Sub
            End If

            Try
                Dim cmd As OleDb.OleDbCommand
                cmd = New OleDb.OleDbCommand("Update CompanyDepartmentShifts set CompanyId='" & objCompanyDepartmentShift.CompanyId & "',DepartmentId='" & objCompanyDepartmentShift.DepartmentId & _
                                             "',FromDate='" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "',ToDate='" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & _
                                             "',ShiftId='" & objCompanyDepartmentShift.ShiftId & "',ShiftType=?,LastModifiedDate='" & Now.ToString("yyyy-MM-dd HH:mm:ss") & _
                                             "' where CompanyDepartmentShiftId=  " & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
                cmd.Parameters.AddWithValue("?", If(objCompanyDepartmentShift.ShiftType, ""))
                MyExecuteNonQuery(cmd)
                MyExecuteNonQuery(New OleDb.OleDbCommand("COMMIT"))
            Catch ex As Exception
                objError.Message = ex.Message
                RollbackShiftChanges()
            Finally
                UnloadDB(False)
            End Try

        End Sub


        ''' <summary>
        ''' Deletes each listed id with its own statement and no transaction. An exception stops the
        ''' loop at that id and is reported through objError, and rows deleted by earlier statements
        ''' are not restored here.
        ''' </summary>
        Public Shared Sub DeleteCompanyDepartmentShift(ByRef arrCompanyDepartmentShiftId As ArrayList, ByRef objError As ErrorObj)

            Try
                setupDB()

                For intloop As Integer = 0 To arrCompanyDepartmentShiftId.Count - 1
                    Dim cmd As OleDb.OleDbCommand
                    ' Each element is concatenated as text, so the list must hold numeric ids.
                    cmd = New OleDb.OleDbCommand("Delete  From CompanyDepartmentShifts where CompanyDepartmentShiftId= " & arrCompanyDepartmentShiftId(intloop) & "")
                    MyExecuteNonQuery(cmd)
                Next

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try

        End Sub

        ''' <summary>
        ''' ObjCompanyIdList goes inside IN(...) as is, so it must be a comma-separated list of ids,
        ''' e.g. "1,4". The view text is wrapped as the derived table a so its columns can be
        ''' filtered and sorted, earliest range first.
        ''' </summary>
        Public Shared Sub GetCompanyDepartmentShiftList(ByRef ObjDataview As DataView, ByVal ObjCompanyIdList As String, ByRef objError As ErrorObj)
            Try
                setupDB()

                Dim cmd As New OleDb.OleDbCommand
                cmd.CommandText = "select * from  ( " & vw_CompanyDepartmentShifts & " )  a  where CompanyId In(" & ObjCompanyIdList & ") order by FromDate,ToDate "
                Dim ds As New DataSet
                MyFill(cmd, ds)
                ' On failure ObjDataview is left as it was passed in.
                ObjDataview = ds.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' Looks up the row by the CompanyDepartmentShiftId already set on the object and copies
        ''' its columns into that object. When no row matches, the object keeps its values and
        ''' objError is not set, so the error alone does not reveal a miss.
        ''' </summary>
        Public Shared Sub GetCompanyDepartmentShiftDetailsById(ByRef objCompanyDepartmentShift As CompanyDepartmentShift, ByRef objError As ErrorObj)
            Try
                setupDB()
                Dim MyReader As IDataReader

                Dim cmd As OleDb.OleDbCommand
                cmd = New OleDb.OleDbCommand
                cmd.CommandText = "select * from CompanyDepartmentShifts where CompanyDepartmentShiftId= " & objCompanyDepartmentShift.CompanyDepartmentShiftId & " "

                MyReader = MyExecuteReader(cmd)
                If MyReader.Read Then
                    objCompanyDepartmentShift.DepartmentId = CStr(MyReader.Item("DepartmentId"))
                    objCompanyDepartmentShift.CompanyId = CStr(MyReader.Item("CompanyId"))
                    objCompanyDepartmentShift.FromDate = CStr(MyReader.Item("FromDate"))
                    objCompanyDepartmentShift.ToDate = CStr(MyReader.Item("ToDate"))
                    objCompanyDepartmentShift.ShiftId = CStr(MyReader.Item("ShiftId"))
                    objCompanyDepartmentShift.ShiftType = CStr(MyReader.Item("ShiftType"))
                    objCompanyDepartmentShift.ModifiedDate = CStr(MyReader.Item("LastModifiedDate"))
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub


        ''' <summary>
        ''' Same query as GetCompanyDepartmentShiftList, with FilterExperession appended after AND.
        ''' It must therefore be a complete SQL condition over the view's columns. Results are
        ''' sorted newest range first.
        ''' </summary>
        Public Shared Sub GetDepartmentDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal ObjCompanyIdList As String, ByVal FilterExperession As String, ByRef objError As ErrorObj)

            Try
                setupDB()
                Dim cmd As New OleDb.OleDbCommand
                cmd.CommandText = "select * from  ( " & vw_CompanyDepartmentShifts & " )  a  where CompanyId In(" & ObjCompanyIdList & ") and " & FilterExperession & " order by FromDate Desc,ToDate Desc"
                Dim ds As New DataSet
                MyFill(cmd, ds)
                objdataview = ds.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                UnloadDB(False)
            End Try
        End Sub

        ''' <summary>
        ''' A range whose ToDate equals FromDate is a valid single day. Only a reversed range is
        ''' rejected, and that check returns before any connection opens. Otherwise the result is
        ''' CheckCompanyDepartmentShift's, where an empty string means success.
        ''' </summary>
        Public Shared Function ValidateCompanyDepartmentShift(ByVal objCompanyDepartmentShift As CompanyDepartmentShift, Optional ByVal KeepTransaction As Boolean = False) As String

            If objCompanyDepartmentShift.ToDate < objCompanyDepartmentShift.FromDate Then
                Return ("ToDate Should be greater than FromDate.")
            End If
            Return CheckCompanyDepartmentShift(objCompanyDepartmentShift, KeepTransaction)
        End Function

        ''' <summary>
        ''' Deletes, trims or splits the other ranges of the department that the given range
        ''' overlaps, in one transaction. With KeepTransaction it succeeds with the transaction and
        ''' the connection left open for the caller's own write, which commits it; on a failure it
        ''' is rolled back here.
        ''' </summary>
        Public Shared Function CheckCompanyDepartmentShift(ByVal objCompanyDepartmentShift As CompanyDepartmentShift, Optional ByVal KeepTransaction As Boolean = False) As String

            Try
                Dim DepartmentId As Integer
                Dim ToDate As String
                Dim MyReader, MyReader1, MyReader2, MyReader3 As IDataReader
                Dim cmd, cmd1, cmd2, cmd3, cmd4, cmdInsert, cmdUpdate As OleDb.OleDbCommand
                setupDB()
                ' Every statement below runs in this transaction, so the four passes take effect
                ' together or are rolled back together.
                MyExecuteNonQuery(New OleDb.OleDbCommand(If(objConnection.DBType = "MYSQL", "START TRANSACTION", "BEGIN TRANSACTION")))
                DepartmentId = 0
                ' Pass one deletes other ranges of the same company and department that lie wholly
                ' inside the new one, e.g. an existing 5–8 under a new 1–10. Every pass excludes
                ' the range's own id so that an update never reshapes itself.
                cmd = New OleDb.OleDbCommand("Select CompanyDepartmentShiftId From CompanyDepartmentShifts Where FromDate  >= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <=#" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "# and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & " and CompanyId=" & objCompanyDepartmentShift.CompanyId & " and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
                MyReader = MyExecuteReader(cmd)
                While MyReader.Read
                    cmd1 = New OleDb.OleDbCommand("Delete From CompanyDepartmentShifts Where CompanyDepartmentShiftId=" & CInt(MyReader.Item("CompanyDepartmentShiftId")))
                    MyExecuteNonQuery(cmd1)
                End While

                ' Pass two cuts ranges that start on or before the new FromDate, reach it and end
                ' no later than the new ToDate, so they end the day before. An existing 1–10 under
                ' a new 5–20 becomes 1–4. A row starting on the same day was already deleted by
                ' pass one, so each trimmed row keeps FromDate ≤ ToDate.
                cmd2 = New OleDb.OleDbCommand("Select CompanyDepartmentShiftId From CompanyDepartmentShifts Where ToDate  >= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  <= #" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & "# and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & " and CompanyId=" & objCompanyDepartmentShift.CompanyId & " and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
                MyReader3 = MyExecuteReader(cmd2)
                While MyReader3.Read
                    cmdUpdate = New OleDb.OleDbCommand("Update CompanyDepartmentShifts set ToDate= '" & DateAdd(DateInterval.Day, -1, objCompanyDepartmentShift.FromDate).ToString("yyyy-MM-dd") & "' Where CompanyDepartmentShiftId=" & CInt(MyReader3.Item("CompanyDepartmentShiftId")))
                    MyExecuteNonQuery(cmdUpdate)
                End While

                ' Pass three makes ranges that start inside the new one begin the day after its
                ' ToDate. An existing 15–30 under a new 5–20 becomes 21–30. Rows that also ended
                ' inside were deleted in pass one.
                cmd3 = New OleDb.OleDbCommand("Select CompanyDepartmentShiftId From CompanyDepartmentShifts Where FromDate  >= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and FromDate  <=#" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & _
                                              "#  and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & " and CompanyId=" & objCompanyDepartmentShift.CompanyId & " and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
                MyReader1 = MyExecuteReader(cmd3)
                While MyReader1.Read
                    cmdUpdate = New OleDb.OleDbCommand("Update CompanyDepartmentShifts set FromDate= '" & DateAdd(DateInterval.Day, 1, objCompanyDepartmentShift.ToDate).ToString("yyyy-MM-dd") & "' Where CompanyDepartmentShiftId=" & CInt(MyReader1.Item("CompanyDepartmentShiftId")))
                    MyExecuteNonQuery(cmdUpdate)
                End While

                ' Pass four splits a range that encloses the new one. After passes two and three,
                ' only ranges starting before the new FromDate and ending after the new ToDate
                ' still match, e.g. an existing 1–31 under a new 10–15.
                cmd4 = New OleDb.OleDbCommand("Select CompanyDepartmentShiftId,ToDate,ShiftId,ShiftType From CompanyDepartmentShifts Where FromDate  <= #" & objCompanyDepartmentShift.FromDate.ToString("yyyy-MM-dd") & "# and ToDate  >=#" & objCompanyDepartmentShift.ToDate.ToString("yyyy-MM-dd") & _
                                              "#  and DepartmentId=" & objCompanyDepartmentShift.DepartmentId & " and CompanyId=" & objCompanyDepartmentShift.CompanyId & " and CompanyDepartmentShiftId<>" & objCompanyDepartmentShift.CompanyDepartmentShiftId & "")
                MyReader2 = MyExecuteReader(cmd4)
                While MyReader2.Read
                    ToDate = CDate(MyReader2.Item("ToDate")).ToString("yyyy-MM-dd")
                    ' The tail 16–31 is inserted with the old range's shift and type, and its
                    ' LastModifiedDate holds the date only.
                    cmdInsert = New OleDb.OleDbCommand("Insert into CompanyDepartmentShifts(CompanyId,DepartmentId,FromDate,ToDate,ShiftId,ShiftType,LastModifiedDate)" & _
                                            " values('" & objCompanyDepartmentShift.CompanyId & "','" & objCompanyDepartmentShift.DepartmentId & "','" & DateAdd(DateInterval.Day, 1, objCompanyDepartmentShift.ToDate).ToString("yyyy-MM-dd") & _
                                            "','" & ToDate & "','" & _
                                            MyReader2.Item("ShiftId") & "',?,'" & Now.ToString("yyyy-MM-dd") & "')")
                    cmdInsert.Parameters.AddWithValue("?", MyReader2.Item("ShiftType") & "")
                    MyExecuteNonQuery(cmdInsert)

                    ' The original row is then cut to 1–9, leaving the new range's days free.
                    cmdUpdate = New OleDb.OleDbCommand("Update CompanyDepartmentShifts set ToDate= '" & DateAdd(DateInterval.Day, -1, objCompanyDepartmentShift.FromDate).ToString("yyyy-MM-dd") & "' Where CompanyDepartmentShiftId=" & CInt(MyReader2.Item("CompanyDepartmentShiftId")))
                    MyExecuteNonQuery(cmdUpdate)

                End While
                ' With KeepTransaction the transaction stays open for the caller's write, which
                ' must COMMIT or roll back and then call UnloadDB.
                If Not KeepTransaction Then MyExecuteNonQuery(New OleDb.OleDbCommand("COMMIT"))

                Return ("")

            Catch ex As Exception
                RollbackShiftChanges()
                ' Clearing the flag makes the Finally block close the connection even when the
                ' caller asked to keep it, since the rolled-back transaction has nothing left to
                ' continue.
                KeepTransaction = False
                Return ex.Message
            Finally
                If Not KeepTransaction Then UnloadDB(False)
            End Try
        End Function

        ''' <summary>
        ''' Called on the failure paths of the insert, the update and the overlap check. Its own
        ''' errors are swallowed so that the original exception message is the one reported.
        ''' </summary>
        Private Shared Sub RollbackShiftChanges()
            Try
                MyExecuteNonQuery(New OleDb.OleDbCommand("ROLLBACK"))
            Catch ex As Exception
                ' A connection that failed has its transaction rolled back by the server.
            End Try
        End Sub

    End Class
End Namespace
