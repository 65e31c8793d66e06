' Stand-in: a small Entity Framework 6 provider over MySqlConnector so the product's EF model (written for SQL Server) runs on MariaDB. Not the product's code.
' A connection that takes the SQL Server connection string the product builds and opens MariaDB with it.
Public Class MariaDbConnection
    Inherits DbConnection

    Friend ReadOnly Inner As New MySqlConnection()
    Private _connectionString As String

    Public Sub New()
        AddHandler Inner.StateChange, Sub(s, e) OnStateChange(e)
    End Sub

    ' Maps the SqlConnectionStringBuilder keys ("Data Source" may be "host,port"); MARS is dropped
    ' (MySqlConnector refuses it; the commands buffer their results instead). Other keys pass through.
    Public Overrides Property ConnectionString As String
        Get
            ' The string comes back exactly as it was set, password included, while SqlConnection
            ' drops the password from it once opened unless Persist Security Info is true.
            Return _connectionString
        End Get
        Set(value As String)
            _connectionString = value
            Dim source As New DbConnectionStringBuilder() With {.ConnectionString = value}
            ' IgnoreCommandTransaction lets a command run on a connection with an open transaction
            ' without its Transaction being set, which SqlClient refuses with
            ' InvalidOperationException.
            Dim target As New MySqlConnectionStringBuilder() With {.AllowUserVariables = True, .IgnoreCommandTransaction = True}
            For Each key As String In source.Keys
                Dim v = CStr(source(key))
                Select Case key.ToLowerInvariant()
                    Case "data source", "server"
                        Dim parts = v.Split(","c)
                        target.Server = parts(0).Trim()
                        If parts.Length > 1 Then target.Port = CUInt(parts(1).Trim())
                    Case "initial catalog" : target.Database = v
                    Case "multipleactiveresultsets"
                    Case Else : target(key) = v
                End Select
            Next
            Inner.ConnectionString = target.ConnectionString
        End Set
    End Property

    Public Overrides ReadOnly Property Database As String
        Get
            Return Inner.Database
        End Get
    End Property

    Public Overrides ReadOnly Property DataSource As String
        Get
            Return Inner.DataSource
        End Get
    End Property

    Public Overrides ReadOnly Property ServerVersion As String
        Get
            Return Inner.ServerVersion
        End Get
    End Property

    Public Overrides ReadOnly Property State As ConnectionState
        Get
            Return Inner.State
        End Get
    End Property

    Protected Overrides ReadOnly Property DbProviderFactory As DbProviderFactory
        Get
            Return MariaDbProviderFactory.Instance
        End Get
    End Property

    Public Overrides Sub Open()
        Inner.Open()
    End Sub

    Public Overrides Sub Close()
        Inner.Close()
    End Sub

    Public Overrides Sub ChangeDatabase(databaseName As String)
        Inner.ChangeDatabase(databaseName)
    End Sub

    Protected Overrides Function CreateDbCommand() As DbCommand
        Return New MariaDbCommand() With {.Connection = Me}
    End Function

    Protected Overrides Function BeginDbTransaction(isolationLevel As IsolationLevel) As DbTransaction
        Return New MariaDbTransaction(Me, Inner.BeginTransaction(isolationLevel))
    End Function

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class

' A transaction whose Connection is the wrapper, as EF expects.
Public Class MariaDbTransaction
    Inherits DbTransaction

    Private ReadOnly _connection As MariaDbConnection
    Friend ReadOnly Inner As MySqlTransaction

    Friend Sub New(connection As MariaDbConnection, inner As MySqlTransaction)
        _connection = connection
        Me.Inner = inner
    End Sub

    Protected Overrides ReadOnly Property DbConnection As DbConnection
        Get
            Return _connection
        End Get
    End Property

    Public Overrides ReadOnly Property IsolationLevel As IsolationLevel
        Get
            Return Inner.IsolationLevel
        End Get
    End Property

    Public Overrides Sub Commit()
        Inner.Commit()
    End Sub

    Public Overrides Sub Rollback()
        Inner.Rollback()
    End Sub

    Protected Overrides Sub Dispose(disposing As Boolean)
        If disposing Then Inner.Dispose()
        MyBase.Dispose(disposing)
    End Sub
End Class
