Namespace Data.Master
''' <summary>
''' Group1 to Group5 are fixed slots that read 0 when unset. TotalGroupCount and PersonCount are
''' stored separately, not counted from how many slots are nonzero.
''' </summary>
Public Class MultiCardCombination

    Private mMultiCardCombinationId As Integer
    ''' <summary>
    ''' Reads 0 until assigned, and this class generates no identifier itself, so a new instance
    ''' looks the same as one for record 0.
    ''' </summary>
    Public Property MultiCardCombinationId() As Integer
        Get
            Return mMultiCardCombinationId
        End Get
        Set(ByVal value As Integer)
            mMultiCardCombinationId = value
        End Set
    End Property
    Private mMultiCardCombinationName As String
    Public Property MultiCardCombinationName() As String
        Get
            Return mMultiCardCombinationName
        End Get
        Set(ByVal value As String)
            mMultiCardCombinationName = value
        End Set
    End Property

    ''' <summary>
    ''' ControllerId and DoorId are independent Integers, and the class does not check that the door
    ''' belongs to the controller.
    ''' </summary>
    Private mControllerId As Integer
    Public Property ControllerId() As Integer
        Get
            Return mControllerId
        End Get
        Set(ByVal value As Integer)
            mControllerId = value
        End Set
    End Property

    Private mDoorId As Integer
    Public Property DoorId() As Integer
        Get
            Return mDoorId
        End Get
        Set(ByVal value As Integer)
            mDoorId = value
        End Set
    End Property

    ''' <summary>
    ''' Slots keep the positions they are given: if Group2 is 0 and Group3 is 7, the object holds
    ''' exactly that, with no compaction or sorting.
    ''' </summary>
    Private mGroup1 As Integer
    Public Property Group1() As Integer
        Get
            Return mGroup1
        End Get
        Set(ByVal value As Integer)
            mGroup1 = value
        End Set
    End Property

    Private mGroup2 As Integer
    Public Property Group2() As Integer
        Get
            Return mGroup2
        End Get
        Set(ByVal value As Integer)
            mGroup2 = value
        End Set
    End Property

    Private mGroup3 As Integer
    Public Property Group3() As Integer
        Get
            Return mGroup3
        End Get
        Set(ByVal value As Integer)
            mGroup3 = value
        End Set
    End Property
    Private mGroup4 As Integer
    Public Property Group4() As Integer
        Get
            Return mGroup4
        End Get
        Set(ByVal value As Integer)
            mGroup4 = value
        End Set
    End Property

    ''' <summary>
    ''' The last slot, so a sixth group has no place in this class.
    ''' </summary>
    Private mGroup5 As Integer
    Public Property Group5() As Integer
        Get
            Return mGroup5
        End Get
        Set(ByVal value As Integer)
            mGroup5 = value
        End Set
    End Property

    ''' <summary>
    ''' Any Integer, including 0 or a negative number, is stored as given.
    ''' </summary>
    Private mPersonCount As Integer
    Public Property PersonCount() As Integer
        Get
            Return mPersonCount
        End Get
        Set(ByVal value As Integer)
            mPersonCount = value
        End Set
    End Property
    ''' <summary>
    ''' Free text kept apart from DoorId and DoorNumber, so changing one leaves the others as they
    ''' were.
    ''' </summary>
    Private mDoorName As String
    Public Property DoorName() As String
        Get
            Return mDoorName
        End Get
        Set(ByVal value As String)
            mDoorName = value
        End Set
    End Property
    ''' <summary>
    ''' Text, separate from the Integer DoorId, and nothing here ties the two together.
    ''' </summary>
    Private mDoorNumber As String
    Public Property DoorNumber() As String
        Get
            Return mDoorNumber
        End Get
        Set(ByVal value As String)
            mDoorNumber = value
        End Set
    End Property
    ''' <summary>
    ''' Values above 5 are accepted even though only Group1 to Group5 exist, and a TotalGroupCount
    ''' of 3 with all five slots at 0 is stored unchanged.
    ''' </summary>
    Private mTotalGroupCount As Integer
    Public Property TotalGroupCount() As Integer
        Get
            Return mTotalGroupCount
        End Get
        Set(ByVal value As Integer)
            mTotalGroupCount = value
        End Set
    End Property
End Class
End Namespace
