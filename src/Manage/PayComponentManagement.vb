' Manages a fixed pool of pay-component rows, where a row whose Name is empty counts as a free
' slot. Adding a component claims the lowest free Id, editing renames it in place, and deleting
' blanks its Name. Each component's Id is also used as a column name in SalaryStructures and
' Payslips, and that is how use is detected before a delete.
Imports System.Data.OleDb
Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Data.Master
Imports eBioServerLibrary.Utilities
Imports System.Web

Namespace Manage


Public Class PayComponentManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Lists only named components, ordered by SortOrder and then Id in the same direction. Only
    ''' "desc", after trimming and lowercasing, sorts descending.
    ''' </summary>
    Public Shared Function GetPayComponents(ByRef objDt As DataTable, ByRef objError As ErrorObj, Optional ByVal AscDesc As String = " asc")
        Dim DB As New DBConnect
        Try
            Dim myOleDbCommand As New OleDbCommand

            Dim Direction As String = If(LCase(Trim(AscDesc)) = "desc", " desc", " asc")
            myOleDbCommand.CommandText = "SELECT * " + " FROM PayComponents  where Name !='' order by SortOrder" & Direction & ", Id" & Direction
            DB.MyTableFill(myOleDbCommand, objDt)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            DB.UnloadDB()
        End Try
        Return ""

    End Function

    ''' <summary>
    ''' Both add and edit use this UPDATE. For a new component, ValidatePayComponent has already
    ''' replaced the "0" or "" Id with a free slot's Id, so validation must run first.
    ''' </summary>
    Public Shared Sub AddUpdatePayComponents(ByRef objPayComponent As PayComponent, ByRef objErrorObj As ErrorObj)
        Dim db As New DBConnect
        Try
            objErrorObj.Message = ValidatePayComponent(objPayComponent)
            If Not objErrorObj.Message = "" Then
                db.UnloadDB()
                Exit Sub
            End If
            Try
                Dim cmd As New OleDbCommand
                cmd.CommandText = "Update PayComponents set Name=?, Type=?, SortOrder=?  " + _
                    " where Id=?  "
                AddParameter(cmd, objPayComponent.Name)
                AddParameter(cmd, objPayComponent.Type)
                AddParameter(cmd, objPayComponent.SortOrder)
                AddParameter(cmd, objPayComponent.Id)
                db.MyExecuteNonQuery(cmd)

            Catch ex As Exception
                objErrorObj.Message = ex.Message

            End Try
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            db.UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Refuses to free a component whose column holds any non-empty value in SalaryStructures or
    ''' Payslips. Otherwise it clears Name, which returns the slot to the free pool without deleting
    ''' the row.
    ''' </summary>
    Public Shared Sub DeletePayComponent(ByVal PayComponentId As String, ByRef objError As ErrorObj)
        Dim db As New DBConnect
        Try
            Dim cmd As New OleDbCommand
            ' Bracketing with "]" doubled keeps the Id a single identifier, so a]b becomes [a]]b];
            ' MySQL quotes it with backticks the same way.
            Dim columnName As String = "[" + If(PayComponentId, "").Replace("]", "]]") + "]"
            If db.DBType.Contains("MYSQL") Then
                columnName = "`" + If(PayComponentId, "").Replace("`", "``") + "`"
            End If
            cmd.CommandText = "Select count(1)  from SalaryStructures where " + columnName + " != '' and " + columnName + " is not null"
            If CInt(db.MyExecuteScalar(cmd)) > 0 Then
                objError.Message = "Pay Component is in Use."
                db.UnloadDB()
                Exit Sub
            End If
            cmd.CommandText = "Select count(1)  from Payslips where " + columnName + " != ''  and " + columnName + " is not null"
            If CInt(db.MyExecuteScalar(cmd)) > 0 Then
                objError.Message = "Pay Component is in Use."
                db.UnloadDB()
                Exit Sub
            End If
            ' The count queries carry no parameters, so the single Id parameter added here lines
            ' up with the one placeholder.
            cmd.CommandText = "Update PayComponents set Name='' where Id= ?"
            AddParameter(cmd, PayComponentId)
            db.MyExecuteNonQuery(cmd)
        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            db.UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" or the first failing message, checking name, length, characters and sort order
    ''' before touching the database. For a new component it also assigns the lowest free slot's Id
    ''' to objPayComponent, which is why it is ByRef.
    ''' </summary>
    Public Shared Function ValidatePayComponent(ByRef objPayComponent As PayComponent) As String

        Dim dbValidate As DBConnect
        If Trim(objPayComponent.Name) = "" Then
            Return "Please enter Pay Component Name."
        End If
        ' A name of exactly 50 characters is accepted; 51 is rejected.
        If Len(objPayComponent.Name) > 50 Then
            Return "Please enter Pay Component Name with less than 50 characters."
        End If
        If CommonFunctions.CheckSpecialCharacters(objPayComponent.Name) Then Return "Special characters are not allowed. [  ] ' ! @ % #"

        Try
            ' Only convertibility is checked, so "" or "abc" is refused while "3" passes.
            Dim sortOrder As Integer = CInt(objPayComponent.SortOrder)
        Catch e As Exception
            Return "Please enter valid Sort Order value."
        End Try
        dbValidate = New DBConnect
        Try
            Dim cmd As New OleDbCommand
            Dim dt As New DataTable
            If objPayComponent.Id = "0" Or objPayComponent.Id = "" Then
                cmd.CommandText = "select Id from PayComponents where Name ='' order by Id"

                dbValidate.MyTableFill(cmd, dt)
                ' No row with an empty Name means every slot is taken.
                If dt.Rows.Count <= 0 Then
                    dbValidate.UnloadDB()
                    Return "Maximum 50 Pay Components allowed."
                End If
                objPayComponent.Id = dt.Rows(0).Item(0)
            End If
            ' The duplicate check excludes the component's own Id, so renaming a component to its
            ' current name is allowed. For a new component it excludes the slot just claimed.
            cmd.CommandText = "select Id from PayComponents where Name =? and  Id !=?"
            cmd.Parameters.Clear()
            AddParameter(cmd, objPayComponent.Name)
            AddParameter(cmd, objPayComponent.Id)
            dt = New DataTable
            dbValidate.MyTableFill(cmd, dt)
            If dt.Rows.Count > 0 Then
                dbValidate.UnloadDB()
                Return "Pay Components already Exists."

            End If

        Catch ex As Exception
            dbValidate.UnloadDB()
            Return ex.Message
        Finally
            dbValidate.UnloadDB()
        End Try

        Return ""
    End Function

    Private Shared Sub AddParameter(ByVal cmd As OleDbCommand, ByVal value As Object)
        cmd.Parameters.AddWithValue("?", If(value, ""))
    End Sub

End Class
End Namespace
