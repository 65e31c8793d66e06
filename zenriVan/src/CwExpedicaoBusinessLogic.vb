' Sits between the COM-facing cursor classes and a meldeLin.Expedicao instance, turning the row
' lists it returns into keyed Collections wrapped in list objects and passing write calls straight
' through. The read methods share one pattern: fetch a List of result rows, build one domain
' object per row, add it to a Collection under its Id as a string, then assign that Collection to
' the list object's List property. Write methods hand back the Long that Expedicao returns without
' inspecting it.
Option Strict Off
Option Explicit On

Imports System
Imports Microsoft.VisualBasic.DateAndTime


''' <summary>
''' Friend scope keeps COM clients from creating this class directly. Each cursor class builds its
''' own instance in its constructor.
''' </summary>
Friend Class CwExpedicaoBusinessLogic
    ''' <summary>
    ''' Created once in the constructor and shared by every method of this instance.
    ''' </summary>
    Private oGa As meldeLin.Expedicao

    Public Sub New()
        oGa = New meldeLin.Expedicao
    End Sub

    ''' <summary>
    ''' Turns each row for the order into an EncomendaLinha. An empty result still yields a list
    ''' with an empty Collection, which the cursor classes report as both Eof and Bof.
    ''' </summary>
    Public Function EncomendasLinhas(ByVal Encomenda As Long) As EncomendaLinhasList
        Dim Results As EncomendaLinhasList = New EncomendaLinhasList
        Dim Records As List(Of brameRel.velvovo_ARM_ArtigosEncomenda_Get_Result)
        Dim Item As brameRel.velvovo_ARM_ArtigosEncomenda_Get_Result
        ' Collection.Add raises ArgumentException when a key is already present, so two rows with
        ' the same ID would abort the whole load.
        Dim oCol As New Collection

        Records = oGa.EncomendaExpedicaoLinesGet(Encomenda)

        For Each Item In Records
            ' Se quiser isto num objecto Table alterar aqui *** [  Underscore ]
            oCol.Add(New EncomendaLinha(Item.ID, Item.ENCOMENDA, Item.ARTIGO, Item.ARTNOME, Item.ARTLOCALIZACAO, Item.ARTEXISTARMEXP,
                                    Item.ARTQNTNEC, Item.ARTQNTREC, Item.ARTQNTSEP, Item.ARTQNTTRF, Item.LINTRF, Item.DBTS), Item.ID.ToString)
        Next

        ' The Collection keeps insertion order, so cursor position 1 is the first row Expedicao
        ' returned.
        Results.List = oCol
        Return Results
    End Function

    ''' <summary>
    ''' Writes the received, separated and transferred quantities and the transfer line in one call,
    ''' where the two methods below each change a single quantity.
    ''' </summary>
    Public Function ArtigoDaEncomendaUpdate(ByVal linId As Long, ByVal qntrec As Double, ByVal qntsep As Double,
                ByVal qnttrf As Double, ByVal trflin As Long) As Long

        Return oGa.ArtigoDaEncomendaUpdate(linId, qntrec, qntsep, qnttrf, trflin)
    End Function

    Public Function ArtigoDaEncomendaUpdateQntRecolhida(ByVal linId As Long, ByVal qntrec As Double) As Long
        ' The Long result comes back unchanged, and CWLinhasEncomenda narrows it to Integer.
        Return oGa.ArtigoDaEncomendaUpdateQntRecolhida(linId, qntrec)
    End Function

    Public Function ArtigoDaEncomendaUpdateQntSeparada(ByVal linId As Long, ByVal qntsep As Double) As Long
        Return oGa.ArtigoDaEncomendaUpdateQntSeparada(linId, qntsep)
    End Function

    Public Function EncomendasProntas(ByVal dtDesde As DateTime) As EncomendasProntasList
        Return New EncomendasProntasList
    End Function

    ''' <summary>
    ''' Order, user and terminal are passed through unchanged, and Expedicao's result is returned as
    ''' is.
    ''' </summary>
    Public Function EncomendaColocaEmRecolha(ByVal Encomenda As Long, ByVal UserId As Long, ByVal Terminal As String) As Long
        Return oGa.EncomendaColocaEmRecolha(Encomenda, UserId, Terminal)

    End Function

    ''' <summary>
    ''' Builds EncomendaLinha objects in the same shape as EncomendasLinhas. The call takes no order
    ''' here, so each object carries its own ENCOMENDA value from its row.
    ''' </summary>
    Public Function ArtigosEmRecolha() As EncomendaLinhasList
        Dim Results As EncomendaLinhasList = New EncomendaLinhasList
        Dim Records As List(Of brameRel.velvovo_ARM_ArtigosEmRecolha_Get_Result)
        Dim Item As brameRel.velvovo_ARM_ArtigosEmRecolha_Get_Result
        Dim oCol As New Collection
        Records = oGa.ArtigosEmRecolha()
        ' Keys are row IDs, so the same duplicate-key rule as in EncomendasLinhas applies.
        For Each Item In Records
            ' Se quiser isto num objecto Table alterar aqui *** [  Underscore ]
            oCol.Add(New EncomendaLinha(Item.ID, Item.ENCOMENDA, Item.ARTIGO, Item.ARTNOME, Item.ARTLOCALIZACAO, Item.ARTEXISTARMEXP,
                                    Item.ARTQNTNEC, Item.ARTQNTREC, Item.ARTQNTSEP, Item.ARTQNTTRF, Item.LINTRF, Item.DBTS), Item.ID.ToString)
        Next

        Results.List = oCol
        Return Results
    End Function

    ''' <summary>
    ''' This update is keyed by article code, not by line id as in the per-order updates above.
    ''' </summary>
    Public Function ArtigoEmRecolhaUpdateQntRecolhida(ByVal artigo As String, ByVal qntrec As Double) As Long
        Return oGa.ArtigoEmRecolhaUpdateQntRecolhida(artigo, qntrec)

    End Function


#Region "Packing List"

    ''' <summary>
    ''' Uses the same mapping as PackingListRebuild and differs only in the Expedicao call that
    ''' supplies the rows.
    ''' </summary>
    Public Function PackingListLinhas(ByVal Encomenda As Long) As PackingListLinhaList
        Dim Results As PackingListLinhaList = New PackingListLinhaList
        Dim Records As List(Of brameRel.velvovo_ARM_PackingList_Get_Result)
        Dim Item As brameRel.velvovo_ARM_PackingList_Get_Result
        Dim oCol As New Collection
        Records = oGa.PackingListGet(Encomenda)
        For Each Item In Records
            ' Se quiser isto num objecto Table alterar aqui *** [  Underscore ]
            oCol.Add(New PackingListLinha(Item.Id, Item.Encomenda, Item.EncLinha, Item.Artigo, Item.Nome,
                                          Item.CodBarras, Item.Factor, Item.Unidades, Item.Caixas, Item.Paletes, Item.Ordem,
                                          Item.DBTS), Item.Id.ToString)
        Next

        Results.List = oCol
        Return Results
    End Function

    ''' <summary>
    ''' Expedicao's rebuild call supplies the rows, so the list reflects whatever that call returns.
    ''' CWPackingList.Rebuild then replaces its cached list with this one.
    ''' </summary>
    Public Function PackingListRebuild(ByVal Encomenda As Long) As PackingListLinhaList
        Dim Results As PackingListLinhaList = New PackingListLinhaList
        Dim Records As List(Of brameRel.velvovo_ARM_PackingList_Get_Result)
        Dim Item As brameRel.velvovo_ARM_PackingList_Get_Result
        Dim oCol As New Collection
        Records = oGa.PackingListRebuild(Encomenda)
        For Each Item In Records
            ' Se quiser isto num objecto Table alterar aqui *** [  Underscore ]
            oCol.Add(New PackingListLinha(Item.Id, Item.Encomenda, Item.EncLinha, Item.Artigo, Item.Nome,
                                          Item.CodBarras, Item.Factor, Item.Unidades, Item.Caixas, Item.Paletes, Item.Ordem,
                                          Item.DBTS), Item.Id.ToString)
        Next

        Results.List = oCol
        Return Results
    End Function

    ''' <summary>
    ''' Adicionar    Linha a PackingList
    ''' </summary>
    ''' <param name="Encomenda"></param>
    ''' <param name="EncLinha"></param>
    ''' <param name="artigo"></param>
    ''' <param name="nome"></param>
    ''' <param name="codbarras"></param>
    ''' <param name="factor"></param>
    ''' <param name="unidades"></param>
    ''' <param name="caixas"></param>
    ''' <param name="paletes"></param>
    ''' <param name="ordem"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PackingListLineAdd(ByVal Encomenda As Long, ByVal EncLinha As Long, ByVal artigo As String, ByVal nome As String,
        ByVal codbarras As String, ByVal factor As Double, ByVal unidades As Double, ByVal caixas As Integer,
        ByVal paletes As String, ByVal ordem As Long) As Long
        ' Arguments pass through unchanged. The caller's Integer values widen to the Long
        ' parameters on the way in.
        Return oGa.PackingListLineAdd(Encomenda, EncLinha, artigo, nome, codbarras, factor, unidades, caixas, paletes, ordem)

    End Function

    ''' <summary>
    ''' Apagar uma Linha da PackingList
    ''' </summary>
    ''' <param name="lineId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function PackingListLineDel(ByVal lineId As Integer) As Long
        ' Returns Expedicao's result for the deletion without checking it.
        Return oGa.PackingListLineDel(lineId)

    End Function


    Public Function PackingListLineUpd(ByVal lineId As Integer, ByVal Encomenda As Long, ByVal EncLinha As Long, ByVal artigo As String, ByVal nome As String,
        ByVal codbarras As String, ByVal factor As Double, ByVal unidades As Double, ByVal caixas As Integer,
        ByVal paletes As String, ByVal ordem As Long) As Long
        ' lineId picks the row to change, and the other arguments match PackingListLineAdd.
        Return oGa.PackingListLineUpd(lineId, Encomenda, EncLinha, artigo, nome, codbarras, factor, unidades, caixas, paletes, ordem)

    End Function


#End Region

    ''' <summary>
    ''' Maps each order-state row to an EstadoEncomendas object keyed by Id. The Collection keeps
    ''' the order in which Expedicao returned the rows.
    ''' </summary>
    Public Function EstadoEncomendas() As EstadoEncomendasList
        Dim Results As EstadoEncomendasList = New EstadoEncomendasList
        Dim Records As List(Of brameRel.velvovo_ARM_EstadoEncomendas)
        Dim Item As brameRel.velvovo_ARM_EstadoEncomendas
        Dim oCol As New Collection
        Records = oGa.EstadosDasEncomendas()
        For Each Item In Records
            ' Se quiser isto num objecto Table alterar aqui *** [  Underscore ]
            oCol.Add(New EstadoEncomendas(Item.Id, Item.Estado, Item.Sequencia, Item.Automatico,
                                          Item.Cor), Item.Id.ToString)
        Next

        Results.List = oCol
        Return Results
    End Function

    ''' <summary>
    ''' Same pattern for priorities, where each entry carries only an Id and a Prioridade. A
    ''' duplicate Id raises ArgumentException from Collection.Add.
    ''' </summary>
    Public Function PrioridadeEncomendas() As PrioridadeEncomendasList
        Dim Results As PrioridadeEncomendasList = New PrioridadeEncomendasList
        Dim Records As List(Of brameRel.velvovo_ARM_PrioridadeEncomendas)
        Dim Item As brameRel.velvovo_ARM_PrioridadeEncomendas
        Dim oCol As New Collection
        Records = oGa.PrioridadesDasEncomendas()
        For Each Item In Records
            ' Se quiser isto num objecto Table alterar aqui *** [  Underscore ]
            oCol.Add(New PrioridadeEncomendas(Item.Id, Item.Prioridade), Item.Id.ToString)
        Next

        Results.List = oCol
        Return Results
    End Function

End Class
