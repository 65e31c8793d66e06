Imports System.Data.EntityClient
Imports System.Data.SqlClient
Imports System.Reflection

Module HelperArmConnector

    ''' <summary>
    ''' Builds the EntityClient connection string for the GestArm model.
    ''' </summary>
    Public Function ConnectionString() As String

        ' The SQL Server string is built first because the entity builder below embeds it whole as
        ' its provider connection string.
        Dim sqlConnectionStringBuilder = New System.Data.SqlClient.SqlConnectionStringBuilder
        ' Lets one context keep a reader open while issuing further commands.
        sqlConnectionStringBuilder.MultipleActiveResultSets = True
        sqlConnectionStringBuilder.DataSource = "sqlserver.example"
        sqlConnectionStringBuilder.InitialCatalog = "ArmazemDb"
        sqlConnectionStringBuilder.UserID = "sa"
        sqlConnectionStringBuilder.Password = "<password>"
        sqlConnectionStringBuilder.PersistSecurityInfo = True

        Dim efConnectionStringBuilder = New EntityConnectionStringBuilder()

        efConnectionStringBuilder.ProviderConnectionString = sqlConnectionStringBuilder.ToString
        efConnectionStringBuilder.Metadata = "res://*/GestArmModel.csdl|res://*/GestArmModel.ssdl|res://*/GestArmModel.msl"
        efConnectionStringBuilder.Provider = "System.Data.SqlClient"
        ' Yields one keyword string holding provider, metadata and the inner connection string.
        Return efConnectionStringBuilder.ToString

    End Function

End Module
