Imports Xunit
Imports zenriVan

Public Class ExpedicaoTests

    Private ReadOnly exped As New ComWrappExpedicao
    ''' <summary>
    ''' The constants shorten the result-type assertions.
    ''' </summary>
    Private Const Sucesso = CWExpResult.EnumResultType.success
    Private Const Erro = CWExpResult.EnumResultType.error

    Public Sub New()
        Db.Recarregar()
    End Sub

    ''' <summary>
    ''' Joins each entry's Id through SistemaTests.Lista into one string, such as "1,2,5,8", so the
    ''' contents and order of a list are checked in one comparison; an empty list gives "".
    ''' </summary>
    Private Shared Function Ids(lista As Collection) As String
        Return SistemaTests.Lista(lista, Function(e) e.Id)
    End Function

    ''' <summary>Order 1 released on T01 and every line picked in full.</summary>
    Private Sub RecolheEncomenda1()
        ' The quantities picked, 10, 10 and 5, equal what order 1 needs, as J12 shows. That lets
        ' J15 and J16 start from a fully picked order.
        exped.EncomendaEmExpedicaoSet(1, 1, "T01")
        exped.EncomendaEmRecolhaSet(1, 1, "T01", "", CWEnumModoRecolha.Documento)
        exped.RecolhaQuantidadeSet(1, "T01", 1, "ART01", 10)
        exped.RecolhaQuantidadeSet(1, "T01", 1, "ART02", 10)
        exped.RecolhaQuantidadeSet(1, "T01", 1, "ART03", 5)
    End Sub

    <Fact>
    Public Sub J8_ListasDeTrabalho()
        ' From 01-01-2026 the unsatisfied list holds orders 1, 2, 5 and 8 in Id order.
        Assert.Equal("1,2,5,8", Ids(exped.EncomendasNaoSatisfeitasGet(1, "01-01-2026").Lst))
        ' order 5 is short of stock, order 8 not approved
        Assert.Equal("1,2", Ids(exped.EncomendasBoasParaExpedicaoGet(1).Lst))
        ' Order 3 is the only ready order, and it does not match the T01 filter.
        Assert.Equal("3", Ids(exped.EncomendasProntasGet(1, "").Lst))
        Assert.Equal("", Ids(exped.EncomendasProntasGet(1, "T01").Lst))
        exped.EncomendaEmExpedicaoSet(1, 1, "T01")
        ' Releasing order 1 removes it from the unsatisfied list.
        Assert.Equal("2,5,8", Ids(exped.EncomendasNaoSatisfeitasGet(1, "01-01-2026").Lst))
        ' The filter "t01" still finds the order released on "T01", so the terminal match ignores
        ' case.
        Assert.Equal("1", Ids(exped.EncomendasEmExpedicaoGet(1, "t01").Lst))
        Assert.Equal("", Ids(exped.EncomendasEmExpedicaoGet(1, "T02").Lst))
        Assert.Equal("ART01,ART02,ART03", SistemaTests.Lista(exped.EncomendasArtigosEmExpedicaoGet(1, "").List, Function(a) a.ARTCOD))
        ' The order must already be in expedition, as J11 checks, before it can go to picking.
        exped.EncomendaEmRecolhaSet(1, 1, "T01", "", CWEnumModoRecolha.Artigo)
        Assert.Equal("1", Ids(exped.EncomendasEmRecolhaGet(1, "").Lst))
    End Sub

    <Fact>
    Public Sub J9_PropriedadesDaEncomenda()
        ' Priority 2, state 7, a dd-MM-yyyy date and an observation are set. Reading them back
        ' gives the names for the priority and state Ids, and the date as yyyy-MM-dd.
        Assert.Equal(Sucesso, exped.EncomendaPropriedadesSet(1, 1, 2, 7, "20-12-2026", "Frágil").resType)
        Dim enc = exped.EncomendaPropriedadesGet(1, 1)
        Assert.Equal({"2", "Urgente", "7", "Suspensa", "2026-12-20", "Frágil"}, {CStr(enc.Prioridade), enc.PrioridadeNome, CStr(enc.Estado), enc.EstadoNome, enc.DataPrevista, enc.Observacoes})
        ' An unknown order comes back as a result that carries the message, not as an exception.
        Assert.Equal("Encomenda não existe.", exped.EncomendaPropriedadesGet(1, 99).resMessage)
        ' a state that does not exist is refused
        Assert.Equal(Erro, exped.EncomendaPropriedadesSet(1, 1, 2, 99, "20-12-2026", "").resType)
        Assert.True(exped.EncomendaAprovadaGet(1, 1))
        Assert.False(exped.EncomendaAprovadaGet(1, 8))
        ' Order 1 is fully available, so it is 100 percent satisfied.
        Assert.Equal(100.0, exped.EncomendaPercSatisfacaoGet(1, 1))
        ' 6 of the 500 hammers of order 5 are in the expedition warehouse
        Assert.Equal(1.2, exped.EncomendaPercSatisfacaoGet(1, 5), 6)
    End Sub

    <Fact>
    Public Sub J10_EmExpedicao_SegundaVezERecusada()
        Assert.Equal(Sucesso, exped.EncomendaEmExpedicaoSet(1, 1, "T01").resType)
        ' Entering expedition creates one expedition line for each of order 1's three lines.
        Assert.Equal(3, Db.Valor("SELECT COUNT(*) FROM velvovo_ARM_EncEmExpLines WHERE Encomenda = 1"))
        ' The second release of the same order is refused with an error result.
        Dim outra = exped.EncomendaEmExpedicaoSet(1, 1, "T01")
        Assert.Equal(Erro, outra.resType)
        Assert.EndsWith("Encomenda já se encontra em expedição.", outra.resMessage)
        Assert.EndsWith("Não existe cabeçalho do documento no Sage Next.", exped.EncomendaEmExpedicaoSet(1, 99, "T01").resMessage)
        ' Order 4 exists but has no lines to ship.
        Assert.EndsWith("Documento não tem linhas para expedição.", exped.EncomendaEmExpedicaoSet(1, 4, "T01").resMessage)
    End Sub

    <Fact>
    Public Sub J11_EmRecolha_SoEncomendasEmExpedicao()
        ' Picking is refused while order 2 is not yet in expedition.
        Assert.Equal(Erro, exped.EncomendaEmRecolhaSet(1, 2, "T01", "", CWEnumModoRecolha.Documento).resType)
        exped.EncomendaEmExpedicaoSet(1, 2, "T01")
        Assert.Equal(Sucesso, exped.EncomendaEmRecolhaSet(1, 2, "T01", "", CWEnumModoRecolha.Artigo).resType)
        ' The mode reads back as the text "1" for Artigo.
        Assert.Equal("1", exped.EncomendasEmRecolhaGet(1, "").Lst(1).ModoRecolha)
    End Sub

    <Fact>
    Public Sub J12_Recolha()
        exped.EncomendaEmExpedicaoSet(1, 1, "T01")
        ' Takes the sort order and the state filter and returns the article codes, comma-joined.
        Dim artigos = Function(o As CWEnumOrdemRecArtigo, e As CWEnumEstadoRecArtigo) SistemaTests.Lista(exped.RecolhaArtigosGet(1, "T01", 1, o, e).Lst, Function(a) a.Artigo)
        Assert.Equal("ART03,ART02,ART01", artigos(CWEnumOrdemRecArtigo.CodArtigoDesc, CWEnumEstadoRecArtigo.Todos))
        ' Sorting by location ascending gives the same order as the codes in this sample data.
        Assert.Equal("ART01,ART02,ART03", artigos(CWEnumOrdemRecArtigo.CodLocalAsc, CWEnumEstadoRecArtigo.Todos))
        Dim lin = exped.RecolhaQuantidadeSet(1, "T01", 1, "ART01", 10)
        ' The returned line carries the new picked quantity and the article's location.
        Assert.Equal({"ART01", "10", "E-01-01"}, {lin.Artigo, CStr(lin.QntRec), lin.CodLocalizacao})
        Assert.Equal("ART02,ART03", artigos(CWEnumOrdemRecArtigo.CodArtigoAsc, CWEnumEstadoRecArtigo.NaoTotRecolhidos))
        Assert.Equal("ART01", artigos(CWEnumOrdemRecArtigo.CodArtigoAsc, CWEnumEstadoRecArtigo.TotRecolhidos))
        ' ART05 is not on order 1, so it gets a warning rather than an error.
        Assert.Equal(CWExpResult.EnumResultType.warning, exped.RecolhaQuantidadeSet(1, "T01", 1, "ART05", 1).resType)
        Assert.False(exped.RecolhaEncomendaTotalmenteRecolhida(1))
        exped.RecolhaQuantidadeSet(1, "T01", 1, "ART02", 10)
        exped.RecolhaQuantidadeSet(1, "T01", 1, "ART03", 6)
        ' 6 picked against 5 needed still does not count as fully picked, so the quantities must
        ' match exactly.
        Assert.False(exped.RecolhaEncomendaTotalmenteRecolhida(1))
        exped.RecolhaQuantidadeSet(1, "T01", 1, "ART03", 5)
        ' ART03 set to exactly 5 completes the order.
        Assert.True(exped.RecolhaEncomendaTotalmenteRecolhida(1))
        Assert.Equal(3, exped.RecolhaArtigosGetEx(1, 1, CWEnumOrdemRecArtigo.CodArtigoAsc, CWEnumEstadoRecArtigo.TotRecolhidos).Lst.Count)
    End Sub

    <Fact>
    Public Sub J13_Separacao()
        exped.EncomendaEmExpedicaoSet(1, 1, "T01")
        exped.RecolhaQuantidadeSet(1, "T01", 1, "ART01", 10)
        ' Only ART01 is picked, so separating everything is refused with a two-line message.
        Assert.Equal("Emcomenda não se encontra totalmente recolhida." & vbCrLf & "Existem artigos com Qnt necessária menor que Qnt Recolhida.",
                     exped.SeparacaoTotalSet(1, "T01", 1).resMessage)
        ' no more than was picked
        Assert.Equal(CWExpResult.EnumResultType.warning, exped.SeparacaoQuantidadeSet(1, "T01", 1, "ART01", 11).resType)
        ' Nothing is separated yet, so both percentages start at 0.
        Assert.Equal(0.0, exped.SeparacaoPercentagemQuantGet(1))
        Assert.Equal(10.0, exped.SeparacaoQuantidadeSet(1, "T01", 1, "ART01", 10).QntSep)
        ' 10 separated out of 25 needed (10 + 10 + 5) is 40 percent.
        Assert.Equal(40.0, exped.SeparacaoPercentagemQuantGet(1))
        ' One of three lines is fully separated, so the line percentage is 100/3.
        Assert.Equal(100.0 / 3, exped.SeparacaoPercentagemLinhasGet(1), 6)
        exped.RecolhaQuantidadeSet(1, "T01", 1, "ART02", 10)
        exped.RecolhaQuantidadeSet(1, "T01", 1, "ART03", 5)
        ' Once every line is picked, separating everything succeeds and both percentages reach
        ' 100.
        Assert.Equal(Sucesso, exped.SeparacaoTotalSet(1, "T01", 1).resType)
        Assert.Equal(100.0, exped.SeparacaoPercentagemQuantGet(1))
        Assert.Equal(100.0, exped.SeparacaoPercentagemLinhasGet(1))
        Assert.Equal("", SistemaTests.Lista(exped.SeparacaoArtigosGet(1, "T01", 1, CWEnumOrdemRecArtigo.CodArtigoAsc, CWEnumEstadoRecArtigo.NaoTotRecolhidos).Lst, Function(a) a.Artigo))
    End Sub

    <Fact>
    Public Sub J14_LinhaExtra()
        exped.EncomendaEmExpedicaoSet(1, 1, "T01")
        Dim extra = exped.SeparacaoLinhaExtraAlocar()
        extra.Encomenda = 1
        extra.Artigo = "ART04"
        extra.Descricao = "Martelo oferta"
        extra.QntSep = 2
        Assert.Equal(Sucesso, exped.SeparacaoLinhaExtraSave(extra).resType)
        ' The saved extra row is found through its LinExtra = 1 flag.
        Dim id = CInt(Db.Valor("SELECT Id FROM velvovo_ARM_EncEmExpLines WHERE Encomenda = 1 AND LinExtra = 1"))
        Dim lida = exped.SeparacaoLinhaExtraGet(id)
        ' The extra line's QntNec is taken from its QntSep, so both read 2.
        Assert.Equal({"ART04", "2", "2"}, {lida.Artigo, CStr(lida.QntNec), CStr(lida.QntSep)})
        ' The extra line joins order 1's three lines in the separation list, making four.
        Assert.Equal(4, exped.SeparacaoArtigosGet(1, "T01", 1, CWEnumOrdemRecArtigo.CodArtigoAsc, CWEnumEstadoRecArtigo.Todos).Lst.Count)
        Assert.Equal(Sucesso, exped.SeparacaoLinhaExtraDelete(id).resType)
        ' After the delete, reading the line gives a warning and a second delete says the line
        ' does not exist.
        Assert.Equal(CWExpResult.EnumResultType.warning, exped.SeparacaoLinhaExtraGet(id).resType)
        Assert.Equal("Linha Extra não existe.", exped.SeparacaoLinhaExtraDelete(id).resMessage)
    End Sub

    <Fact>
    Public Sub J15_Pronta_SoComTudoSeparado()
        RecolheEncomenda1()
        exped.SeparacaoQuantidadeSet(1, "T01", 1, "ART01", 10)
        ' Only ART01 is separated. The refusal names ART02, whose needed quantity exceeds its
        ' separated one.
        Dim recusa = exped.EncomendaProntaSet(1, "T01", 1)
        Assert.Equal(Erro, recusa.resType)
        Assert.Contains("do Artigo ART02 é superior à quantidade Separada", recusa.resMessage)
        ' The refusal leaves the ready list as it was, with only order 3.
        Assert.Equal("3", Ids(exped.EncomendasProntasGet(1, "").Lst))
        exped.SeparacaoTotalSet(1, "T01", 1)
        Assert.Equal(Sucesso, exped.EncomendaProntaSet(1, "T01", 1).resType)
        ' Once everything is separated, order 1 is marked ready under T01.
        Assert.Equal("1", Ids(exped.EncomendasProntasGet(1, "T01").Lst))
    End Sub

    <Fact>
    Public Sub J16_Cancelar()
        RecolheEncomenda1()
        Assert.Equal(Sucesso, exped.EncomendaCancelar(1, 1).resType)
        Assert.Equal("", Ids(exped.EncomendasEmExpedicaoGet(1, "").Lst))
        ' Cancelling deletes the order's expedition lines and returns it to the unsatisfied list.
        Assert.Equal(0, Db.Valor("SELECT COUNT(*) FROM velvovo_ARM_EncEmExpLines WHERE Encomenda = 1"))
        Assert.Contains("1", Ids(exped.EncomendasNaoSatisfeitasGet(1, "01-01-2026").Lst))
        ' A second cancel finds nothing in expedition.
        Assert.EndsWith("Encomenda não existe em expedição.", exped.EncomendaCancelar(1, 1).resMessage)
    End Sub

    <Fact>
    Public Sub J21_CursorDasLinhas()
        exped.EncomendaEmExpedicaoSet(1, 1, "T01")
        ' The cursor walks order 1's expedition lines with MoveFirst/Eof/MoveNext, in the order
        ' ART01, ART02, ART03.
        Dim cursor As New CWLinhasEncomenda With {.Encomenda = 1}
        Dim artigos As New List(Of String)
        cursor.MoveFirst()
        While Not cursor.Eof()
            artigos.Add(cursor.ItemActual().Artigo)
            cursor.MoveNext()
        End While
        Assert.Equal({"ART01", "ART02", "ART03"}, artigos)
        cursor.MoveFirst()
        Dim linId = cursor.ItemActual().Id
        ' Both updates use the line Id rather than the cursor position.
        cursor.UpdateQntRecolhida(linId, 7)
        cursor.UpdateQntSeparada(linId, 6)
        ' A second cursor sees 7 and 6, so the updates were written out rather than kept inside
        ' the first cursor.
        Dim outro As New CWLinhasEncomenda With {.Encomenda = 1}
        outro.MoveFirst()
        Assert.Equal({7.0, 6.0}, {outro.ItemActual().ArtQntRec, outro.ItemActual().ArtQntSep})
    End Sub

End Class
