' Holds one visitor log record combining visitor identity and contact details, the visit's own
' data such as purpose, gate, times, vehicle, badge and status, and employee fields. Most
' properties pass values straight through, but EmployeeWorkPlace and EmployeeExtensionNo
' substitute an empty string when their field is Nothing, so those two never return Nothing while
' the other String properties can.
Imports System

Namespace Data.Master

    Public Class VisitorLogs

#Region "Private Members"

        ''' <summary>
        ''' The log id starts at 0; VisitorId and EmployeeId are separate Int32 fields that also
        ''' default to 0, so an assigned 0 reads the same as an unassigned value.
        ''' </summary>
        Private mVisitorLogId As Int32

        Private mVisitorId As Int32
        Private mEmployeeId As Int32
        Private mPurpose As String
        Private mLocation As String
        Private mVisitorCompany As String
        Private mVisitorAddress As String
        Private mVisitorMobileNo As String

        ''' <summary>
        ''' The visitor's name and company are held as strings on the log, separate from any
        ''' Visitors object.
        ''' </summary>
        Private mVisitorName As String

        Private mEmployeeCompany As String
        Private mEmployeeDepartment As String
        ''' <summary>
        ''' Gate number is text, so it is returned exactly as entered.
        ''' </summary>
        Private mGateNo As String
        ''' <summary>
        ''' Starts as False, so a new record reads as not alone until the flag is set.
        ''' </summary>
        Private mIsAlone As Boolean
        Private mVehicleType As String
        ''' <summary>
        ''' Vehicle type and registration are plain strings stored on the log itself; nothing links
        ''' them to a Vehicle object.
        ''' </summary>
        Private mVechileRegNo As String

        ''' <summary>
        ''' In and out times default to Date.MinValue, so a visit with no exit recorded still yields
        ''' a Date; compare with Date.MinValue to tell whether an out time was set.
        ''' </summary>
        Private mVisitorIntime As Date
        Private mVisitorOutTime As Date
        Private mVisitorLogRemarks As String
        ''' <summary>
        ''' Badge validity is text, not a Date, and is never checked against the in or out times.
        ''' </summary>
        Private mBadgeValidity As String
        ''' <summary>
        ''' Material carried is one free-text string rather than a list of items.
        ''' </summary>
        Private mMaterialCarried As String
        ''' <summary>
        ''' Visitor status is free text; no set of allowed values or order of changes is enforced.
        ''' </summary>
        Private mVisitorStatus As String
        Private mIdCard As String
        ''' <summary>
        ''' The people count is a string, so both "3" and "three" are accepted and no arithmetic is
        ''' done on it here.
        ''' </summary>
        Private mNoofPeople As String
        Private mEmployeeName As String
        Private mEmployeeDesignation As String
        Private mEmployeeWorkPlace As String
        Private mEmployeeExtensionNo As String
        ''' <summary>
        ''' The access card id is numeric and defaults to 0, unlike IdCard, which is free text.
        ''' </summary>
        Private mAccessCardId As Int32

#End Region

#Region "Public Property"

        Public Property VisitorLogId() As Int32
            Get
                Return mVisitorLogId
            End Get
            Set(ByVal Value As Int32)
                mVisitorLogId = Value
            End Set
        End Property

        Public Property AccessCardId() As Int32
            Get
                Return mAccessCardId
            End Get
            Set(ByVal Value As Int32)
                mAccessCardId = Value
            End Set
        End Property

        Public Property VisitorId() As Int32
            Get
                Return mVisitorId
            End Get
            Set(ByVal Value As Int32)
                mVisitorId = Value
            End Set
        End Property

        Public Property EmployeeId() As Int32
            Get
                Return mEmployeeId
            End Get
            Set(ByVal value As Int32)
                mEmployeeId = value
            End Set
        End Property

        Public Property VisitorName() As String
            Get
                Return mVisitorName
            End Get
            Set(ByVal value As String)
                mVisitorName = value
            End Set
        End Property

        Public Property EmployeeWorkPlace() As String
            Get
                ' Returns an empty string in place of Nothing, so callers can concatenate or test
                ' Length without a null check; a stored empty string comes back as is, and the
                ' setter still accepts Nothing.
                If mEmployeeWorkPlace Is Nothing Then
                    Return ""
                End If
                Return mEmployeeWorkPlace
            End Get
            Set(ByVal value As String)
                mEmployeeWorkPlace = value
            End Set
        End Property

        Public Property EmployeeExtensionNo() As String
            Get
                ' Applies the same Nothing-to-empty substitution as EmployeeWorkPlace: an unset
                ' extension reads as "" while the field itself stays Nothing.
                If mEmployeeExtensionNo Is Nothing Then
                    Return ""
                End If
                Return mEmployeeExtensionNo
            End Get
            Set(ByVal value As String)
                mEmployeeExtensionNo = value
            End Set
        End Property

        Public Property Location() As String
            Get
                ' Unlike the two employee properties above, this getter returns Nothing when
                ' Location was never set.
                Return mLocation
            End Get
            Set(ByVal Value As String)
                mLocation = Value
            End Set
        End Property

        Public Property VisitorCompany() As String
            Get
                Return mVisitorCompany
            End Get
            Set(ByVal value As String)
                mVisitorCompany = value
            End Set
        End Property

        Public Property EmployeeCompany() As String
            Get
                Return mEmployeeCompany
            End Get
            Set(ByVal value As String)
                mEmployeeCompany = value
            End Set
        End Property

        Public Property EmployeeDesignation() As String
            Get
                Return mEmployeeDesignation
            End Get
            Set(ByVal value As String)
                mEmployeeDesignation = value
            End Set
        End Property

        Public Property EmployeeDepartment() As String
            Get
                Return mEmployeeDepartment
            End Get
            Set(ByVal value As String)
                mEmployeeDepartment = value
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

        Public Property VisitorIntime() As Date
            Get
                Return mVisitorIntime
            End Get
            Set(ByVal Value As Date)
                mVisitorIntime = Value
            End Set
        End Property

        Public Property VisitorOutTime() As Date
            Get
                Return mVisitorOutTime
            End Get
            Set(ByVal Value As Date)
                mVisitorOutTime = Value
            End Set
        End Property

        Public Property GateNo() As String
            Get
                Return mGateNo
            End Get
            Set(ByVal Value As String)
                mGateNo = Value
            End Set
        End Property

        Public Property IsAlone() As Boolean
            Get
                Return mIsAlone
            End Get
            Set(ByVal Value As Boolean)
                mIsAlone = Value
            End Set
        End Property

        Public Property MaterialCarried() As String
            Get
                Return mMaterialCarried
            End Get
            Set(ByVal Value As String)
                mMaterialCarried = Value
            End Set
        End Property

        Public Property BadgeValidity() As String
            Get
                Return mBadgeValidity
            End Get
            Set(ByVal Value As String)
                mBadgeValidity = Value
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

        Public Property VechileRegNo() As String
            Get
                Return mVechileRegNo
            End Get
            Set(ByVal Value As String)
                mVechileRegNo = Value
            End Set
        End Property

        Public Property VisitorLogRemarks() As String
            Get
                Return mVisitorLogRemarks
            End Get
            Set(ByVal value As String)
                mVisitorLogRemarks = value
            End Set
        End Property

        Public Property VisitorStatus() As String
            Get
                Return mVisitorStatus
            End Get
            Set(ByVal value As String)
                mVisitorStatus = value
            End Set
        End Property

        Public Property IdCard() As String
            Get
                Return mIdCard
            End Get
            Set(ByVal Value As String)
                mIdCard = Value
            End Set
        End Property

        Public Property NoofPeople() As String
            Get
                Return mNoofPeople
            End Get
            Set(ByVal Value As String)
                mNoofPeople = Value
            End Set
        End Property


        ''' <summary>
        ''' Returns Nothing when unset, unlike EmployeeWorkPlace.
        ''' </summary>
        Public Property EmployeeName() As String
            Get
                Return mEmployeeName
            End Get
            Set(ByVal Value As String)
                mEmployeeName = Value
            End Set
        End Property

        Public Property VisitorAddress() As String
            Get
                Return mVisitorAddress
            End Get
            Set(ByVal value As String)
                mVisitorAddress = value
            End Set
        End Property

        ''' <summary>
        ''' Mobile number is text, preserving leading zeros and symbols; no format check is made.
        ''' </summary>
        Public Property VisitorMobileNo() As String
            Get
                Return mVisitorMobileNo
            End Get
            Set(ByVal value As String)
                mVisitorMobileNo = value
            End Set
        End Property

#End Region

    End Class
End Namespace
