Namespace Utilities
Public Class CommonFunctions

    ''' <summary>
    ''' Splits a code such as "EMP0012" into its text part "EMP" and its trailing number "0012", the
    ''' two columns that listings sort by. A code without a trailing number gives NumericCode "0".
    ''' </summary>
    Public Shared Sub BreakStringIntoStringandNumber(ByVal Code As String, ByRef StringCode As String, ByRef NumericCode As String)
        Dim i As Integer = Trim(Code).Length
        Do While i > 0 AndAlso Char.IsDigit(Trim(Code)(i - 1))
            i -= 1
        Loop
        StringCode = Trim(Code).Substring(0, i)
        NumericCode = Trim(Code).Substring(i)
        If NumericCode = "" Then NumericCode = "0"
    End Sub

    Public Shared Function CheckSpecialCharacters(ByRef str As String, Optional ByVal ExludeAt As Boolean = False) As Boolean
        Return Manage.VisitorLogsManagement.CheckSpecialCharacters(str & "", ExludeAt)
    End Function

    Public Shared Function PrefixZero(ByVal Value As Integer, ByVal Length As Integer) As String
        Return Value.ToString().PadLeft(Length, "0"c)
    End Function

    Public Shared Function ValidateNumeric(ByVal Value As String) As Boolean
        Return IsNumeric(Value)
    End Function

End Class
End Namespace
