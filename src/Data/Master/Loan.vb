' Holds one loan for an employee: the employee id and a separate employee text, the date, amount,
' type, interest rate and total amount, a salary-advance flag and remarks. The date and money
' values are strings. Nothing here computes TotalAmount from LoanAmount and InterestRate.
Namespace Data.Master
    Public Class Loan

        Private mLoanId As Integer
        Private mEmployeeId As Integer
        Private mLoanDate As String
        ''' <summary>
        ''' The amounts and the rate are strings, so a caller doing arithmetic must convert them
        ''' first. For instance, setting LoanAmount to "1000" leaves TotalAmount as Nothing until a
        ''' caller assigns it.
        ''' </summary>
        Private mLoanAmount As String
        Private mLoanType As String
        Private mInterestRate As String
        Private mTotalAmount As String
        ''' <summary>
        ''' Employee is a string held beside EmployeeId, and changing one does not update the other.
        ''' </summary>
        Private mEmployee As String
        ''' <summary>
        ''' IsSalaryAdvance defaults to False, so a new loan is not marked as a salary advance
        ''' unless a caller sets it.
        ''' </summary>
        Private mIsSalaryAdvance As Boolean
        Private mRemarks As String

        Public Property LoanId() As Integer
            Get
                Return mLoanId
            End Get
            Set(ByVal Value As Integer)
                mLoanId = Value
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
        Public Property Employee() As String
            Get
                Return mEmployee
            End Get
            Set(ByVal Value As String)
                mEmployee = Value
            End Set
        End Property
        Public Property IsSalaryAdvance() As Boolean
            Get
                Return mIsSalaryAdvance
            End Get
            Set(ByVal Value As Boolean)
                mIsSalaryAdvance = Value
            End Set
        End Property

        ''' <summary>
        ''' LoanDate is text, so its format is whatever the caller supplies, and no date parsing or
        ''' ordering is done here.
        ''' </summary>
        Public Property LoanDate() As String
            Get
                Return mLoanDate
            End Get
            Set(ByVal Value As String)
                mLoanDate = Value
            End Set
        End Property


        Public Property LoanAmount() As String
            Get
                Return mLoanAmount
            End Get
            Set(ByVal Value As String)
                mLoanAmount = Value
            End Set
        End Property

        Public Property LoanType() As String
            Get
                Return mLoanType
            End Get
            Set(ByVal Value As String)
                mLoanType = Value
            End Set
        End Property

        ''' <summary>
        ''' InterestRate accepts any string, such as "5" or "5%", and nothing here checks that it is
        ''' numeric or within a range.
        ''' </summary>
        Public Property InterestRate() As String
            Get
                Return mInterestRate
            End Get
            Set(ByVal Value As String)
                mInterestRate = Value
            End Set
        End Property

        Public Property TotalAmount() As String
            Get
                Return mTotalAmount
            End Get
            Set(ByVal Value As String)
                mTotalAmount = Value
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

    End Class
End Namespace
