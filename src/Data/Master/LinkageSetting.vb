' Holds one linkage setting on a controller: a name, an event type, an input address, an output
' type and address, an output time, a reserved value and a record status. All address, type and
' time values are strings, and every property stores its value without parsing or validation.
Namespace Data.Master
    Public Class LinkageSetting
        Private mLinkageSettingId As Integer
        Private mControllerId As Integer
        Private mLinkageSettingName As String
        Private mEventType As String
        ''' <summary>
        ''' InAddr and OutAddr are strings, so an address such as "3" stays text, and any numeric
        ''' range check belongs to the callers.
        ''' </summary>
        Private mInAddr As String
        Private mOutType As String
        Private mOutAddr As String

        ''' <summary>
        ''' OutTime is also text, so units and limits are not enforced here. An empty or non-numeric
        ''' value is stored unchanged.
        ''' </summary>
        Private mOutTime As String
        Private mReserved As String
        ''' <summary>
        ''' RecordStatus defaults to 0 and accepts any Integer.
        ''' </summary>
        Private mRecordStatus As Integer

        Public Property LinkageSettingId() As Integer
            Get
                Return mLinkageSettingId
            End Get
            Set(ByVal value As Integer)
                mLinkageSettingId = value
            End Set
        End Property

        ''' <summary>
        ''' ControllerId is a plain integer with no reference to a controller object, and this class
        ''' does not check the id.
        ''' </summary>
        Public Property ControllerId() As Integer
            Get
                Return mControllerId
            End Get
            Set(ByVal value As Integer)
                mControllerId = value
            End Set
        End Property

        Public Property LinkageSettingName() As String
            Get
                Return mLinkageSettingName
            End Get
            Set(ByVal value As String)
                mLinkageSettingName = value
            End Set
        End Property
        ''' <summary>
        ''' EventType and OutType are free text, so the set of accepted values lives in the code
        ''' that reads them.
        ''' </summary>
        Public Property EventType() As String
            Get
                Return mEventType
            End Get
            Set(ByVal value As String)
                mEventType = value
            End Set
        End Property
        Public Property InAddr() As String
            Get
                Return mInAddr
            End Get
            Set(ByVal value As String)
                mInAddr = value
            End Set
        End Property
        Public Property OutType() As String
            Get
                Return mOutType
            End Get
            Set(ByVal value As String)
                mOutType = value
            End Set
        End Property
        Public Property OutAddr() As String
            Get
                Return mOutAddr
            End Get
            Set(ByVal value As String)
                mOutAddr = value
            End Set
        End Property

        Public Property OutTime() As String
            Get
                Return mOutTime
            End Get
            Set(ByVal value As String)
                mOutTime = value
            End Set
        End Property
        Public Property Reserved() As String
            Get
                Return mReserved
            End Get
            Set(ByVal value As String)
                mReserved = value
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
