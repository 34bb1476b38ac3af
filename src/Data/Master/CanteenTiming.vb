' Describes one canteen timing slot: id, name, code, begin and end times, and a default item, each
' held in a private field behind a plain get/set property with no validation.
Namespace Data.Master
    Public Class CanteenTiming

        Dim mCanteenTimingId As Integer
        Dim mCanteenTimingName As String
        Dim mCanteenTimingCode As String
        ''' <summary>
        ''' BeginTime and EndTime are Strings, not DateTime values. Their format is whatever the
        ''' caller stores, any parsing or comparison is left to the caller, and nothing checks that
        ''' the end comes after the begin.
        ''' </summary>
        Dim mBeginTime As String
        Dim mEndTime As String
        ''' <summary>
        ''' DefaultItem is plain text rather than a CanteenItem object or id, so it is not tied to
        ''' any item record here.
        ''' </summary>
        Dim mDefaultItem As String



        Public Property CanteenTimingId() As Integer
            Get
                Return mCanteenTimingId
            End Get
            Set(ByVal Value As Integer)
                mCanteenTimingId = Value
            End Set
        End Property

        Public Property CanteenTimingName() As String
            Get
                Return mCanteenTimingName
            End Get
            Set(ByVal Value As String)
                mCanteenTimingName = Value
            End Set
        End Property

        Public Property CanteenTimingCode() As String
            Get
                Return mCanteenTimingCode
            End Get
            Set(ByVal Value As String)
                mCanteenTimingCode = Value
            End Set
        End Property

        Public Property BeginTime() As String
            Get
                Return mBeginTime
            End Get
            Set(ByVal Value As String)
                mBeginTime = Value
            End Set
        End Property

        Public Property EndTime() As String
            Get
                Return mEndTime
            End Get
            Set(ByVal Value As String)
                mEndTime = Value
            End Set
        End Property

        Public Property DefaultItem() As String
            Get
                Return mDefaultItem
            End Get
            Set(ByVal Value As String)
                mDefaultItem = Value
            End Set
        End Property

    End Class
End Namespace
