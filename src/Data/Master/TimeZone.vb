' Describes a named timing profile: an id, a name and a description, one timing string for each of
' the seven weekdays and one for each of three holiday types. Every property stores and returns
' its value unchanged, with no format check and no link between the day values.
Imports System

Namespace Data.Master

    ''' <summary>
    ''' Code inside the Data.Master namespace that writes an unqualified TimeZone gets this class,
    ''' not System.TimeZone, because names in the containing namespace are found before those
    ''' brought in by Imports System; qualify the framework type wherever it is meant.
    ''' </summary>
    Public Class TimeZone

#Region "Private Members"
        ''' <summary>
        ''' Starts at 0 until assigned, so a new profile reads back id 0.
        ''' </summary>
        Private m_TimeZoneId As Int32
        Private m_TimeZoneName As String
        Private m_Description As String
        ''' <summary>
        ''' Each day's timing is an uninterpreted string that stays Nothing until set, so readers
        ''' must handle Nothing as well as whatever format callers wrote.
        ''' </summary>
        Private m_SundayTiming As String
        Private m_MondayTiming As String
        Private m_TuesdayTiming As String
        Private m_WeddayTiming As String
        Private m_ThursdayTiming As String
        Private m_FridayTiming As String
        Private m_SatdayTiming As String
        ''' <summary>
        ''' The three holiday timings are independent numbered slots; nothing here maps a holiday to
        ''' a slot.
        ''' </summary>
        Private m_HoliDayType1Timing As String
        Private m_HoliDayType2Timing As String
        Private m_HoliDayType3Timing As String



#End Region

#Region "Public Property"


        ''' <summary>
        ''' Plain read/write id; no uniqueness is enforced here.
        ''' </summary>
        Public Property TimeZoneId() As Int32
            Get
                Return m_TimeZoneId
            End Get
            Set(ByVal value As Int32)
                m_TimeZoneId = value
            End Set
        End Property

        Public Property TimeZoneName() As String
            Get
                Return m_TimeZoneName
            End Get
            Set(ByVal value As String)
                m_TimeZoneName = value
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

        ''' <summary>
        ''' Each day property maps one-to-one to its own field, so setting one day never changes
        ''' another.
        ''' </summary>
        Public Property SundayTiming() As String
            Get
                Return m_SundayTiming
            End Get
            Set(ByVal value As String)
                m_SundayTiming = value
            End Set
        End Property

        Public Property MondayTiming() As String
            Get
                Return m_MondayTiming
            End Get
            Set(ByVal value As String)
                m_MondayTiming = value
            End Set
        End Property

        Public Property TuesdayTiming() As String
            Get
                Return m_TuesdayTiming
            End Get
            Set(ByVal value As String)
                m_TuesdayTiming = value
            End Set
        End Property

        Public Property WeddayTiming() As String
            Get
                Return m_WeddayTiming
            End Get
            Set(ByVal value As String)
                m_WeddayTiming = value
            End Set
        End Property

        Public Property ThursdayTiming() As String
            Get
                Return m_ThursdayTiming
            End Get
            Set(ByVal value As String)
                m_ThursdayTiming = value
            End Set
        End Property

        Public Property FridayTiming() As String
            Get
                Return m_FridayTiming
            End Get
            Set(ByVal value As String)
                m_FridayTiming = value
            End Set
        End Property

        Public Property SatdayTiming() As String
            Get
                Return m_SatdayTiming
            End Get
            Set(ByVal value As String)
                m_SatdayTiming = value
            End Set
        End Property

        Public Property HoliDayType1Timing() As String
            Get
                Return m_HoliDayType1Timing
            End Get
            Set(ByVal value As String)
                m_HoliDayType1Timing = value
            End Set
        End Property

        Public Property HoliDayType2Timing() As String
            Get
                Return m_HoliDayType2Timing
            End Get
            Set(ByVal value As String)
                m_HoliDayType2Timing = value
            End Set
        End Property

        Public Property HoliDayType3Timing() As String
            Get
                Return m_HoliDayType3Timing
            End Get
            Set(ByVal value As String)
                m_HoliDayType3Timing = value
            End Set
        End Property


#End Region

    End Class
End Namespace
