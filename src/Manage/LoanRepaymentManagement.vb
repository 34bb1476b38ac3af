Imports eBioServerLibrary.Utilities.CommonFunctions
Imports eBioServerLibrary.Data.Common

Namespace Manage

Public Class LoanRepaymentManagement
    Inherits DatabaseConnection

    ''' <summary>
    ''' Validation runs before any database access; a non-empty message exits with nothing written.
    ''' On success, the new row's id is written back into objLoanRepayment.LoanRepaymentId.
    ''' </summary>
    Public Shared Sub AddLoanRepayment(ByRef objLoanRepayment As eBioServerLibrary.Data.Master.LoanRepayment, ByRef objError As ErrorObj)

        objError.Message = ValidateLoanRepayment(objLoanRepayment)
        If Not objError.Message = "" Then Exit Sub

        Try

            setupDB()
            Dim ObjReader As IDataReader
            Dim Command As OleDb.OleDbCommand

            ' TotalAmount is text, so it goes through CDbl and is then written with
            ' InvariantCulture. CInt turns IsAutoDeduct True into -1 and False into 0, and
            ' doubling quotes turns it's into it''s.
            Command = New OleDb.OleDbCommand("Insert into LoanRepayments(LoanId,RepaymentMonth,RepaymentYear,TotalAmount,IsAutoDeduct,Remarks)" & _
                                             " values(" & _
                                             objLoanRepayment.LoanId & "," & _
                                             CInt(objLoanRepayment.RepaymentMonth) & "," & _
                                             CInt(objLoanRepayment.RepaymentYear) & "," & _
                                             CDbl(objLoanRepayment.TotalAmount).ToString(Globalization.CultureInfo.InvariantCulture) & "," & _
                                             CInt(objLoanRepayment.IsAutoDeduct) & ",'" & _
                                             Replace(objLoanRepayment.Remarks, "'", "''") & "')")

            MyExecuteNonQuery(Command)

            ' last_insert_id() is per connection, so another client's insert in between does not
            ' change the id read back here.
            If objConnection.DBType = "MYSQL" Then
                Command = New OleDb.OleDbCommand("select last_insert_id()")
            Else
                ' For other database types, the highest LoanRepaymentId in the table is read back
                ' as the new row's id.
                Command = New OleDb.OleDbCommand("Select max(LoanRepaymentId) From LoanRepayments")
            End If
            ObjReader = MyExecuteReader(Command)

            If ObjReader.Read Then
                ' Column 0 is the only column either query returns. If no row comes back,
                ' LoanRepaymentId is left unchanged.
                objLoanRepayment.LoanRepaymentId = ObjReader(0)
            End If

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB()
        End Try

    End Sub

    Public Shared Sub UpdateLoanRepayment(ByRef objLoanRepayment As eBioServerLibrary.Data.Master.LoanRepayment, ByRef objError As ErrorObj)

        ' Uses the same validation as AddLoanRepayment, so an empty or non-numeric amount stops
        ' the update before setupDB is called.
        objError.Message = ValidateLoanRepayment(objLoanRepayment)
        If Not objError.Message = "" Then Exit Sub

        Try

            setupDB()

            Dim Command As OleDb.OleDbCommand

            ' Every column except the key is overwritten from the object, so fields the caller
            ' left unset are written as they stand. The row to change is picked by
            ' LoanRepaymentId.
            Command = New OleDb.OleDbCommand("Update LoanRepayments set LoanId=  " & objLoanRepayment.LoanId & _
                                             ",RepaymentMonth=" & CInt(objLoanRepayment.RepaymentMonth) & _
                                             ",RepaymentYear=" & CInt(objLoanRepayment.RepaymentYear) & _
                                             ",TotalAmount=" & CDbl(objLoanRepayment.TotalAmount).ToString(Globalization.CultureInfo.InvariantCulture) & _
                                             ",IsAutoDeduct=" & CInt(objLoanRepayment.IsAutoDeduct) & _
                                             ",Remarks='" & Replace(objLoanRepayment.Remarks, "'", "''") & _
                                             "'where LoanRepaymentId=" & objLoanRepayment.LoanRepaymentId)

            MyExecuteNonQuery(Command)

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB()

        End Try

    End Sub


    ''' <summary>
    ''' Removes one repayment by id. LoanRepaymentId is passed ByRef but is not changed here.
    ''' </summary>
    Public Shared Sub DeleteLoanRepayment(ByRef LoanRepaymentId As Integer, ByRef objError As ErrorObj)

        Try

            setupDB()
            Dim Command As OleDb.OleDbCommand
            Command = New OleDb.OleDbCommand("Delete from LoanRepayments where LoanRepaymentId=" & LoanRepaymentId)
            MyExecuteNonQuery(Command)

        Catch ex As Exception
            objError.Message = ex.Message

        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns every repayment whose LoanId matches, in the order the database returns them.
    ''' </summary>
    Public Shared Sub GetLoanRepaymentsByLoanId(ByVal LoanId As Integer, ByRef ObjDataview As DataView, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim Command As New OleDb.OleDbCommand
            Command.CommandText = "select * " & _
                                  "from LoanRepayments " & _
                                  "where LoanId=" & LoanId

            Dim ds As New DataSet()
            MyFill(Command, ds)
            ObjDataview = ds.Tables(0).DefaultView
        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Reads the row named by ObjLoanRepayment.LoanRepaymentId into the same object. When no row
    ''' matches, the object is left as it was and no error is set.
    ''' </summary>
    Public Shared Sub GetLoanRepaymentDetailsById(ByRef ObjLoanRepayment As eBioServerLibrary.Data.Master.LoanRepayment, ByRef objError As ErrorObj)
        Try
            setupDB()
            Dim Command As New OleDb.OleDbCommand
            Command.CommandText = "select * " & _
                                  "from LoanRepayments " & _
                                  "where LoanRepaymentId= " & ObjLoanRepayment.LoanRepaymentId

            Dim ObjReader As IDataReader
            ObjReader = MyExecuteReader(Command)

            If ObjReader.Read Then
                ' The value is converted to text and then to Integer, so a numeric column of any
                ' width ends up as Integer.
                ObjLoanRepayment.LoanId = CInt(CStr(ObjReader("LoanId")))
                ObjLoanRepayment.Remarks = ObjReader("Remarks")
                ' TotalAmount is kept as text of the Double, which matches ValidateLoanRepayment
                ' checking it as a string.
                ObjLoanRepayment.TotalAmount = CStr(CDbl(ObjReader("TotalAmount")))
                ObjLoanRepayment.RepaymentMonth = ObjReader("RepaymentMonth")
                ObjLoanRepayment.RepaymentYear = ObjReader("RepaymentYear")
                ObjLoanRepayment.IsAutoDeduct = ObjReader("IsAutoDeduct")

            End If

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub

    ''' <summary>
    ''' Returns "" when the amount is valid, otherwise the first failing message. The empty check
    ''' comes before the numeric check, so an empty amount gets the "Please enter" message.
    ''' </summary>
    Public Shared Function ValidateLoanRepayment(ByVal objLoanRepayment As eBioServerLibrary.Data.Master.LoanRepayment) As String

        If objLoanRepayment.TotalAmount = "" Then
            Return "Please enter LoanRepayment Amount."
        End If

        If Not ValidateNumeric(objLoanRepayment.TotalAmount) Then
            Return "LoanRepayment Amount should be Numeric only."
        End If

        Return ""

    End Function


    Public Shared Sub GetLoanRepaymentsWithFilterExpression(ByRef ObjDataview As DataView, ByVal FilterExpression As String, ByRef objError As ErrorObj)
        Try
            setupDB()

            Dim Command As New OleDb.OleDbCommand
            ' FilterExpression is placed after where exactly as given. It must be a non-empty
            ' condition on the columns of vw_LoanRepayment, since an empty one leaves the query
            ' ending in where, and the resulting exception goes to objError.
            Command.CommandText = "select *  " & _
                                  "From ( " & vw_LoanRepayment & " )  a " & _
                                  "where " & FilterExpression

            Dim ds As New DataSet()
            MyFill(Command, ds)
            ObjDataview = ds.Tables(0).DefaultView

        Catch ex As Exception
            objError.Message = ex.Message
        Finally
            UnloadDB()
        End Try
    End Sub



End Class

End Namespace
