' Stand-in for System.Data.OracleClient.OracleConnection: no Oracle client can be had here, so the
' connection is a PostgreSQL connection through Npgsql (the connection string is Npgsql's).
Namespace System.Data.OracleClient

    Public Class OracleConnection
        Implements IDisposable

        Friend ReadOnly mcnnPg As New Npgsql.NpgsqlConnection

        Public Sub New()
        End Sub

        Public Sub New(ByVal connectionString As String)
            Me.ConnectionString = connectionString
        End Sub

        Public Property ConnectionString As String
            Get
                Return mcnnPg.ConnectionString
            End Get
            Set(ByVal value As String)
                mcnnPg.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State As ConnectionState
            Get
                Return mcnnPg.State
            End Get
        End Property

        Public Sub Open()
            mcnnPg.Open()
        End Sub

        Public Sub Close()
            mcnnPg.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mcnnPg.Dispose()
        End Sub

    End Class

End Namespace
