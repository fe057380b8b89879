' Stand-in for System.Data.OracleClient.OracleCommand, its parameters, reader and data adapter:
' each call is handed on to Npgsql; parameters are written :name in the SQL as for Oracle.
Namespace System.Data.OracleClient

    ''' <summary>
    ''' Passes each command, parameter, reader and adapter call to the matching Npgsql object held
    ''' inside, so the SQL runs on PostgreSQL. AddWithValue strips leading colons from the name and
    ''' sends a null value as DBNull.Value.
    ''' </summary>
    Public Class OracleCommand
        Implements IDisposable

        Friend ReadOnly mcmdPg As New Npgsql.NpgsqlCommand
        Private mcnnMate As OracleConnection
        Private ReadOnly mParameters As New OracleParameterCollection(Me)

        Public Sub New(ByVal cmdText As String, ByVal connection As OracleConnection)
            CommandText = cmdText
            Me.Connection = connection
        End Sub

        Public Property CommandText As String
            Get
                Return mcmdPg.CommandText
            End Get
            Set(ByVal value As String)
                mcmdPg.CommandText = value
            End Set
        End Property

        Public Property Connection As OracleConnection
            Get
                Return mcnnMate
            End Get
            Set(ByVal value As OracleConnection)
                mcnnMate = value
                mcmdPg.Connection = If(value Is Nothing, Nothing, value.mcnnPg)
            End Set
        End Property

        Public ReadOnly Property Parameters As OracleParameterCollection
            Get
                Return mParameters
            End Get
        End Property

        Public Function ExecuteReader() As OracleDataReader
            Return New OracleDataReader(mcmdPg.ExecuteReader())
        End Function

        Public Function ExecuteScalar() As Object
            Return mcmdPg.ExecuteScalar()
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return mcmdPg.ExecuteNonQuery()
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mcmdPg.Dispose()
        End Sub

    End Class

    Public Class OracleParameterCollection

        Private ReadOnly mCommand As OracleCommand

        Friend Sub New(ByVal command As OracleCommand)
            mCommand = command
        End Sub

        ''' <summary>Adds a value for :name in the SQL (the name may be given with or without the colon).</summary>
        Public Sub AddWithValue(ByVal parameterName As String, ByVal value As Object)
            mCommand.mcmdPg.Parameters.AddWithValue(parameterName.TrimStart(":"c), If(value, DBNull.Value))
        End Sub

    End Class

    Public Class OracleDataReader
        Implements IDisposable

        Private ReadOnly mrdrPg As Npgsql.NpgsqlDataReader

        Friend Sub New(ByVal reader As Npgsql.NpgsqlDataReader)
            mrdrPg = reader
        End Sub

        Public Function Read() As Boolean
            Return mrdrPg.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return mrdrPg(name)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return mrdrPg(i)
            End Get
        End Property

        Public Sub Close()
            mrdrPg.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mrdrPg.Dispose()
        End Sub

    End Class

    Public Class OracleDataAdapter

        Private ReadOnly mCommand As OracleCommand

        Public Sub New(ByVal selectCommand As OracleCommand)
            mCommand = selectCommand
        End Sub

        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Using adp As New Npgsql.NpgsqlDataAdapter(mCommand.mcmdPg)
                Return adp.Fill(dataTable)
            End Using
        End Function

    End Class

End Namespace
