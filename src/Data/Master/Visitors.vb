' Holds one visitor's profile as a plain property bag of contact, classification and template
' fields plus two Boolean flags. Every property stores and returns its value unchanged, and no
' field is validated, trimmed or derived from another.
Imports System

Namespace Data.Master

    Public Class Visitors

#Region "Private Members"

        ''' <summary>
        ''' The id defaults to 0 on a new instance, so a visitor not yet given an id reads as 0.
        ''' </summary>
        Private mVisitorId As Int32
        Private mVisitorName As String
        Private mVisitorCompany As String
        Private mVisitorLocation As String
        Private mVisitorAddress As String
        ''' <summary>
        ''' Phone and mobile numbers are separate string fields with no format check; setting one
        ''' never fills the other.
        ''' </summary>
        Private mVisitorPhoneNo As String
        ''' <summary>
        ''' The email address is stored as given, with no syntax check or case folding.
        ''' </summary>
        Private mVisitorEmail As String
        ''' <summary>
        ''' Visitor type is free text, independent of IsRegularVisitor and IsVIPVisitor; nothing
        ''' keeps the type string consistent with those flags.
        ''' </summary>
        Private mVisitorType As String
        Private mVisitorRemarks As String
        Private mBadgeRemarks As String
        Private mVisitorMobileNo As String
        ''' <summary>
        ''' The two template strings are independent slots held as opaque text; neither is required,
        ''' and either may be Nothing.
        ''' </summary>
        Private mFpTemplate1 As String
        Private mFpTemplate2 As String

        ''' <summary>
        ''' Both flags start as False and are independent, so a visitor can be marked both regular
        ''' and VIP at once.
        ''' </summary>
        Private mIsRegularVisitor As Boolean
        Private mIsVIPVisitor As Boolean
        Private mVisitorDesignation As String

#End Region

#Region "Public Property"

        Public Property VisitorId() As Int32
            Get
                Return mVisitorId
            End Get
            Set(ByVal Value As Int32)
                mVisitorId = Value
            End Set
        End Property

        Public Property VisitorName() As String
            Get
                Return mVisitorName
            End Get
            Set(ByVal Value As String)
                mVisitorName = Value
            End Set
        End Property

        Public Property VisitorCompany() As String
            Get
                Return mVisitorCompany
            End Get
            Set(ByVal Value As String)
                mVisitorCompany = Value
            End Set
        End Property

        Public Property VisitorLocation() As String
            Get
                Return mVisitorLocation
            End Get
            Set(ByVal Value As String)
                mVisitorLocation = Value
            End Set
        End Property

        Public Property VisitorAddress() As String
            Get
                Return mVisitorAddress
            End Get
            Set(ByVal Value As String)
                mVisitorAddress = Value
            End Set
        End Property

        Public Property VisitorType() As String
            Get
                Return mVisitorType
            End Get
            Set(ByVal Value As String)
                mVisitorType = Value
            End Set
        End Property

        Public Property VisitorPhoneNo() As String
            Get
                Return mVisitorPhoneNo
            End Get
            Set(ByVal Value As String)
                mVisitorPhoneNo = Value
            End Set
        End Property

        Public Property VisitorEmail() As String
            Get
                Return mVisitorEmail
            End Get
            Set(ByVal Value As String)
                mVisitorEmail = Value
            End Set
        End Property

        Public Property VisitorRemarks() As String
            Get
                Return mVisitorRemarks
            End Get
            Set(ByVal Value As String)
                mVisitorRemarks = Value
            End Set
        End Property

        ''' <summary>
        ''' Plain Boolean pass-through; reading it never consults VisitorType.
        ''' </summary>
        Public Property IsRegularVisitor() As Boolean
            Get
                Return mIsRegularVisitor
            End Get
            Set(ByVal Value As Boolean)
                mIsRegularVisitor = Value
            End Set
        End Property

        Public Property IsVIPVisitor() As Boolean
            Get
                Return mIsVIPVisitor
            End Get
            Set(ByVal Value As Boolean)
                mIsVIPVisitor = Value
            End Set
        End Property

        ''' <summary>
        ''' Returns the string last stored in the second template slot, which may differ from
        ''' FpTemplate1; the two are never compared.
        ''' </summary>
        Public Property FpTemplate2() As String
            Get
                Return mFpTemplate2
            End Get
            Set(ByVal Value As String)
                mFpTemplate2 = Value
            End Set
        End Property

        Public Property VisitorMobileNo() As String
            Get
                Return mVisitorMobileNo
            End Get
            Set(ByVal value As String)
                mVisitorMobileNo = value
            End Set
        End Property

        Public Property FpTemplate1() As String
            Get
                Return mFpTemplate1
            End Get
            Set(ByVal Value As String)
                mFpTemplate1 = Value
            End Set
        End Property

        Public Property VisitorDesignation() As String

            Get
                ' Returns Nothing when no designation was assigned; no empty-string substitution
                ' is made here.
                Return mVisitorDesignation

            End Get
            Set(ByVal value As String)
                mVisitorDesignation = value

            End Set

        End Property

#End Region

    End Class
End Namespace
