' Stand-in for System.Data.OleDb, compiled into the library off Windows only (see the vbproj):
' Mono's OleDb is not implemented. It carries command text and "?" parameters, which is all the
' MYSQL path reads. There is no SQL Server here, so whatever would talk to one says so and throws.
Namespace Global.System.Data.OleDb

    Friend Module StandIn
        Friend Const NoSqlServer As String = "No SQL Server is here: OleDb is a stand-in on this platform."
    End Module

    Public Class OleDbParameter
        Public ParameterName As String
        Public Value As Object
    End Class

    Public Class OleDbParameterCollection
        Inherits Collections.Generic.List(Of OleDbParameter)

        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As OleDbParameter
            Dim objParameter As New OleDbParameter With {.ParameterName = parameterName, .Value = value}
            Add(objParameter)
            Return objParameter
        End Function
    End Class

    Public Class OleDbConnection
        Implements IDisposable

        ''' <summary>
        ''' The connection string is discarded here, unlike the library's constructor, which keeps
        ''' it in ConnectionString.
        ''' </summary>
        Public Sub New(ByVal connectionString As String)
        End Sub

        ''' <summary>
        ''' State is fixed at Closed, whereas the library's connection reports Open after a
        ''' successful Open.
        ''' </summary>
        Public ReadOnly Property State As ConnectionState
            Get
                Return ConnectionState.Closed
            End Get
        End Property

        Public Sub Open()
            Throw New NotSupportedException(NoSqlServer)
        End Sub

        Public Sub Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public Class OleDbCommand
        Implements IDisposable

        Public CommandText As String
        Public CommandType As CommandType = CommandType.Text
        Public CommandTimeout As Integer
        Public Connection As OleDbConnection
        Public ReadOnly Parameters As New OleDbParameterCollection

        Public Sub New()
        End Sub

        Public Sub New(ByVal cmdText As String)
            CommandText = cmdText
        End Sub

        Public Function ExecuteNonQuery() As Integer
            Throw New NotSupportedException(NoSqlServer)
        End Function

        Public Function ExecuteScalar() As Object
            Throw New NotSupportedException(NoSqlServer)
        End Function

        Public Function ExecuteReader() As OleDbDataReader
            Throw New NotSupportedException(NoSqlServer)
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
        End Sub
    End Class

    Public MustInherit Class OleDbDataReader
        Inherits Common.DbDataReader
    End Class

    Public Class OleDbDataAdapter
        Public SelectCommand As OleDbCommand

        Public Function Fill(ByVal dataSet As DataSet) As Integer
            Throw New NotSupportedException(NoSqlServer)
        End Function

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Throw New NotSupportedException(NoSqlServer)
        End Function
    End Class

End Namespace
