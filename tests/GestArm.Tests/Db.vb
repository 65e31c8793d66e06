Imports MySqlConnector
Imports Xunit

<Assembly: CollectionBehavior(DisableTestParallelization:=True)>

''' <summary>
''' The tests run against the MariaDB that scripts/db.sh set up; each test starts from the schema and the
''' sample company loaded fresh.
''' </summary>
Public Module Db

    Public Sub Recarregar()
        Dim raiz = IO.Path.GetDirectoryName(New Uri(GetType(Db).Assembly.CodeBase).LocalPath)
        While Not IO.File.Exists(IO.Path.Combine(raiz, "scripts", "db.sh"))
            raiz = IO.Path.GetDirectoryName(raiz)
        End While
        Dim p = Process.Start(New ProcessStartInfo("sh", "scripts/db.sh --reload") With {.WorkingDirectory = raiz, .UseShellExecute = False})
        p.WaitForExit()
        Assert.Equal(0, p.ExitCode)
    End Sub

    ''' <summary>Reads one value straight from the database, to check what a call wrote.</summary>
    Public Function Valor(sql As String, ParamArray valores() As Object) As Object
        Using cn As New MySqlConnection(Configuration.ConfigurationManager.ConnectionStrings("ErpStandIn").ConnectionString)
            cn.Open()
            Dim cmd As New MySqlCommand(sql, cn)
            For i = 0 To valores.Length - 1
                cmd.Parameters.AddWithValue("@p" & i, valores(i))
            Next
            Return cmd.ExecuteScalar()
        End Using
    End Function

End Module
