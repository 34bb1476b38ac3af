' Carries a begin date, end date, one shift id and a list of shift ids, keeping the dates and id
' as Date and Integer but exposing them through String properties, so every get and set converts
' implicitly between text and the stored type.
Imports System


Namespace Data.Master

    Public Class ShiftRotationMasterShift

#Region "Private Members"

        Private mBeginDate As Date
        Private mEndDate As Date
        Private mShiftId As Integer
        Private mArrShiftid As ArrayList
#End Region

#Region "Public Property"

        Public Property ArrShiftid() As ArrayList
            Get
                Return mArrShiftid
            End Get
            Set(ByVal value As ArrayList)
                mArrShiftid = value
            End Set
        End Property

        Public Property BeginDate() As String
            Get
                Return mBeginDate
            End Get
            Set(ByVal value As String)
                mBeginDate = value
            End Set
        End Property

        Public Property EndDate() As String
            Get
                Return mEndDate
            End Get
            Set(ByVal value As String)
                mEndDate = value
            End Set
        End Property

        Public Property ShiftId() As String
            Get
                Return mShiftId
            End Get
            Set(ByVal value As String)
                ' Text such as "7" is stored as 7, while non-numeric text raises
                ' InvalidCastException; an id that was never set reads back as "0".
                mShiftId = value
            End Set
        End Property
#End Region

    End Class
End Namespace
