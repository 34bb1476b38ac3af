Imports System.Data.OleDb
Imports eBioServerLibrary.Data.Master
Imports eBioServerLibrary.Data.Common

Namespace Manage
''' <summary>
''' Every method here is Shared and opens its own DBConnect, which it releases with UnloadDB in a
''' Finally block. Failures go back to the caller as text, either in an ErrorObj's Message or as a
''' returned string, and are not rethrown.
''' </summary>
Public Class VisitorDeskManagement : Inherits DatabaseConnection

    ''' <summary>
    ''' Lists visitor desks with their location code. A Location of "0" means no location filter. A
    ''' non-empty UserLocation limits the rows to locations linked to UserId in UserLocations. OleDb
    ''' binds "?" placeholders by position, so each parameter is added right after its clause is
    ''' appended. For example, Location "5" with a non-empty UserLocation gives "where LocationId=?
    ''' and LocationId in (…)" with the parameters [5, UserId].
    ''' </summary>
    Public Shared Function GetVisitorDesks(ByRef objdataview As DataView, ByVal Location As String, ByVal UserLocation As String, ByVal UserId As String, ByRef objError As Data.Common.ErrorObj)
        Dim objDBConnect As New DBConnect
        Try
            Dim objdatacommand As New OleDb.OleDbCommand
            ' Because this is an inner join, a desk whose LocationId has no matching Locations row
            ' never appears in the list.
            objdatacommand.CommandText = "SELECT VisitorDesks.*, Locations.Code as VisitorDeskLocation from VisitorDesks inner join Locations on VisitorDesks.LocationId=Locations.Id "
            If Location <> "0" Then
                objdatacommand.CommandText += " where VisitorDesks.LocationId =? "
                objdatacommand.Parameters.AddWithValue("?", Location)
                If UserLocation <> "" Then
                    objdatacommand.CommandText += " and VisitorDesks.LocationId in ( select LocationId from UserLocations where UserId=?) "
                    objdatacommand.Parameters.AddWithValue("?", UserId)
                End If
            ElseIf UserLocation <> "" Then
                objdatacommand.CommandText += " where VisitorDesks.LocationId in ( select LocationId from UserLocations where UserId=?) "
                objdatacommand.Parameters.AddWithValue("?", UserId)
            End If
            ' The ORDER BY goes on only after every optional WHERE clause, so the SQL stays well
            ' formed on all three filter paths.
            objdatacommand.CommandText += " order by VisitorDesks.Name "
            Dim ds As New DataSet
            objDBConnect.MyFill(objdatacommand, ds)
            objdataview = ds.Tables(0).DefaultView
        Catch ex As Exception
            ' On failure objdataview is not assigned, so the caller keeps whatever view it passed
            ' in.
            objError.Message = ex.Message
            Return False
        Finally
            objDBConnect.UnloadDB()
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' An Id of "0" or empty marks a desk not yet saved, so it is inserted; any other Id is updated
    ''' in place.
    ''' </summary>
    Public Shared Sub AddUpdateVisitorDesk(ByRef objVisitorDesk As VisitorDesk, ByRef objErrorObj As ErrorObj)
        If (objVisitorDesk.Id = "0" Or objVisitorDesk.Id = "") Then
            AddVisitorDesk(objVisitorDesk, objErrorObj)
        Else
            UpdateVisitorDeskById(objVisitorDesk, objErrorObj)
        End If
    End Sub

    ''' <summary>
    ''' Inserts a desk after ValidateVisitorDesk passes. Any validation message stops the insert and
    ''' is left in objErrorObj. The five parameters are added before the SQL text is set, in the
    ''' same order as the column list.
    ''' </summary>
    Public Shared Sub AddVisitorDesk(ByRef objVisitorDesk As VisitorDesk, ByRef objErrorObj As ErrorObj)
        Dim objDBConnect As New DBConnect
        Try
            objErrorObj.Message = ValidateVisitorDesk(objVisitorDesk)
            If (objErrorObj.Message <> "") Then
                objDBConnect.UnloadDB()
                Return
            End If
            Try
                Dim objdatacommand As New OleDb.OleDbCommand
                For Each Value As String In {objVisitorDesk.UUID, objVisitorDesk.Name, objVisitorDesk.LoginName, objVisitorDesk.Password, objVisitorDesk.LocationId}
                    ' Nothing is turned into "" so that AddWithValue always gets a string value.
                    objdatacommand.Parameters.AddWithValue("?", If(Value, ""))
                Next
                ' DBType picks how the new key is read back. On MySQL the insert is followed by
                ' last_insert_id() through the same objDBConnect. Otherwise a single statement
                ' returns the key through OUTPUT INSERTED.Id.
                If (objDBConnect.DBType.Contains("MYSQL")) Then
                    objdatacommand.CommandText = "Insert into VisitorDesks(UUID,Name,LoginName,Password,LocationId)   values(?,?,?,?,?) "
                    objDBConnect.MyExecuteNonQuery(objdatacommand)
                    ' The select has no placeholders, so the five insert parameters must be
                    ' removed before it runs.
                    objdatacommand.Parameters.Clear()
                    objdatacommand.CommandText = "select last_insert_id() "
                    ' The new key is written into the ByRef desk, so the caller sees its Id after
                    ' the save.
                    objVisitorDesk.Id = objDBConnect.MyExecuteScalar(objdatacommand)
                Else
                    objdatacommand.CommandText = "Insert into VisitorDesks(UUID,Name,LoginName,Password,LocationId)  output INSERTED.Id values(?,?,?,?,?)  "
                    objVisitorDesk.Id = objDBConnect.MyExecuteScalar(objdatacommand)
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
    ''' Updates a desk by Id after validation. An empty Password leaves the SET list without
    ''' Password, so the stored value is kept. Parameters must follow the SET order: UUID, Name,
    ''' LocationId, LoginName, then Password if set, then Id.
    ''' </summary>
    Public Shared Sub UpdateVisitorDeskById(ByVal objVisitorDesk As VisitorDesk, ByRef objErrorObj As ErrorObj)
        Dim objDBConnect As New DBConnect
        Try
            objErrorObj.Message = ValidateVisitorDesk(objVisitorDesk)
            If (objErrorObj.Message <> "") Then
                objDBConnect.UnloadDB()
                Return
            End If

            Dim objdatacommand As OleDb.OleDbCommand
            Dim strSql As String
            If objVisitorDesk.Password <> "" Then
                strSql = "Update VisitorDesks set UUID=?,   Name=?,LocationId=?,LoginName=?, Password=? where (Id = ?)"
            Else
                strSql = "Update VisitorDesks set  UUID=?,    Name=?,LocationId=?,LoginName=? where (Id = ?)"
            End If

            objdatacommand = New OleDb.OleDbCommand(strSql)
            ' There is no Nothing-to-"" step here. Validation has already rejected Nothing for
            ' these four, because Trim of Nothing gives "".
            For Each Value As String In {objVisitorDesk.UUID, objVisitorDesk.Name, objVisitorDesk.LocationId, objVisitorDesk.LoginName}
                objdatacommand.Parameters.AddWithValue("?", Value)
            Next
            If objVisitorDesk.Password <> "" Then
                ' OleDb ignores the "@Password" name and binds by position, so this must come
                ' after LoginName and before Id.
                objdatacommand.Parameters.AddWithValue("@Password", objVisitorDesk.Password)
            End If
            objdatacommand.Parameters.AddWithValue("?", If(objVisitorDesk.Id, ""))
            objDBConnect.MyExecuteNonQuery(objdatacommand)
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            objDBConnect.UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first failing rule's message, or "" when the desk passes. The field checks run
    ''' before any database access. Limits use Len &gt; n, so a Name of exactly 100 characters or a
    ''' UUID of exactly 10 is accepted. Password is not checked here.
    ''' </summary>
    Public Shared Function ValidateVisitorDesk(ByVal objVisitorDesk As VisitorDesk) As String
        If (Trim(objVisitorDesk.Name) = "") Then
            Return "Please enter VisitorDesk Name."

        ElseIf Len(objVisitorDesk.Name) > 100 Then
            Return "Please enter VisitorDesk Name with less than 100 characters."

        ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objVisitorDesk.Name) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"

        ElseIf (Trim(objVisitorDesk.UUID) = "") Then
            Return "Please enter UUID."

        ElseIf Len(objVisitorDesk.UUID) > 10 Then
            Return "Please enter UUID with less than 10 characters."

        ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objVisitorDesk.UUID) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"

        ElseIf (Trim(objVisitorDesk.LocationId) = "") Or objVisitorDesk.LocationId = "0" Then
            Return "Please select Location."

        ElseIf (Trim(objVisitorDesk.LoginName) = "") Then
            Return "Please enter Login Name."

        ElseIf Len(objVisitorDesk.LoginName) > 100 Then
            Return "Please enter Login Name with less than 100 characters."

        ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objVisitorDesk.LoginName) = True Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"

        Else
            Dim objDBConnect As New DBConnect
            Try
                ' A duplicate is another row (Id differs) at the same location with both the same
                ' UUID and the same Name. For example, if desk 3 at location 2 is "Gate"/"A1", a
                ' new desk "Gate"/"A1" at location 2 is refused, while "Gate2"/"A1" passes.
                Dim objDataCommand As New OleDbCommand("Select Id From VisitorDesks Where Id <> ? and LocationId =? and UUID=  ? and  Name=? ")
                For Each Value As String In {objVisitorDesk.Id, objVisitorDesk.LocationId, objVisitorDesk.UUID, objVisitorDesk.Name}
                    objDataCommand.Parameters.AddWithValue("?", If(Value, ""))
                Next
                Dim objdataTable As New DataTable
                objDBConnect.MyTableFill(objDataCommand, objdataTable)
                If (objdataTable.Rows.Count > 0) Then
                    Return "Visitor Desk already exists."
                End If
            Catch ex As Exception
                ' A database error message is returned as the validation result, so the save is
                ' blocked rather than attempted.
                Return ex.Message
            Finally
                objDBConnect.UnloadDB()
            End Try
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Deletes a desk by Id. When userLocation is non-empty, the desk's location code must appear
    ''' in that comma-separated list first. If the desk is not found, the check is skipped and the
    ''' delete runs anyway.
    ''' </summary>
    Public Shared Sub DeleteVisitorDesk(ByVal VisitorDeskId As String, ByVal userLocation As String, ByRef objError As Data.Common.ErrorObj)
        Dim objDBConnect As New DBConnect
        Try
            Dim objCommand As New OleDbCommand
            If userLocation <> "" Then
                Dim objTable As New DataTable
                ' The desk's location code must be one of the user's location codes.
                objCommand.CommandText = "Select Locations.Code from VisitorDesks left outer join Locations on VisitorDesks.LocationId=Locations.Id where VisitorDesks.Id= ?"
                objCommand.Parameters.AddWithValue("?", VisitorDeskId)
                objDBConnect.MyTableFill(objCommand, objTable)
                ' The same command object is reused for the delete, so the lookup parameter must
                ' be cleared first.
                objCommand.Parameters.Clear()
                If objTable.Rows.Count > 0 Then
                    ' Quotes are removed and both sides are lowercased before an exact element
                    ' match. For example, "'HQ','Plant'" becomes ["hq","plant"], which allows a
                    ' desk with code "Plant". Spaces are not trimmed, so "'HQ', 'Plant'" yields "
                    ' plant", which does not match. A desk with no Locations row yields DBNull,
                    ' whose ToString is "".
                    If Not userLocation.Replace("'", "").ToLower.Split(",").Contains(objTable.Rows(0).Item(0).ToString.ToLower) Then
                        objError.Message = "No Permission."
                        objDBConnect.UnloadDB()
                        Return
                    End If
                End If
            End If

            objCommand.CommandText = "Delete from VisitorDesks where Id= ?"
            objCommand.Parameters.AddWithValue("?", VisitorDeskId)
            objDBConnect.MyExecuteNonQuery(objCommand)
        Catch ex As Exception
            ' The catch replaces objError with a new instance, so the caller's variable ends up
            ' pointing to a fresh ErrorObj holding the message.
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            objDBConnect.UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Authenticates a desk by exact match on UUID, LoginName and Password as stored. On a match it
    ''' fills the three ByRef outputs from the first row and returns "". Otherwise it returns a
    ''' message and leaves the outputs unchanged.
    ''' </summary>
    Public Shared Function GetLoginDetails(ByVal UUID As String, ByVal LoginName As String, ByVal Password As String, ByRef VisitorDeskId As String, ByRef VisitorDeskName As String, ByRef LocationId As String) As String
        Dim objDBConnect As New DBConnect
        Dim message As String = ""
        Try
            Dim objDataCommand As New OleDb.OleDbCommand
            objDataCommand.CommandText = "select * from VisitorDesks where UUID=? and LoginName= ?  and Password=?"
            objDataCommand.Parameters.AddWithValue("@UUID", If(UUID, ""))
            objDataCommand.Parameters.AddWithValue("@LoginName", If(LoginName, ""))
            objDataCommand.Parameters.AddWithValue("@Password", If(Password, ""))
            Dim objdataTable As New DataTable
            objDBConnect.MyTableFill(objDataCommand, objdataTable)
            If (objdataTable.Rows.Count > 0) Then
                VisitorDeskName = objdataTable.Rows(0).Item("Name")
                VisitorDeskId = objdataTable.Rows(0).Item("Id")
                LocationId = objdataTable.Rows(0).Item("LocationId")
            Else
                message = "Invalid Login Details."
            End If
        Catch ex As Exception
            message = ex.Message
        Finally
            objDBConnect.UnloadDB()
        End Try
        Return message
    End Function

    ''' <summary>
    ''' Sets a new password. The Integer Id is concatenated into the SQL, and only the password is a
    ''' parameter. An Id with no row updates nothing and reports no error.
    ''' </summary>
    Public Shared Sub ChangePassword(ByVal VisitorDeskId As Integer, ByVal Password As String, ByRef objError As Data.Common.ErrorObj)
        Dim DBConnect As New DBConnect
        Try
            Dim cmd As New OleDbCommand("Update VisitorDesks set Password=? where Id=  " & VisitorDeskId & "")
            cmd.Parameters.AddWithValue("@Password", If(Password, ""))
            DBConnect.MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DBConnect.UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns True only when a row has both this Id and this password. No match and any exception
    ''' both return False; only the exception also sets objError.Message.
    ''' </summary>
    Public Shared Function IsCorrectPassword(ByVal VisitorDeskId As Integer, ByVal Password As String, ByRef objError As Data.Common.ErrorObj) As Boolean
        Dim DBConnect As New DBConnect
        Try
            Dim cmd As New OleDbCommand("select 1 from VisitorDesks where Password=? and Id=  " & VisitorDeskId & "")
            cmd.Parameters.AddWithValue("@Password", If(Password, ""))
            Dim ds As New DataSet
            DBConnect.MyFill(cmd, ds)
            If ds.Tables(0).Rows.Count <> 0 Then
                Return True
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DBConnect.UnloadDB()
        End Try
        Return False
    End Function

End Class
End Namespace
