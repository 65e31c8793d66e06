' COM-visible wrapper that exposes inventory counts and inventory preparations by forwarding calls
' to one BlInventario instance created in the constructor. PreparacaoCriar returns the new
' identifier to the caller through its ByRef Id. PreparacaoLinhasGet also reports the number of
' lines it returned through Total.
Imports zenriVan.zenriVan
Imports brameRel.CWPropriedades

''' <summary>
''' The three constants below supply the COM class, interface and events identifiers, so changing
''' them changes the identity clients bind to.
''' </summary>
<ComClass(ComWrappInventario.ClassId, ComWrappInventario.InterfaceId, ComWrappInventario.EventsId)>
Public Class ComWrappInventario

    Public Const ClassId = "dcba5c33-6525-4f00-b409-83f998821c16"
    Public Const InterfaceId = "3ed977a6-d2db-41a9-9c01-60e77ed56d39"
    Public Const EventsId = "8fb7d71a-b170-4473-9c9d-9e242ff07dea"

    ''' <summary>
    ''' This field starts as Nothing and the constructor replaces it, so every method relies on the
    ''' constructor having run.
    ''' </summary>
    Dim mBlInventario As BlInventario = Nothing

    Public Sub New()
        mBlInventario = New BlInventario
    End Sub

    Public Function ContagensNaoIntegradas() As CWLstContagens
        Return mBlInventario.ContagensNaoIntegradas()
    End Function

    Public Function ContagensIntegradas() As CWLstContagens
        Return mBlInventario.ContagensIntegradas()
    End Function

    Public Function ContagemValidaCodigoBarras(codbarras As String) As CWContagemValidaCodBar
        Return mBlInventario.ContagemValidaCodigoBarras(codbarras)
    End Function

    Public Function ContagemUpdate(Id As Integer, UnidadeContagem As String, contagemfinal As Double, armazem As String) As CWExpResult
        Return mBlInventario.ContagemUpdate(Id, UnidadeContagem, contagemfinal, armazem)
    End Function

    ''' <summary>
    ''' sListaIds is forwarded as one string, and any splitting into ids happens in the business
    ''' layer.
    ''' </summary>
    Public Function ContagemDelete(sListaIds As String) As CWExpResult
        Return mBlInventario.ContagemDelete(sListaIds)
    End Function

    Public Function ContagemIntegrar(idPreparacao As Integer, IdContagem As Integer, Comando As ComandoIntegracao) As CWExpResult
        Return mBlInventario.ContagemIntegrar(idPreparacao, IdContagem, Comando)
    End Function

    Public Function PreparacoesHeadersGet() As CWLstPreparacaoHeader
        Return mBlInventario.PreparacoesHeadersGet()
    End Function

    ''' <summary>
    ''' Id is ByRef here and is passed on to the business layer, so whatever value it assigns
    ''' reaches the COM caller.
    ''' </summary>
    Public Function PreparacaoCriar(descr As String, datacriacao As Date, Tipo As CWPreparacaoHeader.EnumPreparacaoTipo, ByRef Id As Integer) As CWExpResult
        Return mBlInventario.PreparacaoCriar(descr, datacriacao, Tipo, Id)
    End Function

    Public Function PreparacaoHeaderUpdate(idpreparacao As Integer, DataCriacao As Date, DataFecho As Date, Descricao As String) As CWExpResult
        Return mBlInventario.PreparacaoHeaderUpdate(idpreparacao, DataCriacao, DataFecho, Descricao)
    End Function

    Public Function PreparacaoHeaderGet(idpreparacao As Integer) As CWPreparacaoHeader
        Return mBlInventario.PreparacaoHeaderGet(idpreparacao)
    End Function

    Public Function PreparacaoLinhasGet(ByVal idPreparacao As Integer, ByRef Total As Integer) As CWLstPreparacaoLinha
        ' Total is set from res.Lst.Count, so the business layer must return an object with a
        ' list. For example, 12 returned lines give Total = 12.
        Dim res As CWLstPreparacaoLinha = mBlInventario.PreparacaoLinhasGet(idPreparacao)
        Total = res.Lst.Count
        Return res
    End Function

    Public Function PreparacaoLinhasUpdatePrCustoByArtigo(idPreparacao As Integer, artigo As String, prCusto As Double) As CWExpResult
        Return mBlInventario.PreparacaoLinhasUpdatePrCustoByArtigo(idPreparacao, artigo, prCusto)
    End Function

    Public Function PreparacaoLinhasGeraDocumento(idPreparacao As Integer, listIds As String, Datadoc As Date) As CWExpResult
        Return mBlInventario.PreparacaoLinhasGeraDocumento(idPreparacao, listIds, Datadoc)
    End Function

    ''' <summary>
    ''' The CSV file name is forwarded as given, so the path is resolved wherever BlInventario opens
    ''' the file.
    ''' </summary>
    Public Function PreparacaoImportarPrcCusto(idPreparacao As Integer, sCSVfileName As String) As CWExpResult
        Return mBlInventario.PreparacaoImportarPrcCusto(idPreparacao, sCSVfileName)
    End Function

End Class
