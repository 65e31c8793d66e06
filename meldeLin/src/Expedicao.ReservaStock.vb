' Adds to the partial Expedicao class its database reads and writes for order expedition lines and
' items being collected, lookup lists of order states and priorities, a mapping of numeric error
' codes to Portuguese messages, and a private routine that reserves stock for an order by building
' a commercial document through a late-bound API object. All members work on the shared
' mDbContexto, and the reservation routine also uses mSettings and mLog. The reservation reads the
' order's expedition lines and adds one document line per row, recording the transfer quantity and
' line number on those tracked rows. It then finalizes the document and saves a transfer record
' together with the changed rows. On any failure, those row changes are reverted in the context
' instead of saved.
Imports brameRel

Partial Public Class Expedicao



    ''' <summary>
    ''' Overwrites QntSep on the expedition line with the given Id and saves at once; when no row
    ''' matches, nothing is written, and the function returns 0 either way.
    ''' </summary>
    Function ArtigoDaEncomendaUpdateQntSeparada(linId As Long, qntsep As Double) As Long
        Dim res As Long = 0


        Dim lin As velvovo_ARM_EncEmExpLines
        ' The query is deferred, so Count and First each run their own database query.
        Dim lstl = From it As velvovo_ARM_EncEmExpLines In mDbContexto.velvovo_ARM_EncEmExpLines Where it.Id = linId
        If lstl.Count > 0 Then
            lin = lstl.First
            lin.QntSep = qntsep
            mDbContexto.SaveChanges()
        End If

        Return res

    End Function

    ''' <summary>
    ''' ToList materialises the stored function's rows, so the caller gets a plain list that can be
    ''' enumerated more than once.
    ''' </summary>
    Public Function EncomendasParaRecolha(dtdesde As Date) As List(Of velvovo_ARM_EncomParaRecolha_Get_Result)
        Dim lst = mDbContexto.velvovo_ARM_EncomParaRecolha_Get(dtdesde)
        EncomendasParaRecolha = lst.ToList

    End Function

    Public Function EncomendaColocaEmRecolha(Encomenda As Long, UserId As Long, Terminal As String) As Long
        ' Arguments go to the stored function in the order Encomenda, Terminal, UserId, which
        ' differs from this method's parameter order; its return value is passed straight back.
        Return mDbContexto.velvovo_ARM_EncomendaToRecolha_Ins(Encomenda, Terminal, UserId)
    End Function

    Public Function ArtigosEmRecolha() As List(Of velvovo_ARM_ArtigosEmRecolha_Get_Result)
        Dim lst = mDbContexto.velvovo_ARM_ArtigosEmRecolha_Get()
        ArtigosEmRecolha = lst.ToList

    End Function

    Function ArtigoEmRecolhaUpdateQntRecolhida(artigo As String, qntrec As Double) As Long
        Dim res As Long = 0


        Dim lin As velvovo_ARM_ArtigosEmRecolha
        ' Rows are matched by article code; if several rows share the code, only the first
        ' returned is updated.
        Dim lstl = From it As velvovo_ARM_ArtigosEmRecolha In mDbContexto.velvovo_ARM_ArtigosEmRecolha Where it.Artigo = artigo
        If lstl.Count > 0 Then
            lin = lstl.First
            lin.QntRec = qntrec
            mDbContexto.SaveChanges()
        End If

        Return res

    End Function


    Public Function EstadosDasEncomendas() As List(Of velvovo_ARM_EstadoEncomendas)
        ' Reads the whole table with no filter or ordering.
        Dim lst = From it As velvovo_ARM_EstadoEncomendas In mDbContexto.velvovo_ARM_EstadoEncomendas Select it
        EstadosDasEncomendas = lst.ToList
    End Function

    Public Function PrioridadesDasEncomendas() As List(Of velvovo_ARM_PrioridadeEncomendas)
        Dim lst = From it As velvovo_ARM_PrioridadeEncomendas In mDbContexto.velvovo_ARM_PrioridadeEncomendas Select it
        PrioridadesDasEncomendas = lst.ToList
    End Function

    ''' <summary>
    ''' Unlisted codes give "Erro desconhecido."; code 11100 is also used below when an order has no
    ''' expedition lines.
    ''' </summary>
    Public Function ErrorDescription(lError As Long) As String
        Dim res As String = ""

        Select Case lError
            Case 11000
                res = "Encomenda já se encontra em expedição."
            Case 11001
                res = "Não existe cabeçalho do documento no Sage Next."
            Case 11002
                res = "Documento não tem linhas para expedição."
            Case 11003
                res = "Encomenda não existe em expedição."
            Case 11004
                res = "Encomenda não existe em nenhum dos estados de expedição."
            Case 11005
                res = "Encomenda não existe ou não se encontra no estado de pronta."
            Case 11006
                res = "Encomenda não existe ou Id de Encomenda inválido."
            Case 11100
                res = "Encomenda não existe em linhas de encomenda."
            Case 11101
                res = "Emcomenda não se encontra totalmente recolhida." & vbCrLf & "Existem artigos com Qnt necessária menor que Qnt Recolhida."
            Case 11102
                res = "Não estão definidos os parametros da aplicação."
            Case 11103
                res = "Encomenda não existe na lista de encomendas. Id inválido."

            Case 11900
                res = "Parâmetros da aplicação não estão definidos."

            Case Else
                res = "Erro desconhecido."
        End Select

        Return res
    End Function


    ''' <summary>
    ''' Creates and finalizes one document for the whole order, with one line per expedition line.
    ''' The result is ArmResult success with an empty message unless a step fails.
    ''' </summary>
    Private Function StockDaEncomendaFazerReserva(Encomenda As Long, parApl As velvovo_ARM_Parametros) As ArmResult
        ' Every failure path below sets resType to error, and the Finally block uses that value to
        ' decide whether to revert row changes.
        Dim res As New ArmResult(ArmResult.EnumResultType.success, "")

        Dim _nxtBase As mireTix.NxtBase = Nothing

        Dim objCOM_DocComercialMig As Object = Nothing
        Dim objCOM_LinMovMig As Object = Nothing

        mLog.LogInfo("ArmConnector:StockDaEncomendaFazerReserva Inicio", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)


        Try

            ' _nxtBase is assigned before IniciarApi, so the Finally block still calls Terminar
            ' and Dispose when start-up returns non-zero.
            _nxtBase = New mireTix.NxtBase(mLog, mSettings.NxtUserAlt, mSettings.NxtPassWordAlt, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

            Dim _ret As Integer = _nxtBase.IniciarApi(mSettings.NxtPercursoNextWin, mSettings.NxtPercursoLog, mSettings.NxtEmpresa, mSettings.NxtUser, mSettings.NxtPassWord)
            If _ret <> 0 Then
                res.resMessage = "Erro ao iniciar API NEXT"
                res.resType = ArmResult.EnumResultType.error
                mLog.LogInfo(String.Format("ArmConnector:StockDaEncomendaFazerReserva {0}", res.resMessage), True)
                Return res
            End If

            ' The document and line objects are typed Object, so their members are resolved at run
            ' time and misspelt members fail only when executed.
            objCOM_DocComercialMig = _nxtBase.DocumentoComercialAlloc

            If IsNothing(objCOM_DocComercialMig) Then
                res.resMessage = "Erro. Não foi possivel alocar documento comercial."
                res.resType = ArmResult.EnumResultType.error
                mLog.LogInfo(String.Format("ArmConnector:StockDaEncomendaFazerReserva {0}", res.resMessage), EventLogEntryType.Error, 0, True)
                Return res
            End If

            '=================================================================================

            'Inicio Documento 
            Try

                mLog.LogInfo(String.Format("ArmConnector:StockDaEncomendaFazerReserva  Cabeçalho Inicio"), mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

                ' Header type, sector and series come from the application parameters; the third
                ' party is the central warehouse, while each line uses the expedition warehouse.
                objCOM_DocComercialMig.cab.TipoDocumento = parApl.ReservaStkTpDoc
                objCOM_DocComercialMig.cab.Sector = parApl.ReservaStkSector
                objCOM_DocComercialMig.cab.Serie = parApl.ReservaStkSerie

                objCOM_DocComercialMig.cab.Terceiro = parApl.ArmazemCentral
                objCOM_DocComercialMig.cab.Data = Format(Now, "dd-MM-yyyy")
                objCOM_DocComercialMig.Cab.TipoPreco = mireTix.TipoPrecos.Desconto
                objCOM_DocComercialMig.cab.Moeda = _nxtBase.ParamAplMoedaNacional()
                objCOM_DocComercialMig.cab.IvaIncluido = 0
                objCOM_DocComercialMig.cab.RegimeIva = _nxtBase.ParamAplRegIvaNacional
                ' Tags the document with the order number, e.g. order 1234 gives "RES:1234".
                objCOM_DocComercialMig.cab.Processo = "RES:" & Encomenda.ToString

                ' Validating right after the header means header problems are caught here, before
                ' any line is allocated.
                objCOM_DocComercialMig.Validar()

                mLog.LogInfo(String.Format("ArmConnector:StockDaEncomendaFazerReserva Cabeçalho Fim"), mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
            Catch ex As Exception
                res.resType = ArmResult.EnumResultType.error
                res.resMessage = String.Format("Erro ao processar Cabeçalho. {0}", ex.Message)
                mLog.LogInfo(String.Format("ArmConnector:StockDaEncomendaFazerReserva {0}", res.resMessage), EventLogEntryType.Error, 0, True)
                _nxtBase.ReleaseObject(objCOM_DocComercialMig)
                Return res
            End Try

            Dim transfLn As Integer = 0

            'Inicio Linhas 
            mLog.LogInfo(String.Format("ArmConnector:StockDaEncomendaFazerReserva  Inserir Linhas Inicio"), mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
            ' The Count check and the For Each loop each run the query against the database.
            Dim res_line_encem As IQueryable(Of velvovo_ARM_EncEmExpLines) = From it As velvovo_ARM_EncEmExpLines In mDbContexto.velvovo_ARM_EncEmExpLines Where it.Encomenda = Encomenda

            If res_line_encem.Count > 0 Then

                ' The rows iterated are entities tracked by mDbContexto, so the QntTrf and
                ' TransfLin assignments below mark them as Modified.
                For Each lin_mnt As velvovo_ARM_EncEmExpLines In res_line_encem

                    Try
                        objCOM_LinMovMig = _nxtBase.DocumentoComercialLinhaAlloc()

                        If Not IsNothing(objCOM_LinMovMig) Then
                            With objCOM_LinMovMig
                                .TipoDeLinha = 1
                                .Artigo = lin_mnt.Artigo
                                .Armazem = parApl.ArmazemExpedicao
                            End With

                            ' Quantity and source quantity are assigned after this call, so the
                            ' values the line carries are the needed quantity whatever the call
                            ' filled in.
                            objCOM_DocComercialMig.SugereValoresLin(objCOM_LinMovMig, True, True, True, False, True, False, True)
                            objCOM_LinMovMig.Quantidade = lin_mnt.QntNec
                            objCOM_LinMovMig.QuantidadeOrigem = lin_mnt.QntNec
                            _ret = objCOM_DocComercialMig.AdicionaLinha(objCOM_LinMovMig)

                            lin_mnt.QntTrf = lin_mnt.QntNec
                            ' The line number is read after AdicionaLinha and stored on the order
                            ' row to link it to the document line.
                            transfLn = objCOM_LinMovMig.NumeroDaLinha
                            lin_mnt.TransfLin = transfLn

                            _nxtBase.ReleaseObject(objCOM_LinMovMig)
                        End If
                    Catch ex As Exception
                        ' A failure on any single line abandons the whole document; rows already
                        ' changed in this loop are reverted by the Finally block because resType
                        ' is now error.
                        res.resType = ArmResult.EnumResultType.error
                        res.resMessage = String.Format("Erro ao inserir linha. {0}", ex.Message)
                        mLog.LogInfo(String.Format("ArmConnector:StockDaEncomendaFazerReserva {0}", res.resMessage), EventLogEntryType.Error, 0, True)
                        _nxtBase.ReleaseObject(objCOM_LinMovMig)
                        _nxtBase.ReleaseObject(objCOM_DocComercialMig)
                        Return res
                    End Try

                Next
            Else
                ' An order with no expedition lines is an error and no document is finalized.
                res.resType = ArmResult.EnumResultType.error
                res.resMessage = String.Format("Erro ao processar Linhas. {0}", ErrorDescription(11100))
                mLog.LogInfo(String.Format("NextConn:CopyDocumNextFromDocumEntity {0}", res.resMessage), EventLogEntryType.Error, 0, True)
                _nxtBase.ReleaseObject(objCOM_DocComercialMig)
                Return res
            End If

            mLog.LogInfo(String.Format("ArmConnector:StockDaEncomendaFazerReserva  Inserir Linhas Fim"), mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

            mLog.LogInfo(String.Format("ArmConnector:StockDaEncomendaFazerReserva  Finalizar Documento Inicio"), mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
            Dim reservado As New velvovo_ARM_EncEmExpTransf
            ' A False return sets the error state, which also makes the Finally block discard the
            ' line changes.
            If Not _nxtBase.DocumentoComercialFinalizar(objCOM_DocComercialMig, 1, True, res.resMessage) Then
                res.resType = ArmResult.EnumResultType.error
            Else
                ' Year, number, series and type are read from the header after finalizing, when
                ' the document has its number.
                reservado.Ano = objCOM_DocComercialMig.Cab.Ano
                reservado.Encomenda = Encomenda
                reservado.NumDoc = objCOM_DocComercialMig.Cab.NossoNoDocumento
                reservado.Serie = objCOM_DocComercialMig.Cab.Serie
                reservado.TpDoc = objCOM_DocComercialMig.Cab.TipoDocumento

                mDbContexto.velvovo_ARM_EncEmExpTransf.Add(reservado)
                ' This one SaveChanges writes both the new transfer record and the modified
                ' expedition lines for this order.
                mDbContexto.SaveChanges()

            End If
            mLog.LogInfo(String.Format("ArmConnector:StockDaEncomendaFazerReserva  Finalizar Documento Fim Resultado {0}", res.resMessage), mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)


            '=================================================================================

        Catch ex As Exception
            ' Exceptions outside the header and line blocks, including ones thrown while
            ' finalizing or saving, end up here.
            res.resType = ArmResult.EnumResultType.error
            res.resMessage = String.Format("Erro {0}", ex.Message)
            mLog.LogInfo(String.Format("ArmConnector:StockDaEncomendaFazerReserva {0}", res.resMessage), EventLogEntryType.Error, 0, True)
        Finally

            ' Runs on every exit, including the early Returns above, so the API session is always
            ' ended once it was created.
            If Not IsNothing(_nxtBase) Then
                _nxtBase.ReleaseObject(objCOM_DocComercialMig)
                _nxtBase.Terminar()
                _nxtBase.Dispose()
            End If

            ' When the reservation failed, the QntTrf and TransfLin set on the order rows are
            ' taken back, so no later save on this context writes them.
            If res.resType = ArmResult.EnumResultType.error Then
                ' ToList takes a snapshot before states are changed during iteration. The filter
                ' is by entity type and state only, so every modified expedition line tracked by
                ' this context is reverted, not only this order's.
                For Each lin In mDbContexto.ChangeTracker.Entries(Of velvovo_ARM_EncEmExpLines)().Where(Function(e) e.State = System.Data.Entity.EntityState.Modified).ToList()
                    lin.CurrentValues.SetValues(lin.OriginalValues)
                    lin.State = System.Data.Entity.EntityState.Unchanged
                Next
            End If
        End Try

        ' Reached only when no early Return was taken, so the end marker is missing from the log
        ' on those paths.
        mLog.LogInfo("ArmConnector:StockDaEncomendaFazerReserva Fim", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return res
    End Function
End Class
