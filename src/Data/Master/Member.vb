' Holds one member's master record in the same shape as Employee, with identity under MemberId,
' MemberName and MemberCode, and turns verification-mode names into the codes kept in
' VerificationType. Public fields hold attendance and HR attributes with no logic. Private-backed
' properties wrap identity, location, device and validity data, and the Location, Photo, GroupId,
' MemberDevicePassword and MemberRFIDNumber getters replace a DBNull with a default. Unlike
' Employee, it has no public id field or AttendanceLocationId, and Location is a property.
' GetVeriFicationType touches no field, so callers store its result themselves.
Namespace Data.Master
    Public Class Member

        ''' <summary>
        ''' Backing fields without initialisers start as Nothing. The DBNull guards in the getters
        ''' don't change that, since IsDBNull(Nothing) is False.
        ''' </summary>
        Private mMemberId As String
        Private mNumericCode As String
        Private mStringCode As String
        Private mMemberName As String
        Private mMemberCode As String
        Private mLocation As String
        Private mMemberRFIDNumber As String
        Private mMemberDevicePassword As String
        Private mRole As String
        Private mVerificationType As String

        ''' <summary>
        ''' Defaults give a validity window of 2000-01-01 to 3000-01-01 as yyyy-MM-dd text, and
        ''' GroupId "0". Nothing in the class parses or checks these strings.
        ''' </summary>
        Private mExpiryFrom As String = "2000-01-01"
        Private mExpiryTo As String = "3000-01-01"
        Private mPhoto As String = ""
        Private mGroupId As String = "0"

        ''' <summary>
        ''' AttendanceLocation here starts as Nothing, not empty as in Employee; only WorkStatus,
        ''' OverTimeApplicable and Password below start empty.
        ''' </summary>
        Public AttendanceLocation As String
        Public Department As String
        Public Designation As String
        Public DefaultShiftCode As String
        Public ReportingTo As String
        Public WeeklyOff1 As String
        Public WeeklyOff2 As String
        Public WeeklyOffDays As String
        Public AllPunchConsideration As String
        Public WorkStatus As String = ""
        Public OverTimeApplicable As String = ""
        Public Password As String = ""


        ''' <summary>
        ''' Named Employee even in this class. As an ordinary Sub rather than Sub New, it runs only
        ''' when called, restoring the expiry window to the defaults the initialisers set.
        ''' </summary>
        Public Sub Employee()

            mExpiryFrom = "2000-01-01"

            mExpiryTo = "3000-01-01"

        End Sub
        ''' <summary>
        ''' The getter writes an empty string into the field when it holds DBNull, so later reads
        ''' return that empty string directly.
        ''' </summary>
        Public Property Location() As String
            Get

                If (IsDBNull(mLocation)) Then
                    mLocation = ""
                End If
                Return mLocation
            End Get
            Set(value As String)
                mLocation = value
            End Set
        End Property
        ''' <summary>
        ''' Same DBNull-to-empty guard as Location, starting from an empty default instead of
        ''' Nothing.
        ''' </summary>
        Public Property Photo() As String
            Get

                If (IsDBNull(mPhoto)) Then
                    mPhoto = ""
                End If
                Return mPhoto
            End Get
            Set(value As String)
                mPhoto = value
            End Set
        End Property

        Public Property ExpiryFrom() As String
            Get

                If (IsDBNull(mLocation)) Then
                    mExpiryFrom = "2000-01-01"
                End If
                Return mExpiryFrom
            End Get
            Set(value As String)
                mExpiryFrom = value
            End Set
        End Property
        Public Property ExpiryTo() As String
            Get

                If (IsDBNull(mLocation)) Then
                    mExpiryTo = "3000-01-01"
                End If
                Return mExpiryTo
            End Get
            Set(value As String)
                mExpiryTo = value
            End Set
        End Property
        ''' <summary>
        ''' The getter's DBNull fallback is "1", not the "0" the field starts with.
        ''' </summary>
        Public Property GroupId() As String
            Get

                If (IsDBNull(mGroupId)) Then
                    mGroupId = "1"
                End If
                Return mGroupId
            End Get
            Set(value As String)
                mGroupId = value
            End Set
        End Property


        ''' <summary>
        ''' Same DBNull-to-empty guard as Location; the setter stores whatever it is given, Nothing
        ''' included.
        ''' </summary>
        Public Property MemberDevicePassword() As String
            Get

                If (IsDBNull(mMemberDevicePassword)) Then
                    mMemberDevicePassword = ""
                End If
                Return mMemberDevicePassword
            End Get
            Set(value As String)
                mMemberDevicePassword = value
            End Set
        End Property

        Public Property StringCode() As String
            Get
                Return mStringCode
            End Get
            Set(value As String)
                mStringCode = value
            End Set
        End Property

        Public Property NumericCode() As String
            Get
                Return mNumericCode
            End Get
            Set(value As String)
                mNumericCode = value
            End Set
        End Property

        ''' <summary>
        ''' MemberId has no default, unlike Employee's EmployeeId of "0", so a new Member reports
        ''' Nothing here.
        ''' </summary>
        Public Property MemberId() As String
            Get
                Return mMemberId
            End Get
            Set(value As String)
                mMemberId = value
            End Set
        End Property

        Public Property MemberName() As String
            Get
                Return mMemberName
            End Get
            Set(value As String)
                mMemberName = value
            End Set
        End Property

        Public Property MemberCode() As String
            Get
                Return mMemberCode
            End Get
            Set(value As String)
                mMemberCode = value
            End Set
        End Property


        Public Property Role() As String
            Get
                Return mRole
            End Get
            Set(value As String)
                mRole = value
            End Set
        End Property

        Public Property VerificationType() As String
            Get
                Return mVerificationType
            End Get
            Set(value As String)
                mVerificationType = value
            End Set
        End Property

        Public Property MemberRFIDNumber() As String
            Get

                If (IsDBNull(mMemberRFIDNumber)) Then
                    mMemberRFIDNumber = ""
                End If
                Return mMemberRFIDNumber
            End Get
            Set(value As String)
                mMemberRFIDNumber = value
            End Set
        End Property
        ''' <summary>
        ''' Uses the same name-to-code table as Employee.GetVeriFicationType, matched against the
        ''' whole string. "Face and Finger and Card" gives "19" and "Palm" gives "25". Codes 21 to
        ''' 24 are unused, "Other" is "200" and "Apply Group Mode" is "-1". The two tables are
        ''' separate copies, so editing one leaves the other unchanged.
        ''' </summary>
        Public Function GetVeriFicationType(ByVal VerificationName As String) As String
            Select Case VerificationName
                Case "Finger or Face or Card or Password"
                    GetVeriFicationType = "0"
                Case "Finger"
                    GetVeriFicationType = "1"
                Case "User ID"
                    GetVeriFicationType = "2"
                Case "Password"
                    GetVeriFicationType = "3"
                Case "Card"
                    GetVeriFicationType = "4"
                Case "Finger or Password"
                    GetVeriFicationType = "5"
                Case "Finger or Card"
                    GetVeriFicationType = "6"
                Case "Card or Password"
                    GetVeriFicationType = "7"
                Case "User ID and Finger"
                    GetVeriFicationType = "8"
                Case "Finger and Password"
                    GetVeriFicationType = "9"
                Case "Card and Finger"
                    GetVeriFicationType = "10"
                Case "Card and Password"
                    GetVeriFicationType = "11"
                Case "Finger and Card and Password"
                    GetVeriFicationType = "12"
                Case "User ID and Finger and Password"
                    GetVeriFicationType = "13"
                Case "User ID and Finger or Card and Finger"
                    GetVeriFicationType = "14"
                Case "Face"
                    GetVeriFicationType = "15"
                Case "Face and Finger"
                    GetVeriFicationType = "16"
                Case "Face and Password"
                    GetVeriFicationType = "17"
                Case "Face and Card"
                    GetVeriFicationType = "18"
                Case "Face and Finger and Card"
                    GetVeriFicationType = "19"
                Case "Face and Finger and Password"
                    GetVeriFicationType = "20"
                Case "Palm"
                    GetVeriFicationType = "25"
                Case "Palm and Card"
                    GetVeriFicationType = "26"
                Case "Palm and Face"
                    GetVeriFicationType = "27"
                Case "Palm and Finger"
                    GetVeriFicationType = "28"
                Case "Palm and Finger and Face"
                    GetVeriFicationType = "29"
                Case "Other"
                    GetVeriFicationType = "200"
                Case "Apply Group Mode"
                    GetVeriFicationType = "-1"
                ' Any unmatched name, Nothing included, returns "0", which is also the code for
                ' "Finger or Face or Card or Password".
                Case Else
                    GetVeriFicationType = "0"
            End Select
        End Function

    End Class

End Namespace
