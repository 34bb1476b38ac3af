Imports System.Web
Imports System.Windows.Forms
Imports System.Management
Imports System.Data
Imports eBioServerLibrary.Data
Imports eBioServerLibrary.Utilities.CommonFunctions

Namespace Manage
    Public Class VerificationTypesManagement
        Inherits DatabaseConnection


        ''' <summary>
        ''' Fills objDt with every verification type ordered by Code. The function always returns
        ''' "", even on failure, so errors show up only in objError.Message.
        ''' </summary>
        Public Shared Function GetVerificationTypes(ByRef objDt As DataTable, ByRef objError As Common.ErrorObj, Optional ByVal AscDesc As String = " asc")



            Dim db As New DBConnect()
            Try


                Dim objcmd As New OleDb.OleDbCommand()


                ' Only "desc", ignoring case and surrounding spaces, adds a descending sort. Any
                ' other value, including the default " asc", leaves the default ascending order.
                objcmd.CommandText = "SELECT *  FROM VerificationType " &
                                     " order by Code" & If(Trim(AscDesc).ToLower = "desc", " desc", "")


                db.MyTableFill(objcmd, objDt)


            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                db.UnloadDB()
            End Try

            GetVerificationTypes = ""

        End Function
    End Class
End Namespace
