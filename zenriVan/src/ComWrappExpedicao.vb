' COM-visible wrapper that exposes the shipping workflow to COM clients by forwarding nearly every
' call to one BlExpedicao instance. The workflow covers order lists, order properties, picking
' (recolha), separation, extra separation lines, conference, finalisation and packing lists. The
' instance is created in the constructor and shared by all methods, so any state it keeps lasts as
' long as the wrapper object. Arguments and results pass through unchanged, and date filters stay
' as strings. The one local computation is SeparacaoLinhaExtraAlocar, which builds a default extra
' line without calling the business layer.
Imports zenriVan.zenriVan
Imports brameRel.CWPropriedades

''' <summary>
''' ComClassAttribute takes its class, interface and events identifiers from the constants below, so
''' changing any of them changes the COM identity that registered clients use to bind to this class.
''' </summary>
<ComClass(ComWrappExpedicao.ClassId, ComWrappExpedicao.InterfaceId, ComWrappExpedicao.EventsId)>
Public Class ComWrappExpedicao

    ''' <summary>
    ''' All three values must stay distinct GUID strings, because each one names a separate COM
    ''' identity.
    ''' </summary>
    Public Const ClassId = "542ace49-a58b-45bd-a365-a38ee6c7e892"
    Public Const InterfaceId = "c7c13dad-2110-4583-93cd-d0652c9c0d37"
    Public Const EventsId = "44199dcb-245a-4c6e-a6a3-ec28249becd1"

    ''' <summary>
    ''' Every forwarding method calls this field, and it is assigned only in the constructor.
    ''' </summary>
    Dim mBlExpedicao As BlExpedicao

    ''' <summary>
    ''' COM clients create the class through this public parameterless constructor, so the business
    ''' object exists before any method can be called.
    ''' </summary>
    Public Sub New()
        mBlExpedicao = New BlExpedicao()
    End Sub

    ''' <summary>
    ''' The desde filter is passed as a string without parsing, so any date format rules come from
    ''' BlExpedicao.
    ''' </summary>
    Public Function EncomendasNaoSatisfeitasGet(UtilizadorId As Integer, desde As String) As CWLstEncomendas
        Return mBlExpedicao.EncomendasNaoSatisfeitasGet(UtilizadorId, desde)
    End Function

    Public Function EncomendasParaPackingListGet(UtilizadorId As Integer, Desde As String) As CWLstEncomendas
        Return mBlExpedicao.EncomendasParaPackingListGet(UtilizadorId, Desde)
    End Function

    Public Function EncomendasBoasParaExpedicaoGet(UtilizadorId As Integer) As CWLstEncomendas
        Return mBlExpedicao.EncomendasBoasParaExpedicaoGet(UtilizadorId)
    End Function

    Public Function EncomendasEmRecolhaGet(UtilizadorId As Integer, Terminal As String) As CWLstEncomendas
        Return mBlExpedicao.EncomendasEmRecolhaGet(UtilizadorId, Terminal)
    End Function

    Public Function EncomendasEmExpedicaoGet(UtilizadorId As Integer, Terminal As String) As CWLstEncomendas
        Return mBlExpedicao.EncomendasEmExpedicaoGet(UtilizadorId, Terminal)
    End Function

    Public Function EncomendasArtigosEmExpedicaoGet(UtilizadorId As Integer, Terminal As String) As CWLstArtEmExpedicao
        Return mBlExpedicao.EncomendasArtigosEmExpedicaoGet(UtilizadorId, Terminal)
    End Function

    Public Function EncomendaPropriedadesGet(UtilizadorId As Integer, EncomendaId As Integer) As CWEncomendaHeader
        Return mBlExpedicao.EncomendaPropriedadesGet(UtilizadorId, EncomendaId)
    End Function

    ''' <summary>
    ''' Prioridade, Estado, DataPrevista and Observacoes are forwarded as given, with no range or
    ''' format checks here, and the result object carries the outcome back to the caller.
    ''' </summary>
    Public Function EncomendaPropriedadesSet(UtilizadorId As Integer, EncomendaId As Integer, Prioridade As Integer, Estado As Integer, DataPrevista As String, Observacoes As String) As CWExpResult
        Return mBlExpedicao.EncomendaPropriedadesSet(UtilizadorId, EncomendaId, Prioridade, Estado, DataPrevista, Observacoes)
    End Function

    Public Function EncomendaPercSatisfacaoGet(UtilizadorId As Integer, EncomendaId As Integer) As Double
        Return mBlExpedicao.EncomendaPercSatisfacaoGet(UtilizadorId, EncomendaId)
    End Function

    Public Function EncomendaEmExpedicaoSet(UtilizadorId As Integer, EncomendaId As Integer, Terminal As String) As CWExpResult
        Return mBlExpedicao.EncomendaEmExpedicaoSet(UtilizadorId, EncomendaId, Terminal)
    End Function

    ''' <summary>
    ''' ModRecolha travels as the CWEnumModoRecolha enum, so COM clients must pass one of its
    ''' defined values.
    ''' </summary>
    Public Function EncomendaEmRecolhaSet(UtilizadorId As Integer, EncomendaId As Integer, Terminal As String, Observacoes As String, ModRecolha As CWEnumModoRecolha) As CWExpResult
        Return mBlExpedicao.EncomendaEmRecolhaSet(UtilizadorId, EncomendaId, Terminal, Observacoes, ModRecolha)
    End Function

    Public Function EncomendaAprovadaGet(UtilizadorId As Integer, EncomendaId As Integer) As Boolean
        Return mBlExpedicao.EncomendaAprovadaGet(UtilizadorId, EncomendaId)
    End Function

    ''' <summary>
    ''' The returned CWExpArtInfo is the business layer's view of the article after the quantity is
    ''' applied, and the caller gets it unchanged.
    ''' </summary>
    Public Function RecolhaQuantidadeSet(UtilizadorId As Integer, Terminal As String, EncomendaId As Integer, CodArtigo As String, Quantidade As Double) As CWExpArtInfo
        Return mBlExpedicao.RecolhaQuantidadeSet(UtilizadorId, Terminal, EncomendaId, CodArtigo, Quantidade)
    End Function

    Public Function RecolhaArtigosGet(UtilizadorId As Integer, Terminal As String, EncomendaId As Integer, Ordem As CWEnumOrdemRecArtigo, Estado As CWEnumEstadoRecArtigo) As CWLstExpArtInfo
        Return mBlExpedicao.RecolhaArtigosGet(UtilizadorId, Terminal, EncomendaId, Ordem, Estado)
    End Function

    ''' <summary>
    ''' Without an access modifier this function is Public by VB default, so COM still exposes it.
    ''' Unlike RecolhaArtigosGet it takes no Terminal, and it calls RecolhaArtigosExGet on the
    ''' business layer.
    ''' </summary>
    Function RecolhaArtigosGetEx(UtilizadorId As Integer, EncomendaId As Integer, Ordem As CWEnumOrdemRecArtigo, Estado As CWEnumEstadoRecArtigo) As CWLstExpArtInfo
        Return mBlExpedicao.RecolhaArtigosExGet(UtilizadorId, EncomendaId, Ordem, Estado)
    End Function

    Public Function RecolhaEncomendaTotalmenteRecolhida(EncomendaId As Integer) As Boolean
        Return mBlExpedicao.RecolhaEncomendaTotalmenteRecolhida(EncomendaId)
    End Function

    Public Function SeparacaoArtigosGet(UtilizadorId As Integer, Terminal As String, EncomendaId As Integer, Ordem As CWEnumOrdemRecArtigo, Estado As CWEnumEstadoRecArtigo) As CWLstExpArtInfo
        Return mBlExpedicao.SeparacaoArtigosGet(UtilizadorId, Terminal, EncomendaId, Ordem, Estado)
    End Function

    Public Function SeparacaoQuantidadeSet(UtilizadorId As Integer, Terminal As String, EncomendaId As Integer, CodArtigo As String, Quantidade As Double) As CWExpArtInfo
        Return mBlExpedicao.SeparacaoQuantidadeSet(UtilizadorId, Terminal, EncomendaId, CodArtigo, Quantidade)
    End Function

    Public Function SeparacaoTotalSet(UtilizadorId As Integer, Terminal As String, EncomendaId As Integer) As CWExpResult
        Return mBlExpedicao.SeparacaoTotalSet(UtilizadorId, Terminal, EncomendaId)
    End Function

    Public Function SeparacaoPercentagemQuantGet(EncomendaId As Integer) As Double
        Return mBlExpedicao.SeparacaoPercentagemQuantGet(EncomendaId)
    End Function

    Public Function SeparacaoPercentagemLinhasGet(EncomendaId As Integer) As Double
        Return mBlExpedicao.SeparacaoPercentagemLinhasGet(EncomendaId)
    End Function

    ''' <summary>
    ''' Builds a fresh CWExpArtInfo locally with no database call, so it cannot fail. It returns the
    ''' same type that SeparacaoLinhaExtraSave accepts.
    ''' </summary>
    Public Function SeparacaoLinhaExtraAlocar() As CWExpArtInfo
        Dim res As New CWExpArtInfo
        With res
            ' Text fields start as empty strings rather than Nothing, so COM clients receive
            ' strings they can read straight away.
            .Artigo = ""
            .CodBarras = ""
            .CodLocalizacao = ""
            .Descricao = ""
            .Encomenda = 0
            .Existencia = 0
            .FactorEmbalagem = 1
            ' Id and LinTrf start at -1, while Encomenda, Existencia and QntTrf start at 0.
            .Id = -1
            .LinTrf = -1
            ' QntNec, QntRec and QntSep all start at 1 and FactorEmbalagem at 1, so the new line
            ' begins with one unit needed, collected and separated.
            .QntNec = 1
            .QntRec = 1
            .QntSep = 1
            .QntTrf = 0
            ' The result type is marked success even though no business call ran, so callers that
            ' check resType treat the template as valid.
            .resType = CWExpResult.EnumResultType.success
        End With
        Return res
    End Function

    Public Function SeparacaoLinhaExtraSave(linext As CWExpArtInfo) As CWExpResult
        Return mBlExpedicao.SeparacaoLinhaExtraSave(linext)
    End Function

    Public Function SeparacaoLinhaExtraGet(linId As Integer) As CWExpArtInfo
        Return mBlExpedicao.SeparacaoLinhaExtraGet(linId)
    End Function

    Public Function SeparacaoLinhaExtraDelete(linId As Integer) As CWExpResult
        Return mBlExpedicao.SeparacaoLinhaExtraDelete(linId)
    End Function

    Public Function EncomendaCancelar(UtilizadorId As Integer, EncomendaId As Integer) As CWExpResult
        Return mBlExpedicao.EncomendaCancelar(UtilizadorId, EncomendaId)
    End Function

    Public Function EncomendasProntasGet(UtilizadorId As Integer, Terminal As String) As CWLstEncomendas
        Return mBlExpedicao.EncomendasProntasGet(UtilizadorId, Terminal)
    End Function

    ''' <summary>
    ''' TipoDoc, Serie, Sector and the Converte flag are forwarded untouched, and the business layer
    ''' decides how they are used.
    ''' </summary>
    Public Function EncomendaFinalizar(UtilizadorId As Integer, EncomendaId As Integer, TipoDoc As String, Serie As String, Sector As String, Converte As Boolean) As CWExpResult
        Return mBlExpedicao.EncomendaFinalizar(UtilizadorId, EncomendaId, TipoDoc, Serie, Sector, Converte)
    End Function

    Public Function EncomendaProntaSet(UtilizadorId As Integer, Terminal As String, EncomendaId As Integer) As CWExpResult
        Return mBlExpedicao.EncomendaProntaSet(UtilizadorId, Terminal, EncomendaId)
    End Function

    Public Function EncomendasHistoricoGet(UtilizadorId As Integer, desde As String) As CWLstEncomendas
        Return mBlExpedicao.EncomendasHistoricoGet(UtilizadorId, desde)
    End Function

    Public Function EncomendasHistoricoConfGet(Desde As String) As CWLstHistHdrConferencias
        Return mBlExpedicao.EncomendasHistoricoConfGet(Desde)
    End Function

    ''' <summary>
    ''' Takes four start/end pairs in order: date, vnd, client and article bounds. All are strings
    ''' passed in the same positions to the business layer.
    ''' </summary>
    Public Function EncomendasHistoricoRupturasGet(dtini As String, dtfin As String, vndini As String, vndfin As String, cliini As String, clifin As String, artini As String, artfin As String) As CWLstHistRupturas
        Return mBlExpedicao.EncomendasHistoricoRupturasGet(dtini, dtfin, vndini, vndfin, cliini, clifin, artini, artfin)
    End Function

    Public Function EncomendaEmConferenciaTerminadaGet(EncomendaId As Integer) As Boolean
        Return mBlExpedicao.EncomendaEmConferenciaTerminadaGet(EncomendaId)
    End Function

    Public Function EncomendasLinhasConferenciaGet(EncomendaId As Integer) As CWLstEncomendaLinhaConferencia
        Return mBlExpedicao.EncomendasLinhasConferenciaGet(EncomendaId)
    End Function

    Public Function EncomendaEmConferenciaReabreSet(EncomendaId As Integer) As Boolean
        Return mBlExpedicao.EncomendaEmConferenciaReabreSet(EncomendaId)
    End Function

    Public Function PackingListGet(Encomenda As Integer) As CWLstPackingList
        Return mBlExpedicao.PackingListGet(Encomenda)
    End Function

    Public Function PackingListRebuild(Encomenda As Integer) As CWLstPackingList
        Return mBlExpedicao.PackingListRebuild(Encomenda)
    End Function

    ''' <summary>
    ''' Public by VB default. Returns the Integer produced by the business layer. Its parameters
    ''' follow the order Encomenda, EncLinha, artigo, nome, codbarras, factor, unidades, caixas,
    ''' paletes, ordem.
    ''' </summary>
    Function PackingListLineAdd(Encomenda As Integer, EncLinha As Integer, artigo As String, nome As String, codbarras As String, factor As Double, unidades As Double, caixas As Integer, paletes As String, ordem As Integer) As Integer
        Return mBlExpedicao.PackingListLineAdd(Encomenda, EncLinha, artigo, nome, codbarras, factor, unidades, caixas, paletes, ordem)
    End Function

    Function PackingListLineDel(lineId As Integer) As Integer
        Return mBlExpedicao.PackingListLineDel(lineId)
    End Function

    ''' <summary>
    ''' Takes lineId first, then the same parameter list in the same order as PackingListLineAdd.
    ''' </summary>
    Function PackingListLineUpd(lineId As Integer, Encomenda As Integer, EncLinha As Integer, artigo As String, nome As String, codbarras As String, factor As Double, unidades As Double, caixas As Integer, paletes As String, ordem As Integer) As Integer
        Return mBlExpedicao.PackingListLineUpd(lineId, Encomenda, EncLinha, artigo, nome, codbarras, factor, unidades, caixas, paletes, ordem)
    End Function

End Class
