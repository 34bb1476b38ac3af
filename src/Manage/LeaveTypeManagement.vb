' Reads, validates, adds, updates and deletes leave type records through shared methods, each of
' which opens its own DBConnect and releases it with UnloadDB in a Finally block.
' AddUpdateLeaveType picks insert or update from the Id, and both paths call ValidateLeaveType
' first, which also checks the database for duplicate codes. Failures are reported through the
' Message of the passed ErrorObj rather than thrown. Deletion is refused while leaves still use
' the type, and GetLeaveTypeId maps a code back to its Id.
Imports System.Data.OleDb
Imports eBioServerLibrary.Data.Common

Namespace Manage
Public Class LeaveTypeManagement
    Inherits Data.DatabaseConnection

    Public Shared Function GetLeaveTypes(ByRef objdataview As DataView, ByRef objError As Data.Common.ErrorObj, Optional ByVal AscDesc As String = " asc"
                                         ) As Object
        Dim DBCon As New DBConnect
        Try
            Dim Cmd As New OleDbCommand
            ' Only a trimmed, case-insensitive "desc" sorts descending: " DESC " gives desc, while
            ' anything else, such as "x", falls back to asc. The caller's text is never placed in
            ' the SQL itself.
            Cmd.CommandText = "SELECT *  FROM LeaveTypes  order by Code" & If(LCase(Trim(AscDesc)) = "desc", " desc", " asc")
            Dim objdataset As New DataSet
            DBCon.MyFill(Cmd, objdataset)
            objdataview = objdataset.Tables(0).DefaultView
            ' Returns an empty string on success. On failure it returns the exception message and
            ' also stores it in objError.
            Return ""
        Catch ex As Exception
            objError.Message = ex.Message
            Return ex.Message
        Finally
            DBCon.UnloadDB()
        End Try
    End Function

#Region "Add / Update LeaveType"

    ''' <summary>
    ''' In VB, a Nothing string equals "", so a Nothing Id is also treated as new and inserted.
    ''' </summary>
    Public Shared Sub AddUpdateLeaveType(ByRef objLeaveType As Data.Master.LeaveType, ByRef objErrorObj As Data.Common.ErrorObj)

        'Add or Update             
        If objLeaveType.Id = "0" Or objLeaveType.Id = "" Then
            'Add
            AddLeaveType(objLeaveType, objErrorObj)
        Else
            'Update
            UpdateLeaveTypeById(objLeaveType, objErrorObj)
        End If
    End Sub
    Public Shared Sub AddLeaveType(ByRef objLeaveType As Data.Master.LeaveType, ByRef objErrorObj As Data.Common.ErrorObj)

        Dim DBCon As New DBConnect
        Try
            ' A non-empty validation message stops the save before any insert is issued.
            objErrorObj.Message = ValidateLeaveType(objLeaveType)
            If objErrorObj.Message <> "" Then
                DBCon.UnloadDB()
                Exit Sub
            End If
            Try
                Dim objCommand As New OleDbCommand

                ' For MySQL, the insert and last_insert_id are two statements issued in turn on
                ' the same DBConnect. Parameters are cleared because the id query has no
                ' placeholders.
                If DBCon.DBType.Contains("MYSQL") Then
                    objCommand.CommandText = "Insert into LeaveTypes(Code,Name,YearlyLimit)   values(?,?,?) "
                    ' OleDb binds "?" parameters by position, so the add order must match Code,
                    ' Name, YearlyLimit. Nothing values are sent as empty strings.
                    objCommand.Parameters.AddWithValue("?", If(objLeaveType.Code, ""))
                    objCommand.Parameters.AddWithValue("?", If(objLeaveType.Name, ""))
                    objCommand.Parameters.AddWithValue("?", If(objLeaveType.YearlyLimit, ""))
                    DBCon.MyExecuteNonQuery(objCommand)
                    objCommand.Parameters.Clear()
                    objCommand.CommandText = "select last_insert_id() "
                    ' The new Id is written back into the ByRef object, so the caller can see the
                    ' key of the inserted row.
                    objLeaveType.Id = DBCon.MyExecuteScalar(objCommand)
                Else
                    ' Other databases use an OUTPUT INSERTED.Id clause, so a single scalar call
                    ' both inserts the row and returns its Id.
                    objCommand.CommandText = "Insert into LeaveTypes(Code,Name,YearlyLimit)  output INSERTED.Id values(?,?,?)  "
                    objCommand.Parameters.AddWithValue("?", If(objLeaveType.Code, ""))
                    objCommand.Parameters.AddWithValue("?", If(objLeaveType.Name, ""))
                    objCommand.Parameters.AddWithValue("?", If(objLeaveType.YearlyLimit, ""))
                    objLeaveType.Id = DBCon.MyExecuteScalar(objCommand)
                End If
            Catch Ex As Exception
                objErrorObj.Message = Ex.Message
            End Try

        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            DBCon.UnloadDB()
        End Try
    End Sub

    Public Shared Sub UpdateLeaveTypeById(ByVal objLeaveType As Data.Master.LeaveType, ByRef objErrorObj As Data.Common.ErrorObj)

        Dim DBCon As New DBConnect

        Try
            objErrorObj.Message = ValidateLeaveType(objLeaveType)
            If objErrorObj.Message <> "" Then
                DBCon.UnloadDB()
                Exit Sub
            End If
            Dim objCommand As New OleDbCommand
            Dim comm As String = "Update LeaveTypes set    Code=?,Name=?,YearlyLimit=? where (Id = ?)"
            objCommand = New OleDbCommand(comm)
            objCommand.Parameters.AddWithValue("?", If(objLeaveType.Code, ""))
            objCommand.Parameters.AddWithValue("?", If(objLeaveType.Name, ""))
            objCommand.Parameters.AddWithValue("?", If(objLeaveType.YearlyLimit, ""))
            ' Id is added last because it fills the placeholder in the WHERE clause.
            objCommand.Parameters.AddWithValue("?", If(objLeaveType.Id, ""))
            DBCon.MyExecuteNonQuery(objCommand)

        Catch Ex As Exception
            objErrorObj.Message = Ex.Message
        Finally
            DBCon.UnloadDB()
        End Try
    End Sub
    Public Shared Function ValidateLeaveType(ByVal objLeaveType As Data.Master.LeaveType) As String
        ' The checks run in order and the first failure is returned. Code may be at most 2
        ' characters, so "SL" passes and "SLX" fails. Blank checks use Trim, but the length checks
        ' count untrimmed text.
        If Trim(objLeaveType.Code) = "" Then
            Return "Please enter Code."
        ElseIf Len(objLeaveType.Code) > 2 Then
            Return "Please enter Code less than 2 chars."
        ElseIf Trim(objLeaveType.Name) = "" Then
            Return "Please enter Name."
        ElseIf Len(objLeaveType.Name) > 100 Then
            Return "Please enter Name less than 100 chars."
        ElseIf eBioServerLibrary.Utilities.CommonFunctions.CheckSpecialCharacters(objLeaveType.Code) Then
            Return "Special chars are not allowed. [  ] ' ! @ % #"
        ElseIf eBioServerLibrary.Utilities.CommonFunctions.CheckSpecialCharacters(objLeaveType.Name) Then
            Return "Special chars are not allowed. [  ] ' ! @ % #"
        Else

            Dim YearlyLimit As Decimal
            Try
                ' Any value CDec cannot convert is rejected, and so is any negative value. For
                ' example, "12.5" passes, while "abc" and "-1" fail.
                YearlyLimit = CDec(objLeaveType.YearlyLimit)
            Catch ex As Exception
                Return "Please enter Valid Yearly Limit."
            End Try
            If YearlyLimit < 0 Then
                Return "Please enter Valid Yearly Limit."
            End If

            Dim DBCon As New DBConnect
            Try
                ' Rows with the record's own Id are excluded, so an update that keeps its code is
                ' not reported as a duplicate. Updating Id 5 to code "SL" while Id 7 already has
                ' "SL" is rejected.
                Dim Cmd As New OleDbCommand("Select Id From LeaveTypes Where Id <> ? and Code =? ")
                Cmd.Parameters.AddWithValue("?", If(objLeaveType.Id, ""))
                Cmd.Parameters.AddWithValue("?", If(objLeaveType.Code, ""))
                Dim dt As New DataTable
                DBCon.MyTableFill(Cmd, dt)
                If dt.Rows.Count > 0 Then
                    Return "Leave Type Code already exists."
                End If
            Catch ex As Exception
                ' A database error during the duplicate check becomes the validation message, so
                ' the save stops.
                Return ex.Message
            Finally
                DBCon.UnloadDB()
            End Try

            Return ""
        End If
    End Function
#End Region
    Public Shared Sub DeleteLeaveType(ByVal LeaveTypeId As String, ByRef objError As Data.Common.ErrorObj)

        Dim DBCon As New DBConnect
        Dim objdatatable As New DataTable

        Try
            Dim cmd As New OleDbCommand
            ' Any leave row referencing this type blocks the delete.
            cmd.CommandText = "select * from Leaves where LeaveTypeId= ?"
            cmd.Parameters.AddWithValue("?", If(LeaveTypeId, ""))
            DBCon.MyTableFill(cmd, objdatatable)
            If objdatatable.Rows.Count > 0 Then
                objError.Message = "Leaves of this Leave Type exists"
                DBCon.UnloadDB()
                Exit Sub
            End If

            ' The command is reused with its one parameter still bound, so both deletes target
            ' LeaveTypeId. Employee limits are removed before the type row they refer to.
            cmd.CommandText = "Delete from EmployeeLeaveLimits where LeaveTypeId= ?"
            DBCon.MyExecuteNonQuery(cmd)
            cmd.CommandText = "Delete from LeaveTypes where Id= ?"
            DBCon.MyExecuteNonQuery(cmd)
        Catch ex As Exception
            ' Because objError is ByRef, the caller's variable is replaced by a new ErrorObj that
            ' holds the message.
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            DBCon.UnloadDB()
        End Try
    End Sub
    Public Shared Function GetLeaveTypeId(ByVal LeaveTypeCode As String, ByRef objError As Data.Common.ErrorObj) As String
        Dim DBCon As New DBConnect
        ' Stays "0" when no row matches or the query fails. If several rows share the code, the
        ' first row's Id is used.
        Dim LeaveTypeId As String = "0"
        Try
            Dim cmd As New OleDbCommand
            Dim objdatatable As New DataTable
            cmd.CommandText = "select Id from LeaveTypes where Code= ?"
            cmd.Parameters.AddWithValue("?", If(LeaveTypeCode, ""))
            DBCon.MyTableFill(cmd, objdatatable)
            If objdatatable.Rows.Count > 0 Then
                LeaveTypeId = objdatatable.Rows(0).Item(0)
            End If

        Catch ex As Exception
            objError = New Data.Common.ErrorObj
            objError.Message = ex.Message
        Finally
            DBCon.UnloadDB()
        End Try
        Return LeaveTypeId
    End Function

End Class
End Namespace
