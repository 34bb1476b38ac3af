Imports System.IO

Namespace Data
''' <summary>
''' The base of the Manage classes that share one connection: setupDB opens it from Settings.dat
''' through DBConnect, the My* methods run on it, and UnloadDB closes it. The settings members read
''' and write Settings.dat and the other settings files beside it.
''' </summary>
Public Class DatabaseConnection

    ''' <summary>
    ''' The database code that a licence must carry: 789 SQL Server, 123 Oracle.
    ''' </summary>
    Public Shared DBTypeCode As String = "789"
    Public Shared strActivationCodeFromFile As String = ""
    Public Shared LicenseKey As String = ""

    Protected Shared objConnection As DBConnect

    ''' <summary>
    ''' Device logs with the employee and the work-code name. The monthly tables share the columns
    ''' of DeviceLogs, so callers replace "DeviceLogs" with a monthly table name.
    ''' </summary>
    Public Shared ReadOnly vw_DevicelogsWorkcodeWise As String =
        "select d.DeviceLogId, d.DeviceId, d.EmployeeCode as UserId, d.LogDate, d.Direction, d.WorkCode, w.WorkCodeName, " &
        "e.EmployeeId, e.EmployeeName, e.EmployeeCode, e.StringCode, e.NumericCode, e.Location " &
        "from DeviceLogs d inner join Employees e on e.EmployeeCode = d.EmployeeCode " &
        "left join WorkCodes w on w.WorkCode = cast(d.WorkCode as char)"

    Public Shared ReadOnly vw_CompanyDepartmentShifts As String =
        "select c.*, s.Code as ShiftCode, s.Name as ShiftName from CompanyDepartmentShifts c " &
        "left join ShiftTypes s on s.Id = c.ShiftId"

    ''' <summary>
    ''' Leaves with their type and employee. IsApproved is -1 (True) for an approved leave.
    ''' </summary>
    Public Shared ReadOnly vw_LeaveEntries As String =
        "select l.*, t.Code as LeaveTypeCode, t.Name as LeaveTypeName, e.EmployeeName, e.EmployeeCode, " &
        "case when l.Status = 'Approved' then -1 else 0 end as IsApproved from Leaves l " &
        "inner join LeaveTypes t on t.Id = l.LeaveTypeId " &
        "inner join Employees e on e.EmployeeId = l.EmployeeId"

    Public Shared ReadOnly vw_LoanRepayment As String =
        "select r.*, l.EmployeeId, e.EmployeeName, e.EmployeeCode from LoanRepayments r " &
        "left join Loans l on l.LoanId = r.LoanId " &
        "left join Employees e on e.EmployeeId = l.EmployeeId"

    Public Shared Sub setupDB()
        objConnection = New DBConnect
    End Sub

    ''' <summary>
    ''' Closes the connection. With ReleaseConnection the DBConnect is dropped as well.
    ''' </summary>
    Public Shared Sub UnloadDB(Optional ByVal ReleaseConnection As Boolean = True)
        If objConnection Is Nothing Then Exit Sub
        objConnection.UnloadDB()
        If ReleaseConnection Then objConnection = Nothing
    End Sub

    Public Shared Function MyExecuteReader(ByVal objOleDbCommand As OleDb.OleDbCommand) As IDataReader
        objOleDbCommand.CommandText = objConnection.ReplaceHashAfterWhere(objOleDbCommand.CommandText)
        If objConnection.DBType = "MYSQL" Then
            Dim objMySqlCommand As New Odbc.OdbcCommand(objOleDbCommand.CommandText, objConnection.objODBCConnection)
            objConnection.CopyParameters(objOleDbCommand, objMySqlCommand)
            Return objMySqlCommand.ExecuteReader()
        End If
        objOleDbCommand.Connection = objConnection.objOLEConnection
        Return objOleDbCommand.ExecuteReader()
    End Function

    Public Shared Sub MyExecuteNonQuery(ByVal objOleDbCommand As OleDb.OleDbCommand)
        objOleDbCommand.CommandText = objConnection.ReplaceHashAfterWhere(objOleDbCommand.CommandText)
        objConnection.MyExecuteNonQuery(objOleDbCommand)
    End Sub

    Public Shared Sub MyFill(ByVal objOleDbCommand As OleDb.OleDbCommand, ByRef DSSet As DataSet)
        objOleDbCommand.CommandText = objConnection.ReplaceHashAfterWhere(objOleDbCommand.CommandText)
        objConnection.MyFill(objOleDbCommand, DSSet)
    End Sub

    Public Shared Sub MyTableFill(ByVal objOleDbCommand As OleDb.OleDbCommand, ByRef objDataTable As DataTable)
        objOleDbCommand.CommandText = objConnection.ReplaceHashAfterWhere(objOleDbCommand.CommandText)
        objConnection.MyTableFill(objOleDbCommand, objDataTable)
    End Sub

#Region "Settings"

    Private Shared Function SettingsFile(ByVal Name As String) As String
        Return AppDomain.CurrentDomain.BaseDirectory() + "\" + Name
    End Function

    Private Shared Function ReadLines(ByVal Name As String) As String()
        If Not File.Exists(SettingsFile(Name)) Then Return New String() {}
        Return File.ReadAllLines(SettingsFile(Name))
    End Function

    ''' <summary>
    ''' Reads Settings.dat in the line order DBConnect reads: driver, server, database, port (or
    ''' "Windows Authentication"), user, encrypted password.
    ''' </summary>
    Public Shared Sub GetDBSettings(ByRef Provider As String, ByRef Server As String, ByRef DataSource As String,
                                    ByRef Authentication As String, ByRef IsPasswordProtected As Boolean,
                                    ByRef User As String, ByRef password As String, ByRef Port As String, ByRef Service As String)
        Dim Lines() As String = ReadLines("Settings.dat")
        ReDim Preserve Lines(5)
        Provider = Lines(0) & ""
        Server = Lines(1) & ""
        DataSource = Lines(2) & ""
        Authentication = Lines(3) & ""
        Port = Lines(3) & ""
        User = Lines(4) & ""
        password = If(Lines(5) = "", "", Utilities.Encryption64.Decrypt(Lines(5), "<encryption-key>"))
        IsPasswordProtected = password <> ""
        Service = ""
    End Sub

    Public Shared Sub SaveSqlDBSettings(ByVal Provider As String, ByVal Server As String, ByVal Database As String,
                                        ByVal Authentication As String, ByVal User As String, ByVal password As String)
        File.WriteAllLines(SettingsFile("Settings.dat"), New String() {Provider, Server, Database, Authentication, User,
                           Utilities.Encryption64.Encrypt(password & "", "<encryption-key>")})
    End Sub

    ''' <summary>
    ''' A file database: only the driver, the data source and its password are written.
    ''' </summary>
    Public Shared Sub SaveDBSettings(ByVal Provider As String, ByVal DataSource As String,
                                     ByVal IsPasswordProtected As String, ByVal password As String)
        SaveSqlDBSettings(Provider, "", DataSource, "", "", If(CBool(IsPasswordProtected), password, ""))
    End Sub

    Public Shared Sub GetParalellDBSettings(ByRef Settings As String())
        Settings = ReadLines("ParallelDBSettings.dat")
    End Sub

    Public Shared Sub saveParalellDBSettings(ByVal Settings As String())
        File.WriteAllLines(SettingsFile("ParallelDBSettings.dat"), Settings)
    End Sub

    Public Shared Sub GetAPISettings(ByRef UserName As String)
        Dim Lines() As String = ReadLines("APISettings.dat")
        UserName = If(Lines.Length > 0, Lines(0), "")
    End Sub

    Public Shared Sub saveAPISettings(ByVal User As String, ByVal password As String)
        File.WriteAllLines(SettingsFile("APISettings.dat"), New String() {User, Utilities.Encryption64.Encrypt(password & "", "<encryption-key>")})
    End Sub

    Public Shared Sub GetFileUploadSettings(ByRef Settings As String())
        Settings = ReadLines("FileUploadSettings.dat")
    End Sub

    Public Shared Sub saveFileUploadSettings(ByVal Settings As String())
        File.WriteAllLines(SettingsFile("FileUploadSettings.dat"), Settings)
    End Sub

#End Region

End Class
End Namespace
