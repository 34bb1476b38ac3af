Namespace Data.Common
    ''' <summary>
    ''' One id and name pair of a list, such as a category or a work code.
    ''' </summary>
    Public Class RecordList
        Public Id As String
        Public Name As String
    End Class
End Namespace
