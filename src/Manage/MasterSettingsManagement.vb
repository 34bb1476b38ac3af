Imports System.IO
Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Data.Admin
Imports eBioServerLibrary.Utilities
Imports System.Management
Imports Microsoft.Win32

Namespace Manage
''' <summary>
''' Every member is Shared, so license state lives in shared fields such as
''' strActivationCodeFromFile and LicenseKey. ValidateLicense compares against
''' strActivationCodeFromFile, which GetLicenseKey() sets, so GetLicenseKey() must run first.
''' </summary>
Public Class MasterSettingsManagement : Inherits DatabaseConnection
#Region "Master Settings "

    ''' <summary>
    ''' Builds a fresh MasterSettings and fills it from the encrypted license file. It checks the
    ''' stored server name against the live database server, validates the license and, when
    ''' UpdateLicense is True, writes the result back. Any exception replaces objError with a new
    ''' ErrorObj carrying the message.
    ''' </summary>
    Public Shared Sub GetMasterSettingsDetails(ByRef objMasterSettings As MasterSettings, ByRef objError As ErrorObj, Optional ByVal UpdateLicense As Boolean = True)
        Dim debugErr As String = ""
        Try
            objError.Message = ""

            objMasterSettings = New MasterSettings

            ' Read license key
            Try
                ' GetLicenseKey also records this machine's activation code in
                ' strActivationCodeFromFile, which ValidateLicense later requires to match. A read
                ' failure leaves an empty key.
                objMasterSettings.LiecenecKey = GetLicenseKey()
            Catch ex As Exception
                objMasterSettings.LiecenecKey = ""
            End Try
            objMasterSettings.ActivationCodeFromFile = strActivationCodeFromFile
            objMasterSettings.ActivationCode = ""
            objMasterSettings.License = ""
            objMasterSettings.IsValidLicense = False
            ' These limits are fallbacks. ValidateLicense overwrites them only when the license
            ' passes its checks, so otherwise 200 employees and 5 devices remain.
            objMasterSettings.LEmployees = 200
            objMasterSettings.LDevices = 5


            'Start =================================== Validate Server name ================================================

            Dim strServerName As String = "" 'ServerName
            ' Only these two database types get a queried server name. For any other DBTypeCode
            ' strServerName stays empty, so a stored name matches only if it is also empty.
            If DBTypeCode = "789" Or DBTypeCode = "123" Then
                strServerName = GetServerName()
                If DBTypeCode = "789" Then
                    objMasterSettings.DBType = "MS SQL Server"
                Else
                    objMasterSettings.DBType = "Oracle"
                End If
            End If

            ' The decrypted text is expected as ActivationCode;License;ServerName; as written by
            ' SaveLicenseKey. An empty key skips parsing and keeps the defaults above.
            LicenseKey = Encryption64.Decrypt(objMasterSettings.LiecenecKey, "YOUR_CRYPT_KEY")
            'Format of Lic file: ActivationCode; License; SERVER NAME
            If LicenseKey <> "" Then
                Try
                    ' Fewer than three fields throws an index error that the empty Catch swallows,
                    ' keeping whichever fields were already assigned.
                    Dim strValues() As String = LicenseKey.Split(";"c)
                    objMasterSettings.ActivationCode = strValues(0)
                    objMasterSettings.License = strValues(1)
                    objMasterSettings.ServerName = strValues(2)
                    ' A license recorded for another database server loses its stored activation
                    ' code and adopts the current server name. The code is then regenerated below,
                    ' and the license must validate against it.
                    If strServerName <> objMasterSettings.ServerName Then
                        objMasterSettings.ActivationCode = ""
                        objMasterSettings.ServerName = strServerName
                    End If
                Catch ex As Exception
                End Try
            End If

            'End =================================== Validate Server name ================================================
            If objMasterSettings.ActivationCode = "" Then
                ' Falls back to the code derived from this machine. "0" means no serial number or
                ' network address was found, and ValidateLicense rejects it.
                objMasterSettings.ActivationCode = GetActivationCode()
                If objMasterSettings.ActivationCode <> "0" Then
                    objMasterSettings.ActivationCode.Substring(14, objMasterSettings.ActivationCode.Length - 14)
                End If
            End If
            ' LEmployees and LDevices go by reference, so a valid license replaces the defaults
            ' with its encoded limits.
            objMasterSettings.IsValidLicense = ValidateLicense(objMasterSettings.License, objMasterSettings.ActivationCode, objMasterSettings.LEmployees, objMasterSettings.LDevices)
            If UpdateLicense Then
                ' Rewrites the license file with the possibly corrected activation code and server
                ' name, so a server mismatch is persisted.
                SaveLicenseKey(objMasterSettings)
            End If

        Catch ex As Exception
            debugErr = debugErr + "Error:" + ex.ToString() & vbCrLf
            debugErr &= "Error:" & ex.StackTrace.ToString() & vbCrLf

            objError = New ErrorObj
            objError.Message = ex.Message
        End Try
    End Sub
    Public Shared Function GetLicenseKey() As String
        Dim sLicense As String = ""
        ' The license file is named by the encrypted activation code plus ".lic" in the
        ' application base directory, and only its first line is read. With a code of "0" or no
        ' such file, the result is empty and strActivationCodeFromFile is left unchanged.
        Dim strActivationCode As String = GetActivationCode()
        If strActivationCode <> "0" Then
            strActivationCodeFromFile = strActivationCode
            Dim strKey As String = EncryptPassword.getEncryptedPassword(strActivationCode)
            If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "/" & strKey & ".lic") Then

                Dim objStreameader As StreamReader
                objStreameader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "/" & strKey & ".lic")


                sLicense = objStreameader.ReadLine()
                objStreameader.Close()
            End If
        End If
        Return sLicense
    End Function

    ''' <summary>
    ''' Adds Companies and Devices tables to the caller's DataSet and fills them, so the DataSet
    ''' must not already hold tables with those names. Each company row gets an EmployeeCount column
    ''' from the correlated subquery.
    ''' </summary>
    Public Shared Sub GetLicenseInfo(ByRef dsSet As DataSet, ByRef objError As ErrorObj)
        Dim objDBConnect As New DBConnect
        Try
            dsSet.Tables.Add("Companies")
            dsSet.Tables.Add("Devices")

            objError.Message = ""
            Dim objCommand As New OleDb.OleDbCommand
            objCommand.CommandText = "SELECT Companies.*, (SELECT COUNT(1) FROM employees WHERE Employees.CompanyId = Companies.CompanyId) AS EmployeeCount FROM Companies"
            objDBConnect.MyTableFill(objCommand, dsSet.Tables("Companies"))

            objCommand.CommandText = "SELECT * FROM Devices "
            objDBConnect.MyTableFill(objCommand, dsSet.Tables("Devices"))

        Catch ex As Exception

            objError = New ErrorObj
            objError.Message = ex.Message
        Finally
            ' Runs in Finally so the connection is released whether or not a fill failed.
            objDBConnect.UnloadDB()
        End Try
    End Sub


    ''' <summary>
    ''' Only when DBTypeCode is "319" does this read the license file and return the machine's
    ''' activation code through ActivationCode. For any other type ActivationCode is untouched and
    ''' the initial sLicense value is returned. Unlike the parameterless overload, it does not set
    ''' strActivationCodeFromFile.
    ''' </summary>
    Public Shared Function GetLicenseKey(ByRef ActivationCode As String)
        Dim sLicense As String = "0000-0000-0000-0000-0000"

        If (DBTypeCode = "319") Then
            ActivationCode = GetActivationCode()
            If ActivationCode <> "0" Then
                Dim strKey As String = EncryptPassword.getEncryptedPassword(ActivationCode)
                If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "/" & strKey & ".lic") Then

                    Dim objStreameader As StreamReader
                    objStreameader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "/" & strKey & ".lic")


                    sLicense = objStreameader.ReadLine()
                    objStreameader.Close()
                End If
            End If
        End If
        Return sLicense
    End Function

    Public Shared Sub SaveLicenseKey(ByVal ObjMasterSettings As MasterSettings)
        Dim strFile As String = ""
        ' Field order and the trailing semicolon match the split in GetMasterSettingsDetails,
        ' which reads fields 0 to 2.
        strFile = ObjMasterSettings.ActivationCode + ";" + ObjMasterSettings.License + ";" + ObjMasterSettings.ServerName + ";"
        Dim strActivationCode As String = GetActivationCode()
        Dim objStreameader As StreamWriter
        ' File.CreateText overwrites any existing file. The name comes from the activation code
        ' computed now, not from ObjMasterSettings.ActivationCode, so it is the same file
        ' GetLicenseKey() reads.
        objStreameader = File.CreateText(AppDomain.CurrentDomain.BaseDirectory & "/" & EncryptPassword.getEncryptedPassword(strActivationCode) & ".lic")
        objStreameader.WriteLine(Encryption64.Encrypt(strFile, "YOUR_CRYPT_KEY"))
        objStreameader.Close()
    End Sub


    ' Get  Server Name
    Public Shared Function GetServerName() As String

        Dim ReturnValue As String
        Dim strServerName As String = ""

        Dim objDBConnect As DBConnect
        Dim objCommand As OleDb.OleDbCommand
        Dim objData As DataTable
        Try

            objDBConnect = New DBConnect
            objCommand = New OleDb.OleDbCommand
            ' The "789" type asks SQL Server for its machine name and "123" asks Oracle for its
            ' host name. When DBConnect reports MYSQL, the MySQL hostname query replaces either.
            If DBTypeCode = "789" Then
                objCommand.CommandText = "select serverproperty('MachineName')  as ServerName"
            ElseIf DBTypeCode = "123" Then
                objCommand.CommandText = "SELECT UTL_INADDR.GET_HOST_NAME as ServerName from dual"
            End If
            If objDBConnect.DBType = "MYSQL" Then
                objCommand.CommandText = "select @@hostname  as ServerName"
            End If
            objData = New DataTable
            objDBConnect.MyTableFill(objCommand, objData)
            If objData.Rows.Count > 0 Then
                ' Only the first row is used; an empty result returns an empty string.
                strServerName = objData.Rows(0)("ServerName")
            End If
            objDBConnect.UnloadDB()
            ReturnValue = strServerName
        Catch ex As Exception
            ' Any failure yields "Default" and skips UnloadDB.
            ReturnValue = "Default"
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Derives a per-machine activation code from the OS serial number, or from the first non-empty
    ''' network physical address when that is blank. The code is persisted in a .lic file named by
    ''' the encrypted serial, so later calls return the same value. Returns "0" when no identifier
    ''' is found.
    ''' </summary>
    Public Shared Function GetActivationCode() As String
        Dim ReturnValue As String = "0"

        Dim strSerialNumber As String = ""
        Try
            strSerialNumber = GetOSSerialNumber()
        Catch ex As Exception
            strSerialNumber = ""
        End Try
        If Trim(strSerialNumber) = "" Then
            Try
                Dim nics As System.Net.NetworkInformation.NetworkInterface() = System.Net.NetworkInformation.NetworkInterface.GetAllNetworkInterfaces()
                For Each nic As System.Net.NetworkInformation.NetworkInterface In nics
                    strSerialNumber = nic.GetPhysicalAddress.ToString()
                    If strSerialNumber <> "" Then 'Exit for the first physical address
                        Exit For
                    End If
                Next
            Catch ex As Exception

            End Try
        End If
        Try
            If Trim(strSerialNumber) <> "" Then
                Dim ActivationCode As String = "0"
                Dim iNumber As Integer = 0
                Dim iTotal As Integer = 0
                Dim cnt As Integer
                ' Non-digit characters fail CInt and are skipped, so "12A3" gives iTotal 6.
                For cnt = 0 To strSerialNumber.Length - 1
                    Try
                        iNumber = CInt(strSerialNumber.Substring(cnt, 1))
                        iTotal = iTotal + iNumber
                    Catch ex As Exception

                    End Try
                Next

                Dim strKey As String = EncryptPassword.getEncryptedPassword(strSerialNumber)
                If File.Exists(AppDomain.CurrentDomain.BaseDirectory & "/" & strKey & ".lic") Then

                    Dim objStreameader As StreamReader
                    objStreameader = File.OpenText(AppDomain.CurrentDomain.BaseDirectory & "/" & strKey & ".lic")


                    ReturnValue = objStreameader.ReadLine()
                    objStreameader.Close()
                End If
                ' A stored value longer than ten characters or containing "EL" is reused as is.
                ' Otherwise a new code is generated, including when no file exists and ReturnValue
                ' is still "0".
                If ReturnValue.Length > 10 Or ReturnValue.Contains("EL") Then
                    ActivationCode = ReturnValue
                Else
                    Dim strDate As Date = "2017-01-01"
                    ' The digit total moves a fixed base date back that many days. The yyyyMMdd
                    ' text with iTotal appended is read as a number and offset by 1234567899. For
                    ' iTotal 6 that is an eight-digit date followed by 6.
                    strDate = strDate.AddDays(-1 * iTotal)
                    ActivationCode = (CLng(strDate.ToString("yyyyMMdd") & iTotal) + 1234567899).ToString

                    ' The prefix embeds the current time and date, so each generation differs.
                    ' Persisting below keeps the first one stable.
                    ActivationCode = "EL" + Now.ToString("HHmm") + Now.ToString("ddMMyyyy") + ActivationCode
                End If
                ' Writes only when the code changed, so an accepted stored code is never
                ' rewritten.
                If ReturnValue <> ActivationCode Then
                    ReturnValue = ActivationCode
                    Dim objStreameader As StreamWriter

                    objStreameader = File.CreateText(AppDomain.CurrentDomain.BaseDirectory & "/" & strKey & ".lic")


                    objStreameader.WriteLine(ActivationCode)
                    objStreameader.Close()
                End If
            End If
        Catch ex As Exception
        End Try
        Return ReturnValue
    End Function

    ''' <summary>
    ''' Expects six four-digit groups joined by dashes. Positions are checked against this machine's
    ''' activation code and DBTypeCode. Groups five and six carry checksums, and the employee and
    ''' device limits are decoded from scattered digits.
    ''' </summary>
    Public Shared Function ValidateLicense(ByVal varLicense As String, ByVal ActivationCode As String, ByRef varEmployee As Integer, ByRef varDevice As Integer, Optional ByRef WebLicense As Boolean = False, Optional ByRef BIOLicense As Boolean = False) As Boolean
        Dim ReturnValue As Boolean

        Dim ActiveKey As Boolean = False
        ' Any activation code other than the one GetLicenseKey() recorded fails at once, as does
        ' "0".
        If ActivationCode <> strActivationCodeFromFile Then
            ReturnValue = ActiveKey
        Else

            Dim cnt As Integer = 0
            Dim varvalue As Integer

            If ActivationCode = "0" Then
                ReturnValue = False
            Else

                Dim strVals As String() = varLicense.Split(New Char() {"-"c})
                ' More than six groups fails. Fewer than six raises an index error in the loop,
                ' which the surrounding Catch swallows.
                If strVals.Length > 6 Then
                    ReturnValue = ActiveKey
                Else
                    cnt = 0
                    Dim intVal As Integer
                    Try
                        For cnt = 0 To 5
                            If strVals(cnt).Length = 4 Then
                                Try
                                    intVal = CInt(strVals(cnt))
                                Catch ex As Exception
                                    Return ActiveKey
                                End Try
                            Else
                                Return ActiveKey
                            End If
                        Next
                    Catch ex As Exception

                    End Try
                    Dim iNumber As Integer = 0
                    Dim iTotal As Integer = 0

                    If Trim(ActivationCode) <> "0" Then
                        ' Each character adds its digit plus one, and a non-digit reuses the
                        ' previous iNumber, so "EL5" gives 1 + 1 + 6 = 8.
                        For cnt = 0 To ActivationCode.Length - 1
                            Try
                                iNumber = CInt(ActivationCode.Substring(cnt, 1))
                            Catch ex As Exception

                            End Try
                            iTotal = iTotal + iNumber + 1
                        Next
                    End If
                    Dim strCodeTotal As String = CommonFunctions.PrefixZero(iTotal, 3)
                    ' The padded total's first, second and third characters must sit at positions
                    ' 5, 16 and 11. DBTypeCode's digits must appear reversed at positions 0, 7 and
                    ' 17, so for "789" those are 9, 8 and 7.
                    If varLicense.Substring(5, 1) = strCodeTotal.Substring(0, 1) And varLicense.Substring(11, 1) = strCodeTotal.Substring(2, 1) And varLicense.Substring(16, 1) = strCodeTotal.Substring(1, 1) Then
                        If varLicense.Substring(0, 1) = DBTypeCode.Substring(2, 1) And varLicense.Substring(7, 1) = DBTypeCode.Substring(1, 1) And varLicense.Substring(17, 1) = DBTypeCode.Substring(0, 1) Then
                            ActiveKey = True
                        Else
                            ActiveKey = False
                        End If
                    Else
                        ActiveKey = False
                    End If

                    Dim iLicenseTotal As Integer
                    cnt = 0
                    ' Sums the digits of the first 19 characters, the first four groups; dashes
                    ' fail CInt and are skipped.
                    For cnt = 0 To 19 - 1
                        varvalue = 0
                        Try
                            varvalue = CInt((varLicense.Substring(cnt, 1)))
                            iLicenseTotal += varvalue
                        Catch ex As Exception
                        End Try
                    Next

                    ' Group five must equal (sum × 999) Mod 9999, so a digit sum of 50 gives 49950
                    ' Mod 9999 = 9954.
                    If ((iLicenseTotal * 999) Mod 9999) <> CInt(Mid(varLicense, 21, 4)) Then
                        ActiveKey = False
                    End If

                    ' Employees come from the digits at positions 18, 3 and 13 times 100, so "123"
                    ' gives 12300. Devices come from positions 12, 2 and 6. The top values 99900
                    ' and 990 are widened to 9990000 and 99000.
                    If ActiveKey = True Then
                        'Active Key only

                        varEmployee = CInt((varLicense.Substring(18, 1) & varLicense.Substring(3, 1) & varLicense.Substring(13, 1))) * 100
                        varDevice = CInt((varLicense.Substring(12, 1) & varLicense.Substring(2, 1) & varLicense.Substring(6, 1)))

                        If varEmployee = 99900 Then
                            varEmployee = 9990000
                        End If
                        If varDevice = 990 Then
                            varDevice = 99000
                        End If

                    End If

                    Try
                        ' Group six is tested against two formulas and can set WebLicense or
                        ' BIOLicense; a digit sum of 50 needs 8848 or 7742. These flags are only
                        ' ever set True here.
                        If (iLicenseTotal * 888) Mod 8888 = CInt(Mid(varLicense, 26, 4)) Then
                            'Web License
                            WebLicense = True
                        End If
                    Catch ex As Exception

                    End Try

                    Try
                        If (iLicenseTotal * 777) Mod 7777 = CInt(Mid(varLicense, 26, 4)) Then
                            'BIO License
                            BIOLicense = True
                        End If
                    Catch ex As Exception

                    End Try

                    ' Group-six results do not change the return value; ActiveKey alone decides
                    ' it.
                    ReturnValue = ActiveKey
                End If
            End If


        End If

        Return ReturnValue
    End Function

    ''' <summary>
    ''' Returns the first non-empty WMI SerialNumber. If none is found or WMI fails, it reads
    ''' ProductId from the registry view matching the OS bitness.
    ''' </summary>
    Public Shared Function GetOSSerialNumber() As String
        Dim ReturnValue As String
        Dim OSSerialNumber As String = ""
        Dim SelectQuery As String
        Try
            SelectQuery = "Select SerialNumber from  Win32_operatingSystem "
            Dim searchProcedure As New ManagementObjectSearcher(SelectQuery)
            Dim items As ManagementObjectCollection = searchProcedure.Get

            For Each item As ManagementObject In items
                OSSerialNumber = DirectCast(item("SerialNumber"), String)
                If OSSerialNumber <> "" Then
                    ReturnValue = OSSerialNumber
                    Return ReturnValue
                End If
            Next
        Catch ex As Exception
            OSSerialNumber = ""
        End Try
        Dim key1 As RegistryKey
        ' Opening the 64-bit view explicitly lets a 32-bit process on 64-bit Windows read the real
        ' key rather than the redirected one.
        If (Environment.Is64BitOperatingSystem) Then
            key1 = RegistryKey.OpenBaseKey(
              Microsoft.Win32.RegistryHive.LocalMachine,
              Microsoft.Win32.RegistryView.Registry64)
        Else
            key1 = RegistryKey.OpenBaseKey(
              Microsoft.Win32.RegistryHive.LocalMachine,
              Microsoft.Win32.RegistryView.Registry32)
        End If
        ' This lookup is outside the Try, so a missing key or value throws to the caller.
        ' GetActivationCode catches that and treats the serial as empty.
        OSSerialNumber = key1.OpenSubKey("Software\Microsoft\Windows NT\CurrentVersion").GetValue("ProductId").ToString()
        ReturnValue = OSSerialNumber
        Return ReturnValue
    End Function
#End Region

End Class
End Namespace
