''' <summary>
''' Exercises location management against the shared test database: creating and editing locations,
''' looking them up by code, validating codes, linking locations to users, employees and visitor
''' cards, and moving holidays, shift types and devices onto a location. Each test uses its own LOC-
''' codes and filters its queries by them, because rows written by other tests in the "Database"
''' collection stay in the same tables. Several calls create an unknown location code on the fly, so
''' later lookups by code can find locations that no test added directly.
''' </summary>
<Collection("Database")>
Public Class LocationTests

    ''' <summary>
    ''' Adds through the add-or-update path with Id "0", which marks the location as new, and fails
    ''' the calling test unless the message comes back empty; the returned object then carries the
    ''' database-assigned id, which the later comparison with GetLocationId relies on.
    ''' </summary>
    Friend Shared Function AddLocation(ByVal Code As String, ByVal Description As String) As Location
        Dim objLocation As New Location With {.Id = "0", .Code = Code, .Description = Description}
        Dim objError As New ErrorObj
        LocationManagement.AddUpdateLocation(objLocation, objError)
        Assert.Equal("", objError.Message)
        Return objLocation
    End Function

    <Fact>
    Public Sub LocationsAreAddedListedAndFoundByCode()
        Dim objNorth As Location = AddLocation("LOC-N", "North gate")
        Dim objSouth As Location = AddLocation("LOC-S", "South gate\B")
        Dim objError As New ErrorObj
        Dim objDt As New DataTable
        LocationManagement.GetLocations(objDt, objError)
        Assert.Equal("", objError.Message)
        ' The filter keeps only this test's two codes and sorts by Code, so the descriptions line
        ' up North then South whatever other rows exist; the backslash in the second description
        ' must come back unchanged.
        Dim Rows() As DataRow = objDt.Select("Code in ('LOC-N','LOC-S')", "Code")
        Assert.Equal({"North gate", "South gate\B"}, Rows.Select(Function(r) CStr(r("Description"))).ToArray())
        Assert.Equal(CInt(objSouth.Id), LocationManagement.GetLocationId("LOC-S", objError))
        ' An unknown code yields 0 rather than an error, which is how later tests confirm a
        ' location is gone.
        Assert.Equal(0, LocationManagement.GetLocationId("LOC-NONE", objError))
        ' A quoted, comma-separated pair of existing codes is found, while a list that includes
        ' the unknown LOC-NONE is not.
        Assert.True(LocationManagement.LocationExists("'LOC-N','LOC-S'", "", "", objError))
        Assert.False(LocationManagement.LocationExists("LOC-N,LOC-NONE", "", "", objError))

        ' The object still holds its assigned Id, so AddUpdateLocation updates the existing row
        ' instead of inserting a second one.
        objNorth.Description = "North gate 2"
        LocationManagement.AddUpdateLocation(objNorth, objError)
        Assert.Equal("North gate 2", DatabaseFixture.Query("select Description from Locations where Code='LOC-N'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub InvalidOrDuplicateCodesAreRefused()
        Dim objError As New ErrorObj
        ' A code of only whitespace is refused as blank, a 51-character code as too long and a
        ' code with '#' for its special character; each call replaces the message left by the
        ' previous one.
        LocationManagement.AddLocation(New Location With {.Id = "0", .Code = " "}, objError)
        Assert.Equal("Please enter Code.", objError.Message)
        LocationManagement.AddLocation(New Location With {.Id = "0", .Code = New String("x"c, 51)}, objError)
        Assert.Equal("Please enter Code with less than 50 characters.", objError.Message)
        LocationManagement.AddLocation(New Location With {.Id = "0", .Code = "LOC#1"}, objError)
        Assert.Equal("Special characters are not allowed. [  ] ' ! @ % #", objError.Message)

        Dim objFirst As Location = AddLocation("LOC-DUP", "")
        Dim objSecond As New Location With {.Id = "0", .Code = "LOC-DUP"}
        ' The duplicate is refused, yet the existing row's Id is still written into the passed
        ' object, and the count below confirms that only one row exists.
        LocationManagement.AddLocation(objSecond, objError)
        Assert.Equal("Location Code already exists.", objError.Message)
        Assert.Equal(objFirst.Id, objSecond.Id)
        Assert.Equal(1, DatabaseFixture.Query("select count(*) from Locations where Code='LOC-DUP'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub UsersAreLimitedToTheirLinkedLocations()
        AddLocation("LOC-U1", "")
        Dim objError As New ErrorObj
        ' LOC-U2 is unknown and is created on the way.
        LocationManagement.AddUserLocations("901", "LOC-U1,LOC-U2", objError)
        Assert.Equal("", objError.Message)
        Dim objDt As New DataTable
        ' The user-location argument names one of the user's locations, yet the result holds every
        ' location linked to user 901.
        LocationManagement.GetLocationsByUserId(objDt, "LOC-U1", "901", objError)
        Assert.Equal({"LOC-U1", "LOC-U2"}, objDt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Code"))).ToArray())
        ' With a user id the code is checked against that user's links: 901 is linked to LOC-U2
        ' and 902 has none, so the same code is found for one and not the other.
        Assert.True(LocationManagement.LocationExists("LOC-U2", "LOC-U1", "901", objError))
        Assert.False(LocationManagement.LocationExists("LOC-U2", "LOC-U1", "902", objError))

        ' A new list replaces the old links.
        LocationManagement.AddUserLocations("901", "LOC-U2", objError)
        ' A fresh table keeps rows from the first listing out of the second.
        objDt = New DataTable
        LocationManagement.GetLocationsByUserId(objDt, "LOC-U2", "901", objError)
        Assert.Equal({"LOC-U2"}, objDt.Rows.Cast(Of DataRow).Select(Function(r) CStr(r("Code"))).ToArray())
    End Sub

    <Fact>
    Public Sub EmployeeAndVisitorCardLinksKeepTheirSettingsAndGoWithTheLocation()
        Dim objLocation As Location = AddLocation("LOC-E1", "")
        Dim objError As New ErrorObj
        LocationManagement.AddLocationEmployees("801", "LOC-E1", objError)
        EmployeeManagement.UpdateEmployeeLocationSettings("LOC-E1", "801", "door=2", objError)
        ' Re-adding the employee with a longer list keeps the existing LOC-E1 link with the
        ' settings saved just before and adds a link for LOC-E2, which is created as a location on
        ' the way.
        LocationManagement.AddLocationEmployees("801", "LOC-E1,LOC-E2", objError)
        LocationManagement.AddLocationVisitorCards("701", "LOC-E1", objError)
        Assert.Equal("", objError.Message)
        ' Rows are ordered by location code, so row 0 is LOC-E1 and row 1 is LOC-E2.
        Dim objDt As DataTable = DatabaseFixture.Query("select l.Code, e.Settings from LocationEmployees e join Locations l on l.Id = e.LocationId where e.EmployeeId=801 order by l.Code")
        Assert.Equal("door=2", objDt.Rows(0)("Settings"))
        Assert.Equal("LOC-E2", objDt.Rows(1)("Code"))
        Assert.Equal(1, DatabaseFixture.Query("select count(*) from LocationVisitorCards where VisitorCardId=701").Rows(0)(0))

        ' Deleting the location also removes its employee links, and afterwards its code no longer
        ' resolves to an id.
        LocationManagement.DeleteLocation(objLocation.Id, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from LocationEmployees where LocationId=" & objLocation.Id).Rows(0)(0))
        Assert.Equal(0, LocationManagement.GetLocationId("LOC-E1", objError))
    End Sub

    <Fact>
    Public Sub HolidaysShiftTypesAndDevicesAreMovedToALocation()
        Dim objError As New ErrorObj
        Dim objHoliday As New Holiday With {.Id = "0", .HolidayDate = "2033-01-26", .Name = "LOC Holiday", .LocationId = "0"}
        HolidayManagement.AddUpdateHoliday(objHoliday, objError)
        Dim objShiftType As New ShiftType With {.Id = "0", .Code = "LH", .Name = "LOC shift", .BeginTime = "09:00", .EndTime = "17:00", .PartialDay = "", .FullDayDuration = "480", .PunchBeginBefore = "60", .PunchEndAfter = "240"}
        ShiftTypeManagement.AddUpdateShiftType(objShiftType, objError)
        ' The device is inserted directly, and its generated DeviceId is read back by serial
        ' number.
        DatabaseFixture.Execute("insert into Devices (DeviceName, SerialNumber) values ('LOC reader', 'LOC-SN1')")
        Dim DeviceId As String = DatabaseFixture.Query("select DeviceId from Devices where SerialNumber='LOC-SN1'").Rows(0)(0)
        Assert.Equal("", objError.Message)

        ' LOC-H is unknown and is created on the way.
        LocationManagement.UpdateHolidayLocation(objHoliday.Id, "LOC-H", objError)
        LocationManagement.UpdateShiftTypeLocation(objShiftType.Id, "LOC-H", objError)
        Dim LocationId As Integer = LocationManagement.GetLocationId("LOC-H", objError)
        ' Holidays and shift types are moved by location code, but the device is moved by numeric
        ' id, so the id is resolved from the code first.
        LocationManagement.UpdateDeviceLocation(DeviceId, LocationId, objError)
        Assert.Equal("", objError.Message)
        ' A single row of three scalar subqueries reads all three LocationId columns at once,
        ' converted to integers for comparison.
        Assert.Equal({LocationId, LocationId, LocationId}, DatabaseFixture.Query("select (select LocationId from Holidays where Id=" & objHoliday.Id & "), (select LocationId from ShiftTypes where Id=" & objShiftType.Id & "), (select LocationId from Devices where DeviceId=" & DeviceId & ")").Rows(0).ItemArray.Select(Function(v) CInt(v)).ToArray())

        ' An empty code detaches the holiday, leaving LocationId 0.
        LocationManagement.UpdateHolidayLocation(objHoliday.Id, "", objError)
        Assert.Equal(0, DatabaseFixture.Query("select LocationId from Holidays where Id=" & objHoliday.Id).Rows(0)(0))
        ' A location that still holds a device is refused for deletion with this message.
        LocationManagement.DeleteLocation(LocationId, objError)
        Assert.Equal("Devices exists in this Location.", objError.Message)
    End Sub
End Class
