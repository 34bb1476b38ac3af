' Holds one first-card entry tying a time zone id to a door, with the door's name, number and
' controller, and either a single employee id or a list of employee ids. All properties are plain
' get/set pairs that store and return values unchanged. None of them keeps the single id and the
' list in step.
Namespace Data.Master
    Public Class FirstCard

#Region "Fields"

        Private m_EmployeeId As Integer
        ''' <summary>
        ''' EmplyeeIdList is Nothing until a caller assigns an ArrayList, so code reading it must
        ''' handle the unset case. Its items are untyped objects.
        ''' </summary>
        Private m_EmplyeeIdList As ArrayList
        Private m_FirstCardId As Integer
        Private m_FirstCardName As String
        Private m_TimeZoneId As Integer
        Private m_DoorId As Integer
        Private m_DoorName As String
        ''' <summary>
        ''' ControllerId and ControllerName are kept apart from DoorId, and nothing here checks that
        ''' the door and controller belong together.
        ''' </summary>
        Private m_ControllerId As Integer
        Private m_DoorNumber As String
        Private m_ControllerName As String
#End Region

#Region "Properties"
        Public Property ControllerName() As String
            Get
                Return m_ControllerName
            End Get
            Set(ByVal value As String)
                m_ControllerName = value
            End Set

        End Property
        ''' <summary>
        ''' DoorNumber is text while DoorId is an Integer, so the two can carry different
        ''' identifiers for the same door and a value such as "02" keeps its leading zero.
        ''' </summary>
        Public Property DoorNumber() As String
            Get
                Return m_DoorNumber
            End Get
            Set(ByVal value As String)
                m_DoorNumber = value
            End Set

        End Property
        Public Property ControllerId() As Integer
            Get
                Return m_ControllerId
            End Get
            Set(ByVal value As Integer)
                m_ControllerId = value
            End Set

        End Property
        Public Property DoorName() As String
            Get
                Return m_DoorName
            End Get
            Set(ByVal value As String)
                m_DoorName = value
            End Set
        End Property
        Public Property DoorId() As Integer
            Get
                Return m_DoorId
            End Get
            Set(ByVal value As Integer)
                m_DoorId = value
            End Set
        End Property
        ''' <summary>
        ''' EmployeeId and EmplyeeIdList are independent. Setting the single id does not add it to
        ''' the list, and filling the list leaves the single id at 0.
        ''' </summary>
        Public Property EmployeeId() As Integer
            Get
                Return m_EmployeeId
            End Get
            Set(ByVal value As Integer)
                m_EmployeeId = value
            End Set
        End Property
        Public Property EmplyeeIdList() As ArrayList
            Get
                Return m_EmplyeeIdList
            End Get
            Set(ByVal value As ArrayList)
                m_EmplyeeIdList = value
            End Set
        End Property

        Public Property FirstCardId() As Integer
            Get
                Return m_FirstCardId
            End Get
            Set(ByVal value As Integer)
                m_FirstCardId = value
            End Set
        End Property

        Public Property FirstCardName() As String
            Get
                Return m_FirstCardName
            End Get
            Set(ByVal value As String)
                m_FirstCardName = value
            End Set
        End Property

        ''' <summary>
        ''' TimeZoneId defaults to 0 when never set, and no check is made that it refers to a
        ''' defined time zone.
        ''' </summary>
        Public Property TimeZoneId() As Integer
            Get
                Return m_TimeZoneId
            End Get
            Set(ByVal value As Integer)
                m_TimeZoneId = value
            End Set
        End Property


#End Region
    End Class
End Namespace
