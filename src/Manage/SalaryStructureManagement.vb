Imports System.Data
Imports System.Data.OleDb
Imports eBioServerLibrary.Data
Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Data.Master
Imports eBioServerLibrary.Utilities


Namespace Manage
''' <summary>
''' Shared data-access methods for salary structure rows: each opens its own DBConnect, builds a
''' positional OleDb command, and reports failures through an ErrorObj rather than throwing. The
''' connection is released in Finally.
''' </summary>
Public Class SalaryStructureManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Lists structures whose EffectiveDate falls in the given calendar year, joined to employee
    ''' and attendance location. EDate is a dd/mm/yyyy text copy of the date in both SQL dialects.
    ''' On error, objdataview is left as passed and objError carries the message.
    ''' </summary>
    Public Shared Function GetSalaryStructures(ByRef objdataview As DataView, LocationId As String, UserLocation As String, UserId As String, Year As String, ByRef objError As ErrorObj, Optional AscDesc As String = " asc")
        Dim objdbconnection As New DBConnect
        Try
            Dim objcommand As New OleDbCommand
            If objdbconnection.DBType.Contains("MYSQL") Then
                objcommand.CommandText = "SELECT SalaryStructures.*, DATE_FORMAT(SalaryStructures.EffectiveDate, ""%d/%m/%Y"") as EDate, e.EmployeeCode, e.EmployeeName, Locations.Code as AttendanceLocation  from SalaryStructures inner join Employees as e on SalaryStructures.EmployeeId=e.EmployeeId  " &
                    " inner join Locations on e.AttendanceLocationId=Locations.Id where (EffectiveDate between ? and ?)  "
            Else
                objcommand.CommandText = "SELECT SalaryStructures.*, CONVERT(varchar, SalaryStructures.EffectiveDate, 103) as EDate , e.EmployeeCode, e.EmployeeName, Locations.Code as AttendanceLocation  from SalaryStructures inner join Employees as e on SalaryStructures.EmployeeId=e.EmployeeId  " &
                    " inner join Locations on e.AttendanceLocationId=Locations.Id  " &
                   " where (EffectiveDate between ? and ?) "
            End If
            ' The placeholders are positional, so these two values must be added before any
            ' optional filter value. Year "2024" gives the range 2024-01-01 to 2024-12-31.
            objcommand.Parameters.AddWithValue("?", Year & "-01-01")
            objcommand.Parameters.AddWithValue("?", Year & "-12-31")

            ' A LocationId of "0" means no location filter. Any other value restricts the list to
            ' employees attending that location.
            If LocationId <> "0" Then
                objcommand.CommandText += " and e.AttendanceLocationId = ? "
                objcommand.Parameters.AddWithValue("?", LocationId)
            End If
            ' A non-empty UserLocation limits the list to locations mapped to UserId in
            ' UserLocations. Both filters can apply at once, giving their intersection.
            If UserLocation <> "" Then
                objcommand.CommandText += " and  e.AttendanceLocationId in (select LocationId from UserLocations where UserId= ? ) "
                objcommand.Parameters.AddWithValue("?", UserId)
            End If

            Dim objDataSet As New DataSet
            objdbconnection.MyFill(objcommand, objDataSet)
            objdataview = objDataSet.Tables(0).DefaultView
        Catch Ex As Exception
            objError.Message = Ex.Message
        Finally
            objdbconnection.UnloadDB()
        End Try
        Return ""
    End Function
    ''' <summary>
    ''' Finds the structure in force on SalaryStructureDate: the employee's row with the latest
    ''' EffectiveDate not after that date. The output table is replaced with a new one before the
    ''' fill, so old rows never carry over.
    ''' </summary>
    Public Shared Function GetSalaryStructureByEmployeeId(ByRef dtSalaryStructure As DataTable, SalaryStructureDate As String, EmployeeId As String, ByRef objError As ErrorObj)
        Dim objdbconnection As New DBConnect
        Try

            Dim objcommand As New OleDbCommand
            If objdbconnection.DBType.Contains("MYSQL") Then
                objcommand.CommandText = "SELECT  * from SalaryStructures  " &
               " where EffectiveDate <= ? and EmployeeId= ? order by EffectiveDate desc Limit 1"
            Else
                objcommand.CommandText = "SELECT top 1 * from SalaryStructures  " &
               " where EffectiveDate <= ? and EmployeeId= ? order by EffectiveDate desc"
            End If
            objcommand.Parameters.AddWithValue("?", SalaryStructureDate)
            objcommand.Parameters.AddWithValue("?", EmployeeId)
            dtSalaryStructure = New DataTable
            objdbconnection.MyTableFill(objcommand, dtSalaryStructure)
        Catch Ex As Exception
            objError.Message = Ex.Message
        Finally
            objdbconnection.UnloadDB()
        End Try
        Return ""
    End Function

    ''' <summary>
    ''' Fills the table the caller supplies rather than creating one, so the caller must pass an
    ''' existing DataTable.
    ''' </summary>
    Public Shared Sub GetSalaryStructureDetailsbyId(ByVal Id As String, ByRef dtSalaryStructure As DataTable, ByRef objErrorObj As ErrorObj)
        Dim objdbconnection As New DBConnect
        Try
            Dim objcommand As New OleDbCommand()
            objcommand.CommandText = "SELECT * from SalaryStructures " & _
                " where Id= ?"
            objcommand.Parameters.AddWithValue("?", Id)
            objdbconnection.MyTableFill(objcommand, dtSalaryStructure)
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            objdbconnection.UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Unlike the other methods here, a failure assigns a fresh ErrorObj to objError, so the caller
    ''' gets a new object holding the message.
    ''' </summary>
    Public Shared Sub DeleteSalaryStructure(SalaryStructureId As String, ByRef objError As ErrorObj)
        Dim objdbconnection As New DBConnect()
        Try
            Dim objcommand As New OleDbCommand
            objcommand.CommandText = "Delete from SalaryStructures where Id= ?"
            objcommand.Parameters.AddWithValue("?", SalaryStructureId)
            objdbconnection.MyExecuteNonQuery(objcommand)

        Catch ex As Exception
            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            objdbconnection.UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' An Id of "0" or empty means a new record. VB string comparison treats Nothing as "", so a
    ''' missing Id also takes the insert path.
    ''' </summary>
    Public Shared Sub AddUpdateSalaryStructure(ByRef objSalaryStructure As SalaryStructure, UserLocation As String, UserId As String, ByRef objErrorObj As ErrorObj)
        If objSalaryStructure.Id = "0" Or objSalaryStructure.Id = "" Then
            AddSalaryStructure(objSalaryStructure, UserLocation, UserId, objErrorObj)
            Exit Sub
        End If
        UpdateSalaryStructureById(objSalaryStructure, UserLocation, UserId, objErrorObj)
    End Sub
    ''' <summary>
    ''' Validation also resolves EmployeeCode into objSalaryStructure.EmployeeId, which the insert
    ''' uses. The row starts with GrossSalary and NetSalary at 0 until
    ''' UpdateSalaryStructureComponent recomputes them, and the new key is written back into
    ''' objSalaryStructure.Id.
    ''' </summary>
    Public Shared Sub AddSalaryStructure(ByRef objSalaryStructure As SalaryStructure, UserLocation As String, UserId As String, ByRef objErrorObj As ErrorObj)
        Dim objdbconnection As New DBConnect
        Try
            objErrorObj.Message = ValidateSalaryStructure(objSalaryStructure, UserLocation, UserId)
            If objErrorObj.Message <> "" Then
                objdbconnection.UnloadDB()
                Exit Sub
            End If
            Try
                Dim objcommand As New OleDbCommand
                If objdbconnection.DBType.Contains("MYSQL") Then
                    objcommand.CommandText = "INSERT INTO SalaryStructures (EmployeeId,EffectiveDate,Remarks,GrossSalary,NetSalary) VALUES(?, ?, ?, '0','0') "
                    objcommand.Parameters.AddWithValue("?", objSalaryStructure.EmployeeId)
                    objcommand.Parameters.AddWithValue("?", objSalaryStructure.EffectiveDate)
                    objcommand.Parameters.AddWithValue("?", objSalaryStructure.Remarks)
                    objdbconnection.MyExecuteNonQuery(objcommand)
                    ' Clearing the three insert parameters lets the same command run the id query,
                    ' which takes none. last_insert_id() reports the key generated on the
                    ' connection that ran the insert.
                    objcommand.Parameters.Clear()
                    objcommand.CommandText = "select last_insert_id() "
                    objSalaryStructure.Id = objdbconnection.MyExecuteScalar(objcommand)
                Else
                    ' OUTPUT INSERTED.Id makes the insert itself return the new key, so one scalar
                    ' call both inserts and yields Id.
                    objcommand.CommandText = "INSERT INTO SalaryStructures (EmployeeId,EffectiveDate,Remarks,GrossSalary,NetSalary)  output INSERTED.Id VALUES(?, ?, ?, '0','0') "
                    objcommand.Parameters.AddWithValue("?", objSalaryStructure.EmployeeId)
                    objcommand.Parameters.AddWithValue("?", objSalaryStructure.EffectiveDate)
                    objcommand.Parameters.AddWithValue("?", objSalaryStructure.Remarks)
                    objSalaryStructure.Id = objdbconnection.MyExecuteScalar(objcommand)
                End If

            Catch Ex As Exception
                objErrorObj.Message = Ex.Message
            End Try
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            objdbconnection.UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Validation resolves EmployeeCode into EmployeeId on the object before the update. Only
    ''' EffectiveDate and Remarks change; the component columns and the GrossSalary and NetSalary
    ''' totals stay as stored.
    ''' </summary>
    Public Shared Sub UpdateSalaryStructureById(ByVal objSalaryStructure As SalaryStructure, UserLocation As String, UserId As String, ByRef objErrorObj As ErrorObj)
        Dim objdbconnection As New DBConnect
        Try
            objErrorObj.Message = ValidateSalaryStructure(objSalaryStructure, UserLocation, UserId)
            If objErrorObj.Message <> "" Then
                objdbconnection.UnloadDB()
                Exit Sub
            End If
            Dim objcommand As New OleDbCommand
            Dim strSql As String

            ' Only a structure of the employee that validation checked is changed.
            strSql = "Update SalaryStructures set  EffectiveDate= ?,Remarks= ?" &
                " where (Id = ?) and EmployeeId=?"
            objcommand = New OleDbCommand(strSql)
            objcommand.Parameters.AddWithValue("?", objSalaryStructure.EffectiveDate)
            objcommand.Parameters.AddWithValue("?", objSalaryStructure.Remarks)
            objcommand.Parameters.AddWithValue("?", objSalaryStructure.Id)
            objcommand.Parameters.AddWithValue("?", objSalaryStructure.EmployeeId)
            objdbconnection.MyExecuteNonQuery(objcommand)
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            objdbconnection.UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Sets one pay component column of a structure to Value, then recomputes GrossSalary and
    ''' NetSalary for that row from every named component in PayComponents.
    ''' </summary>
    Public Shared Sub UpdateSalaryStructureComponent(Id As String, ComponentId As String, Value As String, ByRef objErrorObj As ErrorObj)
        Dim objdbconnection As New DBConnect

        Try
            Dim objcommand As New OleDbCommand
            Dim strSql As String

            Dim dtColumns As New DataTable
            ' The row is read first for its column set. ComponentId is accepted only if it matches
            ' a SalaryStructures column, and the statement is then built from the table's own
            ' column name rather than ComponentId.
            objcommand = New OleDbCommand("select * from SalaryStructures where Id= ?")
            objcommand.Parameters.AddWithValue("?", Id)
            objdbconnection.MyTableFill(objcommand, dtColumns)
            If Not dtColumns.Columns.Contains(ComponentId) Then
                objErrorObj.Message = "Invalid Component."
                ' Exit Sub inside Try still runs Finally, so the connection is released on this
                ' path too.
                Exit Sub
            End If
            Dim ColumnName As String = dtColumns.Columns(ComponentId).ColumnName

            strSql = "Update SalaryStructures set  [" & ColumnName & "]= ?" &
                " where Id = ? "
            ' MySQL quotes identifiers with backticks rather than square brackets.
            If objdbconnection.DBType.Contains("MYSQL") Then
                strSql = strSql.Replace("[", "`")
                strSql = strSql.Replace("]", "`")
            End If
            objcommand = New OleDbCommand(strSql)
            objcommand.Parameters.AddWithValue("?", Value)
            objcommand.Parameters.AddWithValue("?", Id)
            objdbconnection.MyExecuteNonQuery(objcommand)

            Dim dtComponents As New DataTable
            Dim dtSalaryStructure As New DataTable
            Dim dedTotal As Double = 0
            Dim addTotal As Double = 0
            strSql = "select * from SalaryStructures where Id= ?"
            objcommand = New OleDbCommand(strSql)
            objcommand.Parameters.AddWithValue("?", Id)
            ' The row is read again after the update so the totals include the new value.
            objdbconnection.MyTableFill(objcommand, dtSalaryStructure)

            strSql = "SELECT *  FROM PayComponents  where Name !='' "
            objcommand = New OleDbCommand(strSql)
            objdbconnection.MyTableFill(objcommand, dtComponents)

            For Each drComponent In dtComponents.Rows
                ' A null component column counts as 0. Each component's column is found by the
                ' component's Id, and Rows(0) assumes the structure row exists.
                Dim ComponentValue As String = IIf(IsDBNull(dtSalaryStructure.Rows(0)(drComponent("Id").ToString)), 0, dtSalaryStructure.Rows(0)(drComponent("Id").ToString))
                If ComponentValue <> "" Then
                    ' Only a Type of exactly "Addition" adds to gross; any other Type counts as a
                    ' deduction. For example, Basic 10000 and HRA 4000 as additions with PF 1200
                    ' otherwise give addTotal 14000 and dedTotal 1200.
                    If CStr(drComponent("Type")) = "Addition" Then
                        addTotal += CDbl(ComponentValue)
                    Else
                        dedTotal += CDbl(ComponentValue)
                    End If
                End If

            Next

            ' dedTotal is reused to hold net pay. With the figures above, 14000 - 1200 = 12800
            ' goes to NetSalary and 14000 to GrossSalary.
            dedTotal = addTotal - dedTotal

            strSql = "Update SalaryStructures set  GrossSalary='" & addTotal & "', NetSalary='" & dedTotal & "'" &
               " where Id = ? "
            objcommand = New OleDbCommand(strSql)
            objcommand.Parameters.AddWithValue("?", Id)
            objdbconnection.MyExecuteNonQuery(objcommand)
        Catch ex As Exception
            objErrorObj.Message = ex.Message
        Finally
            objdbconnection.UnloadDB()
        End Try
    End Sub
    ''' <summary>
    ''' Returns "" when the structure passes, or else the first failing message. The checks run in
    ''' order: date, Remarks length, special characters, employee code, location access. It
    ''' overwrites objSalaryStructure.EmployeeId with the Id found for EmployeeCode, which the
    ''' insert and update rely on.
    ''' </summary>
    Public Shared Function ValidateSalaryStructure(ByRef objSalaryStructure As SalaryStructure, UserLocation As String, UserId As String) As String
        Try
            ' Only convertibility matters: the parsed date is discarded and the original string is
            ' what gets saved.
            Dim dtEffectiveDate As Date = CDate(objSalaryStructure.EffectiveDate)
        Catch ex As Exception
            Return "Invalid Effective Date."
        End Try

        ' Remarks of exactly 500 characters pass, and Len of Nothing is 0.
        If Len(objSalaryStructure.Remarks) > 500 Then
            Return "Please enter Remarks with less than 500 characters."
        End If

        If CommonFunctions.CheckSpecialCharacters(objSalaryStructure.Remarks) Then
            Return "Special characters are not allowed. [  ] ' ! @ % #"
        End If

        Dim dt As New DataTable
        Dim objdbconnection As New DBConnect
        Dim objCMD As New OleDbCommand

        Try
            objCMD = New OleDbCommand("Select EmployeeId, AttendanceLocationId  From Employees Where EmployeeCode = ? ")
            objCMD.Parameters.AddWithValue("?", objSalaryStructure.EmployeeCode)
            objdbconnection.MyTableFill(objCMD, dt)
            ' If several employees share the code, the first returned row is used.
            If dt.Rows.Count <= 0 Then
                objdbconnection.UnloadDB()
                Return "Invalid EmployeeCode."
            End If
            objSalaryStructure.EmployeeId = dt.Rows(0)("EmployeeId")
            Dim EmplLocationId = dt.Rows(0)("AttendanceLocationId")
            ' Access is checked only when the caller has a location restriction. The employee's
            ' attendance location must be mapped to UserId, the same rule GetSalaryStructures
            ' applies when listing.
            If UserLocation <> "" Then
                Dim dtUserLocations As New DataTable
                objCMD = New OleDbCommand("Select 1 from UserLocations where LocationId= ? and UserId= ?")
                objCMD.Parameters.AddWithValue("?", EmplLocationId)
                objCMD.Parameters.AddWithValue("?", UserId)
                objdbconnection.MyTableFill(objCMD, dtUserLocations)
                If dtUserLocations.Rows.Count = 0 Then
                    objdbconnection.UnloadDB()
                    Return "No Access to Employee Code."
                End If
            End If
        Catch ex As Exception
            ' Database failures come back as the message text, so callers stop just as for a
            ' validation failure.
            Return ex.Message
        Finally
            objdbconnection.UnloadDB()
        End Try

        Return ""
    End Function
End Class
End Namespace
