' Holds the settings of one door on a controller: identifiers, names, time zone ids, timing
' values, verification and sensor settings, two passwords and several flags. Each property stores
' and returns its own field with no validation. No property updates another, so values such as
' ControllerId and ControllerName can disagree if a caller sets only one of them.
Namespace Data.Master
    Public Class Door
        ''' <summary>
        ''' DoorId, ControllerDoorId and AuthorizedDoorId are three separate integers. None is
        ''' computed from another, so a caller filling a Door must set each one it needs.
        ''' </summary>
        Private mDoorId As Integer
        Private mControllerDoorId As Integer
        Private mControllerId As Integer
        Private mControllerName As String
        Private mDoorName As String
        Private mRecordStatus As Integer
        Private mValidTimeZoneId As Integer
        Private mNormalOpenTimeZoneId As Integer
        ''' <summary>
        ''' LockDriveDuration and PunchInterval are strings, so any numeric meaning, unit or range
        ''' must be parsed and checked by the code that uses them. An empty or non-numeric value is
        ''' stored unchanged.
        ''' </summary>
        Private mLockDriveDuration As String
        Private mPunchInterval As String
        Private mSensorType As String
        Private mVerifyMode As String
        ''' <summary>
        ''' Both passwords are stored and returned as plain strings exactly as set, with no
        ''' transformation or length check in this class.
        ''' </summary>
        Private mDuressPassword As String
        Private mEmergencyPassword As String
        ''' <summary>
        ''' CurrentPanel and AllPanel are independent flags. Nothing here stops both being True or
        ''' both being False, so any rule between them lives in the calling code.
        ''' </summary>
        Private mCurrentPanel As Boolean
        Private mAllPanel As Boolean
        Private mDoorStatusDelay As Integer
        Private mCloseAndReverseLock As Boolean
        Private mIsAttendance As Boolean
        Private mDoorNumber As String
        Private mAuthorizedDoorId As Integer

        ''' <summary>
        ''' The constructor does nothing. A new Door therefore has every id at 0, every flag False
        ''' and every string Nothing until a caller fills them.
        ''' </summary>
        Public Sub New()

        End Sub
        Public Property AuthorizedDoorId() As Integer
            Get
                Return mAuthorizedDoorId
            End Get
            Set(ByVal value As Integer)
                mAuthorizedDoorId = value
            End Set
        End Property
        ''' <summary>
        ''' DoorNumber is text while DoorId is an Integer, so a door number such as "01" keeps its
        ''' leading zero and need not match the numeric id.
        ''' </summary>
        Public Property DoorNumber() As String
            Get
                Return mDoorNumber
            End Get
            Set(ByVal value As String)
                mDoorNumber = value
            End Set
        End Property
        Public Property CloseAndReverseLock() As Boolean
            Get
                Return mCloseAndReverseLock
            End Get

            Set(ByVal value As Boolean)
                mCloseAndReverseLock = value
            End Set
        End Property
        ''' <summary>
        ''' DoorStatusDelay accepts any Integer, including negative ones, because the setter stores
        ''' it without a range check.
        ''' </summary>
        Public Property DoorStatusDelay() As Integer
            Get
                Return mDoorStatusDelay
            End Get

            Set(ByVal value As Integer)
                mDoorStatusDelay = value
            End Set
        End Property
        Public Property DoorId() As Integer
            Get
                Return mDoorId
            End Get
            Set(ByVal value As Integer)
                mDoorId = value
            End Set
        End Property

        Public Property CurrentPanel() As Boolean
            Get
                Return mCurrentPanel
            End Get
            Set(ByVal value As Boolean)
                mCurrentPanel = value
            End Set
        End Property
        Public Property IsAttendance() As Boolean
            Get
                Return mIsAttendance
            End Get
            Set(ByVal value As Boolean)
                mIsAttendance = value
            End Set
        End Property

        Public Property AllPanel() As Boolean
            Get
                Return mAllPanel
            End Get
            Set(ByVal value As Boolean)
                mAllPanel = value
            End Set
        End Property
        Public Property DuressPassword() As String
            Get
                Return mDuressPassword
            End Get

            Set(ByVal value As String)
                mDuressPassword = value
            End Set
        End Property

        Public Property EmergencyPassword() As String
            Get
                Return mEmergencyPassword
            End Get

            Set(ByVal value As String)
                mEmergencyPassword = value
            End Set
        End Property
        Public Property PunchInterval() As String
            Get
                Return mPunchInterval
            End Get
            Set(ByVal value As String)
                mPunchInterval = value
            End Set
        End Property
        Public Property LockDriveDuration() As String
            Get
                Return mLockDriveDuration
            End Get
            Set(ByVal value As String)
                mLockDriveDuration = value
            End Set
        End Property

        ''' <summary>
        ''' Both time zone ids are plain integers that default to 0. This class does not check that
        ''' either one refers to an existing time zone.
        ''' </summary>
        Public Property ValidTimeZoneId() As Integer
            Get
                Return mValidTimeZoneId
            End Get
            Set(ByVal value As Integer)
                mValidTimeZoneId = value
            End Set
        End Property
        Public Property NormalOpenTimeZoneId() As Integer
            Get
                Return mNormalOpenTimeZoneId
            End Get
            Set(ByVal value As Integer)
                mNormalOpenTimeZoneId = value
            End Set
        End Property
        Public Property ControllerDoorId() As Integer
            Get
                Return mControllerDoorId
            End Get
            Set(ByVal value As Integer)
                mControllerDoorId = value
            End Set
        End Property
        Public Property ControllerId() As Integer
            Get
                Return mControllerId
            End Get
            Set(ByVal value As Integer)
                mControllerId = value
            End Set
        End Property
        ''' <summary>
        ''' VerifyMode and SensorType are free text, so the set of accepted values lives in the code
        ''' that reads them.
        ''' </summary>
        Public Property VerifyMode() As String
            Get
                Return mVerifyMode
            End Get
            Set(ByVal value As String)
                mVerifyMode = value
            End Set
        End Property
        Public Property SensorType() As String
            Get
                Return mSensorType
            End Get
            Set(ByVal value As String)
                mSensorType = value
            End Set
        End Property

        Public Property ControllerName() As String
            Get
                Return mControllerName
            End Get
            Set(ByVal value As String)
                mControllerName = value
            End Set
        End Property
        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal value As Integer)
                mRecordStatus = value
            End Set
        End Property

        Public Property DoorName() As String
            Get
                Return mDoorName
            End Get
            Set(ByVal value As String)
                mDoorName = value
            End Set
        End Property
    End Class
End Namespace
