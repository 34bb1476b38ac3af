' Carries the data for a manual attendance entry: each private field backs a public get/set
' property with no logic, so values are stored and returned exactly as assigned. It can describe a
' single employee through EmployeeId, EmployeeName and EmpDeviceId, or many through EmployeeList.
' The class does not check which of these is used or whether they agree. Some fields are declared
' before the properties that use them and some after, which makes no difference in VB.
Namespace Data.Master
Public Class ManualEntry
    Private mEmployeeId As Integer
    Private mUserId As String
    Public Property ManualEntryId() As Integer
        Get
            Return mManualEntryId
        End Get
        Set(ByVal value As Integer)
            mManualEntryId = value
        End Set
    End Property
    Private mManualEntryId As Integer

    Private mDeviceId As Integer
    Public Property DeviceId() As Integer
        Get
            Return mDeviceId
        End Get
        Set(ByVal value As Integer)
            mDeviceId = value
        End Set
    End Property

    Private mEmployeeName As String
    Public Property EmployeeName() As String
        Get
            Return mEmployeeName
        End Get
        Set(ByVal value As String)
            mEmployeeName = value
        End Set
    End Property

    Private mWorkCode As String
    Public Property WorkCode() As String
        Get
            Return mWorkCode
        End Get
        Set(ByVal value As String)
            mWorkCode = value
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the stored ArrayList itself, not a copy, so items added or removed by one
    ''' caller are seen by every other holder of this object. The list is Nothing until assigned.
    ''' </summary>
    Private mEmployeeList As ArrayList
    Public Property EmployeeList() As ArrayList
        Get
            Return mEmployeeList
        End Get
        Set(ByVal value As ArrayList)
            mEmployeeList = value
        End Set
    End Property

    Private mEntryBy As String
    Public Property EntryBy() As String
        Get
            Return mEntryBy
        End Get
        Set(ByVal value As String)
            mEntryBy = value
        End Set
    End Property


    Private mEntryStatus As String
    Public Property EntryStatus() As String
        Get
            Return mEntryStatus
        End Get
        Set(ByVal value As String)
            mEntryStatus = value
        End Set
    End Property

    Private mEntryTableName As String
    Public Property EntryTableName() As String
        Get
            Return mEntryTableName
        End Get
        Set(ByVal value As String)
            mEntryTableName = value
        End Set
    End Property

    Private mEmpDeviceId As String
    Public Property EmpDeviceId() As String
        Get
            Return mEmpDeviceId
        End Get
        Set(ByVal value As String)
            mEmpDeviceId = value
        End Set
    End Property


    ''' <summary>
    ''' DateTime is a value type and cannot be null, so until it is set this holds
    ''' DateTime.MinValue, the type's default.
    ''' </summary>
    Private mManualEntryDate As DateTime
    Public Property ManualEntryDate() As DateTime
        Get
            Return mManualEntryDate
        End Get
        Set(ByVal value As DateTime)
            mManualEntryDate = value
        End Set
    End Property

    Private mDirection As String
    Public Property Direction() As String
        Get
            Return mDirection
        End Get
        Set(ByVal value As String)
            mDirection = value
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
    Public Property UserId() As String
        Get
            Return mUserId
        End Get
        Set(ByVal value As String)
            mUserId = value
        End Set
    End Property
End Class

End Namespace
