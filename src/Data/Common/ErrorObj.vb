Namespace Data.Common
    ''' <summary>
    ''' Carries the message of a failed call back to the caller. Empty means the call succeeded.
    ''' </summary>
    Public Class ErrorObj
        Public Message As String = ""
    End Class
End Namespace
