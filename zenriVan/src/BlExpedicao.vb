' Business layer for order dispatch. Each public method calls one matching method on an Expedicao
' data-access object, converts the rows it returns into CW contract objects, and hands back a
' result type, message and error number. Most methods follow one shape: log a start entry, preset
' the result to success, call the data layer inside a Try, map rows with the private Translate
' helpers, turn any exception into a logged error result, then log an end entry. Date parameters
' arrive as strings and pass through TranslateDataEmStringToDate before they reach the data layer.
' The constructor builds the settings, logger and data-access object the methods share, and
' Dispose releases the data-access object; after that, calls that reach the data layer fail.
Imports System.Globalization
Imports meldeLin
Imports brameRel

''' <summary>
''' Implements IDisposable because the instance owns the Expedicao object in mconnExp. Dispose is
''' the only place in this class that releases it, so callers should dispose the instance, for
''' example with Using, once they are done.
''' </summary>
Friend Class BlExpedicao
    Implements IDisposable

    ''' <summary>
    ''' Guards Dispose(Boolean) so that a second call does nothing. Without it, a second call would
    ''' call Dispose on a field already set to Nothing and throw NullReferenceException.
    ''' </summary>
    Private disposed As Boolean = False

    ''' <summary>
    ''' Data-access object that every data-bound method delegates to. It is created in the
    ''' constructor, then disposed and set to Nothing in Dispose. Any later call that reaches it
    ''' throws NullReferenceException: methods with a Try turn this into an error result, and the
    ''' pass-through methods let it reach the caller.
    ''' </summary>
    Private mconnExp As Expedicao = Nothing
    ''' <summary>
    ''' Read once at construction. Its TipoLog is compared with Trace on every start and end log
    ''' entry, and its NxtPercursoLog is copied into the logger.
    ''' </summary>
    Private mSettings As Settings = Nothing
    ''' <summary>
    ''' Logger shared by all logging methods. Start and end entries pass the Trace comparison as the
    ''' last LogInfo argument; the exception paths pass True.
    ''' </summary>
    Private mLog As WinLogger = Nothing


    ''' <summary>
    ''' Builds the shared objects in a fixed order. Settings come first because the logger's
    ''' PercursoLog is taken from them, then the logger, then the data-access object. An exception
    ''' from any of these constructors reaches the caller, and no instance is produced.
    ''' </summary>
    Sub New()

        mSettings = New Settings()
        mLog = New WinLogger("velvovoNextTrace")

        ' Assigned straight after the logger is created and before any method can log through it.
        mLog.PercursoLog = mSettings.NxtPercursoLog

        mconnExp = New Expedicao

    End Sub

    ''' <summary>
    ''' Dispose pattern. mconnExp is disposed whatever the disposing flag is, because the call sits
    ''' outside the If (disposing) block. The only caller in this class passes True.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(ByVal disposing As Boolean)
        ' Não existem objectos Unmanaged
        If (Not Me.disposed) Then
            If (disposing) Then
            End If
            ' AQUI LIBERTAR OBJECTOS UNMANAGED 
            mconnExp.Dispose()
            ' Cleared after disposal so the released object is not reused. The disposed flag set
            ' below stops a repeat call from reaching mconnExp.Dispose again.
            mconnExp = Nothing

        End If
        Me.disposed = True
    End Sub

    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        ' Tells the garbage collector not to finalize this instance, since its resources were
        ' released here.
        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns the orders the data layer reports as not satisfied since Desde, one
    ''' CWEncomendaHeader per row. Desde must start with a dd-MM-yyyy date. A bad string makes
    ''' TranslateDataEmStringToDate throw inside the Try, so the caller gets an error result with an
    ''' empty list rather than an exception.
    ''' </summary>
    Public Function EncomendasNaoSatisfeitasGet(ByVal UtilizadorId As Integer, ByVal Desde As String) As CWLstEncomendas
        Dim res As New CWLstEncomendas()
        Dim lst As New Collection()

        ' The last argument is True only when the configured log type is Trace; the catch block
        ' below passes True instead.
        mLog.LogInfo("BlExpedição::EncomendasNaoSatisfeitasGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        ' The result is preset to success with an empty collection before the Try, so even on
        ' failure the caller receives a non-null Lst. Rows added before an exception stay in it,
        ' so an error result can carry a partial list.
        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try
            Dim encomenda As CWEncomendaHeader = Nothing
            ' Time of day is dropped: the helper keeps only the first ten characters and parses
            ' them as midnight.
            Dim ldtDesde As Date = TranslateDataEmStringToDate(Desde)

            ' The user id and the parsed date are the only filters sent. Rows keep the order in
            ' which the data layer returns them, because the loop appends them in sequence.
            Dim dalencs As List(Of velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get_Result) = mconnExp.EncomendasNaoSatisfeitasGet(UtilizadorId, ldtDesde)

            ' Each row goes through the late-bound header translator. It replaces null optional
            ' fields with fixed defaults: -1 for state, priority and days late, an empty string
            ' for texts, and 0 for value and the observations flag.
            For Each dalenc In dalencs

                encomenda = New CWEncomendaHeader
                TranslateDalEncomendaToContratoEncomenda(dalenc, encomenda)
                res.Lst.Add(encomenda)
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            ' HResult carries the numeric code of the exception. The message gets the method name
            ' as a prefix and, when there is one, the inner exception's message on a new line
            ' after "Inner : ".
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendasNaoSatisfeitasGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        ' The end entry includes the list count, so a trace shows how many orders came back even
        ' when an error cut the loop short.
        mLog.LogInfo("BlExpedição::EncomendasNaoSatisfeitasGet Fim " & res.Lst.Count.ToString(), EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return res

    End Function

    ''' <summary>
    ''' Same flow as EncomendasNaoSatisfeitasGet, but for the data layer's packing-list query. Desde
    ''' follows the same dd-MM-yyyy rule, and the mapping and defaults are identical.
    ''' </summary>
    Public Function EncomendasParaPackingListGet(ByVal UtilizadorId As Integer, ByVal Desde As String) As CWLstEncomendas
        Dim res As New CWLstEncomendas()
        Dim lst As New Collection()

        mLog.LogInfo("BlExpedição::EncomendasParaPackingListGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try
            Dim encomenda As CWEncomendaHeader = Nothing
            Dim ldtDesde As Date = TranslateDataEmStringToDate(Desde)

            Dim dalencs As List(Of velvovo_ARM_PrepEncomendasParaPckList_Get_Result) = mconnExp.EncomendasParaPackingListGet(UtilizadorId, ldtDesde)

            For Each dalenc In dalencs

                encomenda = New CWEncomendaHeader
                TranslateDalEncomendaToContratoEncomenda(dalenc, encomenda)
                res.Lst.Add(encomenda)
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendasParaPackingListGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::EncomendasParaPackingListGet Fim " & res.Lst.Count.ToString(), EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return res

    End Function


    ''' <summary>
    ''' Lists orders from the data layer's good-for-dispatch query. The data layer receives a fixed
    ''' cutoff rather than a caller-supplied string, so no date parsing can fail here; only the data
    ''' call and mapping can raise an error result.
    ''' </summary>
    Public Function EncomendasBoasParaExpedicaoGet(ByVal UtilizadorId As Integer) As CWLstEncomendas
        Dim res As New CWLstEncomendas
        Dim lst As New Collection

        ' Fixed cutoff literal; EncomendasEmExpedicaoGet and EncomendasProntasGet use the same
        ' value.
        Dim Desde As Date = #1/1/1960 12:00:01 AM#
        mLog.LogInfo("BlExpedição::EncomendasBoasParaExpedicaoGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)


        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try

            Dim encomenda As CWEncomendaHeader = Nothing

            ' Only the cutoff is sent to the data layer; each row returned is mapped and appended.
            Dim dalencs As List(Of velvovo_ARM_PrepEncomendasBoasParaExpedicao_Get_Result) = mconnExp.EncomendasBoasParaExpedicaoGet(Desde)

            For Each dalenc In dalencs

                encomenda = New CWEncomendaHeader
                TranslateDalEncomendaToContratoEncomenda(dalenc, encomenda)
                res.Lst.Add(encomenda)
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendasBoasParaExpedicaoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::EncomendasBoasParaExpedicaoGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res
    End Function

    ''' <summary>
    ''' Lists the orders returned by the data layer's in-picking query. That call takes no
    ''' arguments, and each row it returns is mapped into a CWEncomendaHeader.
    ''' </summary>
    Public Function EncomendasEmRecolhaGet(ByVal UtilizadorId As Integer, ByVal Terminal As String) As CWLstEncomendas
        Dim res As New CWLstEncomendas()
        Dim lst As New Collection()

        mLog.LogInfo("BlExpedição::EncomendasEmRecolhaGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try

            Dim encomenda As CWEncomendaHeader = Nothing

            Dim dalencs As List(Of velvovo_ARM_PrepEncomendasEmRecolha_Get_Result) = mconnExp.EncomendasEmRecolhaGet()

            For Each dalenc In dalencs

                dalenc.ENCTERMINAL = IIf(IsNothing(dalenc.ENCTERMINAL), "", dalenc.ENCTERMINAL)

                encomenda = New CWEncomendaHeader
                TranslateDalEncomendaToContratoEncomenda(dalenc, encomenda)
                res.Lst.Add(encomenda)
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendasEmRecolhaGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::EncomendasEmRecolhaGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res

    End Function

    ''' <summary>
    ''' Lists orders in dispatch, optionally restricted to one terminal. An empty Terminal keeps
    ''' every row; any other value keeps only rows whose terminal equals it when case is ignored.
    ''' </summary>
    Public Function EncomendasEmExpedicaoGet(ByVal UtilizadorId As Integer, ByVal Terminal As String) As CWLstEncomendas
        Dim res As New CWLstEncomendas()
        Dim lst As New Collection()
        Dim Desde As Date = #1/1/1960 12:00:01 AM#

        mLog.LogInfo("BlExpedição::EncomendasEmExpedicaoGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try
            Dim encomenda As CWEncomendaHeader = Nothing

            Dim dalencs As List(Of velvovo_ARM_PrepEncomendasEmExpedicao_Get_Result) = mconnExp.EncomendasEmExpedicaoGet(Desde)

            For Each dalenc In dalencs

                ' Null terminals become empty strings first, so the ToLower call in the filter
                ' below never runs on Nothing.
                dalenc.ENCTERMINAL = IIf(IsNothing(dalenc.ENCTERMINAL), "", dalenc.ENCTERMINAL)

                ' Example: Terminal "T2" keeps rows whose terminal is "T2" or "t2" and drops rows
                ' whose terminal was null (now ""). Terminal "" keeps all rows. ToLower follows
                ' the current culture.
                If Terminal = "" Or Terminal.ToLower = dalenc.ENCTERMINAL.ToLower Then
                    encomenda = New CWEncomendaHeader
                    TranslateDalEncomendaToContratoEncomenda(dalenc, encomenda)
                    res.Lst.Add(encomenda)
                End If
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendasEmExpedicaoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::EncomendasEmExpedicaoGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res


    End Function


    ''' <summary>
    ''' Returns per-article totals for orders in dispatch. Each row becomes a CWArtEmExpedicao
    ''' through its constructor, taking code, LNTIPO, name and then the QNTNEC, QNTREC, QNTSEP and
    ''' QNTCNF quantities in that order. No null defaults are applied here, unlike in the
    ''' translators.
    ''' </summary>
    Public Function EncomendasArtigosEmExpedicaoGet(ByVal UtilizadorId As Integer, ByVal Terminal As String) As CWLstArtEmExpedicao
        Dim res As New CWLstArtEmExpedicao()
        Dim lst As New Collection()

        mLog.LogInfo("BlExpedição::EncomendasArtigosEmExpedicaoGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        ' This result type exposes its collection as List, not Lst as the other list results do.
        res.List = lst

        Try
            Dim artemexpedicao As CWArtEmExpedicao = Nothing

            Dim dalartemexpedicao As List(Of velvovo_ARM_PrepEncomendasArtEmExpedicao_Get_Result) = mconnExp.EncomendasArtigosEmExpedicaoGet()

            For Each dalart In dalartemexpedicao
                artemexpedicao = New CWArtEmExpedicao(dalart.ARTCOD, dalart.LNTIPO, dalart.ARTNOM, dalart.QNTNEC, dalart.QNTREC, dalart.QNTSEP, dalart.QNTCNF)
                res.List.Add(artemexpedicao)
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendasArtigosEmExpedicaoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::EncomendasArtigosEmExpedicaoGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res
    End Function


    ''' <summary>
    ''' Loads one order header by id. Only the first row from the data layer is used (Exit For).
    ''' When no row comes back, Id keeps its initial value and the not-found branch below turns the
    ''' result into an error. resErrNum stays 0 there, which tells it apart from an exception.
    ''' </summary>
    Public Function EncomendaPropriedadesGet(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer) As CWEncomendaHeader
        Dim res As New CWEncomendaHeader

        mLog.LogInfo("BlExpedição::EncomendaPropriedadesGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try

            ' The data layer is queried by order id alone.
            Dim dalencs As List(Of velvovo_ARM_PrepEncomendaPropriedades_Get_Result) = mconnExp.EncomendaPropriedadesGet(EncomendaId)

            For Each dalenc In dalencs
                ' The translator resets resType and resMessage to success, so the not-found check
                ' has to come after this call, not before it.
                TranslateDalEncomendaToContratoEncomenda(dalenc, res)
                Exit For
            Next

            ' The not-found test relies on Id still being 0 when no row was mapped; a row whose ID
            ' is 0 is reported the same way.
            If res.Id = 0 Then
                res.resType = CWExpResult.EnumResultType.error
                res.resMessage = "Encomenda não existe."
            End If


        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendaPropriedadesGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::EncomendaPropriedadesGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res
    End Function

    ''' <summary>
    ''' Returns the satisfaction percentage computed by the data layer. On an exception the error is
    ''' logged and perc keeps its default of 0. The CWExpResult here only gathers the text to log
    ''' and is not returned.
    ''' </summary>
    Public Function EncomendaPercSatisfacaoGet(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer) As Double
        Dim res As New CWExpResult()

        Dim perc As Double
        Try

            perc = mconnExp.EncomendaPercSatisfacaoGet(EncomendaId)


        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendaPercSatisfacaoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        Return perc
    End Function

    ''' <summary>
    ''' Sends an order's priority, state, planned date and notes to the data layer, together with
    ''' UtilizadorId. Only the dd-MM-yyyy date part of DataPrevista is passed on. There are two
    ''' failure routes: an ArmResult error keeps resErrNum at 0 and prefixes the data layer's
    ''' message, while an exception sets resErrNum to its HResult.
    ''' </summary>
    Public Function EncomendaPropriedadesSet(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer, ByVal Prioridade As Integer, ByVal Estado As Integer, ByVal DataPrevista As String, ByVal Observacoes As String) As CWExpResult
        Dim res As New CWExpResult

        mLog.LogInfo("BlExpedição::EncomendaPropriedadesSet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try
            Dim ldtDataPrevista As Date = TranslateDataEmStringToDate(DataPrevista)

            ' The data layer takes the user id after the date and before the notes, not first as
            ' in this method's signature. Keep that order when changing either side.
            Dim raRes As ArmResult = mconnExp.EncomendaPropriedadesSet(EncomendaId, Prioridade, Estado, ldtDataPrevista, UtilizadorId, Observacoes)

            If raRes.resType = ArmResult.EnumResultType.error Then
                res.resType = CWExpResult.EnumResultType.error
                res.resErrNum = 0
                res.resMessage = "BlExpedição::EncomendaPropriedadesSet Erro: " & raRes.resMessage
                ' This entry is logged with the Error type, but its last argument is the Trace
                ' comparison, whereas the catch block below passes True.
                mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
            End If

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendaPropriedadesSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::EncomendaPropriedadesSet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res

    End Function

    ''' <summary>
    ''' Moves an order into dispatch for a terminal by calling the data layer's
    ''' EncomendaParaExpedicaoSet. The names differ between the two layers, so search for both when
    ''' tracing this operation. Results follow the same two failure routes as
    ''' EncomendaPropriedadesSet.
    ''' </summary>
    Public Function EncomendaEmExpedicaoSet(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer, ByVal Terminal As String) As CWExpResult
        Dim res As New CWExpResult

        mLog.LogInfo("BlExpedição::EncomendaEmExpedicaoSet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try

            ' The data layer takes order id, user id and terminal, in that order.
            Dim raRes As ArmResult = mconnExp.EncomendaParaExpedicaoSet(EncomendaId, UtilizadorId, Terminal)

            If raRes.resType = ArmResult.EnumResultType.error Then
                res.resType = CWExpResult.EnumResultType.error
                res.resErrNum = 0
                res.resMessage = "BlExpedição::EncomendaEmExpedicaoSet Erro: " & raRes.resMessage
                mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
            End If

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendaEmExpedicaoSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::EncomendaEmExpedicaoSett Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res
    End Function

    ''' <summary>
    ''' Calls the data layer's EncomendaParaRecolhaSet with order id, user id, terminal and picking
    ''' mode. The outcome is reported as in EncomendaPropriedadesSet: ArmResult errors keep
    ''' resErrNum 0, and exceptions carry their HResult.
    ''' </summary>
    Public Function EncomendaEmRecolhaSet(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer, ByVal Terminal As String, ByVal Observacoes As String, ByVal ModRecolha As CWEnumModoRecolha) As CWExpResult
        Dim res As New CWExpResult

        mLog.LogInfo("BlExpedição::EncomendaEmRecolhaSet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try

            Dim raRes As ArmResult = mconnExp.EncomendaParaRecolhaSet(EncomendaId, UtilizadorId, Terminal, ModRecolha)

            If raRes.resType = ArmResult.EnumResultType.error Then
                res.resType = CWExpResult.EnumResultType.error
                res.resErrNum = 0
                res.resMessage = "BlExpedição::EncomendaEmRecolhaSet Erro: " & raRes.resMessage
                mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
            End If

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendaEmRecolhaSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::EncomendaEmRecolhaSet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res
    End Function


    ''' <summary>
    ''' Reads the approval flag from the first row of the properties query. An ENCAPROVADA of 1
    ''' gives True, another non-null value gives False, and no rows leaves the initial False. On an
    ''' exception the error is logged and the value Aprovada held at that point is returned.
    ''' </summary>
    Public Function EncomendaAprovadaGet(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer) As Boolean
        Dim res As New CWEncomendaHeader
        Dim Aprovada As Boolean = False

        mLog.LogInfo("BlExpedição::EncomendaAprovadaGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try

            Dim dalencs As List(Of velvovo_ARM_PrepEncomendaPropriedades_Get_Result) = mconnExp.EncomendaPropriedadesGet(EncomendaId)

            For Each dalenc In dalencs

                Dim encAprovada As Integer? = dalenc.ENCAPROVADA
                ' The comparison is made on Integer? so that, for example, a value of 2 yields
                ' False rather than a conversion to Boolean.
                Dim boolAprovada As Boolean? = (encAprovada = 1)
                Aprovada = boolAprovada


                Exit For
            Next

            If res.Id = 0 Then
                res.resType = CWExpResult.EnumResultType.error
                res.resMessage = "Encomenda não existe."
            Else

            End If


        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendaAprovadaGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::EncomendaAprovadaGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return Aprovada

    End Function

    ''' <summary>
    ''' Returns the article lines to pick for an order. User, terminal, order, ordering and state
    ''' filter all go straight to the data layer. Each row goes through
    ''' TranslateDalArtInfoToContratoArtInfo, which sets null quantities and stock to 0 and a null
    ''' packing factor to 1.
    ''' </summary>
    Public Function RecolhaArtigosGet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal Ordem As CWEnumOrdemRecArtigo, ByVal Estado As CWEnumEstadoRecArtigo) As CWLstExpArtInfo
        Dim res As New CWLstExpArtInfo
        Dim lst As New Collection

        mLog.LogInfo("BlExpedição::RecolhaArtigosGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try
            Dim expartinfo As CWExpArtInfo = Nothing

            Dim dalartinfos As List(Of velvovo_ARM_RecolhaArtigos_Get_Result) = mconnExp.RecolhaArtigosGet(UtilizadorId, Terminal, EncomendaId, Ordem, Estado)

            For Each dalartinfo In dalartinfos

                expartinfo = New CWExpArtInfo
                TranslateDalArtInfoToContratoArtInfo(dalartinfo, expartinfo)
                res.Lst.Add(expartinfo)
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::RecolhaArtigosGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::RecolhaArtigosGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res

    End Function


    ''' <summary>
    ''' Variant of RecolhaArtigosGet whose data-layer query takes no terminal. The mapping, defaults
    ''' and error handling are the same.
    ''' </summary>
    Public Function RecolhaArtigosExGet(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer, ByVal Ordem As CWEnumOrdemRecArtigo, ByVal Estado As CWEnumEstadoRecArtigo) As CWLstExpArtInfo
        Dim res As New CWLstExpArtInfo
        Dim lst As New Collection

        mLog.LogInfo("BlExpedição::RecolhaArtigosExGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try
            Dim expartinfo As CWExpArtInfo = Nothing

            Dim dalartinfos As List(Of velvovo_ARM_RecolhaArtigosEX_Get_Result) = mconnExp.RecolhaArtigosExGet(UtilizadorId, EncomendaId, Ordem, Estado)

            For Each dalartinfo In dalartinfos

                expartinfo = New CWExpArtInfo
                TranslateDalArtInfoToContratoArtInfo(dalartinfo, expartinfo)
                res.Lst.Add(expartinfo)
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::RecolhaArtigosExGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::RecolhaArtigosExGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res

    End Function

    ''' <summary>
    ''' Pass-through with no Try and no logging, so exceptions from the data layer reach the caller
    ''' unchanged.
    ''' </summary>
    Public Function RecolhaEncomendaTotalmenteRecolhida(ByVal Encomenda As Integer) As Boolean
        Return mconnExp.RecolhaEncomendaTotalmenteRecolhida(Encomenda)
    End Function

    ''' <summary>
    ''' Records a picked quantity for one article of an order and returns the affected line. The
    ''' data layer returns the rows it changed, and their count decides the outcome: 0 gives a
    ''' warning, exactly 1 is mapped into the result, and more than 1 gives a different warning.
    ''' </summary>
    Public Function RecolhaQuantidadeSet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal CodArtigo As String, ByVal Quantidade As Double) As CWExpArtInfo
        Dim res As New CWExpArtInfo

        mLog.LogInfo("BlExpedição::RecolhaQuantidadeSet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try

            Dim dallistart As List(Of velvovo_ARM_RecolhaQuantidade_Set_Result) = mconnExp.RecolhaQuantidadeSet(UtilizadorId, Terminal, EncomendaId, CodArtigo, Quantidade)

            ' Example: a Count of 2 gives the "more than one article" warning, and neither row is
            ' copied into res, so its article fields keep the values of a new CWExpArtInfo.
            Select Case dallistart.Count
                Case 0
                    res.resType = CWExpResult.EnumResultType.warning
                    res.resMessage = "Não foram actualizados artigos."
                Case 1
                    TranslateDalArtInfoToContratoArtInfo(dallistart.First, res)
                Case Else
                    res.resType = CWExpResult.EnumResultType.warning
                    res.resMessage = "Foi actualizado mais do que um artigo."
            End Select

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::RecolhaQuantidadeSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::RecolhaQuantidadeSet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res
    End Function

    ''' <summary>
    ''' Separation-stage counterpart of RecolhaArtigosGet with one addition: a Nothing list from the
    ''' data layer is treated as empty instead of failing in the loop.
    ''' </summary>
    Public Function SeparacaoArtigosGet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal Ordem As CWEnumOrdemRecArtigo, ByVal Estado As CWEnumEstadoRecArtigo) As CWLstExpArtInfo
        Dim res As New CWLstExpArtInfo
        Dim lst As New Collection

        mLog.LogInfo("BlExpedição::SeparacaoArtigosGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try
            Dim expartinfo As CWExpArtInfo = Nothing

            Dim dalartinfos As List(Of velvovo_ARM_SeparacaoArtigos_Get_Result) = mconnExp.SeparacaoArtigosGet(UtilizadorId, Terminal, EncomendaId, Ordem, Estado)

            ' With a Nothing list the result stays a success with an empty Lst.
            If Not IsNothing(dalartinfos) Then


                For Each dalartinfo In dalartinfos

                    expartinfo = New CWExpArtInfo
                    TranslateDalArtInfoToContratoArtInfo(dalartinfo, expartinfo)
                    res.Lst.Add(expartinfo)
                Next
            End If

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::SeparacaoArtigosGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::SeparacaoArtigosGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res

    End Function


    ''' <summary>
    ''' Separation counterpart of RecolhaQuantidadeSet, applying the same rule to the returned rows:
    ''' none gives a warning, exactly one is mapped, several give a warning.
    ''' </summary>
    Public Function SeparacaoQuantidadeSet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal CodArtigo As String, ByVal Quantidade As Double) As CWExpArtInfo
        Dim res As New CWExpArtInfo

        mLog.LogInfo("BlExpedição::SeparacaoQuantidadeSet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try

            Dim dallistart As List(Of velvovo_ARM_SeparacaoQuantidade_Set_Result) = mconnExp.SeparacaoQuantidadeSet(UtilizadorId, Terminal, EncomendaId, CodArtigo, Quantidade)

            Select Case dallistart.Count
                Case 0
                    res.resType = CWExpResult.EnumResultType.warning
                    res.resMessage = "Não foram actualizados artigos."
                Case 1
                    TranslateDalArtInfoToContratoArtInfo(dallistart.First, res)
                Case Else
                    res.resType = CWExpResult.EnumResultType.warning
                    res.resMessage = "Foi actualizado mais do que um artigo."
            End Select

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::SeparacaoQuantidadeSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::SeparacaoQuantidadeSet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return res

    End Function

    ''' <summary>
    ''' Both percentage getters pass straight through with no Try or logging, so data-layer
    ''' exceptions reach the caller.
    ''' </summary>
    Public Function SeparacaoPercentagemQuantGet(ByVal EncomendaId As Integer) As Double
        Return mconnExp.SeparacaoPercentagemQuantGet(EncomendaId)
    End Function

    Public Function SeparacaoPercentagemLinhasGet(ByVal EncomendaId As Integer) As Double
        Return mconnExp.SeparacaoPercentagemLinhasGet(EncomendaId)
    End Function

    ''' <summary>
    ''' Passes a total-separation request to the data layer. There is no Try, so exceptions
    ''' propagate. The ArmResult enum value is assigned to the CWExpResult enum by its underlying
    ''' number, so the outcome only reads the same if both enums keep matching values. The message
    ''' is copied without a method prefix, and resErrNum is always 0.
    ''' </summary>
    Public Function SeparacaoTotalSet(user As Long, Terminal As String, Encomenda As Long) As CWExpResult
        Dim res As New CWExpResult

        Dim rar As ArmResult
        rar = mconnExp.SeparacaoTotalSet(user, Terminal, Encomenda)

        res.resType = rar.resType
        res.resMessage = rar.resMessage
        res.resErrNum = 0

        Return res
    End Function

    ''' <summary>
    ''' Saves an extra separation line built by the caller, passing its order, id, article,
    ''' description and QntSep. A data-layer error message is copied as it is, without the
    ''' method-name prefix used elsewhere, and resErrNum stays 0. Only exceptions are logged.
    ''' </summary>
    Public Function SeparacaoLinhaExtraSave(linext As CWExpArtInfo) As CWExpResult
        Dim res As New CWExpResult(CWExpResult.EnumResultType.success, "", 0)

        mLog.LogInfo("BlExpedição::SeparacaoLinhaExtraSave Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Try
            Dim rar As ArmResult
            rar = mconnExp.SeparacaoLinhaExtraSave(linext.Encomenda, linext.Id, linext.Artigo, linext.Descricao, linext.QntSep)
            If rar.resType = ArmResult.EnumResultType.error Then
                res.resType = CWExpResult.EnumResultType.error
                res.resMessage = rar.resMessage
            End If
        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::SeparacaoLinhaExtraSave Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::SeparacaoLinhaExtraSave Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return res
    End Function

    ''' <summary>
    ''' Loads one extra line by id. Fields not read from the row get fixed values: empty barcode and
    ''' location, 0 for stock and transfer line, and 1 for the packing factor, so callers can handle
    ''' it like any other CWExpArtInfo. A missing line gives a warning, not an error.
    ''' </summary>
    Public Function SeparacaoLinhaExtraGet(linId As Integer) As CWExpArtInfo
        Dim res As New CWExpArtInfo()

        mLog.LogInfo("BlExpedição::SeparacaoLinhaExtraGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try
            Dim dalart As velvovo_ARM_EncEmExpLines = mconnExp.SeparacaoLinhaExtraGet(linId)
            ' Nothing from the data layer is the not-found case; it leaves every article field at
            ' the values of a new CWExpArtInfo.
            If IsNothing(dalart) Then
                res.resType = CWExpResult.EnumResultType.warning
                res.resMessage = "Linha de Extras não existe."
            Else
                With res
                    .Artigo = dalart.Artigo
                    .CodBarras = ""
                    .CodLocalizacao = ""
                    .Descricao = dalart.Descricao
                    .Encomenda = dalart.Encomenda
                    .Existencia = 0
                    .FactorEmbalagem = 1
                    .Id = dalart.Id
                    .LinTrf = 0
                    .QntNec = dalart.QntNec
                    .QntRec = dalart.QntRec
                    .QntSep = dalart.QntSep
                    .QntTrf = dalart.QntTrf
                End With
            End If
        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::SeparacaoLinhaExtraGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::SeparacaoLinhaExtraGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return res
    End Function

    ''' <summary>
    ''' Deletes an extra line by id, with the same result rules as SeparacaoLinhaExtraSave: an
    ''' unprefixed message for data-layer errors, and a logged, prefixed message with HResult for
    ''' exceptions.
    ''' </summary>
    Public Function SeparacaoLinhaExtraDelete(linId As Integer) As CWExpResult
        Dim res As New CWExpResult(CWExpResult.EnumResultType.success, "", 0)

        mLog.LogInfo("BlExpedição::SeparacaoLinhaExtraDelete Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Try
            Dim rar As ArmResult
            rar = mconnExp.SeparacaoLinhaExtraDelete(linId)
            If rar.resType = ArmResult.EnumResultType.error Then
                res.resType = CWExpResult.EnumResultType.error
                res.resMessage = rar.resMessage
            End If
        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::SeparacaoLinhaExtraDelete Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::SeparacaoLinhaExtraDelete Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res
    End Function

    ''' <summary>
    ''' Sends a cancel request for the order to the data layer and reports failures through the same
    ''' two routes as the other Set methods.
    ''' </summary>
    Public Function EncomendaCancelar(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer) As CWExpResult
        Dim res As New CWExpResult

        mLog.LogInfo("BlExpedição::EncomendaCancelar Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try

            ' Here the data layer takes the user id first and the order id second.
            Dim raRes As ArmResult = mconnExp.EncomendaCancelar(UtilizadorId, EncomendaId)

            If raRes.resType = ArmResult.EnumResultType.error Then
                res.resType = CWExpResult.EnumResultType.error
                res.resErrNum = 0
                res.resMessage = "BlExpedição::EncomendaCancelar Erro: " & raRes.resMessage
                mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
            End If

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendaCancelar Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::EncomendaCancelar Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res
    End Function

    ''' <summary>
    ''' Sends a ready request for the order with user and terminal. An ArmResult error gives
    ''' resErrNum 0 and a prefixed message; an exception carries its HResult.
    ''' </summary>
    Public Function EncomendaProntaSet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer) As CWExpResult
        Dim res As New CWExpResult

        mLog.LogInfo("BlExpedição::EncomendaProntaSet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try

            ' Argument order for the data layer is user, terminal, order.
            Dim raRes As ArmResult = mconnExp.EncomendaProntaSet(UtilizadorId, Terminal, EncomendaId)

            If raRes.resType = ArmResult.EnumResultType.error Then
                res.resType = CWExpResult.EnumResultType.error
                res.resErrNum = 0
                res.resMessage = "BlExpedição::EncomendaProntaSet Erro: " & raRes.resMessage
                mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
            End If

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendaProntaSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::EncomendaProntaSet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return res
    End Function

    ''' <summary>
    ''' Lists ready orders using the fixed cutoff, with the same optional case-insensitive terminal
    ''' filter as EncomendasEmExpedicaoGet.
    ''' </summary>
    Public Function EncomendasProntasGet(ByVal UtilizadorId As Integer, ByVal Terminal As String) As CWLstEncomendas
        Dim res As New CWLstEncomendas()
        Dim lst As New Collection()
        Dim Desde As Date = #1/1/1960 12:00:01 AM#

        mLog.LogInfo("BlExpedição::EncomendasProntasGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try
            Dim encomenda As CWEncomendaHeader = Nothing

            Dim dalencs As List(Of velvovo_ARM_PrepEncomendasProntas_Get_Result) = mconnExp.EncomendasProntasGet(Desde)

            For Each dalenc In dalencs

                dalenc.ENCTERMINAL = IIf(IsNothing(dalenc.ENCTERMINAL), "", dalenc.ENCTERMINAL)

                ' As in EncomendasEmExpedicaoGet, an empty Terminal keeps every row; otherwise
                ' only rows whose normalised terminal equals it, ignoring case, are kept.
                If Terminal = "" Or Terminal.ToLower = dalenc.ENCTERMINAL.ToLower Then
                    encomenda = New CWEncomendaHeader
                    TranslateDalEncomendaToContratoEncomenda(dalenc, encomenda)
                    res.Lst.Add(encomenda)
                End If
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendasProntasGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::EncomendasProntasGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res
    End Function

    ''' <summary>
    ''' Sends a finalise request with document type, series, sector and the Converte flag. Unlike
    ''' the other Set methods, a success also carries the data layer's message back to the caller.
    ''' An error puts the data layer's text on a new line after the method prefix.
    ''' </summary>
    Public Function EncomendaFinalizar(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer, ByVal TipoDoc As String, ByVal Serie As String, ByVal Sector As String, ByVal Converte As Boolean) As CWExpResult
        Dim res As New CWExpResult

        mLog.LogInfo("BlExpedição::EncomendaFinalizar Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try

            Dim raRes As ArmResult = mconnExp.EncomendaFinalizar(UtilizadorId, EncomendaId, TipoDoc, Serie, Sector, Converte)

            If raRes.resType = ArmResult.EnumResultType.error Then
                res.resType = CWExpResult.EnumResultType.error
                res.resMessage = "BlExpedição::EncomendaFinalizar Erro: " & vbCrLf & raRes.resMessage
                mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
            Else
                res.resType = CWExpResult.EnumResultType.success
                res.resMessage = raRes.resMessage

            End If
            ' Only reached when no exception occurred; sets the error number to 0 for both the
            ' success and the ArmResult error outcome.
            res.resErrNum = 0


        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendaFinalizar Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::EncomendaFinalizar Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res

    End Function


    ''' <summary>
    ''' Order history since Desde. Rows are mapped with the history translator, which adds the
    ''' DESTDOC, QntNaoSatisfeita, DataFaturacao and expedition timing fields on top of the common
    ''' header fields.
    ''' </summary>
    Public Function EncomendasHistoricoGet(ByVal UtilizadorId As Integer, ByVal Desde As String) As CWLstEncomendas
        Dim res As New CWLstEncomendas()
        Dim lst As New Collection()

        mLog.LogInfo("BlExpedição::EncomendasHistoricoGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try
            Dim encomenda As CWEncomendaHeaderHist = Nothing
            Dim ldtDesde As Date = TranslateDataEmStringToDate(Desde)

            ' Unlike the conference history below, this query also filters by the user id.
            Dim dalencs As List(Of velvovo_ARM_HistEncomendas_Get_Result) = mconnExp.EncomendasHistoricoGet(UtilizadorId, ldtDesde)

            For Each dalenc In dalencs

                encomenda = New CWEncomendaHeaderHist
                TranslateDalEncomendaToContratoEncomendaHist(dalenc, encomenda)
                res.Lst.Add(encomenda)
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendasHistoricoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::EncomendasHistoricoGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return res

    End Function


    ''' <summary>
    ''' Conference-header history since Desde. Each row is mapped inline. Nullable text fields
    ''' become "", ENCESTADO becomes -1 and ENCTEMOBSERV becomes 0 when null. CLIENTE, CLIENTENOME,
    ''' CONFERROR, CONFOBS, the CONFUSER fields, ENCNUMERO and ID are copied as they are.
    ''' </summary>
    Public Function EncomendasHistoricoConfGet(ByVal Desde As String) As CWLstHistHdrConferencias
        Dim res As New CWLstHistHdrConferencias()
        Dim lst As New Collection()

        mLog.LogInfo("BlExpedição::EncomendasHistoricoConfGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try
            Dim encomenda As CWEncomendaHeaderConfHist = Nothing
            Dim ldtDesde As Date = TranslateDataEmStringToDate(Desde)

            Dim dalhists As List(Of velvovo_ARM_HistConferencias_Get_Result) = mconnExp.EncomendasHistoricoConfGet(ldtDesde)

            For Each dalhist In dalhists

                encomenda = New CWEncomendaHeaderConfHist
                With encomenda
                    .CLIENTE = dalhist.CLIENTE
                    .CLIENTENOME = dalhist.CLIENTENOME
                    .CONFDATAFECHO = IIf(IsNothing(dalhist.CONFDATAFECHO), "", dalhist.CONFDATAFECHO)
                    .CONFERROR = dalhist.CONFERROR
                    .CONFOBS = dalhist.CONFOBS
                    .CONFTERMINAL = IIf(IsNothing(dalhist.CONFTERMINAL), "", dalhist.CONFTERMINAL)
                    .CONFUSERID = dalhist.CONFUSERID
                    .CONFUSERNAME = dalhist.CONFUSERNAME
                    .ENCDATA = IIf(IsNothing(dalhist.ENCDATA), "", dalhist.ENCDATA)
                    ' -1 matches the state default used by the header translators, so consumers
                    ' can test one sentinel across both kinds of list.
                    .ENCESTADO = IIf(IsNothing(dalhist.ENCESTADO), -1, dalhist.ENCESTADO)
                    .ENCESTADONOME = IIf(IsNothing(dalhist.ENCESTADONOME), "", dalhist.ENCESTADONOME)
                    .ENCMODORECOLHA = IIf(IsNothing(dalhist.ENCMODORECOLHA), "", dalhist.ENCMODORECOLHA)
                    .ENCNUMERO = dalhist.ENCNUMERO
                    .ENCOBSERVACOES = IIf(IsNothing(dalhist.ENCOBSERVACOES), "", dalhist.ENCOBSERVACOES)
                    .ENCTEMOBSERV = IIf(IsNothing(dalhist.ENCTEMOBSERV), 0, dalhist.ENCTEMOBSERV)
                    .ENCTERMINAL = IIf(IsNothing(dalhist.ENCTERMINAL), "", dalhist.ENCTERMINAL)
                    .EXPEDIDORES = IIf(IsNothing(dalhist.EXPEDIDORES), "", dalhist.EXPEDIDORES)
                    .ID = dalhist.ID
                    .resErrNum = 0
                    .resMessage = ""
                    .resType = CWExpResult.EnumResultType.success
                End With

                res.Lst.Add(encomenda)
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendasHistoricoConfGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::EncomendasHistoricoConfGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return res
    End Function


    ''' <summary>
    ''' Asks the data layer, through EncomendaEmConferenciaFechoGet, whether the order's conference
    ''' is closed. On an exception the error is logged and bret keeps its default of False. The
    ''' CWExpResult only holds the text for the log.
    ''' </summary>
    Public Function EncomendaEmConferenciaTerminadaGet(ByVal EncomendaId As Integer) As Boolean
        Dim bret As Boolean
        Dim res As New CWExpResult(CWExpResult.EnumResultType.success, "", 0)

        mLog.LogInfo("BlExpedição::EncomendaEmConferenciaTerminadaGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0

        Try
            bret = mconnExp.EncomendaEmConferenciaFechoGet(EncomendaId)
        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendaEmConferenciaTerminadaGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("BlExpedição::EncomendaEmConferenciaTerminadaGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return bret
    End Function

    ''' <summary>
    ''' History rows filtered by a date range and by the vnd, cli and art start/end pairs. Those six
    ''' codes are passed through as given. Each of the two dates goes through
    ''' TranslateDataEmStringToDate, so a bad format in either dtini or dtfin gives an error result
    ''' with an empty list.
    ''' </summary>
    Public Function EncomendasHistoricoRupturasGet(ByVal dtini As String, ByVal dtfin As String, ByVal vndini As String, ByVal vndfin As String, ByVal cliini As String, ByVal clifin As String, ByVal artini As String, ByVal artfin As String) As CWLstHistRupturas
        Dim res As New CWLstHistRupturas()
        Dim lst As New Collection()

        mLog.LogInfo("BlExpedição::EncomendasHistoricoRupturasGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try

            Dim hrupt As CWHistRuptura = Nothing

            Dim ldtdtini As Date = TranslateDataEmStringToDate(dtini)
            Dim ldtdtfin As Date = TranslateDataEmStringToDate(dtfin)

            ' Both parsed dates are sent as midnight, because the helper drops any time part.
            Dim dalhists As List(Of velvovo_ARM_HistRupturas_Get_Result) = mconnExp.EncomendasHistoricoRupturasGet(ldtdtini, ldtdtfin, vndini, vndfin, cliini, clifin, artini, artfin)

            For Each dalhist In dalhists

                hrupt = New CWHistRuptura()
                With hrupt

                    .CLIECODIGO = dalhist.CLIECODIGO
                    .CLIENOME = dalhist.CLIENOME
                    .ENCLARTCOD = dalhist.ENCLARTCOD
                    .ENCLARTDES = dalhist.ENCLARTDES
                    .ARTGRUPO = dalhist.ARTGRUPO
                    .ENCLQTDORI = dalhist.ENCLQTDORI
                    .ENCLVALORO = dalhist.ENCLVALORO
                    .ENCNUMDOC = dalhist.ENCNUMDOC
                    .ENCSERIE = dalhist.ENCSERIE
                    .ENCTPDOC = dalhist.ENCTPDOC
                    ' Null handling on the FAT and TOT fields: FATTPDOC, FATDATA and ENCDATA
                    ' default to "", while FATNUMDOC, FATQUANTID, FATSERIE, FATVALOR, TOTQUANT and
                    ' TOTVALOR default to 0. The other fields are copied without a default.
                    .ENCDATA = IIf(IsNothing(dalhist.ENCDATA), "", dalhist.ENCDATA)
                    .FATNUMDOC = IIf(IsNothing(dalhist.FATNUMDOC), 0, dalhist.FATNUMDOC)
                    .FATQUANTID = IIf(IsNothing(dalhist.FATQUANTID), 0, dalhist.FATQUANTID)
                    .FATSERIE = IIf(IsNothing(dalhist.FATSERIE), 0, dalhist.FATSERIE)
                    .FATTPDOC = IIf(IsNothing(dalhist.FATTPDOC), "", dalhist.FATTPDOC)
                    .FATDATA = IIf(IsNothing(dalhist.FATDATA), "", dalhist.FATDATA)
                    .FATVALOR = IIf(IsNothing(dalhist.FATVALOR), 0, dalhist.FATVALOR)
                    .TOTQUANT = IIf(IsNothing(dalhist.TOTQUANT), 0, dalhist.TOTQUANT)
                    .TOTVALOR = IIf(IsNothing(dalhist.TOTVALOR), 0, dalhist.TOTVALOR)
                    .VENDCODIGO = dalhist.VENDCODIGO
                    .VENDNOME = dalhist.VENDNOME
                    .resErrNum = 0
                    .resMessage = ""
                    .resType = CWExpResult.EnumResultType.success
                End With

                res.Lst.Add(hrupt)
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendasHistoricoRupturasGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::EncomendasHistoricoRupturasGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)
        Return res
    End Function

    ''' <summary>
    ''' Returns the conference lines of one order. Every copied field, including ID and Encomenda,
    ''' has a null default: 0 for numbers and user ids, "" for texts and dates. So none of the
    ''' fields set here is left as Nothing on the contract object.
    ''' </summary>
    Public Function EncomendasLinhasConferenciaGet(ByVal EncomendaId As Integer) As CWLstEncomendaLinhaConferencia
        Dim res As New CWLstEncomendaLinhaConferencia()
        Dim lst As New Collection()

        mLog.LogInfo("BlExpedição::EncomendasLinhasConferenciaGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        res.resType = CWExpResult.EnumResultType.success
        res.resMessage = ""
        res.resErrNum = 0
        res.Lst = lst

        Try
            Dim confLinha As CWEncomendaLinhaConferencia = Nothing

            ' Queried by order id only; the returned rows are appended in order.
            Dim dalConfLinhas As List(Of velvovo_ARM_ConfLinhas_Get_Result) = mconnExp.EncomendasLinhasConferenciaGet(EncomendaId)

            For Each dalConfLinha In dalConfLinhas

                confLinha = New CWEncomendaLinhaConferencia
                With confLinha
                    .Artigo = IIf(IsNothing(dalConfLinha.Artigo), "", dalConfLinha.Artigo)
                    .DataAlteracao = IIf(IsNothing(dalConfLinha.DataAlteracao), "", dalConfLinha.DataAlteracao)
                    .DataCriacao = IIf(IsNothing(dalConfLinha.DataCriacao), "", dalConfLinha.DataCriacao)
                    .Encomenda = IIf(IsNothing(dalConfLinha.Encomenda), 0, dalConfLinha.Encomenda)
                    .ID = IIf(IsNothing(dalConfLinha.ID), 0, dalConfLinha.ID)
                    .NOME = IIf(IsNothing(dalConfLinha.NOME), "", dalConfLinha.NOME)
                    .USRNEWNOME = IIf(IsNothing(dalConfLinha.USRNEWNOME), "", dalConfLinha.USRNEWNOME)
                    .USRUPDNOME = IIf(IsNothing(dalConfLinha.USRUPDNOME), "", dalConfLinha.USRUPDNOME)
                    .Palete = IIf(IsNothing(dalConfLinha.Palete), "", dalConfLinha.Palete)
                    .Quantidade = IIf(IsNothing(dalConfLinha.Quantidade), 0, dalConfLinha.Quantidade)
                    .Terminal = IIf(IsNothing(dalConfLinha.Terminal), "", dalConfLinha.Terminal)
                    .UserAlteracao = IIf(IsNothing(dalConfLinha.UserAlteracao), 0, dalConfLinha.UserAlteracao)
                    .UserCriacao = IIf(IsNothing(dalConfLinha.UserCriacao), 0, dalConfLinha.UserCriacao)
                    .resErrNum = 0
                    .resMessage = ""
                    .resType = CWExpResult.EnumResultType.success

                End With

                res.Lst.Add(confLinha)
            Next

        Catch ex As Exception
            res.resType = CWExpResult.EnumResultType.error
            res.resErrNum = ex.HResult
            res.resMessage = "BlExpedição::EncomendasLinhasConferenciaGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                res.resMessage = res.resMessage & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(res.resMessage, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::EncomendasLinhasConferenciaGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return res
    End Function

    ''' <summary>
    ''' Sends a reopen request for the order's conference and returns the data layer's Boolean. On
    ''' an exception the error is only logged and the initial False is returned; no result object
    ''' carries the message to the caller.
    ''' </summary>
    Public Function EncomendaEmConferenciaReabreSet(ByVal EncomendaId As Integer) As Boolean
        Dim res As Boolean = False
        Dim errmsg As String = String.Empty

        mLog.LogInfo("BlExpedição::EncomendaEmConferenciaReabreSet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Try
            res = mconnExp.EncomendaEmConferenciaReabreSet(EncomendaId)

        Catch ex As Exception
            errmsg = "BlExpedição::EncomendaEmConferenciaReabreSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                errmsg = errmsg & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(errmsg, EventLogEntryType.Error, 0, True)

        End Try

        mLog.LogInfo("BlExpedição::EncomendaEmConferenciaReabreSet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.Trace)

        Return res

    End Function


    ''' <summary>
    ''' Builds an order's packing list as a keyed Collection. Each line is added under its Id as a
    ''' string, so a duplicate Id from the data layer makes Collection.Add throw ArgumentException.
    ''' There is no Try and no logging, and no result-type fields are set on res here.
    ''' </summary>
    Public Function PackingListGet(Encomenda As Integer) As CWLstPackingList
        Dim res As New CWLstPackingList()
        Dim lst As List(Of velvovo_ARM_PackingList_Get_Result)

        Dim linsCol As New Collection


        lst = mconnExp.PackingListGet(Encomenda)

        For Each r In lst
            ' The string key allows a line to be fetched by its Id through the Collection's key
            ' indexer, as well as by position.
            linsCol.Add(New CWPackingListLinha(r.Id, r.Encomenda, r.EncLinha, r.Artigo, r.Nome, r.CodBarras, r.Factor, r.Unidades, r.Caixas, r.Paletes, r.Ordem, r.DBTS), r.Id.ToString)
        Next

        res.List = linsCol

        Return res
    End Function

    ''' <summary>
    ''' Same mapping and keying as PackingListGet, applied to the rows returned by the data layer's
    ''' rebuild call, so the caller receives the rebuilt list from a single call.
    ''' </summary>
    Public Function PackingListRebuild(Encomenda As Integer) As CWLstPackingList
        Dim res As New CWLstPackingList()
        Dim lst As List(Of velvovo_ARM_PackingList_Get_Result)

        Dim linsCol As New Collection


        lst = mconnExp.PackingListRebuild(Encomenda)

        For Each r In lst
            linsCol.Add(New CWPackingListLinha(r.Id, r.Encomenda, r.EncLinha, r.Artigo, r.Nome, r.CodBarras, r.Factor, r.Unidades, r.Caixas, r.Paletes, r.Ordem, r.DBTS), r.Id.ToString)
        Next

        res.List = linsCol

        Return res

    End Function

    ''' <summary>
    ''' The data layer returns a Long, which is returned as Integer. A value outside the Integer
    ''' range throws OverflowException on the return, and there is no Try to catch it.
    ''' </summary>
    Public Function PackingListLineAdd(Encomenda As Integer, EncLinha As Integer, artigo As String, nome As String, codbarras As String, factor As Double, unidades As Double, caixas As Integer, paletes As String, ordem As Integer) As Integer
        Return mconnExp.PackingListLineAdd(Encomenda, EncLinha, artigo, nome, codbarras, factor, unidades, caixas, paletes, ordem)
    End Function

    ''' <summary>
    ''' Delete and update of packing-list lines pass straight to the data layer and return its
    ''' Integer. There is no Try, so exceptions propagate.
    ''' </summary>
    Public Function PackingListLineDel(lineId As Integer) As Integer
        Return mconnExp.PackingListLineDel(lineId)

    End Function

    Public Function PackingListLineUpd(lineId As Integer, Encomenda As Integer, EncLinha As Integer, artigo As String, nome As String, codbarras As String, factor As Double, unidades As Double, caixas As Integer, paletes As String, ordem As Integer) As Integer

        Return mconnExp.PackingListLineUpd(lineId, Encomenda, EncLinha, artigo, nome, codbarras, factor, unidades, caixas, paletes, ordem)

    End Function

    ''' <summary>
    ''' Converts a date string to a Date at midnight. Only the first ten characters are kept; they
    ''' must hold day, month and year with hyphens, as two-digit day, two-digit month and four-digit
    ''' year. Anything after them, such as a time, is ignored. A string shorter than ten characters
    ''' makes Substring throw ArgumentOutOfRangeException, Nothing throws NullReferenceException,
    ''' and another separator or order throws FormatException. Callers invoke it inside their Try,
    ''' so these become error results.
    ''' </summary>
    Private Function TranslateDataEmStringToDate(sData As String) As Date

        ' Appending a fixed time of 00:00:00 makes the string fit the full ParseExact pattern
        ' below.
        Dim sDataDalDt As String = sData.Substring(0, 10) & " 00:00:00"

        ' InvariantCulture keeps parsing independent of the regional settings of the machine
        ' running this code.
        Return Date.ParseExact(sDataDalDt, "dd-MM-yyyy hh:mm:ss", CultureInfo.InvariantCulture)

    End Function

    ''' <summary>
    ''' Copies an article row into the contract object. The row is typed As Object and read by late
    ''' binding, so any of the picking or separation result types with these property names can be
    ''' passed. A type missing one of them throws MissingMemberException at run time, which the
    ''' calling method's Try turns into an error result. Null stock and quantities become 0, and a
    ''' null packing factor becomes 1. The text fields, Id, Encomenda and LinTrf are copied as they
    ''' are.
    ''' </summary>
    Private Sub TranslateDalArtInfoToContratoArtInfo(ByVal dalartinfo As Object, ByVal cntArtinfo As CWExpArtInfo)

        With cntArtinfo
            .Artigo = dalartinfo.Artigo
            .CodBarras = dalartinfo.CodBarras
            .CodLocalizacao = dalartinfo.CodLocalizacao
            .Descricao = dalartinfo.Descricao
            .Encomenda = dalartinfo.Encomenda
            .Existencia = IIf(IsNothing(dalartinfo.Existencia), 0, dalartinfo.Existencia)
            .Id = dalartinfo.Id
            .LinTrf = dalartinfo.LinTrf
            .QntNec = IIf(IsNothing(dalartinfo.QntNec), 0, dalartinfo.QntNec)
            .QntRec = IIf(IsNothing(dalartinfo.QntRec), 0, dalartinfo.QntRec)
            .QntSep = IIf(IsNothing(dalartinfo.QntSep), 0, dalartinfo.QntSep)
            .QntTrf = IIf(IsNothing(dalartinfo.QntTrf), 0, dalartinfo.QntTrf)
            .FactorEmbalagem = IIf(IsNothing(dalartinfo.FactorEmbalagem), 1, dalartinfo.FactorEmbalagem)
        End With

    End Sub

    ''' <summary>
    ''' Header translator shared by every order-list query and by EncomendaPropriedadesGet. It is
    ''' late-bound like the article translator, so a new result type only needs the same property
    ''' names. It also resets resType, resMessage and resErrNum to success, overwriting any error
    ''' set on cntEnc before the call.
    ''' </summary>
    Private Sub TranslateDalEncomendaToContratoEncomenda(ByVal dalEnc As Object, ByVal cntEnc As CWEncomendaHeader)

        With cntEnc
            .Cliente = dalEnc.CLIENTE
            .ClienteNome = dalEnc.CLIENTENOME
            .CliLocalidade = dalEnc.CLILOCALIDADE
            .Data = dalEnc.ENCDATA
            .DataPrevista = IIf(IsNothing(dalEnc.ENCDATAPREVISTA), "", dalEnc.ENCDATAPREVISTA)
            .DiasAtraso = IIf(IsNothing(dalEnc.ENCDIASATRASO), -1, dalEnc.ENCDIASATRASO)
            .Estado = IIf(IsNothing(dalEnc.ENCESTADO), -1, dalEnc.ENCESTADO)
            .EstadoNome = IIf(IsNothing(dalEnc.ENCESTADONOME), "", dalEnc.ENCESTADONOME)
            .Id = dalEnc.ID
            .Numero = dalEnc.ENCNUMERO
            .Observacoes = IIf(IsNothing(dalEnc.ENCOBSERVACOES), "", dalEnc.ENCOBSERVACOES)
            .Prioridade = IIf(IsNothing(dalEnc.ENCPRIORIDADE), -1, dalEnc.ENCPRIORIDADE)
            .PrioridadeNome = IIf(IsNothing(dalEnc.ENCPRIORIDADENOME), "", dalEnc.ENCPRIORIDADENOME)
            .resErrNum = 0
            .resMessage = ""
            .resType = CWExpResult.EnumResultType.success
            .Terminal = IIf(IsNothing(dalEnc.ENCTERMINAL), "", dalEnc.ENCTERMINAL)
            .Valor = IIf(IsNothing(dalEnc.ENCVALOR), 0, dalEnc.ENCVALOR)
            .VendNome = IIf(IsNothing(dalEnc.VENDNOME), "", dalEnc.VENDNOME)
            .ModoRecolha = IIf(IsNothing(dalEnc.ENCMODORECOLHA), "", dalEnc.ENCMODORECOLHA)
            .Expedidores = IIf(IsNothing(dalEnc.EXPEDIDORES), "", dalEnc.EXPEDIDORES)
            .EncTemObservacoes = IIf(IsNothing(dalEnc.ENCTEMOBSERV), 0, dalEnc.ENCTEMOBSERV)

        End With

    End Sub

    ''' <summary>
    ''' History version of the header translator: the same base fields and defaults, plus the
    ''' DESTDOC, QNTNAOSATISF, DATAFATURACAO, TEMPOEXPEDICAO and DATAINIEXPEDICAO/DATAFIMEXPEDICAO
    ''' fields. When a shared field changes, keep it in step with
    ''' TranslateDalEncomendaToContratoEncomenda.
    ''' </summary>
    Private Sub TranslateDalEncomendaToContratoEncomendaHist(ByVal dalEnc As Object, ByVal cntEnc As CWEncomendaHeaderHist)

        With cntEnc
            .Cliente = dalEnc.CLIENTE
            .ClienteNome = dalEnc.CLIENTENOME
            .CliLocalidade = dalEnc.CLILOCALIDADE
            .Data = dalEnc.ENCDATA
            .DataPrevista = IIf(IsNothing(dalEnc.ENCDATAPREVISTA), "", dalEnc.ENCDATAPREVISTA)
            .DiasAtraso = IIf(IsNothing(dalEnc.ENCDIASATRASO), -1, dalEnc.ENCDIASATRASO)
            .Estado = IIf(IsNothing(dalEnc.ENCESTADO), -1, dalEnc.ENCESTADO)
            .EstadoNome = IIf(IsNothing(dalEnc.ENCESTADONOME), "", dalEnc.ENCESTADONOME)
            .Id = dalEnc.ID
            .Numero = dalEnc.ENCNUMERO
            .Observacoes = IIf(IsNothing(dalEnc.ENCOBSERVACOES), "", dalEnc.ENCOBSERVACOES)
            .Prioridade = IIf(IsNothing(dalEnc.ENCPRIORIDADE), -1, dalEnc.ENCPRIORIDADE)
            .PrioridadeNome = IIf(IsNothing(dalEnc.ENCPRIORIDADENOME), "", dalEnc.ENCPRIORIDADENOME)
            .resErrNum = 0
            .resMessage = ""
            .resType = CWExpResult.EnumResultType.success
            .Terminal = IIf(IsNothing(dalEnc.ENCTERMINAL), "", dalEnc.ENCTERMINAL)
            .Valor = IIf(IsNothing(dalEnc.ENCVALOR), 0, dalEnc.ENCVALOR)
            .VendNome = IIf(IsNothing(dalEnc.VENDNOME), "", dalEnc.VENDNOME)
            .ModoRecolha = IIf(IsNothing(dalEnc.ENCMODORECOLHA), "", dalEnc.ENCMODORECOLHA)
            .DestDocAno = IIf(IsNothing(dalEnc.DESTDOCANO), 0, dalEnc.DESTDOCANO)
            ' DESTDOCSERIE defaults to the string "0". DESTDOCANO and DESTDOCNUMERO default to the
            ' number 0, and DESTDOCTIPO to "".
            .DestDocSerie = IIf(IsNothing(dalEnc.DESTDOCSERIE), "0", dalEnc.DESTDOCSERIE)
            .DestDocNumero = IIf(IsNothing(dalEnc.DESTDOCNUMERO), 0, dalEnc.DESTDOCNUMERO)
            .DestDocTipo = IIf(IsNothing(dalEnc.DESTDOCTIPO), "", dalEnc.DESTDOCTIPO)
            .QntNaoSatisfeita = IIf(IsNothing(dalEnc.QNTNAOSATISF), 0, dalEnc.QNTNAOSATISF)
            .DataFaturacao = IIf(IsNothing(dalEnc.DATAFATURACAO), "", dalEnc.DATAFATURACAO)
            .TempoExpedicao = IIf(IsNothing(dalEnc.TEMPOEXPEDICAO), 0, dalEnc.TEMPOEXPEDICAO)
            .Expedidores = IIf(IsNothing(dalEnc.EXPEDIDORES), "", dalEnc.EXPEDIDORES)
            .EncTemObservacoes = IIf(IsNothing(dalEnc.ENCTEMOBSERV), 0, dalEnc.ENCTEMOBSERV)
            .DataIniExpedicao = IIf(IsNothing(dalEnc.DATAINIEXPEDICAO), "", dalEnc.DATAINIEXPEDICAO)
            .DataFimExpedicao = IIf(IsNothing(dalEnc.DATAFIMEXPEDICAO), "", dalEnc.DATAFIMEXPEDICAO)
            .TempoExpedicaoReal = IIf(IsNothing(dalEnc.TEMPOEXPEDICAOREAL), 0, dalEnc.TEMPOEXPEDICAOREAL)
        End With

    End Sub


End Class
