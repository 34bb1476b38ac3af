' Carries one deduction line: the ids of a salary structure entry and a payslip entry, plus the
' deduction type, amount, taxable marker and remarks. All of these sit in plain get/set
' properties. Every setter stores its value as given, and no member checks or derives another.
Namespace Data.Master
    Public Class DeductableDetails
        Private mSalaryStructureDeductionId As Integer
        Private mSalaryStructureId As Integer
        Private mPaySlipDeductionId As Integer
        Private mPaySlipRecordId As Integer
        Private mDeductionType As String
        ''' <summary>
        ''' Amount and IsTaxable are strings. An amount such as "1,250.50" is therefore kept exactly
        ''' as entered, and any sum or tax test needs a conversion by the caller. An amount that was
        ''' never set is Nothing, not zero.
        ''' </summary>
        Private mAmount As String
        Private mRemarks As String
        Private mIsTaxable As String

        ''' <summary>
        ''' The four id properties default to 0 until assigned. Nothing here requires any of them to
        ''' be set, so a line may carry only structure ids, only payslip ids, or both.
        ''' </summary>
        Public Property SalaryStructureDeductionId() As Integer
            Get
                Return mSalaryStructureDeductionId
            End Get
            Set(ByVal value As Integer)
                mSalaryStructureDeductionId = value
            End Set
        End Property

        Public Property SalaryStructureId() As Integer
            Get
                Return mSalaryStructureId
            End Get

            Set(ByVal value As Integer)
                mSalaryStructureId = value
            End Set
        End Property

        Public Property PaySlipDeductionId() As Integer
            Get
                Return mPaySlipDeductionId
            End Get
            Set(ByVal value As Integer)
                mPaySlipDeductionId = value
            End Set
        End Property

        Public Property PaySlipRecordId() As Integer
            Get
                Return mPaySlipRecordId
            End Get
            Set(ByVal value As Integer)
                mPaySlipRecordId = value
            End Set
        End Property

        Public Property DeductionType() As String
            Get
                Return mDeductionType
            End Get
            Set(ByVal value As String)
                mDeductionType = value
            End Set
        End Property

        ''' <summary>
        ''' IsTaxable holds text rather than a Boolean, so the values that mean yes or no are
        ''' decided by the code that fills and reads it.
        ''' </summary>
        Public Property IsTaxable() As String
            Get
                Return mIsTaxable
            End Get
            Set(ByVal value As String)
                mIsTaxable = value
            End Set
        End Property

        Public Property Amount() As String
            Get
                Return mAmount
            End Get

            Set(ByVal value As String)
                mAmount = value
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
