' Bundles the data for one access group: its id, name and time zone id, the ArrayLists of doors,
' controllers, employee ids and employee cards tied to it, and single employee and controller ids.
' Every member is a plain get/set property over a private field with no checks. A list handed to a
' setter is stored by reference, so the caller and this object share the same list, and a change
' made through either one shows in both.
Namespace Data.Master
    Public Class AccessGroup
        Dim m_AccessGroupId As Integer
        Dim m_AccessGroupName As String
        Dim m_TimeZoneId As Integer
        ''' <summary>
        ''' None of the four ArrayList fields is created here. Each stays Nothing until a caller
        ''' assigns a list, so code that reads them must check for Nothing before iterating.
        ''' </summary>
        Dim m_AllowedDoorList As ArrayList
        Dim m_AllowedControllerList As ArrayList
        ''' <summary>
        ''' EmployeeId and ControllerId hold single ids next to the list forms and read 0 when
        ''' unset; nothing links them to the lists.
        ''' </summary>
        Dim m_EmployeeId As Integer
        Dim m_EmplyeeIdList As ArrayList
        Dim m_ControllerId As Integer
        Dim m_EmployeeCardList As ArrayList
        ''' <summary>
        ''' DoorCount is a String, not an Integer, and nothing ties it to the length of
        ''' AllowedDoorList, so the two can differ unless callers keep them in step.
        ''' </summary>
        Dim m_DoorCount As String
        Public Property DoorCount() As String
            Get
                Return m_DoorCount
            End Get
            Set(ByVal value As String)
                m_DoorCount = value
            End Set
        End Property

        Public Property EmployeeCardList() As ArrayList
            Get
                Return m_EmployeeCardList
            End Get
            Set(ByVal value As arraylist)
                m_EmployeeCardList = value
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

        Public Property AllowedControllerList() As ArrayList
            Get
                Return m_AllowedControllerList
            End Get
            Set(ByVal value As ArrayList)
                m_AllowedControllerList = value
            End Set
        End Property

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
        Public Property AllowedDoorList() As ArrayList
            Get
                Return m_AllowedDoorList
            End Get
            Set(ByVal value As ArrayList)
                m_AllowedDoorList = value
            End Set
        End Property

        Public Property AccessGroupId() As Integer
            Get
                Return m_AccessGroupId
            End Get
            Set(ByVal value As Integer)
                m_AccessGroupId = value
            End Set
        End Property

        Public Property AccessGroupName() As String
            Get
                Return m_AccessGroupName
            End Get
            Set(ByVal value As String)
                m_AccessGroupName = value
            End Set
        End Property

        Public Property TimeZoneId() As Integer
            Get
                Return m_TimeZoneId
            End Get
            Set(ByVal value As Integer)
                m_TimeZoneId = value
            End Set
        End Property
    End Class
End Namespace
