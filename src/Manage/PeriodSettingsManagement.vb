' Reads and writes the settings of three periods, each with a name, begin time, end time, duration
' and status, as one row per setting in the MasterSettings name/value table. GetPeriodSettings
' fills a caller-supplied PeriodSettings object one key at a time. SavePeriodSettings first runs
' ValidatePeriodSettins and writes nothing if it returns a message. It then replaces each key's
' row with a delete followed by an insert. Both data methods open their own DBConnect, close it in
' Finally, and report failures through the Message of the ErrorObj passed in rather than throwing.
Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Data.Master

Namespace Manage
''' <summary>
''' All members are Shared, so callers use the class without an instance, and no state is kept
''' between calls.
''' </summary>
Public Class PeriodSettingsManagement
    Inherits DatabaseConnection


    ''' <summary>
    ''' Fifteen keys are read: Name, BeginTime, EndTime, Duration and Status for periods 1 to 3. A
    ''' key with no row leaves that property as the caller had it. objError.Message is set only when
    ''' an exception occurs, so it keeps whatever value it had on entry when the reads succeed.
    ''' </summary>
    Public Shared Sub GetPeriodSettings(ByRef ObjPeriodSettings As PeriodSettings, ByRef objError As ErrorObj)
        ' One connection object serves all fifteen queries and is released in the Finally block
        ' below.
        Dim ObjDB As New DBConnect
        Try
           
            ' The same command is reused, with only CommandText changing before each fill.
            Dim ObjCmd As New OleDb.OleDbCommand
            
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period1Name' "
            Dim Mytable As New DataTable
            ObjDB.MyTableFill(ObjCmd, Mytable)
            ' If the name occurs on several rows, only the first returned row is used; an absent
            ' name skips the assignment.
            If Mytable.Rows.Count > 0 Then
                ' The Value column comes back as Object and is assigned to the property without an
                ' explicit conversion.
                ObjPeriodSettings.Period1Name = Mytable.Rows(0).Item("Value")
            End If

            ' A new table for each key means Rows(0) can only come from this key's query, whatever
            ' the fill does with rows already in a table.
            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period1BeginTime' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period1BeginTime = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period1EndTime' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period1EndTime = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period1Duration' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period1Duration = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period1Status' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period1Status = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period2Name' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period2Name = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period2BeginTime' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period2BeginTime = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period2EndTime' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period2EndTime = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period2Duration' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period2Duration = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period2Status' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period2Status = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period3Name' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period3Name = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period3BeginTime' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period3BeginTime = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period3EndTime' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period3EndTime = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period3Duration' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ObjPeriodSettings.Period3Duration = Mytable.Rows(0).Item("Value")
            End If

            Mytable = New DataTable
            ObjCmd.CommandText = "SELECT * FROM MasterSettings  where Name='Period3Status' "
            ObjDB.MyTableFill(ObjCmd, Mytable)
            If Mytable.Rows.Count > 0 Then
                ' If a query throws partway, properties read before it keep their new values and
                ' the rest keep the caller's values.
                ObjPeriodSettings.Period3Status = Mytable.Rows(0).Item("Value")
            End If


        Catch ex As Exception
            ' The exception text replaces any earlier message, and the caller gets back a partly
            ' filled object.
            objError.Message = ex.Message
        Finally
            ' Runs on success and on failure, so the connection is unloaded after every call.
            ObjDB.UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Validation runs before any connection is opened. Each key is then deleted and reinserted, so
    ''' afterward the table holds exactly one row for each of the fifteen names that were written,
    ''' even if duplicates existed before.
    ''' </summary>
    Public Shared Sub SavePeriodSettings(ByVal ObjPeriodSettings As PeriodSettings, ByRef objError As ErrorObj)
        ' This overwrites any message already in objError with either the validation text or an
        ' empty string.
        objError.Message = ValidatePeriodSettins(ObjPeriodSettings)
        ' A non-empty message ends the call with no database work done.
        If objError.Message <> "" Then Exit Sub

        Dim ObjDB As New DBConnect
        Try

            Dim ObjCmd As New OleDb.OleDbCommand


            ' Deleting first removes every row with this name, so the insert that follows leaves a
            ' single row.
            ObjCmd.CommandText = "delete  FROM MasterSettings  where Name='Period1Name' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ' Single quotes are stripped from the value before it is put inside the quoted SQL
            ' literal, so a name typed as O'Brien is stored as OBrien. Name values use the String
            ' instance method, which needs a non-Nothing value.
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period1Name','" & ObjPeriodSettings.Period1Name.Replace("'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period1BeginTime' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ' The Visual Basic Replace function is used for the non-name fields. Its result is
            ' joined with &, which treats Nothing as an empty string.
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period1BeginTime','" & Replace(ObjPeriodSettings.Period1BeginTime, "'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period1EndTime' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period1EndTime','" & Replace(ObjPeriodSettings.Period1EndTime, "'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period1Duration' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period1Duration','" & Replace(ObjPeriodSettings.Period1Duration, "'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period1Status' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period1Status','" & Replace(ObjPeriodSettings.Period1Status, "'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period2Name' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period2Name','" & ObjPeriodSettings.Period2Name.Replace("'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period2BeginTime' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period2BeginTime','" & Replace(ObjPeriodSettings.Period2BeginTime, "'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period2EndTime' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period2EndTime','" & Replace(ObjPeriodSettings.Period2EndTime, "'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period2Duration' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period2Duration','" & Replace(ObjPeriodSettings.Period2Duration, "'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period2Status' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period2Status','" & Replace(ObjPeriodSettings.Period2Status, "'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)


            ' Period 3 follows the same delete-then-insert pattern as periods 1 and 2.
            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period3Name' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period3Name','" & ObjPeriodSettings.Period3Name.Replace("'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period3BeginTime' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period3BeginTime','" & Replace(ObjPeriodSettings.Period3BeginTime, "'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period3EndTime' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period3EndTime','" & Replace(ObjPeriodSettings.Period3EndTime, "'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period3Duration' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period3Duration','" & Replace(ObjPeriodSettings.Period3Duration, "'", "") & "')"
            ObjDB.MyExecuteNonQuery(ObjCmd)

            ObjCmd.CommandText = "delete FROM MasterSettings  where Name='Period3Status' "
            ObjDB.MyExecuteNonQuery(ObjCmd)
            ObjCmd.CommandText = "insert into MasterSettings (Name,Value) values ('Period3Status','" & Replace(ObjPeriodSettings.Period3Status, "'", "") & "')"
            ' Statements run one at a time in this fixed order, from Period1Name to Period3Status.
            ' When one throws, the statements after it are not run.
            ObjDB.MyExecuteNonQuery(ObjCmd)


        Catch ex As Exception
            ' The database error text reaches the caller through objError, in the same place
            ' validation messages go.
            objError.Message = ex.Message
        Finally
            ' The connection is unloaded whether the writes finished or stopped partway.
            ObjDB.UnloadDB()
        End Try

    End Sub
    ''' <summary>
    ''' Returns the first problem found, checking period 1, then 2, then 3, or an empty string when
    ''' none is found. Only periods whose Status is exactly the string "1" are checked. Any other
    ''' status, including an empty one, lets that period's fields pass to the save unchecked.
    ''' </summary>
    Public Shared Function ValidatePeriodSettins(ByVal ObjPeriodSettings As PeriodSettings) As String
        If ObjPeriodSettings.Period1Status = "1" Then
            ' Trimming first means a name of only spaces counts as missing.
            If Trim(ObjPeriodSettings.Period1Name) = "" Then
                Return "Please enter Period1 Name."
            End If
            ' The length check uses the untrimmed value. A 50-character name passes, and a
            ' 51-character name is rejected.
            If Len(ObjPeriodSettings.Period1Name) > 50 Then
                Return "Please enter Period1 with less than 50 characters."
            End If
            Try
                ' The time is appended to a fixed date and parsed with CDate, using the current
                ' culture. For example, "08:30" becomes "2000-01-01 08:30" and parses, while
                ' "25:00" fails and returns the message in the Catch. The parsed value is
                ' discarded, because only success or failure matters here.
                Dim TestDate As Date = CDate("2000-01-01 " & ObjPeriodSettings.Period1BeginTime)
            Catch ex As Exception
                Return "Please enter valid Period1 Begin Time."
            End Try
            Try
                ' The end time is checked on its own in the same way, and it is not compared with
                ' the begin time.
                Dim TestDate As Date = CDate("2000-01-01 " & ObjPeriodSettings.Period1EndTime)
            Catch ex As Exception
                Return "Please enter valid Period1 End Time."
            End Try
            Try
                ' CInt accepts any text that converts to an Integer, including negatives.
                ' Fractions are rounded to even, so "2.5" gives 2 and "3.5" gives 4 and both pass,
                ' while "abc" or an empty string throws and fails.
                Dim TestDuration As Integer = CInt(ObjPeriodSettings.Period1Duration)
            Catch ex As Exception
                Return "Please enter valid Period1 Duration."
            End Try
        End If

        ' Period 2 is checked only if period 1 passed or was not active, because the first failure
        ' returns straight away.
        If ObjPeriodSettings.Period2Status = "1" Then
            If Trim(ObjPeriodSettings.Period2Name) = "" Then
                Return "Please enter Period2 Name."
            End If
            If Len(ObjPeriodSettings.Period2Name) > 50 Then
                Return "Please enter Period2 with less than 50 characters."
            End If
            Try
                Dim TestDate As Date = CDate("2000-01-01 " & ObjPeriodSettings.Period2BeginTime)
            Catch ex As Exception
                Return "Please enter valid Period2 Begin Time."
            End Try
            Try
                Dim TestDate As Date = CDate("2000-01-01 " & ObjPeriodSettings.Period2EndTime)
            Catch ex As Exception
                Return "Please enter valid Period2 End Time."
            End Try
            Try
                Dim TestDuration As Integer = CInt(ObjPeriodSettings.Period2Duration)
            Catch ex As Exception
                Return "Please enter valid Period2 Duration."
            End Try
        End If

        ' Period 3 uses the same checks and messages, numbered 3.
        If ObjPeriodSettings.Period3Status = "1" Then
            If Trim(ObjPeriodSettings.Period3Name) = "" Then
                Return "Please enter Period3 Name."
            End If
            If Len(ObjPeriodSettings.Period3Name) > 50 Then
                Return "Please enter Period3 with less than 50 characters."
            End If
            Try
                Dim TestDate As Date = CDate("2000-01-01 " & ObjPeriodSettings.Period3BeginTime)
            Catch ex As Exception
                Return "Please enter valid Period3 Begin Time."
            End Try
            Try
                Dim TestDate As Date = CDate("2000-01-01 " & ObjPeriodSettings.Period3EndTime)
            Catch ex As Exception
                Return "Please enter valid Period3 End Time."
            End Try
            Try
                Dim TestDuration As Integer = CInt(ObjPeriodSettings.Period3Duration)
            Catch ex As Exception
                Return "Please enter valid Period3 Duration."
            End Try
        End If

        ' The empty string is the success value that SavePeriodSettings tests for before writing.
        Return ""
    End Function

End Class
End Namespace
