Imports System.IO
Imports System.Security.Cryptography
Imports System.Text

Namespace Utilities
Public Class Encryption64

    ''' <summary>
    ''' Shared by Encrypt and Decrypt; a round trip only works when both use these same bytes.
    ''' </summary>
    Private Shared IV() As Byte = {&H12, &H34, &H56, &H78, &H90, &HAB, &HCD, &HEF}


    ''' <summary>
    ''' XORs each character with the key character picked by index Mod key length; XOR undoes
    ''' itself, so the same call both scrambles and restores text, and the output length equals the
    ''' input length.
    ''' </summary>
    Public Shared Function DecryptLogs_XORCipher(ByVal szPlainText As String) As String
        'Create a new instance of a StringBuilder class to hold the cipher text data
        Dim szCipherTextStringBuilder As New StringBuilder(szPlainText.Length)

        'Define a new instance of a Char type that will temporarily hold the letter converted
        Dim cConvertedLetter As Char

        'Define a string that will contain the key characters
        'Then start the "for loop" which processes each letter of the Plain Text
        Dim szKey As String = "J"
        ' With a one-character key, every character is XORed with the same code.
        For nLoopIndex As Integer = 0 To szPlainText.Length - 1
            'Convert the character type of the Plain Text
            cConvertedLetter = szPlainText(nLoopIndex)
            'Convert the letter

            cConvertedLetter = ChrW(AscW(cConvertedLetter) Xor AscW(szKey(nLoopIndex Mod szKey.Length)))
            'Copy into the cipher text the letter encrypted
            szCipherTextStringBuilder.Append(cConvertedLetter)
        Next

        'Return the encrypted data as a string type
        Return szCipherTextStringBuilder.ToString()
    End Function

    ''' <summary>
    ''' Reverses Encrypt: Base64 to bytes, DES decryption, then UTF-8 text; any exception, such as
    ''' bad Base64, a wrong key or bad padding, makes it return an empty string.
    ''' </summary>
    Public Shared Function Decrypt(ByVal stringToDecrypt As String, ByVal sEncryptionKey As String) As String

        Dim inputByteArray(stringToDecrypt.Length) As Byte

        Try

            ' DES needs an 8-byte key: Left keeps at most 8 characters, so a shorter key, or one
            ' whose non-ASCII characters change the byte count, throws and yields the empty
            ' result.
            Dim key() As Byte = System.Text.Encoding.UTF8.GetBytes(Left(sEncryptionKey, 8))

            Dim des As New DESCryptoServiceProvider()

            inputByteArray = Convert.FromBase64String(stringToDecrypt)


            Dim ms As New System.IO.MemoryStream()

            Dim cs As New CryptoStream(ms, des.CreateDecryptor(key, IV), CryptoStreamMode.Write)

            cs.Write(inputByteArray, 0, inputByteArray.Length)

            ' Decrypts the last block and strips its padding; without it the final block never
            ' reaches ms.
            cs.FlushFinalBlock()

            Return System.Text.Encoding.UTF8.GetString(ms.ToArray())
        Catch e As System.Exception
            Return ""
        End Try

    End Function
    ''' <summary>
    ''' Uses DES with its default CBC mode and PKCS7 padding, so the cipher bytes round up to the
    ''' next multiple of 8: 5 input bytes give 8 (12 Base64 characters), 8 give 16 (24 characters).
    ''' </summary>
    Public Shared Function Encrypt(ByVal stringToEncrypt As String, ByVal SEncryptionKey As String) As String
        Try
            Dim key() As Byte = System.Text.Encoding.UTF8.GetBytes(Left(SEncryptionKey, 8))
            Dim des As New DESCryptoServiceProvider()
            Dim inputByteArray() As Byte
            inputByteArray = Encoding.UTF8.GetBytes(stringToEncrypt)
            Dim ms As New System.IO.MemoryStream()
            Dim cs As New CryptoStream(ms, des.CreateEncryptor(key, IV), CryptoStreamMode.Write)
            cs.Write(inputByteArray, 0, inputByteArray.Length)
            cs.FlushFinalBlock()
            Return Convert.ToBase64String(ms.ToArray())
        Catch e As System.Exception
            Return ""
        End Try
    End Function


    ''' <summary>
    ''' The key string's UTF-8 bytes are used directly as the AES key, so it must encode to 16, 24
    ''' or 32 bytes or setting Key throws; unlike the DES pair, errors here are not caught.
    ''' </summary>
    Public Shared Function AESEncryptString(ByVal key As String, ByVal plainText As String) As String

        Dim cipherText() As Byte
        Dim iv(15) As Byte

        Using aes As Aes = Aes.Create()
            aes.Key = System.Text.Encoding.UTF8.GetBytes(key)
            aes.IV = iv

            Dim encryptor As ICryptoTransform = aes.CreateEncryptor(aes.Key, aes.IV)
            Using msEncrypt As New MemoryStream()
                Using csEncrypt As New CryptoStream(msEncrypt, encryptor, CryptoStreamMode.Write)
                    ' Disposing the writer flushes it and closes the crypto stream, which writes
                    ' the padded final block, so the array is read only after this block ends;
                    ' ToArray still works on a closed MemoryStream.
                    Using swEncrypt As New StreamWriter(csEncrypt)
                        swEncrypt.Write(plainText)
                    End Using
                    cipherText = msEncrypt.ToArray()
                End Using
            End Using
        End Using
        Return Convert.ToBase64String(cipherText)
    End Function


    Public Shared Function AESDecryptString(ByVal key As String, ByVal cipherText As String) As String

        Dim iv(15) As Byte
        Dim buffer As Byte() = Convert.FromBase64String(cipherText)

        Dim plaintext As String = Nothing
        Using aes As Aes = Aes.Create()
            aes.Key = System.Text.Encoding.UTF8.GetBytes(key)
            aes.IV = iv

            Dim decryptor As ICryptoTransform = aes.CreateDecryptor(aes.Key, aes.IV)
            Using msDecrypt As New MemoryStream(buffer)
                Using csDecrypt As New CryptoStream(msDecrypt, decryptor, CryptoStreamMode.Read)
                    Using srDecrypt As New StreamReader(csDecrypt)
                        ' In read mode the stream decrypts as the reader pulls bytes, and the
                        ' reader decodes them as text.
                        plaintext = srDecrypt.ReadToEnd()
                    End Using
                End Using
            End Using
        End Using
        Return plaintext

    End Function

End Class
End Namespace
