' Gathers, for one attendance date, an employee together with that employee's category, shift,
' leave entry, special entry, holiday and extra-hour shift objects. Every object field is created
' when the instance is constructed. A fresh instance therefore already holds seven empty objects,
' and a caller can set their members without assigning the objects first.
Namespace Data.Master
    Public Class EmployeeAttDeatails
        ''' <summary>
        ''' Because each object field starts as a new instance, a getter returns Nothing only after
        ''' a caller has explicitly passed Nothing to the matching setter.
        ''' </summary>
        Private mobjEmployee As Employee = New Employee
        ''' <summary>
        ''' AttDate is a Date value type, so an unset date reads as Date's minimum value rather than
        ''' Nothing.
        ''' </summary>
        Private mAttDate As Date
        Private mobjEmployeeCategory As Category = New Category
        Private mobjEmployeeShift As Shift = New Shift
        Private mobjEmployeeLeaveEntry As LeaveEntry = New LeaveEntry
        Private mobjEmployeeSpecialEntry As SpecialEntry = New SpecialEntry
        Private mobjEmployeeHoliday As Holiday = New Holiday
        Private mobjEmployeeExtraHourshift As ExtraHourshift = New ExtraHourshift

        Public Property objEmployee() As Employee
            Get
                Return mobjEmployee
            End Get
            Set(ByVal value As Employee)
                mobjEmployee = value
            End Set
        End Property
        Public Property objEmployeeExtraHourshift() As ExtraHourshift
            Get
                Return mobjEmployeeExtraHourshift
            End Get
            Set(ByVal value As ExtraHourshift)
                mobjEmployeeExtraHourshift = value
            End Set
        End Property
        Public Property AttDate() As Date
            Get
                Return mAttDate
            End Get
            Set(ByVal value As Date)
                mAttDate = value
            End Set
        End Property
        Public Property objEmployeeHoliday() As Holiday
            Get
                Return mobjEmployeeHoliday
            End Get
            Set(ByVal value As Holiday)
                mobjEmployeeHoliday = value
            End Set
        End Property
        Public Property objEmployeeCategory() As Category
            Get
                Return mobjEmployeeCategory
            End Get
            Set(ByVal value As Category)
                mobjEmployeeCategory = value
            End Set
        End Property

        Public Property objEmployeeShift() As Shift
            Get
                Return mobjEmployeeShift
            End Get
            Set(ByVal value As Shift)
                mobjEmployeeShift = value
            End Set
        End Property


        ''' <summary>
        ''' LeaveEntry and ExtraHourshift are classes, so these getters return the stored reference
        ''' itself. Changes made through the returned object show up in this instance, and replacing
        ''' the object through the setter discards the one created at construction.
        ''' </summary>
        Public Property objEmployeeLeaveEntry() As LeaveEntry
            Get
                Return mobjEmployeeLeaveEntry
            End Get
            Set(ByVal value As LeaveEntry)
                mobjEmployeeLeaveEntry = value
            End Set
        End Property

        Public Property objEmployeeSpecialEntry() As SpecialEntry
            Get
                Return mobjEmployeeSpecialEntry
            End Get
            Set(ByVal value As SpecialEntry)
                mobjEmployeeSpecialEntry = value
            End Set
        End Property
    End Class
End Namespace
