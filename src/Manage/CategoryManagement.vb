' Stores and reads category records (overtime, grace time, half-day and absent thresholds,
' weekly-off and late-marking rules) in the Categories table over OLE DB. Adding and updating both
' run ValidateCategory first, which opens and closes its own connection for a duplicate-name check
' before the caller opens the connection again for the write. Every method reports failure by
' writing text into an ErrorObj's Message rather than throwing, so callers must inspect that
' field. Deletion is soft: rows get RecordStatus=0, and every read and the duplicate check
' consider only rows with RecordStatus=1.
Imports System
Imports System.Data
Imports System.Data.OleDb
Imports eBioServerLibrary.Data
Imports eBioServerLibrary.Data.Master
Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Manage
Imports eBioServerLibrary.Utilities

Namespace Manage
''' <summary>
''' All members are Shared and use unqualified helpers (setupDB, UnloadDB, MyExecuteReader,
''' MyExecuteNonQuery, MyFill, objConnection). Each public method calls setupDB inside a Try and
''' UnloadDB in its Finally, so no connection is held between calls.
''' </summary>
Public Class CategoryManagement
    Inherits DatabaseConnection


#Region "Category Methods"

    ''' <summary>
    ''' Inserts a new category and then writes the new id back into objCategory.CategoryId, so the
    ''' caller can show or reload the added row. On a validation failure nothing is inserted and
    ''' objError.Message holds the reason.
    ''' </summary>
    Public Shared Sub AddCategory(ByVal objCategory As Category, ByRef objError As ErrorObj)
        Dim dtr As IDataReader
        Try
            With objError
                ' On success ValidateCategory returns "", which also clears any earlier message in
                ' the caller's ErrorObj, so an empty Message afterwards means the insert path was
                ' reached without an exception.
                .Message = ValidateCategory(objCategory)
                If .Message <> "" Then Exit Sub
            End With
            setupDB()

            ' OLE DB binds ? placeholders by position and ignores the "@..." names, so the 37
            ' AddWithValue calls below must follow the column list exactly; inserting or
            ' reordering a column means moving its parameter to the same position.
            Dim cmdInsert As New OleDbCommand("Insert into Categories (CategoryFName,CategorySName,OTFormula,MinOT,MaxOT,GraceTime,EarlyGoingGraceTime,ConsiderFirstLastPunch,ConsiderEarlyPunch,ConsiderLatePunch,SundayWeeklyOff,SaturdayWeeklyOff,WhichSaturday,CalculateHalfDay,HalfDayMins,CalculateAbsentDay,AbsentDayMins,PCalculateHalfDay,PHalfDayMins,PCalculateAbsentDay,PAbsentDayMins,DeductBreakHours,TransferHPintoCompOff,TransferWOPintoCompOff,ForMissedPunch,WeeklyOff1,WeeklyOff2,MarkWOandHAsAbsent,MarkAsAbsentForLate,ContiousLateDay,AbsentDayType,MarkWOandHAsPreDayAbsent,MarkWOandHAsBothDayAbsent,MarkHalfDayForLate,MarkHalfDayForEarlyGoing,HalfDayLateByMins,HalfDayEarlyGoingMins) values(?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?,?)")
            ' Names are trimmed before storage, matching the trimmed names that ValidateCategory
            ' compares in its duplicate check.
            cmdInsert.Parameters.AddWithValue("@CategoryFName", Trim(objCategory.CategoryFName))
            cmdInsert.Parameters.AddWithValue("@CategorySName", Trim(objCategory.CategorySName))
            ' Most settings go through ToText, so they are bound as strings and a Nothing property
            ' becomes "" instead of a null string parameter.
            cmdInsert.Parameters.AddWithValue("@OTFormula", ToText(objCategory.OvertimeFormula))
            cmdInsert.Parameters.AddWithValue("@MinOT", ToText(objCategory.MinOT))
            cmdInsert.Parameters.AddWithValue("@MaxOT", ToText(objCategory.MaxOT))
            cmdInsert.Parameters.AddWithValue("@GraceTime", ToText(objCategory.GraceTime))
            cmdInsert.Parameters.AddWithValue("@EarlyGoingGraceTime", ToText(objCategory.EarlyGoingGraceTime))
            cmdInsert.Parameters.AddWithValue("@ConsiderFirstLastPunch", ToText(objCategory.ConsiderFirstLastPunch))
            cmdInsert.Parameters.AddWithValue("@ConsiderEarlyPunch", ToText(objCategory.ConsiderEarlyPunch))
            cmdInsert.Parameters.AddWithValue("@ConsiderLatePunch", ToText(objCategory.ConsiderLatePunch))
            cmdInsert.Parameters.AddWithValue("@SundayWeeklyOff", ToText(objCategory.SundayWeeklyOff))
            cmdInsert.Parameters.AddWithValue("@SaturdayWeeklyOff", ToText(objCategory.SaturdayWeeklyOff))
            cmdInsert.Parameters.AddWithValue("@WhichSaturday", ToText(objCategory.WhichSaturday))
            cmdInsert.Parameters.AddWithValue("@CalculateHalfDay", ToText(objCategory.CalculateHalfDay))
            cmdInsert.Parameters.AddWithValue("@HalfDayMins", ToText(objCategory.HalfDayMins))
            cmdInsert.Parameters.AddWithValue("@CalculateAbsentDay", ToText(objCategory.CalculateAbsentDay))
            cmdInsert.Parameters.AddWithValue("@AbsentDayMins", ToText(objCategory.AbsentDayMins))
            cmdInsert.Parameters.AddWithValue("@PCalculateHalfDay", ToText(objCategory.PCalculateHalfDay))
            cmdInsert.Parameters.AddWithValue("@PHalfDayMins", ToText(objCategory.PHalfDayMins))
            cmdInsert.Parameters.AddWithValue("@PCalculateAbsentDay", ToText(objCategory.PCalculateAbsentDay))
            cmdInsert.Parameters.AddWithValue("@PAbsentDayMins", ToText(objCategory.PAbsentDayMins))
            cmdInsert.Parameters.AddWithValue("@DeductBreakHours", ToText(objCategory.DeductBreakHours))
            cmdInsert.Parameters.AddWithValue("@TransferHPintoCompOff", ToText(objCategory.TransferHPintoCompOff))
            cmdInsert.Parameters.AddWithValue("@TransferWOPintoCompOff", ToText(objCategory.TransferWOPintoCompOff))
            cmdInsert.Parameters.AddWithValue("@ForMissedPunch", ToText(objCategory.ForMissedPunch))
            cmdInsert.Parameters.AddWithValue("@WeeklyOff1", ToText(objCategory.WeeklyOff1))
            cmdInsert.Parameters.AddWithValue("@WeeklyOff2", ToText(objCategory.WeeklyOff2))
            ' These flags are bound as integers through CInt, not as text; a value CInt cannot
            ' convert throws and ends up in objError.Message.
            cmdInsert.Parameters.AddWithValue("@MarkWOandHAsAbsent", CInt(objCategory.MarkWOandHAsAbsent))
            cmdInsert.Parameters.AddWithValue("@MarkAsAbsentForLate", CInt(objCategory.MarkAsAbsentForLate))
            cmdInsert.Parameters.AddWithValue("@ContiousLateDay", CInt(objCategory.ContiousLateDay))
            cmdInsert.Parameters.AddWithValue("@AbsentDayType", ToText(objCategory.AbsentDayType))
            cmdInsert.Parameters.AddWithValue("@MarkWOandHAsPreDayAbsent", CInt(objCategory.MarkWOandHAsPreDayAbsent))
            cmdInsert.Parameters.AddWithValue("@MarkWOandHAsBothDayAbsent", CInt(objCategory.MarkWOandHAsBothDayAbsent))
            cmdInsert.Parameters.AddWithValue("@MarkHalfDayForLate", ToText(objCategory.ChkMarkHalfDayLate))
            cmdInsert.Parameters.AddWithValue("@MarkHalfDayForEarlyGoing", ToText(objCategory.ChkMarkEarlyGoing))
            cmdInsert.Parameters.AddWithValue("@HalfDayLateByMins", ToText(objCategory.MarkHalfDayLateMins))
            cmdInsert.Parameters.AddWithValue("@HalfDayEarlyGoingMins", ToText(objCategory.MarkHalfDayEarlyGoingMins))
            MyExecuteNonQuery(cmdInsert)

            'To display the recently added Category
            ' On MySQL last_insert_id() gives this connection's own new row, whatever other clients
            ' add meanwhile; elsewhere CategoryId is set to the highest id in Categories. If the
            ' reader returns no row, CategoryId keeps the value the caller passed in.
            Dim cmdSelect As New OleDbCommand(If(objConnection.DBType = "MYSQL", "select last_insert_id()", "Select max(CategoryId) From Categories"))
            dtr = MyExecuteReader(cmdSelect)
            If dtr.Read Then
                objCategory.CategoryId = dtr(0)
            End If

        Catch exp As Exception
            objError.Message = exp.Message
        Finally
            ' Runs even when validation fails and the Exit Sub leaves before setupDB, so UnloadDB
            ' is called on that path without a matching setupDB in this method.
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Overwrites every stored setting of the category whose CategoryId matches
    ''' objCategory.CategoryId, after the same validation as AddCategory. Because ValidateCategory
    ''' excludes this CategoryId from its duplicate check, saving a category under its own unchanged
    ''' names passes.
    ''' </summary>
    Public Shared Sub UpdateCategoryById(ByVal objCategory As Category, ByRef objErrorObj As ErrorObj)
        Try
            With objErrorObj
                .Message = ValidateCategory(objCategory)
                If .Message <> "" Then Exit Sub
            End With
            setupDB()

            ' The WHERE clause has no RecordStatus filter, so a soft-deleted row with this id is
            ' also overwritten.
            Dim CmdUpdateID As New OleDbCommand("Update Categories set CategoryFName=?,CategorySName=?,OTFormula=?,MinOT=?,MaxOT=?,GraceTime=?,EarlyGoingGraceTime=?,ConsiderFirstLastPunch=?,ConsiderEarlyPunch=?,ConsiderLatePunch=?,SundayWeeklyOff=?,SaturdayWeeklyOff=?,WhichSaturday=?,CalculateHalfDay=?,HalfDayMins=?,CalculateAbsentDay=?,AbsentDayMins=?,PCalculateHalfDay=?,PHalfDayMins=?,PCalculateAbsentDay=?,PAbsentDayMins=?,DeductBreakHours=? , TransferHPintoCompOff=?, TransferWOPintoCompOff =?, ForMissedPunch=?, WeeklyOff1=?, WeeklyOff2=?, MarkWOandHAsAbsent=?, MarkAsAbsentForLate=? , AbsentDayType=? , ContiousLateDay=? ,MarkWOandHAsPreDayAbsent=? ,MarkWOandHAsBothDayAbsent=?,MarkHalfDayForLate=?,MarkHalfDayForEarlyGoing=?,HalfDayLateByMins=?,HalfDayEarlyGoingMins=? where CategoryId=?")
            CmdUpdateID.Parameters.AddWithValue("@CategoryFName", Trim(objCategory.CategoryFName))
            CmdUpdateID.Parameters.AddWithValue("@CategorySName", Trim(objCategory.CategorySName))
            CmdUpdateID.Parameters.AddWithValue("@OTFormula", ToText(objCategory.OvertimeFormula))
            CmdUpdateID.Parameters.AddWithValue("@MinOT", ToText(objCategory.MinOT))
            CmdUpdateID.Parameters.AddWithValue("@MaxOT", ToText(objCategory.MaxOT))
            CmdUpdateID.Parameters.AddWithValue("@GraceTime", ToText(objCategory.GraceTime))
            CmdUpdateID.Parameters.AddWithValue("@EarlyGoingGraceTime", ToText(objCategory.EarlyGoingGraceTime))
            CmdUpdateID.Parameters.AddWithValue("@ConsiderFirstLastPunch", ToText(objCategory.ConsiderFirstLastPunch))
            CmdUpdateID.Parameters.AddWithValue("@ConsiderEarlyPunch", ToText(objCategory.ConsiderEarlyPunch))
            CmdUpdateID.Parameters.AddWithValue("@ConsiderLatePunch", ToText(objCategory.ConsiderLatePunch))
            CmdUpdateID.Parameters.AddWithValue("@SundayWeeklyOff", ToText(objCategory.SundayWeeklyOff))
            CmdUpdateID.Parameters.AddWithValue("@SaturdayWeeklyOff", ToText(objCategory.SaturdayWeeklyOff))
            CmdUpdateID.Parameters.AddWithValue("@WhichSaturday", ToText(objCategory.WhichSaturday))
            CmdUpdateID.Parameters.AddWithValue("@CalculateHalfDay", ToText(objCategory.CalculateHalfDay))
            CmdUpdateID.Parameters.AddWithValue("@HalfDayMins", ToText(objCategory.HalfDayMins))
            CmdUpdateID.Parameters.AddWithValue("@CalculateAbsentDay", ToText(objCategory.CalculateAbsentDay))
            CmdUpdateID.Parameters.AddWithValue("@AbsentDayMins", ToText(objCategory.AbsentDayMins))
            CmdUpdateID.Parameters.AddWithValue("@PCalculateHalfDay", ToText(objCategory.PCalculateHalfDay))
            CmdUpdateID.Parameters.AddWithValue("@PHalfDayMins", ToText(objCategory.PHalfDayMins))
            CmdUpdateID.Parameters.AddWithValue("@PCalculateAbsentDay", ToText(objCategory.PCalculateAbsentDay))
            CmdUpdateID.Parameters.AddWithValue("@PAbsentDayMins", ToText(objCategory.PAbsentDayMins))
            CmdUpdateID.Parameters.AddWithValue("@DeductBreakHours", ToText(objCategory.DeductBreakHours))
            CmdUpdateID.Parameters.AddWithValue("@TransferHPintoCompOff", ToText(objCategory.TransferHPintoCompOff))
            CmdUpdateID.Parameters.AddWithValue("@TransferWOPintoCompOff", ToText(objCategory.TransferWOPintoCompOff))
            CmdUpdateID.Parameters.AddWithValue("@ForMissedPunch", ToText(objCategory.ForMissedPunch))
            CmdUpdateID.Parameters.AddWithValue("@WeeklyOff1", ToText(objCategory.WeeklyOff1))
            CmdUpdateID.Parameters.AddWithValue("@WeeklyOff2", ToText(objCategory.WeeklyOff2))
            CmdUpdateID.Parameters.AddWithValue("@MarkWOandHAsAbsent", CInt(objCategory.MarkWOandHAsAbsent))
            CmdUpdateID.Parameters.AddWithValue("@MarkAsAbsentForLate", CInt(objCategory.MarkAsAbsentForLate))
            CmdUpdateID.Parameters.AddWithValue("@AbsentDayType", ToText(objCategory.AbsentDayType))
            ' Here AbsentDayType is bound before ContiousLateDay, matching this SET list, which
            ' orders those two differently from the INSERT. ContiousLateDay goes through CInt and
            ' then ToText, so a value such as 2.6 is rounded to 3 and bound as "3".
            CmdUpdateID.Parameters.AddWithValue("@ContiousLateDay", ToText(CInt(objCategory.ContiousLateDay)))
            CmdUpdateID.Parameters.AddWithValue("@MarkWOandHAsPreDayAbsent", ToText(objCategory.MarkWOandHAsPreDayAbsent))
            CmdUpdateID.Parameters.AddWithValue("@MarkWOandHAsBothDayAbsent", ToText(objCategory.MarkWOandHAsBothDayAbsent))
            CmdUpdateID.Parameters.AddWithValue("@MarkHalfDayForLate", ToText(objCategory.ChkMarkHalfDayLate))
            CmdUpdateID.Parameters.AddWithValue("@MarkHalfDayForEarlyGoing", ToText(objCategory.ChkMarkEarlyGoing))
            CmdUpdateID.Parameters.AddWithValue("@HalfDayLateByMins", ToText(objCategory.MarkHalfDayLateMins))
            CmdUpdateID.Parameters.AddWithValue("@HalfDayEarlyGoingMins", ToText(objCategory.MarkHalfDayEarlyGoingMins))
            ' CategoryId is the 38th parameter and must stay last because it fills the WHERE
            ' placeholder.
            CmdUpdateID.Parameters.AddWithValue("@CategoryId", objCategory.CategoryId)
            MyExecuteNonQuery(CmdUpdateID)

        Catch exp As Exception
            objErrorObj.Message = exp.Message
        Finally
            UnloadDB()
        End Try
    End Sub


    ''' <summary>
    ''' Refuses to delete while any active employee uses the category; otherwise marks the row
    ''' inactive and prefixes both names with "del_", e.g. "Night Shift" becomes "del_Night Shift".
    ''' </summary>
    Public Shared Sub DeleteCategoryById(ByVal CategoryId As Integer, ByRef objError As ErrorObj)

        Try
            setupDB()

            Dim dtr As IDataReader
            ' Only existence matters: any returned row blocks the delete, and employees with
            ' RecordStatus other than 1 are ignored.
            Dim CmdSelect As New OleDbCommand("select 1 as EmployeeStatus From Employees where CategoryId= " & CategoryId & " and RecordStatus=1 ")
            dtr = MyExecuteReader(CmdSelect)
            If dtr.Read Then
                objError.Message = "You Can't delete. Employee exists for selected Category."
                ' Leaving from inside the Try still runs the Finally, so the connection is
                ' unloaded on this path too.
                Exit Sub
            End If
            Dim cmddelete As OleDbCommand
            ' MySQL joins strings with concat(); the other branch uses the + operator for string
            ' concatenation. A DBType merely containing "MYSQL" takes the concat branch.
            If objConnection.DBType.Contains("MYSQL") Then
                cmddelete = New OleDbCommand("Update Categories set RecordStatus=0, CategoryFName= concat('del_', CategoryFName), CategorySName= concat('del_', CategorySName) where CategoryId= ?")
                cmddelete.Parameters.AddWithValue("@CategoryId", CategoryId)
            Else
                cmddelete = New OleDbCommand("Update Categories set RecordStatus=0, CategoryFName= 'del_'+ CategoryFName, CategorySName= 'del_'+ CategorySName where CategoryId= " & CategoryId & "")
            End If
            MyExecuteNonQuery(cmddelete)

        Catch exp As Exception
            ' On an exception the caller's ErrorObj is replaced by a new instance (the parameter
            ' is ByRef), so references the caller kept to the old object will not see this
            ' message.
            objError = New ErrorObj
            objError.Message = exp.Message
        Finally
            UnloadDB()
        End Try

    End Sub


    ''' <summary>
    ''' Fills objCategory in place from the active row whose id is already set in
    ''' objCategory.CategoryId. If no active row matches, the object keeps whatever values it had
    ''' and objError is left untouched, so callers cannot tell "not found" from success by Message
    ''' alone.
    ''' </summary>
    Public Shared Sub GetCategoryDetailsById(ByRef objCategory As Category, ByRef objError As ErrorObj)

        Try
            setupDB()
            Dim cmddt As New OleDbCommand()
            cmddt.CommandText = "select * from Categories where CategoryId= ? and RecordStatus=1 "
            cmddt.Parameters.AddWithValue("@CategoryId", objCategory.CategoryId)
            Dim dtr As IDataReader
            dtr = MyExecuteReader(cmddt)

            If dtr.Read Then
                objCategory.CategoryFName = dtr("CategoryFName")
                objCategory.CategorySName = dtr("CategorySName")
                objCategory.ConsiderEarlyPunch = dtr("ConsiderEarlyPunch")
                objCategory.ConsiderFirstLastPunch = dtr("ConsiderFirstLastPunch")
                objCategory.ConsiderLatePunch = dtr("ConsiderLatePunch")
                objCategory.DeductBreakHours = dtr("DeductBreakHours")
                objCategory.GraceTime = dtr("GraceTime")
                objCategory.EarlyGoingGraceTime = dtr("EarlyGoingGraceTime")
                objCategory.HalfDayMins = dtr("HalfDayMins")
                ' AbsentDayMins and PAbsentDayMins go through ToString, so a NULL column (DBNull)
                ' becomes ""; the other columns are assigned directly and rely on Visual Basic's
                ' implicit conversion to each property's type.
                objCategory.AbsentDayMins = dtr("AbsentDayMins").ToString
                objCategory.PHalfDayMins = dtr("PHalfDayMins")
                objCategory.PAbsentDayMins = dtr("PAbsentDayMins").ToString
                objCategory.MinOT = dtr("MinOT")
                objCategory.MaxOT = dtr("MaxOT")
                objCategory.SaturdayWeeklyOff = dtr("SaturdayWeeklyOff")
                objCategory.OvertimeFormula = dtr("OTFormula")
                objCategory.SundayWeeklyOff = dtr("SundayWeeklyOff")
                objCategory.WhichSaturday = dtr("WhichSaturday")
                objCategory.CalculateHalfDay = dtr("CalculateHalfDay")
                objCategory.CalculateAbsentDay = dtr("CalculateAbsentDay")
                objCategory.PCalculateHalfDay = dtr("PCalculateHalfDay")
                objCategory.PCalculateAbsentDay = dtr("PCalculateAbsentDay")
                objCategory.TransferHPintoCompOff = dtr("TransferHPintoCompOff")
                objCategory.TransferWOPintoCompOff = dtr("TransferWOPintoCompOff")
                objCategory.ForMissedPunch = dtr("ForMissedPunch")
                objCategory.WeeklyOff1 = dtr("WeeklyOff1")
                objCategory.WeeklyOff2 = dtr("WeeklyOff2")
                objCategory.MarkWOandHAsAbsent = dtr("MarkWOandHAsAbsent")
                objCategory.MarkAsAbsentForLate = dtr("MarkAsAbsentForLate")
                objCategory.ContiousLateDay = dtr("ContiousLateDay")
                objCategory.AbsentDayType = dtr("AbsentDayType")
                objCategory.MarkWOandHAsPreDayAbsent = dtr("MarkWOandHAsPreDayAbsent")
                objCategory.MarkWOandHAsBothDayAbsent = dtr("MarkWOandHAsBothDayAbsent")
                ' Column names differ from property names here (MarkHalfDayForLate into
                ' ChkMarkHalfDayLate, and so on); this mapping mirrors the parameter order used by
                ' AddCategory and UpdateCategoryById.
                objCategory.ChkMarkHalfDayLate = dtr("MarkHalfDayForLate")
                objCategory.ChkMarkEarlyGoing = dtr("MarkHalfDayForEarlyGoing")
                objCategory.MarkHalfDayLateMins = dtr("HalfDayLateByMins")
                objCategory.MarkHalfDayEarlyGoingMins = dtr("HalfDayEarlyGoingMins")
            End If

        Catch exp As Exception
            objError.Message = exp.Message
        Finally
            UnloadDB()
        End Try

    End Sub


    ''' <summary>
    ''' Returns all active categories sorted by short name as the DefaultView of a filled DataSet;
    ''' because a DataSet holds its rows in memory, the view stays usable after UnloadDB closes the
    ''' connection.
    ''' </summary>
    Public Shared Sub GetCategoryDetails(ByRef objdataview As DataView, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim cmddt As New OleDbCommand
            cmddt.CommandText = "select * from Categories where RecordStatus=1 order by CategorySName"

            Dim ds As New DataSet
            MyFill(cmddt, ds)
            ' Only the first table of the DataSet is used, which is the single result set of this
            ' one SELECT.
            objdataview = ds.Tables(0).DefaultView

        Catch exp As Exception
            objError.Message = exp.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Appends one RecordList (CategoryId, CategorySName) per active category, in short-name order,
    ''' to the list the caller passes. The list is not cleared first, and it must already exist or
    ''' the first Add throws and the message lands in objError.
    ''' </summary>
    Public Shared Sub GetCategoryNamesList(ByRef objCategoryList As ArrayList, ByRef objError As ErrorObj)

        Try
            setupDB()
            Dim cmddt As New OleDbCommand
            cmddt.CommandText = "select * from Categories where RecordStatus=1  order by CategorySname"
            Dim dtR As IDataReader
            dtR = MyExecuteReader(cmddt)

            While dtR.Read()
                Dim objRecordList As New RecordList
                objRecordList.Id = dtR("CategoryId")
                objRecordList.Name = dtR("CategorySName")
                objCategoryList.Add(objRecordList)
                ' Only releases the local reference; the object already added stays in the list.
                objRecordList = Nothing
            End While
        Catch exp As Exception
            objError.Message = exp.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns the first failed rule's message, or "" when every check passes. Checks run in a
    ''' fixed order: required and length rules, forbidden characters, numeric settings, then a
    ''' database lookup for duplicate names.
    ''' </summary>
    Public Shared Function ValidateCategory(ByVal objCategory As Category) As String
        With objCategory
            ' Trim is used only for the emptiness test, so "   " is rejected as empty while the
            ' length limits below count the untrimmed text.
            If Trim(.CategoryFName) = "" Then
                Return "Please enter Category Name."
            End If

            ' A 251-character full name is rejected; one of exactly 250 characters passes.
            If Len(.CategoryFName) > 250 Then
                Return "Please enter Category Name with less than 250 characters."
            End If

            If Trim(.CategorySName) = "" Then
                Return "Please enter Short Name."
            End If

            ' Both names are checked with the same CommonFunctions rule, and the same message is
            ' returned for either one.
            If CommonFunctions.CheckSpecialCharacters(.CategoryFName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            End If

            If CommonFunctions.CheckSpecialCharacters(.CategorySName) Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            End If

            If Len(.CategorySName) > 50 Then
                Return "Please enter Short Name with less than 50 characters."
            End If

            ' Each of the eight numeric settings is tested in turn, and the first non-numeric one
            ' decides the message; EarlyGoingGraceTime reuses the GraceTime message.
            If Not CommonFunctions.ValidateNumeric(.MinOT) Then
                Return "Please enter Minimum Over Time Minutes as a Numeric value."
            End If

            If Not CommonFunctions.ValidateNumeric(.MaxOT) Then
                Return "Please enter Maximum Over Time Minutes as a Numeric value."
            End If

            If Not CommonFunctions.ValidateNumeric(.GraceTime) Then
                Return "Please enter Grace Time as a Numeric value."
            End If

            If Not CommonFunctions.ValidateNumeric(.EarlyGoingGraceTime) Then
                Return "Please enter Grace Time as a Numeric value."
            End If

            If Not CommonFunctions.ValidateNumeric(.HalfDayMins) Then
                Return "Please enter Half Day Work Duration in Numeric value."
            End If

            If Not CommonFunctions.ValidateNumeric(.AbsentDayMins) Then
                Return "Please enter Absent Day Work Duration in Numeric value."
            End If

            If Not CommonFunctions.ValidateNumeric(.PHalfDayMins) Then
                Return "Please enter On Partial Day Half Day Work Duration in Numeric value."
            End If

            If Not CommonFunctions.ValidateNumeric(.PAbsentDayMins) Then
                Return "Please enter On Partial Day Absent Day Work Duration in Numeric value."
            End If

            ' The only check that touches the database, so it runs last; the Return inside the Try
            ' still lets the Finally call UnloadDB, leaving the connection closed when AddCategory
            ' or UpdateCategoryById calls setupDB afterwards.
            Try
                setupDB()
                Dim dtr As IDataReader
                ' Compares full name to full name and short name to short name among active rows,
                ' skipping the row with the object's own CategoryId. Soft-deleted rows carry a
                ' "del_" prefix and RecordStatus=0, so their old names can be reused.
                Dim cmdSelect As New OleDbCommand("Select CategoryId From Categories  Where (CategoryFName=  ? or CategorySName=  ?) and CategoryId <> ? and RecordStatus=1 ")
                cmdSelect.Parameters.AddWithValue("@CategoryFName", Trim(.CategoryFName))
                cmdSelect.Parameters.AddWithValue("@CategorySName", Trim(.CategorySName))
                cmdSelect.Parameters.AddWithValue("@CategoryId", objCategory.CategoryId)
                dtr = MyExecuteReader(cmdSelect)
                If dtr.Read Then
                    Return "Category Full Name or Category Short Name already exists"
                End If
            Catch exp As Exception
                ' A database error is returned as an ordinary validation message, so the calling
                ' method stops before writing and shows the exception text.
                Return exp.Message
            Finally
                UnloadDB()
            End Try
        End With

        Return "" ' No errors
    End Function

    ''' <summary>
    ''' Converts any property value to text with CStr for binding as an OLE DB parameter.
    ''' </summary>
    Private Shared Function ToText(ByVal value As Object) As String
        Dim text As String = CStr(value)
        ' CStr of a Nothing object gives Nothing, so this turns it into "" and the parameter is
        ' bound as an empty string.
        If text Is Nothing Then Return ""
        Return text
    End Function

#End Region

End Class
End Namespace
