' Holds one vehicle log record: the vehicle's own details alongside log data such as purpose, in
' and out times, gate, status, badge and employee fields. The vehicle details are duplicated as
' separate fields rather than held as a Vehicle object, and nothing here converts between the two
' classes. Every property passes its value straight to its own field without checks.
Imports System

Namespace Data.Master

    Public Class VehicleLogs

#Region "Private Members"

        ''' <summary>
        ''' The log id starts at 0 on a new instance and is a separate field from VehicleId.
        ''' </summary>
        Private mVehicleLogId As Int32
        Private mPurpose As String
        Private mToMeetName As String
        Private mToMeetDepartment As String
        Private mToMeetCompany As String
        ''' <summary>
        ''' In and out times hold Date.MinValue until assigned, so a log with no recorded exit still
        ''' returns a Date from VehicleOutTime rather than Nothing; compare with Date.MinValue to
        ''' detect an unset time.
        ''' </summary>
        Private mVehicleIntime As Date
        Private mVehicleOutTime As Date
        Private mVehicleRemarks As String
        Private mEmployeeCode As String
        ''' <summary>
        ''' The template is carried as an opaque string; no encoding or size is checked here.
        ''' </summary>
        Private mFPTemplate As String

        Private mVehicleId As Int32
        Private mVehicleNumber As String
        Private mVehicleBrand As String
        Private mVehicleModel As String
        Private mVisitorPhoneNo As String
        Private mVehicleEdition As String
        Private mVehicleOwnerName As String
        Private mVehicleOwnerPhoneNumber As String
        Private mVehicleType As String
        Private mGateNumber As String
        ''' <summary>
        ''' EmployeeId is numeric and EmployeeCode is text; they are set independently, so nothing
        ''' keeps them pointing at the same person.
        ''' </summary>
        Private mEmployeeId As Int32
        ''' <summary>
        ''' Material carried inside is a single free-text string, not a list.
        ''' </summary>
        Private mMaterialCarriedInside As String
        ''' <summary>
        ''' Department and company are held only as the strings callers supply; no id for either is
        ''' stored.
        ''' </summary>
        Private mDepartmentSName As String
        Private mCompanySName As String
        ''' <summary>
        ''' Status is free text; any value is accepted and no order of state changes is enforced.
        ''' </summary>
        Private mStatus As String
        ''' <summary>
        ''' Badge validity is a string, not a Date, so it is returned exactly as written and never
        ''' compared with the in or out time.
        ''' </summary>
        Private mBadgeValidity As String
        Private mBadgeRemarks As String
        Private mEmployeeName As String

#End Region

#Region "Public Property"

        Public Property Status() As String
            Get
                Return mStatus
            End Get
            Set(ByVal value As String)
                mStatus = value
            End Set
        End Property

        Public Property EmployeeName() As String
            Get
                Return mEmployeeName
            End Get
            Set(ByVal value As String)
                mEmployeeName = value
            End Set
        End Property

        Public Property DepartmentSName() As String
            Get
                Return mDepartmentSName
            End Get
            Set(ByVal value As String)
                mDepartmentSName = value
            End Set
        End Property

        Public Property CompanySName() As String
            Get
                Return mCompanySName
            End Get
            Set(ByVal value As String)
                mCompanySName = value
            End Set
        End Property

        Public Property MaterialCarriedInside() As String
            Get
                Return mMaterialCarriedInside
            End Get
            Set(ByVal value As String)
                mMaterialCarriedInside = value
            End Set
        End Property

        Public Property GateNumber() As String
            Get
                Return mGateNumber
            End Get
            Set(ByVal Value As String)
                ' Gate number is text, so values with leading zeros are preserved as entered.
                mGateNumber = Value
            End Set
        End Property

        Public Property EmployeeId() As Int32
            Get
                Return mEmployeeId
            End Get
            Set(ByVal Value As Int32)
                mEmployeeId = Value
            End Set
        End Property

        ''' <summary>
        ''' The vehicle fields are stored separately and never looked up from each other, so setting
        ''' VehicleId does not fill VehicleNumber or any other vehicle field.
        ''' </summary>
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

        Public Property VehicleLogId() As Int32
            Get
                Return mVehicleLogId
            End Get
            Set(ByVal Value As Int32)
                mVehicleLogId = Value
            End Set
        End Property

        Public Property Purpose() As String
            Get
                Return mPurpose
            End Get
            Set(ByVal Value As String)
                mPurpose = Value
            End Set
        End Property

        ''' <summary>
        ''' Date is a value type, so the getter returns a copy and changing that copy does not alter
        ''' the stored time; assign the property to change it.
        ''' </summary>
        Public Property VehicleIntime() As Date
            Get
                Return mVehicleIntime
            End Get
            Set(ByVal Value As Date)
                mVehicleIntime = Value
            End Set
        End Property

        Public Property VehicleOutTime() As Date
            Get
                Return mVehicleOutTime
            End Get
            Set(ByVal Value As Date)
                mVehicleOutTime = Value
            End Set
        End Property

        Public Property VehicleRemarks() As String
            Get
                Return mVehicleRemarks
            End Get
            Set(ByVal Value As String)
                mVehicleRemarks = Value
            End Set
        End Property

        Public Property BadgeRemarks() As String
            Get
                Return mBadgeRemarks
            End Get
            Set(ByVal value As String)
                mBadgeRemarks = value
            End Set
        End Property

        Public Property BadgeValidity() As String
            Get
                Return mBadgeValidity
            End Get
            Set(ByVal value As String)
                mBadgeValidity = value
            End Set
        End Property

        Public Property EmployeeCode() As String
            Get
                Return mEmployeeCode
            End Get
            Set(ByVal Value As String)
                mEmployeeCode = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the same string that was set; strings are immutable, so callers cannot change
        ''' the stored template through the returned value.
        ''' </summary>
        Public Property FPTemplate() As String
            Get
                Return mFPTemplate
            End Get
            Set(ByVal Value As String)
                mFPTemplate = Value
            End Set
        End Property

#End Region

    End Class
End Namespace
