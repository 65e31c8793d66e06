Imports brameRel
Imports velvovoCore


Partial Public Class Expedicao
    Implements IDisposable

#Region "Implements IDisposable"

    ' Flag: Has Dispose already been called?
    Dim disposed As Boolean = False

    Dim mDbContexto As brameRel.GestArmEntities = Nothing
    Dim mSettings As Settings = Nothing
    Dim mLog As WinLogger = Nothing
    Dim mNxtApi As NextGcoApi = Nothing

    ''' <summary>
    ''' This constructor builds its own Settings and logger and takes the log path from those
    ''' settings. It then opens a database context and a NextGcoApi that this instance owns.
    ''' </summary>
    Sub New()
        mSettings = New Settings()
        mLog = New WinLogger("velvovoNextTrace")
        mLog.PercursoLog = mSettings.NxtPercursoLog
        mDbContexto = New brameRel.GestArmEntities(mSettings.ConnectionString)
        mNxtApi = New NextGcoApi(mLog, mSettings)
    End Sub

    ''' <summary>
    ''' Construtor
    ''' </summary>
    ''' <param name="Log">Instância da classe de Log</param>
    ''' <param name="sett">Instância da classe de Settings</param>
    Sub New(ByRef Log As WinLogger, ByRef sett As Settings)
        ' The logger and settings are the caller's instances and are shared, not copied. The
        ' database context and NextGcoApi are still created and owned by this instance, and
        ' Dispose releases them.
        mSettings = sett
        mLog = Log
        mDbContexto = New brameRel.GestArmEntities(mSettings.ConnectionString)
        mNxtApi = New NextGcoApi(mLog, mSettings)
    End Sub

    ' Protected implementation of Dispose pattern.
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
            End If

            ' The API is released before the database context. Only the context's Dispose is
            ' wrapped in a Try.
            mNxtApi.Dispose()
            mNxtApi = Nothing

            ' An exception from the context's Dispose is caught here and not rethrown, so Dispose
            ' still completes and sets the flag.
            Try
                mDbContexto.Dispose()
            Catch ex As Exception
            End Try

        End If
        ' The flag is set after cleanup, so a second Dispose call skips the release steps above.
        Me.disposed = True
    End Sub

    ' Este código foi acrescentado por Visual Basic para implementar corretamente o padrão descartável.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Não altere este código. Coloque o código de limpeza em Dispose(ByVal disposing As Boolean).
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub
#End Region


    ''' <summary>
    ''' Obtem as encomendas de vendas ainda nao satisfeitas e com planeamento desde uma data até ao infinito...
    ''' </summary>
    ''' <param name="UtilizadorId">Id (BD ArmazemBD) do utilizador</param>
    ''' <param name="desde">Data inicial</param>
    Public Function EncomendasNaoSatisfeitasGet(ByVal UtilizadorId As Integer, ByVal desde As Date) As List(Of velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get_Result)
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get_Result) = Nothing
        Dim errText As String = String.Empty

        ' The last argument is True only when TipoLog is EmDebug, so start and end entries depend
        ' on the log mode, while the error entries below always pass True.
        mLog.LogInfo("ConExpedição::EncomendasNaoSatisfeitasGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            ' The procedure takes the date first and the user second, the reverse of this method's
            ' parameter order.
            result = mDbContexto.velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get(desde, UtilizadorId)
        Catch ex As Exception
            errText = "ConExpedição::EncomendasNaoSatisfeitasGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::EncomendasNaoSatisfeitasGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        ' ToList is the single enumeration of the ObjectResult, which Entity Framework allows only
        ' once. The returned list can be iterated as often as needed.
        Return result.ToList()
    End Function

    ''' <summary>
    ''' Obtem as encomendas de vendas prontas para emissao de packinglist, desde uma data até ao infinito...
    ''' </summary>
    ''' <param name="UtilizadorId">Id (BD ArmazemBD) do utilizador</param>
    ''' <param name="desde">Data inicial</param>
    Public Function EncomendasParaPackingListGet(ByVal UtilizadorId As Integer, ByVal desde As Date) As List(Of velvovo_ARM_PrepEncomendasParaPckList_Get_Result)
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of velvovo_ARM_PrepEncomendasParaPckList_Get_Result) = Nothing
        Dim errText As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasParaPackingListGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            result = mDbContexto.velvovo_ARM_PrepEncomendasParaPckList_Get(desde)
        Catch ex As Exception
            errText = "ConExpedição::EncomendasParaPackingListGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::EncomendasParaPackingListGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result.ToList()

    End Function

    ''' <summary>
    ''' Altera as propriedades de uma determinada encomenda de venda
    ''' </summary>
    ''' <param name="encId">Id da encomenda</param>
    ''' <param name="prioridadeId">Prioridade</param>
    ''' <param name="estadoId">Estado</param>
    ''' <param name="dataprevista">Data de entrega prevista (expedição, não entrega)</param>
    ''' <param name="userId">Utilizador</param>
    Public Function EncomendaPropriedadesSet(ByVal encId As Integer, ByVal prioridadeId As Integer, ByVal estadoId As Integer, dataprevista As Date, ByVal userId As Integer, ByVal obs As String) As ArmResult
        ' The result starts as success with an empty message and is changed when the procedure
        ' returns an error code or throws.
        Dim rResult As meldeLin.ArmResult = New meldeLin.ArmResult(ArmResult.EnumResultType.success, "")

        Dim resCode As Integer = 0
        Dim errText As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendaPropriedadesSet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            resCode = mDbContexto.velvovo_ARM_PrepEncomendaPropriedades_Set(encId, prioridadeId, estadoId, dataprevista, userId, obs)
            ' Se não devolver "zero" nem "-1" ocorreu um erro ...
            If resCode <> 0 And resCode <> -1 Then
                rResult.resMessage = ErrorDescription(resCode)
                rResult.resType = ArmResult.EnumResultType.error
            End If

        Catch ex As Exception
            errText = "ConExpedição::EncomendaPropriedadesSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            rResult.resMessage = errText
            rResult.resType = ArmResult.EnumResultType.error
        End Try
        mLog.LogInfo("ConExpedição::EncomendaPropriedadesSet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return rResult

    End Function

    ''' <summary>
    ''' Devolve as propriedades da encomenda solicitada
    ''' </summary>
    ''' <param name="encId">Id da encomenda</param>
    Public Function EncomendaPropriedadesGet(ByVal encId As Integer) As List(Of velvovo_ARM_PrepEncomendaPropriedades_Get_Result)
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of velvovo_ARM_PrepEncomendaPropriedades_Get_Result) = Nothing
        Dim errText As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendaPropriedadesGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            result = mDbContexto.velvovo_ARM_PrepEncomendaPropriedades_Get(encId)
        Catch ex As Exception
            errText = "ConExpedição::EncomendaPropriedadesGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::EncomendaPropriedadesGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result.ToList()

    End Function

    ''' <summary>
    ''' Devolve a percentagem de satisfação da encomenda solicitada
    ''' </summary>
    ''' <param name="encId">Id da encomenda</param>
    Public Function EncomendaPercSatisfacaoGet(ByVal encId As Integer) As Double
        ' The procedure returns a single nullable Decimal column. Only its first row is read
        ' below.
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of System.Nullable(Of Decimal)) = Nothing
        Dim errText As String = String.Empty
        Dim res As Double = 0

        Dim linePerc As System.Nullable(Of Decimal) = New Decimal(0)

        mLog.LogInfo("ConExpedição::EncomendaPercSatisfacaoGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            result = mDbContexto.velvovo_ARM_PercentagemSatisfacaoQuant(encId)
        Catch ex As Exception
            errText = "ConExpedição::EncomendaPercSatisfacaoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::EncomendaPercSatisfacaoGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        ' An empty result set or a NULL percentage both leave res at 0. A value of 87.5 comes back
        ' as the Double 87.5, with no scaling applied.
        linePerc = result.FirstOrDefault

        If linePerc.HasValue Then res = Convert.ToDouble(linePerc.Value)

        Return res

    End Function

    ''' <summary>
    ''' Devolve todas as encomendas de venda "boas" para entrar na fase de expedição, ou seja, que nao tem rupturas nao contabilizadas em DC nem em Doc.Legal em modo real
    ''' </summary>
    ''' <param name="desde">Data desde onde se consideram encomendas e rupturas</param>
    Public Function EncomendasBoasParaExpedicaoGet(ByVal desde As Date) As List(Of velvovo_ARM_PrepEncomendasBoasParaExpedicao_Get_Result)
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of velvovo_ARM_PrepEncomendasBoasParaExpedicao_Get_Result) = Nothing
        Dim errText As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasBoasParaExpedicaoGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            result = mDbContexto.velvovo_ARM_PrepEncomendasBoasParaExpedicao_Get(desde)
        Catch ex As Exception
            errText = "ConExpedição::EncomendasBoasParaExpedicaoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::EncomendasBoasParaExpedicaoGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result.ToList()

    End Function

    ''' <summary>
    ''' Devolve encomendas "boas" para enviar para recolha/separação, ou seja, encomendas confirmadas sem ruptura em DC nem em Doc.Legal em modo real
    ''' </summary>
    ''' <param name="desde">Data desde onde se consideram encomendas e rupturas</param>
    Public Function EncomendasBoasParaRecolhaGet(ByVal desde As Date) As List(Of velvovo_ARM_PrepEncomendasBoasParaRecolha_Get_Result)
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of velvovo_ARM_PrepEncomendasBoasParaRecolha_Get_Result) = Nothing
        Dim errText As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasBoasParaRecolhaGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            result = mDbContexto.velvovo_ARM_PrepEncomendasBoasParaRecolha_Get(desde)
        Catch ex As Exception
            errText = "ConExpedição::EncomendasBoasParaRecolhaGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::EncomendasBoasParaRecolhaGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result.ToList()
    End Function

    ''' <summary>
    ''' Coloca a encomenda em expedição e, se configurado para esse momento, reserva o stock da encomenda
    ''' </summary>
    ''' <param name="Encomenda">Id da encomenda</param>
    Public Function EncomendaParaExpedicaoSet(ByVal Encomenda As Long, ByVal user As Long, ByVal terminal As String) As ArmResult
        Dim codResult As Integer = 0
        ' The name "RESULT" must match the procedure's output parameter. The value is read back
        ' after the call.
        Dim outResult As New System.Data.Entity.Core.Objects.ObjectParameter("RESULT", 0)
        Dim lParams As IQueryable(Of velvovo_ARM_Parametros)
        Dim it As velvovo_ARM_Parametros = Nothing

        Dim rResult As meldeLin.ArmResult = New meldeLin.ArmResult(ArmResult.EnumResultType.success, "")


        ' All parameter rows are selected, but only the first is used. Count and First each run
        ' their own query against the database.
        lParams = From lp In mDbContexto.velvovo_ARM_Parametros
                          Select lp

        If lParams.Count > 0 Then
            it = lParams.First()

            ' CInt throws OverflowException for ids beyond the Integer range. This method has no
            ' Try, so that exception reaches the caller.
            codResult = mDbContexto.velvovo_ARM_PrepEncomendasParaExpedicao_Set(CInt(Encomenda), CInt(user), terminal, outResult)
            ' The stored procedure's return value is overwritten here. Only the RESULT output
            ' parameter decides success, and 0 is the only success value for this step.
            codResult = CType(outResult.Value, Integer)
        Else
            ' 11900 is used when the parameter table has no rows. Because it is neither 0 nor -1,
            ' the branches below never read "it", which is still Nothing on this path.
            codResult = 11900
        End If

        If codResult = 0 Then
            ' ReservaStkQuando = 1 reserves stock when the order enters expedition.
            ' EncomendaParaRecolhaSet handles value 2. Any other value reserves nothing at either
            ' step.
            If it.ReservaStkQuando = EnumMomentoDeReservaStock.EmExpedicao Then
                ' reserva de stock
                rResult = StockDaEncomendaFazerReserva(Encomenda, it)
            End If

        Else
            ' Mensagem de erro
            rResult.resType = ArmResult.EnumResultType.error
            rResult.resMessage = ErrorDescription(codResult)
        End If

        Return rResult

    End Function

    ''' <summary>
    ''' Envia a encomenda para recolha/separação e, se configurado para esse momento, reserva o stock da encomenda
    ''' </summary>
    ''' <param name="Encomenda">Id da encomenda</param>
    Public Function EncomendaParaRecolhaSet(ByVal Encomenda As Long, ByVal user As Long, ByVal terminal As String, ByVal Modo As Integer) As ArmResult
        Dim codResult As Integer = 0
        Dim outResult As New System.Data.Entity.Core.Objects.ObjectParameter("RESULT", 0)
        Dim lParams As IQueryable(Of velvovo_ARM_Parametros)
        Dim it As velvovo_ARM_Parametros = Nothing
        Dim rResult As meldeLin.ArmResult = New meldeLin.ArmResult(ArmResult.EnumResultType.success, "")

        ' The same parameter row is used as in EncomendaParaExpedicaoSet. ReservaStkQuando decides
        ' which of the two steps reserves stock.
        lParams = From lp In mDbContexto.velvovo_ARM_Parametros
                          Select lp

        If lParams.Count > 0 Then
            it = lParams.First()

            ' No output parameter is used here. The procedure's own return value is the result
            ' code, and both 0 and -1 count as success below. The argument order is terminal then
            ' user, the reverse of the expedition procedure.
            codResult = mDbContexto.velvovo_ARM_PrepEncomendasParaRecolha_Set(CInt(Encomenda), terminal, CInt(user), Modo)
        Else
            codResult = 11900
        End If

        If codResult = 0 Or codResult = -1 Then
            ' The reservation result replaces rResult, so the caller sees the reservation outcome
            ' rather than the plain success of the move to picking. An order holds one reservation:
            ' a second send to picking only changes the mode.
            If it.ReservaStkQuando = EnumMomentoDeReservaStock.EmRecolha AndAlso (From t In mDbContexto.velvovo_ARM_EncEmExpTransf Where t.Encomenda = Encomenda).Count = 0 Then
                ' reserva de stock
                rResult = StockDaEncomendaFazerReserva(Encomenda, it)
            End If

        Else
            ' Mensagem de erro
            rResult.resType = ArmResult.EnumResultType.error
            rResult.resMessage = ErrorDescription(codResult)
        End If

        Return rResult

    End Function

    ''' <summary>
    ''' Devolve encomendas em recolha de separação
    ''' </summary>
    Public Function EncomendasEmRecolhaGet() As List(Of velvovo_ARM_PrepEncomendasEmRecolha_Get_Result)
        ' This query takes no date, so every order currently in picking is returned.
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of velvovo_ARM_PrepEncomendasEmRecolha_Get_Result) = Nothing
        Dim errText As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasEmRecolhaGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            result = mDbContexto.velvovo_ARM_PrepEncomendasEmRecolha_Get()
        Catch ex As Exception
            errText = "ConExpedição::EncomendasEmRecolhaGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::EncomendasEmRecolhaGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result.ToList()

    End Function

    ''' <summary>
    ''' Devolve encomendas em expedição
    ''' </summary>
    ''' <param name="Desde">Datas inicial a considerar nas encomendas prontas ou rupturas</param>
    Public Function EncomendasEmExpedicaoGet(ByVal Desde As Date) As List(Of velvovo_ARM_PrepEncomendasEmExpedicao_Get_Result)
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of velvovo_ARM_PrepEncomendasEmExpedicao_Get_Result) = Nothing
        Dim errText As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasEmExpedicaoGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            result = mDbContexto.velvovo_ARM_PrepEncomendasEmExpedicao_Get(Desde)
        Catch ex As Exception
            errText = "ConExpedição::EncomendasEmExpedicaoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::EncomendasEmExpedicaoGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result.ToList()

    End Function

    ''' <summary>
    ''' Devolve os artigos das encomendas em expedição. Ordens para buffers!!!!
    ''' </summary>
    Public Function EncomendasArtigosEmExpedicaoGet() As List(Of velvovo_ARM_PrepEncomendasArtEmExpedicao_Get_Result)
        ' This returns item lines rather than orders, and it takes no date filter.
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of velvovo_ARM_PrepEncomendasArtEmExpedicao_Get_Result) = Nothing
        Dim errText As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasArtigosEmExpedicaoGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            result = mDbContexto.velvovo_ARM_PrepEncomendasArtEmExpedicao_Get()
        Catch ex As Exception
            errText = "ConExpedição::EncomendasArtigosEmExpedicaoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::EncomendasArtigosEmExpedicaoGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result.ToList()

    End Function

    ''' <summary>
    ''' Encomendas prontas para recolha
    ''' </summary>
    Public Function EncomendasProntasGet(ByVal Desde As Date) As List(Of velvovo_ARM_PrepEncomendasProntas_Get_Result)
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of velvovo_ARM_PrepEncomendasProntas_Get_Result) = Nothing
        Dim errText As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasProntasGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            result = mDbContexto.velvovo_ARM_PrepEncomendasProntas_Get(Desde)
        Catch ex As Exception
            errText = "ConExpedição::EncomendasProntasGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::EncomendasProntasGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result.ToList()

    End Function

    ''' <summary>
    ''' Encomendas em recolha de separação
    ''' </summary>
    Public Function EncomendasEmSeparacaoGet(ByVal Desde As Date) As List(Of velvovo_ARM_PrepEncomendasEmSeparacao_Get_Result)
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of velvovo_ARM_PrepEncomendasEmSeparacao_Get_Result) = Nothing
        Dim errText As String = String.Empty

        mLog.LogInfo("ConExpedição::EncomendasEmSeparacaoGet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            result = mDbContexto.velvovo_ARM_PrepEncomendasEmSeparacao_Get(Desde)
        Catch ex As Exception
            errText = "ConExpedição::EncomendasEmSeparacaoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::EncomendasEmSeparacaoGet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result.ToList()

    End Function

    ''' <summary>
    ''' Regista a quantidade recolhida de um artigo de uma encomenda
    ''' </summary>
    Public Function RecolhaQuantidadeSet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal CodArtigo As String, ByVal Quantidade As Double) As List(Of velvovo_ARM_RecolhaQuantidade_Set_Result)
        ' The procedure returns a result set instead of a plain code, so the caller gets the rows
        ' it produces for the recorded quantity.
        Dim result As System.Data.Entity.Core.Objects.ObjectResult(Of velvovo_ARM_RecolhaQuantidade_Set_Result) = Nothing
        Dim errText As String = String.Empty

        mLog.LogInfo("ConExpedição::RecolhaQuantidadeSet Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            ' New Decimal(Double) keeps at most 15 significant digits. For example,
            ' 1.123456789012345678 is stored as 1.12345678901235. A value outside the Decimal
            ' range throws OverflowException, which the handler below logs and passes on.
            result = mDbContexto.velvovo_ARM_RecolhaQuantidade_Set(UtilizadorId, Terminal, EncomendaId, CodArtigo, New Decimal(Quantidade))

        Catch ex As Exception
            errText = "ConExpedição::RecolhaQuantidadeSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then errText = errText & vbNewLine & "Inner : " & ex.InnerException.Message
            mLog.LogInfo(errText, EventLogEntryType.Error, 0, True)
            Throw
        End Try
        mLog.LogInfo("ConExpedição::RecolhaQuantidadeSet Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return result.ToList()

    End Function


End Class
