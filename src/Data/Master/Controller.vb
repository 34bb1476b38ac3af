' Holds the settings and connection details for one controller: its identity and type, its doors
' and their count, the building location it belongs to, its IP and serial port details,
' anti-passback and interlock settings, time-sync and door-mode switches, and an IntPtr handle.
' Every member is a plain get/set property over a private field, so nothing validates, converts or
' links values. The IP fields and the serial fields sit side by side, and nothing here chooses
' between them.
Namespace Data.Master

    Public Class Controller
        'Controller Data
        Dim mControllerId As Integer
        Dim mControllerName As String
        Dim mType As String
        Dim mDoors As String
        ''' <summary>
        ''' BuildingLocationId is a bare Integer, not a BuildingLocation object, and a new
        ''' controller reads 0.
        ''' </summary>
        Dim mBuildingLocationId As Integer
        Dim mRecordStatus As Integer
        ''' <summary>
        ''' DoorIdList is not created here and stays Nothing until assigned. A list passed to the
        ''' setter is stored by reference, so later changes to that list show through this property.
        ''' </summary>
        Dim mDoorIdList As ArrayList
        ''' <summary>
        ''' DoorCount and Doors are Strings kept apart from DoorIdList, and nothing keeps the count
        ''' equal to the list length.
        ''' </summary>
        Dim mDoorCount As String
        Dim mIPAddress As String
        ''' <summary>
        ''' IPPortNo, BaudRate and SerialPortNo are Strings. A caller must parse them into numbers
        ''' before use, and an invalid entry only fails at that point.
        ''' </summary>
        Dim mIPPortNo As String
        ''' <summary>
        ''' AntiPassBack is an Integer, while AntiPassBackSettingsInfo is free text, and the two are
        ''' set independently.
        ''' </summary>
        Dim mAntiPassBack As Integer
        Dim mAntiPassBackSettingsInfo As String
        Dim mBaudRate As String
        Dim mSerialPortNo As String
        ''' <summary>
        ''' IsTCTIP and the other two Boolean switches start as False on a new object.
        ''' </summary>
        Dim mIsTCTIP As Boolean
        Dim mAutoSynchronizeDeviceTime As Boolean
        Dim mSwitchTwoDoorTwoWay As Boolean
        ''' <summary>
        ''' The handle is an IntPtr that reads IntPtr.Zero until assigned. This class only stores it
        ''' and neither opens nor releases whatever it refers to.
        ''' </summary>
        Dim mdevhandle As IntPtr
        ''' <summary>
        ''' PreviousControllerName is separate from ControllerName. Setting ControllerName does not
        ''' copy the old name here, so a caller that needs both must assign this one explicitly.
        ''' </summary>
        Dim mPreviousControllerName As String
        Dim mInterLock As Integer


        Public Property InterLock() As Integer
            Get
                Return mInterLock
            End Get
            Set(ByVal Value As Integer)
                mInterLock = Value
            End Set
        End Property

        Public Property PreviousControllerName() As String
            Get
                Return mPreviousControllerName
            End Get
            Set(ByVal Value As String)
                mPreviousControllerName = Value
            End Set
        End Property

        Public Property devhandle() As IntPtr
            Get
                Return mdevhandle
            End Get
            Set(ByVal Value As IntPtr)
                mdevhandle = Value
            End Set
        End Property



        Public Property AutoSynchronizeDeviceTime() As Boolean
            Get
                Return mAutoSynchronizeDeviceTime
            End Get
            Set(ByVal Value As Boolean)
                mAutoSynchronizeDeviceTime = Value
            End Set
        End Property
        Public Property SwitchTwoDoorTwoWay() As Boolean
            Get
                Return mSwitchTwoDoorTwoWay
            End Get
            Set(ByVal Value As Boolean)
                mSwitchTwoDoorTwoWay = Value
            End Set
        End Property

        Public Property IsTCTIP() As Boolean
            Get
                Return mIsTCTIP
            End Get
            Set(ByVal Value As Boolean)
                mIsTCTIP = Value
            End Set
        End Property

        Public Property IPAddress() As String
            Get
                Return mIPAddress
            End Get
            Set(ByVal Value As String)
                mIPAddress = Value
            End Set
        End Property
        Public Property IPPortNo() As String
            Get
                Return mIPPortNo
            End Get
            Set(ByVal Value As String)
                mIPPortNo = Value
            End Set
        End Property
        Public Property BaudRate() As String
            Get
                Return mBaudRate
            End Get
            Set(ByVal Value As String)
                mBaudRate = Value
            End Set
        End Property

        Public Property SerialPortNo() As String
            Get
                Return mSerialPortNo
            End Get
            Set(ByVal Value As String)
                mSerialPortNo = Value
            End Set
        End Property
        Public Property AntiPassBack() As Integer
            Get
                Return mAntiPassBack
            End Get
            Set(ByVal Value As Integer)
                mAntiPassBack = Value
            End Set
        End Property

        Public Property AntiPassBackSettingsInfo() As String
            Get
                Return mAntiPassBackSettingsInfo
            End Get
            Set(ByVal Value As String)
                mAntiPassBackSettingsInfo = Value
            End Set
        End Property
        Public Property DoorCount() As String
            Get
                Return mDoorCount
            End Get
            Set(ByVal Value As String)
                mDoorCount = Value
            End Set
        End Property
        Public Property DoorIdList() As ArrayList
            Get
                Return mDoorIdList
            End Get
            Set(ByVal Value As ArrayList)
                mDoorIdList = Value
            End Set
        End Property

        Public Property ControllerId() As Integer
            Get
                Return mControllerId
            End Get
            Set(ByVal Value As Integer)
                mControllerId = Value
            End Set
        End Property

        Public Property ControllerName() As String
            Get
                Return mControllerName
            End Get
            Set(ByVal Value As String)
                mControllerName = Value
            End Set
        End Property

        Public Property Doors() As String
            Get
                Return mDoors
            End Get
            Set(ByVal Value As String)
                mDoors = Value
            End Set
        End Property

        Public Property Type() As String
            Get
                Return mType
            End Get
            Set(ByVal Value As String)
                mType = Value
            End Set
        End Property


        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal Value As Integer)
                mRecordStatus = Value
            End Set
        End Property
        Public Property BuildingLocationId() As Integer
            Get
                Return mBuildingLocationId
            End Get
            Set(ByVal Value As Integer)
                mBuildingLocationId = Value
            End Set
        End Property
    End Class

End Namespace
