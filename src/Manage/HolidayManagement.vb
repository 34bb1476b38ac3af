Imports eBioServerLibrary.Data.Master
Imports eBioServerLibrary.Data.Common
Imports System.Data
Imports System.Data.OleDb

Namespace Manage
    ''' <summary>
    ''' Shared reads, writes and validation for the Holidays table. Each method opens its own
    ''' DBConnect and releases it in Finally.
    ''' </summary>
    Public Class HolidayManagement
        Inherits DatabaseConnection

        '----- START CODE FOR GET HOLIDAY
        Public Shared Function GetHolidays(ByRef objdataview As DataView, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByVal Year As String, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc") As Object
            ' Returns "" on success with objdataview set, or False on failure with
            ' objError.Message set. Callers must check the result or the error message, not just
            ' the type.
            Dim objDBConnection As New DBConnect
            Try
                Dim objSQLCommand As New OleDbCommand
                ' Both dialect branches produce the same columns. Location falls back to '' for
                ' holidays without a matching Locations row, and FDate is the date rendered as
                ' dd/mm/yyyy.
                If objDBConnection.DBType.Contains("MYSQL") Then
                    objSQLCommand.CommandText = "SELECT Holidays.Id,Holidays.Date,Holidays.Name,Holidays.LocationId, IFNULL (Locations.Code,'') as Location, DATE_FORMAT(Holidays.Date, ""%d/%m/%Y"") as FDate  " & _
                        "FROM Holidays left outer join Locations on Holidays.LocationId=Locations.Id where "
                Else
                    objSQLCommand.CommandText = "SELECT Holidays.Id,Holidays.Date,Holidays.Name,Holidays.LocationId, ISNull(Locations.Code,'') as Location, CONVERT(varchar, Holidays.Date, 103) as FDate  " & _
                    "FROM Holidays  left outer join Locations on Holidays.LocationId=Locations.Id  where "
                End If
                ' Each optional filter appends a fragment ending in "and", which the date clause
                ' below completes. Its parameter is added at the same point so the positional ?
                ' order matches. A LocationId of "0" skips the location filter.
                If LocationId <> "0" Then
                    objSQLCommand.CommandText = objSQLCommand.CommandText & "  LocationId =? and "
                    objSQLCommand.Parameters.AddWithValue("?", LocationId)
                End If
                ' A non-empty UserLocation limits results to the user's own locations plus
                ' holidays stored with LocationId '0'. Those '0' holidays are returned for every
                ' location.
                If UserLocation <> "" Then
                    objSQLCommand.CommandText = objSQLCommand.CommandText & " ( LocationId in ( select locationId from UserLocations where UserId=?)  or LocationId='0' ) and "
                    objSQLCommand.Parameters.AddWithValue("?", UserId)
                End If

                ' The range covers the whole year inclusive. For Year "Y" it runs from "Y-01-01"
                ' to "Y-12-31", and the database converts these strings to dates.
                objSQLCommand.CommandText = objSQLCommand.CommandText & " date between ? and ? order by Date"
                objSQLCommand.Parameters.AddWithValue("?", Year & "-01-01")
                objSQLCommand.Parameters.AddWithValue("?", Year & "-12-31")
                Dim objdataset As New DataSet
                Call objDBConnection.MyFill(objSQLCommand, objdataset)
                objdataview = objdataset.Tables(0).DefaultView
            Catch onErr As Exception
                objError.Message = onErr.Message
                Return False
            Finally
                objDBConnection.UnloadDB()
            End Try
            Return ""
        End Function
        '------ END CODE

        '------START CODE FOR GET  HOLIDAYS BY EMPLOYEELOCATIONID
        Public Shared Function GetEmployeeHolidays(ByRef objdataTable As DataTable, ByVal EmployeeLocationId As String, ByVal Year As String, ByRef objError As ErrorObj) As Object
            ' Returns holidays that apply to one employee's location, meaning rows for that
            ' location plus LocationId '0' rows. Results go into the caller's table, with the same
            ' ""/False result convention as GetHolidays.
            Dim objDBConnection As New DBConnect
            Try
                Dim objSQLCommand As New OleDbCommand
                objSQLCommand.CommandText = "SELECT Holidays.Date,Holidays.Name from Holidays where " & _
                    "(LocationId='0' or LocationId=?) and  date between ? and ? order by Date"
                objSQLCommand.Parameters.AddWithValue("?", EmployeeLocationId)
                objSQLCommand.Parameters.AddWithValue("?", Year & "-01-01")
                objSQLCommand.Parameters.AddWithValue("?", Year & "-12-31")

                Call objDBConnection.MyTableFill(objSQLCommand, objdataTable)
            Catch onErr As Exception
                objError.Message = onErr.Message
                Return False
            Finally
                objDBConnection.UnloadDB()
            End Try
            Return ""
        End Function
        '------END CODE

        Public Shared Sub AddUpdateHoliday(ByRef objHoliday As Holiday, ByRef objErrorObj As ErrorObj)
            ' An Id of "0" or empty marks a holiday not yet stored, so it is inserted. Any other
            ' Id updates the existing row.
            If objHoliday.Id = "0" Or objHoliday.Id = "" Then
                Call AddHoliday(objHoliday, objErrorObj)
            Else
                Call UpdateHolidayById(objHoliday, objErrorObj)
            End If
        End Sub

        '****************************************
        '*** Function  : Add
        '*** Purpose   : This method is used to add Holiday
        '*** Parameter : Holiday Object , object of ErrorObj
        '*** Returns   : None 
        ' *****************************************
        Public Shared Sub AddHoliday(ByRef objHoliday As Holiday, ByRef objErrorObj As ErrorObj)
            ' Validation runs first. Any non-empty message stops the insert and is left in
            ' objErrorObj for the caller. The ByRef objHoliday receives the new Id on success.
            Dim objDBConnection As New DBConnect
            Try
                objErrorObj.Message = ValidateHoliday(objHoliday)
                If objErrorObj.Message <> "" Then
                    objDBConnection.UnloadDB()
                    Exit Sub
                Else
                    Try
                        Dim objSQLCommand As New OleDbCommand

                        ' MySQL reads the new key with last_insert_id() on the same connection
                        ' right after the insert. Parameters are cleared so the second query
                        ' carries none.
                        If objDBConnection.DBType.Contains("MYSQL") Then
                            objSQLCommand.CommandText = "Insert into Holidays(Date,Name,LocationId)   values(?,?,?) "
                            objSQLCommand.Parameters.AddWithValue("?", objHoliday.HolidayDate)
                            objSQLCommand.Parameters.AddWithValue("?", objHoliday.Name)
                            objSQLCommand.Parameters.AddWithValue("?", objHoliday.LocationId)

                            Call objDBConnection.MyExecuteNonQuery(objSQLCommand)
                            objSQLCommand.Parameters.Clear()
                            objSQLCommand.CommandText = "select last_insert_id() "

                            objHoliday.Id = objDBConnection.MyExecuteScalar(objSQLCommand)
                        Else
                            ' The OUTPUT INSERTED.Id clause returns the new key from the insert
                            ' itself, so one scalar call both inserts the row and yields its Id.
                            objSQLCommand.CommandText = "Insert into Holidays(Date,Name,LocationId)  output INSERTED.Id values(?,?,?)  "
                            objSQLCommand.Parameters.AddWithValue("?", objHoliday.HolidayDate)
                            objSQLCommand.Parameters.AddWithValue("?", objHoliday.Name)
                            objSQLCommand.Parameters.AddWithValue("?", objHoliday.LocationId)
                            objHoliday.Id = objDBConnection.MyExecuteScalar(objSQLCommand)
                        End If
                    Catch onErr As Exception
                        objErrorObj.Message = onErr.Message
                    End Try
                End If

            Catch onErr As Exception
                objErrorObj.Message = onErr.Message
            Finally
                objDBConnection.UnloadDB()
            End Try
        End Sub
        '***********************************************************************************
        'Procedure Name	: UpdateHolidayById
        'Purpose	    : This procedure is used to update the Holiday By Id 
        'Parameters		: objHoliday, objErrorObj
        '***********************************************************************************
        Public Shared Sub UpdateHolidayById(ByVal objHoliday As eBioServerLibrary.Data.Master.Holiday, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj)
            ' Runs the same validation as AddHoliday. Because the duplicate check excludes this
            ' holiday's own Id, saving it unchanged does not report a clash with itself.
            Dim objDBConnection As New DBConnect
            Try
                objErrorObj.Message = ValidateHoliday(objHoliday)
                If objErrorObj.Message <> "" Then
                    objDBConnection.UnloadDB()
                    Exit Sub
                End If
                Dim objdbCommand As OleDbCommand
                ' The placeholder order is Date, LocationId, Name, Id. The AddWithValue calls
                ' below must follow that same order.
                Dim strSql As String = "Update Holidays set " & _
                    "   Date=?" & _
                    ",LocationId=?" & _
                    ",Name=?" & _
                    " where (Id = ?)"
                objdbCommand = New OleDbCommand(strSql)
                objdbCommand.Parameters.AddWithValue("?", objHoliday.HolidayDate)
                objdbCommand.Parameters.AddWithValue("?", objHoliday.LocationId)
                objdbCommand.Parameters.AddWithValue("?", objHoliday.Name)
                objdbCommand.Parameters.AddWithValue("?", objHoliday.Id)
                Call objDBConnection.MyExecuteNonQuery(objdbCommand)
            Catch onErr As Exception
                objErrorObj.Message = onErr.Message
            Finally
                objDBConnection.UnloadDB()
            End Try
        End Sub
        '***********************************************************************************
        'Procedure Name	: ValidateHoliday
        'Purpose	    : This procedure is used to Validate Holiday Object
        'Parameters		: objHoliday
        'Returns	    : string
        '***********************************************************************************
        Public Shared Function ValidateHoliday(ByVal objHoliday As Holiday) As String
            ' Checks run in order and the first failure's message is returned; "" means valid. The
            ' date check only confirms that HolidayDate converts to Date without throwing.
            Try
                Dim tempDate As Date
                tempDate = objHoliday.HolidayDate
            Catch onErr As Exception
                Return "Invalid Holiday Date."
            End Try
            ' A name of exactly 100 characters passes, and 101 is rejected. Blank or
            ' whitespace-only names fail first.
            If Trim(objHoliday.Name) = "" Then
                Return "Please enter Holiday Title."
            ElseIf Len(objHoliday.Name) > 100 Then
                Return "Please enter Holiday Title with less than 100 characters."
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objHoliday.Name) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            End If


            Dim objDBConnection As New DBConnect
            Try
                'check holiday already exists or not
                Dim objdbCommand As New OleDbCommand("Select Id From Holidays Where Id <> ? and LocationId =? and Date=  ? ")
                objdbCommand.Parameters.AddWithValue("?", objHoliday.Id)
                objdbCommand.Parameters.AddWithValue("?", objHoliday.LocationId)
                objdbCommand.Parameters.AddWithValue("?", objHoliday.HolidayDate)
                Dim objdataTable As New DataTable
                Call objDBConnection.MyTableFill(objdbCommand, objdataTable)
                If objdataTable.Rows.Count > 0 Then
                    Return "Holiday already exists."
                End If
            Catch onErr As Exception
                ' A database error is returned as the validation message, so Add and Update stop
                ' without writing.
                Return onErr.Message
            Finally
                objDBConnection.UnloadDB()
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' userLocation is a comma-separated list of location codes. When it is non-empty, the user
        ''' may delete only holidays whose location code appears in that list. Holidays with
        ''' LocationId "0" are refused to such users. If the holiday Id is not found, no check
        ''' applies and the delete affects no rows.
        ''' </summary>
        Public Shared Sub DeleteHoliday(ByVal HolidayId As String, ByVal userLocation As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj)
            Dim objDBConnection As New DBConnect
            Try
                Dim objdbCommand As New OleDbCommand
                If userLocation <> "" Then
                    Dim dt As New DataTable
                    ' A user bound to locations (userLocation lists their codes) may delete only the
                    ' holidays of those locations.
                    objdbCommand.CommandText = "Select Holidays.LocationId, Locations.Code from Holidays left outer join Locations on Holidays.LocationId=Locations.Id where Holidays.Id= ?"
                    objdbCommand.Parameters.AddWithValue("?", HolidayId)
                    objDBConnection.MyTableFill(objdbCommand, dt)
                    If dt.Rows.Count > 0 Then
                        ' The comparison is case-insensitive but spaces are kept. With
                        ' "North,South", a holiday coded "south" is allowed (index 1), while
                        ' "North, South" would split into " south" and be refused.
                        If dt.Rows(0)(0).ToString = "0" OrElse Array.IndexOf(userLocation.ToLower.Split(","), dt.Rows(0)(1).ToString.ToLower) < 0 Then
                            objError.Message = "No Permission."
                            objDBConnection.UnloadDB()
                            Exit Sub
                        End If
                    End If
                End If
                ' The command object is reused from the permission lookup, so its earlier
                ' parameter must be removed before the delete's single ? is bound.
                objdbCommand.Parameters.Clear()
                objdbCommand.CommandText = "Delete from Holidays where Id= ?"
                objdbCommand.Parameters.AddWithValue("?", HolidayId)
                objDBConnection.MyExecuteNonQuery(objdbCommand)
            Catch onErr As Exception
                ' On an exception the caller's ErrorObj is replaced by a new instance. The "No
                ' Permission." path instead sets Message on the existing instance.
                objError = New ErrorObj
                objError.Message = onErr.Message
            Finally
                objDBConnection.UnloadDB()
            End Try
        End Sub
    End Class
End Namespace
