Imports Xunit
Imports zenriVan

''' <summary>
''' The constructor reload runs before each test, so the expected ids (user 4, priority 3, state 10)
''' follow from the same starting rows.
''' </summary>
Public Class SistemaTests

    Private ReadOnly sis As New ComWrappSistema

    Public Sub New()
        Db.Recarregar()
    End Sub

    ''' <summary>The values of one property of every item of a COM list, joined by commas.</summary>
    Friend Shared Function Lista(itens As Collection, membro As Func(Of Object, Object)) As String
        ' Each item is passed as Object, so the lambda reads its member late-bound, and the items
        ' keep the order the API returned.
        Return String.Join(",", itens.Cast(Of Object).Select(membro))
    End Function

    <Fact>
    Public Sub J1_TerminalDasDefinicoesFicaRegistadoUmaVez()
        Assert.Equal("T01", sis.PostoIdentificacao())
        Assert.Equal("T01", sis.PostoIdentificacao())
        ' The second call finds the terminal already registered and adds no second row.
        Assert.Equal("T01", Lista(sis.PostosGet().Lst, Function(t) t.Terminal))
    End Sub

    <Fact>
    Public Sub J2_ParametrosGravadosSaoLidos_TabelaVaziaDaErro()
        Dim par = sis.AppParametrosGet()
        par.ArmazemExpedicao = "A1"
        par.ReservaStkQuando = 2
        par.EncEmConferencia = 8
        Assert.Equal(CWExpResult.EnumResultType.success, sis.AppParametrosUpdate(par).resType)
        Dim lido = sis.AppParametrosGet()
        ' The values written are read back the same.
        Assert.Equal({"A1", "2", "8"}, {lido.ArmazemExpedicao, CStr(lido.ReservaStkQuando), CStr(lido.EncEmConferencia)})

        Db.Valor("DELETE FROM velvovo_ARM_Parametros")
        Dim vazio = sis.AppParametrosGet()
        Assert.Equal(CWExpResult.EnumResultType.error, vazio.resType)
        ' With the table empty, the read returns an error result with this message and throws
        ' nothing.
        Assert.Equal("Erro: Não estão definidos os parametros da Aplicação", vazio.resMessage)
    End Sub

    <Fact>
    Public Sub J3_Prioridades()
        ' a priority that an order uses stays, and the refusal holds up no later change
        Assert.Equal(CWExpResult.EnumResultType.error, sis.EncomendasPrioridadeDelete(2).resType)
        ' The new priority gets id 3, which the calls below use.
        Assert.Equal(CWExpResult.EnumResultType.success, sis.EncomendasPrioridadeAdd("Baixa", 42).resType)
        Assert.Equal("Normal,Urgente,Baixa", Lista(sis.EncomendasPrioridadesGetAll().Lst, Function(p) p.Prioridade))
        ' The return value is ignored; the result is checked by reading the priority back.
        sis.EncomendasPrioridadeUpdate(3, "Muito baixa", 43)
        Dim p3 = sis.EncomendasPrioridadesGetById(3)
        Assert.Equal({"Muito baixa", "43"}, {p3.Prioridade, CStr(p3.Cor)})
        sis.EncomendasPrioridadeDelete(3)
        Dim nenhuma = sis.EncomendasPrioridadesGetById(3)
        Assert.Equal(CWExpResult.EnumResultType.error, nenhuma.resType)
        Assert.Equal("Prioridade não existe.", nenhuma.resMessage)
        ' Deleting an id that no longer exists is refused.
        Assert.Equal(CWExpResult.EnumResultType.error, sis.EncomendasPrioridadeDelete(3).resType)
    End Sub

    <Fact>
    Public Sub J4_Estados()
        ' a state that an order uses stays, and the refusal holds up no later change
        Assert.Equal(CWExpResult.EnumResultType.error, sis.EncomendasEstadoDelete(5).resType)
        sis.EncomendasEstadoAdd("Devolvida", 10, 0)
        ' Adding "Devolvida" brings the list to 10 states, so the new state's id is 10.
        Assert.Equal(10, sis.EncomendasEstadosGetAll().Lst.Count)
        sis.EncomendasEstadoUpdate(10, "Devolvida ao cliente", 11, 1)
        Dim e10 = sis.EncomendasEstadosGetById(10)
        Assert.Equal({"Devolvida ao cliente", "11"}, {e10.Estado, CStr(e10.Sequencia)})
        sis.EncomendasEstadoDelete(10)
        Assert.Equal(CWExpResult.EnumResultType.error, sis.EncomendasEstadosGetById(10).resType)
        ' Updating the deleted state is refused.
        Assert.Equal(CWExpResult.EnumResultType.error, sis.EncomendasEstadoUpdate(10, "x", 1, 1).resType)
    End Sub

    <Fact>
    Public Sub J5_ListasDoErp()
        Assert.Equal("FAT,GR", Lista(sis.NxtTipoDocumVendaGet().Lst, Function(t) t.CODIGO))
        Assert.Equal("INV,QUE,SOB", Lista(sis.NxtTipoDocumAjustamentosGet().Lst, Function(t) t.CODIGO))
        Assert.Equal("1,2", Lista(sis.NxtSeriesGet("FAT").Lst, Function(s) s.SERIE))
        Assert.Equal("S1,S2", Lista(sis.NxtSectoresGet().Lst, Function(s) s.CODIGO))
        Assert.Equal("CX,PAL,UN", Lista(sis.NxtUnidadesGet().Lst, Function(u) u.COD))
        ' the inactive warehouse A9 is left out
        Assert.Equal("A1,A2", Lista(sis.NxtArmazensGet().Lst, Function(a) a.CODIGO))
        Assert.Equal("Parafuso M6x20", sis.NxtArtigoGet("ART01").DESCR)
        ' An unknown article returns an error result.
        Assert.Equal(CWExpResult.EnumResultType.error, sis.NxtArtigoGet("NAOHA").resType)
        Assert.Equal("Entregar de manhã", sis.NxtDocHeaderObservacoesGet(1))
    End Sub

    <Fact>
    Public Sub J6_Utilizadores()
        Assert.Equal(CWExpResult.EnumResultType.success, sis.UserAdd("novo", "Novo", "segredo", 2).resType)
        Dim u = sis.UserValidateLogin("novo", "segredo")
        ' Login returns the password as it was given, not as stored.
        Assert.Equal({"4", "Novo", "2", "segredo"}, {CStr(u.Id), u.Nome, CStr(u.Nivel), u.Password})
        ' the password is stored encoded, not as given
        Assert.NotEqual("segredo", Db.Valor("SELECT Password FROM velvovo_ARM_Utilizadores WHERE Id = 4"))
        Assert.Equal("admin,novo,oper", Lista(sis.UserGetAll(EnumQuaisUsers.Activos).Lst, Function(x) x.CodUtil))
        Assert.Equal("antigo", Lista(sis.UserGetAll(EnumQuaisUsers.Inactivos).Lst, Function(x) x.CodUtil))
        Assert.Equal(4, sis.UserGetAll(EnumQuaisUsers.Todos).Lst.Count)
        sis.UserUpdate(4, "novo", "Mudado", "outra", 3, 0)
        Assert.Equal("Mudado", sis.UserGetById(4).Nome)
        ' The new password reads back as given.
        Assert.Equal("outra", sis.UserGetById(4).Password)
        Assert.Equal(CWExpResult.EnumResultType.success, sis.UserDelete(4).resType)
        Assert.Equal(CWExpResult.EnumResultType.error, sis.UserGetById(4).resType)
    End Sub

    <Fact>
    Public Sub J6_LoginsRecusadosECodigosDeErro()
        Assert.Equal(CWExpResult.EnumResultType.error, sis.UserValidateLogin("admin", "errada").resType)
        ' An inactive user is refused even with its correct password.
        Assert.Equal(CWExpResult.EnumResultType.error, sis.UserValidateLogin("antigo", "antigo").resType)
        ' The messages carry a prefix, so only their endings are compared.
        Assert.EndsWith("Código de utilizador já existe.", sis.UserAdd("admin", "Outro", "x", 1).resMessage)
        Assert.EndsWith("Id inválido ou inexistente.", sis.UserUpdate(99, "x", "x", "x", 1, 1).resMessage)
        Assert.EndsWith("Código de utilizador, já se encontra em uso por outro utilizador.", sis.UserUpdate(2, "admin", "x", "x", 1, 1).resMessage)
        Assert.EndsWith("Utilizador não pode ser removido. Está referenciado em Encomendas.", sis.UserDelete(1).resMessage)
    End Sub

    <Fact>
    Public Sub J7_LicencaEBaseDeDadosVemDasDefinicoes()
        Assert.Equal("EXP;INV", sis.LicenciamentoModulosGet())
        Assert.Equal(AppVersao.AppEG, sis.LicenciamentoVersaoGet())
        Assert.Equal("localhost", sis.BdServer())
        Assert.Equal("gestarm", sis.BDDataBase())
        Assert.Equal("gestarm", sis.BdUserId())
        Assert.Equal("gestarm", sis.BdUserPassword())
        ' The connection string starts with Entity Framework metadata naming the SqlClient
        ' provider.
        Assert.StartsWith("metadata=res://*/GestArmModel.csdl|res://*/GestArmModel.ssdl|res://*/GestArmModel.msl;provider=System.Data.SqlClient;", sis.BdConnectionGet())
        ' the image folder comes from next.win in the ERP's folder, past lines without "="
        IO.File.WriteAllText("next.win", "[Geral]" & vbCrLf & "PercImgWeb = D:\Img" & vbCrLf)
        ' The file sits in the working directory, and Finally removes it even when the assertion
        ' fails.
        Try
            ' The spaces around "=" are trimmed, and "DEMO_ARTG\" is appended to the configured
            ' folder.
            Assert.Equal("D:\Img\DEMO_ARTG\", New meldeLin.Settings().NxtPercursoImagens)
        Finally
            IO.File.Delete("next.win")
        End Try
    End Sub

End Class
