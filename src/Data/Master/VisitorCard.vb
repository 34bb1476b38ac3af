' Describes a visitor card with a location, card number and validity window defaulting to
' 2000-01-01 through 3000-01-01.
Namespace Data.Master
    Public Class VisitorCard
        Public Id As String = "0"
        Public Name As String
        Public Location As String
        Public LocationId As String
        Public CardNumber As String
        Public ExpiryFrom As String = "2000-01-01"
        Public ExpiryTo As String = "3000-01-01"
        ''' <summary>
        ''' Built on every read from Id: the default Id "0" gives "Visitor0", Id "15" gives
        ''' "Visitor15", and a Nothing Id gives just "Visitor".
        ''' </summary>
        Public ReadOnly Property VisitorCardCode As String
            Get
                Return "Visitor" & Id
            End Get

        End Property


    End Class



End Namespace
