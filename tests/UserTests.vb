Imports eBioServerLibrary.Data.Admin

<Collection("Database")>
Public Class UserTests

    ''' <summary>
    ''' Creates a user with the plain password "Pw-" plus the login and fails the test at once if
    ''' the library reports an error.
    ''' </summary>
    Private Shared Function AddUser(ByVal Login As String, ByVal Location As String, Optional ByVal BlockInvalidLogin As String = "0", Optional ByVal Expiry As String = "") As User
        Dim objUser As New User With {.Login = Login, .Password = "Pw-" & Login, .RoleName = "Admin", .Location = Location,
            .PermissionList = "users", .StrongPassword = "1", .BlockInvalidLogin = BlockInvalidLogin, .Expiry = Expiry}
        Dim objError As New ErrorObj
        UserManagement.AddUser(objUser, objError)
        Assert.Equal("", objError.Message)
        Return objUser
    End Function

    ''' <summary>
    ''' Encrypts the typed password first because GetLoginDetails compares encrypted values; returns
    ''' the library's message, empty on success, and hands back the filled User through the ByRef
    ''' argument.
    ''' </summary>
    Private Shared Function Login(ByVal Name As String, ByVal Password As String, Optional ByRef objUser As User = Nothing) As String
        objUser = New User With {.Login = Name, .Password = EncryptPassword.getEncryptedPassword(Password)}
        Return UserManagement.GetLoginDetails(objUser, New ErrorObj)
    End Function

    <Fact>
    Public Sub UsersAreAddedListedUpdatedAndDeleted()
        Dim objA As User = AddUser("U4B-A", "U4B-L1")
        Dim objB As User = AddUser("U4B-B", "U4B-L1,U4B-L2")
        Dim objError As New ErrorObj
        Dim objDt As New DataTable
        ' The lowercase filter still matches U4B-L1; user B also holds U4B-L1 but is left out, the
        ' only difference being its extra U4B-L2.
        UserManagement.GetUsers(objDt, "u4b-l1", objError)
        Assert.Equal("", objError.Message)
        ' The shared database holds other users, so rows are narrowed to this test's prefix.
        Assert.Equal({"U4B-A"}, objDt.Select("LoginName like 'U4B-%'").Select(Function(r) CStr(r("LoginName"))).ToArray())
        ' A comma-separated location list becomes one UserLocations row per code.
        Assert.Equal(2, DatabaseFixture.Query("select count(*) from UserLocations where UserId=" & objB.UserId).Rows(0)(0))

        objB.RoleName = "Operator"
        objB.Location = "U4B-L2"
        ' The plain password is set again because the login at the end of this block must succeed
        ' with it after the update.
        objB.Password = "Pw-U4B-B"
        UserManagement.UpdateUser(objB, objA, objError)
        Dim objView As DataView = Nothing
        UserManagement.GetUserDetails(objView, objError, objB.UserId)
        Assert.Equal("", objError.Message)
        ' Locations shows only U4B-L2, so the update replaces the user's location links rather
        ' than adding to them.
        Assert.Equal({"U4B-B", "Operator", "U4B-L2"}, {objView(0)("LoginName"), objView(0)("RoleName"), objView(0)("Locations")})
        Assert.Equal("", Login("U4B-B", "Pw-U4B-B"))

        ' A login of a single space counts as empty.
        UserManagement.AddUser(New User With {.Login = " ", .RoleName = "", .Location = ""}, objError)
        Assert.Equal("Please enter Login Name.", objError.Message)
        ' objError is not reset here; the duplicate-name message replaces the previous one.
        UserManagement.AddUser(New User With {.Login = "U4B-A", .RoleName = "", .Location = ""}, objError)
        Assert.Equal("Login Name already exists", objError.Message)

        ' Reset so that the last validation message cannot make the delete look failed.
        objError = New ErrorObj
        UserManagement.DeleteUser(objB.UserId, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from Users where UserId=" & objB.UserId).Rows(0)(0))
        ' Deleting a user removes its location links too.
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from UserLocations where UserId=" & objB.UserId).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub LoginBlocksAfterThreeFailuresUnlessBlockingIsOff()
        ' Only U4B-BLK has blocking switched on ("1"); U4B-OPEN keeps the default "0".
        AddUser("U4B-BLK", "", "1")
        AddUser("U4B-OPEN", "")
        Dim objUser As User = Nothing
        Assert.Equal("", Login("U4B-BLK", "Pw-U4B-BLK", objUser))
        Assert.Equal("Admin", objUser.RoleName)
        Assert.True(objUser.UserId > 0)
        ' Counting down from three tries: the first failure leaves 2, the second 1, and the third
        ' sets a 24-hour block.
        Assert.Equal("Login Failed, 2 attempt left", Login("U4B-BLK", "x"))
        Assert.Equal("Login Failed, 1 attempt left", Login("U4B-BLK", "x"))
        Assert.Equal("User login blocked, Try after 24 Hours", Login("U4B-BLK", "x"))
        ' While blocked, even the right password is refused, the block time follows the prefix,
        ' and UserId is cleared to 0.
        Assert.StartsWith("Login blocked till ", Login("U4B-BLK", "Pw-U4B-BLK", objUser))
        Assert.Equal(0, objUser.UserId)
        ' Once the block has lapsed, a wrong password fails and counts as a first failure again.
        DatabaseFixture.Execute("update Users set Blocked='" & Now.AddDays(-2).ToString("yyyy-MM-dd HH:mm", Globalization.CultureInfo.InvariantCulture) & "' where LoginName='U4B-BLK'")
        Assert.Equal("Login Failed, 2 attempt left", Login("U4B-BLK", "x", objUser))
        Assert.Equal(0, objUser.UserId)
        ' The Blocked column now holds "1", the count of failures after the lapsed block.
        Assert.Equal("1", DatabaseFixture.Query("select Blocked from Users where LoginName='U4B-BLK'").Rows(0)(0))
        ' With blocking off, repeated failures give the generic message with no countdown, the
        ' same one an unknown login gets.
        For i As Integer = 1 To 3
            Assert.Equal("Invalid Login Details.", Login("U4B-OPEN", "x"))
        Next
        Assert.Equal("Invalid Login Details.", Login("U4B-NOBODY", "x"))
        Assert.Equal("", Login("U4B-OPEN", "Pw-U4B-OPEN"))
    End Sub

    <Fact>
    Public Sub ExpiredPasswordIsRefusedUntilChanged()
        Dim Today As Date = Now
        ' Expiry is "days|last change date": 40 days ago is past the 30-day limit, so the correct
        ' password is refused.
        Dim objUser As User = AddUser("U4B-EXP", "", "0", "30|" & Today.AddDays(-40).ToString("yyyy-MM-dd"))
        Assert.Equal("Password Expired.", Login("U4B-EXP", "Pw-U4B-EXP"))
        Dim objError As New ErrorObj
        ' ChangePassword takes the already encrypted password and a new expiry string dated today.
        UserManagement.ChangePassword(objUser.UserId, EncryptPassword.getEncryptedPassword("New-Pw"), "30|" & Today.ToString("yyyy-MM-dd"), objError)
        Assert.Equal("", objError.Message)
        Assert.True(UserManagement.IsCorrectPassword(objUser.UserId, EncryptPassword.getEncryptedPassword("New-Pw"), objError))
        Assert.False(UserManagement.IsCorrectPassword(objUser.UserId, EncryptPassword.getEncryptedPassword("Pw-U4B-EXP"), objError))
        Assert.Equal("", Login("U4B-EXP", "New-Pw", objUser))
        ' A successful login copies the stored Expiry string into the User object.
        Assert.Equal("30|" & Today.ToString("yyyy-MM-dd"), objUser.Expiry)

        ' A user with no token yet gets an empty string and no error.
        Assert.Equal("", UserManagement.GetAuthToken(objUser.UserId, objError))
        Assert.Equal("", objError.Message)
        UserManagement.SetAuthToken(objUser.UserId, "tok-4b", objError)
        Assert.Equal("tok-4b", UserManagement.GetAuthToken(objUser.UserId, objError))
        Assert.Equal("", objError.Message)
    End Sub

    <Fact>
    Public Sub StrongPasswordRules()
        ' The password contains the user name "kx" and is still accepted; only an exact match is
        ' refused.
        Assert.Equal("", EncryptPassword.CheckStrongPassword("Kx7$vbRq", "kx"))
        Assert.Equal("Username & password cannot be same", EncryptPassword.CheckStrongPassword("Kx7$vbRq", "Kx7$vbRq"))
        ' Seven characters, one short of the minimum.
        Assert.Equal("Password must be min 8 chars with uppercase, lowercase, digit & special char.", EncryptPassword.CheckStrongPassword("Kx7$vbR", "kx"))
        ' Eight characters but no special character.
        Assert.Equal("Password must be min 8 chars with uppercase, lowercase, digit & special char.", EncryptPassword.CheckStrongPassword("Kx7vbRqz", "kx"))
        ' The doubled 7 is refused as consecutive characters.
        Assert.Equal("consecutive characters not allowed in Password", EncryptPassword.CheckStrongPassword("Kx77$vbR", "kx"))
        ' The pair "Kx" appears twice.
        Assert.Equal("repeated characters not allowed in Password", EncryptPassword.CheckStrongPassword("Kx7qKx9$", "kx"))
        ' Length and character classes are met; the "abc" run triggers this rule.
        Assert.Equal("common patterns not allowed in Password", EncryptPassword.CheckStrongPassword("Kx$9abcZ", "kx"))
    End Sub
End Class

<Collection("Database")>
Public Class EssTests

    <Fact>
    Public Sub EmployeeLogsInWithTheSelfServicePassword()
        Dim objError As New ErrorObj
        Dim objEmployee As New Employee With {.EmployeeName = "Ess Four", .EmployeeCode = "E4B-1", .Location = "U4B-ESS"}
        ' Adding the employee with its location code fills EmployeeId and AttendanceLocationId on
        ' the object.
        EmployeeManagement.AddUpdateEmployee(objEmployee, True, "", "", objError)
        Assert.Equal("", objError.Message)
        ' Unlike UserManagement, the ESS calls take the plain password.
        ESSManagement.ChangePassword(objEmployee.EmployeeId, "ess-pw", objError)
        Assert.Equal("", objError.Message)
        Assert.True(ESSManagement.IsCorrectPassword(objEmployee.EmployeeId, "ess-pw", objError))
        Assert.False(ESSManagement.IsCorrectPassword(objEmployee.EmployeeId, "other", objError))

        Dim EmployeeId As String = "", EmployeeName As String = "", LocationId As String = ""
        Assert.Equal("", ESSManagement.GetLoginDetails("E4B-1", "ess-pw", EmployeeId, EmployeeName, LocationId))
        ' The location returned at login is the employee's attendance location id.
        Assert.Equal({objEmployee.EmployeeId, "Ess Four", objEmployee.AttendanceLocationId}, {EmployeeId, EmployeeName, LocationId})
        Assert.Equal("Invalid Login Details.", ESSManagement.GetLoginDetails("E4B-1", "other", EmployeeId, EmployeeName, LocationId))
    End Sub
End Class
