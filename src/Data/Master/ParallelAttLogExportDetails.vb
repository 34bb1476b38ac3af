' Bundles the settings for exporting attendance logs to a second database: connection details, the
' table name, and a large set of per-column strings, each held in a private field behind a get/set
' property with no logic. Values are stored and returned unchanged. The class parses no dates,
' opens no connections and checks no fields against one another. Date and time entries come paired
' with a matching ...Format string, so a value and its format travel together and any formatting
' is left to whoever reads this object. Because the class is Serializable, each field, including
' the credentials, is part of the serialized form.
Namespace Data.Master
''' <summary>
''' Serializable lets runtime serializers copy every private field of an instance, so a new field
''' added here joins the serialized form unless it is marked NonSerialized.
''' </summary>
<Serializable()> _
Public Class ParallelAttLogExportDetails


    ''' <summary>
    ''' Held as Integer, not Boolean, so any whole number can be stored. The class gives no meaning
    ''' to particular values, and unset it reads 0.
    ''' </summary>
    Private mIsParallelDatabaseDowload As Integer
    ''' <summary>
    ''' Connection settings begin here. They are all strings, so the port is not checked as a
    ''' number, and an empty or Nothing value is stored as is.
    ''' </summary>
    Private mDatabaseType As String
    Private mService As String
    Private mPort As String
    Private mServerName As String
    Private mDatabaseName As String
    Private mDatabaseUserName As String
    Private mDatabasePassword As String
    Private mDBPath As String
    Private mTableName As String

    ''' <summary>
    ''' The fields from here through mShiftName are all strings, so values such as durations or
    ''' counts are not parsed here, and unset ones read Nothing.
    ''' </summary>
    Private mAttendanceDate As String
    ''' <summary>
    ''' Each date or time field has a sibling ...Format string declared next to it. Nothing here
    ''' links the two, so changing one does not update the other.
    ''' </summary>
    Private mAttendanceDateFormat As String
    Private mEmployeeCode As String
    Private mCompany As String
    Private mCategory As String
    Private mDepartment As String
    Private mDesignation As String
    Private mEmployementType As String
    ''' <summary>
    ''' The in and out groups mirror each other: date, date format, time, time format, device and
    ''' location for each side.
    ''' </summary>
    Private mInDate As String
    Private mInDateFormat As String
    Private mInTime As String
    Private mInTimeFormat As String
    Private mInDevice As String
    Private mInLocation As String
    Private mOutDate As String
    Private mOutDateFormat As String
    Private mOutTime As String
    Private mOutTimeFormat As String
    Private mOutDevice As String
    Private mOutLocation As String

    Private mStatus As String
    Private mStatusCode As String
    Private mDuration As String
    Private mLateBy As String
    Private mEarlyBy As String
    Private mOverTime As String
    ''' <summary>
    ''' IsOnLeave and IsOnOD are strings, unlike the Integer IsReservedField flags, so the two kinds
    ''' of flag cannot be compared or handled the same way without conversion.
    ''' </summary>
    Private mIsOnLeave As String
    Private mLeaveType As String
    Private mIsOnOD As String
    Private mODDuration As String
    Private mPunchRecords As String
    Private mShiftName As String

    ''' <summary>
    ''' Three reserved groups follow, each made of a string, a companion ...Value string and an
    ''' Integer Is... flag. The declarations are not in numeric order, but the groups are
    ''' independent, so the order does not matter.
    ''' </summary>
    Private mReservedField1 As String
    Private mReservedField1Value As String
    Private mReservedField2 As String
    Private mReservedField2Value As String
    Private mIsReservedField2 As Integer
    Private mIsReservedField1 As Integer

    Private mIsReservedField3 As Integer
    Private mReservedField3 As String
    Private mReservedField3Value As String

    ''' <summary>
    ''' The getter returns the raw string without interpreting it, so whether text is day-first or
    ''' month-first is not resolved here; AttendanceDateFormat is stored beside it for that purpose.
    ''' </summary>
    Public Property AttendanceDate() As String
        Get
            Return mAttendanceDate
        End Get
        Set(ByVal value As String)
            mAttendanceDate = value
        End Set
    End Property

    Public Property AttendanceDateFormat() As String
        Get
            Return mAttendanceDateFormat
        End Get
        Set(ByVal value As String)
            mAttendanceDateFormat = value
        End Set
    End Property

    Public Property EmployeeCode() As String
        Get
            Return mEmployeeCode
        End Get
        Set(ByVal value As String)
            mEmployeeCode = value
        End Set
    End Property

    Public Property Company() As String
        Get
            Return mCompany
        End Get
        Set(ByVal value As String)
            mCompany = value
        End Set
    End Property

    Public Property Category() As String
        Get
            Return mCategory
        End Get
        Set(ByVal value As String)
            mCategory = value
        End Set
    End Property
    Public Property Department() As String
        Get
            Return mDepartment
        End Get
        Set(ByVal value As String)
            mDepartment = value
        End Set
    End Property
    Public Property Designation() As String
        Get
            Return mDesignation
        End Get
        Set(ByVal value As String)
            mDesignation = value
        End Set
    End Property
    Public Property EmployementType() As String
        Get
            Return mEmployementType
        End Get
        Set(ByVal value As String)
            mEmployementType = value
        End Set
    End Property
    Public Property InDate() As String
        Get
            Return mInDate
        End Get
        Set(ByVal value As String)
            mInDate = value
        End Set
    End Property
    Public Property InDateFormat() As String
        Get
            Return mInDateFormat
        End Get
        Set(ByVal value As String)
            mInDateFormat = value
        End Set
    End Property
    Public Property InTime() As String
        Get
            Return mInTime
        End Get
        Set(ByVal value As String)
            mInTime = value
        End Set
    End Property
    Public Property InTimeFormat() As String
        Get
            Return mInTimeFormat
        End Get
        Set(ByVal value As String)
            mInTimeFormat = value
        End Set
    End Property
    Public Property InLocation() As String
        Get
            Return mInLocation
        End Get
        Set(ByVal value As String)
            mInLocation = value
        End Set
    End Property
    Public Property InDevice() As String
        Get
            Return mInDevice
        End Get
        Set(ByVal value As String)
            mInDevice = value
        End Set
    End Property
    ''' <summary>
    ''' The out-side properties are spelled with a lowercase first letter. VB ignores case, so
    ''' OutDate also compiles against this property, but case-sensitive lookups by name, such as
    ''' reflection without IgnoreCase, need the exact spelling outDate.
    ''' </summary>
    Public Property outDate() As String
        Get
            Return mOutDate
        End Get
        Set(ByVal value As String)
            mOutDate = value
        End Set
    End Property
    Public Property outDateFormat() As String
        Get
            Return mOutDateFormat
        End Get
        Set(ByVal value As String)
            mOutDateFormat = value
        End Set
    End Property
    Public Property outTime() As String
        Get
            Return mOutTime
        End Get
        Set(ByVal value As String)
            mOutTime = value
        End Set
    End Property
    Public Property outTimeFormat() As String
        Get
            Return mOutTimeFormat
        End Get
        Set(ByVal value As String)
            mOutTimeFormat = value
        End Set
    End Property
    Public Property outLocation() As String
        Get
            Return mOutLocation
        End Get
        Set(ByVal value As String)
            mOutLocation = value
        End Set
    End Property
    Public Property outDevice() As String
        Get
            Return mOutDevice
        End Get
        Set(ByVal value As String)
            mOutDevice = value
        End Set
    End Property
    Public Property Status() As String
        Get
            Return mStatus
        End Get
        Set(ByVal value As String)
            mStatus = value
        End Set
    End Property
    ''' <summary>
    ''' Status and StatusCode are stored separately, so nothing keeps them consistent with each
    ''' other.
    ''' </summary>
    Public Property StatusCode() As String
        Get
            Return mStatusCode
        End Get
        Set(ByVal value As String)
            mStatusCode = value
        End Set
    End Property
    ''' <summary>
    ''' Duration, LateBy, EarlyBy and OverTime are text. A value like "1:30" is kept as those four
    ''' characters, with no conversion to minutes.
    ''' </summary>
    Public Property Duration() As String
        Get
            Return mDuration
        End Get
        Set(ByVal value As String)
            mDuration = value
        End Set
    End Property
    Public Property LateBy() As String
        Get
            Return mLateBy
        End Get
        Set(ByVal value As String)
            mLateBy = value
        End Set
    End Property
    Public Property EarlyBy() As String
        Get
            Return mEarlyBy
        End Get
        Set(ByVal value As String)
            mEarlyBy = value
        End Set
    End Property
    Public Property OverTime() As String
        Get
            Return mOverTime
        End Get
        Set(ByVal value As String)
            mOverTime = value
        End Set
    End Property
    Public Property IsOnLeave() As String
        Get
            Return mIsOnLeave
        End Get
        Set(ByVal value As String)
            mIsOnLeave = value
        End Set
    End Property
    Public Property LeaveType() As String
        Get
            Return mLeaveType
        End Get
        Set(ByVal value As String)
            mLeaveType = value
        End Set
    End Property
    Public Property IsOnOD() As String
        Get
            Return mIsOnOD
        End Get
        Set(ByVal value As String)
            mIsOnOD = value
        End Set
    End Property
    Public Property ODDuration() As String
        Get
            Return mODDuration
        End Get
        Set(ByVal value As String)
            mODDuration = value
        End Set
    End Property
    ''' <summary>
    ''' PunchRecords is a single string; the class does no splitting or counting of its contents.
    ''' </summary>
    Public Property PunchRecords() As String
        Get
            Return mPunchRecords
        End Get
        Set(ByVal value As String)
            mPunchRecords = value
        End Set
    End Property
    Public Property ShiftName() As String
        Get
            Return mShiftName
        End Get
        Set(ByVal value As String)
            mShiftName = value
        End Set
    End Property
    ''' <summary>
    ''' DatabaseType is a free string. This class enforces no list of allowed types, so an unknown
    ''' value is stored without error.
    ''' </summary>
    Public Property DatabaseType() As String
        Get
            Return mDatabaseType
        End Get
        Set(ByVal value As String)
            mDatabaseType = value
        End Set
    End Property

    Public Property Service() As String
        Get
            Return mService
        End Get
        Set(ByVal value As String)
            mService = value
        End Set
    End Property

    ''' <summary>
    ''' Port is text, so "5000" and "abc" are both accepted; no conversion happens in this class.
    ''' </summary>
    Public Property Port() As String
        Get
            Return mPort
        End Get
        Set(ByVal value As String)
            mPort = value
        End Set
    End Property

    Public Property ServerName() As String
        Get
            Return mServerName
        End Get
        Set(ByVal value As String)
            mServerName = value
        End Set
    End Property

    Public Property DatabaseName() As String
        Get
            Return mDatabaseName
        End Get
        Set(ByVal value As String)
            mDatabaseName = value
        End Set
    End Property

    Public Property DatabaseUserName() As String
        Get
            Return mDatabaseUserName
        End Get
        Set(ByVal value As String)
            mDatabaseUserName = value
        End Set
    End Property

    Public Property DatabasePassword() As String
        Get
            Return mDatabasePassword
        End Get
        Set(ByVal value As String)
            mDatabasePassword = value
        End Set
    End Property

    Public Property TableName() As String
        Get
            Return mTableName
        End Get
        Set(ByVal value As String)
            mTableName = value
        End Set
    End Property

    ''' <summary>
    ''' DBPath and the server fields are stored independently; setting one clears or changes none of
    ''' the others.
    ''' </summary>
    Public Property DBPath() As String
        Get
            Return mDBPath
        End Get
        Set(ByVal value As String)
            mDBPath = value
        End Set
    End Property

    ''' <summary>
    ''' ReservedField1, ReservedField1Value and IsReservedField1 are separate properties, so
    ''' assigning one does not change the others.
    ''' </summary>
    Public Property ReservedField1() As String
        Get
            Return mReservedField1
        End Get
        Set(ByVal value As String)
            mReservedField1 = value
        End Set
    End Property

    Public Property ReservedField1Value() As String
        Get
            Return mReservedField1Value
        End Get
        Set(ByVal value As String)
            mReservedField1Value = value
        End Set
    End Property
    Public Property ReservedField2() As String
        Get
            Return mReservedField2
        End Get
        Set(ByVal value As String)
            mReservedField2 = value
        End Set
    End Property
    Public Property ReservedField3Value() As String
        Get
            Return mReservedField3Value
        End Get
        Set(ByVal value As String)
            mReservedField3Value = value
        End Set
    End Property
    Public Property ReservedField3() As String
        Get
            Return mReservedField3
        End Get
        Set(ByVal value As String)
            mReservedField3 = value
        End Set
    End Property

    Public Property ReservedField2Value() As String
        Get
            Return mReservedField2Value
        End Get
        Set(ByVal value As String)
            mReservedField2Value = value
        End Set
    End Property
    ''' <summary>
    ''' Unset, each IsReservedField flag reads 0, and the class does not limit the values to 0 and
    ''' 1.
    ''' </summary>
    Public Property IsReservedField2() As Integer
        Get
            Return mIsReservedField2
        End Get
        Set(ByVal value As Integer)
            mIsReservedField2 = value
        End Set
    End Property
    Public Property IsReservedField1() As Integer
        Get
            Return mIsReservedField1
        End Get
        Set(ByVal value As Integer)
            mIsReservedField1 = value
        End Set
    End Property
    Public Property IsReservedField3() As Integer
        Get
            Return mIsReservedField3
        End Get
        Set(ByVal value As Integer)
            mIsReservedField3 = value
        End Set
    End Property
    ''' <summary>
    ''' Because this is an Integer, converting it with CBool turns both 1 and -1 into True, and only
    ''' 0 into False.
    ''' </summary>
    Public Property IsParallelDatabaseDowload() As Integer
        Get
            Return mIsParallelDatabaseDowload
        End Get
        Set(ByVal value As Integer)
            mIsParallelDatabaseDowload = value
        End Set
    End Property
End Class
End Namespace
