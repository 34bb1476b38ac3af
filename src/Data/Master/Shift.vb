' Describes one shift as a set of independent properties: begin and end times and two optional
' breaks, each held both as text and as DateTime, plus integer durations, punch, partial-day and
' grace settings, and a status. No member computes or checks another. The text times, the DateTime
' values, the durations and the Break1/Break2 flags stay consistent only if the caller sets them
' together.
Namespace Data.Master
Public Class Shift

#Region "Attributes"
    Private mShiftId As Integer
    Private mShiftFullName As String
    Private mShiftShortName As String
    ''' <summary>
    ''' Begin and end times are text; nothing parses them or compares them with mShiftBeginDateTime
    ''' and mShiftEndDateTime, so changing one form leaves the other stale.
    ''' </summary>
    Private mShiftBeginTime As String
    Private mShiftEndTime As String
    ''' <summary>
    ''' Break time strings are stored regardless of mBreak1 and mBreak2; nothing here clears them
    ''' when a flag is False.
    ''' </summary>
    Private mBreak1BeginTime As String
    Private mBreak1EndTime As String
    Private mBreak2BeginTime As String
    Private mBreak2EndTime As String
    ''' <summary>
    ''' Flags for whether each break is in use; both start False, and setting one does not touch the
    ''' break times or durations.
    ''' </summary>
    Private mBreak1 As Boolean
    Private mBreak2 As Boolean
    Private mShiftType As String
    ''' <summary>
    ''' Durations are plain Integers with no unit enforced here and are not derived from the begin
    ''' and end values; they start at 0.
    ''' </summary>
    Private mShiftDuration As Integer
    Private mBreak1Duration As Integer
    Private mBreak2Duration As Integer
    ''' <summary>
    ''' DateTime is a value type, so these fields start at DateTime.MinValue, and an unset time
    ''' reads as that value rather than Nothing.
    ''' </summary>
    Private mShiftBeginDateTime As DateTime
    Private mShiftEndDateTime As DateTime
    Private mBreak1BeginDateTime As DateTime
    Private mBreak1EndDateTime As DateTime
    Private mBreak2BeginDateTime As DateTime
    Private mBreak2EndDateTime As DateTime
    ''' <summary>
    ''' The punch begin and end durations are held as text despite the Duration suffix, so they
    ''' cannot be used alongside the Integer duration fields without conversion.
    ''' </summary>
    Private mPunchBeginDuration As String
    ''' <summary>
    ''' Its property is named punchEndDuration with a lowercase first letter; VB name lookup ignores
    ''' case, so callers may write either form.
    ''' </summary>
    Private mpunchEndDuration As String
    ''' <summary>
    ''' Partial-day text fields are kept even when mIsPartialDayApplicable is False; nothing here
    ''' clears or validates them.
    ''' </summary>
    Private mIsPartialDayApplicable As Boolean
    Private mPartialDay As String
    Private mPartialDayBeginTime As String
    Private mPartialDayEndTime As String
    ''' <summary>
    ''' Like the partial-day flag, this does not gate mGraceTime, which is stored as text and can be
    ''' set independently.
    ''' </summary>
    Private mIsGraceTimeApplicable As Boolean
    Private mGraceTime As String
    ''' <summary>
    ''' Integer status with no named values here; it starts at 0.
    ''' </summary>
    Private mRecordStatus As Integer
#End Region
#Region "Properties"
    Public Property ShiftId() As Integer
        Get
            Return mShiftId
        End Get
        Set(ByVal value As Integer)
            mShiftId = value
        End Set
    End Property
    Public Property ShiftFullName() As String
        Get
            Return mShiftFullName
        End Get
        Set(ByVal value As String)
            mShiftFullName = value
        End Set
    End Property
    Public Property ShiftShortName() As String
        Get
            Return mShiftShortName
        End Get
        Set(ByVal value As String)
            mShiftShortName = value
        End Set
    End Property
    Public Property ShiftType() As String
        Get
            Return mShiftType
        End Get
        Set(ByVal value As String)
            mShiftType = value
        End Set
    End Property

    Public Property ShiftBeginTime() As String
        Get
            Return mShiftBeginTime
        End Get
        Set(ByVal value As String)
            mShiftBeginTime = value
        End Set
    End Property

    Public Property ShiftEndTime() As String
        Get
            Return mShiftEndTime
        End Get
        Set(ByVal value As String)
            mShiftEndTime = value
        End Set
    End Property

    Public Property Break1BeginTime() As String
        Get
            Return mBreak1BeginTime
        End Get
        Set(ByVal value As String)
            mBreak1BeginTime = value
        End Set
    End Property

    Public Property Break1EndTime() As String
        Get
            Return mBreak1EndTime
        End Get
        Set(ByVal value As String)
            mBreak1EndTime = value
        End Set
    End Property
    Public Property Break2BeginTime() As String
        Get
            Return mBreak2BeginTime
        End Get
        Set(ByVal value As String)
            mBreak2BeginTime = value
        End Set
    End Property

    Public Property Break2EndTime() As String
        Get
            Return mBreak2EndTime
        End Get
        Set(ByVal value As String)
            mBreak2EndTime = value
        End Set
    End Property
    Public Property Break1() As Boolean
        Get
            Return mBreak1
        End Get
        Set(ByVal value As Boolean)
            mBreak1 = value
        End Set
    End Property
    Public Property Break2() As Boolean
        Get
            Return mBreak2
        End Get
        Set(ByVal value As Boolean)
            mBreak2 = value
        End Set
    End Property

    ''' <summary>
    ''' Returns the stored DateTime unchanged, and no date part is taken from ShiftBeginTime, so a
    ''' shift running past midnight is represented only if the caller sets ShiftEndDateTime on the
    ''' following day.
    ''' </summary>
    Public Property ShiftBeginDateTime() As DateTime
        Get
            Return mShiftBeginDateTime
        End Get
        Set(ByVal value As DateTime)
            mShiftBeginDateTime = value
        End Set
    End Property
    Public Property ShiftEndDateTime() As DateTime
        Get
            Return mShiftEndDateTime
        End Get
        Set(ByVal value As DateTime)
            mShiftEndDateTime = value
        End Set
    End Property
    Public Property Break1BeginDateTime() As DateTime
        Get
            Return mBreak1BeginDateTime
        End Get
        Set(ByVal value As DateTime)
            mBreak1BeginDateTime = value
        End Set
    End Property
    Public Property Break1EndDateTime() As DateTime
        Get
            Return mBreak1EndDateTime
        End Get
        Set(ByVal value As DateTime)
            mBreak1EndDateTime = value
        End Set
    End Property
    Public Property Break2BeginDateTime() As DateTime
        Get
            Return mBreak2BeginDateTime
        End Get
        Set(ByVal value As DateTime)
            mBreak2BeginDateTime = value
        End Set
    End Property
    Public Property Break2EndDateTime() As DateTime
        Get
            Return mBreak2EndDateTime
        End Get
        Set(ByVal value As DateTime)
            mBreak2EndDateTime = value
        End Set
    End Property
    ''' <summary>
    ''' Not recalculated from ShiftBeginDateTime and ShiftEndDateTime or reduced by the break
    ''' durations; it returns whatever was last assigned.
    ''' </summary>
    Public Property ShiftDuration() As Integer
        Get
            Return mShiftDuration
        End Get
        Set(ByVal value As Integer)
            mShiftDuration = value
        End Set
    End Property
    Public Property Break1Duration() As Integer
        Get
            Return mBreak1Duration
        End Get
        Set(ByVal value As Integer)
            mBreak1Duration = value
        End Set
    End Property
    Public Property Break2Duration() As Integer
        Get
            Return mBreak2Duration
        End Get
        Set(ByVal value As Integer)
            mBreak2Duration = value
        End Set
    End Property
    Public Property PunchBeginDuration() As String
        Get
            Return mPunchBeginDuration
        End Get
        Set(ByVal value As String)
            mPunchBeginDuration = value
        End Set
    End Property
    ''' <summary>
    ''' Reads and writes mpunchEndDuration, the counterpart of PunchBeginDuration.
    ''' </summary>
    Public Property punchEndDuration() As String
        Get
            Return mpunchEndDuration
        End Get
        Set(ByVal value As String)
            mpunchEndDuration = value
        End Set
    End Property
    Public Property IsPartialDayApplicable() As Boolean
        Get
            Return mIsPartialDayApplicable
        End Get
        Set(ByVal value As Boolean)
            mIsPartialDayApplicable = value
        End Set
    End Property
    Public Property PartialDay() As String
        Get
            Return mPartialDay
        End Get
        Set(ByVal value As String)
            mPartialDay = value
        End Set
    End Property
    Public Property PartialDayBeginTime() As String
        Get
            Return mPartialDayBeginTime
        End Get
        Set(ByVal value As String)
            mPartialDayBeginTime = value
        End Set
    End Property
    Public Property PartialDayEndTime() As String
        Get
            Return mPartialDayEndTime
        End Get
        Set(ByVal value As String)
            mPartialDayEndTime = value
        End Set
    End Property
    Public Property IsGraceTimeApplicable() As Boolean
        Get
            Return mIsGraceTimeApplicable
        End Get
        Set(ByVal value As Boolean)
            mIsGraceTimeApplicable = value
        End Set
    End Property
    Public Property GraceTime() As String
        Get
            Return mGraceTime
        End Get
        Set(ByVal value As String)
            mGraceTime = value
        End Set
    End Property
    ''' <summary>
    ''' Unchecked Integer; any value, including a negative one, is accepted.
    ''' </summary>
    Public Property RecordStatus() As Integer
        Get
            Return mRecordStatus
        End Get
        Set(ByVal value As Integer)
            mRecordStatus = value
        End Set
    End Property
#End Region


End Class

End Namespace
