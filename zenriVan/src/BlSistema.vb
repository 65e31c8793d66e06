' Wraps the meldeLin system and user connectors in methods that turn their records and results
' into CW result objects. It covers terminals, order priorities and states, licensing, application
' parameters, lookup lists, users and database settings. Most methods share one shape: log a start
' trace, preset resType, resMessage and resErrNum, then call one connector method inside Try and
' copy each returned record into a new CW object. On an exception they overwrite the result with
' the error type, the HResult and a message that includes any inner exception, then log an end
' trace. The constructor must run first to build settings, logger and connectors, Dispose releases
' the connectors, and the few methods without Try let connector exceptions reach the caller.
Imports VB = Microsoft.VisualBasic
Imports meldeLin

''' <summary>
''' One instance of each connector lives as long as the object and is reused by every call. Callers
''' create one BlSistema, call any number of its methods and end with Dispose. They read resType on
''' each returned object rather than catching exceptions, except for the pass-through methods that
''' have no Try.
''' </summary>
Friend Class BlSistema
    Implements IDisposable
    ''' <summary>
    ''' Set to True at the end of Dispose(Boolean) on every path, so a second Dispose skips the
    ''' block that releases the connectors.
    ''' </summary>
    Private disposed As Boolean = False

    Private mconnExp As meldeLin.Expedicao = Nothing
    ''' <summary>
    ''' Serves every system call in this class: terminals, priorities, states, licensing,
    ''' application parameters, document types, series, sectors, units, warehouses, articles, order
    ''' observations and database settings.
    ''' </summary>
    Private mconnSys As meldeLin.Sistema = Nothing
    ''' <summary>
    ''' Serves the user methods: login validation, listing, lookup by id, add, update and delete.
    ''' </summary>
    Private mconnUtl As meldeLin.Utilizadores = Nothing
    ''' <summary>
    ''' Read in the constructor for the log path, and by every logged method, whose start and end
    ''' traces pass the comparison TipoLog = LogLigacao.
    ''' </summary>
    Private mSettings As meldeLin.Settings = Nothing
    ''' <summary>
    ''' Created in the constructor with a fixed source name; its PercursoLog comes from mSettings,
    ''' so mSettings has to exist before this logger is configured.
    ''' </summary>
    Private mLog As meldeLin.WinLogger = Nothing

    ''' <summary>
    ''' Builds the objects in dependency order: settings first, since the logger's PercursoLog is
    ''' read from NxtPercursoLog, then the logger, then the three connectors. If any step throws,
    ''' the message box shows the error text and HResult, plus the inner message when present, and
    ''' the constructor returns normally. Every field assigned after the failing step keeps its
    ''' Nothing initial value.
    ''' </summary>
    Public Sub New()
        Try
            mSettings = New meldeLin.Settings
            mLog = New meldeLin.WinLogger("velvovoNextTrace")
            mLog.PercursoLog = mSettings.NxtPercursoLog
            mconnExp = New meldeLin.Expedicao
            mconnSys = New meldeLin.Sistema
            mconnUtl = New meldeLin.Utilizadores
        Catch ex As Exception
            ' CStr(ex.HResult) writes the Int32 HResult as signed decimal, so a code with the high
            ' bit set shows as a negative number.
            MsgBox("BlSistema " & ex.Message & " Erro->" + CStr(ex.HResult))
            If Not IsNothing(ex.InnerException) Then
                MsgBox("Inner : " & ex.InnerException.Message)
            End If

        End Try
    End Sub

    ''' <summary>
    ''' Releases the three connectors whether disposing is True or False, because those calls sit
    ''' outside the If disposing block. The disposed flag stops a second pass from reaching
    ''' connectors already set to Nothing. mSettings and mLog are left as they are.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                ' dispose dos restantes recursos C# used
            End If
            ' dispose dos recursos unmanaged
            mconnExp.Dispose()
            mconnExp = Nothing
            mconnSys.Dispose()
            mconnSys = Nothing
            mconnUtl.Dispose()
            mconnUtl = Nothing
        End If
        Me.disposed = True
    End Sub
    ''' <summary>
    ''' Public entry of the dispose pattern: runs the release with disposing True, then calls
    ''' GC.SuppressFinalize so the garbage collector does not run a finalizer for this instance
    ''' afterward.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        ' dispose de recursos C# used
        ' dispose de recursos unmanaged
        Dispose(True)
        ' indicar que deve ser feito o clean-up na finalização do objecto
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns the connector's value directly, with no logging and no Try, so any exception from
    ''' PostoIdentificacaoGet propagates to the caller.
    ''' </summary>
    Public Function PostoIdentificacao() As String
        Return mconnSys.PostoIdentificacaoGet()
    End Function

    ''' <summary>
    ''' Lists terminals as CWTerminal objects holding Terminal and Designacao, in the order the
    ''' connector returns them. An empty list from the connector gives success with an empty Lst.
    ''' </summary>
    Public Function PostosGet() As CWLstTerminais
        Dim lstSql As List(Of brameRel.velvovo_ARM_Terminais)
        ' VB.Collection is 1-based and Add appends, so items keep the connector's order, starting
        ' at index 1.
        Dim col As VB.Collection = New VB.Collection
        Dim retcw As CWLstTerminais = New CWLstTerminais
        Dim efet As CWTerminal = Nothing

        ' For start and end traces the last LogInfo argument is the comparison TipoLog =
        ' LogLigacao, while the error path passes True, so error lines do not depend on that
        ' setting.
        mLog.LogInfo("BlSistema::PostosGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.success
        retcw.resMessage = ""
        retcw.resErrNum = 0


        ' Lst is attached before the Try. On an exception the caller still gets a non-null
        ' collection, holding the records copied before the failure, together with the error
        ' result.
        retcw.Lst = col

        Try
            'read results
            lstSql = mconnSys.PostosGet
            For Each rec As brameRel.velvovo_ARM_Terminais In lstSql
                efet = New CWTerminal
                efet.Terminal = rec.Terminal
                efet.Designacao = rec.Designacao
                retcw.Lst.Add(efet)
            Next

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            ' Holds the HResult of the caught exception; the not-found paths in this class set 0
            ' instead, which lets a caller tell the two kinds of error apart.
            retcw.resErrNum = ex.HResult
            ' The message starts with the class and method name so each log line identifies its
            ' source. Any inner exception text follows on a new line after "Inner : ".
            retcw.resMessage = "BlSistema::PostosGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::PostosGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function

    ''' <summary>
    ''' Builds the full priority list, each CWEncPrioridade carrying Id, Prioridade and Cor.
    ''' </summary>
    Public Function EncomendasPrioridadesGetAll() As CWLstEncPrioridades
        Dim lstSql As List(Of brameRel.velvovo_ARM_PrioridadeEncomendas)
        Dim col As VB.Collection = New VB.Collection
        Dim retcw As CWLstEncPrioridades = New CWLstEncPrioridades
        Dim efet As CWEncPrioridade = Nothing

        mLog.LogInfo("BlSistema::EncomendasPrioridadesGetAll Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.success
        retcw.resMessage = ""
        retcw.resErrNum = 0


        retcw.Lst = col

        Try
            'read results
            ' The full list is requested with 0. EncomendasPrioridadesGetById(0) sends the same
            ' argument to the connector.
            lstSql = mconnSys.PrioridadesEncomendasGet(0)
            For Each rec As brameRel.velvovo_ARM_PrioridadeEncomendas In lstSql
                efet = New CWEncPrioridade
                ' IIf evaluates both branches and returns Object, which is converted to Cor's type
                ' on assignment. A record whose Cor is Nothing yields -1, and a stored 255 stays
                ' 255.
                efet.Cor = IIf(IsNothing(rec.Cor), -1, rec.Cor)
                efet.Id = rec.Id
                efet.Prioridade = rec.Prioridade
                retcw.Lst.Add(efet)
            Next

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::EncomendasPrioridadesGetAll Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::EncomendasPrioridadesGetAll Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Looks up one priority. The result starts as an error with "Prioridade não existe." and
    ''' resErrNum 0, and becomes success only when the connector returns at least one record. An
    ''' empty list therefore returns that error with no exception, and with 0 rather than an
    ''' HResult.
    ''' </summary>
    Public Function EncomendasPrioridadesGetById(ByVal Id As Integer) As CWEncPrioridade
        Dim lstSql As List(Of brameRel.velvovo_ARM_PrioridadeEncomendas)
        Dim retcw As CWEncPrioridade = New CWEncPrioridade

        mLog.LogInfo("BlSistema::EncomendasPrioridadesGetById Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.error
        retcw.resMessage = "Prioridade não existe."
        retcw.resErrNum = 0
        Try
            'read results
            lstSql = mconnSys.PrioridadesEncomendasGet(Id)
            For Each rec As brameRel.velvovo_ARM_PrioridadeEncomendas In lstSql
                retcw.Cor = IIf(IsNothing(rec.Cor), -1, rec.Cor)
                retcw.Id = rec.Id
                retcw.Prioridade = rec.Prioridade
                retcw.resType = CWExpResult.EnumResultType.success
                retcw.resMessage = ""
                ' Exit For keeps the first record when the connector returns more than one; any
                ' later records are ignored.
                Exit For
            Next
        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::EncomendasPrioridadesGetById Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::EncomendasPrioridadesGetById Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Adds a priority through the same connector method as the update, passing -1 as the Id.
    ''' resType and resMessage come from the connector's ArmResult, and resErrNum is 0 unless an
    ''' exception is caught.
    ''' </summary>
    Public Function EncomendasPrioridadeAdd(ByVal sPrioridade As String, ByVal iCor As Integer) As CWExpResult
        Dim retcw As CWExpResult = New CWExpResult

        mLog.LogInfo("BlSistema::EncomendasPrioridadeAdd Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Try
            Dim sqlres As meldeLin.ArmResult = mconnSys.PrioridadesEncomendasSet(-1, sPrioridade, iCor)
            retcw.resErrNum = 0
            retcw.resType = sqlres.resType
            retcw.resMessage = sqlres.resMessage

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::EncomendasPrioridadeAdd Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::EncomendasPrioridadeAdd Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' The same call as EncomendasPrioridadeAdd, with the caller's Id in place of -1; the
    ''' connector's result type and message pass through unchanged.
    ''' </summary>
    Public Function EncomendasPrioridadeUpdate(ByVal Id As Integer, ByVal sPrioridade As String, ByVal iCor As Integer) As CWExpResult
        Dim retcw As CWExpResult = New CWExpResult

        mLog.LogInfo("BlSistema::EncomendasPrioridadeUpdate Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Try
            Dim sqlres As meldeLin.ArmResult = mconnSys.PrioridadesEncomendasSet(Id, sPrioridade, iCor)
            retcw.resErrNum = 0
            retcw.resType = sqlres.resType
            retcw.resMessage = sqlres.resMessage

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::EncomendasPrioridadeUpdate Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::EncomendasPrioridadeUpdate Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Deletes by Id through PrioridadesEncomendasDel. As with add and update, a failure reported
    ''' by the connector arrives through sqlres.resType with resErrNum 0, while an exception sets
    ''' resErrNum to its HResult.
    ''' </summary>
    Public Function EncomendasPrioridadeDelete(ByVal Id As Integer) As CWExpResult
        Dim retcw As CWExpResult = New CWExpResult

        mLog.LogInfo("BlSistema::EncomendasPrioridadeUpdate Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Try
            Dim sqlres As meldeLin.ArmResult = mconnSys.PrioridadesEncomendasDel(Id)
            retcw.resErrNum = 0
            retcw.resType = sqlres.resType
            retcw.resMessage = sqlres.resMessage

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::EncomendasPrioridadeUpdate Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::EncomendasPrioridadeUpdate Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function

    ''' <summary>
    ''' Pass-through with no log and no Try: the string comes straight from the connector, and
    ''' exceptions reach the caller.
    ''' </summary>
    Public Function LicenciamentoModulosGet() As String
        Dim lstModulos As String
        lstModulos = mconnSys.LicenciamentoModulosGet()
        Return lstModulos
    End Function
    ''' <summary>
    ''' Maps the licensing version string without regard to case, through UCase. "bc" or "BC" gives
    ''' AppBC, "eg" or "EG" gives AppEG, and any other value, such as "XY", also gives AppEG. There
    ''' is no Try, so connector exceptions propagate.
    ''' </summary>
    Public Function LicenciamentoVersaoGet() As AppVersao
        Dim retval As String = String.Empty
        retval = mconnSys.LicenciamentoVersaoGet()
        If UCase(retval) = "EG" Then
            Return AppVersao.AppEG
        ElseIf UCase(retval) = "BC" Then
            Return AppVersao.AppBC
        End If
        Return AppVersao.AppEG
    End Function
    ''' <summary>
    ''' Lists order states, copying Id, Estado, Automatico and Sequencia into each CWEncEstado.
    ''' </summary>
    Public Function EncomendasEstadosGetAll() As CWLstEncEstados
        Dim lstSql As List(Of brameRel.velvovo_ARM_EstadoEncomendas)
        Dim col As VB.Collection = New VB.Collection
        Dim retcw As CWLstEncEstados = New CWLstEncEstados
        Dim efet As CWEncEstado = Nothing

        mLog.LogInfo("BlSistema::EncomendasEstadosGetAll Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.success
        retcw.resMessage = ""
        retcw.resErrNum = 0


        retcw.Lst = col

        Try
            'read results
            ' The full list is requested with 0, which matches the convention used for priorities.
            lstSql = mconnSys.EstadosEncomendasGet(0)
            For Each rec As brameRel.velvovo_ARM_EstadoEncomendas In lstSql
                efet = New CWEncEstado
                efet.Id = rec.Id
                efet.Estado = rec.Estado
                ' Nothing in Automatico or Sequencia becomes 0, not the -1 used for a priority
                ' colour. For example, a record with Sequencia Nothing and Automatico 1 yields
                ' Sequencia 0 and Automatico 1.
                efet.Automatico = IIf(IsNothing(rec.Automatico), 0, rec.Automatico)
                efet.Sequencia = IIf(IsNothing(rec.Sequencia), 0, rec.Sequencia)
                retcw.Lst.Add(efet)
            Next

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::EncomendasEstadosGetAll Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::EncomendasEstadosGetAll Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function

    ''' <summary>
    ''' Same shape as EncomendasPrioridadesGetById: the result is preset to an error, the first
    ''' record wins through Exit For, and an empty result returns the preset error with resErrNum 0.
    ''' </summary>
    Public Function EncomendasEstadosGetById(ByVal Id As Integer) As CWEncEstado
        Dim lstSql As List(Of brameRel.velvovo_ARM_EstadoEncomendas)
        Dim retcw As CWEncEstado = New CWEncEstado

        mLog.LogInfo("BlSistema::EncomendasEstadosGetById Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.error
        retcw.resMessage = "Prioridade não existe."
        retcw.resErrNum = 0
        Try
            'read results
            lstSql = mconnSys.EstadosEncomendasGet(Id)
            For Each rec As brameRel.velvovo_ARM_EstadoEncomendas In lstSql
                retcw.Id = rec.Id
                retcw.Estado = rec.Estado
                retcw.Automatico = IIf(IsNothing(rec.Automatico), 0, rec.Automatico)
                retcw.Sequencia = IIf(IsNothing(rec.Sequencia), 0, rec.Sequencia)
                retcw.resType = CWExpResult.EnumResultType.success
                retcw.resMessage = ""
                Exit For
            Next
        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::EncomendasEstadosGetById Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::EncomendasEstadosGetById Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Adds a state through EstadosEncomendasSet with Id -1, passing the sequence and the automatic
    ''' flag unchanged. iAut has no ByVal keyword, which VB treats as ByVal by default.
    ''' </summary>
    Public Function EncomendasEstadoAdd(ByVal sEstado As String, ByVal iSeq As Integer, iAut As Integer) As CWExpResult
        Dim retcw As CWExpResult = New CWExpResult

        mLog.LogInfo("BlSistema::EncomendasEstadoAdd Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Try
            Dim sqlres As meldeLin.ArmResult = mconnSys.EstadosEncomendasSet(-1, sEstado, iSeq, iAut)
            retcw.resErrNum = 0
            retcw.resType = sqlres.resType
            retcw.resMessage = sqlres.resMessage

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::EncomendasEstadoAdd Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::EncomendasEstadoAdd Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Update counterpart of EncomendasEstadoAdd, using the caller's Id; the connector's result
    ''' type and message pass through.
    ''' </summary>
    Public Function EncomendasEstadoUpdate(ByVal Id As Integer, ByVal sEstado As String, ByVal iSeq As Integer, iAut As Integer) As CWExpResult
        Dim retcw As CWExpResult = New CWExpResult

        mLog.LogInfo("BlSistema::EncomendasEstadoUpdate Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Try
            Dim sqlres As meldeLin.ArmResult = mconnSys.EstadosEncomendasSet(Id, sEstado, iSeq, iAut)
            retcw.resErrNum = 0
            retcw.resType = sqlres.resType
            retcw.resMessage = sqlres.resMessage

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::EncomendasEstadoUpdate Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::EncomendasEstadoUpdate Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Deletes a state through EstadoEncomendasDel; the result follows the same rules as the
    ''' priority delete.
    ''' </summary>
    Public Function EncomendasEstadoDelete(ByVal Id As Integer) As CWExpResult
        Dim retcw As CWExpResult = New CWExpResult

        mLog.LogInfo("BlSistema::EncomendasEstadoDelete Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Try
            Dim sqlres As meldeLin.ArmResult = mconnSys.EstadoEncomendasDel(Id)
            retcw.resErrNum = 0
            retcw.resType = sqlres.resType
            retcw.resMessage = sqlres.resMessage

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::EncomendasEstadoDelete Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::EncomendasEstadoDelete Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function

    ''' <summary>
    ''' Reads the single application parameters record. A Nothing record is reported as an error
    ''' with resErrNum 0 and a fixed message, and every parameter field keeps its
    ''' CWArmazensParametros default.
    ''' </summary>
    Public Function AppParametrosGet() As CWArmazensParametros
        Dim retcw As CWArmazensParametros = New CWArmazensParametros

        mLog.LogInfo("BlSistema::AppParametrosGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        retcw.resType = CWExpResult.EnumResultType.success
        retcw.resMessage = ""
        retcw.resErrNum = 0


        Try
            ' read results
            Dim sqlres As brameRel.velvovo_ARM_Parametros = mconnSys.ParametrosAplicacaoGet()
            If Not IsNothing(sqlres) Then
                With retcw
                    .Id = sqlres.Id
                    ' Each nullable column falls back by kind: numeric state and count fields get
                    ' -1, TipoCodBarras gets 0, document type and sector codes get "", and the
                    ' Serie fields get the string "-1". For example, ReservaStkSerie Nothing
                    ' becomes "-1" and ReservaStkTpDoc Nothing becomes "".
                    .EncBoaParaExp = IIf(IsNothing(sqlres.EncBoaParaExp), -1, sqlres.EncBoaParaExp)
                    .EncEmExpedicao = IIf(IsNothing(sqlres.EncEmExpedicao), -1, sqlres.EncEmExpedicao)
                    .EncEmRecolha = IIf(IsNothing(sqlres.EncEmRecolha), -1, sqlres.EncEmRecolha)
                    .EncEmSeparacao = IIf(IsNothing(sqlres.EncEmSeparacao), -1, sqlres.EncEmSeparacao)
                    .EncExpPronta = IIf(IsNothing(sqlres.EncExpPronta), -1, sqlres.EncExpPronta)
                    .ArmazemCentral = IIf(IsNothing(sqlres.ArmazemCentral), "", sqlres.ArmazemCentral)
                    .ArmazemExpedicao = IIf(IsNothing(sqlres.ArmazemExpedicao), "", sqlres.ArmazemExpedicao)
                    .TipoCodBarras = IIf(IsNothing(sqlres.TipoCodBarras), 0, sqlres.TipoCodBarras)
                    .ReservaStkTpDoc = IIf(IsNothing(sqlres.ReservaStkTpDoc), "", sqlres.ReservaStkTpDoc)
                    .ReservaStkSerie = IIf(IsNothing(sqlres.ReservaStkSerie), "-1", sqlres.ReservaStkSerie)
                    .ReservaStkSector = IIf(IsNothing(sqlres.ReservaStkSector), "", sqlres.ReservaStkSector)
                    .ReservaStkQuando = IIf(IsNothing(sqlres.ReservaStkQuando), -1, sqlres.ReservaStkQuando)
                    .InventarioTpDoc = IIf(IsNothing(sqlres.InventarioTpDoc), "", sqlres.InventarioTpDoc)
                    .InventarioSerie = IIf(IsNothing(sqlres.InventarioSerie), "-1", sqlres.InventarioSerie)
                    .InventarioSector = IIf(IsNothing(sqlres.InventarioSector), "", sqlres.InventarioSector)
                    .EncFacturada = IIf(IsNothing(sqlres.EncFacturada), -1, sqlres.EncFacturada)
                    .EncSuspensa = IIf(IsNothing(sqlres.EncSuspensa), -1, sqlres.EncSuspensa)
                    .QuebraTpDoc = IIf(IsNothing(sqlres.QuebraTpDoc), "", sqlres.QuebraTpDoc)
                    .QuebraSerie = IIf(IsNothing(sqlres.QuebraSerie), "-1", sqlres.QuebraSerie)
                    .QuebraSector = IIf(IsNothing(sqlres.QuebraSector), "", sqlres.QuebraSector)
                    .SobraTpDoc = IIf(IsNothing(sqlres.SobraTpDoc), "", sqlres.SobraTpDoc)
                    .SobraSerie = IIf(IsNothing(sqlres.SobraSerie), "-1", sqlres.SobraSerie)
                    .SobraSector = IIf(IsNothing(sqlres.SobraSector), "", sqlres.SobraSector)
                    .MaxLinInventario = IIf(IsNothing(sqlres.MaxLinInventario), -1, sqlres.MaxLinInventario)
                    .EncEmConferencia = IIf(IsNothing(sqlres.EncEmConferencia), -1, sqlres.EncEmConferencia)

                End With
            Else
                retcw.resType = CWExpResult.EnumResultType.error
                retcw.resErrNum = 0
                retcw.resMessage = "Erro: Não estão definidos os parametros da Aplicação"
            End If
        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::AppParametrosGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::AppParametrosGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Copies every field of par onto a new velvovo_ARM_Parametros and sends it to
    ''' ParametrosAplicacaoUpd. The fallbacks applied by AppParametrosGet are not reversed, so a -1
    ''' or "-1" read for a missing value is written back as is unless the caller changed it.
    ''' </summary>
    Public Function AppParametrosUpdate(par As CWArmazensParametros) As CWExpResult
        ' The three-argument constructor presets success, an empty message and 0; the connector's
        ' result then overwrites the type and message.
        Dim retval As CWExpResult = New CWExpResult(CWExpResult.EnumResultType.success, "", 0)

        mLog.LogInfo("BlSistema::AppParametrosUpdate Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Try
            Dim pp As brameRel.velvovo_ARM_Parametros = New brameRel.velvovo_ARM_Parametros
            Dim sqlres As meldeLin.ArmResult
            With pp
                .Id = par.Id
                .EncBoaParaExp = par.EncBoaParaExp
                .EncEmExpedicao = par.EncEmExpedicao
                .EncEmRecolha = par.EncEmRecolha
                .EncEmSeparacao = par.EncEmSeparacao
                .EncExpPronta = par.EncExpPronta
                .ArmazemCentral = par.ArmazemCentral
                .ArmazemExpedicao = par.ArmazemExpedicao
                .TipoCodBarras = par.TipoCodBarras

                .ReservaStkTpDoc = par.ReservaStkTpDoc
                .ReservaStkSerie = par.ReservaStkSerie
                .ReservaStkSector = par.ReservaStkSector
                .ReservaStkQuando = par.ReservaStkQuando
                .InventarioTpDoc = par.InventarioTpDoc
                .InventarioSerie = par.InventarioSerie
                .InventarioSector = par.InventarioSector
                .EncFacturada = par.EncFacturada
                .EncSuspensa = par.EncSuspensa
                .QuebraTpDoc = par.QuebraTpDoc
                .QuebraSerie = par.QuebraSerie
                .QuebraSector = par.QuebraSector

                .SobraTpDoc = par.SobraTpDoc
                .SobraSerie = par.SobraSerie
                .SobraSector = par.SobraSector
                .MaxLinInventario = par.MaxLinInventario
                .EncEmConferencia = par.EncEmConferencia
            End With
            sqlres = mconnSys.ParametrosAplicacaoUpd(pp)
            retval.resType = sqlres.resType
            retval.resErrNum = 0
            retval.resMessage = sqlres.resMessage
        Catch ex As Exception
            'log
            retval.resType = CWExpResult.EnumResultType.error
            retval.resErrNum = ex.HResult
            retval.resMessage = "BlSistema::AppParametrosUpdate Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retval.resMessage = retval.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retval.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::AppParametrosUpdate Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retval
    End Function

    ''' <summary>
    ''' Lists sale document types by filtering the full NextTiposDocumentoGet result in memory,
    ''' copying only CODIGO and DESCR.
    ''' </summary>
    Public Function NxtTipoDocumVendaGet() As CWLstNxtTipoDocumento
        Dim lstSql As List(Of brameRel.velvovo_ARM_TiposDocumento_Get_Result)
        Dim col As VB.Collection = New VB.Collection
        Dim retcw As CWLstNxtTipoDocumento = New CWLstNxtTipoDocumento
        Dim efet As CWNxtTipoDocumento = Nothing

        mLog.LogInfo("BlSistema::NxtTipoDocumVendaGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.success
        retcw.resMessage = ""
        retcw.resErrNum = 0


        retcw.Lst = col

        Try
            'read results
            lstSql = mconnSys.NextTiposDocumentoGet()
            'select entidade=2 and tpoper=2 e (areag=3 ou areag=4) e tpfstc<>1 
            For Each rec As brameRel.velvovo_ARM_TiposDocumento_Get_Result In lstSql
                ' Keeps a record only when ENTIDADE is 2, TPOPER is 2, AREAG is 3 or 4, and TPFSTC
                ' is not 1; VB And and Or evaluate every operand. A record with ENTIDADE 2, TPOPER
                ' 2, AREAG 4 and TPFSTC 0 is kept. The same record with TPFSTC 1, or with AREAG 5,
                ' is dropped.
                If (rec.ENTIDADE = 2 And rec.TPOPER = 2 And (rec.AREAG = 3 Or rec.AREAG = 4) And (Not rec.TPFSTC = 1)) Then
                    efet = New CWNxtTipoDocumento
                    efet.CODIGO = rec.CODIGO
                    efet.DESCR = rec.DESCR
                    retcw.Lst.Add(efet)
                End If
            Next

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::NxtTipoDocumVendaGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::NxtTipoDocumVendaGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function

    ''' <summary>
    ''' Reads the same document type source as NxtTipoDocumVendaGet; the two lists differ only in
    ''' the If condition applied to each record.
    ''' </summary>
    Public Function NxtTipoDocumAjustamentosGet() As CWLstNxtTipoDocumento
        Dim lstSql As List(Of brameRel.velvovo_ARM_TiposDocumento_Get_Result)
        Dim col As VB.Collection = New VB.Collection
        Dim retcw As CWLstNxtTipoDocumento = New CWLstNxtTipoDocumento
        Dim efet As CWNxtTipoDocumento = Nothing

        mLog.LogInfo("BlSistema::NxtTipoDocumVendaGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.success
        retcw.resMessage = ""
        retcw.resErrNum = 0


        retcw.Lst = col

        Try
            'read results
            lstSql = mconnSys.NextTiposDocumentoGet()
            'select entidade=3 and tpoper=3 e areag=4 
            For Each rec As brameRel.velvovo_ARM_TiposDocumento_Get_Result In lstSql
                ' Keeps records with ENTIDADE 3, TPOPER 3 and AREAG 4, with no TPFSTC test, so a
                ' record with ENTIDADE 3, TPOPER 3, AREAG 4 and TPFSTC 1 is kept here.
                If (rec.ENTIDADE = 3 And rec.TPOPER = 3 And rec.AREAG = 4) Then
                    efet = New CWNxtTipoDocumento
                    efet.CODIGO = rec.CODIGO
                    efet.DESCR = rec.DESCR
                    retcw.Lst.Add(efet)
                End If
            Next

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::NxtTipoDocumVendaGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::NxtTipoDocumVendaGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Lists the series of one document type, copying SERIE and DESCR; an empty result from the
    ''' connector gives success with an empty Lst.
    ''' </summary>
    Public Function NxtSeriesGet(TipoDocumento As String) As CWLstNxtSerie
        Dim lstSql As List(Of brameRel.velvovo_ARM_Series_Get_Result)
        Dim col As VB.Collection = New VB.Collection
        Dim retcw As CWLstNxtSerie = New CWLstNxtSerie
        Dim efet As CWNxtSerie = Nothing

        mLog.LogInfo("BlSistema::NxtSeriesGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.success
        retcw.resMessage = ""
        retcw.resErrNum = 0


        retcw.Lst = col

        Try
            'read results
            ' TipoDocumento is passed unchanged, and every returned series is listed without
            ' filtering.
            lstSql = mconnSys.NextSeriesGet(TipoDocumento)
            For Each rec As brameRel.velvovo_ARM_Series_Get_Result In lstSql
                efet = New CWNxtSerie
                efet.SERIE = rec.SERIE
                efet.DESCR = rec.DESCR
                retcw.Lst.Add(efet)
            Next

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::NxtSeriesGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::NxtSeriesGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function

    ''' <summary>
    ''' Lists sectors, copying CODIGO and DESCR in the connector's order.
    ''' </summary>
    Public Function NxtSectoresGet() As CWLstNxtSector
        Dim lstSql As List(Of brameRel.velvovo_ARM_Sectores_Get_Result)
        Dim col As VB.Collection = New VB.Collection
        Dim retcw As CWLstNxtSector = New CWLstNxtSector
        Dim efet As CWNxtSector = Nothing

        mLog.LogInfo("BlSistema::NxtSectoresGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.success
        retcw.resMessage = ""
        retcw.resErrNum = 0


        retcw.Lst = col

        Try
            'read results
            ' Every sector returned by the connector is listed, with no filter.
            lstSql = mconnSys.NextSectoresGet()
            For Each rec As brameRel.velvovo_ARM_Sectores_Get_Result In lstSql
                efet = New CWNxtSector
                efet.CODIGO = rec.CODIGO
                efet.DESCR = rec.DESCR
                retcw.Lst.Add(efet)
            Next

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::NxtSectoresGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::NxtSectoresGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Lists units, copying COD, CODISO and DESCR.
    ''' </summary>
    Public Function NxtUnidadesGet() As CWLstNxtUnidade
        Dim lstSql As List(Of brameRel.velvovo_ARM_Unidades_Get_Result)
        Dim retcw As CWLstNxtUnidade = New CWLstNxtUnidade

        mLog.LogInfo("BlSistema::NxtUnidadesGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.success
        retcw.resMessage = ""
        retcw.resErrNum = 0

        Try
            'read results
            lstSql = mconnSys.NextUnidadesGet()
            For Each rec As brameRel.velvovo_ARM_Unidades_Get_Result In lstSql
                ' Declared inside the loop, so each pass creates its own CWNxtUnidade and every
                ' added item is a distinct instance.
                Dim efet As CWNxtUnidade = New CWNxtUnidade

                With efet
                    .COD = rec.COD
                    .CODISO = rec.CODISO
                    .DESCR = rec.DESCR
                End With
                retcw.Lst.Add(efet)
            Next

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::NxtUnidadesGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::NxtUnidadesGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function

    ''' <summary>
    ''' Lists warehouses, keeping only records whose INACTIVO is 0; a record with INACTIVO 1 is
    ''' skipped.
    ''' </summary>
    Public Function NxtArmazensGet() As CWLstNxtArmazem
        Dim lstSql As List(Of brameRel.velvovo_ARM_Armazens_Get_Result)
        Dim retcw As CWLstNxtArmazem = New CWLstNxtArmazem

        mLog.LogInfo("BlSistema::NxtArmazensGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.success
        retcw.resMessage = ""
        retcw.resErrNum = 0

        Try
            'read results
            lstSql = mconnSys.NextArmazensGet()
            For Each rec As brameRel.velvovo_ARM_Armazens_Get_Result In lstSql
                ' A CWNxtArmazem is created for every record, but only the ones that pass the
                ' INACTIVO test are filled and added; the rest are dropped.
                Dim efet As CWNxtArmazem = New CWNxtArmazem
                With efet
                    If rec.INACTIVO = 0 Then
                        .CODIGO = rec.CODIGO
                        .NOME = rec.NOME
                        retcw.Lst.Add(efet)
                    End If
                End With
            Next

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::NxtArmazensGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::NxtArmazensGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function

    ''' <summary>
    ''' Looks up one article by Codigo. The result starts as an error with "Artigo inválido ou
    ''' inexistente." and becomes success once any record is returned.
    ''' </summary>
    Public Function NxtArtigoGet(Codigo As String) As CWNxtArtigo
        Dim lstSql As List(Of brameRel.velvovo_ARM_Artigo_Get_Result)
        Dim retcw As CWNxtArtigo = New CWNxtArtigo

        mLog.LogInfo("BlSistema::NxtArtigoGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.error
        retcw.resMessage = "Artigo inválido ou inexistente."
        retcw.resErrNum = 0

        Try
            'read results
            lstSql = mconnSys.NextArtigoGet(Codigo)
            ' There is no Exit For, so when several records come back each one overwrites CODIGO
            ' and DESCR and the last record's values are returned. DESCR is filled from the
            ' record's NOME column.
            For Each rec As brameRel.velvovo_ARM_Artigo_Get_Result In lstSql
                retcw.CODIGO = rec.CODIGO
                retcw.DESCR = rec.NOME
                retcw.resType = CWExpResult.EnumResultType.success
                retcw.resMessage = ""
            Next

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::NxtArtigoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::NxtArtigoGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Pass-through for the header observations of the given order number; with no Try, exceptions
    ''' propagate to the caller.
    ''' </summary>
    Public Function NxtDocHeaderObservacoesGet(Encomenda As Integer) As String
        Return mconnSys.NextDocHeaderObservacoesGet(Encomenda)
    End Function

    ''' <summary>
    ''' Checks credentials through ValidateLogin and treats a return of 0 as a failed login, giving
    ''' an error "Login inválido." with resErrNum 0. Any other value is used as a user id for
    ''' UserGetById, whose whole result object replaces retcw.
    ''' </summary>
    Public Function UserValidateLogin(usercod As String, password As String) As CWUtilizador
        Dim retsql As Long = 0
        Dim retcw As CWUtilizador = New CWUtilizador

        mLog.LogInfo("BlSistema::UserValidateLogin Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Try
            ' usercod and password go to the connector unchanged; this method does no comparison
            ' of its own.
            retsql = mconnUtl.ValidateLogin(usercod, password)
            If retsql = 0 Then
                retcw.resType = CWExpResult.EnumResultType.error
                retcw.resMessage = "Login inválido."
                retcw.resErrNum = 0
            Else
                ' retsql is a Long passed to an Integer parameter, so it is narrowed implicitly. A
                ' value outside the Integer range raises an OverflowException, which the Catch
                ' below turns into an error result. UserGetById writes its own start and end log
                ' lines, nested inside this method's.
                retcw = UserGetById(retsql)
            End If
        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::UserValidateLogin Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::UserValidateLogin Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Lists users for the quais selector, which goes to the connector unchanged, copying Activo,
    ''' CodUtil, Id, Nivel, Nome and Password into each CWUtilizador.
    ''' </summary>
    Public Function UserGetAll(quais As EnumQuaisUsers) As CWLstUtilizadores
        Dim lstSql As List(Of brameRel.velvovo_ARM_Utilizadores_GetAll_Result)
        Dim col As VB.Collection = New VB.Collection
        Dim retcw As CWLstUtilizadores = New CWLstUtilizadores
        Dim efet As CWUtilizador = Nothing

        mLog.LogInfo("XX BlSistema::UserGetAll Inicio quais:" & quais.ToString, EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        retcw.resType = CWExpResult.EnumResultType.success
        retcw.resMessage = ""
        retcw.resErrNum = 0
        retcw.Lst = col

        Try
            'read results

            mLog.LogInfo("XX BlSistema::UserGetAll 1", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
            lstSql = mconnUtl.GetAll(quais)
            mLog.LogInfo("XX BlSistema::UserGetAll 2", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
            For Each rec As brameRel.velvovo_ARM_Utilizadores_GetAll_Result In lstSql
                efet = New CWUtilizador
                efet.Activo = rec.Activo
                efet.CodUtil = rec.CodUtil
                efet.Id = rec.Id
                efet.Nivel = rec.Nivel
                efet.Nome = rec.Nome
                efet.Password = rec.Password
                retcw.Lst.Add(efet)
            Next
            mLog.LogInfo("XX BlSistema::UserGetAll 3", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::UserGetAll Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try
        mLog.LogInfo("XX BlSistema::UserGetAll Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw

    End Function
    ''' <summary>
    ''' Loads one user by Id. A Nothing record from GetById gives an error "Id de utilizador
    ''' inválido." with resErrNum 0; otherwise the result is success with all six user fields
    ''' copied.
    ''' </summary>
    Public Function UserGetById(Id As Integer) As CWUtilizador
        Dim retcw As CWUtilizador = New CWUtilizador

        mLog.LogInfo("BlSistema::UserGetById Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Try
            Dim urec As brameRel.velvovo_ARM_Utilizadores_Get_Result = mconnUtl.GetById(Id)
            If IsNothing(urec) Then
                retcw.resType = CWExpResult.EnumResultType.error
                retcw.resMessage = "Id de utilizador inválido."
                retcw.resErrNum = 0
            Else
                retcw.resType = CWExpResult.EnumResultType.success
                retcw.resMessage = ""
                retcw.resErrNum = 0
                retcw.Activo = urec.Activo
                retcw.CodUtil = urec.CodUtil
                retcw.Id = urec.Id
                retcw.Nivel = urec.Nivel
                retcw.Nome = urec.Nome
                retcw.Password = urec.Password
            End If
        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::UserGetById Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::UserGetById Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw

    End Function

    ''' <summary>
    ''' Adds a user and copies the connector's type and message. resErrNum keeps the value the new
    ''' CWExpResult holds unless an exception sets it to the HResult.
    ''' </summary>
    Public Function UserAdd(codutil As String, nome As String, password As String, nivel As Integer) As CWExpResult
        Dim retcw As CWExpResult = New CWExpResult

        mLog.LogInfo("BlSistema::UserAdd Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Try
            Dim sqlres As meldeLin.ArmResult = mconnUtl.Add(codutil, nome, password, nivel)
            retcw.resType = sqlres.resType
            retcw.resMessage = sqlres.resMessage

        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::UserAdd Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlSistema::UserAdd Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Updates every user field by id, including activo, in one connector call; the result is
    ''' mapped as in UserAdd.
    ''' </summary>
    Public Function UserUpdate(id As Integer, codutil As String, nome As String, password As String, nivel As Integer, activo As Integer) As CWExpResult
        Dim retcw As CWExpResult = New CWExpResult

        mLog.LogInfo("BlSistema::UserUpdate Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Try
            Dim sqlres As meldeLin.ArmResult

            sqlres = mconnUtl.Update(id, codutil, nome, password, nivel, activo)
            retcw.resType = sqlres.resType
            retcw.resMessage = sqlres.resMessage
        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::UserUpdate Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try
        mLog.LogInfo("BlSistema::UserUpdate Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)

        Return retcw
    End Function
    ''' <summary>
    ''' Deletes a user by Id through the connector; the result is mapped as in UserAdd.
    ''' </summary>
    Public Function UserDelete(Id As Integer) As CWExpResult
        Dim retcw As CWExpResult = New CWExpResult

        mLog.LogInfo("BlSistema::UserDelete Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Try
            Dim sqlres As meldeLin.ArmResult
            sqlres = mconnUtl.Delete(Id)
            retcw.resType = sqlres.resType
            retcw.resMessage = sqlres.resMessage
        Catch ex As Exception
            'log
            retcw.resType = CWExpResult.EnumResultType.error
            retcw.resErrNum = ex.HResult
            retcw.resMessage = "BlSistema::UserDelete Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                retcw.resMessage = retcw.resMessage & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(retcw.resMessage, EventLogEntryType.Error, 0, True)
        End Try
        mLog.LogInfo("BlSistema::UserDelete Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.LogLigacao)
        Return retcw
    End Function
    '
    'BD settings
    '
    Public Function BdConnectionGet() As String
        ' The database setting methods return the connector's values directly, with no log and no
        ' Try, so any exception reaches the caller.
        Return mconnSys.BdConnectionGet()
    End Function
    Public Function BdServer() As String
        ' Returns the server setting exactly as the connector reports it.
        Return mconnSys.BdServer()
    End Function
    Public Function BDDataBase() As String
        ' Returns the database name setting exactly as the connector reports it.
        Return mconnSys.BDDataBase()
    End Function
    Public Function BdUserId() As String
        ' Returns the user id setting exactly as the connector reports it.
        Return mconnSys.BdUserId()
    End Function
    Public Function BdUserPassword() As String
        ' Returns the connector's password string unchanged to the caller.
        Return mconnSys.BdUserPassword()
    End Function

End Class
