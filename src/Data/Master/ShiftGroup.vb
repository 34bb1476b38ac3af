' Groups shifts under an id and full and short names, keeping the members in an untyped ArrayList.
Namespace Data.Master
Public Class ShiftGroup

#Region "Attributes"
    Private mShiftGroupId As Integer
    Private mShiftGroupFName As String
    Private mShiftGroupSName As String
    ''' <summary>
    ''' Nothing until ShiftList is set, so adding to it before that throws.
    ''' </summary>
    Private mShiftList As ArrayList
#End Region

#Region "Property"
    Public Property ShiftGroupId() As Integer
        Get
            Return mShiftGroupId
        End Get
        Set(ByVal value As Integer)
            mShiftGroupId = value
        End Set
    End Property

    Public Property ShiftGroupFName() As String
        Get
            Return mShiftGroupFName
        End Get
        Set(ByVal value As String)
            mShiftGroupFName = value
        End Set
    End Property
    Public Property ShiftGroupSName() As String
        Get
            Return mShiftGroupSName
        End Get
        Set(ByVal value As String)
            mShiftGroupSName = value
        End Set
    End Property
    ''' <summary>
    ''' The getter and setter pass the ArrayList reference itself, so items added through the getter
    ''' change this group's list, and a list set here stays shared with the caller.
    ''' </summary>
    Public Property ShiftList() As ArrayList
        Get
            Return mShiftList
        End Get
        Set(ByVal value As ArrayList)
            mShiftList = value
        End Set
    End Property
#End Region


End Class

End Namespace
