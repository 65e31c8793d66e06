Imports Xunit
Imports zenriVan

''' <summary>
''' xUnit builds a new instance for every test, so the constructor's reload runs before each one,
''' and each test can expect the same starting ids: counts 1 to 4 not yet integrated, and id 1 for
''' the first preparation.
''' </summary>
Public Class InventarioTests

    Private ReadOnly inv As New ComWrappInventario
    Private Const Sucesso = CWExpResult.EnumResultType.success
    Private Const Erro = CWExpResult.EnumResultType.error
    ''' <summary>
    ''' Documents generated with this date come out on day 31 for surplus and initial-inventory
    ''' documents and on day 30 for breakage documents, as Documentos() shows.
    ''' </summary>
    Private Shared ReadOnly Dia As Date = #12/31/2026#

    Public Sub New()
        Db.Recarregar()
    End Sub

    Private Shared Function Ids(lista As Collection) As String
        ' Items of the VB Collection are read late-bound through Object, and their order is kept
        ' as the API returned it, so the joined string checks order as well as membership.
        Return String.Join(",", lista.Cast(Of Object).Select(Function(c) CStr(c.Id)))
    End Function

    ''' <summary>A new preparation of that kind with the sample counts given integrated into it.</summary>
    Private Function Preparacao(tipo As CWPreparacaoHeader.EnumPreparacaoTipo, ParamArray contagens() As Integer) As Integer
        Dim id As Integer
        ' The id comes back through the ByRef argument, and each step is asserted, so a failed
        ' setup stops the test at the step that failed instead of at a later check.
        Assert.Equal(Sucesso, inv.PreparacaoCriar("Inventário", Dia, tipo, id).resType)
        For Each c In contagens
            Assert.Equal(Sucesso, inv.ContagemIntegrar(id, c, ComandoIntegracao.FirstTime).resType)
        Next
        Return id
    End Function

    ''' <summary>The ERP documents the API wrote: "type day article quantity" a line.</summary>
    Private Shared Function Documentos() As String
        ' Only documents with ID above 8 are listed, so the result is empty ("" through COALESCE)
        ' when a test wrote none, and the CAST prints 100.000 as 100, giving entries such as "QUE
        ' 30 ART01 100".
        Return CStr(Db.Valor("SELECT COALESCE(GROUP_CONCAT(CONCAT(d.TIPODOC, ' ', DAY(d.DATA), ' ', l.ARTIGO, ' ', CAST(l.QUANTIDADE AS DOUBLE)) " &
                             "ORDER BY d.ID, l.NUMLINHA SEPARATOR '; '), '') FROM erp_documentos d JOIN erp_documentos_lin l ON l.DOCUMENTO = d.ID WHERE d.ID > 8"))
    End Function

    Private Shared Function Stock(artigo As String, armazem As String) As Decimal
        ' The parameters bind in order to @p0 and @p1, and the Object that Db.Valor returns is
        ' converted to Decimal on return.
        Return Db.Valor("SELECT EXISTENCIA FROM erp_stocks WHERE ARTIGO = @p0 AND ARMAZEM = @p1", artigo, armazem)
    End Function

    <Fact>
    Public Sub J22_RevisaoDasContagens()
        ' The list is not in id order: count 3 comes after count 4, and the tests that follow rely
        ' on this order.
        Assert.Equal("1,2,4,3", Ids(inv.ContagensNaoIntegradas().Lst))
        Assert.Equal(0, inv.ContagensIntegradas().Lst.Count)
        Dim cb = inv.ContagemValidaCodigoBarras("5600000001001")
        ' The barcode resolves to article ART01 in unit CX with 100 per scan, and carries the
        ' article's base unit and its two packing factors.
        Assert.Equal({"ART01", "CX", "100", "UN", "100", "5000"}, {cb.CodArtigo, cb.CodBarUni, CStr(cb.CodBarQtd), cb.ArtUnBase, CStr(cb.ArtFactorEmbalagem), CStr(cb.ArtFactorTransporte)})
        cb = inv.ContagemValidaCodigoBarras("999")
        ' An unknown barcode comes back as an error result with a message; no exception is thrown.
        Assert.Equal(Erro, cb.resType)
        Assert.Equal("Não existe Código de Artigo para o Código de Barras indicado.", cb.resMessage)
        Assert.Equal(Sucesso, inv.ContagemUpdate(2, "CX", 4800, "A2").resType)
        ' The CAST prints the stored final count 4800 without decimals, so the row shows the unit,
        ' the quantity and the warehouse that were just written.
        Assert.Equal("CX 4800 A2", Db.Valor("SELECT CONCAT(UnidadeContagem, ' ', CAST(ContagemFinal AS DOUBLE), ' ', CodArmazem) FROM velvovo_ARM_InvContagem WHERE Id = 2"))
        ' Spaces are allowed, the empty entry is skipped and the unknown id 99 does not fail the
        ' call, so only counts 1 and 3 go.
        Assert.Equal(Sucesso, inv.ContagemDelete("1, 3,,99").resType)
        Assert.Equal("2,4", Ids(inv.ContagensNaoIntegradas().Lst))
    End Sub

    <Fact>
    Public Sub J22_ContagemInexistenteOuListaInvalida()
        ' An update of an id that does not exist is refused, not treated as a no-op.
        Assert.Equal(Erro, inv.ContagemUpdate(99, "UN", 1, "A1").resType)
        ' a text id fails the whole list: nothing is removed
        Assert.Equal(Erro, inv.ContagemDelete("1,x").resType)
        Assert.Equal(4, inv.ContagensNaoIntegradas().Lst.Count)
        ' nor by a later delete on the same object
        Assert.Equal(Sucesso, inv.ContagemDelete("4").resType)
        ' Only count 4 is gone, so the earlier failed list left nothing pending.
        Assert.Equal("1,2,3", Ids(inv.ContagensNaoIntegradas().Lst))
    End Sub

    <Fact>
    Public Sub J24_Preparacoes()
        Dim id As Integer
        Assert.Equal(Sucesso, inv.PreparacaoCriar("Inventário 2026", Dia, CWPreparacaoHeader.EnumPreparacaoTipo.AcertoInventario, id).resType)
        ' The first preparation after the reload gets id 1.
        Assert.Equal(1, id)
        ' Collections are 1-based, so Lst(1) is the first header.
        Dim h As CWPreparacaoHeader = inv.PreparacoesHeadersGet().Lst(1)
        Assert.Equal({"1", "Inventário 2026", "False", "AcertoInventario"}, {CStr(h.Id), h.Descricao, CStr(h.Fechada), h.Tipo.ToString})
        ' Giving a closing date closes the header, so Fechada reads True afterwards.
        Assert.Equal(Sucesso, inv.PreparacaoHeaderUpdate(id, #12/30/2026#, #1/5/2027#, "Fecho").resType)
        h = inv.PreparacaoHeaderGet(id)
        ' The fixed format keeps the comparison independent of the machine's culture.
        Assert.Equal({"12/30/2026", "01/05/2027", "Fecho", "True"}, {h.DataCriacao.ToString("MM/dd/yyyy"), h.DataFecho.ToString("MM/dd/yyyy"), h.Descricao, CStr(h.Fechada)})
        ' Id 9 does not exist, so both the read and the update return an error result and throw
        ' nothing.
        Assert.Equal(Erro, inv.PreparacaoHeaderGet(9).resType)
        Assert.Equal(Erro, inv.PreparacaoHeaderUpdate(9, Dia, Dia, "").resType)
    End Sub

    <Fact>
    Public Sub J23_IntegrarContagem()
        Dim id = Preparacao(CWPreparacaoHeader.EnumPreparacaoTipo.AcertoInventario, 1)
        Assert.Equal("1", Ids(inv.ContagensIntegradas().Lst))
        ' After count 1 is integrated, the preparation holds 95 for ART01 in A1.
        Assert.Equal(95D, CDec(Db.Valor("SELECT ArmContagem FROM velvovo_ARM_Inventario_Lns WHERE Header_Id = @p0 AND Artigo = 'ART01' AND Armazem = 'A1'", id)))
        ' count 3 is of the same article, a day later
        Dim r = inv.ContagemIntegrar(id, 3, ComandoIntegracao.FirstTime)
        ' The refusal carries error number 11091, and its message ends with "|" and the date
        ' already held for the article, formatted in the current culture.
        Assert.Equal(11091, r.resErrNum)
        Assert.EndsWith("|" & #12/10/2026 9:00#.ToString, r.resMessage)
        ' Count 1 has moved to the integrated list, and the refused count 3 stays in the pending
        ' list.
        Assert.Equal("2,4,3", Ids(inv.ContagensNaoIntegradas().Lst))
    End Sub

    <Fact>
    Public Sub J23_ComandosResolvemADataEContagemSoUmaVez()
        Dim id = Preparacao(CWPreparacaoHeader.EnumPreparacaoTipo.AcertoInventario, 1)
        Dim linha = "SELECT CONCAT(CAST(ArmContagem AS DOUBLE), ' ', DATE(ArmDataCont)) FROM velvovo_ARM_Inventario_Lns WHERE Header_Id = @p0 AND Artigo = 'ART01' AND Armazem = @p1"
        ' 1: the count is added with the date the article has in the preparation
        Assert.Equal(Sucesso, inv.ContagemIntegrar(id, 3, ComandoIntegracao.IntegraComDataPreparacao).resType)
        ' 98 is the 95 from count 1 plus count 3, and the date stays at 10 December.
        Assert.Equal("98 2026-12-10", Db.Valor(linha, id, "A1"))
        ' 2: a count of the article in another warehouse with another date dates all the article's lines
        Db.Valor("INSERT INTO velvovo_ARM_InvContagem (Id, DataContagem, CodArmazem, CodArtigo, Contagem, ContagemFinal) VALUES (5, '2026-12-12 08:00', 'A2', 'ART01', 10, 10)")
        ' With a different date, FirstTime is refused with the same 11091.
        Assert.Equal(11091, inv.ContagemIntegrar(id, 5, ComandoIntegracao.FirstTime).resErrNum)
        Assert.Equal(Sucesso, inv.ContagemIntegrar(id, 5, ComandoIntegracao.IntegraComDataContagem).resType)
        ' A1 keeps its quantity of 98 but takes the new count's date, 12 December.
        Assert.Equal("98 2026-12-12", Db.Valor(linha, id, "A1"))
        Assert.Equal("10 2026-12-12", Db.Valor(linha, id, "A2"))
        ' an integrated or unknown count is not there to integrate
        Assert.Equal(11090, inv.ContagemIntegrar(id, 1, ComandoIntegracao.FirstTime).resErrNum)
        Assert.Equal(11090, inv.ContagemIntegrar(id, 99, ComandoIntegracao.FirstTime).resErrNum)
        ' Neither refusal changed the line.
        Assert.Equal("98 2026-12-12", Db.Valor(linha, id, "A1"))
    End Sub

    <Fact>
    Public Sub J25_LinhasEPrecosDeCusto()
        ' Counts 1, 2 and 4 give one line each, so total comes back as 3 through its ByRef
        ' argument.
        Dim id = Preparacao(CWPreparacaoHeader.EnumPreparacaoTipo.AcertoInventario, 1, 2, 4)
        Dim total As Integer
        Dim lst = inv.PreparacaoLinhasGet(id, total).Lst
        Assert.Equal(3, total)
        Dim l As CWPreparacaoLinha = lst(3)
        Assert.Equal({"ART04", "Martelo 500g", "A2", "Armazém de expedição", "6", "7", "7"}, {l.Artigo, l.ArtNome, l.Armazem, l.ArmNome, CStr(l.ArmExistencia), CStr(l.ArmContagem), CStr(l.PrCusto)})
        ' The cost is set by article code rather than by line id.
        Assert.Equal(Sucesso, inv.PreparacaoLinhasUpdatePrCustoByArtigo(id, "ART02", 0.03).resType)
        ' the file's numbers are read in the machine's culture; ART99 is not in the preparation
        Dim csv = IO.Path.GetTempFileName()
        ' Writing the numbers with ToString uses the same culture the import reads with, so the
        ' test works on any machine.
        IO.File.WriteAllText(csv, "Artigo;PrCusto" & vbLf & "ART01;" & 0.05.ToString & vbLf & "ART99;" & 1.5.ToString & vbLf)
        Assert.Equal(Sucesso, inv.PreparacaoImportarPrcCusto(id, csv).resType)
        ' ART01 takes 0.05 from the file, ART02 keeps the 0.03 set above, and ART04 keeps 7
        ' because it is not in the file.
        Assert.Equal("0.05 0.03 7", String.Join(" ", inv.PreparacaoLinhasGet(id, total).Lst.Cast(Of CWPreparacaoLinha).Select(Function(x) x.PrCusto.ToString(Globalization.CultureInfo.InvariantCulture))))
        ' ART99 created no line, so the table still has only this preparation's 3 lines.
        Assert.Equal(3L, Db.Valor("SELECT COUNT(*) FROM velvovo_ARM_Inventario_Lns"))
        ' a price that is not a number stops the import there
        IO.File.WriteAllText(csv, "Artigo;PrCusto" & vbLf & "ART02;" & 0.04.ToString & vbLf & "ART04;x" & vbLf & "ART01;1")
        Assert.Contains("Preço inválido para o artigo ART04", inv.PreparacaoImportarPrcCusto(id, csv).resMessage)
        ' ART02 took 0.04 from the row before the bad one, and ART01, the row after it, still has
        ' 0.05, so the rows already read are kept and the later rows are not applied.
        Assert.Equal(0.04D, CDec(Db.Valor("SELECT PrCusto FROM velvovo_ARM_Inventario_Lns WHERE Artigo = 'ART02'")))
        Assert.Equal(0.05D, CDec(Db.Valor("SELECT PrCusto FROM velvovo_ARM_Inventario_Lns WHERE Artigo = 'ART01'")))
    End Sub

    <Fact>
    Public Sub J26_DocumentosDeAcerto()
        Dim id = Preparacao(CWPreparacaoHeader.EnumPreparacaoTipo.AcertoInventario, 1, 2, 4)
        ' lines 1 and 3: ART01 in A1 (stock 100, counted 95), ART04 in A2 (stock 6, counted 7)
        Assert.Equal(Sucesso, inv.PreparacaoLinhasGeraDocumento(id, "1,3", Dia).resType)
        ' Each chosen line removes its stock with a QUE document on day 30 and enters its count
        ' with a SOB document on day 31, giving 100 out and 95 in for ART01, and 6 out and 7 in
        ' for ART04, in two documents.
        Assert.Equal("QUE 30 ART01 100; QUE 30 ART04 6; SOB 31 ART01 95; SOB 31 ART04 7", Documentos())
        Assert.Equal({95D, 7D, 50D}, {Stock("ART01", "A1"), Stock("ART04", "A2"), Stock("ART02", "A1")})
        ' no surplus document (no negative stock): its key stays empty
        Assert.Equal("1 SOB 1 1 QUE 1 1;0;1 SOB 1 1 QUE 1 1", Db.Valor("SELECT GROUP_CONCAT(CONCAT_WS(' ', Gerado, IdNxtTpDoc, IdNxtSerie, IdNxtNumDoc, " &
            "IdNxtQueTpDoc, IdNxtQueSerie, IdNxtQueNumDoc, IdNxtSobTpDoc, IdNxtSobSerie, IdNxtSobNumDoc) ORDER BY Id SEPARATOR ';') FROM velvovo_ARM_Inventario_Lns"))
        ' the same lines again: nothing more
        Assert.Equal(Sucesso, inv.PreparacaoLinhasGeraDocumento(id, "1,3", Dia).resType)
        ' Generated lines are skipped, so the second run leaves the count at the 2 documents of
        ' the first run.
        Assert.Equal(2L, Db.Valor("SELECT COUNT(*) FROM erp_documentos WHERE ID > 8"))
    End Sub

    <Fact>
    Public Sub J26_InventarioInicialEComZeros()
        Dim inicial = Preparacao(CWPreparacaoHeader.EnumPreparacaoTipo.InventarioInicial, 1)
        Dim zeros = Preparacao(CWPreparacaoHeader.EnumPreparacaoTipo.InventarioInicialComZeros, 2)
        Assert.Equal(Sucesso, inv.PreparacaoLinhasGeraDocumento(inicial, "1", Dia).resType)
        Assert.Equal(Sucesso, inv.PreparacaoLinhasGeraDocumento(zeros, "2", Dia).resType)
        ' The initial inventory only enters the count (INV 95), while the version with zeros first
        ' removes the existing 50 with a QUE and then enters 48.
        Assert.Equal("INV 31 ART01 95; QUE 30 ART02 50; INV 31 ART02 48", Documentos())
        ' ART01 goes from 100 to 195 because nothing was removed before the entry; ART02 goes from
        ' 50 to 0 and then to 48.
        Assert.Equal({195D, 48D}, {Stock("ART01", "A1"), Stock("ART02", "A1")})
    End Sub

    <Fact>
    Public Sub J26_AcertoSomaOsMovimentosDepoisDaContagem()
        Dim id = Preparacao(CWPreparacaoHeader.EnumPreparacaoTipo.AcertoInventario, 1)
        ' 5 sold from A1 after the count of 10 December, and an older entry that the count already saw
        Db.Valor("INSERT INTO erp_documentos (ID, TIPODOC, SERIE, NUMERO, ANO, DATA) VALUES (20, 'FAT', '1', 2, 2026, '2026-12-20'), (21, 'FCO', '1', 1, 2026, '2026-12-01');" &
                 "INSERT INTO erp_documentos_lin (DOCUMENTO, NUMLINHA, ARTIGO, ARMAZEM, QUANTIDADE) VALUES (20, 1, 'ART01', 'A1', 5), (21, 1, 'ART01', 'A1', 30)")
        Assert.Equal(Sucesso, inv.PreparacaoLinhasGeraDocumento(id, "1", Dia).resType)
        ' 90 is the 95 counted minus the 5 sold on 20 December; the 30 received on 1 December came
        ' before the count and is not applied.
        Assert.EndsWith("SOB 31 ART01 90", Documentos())
    End Sub

    <Fact>
    Public Sub J26_DocumentoRecusadoDesfazOsOutros()
        Dim id = Preparacao(CWPreparacaoHeader.EnumPreparacaoTipo.AcertoInventario, 1)
        ' The surplus series is pointed at series 9, which the ERP rejects.
        Db.Valor("UPDATE velvovo_ARM_Parametros SET SobraSerie = '9'")
        ' the breakage document is written, the surplus one refused: the breakage one is removed
        Assert.Contains("Série 9 não existe", inv.PreparacaoLinhasGeraDocumento(id, "1", Dia).resMessage)
        ' Nothing remains, and stock and the line's Gerado flag are back at their values from
        ' before the call.
        Assert.Equal("", Documentos())
        Assert.Equal(100D, Stock("ART01", "A1"))
        Assert.Equal(0, Db.Valor("SELECT Gerado FROM velvovo_ARM_Inventario_Lns WHERE Id = 1"))
        ' An unknown preparation id returns an error result.
        Assert.Equal(Erro, inv.PreparacaoLinhasGeraDocumento(9, "1", Dia).resType)
    End Sub

End Class
