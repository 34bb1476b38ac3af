' Holds one device log entry, exposing the device id as Integer and the timestamp as DateTime
' rather than as strings, along with a direction and a device name.
Namespace Data.Master
    Public Class logs

        Private mDeviceId As Integer
        ''' <summary>
        ''' An unset instance reports DeviceId 0 and LogDate DateTime.MinValue rather than Nothing,
        ''' so callers can't tell "not set" from those values.
        ''' </summary>
        Private mLogDate As DateTime
        Private mDirection As String

        Public Property DeviceId() As Integer
            Get
                Return mDeviceId
            End Get
            Set(value As Integer)
                mDeviceId = value
            End Set
        End Property
        Public Property LogDate() As DateTime
            Get
                Return mLogDate
            End Get
            Set(value As DateTime)
                mLogDate = value
            End Set
        End Property

        Public Property Direction() As String
            Get
                Return mDirection
            End Get
            Set(value As String)
                mDirection = value
            End Set
        End Property
        Private mDeviceSName As String
        Public Property DeviceSName() As String
            Get
                Return mDeviceSName
            End Get
            Set(value As String)
                mDeviceSName = value
            End Set
        End Property

    End Class
End Namespace
