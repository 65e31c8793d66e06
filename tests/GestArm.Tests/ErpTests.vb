Imports Xunit
Imports zenriVan

''' <summary>The ERP sessions of NxtBase and NextGcoApi, the stock reservation and the finalizing of orders.</summary>
Public Class ErpTests

    Private ReadOnly exped As New ComWrappExpedicao
    ''' <summary>
    ''' The same logger is handed to every ERP session object built in these tests.
    ''' </summary>
    Private ReadOnly log As New meldeLin.WinLogger

    Public Sub New()
        ' Several tests rewrite parameters, states and passwords directly in the database. Without
        ' the reload those changes would carry into the next test.
        Db.Recarregar()
    End Sub

    <Fact>
    Public Sub NxtBase_TentaOUtilizadorAlternativo_SemNenhumDaErro()
        ' The session gets the credentials apialt/alt2026 while IniciarApi is passed the wrong
        ' password "errada". The 0 result shows the constructor's user is tried when the given
        ' login fails.
        Using api As New mireTix.NxtBase(log, "apialt", "alt2026", False)
            Assert.Equal(0L, api.IniciarApi(".\", ".\", "DEMO", "api", "errada"))
            Assert.NotNull(api.DocumentoComercialAlloc())
        End Using
        ' When both passwords are wrong, IniciarApi returns 1 instead of throwing, and the reason
        ' is written to the XML file read below.
        Using api As New mireTix.NxtBase(log, "apialt", "errada", False)
            Assert.Equal(1L, api.IniciarApi(".\", ".\", "DEMO", "api", "errada"))
        End Using
        Assert.Contains("Utilizador ou password inválidos", IO.File.ReadAllText("SageNGCOApi.xml"))
    End Sub

    <Fact>
    Public Sub Documento_InseridoLidoEAnulado_ErroDoErpChegaAoChamador()
        ' Documents are written through api and read back through leitor, a separate session, so
        ' the read checks what was stored rather than the writer's own objects.
        Using api As New mireTix.NxtBase(log, "apialt", "alt2026", False), leitor As New meldeLin.NextGcoApi(log)
            api.IniciarApi(".\", ".\", "DEMO", "api", "api2026")
            Dim doc = api.DocumentoComercialAlloc()
            ' The header date uses dd-MM-yyyy, the same form the wrapper methods expect.
            doc.Cab.TipoDocumento = "RES" : doc.Cab.Serie = "1" : doc.Cab.Terceiro = "A1" : doc.Cab.Data = "16-12-2026"
            ' Each of the two lines asks for 3 units from warehouse A2, so two lines should be
            ' read back.
            For Each artigo In {"ART01", "ART02"}
                Dim lin = api.DocumentoComercialLinhaAlloc()
                lin.Artigo = artigo : lin.Armazem = "A2" : lin.Quantidade = 3
                doc.AdicionaLinha(lin)
            Next
            Dim msg As String = ""
            ' msg is passed by reference and receives any ERP message; the Boolean result gives
            ' success.
            Assert.True(api.DocumentoComercialFinalizar(doc, 1, True, msg))
            Assert.Equal(0L, leitor.IniciarApi(".\", ".\", "DEMO", "api", "api2026"))
            ' The document is read by type, series, number and year; the two lines read back show
            ' it was stored as RES 1/1/2026.
            Dim lido = leitor.NextDocComercialLer("RES", 1, 1, 2026, msg)
            Assert.Equal(2, lido.Linhas.Count)
            Assert.True(api.DocumentoComercialAnular("RES", 1, 1, 2026, msg))
            ' The result is ignored; only the text left in msg is checked.
            leitor.NextDocComercialLer("RES", 1, 1, 2026, msg)
            Assert.StartsWith("Erro ao ler documento", msg)

            ' The series does not exist and no Terceiro is set. The ERP's own refusal text comes
            ' back in msg, and Finalizar returns False.
            Dim errado = api.DocumentoComercialAlloc()
            errado.Cab.TipoDocumento = "RES" : errado.Cab.Serie = "9" : errado.Cab.Data = "16-12-2026"
            Assert.False(api.DocumentoComercialFinalizar(errado, 1, True, msg))
            Assert.Contains("Série 9 não existe para o tipo de documento RES.", msg)
        End Using
    End Sub

    ''' <summary>
    ''' Counts reservation lines, not documents. A RES document is tied to an order through
    ''' PROCESSO, set to "RES:" plus the order number; for example, order 1 gives "RES:1".
    ''' </summary>
    Private Function Reservas(encomenda As Integer) As Object
        Return Db.Valor("SELECT COUNT(*) FROM erp_documentos_lin l JOIN erp_documentos d ON d.ID = l.DOCUMENTO " &
                        "WHERE d.TIPODOC = 'RES' AND d.PROCESSO = @p0", "RES:" & encomenda)
    End Function

    <Fact>
    Public Sub J10_J16_ReservaAoEntrarEmExpedicao_AnuladaAoCancelar()
        ' With ReservaStkQuando = 1 the reservation is made when the order enters expedition; J11
        ' uses 2 and gets none at that point.
        Db.Valor("UPDATE velvovo_ARM_Parametros SET ReservaStkQuando = 1")
        Assert.Equal(CWExpResult.EnumResultType.success, exped.EncomendaEmExpedicaoSet(1, 1, "T01").resType)
        ' Order 1 has three lines, so the reservation has three lines.
        Assert.Equal(3, Reservas(1))
        Assert.Equal(1, Db.Valor("SELECT COUNT(*) FROM velvovo_ARM_EncEmExpTransf WHERE Encomenda = 1 AND TpDoc = 'RES'"))
        ' Each expedition line stores its reservation line number in TransfLin, 1, 2 and 3 in Id
        ' order, and QntTrf equals QntNec for each one, so the full need was reserved.
        Assert.Equal("1,2,3", Db.Valor("SELECT GROUP_CONCAT(TransfLin ORDER BY Id) FROM velvovo_ARM_EncEmExpLines WHERE Encomenda = 1 AND QntTrf = QntNec"))

        ' a refused cancel (the order already invoiced) leaves the reservation as it was
        Db.Valor("UPDATE velvovo_ARM_Encomendas SET Estado = 6 WHERE Id = 1")
        ' The cancel is refused before any ERP work, so the reservation count is unchanged.
        Assert.EndsWith("Encomenda não existe em expedição.", exped.EncomendaCancelar(1, 1).resMessage)
        Assert.Equal(3, Reservas(1))
        ' The state is put back so the next cancel gets as far as the ERP.
        Db.Valor("UPDATE velvovo_ARM_Encomendas SET Estado = 2 WHERE Id = 1")
        ' an annulment the ERP refuses keeps the order in expedition, with its lines
        Db.Valor("UPDATE erp_utilizadores SET PASSWORD = REVERSE(PASSWORD)")
        ' Reversing every password makes the ERP login fail. Reversing them a second time restores
        ' them, so the same trick can be undone without saving the old values.
        Assert.EndsWith("Erro ao iniciar API NEXT", exped.EncomendaCancelar(1, 1).resMessage)
        ' The failed annulment leaves all three expedition lines and the reservation in place.
        Assert.Equal(3, Db.Valor("SELECT COUNT(*) FROM velvovo_ARM_EncEmExpLines WHERE Encomenda = 1"))
        Assert.Equal(3, Reservas(1))
        Db.Valor("UPDATE erp_utilizadores SET PASSWORD = REVERSE(PASSWORD)")

        Assert.Equal(CWExpResult.EnumResultType.success, exped.EncomendaCancelar(1, 1).resType)
        ' A successful cancel removes the reservation lines and the transfer record.
        Assert.Equal(0, Reservas(1))
        Assert.Equal(0, Db.Valor("SELECT COUNT(*) FROM velvovo_ARM_EncEmExpTransf"))

        ' an ERP refusal comes back with the ERP's text
        Db.Valor("UPDATE velvovo_ARM_Parametros SET ReservaStkSerie = '9'")
        ' A fresh wrapper is used, so whatever the refused reservation leaves on the object
        ' belongs to outro alone, and the save below checks it.
        Dim outro As New ComWrappExpedicao()
        Assert.Contains("Série 9 não existe", outro.EncomendaEmExpedicaoSet(1, 2, "T01").resMessage)
        Assert.Equal(0, Db.Valor("SELECT COUNT(*) FROM velvovo_ARM_EncEmExpTransf"))
        ' and a later save on that object writes no transfer of the refused reservation
        Dim extra = outro.SeparacaoLinhaExtraAlocar()
        extra.Encomenda = 2 : extra.Artigo = "ART04"
        outro.SeparacaoLinhaExtraSave(extra)
        Assert.Equal(0, Db.Valor("SELECT COUNT(*) FROM velvovo_ARM_EncEmExpLines WHERE Encomenda = 2 AND TransfLin > 0"))
        ' an order with no reservation is cancelled without the ERP
        Db.Valor("UPDATE erp_utilizadores SET PASSWORD = REVERSE(PASSWORD)")
        ' Order 2 never got a reservation, so its cancel succeeds even while the ERP login is
        ' broken.
        Assert.Equal(CWExpResult.EnumResultType.success, exped.EncomendaCancelar(1, 2).resType)
    End Sub

    <Fact>
    Public Sub J11_ReservaAoIrParaRecolha()
        ' With ReservaStkQuando = 2, entering expedition reserves nothing and sending to picking
        ' does.
        Db.Valor("UPDATE velvovo_ARM_Parametros SET ReservaStkQuando = 2")
        exped.EncomendaEmExpedicaoSet(1, 2, "T01")
        Assert.Equal(0, Reservas(2))
        Assert.Equal(CWExpResult.EnumResultType.success, exped.EncomendaEmRecolhaSet(1, 2, "T01", "", CWEnumModoRecolha.Documento).resType)
        ' Order 2 has two lines, so two reservation lines.
        Assert.Equal(2, Reservas(2))
        ' a second send to picking changes the mode and reserves nothing more
        Assert.Equal(CWExpResult.EnumResultType.success, exped.EncomendaEmRecolhaSet(1, 2, "T01", "", CWEnumModoRecolha.Artigo).resType)
        ' The stored mode changes to 1 for Artigo, yet no new reservation or transfer record is
        ' made.
        Assert.Equal(1, Db.Valor("SELECT ModoRecolha FROM velvovo_ARM_Encomendas WHERE Id = 2"))
        Assert.Equal(2, Reservas(2))
        Assert.Equal(1, Db.Valor("SELECT COUNT(*) FROM velvovo_ARM_EncEmExpTransf WHERE Encomenda = 2"))
    End Sub

    <Fact>
    Public Sub J17_EncomendaProntaPassaADocumentoDoErp()
        ' Ready order 3 becomes a finalized FAT document. It gets number 2 because the sample data
        ' already holds one FAT, as J17_RecusasNaoEscrevemNada counts.
        Assert.Equal(CWExpResult.EnumResultType.success, exped.EncomendaFinalizar(1, 3, "FAT", "1", "S1", True).resType)
        ' GROUP_CONCAT prints QUANTIDADE with six decimals, which gives the "4.000000" form.
        Assert.Equal("ART01:4.000000,ART05:1.000000", Db.Valor("SELECT GROUP_CONCAT(l.ARTIGO, ':', l.QUANTIDADE ORDER BY l.NUMLINHA) FROM erp_documentos_lin l " &
                                                              "JOIN erp_documentos d ON d.ID = l.DOCUMENTO WHERE d.TIPODOC = 'FAT' AND d.NUMERO = 2 AND d.TERCEIRO = 'C003' AND d.FINALIZADO = 1"))
        ' The order keeps a link to its new document as type/series/year/number, here
        ' FAT/1/2026/2.
        Assert.Equal("FAT/1/2026/2", Db.Valor("SELECT CONCAT_WS('/', DestTpDoc, DestSerie, DestAno, DestNumDoc) FROM velvovo_ARM_Encomendas WHERE Id = 3"))
        Assert.Equal(0, exped.EncomendasProntasGet(1, "").Lst.Count)
        ' After finalizing, the ERP document with ID 3 reads CONVERTIDO = 1 and customer C003
        ' reads CTRLPLAFOND = 1.
        Assert.Equal(1, Db.Valor("SELECT CONVERTIDO FROM erp_documentos WHERE ID = 3"))
        Assert.Equal(1, Db.Valor("SELECT CTRLPLAFOND FROM erp_clientes WHERE CODIGO = 'C003'"))
    End Sub

    <Fact>
    Public Sub J17_RecusasNaoEscrevemNada()
        ' Order 1 is not ready, so it is refused before any ERP call.
        Assert.EndsWith("Encomenda não existe ou não se encontra no estado de pronta.", exped.EncomendaFinalizar(1, 1, "FAT", "1", "S1", False).resMessage)
        Assert.Contains("Tipo de documento XXX não existe.", exped.EncomendaFinalizar(1, 3, "XXX", "1", "S1", False).resMessage)
        ' The password is overwritten rather than reversed; the reload before the next test
        ' restores it.
        Db.Valor("UPDATE erp_utilizadores SET PASSWORD = 'mudada'")
        Assert.Contains("ApiInicializar Erro", exped.EncomendaFinalizar(1, 3, "FAT", "1", "S1", False).resMessage)
        ' After the three refusals there is still only the one sample FAT, and order 3 is still
        ' ready, so none of them wrote anything.
        Assert.Equal(1, Db.Valor("SELECT COUNT(*) FROM erp_documentos WHERE TIPODOC = 'FAT'"))
        Assert.Equal(1, exped.EncomendasProntasGet(1, "").Lst.Count)
    End Sub

End Class
