' Gives the rest of the program one entry point to the warehouse database. It reads connection,
' licensing and terminal values from a Settings object and opens a single GestArmEntities context
' from that connection string, keeping both for the object's lifetime. Every data method goes
' through that shared context, so an entity loaded, added or removed by one call stays tracked,
' and any later SaveChanges in another method writes it too. Read methods return rows or lists,
' while write methods catch exceptions, log them through the WinLogger and report the outcome as
' an ArmResult instead of throwing. Callers dispose the instance when finished, which disposes the
' context.
Imports System.Data.Entity
Imports System.Linq.Expressions
Imports brameRel

Public Class Sistema
    Implements IDisposable

    Const cLogFileName As String = "ellaLorãoArmazensTrace"

    Private disposed As Boolean = False
    ''' <summary>
    ''' One context serves every method for the whole life of this object, so its change tracker
    ''' builds up across calls and is only released in Dispose.
    ''' </summary>
    Private gl_dbContexto As brameRel.GestArmEntities = Nothing

    ''' <summary>
    ''' Source of the connection string and of the values the getter methods below pass straight
    ''' through.
    ''' </summary>
    Dim gl_Settings As Settings = Nothing
    ''' <summary>
    ''' Logger used by the priority, state and terminal methods for start, end and error entries.
    ''' </summary>
    Private mLog As WinLogger = Nothing

    Sub New()
        ' Settings must be built first, because the context on the next line is opened with its
        ' connection string.
        gl_Settings = New Settings()
        gl_dbContexto = New brameRel.GestArmEntities(gl_Settings.ConnectionString)
        mLog = New WinLogger("velvovoNextTrace")
    End Sub

#Region " IDisposable Support "

    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        ' The flag makes a second Dispose call a no-op, so the context is disposed only once.
        If Not Me.disposed Then
            If disposing Then

            End If

            ' Placed outside the disposing check, so the context is disposed on both dispose
            ' paths.
            gl_dbContexto.Dispose()
        End If
        Me.disposed = True
    End Sub

    ' Do not change or add Overridable to these methods.
    Public Sub Dispose() Implements IDisposable.Dispose
        ' Runs the shared cleanup with disposing set to True, then tells the runtime not to run
        ' finalization for this object.
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#End Region


    ''' <summary>
    '''     Returns Dal ConnectionString
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' Tested 2015.05.19
    ''' </remarks>
    Function BdConnectionGet() As String
        ' The same connection string that the constructor used to open the context.
        Return gl_Settings.ConnectionString
    End Function

    ''' <summary>
    '''     Returns Bd Instance
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' tested 2015.05.19
    ''' </remarks>
    Function BdServer() As String
        Return gl_Settings.BdServer
    End Function

    ''' <summary>
    '''     Returns Bd Name
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' tested 2015.05.19
    ''' </remarks>
    Function BDDataBase() As String
        Return gl_Settings.BdDataBase
    End Function

    ''' <summary>
    '''     Returns Bd User Id
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' tested 2015.05.19
    ''' </remarks>
    Function BdUserId() As String
        Return gl_Settings.BdUserId
    End Function

    ''' <summary>
    '''     Returns Bd User Password
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks>
    ''' tested 2015.05.19
    ''' </remarks>
    Function BdUserPassword() As String
        Return gl_Settings.BdUserPassword
    End Function


    ''' <summary>
    '''     Returns Licenciamento Modulos
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function LicenciamentoModulosGet() As String
        Return gl_Settings.LicenciamentoModulos
    End Function

    ''' <summary>
    '''     Returns LicenciamentoVersao
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function LicenciamentoVersaoGet() As String

        Return gl_Settings.LicenciamentoVersao
    End Function

#Region " Parametros Aplicacao "


    ''' <summary>
    '''     Returns Parametros Aplicacao objecto
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ParametrosAplicacaoGet() As brameRel.velvovo_ARM_Parametros
        Dim query As IQueryable(Of brameRel.velvovo_ARM_Parametros) = Nothing
        Dim result As brameRel.velvovo_ARM_Parametros = Nothing

        ' Take(1) with no ordering, so which row comes back is up to the database; the class
        ' relies on that table holding a single row.
        query = gl_dbContexto.velvovo_ARM_Parametros.Select(Function(it) it).Take(1)

        ' Count and First each send their own query; on an empty table the method returns Nothing
        ' rather than throwing.
        If query.Count > 0 Then
            result = query.First
        End If


        Return result
    End Function


    ''' <summary>
    '''     Update Parametros Aplicacao
    ''' </summary>
    ''' <remarks>
    ''' Só existira uma linha de parametrizacao de cada vez
    ''' Apesar da estrutura ser uma chave-lista
    ''' </remarks>
    Function ParametrosAplicacaoUpd(par As brameRel.velvovo_ARM_Parametros) As ArmResult
        Dim res As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim query As IQueryable(Of brameRel.velvovo_ARM_Parametros) = Nothing
        Dim update As brameRel.velvovo_ARM_Parametros = Nothing

        Try
            ' An Id of zero or below means a new parameter row is created; any positive Id means
            ' the existing row is edited.
            If par.Id <= 0 Then
                update = New brameRel.velvovo_ARM_Parametros()
            Else
                query = gl_dbContexto.velvovo_ARM_Parametros.Select(Function(it) it).Take(1)
                ' The row edited is the first one the query yields, not one looked up by par.Id.
                ' On an empty table First throws, and the Catch turns that into an error result.
                update = query.First()
            End If

            ' Each listed field is copied from par onto the target row; a column not named in this
            ' list keeps its stored value on update.
            update.ArmazemCentral = par.ArmazemCentral
            update.ArmazemExpedicao = par.ArmazemExpedicao
            update.TipoCodBarras = par.TipoCodBarras

            ''Estados das encomendas
            update.EncBoaParaExp = par.EncBoaParaExp
            update.EncEmExpedicao = par.EncEmExpedicao
            update.EncEmRecolha = par.EncEmRecolha
            update.EncEmSeparacao = par.EncEmSeparacao
            update.EncExpPronta = par.EncExpPronta
            update.EncFacturada = par.EncFacturada
            update.EncSuspensa = par.EncSuspensa
            update.EncEmConferencia = par.EncEmConferencia

            ''Reserva de stocks
            update.ReservaStkQuando = par.ReservaStkQuando
            update.ReservaStkSector = par.ReservaStkSector
            update.ReservaStkSerie = par.ReservaStkSerie
            update.ReservaStkTpDoc = par.ReservaStkTpDoc

            ''Inventarios
            update.InventarioTpDoc = par.InventarioTpDoc
            update.InventarioSerie = par.InventarioSerie
            update.InventarioSector = par.InventarioSector

            ''Sobras e quebras
            update.QuebraTpDoc = par.QuebraTpDoc
            update.QuebraSerie = par.QuebraSerie
            update.QuebraSector = par.QuebraSector

            update.SobraTpDoc = par.SobraTpDoc
            update.SobraSerie = par.SobraSerie
            update.SobraSector = par.SobraSector

            update.MaxLinInventario = par.MaxLinInventario


            ' Only a new row needs Add; a row loaded from the context is already tracked, so
            ' setting its properties is enough for SaveChanges to update it.
            If par.Id <= 0 Then
                gl_dbContexto.velvovo_ARM_Parametros.Add(update)
            End If

            ' Writes every pending change in the shared context, including changes left by earlier
            ' calls, not only this row.
            gl_dbContexto.SaveChanges()
            res.resType = ArmResult.EnumResultType.success
            res.resMessage = ""

        Catch ex As Exception
            ' On failure the result carries the method name and the exception message; the inner
            ' exception is not included here.
            res.resType = ArmResult.EnumResultType.error
            res.resMessage = "Erro ao processar ParametrosAplicacaoUpd. " & ex.Message
        End Try

        Return res
    End Function


#End Region

#Region " Prioridades Encomendas "

    ''' <summary>
    '''     Retorna Estados das encomendas
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function EstadosDasEncomendasGet() As List(Of brameRel.velvovo_ARM_EstadoEncomendas)
        ' Returns every state row with no filter or ordering, like EstadosEncomendasGet called
        ' with zero.
        Dim res As IQueryable(Of brameRel.velvovo_ARM_EstadoEncomendas) = gl_dbContexto.velvovo_ARM_EstadoEncomendas.Select(Function(it) it)

        Return res.ToList
    End Function

    ''' <summary>
    '''     Retorna prioridades das Encomendas
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function PrioridadesEncomendasGet(lId As Integer) As List(Of brameRel.velvovo_ARM_PrioridadeEncomendas)
        Dim res As IQueryable(Of brameRel.velvovo_ARM_PrioridadeEncomendas) = Nothing

        Dim cTmp As String = String.Empty

        ' The last argument is True only when the settings log type is EmDebug, so start and end
        ' entries depend on that mode.
        mLog.LogInfo("ConSistema::PrioridadesEncomendasGet Inicio", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            ' An Id of zero or below returns every priority, unordered; a positive Id returns at
            ' most the one row with that Id.
            If lId <= 0 Then
                res = gl_dbContexto.velvovo_ARM_PrioridadeEncomendas.Select(Function(it) it)
            Else
                res = gl_dbContexto.velvovo_ARM_PrioridadeEncomendas.Select(Function(it) it).Where(Function(it) it.Id = lId).OrderBy(Function(it) it.Id)
            End If
        Catch ex As Exception
            cTmp = "ConSistema::PrioridadesEncomendasGet Erro: " & ex.Message
            ' The inner exception message is appended on a new line, since the outer message alone
            ' is often generic.
            If Not IsNothing(ex.InnerException) Then
                cTmp &= vbCrLf & "Inner : " & ex.InnerException.Message
            End If

            ' Error entries pass True, so they are logged whatever the log mode.
            mLog.LogInfo(cTmp, EventLogEntryType.Error, 0, True)
        End Try
        mLog.LogInfo("ConSistema::PrioridadesEncomendasGet Fim", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))

        ' Inside the Try the query is only built; it runs against the database here, when ToList
        ' executes it.
        Return res.ToList
    End Function


    ''' <summary>
    '''     Adiciona/Actualiza Prioridade de Encomendas
    ''' </summary>
    ''' <param name="lId"></param>
    ''' <param name="sPrioridade"></param>
    ''' <param name="iCor"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function PrioridadesEncomendasSet(lId As Integer, sPrioridade As String, iCor As Integer) As ArmResult
        Dim res As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim obj As IQueryable(Of brameRel.velvovo_ARM_PrioridadeEncomendas) = Nothing
        Dim update As brameRel.velvovo_ARM_PrioridadeEncomendas = Nothing
        Dim cTmp As String = String.Empty

        mLog.LogInfo("ConSistema::PrioridadesEncomendasSet Inicio", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            ' Same insert-or-update rule as the other Set methods: an Id of zero or below adds a
            ' new row.
            If lId <= 0 Then
                update = New brameRel.velvovo_ARM_PrioridadeEncomendas()
            Else
                obj = gl_dbContexto.velvovo_ARM_PrioridadeEncomendas.Select(Function(it) it).Where(Function(it) it.Id = lId)
                ' When no row has this Id, First throws; the Catch logs it and returns an error
                ' result instead of adding a row.
                update = obj.First
            End If

            update.Prioridade = sPrioridade
            update.Cor = iCor

            If lId <= 0 Then
                gl_dbContexto.velvovo_ARM_PrioridadeEncomendas.Add(update)
            End If

            ' For a new row the new entity is written here.
            gl_dbContexto.SaveChanges()

        Catch ex As Exception
            cTmp = "ConSistema::PrioridadesEncomendasSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                cTmp &= vbCrLf & "Inner : " & ex.InnerException.Message
            End If

            mLog.LogInfo(cTmp, EventLogEntryType.Error, 0, True)
            res.resType = ArmResult.EnumResultType.error
            ' The returned message is the logged one, with the inner exception text when there is
            ' one.
            res.resMessage = cTmp
        End Try
        mLog.LogInfo("ConSistema::PrioridadesEncomendasSet Fim", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return res
    End Function

    ''' <summary>
    '''     Remove prioridade de encomendas
    ''' </summary>
    ''' <param name="lId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function PrioridadesEncomendasDel(lId As Integer) As ArmResult
        Dim res As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim obj As IQueryable(Of brameRel.velvovo_ARM_PrioridadeEncomendas) = Nothing
        Dim update As brameRel.velvovo_ARM_PrioridadeEncomendas = Nothing
        Dim cTmp As String = String.Empty

        mLog.LogInfo("ConSistema::PrioridadesEncomendasDel Inicio", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            ' The row is loaded first because Remove needs a tracked entity.
            obj = gl_dbContexto.velvovo_ARM_PrioridadeEncomendas.Select(Function(it) it).Where(Function(it) it.Id = lId)
            ' A missing Id makes First throw while update is still Nothing, so the Catch leaves
            ' the context alone and only reports the error.
            update = obj.First

            ' Remove only marks the row as deleted; the database delete happens in SaveChanges on
            ' the next line.
            gl_dbContexto.velvovo_ARM_PrioridadeEncomendas.Remove(update)
            gl_dbContexto.SaveChanges()

        Catch ex As Exception
            cTmp = "ConSistema::PrioridadesEncomendasDel Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                cTmp &= vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            ' A refused delete puts the row back as unchanged, so the context's later saves do not
            ' try it again.
            If Not IsNothing(update) Then gl_dbContexto.Entry(update).State = System.Data.Entity.EntityState.Unchanged

            mLog.LogInfo(cTmp, EventLogEntryType.Error, 0, True)
            res.resType = ArmResult.EnumResultType.error
            res.resMessage = cTmp
        End Try
        mLog.LogInfo("ConSistema::PrioridadesEncomendasDel Fim", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return res
    End Function

#End Region

#Region " Estado Encomendas "

    ''' <summary>
    '''     Retorna estado de encomendas
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function EstadosEncomendasGet(lId As Integer) As List(Of brameRel.velvovo_ARM_EstadoEncomendas)
        Dim res As IQueryable(Of brameRel.velvovo_ARM_EstadoEncomendas) = Nothing

        Dim cTmp As String = String.Empty

        mLog.LogInfo("ConSistema::EstadosEncomendasGet Inicio", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            ' Same rule as PrioridadesEncomendasGet: zero or below returns all states, a positive
            ' Id filters to that one row.
            If lId <= 0 Then
                res = gl_dbContexto.velvovo_ARM_EstadoEncomendas.Select(Function(it) it)
            Else
                res = gl_dbContexto.velvovo_ARM_EstadoEncomendas.Select(Function(it) it).Where(Function(it) it.Id = lId).OrderBy(Function(it) it.Id)
            End If
        Catch ex As Exception
            cTmp = "ConSistema::EstadosEncomendasGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                cTmp &= vbCrLf & "Inner : " & ex.InnerException.Message
            End If

            mLog.LogInfo(cTmp, EventLogEntryType.Error, 0, True)
        End Try
        mLog.LogInfo("ConSistema::EstadosEncomendasGet Fim", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))

        ' The database query runs here, when ToList executes it.
        Return res.ToList
    End Function

    ''' <summary>
    '''     Adiciona/Actualiza estado de encomendas
    ''' </summary>
    ''' <param name="lId"></param>
    ''' <param name="sEstado"></param>
    ''' <param name="iSeq"></param>
    ''' <param name="iAutomatico"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function EstadosEncomendasSet(lId As Integer, sEstado As String, iSeq As Integer, iAutomatico As Integer) As ArmResult
        Dim res As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim obj As IQueryable(Of brameRel.velvovo_ARM_EstadoEncomendas) = Nothing
        Dim update As brameRel.velvovo_ARM_EstadoEncomendas = Nothing
        Dim cTmp As String = String.Empty

        mLog.LogInfo("ConSistema::EstadosEncomendasSet Inicio", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            ' Zero or below creates a new state row; a positive Id edits the row with that Id, or
            ' fails if there is none.
            If lId <= 0 Then
                update = New brameRel.velvovo_ARM_EstadoEncomendas()
            Else
                obj = gl_dbContexto.velvovo_ARM_EstadoEncomendas.Select(Function(it) it).Where(Function(it) it.Id = lId)
                update = obj.First
            End If

            update.Estado = sEstado
            update.Sequencia = iSeq
            ' All three values from the caller replace the stored ones; nothing is validated
            ' before the save.
            update.Automatico = iAutomatico

            If lId <= 0 Then
                gl_dbContexto.velvovo_ARM_EstadoEncomendas.Add(update)
            End If

            gl_dbContexto.SaveChanges()

        Catch ex As Exception
            cTmp = "ConSistema::EstadosEncomendasSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                cTmp &= vbCrLf & "Inner : " & ex.InnerException.Message
            End If

            mLog.LogInfo(cTmp, EventLogEntryType.Error, 0, True)
            res.resType = ArmResult.EnumResultType.error
            res.resMessage = cTmp
        End Try
        mLog.LogInfo("ConSistema::EstadosEncomendasSet Fim", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return res
    End Function

    ''' <summary>
    '''     Remove estado de Encomendas
    ''' </summary>
    ''' <param name="lId"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function EstadoEncomendasDel(lId As Integer) As ArmResult
        Dim res As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim obj As IQueryable(Of brameRel.velvovo_ARM_EstadoEncomendas) = Nothing
        Dim update As brameRel.velvovo_ARM_EstadoEncomendas = Nothing
        Dim cTmp As String = String.Empty

        mLog.LogInfo("ConSistema::EstadoEncomendasDel Inicio", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            ' Loads the state by Id so it can be marked for deletion; a missing Id ends in the
            ' Catch with update still Nothing.
            obj = gl_dbContexto.velvovo_ARM_EstadoEncomendas.Select(Function(it) it).Where(Function(it) it.Id = lId)
            update = obj.First

            gl_dbContexto.velvovo_ARM_EstadoEncomendas.Remove(update)
            gl_dbContexto.SaveChanges()

        Catch ex As Exception
            cTmp = "ConSistema::EstadoEncomendasDel Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                cTmp &= vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            ' A refused delete puts the row back as unchanged, so the context's later saves do not
            ' try it again.
            If Not IsNothing(update) Then gl_dbContexto.Entry(update).State = System.Data.Entity.EntityState.Unchanged

            mLog.LogInfo(cTmp, EventLogEntryType.Error, 0, True)
            res.resType = ArmResult.EnumResultType.error
            res.resMessage = cTmp
        End Try
        mLog.LogInfo("ConSistema::EstadoEncomendasDel Fim", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return res
    End Function
#End Region

    Public Function NextDocHeaderObservacoesGet(Encomenda As Integer) As String
        ' ToList runs the context call at once, so the count below is taken on the results already
        ' fetched.
        Dim lista As List(Of velvovo_ARM_PrepEncomendaNxtCabDetails_Get_Result) = _
            gl_dbContexto.velvovo_ARM_PrepEncomendaNxtCabDetails_Get(Encomenda).ToList
        If lista.Count > 0 Then
            ' Only the first result row's OBSERV is used; with no rows the method returns an empty
            ' string rather than Nothing.
            Return lista.First.OBSERV
        Else
            Return ""
        End If
    End Function

    Public Function NextArmazensGet() As List(Of velvovo_ARM_Armazens_Get_Result)
        ' This getter and the ones after it each run one context call and return its results as a
        ' list, with no logging or error handling.
        Return gl_dbContexto.velvovo_ARM_Armazens_Get.ToList
    End Function

    Public Function NextTiposDocumentoGet() As List(Of velvovo_ARM_TiposDocumento_Get_Result)
        Return gl_dbContexto.velvovo_ARM_TiposDocumento_Get.ToList
    End Function

    Public Function NextSectoresGet() As List(Of velvovo_ARM_Sectores_Get_Result)
        Return gl_dbContexto.velvovo_ARM_Sectores_Get.ToList
    End Function

    Public Function NextSeriesGet(tpdoc As String) As List(Of velvovo_ARM_Series_Get_Result)
        ' The document type code is passed through unchanged as the only argument of the series
        ' lookup.
        Return gl_dbContexto.velvovo_ARM_Series_Get(tpdoc).ToList
    End Function

    Public Function NextUnidadesGet() As List(Of velvovo_ARM_Unidades_Get_Result)
        Return gl_dbContexto.velvovo_ARM_Unidades_Get().ToList
    End Function
    Public Function NextArtigoGet(Codigo As String) As List(Of velvovo_ARM_Artigo_Get_Result)
        Return gl_dbContexto.velvovo_ARM_Artigo_Get(Codigo).ToList
    End Function

#Region " Postos "


    ''' <summary>
    '''     Retorna o terminal associado ao computador/instalação actual
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function PostoIdentificacaoGet() As String
        Dim resTerminal As String = String.Empty

        ' The terminal identifier comes from the settings, not from the database.
        resTerminal = gl_Settings.PostoId

        ''Valida de se existe na tabela de postos
        PostoValidation(resTerminal)

        ' Returns the settings value whatever PostoValidation reported, so a failed insert does
        ' not change the result.
        Return resTerminal
    End Function

    ''' <summary>
    '''     Adiciona se não existir
    ''' </summary>
    ''' <param name="sTerminal"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function PostoValidation(sTerminal As String) As ArmResult
        Dim res As New ArmResult(ArmResult.EnumResultType.success, "")

        Dim cTmp As String = String.Empty
        Dim obj As brameRel.velvovo_ARM_Terminais
        Dim objs As IQueryable(Of brameRel.velvovo_ARM_Terminais) = Nothing

        mLog.LogInfo("ConSistema::PostoValidation Inicio", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Try
            ' Looks the terminal up by the value exactly as given, with no case change.
            objs = gl_dbContexto.velvovo_ARM_Terminais.Select(Function(it) it).Where(Function(it) it.Terminal = sTerminal)

            If objs.Count > 0 Then
                '' existe
            Else
                ''Não exista, adiciona
                obj = New brameRel.velvovo_ARM_Terminais
                ' The stored value is upper-cased: a terminal "pc01" is searched as "pc01" and,
                ' when absent, saved as "PC01" in both Terminal and Designacao.
                obj.Terminal = sTerminal.ToUpper
                obj.Designacao = sTerminal.ToUpper

                gl_dbContexto.velvovo_ARM_Terminais.Add(obj)
                ' Saves at once so the terminal row exists before the method returns.
                gl_dbContexto.SaveChanges()
            End If
        Catch ex As Exception
            cTmp = "ConSistema::PostoValidation Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                cTmp &= vbCrLf & "Inner : " & ex.InnerException.Message
            End If

            mLog.LogInfo(cTmp, EventLogEntryType.Error, 0, True)
            res.resType = ArmResult.EnumResultType.error
            res.resMessage = cTmp
        End Try
        mLog.LogInfo("ConSistema::PostoValidation Fim", EventLogEntryType.Information, 0, (gl_Settings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Return res
    End Function


    ''' <summary>
    '''     Retorna Postos activos e/ou usados no passado
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function PostosGet() As List(Of brameRel.velvovo_ARM_Terminais)
        ' Returns every terminal row with no filter or ordering.
        Return gl_dbContexto.velvovo_ARM_Terminais.Select(Function(it) it).ToList
    End Function


#End Region

    ''' <summary>
    '''     Traduz erros entre a DAL e código em erros explicitos
    ''' </summary>
    ''' <param name="lError"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function ErrorDescription(lError As Long) As String
        Dim res As String = ""

        ' Maps each of four DAL error codes to a user-facing message in Portuguese.
        Select Case lError
            Case 11080 : res = "Código de utilizador já existe."
            Case 11081 : res = "Id inválido ou inexistente."
            Case 11082 : res = "Código de utilizador, já se encontra em uso por outro utilizador."
            Case 11083 : res = "Utilizador não pode ser removido. Está referenciado em Encomendas."
            ' Any other code, including zero, gets the generic unknown-error text.
            Case Else : res = "Erro desconhecido."
        End Select

        Return res
    End Function


End Class
