' Carries one biometric record for an employee. Every public property is String, but EmployeeId,
' CompanyId and BioId are backed by Integer fields and rely on implicit String-to-Integer
' conversion in both directions.
Namespace Data.Master
    Public Class EmployeeBio

        ''' <summary>
        ''' Because these fields are Integer, setting their properties to non-numeric text throws an
        ''' InvalidCastException, and "007" comes back as "7". An unset id reads as "0", while the
        ''' String-backed properties read as Nothing.
        ''' </summary>
        Private mEmployeeId As Integer
        Private mEmployeeCodeInDevice As String
        Private mBioType As String
        Private mBioVersion As String
        Private mBioId As Integer
        Private mCompanyId As Integer
        ''' <summary>
        ''' Nothing in this class checks that BioType, BioVersion and Bio agree with one another;
        ''' each is stored exactly as set.
        ''' </summary>
        Private mBio As String
        Private mGroup As String


        Public Property EmployeeId() As String
            Get
                Return mEmployeeId
            End Get
            Set(value As String)
                mEmployeeId = value
            End Set
        End Property

        Public Property CompanyId() As String
            Get
                Return mCompanyId
            End Get
            Set(value As String)
                mCompanyId = value
            End Set
        End Property

        Public Property EmployeeCodeInDevice() As String
            Get
                Return mEmployeeCodeInDevice
            End Get
            Set(value As String)
                mEmployeeCodeInDevice = value
            End Set
        End Property
        Public Property BioType() As String
            Get
                Return mBioType
            End Get
            Set(value As String)
                mBioType = value
            End Set
        End Property
        Public Property BioVersion() As String
            Get
                Return mBioVersion
            End Get
            Set(value As String)
                mBioVersion = value
            End Set
        End Property

        Public Property Bio() As String
            Get
                Return mBio
            End Get
            Set(value As String)
                mBio = value
            End Set
        End Property
        Public Property BioId() As String
            Get
                Return mBioId
            End Get
            Set(value As String)
                mBioId = value
            End Set
        End Property
        Public Property Group() As String
            Get
                Return mGroup
            End Get
            Set(value As String)
                mGroup = value
            End Set
        End Property
    End Class
End Namespace
