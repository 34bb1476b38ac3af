' Describes one greeting for a device through simple get/set properties. It holds the greeting
' type, a start time, how many minutes it stays valid, the target device id and the content text.
Namespace Data.Master
    Public Class DeviceGreeting
        Private mDeviceGreetingId As Integer
        Private mGreetingType As String
        ''' <summary>
        ''' StartTime is a string and ValidMinutes an integer, and nothing here combines them. An
        ''' end time, such as a start of "08:00" with 30 minutes giving "08:30", must be worked out
        ''' by the caller.
        ''' </summary>
        Private mStartTime As String
        Private mValidMinutes As Integer
        Private mDeviceId As Integer
        Private mContent As String

        Public Property DeviceGreetingId() As Integer
            Get
                Return mDeviceGreetingId
            End Get
            Set(ByVal value As Integer)
                mDeviceGreetingId = value
            End Set
        End Property

        Public Property GreetingType() As String
            Get
                Return mGreetingType
            End Get
            Set(ByVal value As String)
                mGreetingType = value
            End Set
        End Property

        Public Property StartTime() As String
            Get
                Return mStartTime
            End Get
            Set(ByVal value As String)
                mStartTime = value
            End Set
        End Property

        Public Property DeviceId() As Integer
            Get
                Return mDeviceId
            End Get
            Set(ByVal value As Integer)
                mDeviceId = value
            End Set
        End Property

        ''' <summary>
        ''' The setter stores any Integer without a range check, so 0 or a negative number of
        ''' minutes is accepted as given.
        ''' </summary>
        Public Property ValidMinutes() As Integer
            Get
                Return mValidMinutes
            End Get
            Set(ByVal value As Integer)
                mValidMinutes = value
            End Set
        End Property

        Public Property Content() As String
            Get
                Return mContent
            End Get
            Set(ByVal value As String)
                mContent = value
            End Set
        End Property

    End Class
End Namespace
