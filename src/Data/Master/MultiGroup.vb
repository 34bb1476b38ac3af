' Describes a group of employees by id, name and description, and carries either a single
' EmployeeId or a list of ids in EmplyeeIdList; the properties store and return their values
' unchanged, with no checks.
Namespace Data.Master
Public Class MultiGroup


    Private m_MultiGroupId As Integer
    Private m_MultiGroupName As String
    Private m_Description As String

    Private m_EmployeeId As Integer
    ''' <summary>
    ''' The list is returned by reference, not copied, so edits made through the property change
    ''' this object's list. It stays Nothing until a caller assigns one.
    ''' </summary>
    Private m_EmplyeeIdList As ArrayList

    Public Property EmployeeId() As Integer
        Get
            Return m_EmployeeId
        End Get
        Set(ByVal value As Integer)
            m_EmployeeId = value
        End Set
    End Property
    Public Property EmplyeeIdList() As ArrayList
        Get
            Return m_EmplyeeIdList
        End Get
        Set(ByVal value As ArrayList)
            m_EmplyeeIdList = value
        End Set
    End Property

    Public Property MultiGroupId() As Integer
        Get
            Return m_MultiGroupId
        End Get
        Set(ByVal value As Integer)
            m_MultiGroupId = value
        End Set
    End Property

    Public Property MultiGroupName() As String

        Get
            Return m_MultiGroupName
        End Get
        Set(ByVal value As String)
            m_MultiGroupName = value
        End Set
    End Property

    Public Property Description() As String
        Get
            Return m_Description
        End Get
        Set(ByVal value As String)
            m_Description = value
        End Set
    End Property

End Class
End Namespace
