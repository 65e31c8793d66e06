' Stand-in: a small Entity Framework 6 provider over MySqlConnector so the product's EF model (written for SQL Server) runs on MariaDB. Not the product's code.
Public Class MariaDbProviderServices
    Inherits DbProviderServices

    Public Shared ReadOnly Instance As New MariaDbProviderServices()

    Protected Overrides Function GetDbProviderManifestToken(connection As DbConnection) As String
        Return "2008"
    End Function

    Protected Overrides Function GetDbProviderManifest(manifestToken As String) As DbProviderManifest
        Return New MariaDbProviderManifest()
    End Function

    ' EF's default database initializer asks (the schema is made outside EF): the server answers, through a
    ' connection that names no database.
    Protected Overrides Function DbDatabaseExists(connection As DbConnection, commandTimeout As Integer?, storeItemCollection As StoreItemCollection) As Boolean
        Dim server As New MySqlConnectionStringBuilder(New MariaDbConnection() With {.ConnectionString = connection.ConnectionString}.Inner.ConnectionString)
        Dim database = server.Database
        server.Database = ""
        Using cn As New MySqlConnection(server.ConnectionString)
            cn.Open()
            Dim cmd As New MySqlCommand("SELECT COUNT(*) FROM information_schema.SCHEMATA WHERE SCHEMA_NAME = @name", cn)
            cmd.Parameters.AddWithValue("@name", database)
            Return CLng(cmd.ExecuteScalar()) > 0
        End Using
    End Function

    Protected Overrides Function CreateDbCommandDefinition(providerManifest As DbProviderManifest, commandTree As DbCommandTree) As DbCommandDefinition
        Return CreateCommandDefinition(SqlGenerator.CreateCommand(commandTree))
    End Function
End Class
