''' <summary>
''' Tests categories, verification types and shift types on the shared database. Categories are
''' created, edited, listed, soft-deleted and validated, with duplicates judged on both full and
''' short name. Shift types belong to one location or, with LocationId "0", to none, and what a
''' caller may list or delete depends on the location passed, the user's location and the locations
''' linked to that user. The helpers build fully valid objects, so each refused case changes one
''' field and the asserted message names the rule it breaks.
''' </summary>
<Collection("Database")>
Public Class OrganisationTests

    ''' <summary>
    ''' Every numeric and rule field holds a valid value, so a category from this helper passes
    ''' validation unless a test alters it; only the two names vary.
    ''' </summary>
    Private Shared Function NewCategory(ByVal FName As String, ByVal SName As String) As Category
        Return New Category With {.CategoryFName = FName, .CategorySName = SName, .MinOT = "30", .MaxOT = "240", .GraceTime = "10", .EarlyGoingGraceTime = "5", .HalfDayMins = "240", .AbsentDayMins = "120", .PHalfDayMins = "120", .PAbsentDayMins = "60", .OvertimeFormula = "OutPunch-ShiftEnd", .WeeklyOff1 = "0", .WeeklyOff2 = "6", .ContiousLateDay = "3", .MarkAsAbsentForLate = "1", .AbsentDayType = "Full", .MarkHalfDayLateMins = "90"}
    End Function

    ''' <summary>
    ''' Returns category short names with ids as "Id:Name", keeping only the two names this class
    ''' adds and deletes so that other categories in the database do not affect the comparison.
    ''' </summary>
    Private Shared Function CategoryNames() As String()
        Dim objList As New ArrayList, objError As New ErrorObj
        CategoryManagement.GetCategoryNamesList(objList, objError)
        Assert.Equal("", objError.Message)
        Return objList.Cast(Of RecordList).Where(Function(r) r.Name = "OT-Day" Or r.Name = "OT-Night").Select(Function(r) r.Id & ":" & r.Name).ToArray()
    End Function

    <Fact>
    Public Sub CategoriesAreAddedUpdatedListedAndDeleted()
        Dim objError As New ErrorObj
        Dim objDay As Category = NewCategory("OT Day staff", "OT-Day")
        Dim objNight As Category = NewCategory("OT Night staff", "OT-Night")
        ' AddCategory writes the new id back into each object, which the expected "Id:Name"
        ' strings use.
        CategoryManagement.AddCategory(objDay, objError)
        CategoryManagement.AddCategory(objNight, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({objDay.CategoryId & ":OT-Day", objNight.CategoryId & ":OT-Night"}, CategoryNames())

        objNight.CategoryFName = "OT Night shift staff"
        objNight.GraceTime = "15"
        ' The update is keyed by CategoryId, so the changed full name and grace time overwrite the
        ' row added above.
        CategoryManagement.UpdateCategoryById(objNight, objError)
        Assert.Equal("", objError.Message)
        ' GetCategoryDetailsById reads the id from the passed object and fills its other fields in
        ' place.
        Dim objRead As New Category With {.CategoryId = objNight.CategoryId}
        CategoryManagement.GetCategoryDetailsById(objRead, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({"OT Night shift staff", "OT-Night", "15", "30", "240", "OutPunch-ShiftEnd", "3", "1", "Full", "90", "6"},
                     {objRead.CategoryFName, objRead.CategorySName, objRead.GraceTime, objRead.MinOT, objRead.MaxOT, objRead.OvertimeFormula, objRead.ContiousLateDay, objRead.MarkAsAbsentForLate, objRead.AbsentDayType, objRead.MarkHalfDayLateMins, objRead.WeeklyOff2})
        Dim objView As DataView = Nothing
        ' The view comes back through the argument; turning it into a table allows a filter on
        ' full name.
        CategoryManagement.GetCategoryDetails(objView, objError)
        Assert.Equal(1, objView.ToTable().Select("CategoryFName='OT Night shift staff'").Length)

        ' The delete is soft: the row stays with both names prefixed "del_" and RecordStatus 0,
        ' and it drops out of the names list.
        CategoryManagement.DeleteCategoryById(objDay.CategoryId, objError)
        Assert.Equal("", objError.Message)
        Assert.Equal({objNight.CategoryId & ":OT-Night"}, CategoryNames())
        Dim objDeleted As DataRow = DatabaseFixture.Query("select CategoryFName, CategorySName, RecordStatus from Categories where CategoryId=" & objDay.CategoryId).Rows(0)
        Assert.Equal({"del_OT Day staff", "del_OT-Day", "0"}, {CStr(objDeleted(0)), CStr(objDeleted(1)), CStr(objDeleted(2))})
        ' The deleted names are free again.
        CategoryManagement.AddCategory(NewCategory("OT Day staff", "OT-Day"), objError)
        Assert.Equal("", objError.Message)
    End Sub

    <Fact>
    Public Sub InvalidOrDuplicateCategoriesAreRefused()
        Dim objError As New ErrorObj
        Dim objFirst As Category = NewCategory("OT Dup staff", "OT-Dup")
        CategoryManagement.AddCategory(objFirst, objError)
        Assert.Equal("", objError.Message)
        ' Each case pairs an otherwise valid category with the message its fault should produce;
        ' the short name "OT-" plus 48 x's is 51 characters, one over the limit, and the last case
        ' reuses the existing short name with a new full name.
        Dim Cases As New List(Of Tuple(Of Category, String)) From {
            Tuple.Create(NewCategory(" ", "OT-X"), "Please enter Category Name."),
            Tuple.Create(NewCategory(New String("c"c, 251), "OT-X"), "Please enter Category Name with less than 250 characters."),
            Tuple.Create(NewCategory("OT X", ""), "Please enter Short Name."),
            Tuple.Create(NewCategory("OT X!", "OT-X"), "Special characters are not allowed. [  ] ' ! @ % #"),
            Tuple.Create(NewCategory("OT X", "OT-" & New String("x"c, 48)), "Please enter Short Name with less than 50 characters."),
            Tuple.Create(NewCategory("OT X", "OT-X"), "Please enter Grace Time as a Numeric value."),
            Tuple.Create(NewCategory("OT Other", "OT-Dup"), "Category Full Name or Category Short Name already exists")}
        ' Cases(5) is the sixth pair, whose names are valid; only its grace time is made
        ' non-numeric, after construction.
        Cases(5).Item1.GraceTime = "ten"
        ' The same ErrorObj is reused; each refused add replaces the message, so each assertion
        ' sees only its own case.
        For Each Item In Cases
            CategoryManagement.AddCategory(Item.Item1, objError)
            Assert.Equal(Item.Item2, objError.Message)
        Next
        ' Renaming onto another category's name is refused; keeping its own name is not.
        Dim objSecond As Category = NewCategory("OT Dup two", "OT-Dup2")
        CategoryManagement.AddCategory(objSecond, objError)
        ' Giving the second category the first one's full name clashes on update, while re-saving
        ' the first with its own names passes because its own row is not counted.
        objSecond.CategoryFName = "OT Dup staff"
        CategoryManagement.UpdateCategoryById(objSecond, objError)
        Assert.Equal("Category Full Name or Category Short Name already exists", objError.Message)
        CategoryManagement.UpdateCategoryById(objFirst, objError)
        Assert.Equal("", objError.Message)
        ' None of the refused categories was stored.
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from Categories where CategorySName='OT-X' or CategoryFName='OT Other'").Rows(0)(0))
    End Sub

    <Fact>
    Public Sub VerificationTypesAreListed()
        Dim objError As New ErrorObj
        Dim objTable As New DataTable
        ' The error text is returned as well as set on objError; the table must have exactly the
        ' columns Code and Name, in that order.
        Assert.Equal("", VerificationTypesManagement.GetVerificationTypes(objTable, objError))
        Assert.Equal("", objError.Message)
        Assert.Equal({"Code", "Name"}, objTable.Columns.Cast(Of DataColumn).Select(Function(c) c.ColumnName).ToArray())
    End Sub

    ''' <summary>
    ''' Builds a full-day shift type with valid times and empty partial-day fields; LocationId "0"
    ''' makes it shared rather than tied to one location.
    ''' </summary>
    Private Shared Function NewShiftType(ByVal Code As String, ByVal LocationId As String) As ShiftType
        Return New ShiftType With {.Id = "0", .Code = Code, .Name = Code & " shift", .LocationId = LocationId, .BeginTime = "09:00", .EndTime = "17:00", .FullDayDuration = "480", .PartialDay = "", .PartialDayBeginTime = "", .PartialDayEndTime = "", .PartialDayDuration = "0", .PunchBeginBefore = "60", .PunchEndAfter = "240"}
    End Function

    ''' <summary>
    ''' Returns "Code@Location" for the three codes this class lists; Location holds the location
    ''' code, and ToString turns a shared type's missing value into an empty string, as in "O3@".
    ''' The call's result must convert to an empty string.
    ''' </summary>
    Private Shared Function ListShiftTypes(ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String) As String()
        Dim objView As DataView = Nothing, objError As New ErrorObj
        Assert.Equal("", CStr(ShiftTypeManagement.GetShiftTypes(objView, LocationId, UserLocation, UserId, objError)))
        Return objView.ToTable().Select("Code in ('O1','O2','O3')").Select(Function(r) CStr(r("Code")) & "@" & r("Location").ToString).ToArray()
    End Function

    <Fact>
    Public Sub ShiftTypesAreKeptPerLocation()
        Dim objError As New ErrorObj
        Dim objLocation As New Location With {.Id = "0", .Code = "OT-LOC1", .Description = ""}
        LocationManagement.AddUpdateLocation(objLocation, objError)
        ' Shift types take the location's numeric id, which AddUpdateLocation wrote back into
        ' objLocation.
        Dim objMorning As ShiftType = NewShiftType("O1", objLocation.Id)
        Dim objPartial As ShiftType = NewShiftType("O2", objLocation.Id)
        ' Naming a partial day requires its own begin time, end time and duration.
        objPartial.PartialDay = "Saturday"
        objPartial.PartialDayBeginTime = "09:00"
        objPartial.PartialDayEndTime = "13:00"
        objPartial.PartialDayDuration = "240"
        Dim objShared As ShiftType = NewShiftType("O3", "0")
        For Each objShiftType As ShiftType In {objMorning, objPartial, objShared}
            ShiftTypeManagement.AddUpdateShiftType(objShiftType, objError)
            Assert.Equal("", objError.Message)
        Next
        ' With an explicit location and no user, only that location's shift types are listed,
        ' without the shared one.
        Assert.Equal({"O1@OT-LOC1", "O2@OT-LOC1"}, ListShiftTypes(objLocation.Id, "", ""))
        LocationManagement.AddUserLocations("961", "OT-LOC1", objError)
        ' With location "0", user 961, linked to OT-LOC1, sees that location's types plus the
        ' shared one; 962 has no links and sees only the shared one.
        Assert.Equal({"O1@OT-LOC1", "O2@OT-LOC1", "O3@"}, ListShiftTypes("0", "OT-LOC1", "961"))
        Assert.Equal({"O3@"}, ListShiftTypes("0", "OT-LOC1", "962"))
        ' A user kept to another location who names OT-LOC1 gets none of its shift types.
        LocationManagement.AddUserLocations("964", "OT-LOC9", objError)
        Assert.Empty(ListShiftTypes(objLocation.Id, "OT-LOC9", "964"))

        ' Re-saving with its assigned Id updates the row; a type without a partial day keeps empty
        ' partial times and duration 0, while the partial type keeps its end time.
        objMorning.EndTime = "18:00"
        ShiftTypeManagement.AddUpdateShiftType(objMorning, objError)
        Assert.Equal("", objError.Message)
        Dim objRow As DataRow = DatabaseFixture.Query("select EndTime, PartialDayBeginTime, PartialDayDuration from ShiftTypes where Id=" & objMorning.Id).Rows(0)
        Assert.Equal({"18:00", "", "0"}, {CStr(objRow(0)), CStr(objRow(1)), CStr(objRow(2))})
        Assert.Equal("13:00", DatabaseFixture.Query("select PartialDayEndTime from ShiftTypes where Id=" & objPartial.Id).Rows(0)(0))

        ' A shared shift type may only be deleted by a user bound to no location.
        ShiftTypeManagement.DeleteShiftType(objShared.Id, "OT-LOC1", objError)
        Assert.Equal("No Permission.", objError.Message)
        objError = New ErrorObj
        ' A fresh ErrorObj means the check below covers only these two deletes: the location-bound
        ' type with a user location, and the shared type with none.
        ShiftTypeManagement.DeleteShiftType(objMorning.Id, "OT-LOC1", objError)
        ShiftTypeManagement.DeleteShiftType(objShared.Id, "", objError)
        Assert.Equal("", objError.Message)
        ' Only the partial type is left for user 961.
        Assert.Equal({"O2@OT-LOC1"}, ListShiftTypes("0", "OT-LOC1", "961"))
    End Sub

    <Fact>
    Public Sub InvalidOrDuplicateShiftTypesAreRefused()
        Dim objError As New ErrorObj
        Dim objLocation As New Location With {.Id = "0", .Code = "OT-LOC2", .Description = ""}
        LocationManagement.AddUpdateLocation(objLocation, objError)
        ' Seeds O4 at this location for the duplicate case.
        ShiftTypeManagement.AddShiftType(NewShiftType("O4", objLocation.Id), objError)
        Assert.Equal("", objError.Message)
        ' Each action breaks one field of a valid O5 template: "O55" is three characters, 101 n's
        ' exceed the name limit, an EndTime equal to BeginTime is refused, 1441 is refused as a
        ' duration, a partial day without partial times fails on its begin time, and a negative
        ' punch window is refused.
        Dim Cases As New List(Of Tuple(Of Action(Of ShiftType), String)) From {
            Tuple.Create(Of Action(Of ShiftType), String)(Sub(s) s.Code = " ", "Please enter Code."),
            Tuple.Create(Of Action(Of ShiftType), String)(Sub(s) s.Code = "O55", "Please enter Code with less than 2 characters."),
            Tuple.Create(Of Action(Of ShiftType), String)(Sub(s) s.Name = New String("n"c, 101), "Please enter Name with less than 100 characters."),
            Tuple.Create(Of Action(Of ShiftType), String)(Sub(s) s.Code = "O#", "Special characters are not allowed. [  ] ' ! @ % #"),
            Tuple.Create(Of Action(Of ShiftType), String)(Sub(s) s.BeginTime = "9 o'clock", "Please enter valid Begin Time."),
            Tuple.Create(Of Action(Of ShiftType), String)(Sub(s) s.EndTime = "09:00", "Please enter valid End Time."),
            Tuple.Create(Of Action(Of ShiftType), String)(Sub(s) s.FullDayDuration = "1441", "Please enter valid Duration."),
            Tuple.Create(Of Action(Of ShiftType), String)(Sub(s) s.PartialDay = "Sat", "Please enter valid Partial Day Begin Time."),
            Tuple.Create(Of Action(Of ShiftType), String)(Sub(s) s.PunchEndAfter = "-1", "Please enter valid Punch End After."),
            Tuple.Create(Of Action(Of ShiftType), String)(Sub(s) s.Code = "O4", "Leave Type Code already exists.")}
        For Each Item In Cases
            ' A new template each round keeps one case's change from leaking into the next.
            Dim objShiftType As ShiftType = NewShiftType("O5", objLocation.Id)
            Item.Item1.Invoke(objShiftType)
            ShiftTypeManagement.AddUpdateShiftType(objShiftType, objError)
            Assert.Equal(Item.Item2, objError.Message)
        Next
        ' The same code is free at another location.
        ShiftTypeManagement.AddUpdateShiftType(NewShiftType("O4", "0"), objError)
        Assert.Equal("", objError.Message)
        ' No O5 case was stored.
        Assert.Equal(0, DatabaseFixture.Query("select count(*) from ShiftTypes where Code='O5'").Rows(0)(0))
    End Sub
End Class
