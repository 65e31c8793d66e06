' Stand-in: a small Entity Framework 6 provider over MySqlConnector so the product's EF model (written for SQL Server) runs on MariaDB. Not the product's code.
' Switched on by the host's config: <entityFramework codeConfigurationType="EfMariaDb.MariaDbConfiguration, EfMariaDb">.
' It puts this provider in the place of the invariant name "System.Data.SqlClient" that the EDMX and the entity connection string name.
Public Class MariaDbConfiguration
    Inherits DbConfiguration

    Public Sub New()
        SetProviderFactory("System.Data.SqlClient", MariaDbProviderFactory.Instance)
        SetProviderServices("System.Data.SqlClient", MariaDbProviderServices.Instance)
    End Sub
End Class
