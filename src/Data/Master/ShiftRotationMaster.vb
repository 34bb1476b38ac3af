Namespace Data.Master
    ''' <summary>
    ''' Plain holder for a shift rotation: its identity, the date range it spans, its weekly-off
    ''' settings, the employees it applies to, and one day slot plus one shift id slot for each of
    ''' 31 days. All properties are direct get/set pairs with no checks between them.
    ''' </summary>
    Public Class ShiftRotationMaster
#Region "Attributes"
        ''' <summary>
        ''' Every Integer field in this class, this id included, starts at 0, and every String field
        ''' starts at Nothing. The class declares no constructor, so no other defaults are applied.
        ''' </summary>
        Private mShiftRotationMasterId As Integer
        ''' <summary>
        ''' The rotation's name is stored as given. Nothing checks it for uniqueness, length or
        ''' empty text.
        ''' </summary>
        Private mShiftRotationMasterName As String
        ''' <summary>
        ''' Starts at 0 like each per-day shift id, so a rotation with nothing assigned reads 0 here
        ''' and in all 31 slots alike.
        ''' </summary>
        Private mShiftId As Integer
        ''' <summary>
        ''' The type is free text with no fixed set of allowed values here, so every caller that
        ''' branches on it must compare against the same exact strings.
        ''' </summary>
        Private mShiftRotationMasterType As String
        ''' <summary>
        ''' BeginDay and EndDay read as DateTime.MinValue until set. Nothing here requires EndDay to
        ''' be on or after BeginDay. Nothing ties the range to the 31 day slots below.
        ''' </summary>
        Private mBeginDay As DateTime
        ''' <summary>
        ''' Both dates are full DateTime values with a time part, and they are stored exactly as
        ''' passed in. Any comparison by whole days has to deal with the time part outside this
        ''' class.
        ''' </summary>
        Private mEndDay As DateTime
        ''' <summary>
        ''' A short name kept apart from ShiftRotationMasterName. The two can hold unrelated text,
        ''' and setting one never fills the other.
        ''' </summary>
        Private mShiftSName As String
        ''' <summary>
        ''' Every weekly-off setting is a string, including the Sunday and Saturday ones, and none
        ''' has a Boolean form. All code that reads or writes these values must agree on the exact
        ''' text used.
        ''' </summary>
        Private mWeeklyOff1 As String
        ''' <summary>
        ''' The second weekly-off setting stands on its own. Nothing requires the first to be set
        ''' before it, or the two to differ.
        ''' </summary>
        Private mWeeklyOff2 As String
        ''' <summary>
        ''' The Sunday and Saturday settings are separate from WeeklyOff1 and WeeklyOff2, so the
        ''' same day can be named in both places, and nothing here decides which one applies.
        ''' </summary>
        Private mSundayWeeklyOff As String
        ''' <summary>
        ''' Starts as Nothing and is never read by this class, so how it combines with WhichSaturDay
        ''' is decided entirely by the code that uses both.
        ''' </summary>
        Private mSaturdayWeeklyOff As String
        ''' <summary>
        ''' WhichSaturDay, WhichDayWeeklyOff1 and WhichDayWeeklyOff2 are stored apart from
        ''' WeeklyOff1 and WeeklyOff2. Setting one never updates another.
        ''' </summary>
        Private mWhichSaturDay As String
        ''' <summary>
        ''' Both WhichDay settings start as Nothing and are never derived from any other field, so a
        ''' reader gets Nothing until a caller assigns them directly.
        ''' </summary>
        Private mWhichDayWeeklyOff1 As String
        ''' <summary>
        ''' WhichDayWeeklyOff2 is set apart from WhichDayWeeklyOff1. The two may hold the same text,
        ''' and nothing here treats that as a conflict.
        ''' </summary>
        Private mWhichDayWeeklyOff2 As String
        ''' <summary>
        ''' Shiftidlist holds its ids in a single string, whereas EmplyeeIdList is an ArrayList. The
        ''' class neither splits nor joins this string.
        ''' </summary>
        Private mShiftidlist As String

        ''' <summary>
        ''' Starts as Nothing. A caller must assign a list before adding items through the property,
        ''' or the add will fail on a null reference.
        ''' </summary>
        Private mEmplyeeIdList As ArrayList
        ''' <summary>
        ''' Thirty-one text slots, one per day number. For a month with fewer days, the higher slots
        ''' stay Nothing unless a caller fills them.
        ''' </summary>
        Private mDay1 As String
        ''' <summary>
        ''' mDay2 to mDay31 continue the pattern of mDay1. The digits are the day number counted
        ''' from one, and each field is reached only through the DayN property with the same number.
        ''' </summary>
        Private mDay2 As String
        Private mDay3 As String
        Private mDay4 As String
        Private mDay5 As String
        Private mDay6 As String
        Private mDay7 As String
        Private mDay8 As String
        Private mDay9 As String
        Private mDay10 As String
        Private mDay11 As String
        Private mDay12 As String
        Private mDay13 As String
        Private mDay14 As String
        Private mDay15 As String
        Private mDay16 As String
        Private mDay17 As String
        Private mDay18 As String
        Private mDay19 As String
        Private mDay20 As String
        Private mDay21 As String
        Private mDay22 As String
        Private mDay23 As String
        Private mDay24 As String
        Private mDay25 As String
        Private mDay26 As String
        Private mDay27 As String
        Private mDay28 As String
        Private mDay29 As String
        Private mDay30 As String
        ''' <summary>
        ''' Day 31 is stored here and read only through Day31. For a range that ends before the
        ''' 31st, this slot keeps whatever was last assigned, or Nothing.
        ''' </summary>
        Private mDay31 As String

        ''' <summary>
        ''' Thirty-one integer slots that share their numbering with the Day slots. An unset slot
        ''' reads as 0, the same as a slot explicitly set to 0.
        ''' </summary>
        Private mShiftId1 As Integer
        ''' <summary>
        ''' mShiftId2 to mShiftId31 continue the numbering of mShiftId1, and ShiftIdN and DayN with
        ''' the same N share a day number. Writing one of the pair leaves the other unchanged.
        ''' </summary>
        Private mShiftId2 As Integer
        Private mShiftId3 As Integer
        Private mShiftId4 As Integer
        Private mShiftId5 As Integer
        Private mShiftId6 As Integer
        Private mShiftId7 As Integer
        Private mShiftId8 As Integer
        Private mShiftId9 As Integer
        Private mShiftId10 As Integer
        Private mShiftId11 As Integer
        Private mShiftId12 As Integer
        Private mShiftId13 As Integer
        Private mShiftId14 As Integer
        Private mShiftId15 As Integer
        Private mShiftId16 As Integer
        Private mShiftId17 As Integer
        Private mShiftId18 As Integer
        Private mShiftId19 As Integer
        Private mShiftId20 As Integer
        Private mShiftId21 As Integer
        Private mShiftId22 As Integer
        Private mShiftId23 As Integer
        Private mShiftId24 As Integer
        Private mShiftId25 As Integer
        Private mShiftId26 As Integer
        Private mShiftId27 As Integer
        Private mShiftId28 As Integer
        Private mShiftId29 As Integer
        Private mShiftId30 As Integer
        ''' <summary>
        ''' Day 31's shift id reads 0 whenever no caller assigned it, so a rotation covering fewer
        ''' days shows 0 here.
        ''' </summary>
        Private mShiftId31 As Integer
#End Region

#Region "Property"

        ''' <summary>
        ''' Returns the same list object that was assigned, because ArrayList is a reference type.
        ''' Changes a caller makes to the returned list are therefore visible through this instance
        ''' and to anyone else holding that list. The list is untyped, so it does not enforce any
        ''' element type.
        ''' </summary>
        Public Property EmplyeeIdList() As ArrayList
            Get
                ' Returns Nothing until a list has been assigned, so code that reads Count or
                ' loops over the result must check for Nothing first.
                Return mEmplyeeIdList
            End Get
            Set(ByVal value As ArrayList)
                ' Assigning stores the reference itself and does not copy the items. Assigning a
                ' new list drops this instance's link to the old one, which keeps its items for
                ' anyone else still holding it.
                mEmplyeeIdList = value
            End Set
        End Property
        Public Property WhichDayWeeklyOff1() As String
            Get
                ' Returns exactly what was last assigned, or Nothing. It is not computed from
                ' WeeklyOff1 or from any date.
                Return mWhichDayWeeklyOff1
            End Get
            Set(ByVal value As String)
                mWhichDayWeeklyOff1 = value
            End Set
        End Property
        Public Property WhichDayWeeklyOff2() As String
            Get
                ' Returns the second WhichDay value as assigned. It stays Nothing when only the
                ' first one is used.
                Return mWhichDayWeeklyOff2
            End Get
            Set(ByVal value As String)
                mWhichDayWeeklyOff2 = value
            End Set
        End Property
        Public Property Shiftidlist() As String
            Get
                ' The whole id list is one string. Whatever separator the caller used is kept as
                ' is, and turning it into separate ids is left to the code that reads it.
                Return mShiftidlist
            End Get
            Set(ByVal value As String)
                ' Replacing the string replaces the whole list at once. There is no member here to
                ' add or remove a single id.
                mShiftidlist = value
            End Set
        End Property

        Public Property SaturdayWeeklyOff() As String
            Get
                Return mSaturdayWeeklyOff
            End Get
            Set(ByVal value As String)
                ' Stores the text without checking it against SundayWeeklyOff, so a rotation can
                ' carry both settings at once.
                mSaturdayWeeklyOff = value
            End Set
        End Property
        Public Property SundayWeeklyOff() As String
            Get
                Return mSundayWeeklyOff
            End Get
            Set(ByVal value As String)
                mSundayWeeklyOff = value
            End Set
        End Property
        Public Property WhichSaturDay() As String
            Get
                ' WhichSaturDay is stored independently of SaturdayWeeklyOff. Setting one leaves
                ' the other as it was, so a value here can exist while SaturdayWeeklyOff is
                ' Nothing.
                Return mWhichSaturDay
            End Get
            Set(ByVal value As String)
                ' Assigning here does not set SaturdayWeeklyOff, so code that needs both must
                ' assign both.
                mWhichSaturDay = value
            End Set
        End Property
        Public Property WeeklyOff1() As String
            Get
                ' Returns whatever text was last assigned. It is not checked against WeeklyOff2,
                ' so both can hold the same text.
                Return mWeeklyOff1
            End Get
            Set(ByVal value As String)
                mWeeklyOff1 = value
            End Set
        End Property
        Public Property WeeklyOff2() As String
            Get
                Return mWeeklyOff2
            End Get
            Set(ByVal value As String)
                ' Stores the second weekly-off text. Assigning it leaves WeeklyOff1,
                ' SundayWeeklyOff and SaturdayWeeklyOff unchanged.
                mWeeklyOff2 = value
            End Set
        End Property
        ''' <summary>
        ''' ShiftId1 through ShiftId31 are separate properties, not an indexed collection. Code that
        ''' walks the days must name each property explicitly. Unlike Register, this class has no
        ''' setter that takes an index.
        ''' </summary>
        Public Property ShiftId1() As Integer
            Get
                ' Returns 0 until assigned. Assigning ShiftId1 does not touch Day1, and the
                ' reverse also holds.
                Return mShiftId1
            End Get
            Set(ByVal value As Integer)
                mShiftId1 = value
            End Set
        End Property
        ''' <summary>
        ''' ShiftId2 to ShiftId31 repeat the same direct read and write, each on its own field
        ''' numbered like the property.
        ''' </summary>
        Public Property ShiftId2() As Integer
            Get
                Return mShiftId2
            End Get
            Set(ByVal value As Integer)
                mShiftId2 = value
            End Set
        End Property
        Public Property ShiftId3() As Integer
            Get
                Return mShiftId3
            End Get
            Set(ByVal value As Integer)
                mShiftId3 = value
            End Set
        End Property
        Public Property ShiftId4() As Integer
            Get
                Return mShiftId4
            End Get
            Set(ByVal value As Integer)
                mShiftId4 = value
            End Set
        End Property
        Public Property ShiftId5() As Integer
            Get
                Return mShiftId5
            End Get
            Set(ByVal value As Integer)
                mShiftId5 = value
            End Set
        End Property
        Public Property ShiftId6() As Integer
            Get
                Return mShiftId6
            End Get
            Set(ByVal value As Integer)
                mShiftId6 = value
            End Set
        End Property
        Public Property ShiftId7() As Integer
            Get
                Return mShiftId7
            End Get
            Set(ByVal value As Integer)
                mShiftId7 = value
            End Set
        End Property
        Public Property ShiftId8() As Integer
            Get
                Return mShiftId8
            End Get
            Set(ByVal value As Integer)
                mShiftId8 = value
            End Set
        End Property
        Public Property ShiftId9() As Integer
            Get
                Return mShiftId9
            End Get
            Set(ByVal value As Integer)
                mShiftId9 = value
            End Set
        End Property
        Public Property ShiftId10() As Integer
            Get
                Return mShiftId10
            End Get
            Set(ByVal value As Integer)
                mShiftId10 = value
            End Set
        End Property
        Public Property ShiftId11() As Integer
            Get
                Return mShiftId11
            End Get
            Set(ByVal value As Integer)
                mShiftId11 = value
            End Set
        End Property
        Public Property ShiftId12() As Integer
            Get
                Return mShiftId12
            End Get
            Set(ByVal value As Integer)
                mShiftId12 = value
            End Set
        End Property
        Public Property ShiftId13() As Integer
            Get
                Return mShiftId13
            End Get
            Set(ByVal value As Integer)
                mShiftId13 = value
            End Set
        End Property
        Public Property ShiftId14() As Integer
            Get
                Return mShiftId14
            End Get
            Set(ByVal value As Integer)
                mShiftId14 = value
            End Set
        End Property
        Public Property ShiftId15() As Integer
            Get
                Return mShiftId15
            End Get
            Set(ByVal value As Integer)
                mShiftId15 = value
            End Set
        End Property
        Public Property ShiftId16() As Integer
            Get
                Return mShiftId16
            End Get
            Set(ByVal value As Integer)
                mShiftId16 = value
            End Set
        End Property
        ''' <summary>
        ''' Because each day is its own property, copying a whole rotation from another instance
        ''' means assigning all 31 ShiftId properties and all 31 Day properties one by one.
        ''' </summary>
        Public Property ShiftId17() As Integer
            Get
                Return mShiftId17
            End Get
            Set(ByVal value As Integer)
                mShiftId17 = value
            End Set
        End Property
        Public Property ShiftId18() As Integer
            Get
                Return mShiftId18
            End Get
            Set(ByVal value As Integer)
                mShiftId18 = value
            End Set
        End Property
        Public Property ShiftId19() As Integer
            Get
                Return mShiftId19
            End Get
            Set(ByVal value As Integer)
                mShiftId19 = value
            End Set
        End Property
        Public Property ShiftId20() As Integer
            Get
                Return mShiftId20
            End Get
            Set(ByVal value As Integer)
                mShiftId20 = value
            End Set
        End Property
        Public Property ShiftId21() As Integer
            Get
                Return mShiftId21
            End Get
            Set(ByVal value As Integer)
                mShiftId21 = value
            End Set
        End Property
        Public Property ShiftId22() As Integer
            Get
                Return mShiftId22
            End Get
            Set(ByVal value As Integer)
                mShiftId22 = value
            End Set
        End Property
        Public Property ShiftId23() As Integer
            Get
                Return mShiftId23
            End Get
            Set(ByVal value As Integer)
                mShiftId23 = value
            End Set
        End Property
        Public Property ShiftId24() As Integer
            Get
                Return mShiftId24
            End Get
            Set(ByVal value As Integer)
                mShiftId24 = value
            End Set
        End Property
        Public Property ShiftId25() As Integer
            Get
                Return mShiftId25
            End Get
            Set(ByVal value As Integer)
                mShiftId25 = value
            End Set
        End Property
        Public Property ShiftId26() As Integer
            Get
                Return mShiftId26
            End Get
            Set(ByVal value As Integer)
                mShiftId26 = value
            End Set
        End Property
        Public Property ShiftId27() As Integer
            Get
                Return mShiftId27
            End Get
            Set(ByVal value As Integer)
                mShiftId27 = value
            End Set
        End Property
        Public Property ShiftId28() As Integer
            Get
                Return mShiftId28
            End Get
            Set(ByVal value As Integer)
                mShiftId28 = value
            End Set
        End Property
        Public Property ShiftId29() As Integer
            Get
                Return mShiftId29
            End Get
            Set(ByVal value As Integer)
                mShiftId29 = value
            End Set
        End Property
        Public Property ShiftId30() As Integer
            Get
                Return mShiftId30
            End Get
            Set(ByVal value As Integer)
                mShiftId30 = value
            End Set
        End Property
        ''' <summary>
        ''' ShiftId31 is set and read like the rest. For a 28, 29 or 30-day range it stays 0 unless
        ''' a caller writes it.
        ''' </summary>
        Public Property ShiftId31() As Integer
            Get
                Return mShiftId31
            End Get
            Set(ByVal value As Integer)
                mShiftId31 = value
            End Set
        End Property


        ''' <summary>
        ''' Day1 through Day31 work the same way. A loop over day numbers has to map each number to
        ''' its property by hand.
        ''' </summary>
        Public Property Day1() As String
            Get
                ' Returns Nothing until assigned. Day1 is only day number 1 of the slots, and
                ' which calendar date it stands for is up to the caller.
                Return mDay1
            End Get
            Set(ByVal value As String)
                mDay1 = value
            End Set
        End Property
        ''' <summary>
        ''' Day2 to Day31 repeat the same direct read and write on mDay2 to mDay31, with no check on
        ''' the text stored.
        ''' </summary>
        Public Property Day2() As String
            Get
                Return mDay2
            End Get
            Set(ByVal value As String)
                mDay2 = value
            End Set
        End Property
        Public Property Day3() As String
            Get
                Return mDay3
            End Get
            Set(ByVal value As String)
                mDay3 = value
            End Set
        End Property
        Public Property Day4() As String
            Get
                Return mDay4
            End Get
            Set(ByVal value As String)
                mDay4 = value
            End Set
        End Property
        Public Property Day5() As String
            Get
                Return mDay5
            End Get
            Set(ByVal value As String)
                mDay5 = value
            End Set
        End Property
        Public Property Day6() As String
            Get
                Return mDay6
            End Get
            Set(ByVal value As String)
                mDay6 = value
            End Set
        End Property
        Public Property Day7() As String
            Get
                Return mDay7
            End Get
            Set(ByVal value As String)
                mDay7 = value
            End Set
        End Property
        Public Property Day8() As String
            Get
                Return mDay8
            End Get
            Set(ByVal value As String)
                mDay8 = value
            End Set
        End Property
        Public Property Day9() As String
            Get
                Return mDay9
            End Get
            Set(ByVal value As String)
                mDay9 = value
            End Set
        End Property
        Public Property Day10() As String
            Get
                Return mDay10
            End Get
            Set(ByVal value As String)
                mDay10 = value
            End Set
        End Property
        Public Property Day11() As String
            Get
                Return mDay11
            End Get
            Set(ByVal value As String)
                mDay11 = value
            End Set
        End Property
        Public Property Day12() As String
            Get
                Return mDay12
            End Get
            Set(ByVal value As String)
                mDay12 = value
            End Set
        End Property
        Public Property Day13() As String
            Get
                Return mDay13
            End Get
            Set(ByVal value As String)
                mDay13 = value
            End Set
        End Property
        Public Property Day14() As String
            Get
                Return mDay14
            End Get
            Set(ByVal value As String)
                mDay14 = value
            End Set
        End Property
        Public Property Day15() As String
            Get
                Return mDay15
            End Get
            Set(ByVal value As String)
                mDay15 = value
            End Set
        End Property
        Public Property Day16() As String
            Get
                Return mDay16
            End Get
            Set(ByVal value As String)
                mDay16 = value
            End Set
        End Property
        ''' <summary>
        ''' As with the ShiftId slots, Day17 is written without checks, so the text any day holds is
        ''' whatever the last caller put there.
        ''' </summary>
        Public Property Day17() As String
            Get
                Return mDay17
            End Get
            Set(ByVal value As String)
                mDay17 = value
            End Set
        End Property
        Public Property Day18() As String
            Get
                Return mDay18
            End Get
            Set(ByVal value As String)
                mDay18 = value
            End Set
        End Property
        Public Property Day19() As String
            Get
                Return mDay19
            End Get
            Set(ByVal value As String)
                mDay19 = value
            End Set
        End Property
        Public Property Day20() As String
            Get
                Return mDay20
            End Get
            Set(ByVal value As String)
                mDay20 = value
            End Set
        End Property
        Public Property Day21() As String
            Get
                Return mDay21
            End Get
            Set(ByVal value As String)
                mDay21 = value
            End Set
        End Property
        Public Property Day22() As String
            Get
                Return mDay22
            End Get
            Set(ByVal value As String)
                mDay22 = value
            End Set
        End Property
        Public Property Day23() As String
            Get
                Return mDay23
            End Get
            Set(ByVal value As String)
                mDay23 = value
            End Set
        End Property
        Public Property Day24() As String
            Get
                Return mDay24
            End Get
            Set(ByVal value As String)
                mDay24 = value
            End Set
        End Property
        Public Property Day25() As String
            Get
                Return mDay25
            End Get
            Set(ByVal value As String)
                mDay25 = value
            End Set
        End Property
        Public Property Day26() As String
            Get
                Return mDay26
            End Get
            Set(ByVal value As String)
                mDay26 = value
            End Set
        End Property
        Public Property Day27() As String
            Get
                Return mDay27
            End Get
            Set(ByVal value As String)
                mDay27 = value
            End Set
        End Property
        Public Property Day28() As String
            Get
                Return mDay28
            End Get
            Set(ByVal value As String)
                mDay28 = value
            End Set
        End Property
        Public Property Day29() As String
            Get
                Return mDay29
            End Get
            Set(ByVal value As String)
                mDay29 = value
            End Set
        End Property
        Public Property Day30() As String
            Get
                Return mDay30
            End Get
            Set(ByVal value As String)
                mDay30 = value
            End Set
        End Property
        ''' <summary>
        ''' Day31 reads Nothing for any rotation where no caller filled day 31, so code walking all
        ''' 31 Day properties must allow for Nothing in the higher slots.
        ''' </summary>
        Public Property Day31() As String
            Get
                Return mDay31
            End Get
            Set(ByVal value As String)
                mDay31 = value
            End Set
        End Property
        ''' <summary>
        ''' ShiftSName is stored directly. It is not looked up from ShiftId or from any of the
        ''' per-day shift ids.
        ''' </summary>
        Public Property ShiftSName() As String
            Get
                ' Returns the stored short name even when ShiftId or the per-day ids have changed
                ' since it was set.
                Return mShiftSName
            End Get
            Set(ByVal value As String)
                ' Assigning a new short name does not update ShiftId or ShiftRotationMasterName.
                mShiftSName = value
            End Set
        End Property
        Public Property BeginDay() As DateTime
            Get
                ' DateTime is a value type, so the getter hands back a copy. The stored date
                ' changes only through this setter.
                Return mBeginDay
            End Get
            Set(ByVal value As DateTime)
                ' Any DateTime is accepted and stored, time part included. Setting it does not
                ' clear or move EndDay.
                mBeginDay = value
            End Set
        End Property
        Public Property EndDay() As DateTime
            Get
                ' The two dates are only stored, and the number of days between them is not
                ' computed here. For example, with BeginDay on the 1st and EndDay on the 30th of a
                ' month, a caller counts both ends to get 30 days, then fills Day1 to Day30
                ' itself.
                Return mEndDay
            End Get
            Set(ByVal value As DateTime)
                ' Stores the date as given. None of the Day or ShiftId slots are cleared when the
                ' range changes, so values from a previous range stay in place.
                mEndDay = value
            End Set
        End Property
        ''' <summary>
        ''' ShiftRotationMasterId is 0 on a new instance until a caller sets it.
        ''' </summary>
        Public Property ShiftRotationMasterId() As Integer
            Get
                ' Returns the stored id as an Integer. Nothing here assigns it, so an id produced
                ' elsewhere reaches this instance only through the setter.
                Return mShiftRotationMasterId

            End Get
            Set(ByVal Value As Integer)
                ' Any Integer is accepted, including 0 and negative values.
                mShiftRotationMasterId = Value
            End Set
        End Property
        Public Property ShiftRotationMasterName() As String
            Get
                ' Returns the name exactly as last assigned, or Nothing for a new instance.
                Return mShiftRotationMasterName

            End Get
            Set(ByVal Value As String)
                mShiftRotationMasterName = Value
            End Set
        End Property
        Public Property ShiftRotationMasterType() As String
            Get
                ' Returns the type text as stored, or Nothing before the first assignment. Its
                ' value does not change the behaviour of any member here.
                Return mShiftRotationMasterType
            End Get
            Set(ByVal Value As String)
                mShiftRotationMasterType = Value
            End Set
        End Property
        ''' <summary>
        ''' This single ShiftId is independent of the 31 per-day ShiftId slots. Nothing here keeps
        ''' them consistent with each other.
        ''' </summary>
        Public Property ShiftId() As Integer
            Get
                ' Returns the single shift id. It is never read from ShiftId1 or any other day
                ' slot, so after setting only per-day ids this still reads 0.
                Return mShiftId
            End Get
            Set(ByVal Value As Integer)
                ' Assigning here changes no per-day slot, so ShiftId1 to ShiftId31 keep whatever
                ' they held.
                mShiftId = Value
            End Set
        End Property
#End Region


    End Class
End Namespace
