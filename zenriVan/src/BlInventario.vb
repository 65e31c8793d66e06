' Wraps the inventory data layer, meldeLin.Inventario, in a business layer that turns its rows and
' ArmResult values into the CW result objects handed back to callers. It covers counts
' (contagens), barcode validation, and preparations with their header and lines. Every public
' method follows the same path: log a start entry, call one method of the shared mconnInv object
' inside a Try, map either the result or the caught exception into resType, resErrNum and
' resMessage, log an end entry and return. Exceptions raised inside those Try blocks are never
' rethrown, so callers must inspect resType. The data-layer object lives from the constructor
' until Dispose.
Imports meldeLin
Imports brameRel

''' <summary>
''' Each instance owns its own data-layer object, settings and logger, so callers should dispose it,
''' for example with a Using block, once done.
''' </summary>
Friend Class BlInventario
    Implements IDisposable


    ''' <summary>
    ''' Guards Dispose so the body runs once; a second call skips it and does not touch mconnInv
    ''' after it was set to Nothing.
    ''' </summary>
    Private disposed As Boolean = False
    ''' <summary>
    ''' Shared by every public method; after Dispose it is Nothing, so a later call raises
    ''' NullReferenceException inside the Try and comes back as an error result rather than an
    ''' exception.
    ''' </summary>
    Private mconnInv As meldeLin.Inventario = Nothing
    ''' <summary>
    ''' Read for the log path and for TipoLog, which decides the last argument of the start and end
    ''' log calls.
    ''' </summary>
    Private mSettings As Settings = Nothing
    ''' <summary>
    ''' Receives the start and end entries of every method and the text of every caught error.
    ''' </summary>
    Private mLog As WinLogger = Nothing

#Region "Construtores"


    ''' <summary>
    ''' Settings must be built before the logger is configured, because the log path is taken from
    ''' it.
    ''' </summary>
    Public Sub New()
        mSettings = New Settings
        mLog = New WinLogger("velvovoNextTrace")
        ' Set before any LogInfo call, which first happens in the public methods.
        mLog.PercursoLog = mSettings.NxtPercursoLog
        ' Created here rather than per call, so all methods of one instance share the same
        ' data-layer object.
        mconnInv = New meldeLin.Inventario

    End Sub

#End Region
#Region "Funções Private"


    ''' <summary>
    ''' Follows the standard Dispose(Boolean) pattern; the disposing flag only guards an empty
    ''' block, so mconnInv is disposed and cleared whenever the body runs.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' Liberta os recursos geridos
            End If

            ' Liberta os recursos não geridos
            mconnInv.Dispose()
            ' Defini as variáveis grande como nulo
            mconnInv = Nothing
        End If
        ' Set outside the If so the flag stays True on every later call.
        Me.disposed = True
    End Sub

#End Region
#Region "Funções Interface"
    ''' <summary>
    ''' Funçãoi para Libertar Recursos Usados
    ''' </summary>
    ''' <remarks></remarks>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        ' Certifique-se de que os recursos são liberado
        Dispose(True)
        ' Tells the garbage collector not to run a finalizer for this object, since its resources
        ' were just released.
        GC.SuppressFinalize(Me)
    End Sub
#End Region
    ''' <summary>
    ''' Returns the counts not yet integrated; on failure the list keeps any items added before the
    ''' exception, and resType is set to error.
    ''' </summary>
    Public Function ContagensNaoIntegradas() As CWLstContagens

        Dim llContagens As List(Of velvovo_ARM_InventarioContagem_Get_Result)
        Dim resLst As New CWLstContagens
        ' The last argument is True only when TipoLog is Debug, while the error entries in the
        ' Catch blocks always pass True.
        mLog.LogInfo("BlInventario::ContagensNaoIntegradas Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Try

            ' False selects the non-integrated counts; ContagensIntegradas passes True to the same
            ' data-layer call.
            llContagens = mconnInv.ContagensGet(False)

            ' Each row is copied field by field into a CWContagem and added with its Id, converted
            ' to a string, as the key.
            For Each itmlinha In llContagens
                resLst.Lst.Add(New CWContagem(itmlinha.Id, itmlinha.Terminal, itmlinha.DataContagem, itmlinha.CodigoBarras, itmlinha.CodArmazem, itmlinha.CodArtigo, itmlinha.NOME, itmlinha.UnidadeContagem, itmlinha.UnidadeBase, itmlinha.Contagem, itmlinha.ContagemFinal, itmlinha.Integrado, itmlinha.PreparacaoId), CStr(itmlinha.Id))
            Next

        Catch ex As Exception
            ' The error text is built as class::method, then the exception message, then the inner
            ' exception message on a new line when one exists, and HResult becomes resErrNum;
            ' every method below repeats this pattern.
            resLst.resType = CWExpResult.EnumResultType.error
            resLst.resErrNum = ex.HResult
            resLst.resMessage = "BlInventario::ContagensNaoIntegradas Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resLst.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            ' Logged here so the failure is recorded even if the caller ignores the returned
            ' result.
            mLog.LogInfo(resLst.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        ' Reached on both success and failure, so every start entry has a matching end entry.
        mLog.LogInfo("BlInventario::ContagensNaoIntegradas Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resLst

    End Function

    ''' <summary>
    ''' Same mapping as ContagensNaoIntegradas, but it asks the data layer for the integrated
    ''' counts.
    ''' </summary>
    Public Function ContagensIntegradas() As CWLstContagens

        Dim llContagens As List(Of velvovo_ARM_InventarioContagem_Get_Result)
        Dim resLst As New CWLstContagens
        mLog.LogInfo("BlInventario::ContagensIntegradas Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Try

            ' True selects the counts already integrated.
            llContagens = mconnInv.ContagensGet(True)

            For Each itmlinha In llContagens
                resLst.Lst.Add(New CWContagem(itmlinha.Id, itmlinha.Terminal, itmlinha.DataContagem, itmlinha.CodigoBarras, itmlinha.CodArmazem, itmlinha.CodArtigo, itmlinha.NOME, itmlinha.UnidadeContagem, itmlinha.UnidadeBase, itmlinha.Contagem, itmlinha.ContagemFinal, itmlinha.Integrado, itmlinha.PreparacaoId), CStr(itmlinha.Id))
            Next

        Catch ex As Exception
            resLst.resType = CWExpResult.EnumResultType.error
            resLst.resErrNum = ex.HResult
            resLst.resMessage = "BlInventario::ContagensIntegradas Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resLst.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resLst.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::ContagensIntegradas Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resLst

    End Function

    ''' <summary>
    ''' Always returns an object, never Nothing: a match gives the article data, while no match or
    ''' an exception gives a placeholder carrying the input barcode with resType set to error.
    ''' </summary>
    Public Function ContagemValidaCodigoBarras(codbarras As String) As CWContagemValidaCodBar

        Dim lCodBarras As List(Of velvovo_ARM_Inventario_ValidaCodBarras_Result)
        Dim itm As velvovo_ARM_Inventario_ValidaCodBarras_Result
        Dim resObj As CWContagemValidaCodBar = Nothing

        mLog.LogInfo("BlInventario::ContagemValidaCodigoBarras Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Try

            ' Only the first row is used, even if the barcode matches several.
            lCodBarras = mconnInv.ContagemValidaCodigoBarras(codbarras)
            If lCodBarras.Count > 0 Then
                itm = lCodBarras.First
                resObj = New CWContagemValidaCodBar(itm.CodBarras, itm.CodArtigo, itm.ArtNome, itm.CodBarQtd, itm.CodBarUni, itm.CodBarTipo, itm.ArtUnBase, itm.ArtUnEmbalagem, itm.ArtUnTransporte, itm.ArtFactorEmbalagem, itm.ArtFactorTransporte)
            Else
                ' Placeholder: empty text fields, zero quantity and type, both factors 1;
                ' resErrNum keeps whatever default the object has, since no exception occurred.
                resObj = New CWContagemValidaCodBar(codbarras, "", "", 0, "", 0, "", "", "", 1, 1)
                resObj.resType = CWExpResult.EnumResultType.error
                resObj.resMessage = "Não existe Código de Artigo para o Código de Barras indicado."
            End If

        Catch ex As Exception
            ' Same placeholder as the no-match case, but it also carries the exception HResult and
            ' message.
            resObj = New CWContagemValidaCodBar(codbarras, "", "", 0, "", 0, "", "", "", 1, 1)
            resObj.resType = CWExpResult.EnumResultType.error
            resObj.resErrNum = ex.HResult
            resObj.resMessage = "BlInventario::ContagemValidaCodigoBarras Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resObj.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resObj.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::ContagemValidaCodigoBarras Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resObj

    End Function

    ''' <summary>
    ''' resObj starts as success with an empty message and error number 0, so only resType and
    ''' resMessage are overwritten by the data layer.
    ''' </summary>
    Public Function ContagemUpdate(Id As Integer, UnidadeContagem As String, contagemfinal As Double, armazem As String) As CWExpResult

        Dim itmRes As ArmResult
        Dim resObj As New CWExpResult(CWExpResult.EnumResultType.success, "", 0)
        mLog.LogInfo("BlInventario::ContagemUpdate Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)

        Try
            itmRes = mconnInv.ContagemUpdate(Id, UnidadeContagem, contagemfinal, armazem)
            ' resErrNum is not set on this path, so it stays at the 0 given by the constructor.
            resObj.resType = itmRes.resType
            resObj.resMessage = itmRes.resMessage
        Catch ex As Exception
            resObj.resType = CWExpResult.EnumResultType.error
            resObj.resErrNum = ex.HResult
            resObj.resMessage = "BlInventario::ContagemUpdate Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resObj.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resObj.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::ContagemUpdate Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resObj

    End Function

    ''' <summary>
    ''' sListaIds is passed unchanged; its format is whatever mconnInv.ContagemDelete expects.
    ''' </summary>
    Public Function ContagemDelete(sListaIds As String) As CWExpResult

        Dim itmRes As ArmResult
        Dim resObj As New CWExpResult(CWExpResult.EnumResultType.success, "", 0)
        mLog.LogInfo("BlInventario::ContagemDelete Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)

        Try
            ' On success resErrNum is forced to 0, whatever the data layer reports.
            itmRes = mconnInv.ContagemDelete(sListaIds)
            resObj.resType = itmRes.resType
            resObj.resMessage = itmRes.resMessage
            resObj.resErrNum = 0
        Catch ex As Exception
            resObj.resType = CWExpResult.EnumResultType.error
            resObj.resErrNum = ex.HResult
            resObj.resMessage = "BlInventario::ContagemDelete Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resObj.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resObj.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::ContagemDelete Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resObj

    End Function
    ''' <summary>
    ''' Unlike the other update methods, this one returns a numeric result in resErrNum and a date
    ''' in the message.
    ''' </summary>
    Public Function ContagemIntegrar(idPreparacao As Integer, IdContagem As Integer, Comando As ComandoIntegracao) As CWExpResult
        Dim itmRes As ArmResult
        Dim resObj As New CWExpResult(CWExpResult.EnumResultType.success, "", 0)
        mLog.LogInfo("BlInventario::ContagemIntegrar Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        ' iResult and dataresult start at their type defaults and change only if ContagemIntegrar
        ' writes them through its parameters.
        Dim iResult As Integer
        Dim dataresult As Date
        Try
            itmRes = mconnInv.ContagemIntegrar(idPreparacao, IdContagem, Comando, iResult, dataresult)
            resObj.resType = itmRes.resType
            ' The message becomes the data-layer text, a pipe, then the date formatted by
            ' Date.ToString, which follows the current culture.
            resObj.resMessage = itmRes.resMessage & "|" & dataresult.ToString
            ' On success resErrNum carries iResult from the data layer, not 0.
            resObj.resErrNum = iResult
        Catch ex As Exception
            resObj.resType = CWExpResult.EnumResultType.error
            resObj.resErrNum = ex.HResult
            resObj.resMessage = "BlInventario::ContagemIntegrar Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resObj.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resObj.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::ContagemIntegrar Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resObj

    End Function
    ''' <summary>
    ''' Builds one CWPreparacaoHeader per header row, each marked success; a failure keeps the
    ''' headers already added.
    ''' </summary>
    Public Function PreparacoesHeadersGet() As CWLstPreparacaoHeader
        Dim llHeader As List(Of velvovo_ARM_Inventario_Hdr)
        Dim resLst As New CWLstPreparacaoHeader
        mLog.LogInfo("BlInventario::PreparacoesHeadersGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Try
            Dim itm As CWPreparacaoHeader
            llHeader = mconnInv.PreparacoesHeadersGet
            For Each itmHeader In llHeader
                ' When DataFecho is Nothing it is replaced by the placeholder date literal.
                ' Fechada is True only when DataFecho has a value other than that literal: Nothing
                ' gives False, the literal gives False, and any other date gives True.
                itm = New CWPreparacaoHeader With {.DataFecho = IIf(IsNothing(itmHeader.DataFecho), #12/31/1899#, itmHeader.DataFecho), .DataCriacao = itmHeader.DataCriacao, .Descricao = itmHeader.Descricao, .Fechada = IIf(IIf(IsNothing(itmHeader.DataFecho), True, itmHeader.DataFecho = #12/31/1899#), False, True), .Id = itmHeader.Id, .Tipo = itmHeader.Tipo, .resType = CWExpResult.EnumResultType.success}

                resLst.Lst.Add(itm)
            Next

        Catch ex As Exception
            resLst.resType = CWExpResult.EnumResultType.error
            resLst.resErrNum = ex.HResult
            resLst.resMessage = "BlInventario::PreparacoesHeadersGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resLst.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resLst.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::PreparacoesHeadersGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resLst
    End Function

    ''' <summary>
    ''' Id is declared ByRef and handed straight to mconnInv.Criar; this method never assigns it
    ''' itself.
    ''' </summary>
    Public Function PreparacaoCriar(descr As String, datacriacao As Date, Tipo As CWPreparacaoHeader.EnumPreparacaoTipo, ByRef Id As Integer) As CWExpResult

        Dim itmRes As ArmResult
        Dim resObj As New CWExpResult(CWExpResult.EnumResultType.success, "", 0)
        mLog.LogInfo("BlInventario::PreparacaoCriar Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)

        Try
            ' Tipo and the creation date are forwarded unchanged; on success resErrNum is forced
            ' to 0.
            itmRes = mconnInv.Criar(descr, datacriacao, Tipo, Id)
            resObj.resType = itmRes.resType
            resObj.resMessage = itmRes.resMessage
            resObj.resErrNum = 0
        Catch ex As Exception
            resObj.resType = CWExpResult.EnumResultType.error
            resObj.resErrNum = ex.HResult
            resObj.resMessage = "BlInventario::PreparacaoCriar Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resObj.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resObj.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::PreparacaoCriar Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resObj

    End Function

    ''' <summary>
    ''' DataFecho is nullable and passed through as is, so Nothing reaches HeaderUpd unchanged.
    ''' </summary>
    Public Function PreparacaoHeaderUpdate(idpreparacao As Integer, DataCriacao As Date, DataFecho As Date?, Descricao As String) As CWExpResult

        Dim itmRes As ArmResult
        Dim resObj As New CWExpResult(CWExpResult.EnumResultType.success, "", 0)
        mLog.LogInfo("BlInventario::PreparacaoHeaderUpdate Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)

        Try
            ' Only resType and resMessage come from the data layer; resErrNum is 0 on success.
            itmRes = mconnInv.HeaderUpd(idpreparacao, DataCriacao, DataFecho, Descricao)
            resObj.resType = itmRes.resType
            resObj.resMessage = itmRes.resMessage
            resObj.resErrNum = 0
        Catch ex As Exception
            resObj.resType = CWExpResult.EnumResultType.error
            resObj.resErrNum = ex.HResult
            resObj.resMessage = "BlInventario::PreparacaoHeaderUpdate Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resObj.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resObj.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::PreparacaoHeaderUpdate Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resObj

    End Function

    ''' <summary>
    ''' Returns a header object in every case: the stored header, an error placeholder when the Id
    ''' is not found, or an error object when an exception is caught.
    ''' </summary>
    Public Function PreparacaoHeaderGet(idpreparacao As Integer) As CWPreparacaoHeader
        Dim objPH As velvovo_ARM_Inventario_Hdr
        Dim resObj As CWPreparacaoHeader = Nothing
        mLog.LogInfo("BlInventario::PreparacaoHeaderGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)

        Try
            objPH = mconnInv.HeaderGet(idpreparacao)
            ' Not found: Id 0, the placeholder date for both dates, Fechada False, tipo
            ' InventarioInicial and an empty description, flagged as an error.
            If IsNothing(objPH) Then
                resObj = New CWPreparacaoHeader
                resObj.Id = 0
                resObj.DataCriacao = #12/31/1899#
                resObj.DataFecho = #12/31/1899#
                resObj.Fechada = False
                resObj.Tipo = CWPreparacaoHeader.EnumPreparacaoTipo.InventarioInicial
                resObj.Descricao = ""
                resObj.resType = CWExpResult.EnumResultType.error
                resObj.resMessage = "Erro: Preparação não existe."
            Else
                resObj = New CWPreparacaoHeader
                resObj.Id = objPH.Id
                resObj.DataCriacao = objPH.DataCriacao
                resObj.DataFecho = IIf(IsNothing(objPH.DataFecho), #12/31/1899#, objPH.DataFecho)
                ' Same Fechada rule as in PreparacoesHeadersGet: only a non-null DataFecho that
                ' differs from the placeholder literal marks the header closed.
                resObj.Fechada = IIf(IIf(IsNothing(objPH.DataFecho), True, objPH.DataFecho = #12/31/1899#), False, True)
                resObj.Descricao = objPH.Descricao
                resObj.Tipo = objPH.Tipo
                resObj.resType = CWExpResult.EnumResultType.success
                resObj.resMessage = ""
            End If

        Catch ex As Exception
            ' resType is set to error here only when no header object exists yet; an object
            ' created before the failure keeps the resType it already had, and only gets the error
            ' number and message.
            If IsNothing(resObj) Then
                resObj = New CWPreparacaoHeader
                resObj.resType = CWExpResult.EnumResultType.error
            End If
            resObj.resErrNum = ex.HResult
            resObj.resMessage = "BlInventario::PreparacaoHeaderGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resObj.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resObj.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::PreparacaoHeaderGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resObj

    End Function

    ''' <summary>
    ''' Returns the lines of one preparation keyed by their Id; a failure keeps the lines already
    ''' added.
    ''' </summary>
    Public Function PreparacaoLinhasGet(idPreparacao As Integer) As CWLstPreparacaoLinha
        Dim llLinhas As List(Of velvovo_ARM_InventarioLinhas_Get_Result)
        Dim resLst As New CWLstPreparacaoLinha
        mLog.LogInfo("BlInventario::PreparacaoLinhasGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        ' Set explicitly so an empty result is reported as success with no message.
        resLst.resType = CWExpResult.EnumResultType.success
        resLst.resErrNum = 0
        resLst.resMessage = ""


        Try
            Dim itm As CWPreparacaoLinha
            llLinhas = mconnInv.PreparacaoLinesGet(idPreparacao)
            For Each itmLinha As velvovo_ARM_InventarioLinhas_Get_Result In llLinhas
                ' Fields are passed by position, and the three series fields are turned into an
                ' empty string when they are Nothing; the other fields are copied as they come.
                itm = New CWPreparacaoLinha(itmLinha.Id, itmLinha.Header_Id, itmLinha.Artigo, _
                        itmLinha.ArtNome, _
                        itmLinha.ArtFamilia, _
                        itmLinha.PrCusto, _
                        itmLinha.Armazem, _
                        itmLinha.ArmNome, _
                        itmLinha.ExistenciaArmazem, _
                        itmLinha.ArmContagem, _
                        itmLinha.ArmDataCont, _
                        itmLinha.Gerado, _
                        itmLinha.DataGeracao, _
                        itmLinha.IdNxtTpDoc, _
                        IIf(IsNothing(itmLinha.IdNxtSerie), "", itmLinha.IdNxtSerie), _
                        itmLinha.IdNxtNumDoc, _
                        itmLinha.IdNxtQueTpDoc, _
                        IIf(IsNothing(itmLinha.IdNxtQueSerie), "", itmLinha.IdNxtQueSerie), _
                        itmLinha.IdNxtQueNumDoc, _
                        itmLinha.IdNxtSobTpDoc, _
                        IIf(IsNothing(itmLinha.IdNxtSobSerie), "", itmLinha.IdNxtSobSerie), _
                        itmLinha.IdNxtSobNumDoc)

                ' Keyed by the line Id as a string, the same way ContagensNaoIntegradas keys
                ' counts.
                resLst.Lst.Add(itm, itmLinha.Id.ToString())

            Next

        Catch ex As Exception
            resLst.resType = CWExpResult.EnumResultType.error
            resLst.resErrNum = ex.HResult
            resLst.resMessage = "BlInventario::PreparacaoLinhasGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resLst.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resLst.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::PreparacaoLinhasGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resLst
    End Function

    ''' <summary>
    ''' Updates the cost price of one article within one preparation through the data layer; on
    ''' success resErrNum is 0.
    ''' </summary>
    Public Function PreparacaoLinhasUpdatePrCustoByArtigo(idPreparacao As Integer, artigo As String, prCusto As Double) As CWExpResult
        Dim itmRes As ArmResult
        Dim resObj As New CWExpResult(CWExpResult.EnumResultType.success, "", 0)
        mLog.LogInfo("BlInventario::PreparacaoLinnhasUpdatePrCustoByArtigo Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Try
            itmRes = mconnInv.PreparacaoLinesUpdatePrCustoByArtigo(idPreparacao, artigo, prCusto)
            resObj.resType = itmRes.resType
            resObj.resMessage = itmRes.resMessage
            resObj.resErrNum = 0
        Catch ex As Exception
            resObj.resType = CWExpResult.EnumResultType.error
            resObj.resErrNum = ex.HResult
            resObj.resMessage = "BlInventario::PreparacaoLinnhasUpdatePrCustoByArtigo Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resObj.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resObj.resMessage, EventLogEntryType.Error, 0, True)
        End Try
        mLog.LogInfo("BlInventario::PreparacaoLinnhasUpdatePrCustoByArtigo Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resObj
    End Function

    ''' <summary>
    ''' listIds is passed unchanged to the data layer together with the document date; only resType
    ''' and resMessage come back, with resErrNum 0 on success.
    ''' </summary>
    Public Function PreparacaoLinhasGeraDocumento(idPreparacao As Integer, listIds As String, Datadoc As Date) As CWExpResult
        Dim itmRes As ArmResult
        Dim resObj As New CWExpResult(CWExpResult.EnumResultType.success, "", 0)

        mLog.LogInfo("BlInventario::PreparacaoLinhasGeraDocumento Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)

        Try
            itmRes = mconnInv.PreparacaoLinhasGeraDocumento(idPreparacao, listIds, Datadoc)
            resObj.resType = itmRes.resType
            resObj.resMessage = itmRes.resMessage
            resObj.resErrNum = 0
        Catch ex As Exception
            resObj.resType = CWExpResult.EnumResultType.error
            resObj.resErrNum = ex.HResult
            resObj.resMessage = "BlInventario::PreparacaoLinhasGeraDocumento Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resObj.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resObj.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::PreparacaoLinhasGeraDocumento Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resObj
    End Function

    ''' <summary>
    ''' This method does not open the CSV file; the file name goes straight to the data layer, and
    ''' any file error reaches the Catch below as an exception.
    ''' </summary>
    Public Function PreparacaoImportarPrcCusto(idPreparacao As Integer, sCSVfileName As String) As CWExpResult

        Dim itmRes As ArmResult
        Dim resObj As New CWExpResult(CWExpResult.EnumResultType.success, "", 0)

        mLog.LogInfo("BlInventario::PreparacaoImportarPrcCusto Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)

        Try
            ' resType and resMessage reflect the data layer's own result for the import; resErrNum
            ' is forced to 0 unless an exception is caught.
            itmRes = mconnInv.PreparacaoImportarPrcCusto(idPreparacao, sCSVfileName)
            resObj.resType = itmRes.resType
            resObj.resMessage = itmRes.resMessage
            resObj.resErrNum = 0
        Catch ex As Exception
            resObj.resType = CWExpResult.EnumResultType.error
            resObj.resErrNum = ex.HResult
            resObj.resMessage = "BlInventario::PreparacaoImportarPrcCusto Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                resObj.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(resObj.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlInventario::PreparacaoImportarPrcCusto Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Debug)
        Return resObj

    End Function

End Class
