' Holds one vehicle's identifying details: a numeric id plus string number, brand, model, edition,
' type and owner name and phone. Each property passes its value straight through to its own field,
' with no validation, trimming or formatting.
Imports System

Namespace Data.Master

    Public Class Vehicle

#Region "Private Members"

        ''' <summary>
        ''' The id defaults to 0 on a new instance, so this class alone cannot tell an unassigned id
        ''' from 0.
        ''' </summary>
        Private mVehicleId As Int32
        ''' <summary>
        ''' The number is stored exactly as given with no normalization, so "AB 12" and "ab12"
        ''' remain distinct values.
        ''' </summary>
        Private mVehicleNumber As String
        Private mVehicleBrand As String
        Private mVehicleModel As String
        Private mVisitorPhoneNo As String
        Private mVehicleEdition As String
        Private mVehicleOwnerName As String
        ''' <summary>
        ''' Phone numbers are kept as text, so leading zeros and symbols such as + survive, and no
        ''' digit check is made.
        ''' </summary>
        Private mVehicleOwnerPhoneNumber As String
        ''' <summary>
        ''' Type is free text rather than an enum; any string, or Nothing when unset, is accepted.
        ''' </summary>
        Private mVehicleType As String

#End Region

#Region "Public Property"

        Public Property VehicleId() As Int32
            Get
                Return mVehicleId
            End Get
            Set(ByVal Value As Int32)
                mVehicleId = Value
            End Set
        End Property

        Public Property VehicleNumber() As String
            Get
                Return mVehicleNumber
            End Get
            Set(ByVal Value As String)
                mVehicleNumber = Value
            End Set
        End Property

        Public Property VehicleBrand() As String
            Get
                Return mVehicleBrand
            End Get
            Set(ByVal Value As String)
                mVehicleBrand = Value
            End Set
        End Property

        Public Property VehicleModel() As String
            Get
                Return mVehicleModel
            End Get
            Set(ByVal Value As String)
                mVehicleModel = Value
            End Set
        End Property

        Public Property VehicleEdition() As String
            Get
                Return mVehicleEdition
            End Get
            Set(ByVal Value As String)
                mVehicleEdition = Value
            End Set
        End Property

        Public Property VehicleOwnerName() As String
            Get
                Return mVehicleOwnerName
            End Get
            Set(ByVal Value As String)
                mVehicleOwnerName = Value
            End Set
        End Property

        Public Property VehicleOwnerPhoneNumber() As String
            Get
                Return mVehicleOwnerPhoneNumber
            End Get
            Set(ByVal Value As String)
                mVehicleOwnerPhoneNumber = Value
            End Set
        End Property

        Public Property VehicleType() As String
            Get
                Return mVehicleType
            End Get
            Set(ByVal Value As String)
                mVehicleType = Value
            End Set
        End Property

#End Region

    End Class
End Namespace
