' Carries one earning line linked to a salary structure and a payslip, through plain get/set
' properties. It holds the earning type, amount, taxable and reimbursement markers, and remarks.
' Values are stored as given and read back unchanged, and no member validates or derives another.
Namespace Data.Master
    Public Class EarningDetails
        Private mSalaryStructureEarningId As Integer
        Private mSalaryStructureId As Integer
        Private mPaySlipEarningId As Integer
        Private mPaySlipRecordId As Integer
        Private mEarningType As String
        ''' <summary>
        ''' Amount is a string, so "500" and "500.00" stay distinct texts, and any total needs a
        ''' conversion by the caller. An amount that was never set is Nothing rather than zero.
        ''' </summary>
        Private mAmount As String

        Private mCompanyWebsite As String
        ''' <summary>
        ''' IsReimbursementItem is a Boolean that defaults to False, while IsTaxable is text.
        ''' Callers therefore test the two markers in different ways.
        ''' </summary>
        Private mIsReimbursementItem As Boolean
        Private mIsTaxable As String
        Private mRemarks As String

        ''' <summary>
        ''' SalaryStructureEarningId and PaySlipEarningId default to 0 and are independent of each
        ''' other. Nothing here requires either one to be set.
        ''' </summary>
        Public Property SalaryStructureEarningId() As Integer
            Get
                Return mSalaryStructureEarningId
            End Get
            Set(ByVal Value As Integer)
                mSalaryStructureEarningId = Value
            End Set
        End Property

        Public Property IsReimbursementItem() As Boolean
            Get
                Return mIsReimbursementItem
            End Get
            Set(ByVal Value As Boolean)
                mIsReimbursementItem = Value
            End Set
        End Property


        Public Property SalaryStructureId() As Integer
            Get
                Return mSalaryStructureId
            End Get

            Set(ByVal Value As Integer)
                mSalaryStructureId = Value
            End Set
        End Property

        Public Property PaySlipEarningId() As Integer
            Get
                Return mPaySlipEarningId
            End Get
            Set(ByVal Value As Integer)
                mPaySlipEarningId = Value
            End Set
        End Property

        Public Property PaySlipRecordId() As Integer
            Get
                Return mPaySlipRecordId
            End Get
            Set(ByVal Value As Integer)
                mPaySlipRecordId = Value
            End Set
        End Property

        Public Property IsTaxable() As String
            Get
                Return mIsTaxable
            End Get
            Set(ByVal value As String)
                mIsTaxable = value
            End Set
        End Property


        Public Property EarningType() As String
            Get
                Return mEarningType
            End Get
            Set(ByVal Value As String)
                mEarningType = Value
            End Set
        End Property

        Public Property Amount() As String
            Get
                Return mAmount
            End Get

            Set(ByVal Value As String)
                mAmount = Value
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
