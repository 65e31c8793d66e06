Imports Xunit
Imports zenriVan

''' <summary>
''' The constructor runs for each test, so every test starts from the same order 3 with lines ART01
''' and ART05.
''' </summary>
Public Class PackingListTests

    Private ReadOnly exp As New ComWrappExpedicao

    Public Sub New()
        Db.Recarregar()
    End Sub

    Private Function Paletes(encomenda As Integer) As String
        ' Each line becomes "Artigo:Paletes", so an empty pallet shows as "ART01:".
        Return String.Join(",", exp.PackingListGet(encomenda).List.Cast(Of CWPackingListLinha).Select(Function(l) l.Artigo & ":" & l.Paletes))
    End Function

    <Fact>
    Public Sub J20_PackingListDaEncomendaPronta()
        Dim encs = exp.EncomendasParaPackingListGet(1, "01-01-2026")
        ' Of the orders returned for these arguments, only order 3 is ready for a packing list.
        Assert.Equal(1, encs.Lst.Count)
        Assert.Equal(3, encs.Lst(1).Id)
        Dim pl = exp.PackingListGet(3)
        Assert.Equal(2, pl.List.Count)
        With CType(pl.List(1), CWPackingListLinha)
            Assert.Equal("ART01", .Artigo)
            Assert.Equal("5600000000011", .CodBarras)
            Assert.Equal(4.0, .Unidades)
            Assert.Equal(100.0, .Factor)
            ' 4 units at a factor of 100 still count as 1 box.
            Assert.Equal(1, .Caixas)
        End With
        Dim id1 = CType(pl.List(1), CWPackingListLinha).Id, id2 = CType(pl.List(2), CWPackingListLinha).Id
        Assert.Equal(1, exp.PackingListLineAdd(3, id1, "ART01", "Parafuso M6x20", "5600000000011", 100, 2, 1, "P2", 3))
        Assert.Equal(1, exp.PackingListLineUpd(id1, 3, id1, "ART01", "Parafuso M6x20", "5600000000011", 100, 2, 1, "P1", 1))
        Assert.Equal(1, exp.PackingListLineDel(id2))
        ' The updated line now has pallet P1, the added line has P2, and the ART05 line is gone.
        Assert.Equal("ART01:P1,ART01:P2", Paletes(3))
        Assert.Equal(2, exp.PackingListRebuild(3).List.Count)
        ' Rebuild throws the edits away and builds the two lines again with empty pallets.
        Assert.Equal("ART01:,ART05:", Paletes(3))
    End Sub

    <Fact>
    Public Sub J20_CWPackingListPercorreEAlteraAsLinhas()
        ' Encomenda is set before the first move, since the lines load on that first call and use
        ' whatever value it holds then.
        Dim pl As New CWPackingList With {.Encomenda = 3}
        Assert.True(pl.MoveFirst())
        Assert.Equal("ART01", pl.ItemActual().Artigo)
        Assert.True(pl.MoveNext())
        Dim id = pl.ItemActual().Id
        Assert.Equal("ART05", pl.ItemActual().Artigo)
        Assert.False(pl.MoveNext())
        ' Moving past the last line returns False and sets Eof.
        Assert.True(pl.Eof())
        Assert.Equal(1, pl.LineUpd(id, 3, id, "ART05", "Chave de fendas 6mm", "", 12, 1, 1, "P7", 2))
        Assert.Equal(1, pl.LineAdd(3, id, "ART05", "Chave de fendas 6mm", "", 12, 1, 1, "P8", 3))
        Assert.Equal(1, pl.LineDel(id))
        ' The writes reach the database, but the cursor's loaded list still holds the old lines
        ' until Rebuild.
        Assert.Equal("ART01:,ART05:P8", Paletes(3))
        pl.Rebuild()
        Assert.True(pl.MoveLast())
        ' After Rebuild, the cursor sees the rebuilt list, in which the last line has no pallet.
        Assert.Equal("", pl.ItemActual().Paletes)
        Assert.Equal("ART01:,ART05:", Paletes(3))
    End Sub

    <Fact>
    Public Sub J20_LinhasSoSaoConstruidasQuandoNaoHaNenhuma()
        ' Lines not separated are left out; an extra line of an article unknown to the ERP gets factor 1.
        Db.Valor("UPDATE velvovo_ARM_EncEmExpLines SET QntSep = 0 WHERE Encomenda = 3 AND Artigo = 'ART05'")
        Db.Valor("INSERT INTO velvovo_ARM_EncEmExpLines (Encomenda, Artigo, Descricao, LinExtra, QntNec, QntRec, QntSep) VALUES (3, 'XPTO', 'Caixa extra', 1, 1, 1, 1)")
        Assert.Equal("ART01:,XPTO:", Paletes(3))
        ' XPTO is unknown to the ERP, so its factor is 1.
        Assert.Equal(1.0, CType(exp.PackingListGet(3).List(2), CWPackingListLinha).Factor)
        ' While one line is left nothing is rebuilt; with none left, they are built again.
        Dim ids = exp.PackingListGet(3).List.Cast(Of CWPackingListLinha).Select(Function(l) l.Id).ToList
        Assert.Equal(1, exp.PackingListLineDel(ids(0)))
        ' One line is left, so reading the list rebuilds nothing.
        Assert.Equal("XPTO:", Paletes(3))
        Assert.Equal(1, exp.PackingListLineDel(ids(1)))
        ' With no lines left, the read builds them again from the order lines, so both come back.
        Assert.Equal("ART01:,XPTO:", Paletes(3))
        ' Unknown lines change nothing; an order without lines in expedition has no packing list.
        Assert.Equal(0, exp.PackingListLineDel(ids(0)))
        Assert.Equal(0, exp.PackingListLineUpd(ids(0), 3, 1, "ART01", "", "", 1, 1, 1, "", 1))
        Assert.Equal(0, exp.PackingListGet(1).List.Count)
    End Sub

End Class
