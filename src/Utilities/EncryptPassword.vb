Imports System.Text.RegularExpressions
Imports System.Text

Namespace Utilities
Public Class EncryptPassword
    ''' <summary>
    ''' Encrypts with Encryption64.Encrypt, whose result is already Base64, then Base64-encodes that
    ''' text's UTF-8 bytes a second time, so reversing it takes one Base64 decode before
    ''' Encryption64.Decrypt.
    ''' </summary>
    Public Shared Function getEncryptedPassword(ByVal Password As String) As String
        Dim Passwd As String
        Passwd = Encryption64.Encrypt(Password, "CHANGE_ME_KEY")
        Passwd = Convert.ToBase64String(Encoding.UTF8.GetBytes(Passwd))
        Return Passwd
    End Function

    ''' <summary>
    ''' Returns the first failing rule's message, or an empty message when every rule passes;
    ''' passwords under 8 characters skip all pattern checks and get the general message.
    ''' </summary>
    Public Shared Function CheckStrongPassword(ByVal pwd As String, ByVal username As String) As String
        If pwd = username Then Return "Username & password cannot be same"
        Dim message As String = "Password must be min 8 chars with uppercase, lowercase, digit & special char."

        Dim minimumChars As Boolean = False
        Dim hasUpperCase As Boolean = False
        Dim hasLowerCase As Boolean = False
        Dim hasDigit As Boolean = False
        Dim hasSpecialChar As Boolean = False

        If pwd.Length >= 8 Then
            minimumChars = True

            Dim consecutive As New Regex("(\w)\1")
            ' Rejects a run of two or more word characters that appears again later, as in
            ' "abXab".
            Dim repeats As New Regex("(\w{2,})\w*\1")
            ' The match is case-sensitive, so "ABC" or "Qwerty" passes this check.
            Dim weakPatterns As New Regex("123|abc|password|qwerty")

            If consecutive.IsMatch(pwd) Then Return "consecutive characters not allowed in Password"
            If repeats.IsMatch(pwd) Then Return "repeated characters not allowed in Password"
            If weakPatterns.IsMatch(pwd) Then Return "common patterns not allowed in Password"

            ' ElseIf puts each character in one class only; a space is neither symbol nor
            ' punctuation, so it sets no flag.
            For Each c As Char In pwd
                If Char.IsUpper(c) Then
                    hasUpperCase = True
                ElseIf Char.IsLower(c) Then
                    hasLowerCase = True
                ElseIf Char.IsDigit(c) Then
                    hasDigit = True
                ElseIf Char.IsSymbol(c) Or Char.IsPunctuation(c) Then
                    hasSpecialChar = True
                End If
            Next
        End If

        If minimumChars And hasDigit And hasUpperCase And hasLowerCase And hasSpecialChar Then
            message = "" 'Strong Password
        End If

        Return message
    End Function
End Class
End Namespace
