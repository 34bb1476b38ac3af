Imports eBioServerLibrary.Data.Common
Imports System.Data.OleDb
Imports System.Data
Imports System.Data.SqlClient


Namespace Manage

    ''' <summary>
    ''' Shared data-access helpers over the Employees table. Each method opens its own DBConnect and
    ''' releases it in Finally, so no connection outlives a call.
    ''' </summary>
    Public Class ESSManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Returns an empty string on success and fills the three ByRef outputs from the first
        ''' matching row. It returns "Invalid Login Details." when no row matches, or the exception
        ''' message on failure. The outputs are left untouched when nothing matches.
        ''' </summary>
        Public Shared Function GetLoginDetails(ByVal EmployeeCode As String, ByVal Password As String, ByRef EmployeeId As String, ByRef EmployeeName As String, ByRef AttendanceLocationId As String) As String
            Dim res As String = ""

            Dim objDBConnection As New DBConnect
            Try
                Dim objdbCommand As New OleDbCommand
                objdbCommand.CommandText = "select * from Employees where EmployeeCode= ?  and Password=?"
                ' OleDb placeholders are positional, so these AddWithValue calls must stay in the
                ' same order as the two ? marks.
                objdbCommand.Parameters.AddWithValue("?", EmployeeCode)
                objdbCommand.Parameters.AddWithValue("?", Password)
                Dim objdataTable As New DataTable
                Call objDBConnection.MyTableFill(objdbCommand, objdataTable)
                If objdataTable.Rows.Count > 0 Then

                    ' A failure while reading these columns lands in the Catch, and its message
                    ' becomes the result. Outputs assigned before the failing column keep their
                    ' new values.
                    EmployeeName = objdataTable.Rows(0)("EmployeeName")

                    EmployeeId = objdataTable.Rows(0)("EmployeeId")
                    AttendanceLocationId = objdataTable.Rows(0)("AttendanceLocationId")
                Else
                    res = "Invalid Login Details."
                End If
            Catch onErr As Exception
                res = onErr.Message
            Finally
                objDBConnection.UnloadDB()
            End Try
            Return res
        End Function


        ''' <summary>
        ''' Failure is reported only through objError.Message. Nothing tells the caller whether any
        ''' row matched the EmployeeId.
        ''' </summary>
        Public Shared Sub ChangePassword(ByVal EmployeeId As Integer, ByVal Password As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj)
            Dim objDBConnection As New DBConnect
            Try
                Dim objdbCommand As New OleDbCommand("Update Employees set Password=? where EmployeeId=  " & EmployeeId & "")
                objdbCommand.Parameters.AddWithValue("?", Password)
                Call objDBConnection.MyExecuteNonQuery(objdbCommand)
            Catch onErr As Exception
                objError.Message = onErr.Message
            Finally
                objDBConnection.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Returns True only when a row has both this EmployeeId and this Password. False means
        ''' either no match or an error, and only objError.Message tells those two cases apart. The
        ''' early Return still runs Finally, so the connection is released.
        ''' </summary>
        Public Shared Function IsCorrectPassword(ByVal EmployeeId As Integer, ByVal Password As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj) As Boolean

            Dim objDBConnection As New DBConnect
            Try
                Dim objdbCommand As New OleDbCommand("select 1 from Employees where Password=? and EmployeeId=  " & EmployeeId & "")
                objdbCommand.Parameters.AddWithValue("?", Password)
                Dim objdataset As New DataSet
                Call objDBConnection.MyFill(objdbCommand, objdataset)
                If objdataset.Tables(0).Rows.Count <> 0 Then
                    Return True

                End If
            Catch onErr As Exception
                objError.Message = onErr.Message
            Finally
                objDBConnection.UnloadDB()
            End Try
            Return False
        End Function


    End Class


End Namespace
