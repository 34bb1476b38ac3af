' Holds one command for a controller: its id, the id of the controller it targets, the panel type,
' the command content both as a single string and as a separate list string, and an integer
' execution status, each behind a plain get/set property.
Namespace Data.Master

    Public Class ControllerCommand
        Dim mControllerCommandId As Integer
        Dim mControllerCommandContent As String
        ''' <summary>
        ''' Both content fields are single Strings. The list form is not split from or derived from
        ''' ControllerCommandContent here, so callers must set each one.
        ''' </summary>
        Dim mControllerCommandContentList As String
        Dim mPanelType As String
        Dim mControllerId As Integer
        ''' <summary>
        ''' ExecutionStatus reads 0 on a new object, and no values for it are defined in this class.
        ''' </summary>
        Dim mExecutionStatus As Integer

        Public Property ExecutionStatus() As Integer
            Get
                Return mExecutionStatus
            End Get
            Set(ByVal Value As Integer)
                mExecutionStatus = Value
            End Set
        End Property

        Public Property ControllerCommandId() As Integer
            Get
                Return mControllerCommandId
            End Get
            Set(ByVal Value As Integer)
                mControllerCommandId = Value
            End Set
        End Property

        Public Property ControllerCommandContent() As String
            Get
                Return mControllerCommandContent
            End Get
            Set(ByVal Value As String)
                mControllerCommandContent = Value
            End Set
        End Property

        Public Property ControllerCommandContentList() As String
            Get
                Return mControllerCommandContentList
            End Get
            Set(ByVal Value As String)
                mControllerCommandContentList = Value
            End Set
        End Property

        Public Property PanelType() As String
            Get
                Return mPanelType
            End Get
            Set(ByVal Value As String)
                mPanelType = Value
            End Set
        End Property

        Public Property ControllerId() As Integer
            Get
                Return mControllerId
            End Get
            Set(ByVal Value As Integer)
                mControllerId = Value
            End Set
        End Property


    End Class

End Namespace
