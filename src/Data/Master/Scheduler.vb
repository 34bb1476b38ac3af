' Carries a shift name and a shift date as two text properties, with no logic tying them together.
Namespace Data.Master
Public Class Scheduler

#Region "Attributes"
    Private mShiftCalendarShiftName As String
    Private mShiftCalendarShiftDate As String
#End Region

#Region "Property"

    Public Property ShiftCalendarShiftName() As String
        Get
            Return mShiftCalendarShiftName
        End Get
        Set(ByVal value As String)
            mShiftCalendarShiftName = value
        End Set
    End Property

    Public Property ShiftCalendarShiftDate() As String
        Get
            Return mShiftCalendarShiftDate
        End Get
        Set(ByVal value As String)
            mShiftCalendarShiftDate = value
        End Set
    End Property


#End Region


    ''' <summary>
    ''' Does nothing beyond default construction, so both properties are Nothing until assigned.
    ''' </summary>
    Public Sub New()

    End Sub


End Class
End Namespace
