' Holds one employee's pay slip figures using two styles of member: private fields behind get/set
' properties, and public fields read and written directly. Neither style computes anything. Totals
' such as TotalEarnings, TotalDeductions and NetSalary are stored rather than derived from the
' components, so they agree with the components only if the code that fills them makes them agree.
' Most amounts and counts are strings, while the leave counts and the loan and advance balances
' are Doubles.
Namespace Data.Master
Public Class PaySlip
    Private mPaySlipRecordId As Integer
    Private mEmployeeId As Integer
    Private mEmployee As String
    ''' <summary>
    ''' Setting this to True does not block later assignments to any other member.
    ''' </summary>
    Private mIsFreezed As Boolean
    Private mPaySlipDate As String
    Private mBasic As String
    Private mHRA As String
    Private mDA As String
    Private mConveyance As String
    Private mPF As String
    Private mTDS As String
    Private mPT As String
    Private mESIC As String
    Private mAbsentDays As String
    Private mLWOPDays As String
    Private mOTHours As String
    Private mOTPerHour As String
    Private mLOPPerDay As String
    Private mTotalOT As String
    Private mTotalLOP As String
    Private mESICEmployerContribution As String
    Private mPFEmployerContribution As String
    ''' <summary>
    ''' From here to AdvanceBalance the members are public fields rather than properties. They have
    ''' no accessor, so a change cannot be intercepted, and mechanisms that look only at properties,
    ''' such as data binding, do not see them.
    ''' </summary>
    Public LOPDays As String
    Public TotalEarnings As String
    Public TotalDeductions As String
    Public NetSalary As String
    ''' <summary>
    ''' NetsalaryinWords is a separate stored string. Nothing here produces it from NetSalary, so
    ''' updating one leaves the other unchanged.
    ''' </summary>
    Public NetsalaryinWords As String
    Public DaysWorked As String
    Public LeaveRecords As String
    Public WeeklyOff As String
    Public Holiday As String
    Public OTDays As String
    ''' <summary>
    ''' The sanction and consumed counts are Doubles, so fractional values such as 0.5 can be held,
    ''' and unset ones read 0.0. The class stores no difference between them, so a remaining
    ''' balance, for example 12 sanctioned minus 3.5 consumed giving 8.5, must be worked out by the
    ''' reader.
    ''' </summary>
    Public PLSanctionCount As Double
    Public CLSanctionCount As Double
    Public SLSanctionCount As Double
    Public OtherLeaveSanctionCount As Double
    Public PLConsumedCount As Double
    Public CLConsumedCount As Double
    Public SLConsumedCount As Double
    Public OtherLeaveConsumedCount As Double
    ''' <summary>
    ''' These default to 0.0, so an unset balance cannot be told apart from a real zero balance.
    ''' </summary>
    Public LoanBalance As Double
    Public AdvanceBalance As Double

    Public Property PaySlipRecordId() As Integer
        Get
            Return mPaySlipRecordId
        End Get
        Set(ByVal value As Integer)
            mPaySlipRecordId = value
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

    Public Property Employee() As String
        Get
            Return mEmployee
        End Get
        Set(ByVal value As String)
            mEmployee = value
        End Set
    End Property

    Public Property IsFreezed() As Boolean
        Get
            Return mIsFreezed
        End Get
        Set(ByVal value As Boolean)
            mIsFreezed = value
        End Set
    End Property

    Public Property PaySlipDate() As String
        Get
            Return mPaySlipDate
        End Get
        Set(ByVal value As String)
            mPaySlipDate = value
        End Set
    End Property

    ''' <summary>
    ''' Basic and the other component amounts are strings, and the class does not check that they
    ''' hold numbers, so "abc" is accepted.
    ''' </summary>
    Public Property Basic() As String
        Get
            Return mBasic
        End Get
        Set(ByVal value As String)
            mBasic = value
        End Set
    End Property

    Public Property HRA() As String
        Get
            Return mHRA
        End Get
        Set(ByVal value As String)
            mHRA = value
        End Set
    End Property

    Public Property DA() As String
        Get
            Return mDA
        End Get
        Set(ByVal value As String)
            mDA = value
        End Set
    End Property

    Public Property Conveyance() As String
        Get
            Return mConveyance
        End Get
        Set(ByVal value As String)
            mConveyance = value
        End Set
    End Property

    Public Property PF() As String
        Get
            Return mPF
        End Get
        Set(ByVal value As String)
            mPF = value
        End Set
    End Property

    ''' <summary>
    ''' The employer contribution values sit beside PF and ESIC but are stored independently;
    ''' neither is computed from the other.
    ''' </summary>
    Public Property PFEmployerContribution() As String
        Get
            Return mPFEmployerContribution
        End Get
        Set(ByVal value As String)
            mPFEmployerContribution = value
        End Set
    End Property

    Public Property ESICEmployerContribution() As String
        Get
            Return mESICEmployerContribution
        End Get
        Set(ByVal value As String)
            mESICEmployerContribution = value
        End Set
    End Property

    Public Property TDS() As String
        Get
            Return mTDS
        End Get
        Set(ByVal value As String)
            mTDS = value
        End Set
    End Property

    Public Property PT() As String
        Get
            Return mPT
        End Get
        Set(ByVal value As String)
            mPT = value
        End Set
    End Property

    Public Property ESIC() As String
        Get
            Return mESIC
        End Get
        Set(ByVal value As String)
            mESIC = value
        End Set
    End Property

    ''' <summary>
    ''' OTPerHour, OTHours and TotalOT are independent strings. For example, 2 hours at 150 per hour
    ''' would give 300, but TotalOT holds only whatever value was assigned to it.
    ''' </summary>
    Public Property OTPerHour() As String
        Get
            Return mOTPerHour
        End Get
        Set(ByVal value As String)
            mOTPerHour = value
        End Set
    End Property
    Public Property AbsentDays() As String
        Get
            Return mAbsentDays
        End Get
        Set(ByVal value As String)
            mAbsentDays = value
        End Set
    End Property


    Public Property LWOPDays() As String
        Get
            Return mLWOPDays
        End Get
        Set(ByVal value As String)
            mLWOPDays = value
        End Set
    End Property
    Public Property OTHours() As String
        Get
            Return mOTHours
        End Get
        Set(ByVal value As String)
            mOTHours = value
        End Set
    End Property
    ''' <summary>
    ''' LOPPerDay and TotalLOP are likewise separate; nothing here multiplies the per-day figure by
    ''' LOPDays or LWOPDays.
    ''' </summary>
    Public Property LOPPerDay() As String
        Get
            Return mLOPPerDay
        End Get
        Set(ByVal value As String)
            mLOPPerDay = value
        End Set
    End Property
    Public Property TotalOT() As String
        Get
            Return mTotalOT
        End Get
        Set(ByVal value As String)
            mTotalOT = value
        End Set
    End Property

    Public Property TotalLOP() As String
        Get
            Return mTotalLOP
        End Get
        Set(ByVal value As String)
            mTotalLOP = value
        End Set
    End Property
End Class
End Namespace
