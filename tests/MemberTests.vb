''' <summary>
''' Tests member management on the shared database: saving new and existing members, validation
''' messages, lookups by code and id, the device command queue in DeviceMembers, photos kept as a
''' single AI face, location-filtered listings and deletion. Members are saved through
''' AddUpdateMember, and its error message is the result checked; a MemberId of "0" means a new
''' member, and the saved object then carries its assigned id. DeviceMembers rows are commands
''' waiting for a device server, so tests mark them "Success" to stand for pickup before checking
''' whether a later save queues a new command. Every code begins with "EMM-" so that listings can
''' ignore other tests' rows.
''' </summary>
<Collection("Database")>
Public Class MemberTests

    ''' <summary>
    ''' Builds a member with an empty RFID number; MemberId defaults to "0" so the save inserts,
    ''' while passing an existing id turns the save into an update.
    ''' </summary>
    Private Shared Function NewMember(ByVal Code As String, ByVal Name As String, ByVal Locations As String, Optional ByVal MemberId As String = "0") As Member
        Return New Member With {.MemberId = MemberId, .MemberCode = Code, .MemberName = Name, .Location = Locations, .MemberRFIDNumber = ""}
    End Function

    ''' <summary>
    ''' ForValidation runs the checks only; the tests show that nothing is stored and nothing is
    ''' queued when it is set.
    ''' </summary>
    Private Shared Function Save(ByVal objMember As Member, Optional ByVal ForValidation As Boolean = False) As String
        Dim objError As New ErrorObj
        MemberManagement.AddUpdateMember(objMember, objError, ForValidation)
        Return objError.Message
    End Function

    ''' <summary>
    ''' Each queued command comes back as "Command/Status", one string per DeviceMembers row of the
    ''' member, so a single device at the member's locations yields a one-element array.
    ''' </summary>
    Private Shared Function Queue(ByVal MemberId As String) As String()
        Return DatabaseFixture.Query("select Command, Status from DeviceMembers where MemberId=" & MemberId).Rows.Cast(Of DataRow).Select(Function(r) CStr(r(0)) & "/" & CStr(r(1))).ToArray()
    End Function

    Private Shared Sub MarkTaken(ByVal MemberId As String)
        ' The device server marks the rows as taken.
        DatabaseFixture.Execute("update DeviceMembers set Status='Success' where MemberId=" & MemberId)
    End Sub

    ''' <summary>
    ''' Takes a plain IEnumerable so it serves both a DataView and a DataRowCollection; each item is
    ''' read late-bound by column name, and only "EMM-" codes are kept.
    ''' </summary>
    Private Shared Function Codes(ByVal Rows As IEnumerable) As String()
        Return Rows.Cast(Of Object).Select(Function(r) CStr(r("MemberCode"))).Where(Function(c) c.StartsWith("EMM-")).ToArray()
    End Function

    <Fact>
    Public Sub MembersAreAddedUpdatedAndFoundByCodeAndId()
        Dim objMira As Member = NewMember("EMM-A1", "Mira", "EMM-L1,EMM-L2")
        objMira.ExpiryTo = "2031-01-31"
        objMira.MemberDevicePassword = "4321"
        Dim objOmar As Member = NewMember("EMM-A2", "Omar", "EMM-L2")
        Assert.Equal("", Save(objMira))
        Assert.Equal("", Save(objOmar))
        Dim objError As New ErrorObj
        ' The id comes back as a string, and an unknown code gives an empty string rather than an
        ' error.
        Assert.Equal(objMira.MemberId, MemberManagement.GetMemberIdByCode("EMM-A1", objError))
        Assert.Equal("EMM-A2", MemberManagement.GetMemberCodeById(objOmar.MemberId, objError))
        Assert.Equal("", MemberManagement.GetMemberIdByCode("EMM-NONE", objError))
        Dim objRow As DataRow = MemberManagement.GetMemberDetails("EMM-A1", objError).Rows(0)
        ' Role and ExpiryFrom were left unset and come back with stored defaults, while the given
        ' ExpiryTo is kept.
        Assert.Equal({"Mira", "EMM-L1,EMM-L2", "Normal User", "2000-01-01", "2031-01-31"}, {objRow("MemberName"), objRow("Location"), objRow("Role"), objRow("ExpiryFrom"), objRow("ExpiryTo")})
        ' The first listed location becomes the AttendanceLocation, and the code is split into its
        ' text prefix and trailing number: "EMM-A1" gives "EMM-A" and 1.
        Assert.Equal({"EMM-L1", "4321", "EMM-A", "1"}, DatabaseFixture.Query("select AttendanceLocation, MemberDevicePassword, StringCode, NumericCode from Members where MemberCode='EMM-A1'").Rows(0).ItemArray.Select(Function(v) v.ToString).ToArray())

        ' Same MemberId with a new code, name, single location and role; password and expiry are
        ' left unset on this object.
        Dim objUpdate As Member = NewMember("EMM-A3", "Mira S", "EMM-L2", objMira.MemberId)
        objUpdate.Role = "Admin User"
        Assert.Equal("", Save(objUpdate))
        objRow = MemberManagement.GetMemberDetails("EMM-A3", objError).Rows(0)
        ' The unset ExpiryTo on update is replaced by the default end value instead of keeping the
        ' earlier one.
        Assert.Equal({"Mira S", "EMM-L2", "Admin User", "3000-01-01"}, {objRow("MemberName"), objRow("Location"), objRow("Role"), objRow("ExpiryTo")})
        ' The new code is split again ("EMM-A3" gives 3), AttendanceLocation moves to EMM-L2, and
        ' the stored password survives although the update object had none.
        Assert.Equal({"EMM-L2", "4321", "EMM-A", "3"}, DatabaseFixture.Query("select AttendanceLocation, MemberDevicePassword, StringCode, NumericCode from Members where MemberId=" & objMira.MemberId).Rows(0).ItemArray.Select(Function(v) v.ToString).ToArray())
        Assert.Equal("", objError.Message)
    End Sub

    <Fact>
    Public Sub InvalidMembersAreRefused()
        ' This first save succeeds so the duplicate case below has a member to collide with; each
        ' later case changes one field from this valid shape.
        Assert.Equal("", Save(NewMember("EMM-V1", "Vera", "EMM-VL")))
        Assert.Equal("Please enter Member Full Name.", Save(NewMember("EMM-V2", "", "EMM-VL")))
        Assert.Equal("Please enter Member Full Name with less than 250 characters.", Save(NewMember("EMM-V2", New String("n"c, 251), "EMM-VL")))
        Assert.Equal("Please enter Member Code .", Save(NewMember(" ", "Vera", "EMM-VL")))
        Assert.Equal("Please enter Location .", Save(NewMember("EMM-V2", "Vera", " ")))
        ' An empty entry between commas makes the list invalid even though the other codes are
        ' fine.
        Assert.Equal("Please enter valid Locations.", Save(NewMember("EMM-V2", "Vera", "EMM-VL,,EMM-VX")))
        Assert.Equal("Member Code Can't be '0'.", Save(NewMember("0", "Vera", "EMM-VL")))
        ' Special characters are checked in the name as well as in the code.
        Assert.Equal("Special characters are not allowed. [  ] ' ! @ % #", Save(NewMember("EMM-V2", "Vera!", "EMM-VL")))
        Assert.Equal("Member Code or Device Code already exists.", Save(NewMember("EMM-V1", "Other", "EMM-VL")))
        ' EMM-V2 passes every check when only validated, and the count below shows that no row was
        ' stored.
        Assert.Equal("", Save(NewMember("EMM-V2", "Vera", "EMM-VL"), True))
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from Members where MemberCode='EMM-V2'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub DeviceAccessIsQueuedForTheDevicesAtTheMembersLocations()
        ' The device sits at EMM-QD, one of the member's two locations, so saving the member
        ' queues exactly one command, for this device.
        DatabaseFixture.Execute("insert into Devices (DeviceName, SerialNumber, Location) values ('EMM-SN1','EMM-SN1','EMM-QD')")
        ' A validation-only save of a new member queues nothing.
        Assert.Equal("", Save(NewMember("EMM-Q2", "Checked", "EMM-QP,EMM-QD"), True))
        ' The validated member was never saved, so an empty queue for id "0" shows the
        ' validation-only save queued nothing.
        Assert.Empty(Queue("0"))
        Dim objMember As Member = NewMember("EMM-Q1", "Queued", "EMM-QP,EMM-QD")
        Assert.Equal("", Save(objMember))
        Dim Id As String = objMember.MemberId
        Assert.Equal({"Add/Pending"}, Queue(Id))
        MarkTaken(Id)
        ' Saving unchanged data after the device has taken the command leaves the Success row
        ' alone instead of queuing again.
        Assert.Equal("", Save(NewMember("EMM-Q1", "Queued", "EMM-QP,EMM-QD", Id)))
        Assert.Equal({"Add/Success"}, Queue(Id))
        Dim objCard As Member = NewMember("EMM-Q1", "Queued", "EMM-QP,EMM-QD", Id)
        objCard.MemberRFIDNumber = "5566"
        ' A new RFID number is a change the devices need, so the existing row goes back to
        ' Add/Pending; there is still only one row.
        Assert.Equal("", Save(objCard))
        Assert.Equal({"Add/Pending"}, Queue(Id))

        MarkTaken(Id)
        ' Dropping EMM-QD takes the member off that location's device, so the row turns into a
        ' Delete command.
        Assert.Equal("", Save(NewMember("EMM-Q1", "Queued", "EMM-QP", Id)))
        Assert.Equal({"Delete/Pending"}, Queue(Id))
        ' This save carried an empty RFID number, yet the stored card number stays, so an empty
        ' value does not clear it.
        Assert.Equal("5566", DatabaseFixture.Query("select MemberRFIDNumber from Members where MemberId=" & Id).Rows(0)(0))
        ' A new code alone re-queues the devices with that code.
        objCard.Location = "EMM-QP,EMM-QD"
        Assert.Equal("", Save(objCard))
        MarkTaken(Id)
        objCard = NewMember("EMM-Q3", "Queued", "EMM-QP,EMM-QD", Id)
        objCard.MemberRFIDNumber = "5566"
        Assert.Equal("", Save(objCard))
        Assert.Equal({"Add/Pending"}, Queue(Id))
        ' The queued row carries the new member code.
        Assert.Equal("EMM-Q3", DatabaseFixture.Query("select MemberCode from DeviceMembers where MemberId=" & Id).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub PhotoIsKeptAsOneAIFaceAndSentToTheDevices()
        DatabaseFixture.Execute("insert into Devices (DeviceName, SerialNumber, Location) values ('EMM-SN2','EMM-SN2','EMM-PL')")
        Dim objMember As Member = NewMember("EMM-P1", "Photo", "EMM-PL")
        Assert.Equal("", Save(objMember))
        MarkTaken(objMember.MemberId)
        Dim objError As New ErrorObj
        ' A member with no stored biometrics gives a bare ",".
        Assert.Equal(",", MemberManagement.GetMemberBiometricList("EMM-P1", objError))
        ' Two photos are saved in turn; only the last one is kept as the AI face, and the list
        ' shows AI once.
        For Each Face As String In {"face-1", "face-2"}
            objMember.Photo = Face
            MemberManagement.UpdateMemberPhoto(objMember, objError)
        Next
        Assert.Equal("", objError.Message)
        Assert.Equal("face-2", MemberManagement.GetMemberAIFace("EMM-P1", objError))
        Assert.Equal(",AI,", MemberManagement.GetMemberBiometricList("EMM-P1", objError))
        ' An unknown member code gives an empty face rather than an error.
        Assert.Equal("", MemberManagement.GetMemberAIFace("EMM-P2", objError))
        ' The photo update queues a fresh Add for the member's device after the earlier command
        ' was marked taken.
        Assert.Equal({"Add/Pending"}, Queue(objMember.MemberId))
    End Sub

    <Fact>
    Public Sub ListsMatchWholeLocationCodesInOrder()
        ' EMM-FL2 shares the text EMM-FL but is a different code, so it shows whether the filter
        ' matches whole codes.
        Assert.Equal("", Save(NewMember("EMM-F10", "Ten", "EMM-FL")))
        Assert.Equal("", Save(NewMember("EMM-F2", "Two", "EMM-FX,EMM-FL")))
        Assert.Equal("", Save(NewMember("EMM-F3", "Three", "EMM-FL2")))
        Dim objError As New ErrorObj
        Dim objView As DataView = Nothing
        MemberManagement.GetMemberDetailsWithFilterExperession(objView, "EMM-FL", objError)
        ' EMM-F2 comes before EMM-F10 although it was saved later, which matches ordering by the
        ' number after the prefix rather than by text, where "EMM-F10" would come first.
        Assert.Equal({"EMM-F2", "EMM-F10"}, Codes(objView))
        ' The member's full location list is returned, not only the matching code.
        Assert.Equal("EMM-FX,EMM-FL", objView(0)("Location"))
        ' "desc" reverses the order.
        MemberManagement.GetMemberDetailsWithFilterExperession(objView, "EMM-FL", objError, "desc")
        Assert.Equal({"EMM-F10", "EMM-F2"}, Codes(objView))
        ' An empty filter lists members at every location, ordered 2, 3, 10.
        MemberManagement.GetMemberDetailsWithFilterExperession(objView, "", objError)
        Assert.Equal({"EMM-F2", "EMM-F3", "EMM-F10"}, Codes(objView).Where(Function(c) c.StartsWith("EMM-F")).ToArray())
        Dim objDt As New DataTable
        ' GetMemberCodes fills the passed table with the members at the given location only.
        MemberManagement.GetMemberCodes(objDt, "EMM-FL2", objError)
        Assert.Equal({"EMM-F3"}, Codes(objDt.Rows))
        Assert.Equal("", objError.Message)
    End Sub

    <Fact>
    Public Sub DeleteRemovesTheMemberWithItsLogsAndQueuesDeviceDeletes()
        DatabaseFixture.Execute("insert into Devices (DeviceName, SerialNumber, Location) values ('EMM-SN3','EMM-SN3','EMM-DL')")
        ' Logs go straight into DeviceLogs: three for EMM-D1, the last one second past the upper
        ' bound used below, and one for EMM-D2 that must survive the delete.
        DatabaseFixture.Execute("insert into DeviceLogs (DeviceId, MemberCode, LogDate, Direction) values (1,'EMM-D1','2024-03-01 08:00:00','in'), (1,'EMM-D1','2024-03-02 18:00:00','out'), (1,'EMM-D1','2024-03-02 18:00:01','in'), (1,'EMM-D2','2024-03-01 09:00:00','in')")
        Dim objMember As Member = NewMember("EMM-D1", "Leaving", "EMM-DL")
        Assert.Equal("", Save(objMember))
        MarkTaken(objMember.MemberId)
        Dim objError As New ErrorObj
        ' A photo is added so the delete below has one to remove along with the member.
        objMember.Photo = "face"
        MemberManagement.UpdateMemberPhoto(objMember, objError)
        ' Both bounds are inclusive: the 08:00:00 and 18:00:00 rows are returned and the row one
        ' second later is not.
        Dim objLogs As DataTable = MemberManagement.GetMemberDeviceLogs("2024-03-01 08:00:00", "2024-03-02 18:00:00", "EMM-D1", objError)
        Assert.Equal({"in", "out"}, objLogs.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Direction"))).ToArray())

        ' Deleting by code removes the member, its biometric rows and its device logs, and queues
        ' a Delete for its device.
        MemberManagement.DeleteMember("EMM-D1", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("", MemberManagement.GetMemberIdByCode("EMM-D1", objError))
        Assert.Equal(0, DatabaseFixture.Query("select (select count(*) from MembersBio where MemberCode='EMM-D1') + (select count(*) from DeviceLogs where MemberCode='EMM-D1')").Rows(0)(0))
        Assert.Equal(1, DatabaseFixture.Query("select count(*) from DeviceLogs where MemberCode='EMM-D2'").Rows(0)(0))
        Assert.Equal({"Delete/Pending"}, Queue(objMember.MemberId))
    End Sub
End Class
