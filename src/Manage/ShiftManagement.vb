' Reads and saves monthly shift rosters held in ShiftSchedule, where each row is keyed by
' EmployeeId and Date and carries one short shift code per day in Day1 to Day31. GetShiftSchedule
' joins working employees to the roster row for one month and hands the result back as a DataView.
' UpdateShiftSchedule first runs ValidateShiftSchedule, then looks for an existing row for the
' same employee and date and either inserts or updates it. Every query uses positional OleDb
' markers filled through AddParameters, so the order of added values must match the order of ?
' marks in the SQL text. Each public database method creates its own DBConnect and releases it
' with UnloadDB in a Finally block.
Imports System.Data.OleDb
Namespace Manage
Public Class ShiftManagement
	Inherits DatabaseConnection


	''' <summary>
	''' The rows come back through the ByRef objdataview. The function has no declared return type
	''' and returns False when an exception is caught and "" on success, with the message placed in
	''' objError. The month date is built as Year-Month-01 from the strings exactly as passed,
	''' without padding, so Year "2024" and Month "03" bind "2024-03-01".
	''' </summary>
	Public Shared Function GetShiftSchedule(ByRef objdataview As DataView, ByVal LocationId As String, ByVal UserLocation As String, ByVal UserId As String, ByVal Month As String, ByVal Year As String, ByRef objError As Data.Common.ErrorObj, Optional ByVal AscDesc As String = " asc")
		Dim objDBConnect As New DBConnect
		Try
			Dim objOleDbCommand As New OleDbCommand
			' The left outer join keeps working employees who have no roster row for the month,
			' with their ShiftSchedule columns null. EmployeeId1 is taken from Employees so the id
			' is present even then. The inner join drops employees whose AttendanceLocationId
			' matches no Locations row.
			objOleDbCommand.CommandText = "select Employees.EmployeeId as EmployeeId1, EmployeeName,EmployeeCode, ShiftSchedule.*, Locations.Code as AttendanceLocation from Employees left " &
										   "outer join ShiftSchedule on (Employees.EmployeeId = ShiftSchedule.EmployeeId and ShiftSchedule.Date=?) " &
										   "inner join Locations on Employees.AttendanceLocationId=Locations.Id where Employees.WorkStatus='w' "
			' This value binds the ? inside the join condition, which is the first marker in the
			' text, so it must be added before any filter value appended below.
			AddParameters(objOleDbCommand, Year & "-" & Month & "-01")
			' LocationId "0" means no single location. Either way a non-empty UserLocation
			' limits rows to the locations listed for UserId. When neither is set, every working
			' employee is returned.
			If LocationId <> "0" Then
				' The clause and its value are appended together, which keeps text order and
				' parameter order in step.
				objOleDbCommand.CommandText += " and  AttendanceLocationId =? "
				AddParameters(objOleDbCommand, LocationId)
			End If
			' Only whether UserLocation is empty is tested and its content is never read. In VB a
			' Nothing string compares equal to "", so Nothing behaves like empty and adds no
			' filter.
			If UserLocation <> "" Then
				objOleDbCommand.CommandText += " and  AttendanceLocationId in (select LocationId from UserLocations where UserId=? ) "
				AddParameters(objOleDbCommand, UserId)
			End If
			' Only "desc", after trimming and lowercasing, gives descending order. Any other
			' value, including the default " asc", gives an empty suffix and the database's
			' ascending default. For example, " DESC " becomes " desc".
			Dim Direction As String = If(Trim(AscDesc).ToLower = "desc", " desc", "")
			' Both sort keys get the same direction, so rows order by StringCode first and then by
			' NumericCode within equal StringCode values.
			objOleDbCommand.CommandText += "  order by StringCode" & Direction & ",NumericCode" & Direction
			Dim objDataSet As New DataSet
			objDBConnect.MyFill(objOleDbCommand, objDataSet)
			' Only the first table of the filled DataSet is exposed, as its DefaultView.
			objdataview = objDataSet.Tables(0).DefaultView
		Catch objException As Exception
			' objError must already be an instance, since setting Message on Nothing would throw
			' out of the Catch block.
			objError.Message = objException.Message
			Return False
		Finally
			' This runs on every path, including after Return False, so the connection is released
			' whether or not the fill succeeded.
			objDBConnect.UnloadDB()
		End Try
		Return ""
	End Function

	''' <summary>
	''' The outcome is reported only through objErrorObj.Message: "" after a successful save, a
	''' validation text, or an exception message. With ForValidation set to True, the input is only
	''' validated and nothing is written.
	''' </summary>
	Public Shared Sub UpdateShiftSchedule(ByVal objShiftSchedule As Data.Master.ShiftSchedule, ByRef objErrorObj As Data.Common.ErrorObj, Optional ByVal ForValidation As Boolean = False)
		Dim objDBConnect = New DBConnect
		Dim strSQLQuery As String
		Dim strValues() As String
		Try

			' Assigning the validation result first also clears any message left on objErrorObj by
			' an earlier call.
			objErrorObj.Message = ValidateShiftSchedule(objShiftSchedule)
			' A validation failure stops before any query runs, so nothing is read or written.
			If objErrorObj.Message <> "" Then objDBConnect.UnloadDB() : Exit Sub
			If ForValidation = True Then objDBConnect.UnloadDB() : Exit Sub

			Dim objOleDbCommand As OleDbCommand
			Dim objDataTable = New DataTable
			' This lookup decides between INSERT and UPDATE. Appending "" turns a Nothing
			' EmployeeId or ShiftDate into "" and converts other values to their string form.
			strSQLQuery = "select EmployeeId from ShiftSchedule where  EmployeeId = ? and Date=?"
			objOleDbCommand = New OleDbCommand(strSQLQuery)
			AddParameters(objOleDbCommand, objShiftSchedule.EmployeeId & "", objShiftSchedule.ShiftDate & "")
			objDBConnect.MyTableFill(objOleDbCommand, objDataTable)
			' Zero matching rows leads to an insert. One or more matching rows leads to the update
			' below, which touches every row with that EmployeeId and Date.
			If objDataTable.Rows.Count = 0 Then
				' The column list runs Date, EmployeeId, then Day31 down to Day1. There are 33
				' markers (five groups of six plus three), one for each column.
				strSQLQuery = "INSERT INTO ShiftSchedule(Date,EmployeeId,Day31,Day30,Day29,Day28,Day27,Day26,Day25,Day24,Day23,Day22,Day21,Day20,Day19,Day18,Day17,Day16,Day15,Day14,Day13,Day12,Day11,Day10,Day9,Day8,Day7,Day6,Day5,Day4,Day3,Day2,Day1) VALUES (" & _
							"?,?,?,?,?,?," & _
							"?,?,?,?,?,?," & _
							"?,?,?,?,?,?," & _
							"?,?,?,?,?,?," & _
							"?,?,?,?,?,?," & _
							"?,?,?)"
				' The values must follow the INSERT column order exactly, with the two keys first
				' and then Day31 down to Day1, or codes would land in the wrong days.
				strValues = New String() { _
							objShiftSchedule.ShiftDate & "", objShiftSchedule.EmployeeId & "", objShiftSchedule.Day31, objShiftSchedule.Day30, objShiftSchedule.Day29, objShiftSchedule.Day28, _
							objShiftSchedule.Day27, objShiftSchedule.Day26, objShiftSchedule.Day25, objShiftSchedule.Day24, objShiftSchedule.Day23, objShiftSchedule.Day22, _
							objShiftSchedule.Day21, objShiftSchedule.Day20, objShiftSchedule.Day19, objShiftSchedule.Day18, objShiftSchedule.Day17, objShiftSchedule.Day16, _
							objShiftSchedule.Day15, objShiftSchedule.Day14, objShiftSchedule.Day13, objShiftSchedule.Day12, objShiftSchedule.Day11, objShiftSchedule.Day10, _
							objShiftSchedule.Day9, objShiftSchedule.Day8, objShiftSchedule.Day7, objShiftSchedule.Day6, objShiftSchedule.Day5, objShiftSchedule.Day4, _
							objShiftSchedule.Day3, objShiftSchedule.Day2, objShiftSchedule.Day1}
			Else
				' The 31 SET markers come first and the two key markers come last, which is the
				' reverse of the INSERT layout, for 33 markers in total.
				strSQLQuery = "UPDATE ShiftSchedule SET Day31 = ?,Day30 = ?,Day29 = ?,Day28 = ?," & _
							"Day27 = ?,Day26 = ?,Day25 = ?,Day24 = ?,Day23 = ?," & _
							"Day22 = ?,Day21 = ?,Day20 = ?,Day19 = ?,Day18 = ?," & _
							"Day17 = ?,Day16 = ?,Day15 = ?,Day14 = ?,Day13 = ?," & _
							"Day12 = ?,Day11 = ?,Day10 = ?,Day9 = ?,Day8 = ?," & _
							"Day7 = ?,Day6 = ?,Day5 = ?,Day4 = ?,Day3 = ?," & _
							"Day2 = ?,Day1 = ? WHERE EmployeeId=? and Date=?"
				' The keys are placed at the end here so they bind to the WHERE clause markers.
				strValues = New String() { _
							objShiftSchedule.Day31, objShiftSchedule.Day30, objShiftSchedule.Day29, objShiftSchedule.Day28, _
							objShiftSchedule.Day27, objShiftSchedule.Day26, objShiftSchedule.Day25, objShiftSchedule.Day24, objShiftSchedule.Day23, _
							objShiftSchedule.Day22, objShiftSchedule.Day21, objShiftSchedule.Day20, objShiftSchedule.Day19, objShiftSchedule.Day18, _
							objShiftSchedule.Day17, objShiftSchedule.Day16, objShiftSchedule.Day15, objShiftSchedule.Day14, objShiftSchedule.Day13, _
							objShiftSchedule.Day12, objShiftSchedule.Day11, objShiftSchedule.Day10, objShiftSchedule.Day9, objShiftSchedule.Day8, _
							objShiftSchedule.Day7, objShiftSchedule.Day6, objShiftSchedule.Day5, objShiftSchedule.Day4, objShiftSchedule.Day3, _
							objShiftSchedule.Day2, objShiftSchedule.Day1, objShiftSchedule.EmployeeId & "", objShiftSchedule.ShiftDate & ""}
			End If
			' A fresh command is built for the write so the two parameters from the existence
			' check are not carried over.
			objOleDbCommand = New OleDbCommand(strSQLQuery)
			' The array is passed straight to the ParamArray, so each element becomes one
			' positional parameter in array order.
			AddParameters(objOleDbCommand, strValues)
			objDBConnect.MyExecuteNonQuery(objOleDbCommand)
		Catch objexception As Exception
			' Any failure in the lookup or the write is turned into a message rather than
			' rethrown, so callers must check Message to detect it.
			objErrorObj.Message = objexception.Message
			Exit Sub
		Finally
			objDBConnect.UnloadDB()
		End Try
	End Sub

	''' <summary>
	''' OleDb ignores the "?" parameter names and binds by position, so values must be added in the
	''' same order as the markers appear. A Nothing value is stored as an empty string, not as
	''' DBNull.
	''' </summary>
	Private Shared Sub AddParameters(ByVal objOleDbCommand As OleDbCommand, ByVal ParamArray Values() As String)
		For Each Value As String In Values
			objOleDbCommand.Parameters.AddWithValue("?", If(Value, ""))
		Next
	End Sub

	''' <summary>
	''' Checks Day1 through Day31 in order and returns the first failing message, or "" when every
	''' day passes. For each day the length test runs before the character test. Codes of up to two
	''' characters pass the length test, so "AB" passes and "ABC" fails. Len of Nothing is 0, so
	''' unset days pass the length test.
	''' </summary>
	Public Shared Function ValidateShiftSchedule(ByVal objShiftSchedule As Data.Master.ShiftSchedule) As String

		If Len(objShiftSchedule.Day1) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day1) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day2) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day2) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day3) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day3) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day4) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day4) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day5) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day5) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day6) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day6) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day7) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day7) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day8) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day8) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day9) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day9) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day10) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day10) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day11) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day11) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day12) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day12) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day13) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day13) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day14) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day14) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day15) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day15) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day16) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day16) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day17) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day17) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day18) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day18) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day19) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day19) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day20) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day20) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day21) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day21) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day22) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day22) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day23) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day23) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day24) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day24) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day25) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day25) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day26) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day26) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day27) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day27) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day28) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day28) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day29) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day29) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day30) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day30) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		ElseIf Len(objShiftSchedule.Day31) > 2 Then
			Return "Please enter Shift Code with less than 2 characters."
		ElseIf Utilities.CommonFunctions.CheckSpecialCharacters(objShiftSchedule.Day31) = True Then
			Return "Special characters are not allowed. [  ] ' ! @ % #"
		End If
		' UpdateShiftSchedule treats only this empty result as valid.
		Return ""
	End Function




End Class
End Namespace
