' Holds one special entry record as a plain property bag: an entry id and type, a single employee
' id plus an optional employee list, a status, a from/to date range, two pairs of begin/end times,
' approval fields, duration, remarks and the last modifier. No property validates or converts its
' value, and each getter returns exactly what its setter stored.
Imports System
Imports System.Collections

Namespace Data.Master

    Public Class SpecialEntry

#Region "Private Members"

        ''' <summary>
        ''' Int32 fields start at 0, so an entry that was never given an id reads back as 0.
        ''' </summary>
        Private mSpecialEntryId As Int32
        Private mSpecialType As String
        Private mEmployeeId As Int32
        ''' <summary>
        ''' Stores the caller's ArrayList reference itself, not a copy, so items added to that list
        ''' after assignment show through EmployeeList; it stays Nothing until set.
        ''' </summary>
        Private mEmployeeList As ArrayList
        Private mSpecialStatus As String
        ''' <summary>
        ''' Date fields hold Date.MinValue, midnight on 1 January of year 1, until assigned, and
        ''' that is what FromDate and ToDate return on a new instance.
        ''' </summary>
        Private mFromDate As Date
        Private mToDate As Date
        ''' <summary>
        ''' Approval is kept as free text rather than a Boolean, so any string, including Nothing,
        ''' is accepted and returned unchanged.
        ''' </summary>
        Private mIsApproved As String
        ''' <summary>
        ''' Duration is text, not a number or TimeSpan, and is never computed from the dates or
        ''' times held here.
        ''' </summary>
        Private mDuration As String
        Private mApprovedBy As String
        Private mRemarks As String
        Private mEmployeeName As String
        ''' <summary>
        ''' Times are strings with no parsing, so their format is whatever the caller supplies;
        ''' BeginTime2 and EndTime2 form a second pair alongside BeginTime and EndTime.
        ''' </summary>
        Private mBeginTime As String
        Private mEndTime As String
        Private mBeginTime2 As String
        Private mEndTime2 As String
        Private mLastModifiedBy As String

#End Region

#Region "Public Property"

        Public Property SpecialEntryId() As Int32
            Get
                Return mSpecialEntryId
            End Get
            Set(ByVal Value As Int32)
                mSpecialEntryId = Value
            End Set
        End Property

        Public Property BeginTime2() As String
            Get
                Return mBeginTime2
            End Get
            Set(ByVal Value As String)
                mBeginTime2 = Value
            End Set
        End Property

        Public Property EndTime2() As String
            Get
                Return mEndTime2
            End Get
            Set(ByVal Value As String)
                mEndTime2 = Value
            End Set
        End Property

        Public Property BeginTime() As String
            Get
                Return mBeginTime
            End Get
            Set(ByVal Value As String)
                mBeginTime = Value
            End Set
        End Property

        Public Property EndTime() As String
            Get
                Return mEndTime
            End Get
            Set(ByVal Value As String)
                mEndTime = Value
            End Set
        End Property

        Public Property SpecialType() As String
            Get
                Return mSpecialType
            End Get
            Set(ByVal Value As String)
                mSpecialType = Value
            End Set
        End Property

        Public Property EmployeeId() As Int32
            Get
                Return mEmployeeId
            End Get
            Set(ByVal Value As Int32)
                mEmployeeId = Value
            End Set
        End Property

        Public Property EmployeeList() As ArrayList
            Get
                Return mEmployeeList
            End Get
            Set(ByVal Value As ArrayList)
                mEmployeeList = Value
            End Set
        End Property

        Public Property EmployeeName() As String
            Get
                Return mEmployeeName
            End Get
            Set(ByVal Value As String)
                mEmployeeName = Value
            End Set
        End Property

        Public Property SpecialStatus() As String
            Get
                Return mSpecialStatus
            End Get
            Set(ByVal Value As String)
                ' The lowercase value still names the setter's Value parameter because Visual
                ' Basic identifiers are case-insensitive.
                mSpecialStatus = value
            End Set
        End Property

        Public Property FromDate() As Date
            Get
                Return mFromDate
            End Get
            Set(ByVal Value As Date)
                mFromDate = Value
            End Set
        End Property

        Public Property ToDate() As Date
            Get
                Return mToDate
            End Get
            Set(ByVal Value As Date)
                mToDate = Value
            End Set
        End Property

        Public Property Duration() As String
            Get
                Return mDuration
            End Get
            Set(ByVal Value As String)
                mDuration = Value
            End Set
        End Property

        Public Property IsApproved() As String
            Get
                Return mIsApproved
            End Get
            Set(ByVal Value As String)
                mIsApproved = Value
            End Set
        End Property

        Public Property ApprovedBy() As String
            Get
                Return mApprovedBy
            End Get
            Set(ByVal Value As String)
                mApprovedBy = Value
            End Set
        End Property

        Public Property Remarks() As String
            Get
                Return mRemarks
            End Get
            Set(ByVal Value As String)
                mRemarks = Value
            End Set
        End Property

        Public Property LastModifiedBy() As String
            Get
                Return mLastModifiedBy
            End Get
            Set(ByVal value As String)
                mLastModifiedBy = value
            End Set
        End Property

#End Region

    End Class
End Namespace
