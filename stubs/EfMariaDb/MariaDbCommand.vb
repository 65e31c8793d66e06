' Stand-in: a small Entity Framework 6 provider over MySqlConnector so the product's EF model (written for SQL Server) runs on MariaDB. Not the product's code.
' A command over MySqlCommand. Readers are buffered: the product keeps several readers open on one
' connection (it was written for SQL Server MARS), which MySqlConnector does not allow.
Public Class MariaDbCommand
    Inherits DbCommand
    Implements ICloneable

    Friend ReadOnly Inner As New MySqlCommand()
    ' Expected CLR type of each result column, by name, when the command tree tells it.
    Friend ResultTypes As New Dictionary(Of String, Type)(StringComparer.OrdinalIgnoreCase)
    Private _connection As MariaDbConnection
    Private _transaction As MariaDbTransaction

    Public Overrides Property CommandText As String
        Get
            Return Inner.CommandText
        End Get
        Set(value As String)
            Inner.CommandText = value
        End Set
    End Property

    Public Overrides Property CommandTimeout As Integer
        Get
            Return Inner.CommandTimeout
        End Get
        Set(value As Integer)
            Inner.CommandTimeout = value
        End Set
    End Property

    Public Overrides Property CommandType As CommandType
        Get
            Return Inner.CommandType
        End Get
        Set(value As CommandType)
            Inner.CommandType = value
        End Set
    End Property

    Public Overrides Property UpdatedRowSource As UpdateRowSource
        Get
            Return Inner.UpdatedRowSource
        End Get
        Set(value As UpdateRowSource)
            Inner.UpdatedRowSource = value
        End Set
    End Property

    Public Overrides Property DesignTimeVisible As Boolean

    Protected Overrides Property DbConnection As DbConnection
        Get
            Return _connection
        End Get
        Set(value As DbConnection)
            _connection = DirectCast(value, MariaDbConnection)
            Inner.Connection = _connection?.Inner
        End Set
    End Property

    Protected Overrides Property DbTransaction As DbTransaction
        Get
            Return _transaction
        End Get
        Set(value As DbTransaction)
            _transaction = DirectCast(value, MariaDbTransaction)
            Inner.Transaction = _transaction?.Inner
        End Set
    End Property

    Protected Overrides ReadOnly Property DbParameterCollection As DbParameterCollection
        Get
            Return Inner.Parameters
        End Get
    End Property

    Protected Overrides Function CreateDbParameter() As DbParameter
        Return Inner.CreateParameter()
    End Function

    Public Overrides Sub Cancel()
        Inner.Cancel()
    End Sub

    Public Overrides Sub Prepare()
    End Sub

    Public Overrides Function ExecuteNonQuery() As Integer
        Return Contagem(Inner.ExecuteNonQuery())
    End Function

    ' SQL Server's SET NOCOUNT ON has no MariaDB counterpart: a procedure created with COMMENT 'NOCOUNT'
    ' reports -1 rows, as it would there.
    Private Shared ReadOnly NoCount As New Concurrent.ConcurrentDictionary(Of String, Boolean)(StringComparer.OrdinalIgnoreCase)

    Private Function Contagem(linhas As Integer) As Integer
        If CommandType <> CommandType.StoredProcedure Then Return linhas
        Dim semContagem = NoCount.GetOrAdd(CommandText,
            Function(nome)
                Using cmd As New MySqlCommand("SELECT ROUTINE_COMMENT FROM information_schema.ROUTINES WHERE ROUTINE_SCHEMA = DATABASE() AND ROUTINE_NAME = @n", Inner.Connection)
                    cmd.Parameters.AddWithValue("@n", nome)
                    Return "NOCOUNT".Equals(cmd.ExecuteScalar())
                End Using
            End Function)
        Return If(semContagem, -1, linhas)
    End Function

    Public Overrides Function ExecuteScalar() As Object
        Return Inner.ExecuteScalar()
    End Function

    ' Reads every result set into memory, converting values to the types the command tree expects,
    ' and closes the inner reader, which frees the connection and sets the output parameters.
    Protected Overrides Function ExecuteDbDataReader(behavior As CommandBehavior) As DbDataReader
        Dim sets As New List(Of BufferedDataReader.ResultSet)
        Using reader = Inner.ExecuteReader()
            Do
                Dim s As New BufferedDataReader.ResultSet(reader.FieldCount)
                For i = 0 To reader.FieldCount - 1
                    s.Names(i) = reader.GetName(i)
                    If Not ResultTypes.TryGetValue(If(i = 0 AndAlso ResultTypes.ContainsKey(""), "", s.Names(i)), s.Types(i)) Then s.Types(i) = reader.GetFieldType(i)
                Next
                While reader.Read()
                    Dim values(reader.FieldCount - 1) As Object
                    reader.GetValues(values)
                    For i = 0 To values.Length - 1
                        If values(i) IsNot DBNull.Value AndAlso values(i).GetType() IsNot s.Types(i) Then values(i) = Convert.ChangeType(values(i), s.Types(i), CultureInfo.InvariantCulture)
                    Next
                    s.Rows.Add(values)
                End While
                sets.Add(s)
            Loop While reader.NextResult()
            reader.Close()
            Return New BufferedDataReader(sets, Contagem(reader.RecordsAffected))
        End Using
    End Function

    ' EF makes each command it runs by cloning the command definition's prototype.
    Public Function Clone() As Object Implements ICloneable.Clone
        Dim copy As New MariaDbCommand() With {.CommandText = CommandText, .CommandType = CommandType, .ResultTypes = ResultTypes}
        For Each p As MySqlParameter In Inner.Parameters
            copy.Inner.Parameters.Add(p.Clone())
        Next
        Return copy
    End Function
End Class
