' Manages the shift type records in the ShiftTypes table: listing, adding, updating, validating
' and deleting them, all through shared methods that each open a DBConnect and release it in
' Finally. Writes go through AddUpdateShiftType, which picks insert or update by the record's Id,
' and both paths run ValidateShiftType first and store nothing if it returns a message. Every SQL
' statement uses positional OleDb "?" placeholders filled by AddParameter, so the order of
' parameter calls must match the order of placeholders in each query. Errors are passed back as
' text in an ErrorObj rather than thrown.
Imports System.Data
Imports System.Data.OleDb
Imports eBioServerLibrary.Data
Imports eBioServerLibrary.Data.Master
Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Utilities

Namespace Manage
Public Class ShiftTypeManagement

    Inherits DatabaseConnection

    ''' <summary>
    ''' The rows come back through the ByRef objdataview. The return value is False when the query
    ''' fails, with the exception text put in objError, and "" when it succeeds.
    ''' </summary>
    Public Shared Function GetShiftTypes(ByRef objdataview As System.Data.DataView, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc") As Object
        Dim DB As New DBConnect

        Try
            Dim MyCommand As New OleDbCommand


            ' The left outer join keeps shift types that have no matching Locations row; their
            ' Location column is then null.
            MyCommand.CommandText = "SELECT ShiftTypes.Id,ShiftTypes.Code,ShiftTypes.Name,Locations.Code as Location,ShiftTypes.BeginTime,ShiftTypes.EndTime,ShiftTypes.PartialDay,ShiftTypes.PartialDayBeginTime,ShiftTypes.PartialDayEndTime,ShiftTypes.FullDayDuration,ShiftTypes.PartialDayDuration,ShiftTypes.PunchBeginBefore,ShiftTypes.PunchEndAfter,ShiftTypes.LocationId  FROM ShiftTypes left outer join Locations on ShiftTypes.LocationId=Locations.Id "

            ' A LocationId of "0" means no single site is chosen: the user's sites then apply, and
            ' when UserLocation is empty no filter is added at all. A named site is listed only
            ' when UserLocation is empty or the site is one of the user's.
            If LocationId <> "0" Then
                MyCommand.CommandText = MyCommand.CommandText + " where ShiftTypes.LocationId=?"
                AddParameter(MyCommand, LocationId)
                If UserLocation <> "" Then
                    MyCommand.CommandText = MyCommand.CommandText + " and ShiftTypes.LocationId in ( select locationId from UserLocations where UserId=?) "
                    AddParameter(MyCommand, UserId)
                End If
            Else
                If UserLocation <> "" Then
                    ' Besides the user's own sites, rows whose LocationId is '0' are also listed
                    ' in this case.
                    MyCommand.CommandText = MyCommand.CommandText + " where  ShiftTypes.LocationId in ( select locationId from UserLocations where UserId=?)  or ShiftTypes.LocationId='0' "
                    AddParameter(MyCommand, UserId)
                End If
            End If

            ' Rows are always sorted by ShiftTypes.Code ascending.
            MyCommand.CommandText = MyCommand.CommandText + " order by ShiftTypes.Code "

            Dim dsShiftTypes As New DataSet()
            ' The first table of the filled DataSet holds the query result, and its default view
            ' is handed back to the caller.
            DB.MyFill(MyCommand, dsShiftTypes)
            'Assign DataSet to the MastersDataView object
            objdataview = dsShiftTypes.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
            Return False
        Finally
            ' Runs on both the success and failure paths, so the connection is released even when
            ' the fill throws.
            DB.UnloadDB()
        End Try

        Return ""
    End Function

    ''' <summary>
    ''' OleDb binds parameters by position and ignores the "?" name, so call order decides which
    ''' placeholder each value fills. A Nothing value is sent as "".
    ''' </summary>
    Private Shared Sub AddParameter(ByVal command As OleDbCommand, ByVal value As Object)
        command.Parameters.AddWithValue("?", If(value, ""))
    End Sub

    ''' <summary>
    ''' Adds the twelve column values in the order Code through PunchEndAfter. The INSERT column
    ''' lists and the UPDATE SET list both use this same order, so reordering here would shift
    ''' values into the wrong columns.
    ''' </summary>
    Private Shared Sub AddShiftTypeFieldParameters(ByVal command As OleDbCommand, ByVal objShiftType As ShiftType)
        AddParameter(command, objShiftType.Code)
        AddParameter(command, objShiftType.Name)
        AddParameter(command, objShiftType.LocationId)
        AddParameter(command, objShiftType.BeginTime)
        AddParameter(command, objShiftType.EndTime)
        AddParameter(command, objShiftType.PartialDay)
        AddParameter(command, objShiftType.PartialDayBeginTime)
        AddParameter(command, objShiftType.PartialDayEndTime)
        AddParameter(command, objShiftType.FullDayDuration)
        AddParameter(command, objShiftType.PartialDayDuration)
        AddParameter(command, objShiftType.PunchBeginBefore)
        AddParameter(command, objShiftType.PunchEndAfter)
    End Sub

    Public Shared Sub AddUpdateShiftType(ByRef objShiftType As ShiftType, ByRef objErrorObj As ErrorObj)
        ' An Id of "0" or "" marks a record that has not been stored yet, so it is inserted. Any
        ' other Id updates the existing row.
        If objShiftType.Id = "0" Or objShiftType.Id = "" Then
            AddShiftType(objShiftType, objErrorObj)
        Else
            UpdateShiftTypeById(objShiftType, objErrorObj)
        End If
    End Sub

    Public Shared Sub AddShiftType(ByRef objShiftType As ShiftType, ByRef objErrorObj As ErrorObj)
        Dim DB As New DBConnect

        Try
            ' Validation runs before any write. A non-empty message ends the call with nothing
            ' stored, and the message stays on objErrorObj for the caller.
            objErrorObj.Message = ValidateShiftType(objShiftType)
            If objErrorObj.Message <> "" Then
                DB.UnloadDB()
                Exit Sub
            End If
            Try

                Dim objCommand As OleDbCommand
                objCommand = New OleDbCommand()
                ' The two branches differ only in how the generated Id is read back. MySQL needs a
                ' second statement for it, while the other branch returns it from the INSERT
                ' itself.
                If DB.DBType.Contains("MYSQL") = True Then
                    objCommand.CommandText = "Insert into ShiftTypes(Code,Name,LocationId,BeginTime,EndTime,PartialDay,PartialDayBeginTime,PartialDayEndTime,FullDayDuration,PartialDayDuration,PunchBeginBefore,PunchEndAfter)   values(?,?,?,?,?,?,?,?,?,?,?,?) "
                    AddShiftTypeFieldParameters(objCommand, objShiftType)
                    DB.MyExecuteNonQuery(objCommand)

                    ' The SELECT that follows has no placeholders, so the twelve insert parameters
                    ' are removed before the command is reused.
                    objCommand.Parameters.Clear()
                    ' last_insert_id() is read on the same DBConnect as the insert, which is what
                    ' ties the returned Id to this row.
                    objCommand.CommandText = "select last_insert_id() "
                    ' Writing the new Id back into the ByRef record lets the caller see the stored
                    ' key. A later AddUpdateShiftType with the same object then updates that row
                    ' instead of inserting another.
                    objShiftType.Id = DB.MyExecuteScalar(objCommand)
                Else
                    ' OUTPUT INSERTED.Id makes the INSERT itself return the new key as a scalar.
                    objCommand.CommandText = "Insert into ShiftTypes(Code,Name,LocationId,BeginTime,EndTime,PartialDay,PartialDayBeginTime,PartialDayEndTime,FullDayDuration,PartialDayDuration,PunchBeginBefore,PunchEndAfter)  output INSERTED.Id values(?,?,?,?,?,?,?,?,?,?,?,?)  "
                    AddShiftTypeFieldParameters(objCommand, objShiftType)
                    objShiftType.Id = DB.MyExecuteScalar(objCommand)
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

    Public Shared Sub UpdateShiftTypeById(ByVal objShiftType As ShiftType, ByRef objErrorObj As ErrorObj)

        Dim DB As New DBConnect

        Try
            objErrorObj.Message = ValidateShiftType(objShiftType)
            If objErrorObj.Message <> "" Then
                DB.UnloadDB()
                Exit Sub
            End If
            Dim objCommand As OleDbCommand
            Dim qry As String

            qry = "Update ShiftTypes set " _
                         & "   Code=?" _
                         & ",Name=?" _
                         & ",LocationId=?" _
                         & ", BeginTime=?" _
                         & ",EndTime=?" _
                         & ",PartialDay=?" _
                         & ",PartialDayBeginTime=?" _
                         & ",PartialDayEndTime=?" _
                         & ",FullDayDuration=?" _
                         & ",PartialDayDuration=?" _
                         & ",PunchBeginBefore=?" _
                         & ",PunchEndAfter=?"

            ' This Id placeholder is the thirteenth, so the Id must be added after the twelve
            ' field values.
            qry = qry + " where (Id = ?)"

            objCommand = New OleDbCommand(qry)
            AddShiftTypeFieldParameters(objCommand, objShiftType)
            AddParameter(objCommand, objShiftType.Id)
            DB.MyExecuteNonQuery(objCommand)

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            DB.UnloadDB()
        End Try

    End Sub

    ''' <summary>
    ''' Checks the fields in a fixed order and returns the first failing message, or "" when all
    ''' pass. It may also change the record: the partial-day fields are cleared when PartialDay is
    ''' empty.
    ''' </summary>
    Public Shared Function ValidateShiftType(ByRef objShiftType As ShiftType) As String

        If Trim(objShiftType.Code) = "" Then
            Return "Please enter Code."
        End If

        If Len(objShiftType.Code) > 2 Then
            Return "Please enter Code with less than 2 characters."
        End If

        If Trim(objShiftType.Name) = "" Then
            Return "Please enter Name."
        End If

        If Len(objShiftType.Name) > 100 Then
            Return "Please enter Name with less than 100 characters."
        End If

        If CommonFunctions.CheckSpecialCharacters(objShiftType.Code) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        End If

        If CommonFunctions.CheckSpecialCharacters(objShiftType.Name) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        End If

        Dim st As DateTime
        Dim et As DateTime
        Dim Minutes As Integer

        Try
            ' Each time is parsed after a fixed date, so only the time of day matters; for example
            ' "09:00" becomes 2000-01-01 09:00.
            st = CDate("2000-01-01 " + objShiftType.BeginTime)
        Catch ex As Exception
            Return "Please enter valid Begin Time."
        End Try

        ' A blank time still parses as midnight on the fixed date, so blanks are rejected by this
        ' separate check.
        If objShiftType.BeginTime.Replace(" ", "") = "" Then
            Return "Please enter valid Begin Time."
        End If

        Try
            et = CDate("2000-01-01 " + objShiftType.EndTime)
        Catch ex As Exception
            Return "Please enter valid End Time."
        End Try

        If objShiftType.EndTime.Replace(" ", "") = "" Then
            Return "Please enter valid End Time."
        End If

        ' Only equal times are rejected. An end earlier than the begin, such as 22:00 to 06:00,
        ' passes.
        If et = st Then
            Return "Please enter valid End Time."
        End If

        Try
            Minutes = CInt(objShiftType.FullDayDuration)
        Catch ex As Exception
            Return "Please enter valid Duration."
        End Try

        ' 1440 minutes is one day; for example 1500 fails and 480 passes.
        If (Minutes > 1440) Then
            Return "Please enter valid Duration."
        End If

        ' Any non-empty PartialDay turns on the partial-day checks, which use the same rules as
        ' the full-day fields.
        If objShiftType.PartialDay <> "" Then
            Try
                st = CDate("2000-01-01 " + objShiftType.PartialDayBeginTime)
            Catch ex As Exception
                Return "Please enter valid Partial Day Begin Time."
            End Try

            If objShiftType.PartialDayBeginTime.Replace(" ", "") = "" Then
                Return "Please enter valid Partial Day Begin Time."
            End If

            Try
                et = CDate("2000-01-01 " + objShiftType.PartialDayEndTime)
            Catch ex As Exception
                Return "Please enter valid Partial Day End Time."
            End Try

            If objShiftType.PartialDayEndTime.Replace(" ", "") = "" Then
                Return "Please enter valid Partial Day End Time."
            End If

            If (st = et) Then
                Return "Please enter valid Partial Day End Time."
            End If

            Try
                Minutes = CInt(objShiftType.PartialDayDuration)
            Catch ex As Exception
                Return "Please enter valid Partial Day Duration."
            End Try

            If (Minutes > 1440) Then
                Return "Please enter valid Partial Day Duration."
            End If
        Else
            ' With no partial day, these fields are reset so the stored row holds empty times and
            ' a zero duration, whatever the caller sent.
            objShiftType.PartialDayBeginTime = ""
            objShiftType.PartialDayEndTime = ""
            objShiftType.PartialDayDuration = "0"
        End If

        Try
            Minutes = CInt(objShiftType.PunchBeginBefore)
        Catch ex As Exception
            Return "Please enter valid Punch Begin Before."
        End Try

        ' Both punch windows must lie between 0 and 1440 minutes inclusive.
        If Minutes > 1440 Or Minutes < 0 Then
            Return "Please enter valid Punch Begin Before."
        End If

        Try
            Minutes = CInt(objShiftType.PunchEndAfter)
        Catch ex As Exception
            Return "Please enter valid Punch End After."
        End Try

        If Minutes > 1440 Or Minutes < 0 Then
            Return "Please enter valid Punch End After."
        End If

        Dim DB As New DBConnect
        Try

            Dim MyCommand As New OleDbCommand
            ' Looks for another row with the same Code at the same LocationId. On an update the
            ' record's own Id is excluded, so saving an unchanged code passes.
            MyCommand.CommandText = "Select Id From ShiftTypes Where Id <> ? and Code =? and LocationId=? "
            AddParameter(MyCommand, objShiftType.Id)
            AddParameter(MyCommand, objShiftType.Code)
            AddParameter(MyCommand, objShiftType.LocationId)
            Dim MyTable As New DataTable
            DB.MyTableFill(MyCommand, MyTable)

            If MyTable.Rows.Count > 0 Then
                Return "Leave Type Code already exists."
            End If

        Catch ex As Exception
            ' A database error is returned as the validation message, so the caller treats it as a
            ' failed check and nothing is written.
            Return ex.Message
        Finally
            DB.UnloadDB()
        End Try

        Return ""

    End Function

    Public Shared Sub DeleteShiftType(ByVal ShiftTypeId As String, ByVal userLocation As String, ByRef objError As ErrorObj)
        Dim DB As New DBConnect

        Try
            Dim objCommand As New OleDbCommand

            ' For a user limited to sites, shift types stored with LocationId "0" cannot be
            ' deleted. When no row matches the Id, the delete below runs and removes nothing.
            If userLocation <> "" Then
                Dim dt1 As New DataTable
                objCommand.CommandText = "Select LocationId from ShiftTypes where Id= ?"
                AddParameter(objCommand, ShiftTypeId)
                DB.MyTableFill(objCommand, dt1)
                If dt1.Rows.Count > 0 Then
                    If dt1.Rows(0).Item(0).ToString = "0" Then
                        objError.Message = "No Permission."
                        DB.UnloadDB()
                        Exit Sub
                    End If
                End If
            End If

            ' The command is reused from the lookup, so its old parameter is cleared before the Id
            ' is added again.
            objCommand.Parameters.Clear()
            objCommand.CommandText = "Delete from ShiftTypes where Id= ?"
            AddParameter(objCommand, ShiftTypeId)
            DB.MyExecuteNonQuery(objCommand)

        Catch ex As Exception
            ' On failure a new ErrorObj replaces the caller's object through ByRef and carries the
            ' exception text.
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            DB.UnloadDB()
        End Try
    End Sub

End Class
End Namespace
