' Carries one access card record between other parts of the program: an integer id plus number,
' name and description strings, each kept in a private field behind a plain get/set property.
' Nothing is validated or defaulted, so an unset id reads as 0 and unset strings read as Nothing.
Namespace Data.Master
    Public Class AccessCard
        Dim m_AccessCardId As Integer
        Dim m_AccessCardNumber As String
        Dim m_AccessCardName As String
        Dim m_Description As String

        Public Property AccessCardId() As Integer
            Get
                Return m_AccessCardId
            End Get
            Set(ByVal value As Integer)
                m_AccessCardId = value
            End Set
        End Property

        ''' <summary>
        ''' The number is held as a String, so leading zeros or non-digit characters survive exactly
        ''' as given.
        ''' </summary>
        Public Property AccessCardNumber() As String
            Get
                Return m_AccessCardNumber
            End Get
            Set(ByVal value As String)
                m_AccessCardNumber = value
            End Set
        End Property

        Public Property AccessCardName() As String
            Get
                Return m_AccessCardName
            End Get
            Set(ByVal value As String)
                m_AccessCardName = value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return m_Description
            End Get
            Set(ByVal value As String)
                m_Description = value
            End Set
        End Property
    End Class
End Namespace
