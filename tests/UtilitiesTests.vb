Imports System.Windows.Forms
Imports eBioServerLibrary

Public Class UtilitiesTests

    <Fact>
    Public Sub DesAesAndXorCiphersRoundTrip()
        Dim Cipher As String = Encryption64.Encrypt("Pass@123", "<encryption-key>")
        Assert.NotEqual("Pass@123", Cipher)
        Assert.Equal("Pass@123", Encryption64.Decrypt(Cipher, "<encryption-key>"))
        ' Decrypting with a different key returns an empty string instead of throwing.
        Assert.Equal("", Encryption64.Decrypt(Cipher, "other-key"))
        Assert.Equal("", Encryption64.Encrypt(Nothing, "<encryption-key>"))

        ' The AES calls take the key first and the text second, the reverse of Encrypt and
        ' Decrypt.
        Dim AesCipher As String = Encryption64.AESEncryptString("0123456789abcdef", "device log 42")
        Assert.Equal("device log 42", Encryption64.AESDecryptString("0123456789abcdef", AesCipher))

        ' Each character code is XORed with 74: 'A' (65) gives 11 and 'B' (66) gives 8, and
        ' applying the cipher twice restores the text.
        Assert.Equal(ChrW(65 Xor 74) & ChrW(66 Xor 74), Encryption64.DecryptLogs_XORCipher("AB"))
        Assert.Equal("1001,2024-01-05", Encryption64.DecryptLogs_XORCipher(Encryption64.DecryptLogs_XORCipher("1001,2024-01-05")))
    End Sub

    <Fact>
    Public Sub CallsSideBySideKeepTheirOwnKeys()
        ' Both threads may increment this counter, so Interlocked is used.
        Dim Failures As Integer = 0
        ' Each thread round-trips 3000 times with its own key; any mismatch means one call used
        ' the other thread's key.
        Dim Workers = From Key In {"<encryption-key>", "other-key"}
                      Select New Threading.Thread(Sub()
                                                      For i As Integer = 1 To 3000
                                                          If Encryption64.Decrypt(Encryption64.Encrypt("Pass@123", Key), Key) <> "Pass@123" Then Threading.Interlocked.Increment(Failures)
                                                      Next
                                                  End Sub)
        ' ToList builds the threads once; otherwise Start and Join would each re-run the deferred
        ' query and Join would wait on new, never-started threads.
        Dim Threads = Workers.ToList()
        Threads.ForEach(Sub(objThread) objThread.Start())
        Threads.ForEach(Sub(objThread) objThread.Join())
        Assert.Equal(0, Failures)
    End Sub

    <Fact>
    Public Sub UrlTokensAreUrlSafeAndDecodeBack()
        ' The token must not contain the Base64 characters +, / or =.
        Dim Token As String = URLEncodeDecode.Encode("EmployeeId=17&Month=3")
        Assert.DoesNotContain("+", Token)
        Assert.DoesNotContain("/", Token)
        Assert.DoesNotContain("=", Token)
        Assert.Equal("EmployeeId=17&Month=3", URLEncodeDecode.Decode(Token))
        Assert.Equal("3", URLEncodeDecode.GetQueryString("EmployeeId=17&Month=3", "Month"))
        Assert.Equal("", URLEncodeDecode.GetQueryString("EmployeeId=17&Month=3", "Year"))
        ' A key present without "=" yields an empty value.
        Assert.Equal("", URLEncodeDecode.GetQueryString("Print&Month=3", "Print"))
        ' Only the first "=" separates the key, so the value keeps its own "=".
        Assert.Equal("a=b", URLEncodeDecode.GetQueryString("Month=3&Filter=a=b", "Filter"))
    End Sub

    <Fact>
    Public Sub PasswordsAreStoredEncrypted()
        Dim Stored As String = EncryptPassword.getEncryptedPassword("Secret#1")
        ' Encryption is repeatable, which lets a typed password be compared with the stored one.
        Assert.Equal(Stored, EncryptPassword.getEncryptedPassword("Secret#1"))
        Assert.NotEqual(Stored, EncryptPassword.getEncryptedPassword("Secret#2"))
        ' The stored value is the Base64 of the UTF-8 bytes of Encrypt's output, so it is
        ' unwrapped before Decrypt.
        Dim DesText As String = Text.Encoding.UTF8.GetString(Convert.FromBase64String(Stored))
        Assert.Equal("Secret#1", Encryption64.Decrypt(DesText, "CHANGE_ME_KEY"))
    End Sub

    <Fact>
    Public Sub DatesMonthsAndMinutesAreFormatted()
        Dim objDateFormat As New Utilities.DateFormat
        ' True adds the time after a "T"; False gives the date alone.
        Assert.Equal("2024-03-05T07:08:09", objDateFormat.ConverDateToString(New DateTime(2024, 3, 5, 7, 8, 9), True))
        Assert.Equal("2024-11-25", objDateFormat.ConverDateToString(New DateTime(2024, 11, 25), False))
        ' Nothing is the earliest Date value, which is written as 1900-01-01.
        Assert.Equal("1900-01-01", objDateFormat.ConverDateToString(Nothing, False))
        ' Month indexes start at 1 and only three-letter names match; a full name gives 0.
        Assert.Equal(9, objDateFormat.GetMonthIndex("Sep"))
        Assert.Equal(0, objDateFormat.GetMonthIndex("September"))
        Assert.Equal("Dec", objDateFormat.GetMonthName(12))
        Assert.Equal("", objDateFormat.GetMonthName(13))
        ' 125 minutes is 2 hours 5 minutes with an unpadded hour, while under an hour the hour is
        ' written "00".
        Assert.Equal("2:05", objDateFormat.ConvertMinuteToProperFormat(125))
        Assert.Equal("00:45", objDateFormat.ConvertMinuteToProperFormat(45))
        Assert.Equal("00:07", objDateFormat.ConvertMinuteToProperFormat(7))
    End Sub

    <Fact>
    Public Sub MonthsAreLoadedIntoAComboBox()
        Dim drpMonth As New ComboBox With {.DropDownStyle = ComboBoxStyle.DropDownList}
        Call New Utilities.DateFormat().LoadMonths(drpMonth)
        Assert.Equal(12, drpMonth.Items.Count)
        Assert.Equal("Jan", drpMonth.Items(0))
        Assert.Equal("Dec", drpMonth.Items(11))
        ' LoadMonths selects the current month; SelectedIndex is 0-based, hence Month minus 1.
        Assert.Equal(Now.Month - 1, drpMonth.SelectedIndex)
    End Sub
End Class
