' Holds one employee's master record, mostly as plain strings, and turns verification-mode display
' names into the numeric codes kept in VerificationType. Public fields carry attendance and HR
' attributes with no logic. Private-backed properties wrap the identity, device and validity data,
' and the Photo, GroupId, EmployeeDevicePassword and EmployeeRFIDNumber getters swap a DBNull for
' a default before returning. GetVeriFicationType neither reads nor writes any field, so a caller
' must store its result in VerificationType itself.
Namespace Data.Master
    Public Class Employee

        ''' <summary>
        ''' Starts as "0" rather than Nothing, so a new instance reports id "0" until a caller sets
        ''' one.
        ''' </summary>
        Public EmployeeId As String = "0"
        Private mNumericCode As String
        Private mStringCode As String
        Private mEmployeeName As String
        Private mEmployeeCode As String
        Public Location As String = ""
        Private mEmployeeRFIDNumber As String = ""
        Private mEmployeeDevicePassword As String
        Private mRole As String
        Private mVerificationType As String

        ''' <summary>
        ''' The validity window defaults to 2000-01-01 through 3000-01-01 as yyyy-MM-dd text, and
        ''' nothing in the class parses or checks that format.
        ''' </summary>
        Private mExpiryFrom As String = "2000-01-01"
        Private mExpiryTo As String = "3000-01-01"
        Private mPhoto As String = ""
        Private mGroupId As String = "0"

        ''' <summary>
        ''' Both attendance location fields start set ("0" and empty), while Department, Designation
        ''' and the fields after them start as Nothing, so readers must handle both.
        ''' </summary>
        Public AttendanceLocationId As String = "0"
        Public AttendanceLocation As String = ""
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
        ''' A Sub named Employee is an ordinary method, not a constructor (that would be Sub New),
        ''' so it runs only when called. It puts ExpiryFrom and ExpiryTo back to the same values the
        ''' field initialisers already give.
        ''' </summary>
        Public Sub Employee()

            mExpiryFrom = "2000-01-01"

            mExpiryTo = "3000-01-01"

        End Sub
        ''' <summary>
        ''' The getter writes an empty string over a DBNull before returning. IsDBNull is False for
        ''' Nothing, so a Nothing assigned through the setter comes back as Nothing.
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

                Return mExpiryFrom
            End Get
            Set(value As String)
                mExpiryFrom = value
            End Set
        End Property
        Public Property ExpiryTo() As String
            Get

                Return mExpiryTo
            End Get
            Set(value As String)
                mExpiryTo = value
            End Set
        End Property
        ''' <summary>
        ''' The field starts as "0", but the getter's DBNull fallback is "1", and it stores that
        ''' fallback so later reads skip the check.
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
        ''' Same DBNull-to-empty guard as Photo; the setter stores the value unchanged.
        ''' </summary>
        Public Property EmployeeDevicePassword() As String
            Get

                If (IsDBNull(mEmployeeDevicePassword)) Then
                    mEmployeeDevicePassword = ""
                End If
                Return mEmployeeDevicePassword
            End Get
            Set(value As String)
                mEmployeeDevicePassword = value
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

        Public Property EmployeeName() As String
            Get
                Return mEmployeeName
            End Get
            Set(value As String)
                mEmployeeName = value
            End Set
        End Property

        Public Property EmployeeCode() As String
            Get
                Return mEmployeeCode
            End Get
            Set(value As String)
                mEmployeeCode = value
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

        Public Property EmployeeRFIDNumber() As String
            Get

                If (IsDBNull(mEmployeeRFIDNumber)) Then
                    mEmployeeRFIDNumber = ""
                End If
                Return mEmployeeRFIDNumber
            End Get
            Set(value As String)
                mEmployeeRFIDNumber = value
            End Set
        End Property
        ''' <summary>
        ''' Maps a whole verification-mode name to its code string by exact match. For example,
        ''' "Palm and Face" gives "27" and "Apply Group Mode" gives "-1". Codes 21 to 24 have no
        ''' name, and "Other" jumps to "200".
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
                ' Unknown names, empty text and Nothing all land here and return "0", the same
                ' code as "Finger or Face or Card or Password", so the result can't tell them
                ' apart.
                Case Else
                    GetVeriFicationType = "0"
            End Select
        End Function
    End Class
End Namespace
