' Adds the dispatch operations on orders to the Expedicao class: it reads order lists, history,
' conference lines and packing lists through stored procedures on mDbContexto, and it writes order
' state changes. Most reads follow one shape: log the start, call the procedure, log and rethrow
' any error with its inner message, log the end, then materialize the rows into a list. Writes
' report failure through an ArmResult or a Boolean instead of throwing. The main flow runs in two
' steps: EncomendaProntaSet compares collected and separated quantities before marking an order
' ready, and EncomendaFinalizar requires that ready state, builds the ERP document through mNxtApi
' between ApiInicializar and Terminar, then records the outcome.
Imports brameRel
Imports System.Linq
Imports System.Data.Objects

Partial Public Class Expedicao


    ''' <summary>
    ''' Marks the order ready only if no line has QntRec greater than QntSep. Every offending line
    ''' adds its own message, so the caller sees all of them, not just the first. Database
    ''' exceptions are logged here and returned in the result.
    ''' </summary>
    Public Function EncomendaProntaSet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer) As ArmResult
        ' The result starts as success, and the line checks below can only turn it into error, so
        ' the ready procedure runs only when no line failed.
        Dim result As New ArmResult(ArmResult.EnumResultType.success)
        Dim msgerro As String = String.Empty
        Dim linha As String

        ' The last argument logs the start and end entries only when TipoLog is EmDebug, while the
        ' error entry in Catch passes True and is always logged.
        mLog.LogInfo("ConExpedição::EncomendaProntaSet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            'Verifica se todos os artigos foram recolhidos
            Dim qArtigos As List(Of velvovo_ARM_SeparacaoArtigos_Get_Result)
            qArtigos = SeparacaoArtigosGet(0, "", EncomendaId, 0, 0)
            If result.resType = ArmResult.EnumResultType.success Then
                linha = "A quantidade Recolhida {0} do Artigo {1} é superior à quantidade Separada {2}. "
                For Each f As velvovo_ARM_SeparacaoArtigos_Get_Result In qArtigos
                    ' Rows with an empty Artigo are skipped, so they can never block the order.
                    If f.Artigo <> "" Then
                        ' With QntRec 5 and QntSep 3 the order is refused with "A quantidade
                        ' Recolhida 5 do Artigo X é superior à quantidade Separada 3."; equal
                        ' quantities, or QntRec below QntSep, pass.
                        If f.QntRec > f.QntSep Then
                            result.resType = ArmResult.EnumResultType.error
                            ' Each message ends with a newline, so two offending articles give two
                            ' lines of text in resMessage.
                            result.resMessage &= String.Format(linha, f.QntRec, f.Artigo, f.QntSep) & vbNewLine
                        End If
                    End If
                Next
            End If

            If result.resType <> ArmResult.EnumResultType.error Then
                ' This is reached only when no article failed; an exception here is caught below,
                ' so the caller gets an error result rather than an exception.
                mDbContexto.velvovo_ARM_PrepEncomendasParaPronta_Set(EncomendaId, Terminal, UtilizadorId)
            End If
        Catch ex As Exception
            msgerro = "ConExpedição::EncomendaProntaSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                msgerro = msgerro & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(msgerro, EventLogEntryType.Error, 0, True)
            ' The result is replaced whole, so any per-article messages gathered before the
            ' exception are dropped in favour of the exception text.
            result = New ArmResult(ArmResult.EnumResultType.error, msgerro)
        End Try

        mLog.LogInfo("ConExpedição::EncomendaProntaSet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result
    End Function

    ''' <summary>
    ''' Returns the history rows since desde for one user; unlike the Set methods, a failure is
    ''' logged and then rethrown to the caller.
    ''' </summary>
    Public Function EncomendasHistoricoGet(ByVal UtilizadorId As Integer, ByVal desde As Date) As List(Of velvovo_ARM_HistEncomendas_Get_Result)
        Dim q As ObjectResult(Of velvovo_ARM_HistEncomendas_Get_Result) = Nothing
        Dim msgerro As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasHistoricoGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            q = mDbContexto.velvovo_ARM_HistEncomendas_Get(desde, UtilizadorId)
        Catch ex As Exception
            msgerro = "ConExpedição::EncomendasHistoricoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                msgerro = msgerro & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(msgerro, EventLogEntryType.Error, 0, True)
            ' Rethrowing is what keeps q from being used while still Nothing: without it, ToList
            ' below would fail with a null reference instead of the real error.
            Throw
        End Try

        mLog.LogInfo("ConExpedição::EncomendasHistoricoGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        ' ToList reads the ObjectResult once into a list; an ObjectResult can be enumerated only
        ' once, so callers get a reusable list.
        Return q.ToList()
    End Function

    ''' <summary>
    ''' Same shape as EncomendasHistoricoGet but without a user filter: all conference history since
    ''' desde, with errors rethrown after logging.
    ''' </summary>
    Public Function EncomendasHistoricoConfGet(ByVal desde As Date) As List(Of velvovo_ARM_HistConferencias_Get_Result)
        Dim q As ObjectResult(Of velvovo_ARM_HistConferencias_Get_Result) = Nothing
        Dim msgerro As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasHistoricoConfGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            q = mDbContexto.velvovo_ARM_HistConferencias_Get(desde)
        Catch ex As Exception
            msgerro = "ConExpedição::EncomendasHistoricoConfGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                msgerro = msgerro & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(msgerro, EventLogEntryType.Error, 0, True)
            Throw
        End Try

        mLog.LogInfo("ConExpedição::EncomendasHistoricoConfGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return q.ToList()
    End Function
    ''' <summary>
    ''' The eight bounds go to the procedure unchanged as four ini/fin pairs; whether the bounds are
    ''' inclusive and how empty values are treated is decided by the procedure.
    ''' </summary>
    Public Function EncomendasHistoricoRupturasGet(ByVal dtini As Date, ByVal dtfin As Date, ByVal vndini As String, _
                                                   ByVal vndfin As String, ByVal cliini As String, ByVal clifin As String, _
                                                   ByVal artini As String, ByVal artfin As String) As List(Of velvovo_ARM_HistRupturas_Get_Result)
        Dim q As ObjectResult(Of velvovo_ARM_HistRupturas_Get_Result) = Nothing
        Dim msgerro As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasHistoricoRupturasGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            q = mDbContexto.velvovo_ARM_HistRupturas_Get(dtini, dtfin, vndini, vndfin, cliini, clifin, artini, artfin)
        Catch ex As Exception
            msgerro = "ConExpedição::EncomendasHistoricoRupturasGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                msgerro = msgerro & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(msgerro, EventLogEntryType.Error, 0, True)
            Throw
        End Try

        mLog.LogInfo("ConExpedição::EncomendasHistoricoRupturasGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return q.ToList()
    End Function
    ''' <summary>
    ''' Returns the conference lines of one order, rethrowing after logging on failure.
    ''' </summary>
    Public Function EncomendasLinhasConferenciaGet(ByVal EncomendaId As Integer) As List(Of velvovo_ARM_ConfLinhas_Get_Result)
        Dim q As ObjectResult(Of velvovo_ARM_ConfLinhas_Get_Result) = Nothing
        Dim msgerro As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasLinhasConferenciaGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            q = mDbContexto.velvovo_ARM_ConfLinhas_Get(EncomendaId)
        Catch ex As Exception
            msgerro = "ConExpedição::EncomendasLinhasConferenciaGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                msgerro = msgerro & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(msgerro, EventLogEntryType.Error, 0, True)
            Throw
        End Try

        mLog.LogInfo("ConExpedição::EncomendasLinhasConferenciaGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return q.ToList()
    End Function

    ''' <summary>
    ''' Returns an ArmResult instead of throwing, so EncomendaFinalizar can use its result directly
    ''' when converting.
    ''' </summary>
    Public Function EncomendaConvertidaSet(ByVal Tpdoc As String, ByVal Numdoc As Integer, ByVal Serie As Integer, ByVal Ano As Integer) As ArmResult
        Dim result As New ArmResult(ArmResult.EnumResultType.success)
        Dim msgerro As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendaConvertidaSet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            ' The procedure takes the year before the number (Tpdoc, Serie, Ano, Numdoc), an order
            ' that differs from this method's signature, so arguments must be mapped by name, not
            ' position.
            mDbContexto.velvovo_ARM_PrepEncomendaConvertida_Set(Tpdoc, Serie, Ano, Numdoc)
        Catch ex As Exception
            msgerro = "ConExpedição::EncomendaConvertidaSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                msgerro = msgerro & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(msgerro, EventLogEntryType.Error, 0, True)
            result = New ArmResult(ArmResult.EnumResultType.error, msgerro)
        End Try

        mLog.LogInfo("ConExpedição::EncomendaConvertidaSet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result
    End Function

    ''' <summary>
    ''' Tells whether the order has a conference header, by counting header rows for it.
    ''' </summary>
    Public Function EncomendaEmConferenciaFechoGet(ByVal EncomendaId As Integer) As Boolean
        Dim q As IQueryable(Of velvovo_ARM_EncConferenciaHeader)
        Dim msgerro As String = String.Empty
        Dim jaconf As Boolean = False

        mLog.LogInfo("ConExpedição::EncomendaEmConferenciaFechoGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            q = From p In mDbContexto.velvovo_ARM_EncConferenciaHeader _
                       Where p.Encomenda = EncomendaId
            ' True only when exactly one header row exists; zero rows or two or more both give
            ' False.
            jaconf = q.Count = 1
        Catch ex As Exception
            msgerro = "ConExpedição::EncomendaEmConferenciaFechoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                msgerro = msgerro & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            ' Errors are only logged, so a failed query reads as False to the caller.
            mLog.LogInfo(msgerro, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("ConExpedição::EncomendaEmConferenciaFechoGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return jaconf
    End Function

    Public Function EncomendaEmConferenciaReabreSet(ByVal EncomendaId As Integer) As Boolean
        Dim msgerro As String = String.Empty
        ' True unless the reopen procedure throws; nothing the procedure returns is examined.
        Dim res As Boolean = True

        mLog.LogInfo("ConExpedição::EncomendaEmConferenciaReabreSet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            mDbContexto.velvovo_ARM_ConfReabrir_Set(EncomendaId)
        Catch ex As Exception
            msgerro = "ConExpedição::EncomendaEmConferenciaReabreSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                msgerro = msgerro & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(msgerro, EventLogEntryType.Error, 0, True)
            res = False
        End Try

        mLog.LogInfo("ConExpedição::EncomendaEmConferenciaReabreSet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Return res
    End Function


    ''' <summary>
    ''' None of the packing-list methods log or catch, so database errors reach the caller as
    ''' exceptions.
    ''' </summary>
    Public Function PackingListGet(ByVal Encomenda As Int64) As List(Of velvovo_ARM_PackingList_Get_Result)
        Dim q As ObjectResult(Of velvovo_ARM_PackingList_Get_Result)

        q = mDbContexto.velvovo_ARM_PackingList_Get(Encomenda)


        Return q.ToList
    End Function

    Public Function PackingListDel(ByVal Encomenda As Int64) As Int64
        ' The procedure's Int64 return value is passed back unchanged.
        Return mDbContexto.velvovo_ARM_PackingList_Del(Encomenda)
    End Function

    Public Function PackingListRebuild(ByVal Encomenda As Int64) As List(Of velvovo_ARM_PackingList_Get_Result)
        ' The delete runs first and the same order is then read back, so the returned list is
        ' whatever the Get procedure yields after the delete; if the delete throws, no read is
        ' made.
        mDbContexto.velvovo_ARM_PackingList_Del(Encomenda)
        Return PackingListGet(Encomenda)
    End Function

    Public Function PackingListLineAdd(ByVal Encomenda As Int64, ByVal EncLinha As Int64, ByVal artigo As String, ByVal nome As String, _
                    ByVal codbarras As String, ByVal factor As Double, ByVal unidades As Double, ByVal caixas As Int32, _
                    ByVal paletes As String, ByVal ordem As Int64) As Int64
        ' Every argument is passed straight through in signature order, with paletes kept as text
        ' and caixas as a 32-bit integer.
        Return mDbContexto.velvovo_ARM_PackingList_LineAdd(Encomenda, EncLinha, artigo, nome, codbarras, factor, unidades, caixas, _
                                                    paletes, ordem)
    End Function

    Public Function PackingListLineDel(ByVal lineId As Integer) As Int64
        ' The Integer line id is passed as is, and the procedure's return value is handed back.
        Return mDbContexto.velvovo_ARM_PackingList_LineDel(lineId)
    End Function
    Public Function PackingListLineUpd(ByVal lineId As Integer, ByVal Encomenda As Int64, ByVal EncLinha As Int64, ByVal artigo As String, ByVal nome As String, _
                    ByVal codbarras As String, ByVal factor As Double, ByVal unidades As Double, ByVal caixas As Int32, _
                    ByVal paletes As String, ByVal ordem As Int64) As Int64
        ' Like PackingListLineAdd, with the line id first to pick the row being updated.
        Return mDbContexto.velvovo_ARM_PackingList_LineUpd(lineId, Encomenda, EncLinha, artigo, nome, codbarras, factor, unidades, caixas, _
                                                    paletes, ordem)
    End Function

    ''' <summary>
    ''' Turns a ready order into an ERP document of the given type, series and sector, one line per
    ''' article with its separated quantity, records that document on the order and takes the order
    ''' out of the ready state. With Converte the order's own ERP document is closed as converted.
    ''' Nothing is written when the ERP session does not start or the ERP refuses the document.
    ''' </summary>
    Public Function EncomendaFinalizar(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer, ByVal TipoDoc As String, ByVal Serie As String, ByVal Sector As String, ByVal Converte As Boolean) As ArmResult
        ' Each guard below reassigns result, and only a success lets the ERP section run.
        Dim result As New ArmResult(ArmResult.EnumResultType.success)
        Dim Doc As Object = Nothing
        Dim linha As Object = Nothing
        ' terceiro stays Nothing until the customer is read, and Finally uses that to decide
        ' whether credit controls must be restored, so a failure before that point never touches
        ' the customer.
        Dim terceiro As String = Nothing
        ' These two parameters are filled by the procedure call that turns the controls off;
        ' Finally writes their Value back for the same customer.
        Dim ctrlPlf As New ObjectParameter("ANTCTRLPLF", 0)
        Dim ctrlVen As New ObjectParameter("ANTCTRLVEN", 0)
        ' Records whether the semaphore was set, so Finally releases it only when this call took
        ' it.
        Dim semaforo As Boolean = False
        Dim msgerro As String = ""

        mLog.LogInfo("ConExpedição::EncomendaFinalizar Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            ' Only the first parameters row is used; if there is none, the order fails with error
            ' 11900.
            Dim param As velvovo_ARM_Parametros = mDbContexto.velvovo_ARM_Parametros.FirstOrDefault()
            Dim props As List(Of velvovo_ARM_PrepEncomendaPropriedades_Get_Result) = EncomendaPropriedadesGet(EncomendaId)
            If IsNothing(param) Then
                result = New ArmResult(ArmResult.EnumResultType.error, ErrorDescription(11900))
            ElseIf props.Count = 0 OrElse Not props.First.ENCESTADO.Equals(param.EncExpPronta) Then
                result = New ArmResult(ArmResult.EnumResultType.error, ErrorDescription(11005))
            Else
                ' The API is started only after both checks pass, while Terminar in Finally runs
                ' on every path, including when the API was never started.
                result = ApiInicializar()
            End If

            If result.resType = ArmResult.EnumResultType.success Then
                ' Documents are written one at a time across processes.
                semaforo = mNxtApi.Semaforo_SetRed()
                ' First throws if the procedure returns no row; the Catch then handles it with
                ' terceiro still Nothing, so no controls are changed.
                terceiro = mDbContexto.velvovo_ARM_PrepEncomendaNxtCabDetails_Get(EncomendaId).First.TERCEIRO
                ' The customer's credit limit and overdue controls are off while the document is
                ' written, and are put back in Finally.
                mDbContexto.velvovo_ARM_Cliente_ControlaPlafond_Set(terceiro, 0, 0, ctrlPlf, ctrlVen)

                ' Doc and linha are typed Object, so their members are bound at run time and a
                ' wrong member name fails only when the line executes.
                Doc = mNxtApi.NextDocComercialAlocar
                With Doc.Cab
                    .TipoDocumento = TipoDoc
                    .Sector = Sector
                    .Serie = Serie
                    .Terceiro = terceiro
                    ' The date is today on the local clock, formatted as dd-MM-yyyy text.
                    .Data = Format(Now, "dd-MM-yyyy")
                    .Moeda = mNxtApi.ParAplMoedaNacional
                    .IvaIncluido = 0
                    .RegimeIva = mNxtApi.ParAplRegIvaNacional
                End With
                ' The header is validated after all header fields are set and before any line is
                ' added.
                Doc.Validar()

                For Each f As velvovo_ARM_SeparacaoArtigos_Get_Result In SeparacaoArtigosGet(UtilizadorId, "", EncomendaId, 0, 0)
                    ' Only separated quantities above zero become lines: an article with QntSep 0
                    ' is left out, and one with QntSep 4 gives a line of quantity 4.
                    If f.QntSep > 0 Then
                        linha = mNxtApi.NextDocComercialLinhaAlocar
                        linha.TipoDeLinha = 1 'Linha de artigo
                        linha.Artigo = f.Artigo
                        linha.Armazem = param.ArmazemExpedicao
                        ' Values are suggested after Artigo and Armazem are set and before the
                        ' quantities, so the quantities written next are the last values assigned
                        ' to the line.
                        Doc.SugereValoresLin(linha, True, True, True, False, True, False, True)
                        linha.Quantidade = f.QntSep
                        linha.QuantidadeOrigem = f.QntSep
                        Doc.AdicionaLinha(linha)
                        ' Each line object is released right after it is added; Doc itself is
                        ' released in Finally.
                        mNxtApi.NextDocumentoLibertaObjecto(linha)
                    End If
                Next

                ' With bFinalizar the document is inserted and then finalized, and Doc comes back as
                ' the finalized document.
                If mNxtApi.NextDocComercialFinalizar(Doc, 1, True, True, msgerro) Then
                    ' The series is passed twice, the second time through CInt, so it must be
                    ' numeric text or this call throws and lands in Catch.
                    mDbContexto.velvovo_ARM_PrepEncomendaPropriedadesExt_Set(EncomendaId, Doc.Cab.TipoDocumento, Doc.Cab.Serie, CInt(Doc.Cab.Ano), CInt(Doc.Cab.NossoNoDocumento), CInt(Doc.Cab.Serie))
                    If Converte Then
                        ' Its result replaces the current one, but an error here does not stop the
                        ' next line, so the order is still marked finalized.
                        result = EncomendaConvertidaSet(Doc.Cab.TipoDocumento, Doc.Cab.NossoNoDocumento, Doc.Cab.Serie, Doc.Cab.Ano)
                    End If
                    ' The workstation comes from mSettings.PostoId, not from a method argument.
                    mDbContexto.velvovo_ARM_PrepEncomendasParaFinalizar_Set(EncomendaId, mSettings.PostoId, UtilizadorId)
                Else
                    ' msgerro carries whatever text the finalize call left in it.
                    result = New ArmResult(ArmResult.EnumResultType.error, msgerro)
                End If
            End If
        Catch ex As Exception
            ' The existing result object is changed in place, and its message is replaced by the
            ' exception text.
            result.resType = ArmResult.EnumResultType.error
            result.resMessage = "ConExpedição::EncomendaFinalizar Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                result.resMessage = result.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(result.resMessage, EventLogEntryType.Error, 0, True)
        Finally
            If Not IsNothing(terceiro) Then
                ' Restores the values captured earlier, and passes fresh output parameters only to
                ' satisfy the procedure signature.
                mDbContexto.velvovo_ARM_Cliente_ControlaPlafond_Set(terceiro, ctrlPlf.Value, ctrlVen.Value, New ObjectParameter("ANTCTRLPLF", 0), New ObjectParameter("ANTCTRLVEN", 0))
            End If
            ' Doc may still be Nothing when the failure came before allocation; the release is
            ' called regardless.
            mNxtApi.NextDocumentoLibertaObjecto(Doc)
            If semaforo Then mNxtApi.Semaforo_SetGreen()
            mNxtApi.Terminar()
        End Try
        mLog.LogInfo("ConExpedição::EncomendaFinalizar Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result
    End Function

    Private Function ApiInicializar() As ArmResult
        Dim result As New ArmResult(ArmResult.EnumResultType.success)
        Dim resInt As Int64 = 0
        Dim msgerro As String = ""

        Try
            ' A nonzero return from IniciarApi counts as failure, and the API is ended at once so
            ' no half-started session is left.
            resInt = mNxtApi.IniciarApi(mSettings.NxtPercursoNextWin, mSettings.NxtPercursoLog, mSettings.NxtEmpresa, mSettings.NxtUser, mSettings.NxtPassWord)
            If resInt <> 0 Then
                mNxtApi.Terminar()
                result.resType = ArmResult.EnumResultType.error
                result.resMessage = "Documentos::ApiInicializar Erro " & msgerro
            End If
        Catch ex As Exception
            result.resType = ArmResult.EnumResultType.error
            result.resMessage = "Documentos::ApiInicializar Erro " & ex.Message
            ' Exceptions are logged and returned as an error result; the caller sees no exception.
            mLog.LogInfo(result.resMessage, True)
        End Try

        Return result
    End Function


    Public Function EncomendasEmPreparacao(ByVal desde As Date,
                                 ByVal userid As Integer,
                                 ByVal terminal As String) As List(Of velvovo_ARM_EncomEmPreparacao_Get_Result)
        Dim q As ObjectResult(Of velvovo_ARM_EncomEmPreparacao_Get_Result)

        ' Only desde and userid are sent to the procedure.
        q = mDbContexto.velvovo_ARM_EncomEmPreparacao_Get(desde, userid)

        Return q.ToList()
    End Function

    ''' <summary>
    ''' Plain read with no logging or catching; exceptions reach the caller.
    ''' </summary>
    Public Function EncomendasParaExpedicaoGet(ByVal desde As Date) As List(Of velvovo_ARM_EncomParaExpedicao_Get_Result)
        Dim q As ObjectResult(Of velvovo_ARM_EncomParaExpedicao_Get_Result)

        q = mDbContexto.velvovo_ARM_EncomParaExpedicao_Get(desde)

        Return q.ToList()
    End Function

    Public Function EncomendasEmRecolha() As List(Of velvovo_ARM_EncomEmRecolha_Get_Result)
        Dim q As ObjectResult(Of velvovo_ARM_EncomEmRecolha_Get_Result)

        ' Takes no filter; the procedure alone decides which orders are listed.
        q = mDbContexto.velvovo_ARM_EncomEmRecolha_Get()

        Return q.ToList()
    End Function

    Public Function EncomendaUpdateObs(ByVal encId As Int64, ByVal userId As Integer, ByVal obs As String) As ArmResult
        Dim result As New ArmResult(ArmResult.EnumResultType.success)
        Try
            Dim q = From p In mDbContexto.velvovo_ARM_Encomendas
                    Where p.Id = encId
                    Select p
            ' Count and First each run a query; when no order has that id, nothing changes and
            ' success is still returned.
            If q.Count > 0 Then
                With q.First
                    .Observacoes = obs
                    .UserAlteracao = userId
                    ' The change is stamped with the local clock and the given user.
                    .DataAlteracao = Now
                End With
                ' SaveChanges commits every pending change in mDbContexto, not only this order's.
                mDbContexto.SaveChanges()
            End If
        Catch ex As Exception
            ' Errors become an error result carrying the exception message, and no log entry is
            ' written.
            result.resMessage = "Erro em EncomendaUpdateObs " & ex.Message
            result.resType = ArmResult.EnumResultType.error
        End Try

        Return result
    End Function

    Public Function EncomendaExpedicaoLinesGet(ByVal Encomenda As Int64) As List(Of velvovo_ARM_ArtigosEncomenda_Get_Result)
        Dim q As ObjectResult(Of velvovo_ARM_ArtigosEncomenda_Get_Result)

        q = mDbContexto.velvovo_ARM_ArtigosEncomenda_Get(Encomenda)

        Return q.ToList()
    End Function

    ''' <summary>
    ''' Returned as a list even for a single order id, so callers must handle zero or several rows.
    ''' </summary>
    Public Function EncomendaHeaderGet(ByVal Encomenda As Int64) As List(Of velvovo_ARM_EncomHeader_Get_Result)
        Dim q As ObjectResult(Of velvovo_ARM_EncomHeader_Get_Result)

        q = mDbContexto.velvovo_ARM_EncomHeader_Get(Encomenda)

        Return q.ToList()
    End Function



    Public Function EncomendasEmExpedicao(ByVal desde As Date) As List(Of velvovo_ARM_EncomEmExpedicao_Get_Result)
        Dim q As ObjectResult(Of velvovo_ARM_EncomEmExpedicao_Get_Result)

        ' Plain read of the orders in dispatch since desde; errors propagate.
        q = mDbContexto.velvovo_ARM_EncomEmExpedicao_Get(desde)

        Return q.ToList()

    End Function
    Public Function ArtigoDaEncomendaUpdate(ByVal linId As Int64, ByVal qntrec As Double, ByVal qntsep As Double, ByVal qnttrf As Double, ByVal trflin As Int64) As Int64
        ' All four quantity and link values are sent together; the procedure's return value is
        ' passed back.
        Return mDbContexto.velvovo_ARM_ArtigosEncomenda_Upd(linId, qntrec, qntsep, qnttrf, trflin)
    End Function
    Public Function ArtigoDaEncomendaUpdateQntRecolhida(ByVal linId As Int64, ByVal qntrec As Double) As Int64
        Dim res As Int64 = 0

        Dim lstl = From it In mDbContexto.velvovo_ARM_EncEmExpLines
                Where it.Id = linId
                Select it

        ' A line id with no match leaves the database untouched.
        If lstl.Count > 0 Then
            With lstl.First

                ' Only QntRec is changed; the other quantities on the line keep their stored
                ' values.
                .QntRec = qntrec
            End With
            mDbContexto.SaveChanges()
        End If

        Return res

    End Function

End Class
