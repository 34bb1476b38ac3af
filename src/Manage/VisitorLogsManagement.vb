Imports System.Data.OleDb
Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Data.Master

Namespace Manage
''' <summary>
''' These methods follow the same pattern as desk management: one DBConnect per call, released in
''' Finally, with errors passed back as text.
''' </summary>
Public Class VisitorLogsManagement : Inherits DatabaseConnection

    ''' <summary>
    ''' Lists visitor logs. A row is kept when InDate or OutDate falls inside FromDate..ToDate;
    ''' BETWEEN includes both ends. A visit that starts before the range and ends after it is left
    ''' out. For example, with a range of the 10th to the 12th, a visit from the 9th to the 13th is
    ''' excluded. Status and LocationId ("0" means all) are optional, and UserLocation limits rows
    ''' to UserId's locations.
    ''' </summary>
    Public Shared Sub GetVisitorLogs(ByRef objdataTable As DataTable, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByVal FromDate As String, ByVal ToDate As String, ByVal Status As String, ByRef objError As ErrorObj)
        Dim objDBConnect As New DBConnect
        Try
            Dim objdatacommand As New OleDb.OleDbCommand
            ' Only Locations is an inner join, so logs without a valid location are dropped. A
            ' missing desk, card or employee just leaves that name column null.
            objdatacommand.CommandText = "select VisitorLogs.*, VisitorDesks.Name as VisitorDesk, Employees.EmployeeName as ToMeet, VisitorCards.Name as VisitorCard, Locations.Code as Location from VisitorLogs inner join Locations on VisitorLogs.LocationId=Locations.Id  left outer join VisitorDesks on VisitorLogs.VisitorDeskId = VisitorDesks.Id  left outer join VisitorCards on VisitorLogs.VisitorCardId = VisitorCards.Id  left outer join Employees on VisitorLogs.ToMeetId = Employees.EmployeeId where ( (InDate between ? and ?)  or (OutDate between ? and ?) ) "
            ' The range is added twice because each BETWEEN has its own pair of positional
            ' placeholders.
            For Each Value As String In {FromDate, ToDate, FromDate, ToDate}
                objdatacommand.Parameters.AddWithValue("?", Value)
            Next
            If Status <> "" Then
                objdatacommand.CommandText += " and VisitorLogs.Status=? "
                objdatacommand.Parameters.AddWithValue("?", Status)
            End If
            If LocationId <> "0" Then
                objdatacommand.CommandText += " and VisitorLogs.LocationId=? "
                objdatacommand.Parameters.AddWithValue("?", LocationId)
            End If
            If UserLocation <> "" Then
                objdatacommand.CommandText += " and VisitorLogs.LocationId in  (select LocationId from UserLocations where UserId=?) "
                objdatacommand.Parameters.AddWithValue("?", UserId)
            End If
            objdatacommand.CommandText += " Order By VisitorLogs.InDate "
            ' Rows are added into the caller's table, not a new one.
            objDBConnect.MyTableFill(objdatacommand, objdataTable)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            objDBConnect.UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns one log's Photo value as a string. Any failure, including an Id with no row, returns
    ''' "" instead of raising an error.
    ''' </summary>
    Public Shared Function GetVisitorLogPhoto(ByVal Id As String) As String
        Dim str As String = ""
        Dim tmpDataTable As New DataTable
        Dim objDBConnect As New DBConnect
        Try
            Dim objdatacommand As New OleDb.OleDbCommand
            objdatacommand.CommandText = "select Photo from VisitorLogs where Id=? "
            objdatacommand.Parameters.AddWithValue("?", Id)
            If (objDBConnect.DBType.Contains("MYSQL")) Then
                objdatacommand.CommandText = objdatacommand.CommandText.Replace("with(nolock)", "")
            End If
            objDBConnect.MyTableFill(objdatacommand, tmpDataTable)
            ' Rows(0) throws when no row matches; the empty Catch then leaves str as "".
            str = tmpDataTable.Rows(0).Item(0).ToString
        Catch ex As Exception
        Finally
            objDBConnect.UnloadDB()
        End Try
        Return str
    End Function

    ''' <summary>
    ''' Fetches one log joined to the employee to meet. The table is replaced before the fill, so
    ''' after an error the caller may get an empty table and no message.
    ''' </summary>
    Public Shared Sub GetVisitorLogDetails(ByVal Id As String, ByRef objDataTable As DataTable)
        Dim objDBConnect As New DBConnect
        Try
            Dim objdatacommand As New OleDb.OleDbCommand
            objdatacommand.CommandText = "select VisitorLogs.*, Employees.EmployeeName, Employees.EmployeeCode from VisitorLogs left outer join Employees on VisitorLogs.ToMeetId=Employees.EmployeeId where Id=? "
            objdatacommand.Parameters.AddWithValue("?", Id)
            objDataTable = New DataTable
            objDBConnect.MyTableFill(objdatacommand, objDataTable)
        Catch ex As Exception
        Finally
            objDBConnect.UnloadDB()
        End Try
    End Sub

#Region "Add/Update Function"

    ''' <summary>
    ''' Inserts a log. ValidateVisitorLog must run first, because it looks up ToMeetCode and assigns
    ''' ToMeetId, which is one of the inserted values. The 15 parameters follow the column list
    ''' order, and the new key is read back by the same MySQL/OUTPUT split as desk inserts.
    ''' </summary>
    Public Shared Sub AddVisitorLog(ByRef objVisitorLog As VisitorLog, ByRef objErrorObj As ErrorObj)
        Dim objDBConnect As New DBConnect
        Try
            objErrorObj.Message = ValidateVisitorLog(objVisitorLog)
            If (objErrorObj.Message <> "") Then
                objDBConnect.UnloadDB()
                Return
            End If
            Try
                Dim objdatacommand As New OleDb.OleDbCommand
                For Each Value As String In {objVisitorLog.Name, objVisitorLog.ContactNumber, objVisitorLog.Email, objVisitorLog.Purpose, objVisitorLog.ToMeetId, objVisitorLog.Photo, objVisitorLog.Company, objVisitorLog.Designation, objVisitorLog.VisitorCardId, objVisitorLog.InDate, objVisitorLog.OutDate, objVisitorLog.Remarks, objVisitorLog.Status, objVisitorLog.VisitorDeskId, objVisitorLog.LocationId}
                    objdatacommand.Parameters.AddWithValue("?", If(Value, ""))
                Next
                If (objDBConnect.DBType.Contains("MYSQL")) Then
                    objdatacommand.CommandText = "Insert into VisitorLogs(Name,ContactNumber,Email,Purpose,ToMeetId,Photo,Company,Designation,VisitorCardId,InDate,OutDate,Remarks,Status,VisitorDeskId,LocationId)   values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?) "
                    objDBConnect.MyExecuteNonQuery(objdatacommand)
                    ' last_insert_id() takes no parameters, so the 15 insert values are cleared
                    ' first.
                    objdatacommand.Parameters.Clear()
                    objdatacommand.CommandText = "select last_insert_id() "
                    objVisitorLog.Id = objDBConnect.MyExecuteScalar(objdatacommand)
                Else
                    objdatacommand.CommandText = "Insert into VisitorLogs(Name,ContactNumber,Email,Purpose,ToMeetId,Photo,Company,Designation,VisitorCardId,InDate,OutDate,Remarks,Status,VisitorDeskId,LocationId)  output INSERTED.Id values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)  "
                    objVisitorLog.Id = objDBConnect.MyExecuteScalar(objdatacommand)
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
    ''' Overwrites all 15 columns of the row with this Id. Unlike the desk update, nothing is
    ''' conditional, so any Nothing field (Photo included) is stored as "". Id is the last
    ''' parameter, to match "where Id=?".
    ''' </summary>
    Public Shared Sub UpdateVisitorLogById(ByVal objVisitorLog As VisitorLog, ByRef objErrorObj As ErrorObj)
        Dim objDBConnect As New DBConnect
        Try
            objErrorObj.Message = ValidateVisitorLog(objVisitorLog)
            If (objErrorObj.Message <> "") Then
                objDBConnect.UnloadDB()
                Return
            End If

            Dim objdatacommand As OleDb.OleDbCommand
            Dim strSql As String
            strSql = "Update VisitorLogs set  Name=?,ContactNumber=?,Email=?,Purpose=?,ToMeetId=?,Photo=?,Company=?,Designation=?,VisitorCardId=?,InDate=?,OutDate=?,Remarks=?,Status=?,VisitorDeskId=?,LocationId=? where Id=?"

            objdatacommand = New OleDb.OleDbCommand(strSql)
            For Each Value As String In {objVisitorLog.Name, objVisitorLog.ContactNumber, objVisitorLog.Email, objVisitorLog.Purpose, objVisitorLog.ToMeetId, objVisitorLog.Photo, objVisitorLog.Company, objVisitorLog.Designation, objVisitorLog.VisitorCardId, objVisitorLog.InDate, objVisitorLog.OutDate, objVisitorLog.Remarks, objVisitorLog.Status, objVisitorLog.VisitorDeskId, objVisitorLog.LocationId, objVisitorLog.Id}
                objdatacommand.Parameters.AddWithValue("?", If(Value, ""))
            Next
            objDBConnect.MyExecuteNonQuery(objdatacommand)
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            objDBConnect.UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first failing message, or "". First it checks ToMeetCode against Employees and
    ''' copies the first matching EmployeeId into ToMeetId. Then come the text fields, then the
    ''' dates, then Remarks. With no As clause it returns Object, which callers put into a string
    ''' Message.
    ''' </summary>
    Public Shared Function ValidateVisitorLog(ByVal objVisitorLog As VisitorLog)
        Dim objDBConnect As New DBConnect
        Try
            Dim objdatacommand As New OleDbCommand("Select EmployeeId From Employees Where EmployeeCode =? ")
            objdatacommand.Parameters.AddWithValue("?", If(objVisitorLog.ToMeetCode, ""))
            Dim objDatatable As New DataTable
            objDBConnect.MyTableFill(objdatacommand, objDatatable)
            If objDatatable.Rows.Count = 0 Then
                objDBConnect.UnloadDB()
                Return "Invalid To Meet value."
            Else
                objVisitorLog.ToMeetId = objDatatable.Rows(0).Item(0)
            End If
        Catch ex As Exception
            objDBConnect.UnloadDB()
            Return ex.Message
        Finally
            objDBConnect.UnloadDB()
        End Try

        ' Limits are Purpose 250, Name 50, Company 250, Designation 50, ContactNumber 50 and Email
        ' 50, each enforced with Len > n. Email and Remarks may be empty.
        If (Trim(objVisitorLog.Purpose) = "") Then
            Return "Please enter Purpose."
        ElseIf Len(objVisitorLog.Purpose) > 250 Then
            Return "Please enter Purpose with less than 250 characters."
        ElseIf CheckSpecialCharacters(objVisitorLog.Purpose) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        ElseIf (Trim(objVisitorLog.Name) = "") Then
            Return "Please enter Visitor Name."
        ElseIf Len(objVisitorLog.Name) > 50 Then
            Return "Please enter Visitor Name with less than 50 characters."
        ElseIf CheckSpecialCharacters(objVisitorLog.Name) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        ElseIf (Trim(objVisitorLog.Company) = "") Then
            Return "Please enter Company."
        ElseIf Len(objVisitorLog.Company) > 250 Then
            Return "Please enter Company with less than 250 characters."
        ElseIf CheckSpecialCharacters(objVisitorLog.Company) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        ElseIf (Trim(objVisitorLog.Designation) = "") Then
            Return "Please enter Designation."
        ElseIf Len(objVisitorLog.Designation) > 50 Then
            Return "Please enter Designation with less than 50 characters."
        ElseIf CheckSpecialCharacters(objVisitorLog.Designation) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        ElseIf (Trim(objVisitorLog.ContactNumber) = "") Then
            Return "Please enter ContactNumber."
        ElseIf Len(objVisitorLog.ContactNumber) > 50 Then
            Return "Please enter ContactNumber with less than 50 characters."
        ElseIf CheckSpecialCharacters(objVisitorLog.ContactNumber) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        ElseIf Len(objVisitorLog.Email) > 50 Then
            Return "Please enter Email with less than 50 characters."
        ElseIf CheckSpecialCharacters(objVisitorLog.Email, True) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        End If
        Dim InDate As Date, OutDate As Date
        Try
            ' Assigning the string to a Date uses VB's implicit conversion. Text that cannot be
            ' parsed throws, and that is reported as an invalid date.
            InDate = objVisitorLog.InDate
        Catch ex As Exception
            Return "InValid In Date or Time."
        End Try
        Try
            OutDate = objVisitorLog.OutDate
        Catch ex As Exception
            Return "InValid Out Date or Time."
        End Try
        ' Equal in and out times are accepted; only an In time strictly later than Out is refused.
        If (InDate > OutDate) Then
            Return "InValid In/Out Date or Time."
        End If

        If Len(objVisitorLog.Remarks) > 500 Then
            Return "Please enter Remarks with less than 500 characters."
        ElseIf CheckSpecialCharacters(objVisitorLog.Remarks) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        End If

        Return ""
    End Function

    Public Shared Function CheckSpecialCharacters(ByRef str As String, Optional ByVal ExludeAt As Boolean = False) As Boolean
        Dim s() As String = {"[", "]", "'", "!", "@", "%", "#"}
        If ExludeAt = True Then
            s = {"[", "]", "'", "!", "%", "#"}
        End If
        For i As Integer = 0 To s.Length - 1
            If str.Contains(s(i)) Then
                Return True
            End If
        Next
        Return False
    End Function

#End Region

End Class
End Namespace
