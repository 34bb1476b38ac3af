' Links a greeting, by its DeviceGreetingId, to a list of employees, alongside the link's own id,
' through plain get/set properties.
Namespace Data.Master
    Public Class EmployeeGreeting
        Private mEmployeeGreetingId As Integer
        ''' <summary>
        ''' EmployeeList starts as Nothing because no list is created here. A caller must assign an
        ''' ArrayList before adding to it or iterating over it, and its elements are untyped
        ''' objects.
        ''' </summary>
        Private mEmployeeList As ArrayList
        Private mDeviceGreetingId As Integer

        Public Property EmployeeGreetingId() As Integer
            Get
                Return mEmployeeGreetingId
            End Get
            Set(ByVal value As Integer)
                mEmployeeGreetingId = value
            End Set
        End Property

        Public Property DeviceGreetingId() As Integer
            Get
                Return mDeviceGreetingId
            End Get
            Set(ByVal value As Integer)
                mDeviceGreetingId = value
            End Set
        End Property

        Public Property EmployeeList() As ArrayList
            Get
                Return mEmployeeList
            End Get
            Set(ByVal value As ArrayList)
                mEmployeeList = value
            End Set
        End Property
    End Class
End Namespace
