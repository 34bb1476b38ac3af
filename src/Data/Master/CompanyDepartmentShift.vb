' Records which shift applies to a department of a company over a date range. It holds the
' company, department and shift ids, a shift type string, from and to dates, and a modified date,
' all as plain get/set properties with no checks.
Namespace Data.Master

    Public Class CompanyDepartmentShift
        'department Shift
        Dim mCompanyDepartmentShiftId As Integer
        Dim mDepartmentId As Integer
        Dim mCompanyId As Integer
        Dim mShiftId As Integer
        Dim mShiftType As String
        ''' <summary>
        ''' FromDate and ToDate are kept as given, including their time parts. Nothing checks that
        ''' FromDate comes before ToDate or that ranges for the same department do not overlap, and
        ''' an unset date reads as DateTime.MinValue.
        ''' </summary>
        Dim mFromDate As DateTime
        Dim mToDate As DateTime
        ''' <summary>
        ''' Setting the other properties does not update ModifiedDate; it changes only when assigned
        ''' directly.
        ''' </summary>
        Dim mModifiedDate As DateTime


        Public Property CompanyDepartmentShiftId() As Integer
            Get
                Return mCompanyDepartmentShiftId
            End Get
            Set(ByVal Value As Integer)
                mCompanyDepartmentShiftId = Value
            End Set
        End Property

        Public Property CompanyId() As Integer
            Get
                Return mCompanyId
            End Get
            Set(ByVal Value As Integer)
                mCompanyId = Value
            End Set
        End Property

        Public Property DepartmentId() As Integer
            Get
                Return mDepartmentId
            End Get
            Set(ByVal Value As Integer)
                mDepartmentId = Value
            End Set
        End Property


        Public Property ShiftType() As String
            Get
                Return mShiftType
            End Get
            Set(ByVal Value As String)
                mShiftType = Value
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

        Public Property FromDate() As DateTime
            Get
                Return mFromDate
            End Get
            Set(ByVal Value As DateTime)
                mFromDate = Value
            End Set
        End Property

        Public Property ToDate() As DateTime
            Get
                Return mToDate
            End Get
            Set(ByVal Value As DateTime)
                mToDate = Value
            End Set
        End Property

        Public Property ModifiedDate() As DateTime
            Get
                Return mModifiedDate
            End Get
            Set(ByVal Value As DateTime)
                mModifiedDate = Value
            End Set
        End Property

    End Class

End Namespace
