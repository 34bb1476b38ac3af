Namespace Data.Master
''' <summary>
''' Connection settings plus per-log values for a parallel database. It is not marked Serializable,
''' unlike ParallelAttLogExportDetails, so binary serialization of this type fails.
''' </summary>
Public Class ParallelDatabaseDetails

    ''' <summary>
    ''' Free text that is not limited to a list of known kinds, and it is not checked against
    ''' Service or Port.
    ''' </summary>
    Private mDatabaseType As String
    ''' <summary>
    ''' Kept independently of ServerName and DatabaseName, and this class does not combine them into
    ''' a connection string.
    ''' </summary>
    Private mService As String
    ''' <summary>
    ''' Port is text, as in ParallelAttLogExportDetails, with no numeric check here.
    ''' </summary>
    Private mPort As String
    ''' <summary>
    ''' ServerName, DatabaseName, DatabaseUserName and DatabasePassword are stored as given, with no
    ''' trimming.
    ''' </summary>
    Private mServerName As String
    Private mDatabaseName As String
    Private mDatabaseUserName As String
    Private mDatabasePassword As String
    ''' <summary>
    ''' Plain text, and this class does no quoting or checking of the table name.
    ''' </summary>
    Private mTableName As String

    ''' <summary>
    ''' EmployeeCode and the fields after it down to ReservedField2Value are each set on their own,
    ''' with no cross-check between them.
    ''' </summary>
    Private mEmployeeCode As String
    ''' <summary>
    ''' LogDate, LogTime and LogDateTime are three separate strings, each with its own Format
    ''' property. Nothing keeps LogDateTime in step with the other two.
    ''' </summary>
    Private mLogDate As String
    Private mDirection As String
    Private mWorkCode As String
    Private mReservedField1 As String
    Private mReservedField1Value As String
    Private mReservedField2 As String
    Private mReservedField2Value As String
    ''' <summary>
    ''' Only two reserved slots here, against three in ParallelAttLogExportDetails. Each slot's
    ''' name, Value and Integer flag are set independently.
    ''' </summary>
    Private mIsReservedField2 As Integer
    Private mIsReservedField1 As Integer
    ''' <summary>
    ''' An Integer flag whose particular values have no meaning in the shown code. It reads 0 until
    ''' set.
    ''' </summary>
    Private mIsParallelDatabaseDowload As Integer
    ''' <summary>
    ''' LogTime sits with LogDateTime and the three Format fields, and a Format field holds a
    ''' pattern string that this class never applies.
    ''' </summary>
    Private mLogTime As String
    Private mLogDateTime As String
    Private mLogTimeFormat As String
    Private mLogDateTimeFormat As String
    Private mLogDateFormat As String
    ''' <summary>
    ''' Stored beside Direction, but nothing here maps a Direction to InValue or OutValue.
    ''' </summary>
    Private mInValue As String
    Private mOutValue As String
    ''' <summary>
    ''' SerialNumb and DeviceShortName are separate strings, and the class does not derive one from
    ''' the other.
    ''' </summary>
    Private mSerialNumb As String
    Private mDeviceShortName As String

    Public Property DeviceShortName() As String
        Get
            Return mDeviceShortName
        End Get
        Set(ByVal value As String)
            mDeviceShortName = value
        End Set
    End Property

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
    ''' An empty string stays an empty string, so any conversion to a number has to happen outside
    ''' this setter.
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

    ''' <summary>
    ''' Returned exactly as assigned, and the class does no encoding.
    ''' </summary>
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
    ''' Reads Nothing until set, and there is no length or character check.
    ''' </summary>
    Public Property SerialNumb() As String
        Get
            Return mSerialNumb
        End Get
        Set(ByVal value As String)
            mSerialNumb = value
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

    Public Property LogDate() As String
        Get
            Return mLogDate
        End Get
        Set(ByVal value As String)
            mLogDate = value
        End Set
    End Property

    Public Property Direction() As String
        Get
            Return mDirection
        End Get
        Set(ByVal value As String)
            mDirection = value
        End Set
    End Property

    Public Property WorkCode() As String
        Get
            Return mWorkCode
        End Get
        Set(ByVal value As String)
            mWorkCode = value
        End Set
    End Property

    Public Property ReservedField1() As String
        Get
            Return mReservedField1
        End Get
        Set(ByVal value As String)
            mReservedField1 = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the value paired with the name in ReservedField1, and setting one does not clear or
    ''' change the other.
    ''' </summary>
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

    Public Property ReservedField2Value() As String
        Get
            Return mReservedField2Value
        End Get
        Set(ByVal value As String)
            mReservedField2Value = value
        End Set
    End Property
    ''' <summary>
    ''' The fields for these two flags are declared with slot 2 before slot 1, but each property
    ''' reads only its own field, so that order has no effect.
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
    Public Property IsParallelDatabaseDowload() As Integer
        Get
            Return mIsParallelDatabaseDowload
        End Get
        Set(ByVal value As Integer)
            mIsParallelDatabaseDowload = value
        End Set
    End Property

    Public Property LogTime() As String
        Get
            Return mLogTime
        End Get
        Set(ByVal value As String)
            mLogTime = value
        End Set
    End Property

    ''' <summary>
    ''' No parsing happens here, so a value that does not match LogDateTimeFormat is still stored.
    ''' </summary>
    Public Property LogDateTime() As String
        Get
            Return mLogDateTime
        End Get
        Set(ByVal value As String)
            mLogDateTime = value
        End Set
    End Property
    ''' <summary>
    ''' The pattern is kept apart from LogTime, so a format of HH:mm with a LogTime of 9.30 is
    ''' accepted without complaint.
    ''' </summary>
    Public Property LogTimeFormat() As String
        Get
            Return mLogTimeFormat
        End Get
        Set(ByVal value As String)
            mLogTimeFormat = value
        End Set
    End Property
    Public Property LogDateTimeFormat() As String
        Get
            Return mLogDateTimeFormat
        End Get
        Set(ByVal value As String)
            mLogDateTimeFormat = value
        End Set
    End Property

    ''' <summary>
    ''' Follows the same rule as the other Format properties: a Nothing or empty pattern is stored
    ''' as given.
    ''' </summary>
    Public Property LogDateFormat() As String
        Get
            Return mLogDateFormat
        End Get
        Set(ByVal value As String)
            mLogDateFormat = value
        End Set
    End Property


    ''' <summary>
    ''' Any text is accepted, including text equal to OutValue, since the class does not compare the
    ''' two.
    ''' </summary>
    Public Property InValue() As String
        Get
            Return mInValue
        End Get
        Set(ByVal value As String)
            mInValue = value
        End Set
    End Property

    Public Property OutValue() As String
        Get
            Return mOutValue
        End Get
        Set(ByVal value As String)
            mOutValue = value
        End Set
    End Property
End Class
End Namespace
