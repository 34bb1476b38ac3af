' Records extra work done by one employee. It holds a compensation date, an on-behalf employee, a
' compensated marker, a multi-shift date and remarks. The dates are held as strings, and the two
' employee id properties expose Integer fields as strings.
Namespace Data.Master
    Public Class ExtraHourshift

        Private mExtraHourshiftId As Integer
        Private mEmployeeId As Integer
        Private mEmployeeName As String
        Private mEmployeeExtraWorkdate As String
        Private mCompensatedDate As String
        Private mOnBehalfEmployeeId As Integer
        Private mOnBehalfEmployeeName As String
        ''' <summary>
        ''' IsCompensated is an Integer rather than a Boolean. It starts at 0 and accepts any
        ''' integer, and the meaning of each value is decided by callers.
        ''' </summary>
        Private mIsCompensated As Integer
        Private mMultiShiftdate As String
        Private mRemarks As String

        Public Property ExtraHourshiftId() As Integer
            Get
                Return mExtraHourshiftId
            End Get
            Set(ByVal value As Integer)
                mExtraHourshiftId = value
            End Set
        End Property

        ''' <summary>
        ''' The property type is String over an Integer field, so Visual Basic converts on each
        ''' access. Assigning "42" stores 42 and reading gives back "42", while assigning a
        ''' non-numeric string throws an InvalidCastException.
        ''' </summary>
        Public Property EmployeeId() As String
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As String)
                mEmployeeId = value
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

        ''' <summary>
        ''' CompensatedDate and MultiShiftdate are strings, so their format is whatever the caller
        ''' supplies and no date parsing or ordering happens here.
        ''' </summary>
        Public Property CompensatedDate() As String
            Get
                Return mCompensatedDate
            End Get
            Set(ByVal value As String)
                mCompensatedDate = value
            End Set
        End Property


        Public Property MultiShiftdate() As String
            Get
                Return mMultiShiftdate
            End Get
            Set(ByVal value As String)
                mMultiShiftdate = value
            End Set
        End Property

        Public Property OnBehalfEmployeeName() As String
            Get
                Return mOnBehalfEmployeeName
            End Get
            Set(ByVal value As String)
                mOnBehalfEmployeeName = value
            End Set
        End Property

        ''' <summary>
        ''' OnBehalfEmployeeId converts the same way as EmployeeId. An unset value therefore reads
        ''' as "0" rather than Nothing or an empty string.
        ''' </summary>
        Public Property OnBehalfEmployeeId() As String
            Get
                Return mOnBehalfEmployeeId
            End Get
            Set(ByVal value As String)
                mOnBehalfEmployeeId = value
            End Set
        End Property

        ''' <summary>
        ''' An IsCompensated value of 0 is indistinguishable from one never assigned, since both
        ''' read as 0.
        ''' </summary>
        Public Property IsCompensated() As Integer
            Get
                Return mIsCompensated
            End Get
            Set(ByVal value As Integer)
                mIsCompensated = value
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

    End Class
End Namespace
