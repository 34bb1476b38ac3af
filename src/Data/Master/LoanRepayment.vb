' Holds one loan repayment record as a plain data object: each private field sits behind a public
' property that returns it on get and overwrites it on set, with no validation or conversion. The
' amounts, month and year are strings, so no parsing or arithmetic happens here. Nothing links
' TotalAmount to ToInterest and ToPrincipal, so a total of 100 split into 30 and 60 is stored as
' readily as one split into 30 and 70.
Namespace Data.Master
Public Class LoanRepayment

    ''' <summary>
    ''' Defaults to 0 until set, so a new record's id cannot be told apart from a real id of 0.
    ''' </summary>
    Private mLoanRepaymentId As Integer
    Private mLoanId As Integer
    Private mRepaymentMonth As String
    Private mRepaymentYear As String
    Private mTotalAmount As String
    Private mToInterest As String
    Private mToPrincipal As String
    ''' <summary>
    ''' Defaults to False, so an unset record reads as not auto-deducted.
    ''' </summary>
    Private mIsAutoDeduct As Boolean
    Private mRemarks As String

    Public Property LoanRepaymentId() As Integer
        Get
            Return mLoanRepaymentId
        End Get
        Set(ByVal value As Integer)
            mLoanRepaymentId = value
        End Set
    End Property

    Public Property LoanId() As Integer
        Get
            Return mLoanId
        End Get
        Set(ByVal value As Integer)
            mLoanId = value
        End Set
    End Property

    Public Property RepaymentMonth() As String
        Get
            Return mRepaymentMonth
        End Get
        Set(ByVal value As String)
            mRepaymentMonth = value
        End Set
    End Property
    Public Property TotalAmount() As String
        Get
            Return mTotalAmount
        End Get
        Set(ByVal value As String)
            mTotalAmount = value
        End Set
    End Property

    Public Property ToInterest() As String
        Get
            Return mToInterest
        End Get
        Set(ByVal value As String)
            mToInterest = value
        End Set
    End Property

    Public Property RepaymentYear() As String
        Get
            Return mRepaymentYear
        End Get
        Set(ByVal value As String)
            mRepaymentYear = value
        End Set
    End Property
    Public Property ToPrincipal() As String
        Get
            Return mToPrincipal
        End Get
        Set(ByVal value As String)
            mToPrincipal = value
        End Set
    End Property

    Public Property IsAutoDeduct() As Boolean
        Get
            Return mIsAutoDeduct
        End Get
        Set(ByVal value As Boolean)
            mIsAutoDeduct = value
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
