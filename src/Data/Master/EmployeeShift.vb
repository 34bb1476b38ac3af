' Holds an assignment of a shift to one employee or to a list of employees over a date range, with
' the shift type and who last changed it. Each property stores and returns its field unchanged.
' Nothing relates EmployeeId to EmployeeList or checks the date range.
Namespace Data.Master
    Public Class EmployeeShift

        Private mEmployeeShiftId As Integer
        Private mShiftId As Integer
        Private mEmployeeId As Integer
        ''' <summary>
        ''' EmployeeList is Nothing until assigned, so code that iterates it must first set an
        ''' ArrayList. Its items are untyped.
        ''' </summary>
        Private mEmployeeList As ArrayList
        Private mLeaveStatus As String
        ''' <summary>
        ''' FromDate and ToDate are DateTime values that default to DateTime's minimum value.
        ''' Nothing here compares them, so a range whose end precedes its start is accepted as
        ''' given.
        ''' </summary>
        Private mFromDate As DateTime
        Private mToDate As DateTime
        Private mEmployeeName As String
        Private mShiftType As String
        Private mLastModifiedBy As String

        Public Property EmployeeShiftId() As Integer
            Get
                Return mEmployeeShiftId
            End Get
            Set(ByVal value As Integer)
                mEmployeeShiftId = value
            End Set
        End Property

        ''' <summary>
        ''' EmployeeName is stored separately from EmployeeId, so changing one does not update the
        ''' other.
        ''' </summary>
        Public Property EmployeeName() As String
            Get
                Return mEmployeeName
            End Get
            Set(ByVal value As String)
                mEmployeeName = value
            End Set
        End Property

        Public Property ShiftId() As Integer
            Get
                Return mShiftId
            End Get
            Set(ByVal value As Integer)
                mShiftId = value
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

        ''' <summary>
        ''' ShiftType and LastModifiedBy are free text with no allowed-value list, and both are
        ''' Nothing until a caller sets them.
        ''' </summary>
        Public Property ShiftType() As String
            Get
                Return mShiftType
            End Get
            Set(ByVal value As String)
                mShiftType = value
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
