' Keeps visitor card rows in VisitorCards in step with their location links and with the
' per-device queue rows in DeviceVisitorCards. A save goes through AddUpdateVisitorCard. It
' normalises the expiry strings, checks the location through LocationManagement.LocationExists,
' inserts or updates the row (both run ValidateVisitorCard), links the card to its location and,
' when access-relevant fields changed, calls UpdateVisitorCardAccess to rebuild the device rows.
' Errors travel in ErrorObj.Message, and each step runs only while that message is empty. Every
' method opens its own DBConnect and releases it in Finally. All SQL uses positional ?
' placeholders filled by AddParameter, so parameters must be added in placeholder order.
Imports System.Data.OleDb
Imports eBioServerLibrary.Data

Namespace Manage

    Public Class VisitorCardManagement
        Inherits DatabaseConnection

        ''' <summary>
        ''' Location "0" lists all sites, any other Location that site. A set UserLocation limits
        ''' the list to the user's sites either way. Returns "" on success. On failure it returns
        ''' the message and also sets objError.Message.
        ''' </summary>
        Public Shared Function GetVisitorCards(ByRef objdataview As DataView, ByVal Location As String, ByVal UserLocation As String, ByVal UserId As String, ByRef objError As Data.Common.ErrorObj)
            Dim myDB As New DBConnect
            Try

                Dim objCMD As New OleDbCommand
                ' The inner join drops any card whose LocationId has no matching Locations row, so
                ' such cards never appear in the list.
                objCMD.CommandText = "SELECT VisitorCards.*, Locations.Code as VisitorLocation from VisitorCards inner join Locations on VisitorCards.LocationId=Locations.Id "
                If Location <> "0" Then
                    ' Example: Location "5", UserLocation set, UserId "12" gives "where LocationId
                    ' = ? and LocationId in (...)" with parameters added as 5 then 12, matching
                    ' the placeholder order.
                    objCMD.CommandText = objCMD.CommandText & " where VisitorCards.LocationId = ? "
                    AddParameter(objCMD, Location)
                    If UserLocation <> "" Then
                        objCMD.CommandText = objCMD.CommandText & " and VisitorCards.LocationId in ( select LocationId from UserLocations where UserId = ?) "
                        AddParameter(objCMD, UserId)
                    End If
                ElseIf UserLocation <> "" Then
                    ' With Location "0", the user filter has to open the where clause itself,
                    ' because no earlier condition exists to append to.
                    objCMD.CommandText = objCMD.CommandText & " where VisitorCards.LocationId in ( select LocationId from UserLocations where UserId = ?) "
                    AddParameter(objCMD, UserId)
                End If

                ' Ordering is appended last so that it follows whichever where clause was built
                ' above.
                objCMD.CommandText = objCMD.CommandText & " order by VisitorCards.Name "

                Dim objDS As New DataSet
                myDB.MyFill(objCMD, objDS)

                ' The caller receives the default view of the first result table, so any sort or
                ' filter it sets on the view applies to that table.
                objdataview = objDS.Tables(0).DefaultView

                Return ""

            Catch ex As Exception
                ' The message is both stored on the error object and returned, so callers may
                ' check either one.
                objError.Message = ex.Message
                Return ex.Message
            Finally
                myDB.UnloadDB()
            End Try
        End Function

        ''' <summary>
        ''' Callers pass Id "0" or "" for a new card; after an insert, objVisitorCard.Id holds the
        ''' generated key because the card is passed ByRef.
        ''' </summary>
        Public Shared Sub AddUpdateVisitorCard(ByRef objVisitorCard As Data.Master.VisitorCard, ByVal ForceAddLocation As Boolean, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As Data.Common.ErrorObj)
            Try
                ' CDate parses with the current culture. The result is rewritten in invariant ISO
                ' form, so the later comparison with stored values and the insert see one fixed
                ' format.
                Dim dtValue As DateTime = CDate(objVisitorCard.ExpiryFrom)
                objVisitorCard.ExpiryFrom = dtValue.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                ' An empty or unparsable start falls back to a far-past value and an unparsable
                ' end to a far-future one. These are the same defaults UpdateVisitorCardById uses
                ' for null columns, so an open window stays unchanged on re-save.
                objVisitorCard.ExpiryFrom = "2000-01-01"
            End Try
            Try
                Dim dtValue As DateTime = CDate(objVisitorCard.ExpiryTo)
                objVisitorCard.ExpiryTo = dtValue.ToString("yyyy-MM-ddTHH:mm:ss", System.Globalization.CultureInfo.InvariantCulture)
            Catch ex As Exception
                objVisitorCard.ExpiryTo = "3000-01-01"
            End Try

            ' The location check runs before any write; a False result replaces whatever message
            ' the check set with a single fixed message.
            If LocationManagement.LocationExists(objVisitorCard.Location, UserLocation, UserId, objErrorObj) = False Then
                objErrorObj.Message = "Location not accessible."
                Exit Sub
            End If

            Dim AccessDetasilsChanged As Boolean = False

            If objVisitorCard.Id = "0" Or objVisitorCard.Id = "" Then
                AddVisitorCard(objVisitorCard, objErrorObj)
                If objErrorObj.Message = "" Then
                    ' A successful insert always counts as an access change, so a new card gets
                    ' device rows queued at once.
                    AccessDetasilsChanged = True
                End If
            Else
                ' The update sets AccessDetasilsChanged itself by comparing the stored row with
                ' the incoming values.
                UpdateVisitorCardById(objVisitorCard, AccessDetasilsChanged, objErrorObj)
            End If
            If objErrorObj.Message = "" Then
                ' The location link is written only after the card row exists, because a new
                ' card's Id comes from the insert.
                LocationManagement.AddLocationVisitorCards(objVisitorCard.Id, objVisitorCard.Location, objErrorObj)
                If AccessDetasilsChanged = True Then
                    UpdateVisitorCardAccess(objVisitorCard, objErrorObj)
                End If
            End If
        End Sub

        ''' <summary>
        ''' Validation failure leaves the card unsaved and its Id untouched, with the reason in
        ''' objErrorObj.Message.
        ''' </summary>
        Public Shared Sub AddVisitorCard(ByRef objVisitorCard As Data.Master.VisitorCard, ByRef objErrorObj As eBioServerLibrary.Data.Common.ErrorObj)
            Dim myDB As New DBConnect
            Try
                objErrorObj.Message = ValidateVisitorCard(objVisitorCard)
                If objErrorObj.Message <> "" Then
                    myDB.UnloadDB()
                    Exit Sub
                End If
                Try
                    Dim objCmd As New OleDb.OleDbCommand
                    ' Parameter order Name, Location, CardNumber, ExpiryFrom, ExpiryTo, LocationId
                    ' must match the column list in both insert texts below.
                    AddParameter(objCmd, Trim(objVisitorCard.Name))
                    AddParameter(objCmd, Trim(objVisitorCard.Location))
                    AddParameter(objCmd, objVisitorCard.CardNumber)
                    AddParameter(objCmd, objVisitorCard.ExpiryFrom)
                    AddParameter(objCmd, objVisitorCard.ExpiryTo)
                    AddParameter(objCmd, objVisitorCard.LocationId)
                    ' On MySQL the key is read with last_insert_id() on the same connection. The
                    ' parameters are cleared first because the select has no placeholders.
                    If myDB.DBType.Contains("MYSQL") Then
                        objCmd.CommandText = "Insert into VisitorCards(Name,Location,CardNumber, ExpiryFrom,ExpiryTo,LocationId) " & _
                                             "  values(?,?,?,?,?,?) "
                        myDB.MyExecuteNonQuery(objCmd)
                        objCmd.Parameters.Clear()
                        objCmd.CommandText = "select last_insert_id() "
                        objVisitorCard.Id = myDB.MyExecuteScalar(objCmd)

                    Else
                        ' The OUTPUT INSERTED.Id clause returns the new key from the insert
                        ' itself, so one scalar call both inserts and yields the Id.
                        objCmd.CommandText = "Insert into VisitorCards(Name,Location,CardNumber, ExpiryFrom,ExpiryTo, LocationId)  output INSERTED.Id values(?,?,?,?,?,? ) "
                        objVisitorCard.Id = myDB.MyExecuteScalar(objCmd)
                    End If
                Catch ex As Exception
                    objErrorObj.Message = ex.Message
                End Try
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                myDB.UnloadDB()
            End Try
        End Sub
        ''' <summary>
        ''' If no row has this Id, reading Rows(0) throws, and the Catch turns that into the error
        ''' message without any update.
        ''' </summary>
        Public Shared Sub UpdateVisitorCardById(ByVal objVisitorCard As Data.Master.VisitorCard, ByRef AccessDetasilsChanged As Boolean, ByRef objErrorObj As Data.Common.ErrorObj)
            Dim myDB As New DBConnect
            Try
                objErrorObj.Message = ValidateVisitorCard(objVisitorCard)
                If objErrorObj.Message <> "" Then
                    myDB.UnloadDB()
                    Exit Sub
                End If
                Dim objDT As New DataTable
                Dim objCMD As New OleDbCommand("select * from VisitorCards where Id = ? ")
                AddParameter(objCMD, objVisitorCard.Id)
                myDB.MyTableFill(objCMD, objDT)

                ' Null columns become "" (or the expiry defaults), so they compare equal to
                ' cleared input instead of raising an error.
                Dim ExistingName As String = IIf(IsDBNull(objDT.Rows(0)("Name")) = True, "", objDT.Rows(0)("Name"))
                Dim ExistingLocation As String = IIf(IsDBNull(objDT.Rows(0)("Location")) = True, "", objDT.Rows(0)("Location"))
                Dim ExistingCardNumer As String = IIf(IsDBNull(objDT.Rows(0)("CardNumber")) = True, "", objDT.Rows(0)("CardNumber"))
                Dim ExistingExpiryFrom As String = IIf(IsDBNull(objDT.Rows(0)("ExpiryFrom")) = True, "2000-01-01", objDT.Rows(0)("ExpiryFrom"))
                Dim ExistingExpiryTo As String = IIf(IsDBNull(objDT.Rows(0)("ExpiryTo")) = True, "3000-01-01", objDT.Rows(0)("ExpiryTo"))

                ' LocationId is not part of this comparison; a change only in LocationId leaves
                ' AccessDetasilsChanged False.
                If ExistingName <> objVisitorCard.Name Or ExistingLocation <> objVisitorCard.Location Or ExistingCardNumer <> objVisitorCard.CardNumber Or objVisitorCard.ExpiryFrom <> ExistingExpiryFrom Or objVisitorCard.ExpiryTo <> ExistingExpiryTo Then
                    AccessDetasilsChanged = True
                End If

                objCMD = New OleDbCommand()
                ' Placeholders are Name, LocationId, Location, ExpiryFrom, ExpiryTo, and then an
                ' optional CardNumber before Id; the parameters below follow that order.
                Dim CommandText As String = "Update VisitorCards set    Name=?,LocationId=?,Location=?,ExpiryFrom=?, ExpiryTo=? "
                AddParameter(objCMD, Trim(objVisitorCard.Name))
                AddParameter(objCMD, objVisitorCard.LocationId)
                AddParameter(objCMD, Trim(objVisitorCard.Location))
                AddParameter(objCMD, objVisitorCard.ExpiryFrom)
                AddParameter(objCMD, objVisitorCard.ExpiryTo)
                ' An empty CardNumber keeps the stored number. The placeholder and its parameter
                ' are added together so that positions stay aligned.
                If Not String.IsNullOrEmpty(objVisitorCard.CardNumber) Then
                    CommandText = CommandText & ",CardNumber=? "
                    AddParameter(objCMD, objVisitorCard.CardNumber)
                End If
                CommandText = CommandText & " where (Id = ?)"
                AddParameter(objCMD, objVisitorCard.Id)

                objCMD.CommandText = CommandText
                myDB.MyExecuteNonQuery(objCMD)

            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                myDB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Rebuilds the device queue for one card. Unsent pending Adds are dropped, every remaining
        ''' row is marked pending Delete, and then each device at each linked location gets its old
        ''' rows removed and one fresh pending Add. Devices outside the linked locations keep the
        ''' pending Delete.
        ''' </summary>
        Public Shared Sub UpdateVisitorCardAccess(ByVal objVisitorCard As Data.Master.VisitorCard, ByRef objErrorObj As Data.Common.ErrorObj)
            Dim myDB As New DBConnect
            Try
                Dim objCMD As New OleDbCommand("Delete from DeviceVisitorCards where Status='Pending' and Command='Add' and VisitorCardId = ?")
                AddParameter(objCMD, objVisitorCard.Id)
                myDB.MyExecuteNonQuery(objCMD)
                ' The timestamp is placed in the SQL as a literal in invariant yyyy-MM-dd HH:mm:ss
                ' form, so it does not depend on the server culture.
                objCMD = New OleDbCommand("Update DeviceVisitorCards set Status='Pending', Command='Delete', IsDirtyDateTime='" & Now.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "' where VisitorCardId = ?")
                AddParameter(objCMD, objVisitorCard.Id)
                myDB.MyExecuteNonQuery(objCMD)
                Dim objDT As New DataTable
                objCMD = New OleDbCommand("select LocationId from LocationVisitorCards where VisitorCardId = ?")
                AddParameter(objCMD, objVisitorCard.Id)
                myDB.MyTableFill(objCMD, objDT)
                ' With no LocationVisitorCards rows, the loop does nothing and the card ends up
                ' only queued for deletion.
                For Each dr In objDT.Rows
                    Dim objDevicesDT As New DataTable
                    objCMD = New OleDbCommand("select DeviceId from Devices where LocationId = ? ")
                    AddParameter(objCMD, dr("LocationId"))
                    myDB.MyTableFill(objCMD, objDevicesDT)
                    For Each objDeviceDR In objDevicesDT.Rows
                        objCMD = New OleDbCommand("Delete from  DeviceVisitorCards where VisitorCardId = ? and DeviceId = ?")
                        AddParameter(objCMD, objVisitorCard.Id)
                        AddParameter(objCMD, objDeviceDR("DeviceId"))
                        myDB.MyExecuteNonQuery(objCMD)
                        ' Rows are cleared by code as well as by Id, so a row on this device that
                        ' carries the same VisitorCardCode under another Id does not stay beside
                        ' the new Add.
                        objCMD = New OleDbCommand("Delete from  DeviceVisitorCards where VisitorCardCode = ? and DeviceId = ?")
                        AddParameter(objCMD, objVisitorCard.VisitorCardCode)
                        AddParameter(objCMD, objDeviceDR("DeviceId"))
                        myDB.MyExecuteNonQuery(objCMD)
                        ' SyncDate starts as an empty string, and the row waits as a pending Add.
                        objCMD = New OleDbCommand("insert into DeviceVisitorCards (DeviceId,VisitorCardId,VisitorCardCode, IsDirtyDateTime, SyncDate, Command, Status) values (?,?,?, '" & Now.ToString("yyyy-MM-dd HH:mm:ss", System.Globalization.CultureInfo.InvariantCulture) & "', '', 'Add', 'Pending')")
                        AddParameter(objCMD, objDeviceDR("DeviceId"))
                        AddParameter(objCMD, objVisitorCard.Id)
                        AddParameter(objCMD, objVisitorCard.VisitorCardCode)
                        myDB.MyExecuteNonQuery(objCMD)
                    Next
                Next
            Catch ex As Exception
                objErrorObj.Message = ex.Message
            Finally
                myDB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' Changes only the card's Location; the device rows are rebuilt only if the stored value
        ''' differed.
        ''' </summary>
        Public Shared Sub UpdateVisitorCardAccess(ByRef objVisitorCard As Data.Master.VisitorCard, ByVal UserLocation As String, ByVal UserId As String, ByRef objErrorObj As Data.Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
            If LocationManagement.LocationExists(objVisitorCard.Location, UserLocation, UserId, objErrorObj) = False Then
                objErrorObj.Message = "Location not accessible."
                Exit Sub
            End If

            Dim AccessDetailsChanged As Boolean = False
            Dim myDB As New DBConnect
            Try
                Dim objDT As New DataTable
                Dim Existing As String

                Dim objCMD As New OleDbCommand("select Location from VisitorCards where Id = ? ")
                AddParameter(objCMD, objVisitorCard.Id)
                myDB.MyTableFill(objCMD, objDT)
                ' A missing card row makes Rows(0) throw, and the Catch reports it and keeps the
                ' flag False.
                Existing = IIf(IsDBNull(objDT.Rows(0)("Location")) = True, "", objDT.Rows(0)("Location"))
                If Existing <> objVisitorCard.Location Then
                    AccessDetailsChanged = True
                End If

                Dim Sql As String
                Sql = "Update VisitorCards set   Location=? where(Id = ?)"

                objCMD = New OleDbCommand(Sql)
                AddParameter(objCMD, Trim(objVisitorCard.Location))
                AddParameter(objCMD, objVisitorCard.Id)
                myDB.MyExecuteNonQuery(objCMD)

            Catch ex As Exception
                objErrorObj.Message = ex.Message
                ' Resetting the flag stops the link and device rebuild below from running after a
                ' failed update.
                AccessDetailsChanged = False
            Finally
                myDB.UnloadDB()
            End Try
            ' Runs after the connection is released; the two-argument overload opens its own
            ' connections.
            If AccessDetailsChanged = True Then
                LocationManagement.AddLocationVisitorCards(objVisitorCard.Id, objVisitorCard.Location, objErrorObj)
                UpdateVisitorCardAccess(objVisitorCard, objErrorObj)
            End If

        End Sub

        ''' <summary>
        ''' Checks run in order and return the first failure only; "" means valid.
        ''' </summary>
        Public Shared Function ValidateVisitorCard(ByRef objVisitorCard As Data.Master.VisitorCard) As String
            If Trim(objVisitorCard.Name) = "" Then
                Return "Please enter Name."
            ElseIf Len(objVisitorCard.Name) > 50 Then
                Return "Please enter Name with less than 50 characters."
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objVisitorCard.Name) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objVisitorCard.Location) = True Then
                Return "Special characters are not allowed. [  ] ' ! @ % #"
            End If

            Dim DB As New DBConnect
            Try
                ' A card's own row is excluded by Id. For a new card with Id "0", every row with
                ' the trimmed name counts as a duplicate.
                Dim objCMD As New OleDb.OleDbCommand("Select Id From VisitorCards Where ( Name = ? ) and Id <> ? ")
                AddParameter(objCMD, Trim(objVisitorCard.Name))
                AddParameter(objCMD, objVisitorCard.Id)
                Dim dt As New DataTable
                DB.MyTableFill(objCMD, dt)

                If dt.Rows.Count > 0 Then
                    Return "Visitor Card already exists."
                End If
            Catch ex As Exception
                ' A database failure is returned as the validation message, so the save stops just
                ' as it would for invalid input.
                Return ex.Message
            Finally
                DB.UnloadDB()
            End Try
            Return ""
        End Function
        ''' <summary>
        ''' Device rows are not removed here. They are marked pending Delete so they stay queued for
        ''' the device sync, while the card and its location links are removed.
        ''' </summary>
        Public Shared Sub DeleteVisitorCard(ByVal Id As String, ByVal UserLocation As String, ByVal UserId As String, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
            Dim DB As New DBConnect

            Try
                Dim objCMD As New OleDbCommand
                Dim dt As New DataTable
                ' If the card does not exist, LocationId stays "0", and the user check below then
                ' runs against location "0".
                Dim LocationId As String = "0"
                objCMD.CommandText = "select LocationId from VisitorCards  where Id = ?"
                AddParameter(objCMD, Id)
                DB.MyTableFill(objCMD, dt)
                If dt.Rows.Count > 0 Then
                    LocationId = dt.Rows(0)("LocationId")
                End If

                If UserLocation <> "" Then
                    dt = New DataTable
                    ' The command object is reused, so each new statement clears the previous
                    ' parameters before adding its own.
                    objCMD.CommandText = "select 1 from UserLocations  where UserId = ? and LocationId = ?"
                    objCMD.Parameters.Clear()
                    AddParameter(objCMD, UserId)
                    AddParameter(objCMD, LocationId)
                    DB.MyTableFill(objCMD, dt)
                    If dt.Rows.Count = 0 Then
                        objError.Message = "Visitor Card not accessible."
                        Exit Sub
                    End If
                End If


                objCMD.CommandText = "Delete from LocationVisitorCards where VisitorCardId = ?"
                objCMD.Parameters.Clear()
                AddParameter(objCMD, Id)
                DB.MyExecuteNonQuery(objCMD)

                objCMD.CommandText = "Update DeviceVisitorCards set Status='Pending', Command='Delete'  where VisitorCardCode = ?"
                objCMD.Parameters.Clear()
                ' Device rows are matched by the code "Visitor" & Id; for example, Id "42" matches
                ' rows whose VisitorCardCode is "Visitor42".
                AddParameter(objCMD, "Visitor" & Id)
                DB.MyExecuteNonQuery(objCMD)

                objCMD.CommandText = "Delete from VisitorCards where Id = ?"
                objCMD.Parameters.Clear()
                AddParameter(objCMD, Id)
                DB.MyExecuteNonQuery(objCMD)
            Catch ex As Exception
                ' A new ErrorObj replaces the caller's object through ByRef, so earlier references
                ' to the old object do not see this message.
                objError = New eBioServerLibrary.Data.Common.ErrorObj
                objError.Message = ex.Message
            Finally
                DB.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' OleDb binds parameters by position, not by name, so every parameter is named "?" and
        ''' call order decides which placeholder it fills.
        ''' </summary>
        Private Shared Sub AddParameter(ByVal objCMD As OleDbCommand, ByVal value As Object)
            If value Is Nothing OrElse IsDBNull(value) Then
                ' Nothing and DBNull are sent as an empty string, so a missing value writes ""
                ' rather than NULL.
                value = String.Empty
            End If
            objCMD.Parameters.AddWithValue("?", value)
        End Sub

    End Class
End Namespace
