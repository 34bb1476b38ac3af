''' <summary>
''' Exercises visitor cards, visitor desks and visitor logs against the shared test database, each
''' test building its own locations through AddLocation. Most calls take a location list and a user
''' id: empty values mean no restriction, while a list with a user id limits work to locations that
''' are both in the list and linked to that user through AddUserLocations. Listings come back sorted
''' by name, so data is added out of order to show it.
''' </summary>
<Collection("Database")>
Public Class VisitorTests

    Private Shared Function AddLocation(ByVal Code As String) As String
        ' Id "0" marks a new location; AddUpdateLocation writes the new id back into the object,
        ' which is returned as the id.
        Dim objLocation As New Location With {.Id = "0", .Code = Code}
        LocationManagement.AddUpdateLocation(objLocation, New ErrorObj)
        Return objLocation.Id
    End Function

    Private Shared Function AddCard(ByVal Name As String, ByVal Location As String, ByVal LocationId As String) As VisitorCard
        ' The card number is derived from the name, and ExpiryTo is left empty to show how an open
        ' end is stored.
        Dim objCard As New VisitorCard With {.Name = Name, .Location = Location, .LocationId = LocationId, .CardNumber = Name & "-no", .ExpiryFrom = "2024-03-01 08:00", .ExpiryTo = ""}
        Dim objError As New ErrorObj
        ' No location list or user id, so no access check applies.
        VisitorCardManagement.AddUpdateVisitorCard(objCard, False, "", "", objError)
        Assert.Equal("", objError.Message)
        Return objCard
    End Function

    <Fact>
    Public Sub VisitorCardsAreAddedListedUpdatedAndDeleted()
        Dim LocationId As String = AddLocation("V4B-C1"), LocationId2 As String = AddLocation("V4B-C2")
        Dim objB As VisitorCard = AddCard("V4B card B", "V4B-C1", LocationId)
        Dim objA As VisitorCard = AddCard("V4B card A", "V4B-C1", LocationId)
        AddCard("V4B card D", "V4B-C2", LocationId2)
        Dim objError As New ErrorObj
        Dim objView As DataView = Nothing
        ' Card B was added before A, yet A comes first, and card D at the other location is left
        ' out.
        Assert.Equal("", VisitorCardManagement.GetVisitorCards(objView, LocationId, "", "", objError))
        Assert.Equal({"V4B card A", "V4B card B"}, objView.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))).ToArray())
        ' The "yyyy-MM-dd HH:mm" start comes back with seconds and a "T", and the empty end date
        ' comes back as 3000-01-01.
        Assert.Equal({"2024-03-01T08:00:00", "3000-01-01", "V4B-C1"}, {objView(0)("ExpiryFrom"), objView(0)("ExpiryTo"), objView(0)("VisitorLocation")})
        Assert.Equal(1, DatabaseFixture.Query("select count(*) from LocationVisitorCards where VisitorCardId=" & objA.Id).Rows(0)(0))

        objA.Name = "V4B card A2"
        ' An empty card number on update keeps the stored one, as the next check shows.
        objA.CardNumber = ""
        VisitorCardManagement.AddUpdateVisitorCard(objA, False, "", "", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"V4B card A2", "V4B card A-no"}, DatabaseFixture.Query("select Name, CardNumber from VisitorCards where Id=" & objA.Id).Rows(0).ItemArray)

        ' Renaming A to B's name collides, so names must be unique.
        objA.Name = "V4B card B"
        VisitorCardManagement.AddUpdateVisitorCard(objA, False, "", "", objError)
        Assert.Equal("Visitor Card already exists.", objError.Message)
        ' objError is not reset between these calls; each validation message replaces the last.
        VisitorCardManagement.AddUpdateVisitorCard(New VisitorCard With {.Name = " ", .Location = "V4B-C1"}, False, "", "", objError)
        Assert.Equal("Please enter Name.", objError.Message)
        ' The list names V4B-C1, but user 9404 has no link to it yet, so the card is refused.
        VisitorCardManagement.AddUpdateVisitorCard(New VisitorCard With {.Name = "V4B card C", .Location = "V4B-C1"}, False, "V4B-C1", "9404", objError)
        Assert.Equal("Location not accessible.", objError.Message)

        objError = New ErrorObj
        ' Deleting is refused for the same reason until the user is linked to the location below.
        VisitorCardManagement.DeleteVisitorCard(objB.Id, "V4B-C1", "9404", objError)
        Assert.Equal("Visitor Card not accessible.", objError.Message)
        objError = New ErrorObj
        LocationManagement.AddUserLocations("9404", "V4B-C1", objError)
        ' LocationId "0" lists every location the user may reach: cards B and A2 at V4B-C1, while
        ' D at V4B-C2 stays out.
        Assert.Equal("", VisitorCardManagement.GetVisitorCards(objView, "0", "V4B-C1", "9404", objError))
        Assert.Equal(2, objView.Count)
        ' A location outside the list gives no rows rather than an error.
        Assert.Equal("", VisitorCardManagement.GetVisitorCards(objView, LocationId2, "V4B-C1", "9404", objError))
        Assert.Equal(0, objView.Count)
        ' Access is changed by location code, which moves the card's single link row to V4B-C2.
        objA.Location = "V4B-C2"
        VisitorCardManagement.UpdateVisitorCardAccess(objA, "", "", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(CLng(LocationId2), DatabaseFixture.Query("select LocationId from LocationVisitorCards where VisitorCardId=" & objA.Id).Rows(0)(0))

        ' Now that the user is linked to V4B-C1, the same delete succeeds and removes the link row
        ' too.
        VisitorCardManagement.DeleteVisitorCard(objB.Id, "V4B-C1", "9404", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from VisitorCards where Id=" & objB.Id).Rows(0)(0))
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from LocationVisitorCards where VisitorCardId=" & objB.Id).Rows(0)(0))
    End Sub

    <Fact>
    Public Sub VisitorDesksAreKeptAndLogIn()
        Dim LocationId As String = AddLocation("V4B-D1")
        Dim objError As New ErrorObj
        ' Desks are added in reverse name order; the last character of the name supplies the digit
        ' in UUID, login name and password.
        For Each Name As String In {"V4B desk 2", "V4B desk 1"}
            VisitorDeskManagement.AddUpdateVisitorDesk(New VisitorDesk With {.UUID = "V4B" & Name.Last(), .Name = Name, .LoginName = "v4b" & Name.Last(), .LocationId = LocationId, .Password = "pw" & Name.Last()}, objError)
            Assert.Equal("", objError.Message)
        Next
        Dim objView As DataView = Nothing
        VisitorDeskManagement.GetVisitorDesks(objView, LocationId, "", "", objError)
        Assert.Equal({"V4B desk 1", "V4B desk 2"}, objView.Cast(Of DataRowView).Select(Function(r) CStr(r("Name"))).ToArray())
        ' After sorting by name, index 1 is desk 2.
        Dim Desk2Id As String = objView(1)("Id")
        LocationManagement.AddUserLocations("9405", "V4B-D2", objError)
        ' User 9405 is linked only to V4B-D2, so the desks at V4B-D1 are hidden.
        VisitorDeskManagement.GetVisitorDesks(objView, LocationId, "V4B-D2", "9405", objError)
        Assert.Equal(0, objView.Count)

        Dim DeskId As String = "", DeskName As String = "", DeskLocationId As String = ""
        Assert.Equal("", VisitorDeskManagement.GetLoginDetails("V4B1", "v4b1", "pw1", DeskId, DeskName, DeskLocationId))
        Assert.Equal({"V4B desk 1", LocationId}, {DeskName, DeskLocationId})
        ' Desk 1's login name and password with desk 2's UUID fail, so all three must belong to
        ' the same desk.
        Assert.Equal("Invalid Login Details.", VisitorDeskManagement.GetLoginDetails("V4B2", "v4b1", "pw1", "", "", ""))

        ' An empty password on update keeps the existing one, as the next check confirms.
        VisitorDeskManagement.AddUpdateVisitorDesk(New VisitorDesk With {.Id = DeskId, .UUID = "V4B1", .Name = "V4B desk 1b", .LoginName = "v4b1", .LocationId = LocationId, .Password = ""}, objError)
        Assert.True(VisitorDeskManagement.IsCorrectPassword(DeskId, "pw1", objError))
        VisitorDeskManagement.ChangePassword(DeskId, "pw1b", objError)
        Assert.False(VisitorDeskManagement.IsCorrectPassword(DeskId, "pw1", objError))
        Assert.Equal("", VisitorDeskManagement.GetLoginDetails("V4B1", "v4b1", "pw1b", DeskId, DeskName, DeskLocationId))
        Assert.Equal("V4B desk 1b", DeskName)

        ' "V4B-TOO-LONG" is 12 characters, over the UUID limit.
        VisitorDeskManagement.AddUpdateVisitorDesk(New VisitorDesk With {.UUID = "V4B-TOO-LONG", .Name = "V4B desk 3", .LoginName = "v4b3", .LocationId = LocationId}, objError)
        Assert.Equal("Please enter UUID with less than 10 characters.", objError.Message)
        ' LocationId "0" counts as no location chosen.
        VisitorDeskManagement.AddUpdateVisitorDesk(New VisitorDesk With {.UUID = "V4B3", .Name = "V4B desk 3", .LoginName = "v4b3", .LocationId = "0"}, objError)
        Assert.Equal("Please select Location.", objError.Message)

        objError = New ErrorObj
        ' The list covers only V4B-D2, not the desk's location, so the delete is refused.
        VisitorDeskManagement.DeleteVisitorDesk(DeskId, "V4B-D2", objError)
        Assert.Equal("No Permission.", objError.Message)
        objError = New ErrorObj
        VisitorDeskManagement.DeleteVisitorDesk(DeskId, "", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("Invalid Login Details.", VisitorDeskManagement.GetLoginDetails("V4B1", "v4b1", "pw1b", "", "", ""))
        ' The list is split on commas and matched without regard to case, so "v4b-d1" allows the
        ' delete.
        VisitorDeskManagement.DeleteVisitorDesk(Desk2Id, "V4B-D2,v4b-d1", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal("Invalid Login Details.", VisitorDeskManagement.GetLoginDetails("V4B2", "v4b2", "pw2", "", "", ""))
    End Sub

    <Fact>
    Public Sub VisitorLogsAreCheckedKeptAndListedByDateAndStatus()
        Dim objError As New ErrorObj
        Dim objEmployee As New Employee With {.EmployeeName = "Host Four", .EmployeeCode = "V4B-H1", .Location = "V4B-G1"}
        ' Adding the employee with a location code fills AttendanceLocationId, which the logs
        ' below use.
        EmployeeManagement.AddUpdateEmployee(objEmployee, True, "", "", objError)
        Assert.Equal("", objError.Message)
        Dim LocationId As String = objEmployee.AttendanceLocationId
        Dim Logs As New List(Of VisitorLog)
        ' The days are added in reverse, and Photo contains an apostrophe so the photo read below
        ' checks it is stored intact.
        For Each Day As String In {"2024-05-02", "2024-05-01"}
            Dim objLog As New VisitorLog With {.Name = "Guest " & Day, .ContactNumber = "555", .Email = "g@x.org", .Purpose = "Audit", .ToMeetCode = "V4B-H1",
                .Photo = "O'Brien-" & Day, .Company = "Acme", .Designation = "CPA", .VisitorCardId = "0", .InDate = Day & " 09:00", .OutDate = Day & " 17:00",
                .Remarks = "", .Status = "IN", .VisitorDeskId = "0", .LocationId = LocationId}
            ' AddVisitorLog writes the new log's Id back into the object, which the detail and
            ' photo calls need.
            VisitorLogsManagement.AddVisitorLog(objLog, objError)
            Assert.Equal("", objError.Message)
            Logs.Add(objLog)
        Next
        Logs(0).Status = "OUT"
        VisitorLogsManagement.UpdateVisitorLogById(Logs(0), objError)
        Assert.Equal("", objError.Message)

        Dim objDt As New DataTable
        ' The 05-02 log is now OUT, so the IN filter leaves the 05-01 log, with the host's name
        ' and the location code joined in.
        VisitorLogsManagement.GetVisitorLogs(objDt, LocationId, "", "", "2024-05-01", "2024-05-03", "IN", objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"Guest 2024-05-01|Host Four|V4B-G1"}, objDt.Rows.Cast(Of DataRow).Select(Function(r) r("Name") & "|" & r("ToMeet") & "|" & r("Location")).ToArray())
        ' A fresh table keeps rows from the previous fill from being counted.
        objDt = New DataTable
        ' User 9404 is never linked to V4B-G1 here, so listing across locations finds nothing even
        ' though the list names it.
        VisitorLogsManagement.GetVisitorLogs(objDt, "0", "V4B-G1", "9404", "2024-05-01", "2024-05-03", "", objError)
        Assert.Equal(0, objDt.Rows.Count)
        LocationManagement.AddUserLocations("9406", "V4B-G2", objError)
        ' User 9406 is linked only to V4B-G2, so the G1 logs are hidden.
        VisitorLogsManagement.GetVisitorLogs(objDt, LocationId, "V4B-G2", "9406", "2024-05-01", "2024-05-03", "", objError)
        Assert.Equal(0, objDt.Rows.Count)
        VisitorLogsManagement.GetVisitorLogDetails(Logs(0).Id, objDt)
        Assert.Equal({"OUT", "V4B-H1"}, {objDt.Rows(0)("Status"), objDt.Rows(0)("EmployeeCode")})
        Assert.Equal("O'Brien-2024-05-02", VisitorLogsManagement.GetVisitorLogPhoto(Logs(0).Id))

        Logs(1).ToMeetCode = "O'Brien"
        ' ValidateVisitorLog returns the message without saving; a host code that matches no
        ' employee is refused.
        Assert.Equal("Invalid To Meet value.", VisitorLogsManagement.ValidateVisitorLog(Logs(1)))
        Logs(1).ToMeetCode = "V4B-H1"
        ' Month 13 and day 45 cannot be parsed as a date.
        Logs(1).InDate = "2024-13-45"
        Assert.Equal("InValid In Date or Time.", VisitorLogsManagement.ValidateVisitorLog(Logs(1)))
        Logs(1).InDate = "2024-05-02 09:00"
        Logs(1).OutDate = "2024-05-01 09:00"
        ' The out date is a day before the in date, and the update reports it through objError.
        VisitorLogsManagement.UpdateVisitorLogById(Logs(1), objError)
        Assert.Equal("InValid In/Out Date or Time.", objError.Message)
        ' A name of a single space counts as empty.
        Logs(1).Name = " "
        VisitorLogsManagement.AddVisitorLog(Logs(1), objError)
        Assert.Equal("Please enter Visitor Name.", objError.Message)
    End Sub
End Class
