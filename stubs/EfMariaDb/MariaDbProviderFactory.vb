' Stand-in: a small Entity Framework 6 provider over MySqlConnector so the product's EF model (written for SQL Server) runs on MariaDB. Not the product's code.
Public Class MariaDbProviderFactory
    Inherits DbProviderFactory

    Public Shared ReadOnly Instance As New MariaDbProviderFactory()

    Public Overrides Function CreateConnection() As DbConnection
        Return New MariaDbConnection()
    End Function

    Public Overrides Function CreateCommand() As DbCommand
        Return New MariaDbCommand()
    End Function

    Public Overrides Function CreateParameter() As DbParameter
        Return New MySqlParameter()
    End Function
End Class
