Namespace Utilities
Public Class URLEncodeDecode

    ''' <summary>
    ''' Base64 '+', '/' and '=' are swapped for '.', '_' and '-', which Base64 never emits, so the
    ''' text fits in a URL and Decode can map back exactly.
    ''' </summary>
    Public Shared Function Encode(ByVal strEncode As String) As String
        Dim str As String = Encryption64.Encrypt(strEncode, "CHANGE_ME_KEY")
        str = str.Replace("+", ".").Replace("/", "_").Replace("=", "-")
        Return str
    End Function

    Public Shared Function Decode(ByVal strDecode As String) As String
        strDecode = strDecode.Replace(".", "+").Replace("_", "/").Replace("-", "=")
        Return Encryption64.Decrypt(strDecode, "CHANGE_ME_KEY")
    End Function

    ''' <summary>
    ''' Splits on '&amp;' and returns everything after the first '=' of the first part whose name
    ''' matches, so "a=b=c" gives "b=c"; no match gives an empty string, and values are not
    ''' URL-decoded.
    ''' </summary>
    Public Shared Function GetQueryString(ByVal URL As String, ByVal Name As String) As String
        Dim querystringlist As String() = URL.Split("&")
        For Each querystring As String In querystringlist
            If querystring.Split("=")(0) = Name Then
                Return If(querystring.Contains("="), querystring.Substring(querystring.IndexOf("=") + 1), "")
            End If

        Next

        Return ""
    End Function
End Class

End Namespace
