Namespace Data.Master
    ''' <summary>
    ''' Payment and statutory identifiers for one employee, stored as given without any format
    ''' checks.
    ''' </summary>
    Public Class EmployeePayDetails


        ''' <summary>
        ''' An Integer field starts at 0 until its setter runs, and the class never assigns an id
        ''' itself, so an unset record reports 0.
        ''' </summary>
        Private mEmployeePayDetailId As Integer
        ''' <summary>
        ''' Holds the owning employee's id as a plain number. Nothing here ties it to an existing
        ''' employee, and it stays 0 until set.
        ''' </summary>
        Private mEmployeeId As Integer
        ''' <summary>
        ''' PaymentType is free text. This class does not tie it to whether the bank fields are
        ''' filled.
        ''' </summary>
        Private mPaymentType As String
        ''' <summary>
        ''' These numbers are strings, so leading zeros and letters survive. As an Integer, an
        ''' account number like "004512" would become 4512.
        ''' </summary>
        Private mPANCardNumber As String
        ''' <summary>
        ''' Each String field starts as Nothing rather than an empty string, so code that reads an
        ''' unset detail must handle Nothing.
        ''' </summary>
        Private mBankName As String
        Private mBankAccountNumber As String
        Private mESICNumber As String
        Private mPFNumber As String
        Private mISCECode As String
        Private mPFScheme As String


        ''' <summary>
        ''' Each property below passes straight through to its backing field. The getter returns the
        ''' field and the setter stores the value unchanged, with no range or format check.
        ''' </summary>
        Public Property EmployeePayDetailId() As Integer
            Get
                Return mEmployeePayDetailId
            End Get
            Set(ByVal Value As Integer)
                mEmployeePayDetailId = Value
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


        ''' <summary>
        ''' Any text, an empty string or Nothing is accepted and returned as stored, with no
        ''' trimming or case change.
        ''' </summary>
        Public Property PaymentType() As String
            Get
                Return mPaymentType
            End Get
            Set(ByVal Value As String)
                mPaymentType = Value
            End Set
        End Property


        ''' <summary>
        ''' Spaces or dashes typed with the number are kept, so a later comparison must match the
        ''' stored form exactly.
        ''' </summary>
        Public Property PANCardNumber() As String
            Get
                Return mPANCardNumber
            End Get
            Set(ByVal Value As String)
                mPANCardNumber = Value
            End Set
        End Property


        Public Property BankName() As String
            Get
                Return mBankName
            End Get
            Set(ByVal Value As String)
                mBankName = Value
            End Set
        End Property


        ''' <summary>
        ''' Reading this returns whatever was last set, so "00123" and " 00123" count as two
        ''' different account numbers.
        ''' </summary>
        Public Property BankAccountNumber() As String
            Get
                Return mBankAccountNumber
            End Get
            Set(ByVal Value As String)
                mBankAccountNumber = Value
            End Set
        End Property


        Public Property ESICNumber() As String
            Get
                Return mESICNumber
            End Get
            Set(ByVal Value As String)
                mESICNumber = Value
            End Set
        End Property


        Public Property PFNumber() As String
            Get
                Return mPFNumber
            End Get
            Set(ByVal Value As String)
                mPFNumber = Value
            End Set
        End Property


        Public Property ISCECode() As String
            Get
                Return mISCECode
            End Get
            Set(ByVal Value As String)
                mISCECode = Value
            End Set
        End Property


        ''' <summary>
        ''' Like the other string properties, setting this twice keeps only the last value, and
        ''' nothing records the earlier one.
        ''' </summary>
        Public Property PFScheme() As String
            Get
                Return mPFScheme
            End Get
            Set(ByVal Value As String)
                mPFScheme = Value
            End Set
        End Property

    End Class
End Namespace
