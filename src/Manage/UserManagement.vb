Imports System.Web
Imports System.Windows.Forms
Imports System.Management
Imports System.Data
Imports System.Drawing
Imports eBioServerLibrary.Data
Imports eBioServerLibrary.Utilities.CommonFunctions
Imports eBioServerLibrary.Utilities.EncryptPassword
Imports eBioServerLibrary.Utilities

Namespace Manage
    Public Class UserManagement
        Inherits DatabaseConnection

#Region "User Management"

        ''' <summary>
        ''' Validates first and returns with objError.Message set before any connection opens. On
        ''' success it inserts the row, reads the new UserId back into objUser (which is ByRef), and
        ''' then records the user's locations. Errors after validation go into objError.Message
        ''' instead of being thrown.
        ''' </summary>
        Public Shared Sub AddUser(ByRef objUser As Admin.User, ByRef objError As Common.ErrorObj)

            objError.Message = ValidateUser(objUser)
            If objError.Message <> "" Then Exit Sub

            Dim db As New DBConnect()

            Try

                ' Placeholders are positional, so the eight AddTextParameter calls below must stay
                ' in the same order as the column list.
                Dim objcmd1 As New OleDb.OleDbCommand("Insert into Users(" & _
                                                        "LoginName,LoginPassword,RoleName,Locations,Permissions,StrongPassword, BlockInvalidLogin,Expiry) " & _
                                                      "values(?,?,?,?,?,?,?,?)")
                AddTextParameter(objcmd1, Trim(objUser.Login))
                ' Only the password is stored encrypted; login, role and location are stored
                ' trimmed.
                AddTextParameter(objcmd1, getEncryptedPassword(objUser.Password))
                AddTextParameter(objcmd1, Trim(objUser.RoleName))
                AddTextParameter(objcmd1, Trim(objUser.Location))
                AddTextParameter(objcmd1, objUser.PermissionList)
                AddTextParameter(objcmd1, objUser.StrongPassword)
                AddTextParameter(objcmd1, objUser.BlockInvalidLogin)
                AddTextParameter(objcmd1, objUser.Expiry)

                db.MyExecuteNonQuery(objcmd1)

                ' The new UserId is looked up by login name. ValidateUser has just checked that no
                ' other user has this name, so the first row is the inserted one. If no row comes
                ' back, UserId keeps its incoming value.
                Dim objcmdCheck As New OleDb.OleDbCommand("Select UserId From Users where LoginName=?")
                AddTextParameter(objcmdCheck, Trim(objUser.Login))
                Dim dtCheck As New DataTable
                db.MyTableFill(objcmdCheck, dtCheck)
                If dtCheck.Rows.Count > 0 Then
                    objUser.UserId = CInt(dtCheck.Rows(0)(0))
                End If
                ' Uses the same objError, so a failure while recording locations reaches the
                ' caller through it.
                LocationManagement.AddUserLocations(objUser.UserId, objUser.Location, objError)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                db.UnloadDB()
            End Try


        End Sub

        ''' <summary>
        ''' Follows the same flow as AddUser but rewrites the existing row selected by
        ''' objUser.UserId. Every update also sets Blocked to '0', which clears both a
        ''' failed-attempt count and a lockout timestamp kept by GetLoginDetails.
        ''' </summary>
        Public Shared Sub UpdateUser(ByRef objUser As Admin.User, ByVal objLoginUser As Admin.User, ByRef objError As Common.ErrorObj)

            objError.Message = ValidateUser(objUser)
            If objError.Message <> "" Then Exit Sub

            Dim db As New DBConnect()

            Try

                Dim objcmd1 As New OleDb.OleDbCommand()

                ' An empty Password means keep the stored one, and the second branch leaves
                ' LoginPassword out of the statement. Otherwise objUser.Password is replaced with
                ' its encrypted form, and the caller sees this because objUser is ByRef.
                If objUser.Password <> "" Then

                    objUser.Password = getEncryptedPassword(objUser.Password)
                    objcmd1.CommandText = "Update Users set LoginName=?" &
                                          ",LoginPassword=?" &
                                          ",RoleName=?" &
                                          ",Locations=?" &
                                          ",Permissions=?, Blocked='0', StrongPassword=?" &
                                          ", BlockInvalidLogin=?" &
                                          ", Expiry=?" &
                                          "  where UserId=?"
                    AddTextParameter(objcmd1, Trim(objUser.Login))
                    AddTextParameter(objcmd1, objUser.Password)
                    AddTextParameter(objcmd1, Trim(objUser.RoleName))
                    AddTextParameter(objcmd1, Trim(objUser.Location))
                    AddTextParameter(objcmd1, objUser.PermissionList)
                    AddTextParameter(objcmd1, objUser.StrongPassword)
                    AddTextParameter(objcmd1, objUser.BlockInvalidLogin)
                    AddTextParameter(objcmd1, objUser.Expiry)
                    ' UserId is bound last because the WHERE placeholder follows all the SET
                    ' placeholders.
                    AddTextParameter(objcmd1, objUser.UserId)
                Else

                    objcmd1.CommandText = "Update Users set LoginName=?" &
                                          ",RoleName=?" &
                                          ",Locations=?" &
                                          ",Permissions=?, Blocked='0', StrongPassword=?" &
                                          ", BlockInvalidLogin=?" &
                                          ", Expiry=?" &
                                          "  where UserId=?"
                    AddTextParameter(objcmd1, Trim(objUser.Login))
                    AddTextParameter(objcmd1, Trim(objUser.RoleName))
                    AddTextParameter(objcmd1, Trim(objUser.Location))
                    AddTextParameter(objcmd1, objUser.PermissionList)
                    AddTextParameter(objcmd1, objUser.StrongPassword)
                    AddTextParameter(objcmd1, objUser.BlockInvalidLogin)
                    AddTextParameter(objcmd1, objUser.Expiry)
                    AddTextParameter(objcmd1, objUser.UserId)
                End If

                db.MyExecuteNonQuery(objcmd1)
                ' Records locations again from objUser.Location after the row is written.
                LocationManagement.AddUserLocations(objUser.UserId, objUser.Location, objError)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                db.UnloadDB()
            End Try


        End Sub

        ''' <summary>
        ''' Removes the user row first and then that user's UserLocations rows.
        ''' </summary>
        Public Shared Sub DeleteUser(ByRef UserId As Integer, ByRef objError As Common.ErrorObj)
            Dim db As New DBConnect()
            Try
                Dim objcmd1 As New OleDb.OleDbCommand("Delete from Users " &
                                                      " where UserId=?")
                AddTextParameter(objcmd1, UserId)
                db.MyExecuteNonQuery(objcmd1)

                ' Only CommandText changes here. The UserId parameter bound above stays on the
                ' command and is reused for the second statement.
                objcmd1.CommandText = "Delete from UserLocations " &
                                         " where UserId=?"
                db.MyExecuteNonQuery(objcmd1)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                db.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Fills ObjDataTable with all users ordered by login name. When varLocation is a non-empty
        ''' comma-separated list, it then drops users whose locations do not all fall within that
        ''' list.
        ''' </summary>
        Public Shared Sub GetUsers(ByRef ObjDataTable As DataTable, ByVal varLocation As String, ByRef objError As Common.ErrorObj)

            Dim db As New DBConnect()
            Try
                Dim objcmd As New OleDb.OleDbCommand()
                objcmd.CommandText = "SELECT UserId, LoginName, RoleName,Locations, Permissions,StrongPassword,BlockInvalidLogin " &
                " FROM Users"

                objcmd.CommandText = objcmd.CommandText & "  order by LoginName"

                db.MyTableFill(objcmd, ObjDataTable)
                ' A row is kept only if Locations is non-empty and each non-empty entry in it
                ' matches some entry of varLocation, ignoring case. Example: with varLocation
                ' "A,B", a user with "a,b" stays, a user with "A,C" is removed because C is not
                ' found, and an empty Locations is removed. Empty entries from doubled commas are
                ' skipped on both sides.
                If varLocation <> "" Then
                    Dim rowsToBeRemoved As List(Of DataRow) = New List(Of DataRow)
                    For Each row In ObjDataTable.Rows
                        Dim remove As Boolean = False
                        Dim split As String() = varLocation.Split(",")
                        Dim userLocArr As String() = row("Locations").ToString().Split(",")

                        If row("Locations").ToString() = "" Then
                            remove = True
                        Else
                            For Each userLoc As String In userLocArr
                                Dim found As Boolean = False
                                If userLoc <> "" Then
                                    For Each loc As String In split
                                        If loc <> "" Then
                                            If loc.ToLower() = userLoc.ToLower() Then
                                                found = True
                                            End If
                                        End If
                                    Next
                                    If found = False Then
                                        remove = True
                                    End If
                                End If
                            Next
                        End If
                        If remove = True Then
                            rowsToBeRemoved.Add(row)
                        End If
                    Next

                    ' Rows are collected first and removed afterwards, because removing from Rows
                    ' while a For Each walks it would break the loop.
                    For Each row As DataRow In rowsToBeRemoved
                        ObjDataTable.Rows.Remove(row)
                    Next
                    ' AcceptChanges commits the removals so the returned table carries no pending
                    ' row states.
                    ObjDataTable.AcceptChanges()
                End If


            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                db.UnloadDB()
            End Try

        End Sub

        ''' <summary>
        ''' Returns one user's columns, excluding the password, as the default view of the first
        ''' filled table. The view is empty when UserId matches no row.
        ''' </summary>
        Public Shared Sub GetUserDetails(ByRef ObjDataview As DataView, ByRef objError As Common.ErrorObj, UserId As String)

            Dim db As New DBConnect()
            Try
                Dim objcmd As New OleDb.OleDbCommand()
                objcmd.CommandText = "SELECT UserId, LoginName,  Locations, RoleName, " & _
                                      " Permissions,StrongPassword,BlockInvalidLogin, Expiry " & _
                                      " FROM Users " & _
                                      " where UserId=? "
                AddTextParameter(objcmd, UserId)

                Dim objds As New DataSet
                db.MyFill(objcmd, objds)
                ObjDataview = objds.Tables(0).DefaultView

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                db.UnloadDB()
            End Try

        End Sub

        ''' <summary>
        ''' Returns an empty string when the login passes and fills ObjLoginUser from the database;
        ''' otherwise it returns the message to show. The Blocked column holds either a single
        ''' digit, the count of failed attempts, or a "yyyy-MM-dd HH:mm" timestamp of when the
        ''' account was locked. objError is replaced with a fresh object, so any earlier error held
        ''' by the caller is discarded.
        ''' </summary>
        Public Shared Function GetLoginDetails(ByRef ObjLoginUser As Admin.User, ByRef objError As Common.ErrorObj) As String
            GetLoginDetails = ""

            ' db has no declared type and is created inside the Try so that a failing constructor
            ' is caught. The Finally wraps UnloadDB in its own Try because db may still be
            ' Nothing.
            Dim db
            Try
                db = New DBConnect()
                objError = New Common.ErrorObj
                Dim objcmd As New OleDb.OleDbCommand()
                objcmd.CommandText = "select LoginPassword, Blocked, BlockInvalidLogin, Expiry from Users " & _
                                     "where LoginName= ? "
                AddTextParameter(objcmd, ObjLoginUser.Login)
                Dim objDt As New DataTable
                db.MyTableFill(objcmd, objDt)

                If objDt.Rows.Count > 0 Then
                    Dim InvalidCount As Integer = 0
                    Dim BlockTime As Date = Now
                    Dim storedPassword As String = objDt.Rows(0)("LoginPassword")
                    ' Expiry is read as "days|changed date". A null becomes "", which skips the
                    ' expiry check below.
                    Dim expiryTime As String = IIf(IsDBNull(objDt.Rows(0)("Expiry")), "", objDt.Rows(0)("Expiry"))
                    Dim blockedTime As String = "0"
                    ' A null BlockInvalidLogin counts as "0", meaning failed attempts are not
                    ' counted.
                    Dim blockInvalid As String = IIf(IsDBNull(objDt.Rows(0)("BlockInvalidLogin")), "0", objDt.Rows(0)("BlockInvalidLogin").ToString())
                    If Not IsDBNull(objDt.Rows(0)("Blocked")) Then
                        blockedTime = objDt.Rows(0)("Blocked")
                    End If
                    ' A block older than 24 hours has lapsed: invalid attempts count again from 0.
                    If blockedTime.Length > 1 AndAlso Math.Abs(DateDiff(DateInterval.Hour, CDate(blockedTime), Now)) >= 24 Then
                        blockedTime = "0"
                    End If

                    ' The password is compared exactly as supplied against the stored value, so
                    ' the caller must pass it in the stored form.
                    If ObjLoginUser.Password <> storedPassword Then
                        If blockInvalid = "0" Then
                            GetLoginDetails = "Invalid Login Details."
                        Else
                            ' Counting applies only while Blocked is a digit. While a timestamp
                            ' lockout is active, this branch does nothing and the lockout message
                            ' below is set instead.
                            If blockedTime.Length = 1 Then 'if 1 means invalid attempts
                                InvalidCount = CInt(blockedTime)
                                ' Trace: a stored 0 becomes 1 with "2 attempt left", a 1 becomes 2
                                ' with "1 attempt left", and at 2 the third failure writes the
                                ' current time, which locks the account.
                                If InvalidCount = 2 Then
                                    ' The timestamp is formatted with the invariant culture so
                                    ' CDate can read it back in the 24-hour checks.
                                    objcmd.CommandText = "Update Users set Blocked='" & BlockTime.ToString("yyyy-MM-dd HH:mm", System.Globalization.CultureInfo.InvariantCulture) &
                                                                       "' where LoginName= ? "
                                    objcmd.Parameters.Clear()
                                    AddTextParameter(objcmd, ObjLoginUser.Login)
                                    db.MyExecuteNonQuery(objcmd)
                                    GetLoginDetails = "User login blocked, Try after 24 Hours"
                                Else
                                    objcmd.CommandText = "Update Users set Blocked='" & (InvalidCount + 1) &
                                                                    "' where LoginName= ? "
                                    objcmd.Parameters.Clear()
                                    AddTextParameter(objcmd, ObjLoginUser.Login)
                                    db.MyExecuteNonQuery(objcmd)
                                    GetLoginDetails = "Login Failed, " & (2 - InvalidCount) & " attempt left"
                                End If

                            End If
                        End If

                    End If

                    ' Runs whether or not the password matched, so a correct password still gets
                    ' the lockout message until 24 hours have passed. The release time shown is
                    ' the lock time plus one day.
                    If blockedTime.Length > 1 Then
                        BlockTime = blockedTime
                        If Math.Abs(DateDiff(DateInterval.Hour, BlockTime, Now)) < 24 Then
                            GetLoginDetails = "Login blocked till " & BlockTime.AddDays(1).ToString("dd-MMM-yyyy HH:mm", System.Globalization.CultureInfo.InvariantCulture)
                        End If
                    End If

                    ' Checked last, so "Password Expired." overwrites any earlier message.
                    ' Example: a days value of 90 with a changed date 91 days ago is expired,
                    ' while a days value of 0 never expires.
                    If expiryTime <> "" Then
                        Dim expiryDay As Integer = CInt(expiryTime.Split("|")(0))
                        Dim passwordChangedDate As Date = CDate(expiryTime.Split("|")(1))
                        If expiryDay <> 0 AndAlso DateDiff(DateInterval.Day, passwordChangedDate, Now) > expiryDay Then
                            GetLoginDetails = "Password Expired."
                        End If
                    End If

                    ' Only a check that set no message resets the failed-attempt count to 0 and
                    ' loads the user's details.
                    If GetLoginDetails = "" Then
                        objcmd.CommandText = "Update Users set Blocked='0'" &
                                                           " where LoginName= ? "
                        objcmd.Parameters.Clear()
                        AddTextParameter(objcmd, ObjLoginUser.Login)
                        db.MyExecuteNonQuery(objcmd)

                        ' Reads the full row matching both login and password again, to copy role,
                        ' locations, permissions and settings into ObjLoginUser.
                        objcmd.CommandText = "select * from Users " & _
                                                     "where LoginName= ? " & _
                                                     " and LoginPassword= ?"
                        objcmd.Parameters.Clear()
                        AddTextParameter(objcmd, ObjLoginUser.Login)
                        AddTextParameter(objcmd, ObjLoginUser.Password)
                        Dim objDt2 As New DataTable
                        db.MyTableFill(objcmd, objDt2)

                        If objDt2.Rows.Count > 0 Then
                            ObjLoginUser.UserId = objDt2.Rows(0)("UserId")
                            ObjLoginUser.RoleName = objDt2.Rows(0)("RoleName")
                            ObjLoginUser.Location = objDt2.Rows(0)("Locations")
                            ObjLoginUser.PermissionList = IIf(IsDBNull(objDt2.Rows(0)("Permissions")), "", objDt2.Rows(0)("Permissions"))
                            ObjLoginUser.StrongPassword = IIf(IsDBNull(objDt2.Rows(0)("StrongPassword")), "", objDt2.Rows(0)("StrongPassword"))
                            ObjLoginUser.Expiry = IIf(IsDBNull(objDt2.Rows(0)("Expiry")), "", objDt2.Rows(0)("Expiry"))
                            ' A single space in Locations is treated as no location.
                            If ObjLoginUser.Location = " " Then
                                ObjLoginUser.Location = ""
                            End If
                        End If
                    End If

                Else
                    GetLoginDetails = "Invalid Login Details."
                End If

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                Try
                    db.UnloadDB()
                Catch ex As Exception
                End Try
            End Try

        End Function

        ''' <summary>
        ''' Returns the stored AuthToken for UserId, or "" when the user is missing, the column is
        ''' null or the query fails. objError is reset first, so it reflects only this call's
        ''' failure.
        ''' </summary>
        Public Shared Function GetAuthToken(ByVal UserId As String, ByRef objError As Common.ErrorObj) As String
            Dim db As New DBConnect()
            GetAuthToken = ""
            Try
                objError = New Common.ErrorObj()
                Dim objcmd As New OleDb.OleDbCommand()
                objcmd.CommandText = "select AuthToken from Users where UserId= ? "
                AddTextParameter(objcmd, UserId)
                Dim objDt As New DataTable
                db.MyTableFill(objcmd, objDt)
                If objDt.Rows.Count > 0 Then
                    GetAuthToken = IIf(IsDBNull(objDt.Rows(0)("AuthToken")), "", objDt.Rows(0)("AuthToken"))
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                db.UnloadDB()
            End Try

        End Function

        ''' <summary>
        ''' Overwrites the user's AuthToken. objError is reset first, as in GetAuthToken.
        ''' </summary>
        Public Shared Sub SetAuthToken(ByVal UserId As String, ByVal AuthToken As String, ByRef objError As Common.ErrorObj)
            Dim db As New DBConnect()
            Try
                objError = New Common.ErrorObj()
                Dim objcmd As New OleDb.OleDbCommand()
                objcmd.CommandText = "Update Users set AuthToken=?  where UserId= ? "
                AddTextParameter(objcmd, AuthToken)
                AddTextParameter(objcmd, UserId)
                db.MyExecuteNonQuery(objcmd)
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                db.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Returns "" when the user may be saved; otherwise it returns the message of the first
        ''' rule that fails. Length and character checks run before the database is opened, and
        ''' Location is checked only for special characters.
        ''' </summary>
        Public Shared Function ValidateUser(ByVal ObjUser As Admin.User) As String

            ValidateUser = ""

            If Trim(ObjUser.Login) = "" Then
                ValidateUser = "Please enter Login Name."
                Exit Function
            End If

            ' Len counts the untrimmed login, so surrounding spaces count toward the 50-character
            ' limit even though the stored value is trimmed.
            If Len(ObjUser.Login) > 50 Then
                ValidateUser = "Please enter Login Name with less than 50 characters."
                Exit Function
            End If
            If CheckSpecialCharacters(ObjUser.Login) Then
                ValidateUser = "Special characters are not allowed. [  ] ' ! @ % #"
                Exit Function
            End If

            If Len(ObjUser.RoleName) > 50 Then
                ValidateUser = "Please enter Role Name with less than 50 characters."
                Exit Function
            End If
            If CheckSpecialCharacters(ObjUser.RoleName) Then
                ValidateUser = "Special characters are not allowed. [  ] ' ! @ % #"
                Exit Function
            End If

            If CheckSpecialCharacters(ObjUser.Location) Then
                ValidateUser = "Special characters are not allowed. [  ] ' ! @ % #"
                Exit Function
            End If

            Dim db As New DBConnect()
            Try

                ' Excluding the user's own UserId lets UpdateUser keep an unchanged login name.
                ' The name is compared trimmed, matching how it is stored.
                Dim objcmdCheck As New OleDb.OleDbCommand("Select UserId From Users Where LoginName=  ? and UserId <> ? ")
                AddTextParameter(objcmdCheck, Trim(ObjUser.Login))
                AddTextParameter(objcmdCheck, ObjUser.UserId)

                Dim dtCheck As New DataTable
                db.MyTableFill(objcmdCheck, dtCheck)
                If dtCheck.Rows.Count > 0 Then
                    ValidateUser = "Login Name already exists"
                    Exit Function
                End If

            Catch ex As Exception
                ' A query failure is returned as the validation message, which makes AddUser and
                ' UpdateUser stop before writing anything.
                ValidateUser = ex.Message
                ' Exit Function inside the Try still runs the Finally, so the connection is
                ' unloaded on every path.
                Exit Function
            Finally
                db.UnloadDB()
            End Try

            ValidateUser = ""
        End Function

        ''' <summary>
        ''' Writes LoginPassword and Expiry exactly as passed; unlike AddUser and UpdateUser, this
        ''' method applies no encryption.
        ''' </summary>
        Public Shared Sub ChangePassword(UserId As Integer, Password As String, Expiry As String, ByRef objError As Common.ErrorObj)
            Dim db As New DBConnect()
            Try


                Dim objcmd As New OleDb.OleDbCommand("Update Users set LoginPassword=?" +
                                                     ", Expiry=?" +
                                                      " where UserId=  ?")
                AddTextParameter(objcmd, Password)
                AddTextParameter(objcmd, Expiry)
                ' UserId is bound as an integer directly with AddWithValue rather than converted
                ' to text.
                objcmd.Parameters.AddWithValue("?", UserId)
                db.MyExecuteNonQuery(objcmd)

            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                db.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Returns True when a row matches both UserId and the given password, compared as passed.
        ''' Returns False when no row matches or the query fails, and a failure also goes to
        ''' objError.
        ''' </summary>
        Public Shared Function IsCorrectPassword(UserId As Integer, Password As String, ByRef objError As Common.ErrorObj) As Boolean

            Dim obj As New DBConnect()

            Try
                Dim objcmd As New OleDb.OleDbCommand("select 1 from Users where LoginPassword=? and UserId=  ?")
                AddTextParameter(objcmd, Password)
                objcmd.Parameters.AddWithValue("?", UserId)

                Dim ds As New DataSet
                obj.MyFill(objcmd, ds)
                If ds.Tables(0).Rows.Count <> 0 Then
                    Return True
                End If
            Catch ex As Exception
                objError.Message = ex.Message
            Finally
                obj.UnloadDB()
            End Try

            Return False
        End Function

        ''' <summary>
        ''' Every parameter is bound as text under the placeholder name "?", because OleDb matches
        ''' placeholders by position. Appending "" turns a Nothing result of CStr into an empty
        ''' string, so no null is sent.
        ''' </summary>
        Private Shared Sub AddTextParameter(ByVal objcmd As OleDb.OleDbCommand, ByVal value As Object)
            objcmd.Parameters.AddWithValue("?", CStr(value) & "")
        End Sub

#End Region

    End Class
End Namespace
