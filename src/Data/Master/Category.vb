' Holds one employee category's attendance rules: names, the overtime formula and limits, grace
' times, half-day and absent thresholds, weekly-off choices, CompOff transfers and several
' mark-as-absent switches. Nearly every setting is a String, so numbers and yes/no flags arrive as
' text and callers must convert them. Most getters return the stored value unchanged. A group of
' them supply a default when the value is empty: some write "0" (or "6") back into the field on
' that read, while EarlyGoingGraceTime and MaxOT only return "0" and leave the field empty.
' Setters never check their input.
Namespace Data.Master
    Public Class Category
        Dim mCategoryId As Integer
        Dim mCategoryFName As String
        Dim mCategorySName As String
        Dim mOvertimeFormula As String
        Dim mMinOT As String
        Dim mMaxOT As String
        Dim mGraceTime As String
        Dim mEarlyGoingGraceTime As String
        Dim mMarkWOandHAsAbsent As String
        Dim mMarkWOandHAsBothDayAbsent As String
        Dim mMarkHalfDayLateMins As String
        Dim mMarkHalfDayEarlyGoingMins As String
        Dim mChkMarkHalfDayLate As String
        Dim mChkMarkEarlyGoing As String
        Dim mMarkWOandHAsPreDayAbsent As String
        Dim mConsiderFirstLastPunch As String
        Dim mConsiderEarlyPunch As String
        Dim mConsiderLatePunch As String
        Dim mSundayWeeklyOff As String
        Dim mSaturdayWeeklyOff As String
        Dim mWhichSaturday As String
        Dim mCalculateHalfDay As String
        Dim mHalfDayMins As String
        Dim mCalculateAbsentDay As String
        Dim mAbsentDayMins As String
        Dim mPCalculateHalfDay As String
        Dim mPHalfDayMins As String
        Dim mPCalculateAbsentDay As String
        Dim mPAbsentDayMins As String
        Dim mDeductBreakHours As String
        Dim mForMissedPunch As String
        Dim mTransferHPintoCompOff As String
        Dim mTransferWOPintoCompOff As String
        Dim mWeeklyOff1 As String
        Dim mWeeklyOff2 As String
        Dim mMarkAsAbsentForLate As String
        Dim mContiousLateDay As String
        Dim mAbsentDayType As String
        ''' <summary>
        ''' RecordStatus and CategoryId are the only Integers here, and a new object reads 0 for
        ''' both.
        ''' </summary>
        Dim mRecordStatus As Integer


        Public Property CategoryId() As Integer
            Get
                Return mCategoryId
            End Get
            Set(ByVal Value As Integer)
                mCategoryId = Value
            End Set
        End Property


        Public Property CategoryFName() As String
            Get
                Return mCategoryFName
            End Get
            Set(ByVal Value As String)
                mCategoryFName = Value
            End Set
        End Property
        ''' <summary>
        ''' An empty or unset value is replaced by 0, which VB converts to the string "0" and stores
        ''' back in the field. Reading therefore changes state: after the first read the field holds
        ''' "0" instead of Nothing. An unset value behaves like an empty one because VB compares
        ''' Nothing as equal to an empty string.
        ''' </summary>
        Public Property WeeklyOff1() As String
            Get
                If mWeeklyOff1 = "" Then mWeeklyOff1 = 0
                Return mWeeklyOff1
            End Get
            Set(ByVal Value As String)
                mWeeklyOff1 = Value
            End Set
        End Property
        ''' <summary>
        ''' Same pattern as WeeklyOff1, but the fallback is 6: with nothing set, the first read
        ''' stores and returns "6". A stored "0" is not empty, so it comes back as "0".
        ''' </summary>
        Public Property WeeklyOff2() As String
            Get
                If mWeeklyOff2 = "" Then mWeeklyOff2 = 6
                Return mWeeklyOff2
            End Get
            Set(ByVal Value As String)
                mWeeklyOff2 = Value
            End Set
        End Property
        ''' <summary>
        ''' Trim makes a value of only spaces count as empty, so "  " is stored and returned as "0".
        ''' VB's Trim returns an empty string for Nothing, so an unset value also becomes "0".
        ''' </summary>
        Public Property MarkWOandHAsPreDayAbsent() As String
            Get
                If Trim(mMarkWOandHAsPreDayAbsent) = "" Or IsDBNull(mMarkWOandHAsPreDayAbsent) Then mMarkWOandHAsPreDayAbsent = 0
                Return mMarkWOandHAsPreDayAbsent
            End Get
            Set(ByVal Value As String)
                mMarkWOandHAsPreDayAbsent = Value
            End Set
        End Property

        ''' <summary>
        ''' Defaults exactly like MarkWOandHAsPreDayAbsent: an empty, all-space or unset value
        ''' becomes "0" and is stored back.
        ''' </summary>
        Public Property MarkWOandHAsBothDayAbsent() As String
            Get
                If Trim(mMarkWOandHAsBothDayAbsent) = "" Or IsDBNull(mMarkWOandHAsBothDayAbsent) Then mMarkWOandHAsBothDayAbsent = 0
                Return mMarkWOandHAsBothDayAbsent
            End Get
            Set(ByVal Value As String)
                mMarkWOandHAsBothDayAbsent = Value
            End Set
        End Property

        ''' <summary>
        ''' Uses the same trimmed-empty fallback to a stored "0", without the IsDBNull test used by
        ''' the two properties above.
        ''' </summary>
        Public Property MarkWOandHAsAbsent() As String
            Get
                If Trim(mMarkWOandHAsAbsent) = "" Then mMarkWOandHAsAbsent = 0
                Return mMarkWOandHAsAbsent
            End Get
            Set(ByVal Value As String)
                mMarkWOandHAsAbsent = Value
            End Set
        End Property

        Public Property CategorySName() As String
            Get
                Return mCategorySName
            End Get
            Set(ByVal Value As String)
                mCategorySName = Value
            End Set
        End Property

        Public Property OvertimeFormula() As String
            Get
                Return mOvertimeFormula
            End Get
            Set(ByVal Value As String)
                mOvertimeFormula = Value
            End Set
        End Property

        ''' <summary>
        ''' GraceTime has no fallback. Unlike EarlyGoingGraceTime, an unset value reads as Nothing
        ''' and an empty one as an empty string, so callers that convert it must handle both.
        ''' </summary>
        Public Property GraceTime() As String
            Get
                Return mGraceTime
            End Get
            Set(ByVal Value As String)
                mGraceTime = Value
            End Set
        End Property
        Public Property EarlyGoingGraceTime() As String
            Get
                ' Unset or empty reads as "0", as MaxOT does.
                If IsDBNull(mEarlyGoingGraceTime) Or mEarlyGoingGraceTime = "" Then
                    ' Returning the Integer 0 from a String property gives "0". The field itself
                    ' stays empty, so every later read takes this branch again.
                    Return 0
                Else
                    Return mEarlyGoingGraceTime
                End If
            End Get
            Set(ByVal Value As String)
                mEarlyGoingGraceTime = Value
            End Set
        End Property

        ''' <summary>
        ''' MinOT has no fallback, unlike MaxOT below, so an unset minimum reads as Nothing while an
        ''' unset maximum reads as "0".
        ''' </summary>
        Public Property MinOT() As String
            Get
                Return mMinOT
            End Get
            Set(ByVal Value As String)
                mMinOT = Value
            End Set
        End Property

        Public Property MaxOT() As String
            Get
                ' The field is not written here, so reading leaves an empty or unset maximum as it
                ' was.
                If (IsDBNull(mMaxOT)) Or (mMaxOT = "") Then
                    Return 0
                Else
                    Return mMaxOT
                End If
            End Get
            Set(ByVal Value As String)
                mMaxOT = Value
            End Set
        End Property

        ''' <summary>
        ''' MarkHalfDayLateMins and MarkHalfDayEarlyGoingMins come back as stored, Nothing included.
        ''' Only the ChkMark switches below get a "0" default.
        ''' </summary>
        Public Property MarkHalfDayLateMins() As String
            Get
                Return mMarkHalfDayLateMins
            End Get
            Set(ByVal Value As String)
                mMarkHalfDayLateMins = Value
            End Set
        End Property
        Public Property MarkHalfDayEarlyGoingMins() As String
            Get
                Return mMarkHalfDayEarlyGoingMins
            End Get
            Set(ByVal Value As String)
                mMarkHalfDayEarlyGoingMins = Value
            End Set
        End Property

        Public Property ChkMarkHalfDayLate() As String
            Get
                ' There is no Trim here, so only an exact empty string or Nothing counts as empty.
                ' " " is returned unchanged, while "" becomes "0" and is stored back, so later
                ' reads skip this branch.
                If IsDBNull(mChkMarkHalfDayLate) Or mChkMarkHalfDayLate = "" Then
                    mChkMarkHalfDayLate = 0
                    Return mChkMarkHalfDayLate
                Else
                    Return mChkMarkHalfDayLate
                End If
            End Get
            Set(ByVal Value As String)
                mChkMarkHalfDayLate = Value
            End Set
        End Property

        Public Property ChkMarkEarlyGoing() As String
            Get
                ' Same rule as ChkMarkHalfDayLate: an empty or unset value becomes a stored "0",
                ' and spaces are kept.
                If IsDBNull(mChkMarkEarlyGoing) Or mChkMarkEarlyGoing = "" Then
                    mChkMarkEarlyGoing = 0
                    Return mChkMarkEarlyGoing
                Else
                    Return mChkMarkEarlyGoing
                End If
            End Get
            Set(ByVal Value As String)
                mChkMarkEarlyGoing = Value
            End Set
        End Property


        ''' <summary>
        ''' The three Consider settings, the Sunday and Saturday weekly-off settings,
        ''' DeductBreakHours and ForMissedPunch all return exactly what was set, with no default.
        ''' </summary>
        Public Property ConsiderFirstLastPunch() As String
            Get
                Return mConsiderFirstLastPunch
            End Get
            Set(ByVal Value As String)
                mConsiderFirstLastPunch = Value
            End Set
        End Property
        Public Property ConsiderEarlyPunch() As String
            Get
                Return mConsiderEarlyPunch
            End Get
            Set(ByVal Value As String)
                mConsiderEarlyPunch = Value
            End Set
        End Property

        Public Property SundayWeeklyOff() As String
            Get
                Return mSundayWeeklyOff
            End Get
            Set(ByVal Value As String)
                mSundayWeeklyOff = Value
            End Set
        End Property

        Public Property ConsiderLatePunch() As String
            Get
                Return mConsiderLatePunch
            End Get
            Set(ByVal Value As String)
                mConsiderLatePunch = Value
            End Set
        End Property

        Public Property SaturdayWeeklyOff() As String
            Get
                Return mSaturdayWeeklyOff
            End Get
            Set(ByVal Value As String)
                mSaturdayWeeklyOff = Value
            End Set
        End Property

        ''' <summary>
        ''' CalculateHalfDay, HalfDayMins, CalculateAbsentDay and AbsentDayMins have no default,
        ''' while their P-prefixed counterparts below fall back to a stored "0". An unset value
        ''' therefore reads as Nothing here but as "0" there.
        ''' </summary>
        Public Property CalculateHalfDay() As String
            Get
                Return mCalculateHalfDay
            End Get
            Set(ByVal Value As String)
                mCalculateHalfDay = Value
            End Set
        End Property

        Public Property HalfDayMins() As String
            Get
                Return mHalfDayMins
            End Get
            Set(ByVal Value As String)
                mHalfDayMins = Value
            End Set
        End Property

        Public Property CalculateAbsentDay() As String
            Get
                Return mCalculateAbsentDay
            End Get
            Set(ByVal Value As String)
                mCalculateAbsentDay = Value
            End Set
        End Property
        Public Property AbsentDayMins() As String
            Get
                Return mAbsentDayMins
            End Get
            Set(ByVal Value As String)
                mAbsentDayMins = Value
            End Set
        End Property
        ''' <summary>
        ''' An empty or unset value becomes "0" and is written back to the field before it is
        ''' returned. PHalfDayMins, PCalculateAbsentDay and PAbsentDayMins follow the same rule.
        ''' </summary>
        Public Property PCalculateHalfDay() As String
            Get
                If IsDBNull(mPCalculateHalfDay) Or mPCalculateHalfDay = "" Then
                    mPCalculateHalfDay = 0
                    Return mPCalculateHalfDay
                Else
                    Return mPCalculateHalfDay
                End If
            End Get
            Set(ByVal Value As String)
                mPCalculateHalfDay = Value
            End Set
        End Property

        Public Property PHalfDayMins() As String
            Get
                If IsDBNull(mPHalfDayMins) Or mPHalfDayMins = "" Then
                    mPHalfDayMins = 0
                    Return mPHalfDayMins
                Else
                    Return mPHalfDayMins
                End If
            End Get
            Set(ByVal Value As String)
                mPHalfDayMins = Value
            End Set
        End Property

        Public Property PCalculateAbsentDay() As String
            Get
                If IsDBNull(mPCalculateAbsentDay) Or mPCalculateAbsentDay = "" Then
                    mPCalculateAbsentDay = 0
                    Return mPCalculateAbsentDay
                Else
                    Return mPCalculateAbsentDay
                End If
            End Get
            Set(ByVal Value As String)
                mPCalculateAbsentDay = Value
            End Set
        End Property
        Public Property PAbsentDayMins() As String
            Get
                If IsDBNull(mPAbsentDayMins) Or mPAbsentDayMins = "" Then
                    mPAbsentDayMins = 0
                    Return mPAbsentDayMins
                Else
                    Return mPAbsentDayMins
                End If
            End Get
            Set(ByVal Value As String)
                mPAbsentDayMins = Value
            End Set
        End Property

        Public Property DeductBreakHours() As String
            Get
                Return mDeductBreakHours
            End Get
            Set(ByVal Value As String)
                mDeductBreakHours = Value
            End Set
        End Property
        ''' <summary>
        ''' WhichSaturday is stored with no default or check, and nothing in this class interprets
        ''' its text.
        ''' </summary>
        Public Property WhichSaturday() As String
            Get
                Return mWhichSaturday
            End Get
            Set(ByVal Value As String)
                mWhichSaturday = Value
            End Set
        End Property
        Public Property RecordStatus() As Integer
            Get
                Return mRecordStatus
            End Get
            Set(ByVal Value As Integer)
                mRecordStatus = Value
            End Set
        End Property
        Public Property ForMissedPunch() As String
            Get
                Return mForMissedPunch
            End Get
            Set(ByVal Value As String)
                mForMissedPunch = Value
            End Set
        End Property
        ''' <summary>
        ''' TransferHPintoCompOff and TransferWOPintoCompOff are stored as given, so the text that
        ''' switches them on is for callers to agree on.
        ''' </summary>
        Public Property TransferHPintoCompOff() As String
            Get
                Return mTransferHPintoCompOff
            End Get
            Set(ByVal Value As String)
                mTransferHPintoCompOff = Value
            End Set
        End Property

        Public Property TransferWOPintoCompOff() As String
            Get
                Return mTransferWOPintoCompOff
            End Get
            Set(ByVal Value As String)
                mTransferWOPintoCompOff = Value
            End Set
        End Property
        ''' <summary>
        ''' MarkAsAbsentForLate and ContiousLateDay are separate settings, and nothing here ties the
        ''' switch to the day count.
        ''' </summary>
        Public Property MarkAsAbsentForLate() As String
            Get
                Return mMarkAsAbsentForLate
            End Get
            Set(ByVal Value As String)
                mMarkAsAbsentForLate = Value
            End Set
        End Property
        ''' <summary>
        ''' Only the IsDBNull test guards this getter, so an empty string or Nothing is returned
        ''' unchanged instead of being replaced with "0".
        ''' </summary>
        Public Property ContiousLateDay() As String
            Get
                If IsDBNull(mContiousLateDay) Then
                    mContiousLateDay = 0
                    Return mContiousLateDay
                Else
                    Return mContiousLateDay
                End If
            End Get
            Set(ByVal Value As String)
                mContiousLateDay = Value
            End Set
        End Property
        ''' <summary>
        ''' Reads give back the stored value, Nothing included when unset, with no default
        ''' substituted.
        ''' </summary>
        Public Property AbsentDayType() As String
            Get
                If IsDBNull(mContiousLateDay) Then
                    Return mAbsentDayType = ""
                Else
                    Return mAbsentDayType
                End If
            End Get
            Set(ByVal Value As String)
                mAbsentDayType = Value
            End Set
        End Property

    End Class
End Namespace
