' Describes one holiday for controllers: an id, a name, a type held both as an id and as text, a
' date, and whether it repeats each year, each behind a plain get/set property.
Namespace Data.Master

   Public Class ControllerHoliday
        Dim m_HolidayId As Integer
        Dim m_HolidayName As String
        Dim m_HolidayTypeId As Integer
        ''' <summary>
        ''' The HolidayType text and HolidayTypeId are stored independently, so nothing keeps the
        ''' name matching the id.
        ''' </summary>
        Dim m_HolidayType As String
        ''' <summary>
        ''' HolidayDate is a String rather than a Date, so its format is whatever the caller stores,
        ''' and any parsing or comparison is left to the caller. IsAnnualCycle defaults to False.
        ''' </summary>
        Dim m_HolidayDate As String
        Dim m_IsAnnualCycle As Boolean

        Public Property HolidayId() As Integer
            Get
                Return m_HolidayId
            End Get
            Set(ByVal value As Integer)
                m_HolidayId = value
            End Set
        End Property

       Public Property HolidayTypeId() As Integer
            Get
                Return m_HolidayTypeId
            End Get
            Set(ByVal value As Integer)
                m_HolidayTypeId = value
            End Set
        End Property

        Public Property HolidayName() As String
            Get
                Return m_HolidayName
            End Get
            Set(ByVal value As String)
                m_HolidayName = value
            End Set
        End Property

        Public Property HolidayType() As String
            Get
                Return m_HolidayType
            End Get
            Set(ByVal value As String)
                m_HolidayType = value
            End Set
        End Property

        Public Property HolidayDate() As String
            Get
                Return m_HolidayDate
            End Get
            Set(ByVal value As String)
                m_HolidayDate = value
            End Set
        End Property

        Public Property IsAnnualCycle() As Boolean
            Get
                Return m_IsAnnualCycle
            End Get
            Set(ByVal value As Boolean)
                m_IsAnnualCycle = value
            End Set
        End Property
    End Class
End Namespace
