' Describes a shift calendar: its names, the shift it uses by id and type, a date range and a list
' of dates, each a plain property with no checks. The dates and the list are strings, so their
' format, and the ordering of FromDate before ToDate, rest with whoever fills them.
Namespace Data.Master
Public Class ShiftCalendar
#Region "Attributes"
    Private mShiftCalendarFullName As String
    Private mShiftCalendarShortName As String
    ''' <summary>
    ''' Holds only the shift's id, and m_ShiftType holds its type as text; no Shift object is kept,
    ''' so nothing here checks that the two match.
    ''' </summary>
    Private mShiftId As Integer

    Private mShiftCalendarId As Integer

    Private mFromDate As String

    Private mToDate As String

    ''' <summary>
    ''' The list of dates is a single String, not a collection, so splitting or joining entries is
    ''' left to callers.
    ''' </summary>
    Private mShiftdatelist As String

    ''' <summary>
    ''' Named with an underscore, unlike the other fields; ShiftType is its only accessor.
    ''' </summary>
    Private m_ShiftType As String
    Private mRecordStatus As Integer
#End Region

#Region "Properties"


    Public Property Shiftdatelist() As String
        Get
            Return mShiftdatelist
        End Get
        Set(ByVal value As String)
            mShiftdatelist = value
        End Set
    End Property

    Public Property ShiftCalendarId() As Integer
        Get
            Return mShiftCalendarId
        End Get
        Set(ByVal Value As Integer)
            mShiftCalendarId = Value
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

    Public Property ShiftType() As String
        Get
            Return m_ShiftType
        End Get
        Set(ByVal value As String)
            m_ShiftType = value
        End Set
    End Property

    Public Property ToDate() As String
        Get
            Return mToDate
        End Get
        Set(ByVal value As String)
            mToDate = value
        End Set
    End Property

    Public Property FromDate() As String
        Get
            Return mFromDate
        End Get
        Set(ByVal value As String)
            mFromDate = value
        End Set
    End Property

    Public Property ShiftCalendarFullName() As String
        Get
            Return mShiftCalendarFullName
        End Get
        Set(ByVal value As String)
            mShiftCalendarFullName = value
        End Set
    End Property
    Public Property ShiftCalendarShortName() As String
        Get
            Return mShiftCalendarShortName
        End Get
        Set(ByVal value As String)
            mShiftCalendarShortName = value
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
#End Region


End Class
End Namespace
