' Holds the attendance values for an employee on a date: the in and out punches with their device
' ids, worked duration, late and early figures, leave and special-off details, overtime, and a set
' of flags and counters. Most values sit behind plain get/set properties over private fields. A
' second group (ShiftDuration, Absent, Present, the punch times, the absence switches, DOJ, DOR
' and others) are public fields with no accessor. No member computes or checks anything, so
' whatever calculates attendance must fill every value itself, in whatever order it needs.
Namespace Data.Master

    Public Class AttendenceLogs
        'Attendance Seriver Data
        Dim mAttendanceLogId As Integer
        ''' <summary>
        ''' Declared as Date while the AttendanceDate property is typed DateTime. In VB these are
        ''' the same type, so no conversion happens between them.
        ''' </summary>
        Dim mAttendanceDate As Date
        Dim mEmployeeId As Integer
        ''' <summary>
        ''' InTime, OutTime and the other DateTime members read DateTime.MinValue (midnight, 1
        ''' January of year 1) when never assigned. A DateTime cannot hold Nothing, so code that
        ''' reads them should test for that value instead.
        ''' </summary>
        Dim mInTime As DateTime
        Dim mInDeviceId As String
        Dim mOutTime As DateTime
        ''' <summary>
        ''' LastLogRecord and LastLogRecordDevice are public fields rather than properties, so they
        ''' are read and written directly, with no accessor where a check could be added.
        ''' </summary>
        Public LastLogRecord As DateTime
        Public LastLogRecordDevice As String
        Dim mOutDeviceId As String
        Dim mDuration As Integer
        Dim mLateBy As Integer
        Dim mEarlyBy As Integer
        ''' <summary>
        ''' IsOnLeave and IsonSpecialOff are String flags rather than Booleans, so callers must
        ''' agree on the text that means true. An unset value is Nothing, which VB compares as equal
        ''' to an empty string.
        ''' </summary>
        Dim mIsOnLeave As String
        Dim mLeaveType As String
        Dim mLeaveTypeId As Integer
        ''' <summary>
        ''' LeaveDuration is the only Double among the property-backed values, so a fractional value
        ''' such as 0.5 can be stored. Duration, LateBy, EarlyBy and the overtime values are
        ''' Integers, and VB rounds a fraction assigned to them to the nearest even number (2.5
        ''' becomes 2, 3.5 becomes 4).
        ''' </summary>
        Dim mLeaveDuration As Double
        Dim mLeaveRemarks As String
        Dim mPunchRecords As String
        Dim mShiftId As Integer
        Dim mStatus As String
        Dim mStatusCode As String
        ''' <summary>
        ''' P1Status, P2Status and P3Status are three separate strings alongside Status and
        ''' StatusCode. Nothing here relates them, so each one must be set on its own.
        ''' </summary>
        Dim mP1Status As String
        Dim mP2Status As String
        Dim mP3Status As String
        Dim mIsonSpecialOff As String
        Dim mSpecialOffType As String
        Dim mSpecialOffRemark As String
        Dim mSpecialOffDuration As Integer
        Dim mOverTime As Integer
        Dim mOverTimeE As Integer
        Dim mDurationBeforeShiftBegintime As Integer
        Dim mDurationafterShiftEndTime As Integer
        Dim mEmployeeCode As String
        ''' <summary>
        ''' Absent and Present are Doubles, so they can hold part-day amounts such as 0.5 as well as
        ''' whole values.
        ''' </summary>
        Public ShiftDuration As Integer
        Public Absent As Double
        Public Present As Double
        Public FirstPunch As DateTime
        Public lastPunch As DateTime
        Public IsMissedOutPunch As Boolean
        ''' <summary>
        ''' These Boolean switches and the integer counters below them start as False and 0 until
        ''' someone assigns them.
        ''' </summary>
        Public MarkWOandHAsAbsent As Boolean
        Public MarkAsAbsentForContiousdays As Boolean
        Public ContiousLateDays As Integer
        Public AbsentDayType As String
        Public Holiday As Integer
        Public WeeklyOff As Integer
        ''' <summary>
        ''' DOJ and DOR also read DateTime.MinValue when never assigned.
        ''' </summary>
        Public DOJ As Date
        Public DOR As Date
        Public EmployeeStatus As String
        Public PrevdayIsAbsent As Boolean
        Public IsPreDayMarkAsAbsent As Boolean
        Public IsMarkAsAbsentIfBothPreAndSuffixDayAbsent As Boolean

        Public Property AttendanceLogId() As Integer
            Get
                Return mAttendanceLogId
            End Get
            Set(ByVal Value As Integer)
                mAttendanceLogId = Value
            End Set
        End Property


        ''' <summary>
        ''' LogRecords is the only list created up front, so a new object has an empty ArrayList
        ''' rather than Nothing. The setter replaces the list as a whole and accepts Nothing, after
        ''' which reads return Nothing.
        ''' </summary>
        Private mLogRecords As New ArrayList
        Public Property LogRecords() As ArrayList
            Get
                Return mLogRecords
            End Get
            Set(ByVal value As ArrayList)
                mLogRecords = value
            End Set
        End Property

        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal Value As Integer)
                mEmployeeId = Value
            End Set
        End Property

        Public Property InDeviceId() As String
            Get
                Return mInDeviceId
            End Get
            Set(ByVal Value As String)
                mInDeviceId = Value
            End Set
        End Property

        Public Property OutDeviceId() As String
            Get
                Return mOutDeviceId
            End Get
            Set(ByVal Value As String)
                mOutDeviceId = Value
            End Set
        End Property


        Public Property LeaveTypeId() As Integer
            Get
                Return mLeaveTypeId
            End Get
            Set(ByVal Value As Integer)
                mLeaveTypeId = Value
            End Set
        End Property
        Public Property Duration() As Integer
            Get
                Return mDuration
            End Get
            Set(ByVal Value As Integer)
                mDuration = Value
            End Set
        End Property

        Public Property LateBy() As Integer
            Get
                Return mLateBy
            End Get
            Set(ByVal Value As Integer)
                mLateBy = Value
            End Set
        End Property

        Public Property EarlyBy() As Integer
            Get
                Return mEarlyBy
            End Get
            Set(ByVal Value As Integer)
                mEarlyBy = Value
            End Set
        End Property

        Public Property IsOnLeave() As String
            Get
                Return mIsOnLeave
            End Get
            Set(ByVal Value As String)
                mIsOnLeave = Value
            End Set
        End Property

        Public Property LeaveDuration() As Double
            Get
                Return mLeaveDuration
            End Get
            Set(ByVal Value As Double)
                mLeaveDuration = Value
            End Set
        End Property

        Public Property ShiftId() As Integer
            Get
                Return mShiftId
            End Get
            Set(ByVal Value As Integer)
                mShiftId = Value
            End Set
        End Property

        Public Property OverTime() As Integer
            Get
                Return mOverTime
            End Get
            Set(ByVal Value As Integer)
                mOverTime = Value
            End Set
        End Property
        Public Property OverTimeE() As Integer
            Get
                Return mOverTimeE
            End Get
            Set(ByVal Value As Integer)
                mOverTimeE = Value
            End Set
        End Property
        ''' <summary>
        ''' AttendanceDate keeps the full DateTime passed in, including any time part. Nothing
        ''' strips it to midnight, so code that compares by date must do that itself.
        ''' </summary>
        Public Property AttendanceDate() As DateTime
            Get
                Return mAttendanceDate
            End Get
            Set(ByVal Value As DateTime)
                mAttendanceDate = Value
            End Set
        End Property

        Public Property InTime() As DateTime
            Get
                Return mInTime
            End Get
            Set(ByVal Value As DateTime)
                mInTime = Value
            End Set
        End Property

        Public Property OutTime() As DateTime
            Get
                Return mOutTime
            End Get
            Set(ByVal Value As DateTime)
                mOutTime = Value
            End Set
        End Property

        Public Property LeaveType() As String
            Get
                Return mLeaveType
            End Get
            Set(ByVal Value As String)
                mLeaveType = Value
            End Set
        End Property

        Public Property LeaveRemarks() As String
            Get
                Return mLeaveRemarks
            End Get

            Set(ByVal Value As String)
                mLeaveRemarks = Value
            End Set

        End Property

        ''' <summary>
        ''' PunchRecords is a single String kept apart from LogRecords, and the two are not kept in
        ''' sync here.
        ''' </summary>
        Public Property PunchRecords() As String
            Get
                Return mPunchRecords
            End Get

            Set(ByVal Value As String)
                mPunchRecords = Value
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
        Public Property StatusCode() As String
            Get
                Return mStatusCode
            End Get

            Set(ByVal value As String)
                mStatusCode = value
            End Set
        End Property
        Public Property P1Status() As String
            Get
                Return mP1Status
            End Get

            Set(ByVal value As String)
                mP1Status = value
            End Set
        End Property
        Public Property P2Status() As String
            Get
                Return mP2Status
            End Get

            Set(ByVal value As String)
                mP2Status = value
            End Set
        End Property
        Public Property P3Status() As String
            Get
                Return mP3Status
            End Get

            Set(ByVal value As String)
                mP3Status = value
            End Set
        End Property
        Public Property IsonSpecialOff() As String
            Get
                Return mIsonSpecialOff
            End Get

            Set(ByVal value As String)
                mIsonSpecialOff = value
            End Set
        End Property
        Public Property SpecialOffType() As String
            Get
                Return mSpecialOffType
            End Get

            Set(ByVal value As String)
                mSpecialOffType = value
            End Set
        End Property

        Public Property SpecialOffRemark() As String
            Get
                Return mSpecialOffRemark
            End Get

            Set(ByVal value As String)
                mSpecialOffRemark = value
            End Set
        End Property
        Public Property SpecialOffDuration() As Integer
            Get
                Return mSpecialOffDuration
            End Get

            Set(ByVal Value As Integer)
                mSpecialOffDuration = Value
            End Set
        End Property
        ''' <summary>
        ''' These two values, like OverTime and OverTimeE, are stored as given with no sign or range
        ''' check, so a negative number is kept.
        ''' </summary>
        Public Property DurationBeforeShiftBegintime() As Integer
            Get
                Return mDurationBeforeShiftBegintime
            End Get
            Set(ByVal Value As Integer)
                mDurationBeforeShiftBegintime = Value
            End Set
        End Property

        Public Property DurationAfterShiftEndtime() As Integer
            Get
                Return mDurationafterShiftEndTime
            End Get
            Set(ByVal Value As Integer)
                mDurationafterShiftEndTime = Value
            End Set
        End Property

        ''' <summary>
        ''' EmployeeCode is a String stored apart from the Integer EmployeeId. Nothing checks that
        ''' the two refer to the same employee.
        ''' </summary>
        Public Property EmployeeCode() As String
            Get
                Return mEmployeeCode
            End Get
            Set(ByVal Value As String)
                mEmployeeCode = Value
            End Set
        End Property


    End Class

End Namespace
