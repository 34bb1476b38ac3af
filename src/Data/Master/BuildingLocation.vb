' Describes one building location as plain get/set properties: its id, name, description, type and
' record status, plus the id and name of a parent location, so locations can be arranged under one
' another. Nothing checks that the parent id exists or differs from the location's own id, and an
' unset parent id reads as 0.
Namespace Data.Master

    Public Class BuildingLocation
        'Location Data
        Dim mBuildingLocationId As Integer
        Dim mBuildingLocationName As String
        Dim mParentBuildingLocationId As Integer
        ''' <summary>
        ''' The parent's name is stored separately from the parent id. It stays as assigned and does
        ''' not follow any later change to the parent location's own name.
        ''' </summary>
        Dim mParentBuildingLocationName As String
        Dim mDescription As String
        Dim mBuildingLocationType As String
        ''' <summary>
        ''' RecordStatus is an Integer with no set of allowed values defined here, and a new object
        ''' reads 0.
        ''' </summary>
        Dim mRecordStatus As Integer

        Public Property BuildingLocationId() As Integer
            Get
                Return mBuildingLocationId
            End Get
            Set(ByVal Value As Integer)
                mBuildingLocationId = Value
            End Set
        End Property

        Public Property ParentBuildingLocationId() As Integer
            Get
                Return mParentBuildingLocationId
            End Get
            Set(ByVal Value As Integer)
                mParentBuildingLocationId = Value
            End Set
        End Property

        Public Property ParentBuildingLocationName() As String
            Get
                Return mParentBuildingLocationName
            End Get
            Set(ByVal Value As String)
                mParentBuildingLocationName = Value
            End Set
        End Property

        Public Property BuildingLocationName() As String
            Get
                Return mBuildingLocationName
            End Get
            Set(ByVal Value As String)
                mBuildingLocationName = Value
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

        Public Property BuildingLocationType() As String
            Get
                Return mBuildingLocationType
            End Get
            Set(ByVal Value As String)
                mBuildingLocationType = Value
            End Set
        End Property

        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal Value As Integer)
                mRecordStatus = Value
            End Set
        End Property

    End Class

End Namespace
