Imports Xunit
Imports zenriVan

Public Class ConferenciaTests

    ''' <summary>
    ''' xUnit builds a new class instance for each test, so this wrapper is never shared between
    ''' tests.
    ''' </summary>
    Private ReadOnly exp As New ComWrappExpedicao

    Public Sub New()
        ' The reload before each test lets the tests assert exact counts and Ids, and lets a
        ' reopen in one test leave the others untouched.
        Db.Recarregar()
    End Sub

    <Fact>
    Public Sub J18_ConferenciaFechadaListaLinhasEReabre()
        ' Order 6 starts with its conference closed and order 3 with it open, and every later step
        ' relies on both.
        Assert.True(exp.EncomendaEmConferenciaTerminadaGet(6))
        Assert.False(exp.EncomendaEmConferenciaTerminadaGet(3))
        ' Lst is indexed from 1, so Lst(1) is the first of the two lines.
        Dim linhas = exp.EncomendasLinhasConferenciaGet(6)
        Assert.Equal(2, linhas.Lst.Count)
        Assert.Equal("ART01", linhas.Lst(1).Artigo)
        Assert.Equal("Administrador", linhas.Lst(1).USRNEWNOME)
        Assert.Equal("Operador", linhas.Lst(1).USRUPDNOME)
        ' Dates come back as yyyy-MM-dd HH:mm:ss text, while the history queries take dd-MM-yyyy.
        Assert.Equal("2026-11-27 17:40:00", linhas.Lst(1).DataCriacao)
        ' A successful reopen clears the closed flag, so the same check that returned True now
        ' returns False.
        Assert.True(exp.EncomendaEmConferenciaReabreSet(6))
        Assert.False(exp.EncomendaEmConferenciaTerminadaGet(6))
    End Sub

    <Fact>
    Public Sub J18_ReabrirSoConferenciaFechadaELinhasFicam()
        ' Not closed: refused, and nothing else is reopened.
        Assert.False(exp.EncomendaEmConferenciaReabreSet(3))
        ' Checking order 6 straight after the refused reopen of order 3 shows that the refusal
        ' changed only the order it was given.
        Assert.True(exp.EncomendaEmConferenciaTerminadaGet(6))
        ' An order with no closed conference gives an empty list, not an error.
        Assert.Equal(0, exp.EncomendasLinhasConferenciaGet(3).Lst.Count)
        ' Reopened: the lines stay, a second reopen is refused, and the history no longer lists it.
        Assert.True(exp.EncomendaEmConferenciaReabreSet(6))
        ' Order 6 is no longer closed, so the reopen is refused: reopening acts only on closed
        ' conferences.
        Assert.False(exp.EncomendaEmConferenciaReabreSet(6))
        Assert.Equal(2, exp.EncomendasLinhasConferenciaGet(6).Lst.Count)
        ' After the reopen the history from 01-01-2026 is empty, so it lists closed conferences
        ' only, and order 6 was the only one in that range.
        Assert.Equal(0, exp.EncomendasHistoricoConfGet("01-01-2026").Lst.Count)
    End Sub

    <Fact>
    Public Sub J19_HistoricoDeEncomendasConferenciasERupturas()
        Dim hist = exp.EncomendasHistoricoGet(1, "01-11-2026")
        Assert.Equal(1, hist.Lst.Count)
        With hist.Lst(1)
            Assert.Equal(6, .Id)
            Assert.Equal("FAT", .DestDocTipo)
            Assert.Equal(1, .DestDocNumero)
            ' The 2.0 not satisfied agrees with the shortfall checked below: 10 ordered less 8
            ' invoiced for ART01.
            Assert.Equal(2.0, .QntNaoSatisfeita)
            Assert.Equal("2026-11-28 10:00:00", .DataFaturacao)
            Assert.Equal(150, .TempoExpedicaoReal)
        End With
        Dim conf = exp.EncomendasHistoricoConfGet("01-11-2026")
        Assert.Equal(1, conf.Lst.Count)
        Assert.Equal("Administrador", conf.Lst(1).CONFUSERNAME)
        ' The bounds come in from/to pairs: dates, then V codes, then C codes, then articles. The
        ' V01..V02 pair finds the row.
        Dim rupt = exp.EncomendasHistoricoRupturasGet("01-11-2026", "30-11-2026", "V01", "V02", "C001", "C003", "ART01", "ART05")
        Assert.Equal(1, rupt.Lst.Count)
        With rupt.Lst(1)
            Assert.Equal("ART01", .ENCLARTCOD)
            Assert.Equal(10.0, .ENCLQTDORI)
            Assert.Equal(8.0, .FATQUANTID)
            Assert.Equal("FAT", .FATTPDOC)
        End With
        ' Narrowing the V pair to V01..V01 drops the only row, so its V value is above V01 and
        ' still within V02.
        Assert.Equal(0, exp.EncomendasHistoricoRupturasGet("01-11-2026", "30-11-2026", "V01", "V01", "C001", "C003", "ART01", "ART05").Lst.Count)
    End Sub

    <Fact>
    Public Sub J19_IntervalosEDatas()
        ' Orders from a later date, fully invoiced lines and article ranges without shortfalls list nothing;
        ' NULL bounds are open.
        Assert.Equal(0, exp.EncomendasHistoricoGet(1, "26-11-2026").Lst.Count)
        Assert.Equal(0, exp.EncomendasHistoricoConfGet("26-11-2026").Lst.Count)
        ' Articles from ART02 upward, with the other bounds open, give nothing, which fits ART01
        ' being the only shortfall.
        Assert.Equal(0, exp.EncomendasHistoricoRupturasGet("01-11-2026", "30-11-2026", Nothing, Nothing, Nothing, Nothing, "ART02", Nothing).Lst.Count)
        ' A one-day range still finds the row, so both date bounds are inclusive and the row falls
        ' on that day.
        Assert.Equal(1, exp.EncomendasHistoricoRupturasGet("25-11-2026", "25-11-2026", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).Lst.Count)
        ' The range starting the day after finds nothing.
        Assert.Equal(0, exp.EncomendasHistoricoRupturasGet("26-11-2026", "31-12-2026", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).Lst.Count)
        ' Dates not in dd-MM-yyyy are an error result.
        Assert.Equal(CWExpResult.EnumResultType.error, exp.EncomendasHistoricoGet(1, "2026-11-01").resType)
        Assert.Equal(CWExpResult.EnumResultType.error, exp.EncomendasHistoricoConfGet("1-11-26").resType)
        ' An empty string is not read as an open bound the way Nothing is; it is rejected as a
        ' malformed date.
        Assert.Equal(CWExpResult.EnumResultType.error, exp.EncomendasHistoricoRupturasGet("01-11-2026", "", Nothing, Nothing, Nothing, Nothing, Nothing, Nothing).resType)
    End Sub

End Class
