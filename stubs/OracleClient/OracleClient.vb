' Stand-in for System.Data.OracleClient: no Oracle server can be had here, so every call is
' handed on to Npgsql against the local PostgreSQL server that stubs/pg-setup.sh prepares.
' It holds only the classes and members the program calls. Column names come back upper-cased,
' as Oracle returns them.
Imports Npgsql

Namespace System.Data.OracleClient

    Public Class OracleConnection
        Implements IDisposable

        Friend mcnn As NpgsqlConnection

        Public Sub New()
            mcnn = New NpgsqlConnection()
        End Sub

        Public Sub New(ByVal connectionString As String)
            mcnn = New NpgsqlConnection(connectionString)
        End Sub

        Public Property ConnectionString() As String
            Get
                Return mcnn.ConnectionString
            End Get
            Set(ByVal value As String)
                mcnn.ConnectionString = value
            End Set
        End Property

        Public ReadOnly Property State() As ConnectionState
            Get
                Return mcnn.State
            End Get
        End Property

        Public Sub Open()
            ' Every failure here comes back as an OracleException, even opening a connection that
            ' is already open, where System.Data.OracleClient throws InvalidOperationException.
            Try
                mcnn.Open()
            Catch ex As Exception
                Throw New OracleException(ex.Message, ex)
            End Try
        End Sub

        Public Sub Close()
            mcnn.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mcnn.Dispose()
        End Sub
    End Class

    ''' <summary>
    ''' This class carries only a message and an inner exception. The real OracleException also has
    ''' a Code holding the Oracle error number, and it has no public constructor.
    ''' </summary>
    Public Class OracleException
        Inherits Exception

        Public Sub New(ByVal message As String, ByVal inner As Exception)
            MyBase.New(message, inner)
        End Sub
    End Class

    Public Class OracleParameterCollection
        Friend mcol As NpgsqlParameterCollection

        ''' <summary>Oracle names parameters :NAME in the SQL; the name is given without the colon.</summary>
        Public Function AddWithValue(ByVal parameterName As String, ByVal value As Object) As Object
            ' This returns the Npgsql parameter typed as Object, not an OracleParameter. It also
            ' turns Nothing into DBNull before handing the value on.
            Return mcol.AddWithValue(parameterName.TrimStart(":"c), If(value, DBNull.Value))
        End Function
    End Class

    Public Class OracleCommand
        Implements IDisposable

        Friend mcmd As NpgsqlCommand
        Private mcol As New OracleParameterCollection

        Public Sub New(ByVal cmdText As String, ByVal connection As OracleConnection)
            mcmd = New NpgsqlCommand(cmdText, connection.mcnn)
            mcol.mcol = mcmd.Parameters
        End Sub

        Public ReadOnly Property Parameters() As OracleParameterCollection
            Get
                Return mcol
            End Get
        End Property

        Public Function ExecuteScalar() As Object
            Return Run(Function() mcmd.ExecuteScalar())
        End Function

        Public Function ExecuteNonQuery() As Integer
            Return Run(Function() mcmd.ExecuteNonQuery())
        End Function

        Public Function ExecuteReader() As OracleDataReader
            Return New OracleDataReader(Run(Function() mcmd.ExecuteReader()))
        End Function

        Private Function Run(Of T)(ByVal fnc As Func(Of T)) As T
            Try
                Return fnc()
            Catch ex As NpgsqlException
                Throw New OracleException(ex.Message, ex)
            End Try
        End Function

        Public Sub Dispose() Implements IDisposable.Dispose
            mcmd.Dispose()
        End Sub
    End Class

    Public Class OracleDataReader
        Implements IDisposable

        Private mrdr As NpgsqlDataReader

        Friend Sub New(ByVal rdr As NpgsqlDataReader)
            mrdr = rdr
        End Sub

        Public Function Read() As Boolean
            Return mrdr.Read()
        End Function

        Default Public ReadOnly Property Item(ByVal name As String) As Object
            Get
                Return mrdr.Item(name)
            End Get
        End Property

        Default Public ReadOnly Property Item(ByVal i As Integer) As Object
            Get
                Return mrdr.Item(i)
            End Get
        End Property

        Public Sub Close()
            mrdr.Close()
        End Sub

        Public Sub Dispose() Implements IDisposable.Dispose
            mrdr.Dispose()
        End Sub
    End Class

    Public Class OracleDataAdapter
        Private mcmd As OracleCommand

        Public Sub New(ByVal selectCommand As OracleCommand)
            mcmd = selectCommand
        End Sub

        ''' <summary>Fills the table and upper-cases the column names, as Oracle returns them.</summary>
        Public Function Fill(ByVal dataTable As DataTable) As Integer
            Dim intCnt As Integer
            Try
                intCnt = New NpgsqlDataAdapter(mcmd.mcmd).Fill(dataTable)
            Catch ex As NpgsqlException
                Throw New OracleException(ex.Message, ex)
            End Try
            ' Every column name is upper-cased, even one quoted in the SQL, where Oracle would
            ' keep the name's case.
            For Each col As DataColumn In dataTable.Columns
                col.ColumnName = col.ColumnName.ToUpperInvariant()
            Next
            Return intCnt
        End Function
    End Class

End Namespace
