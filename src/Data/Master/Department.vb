' Holds a department's id, full and short names, description and an integer record status in
' get/set properties that store values unchanged.
Namespace Data.Master
    Public Class Department

        Private mDepartmentId As Integer
        Private mDepartmentFullName As String
        Private mDepartmentShortName As String
        Private mDescription As String
        ''' <summary>
        ''' RecordStatus is an Integer that starts at 0. No set of valid codes is enforced here, so
        ''' any integer, including a negative one, is accepted.
        ''' </summary>
        Private mRecordStatus As Integer

        Public Property DepartmentId() As Integer
            Get
                Return mDepartmentId
            End Get
            Set(ByVal Value As Integer)
                mDepartmentId = Value
            End Set
        End Property

        ''' <summary>
        ''' The full and short names are independent. Setting one never derives, trims or checks the
        ''' other, and both are Nothing until assigned.
        ''' </summary>
        Public Property DepartmentFullName() As String
            Get
                Return mDepartmentFullName
            End Get

            Set(ByVal Value As String)

                mDepartmentFullName = Value
            End Set
        End Property

        Public Property DepartmentShortName() As String
            Get
                Return mDepartmentShortName
            End Get

            Set(ByVal Value As String)
                mDepartmentShortName = Value
            End Set
        End Property

        Public Property Description() As String
            Get
                Return mDescription
            End Get
            Set(ByVal Value As String)
                mDescription = Value
            End Set
        End Property

        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal value As Integer)
                mRecordStatus = value
            End Set
        End Property
    End Class
End Namespace
