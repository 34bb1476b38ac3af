' Names one pay component with its type and a SortOrder kept as text.
Namespace Data.Master
    Public Class PayComponent
        Public Id As String
        Public Name As String
        Public Type As String
        Public SortOrder As String
    End Class
End Namespace
