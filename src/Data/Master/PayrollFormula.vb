' Stores a payroll formula as an id, a name and its text in FormulaValue. The properties only
' store and return these values, and the class neither parses nor evaluates the formula, so text
' that is not a valid formula is stored without error.
Namespace Data.Master
Public Class PayrollFormula

    Private mPayrollFormulaId As Integer
    Private mFormulaName As String
    Private mFormulaValue As String

#Region "Properties"

    Public Property PayrollFormulaId() As Integer
        Get
            Return mPayrollFormulaId
        End Get
        Set(ByVal value As Integer)
            mPayrollFormulaId = value
        End Set
    End Property

    Public Property FormulaName() As String
        Get
            Return mFormulaName
        End Get
        Set(ByVal value As String)
            mFormulaName = value
        End Set
    End Property

    Public Property FormulaValue() As String
        Get
            Return mFormulaValue
        End Get
        Set(ByVal value As String)
            mFormulaValue = value
        End Set
    End Property
#End Region

End Class

End Namespace
