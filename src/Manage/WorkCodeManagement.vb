Imports eBioServerLibrary.Data.Master
Imports eBioServerLibrary.Data.Common
Imports System.Data.OleDb
Imports System.Collections

Namespace Manage
Public Class WorkCodeManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Validation opens and closes its own connection before the insert connects, so a blank or
    ''' already used code returns its message here and nothing is written.
    ''' </summary>
    Public Shared Sub AddWorkCode(ByRef objWorkCode As WorkCode, ByRef objError As ErrorObj)
        objError.Message = ValidateWorkCode(objWorkCode)

        If objError.Message <> "" Then
            Exit Sub
        End If

        Try
            setupDB()
            Dim command As New OleDbCommand("Insert into WorkCodes(WorkCode,WorkCodeName,Description) values(?,?,?)")
            command.Parameters.AddWithValue("@WorkCode", Trim(objWorkCode.WorkCode))
            command.Parameters.AddWithValue("@WorkCodeName", Trim(objWorkCode.WorkCodeName))
            command.Parameters.AddWithValue("@Description", Trim(objWorkCode.Description))
            MyExecuteNonQuery(command)
            ' The trimmed code is written back through the ByRef argument, so the caller holds the
            ' key exactly as it was stored.
            objWorkCode.WorkCode = Trim(objWorkCode.WorkCode)

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub

    Public Shared Sub UpdateWorkCode(ByRef objWorkCode As WorkCode, ByRef objError As ErrorObj)
        ' Only emptiness is checked here, not duplicates; a message already present in objError
        ' when the call is made also stops the update.
        If Trim(objWorkCode.WorkCode) = "" Then
            objError.Message = "Please enter WorkCode."
        End If
        If objError.Message <> "" Then
            Exit Sub
        End If

        Try
            setupDB()
            ' OleDb binds the question marks by the order parameters are added, not by name, so
            ' the four AddWithValue calls must stay in this order.
            Dim command As New OleDbCommand("Update WorkCodes set WorkCode=?,WorkCodeName=?,Description=? where WorkCode=?")
            command.Parameters.AddWithValue("@NewWorkCode", Trim(objWorkCode.WorkCode))
            command.Parameters.AddWithValue("@WorkCodeName", Trim(objWorkCode.WorkCodeName))
            command.Parameters.AddWithValue("@Description", Trim(objWorkCode.Description))
            command.Parameters.AddWithValue("@WorkCode", Trim(objWorkCode.WorkCode))
            MyExecuteNonQuery(command)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    ''' <summary>
    ''' Deleting a code that does not exist runs without error and leaves objError untouched.
    ''' </summary>
    Public Shared Sub DeleteWorkCode(ByRef WorkCode As String, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim command As New OleDbCommand("Delete From WorkCodes  where WorkCode= ?")
            command.Parameters.AddWithValue("@WorkCode", Trim(WorkCode))
            MyExecuteNonQuery(command)
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub


    Public Shared Sub GetWorkCodeList(ByRef ObjDataview As DataView, ByRef objError As ErrorObj)
        Try
            setupDB()

            Dim dsWorkCode As DataSet
            Dim cmd As New OleDbCommand
            cmd.CommandText = "select * from WorkCodes order by WorkCode"
            dsWorkCode = New DataSet
            MyFill(cmd, dsWorkCode)
            ' The view is the first table's unfiltered DefaultView; if the fill fails, ObjDataview
            ' keeps whatever the caller passed in.
            ObjDataview = dsWorkCode.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    Public Shared Sub GetWorkCodeDetailsByWorkCode(ByRef ObjWorkCode As WorkCode, ByRef objError As ErrorObj)
        Try
            setupDB()

            Dim drWorkCode As IDataReader
            Dim cmd As New OleDbCommand
            cmd.CommandText = "select * from WorkCodes where WorkCode= ?"
            cmd.Parameters.AddWithValue("@WorkCode", Trim(ObjWorkCode.WorkCode))
            drWorkCode = MyExecuteReader(cmd)
            ' When no row matches, ObjWorkCode is left as it was and no error is set, so the
            ' caller cannot tell a miss from a hit by objError alone.
            If drWorkCode.Read() Then
                ObjWorkCode.WorkCode = drWorkCode.Item("WorkCode")
                ObjWorkCode.WorkCodeName = drWorkCode.Item("WorkCodeName")
                ObjWorkCode.Description = drWorkCode.Item("Description")
            End If
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub

    'get the workcode list - workcode and workcodename
    Public Shared Sub GetWorkCodeNamesList(ByRef objWorkCodeList As ArrayList, ByRef objError As ErrorObj)
        ' Entries are appended to the caller's list without clearing it, so the list must already
        ' exist and repeated calls accumulate duplicates.
        Try
            setupDB()

            Dim drWorkCode As IDataReader
            Dim cmd As New OleDbCommand
            cmd.CommandText = "select * from WorkCodes order by WorkCode"
            drWorkCode = MyExecuteReader(cmd)
            While drWorkCode.Read()
                Dim objRecordList As New RecordList
                objRecordList.Id = drWorkCode.Item("WorkCode")
                objRecordList.Name = drWorkCode.Item("WorkCodeName")
                objWorkCodeList.Add(objRecordList)
                objRecordList = Nothing
            End While
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try
    End Sub
    ''' <summary>
    ''' Returns an empty string when the code is non-blank and unused, otherwise the message to
    ''' show; a database error's text is returned the same way, so AddWorkCode treats it as a failed
    ''' validation.
    ''' </summary>
    Public Shared Function ValidateWorkCode(ByVal objWorkCode As WorkCode) As String
        If Trim(objWorkCode.WorkCode) = "" Then
            Return "Please enter WorkCode."
        End If

        Try
            setupDB()
            Dim command As New OleDbCommand("Select WorkCode From WorkCodes Where WorkCode=  ?")
            command.Parameters.AddWithValue("@WorkCode", Trim(objWorkCode.WorkCode))
            Dim dr As IDataReader
            dr = MyExecuteReader(command)
            If dr.Read() Then
                Return "WorkCode  already exists."
            End If
        Catch ex As Exception
            Return ex.Message
        Finally
            UnloadDB(False)
        End Try
        Return ""

    End Function
    ''' <summary>
    ''' Loads log rows matching FilterExperession from the query text in vw_DevicelogsWorkcodeWise,
    ''' then from one month table per month between the two dates, merging them into the first table
    ''' of SourceDataSet keyed on UserId and LogDate. AscDesc needs its leading space because it is
    ''' concatenated straight after the column names, and it applies to StringCode and NumericCode
    ''' only; LogDate always sorts descending.
    ''' </summary>
    Public Shared Sub GetLogsforWorkCodeAttCalculation(ByRef SourceDataSet As DataSet, ByVal FilterExperession As String, ByRef objError As ErrorObj, ByVal strFromDate As String, ByVal strToDate As String, Optional ByVal AscDesc As String = " asc")
        Try
            setupDB()
            Dim cmd As New OleDbCommand
            ' The unsuffixed query runs first, so its rows win over any later month row that has
            ' the same UserId and LogDate.
            cmd.CommandText = "select * from  ( " & vw_DevicelogsWorkcodeWise & " )  a  where " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & ",LogDate Desc"
            MyFill(cmd, SourceDataSet)
            'Primary key changed to userid and logdate
            SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}
            ' The string converts implicitly to a Date, so a from-date that cannot be parsed
            ' throws and is reported through objError.
            Dim CurrentDate As Date = strFromDate
            ' Only year and month are compared, so the day is ignored: a range from mid November
            ' to early January makes three passes, for November, December and January.
            While CDate(CDate(CurrentDate.Year & "-" & CurrentDate.Month).ToString("yyyy-MM")) <= CDate(CDate(CDate(strToDate).Year & "-" & CDate(strToDate).Month).ToString("yyyy-MM"))
                Dim SourceTableName As String
                Dim DeviceLogs As DataTable
                Dim i As Integer
                Dim Tablemonth As Integer
                Dim tableyear As Integer
                Dim tableSurfix As String

                DeviceLogs = New DataTable
                Tablemonth = CurrentDate.Month

                tableyear = CurrentDate.Year
                ' Month 7 of year YYYY gives DeviceLogs_7_YYYY; the month is not zero padded.
                tableSurfix = Tablemonth & "_" & tableyear
                tableSurfix = "DeviceLogs_" & tableSurfix
                ' Every occurrence of the text DeviceLogs in the query text is replaced with the
                ' month's table name.
                SourceTableName = vw_DevicelogsWorkcodeWise.Replace("DeviceLogs", tableSurfix)
                cmd.CommandText = "select * from  ( " & SourceTableName & " )  a  where " & FilterExperession & " order by StringCode" & AscDesc & " ,NumericCode " & AscDesc & ",LogDate Desc"

                ' When nothing has been loaded yet, the month's rows go straight into the dataset
                ' and the key is set again; any error for that month is swallowed, so a month
                ' whose query fails is simply skipped.
                If SourceDataSet.Tables(0).Rows.Count <= 0 Then
                    Try
                        MyFill(cmd, SourceDataSet)
                        'Primary key changed to userid and logdate
                        SourceDataSet.Tables(0).PrimaryKey = New DataColumn() {SourceDataSet.Tables(0).Columns("UserId"), SourceDataSet.Tables(0).Columns("LogDate")}
                    Catch ex As Exception

                    End Try

                Else
                    Try
                        ' The month is read into a separate table so that each row can be checked
                        ' against the key before it is copied.
                        MyTableFill(cmd, DeviceLogs)
                        Dim dv As DataView
                        dv = DeviceLogs.DefaultView
                        Dim drDuplicate As DataRow
                        For i = 0 To dv.Count - 1
                            ' A row is imported only when its UserId and LogDate are not already
                            ' present, so for any pair the first source read keeps its row.
                            drDuplicate = GetDuplicateLogDetail(dv.Item(i).Item("LogDate"), SourceDataSet.Tables(0), dv.Item(i).Item("UserId"))
                            If drDuplicate Is Nothing Then
                                SourceDataSet.Tables(0).ImportRow(dv.Item(i).Row)
                            End If
                        Next
                    Catch ex As Exception

                    End Try


                End If

                ' AddMonths clamps the day, for example the 31st becomes the 30th, which is
                ' harmless because the loop test ignores the day.
                CurrentDate = CurrentDate.AddMonths(1)
            End While

            Dim dv1 As DataView = SourceDataSet.Tables(0).DefaultView
            ' Imported rows are appended at the end of the table, so only this sorted DefaultView,
            ' not the table's row order, reflects the requested ordering.
            dv1.Sort = "StringCode " & AscDesc & " ,NumericCode " & AscDesc & ",LogDate Desc"

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub


    Public Shared Function GetDuplicateLogDetail(ByVal LogDate As String, ByVal dt_Logs As DataTable, ByVal UserId As String) As DataRow
        ' Rows.Find needs the table's primary key to be set and takes the values in key order,
        ' UserId then LogDate, regardless of this method's parameter order; it returns Nothing
        ' when no row matches.
        Return dt_Logs.Rows.Find(New Object() {UserId, LogDate})
    End Function


    ''' <summary>
    ''' Collects the distinct work codes used by logs matching the filter, first from the base query
    ''' and then from each month table in the date range, adding them to the caller's list without
    ''' clearing it.
    ''' </summary>
    Public Shared Sub GetDistinctWorkCodeFromDevicelogs(ByRef WorkCodeList As ArrayList, ByVal FilterExperession As String, ByRef objError As ErrorObj, ByVal strFromDate As String, ByVal strToDate As String)
        Try
            setupDB()
            Dim drWorkCode As IDataReader
            Dim cmd As New OleDbCommand
            cmd.CommandText = "select distinct WorkCode from  ( " & vw_DevicelogsWorkcodeWise & " )  a  where " & FilterExperession
            drWorkCode = MyExecuteReader(cmd)
            ' NULL and 0 are folded into a single 0 entry; this flag makes sure that 0 is added at
            ' most once for each query.
            Dim IsZeroPending As Boolean = True
            While drWorkCode.Read()

                If (IsDBNull(drWorkCode.Item("WorkCode")) And IsZeroPending = True) Then
                    WorkCodeList.Add(0)
                    IsZeroPending = False
                Else
                    If IsDBNull(drWorkCode.Item("WorkCode")) OrElse CInt(drWorkCode.Item("WorkCode")) = 0 Then
                        If IsZeroPending = True Then
                            WorkCodeList.Add(0)
                            IsZeroPending = False
                        End If
                    Else
                        ' Within one distinct query a non-zero code appears only once, so no
                        ' Contains check is needed in this first pass.
                        WorkCodeList.Add(drWorkCode.Item("WorkCode"))
                    End If

                End If

            End While

            Dim CurrentDate As Date = strFromDate
            While CDate(CDate(CurrentDate.Year & "-" & CurrentDate.Month).ToString("yyyy-MM")) <= CDate(CDate(CDate(strToDate).Year & "-" & CDate(strToDate).Month).ToString("yyyy-MM"))
                Dim SourceTableName As String
                Dim Tablemonth As Integer
                Dim tableyear As Integer
                Dim tableSurfix As String

                Dim DeviceLogs As DataTable
                DeviceLogs = New DataTable
                Tablemonth = CurrentDate.Month

                tableyear = CurrentDate.Year
                tableSurfix = Tablemonth & "_" & tableyear
                tableSurfix = "DeviceLogs_" & tableSurfix
                SourceTableName = vw_DevicelogsWorkcodeWise.Replace("DeviceLogs", tableSurfix)


                cmd.CommandText = "select distinct WorkCode from  ( " & SourceTableName & " )  a  where " & FilterExperession
                Try
                    ' The reader is re-used for each month, and a failed month query is swallowed
                    ' so the loop moves on to the next month.
                    drWorkCode = MyExecuteReader(cmd)

                    ' The flag is reset for each month, so across months duplicates are prevented
                    ' by the Contains checks rather than by the flag.
                    IsZeroPending = True
                    While drWorkCode.Read()


                        If (IsDBNull(drWorkCode.Item("WorkCode")) And IsZeroPending = True) Then
                            If (Not WorkCodeList.Contains(0)) Then
                                WorkCodeList.Add(0)
                            End If

                            IsZeroPending = False
                        Else
                            If IsDBNull(drWorkCode.Item("WorkCode")) OrElse CInt(drWorkCode.Item("WorkCode")) = 0 Then
                                If IsZeroPending = True Then
                                    ' For a zero code, the Contains check compares the value as
                                    ' read, which may differ in type from a stored 0, so the zero
                                    ' entry is only guaranteed not to repeat within the month.
                                    If (Not WorkCodeList.Contains(drWorkCode.Item("WorkCode"))) Then
                                        WorkCodeList.Add(0)
                                    End If

                                    IsZeroPending = False
                                End If
                            Else
                                ' Non-zero codes are compared by their raw column values, and a
                                ' code is added only the first time any month returns it.
                                If (Not WorkCodeList.Contains(drWorkCode.Item("WorkCode"))) Then
                                    WorkCodeList.Add(drWorkCode.Item("WorkCode"))
                                End If

                            End If

                        End If

                    End While

                Catch ex As Exception

                End Try

                CurrentDate = CurrentDate.AddMonths(1)
            End While

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB(False)
        End Try

    End Sub


End Class
End Namespace
