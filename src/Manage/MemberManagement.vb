' Adds, updates, looks up and deletes member records in a Members table through positional OleDb
' commands, switching SQL text when DBType contains "MYSQL". AddUpdateMember normalizes the expiry
' dates and role, then routes to AddMember or UpdateMemberById. Both of those call ValidateMember
' first, which also rewrites Location into a comma-wrapped list and sets AttendanceLocation. When
' a member is added, or fields that matter to devices change, UpdateMemberAccess queues Delete and
' Add rows in DeviceMembers. Each method opens its own DBConnect, releases it with UnloadDB in
' Finally, and reports failures through an ErrorObj Message instead of throwing.
Imports System.Web
Imports System.Data.SqlTypes
Imports System.Data.OleDb
Imports eBioServerLibrary.Data
Imports eBioServerLibrary.Utilities
Imports System.Globalization
Namespace Manage
    Public Class MemberManagement : Inherits DatabaseConnection
        Public Shared Sub AddUpdateMember(ByRef objMember As Data.Master.Member, ByRef objErrorObj As Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
            Try
                ' The expiry value goes through VB's implicit Date conversion and is written back
                ' as yyyy-MM-dd text, so "2024-03-05 14:30" becomes "2024-03-05". Any value that
                ' cannot convert falls back to the open lower bound 2000-01-01.
                Dim d As Date = objMember.ExpiryFrom
                objMember.ExpiryFrom = d.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                objMember.ExpiryFrom = "2000-01-01"
            End Try
            Try
                Dim d As Date = objMember.ExpiryTo
                objMember.ExpiryTo = d.ToString("yyyy-MM-dd", System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                ' An unconvertible end date falls back to 3000-01-01, which UpdateMemberById also
                ' uses for a NULL stored ExpiryTo, so the two defaults compare equal.
                objMember.ExpiryTo = "3000-01-01"
            End Try
            ' Any role other than the two accepted strings, including empty, is coerced to "Normal
            ' User" rather than rejected.
            If objMember.Role <> "Normal User" And objMember.Role <> "Admin User" Then
                objMember.Role = "Normal User"
            End If
            Dim SendAddCommand As Boolean = False
            ' A MemberId of "0" or empty marks a new member; any other value is treated as an
            ' existing row id.
            If objMember.MemberId = "0" Or objMember.MemberId = "" Then
                AddMember(objMember, objErrorObj, ForValidation)
                ' Device access is queued for a new member only if the insert left no error
                ' message.
                If objErrorObj.Message = "" Then
                    SendAddCommand = True
                End If
            Else
                ' SendAddCommand is passed ByRef and is set to True only when the stored row
                ' differs in a field that devices depend on.
                UpdateMemberById(objMember, SendAddCommand, objErrorObj, ForValidation)
            End If
            If objErrorObj.Message = "" Then
                ' With ForValidation, AddMember and UpdateMemberById return right after
                ' validation, so no device rows are queued.
                If SendAddCommand And ForValidation = False Then
                    UpdateMemberAccess(objMember, objErrorObj)
                End If
            End If
        End Sub
        Public Shared Sub AddMember(ByRef objMember As Data.Master.Member, ByRef objErrorObj As Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
            Dim dBConnect As New DBConnect
            Try
                ' ValidateMember runs before the ForValidation exit and mutates the member
                ' (wrapped Location, AttendanceLocation), even when only validation is requested.
                objErrorObj.Message = ValidateMember(objMember)
                If objErrorObj.Message <> "" Then Exit Sub
                If ForValidation Then Exit Sub
                ' MemberCode is split into StringCode and NumericCode through ByRef arguments;
                ' both are stored and later serve as the sort keys in
                ' GetMemberDetailsWithFilterExperession.
                CommonFunctions.BreakStringIntoStringandNumber(objMember.MemberCode, objMember.StringCode, objMember.NumericCode)
                Try
                    Dim myCommand As New OleDbCommand
                    ' OleDb binds "?" placeholders by position, so these twelve AddParam calls
                    ' must stay in the same order as the column list in the insert text below.
                    AddParam(myCommand, Trim(objMember.MemberName))
                    AddParam(myCommand, Trim(objMember.MemberCode))
                    AddParam(myCommand, Trim(objMember.Location))
                    AddParam(myCommand, Trim(objMember.Role))
                    AddParam(myCommand, objMember.VerificationType)
                    AddParam(myCommand, objMember.StringCode)
                    AddParam(myCommand, objMember.NumericCode)
                    AddParam(myCommand, objMember.MemberRFIDNumber)
                    AddParam(myCommand, objMember.ExpiryFrom)
                    AddParam(myCommand, objMember.ExpiryTo)
                    AddParam(myCommand, objMember.GroupId)
                    AddParam(myCommand, objMember.AttendanceLocation)
                    ' The MySQL branch needs two statements on the same connection: the insert,
                    ' then last_insert_id() to read the generated id.
                    If dBConnect.DBType.Contains("MYSQL") Then
                        myCommand.CommandText = "Insert into Members(MemberName,MemberCode,Location,Role,VerificationType,StringCode,NumericCode,MemberRFIDNumber, ExpiryFrom,ExpiryTo, GroupId, AttendanceLocation,WorkStatus) " & _
                            "  values(?,?,?,?,?,?,?,?,?,?,?,?,'w' ) "
                        dBConnect.MyExecuteNonQuery(myCommand)
                        ' The parameters are cleared because the follow-up select has no
                        ' placeholders.
                        myCommand.Parameters.Clear()
                        myCommand.CommandText = "select last_insert_id() "
                        objMember.MemberId = dBConnect.MyExecuteScalar(myCommand)
                    Else
                        ' In the other dialect, OUTPUT INSERTED.MemberId makes the insert itself
                        ' return the new id, so a single ExecuteScalar both inserts and reads it.
                        myCommand.CommandText = "Insert into Members(MemberName,MemberCode,Location,Role,VerificationType,StringCode,NumericCode,MemberRFIDNumber, ExpiryFrom,ExpiryTo, GroupId, AttendanceLocation,WorkStatus) " & _
                            " output INSERTED.MemberId values(?,?,?,?,?,?,?,?,?,?,?,?,'w' ) "
                        objMember.MemberId = dBConnect.MyExecuteScalar(myCommand)
                    End If

                    ' The device password is written in a separate update only when non-empty,
                    ' keyed by the MemberId obtained just above.
                    If objMember.MemberDevicePassword <> "" Then
                        myCommand = New OleDbCommand
                        myCommand.CommandText = "Update Members set MemberDevicePassword=? where MemberId=?"
                        AddParam(myCommand, objMember.MemberDevicePassword)
                        AddParam(myCommand, objMember.MemberId)
                        dBConnect.MyExecuteNonQuery(myCommand)
                    End If
                Catch ex As Exception
                    ' The inner Catch covers the database statements; the outer one covers
                    ' validation and the code split. Both report through the same Message.
                    objErrorObj.Message = ex.Message
                End Try
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                dBConnect.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' AccessDetasilsChanged is ByRef and is only ever set to True here, never reset, so the
        ''' caller's initial False must be passed in.
        ''' </summary>
        Public Shared Sub UpdateMemberById(ByVal objMember As Data.Master.Member, ByRef AccessDetasilsChanged As Boolean, ByRef objErrorObj As Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
            Dim dBConnect As New DBConnect
            Try
                objErrorObj.Message = ValidateMember(objMember)
                If objErrorObj.Message <> "" Then Exit Sub
                If ForValidation Then Exit Sub
                CommonFunctions.BreakStringIntoStringandNumber(objMember.MemberCode, objMember.StringCode, objMember.NumericCode)
                ' The current row is read first so it can be compared with the incoming values. If
                ' no row matches MemberId, Rows(0) throws and the Catch reports that message.
                Dim DataTable = New DataTable
                Dim myCommand As New OleDbCommand("select MemberName,MemberCode,Location,VerificationType,Role,MemberRFIDNumber,MemberDevicePassword, ExpiryFrom, ExpiryTo, GroupId from Members where MemberId=? ")
                AddParam(myCommand, objMember.MemberId)
                dBConnect.MyTableFill(myCommand, DataTable)
                ' DBNull columns are replaced with the same defaults used elsewhere (empty text,
                ' 2000-01-01, 3000-01-01, GroupId "1"), so a NULL stored value compares equal to
                ' an incoming default.
                Dim MemberName As String = IIf(IsDBNull(DataTable.Rows(0)("MemberName")), "", DataTable.Rows(0)("MemberName"))
                Dim MemberCode As String = IIf(IsDBNull(DataTable.Rows(0)("MemberCode")), "", DataTable.Rows(0)("MemberCode"))
                Dim Location As String = IIf(IsDBNull(DataTable.Rows(0)("Location")), "", DataTable.Rows(0)("Location"))
                Dim VerificationType As String = IIf(IsDBNull(DataTable.Rows(0)("VerificationType")), "", DataTable.Rows(0)("VerificationType"))
                Dim Role As String = IIf(IsDBNull(DataTable.Rows(0)("Role")), "", DataTable.Rows(0)("Role"))
                Dim MemberRFIDNumber As String = IIf(IsDBNull(DataTable.Rows(0)("MemberRFIDNumber")), "", DataTable.Rows(0)("MemberRFIDNumber"))
                Dim MemberDevicePassword As String = IIf(IsDBNull(DataTable.Rows(0)("MemberDevicePassword")), "", DataTable.Rows(0)("MemberDevicePassword"))
                Dim ExpiryFrom As String = IIf(IsDBNull(DataTable.Rows(0)("ExpiryFrom")), "2000-01-01", DataTable.Rows(0)("ExpiryFrom"))
                Dim ExpiryTo As String = IIf(IsDBNull(DataTable.Rows(0)("ExpiryTo")), "3000-01-01", DataTable.Rows(0)("ExpiryTo"))
                Dim GroupId As String = IIf(IsDBNull(DataTable.Rows(0)("GroupId")), "1", DataTable.Rows(0)("GroupId"))

                ' The Location comparison works because ValidateMember has already wrapped
                ' objMember.Location in commas, matching the stored form. AttendanceLocation is
                ' not compared.
                If MemberName <> objMember.MemberName Or _
                        MemberCode <> objMember.MemberCode Or _
                        Location <> objMember.Location Or _
                        VerificationType <> objMember.VerificationType Or _
                        Role <> objMember.Role Or _
                        MemberRFIDNumber <> objMember.MemberRFIDNumber Or _
                        objMember.ExpiryFrom <> ExpiryFrom Or _
                        objMember.ExpiryTo <> ExpiryTo Or _
                        objMember.GroupId <> GroupId Then
                    AccessDetasilsChanged = True
                End If

                ' An empty incoming password means "keep the stored one", so only a non-empty,
                ' different password counts as a change.
                If objMember.MemberDevicePassword <> "" And MemberDevicePassword <> objMember.MemberDevicePassword Then
                    AccessDetasilsChanged = True
                End If


                ' The update is built incrementally. Each optional clause appends its placeholder
                ' and its parameter together so positions stay aligned, and MemberId is added last
                ' to match the trailing where clause.
                myCommand = New OleDbCommand()
                Dim Query = "Update Members set   " & _
                       " MemberName=?,MemberCode=?,StringCode=?,NumericCode=?,AttendanceLocation=?,Location=?,Role=?,VerificationType=?," & _
                       "ExpiryFrom=?, ExpiryTo=?, GroupId = ? "
                AddParam(myCommand, Trim(objMember.MemberName))
                AddParam(myCommand, Trim(objMember.MemberCode))
                AddParam(myCommand, objMember.StringCode)
                AddParam(myCommand, objMember.NumericCode)
                AddParam(myCommand, objMember.AttendanceLocation)
                AddParam(myCommand, Trim(objMember.Location))
                AddParam(myCommand, objMember.Role)
                AddParam(myCommand, objMember.VerificationType)
                AddParam(myCommand, objMember.ExpiryFrom)
                AddParam(myCommand, objMember.ExpiryTo)
                AddParam(myCommand, objMember.GroupId)

                ' An empty RFID number leaves the stored value untouched instead of clearing it.
                If Not String.IsNullOrEmpty(objMember.MemberRFIDNumber) Then
                    Query &= ",MemberRFIDNumber=? "
                    AddParam(myCommand, objMember.MemberRFIDNumber)
                End If

                If objMember.MemberDevicePassword <> "" Then
                    Query &= ",MemberDevicePassword=? "
                    AddParam(myCommand, objMember.MemberDevicePassword)
                End If

                Query &= " where(MemberId = ?)"
                AddParam(myCommand, objMember.MemberId)
                myCommand.CommandText = Query
                dBConnect.MyExecuteNonQuery(myCommand)

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                dBConnect.UnloadDB()
            End Try
        End Sub
        Public Shared Sub UpdateMemberAccess(ByVal objMember As Data.Master.Member, ByRef objErrorObj As Common.ErrorObj)
            Dim dBConnect = New DBConnect
            Try
                ' Pending Add rows for this member are removed first. They were never sent, so
                ' they need no Delete counterpart.
                Dim myCommand = New OleDbCommand("Delete from DeviceMembers where Status='Pending' and Command='Add' and MemberId=?")
                AddParam(myCommand, objMember.MemberId)
                dBConnect.MyExecuteNonQuery(myCommand)

                ' Every remaining DeviceMembers row for the member is then turned into a pending
                ' Delete stamped with the current time. Devices that stay in scope get a fresh Add
                ' below; the others keep the Delete.
                myCommand = New OleDbCommand("Update DeviceMembers set Status='Pending', Command='Delete', IsDirtyDateTime='" & Now.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' where MemberId=?")
                AddParam(myCommand, objMember.MemberId)
                dBConnect.MyExecuteNonQuery(myCommand)
                ' Location is stored comma-wrapped, so ",A,B," splits into "", "A", "B", "". The
                ' empty check skips the two outer entries, and devices are looked up only for A
                ' and B.
                Dim Locations As String() = objMember.Location.Split(",")
                For Each Location In Locations
                    If Location <> "" Then
                        Dim deviceDataTable = New DataTable
                        myCommand = New OleDbCommand("select DeviceId from Devices where Location=? ")
                        AddParam(myCommand, Location)
                        dBConnect.MyTableFill(myCommand, deviceDataTable)
                        For Each row In deviceDataTable.Rows
                            ' The existing row for this device, which is now a pending Delete, is
                            ' removed and replaced by a pending Add, leaving exactly one row per
                            ' device in scope.
                            myCommand = New OleDbCommand("Delete from  DeviceMembers where MemberId=? and DeviceId=?")
                            AddParam(myCommand, objMember.MemberId)
                            AddParam(myCommand, row("DeviceId"))
                            dBConnect.MyExecuteNonQuery(myCommand)
                            ' The timestamp is embedded as an invariant-culture literal. SyncDate
                            ' starts empty, and Command/Status mark the row for a later push to
                            ' the device.
                            myCommand = New OleDbCommand("insert into DeviceMembers (DeviceId,MemberId,MemberCode, Role, IsDirtyDateTime, SyncDate, Command, Status) values (?,?,?, ?, '" & Now.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "', '', 'Add', 'Pending')")
                            AddParam(myCommand, row("DeviceId"))
                            AddParam(myCommand, objMember.MemberId)
                            AddParam(myCommand, objMember.MemberCode)
                            AddParam(myCommand, objMember.Role)
                            dBConnect.MyExecuteNonQuery(myCommand)
                        Next
                    End If
                Next

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                dBConnect.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Stores the member's photo as the single 'AI' row in MembersBio, then re-queues device
        ''' access so devices receive the new face.
        ''' </summary>
        Public Shared Sub UpdateMemberPhoto(ByRef objMember As Data.Master.Member, ByRef objErrorObj As Common.ErrorObj)
            Dim dBConnect As New DBConnect
            Try
                Dim myCommand As New OleDbCommand
                myCommand.CommandText = "select count(1) from MembersBio where BioName='AI' and MemberCode=?"
                AddParam(myCommand, objMember.MemberCode)
                ' The scalar count is compared as text, so a count of zero arrives as "0" and
                ' selects the insert path; any other count updates the existing rows.
                Dim AIFaceCount As String = dBConnect.MyExecuteScalar(myCommand)
                myCommand.Parameters.Clear()
                If AIFaceCount = "0" Then
                    myCommand.CommandText = "insert into MembersBio (MemberCode, BioName, BioDescription, Bio) values (?,'AI','AI Face',?)"
                    AddParam(myCommand, objMember.MemberCode)
                    AddParam(myCommand, objMember.Photo)
                    dBConnect.MyExecuteNonQuery(myCommand)
                Else
                    myCommand.CommandText = "Update  MembersBio set Bio=?  where MemberCode = ? and BioName = 'AI' "
                    AddParam(myCommand, objMember.Photo)
                    AddParam(myCommand, objMember.MemberCode)
                    dBConnect.MyExecuteNonQuery(myCommand)
                End If
                ' UpdateMemberAccess opens its own DBConnect while this one is still open, and it
                ' writes any failure into the same objErrorObj.
                UpdateMemberAccess(objMember, objErrorObj)
            Catch ex As Exception
                ' On failure the caller's ErrorObj reference is replaced by a new instance,
                ' because the parameter is ByRef.
                objErrorObj = New Common.ErrorObj
                objErrorObj.Message = ex.Message
            Finally
                dBConnect.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Returns the first matching MemberId as text, or "" when no member has that code or the
        ''' query fails.
        ''' </summary>
        Public Shared Function GetMemberIdByCode(ByVal MemberCode As String, ByRef objError As Common.ErrorObj) As String
            Dim dBConnect As New DBConnect
            Try
                Dim myCommand As New OleDbCommand
                Dim MemberIdDataTable As New DataTable
                myCommand.CommandText = "select MemberId from Members where MemberCode= ?"
                AddParam(myCommand, MemberCode)
                dBConnect.MyTableFill(myCommand, MemberIdDataTable)
                If MemberIdDataTable.Rows.Count > 0 Then
                    Return MemberIdDataTable.Rows(0)(0).ToString
                End If
            Catch ex As Exception
                objError = New Common.ErrorObj
                objError.Message = ex.Message
            Finally
                dBConnect.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Reverse lookup: returns the MemberCode for a MemberId, or "" when none is found or an
        ''' error occurs.
        ''' </summary>
        Public Shared Function GetMemberCodeById(ByVal MemberId As String, ByRef objError As Common.ErrorObj) As String
            Dim dBConnect As New DBConnect
            Try
                Dim myCommand As New OleDbCommand
                Dim MemberCodeDataTable As New DataTable
                myCommand.CommandText = "select MemberCode from Members where MemberId= ?"
                AddParam(myCommand, MemberId)
                dBConnect.MyTableFill(myCommand, MemberCodeDataTable)
                If MemberCodeDataTable.Rows.Count > 0 Then
                    Return MemberCodeDataTable.Rows(0)(0).ToString
                End If
            Catch ex As Exception
                objError = New Common.ErrorObj
                objError.Message = ex.Message
            Finally
                dBConnect.UnloadDB()
            End Try
            Return ""
        End Function


        ''' <summary>
        ''' Returns the member row for a code. On failure it returns an empty DataTable and sets
        ''' objError.
        ''' </summary>
        Public Shared Function GetMemberDetails(ByVal MemberCode As String, ByRef objError As Common.ErrorObj) As DataTable
            Dim dBConnect As New DBConnect
            Dim MemberDataTable As New DataTable
            Try
                Dim myCommand As New OleDbCommand

                ' SUBSTRING from position 2 with length LEN-2 strips the wrapping commas: ",A,B,"
                ' (length 5) yields "A,B". MySQL needs LENGTH instead of LEN.
                myCommand.CommandText = "select MemberId, MemberName,SUBSTRING(Location, 2, LEN(Location) - 2) as Location,Role, VerificationType, ExpiryFrom, ExpiryTo, GroupId from Members where MemberCode= ?"
                If dBConnect.DBType.Contains("MYSQL") Then
                    myCommand.CommandText = "select MemberId, MemberName,SUBSTRING(Location, 2, LENGTH(Location) - 2) as Location,Role, VerificationType, ExpiryFrom, ExpiryTo, GroupId from Members where MemberCode= ?"
                End If
                AddParam(myCommand, MemberCode)
                dBConnect.MyTableFill(myCommand, MemberDataTable)

            Catch ex As Exception
                objError = New Common.ErrorObj
                objError.Message = ex.Message
            Finally
                dBConnect.UnloadDB()
            End Try
            Return MemberDataTable
        End Function
        ''' <summary>
        ''' Removes a member by code. Device rows are queued as pending Deletes rather than removed,
        ''' so devices can still be told to drop the member.
        ''' </summary>
        Public Shared Sub DeleteMember(ByVal MemberCode As String, ByRef objError As Common.ErrorObj)
            Dim dBConnect As New DBConnect
            Try
                Dim myCommand As New OleDbCommand
                Dim MemberIdDataTable As New DataTable
                myCommand.CommandText = "select MemberId from Members  where MemberCode= ?"
                AddParam(myCommand, MemberCode)
                dBConnect.MyTableFill(myCommand, MemberIdDataTable)
                Dim MemberId As String
                If MemberIdDataTable.Rows.Count > 0 Then
                    MemberId = MemberIdDataTable.Rows(0)(0)
                End If

                ' The MemberCode parameter added for the lookup stays on myCommand, so each
                ' following statement reuses it for its single placeholder.
                myCommand.CommandText = "Update DeviceMembers set Status='Pending', Command='Delete'  where MemberCode= ?"
                dBConnect.MyExecuteNonQuery(myCommand)

                myCommand.CommandText = "Delete from DeviceLogs where MemberCode= ?"
                dBConnect.MyExecuteNonQuery(myCommand)

                myCommand.CommandText = "Delete from MembersBio where MemberCode= ?"
                dBConnect.MyExecuteNonQuery(myCommand)

                ' The Members row is deleted last, after its logs and biometric rows.
                myCommand.CommandText = "Delete from Members where MemberCode= ?"
                dBConnect.MyExecuteNonQuery(myCommand)
            Catch ex As Exception
                objError = New Common.ErrorObj
                objError.Message = ex.Message
            Finally
                dBConnect.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' Fills objdataview with the default view of the member list and returns "" on success or
        ''' the error text on failure. objError must already exist, because the Catch writes to it
        ''' without creating one.
        ''' </summary>
        Public Shared Function GetMemberDetailsWithFilterExperession(ByRef objdataview As DataView, ByVal Location As String, ByRef objError As Common.ErrorObj, Optional ByVal AscDesc As String = " asc") As Object
            Dim dBConnect As New DBConnect
            Try
                Dim myCommand As New OleDbCommand
                If dBConnect.DBType.Contains("MYSQL") Then
                    myCommand.CommandText = "SELECT Members.MemberCode,Members.Role,Members.VerificationType,Members.MemberName, substring(Members.Location,2,length(Members.Location)-2) as Location, " & _
                        " Members.MemberId, " & _
                        " Members.MemberRFIDNumber,Members.ExpiryFrom, Members.ExpiryTo,Members.GroupId, Members.StringCode, Members.NumericCode, " & _
                        "VerificationType.Name as VerificationTypeName " & _
                        " FROM Members left outer join VerificationType on Members.VerificationType=VerificationType.Code"
                Else
                    myCommand.CommandText = "SELECT Members.MemberCode,Members.Role,Members.VerificationType,Members.MemberName, substring(Members.Location,2,len(Members.Location)-2) as Location, " & _
                        " Members.MemberId, " & _
                        " Members.MemberRFIDNumber,Members.ExpiryFrom, Members.ExpiryTo,Members.GroupId, Members.StringCode, Members.NumericCode, " & _
                        "VerificationType.Name as VerificationTypeName " & _
                        " FROM Members left outer join VerificationType on Members.VerificationType=VerificationType.Code"
                End If
                ' The pattern "%,X,%" matches a whole entry in the comma-wrapped Location list:
                ' "A" matches ",A,B," but not ",AB,".
                If Location <> "" Then
                    myCommand.CommandText = myCommand.CommandText & " where Members.Location like ?"
                    AddParam(myCommand, "%," & Location & ",%")
                End If
                ' Only the literals " asc" or " desc" are ever concatenated into the SQL. Any
                ' other AscDesc value, including empty, becomes ascending.
                Dim SortOrder As String = If(Trim(AscDesc).Equals("desc", StringComparison.OrdinalIgnoreCase), " desc", " asc")
                myCommand.CommandText = myCommand.CommandText & " order by StringCode" & SortOrder & " ,NumericCode " & SortOrder
                Dim dataset As New DataSet
                dBConnect.MyFill(myCommand, dataset)
                objdataview = dataset.Tables(0).DefaultView
            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                dBConnect.UnloadDB()
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Returns the first failing rule's message, or "" when valid. Length limits are inclusive,
        ''' so a 250-character name passes. Trim and Len treat Nothing as empty.
        ''' </summary>
        Public Shared Function ValidateMember(ByRef objMember As Data.Master.Member) As String
            If Trim(objMember.MemberName) = "" Then
                Return "Please enter Member Full Name."
            ElseIf Len(objMember.MemberName) > 250 Then
                Return "Please enter Member Full Name with less than 250 characters."
            ElseIf Trim(objMember.MemberCode) = "" Then
                Return "Please enter Member Code ."
            ElseIf Len(objMember.MemberCode) > 50 Then
                Return "Please enter Member Code with less than 50 characters."
            ElseIf Trim(objMember.Location) = "" Then
                Return "Please enter Location ."
            ElseIf Len(objMember.Location) > 3000 Then
                Return "Please enter Location with less than 3000 characters."
            ElseIf Len(objMember.GroupId) > 25 Then
                Return "Please enter GroupId with less than 25 characters."
            ElseIf Trim(objMember.MemberCode) = "0" Then
                Return "Member Code Can't be '0'."
            ElseIf CommonFunctions.CheckSpecialCharacters(objMember.MemberName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf CommonFunctions.CheckSpecialCharacters(objMember.MemberCode) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf CommonFunctions.CheckSpecialCharacters(objMember.Location) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf CommonFunctions.CheckSpecialCharacters(objMember.GroupId) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            Else
                ' Empty entries are rejected, so "A,,B", "A," and ",A" all fail. An
                ' already-wrapped ",A," also fails, which means Location must be passed unwrapped
                ' and this function runs only once per member.
                For Each loc As String In objMember.Location.Split(",")
                    If loc = "" Then
                        Return "Please enter valid Locations."
                    End If
                Next

                ' The first listed location becomes AttendanceLocation; then the whole list is
                ' wrapped, so "A,B" is stored as ",A,B," for the like-based searches.
                objMember.AttendanceLocation = objMember.Location.Split(",")(0)
                objMember.Location = "," & objMember.Location & ","
                Dim dBConnect As New DBConnect
                Try
                    ' The duplicate check ignores the member's own row through MemberId <>. For a
                    ' new member, the MemberId passed is "0" or "".
                    Dim myCommand As New OleDbCommand("Select MemberId From Members Where ( MemberCode=  ? ) and MemberId <> ? ")
                    AddParam(myCommand, Trim(objMember.MemberCode))
                    AddParam(myCommand, objMember.MemberId)
                    Dim members As New DataTable
                    dBConnect.MyTableFill(myCommand, members)
                    If members.Rows.Count > 0 Then
                        Return "Member Code or Device Code already exists."
                    End If
                Catch ex As Exception
                    ' A database failure during the duplicate check is returned as the validation
                    ' message, which blocks the add or update.
                    Return ex.Message
                Finally
                    dBConnect.UnloadDB()
                End Try
                Return ""
            End If
        End Function
        ''' <summary>
        ''' Builds a comma-wrapped list of the member's biometric names: rows "FP" and "AI" give
        ''' ",FP,AI,", and no rows give ",". On error it returns the error text in place of the
        ''' list.
        ''' </summary>
        Public Shared Function GetMemberBiometricList(ByVal MemberCode As String, ByRef objError As Common.ErrorObj) As String
            Dim BioString As String = ","
            Dim dBConnect As New DBConnect
            Try
                Dim myCommand As New OleDbCommand
                myCommand.CommandText = "SELECT BioName  FROM MembersBio where MemberCode=?"
                AddParam(myCommand, MemberCode)
                Dim bioDataTable As New DataTable
                dBConnect.MyTableFill(myCommand, bioDataTable)
                For Each row In bioDataTable.Rows
                    BioString += row(0) + ","
                Next
            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                dBConnect.UnloadDB()
            End Try
            Return BioString
        End Function
        ''' <summary>
        ''' Returns the Bio value of the first 'AI' row, "" when there is none, or the error message
        ''' on failure.
        ''' </summary>
        Public Shared Function GetMemberAIFace(ByVal MemberCode As String, ByRef objError As Common.ErrorObj) As String
            Dim AIFace As String = ""
            Dim dBConnect As New DBConnect
            Try
                Dim myCommand As New OleDbCommand
                myCommand.CommandText = "SELECT Bio  FROM MembersBio where MemberCode=? and BioName='AI'"
                AddParam(myCommand, MemberCode)
                Dim bioDataTable As New DataTable
                dBConnect.MyTableFill(myCommand, bioDataTable)
                If bioDataTable.Rows.Count > 0 Then
                    AIFace = bioDataTable.Rows(0)(0)
                Else
                    AIFace = ""
                End If
            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                dBConnect.UnloadDB()
            End Try
            Return AIFace
        End Function
        ''' <summary>
        ''' Replaces objDataTable with the member codes, optionally filtered with the same
        ''' whole-entry Location match, and returns "" or the error message.
        ''' </summary>
        Public Shared Function GetMemberCodes(ByRef objDataTable As DataTable, ByVal Location As String, ByRef objError As Common.ErrorObj) As Object
            Dim dBConnect As New DBConnect
            Try
                Dim myCommand As New OleDbCommand
                myCommand.CommandText = "SELECT MemberCode  FROM Members "
                If Location <> "" Then
                    myCommand.CommandText &= " where Location like ? "
                    AddParam(myCommand, "%," & Location & ",%")
                End If
                objDataTable = New DataTable
                dBConnect.MyTableFill(myCommand, objDataTable)
            Catch ex As Exception
                objError.Message = ex.Message
                Return objError.Message
            Finally
                dBConnect.UnloadDB()
            End Try
            Return ""
        End Function

        ''' <summary>
        ''' Returns the member's logs between the two dates, both ends included, in date order. The
        ''' result is Nothing only if a failure happens before the table is created.
        ''' </summary>
        Public Shared Function GetMemberDeviceLogs(ByVal FromDate As String, ByVal ToDate As String, ByVal MemberCode As String, ByRef objError As Common.ErrorObj) As DataTable
            Dim logsDataTable As DataTable = Nothing
            Dim dBConnect As New DBConnect
            Try
                Dim myCommand As New OleDbCommand
                myCommand.CommandText = "SELECT * from DeviceLogs with(nolock)  where (Logdate  between ? and ?) and  MemberCode=? order by  Logdate asc"
                AddParam(myCommand, FromDate)
                AddParam(myCommand, ToDate)
                AddParam(myCommand, MemberCode)
                ' MySQL does not accept the with(nolock) table hint, so it is removed from the
                ' text. The parameters already added are unaffected.
                If dBConnect.DBType.Contains("MYSQL") Then
                    myCommand.CommandText = myCommand.CommandText.Replace("with(nolock)", "")
                End If
                logsDataTable = New DataTable
                dBConnect.MyTableFill(myCommand, logsDataTable)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                dBConnect.UnloadDB()
            End Try
            Return logsDataTable
        End Function

        ''' <summary>
        ''' Nothing is sent as an empty string rather than DBNull. The "?" name is a placeholder
        ''' only, since OleDb binds parameters by the order they are added.
        ''' </summary>
        Private Shared Sub AddParam(ByVal cmd As OleDbCommand, ByVal value As Object)
            If value Is Nothing Then value = ""
            cmd.Parameters.AddWithValue("?", value)
        End Sub
    End Class
End Namespace
