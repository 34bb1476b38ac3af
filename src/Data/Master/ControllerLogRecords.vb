' Holds the values of one controller log entry as mutable fields, each behind a get/set property
' that stores and returns the value with no parsing, validation or change notice. The timestamps
' are kept as strings, so their format and ordering are whatever the code filling the record
' supplied. Nothing ties the fields to each other. A caller may fill them in any order and reads
' them back exactly as set.
Namespace Data.Master
    Public Class ControllerLogRecords
#Region "Fields"

        ''' <summary>
        ''' Fields start at the language defaults. Strings are Nothing and integers 0, so a record
        ''' whose ids were never assigned reads ControllerLogId and ControllerId as 0 rather than
        ''' raising an error.
        ''' </summary>
        Private m_DeviceName As String
        Private m_CardNo As String
        Private m_UserId As String
        Private m_VerifyType As String
        Private m_DoorNo As Integer
        Private m_EventType As String
        Private m_InOutState As String
        ''' <summary>
        ''' Both timestamps are text, so comparing two records compares characters, not times. For
        ''' example, "9:00" sorts after "10:00" because '9' follows '1', so a caller needing time
        ''' order must parse the values first.
        ''' </summary>
        Private m_LogDateTime As String
        Private m_DownloadDateTime As String
        Private m_ControllerLogId As Integer
        Private m_ControllerId As Integer
        ''' <summary>
        ''' RowNumber1 is a plain integer with no link to the other fields. Nothing in this class
        ''' assigns it, so it stays 0 unless the code that fills the record sets it.
        ''' </summary>
        Private m_RowNumber1 As Integer
        Private m_EmployeeCode As String
        Private m_Events As String
#End Region
        ''' <summary>
        ''' Events and EventType are separate fields, and setting one leaves the other untouched, so
        ''' a record can carry different text in each.
        ''' </summary>
        Public Property Events() As String
            Get
                Return m_Events
            End Get
            Set(ByVal value As String)
                m_Events = value
            End Set

        End Property
        Public Property EmployeeCode() As String
            Get
                Return m_EmployeeCode
            End Get
            Set(ByVal value As String)
                m_EmployeeCode = value
            End Set

        End Property

        Public Property RowNumber1() As Integer
            Get
                Return m_RowNumber1
            End Get
            Set(ByVal value As Integer)
                m_RowNumber1 = value
            End Set

        End Property
        Public Property ControllerId() As Integer
            Get
                Return m_ControllerId
            End Get
            Set(ByVal value As Integer)
                m_ControllerId = value
            End Set

        End Property
        Public Property ControllerLogId() As Integer
            Get
                Return m_ControllerLogId
            End Get
            Set(ByVal value As Integer)
                m_ControllerLogId = value
            End Set

        End Property
        Public Property DownloadDateTime() As String
            Get
                Return m_DownloadDateTime
            End Get
            Set(ByVal value As String)
                m_DownloadDateTime = value
            End Set

        End Property

#Region "Properties"
        Public Property DeviceName() As String
            Get
                Return m_DeviceName
            End Get
            Set(ByVal value As String)
                m_DeviceName = value
            End Set

        End Property

        ''' <summary>
        ''' DoorNo is an Integer while CardNo and UserId are strings, so a card number such as
        ''' "0012" keeps its leading zeros, whereas a door number cannot.
        ''' </summary>
        Public Property DoorNo() As Integer
            Get
                Return m_DoorNo
            End Get
            Set(ByVal value As Integer)
                m_DoorNo = value
            End Set
        End Property

        Public Property CardNo() As String
            Get
                Return m_CardNo
            End Get
            Set(ByVal value As String)
                m_CardNo = value
            End Set
        End Property
        Public Property UserId() As String
            Get
                Return m_UserId
            End Get
            Set(ByVal value As String)
                m_UserId = value
            End Set
        End Property
        Public Property VerifyType() As String
            Get
                Return m_VerifyType
            End Get
            Set(ByVal value As String)
                m_VerifyType = value
            End Set
        End Property
        Public Property EventType() As String
            Get
                Return m_EventType
            End Get
            Set(ByVal value As String)
                m_EventType = value
            End Set
        End Property
        Public Property LogDateTime() As String
            Get
                Return m_LogDateTime
            End Get
            Set(ByVal value As String)
                m_LogDateTime = value
            End Set
        End Property
        ''' <summary>
        ''' InOutState is free text. No set of allowed values is enforced, so any string, including
        ''' Nothing, is stored as given.
        ''' </summary>
        Public Property InOutState() As String
            Get
                Return m_InOutState
            End Get
            Set(ByVal value As String)
                m_InOutState = value
            End Set
        End Property

#End Region
    End Class
End Namespace
