''' <summary>
''' Creates the MariaDB database ebio (EBIO_DB names another) afresh, loads src/Database/schema.sql
''' into it, points the library at it by writing Settings.dat through SettingsManagement, and brings
''' the schema up to date once.
''' </summary>
Public Class DatabaseFixture
    Public Shared ReadOnly Database As String = If(Environment.GetEnvironmentVariable("EBIO_DB"), "ebio")

    Public Sub New()
        CreateDatabase(Database)
        WriteSettings()
        CompanyManagement.UpgradeSoftwareVersion()
    End Sub

    Public Shared Sub WriteSettings()
        Dim objError As New ErrorObj
        SettingsManagement.SaveSqlDBSettings("MySQL", "localhost", Database, "3306", "ebio", "ebio", objError)
        Assert.Equal("", objError.Message)
    End Sub

    ''' <summary>Drops the database if it is there, creates it and loads schema.sql (the 2.0 schema) into it.</summary>
    Public Shared Sub CreateDatabase(ByVal Name As String)
        Execute("drop database if exists " & Name, "information_schema")
        Execute("create database " & Name, "information_schema")
        Dim Schema As String = IO.File.ReadAllText(IO.Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "schema.sql"))
        For Each Statement As String In Schema.Split({";" & vbLf}, StringSplitOptions.RemoveEmptyEntries)
            If Statement.Trim() <> "" Then Execute(Statement, Name)
        Next
    End Sub

    ''' <summary>Runs SQL as the device server would, outside the library.</summary>
    Public Shared Sub Execute(ByVal Sql As String, Optional ByVal InDatabase As String = Nothing)
        Using objConnection As New Odbc.OdbcConnection("DRIVER={MySQL ODBC 8.1 ANSI Driver};SERVER=localhost;DATABASE=" & If(InDatabase, Database) & ";UID=ebio;PASSWORD=ebio;")
            objConnection.Open()
            Using objCommand As New Odbc.OdbcCommand(Sql, objConnection)
                objCommand.ExecuteNonQuery()
            End Using
        End Using
    End Sub

    Public Shared Function Query(ByVal Sql As String) As DataTable
        Query = New DataTable
        Using objAdapter As New Odbc.OdbcDataAdapter(Sql, "DRIVER={MySQL ODBC 8.1 ANSI Driver};SERVER=localhost;DATABASE=" & Database & ";UID=ebio;PASSWORD=ebio;")
            objAdapter.Fill(Query)
        End Using
    End Function
End Class

<CollectionDefinition("Database")>
Public Class DatabaseCollection
    Implements ICollectionFixture(Of DatabaseFixture)
End Class
