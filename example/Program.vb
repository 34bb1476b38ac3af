Imports eBioServerLibrary.Data.Common
Imports eBioServerLibrary.Data.Master
Imports eBioServerLibrary.Manage

Module Program
    Sub Main()
        Dim objError As New ErrorObj
        SettingsManagement.SaveSqlDBSettings("MySQL", "localhost", "ebio", "3306", "ebio", "ebio", objError)
        CompanyManagement.UpgradeSoftwareVersion()

        For Each Code As String In {"HQ", "PLANT-2"}
            ' Both locations are added with Id "0", the same value the tests pass when adding a
            ' record.
            LocationManagement.AddUpdateLocation(New Location With {.Id = "0", .Code = Code, .Description = Code & " site"}, objError)
        Next

        Dim objLocations As New DataTable
        LocationManagement.GetLocations(objLocations, objError)
        For Each Row As DataRow In objLocations.Rows
            Console.WriteLine(Row("Id") & "  " & Row("Code") & "  " & Row("Description"))
        Next
        ' One ErrorObj is shared by every call above, so its Message is read only once, after all
        ' of them.
        If objError.Message <> "" Then Console.WriteLine(objError.Message)
    End Sub
End Module
