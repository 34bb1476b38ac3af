Imports System.Data.OleDb

Namespace Manage
''' <summary>
''' Reads and saves the connection, parallel database, API and file-upload configuration. Each
''' method forwards to the matching shared DatabaseConnection method and turns any exception into
''' objError.Message instead of letting it propagate.
''' </summary>
Public Class SettingsManagement : Inherits DatabaseConnection

    ''' <summary>
    ''' These Get methods return nothing themselves; results can reach the caller only through the
    ''' ByRef arguments handed on to DatabaseConnection.
    ''' </summary>
    Public Shared Sub GetParalellDBSettings(ByRef Settings As String(),
                           ByRef objError As Data.Common.ErrorObj)
        Try
            DatabaseConnection.GetParalellDBSettings(Settings)
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
    Public Shared Sub GetAPISettings(ByRef UserName As String,
                           ByRef objError As Data.Common.ErrorObj)
        Try
            ' Only the user name is requested; no password is passed back through this method.
            DatabaseConnection.GetAPISettings(UserName)
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
    ''' <summary>
    ''' Every connection value, password included, is handed on ByRef so DatabaseConnection can
    ''' return them all in one call.
    ''' </summary>
    Public Shared Sub GetDBSettings(ByRef Provider As String,
                           ByRef Server As String,
                           ByRef DataSource As String,
                           ByRef Authentication As String,
                           ByRef IsPasswordProtected As Boolean,
                           ByRef User As String,
                           ByRef password As String,
                            ByRef Port As String, ByRef Service As String,
                           ByRef objError As Data.Common.ErrorObj)
        Try
            DatabaseConnection.GetDBSettings(Provider, Server, DataSource, Authentication, IsPasswordProtected, User, password, Port, Service)
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
    Public Shared Sub SaveDBSettings(ByVal Provider As String, ByVal DataSource As String,
                                     ByVal IsPasswordProtected As String,
                                     ByVal password As String,
                           ByRef objError As Data.Common.ErrorObj)
        Try
            ' A message already present in objError, such as one from the caller's own checks,
            ' skips the save. The caller must pass an ErrorObj with an empty Message for anything
            ' to be written.
            If objError.Message <> "" Then Exit Sub
            DatabaseConnection.SaveDBSettings(Provider, DataSource, IsPasswordProtected, password)
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
    Public Shared Sub saveParalellDBSettings(ByVal Settings As String(),
                           ByRef objError As Data.Common.ErrorObj)
        Try
            DatabaseConnection.saveParalellDBSettings(Settings)
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
    Public Shared Sub saveAPISettings(ByVal User As String, ByVal password As String,
                           ByRef objError As Data.Common.ErrorObj)
        Try
            DatabaseConnection.saveAPISettings(User, password)
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
    Public Shared Sub SaveSqlDBSettings(ByVal Provider As String,
                                     ByVal Server As String,
                                     ByVal Database As String,
                                     ByVal Authentication As String,
                                     ByVal User As String,
                                     ByVal password As String,
                                     ByRef objError As Data.Common.ErrorObj)
        Try
            ' Server, database and authentication type are checked in that order, and only the
            ' first missing one is reported. Provider, User and password may be empty.
            If Server = "" Then
                objError.Message = "Please enter server name"
            ElseIf Database = "" Then
                objError.Message = "Please enter database name"
            ElseIf Authentication = "" Then
                objError.Message = "Please enter Authentication type"
            End If
            ' This also stops the save when objError arrived with a message already set, matching
            ' SaveDBSettings.
            If objError.Message <> "" Then Exit Sub
            DatabaseConnection.SaveSqlDBSettings(Provider, Server, Database, Authentication, User, password)
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub

    Public Shared Sub GetFileUploadSettings(ByRef Settings As String(),
                           ByRef objError As Data.Common.ErrorObj)
        Try
            DatabaseConnection.GetFileUploadSettings(Settings)
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub

    ''' <summary>
    ''' Unlike SaveSqlDBSettings, nothing is checked here before the array goes to
    ''' DatabaseConnection. The same holds for saveParalellDBSettings and saveAPISettings.
    ''' </summary>
    Public Shared Sub saveFileUploadSettings(ByVal Settings As String(),
                           ByRef objError As Data.Common.ErrorObj)
        Try
            DatabaseConnection.saveFileUploadSettings(Settings)
        Catch ex As Exception
            objError.Message = ex.Message
        End Try
    End Sub
End Class
End Namespace
