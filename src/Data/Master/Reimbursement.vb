' Holds one reimbursement record as plain fields behind read/write properties, with no logic,
' validation or conversion; whatever a caller sets is returned unchanged by the matching getter.
Namespace Data.Master
Public Class Reimbursement
#Region "Attributes"
    ''' <summary>
    ''' Zero until set, since Integer fields default to 0; nothing in this class assigns or checks
    ''' it.
    ''' </summary>
    Private mReimbursementId As Integer
    Private mEmployeeId As Integer
    ''' <summary>
    ''' Kept apart from mEmployeeId with no link between them, so changing one leaves the other as
    ''' it was.
    ''' </summary>
    Private mEmployee As String
    ''' <summary>
    ''' The date and the amount are stored as text, so any parsing, formatting or range check falls
    ''' to the code that sets or reads them; both are Nothing until set.
    ''' </summary>
    Private mReimbursementDate As String
    Private mReimbursementAmount As String
    Private mReimbursementReason As String
    ''' <summary>
    ''' Defaults to False until a caller sets it.
    ''' </summary>
    Private mIsApproved As Boolean
    Private mRemarks As String

#End Region

#Region "Property"

    Public Property ReimbursementId() As Integer
        Get
            Return mReimbursementId

        End Get
        Set(ByVal value As Integer)
            mReimbursementId = value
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

    Public Property IsApproved() As Boolean
        Get
            Return mIsApproved
        End Get
        Set(ByVal Value As Boolean)
            mIsApproved = Value
        End Set
    End Property

    Public Property ReimbursementDate() As String
        Get
            Return mReimbursementDate
        End Get
        Set(ByVal Value As String)
            mReimbursementDate = Value
        End Set
    End Property
    Public Property ReimbursementAmount() As String
        Get
            Return mReimbursementAmount
        End Get
        Set(ByVal Value As String)
            mReimbursementAmount = Value
        End Set
    End Property
    Public Property ReimbursementReason() As String
        Get
            Return mReimbursementReason
        End Get
        Set(ByVal Value As String)
            mReimbursementReason = Value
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

#End Region


End Class
End Namespace
