' Holds one leave record: the leave type by id and short name, the employee by id and name or a
' list of employees, a date range, status and approval text, remarks, and who last changed it.
' Each property stores and returns its field as given. No member keeps the id fields in step with
' the name fields or checks the date range.
Imports System.Data.Sql
Imports System.Data.SqlClient
Namespace Data.Master
    Public Class LeaveEntry
        Private mLeaveEntryId As Integer
        ''' <summary>
        ''' LeaveTypeId and LeaveTypeSName are separate, so changing the id does not refresh the
        ''' short name, and a caller must set both together.
        ''' </summary>
        Private mLeaveTypeId As Integer
        Private mLeaveTypeSName As String
        Private mEmployeeId As Integer
        Private mEmployeeName As String
        ''' <summary>
        ''' EmployeeList is Nothing until assigned, and nothing ties it to EmployeeId. A record may
        ''' therefore carry a single id, a list, or both.
        ''' </summary>
        Private mEmployeeList As ArrayList
        Private mLeaveStatus As String
        ''' <summary>
        ''' FromDate and ToDate default to DateTime's minimum value and are not compared here, so a
        ''' range whose end precedes its start is stored as given. A one-day leave would hold the
        ''' same date in both.
        ''' </summary>
        Private mFromDate As DateTime
        Private mToDate As DateTime
        ''' <summary>
        ''' IsApproved is a string, not a Boolean, so the values meaning approved or not are chosen
        ''' by the code that reads and writes it. It is Nothing until set.
        ''' </summary>
        Private mIsApproved As String
        ''' <summary>
        ''' ApprovedBy is independent of IsApproved. Setting an approver does not change the
        ''' approval text, and the reverse holds too.
        ''' </summary>
        Private mApprovedBy As String
        Private mRemarks As String
        ''' <summary>
        ''' LastModifiedBy is plain text with no timestamp beside it, and setting it records nothing
        ''' else.
        ''' </summary>
        Private mLastModifiedBy As String

        Public Property LeaveEntryId() As Integer
            Get
                Return mLeaveEntryId
            End Get
            Set(ByVal value As Integer)
                mLeaveEntryId = value
            End Set
        End Property
        Public Property LeaveTypeId() As Integer
            Get
                Return mLeaveTypeId
            End Get
            Set(ByVal value As Integer)
                mLeaveTypeId = value
            End Set
        End Property
        Public Property EmployeeId() As Integer
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As Integer)
                mEmployeeId = value
            End Set
        End Property
        Public Property EmployeeList() As ArrayList
            Get
                Return mEmployeeList
            End Get
            Set(ByVal value As ArrayList)
                mEmployeeList = value
            End Set
        End Property
        Public Property LeaveTypeSName() As String
            Get
                Return mLeaveTypeSName
            End Get
            Set(ByVal value As String)
                mLeaveTypeSName = value
            End Set
        End Property
        Public Property EmployeeName() As String
            Get
                Return mEmployeeName
            End Get
            Set(ByVal value As String)
                mEmployeeName = value
            End Set
        End Property
        Public Property LeaveStatus() As String
            Get
                Return mLeaveStatus
            End Get
            Set(ByVal value As String)
                mLeaveStatus = value
            End Set
        End Property
        Public Property FromDate() As DateTime
            Get
                Return mFromDate
            End Get
            Set(ByVal value As DateTime)
                mFromDate = value
            End Set
        End Property
        Public Property ToDate() As DateTime
            Get
                Return mToDate
            End Get
            Set(ByVal value As DateTime)
                mToDate = value
            End Set
        End Property

        Public Property IsApproved() As String
            Get
                Return mIsApproved
            End Get
            Set(ByVal value As String)
                mIsApproved = value
            End Set
        End Property

        Public Property ApprovedBy() As String
            Get
                Return mApprovedBy
            End Get
            Set(ByVal value As String)
                mApprovedBy = value
            End Set
        End Property
        Public Property Remarks() As String
            Get
                Return mRemarks
            End Get
            Set(ByVal value As String)
                mRemarks = value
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

    End Class
End Namespace
