' Holds one canteen item: an integer id, a name, a short name, a code, and employee and employer
' contribution values, each behind a plain get/set property. Nothing is checked or defaulted, so
' unset strings read as Nothing and the id reads 0.
Namespace Data.Master
    Public Class CanteenItem
        Dim mCanteenItemId As Integer
        Dim mCanteenItemName As String
        ''' <summary>
        ''' The short name is stored separately from the full name, and neither is derived from the
        ''' other.
        ''' </summary>
        Dim mCanteenItemSName As String
        Dim mCanteenItemCode As String
        Dim mAllowedDays As String
        ''' <summary>
        ''' The contributions are Strings, not numbers. Any arithmetic on them needs the caller to
        ''' convert the text first, and a non-numeric value only fails at that point.
        ''' </summary>
        Dim mEmployeeContribution As String
        Dim mEmployerContribution As String


        Public Property CanteenItemId() As Integer
            Get
                Return mCanteenItemId
            End Get
            Set(ByVal Value As Integer)
                mCanteenItemId = Value
            End Set
        End Property

        Public Property CanteenItemName() As String
            Get
                Return mCanteenItemName
            End Get
            Set(ByVal Value As String)
                mCanteenItemName = Value
            End Set
        End Property

        Public Property CanteenItemCode() As String
            Get
                Return mCanteenItemCode
            End Get
            Set(ByVal Value As String)
                mCanteenItemCode = Value
            End Set
        End Property

        Public Property CanteenItemSName() As String
            Get
                Return mCanteenItemSName
            End Get
            Set(ByVal Value As String)
                mCanteenItemSName = Value
            End Set
        End Property

        Public Property EmployeeContribution() As String
            Get
                Return mEmployeeContribution
            End Get
            Set(ByVal Value As String)
                mEmployeeContribution = Value
            End Set
        End Property
        Public Property EmployerContribution() As String
            Get
                Return mEmployerContribution
            End Get
            Set(ByVal Value As String)
                mEmployerContribution = Value
            End Set
        End Property

    End Class
End Namespace
