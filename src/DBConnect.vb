''' <summary>
''' Opens one database connection per instance from a settings file and runs commands through it,
''' against SQL Server over OLE DB or MySQL over ODBC. The constructor reads Settings.dat, picks the
''' provider, sets DBType and opens either objOLEConnection or objODBCConnection. Every query method
''' takes an OleDbCommand built by the caller and branches on DBType. For MySQL it copies the text
''' and parameters into a new OdbcCommand bound to objODBCConnection; otherwise it binds the
''' caller's own command to objOLEConnection. UnloadDB closes and disposes whichever connection
''' DBType selects.
''' </summary>
Public Class DBConnect
    Public objOLEConnection As System.Data.OleDb.OleDbConnection
    Public objODBCConnection As System.Data.Odbc.OdbcConnection

    ''' <summary>
    ''' Starts as "MSSQL". The constructor changes it to "MYSQL" for any driver name other than the
    ''' two SQL Server ones, and every other method branches on this value.
    ''' </summary>
    Public DBType As String = "MSSQL"

    Public Sub New()

        ' Settings loading is skipped when either connection field already holds an open
        ' connection. Any error while checking is swallowed and loading goes ahead.
        Dim Loaded As Boolean
        Loaded = False
        Try
            If Not objOLEConnection Is Nothing Then
                If objOLEConnection.State = ConnectionState.Open Then
                    Loaded = True
                End If
            End If

            If Not objODBCConnection Is Nothing Then
                If objODBCConnection.State = ConnectionState.Open Then
                    Loaded = True
                End If
            End If
        Catch ex As Exception

        End Try

        If Loaded Then
            Exit Sub
        End If

        Dim DBServer As String
        Dim DBDatabase As String
        Dim DBUser As String
        Dim DBPassword As String
        Dim DBPort As String
        Dim DBDriver As String

        ' Settings.dat sits in the application base directory and is read line by line in a fixed
        ' order: driver, server, database, port, user, encrypted password. A missing line gives
        ' Nothing for that field, and a missing file makes OpenText throw out of the constructor.
        Using sr As IO.StreamReader = IO.File.OpenText(AppDomain.CurrentDomain.BaseDirectory() + "\Settings.dat")
            sr.BaseStream.Seek(0, IO.SeekOrigin.Begin)
            DBDriver = sr.ReadLine()
            DBServer = sr.ReadLine()
            DBDatabase = sr.ReadLine()
            DBPort = sr.ReadLine()
            DBUser = sr.ReadLine()
            ' The sixth line is passed through Utilities.Encryption64.Decrypt with the fixed key
            ' before it is used in a connection string.
            DBPassword = Utilities.Encryption64.Decrypt(sr.ReadLine(), "<encryption-key>")
            sr.Close()
        End Using

        ' Maps the driver name to an OLE DB provider: "MS SQL Server" uses sqloledb and "MS SQL
        ' Server (TLS)" uses msoledbsql. Any other text, including a blank line, selects MySQL
        ' over ODBC.
        If DBDriver = "MS SQL Server" Then
            DBDriver = "sqloledb"
        ElseIf DBDriver = "MS SQL Server (TLS)" Then
            DBDriver = "msoledbsql"
        Else
            DBDriver = "MYSQL"
            DBType = "MYSQL"
        End If


        Dim myConnectionString As String

        If DBDriver <> "MYSQL" Then

            ' Create the ConnectionString.
            If DBPort <> "Windows Authentication" Then
                ' For SQL Server the port line doubles as the authentication mode. Any value other
                ' than "Windows Authentication" uses the user name and password, and the port
                ' itself never goes into this string.
                myConnectionString = "Provider=" & DBDriver & ";" & _
                    "Server=" & DBServer & ";" & _
                    "database=" & DBDatabase & ";" & _
                    "uid=" & DBUser & ";" & _
                    "password=" & DBPassword & ""
            Else
                ' With Windows Authentication the user and password lines are still read, but they
                ' are ignored and integrated security is requested instead.
                myConnectionString = "Provider=" & DBDriver & ";" & _
                    "Server=" & DBServer & ";" & _
                    "database=" & DBDatabase & ";" & _
                    "Integrated Security  = true;" & _
                    "Integrated Security  = sspi "
            End If

            ' Pool limits and MultipleActiveResultSets are appended to both SQL Server forms; the
            ' MySQL string does not get them.
            myConnectionString += ";Min Pool Size=20; Max Pool Size=32767;Incr Pool Size=10; Decr Pool Size=5; MultipleActiveResultSets=True;"

            ' Create the Connection object.
            objOLEConnection = New System.Data.OleDb.OleDbConnection(myConnectionString)
            ' Open the Connection.
            objOLEConnection.Open()

        Else

            ' Create the ConnectionString.

            myConnectionString = "DRIVER={MySQL ODBC 8.1 ANSI Driver};" &
                "SERVER=" & DBServer & ";" &
                "Port=" & DBPort & ";" &
                "DATABASE=" & DBDatabase & ";" &
                "UID=" & DBUser & ";" &
                "PASSWORD=" & DBPassword & ";"

            ' Create the Connection object.
            objODBCConnection = New System.Data.Odbc.OdbcConnection(myConnectionString)
            ' Open the Connection.
            objODBCConnection.Open()

        End If


    End Sub

    ''' <summary>
    ''' Only the connection matching DBType is closed and disposed. If that field is Nothing or
    ''' Close/Dispose throws, the exception is swallowed and the field is set to Nothing, so calling
    ''' this again just repeats that path.
    ''' </summary>
    Public Sub UnloadDB()

        'Just close the db connextion and release its allocated memory

        If DBType = "MYSQL" Then

            Try
                If objODBCConnection.State <> ConnectionState.Closed Then
                    objODBCConnection.Close()
                End If
                objODBCConnection.Dispose()

            Catch ex As Exception
                objODBCConnection = Nothing

            End Try

        Else

            Try
                If objOLEConnection.State <> ConnectionState.Closed Then
                    objOLEConnection.Close()
                End If
                objOLEConnection.Dispose()

            Catch ex As Exception
                objOLEConnection = Nothing

            End Try

        End If

    End Sub

    ''' <summary>
    ''' Returns the SQL unchanged. Every command path runs its text through here before execution,
    ''' so a rewrite placed here would apply to both database types.
    ''' </summary>
    Private Function RefineQuery(ByVal SQLString As String) As String

        Return SQLString

    End Function

    ''' <summary>
    ''' Replaces every # with a single quote from the first "where" onward, matched
    ''' case-insensitively anywhere in the text, even inside a longer word. Text before it is kept
    ''' as is, so "SELECT a# FROM t WHERE n=#x#" becomes "SELECT a# FROM t WHERE n='x'". Without
    ''' "where" the string is returned unchanged.
    ''' </summary>
    Public Function ReplaceHashAfterWhere(ByVal str As String) As String

        Dim result As String = ""
        Dim WhereIndex As Integer = 0

        WhereIndex = str.ToLower.IndexOf("where")
        Dim PartA As String = ""
        Dim PartB As String = ""

        If WhereIndex > -1 Then
            PartA = str.Substring(0, WhereIndex)
            ' The length works out to str.Length minus WhereIndex, so PartB is the whole tail from
            ' "where" to the end.
            PartB = str.Substring(WhereIndex, str.Length - PartA.Length)
            result = PartA + PartB.Replace("#", "'")
        Else
            result = str
        End If

        Return result

    End Function

    ''' <summary>
    ''' Hands the command's "?" parameters, in their order, to the ODBC command that runs it.
    ''' </summary>
    Public Sub CopyParameters(ByVal objOleDbCommand As System.Data.OleDb.OleDbCommand, ByVal objMySqlCommand As Odbc.OdbcCommand)
        ' Only name and value are carried over, so AddWithValue infers each ODBC parameter type
        ' from the value rather than from the OleDb parameter's declared type.
        For Each objParameter As OleDb.OleDbParameter In objOleDbCommand.Parameters
            objMySqlCommand.Parameters.AddWithValue(objParameter.ParameterName, objParameter.Value)
        Next
    End Sub

    Public Sub MyExecuteNonQuery(
        ByVal objOleDbCommand As System.Data.OleDb.OleDbCommand)
        '------------------------------------------------------------
        '   Function will execute the OleDbCommand   
        '------------------------------------------------------------

        If DBType = "MYSQL" Then


            ' A fresh OdbcCommand is built on every call because the caller always supplies an
            ' OleDbCommand; it is disposed once execution succeeds.
            Dim objMySqlCommand As New Odbc.OdbcCommand
            objMySqlCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            CopyParameters(objOleDbCommand, objMySqlCommand)
            objMySqlCommand.CommandType = CommandType.Text
            ' A timeout of 0 lets the command wait without limit; every method here sets the same
            ' value.
            objMySqlCommand.CommandTimeout = 0
            objMySqlCommand.Connection = objODBCConnection
            ' Execution is tried up to three times. Only the third failure's exception reaches the
            ' caller, and the earlier ones are discarded.
            Try
                objMySqlCommand.ExecuteNonQuery()
            Catch ex As Exception
                Try
                    objMySqlCommand.ExecuteNonQuery()
                Catch ex2 As Exception
                    objMySqlCommand.ExecuteNonQuery()
                End Try

            End Try

            objMySqlCommand.Dispose()


        Else


            ' On SQL Server the caller's own command is rebound to the shared connection, so its
            ' Connection, CommandType and timeout stay changed after the call returns.
            objOleDbCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.CommandTimeout = 0
            objOleDbCommand.Connection = objOLEConnection

            Try
                objOleDbCommand.ExecuteNonQuery()
            Catch ex As Exception
                Try
                    objOleDbCommand.ExecuteNonQuery()
                Catch ex2 As Exception
                    objOleDbCommand.ExecuteNonQuery()
                End Try

            End Try


        End If


    End Sub


    ''' <summary>
    ''' DSSet is filled through a data adapter using the adapter's default table naming. Unlike the
    ''' execute methods, the fill is attempted once and any error propagates to the caller.
    ''' </summary>
    Public Sub MyFill(ByVal objOleDbCommand As System.Data.OleDb.OleDbCommand, ByRef DSSet As DataSet)
        '------------------------------------------------------------
        'Function will populate the  DataSet DSSet
        '------------------------------------------------------------

        If DBType = "MYSQL" Then

            Dim objMySqlCommand As New Odbc.OdbcCommand
            objMySqlCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            CopyParameters(objOleDbCommand, objMySqlCommand)
            objMySqlCommand.Connection = objODBCConnection
            objMySqlCommand.CommandType = CommandType.Text
            objMySqlCommand.CommandTimeout = 0

            Dim objMySqlDataAdapter As New Odbc.OdbcDataAdapter
            objMySqlDataAdapter.SelectCommand = objMySqlCommand
            ' Fill opens and closes the connection itself only when it finds it closed. Here it is
            ' normally already open from the constructor, so it stays open afterwards.
            objMySqlDataAdapter.Fill(DSSet)

            objMySqlCommand.Dispose()

        Else

            objOleDbCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            objOleDbCommand.Connection = objOLEConnection
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.CommandTimeout = 0


            Dim objOleDbDataAdapter As New OleDb.OleDbDataAdapter
            objOleDbDataAdapter.SelectCommand = objOleDbCommand
            objOleDbDataAdapter.Fill(DSSet)


        End If

    End Sub

    ''' <summary>
    ''' Follows the same flow as MyFill but loads rows into the single DataTable the caller passes.
    ''' </summary>
    Public Sub MyTableFill(
    ByVal objOleDbCommand As System.Data.OleDb.OleDbCommand,
    ByRef objDataTable As DataTable)
        '------------------------------------------------------------
        'Function will populate the  DataTable objDataTable
        '------------------------------------------------------------

        If DBType = "MYSQL" Then

            Dim objMySqlCommand As New Odbc.OdbcCommand
            objMySqlCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            CopyParameters(objOleDbCommand, objMySqlCommand)
            objMySqlCommand.Connection = objODBCConnection
            objMySqlCommand.CommandType = CommandType.Text
            objMySqlCommand.CommandTimeout = 0

            Dim objMySqlDataAdapter As New Odbc.OdbcDataAdapter
            objMySqlDataAdapter.SelectCommand = objMySqlCommand
            objMySqlDataAdapter.Fill(objDataTable)

            objMySqlCommand.Dispose()

        Else

            ' CommandType is not set on this path, so the caller's setting on the command is used
            ' as is.
            objOleDbCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            objOleDbCommand.Connection = objOLEConnection
            objOleDbCommand.CommandTimeout = 0
            Dim objOleDbDataAdapter As New OleDb.OleDbDataAdapter
            objOleDbDataAdapter.SelectCommand = objOleDbCommand
            objOleDbDataAdapter.Fill(objDataTable)

        End If

    End Sub


    ''' <summary>
    ''' The scalar is converted to String. A query that returns no row, or a database null such as
    ''' an aggregate over no rows, gives Nothing, not the "0" default.
    ''' </summary>
    Public Function MyExecuteScalar(
    ByVal objOleDbCommand As System.Data.OleDb.OleDbCommand) As String
        '------------------------------------------------------------
        '   Function will execute the OleDbCommand Query to get the 
        '   value
        '------------------------------------------------------------

        Dim ReturnVal As Object = "0"

        ' The MySQL and SQL Server branches use the same three-attempt retry. Whatever the last
        ' successful attempt returns replaces the initial "0".
        If DBType = "MYSQL" Then


            Dim objMySqlCommand As New Odbc.OdbcCommand
            objMySqlCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            CopyParameters(objOleDbCommand, objMySqlCommand)
            objMySqlCommand.CommandType = CommandType.Text
            objMySqlCommand.CommandTimeout = 0
            objMySqlCommand.Connection = objODBCConnection
            Try
                ReturnVal = objMySqlCommand.ExecuteScalar()
            Catch ex As Exception

                Try
                    ReturnVal = objMySqlCommand.ExecuteScalar()
                Catch ex2 As Exception
                    ReturnVal = objMySqlCommand.ExecuteScalar()
                End Try


            End Try


        Else


            objOleDbCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            objOleDbCommand.Connection = objOLEConnection
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.CommandTimeout = 0

            Try
                ReturnVal = objOleDbCommand.ExecuteScalar()
            Catch ex As Exception

                Try
                    ReturnVal = objOleDbCommand.ExecuteScalar()
                Catch ex2 As Exception
                    ReturnVal = objOleDbCommand.ExecuteScalar()
                End Try

            End Try


        End If

        Return If(IsDBNull(ReturnVal), Nothing, ReturnVal)


    End Function


    ''' <summary>
    ''' This overload serves existence checks: the scalar, typically a count, is compared with 0 by
    ''' late binding. For example, a count of 3 gives True and a count of 0 gives False.
    ''' </summary>
    Public Sub MyExecuteScalar(
       ByVal objOleDbCommand As System.Data.OleDb.OleDbCommand, ByRef Result As Boolean)
        '------------------------------------------------------------
        '   Function will execute the OleDbCommand Query to get the 
        '   value into Result, used when checking record exists
        '   or not.
        '------------------------------------------------------------

        Result = False

        If DBType = "MYSQL" Then

            Dim objMySqlCommand As New Odbc.OdbcCommand
            objMySqlCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            CopyParameters(objOleDbCommand, objMySqlCommand)
            objMySqlCommand.CommandType = CommandType.Text
            objMySqlCommand.CommandTimeout = 0
            objMySqlCommand.Connection = objODBCConnection
            Try
                ' Result is set to False before any attempt, so a zero or negative scalar leaves
                ' it False. Failures retry up to three times, as in the other execute methods.
                Result = objMySqlCommand.ExecuteScalar() > 0
            Catch ex As Exception

                Try
                    Result = objMySqlCommand.ExecuteScalar() > 0
                Catch ex2 As Exception
                    Result = objMySqlCommand.ExecuteScalar() > 0

                End Try

            End Try


        Else

            objOleDbCommand.CommandText = RefineQuery(objOleDbCommand.CommandText)
            objOleDbCommand.Connection = objOLEConnection
            objOleDbCommand.CommandType = CommandType.Text
            objOleDbCommand.CommandTimeout = 0
            Try
                Result = objOleDbCommand.ExecuteScalar() > 0
            Catch ex As Exception

                Try
                    Result = objOleDbCommand.ExecuteScalar() > 0
                Catch ex2 As Exception
                    Result = objOleDbCommand.ExecuteScalar() > 0
                End Try
            End Try

        End If

    End Sub


End Class
