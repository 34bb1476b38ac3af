Imports System
Imports System.Data
Imports System.Data.SqlClient
Imports System.Security.Cryptography
Imports eBioServerLibrary.Utilities
Imports System.Globalization

Namespace Manage
    ''' <summary>
    ''' These are shared routines over the MasterSettings table, which stores one row per setting as
    ''' Name and Value. Every method opens its own DBConnect and releases it in Finally.
    ''' </summary>
    Public Class CompanyManagement
        Inherits DatabaseConnection
        ''' <summary>
        ''' This fills the ByRef Company from MasterSettings, one row per setting Name. A missing
        ''' row gives the default shown in each Else branch. If a name has several rows, only the
        ''' first is used. On an error, the message goes into objError. Settings read before the
        ''' failure keep their new values, and the later ones keep whatever the caller passed in.
        ''' </summary>
        Public Shared Sub GetCompanyDetails(ByRef ObjCompany As eBioServerLibrary.Data.Master.Company, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj)
            ' The connection object is created before the Try, so the Finally can always release
            ' it. If creating it throws, the exception goes straight to the caller instead of into
            ' objError, and nothing on ObjCompany has been changed yet.
            Dim objdb As New eBioServerLibrary.DBConnect
            Try
                ' One command object serves all ten lookups. Only CommandText changes between
                ' them, so each read must set its own CommandText before MyTableFill, or it would
                ' rerun the previous setting's query.
                Dim cmd As New OleDb.OleDbCommand
                ' The setting name is a fixed literal, so nothing from the caller enters this
                ' query. SELECT * brings back every column, but only Value is read from the first
                ' row.
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='Logo' "
                Dim dtCat As New DataTable
                ' MyTableFill loads the result into dtCat. Whether any row came back decides
                ' between the stored Value and the hard-coded default in the Else branch.
                objdb.MyTableFill(cmd, dtCat)
                ' The query has no ORDER BY. When several Logo rows exist, the database decides
                ' which one is Rows(0).
                If dtCat.Rows.Count > 0 Then
                    ' A NULL Value cannot convert to String. It throws into the Catch, and the
                    ' remaining settings are not read.
                    ObjCompany.Logo = dtCat.Rows(0).Item("Value")
                Else
                    ' An empty Logo is a normal result here. ValidateCompany does not check Logo,
                    ' so UpdateCompany can save this empty value back unchanged.
                    ObjCompany.Logo = ""
                End If
                ' A fresh table for each lookup keeps rows from the previous setting from being
                ' read as this one's Rows(0).
                dtCat = New DataTable
                ' The WHERE matches the Name column against the literal text 'Name', and that row
                ' holds the company name. The row key and the setting share the same word.
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='Name' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ' Whatever text is stored is taken as it is. The length and special-character
                    ' rules are applied only when saving, in ValidateCompany, and not when
                    ' reading.
                    ObjCompany.Name = dtCat.Rows(0).Item("Value")
                Else
                    ' With no Name row the company name is empty, which fails the first check in
                    ' ValidateCompany. A caller therefore cannot save these settings until a name
                    ' is supplied.
                    ObjCompany.Name = ""
                End If
                dtCat = New DataTable
                ' AttendanceDay and AttendanceMonth are read as text. ValidateCompany later joins
                ' them into a 2003-MM-DD date to check that the pair exists.
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='AttendanceDay' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ObjCompany.AttendanceDay = dtCat.Rows(0).Item("Value")
                Else
                    ' The day default "01" pairs with the month default "01" to give 2003-01-01,
                    ' so a database with neither row passes the attendance date check.
                    ObjCompany.AttendanceDay = "01"
                End If
                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='AttendanceMonth' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ObjCompany.AttendanceMonth = dtCat.Rows(0).Item("Value")
                Else
                    ' The default is two-digit text, the same form as the day default above, and
                    ' not the number 1.
                    ObjCompany.AttendanceMonth = "01"
                End If

                dtCat = New DataTable
                ' WorkBeginTime is kept as clock text. ValidateCompany accepts it when CDate can
                ' read it after the fixed date 2000-01-01.
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='WorkBeginTime' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ObjCompany.WorkBeginTime = dtCat.Rows(0).Item("Value")
                Else
                    ' The default "09:30" is in HH:mm form. Any text CDate reads would also pass
                    ' validation, but this is the form the defaults use.
                    ObjCompany.WorkBeginTime = "09:30"
                End If

                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='WorkEndTime' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ObjCompany.WorkEndTime = dtCat.Rows(0).Item("Value")
                Else
                    ' The default 18:30 differs from the begin default as text. ValidateCompany
                    ' requires that, because it rejects an end time equal to the begin time.
                    ObjCompany.WorkEndTime = "18:30"
                End If

                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='DuplicatePunchSeconds' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ' DuplicatePunchSeconds is a count of seconds kept as text. ValidateCompany
                    ' only requires that it converts to an Integer that is not negative.
                    ObjCompany.DuplicatePunchSeconds = dtCat.Rows(0).Item("Value")
                Else
                    ' The default "60" meets that rule, being a whole number of at least 0.
                    ObjCompany.DuplicatePunchSeconds = "60"
                End If

                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='PunchBeginBefore' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ObjCompany.PunchBeginBefore = dtCat.Rows(0).Item("Value")
                Else
                    ' "120" lies in the 0 to 1440 range that ValidateCompany enforces for
                    ' PunchBeginBefore.
                    ObjCompany.PunchBeginBefore = "120"
                End If

                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='PunchEndAfter' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ObjCompany.PunchEndAfter = dtCat.Rows(0).Item("Value")
                Else
                    ' "480" is also within the 0 to 1440 range checked for PunchEndAfter.
                    ObjCompany.PunchEndAfter = "480"
                End If

                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='FullDayDuration' "
                objdb.MyTableFill(cmd, dtCat)
                ' FullDayDuration is read last, so a failure in any of the nine reads before it
                ' leaves it at the caller's value.
                If dtCat.Rows.Count > 0 Then
                    ObjCompany.FullDayDuration = dtCat.Rows(0).Item("Value")
                Else
                    ' The default 540 equals the minutes between the default WorkBeginTime of
                    ' 09:30 and WorkEndTime of 18:30, which is 9 hours times 60.
                    ObjCompany.FullDayDuration = "540"
                End If
            Catch ex As Exception
                ' Only the exception's message text is kept; its type and stack are lost. objError
                ' must already refer to an object, since the Catch sets its Message directly. On
                ' success this method never clears Message, so the caller should clear it before
                ' calling.
                objError.Message = ex.Message
            Finally
                ' UnloadDB runs whether the reads finished or stopped part way.
                objdb.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' This returns "eBio 2.0" when there is no Version row. It also returns that value on any
        ''' error, because the Catch is empty.
        ''' </summary>
        Public Shared Function GetSoftwareVersion() As String
            ' As in the other readers, the connection is created before the Try. An exception from
            ' the constructor reaches the caller instead of returning the default.
            Dim objdb As New eBioServerLibrary.DBConnect
            ' UpgradeSoftwareVersion assumes the same starting text when no Version row exists, so
            ' both methods treat a missing row the same way.
            Dim Version As String = "eBio 2.0"
            Try

                Dim cmd As New OleDb.OleDbCommand
                ' This is the same lookup that UpgradeSoftwareVersion runs before deciding which
                ' upgrade steps to apply.
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='Version' "
                Dim dtCat As New DataTable
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ' The returned text keeps its "eBio " prefix, for example "eBio 2.4".
                    ' UpgradeSoftwareVersion strips that prefix before turning the rest into a
                    ' number.
                    Version = dtCat.Rows(0).Item("Value")
                End If
            Catch ex As Exception

            Finally
                objdb.UnloadDB()
            End Try
            ' Version is a local string that was filled before the Finally released the
            ' connection, so returning it afterwards needs no database access.
            Return Version
        End Function
        ''' <summary>
        ''' Nothing is written unless ValidateCompany returns an empty string. Its message is passed
        ''' back through objError. Each setting is saved by deleting every row with that Name and
        ''' then inserting one new row, which also collapses any duplicate rows for that setting
        ''' into one.
        ''' </summary>
        Public Shared Sub UpdateCompany(ByRef objCompany As eBioServerLibrary.Data.Master.Company, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj)
            ' The validation message overwrites objError.Message. A valid company clears any
            ' message the caller left there, and an invalid one reports only the first rule that
            ' failed.
            objError.Message = ValidateCompany(objCompany)
            If objError.Message = "" Then
                ' The connection is opened only after validation passes, so a rejected company
                ' causes no database work.
                Dim objdb As New eBioServerLibrary.DBConnect
                Try
                    ' A single command is reused for all twenty statements. Each delete is
                    ' followed at once by the insert for the same setting.
                    Dim cmd As New OleDb.OleDbCommand
                    ' No transaction wraps the delete and insert pairs here. If an insert throws
                    ' after its delete has run, that setting has no row, and GetCompanyDetails
                    ' then returns its default.
                    cmd.CommandText = "Delete from MasterSettings where Name='Logo'"
                    objdb.MyExecuteNonQuery(cmd)
                    ' Doubling each single quote keeps a value such as O'Neil inside the SQL
                    ' string literal.
                    cmd.CommandText = "insert into MasterSettings (Name, Value) values ('Logo','" & Replace(objCompany.Logo, "'", "''") & "')"
                    ' A failing insert jumps to the Catch, which skips every setting after this
                    ' one.
                    objdb.MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Delete from MasterSettings where Name='Name'"
                    objdb.MyExecuteNonQuery(cmd)
                    ' Name is written with the same quote doubling as every other value, whatever
                    ' CheckSpecialCharacters allowed.
                    cmd.CommandText = "insert into MasterSettings (Name, Value) values ('Name','" & Replace(objCompany.Name, "'", "''") & "')"
                    objdb.MyExecuteNonQuery(cmd)

                    ' Settings are saved in a different order from the one GetCompanyDetails reads
                    ' them in. Each setting is its own row, so the order only decides which
                    ' settings are already written when a failure stops the sequence.
                    cmd.CommandText = "Delete from MasterSettings where Name='WorkBeginTime'"
                    objdb.MyExecuteNonQuery(cmd)
                    cmd.CommandText = "insert into MasterSettings (Name, Value) values ('WorkBeginTime','" & Replace(objCompany.WorkBeginTime, "'", "''") & "')"
                    objdb.MyExecuteNonQuery(cmd)
                    cmd.CommandText = "Delete from MasterSettings where Name='WorkEndTime'"
                    objdb.MyExecuteNonQuery(cmd)
                    ' WorkEndTime is stored exactly as typed. ValidateCompany only checks that it
                    ' parses and differs from WorkBeginTime as text, so it is never normalized to
                    ' one clock format.
                    cmd.CommandText = "insert into MasterSettings (Name, Value) values ('WorkEndTime','" & Replace(objCompany.WorkEndTime, "'", "''") & "')"
                    objdb.MyExecuteNonQuery(cmd)
                    cmd.CommandText = "Delete from MasterSettings where Name='AttendanceDay'"
                    objdb.MyExecuteNonQuery(cmd)
                    ' AttendanceDay is stored as the validated text, such as "01", and is not
                    ' reformatted as a number.
                    cmd.CommandText = "insert into MasterSettings (Name, Value) values ('AttendanceDay','" & Replace(objCompany.AttendanceDay, "'", "''") & "')"
                    objdb.MyExecuteNonQuery(cmd)
                    cmd.CommandText = "Delete from MasterSettings where Name='AttendanceMonth'"
                    objdb.MyExecuteNonQuery(cmd)
                    cmd.CommandText = "insert into MasterSettings (Name, Value) values ('AttendanceMonth','" & Replace(objCompany.AttendanceMonth, "'", "''") & "')"
                    objdb.MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Delete from MasterSettings where Name='DuplicatePunchSeconds'"
                    objdb.MyExecuteNonQuery(cmd)
                    ' The seconds value goes into Value as text, so "60" stays a string in the
                    ' table.
                    cmd.CommandText = "insert into MasterSettings (Name, Value) values ('DuplicatePunchSeconds','" & Replace(objCompany.DuplicatePunchSeconds, "'", "''") & "')"
                    objdb.MyExecuteNonQuery(cmd)
                    cmd.CommandText = "Delete from MasterSettings where Name='PunchBeginBefore'"
                    objdb.MyExecuteNonQuery(cmd)
                    ' This stores the caller's text, not the converted Minutes value that
                    ' ValidateCompany checked.
                    cmd.CommandText = "insert into MasterSettings (Name, Value) values ('PunchBeginBefore','" & Replace(objCompany.PunchBeginBefore, "'", "''") & "')"
                    objdb.MyExecuteNonQuery(cmd)
                    cmd.CommandText = "Delete from MasterSettings where Name='PunchEndAfter'"
                    objdb.MyExecuteNonQuery(cmd)
                    cmd.CommandText = "insert into MasterSettings (Name, Value) values ('PunchEndAfter','" & Replace(objCompany.PunchEndAfter, "'", "''") & "')"
                    objdb.MyExecuteNonQuery(cmd)

                    cmd.CommandText = "Delete from MasterSettings where Name='FullDayDuration'"
                    objdb.MyExecuteNonQuery(cmd)
                    ' FullDayDuration is written last, so it is the first setting left at its old
                    ' value when any earlier statement fails.
                    cmd.CommandText = "insert into MasterSettings (Name, Value) values ('FullDayDuration','" & Replace(objCompany.FullDayDuration, "'", "''") & "')"
                    objdb.MyExecuteNonQuery(cmd)

                Catch ex As Exception
                    ' When a statement fails, every setting before it has already been replaced
                    ' and every one after it keeps its previous row. The stored settings can then
                    ' be a mix of old and new values.
                    objError.Message = ex.Message
                Finally
                    ' The connection is released whether the save finished or stopped part way.
                    objdb.UnloadDB()
                End Try
            End If
        End Sub
        ''' <summary>
        ''' Checks run in a fixed order, and only the first failing message is returned. An empty
        ''' string means the company settings can be saved. Logo is not checked.
        ''' </summary>
        Public Shared Function ValidateCompany(ByVal ObjCompany As eBioServerLibrary.Data.Master.Company) As String
            ' Minutes is reused for PunchBeginBefore, PunchEndAfter and FullDayDuration in turn.
            ' Each range check reads it right after its own conversion.
            Dim Minutes As Integer
            Dim Seconds As Integer
            ' Trim removes leading and trailing spaces, so a name of only spaces counts as blank.
            ' VB's Trim returns an empty string for Nothing, so a missing name gets the same
            ' message.
            If Trim(ObjCompany.Name) = "" Then
                ValidateCompany = "Please enter Company Name."
            ElseIf Len(ObjCompany.Name) > 50 Then
                ValidateCompany = "Please enter Company Name with less than 50 characters."
            Else
                Try
                    ' chkdate is assigned only to force the parse. Its value is not used
                    ' afterwards.
                    Dim chkdate As Date
                    ' This builds a date such as "2003-01-01" from the chosen month and day, so an
                    ' impossible pair like 04/31 throws. 2003 is not a leap year, so month 02 with
                    ' day 29 is rejected as well.
                    chkdate = CDate("2003" & "-" & ObjCompany.AttendanceMonth & "-" & ObjCompany.AttendanceDay)
                Catch ex As Exception
                    ' Exit Function is needed here. Without it, control would continue past the
                    ' Try, and the special-character check below would overwrite this message with
                    ' its own result or with the empty success value.
                    ValidateCompany = "Please select valid Attendance Day & Month"
                    Exit Function
                End Try
                ' The date check runs first, so a name with special characters and a bad date
                ' together report the date. A result of True means the name is rejected.
                If CommonFunctions.CheckSpecialCharacters(ObjCompany.Name) = True Then
                    ValidateCompany = "Special characters are not allowed. [  ] ' ! @ % #"
                Else
                    Try
                        Dim dt As Date
                        ' Any time text that CDate can read after the fixed date passes, such as
                        ' "09:30" or "9:30". A blank value also parses, as midnight, which is why
                        ' the blank check that follows is needed.
                        dt = CDate("2000-01-01" & " " & ObjCompany.WorkBeginTime)
                    Catch ex As Exception
                        ValidateCompany = "Please enter valid Work Begin Time."
                        Exit Function
                    End Try
                    ' Only spaces are removed before the blank test, so a value of spaces alone is
                    ' rejected. A Nothing WorkBeginTime passes the CDate above, but it makes this
                    ' Replace call throw, and nothing in this method catches that exception.
                    If ObjCompany.WorkBeginTime.Replace(" ", "") = "" Then
                        ValidateCompany = "Please enter valid Work Begin Time."
                    Else
                        Try
                            ' CInt of text that is not numeric, including an empty string, throws
                            ' InvalidCastException and lands in the Catch. Text beyond the Integer
                            ' range throws OverflowException and is handled the same way.
                            Minutes = CInt(ObjCompany.PunchBeginBefore)
                        Catch ex As Exception
                            ValidateCompany = "Please enter valid Punch Begin Before."
                            Exit Function
                        End Try
                        ' The accepted range is 0 to 1440 inclusive. CInt rounds fractions, so
                        ' "90.6" is checked as 91, but the text "90.6" is what gets stored.
                        If Minutes > 1440 Or Minutes < 0 Then
                            ' Both ends of the range are allowed: 0 and 1440 pass, while -1 and
                            ' 1441 fail.
                            ValidateCompany = "Please enter valid Punch Begin Before."
                        Else
                            Try
                                Dim dt As Date
                                ' The parse rule is the same as for WorkBeginTime. The fixed date
                                ' only turns the text into a full date and time for CDate.
                                dt = CDate("2000-01-01" & " " & ObjCompany.WorkEndTime)
                            Catch ex As Exception
                                ValidateCompany = "Please enter valid Work End Time."
                                Exit Function
                            End Try
                            If ObjCompany.WorkEndTime.Replace(" ", "") = "" Then
                                ValidateCompany = "Please enter valid Work End Time."
                            ElseIf ObjCompany.WorkBeginTime = ObjCompany.WorkEndTime Then
                                ValidateCompany = "Please enter valid Work End Time."
                            Else
                                Try
                                    ' PunchEndAfter follows the same conversion and 0 to 1440 rule
                                    ' as PunchBeginBefore, and it overwrites Minutes.
                                    Minutes = CInt(ObjCompany.PunchEndAfter)
                                Catch ex As Exception
                                    ValidateCompany = "Please enter valid Punch End After."
                                    Exit Function
                                End Try
                                If Minutes > 1440 Or Minutes < 0 Then
                                    ValidateCompany = "Please enter valid Punch End After."
                                Else
                                    Try
                                        ' This is the third use of Minutes, this time for the
                                        ' full-day length.
                                        Minutes = CInt(ObjCompany.FullDayDuration)
                                    Catch ex As Exception
                                        ValidateCompany = "Please enter valid FullDay Duration."
                                        Exit Function
                                    End Try
                                    ' FullDayDuration uses the same 0 to 1440 bounds as the punch
                                    ' windows.
                                    If Minutes > 1440 Or Minutes < 0 Then
                                        ValidateCompany = "Please enter valid FullDay Duration."
                                    Else
                                        Try
                                            ' Seconds holds the duplicate-punch interval. Negative
                                            ' numbers such as "-5" convert without error, which is
                                            ' why the separate lower-bound check follows.
                                            Seconds = CInt(ObjCompany.DuplicatePunchSeconds)
                                        Catch ex As Exception
                                            ValidateCompany = "Please enter valid Min Punch Difference."
                                            Exit Function
                                        End Try
                                        ' There is only a lower bound here. A value above
                                        ' 2147483647 overflows CInt in the Try above and is
                                        ' reported with the same message.
                                        If Seconds < 0 Then
                                            ValidateCompany = "Please enter valid Min Punch Difference."
                                        Else
                                            ' Reaching this assignment means every check passed.
                                            ' UpdateCompany tests for exactly this empty string
                                            ' before it writes.
                                            ValidateCompany = ""
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
            End If

        End Function
        ''' <summary>
        ''' Checks run in a fixed order and the first failure is returned. An empty string means
        ''' every check passed. WebhookEnableEncryption, WebhookType and WebhookAPIKey are not
        ''' checked here.
        ''' </summary>
        Public Shared Function ValidateWebhook(ByVal ObjWebhook As eBioServerLibrary.Data.Master.Webhook) As String

            ' A URL is required only when WebhookEnabled is exactly "1". When the webhook is off,
            ' a blank URL passes, but a non-blank URL must still fit within 250 characters. Len of
            ' Nothing is 0, so a missing value passes the length checks.
            If ObjWebhook.WebhookEnabled = "1" AndAlso Trim(ObjWebhook.WebhookURL) = "" Then
                ' WebhookEnabled is compared as text. Any value other than "1", such as "0",
                ' "true" or Nothing, counts as disabled and skips the URL requirement.
                ValidateWebhook = "Please enter Webhook Post URL."
                Exit Function
            ElseIf Len(ObjWebhook.WebhookURL) > 250 Then
                ' A URL of exactly 250 characters passes. The check fails only from 251 characters
                ' on.
                ValidateWebhook = "Please enter Webhook Post URL with less than 250 characters."
                Exit Function
            End If
            ' WebhookResponse has only an upper length limit. An empty or missing response passes.
            If Len(ObjWebhook.WebhookResponse) > 250 Then
                ValidateWebhook = "Please enter Webhook Response with less than 250 characters."
                Exit Function
            End If
            ' iVal starts at 0, a value that would itself fail the range check. The CInt result
            ' always replaces it, or else the Catch returns first.
            Dim iVal As Integer = 0
            Try
                ' CInt rounds instead of rejecting fractions. "0.6" becomes 1 and passes, while
                ' the original text is what gets stored. Text that cannot be read, or that
                ' overflows Integer, lands in the Catch and returns the same message as an
                ' out-of-range value.
                iVal = CInt(ObjWebhook.WebhookBatchsize)

                ' Both 1 and 1000 are accepted. The GetWebhookDetails default of "100" falls
                ' inside this range.
                If iVal < 1 Or iVal > 1000 Then
                    ValidateWebhook = "No. of Logs batch size shall be 1-1000"
                    Exit Function
                End If
            Catch ex As Exception
                ' The same message covers text that cannot convert. A caller therefore cannot tell
                ' a non-numeric batch size from an out-of-range one.
                ValidateWebhook = "No. of Logs batch size shall be 1-1000"
                Exit Function
            End Try

            ' A password of exactly 32 characters passes. This limit is what lets UpdateWebhook
            ' pad to 32 without cutting anything off.
            If Len(ObjWebhook.WebhookPassword) > 32 Then
                ' Only the upper limit is checked. An empty password passes, and UpdateWebhook
                ' treats it as a request to keep the stored password.
                ValidateWebhook = "Please enter Webhook Password with less than 32 characters."
                Exit Function
            End If


            ' UpdateWebhook requires this empty result before it writes anything.
            ValidateWebhook = ""
        End Function

        ''' <summary>
        ''' This fills the ByRef Webhook from MasterSettings and uses the Else defaults for missing
        ''' rows. An error, including a failed decryption of the password, stops the remaining reads
        ''' and is reported through objError.
        ''' </summary>
        Public Shared Sub GetWebhookDetails(ByRef ObjWebhook As eBioServerLibrary.Data.Master.Webhook, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj)
            ' The connection is created outside the Try, as in the other readers, so a failing
            ' constructor reaches the caller directly.
            Dim objdb As New eBioServerLibrary.DBConnect
            Try

                Dim cmd As New OleDb.OleDbCommand
                ' Settings are read one query at a time in a fixed order. A failure at any read
                ' leaves that setting and all later ones holding whatever the caller's object
                ' already had.
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='WebhookURL' "
                Dim dtCat As New DataTable
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ObjWebhook.WebhookURL = dtCat.Rows(0).Item("Value")
                Else
                    ' An empty URL fits the disabled default below, since ValidateWebhook requires
                    ' a URL only when WebhookEnabled is "1".
                    ObjWebhook.WebhookURL = ""
                End If
                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='WebhookEnabled' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ObjWebhook.WebhookEnabled = dtCat.Rows(0).Item("Value")
                Else
                    ' The default "0" means the webhook is off, so a database with no webhook rows
                    ' passes ValidateWebhook with a blank URL.
                    ObjWebhook.WebhookEnabled = "0"
                End If

                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='WebhookBatchsize' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ObjWebhook.WebhookBatchsize = dtCat.Rows(0).Item("Value")
                Else
                    ' "100" is within the 1 to 1000 range that ValidateWebhook requires for the
                    ' batch size.
                    ObjWebhook.WebhookBatchsize = "100"
                End If

                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='WebhookEnableEncryption' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ObjWebhook.WebhookEnableEncryption = dtCat.Rows(0).Item("Value")
                Else
                    ' The encryption flag defaults to "0". Neither this method nor ValidateWebhook
                    ' interprets the value; it is only read and stored as text.
                    ObjWebhook.WebhookEnableEncryption = "0"
                End If

                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='WebhookResponse' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ObjWebhook.WebhookResponse = dtCat.Rows(0).Item("Value")
                Else
                    ' The default response text "success" is well within the 250-character limit
                    ' that ValidateWebhook applies.
                    ObjWebhook.WebhookResponse = "success"
                End If

                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='WebhookPassword' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ' The stored ciphertext is assigned first and then replaced by the decrypted
                    ' text. If Decrypt throws, the property is left holding the ciphertext and the
                    ' Catch reports the error. No step in this method strips the padding
                    ' characters from the decrypted result.
                    ObjWebhook.WebhookPassword = dtCat.Rows(0).Item("Value")
                    ' The stored ciphertext was built from the password padded to 32 characters. A
                    ' password saved as "abc" was encrypted as "abc" followed by 29 "1"
                    ' characters.
                    ObjWebhook.WebhookPassword = Utilities.Encryption64.Decrypt(ObjWebhook.WebhookPassword, "<ENCRYPTION_KEY>")
                Else
                    ' With no stored password the field is empty. Passing that empty value back to
                    ' UpdateWebhook leaves the password row as it is, so a blank here is never
                    ' saved over a stored password.
                    ObjWebhook.WebhookPassword = ""
                End If

                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='WebhookLastSyncLogDate' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ' The value is taken as stored text with no date parsing here, so its format
                    ' is whatever was written to the row.
                    ObjWebhook.WebhookLastSyncLogDate = dtCat.Rows(0).Item("Value")
                Else
                    ObjWebhook.WebhookLastSyncLogDate = "2000-01-01"
                End If

                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='WebhookType' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ' "Default" is the type returned when no row exists. ValidateWebhook places no
                    ' rule on this value.
                    ObjWebhook.WebhookType = dtCat.Rows(0).Item("Value")
                Else
                    ObjWebhook.WebhookType = "Default"
                End If


                dtCat = New DataTable
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='WebhookAPIKey' "
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ' Unlike the password, the API key is stored and read as plain text, with no
                    ' Decrypt step.
                    ObjWebhook.WebhookAPIKey = dtCat.Rows(0).Item("Value")
                Else
                    ObjWebhook.WebhookAPIKey = ""
                End If

            Catch ex As Exception
                ' On success objError keeps whatever Message it had before, because only this
                ' Catch assigns it.
                objError.Message = ex.Message
            Finally
                ' The connection is released on both paths, after the last read or after the
                ' Catch.
                objdb.UnloadDB()
            End Try

        End Sub

        ''' <summary>
        ''' Nothing is written unless ValidateWebhook returns an empty string.
        ''' WebhookLastSyncLogDate is never written here, so it keeps whatever value it already had.
        ''' </summary>
        Public Shared Sub UpdateWebhook(ByRef ObjWebhook As eBioServerLibrary.Data.Master.Webhook, ByRef objError As eBioServerLibrary.Data.Common.ErrorObj)

            ' The validation message replaces any earlier message in objError. A successful call
            ' therefore ends with an empty Message unless a write fails.
            objError.Message = ValidateWebhook(ObjWebhook)
            ' Returning here, before the connection is created, means an invalid webhook causes no
            ' database work at all.
            If objError.Message <> "" Then Exit Sub
            Dim objdb As New eBioServerLibrary.DBConnect
            Try

                Dim cmd As New OleDb.OleDbCommand

                ' Each setting is saved as a delete of every row with that Name followed by one
                ' insert. When both succeed, exactly one row remains per setting.
                cmd.CommandText = "Delete from MasterSettings where Name='WebhookEnabled'"
                objdb.MyExecuteNonQuery(cmd)
                ' WebhookEnabled is stored as the caller's text. Only the exact value "1" makes
                ' ValidateWebhook require a URL on later saves.
                cmd.CommandText = "insert into MasterSettings (Name, Value) values ('WebhookEnabled','" & Replace(ObjWebhook.WebhookEnabled, "'", "''") & "')"
                objdb.MyExecuteNonQuery(cmd)

                cmd.CommandText = "Delete from MasterSettings where Name='WebhookURL'"
                objdb.MyExecuteNonQuery(cmd)
                ' The URL may be blank when the webhook is disabled. A blank value is still
                ' written, and it replaces any stored URL.
                cmd.CommandText = "insert into MasterSettings (Name, Value) values ('WebhookURL','" & Replace(ObjWebhook.WebhookURL, "'", "''") & "')"
                objdb.MyExecuteNonQuery(cmd)


                ' An empty password leaves the stored WebhookPassword row untouched. This method
                ' therefore cannot clear a saved password. It can only replace it.
                If ObjWebhook.WebhookPassword <> "" Then
                    ' Padding is applied to a local copy, so the object's property keeps the plain
                    ' password until the encrypted value is assigned below.
                    Dim ts As String = ObjWebhook.WebhookPassword
                    Dim icnt As Integer = 0
                    ' The password is padded with "1" characters to exactly 32 before encryption.
                    ' For example, a 10-character password gets 22 of them. ValidateWebhook caps
                    ' the length at 32, so nothing is ever cut off, and a 32-character value is
                    ' left as it is.
                    If ts.Length < 32 Then
                        ' The number of padding characters is 32 minus the length, for example 32
                        ' - 10 = 22.
                        icnt = 32 - ts.Length
                        ' The loop runs icnt times, from 0 to icnt - 1. For a 31-character
                        ' password it runs once.
                        For i As Integer = 0 To icnt - 1
                            ' Each pass appends one "1" character, so after the loop ts.Length is
                            ' exactly 32.
                            ts = ts + "1"
                        Next
                    End If

                    ' The ByRef object now carries the ciphertext instead of the plain password. A
                    ' caller that reuses the object after this call sees the encrypted value.
                    ObjWebhook.WebhookPassword = eBioServerLibrary.Utilities.Encryption64.Encrypt(ts, "<ENCRYPTION_KEY>")

                    ' These two statements run only when a new password was supplied. That is what
                    ' leaves the stored password untouched otherwise.
                    cmd.CommandText = "Delete from MasterSettings where Name='WebhookPassword'"
                    objdb.MyExecuteNonQuery(cmd)
                    ' The ciphertext gets the same quote doubling as every other value before it
                    ' is placed in the SQL text.
                    cmd.CommandText = "insert into MasterSettings (Name, Value) values ('WebhookPassword','" & Replace(ObjWebhook.WebhookPassword, "'", "''") & "')"
                    objdb.MyExecuteNonQuery(cmd)
                End If

                cmd.CommandText = "Delete from MasterSettings where Name='WebhookBatchsize'"
                objdb.MyExecuteNonQuery(cmd)
                ' The batch size is stored as the caller's text, not the rounded iVal that
                ' ValidateWebhook checked.
                cmd.CommandText = "insert into MasterSettings (Name, Value) values ('WebhookBatchsize','" & Replace(ObjWebhook.WebhookBatchsize, "'", "''") & "')"
                objdb.MyExecuteNonQuery(cmd)

                cmd.CommandText = "Delete from MasterSettings where Name='WebhookEnableEncryption'"
                objdb.MyExecuteNonQuery(cmd)
                ' The encryption flag is written as given. Nothing in this class interprets it.
                cmd.CommandText = "insert into MasterSettings (Name, Value) values ('WebhookEnableEncryption','" & Replace(ObjWebhook.WebhookEnableEncryption, "'", "''") & "')"
                objdb.MyExecuteNonQuery(cmd)

                cmd.CommandText = "Delete from MasterSettings where Name='WebhookResponse'"
                objdb.MyExecuteNonQuery(cmd)
                ' The response text is stored as given, up to the 250 characters that
                ' ValidateWebhook allows.
                cmd.CommandText = "insert into MasterSettings (Name, Value) values ('WebhookResponse','" & Replace(ObjWebhook.WebhookResponse, "'", "''") & "')"
                objdb.MyExecuteNonQuery(cmd)

                cmd.CommandText = "Delete from MasterSettings where Name='WebhookType'"
                objdb.MyExecuteNonQuery(cmd)
                ' WebhookType has no validation rule, so any text, including an empty string, is
                ' written.
                cmd.CommandText = "insert into MasterSettings (Name, Value) values ('WebhookType','" & Replace(ObjWebhook.WebhookType, "'", "''") & "')"
                objdb.MyExecuteNonQuery(cmd)


                cmd.CommandText = "Delete from MasterSettings where Name='WebhookAPIKey'"
                objdb.MyExecuteNonQuery(cmd)
                ' The API key is written in plain text, unlike the password above.
                cmd.CommandText = "insert into MasterSettings (Name, Value) values ('WebhookAPIKey','" & Replace(ObjWebhook.WebhookAPIKey, "'", "''") & "')"
                objdb.MyExecuteNonQuery(cmd)

            Catch ex As Exception
                ' A failure here leaves the settings written so far in place and the rest
                ' unchanged. If the failure comes after the password was encrypted, the object
                ' still carries the ciphertext.
                objError.Message = ex.Message
            Finally
                ' The connection is released whether or not every setting was written.
                objdb.UnloadDB()
            End Try
        End Sub

        ''' <summary>
        ''' This returns the date of the newest log whose WebhookSyncStatus is '1', the value that
        ''' marks a log as already sent. When no log has been sent, it returns "2000-01-01", the
        ''' same default GetWebhookDetails uses for WebhookLastSyncLogDate.
        ''' </summary>
        Public Shared Function GetLastWebhookSyncDate() As String

            ' Assigning to the function name sets the return value up front, so this default is
            ' returned when no row is found.
            GetLastWebhookSyncDate = "2000-01-01"
            Dim objdb As New eBioServerLibrary.DBConnect
            Dim cmd As New OleDb.OleDbCommand
            Dim dt As New DataTable
            ' DBType selects the dialect. MySQL takes one row with LIMIT, while SQL Server uses
            ' TOP 1. The with(nolock) hint makes SQL Server read rows that may not be committed
            ' yet.
            If objdb.DBType.Contains("MYSQL") Then
                ' LIMIT 0,1 skips no rows and returns one. Together with the descending order,
                ' that gives the latest sent log.
                cmd.CommandText = "select LogDate from DeviceLogs   where WebhookSyncStatus='1'  order by LogDate desc Limit 0,1"
            Else
                cmd.CommandText = ("select Top 1 LogDate from DeviceLogs with(nolock)  where WebhookSyncStatus='1'  order by LogDate desc")
            End If
            ' There is no Catch, so a query error reaches the caller after the Finally releases
            ' the connection. GetSoftwareVersion, by contrast, returns a default on any error.
            Try
                objdb.MyTableFill(cmd, dt)
            Finally
                objdb.UnloadDB()
            End Try
            ' The DataTable already holds the result in memory, so it can still be read after the
            ' connection has been released.
            If dt.Rows.Count > 0 Then
                ' Only the date part is kept. A latest sent log at 14:00 on 2000-01-01 returns
                ' "2000-01-01", and passing that to SetLastWebhookSyncDate resets every log from
                ' that midnight on. The invariant culture keeps the yyyy-MM-dd form regardless of
                ' the server's regional settings.
                GetLastWebhookSyncDate = Convert.ToDateTime(dt.Rows(0).Item(0)).ToString("yyyy-MM-dd", CultureInfo.InvariantCulture)
            End If
        End Function

        ''' <summary>
        ''' Despite its name, this stores no date. It sets WebhookSyncStatus back to '0' on every
        ''' log at or after the given date, so those logs count as unsent again. The comparison
        ''' depends on the database reading the text as a date, for example "2000-01-01".
        ''' </summary>
        Public Shared Sub SetLastWebhookSyncDate(ByVal WebhookSyncDate As String)


            Dim objdb As New eBioServerLibrary.DBConnect
            Dim cmd As New OleDb.OleDbCommand

            ' Quotes in the date text are doubled before it goes into the literal. Logs whose
            ' LogDate is earlier than the given date keep their current status.
            cmd.CommandText = "Update DeviceLogs set WebhookSyncStatus='0'  where LogDate >= '" & Replace(WebhookSyncDate, "'", "''") & "'"
            ' There is no Catch, so any error from the update reaches the caller once the Finally
            ' has released the connection.
            Try
                ' A single statement updates every matching log at once.
                objdb.MyExecuteNonQuery(cmd)
            Finally
                objdb.UnloadDB()
            End Try

        End Sub


        ''' <summary>
        ''' Brings the database forward from the version text stored in MasterSettings to eBio 3.0,
        ''' one step per version, using MySQL or SQL Server syntax according to DBType. It takes no
        ''' input and reports nothing back, so a caller learns the outcome only by reading the
        ''' Version row afterwards, for example through GetSoftwareVersion.
        ''' </summary>
        Public Shared Sub UpgradeSoftwareVersion()
            Dim objdb As New eBioServerLibrary.DBConnect
            ' With no Version row, the database is treated as eBio 2.0, so every step from the
            ' first one runs.
            Dim Version As String = "eBio 2.0"
            ' Everything is swallowed by the outer Catch, and the caller gets no result. An
            ' exception thrown outside the per-statement Try blocks ends the run before that step
            ' writes its new version. The same step then runs again on the next call.
            Try

                Dim cmd As New OleDb.OleDbCommand
                ' This is the same lookup that GetSoftwareVersion performs. Here it runs on the
                ' one connection that all the steps below share.
                cmd.CommandText = "SELECT * FROM MasterSettings  where Name='Version' "
                Dim dtCat As New DataTable
                objdb.MyTableFill(cmd, dtCat)
                If dtCat.Rows.Count > 0 Then
                    ' The Value is taken as text such as "eBio 2.3". A NULL here throws into the
                    ' outer Catch before any step runs.
                    Version = dtCat.Rows(0).Item("Value")
                End If
                ' The stored text "eBio 2.4" becomes 2.4 here. Each block below runs only when v
                ' equals its own version, and it ends by advancing v, so one call walks every step
                ' from the stored version up to 3.0. A version with no matching block, including
                ' one already at 3, runs nothing. Comparing doubles with = is reliable because v
                ' only ever holds the literals the blocks test, or a value parsed from text those
                ' blocks wrote. The text is read with the invariant culture, so a server whose
                ' decimal separator is a comma reads 2.4 too. A Version value that cannot be read
                ' throws into the outer Catch, and no step runs.
                Dim v As Double = Double.Parse(Version.Replace("eBio ", ""), CultureInfo.InvariantCulture)
                ' The 2.0 step resizes the ExpiryFrom and ExpiryTo columns of Employees to
                ' 20-character text.
                If v = 2.0 Then
                    ' DBType.Contains is case-sensitive. Only a DBType that contains "MYSQL" in
                    ' capitals takes the MySQL branch, and anything else gets SQL Server syntax.
                    If objdb.DBType.Contains("MYSQL") Then
                        ' Each schema statement has its own Try with an empty Catch. A statement
                        ' that fails, for example because the column or table already exists, does
                        ' not stop the rest. This lets a step be rerun after a partial earlier
                        ' run.
                        Try
                            ' MySQL's MODIFY replaces the whole column definition, so any
                            ' attribute not repeated here, such as NOT NULL or a default, is
                            ' dropped.
                            cmd.CommandText = "ALTER TABLE Employees MODIFY ExpiryFrom  varchar(20)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "ALTER TABLE Employees MODIFY ExpiryTo  varchar(20)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                    Else
                        Try
                            ' If existing values are longer than 20 characters, SQL Server refuses
                            ' the change. The empty Catch then leaves the column as it was, while
                            ' the step still goes on to advance the version.
                            cmd.CommandText = "ALTER TABLE Employees ALTER COLUMN ExpiryFrom  nvarchar(20)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "ALTER TABLE Employees ALTER COLUMN ExpiryTo  nvarchar(20)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                    End If
                    ' The version row is rewritten only after the step's own changes. A run that
                    ' stops earlier therefore leaves the old version in place, and the whole step
                    ' repeats next time.
                    Try
                        ' The old row is removed first, so the insert that follows leaves a single
                        ' Version row.
                        cmd.CommandText = "delete  FROM MasterSettings  where Name='Version' "
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    Try

                        ' The new text keeps the "eBio X.Y" form, because the next call strips
                        ' "eBio " and parses the rest as a number.
                        cmd.CommandText = "insert into MasterSettings (Name,Value) values ('Version','eBio 2.1')"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    ' v advances in memory even if the version insert failed. The later steps then
                    ' still run in this call, while the stored version stays behind and this step
                    ' repeats on the next call.
                    v = 2.1

                End If

                ' The 2.1 step creates location and manager link tables and adds location columns.
                ' It then converts the old comma-separated text columns into rows of those tables.
                If v = 2.1 Then

                    ' The two branches build the same tables in MySQL and SQL Server syntax.
                    ' AUTO_INCREMENT and identity(1,1) both generate the Id that the
                    ' find-or-create lookups read back.
                    If objdb.DBType.Contains("MYSQL") Then

                        Try
                            ' Id is generated by AUTO_INCREMENT, while Code and Description are
                            ' nullable text of 50 and 250 characters.
                            cmd.CommandText = "CREATE TABLE Locations( Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Code varchar(50), Description varchar(250))"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' The find-or-create lookups below all filter Locations by Code, which
                            ' this index covers. The index is not unique, so two rows with the
                            ' same Code can exist.
                            cmd.CommandText = "CREATE index ix_Locations_Code on Locations (Code)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' The composite primary key allows each location and employee pair
                            ' only once.
                            cmd.CommandText = "CREATE TABLE LocationEmployees( LocationId INT, EmployeeId INT,PRIMARY KEY (LocationId, EmployeeId))"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' Here UserLocations keys on LocationId and then UserId. The SQL
                            ' Server branch puts UserId first.
                            cmd.CommandText = "CREATE TABLE UserLocations( LocationId INT, UserId INT, PRIMARY KEY (LocationId, UserId))"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' EmployeeManagers pairs each employee with each manager at most once.
                            cmd.CommandText = "CREATE TABLE EmployeeManagers( EmployeeId INT, ManagerId INT, PRIMARY KEY (EmployeeId,ManagerId))"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' Devices, ShiftTypes and Holidays each get a LocationId, which the
                            ' loops below fill from their text Location column.
                            cmd.CommandText = "ALTER TABLE Devices ADD LocationId INT"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try


                        Try
                            ' AttendanceLocationId holds a single location per employee, filled
                            ' from the AttendanceLocation text below.
                            cmd.CommandText = "ALTER TABLE Employees ADD AttendanceLocationId INT"
                            objdb.MyExecuteNonQuery(cmd)

                        Catch ex As Exception

                        End Try

                        Try
                            cmd.CommandText = "ALTER TABLE ShiftTypes ADD LocationId INT"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            cmd.CommandText = "ALTER TABLE Holidays ADD LocationId INT"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' This step adds the WebhookSyncStatus column. GetLastWebhookSyncDate
                            ' and SetLastWebhookSyncDate both read or write it, so their queries
                            ' fail on a database that has not passed this step.
                            cmd.CommandText = "ALTER TABLE DeviceLogs ADD WebhookSyncStatus char(1)"
                            objdb.MyExecuteNonQuery(cmd)

                        Catch ex As Exception

                        End Try


                    Else
                        Try
                            ' This is the same Locations table in SQL Server form, with
                            ' identity(1,1) numbering the Ids from 1 upward in steps of 1.
                            cmd.CommandText = "CREATE TABLE [Locations]( [Id] [int] identity(1,1) Not Null, [Code] [nvarchar](50) NULL,  Description [nvarchar](250), CONSTRAINT [PK_Location] PRIMARY KEY CLUSTERED ( [Id] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' The index name is the same in both branches.
                            cmd.CommandText = "CREATE index ix_Locations_Code on Locations (Code)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try


                        Try
                            cmd.CommandText = "CREATE TABLE [LocationEmployees]( [LocationId] [int],[EmployeeId] [int], CONSTRAINT [PK_LocationEmployees] PRIMARY KEY CLUSTERED ( [LocationId] ASC, [EmployeeId] ASC) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try


                        Try
                            ' Here the primary key order is UserId then LocationId, the reverse of
                            ' the MySQL branch. Both orders reject a repeated pair.
                            cmd.CommandText = "CREATE TABLE [UserLocations]( [UserId] [int],[LocationId] [int], CONSTRAINT [PK_UserLocations] PRIMARY KEY CLUSTERED ( [UserId] ASC, [LocationId] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            cmd.CommandText = "CREATE TABLE [EmployeeManagers]( [EmployeeId] [int],[ManagerId] [int], CONSTRAINT [PK_EmployeeManagers] PRIMARY KEY CLUSTERED ( [EmployeeId] ASC, [ManagerId] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' From here on, the SQL Server branch adds the same columns as the
                            ' MySQL branch in a different order. The order does not matter, since
                            ' each ALTER stands alone.
                            cmd.CommandText = "ALTER TABLE Devices ADD LocationId INT"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "ALTER TABLE ShiftTypes ADD LocationId INT"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "ALTER TABLE Holidays ADD LocationId INT"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            cmd.CommandText = "ALTER TABLE Employees ADD AttendanceLocationId INT"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "ALTER TABLE DeviceLogs ADD WebhookSyncStatus char(1)"
                            objdb.MyExecuteNonQuery(cmd)

                        Catch ex As Exception

                        End Try

                    End If

                    ' The data conversion below runs after both branches, so both databases share
                    ' it. Unlike the schema statements, its queries are not wrapped one by one, so
                    ' any failure ends the whole upgrade.
                    Dim tblEmployees As New DataTable
                    Dim tblDevices As New DataTable

                    Dim tblHolidays As New DataTable
                    Dim tblShiftTypes As New DataTable
                    Dim tblUsers As New DataTable
                    ' All employees are loaded into memory at once. The loop then runs its own
                    ' queries for each row on the same connection.
                    cmd.CommandText = "select EmployeeId, Location,AttendanceLocation, ReportingTo from Employees"
                    objdb.MyTableFill(cmd, tblEmployees)

                    ' For each employee, the comma-separated Location and ReportingTo text is
                    ' turned into rows in LocationEmployees and EmployeeManagers.
                    ' AttendanceLocation becomes AttendanceLocationId.
                    For Each dr As DataRow In tblEmployees.Rows
                        ' Splitting an empty string gives one empty entry, which the blank check
                        ' in the loop skips. Text such as "A,,B" yields an empty middle entry that
                        ' is skipped as well.
                        Dim LocationStr() As String = dr("Location").ToString.Split(",")
                        Dim ReportingTo() As String
                        ' IIf evaluates both branches, so the Split runs even for NULL.
                        ' DBNull.ToString returns an empty string, so that call does not throw. A
                        ' NULL ReportingTo ends up as a single empty entry, which the loop below
                        ' skips.
                        ReportingTo = IIf(IsDBNull(dr("ReportingTo")), New String() {""}, dr("ReportingTo").ToString.Split(","))
                        ' Despite its name, this holds the EmployeeId column. That is the value
                        ' LocationEmployees and EmployeeManagers store.
                        Dim EmployeeCode As String = dr("EmployeeId")
                        ' Unlike the Location list, AttendanceLocation is not skipped when blank.
                        ' An empty value maps to a Locations row whose Code is empty. A NULL value
                        ' cannot convert to String and throws out to the outer Catch. The upgrade
                        ' then stops with the version still at 2.1, and the step repeats on the
                        ' next call.
                        Dim attLoc As String = dr("AttendanceLocation")
                        Dim tblLocation As New DataTable
                        ' attLocationId is reused later for each entry of the Location list, after
                        ' the attendance location has been written.
                        Dim attLocationId As String
                        tblLocation = New DataTable
                        ' This is the find-or-create pattern used for every location text below.
                        ' Code is matched exactly. When no row exists, one is inserted, and then
                        ' the select runs again to read the Id the database generated.
                        cmd.CommandText = "select Id from Locations where Code='" & Replace(attLoc, "'", "''") & "'"

                        ' The first lookup searches every Locations row created so far, including
                        ' those added for earlier employees.
                        objdb.MyTableFill(cmd, tblLocation)

                        ' A new location is inserted only when no row matched, so each distinct
                        ' text creates one Locations row across all the loops below.
                        If tblLocation.Rows.Count = 0 Then
                            cmd.CommandText = "insert into Locations (Code) values ('" & Replace(attLoc, "'", "''") & "')"
                            objdb.MyExecuteNonQuery(cmd)
                            tblLocation = New DataTable
                            cmd.CommandText = "select Id from Locations where Code='" & Replace(attLoc, "'", "''") & "'"
                            ' The second select reads back the Id that the database generated for
                            ' the row just inserted.
                            objdb.MyTableFill(cmd, tblLocation)
                        End If
                        ' When several rows share the Code, Rows(0) takes whichever row the
                        ' database returns first.
                        attLocationId = tblLocation.Rows(0).Item("Id")
                        ' The Id goes in as a quoted literal, which the database converts to the
                        ' INT column AttendanceLocationId.
                        cmd.CommandText = "Update Employees set AttendanceLocationId='" & attLocationId & "' where EmployeeId='" & EmployeeCode & "'"
                        objdb.MyExecuteNonQuery(cmd)


                        ' Parts are trimmed, so "A, B" yields the codes "A" and "B". The same
                        ' holds for the ReportingTo codes and the users' Locations below.
                        For Each str As String In LocationStr
                            ' Blank entries, including the single one produced by a NULL or empty
                            ' Location, are skipped.
                            If str.Trim <> "" Then
                                tblLocation = New DataTable
                                cmd.CommandText = "select Id from Locations where Code='" & Replace(str.Trim, "'", "''") & "'"

                                objdb.MyTableFill(cmd, tblLocation)

                                If tblLocation.Rows.Count = 0 Then
                                    cmd.CommandText = "insert into Locations (Code) values ('" & Replace(str.Trim, "'", "''") & "')"
                                    objdb.MyExecuteNonQuery(cmd)
                                    tblLocation = New DataTable
                                    cmd.CommandText = "select Id from Locations where Code='" & Replace(str.Trim, "'", "''") & "'"
                                    objdb.MyTableFill(cmd, tblLocation)
                                End If

                                ' attLocationId now holds the Id for this list entry, replacing
                                ' the attendance location Id used above.
                                attLocationId = tblLocation.Rows(0).Item("Id")

                                Dim tbl As New DataTable
                                ' The composite primary key on LocationEmployees would reject a
                                ' second identical pair anyway. Checking first avoids that error.
                                ' The Try around the insert absorbs it if it still happens, so
                                ' rerunning this step adds no duplicate pairs.
                                cmd.CommandText = "select 1 from LocationEmployees where LocationId='" & attLocationId & "' and EmployeeId='" & EmployeeCode & "'"
                                ' "select 1" returns one row when the pair already exists and none
                                ' otherwise.
                                objdb.MyTableFill(cmd, tbl)
                                If tbl.Rows.Count = 0 Then
                                    Try
                                        cmd.CommandText = "insert into LocationEmployees (LocationId,EmployeeId) values ('" & attLocationId & "','" & EmployeeCode & "')"
                                        objdb.MyExecuteNonQuery(cmd)
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        Next

                        ' ReportingTo holds employee codes. Each one is resolved to that
                        ' employee's EmployeeId before it is stored as ManagerId. A code that
                        ' matches no employee is skipped without error.
                        For Each str As String In ReportingTo
                            ' Blank entries from a NULL ReportingTo or from stray commas are
                            ' skipped.
                            If str.Trim <> "" Then
                                Dim tblEmp As New DataTable
                                ' The lookup matches EmployeeCode exactly after trimming. If more
                                ' than one employee has that code, the first row returned is used.
                                cmd.CommandText = "select EmployeeId from Employees where EmployeeCode='" & Replace(str.Trim, "'", "''") & "'"

                                objdb.MyTableFill(cmd, tblEmp)

                                If tblEmp.Rows.Count > 0 Then
                                    ' ManagerId is the manager's EmployeeId, the same kind of
                                    ' value that EmployeeCode holds for the employee.
                                    Dim ManagerId As String = tblEmp.Rows(0).Item("EmployeeId")

                                    Dim tbl As New DataTable
                                    ' As with locations, the existing pair is looked up first, so
                                    ' a rerun does not try to insert the same manager link twice.
                                    cmd.CommandText = "select 1 from EmployeeManagers where ManagerId='" & ManagerId & "' and EmployeeId='" & EmployeeCode & "'"
                                    objdb.MyTableFill(cmd, tbl)
                                    If tbl.Rows.Count = 0 Then
                                        Try
                                            cmd.CommandText = "insert into EmployeeManagers (ManagerId,EmployeeId) values ('" & ManagerId & "','" & EmployeeCode & "')"
                                            objdb.MyExecuteNonQuery(cmd)
                                        Catch ex As Exception

                                        End Try
                                    End If
                                End If
                            End If
                        Next

                    Next

                    ' Devices are converted after employees, so a device location text that an
                    ' employee already used reuses that Locations row.
                    cmd.CommandText = "select DeviceId, Location from Devices"
                    objdb.MyTableFill(cmd, tblDevices)

                    For Each dr As DataRow In tblDevices.Rows
                        ' Device locations are not skipped when blank. An empty Location maps to
                        ' the empty-code Locations row. A NULL Location throws out to the outer
                        ' Catch, like AttendanceLocation above.
                        Dim DeviceLoc As String = dr("Location")
                        ' DeviceId is read as text and quoted in the update below.
                        Dim DeviceId As String = dr("DeviceId")

                        Dim tblLocation As New DataTable
                        Dim locationId As String
                        cmd.CommandText = "select Id from Locations where Code='" & Replace(DeviceLoc, "'", "''") & "'"

                        objdb.MyTableFill(cmd, tblLocation)

                        If tblLocation.Rows.Count = 0 Then
                            cmd.CommandText = "insert into Locations (Code) values ('" & Replace(DeviceLoc, "'", "''") & "')"
                            objdb.MyExecuteNonQuery(cmd)
                            tblLocation = New DataTable
                            cmd.CommandText = "select Id from Locations where Code='" & Replace(DeviceLoc, "'", "''") & "'"
                            objdb.MyTableFill(cmd, tblLocation)
                        End If
                        locationId = tblLocation.Rows(0).Item("Id")

                        ' Each device gets exactly one LocationId. When its Location text was
                        ' blank, that is the Id of the empty-code location.
                        cmd.CommandText = "Update Devices set LocationId='" & locationId & "' where DeviceId='" & DeviceId & "'"
                        objdb.MyExecuteNonQuery(cmd)
                    Next

                    ' Holidays are converted next, using the same find-or-create lookup but
                    ' skipping blank locations.
                    cmd.CommandText = "select Id, Location from Holidays"
                    objdb.MyTableFill(cmd, tblHolidays)

                    For Each dr As DataRow In tblHolidays.Rows
                        ' A NULL Location cannot convert to String and ends the upgrade through
                        ' the outer Catch. Only a blank value that is not NULL reaches the skip
                        ' below.
                        Dim DeviceLoc As String = dr("Location")
                        ' Despite its name, DeviceId here holds the holiday's Id.
                        Dim DeviceId As String = dr("Id")

                        ' A blank Location is skipped, which leaves LocationId NULL for now. The
                        ' update after the loops turns it into 0.
                        If DeviceLoc.Trim <> "" Then
                            Dim tblLocation As New DataTable
                            Dim locationId As String
                            cmd.CommandText = "select Id from Locations where Code='" & Replace(DeviceLoc, "'", "''") & "'"

                            objdb.MyTableFill(cmd, tblLocation)

                            If tblLocation.Rows.Count = 0 Then
                                cmd.CommandText = "insert into Locations (Code) values ('" & Replace(DeviceLoc, "'", "''") & "')"
                                objdb.MyExecuteNonQuery(cmd)
                                tblLocation = New DataTable
                                cmd.CommandText = "select Id from Locations where Code='" & Replace(DeviceLoc, "'", "''") & "'"
                                objdb.MyTableFill(cmd, tblLocation)
                            End If
                            locationId = tblLocation.Rows(0).Item("Id")

                            ' Only holidays that have location text get a LocationId here.
                            cmd.CommandText = "Update Holidays set LocationId='" & locationId & "' where Id='" & DeviceId & "'"
                            objdb.MyExecuteNonQuery(cmd)
                        End If
                    Next

                    ' Shift types follow the same pattern as holidays.
                    cmd.CommandText = "select Id, Location from ShiftTypes"
                    objdb.MyTableFill(cmd, tblShiftTypes)

                    For Each dr As DataRow In tblShiftTypes.Rows
                        Dim DeviceLoc As String = dr("Location")
                        ' DeviceId here holds the shift type's Id.
                        Dim DeviceId As String = dr("Id")
                        ' A blank shift type location is skipped here and set to 0 by the update
                        ' after the loops.
                        If DeviceLoc.Trim <> "" Then


                            Dim tblLocation As New DataTable
                            Dim locationId As String
                            cmd.CommandText = "select Id from Locations where Code='" & Replace(DeviceLoc, "'", "''") & "'"

                            objdb.MyTableFill(cmd, tblLocation)

                            If tblLocation.Rows.Count = 0 Then
                                cmd.CommandText = "insert into Locations (Code) values ('" & Replace(DeviceLoc, "'", "''") & "')"
                                objdb.MyExecuteNonQuery(cmd)
                                tblLocation = New DataTable
                                cmd.CommandText = "select Id from Locations where Code='" & Replace(DeviceLoc, "'", "''") & "'"
                                objdb.MyTableFill(cmd, tblLocation)
                            End If
                            locationId = tblLocation.Rows(0).Item("Id")

                            cmd.CommandText = "Update ShiftTypes set LocationId='" & locationId & "' where Id='" & DeviceId & "'"
                            objdb.MyExecuteNonQuery(cmd)
                        End If
                    Next

                    ' User locations are converted last, with the same trimmed comma-separated
                    ' rule as employee locations.
                    cmd.CommandText = "select UserId, Locations from Users"
                    objdb.MyTableFill(cmd, tblUsers)

                    For Each dr As DataRow In tblUsers.Rows
                        ' A NULL Locations value becomes an empty string through ToString, so that
                        ' user gets no UserLocations rows.
                        Dim UserLocationStr() As String = dr("Locations").ToString.Split(",")
                        ' UserId is read as text and quoted in the link queries below.
                        Dim UserId As String = dr("UserId")

                        For Each str As String In UserLocationStr
                            If str.Trim <> "" Then
                                Dim tblLocation As New DataTable
                                Dim locationId As String
                                cmd.CommandText = "select Id from Locations where Code='" & Replace(str.Trim, "'", "''") & "'"

                                objdb.MyTableFill(cmd, tblLocation)

                                If tblLocation.Rows.Count = 0 Then
                                    cmd.CommandText = "insert into Locations (Code) values ('" & Replace(str.Trim, "'", "''") & "')"
                                    objdb.MyExecuteNonQuery(cmd)
                                    tblLocation = New DataTable
                                    cmd.CommandText = "select Id from Locations where Code='" & Replace(str.Trim, "'", "''") & "'"
                                    objdb.MyTableFill(cmd, tblLocation)
                                End If
                                locationId = tblLocation.Rows(0).Item("Id")

                                Dim tbl As New DataTable
                                ' As for employees, the pair is checked first, and the composite
                                ' key of UserLocations would reject a repeat anyway.
                                cmd.CommandText = "select 1 from UserLocations where LocationId='" & locationId & "' and UserId='" & UserId & "'"
                                objdb.MyTableFill(cmd, tbl)
                                If tbl.Rows.Count = 0 Then
                                    Try
                                        cmd.CommandText = "insert into UserLocations (LocationId,UserId) values ('" & locationId & "','" & UserId & "')"
                                        objdb.MyExecuteNonQuery(cmd)
                                    Catch ex As Exception

                                    End Try
                                End If
                            End If
                        Next

                    Next
                    ' These updates run after all the loops, so only rows that stayed NULL through
                    ' the conversion are set to 0.
                    Try
                        ' Holidays and shift types that had no location text end with LocationId 0
                        ' instead of NULL. The same applies to any row a failed lookup left unset.
                        cmd.CommandText = "Update Holidays Set LocationId='0' where LocationId is Null"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    Try
                        cmd.CommandText = "Update ShiftTypes Set LocationId='0' where LocationId is Null"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try

                    ' The column is widened only after the migration loops have already read
                    ' Location.
                    Try
                        If objdb.DBType.Contains("MYSQL") Then
                            ' TEXT removes the earlier length limit on Employees.Location in
                            ' MySQL.
                            cmd.CommandText = "ALTER TABLE Employees MODIFY  Location TEXT "
                            objdb.MyExecuteNonQuery(cmd)
                        Else
                            ' NTEXT does the same on SQL Server. Both forms share one Try, so a
                            ' failure in either is swallowed the same way.
                            cmd.CommandText = "ALTER TABLE Employees ALTER COLUMN Location NTEXT"
                            objdb.MyExecuteNonQuery(cmd)
                        End If
                    Catch ex As Exception

                    End Try
                    Try

                        ' Unlike the other steps, this one updates the row in place instead of
                        ' deleting and inserting it. It changes nothing if no Version row exists.
                        cmd.CommandText = "Update MasterSettings set Value = 'eBio 2.2' where Name='Version' "
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    ' The version row was updated rather than reinserted, so a database that had
                    ' none still has none after this step. v advances anyway, and the later steps,
                    ' which delete and then insert the Version row, create one.
                    v = 2.2


                End If

                ' The 2.2 step adds an AuthToken column of 50 characters to Users.
                If v = 2.2 Then
                    If objdb.DBType.Contains("MYSQL") Then
                        Try
                            cmd.CommandText = "ALTER TABLE Users ADD AuthToken varchar(50)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                    Else
                        Try
                            cmd.CommandText = "ALTER TABLE Users ADD AuthToken nvarchar(50)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                    End If
                    Try
                        ' From here on, each step deletes the Version row and inserts the new
                        ' value, instead of updating it in place as the 2.1 step did.
                        cmd.CommandText = "delete  FROM MasterSettings  where Name='Version' "
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    Try

                        cmd.CommandText = "insert into MasterSettings (Name,Value) values ('Version','eBio 2.3')"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    v = 2.3
                End If

                ' The 2.3 step creates the visitor tables: desks, cards, logs, and the links
                ' between cards, locations and devices.
                If v = 2.3 Then
                    If objdb.DBType.Contains("MYSQL") Then
                        Try
                            ' VisitorDesks stores a LoginName, a Password and a 10-character UUID.
                            ' The index below serves lookups by UUID.
                            cmd.CommandText = "CREATE TABLE VisitorDesks( Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Name varchar(100), LoginName varchar(500), Password varchar(500), LocationId Int, UUID varchar(10))"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "CREATE index ix_VisitorDesks_UUID on VisitorDesks (UUID)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' VisitorCards has both a numeric LocationId and a long Location text
                            ' column.
                            cmd.CommandText = "CREATE TABLE VisitorCards( Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Name varchar(50), ExpiryFrom varchar(50), ExpiryTo varchar(50), LocationId Int, CardNumber varchar(50), Location longtext)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            cmd.CommandText = "CREATE index ix_VisitorCards_LocationId on VisitorCards (LocationId)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' Each VisitorLogs row points to other rows through ToMeetId,
                            ' VisitorDeskId and VisitorCardId, and holds InDate and OutDate as
                            ' DateTime values.
                            cmd.CommandText = "CREATE TABLE VisitorLogs( Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY, Name varchar(50), ContactNumber varchar(50), Email varchar(50), LocationId Int, Purpose varchar(250), ToMeetId Int, VisitorDeskId Int, VisitorCardId Int,Company varchar(250),Designation varchar(50),InDate DateTime, OutDate DateTime, Remarks varchar(500),Status varchar(3), Photo longtext)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' This index name differs from the SQL Server one, which is
                            ' ix_VisitorLogs_LId_IDate_IDate. Anything that drops or alters it by
                            ' name has to use the name for the database in use.
                            cmd.CommandText = "CREATE index ix_VisitorLogs_LId_IDate_ODate on VisitorLogs (InDate,OutDate,LocationId)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try


                        Try
                            ' Each card and location pair can appear only once.
                            cmd.CommandText = "CREATE TABLE LocationVisitorCards( LocationId INT, VisitorCardId INT,PRIMARY KEY (LocationId, VisitorCardId))"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' DeviceVisitorCards keeps a row per device and card, with Command,
                            ' Status and SyncDate as text. The index below covers DeviceId,
                            ' VisitorCardId and Status.
                            cmd.CommandText = "CREATE TABLE DeviceVisitorCards( Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY, DeviceId Int, VisitorCardId Int, Command varchar(50), Status varchar(50), SyncDate varchar(50), VisitorCardCode varchar(50), IsDirtyDateTime DateTime)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try

                            cmd.CommandText = "CREATE index ix_DeviceVisitorCards_DId_VId_Status on DeviceVisitorCards (DeviceId,VisitorCardId,Status)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                    Else
                        Try
                            ' This is the SQL Server form of the desk table, with an identity Id
                            ' and nvarchar columns.
                            cmd.CommandText = "CREATE TABLE [VisitorDesks]( [Id] [int] identity(1,1) Not Null, [Name] [nvarchar](100) NULL,  LoginName [nvarchar](500), Password [nvarchar](500), [LocationId] [int], UUID [nvarchar](10), CONSTRAINT [PK_VisitorDesks] PRIMARY KEY CLUSTERED ( [Id] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "CREATE index ix_VisitorDesks_UUID on VisitorDesks (UUID)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            cmd.CommandText = "CREATE TABLE [VisitorCards]( [Id] [int] identity(1,1) Not Null, [Name] [nvarchar](50) NULL,  ExpiryFrom [nvarchar](50), ExpiryTo [nvarchar](50), [LocationId] [int], CardNumber [nvarchar](50), Location [NTEXT], CONSTRAINT [PK_VisitorCards] PRIMARY KEY CLUSTERED ( [Id] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "CREATE index ix_VisitorCards_LocationId on VisitorCards (LocationId)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' In this SQL Server form, Photo uses ntext where the MySQL table uses
                            ' longtext.
                            cmd.CommandText = "CREATE TABLE [VisitorLogs]( [Id] [int] identity(1,1) Not Null, [Name] [nvarchar](50) NULL,  ContactNumber [nvarchar](50), Email [nvarchar](50), [LocationId] [int], Purpose [nvarchar](250), ToMeetId [int], VisitorDeskId int, VisitorCardId int, Company [nvarchar](250),Designation [nvarchar](50), InDate DateTime, OutDate DateTime, Remarks [nvarchar](500), Status [nvarchar](3), Photo ntext, CONSTRAINT [PK_VisitorLogs] PRIMARY KEY CLUSTERED ( [Id] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "CREATE index ix_VisitorLogs_LId_IDate_IDate on VisitorLogs (InDate,OutDate,LocationId)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try


                        Try
                            cmd.CommandText = "CREATE TABLE [LocationVisitorCards]( [LocationId] [int],[VisitorCardId] [int], CONSTRAINT [PK_LocationVisitorCards] PRIMARY KEY CLUSTERED ( [LocationId] ASC, [VisitorCardId] ASC) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "CREATE TABLE [DeviceVisitorCards]( [Id] [int] identity(1,1) Not Null, [DeviceId] [int],  VisitorCardId [int], Command [nvarchar](50), [Status] [nvarchar](50), SyncDate [nvarchar](50), VisitorCardCode [nvarchar](50),IsDirtyDateTime datetime, CONSTRAINT [PK_DeviceVisitorCards] PRIMARY KEY CLUSTERED ( [Id] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' On SQL Server this index is named without the ix_ prefix that the
                            ' MySQL branch uses. Code that refers to it by name must pick the name
                            ' per database.
                            cmd.CommandText = "CREATE index DeviceVisitorCards_DId_VID_Status on DeviceVisitorCards (DeviceId,VisitorCardId,Status)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                    End If
                    Try
                        cmd.CommandText = "delete  FROM MasterSettings  where Name='Version' "
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    Try

                        cmd.CommandText = "insert into MasterSettings (Name,Value) values ('Version','eBio 2.4')"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    v = 2.4

                End If


                ' The 2.4 step creates a table of device operation logs and a lookup table of
                ' operation codes, then fills in the codes.
                If v = 2.4 Then
                    If objdb.DBType.Contains("MYSQL") Then
                        Try
                            ' Each DeviceOPLogs row records a device, an OPCode text and the
                            ' DateTime of the operation.
                            cmd.CommandText = "CREATE TABLE DeviceOPLogs( Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY, DeviceId Int, OPCode varchar(50), OPLogDate DateTime)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' The index covers lookups by device and then by date.
                            cmd.CommandText = "CREATE index IX_DeviceOPLogs_DId_OPDate on DeviceOPLogs (DeviceId,OPLogDate)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' OPCodes.Code is text, so codes compare and sort as strings. For
                            ' example, '10' sorts before '2'.
                            cmd.CommandText = "CREATE TABLE OPCodes( Code  varchar(50) NOT NULL  PRIMARY KEY, Description varchar(500))"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try


                    Else
                        Try
                            cmd.CommandText = "CREATE TABLE [DeviceOPLogs]( [Id] [int] identity(1,1) Not Null, [DeviceId] [int] NULL,  OPCode [nvarchar](50), OPLogDate [DateTime] CONSTRAINT [PK_DeviceOPLogs] PRIMARY KEY CLUSTERED ( [Id] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "CREATE index IX_DeviceOPLogs_DId_OPDate on DeviceOPLogs (DeviceId,OPLogDate)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            cmd.CommandText = "CREATE TABLE [OPCodes]( [Code] [nvarchar](50) Not NULL,  Description [nvarchar](500), CONSTRAINT [PK_OPCodes] PRIMARY KEY CLUSTERED ( [Code] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try


                    End If
                    Try
                        ' All of these inserts share one Try. The first one that fails stops the
                        ' rest of the list. Code is the primary key, so on a rerun the first
                        ' duplicate, code 0, ends the block at once. The codes are not contiguous,
                        ' and the gaps are intentional to the list as written.
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('0','Power On')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('1','Power Off')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('2','The Authentication is Failed')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('3','Alarm')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('4','Enter into the Main Menu')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('5','Change The Setting')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('6','Enroll a FingerPrint')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('7','Enroll a Password')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('8','Enroll a HID Card')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('9','Delete a User')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('10','Delete a FingerPrint')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('11','Delete a Password')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('12','Delete a RFID Card')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('13','Clear the Data')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('14','Create a MF Card')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('15','Enroll a MF Card')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('16','Register  a MF Card')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('17','Delete The Registration of MF Card')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('18','Clear the MF Cards Content')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('19','Move The Enroll Data into Card')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('20','Copy The Data in The Card to The Machine')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('21','Set The Time')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('22','Factory Setting')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('23','Delete The In And Out Record')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('24','Clear The Administrator Privilege')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('25','Modify The Setting of Access Control Group')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('26','Modify The Setting Of User Access Control')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('27','Modify The Time Field Of Access Control')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('28','Modify The Setting Of Unclock Combination')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('29','Unclock')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('30','Enroll a User')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('31','Change The Finger Prints Attribute')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('32','Duress Alarm')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('34','Anti-passback')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('35','Delete attendance photo')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('36','Modify other user information')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('37','Holidays')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('38','Restore data')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('39','Backup data')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('40','U-disk upload')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('41','U-disk download')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('42','U-disk attendance record encryption')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('43','Delete records after successful download')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('53','Exit button')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('54','Door sensor')"
                        objdb.MyExecuteNonQuery(cmd)
                        ' The description 'Alarm' is used for both code 3 and code 55. Only Code
                        ' has to be unique.
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('55','Alarm')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('56','Recovery parameters')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('68','Register user photo')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('69','Edit user photo')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('70','Modify user name')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('71','Modify user permissions')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('76','Modify network settings IP')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('77','Modify network settings mask')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('78','Modify network settings gateway')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('79','Modify network settings DNS')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('80','Modify connection settings password')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('81','Modify connection settings device ID')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('82','Modify cloud server address')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('83','Modify cloud server port')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('87','Modify access control record settings')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('88','Modify face parameter icon')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('89','Modify fingerprint parameter icon')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('90','Modify finger vein parameter icon')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('91','Modify palmprint parameter icon')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('92','U-disk upgrade icon')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('100','Modify RF card information')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('101','Enroll face')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('102','Modify personnel permissions')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('103','Delete personnel permissions')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('104','Add personnel permissions')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('105','Delete access control records')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('106','Delete face')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('107','Delete personnel photo')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('108','Modify parameters')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('109','Select WIFISSID')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('110','proxy enable')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('111','proxyip modification')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('112','Proxy port modification')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('113','Change personnel password')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('114','Modify face information')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('115','Change operators password')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('116','Restore access control settings')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('117','The operator password is entered incorrectly')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('118','operator password lock')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('120','Modify the data length of the Legic card')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('121','Register finger vein')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('122','Modify finger vein')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('123','Delete finger vein')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('124','Register palmprint')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('125','Modify palmprint')"
                        objdb.MyExecuteNonQuery(cmd)
                        cmd.CommandText = "INSERT INTO OPCodes (Code,Description) VALUES ('126','Delete palmprint')"
                        ' Code 126 is the last entry. On a fresh database, this block ends with
                        ' every listed code present.
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try

                    Try
                        cmd.CommandText = "delete  FROM MasterSettings  where Name='Version' "
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    Try

                        cmd.CommandText = "insert into MasterSettings (Name,Value) values ('Version','eBio 2.5')"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try

                    v = 2.5


                End If


                ' The 2.5 step adds a DownloadDate column to DeviceLogs.
                If v = 2.5 Then

                    Try
                        ' The ALTER and the UPDATE share one Try. If the column already exists,
                        ' the ALTER throws and the UPDATE is skipped, so DownloadDate values from
                        ' an earlier run are kept.
                        cmd.CommandText = "ALTER TABLE DeviceLogs ADD DownloadDate datetime DEFAULT current_timestamp"
                        ' With DEFAULT current_timestamp, logs inserted later without a
                        ' DownloadDate get the database's current time.
                        objdb.MyExecuteNonQuery(cmd)
                        ' On SQL Server, a nullable column added with a default leaves the rows
                        ' that already exist as NULL. This update stamps every existing log with
                        ' the upgrade time. It uses the server's local clock, formatted with the
                        ' invariant culture.
                        cmd.CommandText = "Update DeviceLogs set DownloadDate='" & Now.ToString("yyyy-MM-dd HH:mm:ss", CultureInfo.InvariantCulture) & "'"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try

                    Try
                        cmd.CommandText = "delete  FROM MasterSettings  where Name='Version' "
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    Try

                        cmd.CommandText = "insert into MasterSettings (Name,Value) values ('Version','eBio 2.6')"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    v = 2.6

                End If


                ' The 2.6 step creates the payroll tables: components, cycles, salary structures
                ' and pay slips.
                If v = 2.6 Then

                    If objdb.DBType.Contains("MYSQL") Then
                        Try
                            ' PayComponents holds a Name, a Type and a SortOrder for each
                            ' component, with Type as free text of up to 50 characters.
                            cmd.CommandText = "CREATE TABLE PayComponents( Id INT NOT NULL  PRIMARY KEY, Name varchar(50), Type varchar(50), SortOrder Int)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "CREATE TABLE PayCycles( Id INT NOT NULL AUTO_INCREMENT  PRIMARY KEY, Name varchar(50), PayDate DateTime,FromDate  DateTime,ToDate  DateTime, Status varchar(50))"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' A bare number is not a valid column name. MySQL needs the backtick
                            ' quoting, and the SQL Server branch below uses brackets for the same
                            ' columns.
                            cmd.CommandText = "CREATE TABLE SalaryStructures( Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,  EmployeeId Int, EffectiveDate DateTime,GrossSalary varchar(50), NetSalary varchar(50), Remarks  varchar(250), `1` varchar(50), `2` varchar(50), `3` varchar(50), `4` varchar(50), `5` varchar(50), `6` varchar(50), `7` varchar(50), `8` varchar(50), `9` varchar(50), `10` varchar(50), `11` varchar(50), `12` varchar(50), `13` varchar(50), `14` varchar(50), `15` varchar(50), `16` varchar(50), `17` varchar(50), `18` varchar(50), `19` varchar(50), `20` varchar(50), `21` varchar(50), `22` varchar(50), `23` varchar(50), `24` varchar(50), `25` varchar(50), `26` varchar(50), `27` varchar(50), `28` varchar(50), `29` varchar(50), `30` varchar(50), `31` varchar(50), `32` varchar(50), `33` varchar(50), `34` varchar(50), `35` varchar(50), `36` varchar(50), `37` varchar(50), `38` varchar(50), `39` varchar(50), `40` varchar(50), `41` varchar(50), `42` varchar(50), `43` varchar(50), `44` varchar(50), `45` varchar(50), `46` varchar(50), `47` varchar(50), `48` varchar(50), `49` varchar(50), `50` varchar(50))"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' PaySlips repeats the fifty numbered columns of SalaryStructures, but
                            ' ties each row to a PayCycleId instead of an EffectiveDate.
                            cmd.CommandText = "CREATE TABLE PaySlips( Id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,  EmployeeId Int, PayCycleId Int,GrossSalary varchar(50), NetSalary varchar(50), Remarks  varchar(250), `1` varchar(50), `2` varchar(50), `3` varchar(50), `4` varchar(50), `5` varchar(50), `6` varchar(50), `7` varchar(50), `8` varchar(50), `9` varchar(50), `10` varchar(50), `11` varchar(50), `12` varchar(50), `13` varchar(50), `14` varchar(50), `15` varchar(50), `16` varchar(50), `17` varchar(50), `18` varchar(50), `19` varchar(50), `20` varchar(50), `21` varchar(50), `22` varchar(50), `23` varchar(50), `24` varchar(50), `25` varchar(50), `26` varchar(50), `27` varchar(50), `28` varchar(50), `29` varchar(50), `30` varchar(50), `31` varchar(50), `32` varchar(50), `33` varchar(50), `34` varchar(50), `35` varchar(50), `36` varchar(50), `37` varchar(50), `38` varchar(50), `39` varchar(50), `40` varchar(50), `41` varchar(50), `42` varchar(50), `43` varchar(50), `44` varchar(50), `45` varchar(50), `46` varchar(50), `47` varchar(50), `48` varchar(50), `49` varchar(50), `50` varchar(50))"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' This index serves lookups of salary structures by employee.
                            cmd.CommandText = "CREATE index IX_SalaryStructures_EId on SalaryStructures (EmployeeId)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            ' The PaySlips index leads with EmployeeId, followed by PayCycleId.
                            cmd.CommandText = "CREATE index IX_PaySlips_EId_PId on PaySlips (EmployeeId, PayCycleId)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try


                    Else
                        Try
                            ' In this SQL Server form, Id is Not Null without identity, matching
                            ' the MySQL table.
                            cmd.CommandText = "CREATE TABLE [PayComponents]( [Id] [int]  Not Null, [Name] [nvarchar](50) NULL,  Type [nvarchar](50), SortOrder [int] CONSTRAINT [PK_PayComponents] PRIMARY KEY CLUSTERED ( [Id] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "CREATE TABLE [PayCycles]( [Id] [int]  identity(1,1)  Not Null, [Name] [nvarchar](50) NULL,  PayDate [datetime],FromDate  [datetime],ToDate  [datetime], Status [nvarchar](50) CONSTRAINT [PK_PayCycles] PRIMARY KEY CLUSTERED ( [Id] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' The numbered columns are written in brackets here, matching the
                            ' backtick quoting in the MySQL branch.
                            cmd.CommandText = "CREATE TABLE [SalaryStructures]( [Id] [int]  identity(1,1)  Not Null, [EmployeeId] [int] NULL,  EffectiveDate [datetime], [GrossSalary] [nvarchar](50) NULL,  NetSalary [nvarchar](50), Remarks  [nvarchar](250), [1] [nvarchar](50), [2] [nvarchar](50), [3] [nvarchar](50), [4] [nvarchar](50), [5] [nvarchar](50), [6] [nvarchar](50), [7] [nvarchar](50), [8] [nvarchar](50), [9] [nvarchar](50), [10] [nvarchar](50), [11] [nvarchar](50), [12] [nvarchar](50), [13] [nvarchar](50), [14] [nvarchar](50), [15] [nvarchar](50), [16] [nvarchar](50), [17] [nvarchar](50), [18] [nvarchar](50), [19] [nvarchar](50), [20] [nvarchar](50), [21] [nvarchar](50), [22] [nvarchar](50), [23] [nvarchar](50), [24] [nvarchar](50), [25] [nvarchar](50), [26] [nvarchar](50), [27] [nvarchar](50), [28] [nvarchar](50), [29] [nvarchar](50), [30] [nvarchar](50), [31] [nvarchar](50), [32] [nvarchar](50), [33] [nvarchar](50), [34] [nvarchar](50), [35] [nvarchar](50), [36] [nvarchar](50), [37] [nvarchar](50), [38] [nvarchar](50), [39] [nvarchar](50), [40] [nvarchar](50), [41] [nvarchar](50), [42] [nvarchar](50), [43] [nvarchar](50), [44] [nvarchar](50), [45] [nvarchar](50), [46] [nvarchar](50), [47] [nvarchar](50), [48] [nvarchar](50), [49] [nvarchar](50), [50] [nvarchar](50)  CONSTRAINT [PK_SalaryStructures] PRIMARY KEY CLUSTERED ( [Id] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "CREATE TABLE [PaySlips]( [Id] [int]  identity(1,1)  Not Null, [EmployeeId] [int] NULL,  PayCycleId [int], [GrossSalary] [nvarchar](50) NULL,  NetSalary [nvarchar](50), Remarks  [nvarchar](250), [1] [nvarchar](50), [2] [nvarchar](50), [3] [nvarchar](50), [4] [nvarchar](50), [5] [nvarchar](50), [6] [nvarchar](50), [7] [nvarchar](50), [8] [nvarchar](50), [9] [nvarchar](50), [10] [nvarchar](50), [11] [nvarchar](50), [12] [nvarchar](50), [13] [nvarchar](50), [14] [nvarchar](50), [15] [nvarchar](50), [16] [nvarchar](50), [17] [nvarchar](50), [18] [nvarchar](50), [19] [nvarchar](50), [20] [nvarchar](50), [21] [nvarchar](50), [22] [nvarchar](50), [23] [nvarchar](50), [24] [nvarchar](50), [25] [nvarchar](50), [26] [nvarchar](50), [27] [nvarchar](50), [28] [nvarchar](50), [29] [nvarchar](50), [30] [nvarchar](50), [31] [nvarchar](50), [32] [nvarchar](50), [33] [nvarchar](50), [34] [nvarchar](50), [35] [nvarchar](50), [36] [nvarchar](50), [37] [nvarchar](50), [38] [nvarchar](50), [39] [nvarchar](50), [40] [nvarchar](50), [41] [nvarchar](50), [42] [nvarchar](50), [43] [nvarchar](50), [44] [nvarchar](50), [45] [nvarchar](50), [46] [nvarchar](50), [47] [nvarchar](50), [48] [nvarchar](50), [49] [nvarchar](50), [50] [nvarchar](50)  CONSTRAINT [PK_PaySlips] PRIMARY KEY CLUSTERED ( [Id] ASC ) ) ON [PRIMARY]"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "CREATE index IX_SalaryStructures_EId on SalaryStructures (EmployeeId)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "CREATE index IX_PaySlips_EId_PId on PaySlips (EmployeeId, PayCycleId)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                    End If
                    Try
                        ' PayComponents.Id has no identity, so the rows are numbered here. The Ids
                        ' 1 to 50 line up with the fifty numbered columns of SalaryStructures and
                        ' PaySlips. Each component starts with an empty Name and Type and a
                        ' SortOrder of 0. All the inserts share one Try, so on a rerun the first
                        ' duplicate Id stops the loop.
                        For i As Integer = 1 To 50
                            ' The loop counter is written as a quoted literal, such as '7', into
                            ' the integer Id column.
                            cmd.CommandText = "INSERT INTO PayComponents (Id,Name,Type,SortOrder) VALUES ('" & i & "','','','0')"
                            objdb.MyExecuteNonQuery(cmd)
                        Next
                    Catch ex As Exception

                    End Try

                    Try
                        cmd.CommandText = "delete  FROM MasterSettings  where Name='Version' "
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    Try

                        cmd.CommandText = "insert into MasterSettings (Name,Value) values ('Version','eBio 2.7')"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try

                    v = 2.7

                End If

                ' The 2.7 step adds an Expiry text column to Users and a Settings text column to
                ' LocationEmployees.
                If v = 2.7 Then
                    If objdb.DBType.Contains("MYSQL") Then
                        Try
                            cmd.CommandText = "ALTER TABLE Users ADD Expiry varchar(50)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                        Try
                            ' Settings belongs to one location and employee pair, since
                            ' LocationEmployees is keyed on that pair.
                            cmd.CommandText = "ALTER TABLE LocationEmployees ADD Settings varchar(200)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try


                    Else
                        Try
                            cmd.CommandText = "ALTER TABLE Users ADD Expiry nvarchar(50)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try
                        Try
                            cmd.CommandText = "ALTER TABLE LocationEmployees ADD Settings nvarchar(200)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                    End If
                    Try
                        cmd.CommandText = "delete  FROM MasterSettings  where Name='Version' "
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    Try

                        cmd.CommandText = "insert into MasterSettings (Name,Value) values ('Version','eBio 2.8')"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    v = 2.8
                End If

                ' The 2.8 step adds a 50-character AttDirectionCode column to DeviceLogs.
                If v = 2.8 Then
                    If objdb.DBType.Contains("MYSQL") Then
                        Try
                            cmd.CommandText = "ALTER TABLE DeviceLogs ADD AttDirectionCode varchar(50)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                    Else
                        Try
                            cmd.CommandText = "ALTER TABLE DeviceLogs ADD AttDirectionCode nvarchar(50)"
                            objdb.MyExecuteNonQuery(cmd)
                        Catch ex As Exception

                        End Try

                    End If

                    Try
                        cmd.CommandText = "delete  FROM MasterSettings  where Name='Version' "
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    Try

                        cmd.CommandText = "insert into MasterSettings (Name,Value) values ('Version','eBio 2.9')"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    v = 2.9
                End If


                ' The 2.9 step encrypts the Bio value of every EmployeesBio row whose BioName is
                ' 'AI'.
                If v = 2.9 Then

                    Try
                        ' This step rewrites Bio in place with its encrypted form, so it is not
                        ' repeatable. A second run over the same rows would encrypt values that
                        ' are already encrypted. Only the version write after it keeps it to a
                        ' single run.
                        cmd.CommandText = "select EmployeeBioId  FROM EmployeesBio  where BioName='AI' "
                        ' The first query loads only the Ids. Each Bio is then read by its own
                        ' query inside the loop.
                        Dim dtBioIds As New DataTable
                        objdb.MyTableFill(cmd, dtBioIds)
                        For Each dr As DataRow In dtBioIds.Rows
                            ' A NULL EmployeeBioId cannot convert to String. It throws outside the
                            ' per-row Try, which ends the loop through the step's Catch.
                            Dim EmpBioId As String = dr("EmployeeBioId")
                            Dim dtBio As New DataTable
                            cmd.CommandText = "select Bio  FROM EmployeesBio  where EmployeeBioId='" & EmpBioId & "' "
                            ' The query for each row loads one Bio at a time instead of fetching
                            ' them all with the Id list.
                            objdb.MyTableFill(cmd, dtBio)
                            ' The Try is per row. A row whose Bio cannot be read or encrypted
                            ' keeps its old value, and the loop moves on to the next row.
                            Try
                                ' A NULL Bio, or a row that no longer exists, makes this line
                                ' throw, and the per-row Catch absorbs it.
                                Dim bio As String = eBioServerLibrary.Utilities.Encryption64.Encrypt(dtBio.Rows(0).Item("Bio"), "<ENCRYPTION_KEY>")
                                cmd.CommandText = "Update EmployeesBio set Bio='" & bio & "'  where EmployeeBioId='" & EmpBioId & "' "
                                objdb.MyExecuteNonQuery(cmd)
                            Catch ex As Exception

                            End Try
                        Next

                    Catch ex As Exception

                    End Try


                    Try
                        cmd.CommandText = "delete  FROM MasterSettings  where Name='Version' "
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    Try

                        cmd.CommandText = "insert into MasterSettings (Name,Value) values ('Version','eBio 3.0')"
                        objdb.MyExecuteNonQuery(cmd)
                    Catch ex As Exception

                    End Try
                    ' This matches the text "eBio 3.0" written just above, which reads as 3.
                    v = 3

                End If


            Catch ex As Exception

            Finally
                ' The connection is released once, after all steps, whether they finished or the
                ' outer Catch stopped them.
                objdb.UnloadDB()
            End Try
        End Sub

    End Class
End Namespace
