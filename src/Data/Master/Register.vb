Namespace Data.Master
''' <summary>
''' One employee's attendance row: an id, two text identity fields, and 31 day values d1 to d31.
''' Every value is plain text, and nothing here limits what it may contain.
''' </summary>
Public Class Register

#Region "Attributes"
    ''' <summary>
    ''' Starts at 0 and is stored exactly as assigned. No setter checks it, so a row whose id was
    ''' never set cannot be told apart from one given id 0, and negative ids are kept too.
    ''' </summary>
    Private mEmployeeId As Integer
    ''' <summary>
    ''' The code is text held separately from the numeric id. Nothing here keeps the two in step, so
    ''' changing one leaves the other as it was.
    ''' </summary>
    Private mEmployeeCode As String
    ''' <summary>
    ''' Stored exactly as assigned, with no trimming or case change, so any comparison against this
    ''' name sees the spacing and casing the caller supplied.
    ''' </summary>
    Private mEmployeeName As String
    ''' <summary>
    ''' Day slots start as Nothing. In a month shorter than 31 days, the slots past its last day
    ''' stay Nothing unless a caller sets them, so readers must handle Nothing.
    ''' </summary>
    Private md1 As String
    ''' <summary>
    ''' md2 to md31 follow the same pattern as md1. The digits after md are the day number counted
    ''' from one, and each field is reached through its dN property and through SetValue with that
    ''' number minus one.
    ''' </summary>
    Private md2 As String
    Private md3 As String
    Private md4 As String
    Private md5 As String
    Private md6 As String
    Private md7 As String
    Private md8 As String
    Private md9 As String
    Private md10 As String
    Private md11 As String
    Private md12 As String
    Private md13 As String
    Private md14 As String
    Private md15 As String
    Private md16 As String
    Private md17 As String
    Private md18 As String
    Private md19 As String
    Private md20 As String
    Private md21 As String
    Private md22 As String
    Private md23 As String
    Private md24 As String
    Private md25 As String
    Private md26 As String
    Private md27 As String
    Private md28 As String
    Private md29 As String
    Private md30 As String
    ''' <summary>
    ''' Day 31 has no other storage. SetValue reaches this field only through case 30, and only the
    ''' d31 property reads it back.
    ''' </summary>
    Private md31 As String


#End Region

#Region "Constructor"
    ''' <summary>
    ''' The empty constructor leaves every string field Nothing and EmployeeId at 0.
    ''' </summary>
    Public Sub New()

    End Sub

   
#End Region

#Region "Property"

    ''' <summary>
    ''' A plain read and write of mEmployeeId. Assigning it changes no other member, so
    ''' EmployeeCode, EmployeeName and every day slot keep their values.
    ''' </summary>
    Public Property EmployeeId() As Integer
        Get
            Return mEmployeeId
        End Get
        Set(ByVal value As Integer)
            mEmployeeId = value
        End Set
    End Property

    ''' <summary>
    ''' The code is returned and stored as given. An empty string and Nothing are both accepted and
    ''' remain different values for readers that test for Nothing.
    ''' </summary>
    Public Property EmployeeCode() As String
        Get
            Return mEmployeeCode
        End Get
        Set(ByVal value As String)
            mEmployeeCode = value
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

    ''' <summary>
    ''' The d1 to d31 properties number the days from one. SetValue below reaches the same fields
    ''' with indexes counted from zero, so day n is index n - 1.
    ''' </summary>
    Public Property d1() As String
        Get
            Return md1
        End Get
        Set(ByVal value As String)
            md1 = value
        End Set
    End Property
    ''' <summary>
    ''' Each dN property from here to d31 reads and writes its own mdN field directly. A value
    ''' written by SetValue with index N minus 1 is what this getter returns; for example,
    ''' SetValue("1", "X") makes d2 return "X".
    ''' </summary>
    Public Property d2() As String
        Get
            Return md2
        End Get
        Set(ByVal value As String)
            md2 = value
        End Set
    End Property
    Public Property d3() As String
        Get
            Return md3
        End Get
        Set(ByVal value As String)
            md3 = value
        End Set
    End Property
    Public Property d4() As String
        Get
            Return md4
        End Get
        Set(ByVal value As String)
            md4 = value
        End Set
    End Property
    Public Property d5() As String
        Get
            Return md5
        End Get
        Set(ByVal value As String)
            md5 = value
        End Set
    End Property
    Public Property d6() As String
        Get
            Return md6
        End Get
        Set(ByVal value As String)
            md6 = value
        End Set
    End Property
    Public Property d7() As String
        Get
            Return md7
        End Get
        Set(ByVal value As String)
            md7 = value
        End Set
    End Property
    Public Property d8() As String
        Get
            Return md8
        End Get
        Set(ByVal value As String)
            md8 = value
        End Set
    End Property
    Public Property d9() As String
        Get
            Return md9
        End Get
        Set(ByVal value As String)
            md9 = value
        End Set
    End Property
    Public Property d10() As String
        Get
            Return md10
        End Get
        Set(ByVal value As String)
            md10 = value
        End Set
    End Property
    Public Property d11() As String
        Get
            Return md11
        End Get
        Set(ByVal value As String)
            md11 = value
        End Set
    End Property
    Public Property d12() As String
        Get
            Return md12
        End Get
        Set(ByVal value As String)
            md12 = value
        End Set
    End Property
    Public Property d13() As String
        Get
            Return md13
        End Get
        Set(ByVal value As String)
            md13 = value
        End Set
    End Property
    Public Property d14() As String
        Get
            Return md14
        End Get
        Set(ByVal value As String)
            md14 = value
        End Set
    End Property
    Public Property d15() As String
        Get
            Return md15
        End Get
        Set(ByVal value As String)
            md15 = value
        End Set
    End Property
    Public Property d16() As String
        Get
            Return md16
        End Get
        Set(ByVal value As String)
            md16 = value
        End Set
    End Property
    Public Property d17() As String
        Get
            Return md17
        End Get
        Set(ByVal value As String)
            md17 = value
        End Set
    End Property
    Public Property d18() As String
        Get
            Return md18
        End Get
        Set(ByVal value As String)
            md18 = value
        End Set
    End Property
    Public Property d19() As String
        Get
            Return md19
        End Get
        Set(ByVal value As String)
            md19 = value
        End Set
    End Property
    Public Property d20() As String
        Get
            Return md20
        End Get
        Set(ByVal value As String)
            md20 = value
        End Set
    End Property
    Public Property d21() As String
        Get
            Return md21
        End Get
        Set(ByVal value As String)
            md21 = value
        End Set
    End Property
    Public Property d22() As String
        Get
            Return md22
        End Get
        Set(ByVal value As String)
            md22 = value
        End Set
    End Property

    Public Property d23() As String
        Get
            Return md23
        End Get
        Set(ByVal value As String)
            md23 = value
        End Set
    End Property

    Public Property d24() As String
        Get
            Return md24
        End Get
        Set(ByVal value As String)
            md24 = value
        End Set
    End Property

    Public Property d25() As String
        Get
            Return md25
        End Get
        Set(ByVal value As String)
            md25 = value
        End Set
    End Property

    ''' <summary>
    ''' The later days use the same direct read and write as the earlier ones. A slot is Nothing
    ''' only until its first assignment, made either here or through SetValue.
    ''' </summary>
    Public Property d26() As String
        Get
            Return md26
        End Get
        Set(ByVal value As String)
            md26 = value
        End Set
    End Property
    Public Property d27() As String
        Get
            Return md27
        End Get
        Set(ByVal value As String)
            md27 = value
        End Set
    End Property


    Public Property d28() As String
        Get
            Return md28
        End Get
        Set(ByVal value As String)
            md28 = value
        End Set
    End Property


    Public Property d29() As String
        Get
            Return md29
        End Get
        Set(ByVal value As String)
            md29 = value
        End Set
    End Property

    Public Property d30() As String
        Get
            Return md30
        End Get
        Set(ByVal value As String)
            md30 = value
        End Set
    End Property

    ''' <summary>
    ''' In a row where no caller wrote day 31, such as a row filled only for a 30-day month, this
    ''' getter returns Nothing, so code that formats the row has to allow for it.
    ''' </summary>
    Public Property d31() As String
        Get
            Return md31
        End Get
        Set(ByVal value As String)
            md31 = value
        End Set
    End Property


#End Region

#Region "Custom Methods"

    ''' <summary>
    ''' Sets one day slot by a zero-based index: "0" writes d1, "14" writes d15 and "30" writes d31.
    ''' The index arrives as a String and is compared against integer cases, so a numeric string
    ''' such as "5" matches case 5 and writes d6. An index outside 0 to 30 matches no case, and the
    ''' call returns without changing anything or raising an error.
    ''' </summary>
    Public Sub SetValue(ByVal Index As String, ByVal value As String)
        ' Index is a String while every Case is an Integer, so each comparison first converts
        ' Index to a number. "07" therefore equals 7 and writes d8. Text that is not a number
        ' cannot be converted, so the comparison raises a conversion error instead of matching no
        ' case.
        Select Case Index

            ' Case 0 writes md1 because the index counts from zero while field names count from
            ' one. SetValue("0", v) and setting d1 to v change the same field.
            Case 0
                md1 = value
            Case 1
                md2 = value
            Case 2
                md3 = value
            Case 3
                md4 = value
            Case 4
                md5 = value
            ' Worked example: SetValue("5", "P") converts "5" to 5, matches this case and stores
            ' "P" in md6, so d6 then returns "P". d5 and d7 are untouched.
            Case 5
                md6 = value
            Case 6
                md7 = value
            Case 7
                md8 = value
            Case 8
                md9 = value
            Case 9
                md10 = value
            Case 10
                md11 = value
            Case 11
                md12 = value
            Case 12
                md13 = value
            Case 13
                md14 = value
            Case 14
                md15 = value
            Case 15
                md16 = value
            Case 16
                md17 = value
            Case 17
                md18 = value
            Case 18
                md19 = value
            Case 19
                md20 = value
            Case 20
                md21 = value
            Case 21
                md22 = value
            ' Each case writes only its own field and leaves every other slot as it was, so
            ' filling a whole month through SetValue takes one call per day.
            Case 22
                md23 = value
            Case 23
                md24 = value
            Case 24
                md25 = value
            Case 25
                md26 = value
            Case 26
                md27 = value
            Case 27
                md28 = value
            Case 28
                md29 = value
            Case 29
                md30 = value
            ' The value is stored as given, including Nothing, so calling SetValue with a Nothing
            ' value returns a slot to its initial state.
            Case 30
                ' Case 30 is the last slot. An index of 31 reaches no field and is silently
                ' ignored.
                md31 = value
        End Select

    End Sub


#End Region
End Class

End Namespace
