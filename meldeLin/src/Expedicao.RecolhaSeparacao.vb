' Wraps the data context's stored procedures and one LINQ query for the Recolha and Separacao
' steps of an order, returning their rows or a computed status to the caller. Each method follows
' the same path: log a start entry, make one call on mDbContexto inside Try, log any error text
' with the inner exception's message appended, log an end entry and return. The list-returning
' methods rethrow after logging. SeparacaoTotalSet turns failures into an ArmResult, and the
' completeness and percentage methods swallow errors and return their default value. The methods
' share only the class's mLog, mSettings and mDbContexto, and no call order between them is
' enforced here.
Imports System.Data.SqlClient
Imports System.Data.Objects

Imports brameRel

Partial Public Class Expedicao

#Region "Variáveis Privadas"

#End Region

#Region "Funções Publicas"
    ''' <summary>
    ''' Calls the next-article procedure for Recolha with the given order, article, Ordem and
    ''' Estado, and returns its rows. ToList at the end enumerates the ObjectResult, which Entity
    ''' Framework allows to be read only once, so the caller gets a list it can reuse.
    ''' </summary>
    Public Function RecolhaProximoArtGet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal CodArtigo As String, ByVal Ordem As Integer, ByVal Estado As Integer) As List(Of velvovo_ARM_RecolhaProximoArtigo_Get_Result)
        Dim ArrResult As ObjectResult(Of velvovo_ARM_RecolhaProximoArtigo_Get_Result) = Nothing
        Dim ErrorResult As String = String.Empty

        ' Start and end entries pass True as the last argument only when TipoLog is EmDebug, while
        ' error entries below always pass True.
        mLog.LogInfo("ConExpedição::RecolhaProximoArtGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ' If the call throws, the error is logged and Throw rethrows it with its original
            ' stack trace. ArrResult is therefore never Nothing when ToList runs.
            ArrResult = mDbContexto.velvovo_ARM_RecolhaProximoArtigo_Get(UtilizadorId, Terminal, EncomendaId, CodArtigo, Ordem, Estado)
        Catch ex As Exception
            ' The outer and inner messages are joined by a line break so that provider errors
            ' wrapped by Entity Framework still reach the log.
            ErrorResult = "ConExpedição::RecolhaProximoArtGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
            Throw
        End Try

        mLog.LogInfo("ConExpedição::RecolhaProximoArtGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return ArrResult.ToList
    End Function

    ''' <summary>
    ''' Same pattern as RecolhaProximoArtGet, but without Ordem and Estado. The result is whatever
    ''' rows the article procedure returns for this user, terminal, order and article.
    ''' </summary>
    Public Function RecolhaArtigoGet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal CodArtigo As String) As List(Of velvovo_ARM_RecolhaArtigo_Get_Result)
        Dim ArrResult As ObjectResult(Of velvovo_ARM_RecolhaArtigo_Get_Result) = Nothing
        Dim ErrorResult As String = String.Empty

        mLog.LogInfo("ConExpedição::RecolhaArtigoGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ArrResult = mDbContexto.velvovo_ARM_RecolhaArtigo_Get(UtilizadorId, Terminal, EncomendaId, CodArtigo)
        Catch ex As Exception
            ErrorResult = "ConExpedição::RecolhaArtigoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
            Throw
        End Try

        mLog.LogInfo("ConExpedição::RecolhaArtigoGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return ArrResult.ToList
    End Function

    ''' <summary>
    ''' Lists the articles of an order for Recolha, filtered by Ordem and Estado; it takes no
    ''' article code.
    ''' </summary>
    Public Function RecolhaArtigosGet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal Ordem As Integer, ByVal Estado As Integer) As List(Of velvovo_ARM_RecolhaArtigos_Get_Result)
        Dim ArrResult As ObjectResult(Of velvovo_ARM_RecolhaArtigos_Get_Result) = Nothing
        Dim ErrorResult As String = String.Empty

        mLog.LogInfo("ConExpedição::RecolhaArtigosGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ArrResult = mDbContexto.velvovo_ARM_RecolhaArtigos_Get(UtilizadorId, Terminal, EncomendaId, Ordem, Estado)
        Catch ex As Exception
            ErrorResult = "ConExpedição::RecolhaArtigosGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
            Throw
        End Try

        mLog.LogInfo("ConExpedição::RecolhaArtigosGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return ArrResult.ToList
    End Function

    ''' <summary>
    ''' Takes no terminal and passes an empty string as that procedure argument. Its log entries
    ''' read RecolhaArtigosGetEx, so search logs by that text rather than by the method name.
    ''' </summary>
    Public Function RecolhaArtigosExGet(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer, ByVal Ordem As Integer, ByVal Estado As Integer) As List(Of velvovo_ARM_RecolhaArtigosEX_Get_Result)
        Dim ArrResult As ObjectResult(Of velvovo_ARM_RecolhaArtigosEX_Get_Result) = Nothing
        Dim ErrorResult As String = String.Empty

        mLog.LogInfo("ConExpedição::RecolhaArtigosGetEx Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ArrResult = mDbContexto.velvovo_ARM_RecolhaArtigosEX_Get(UtilizadorId, "", EncomendaId, Ordem, Estado)
        Catch ex As Exception
            ErrorResult = "ConExpedição::RecolhaArtigosGetEx Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
            Throw
        End Try

        mLog.LogInfo("ConExpedição::RecolhaArtigosGetEx Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return ArrResult.ToList
    End Function

    Public Function RecolhaEncomendaTotalmenteRecolhida(ByVal Encomenda As Long) As Boolean
        Dim IsRecolhido As Boolean = False
        Dim Result As IQueryable(Of velvovo_ARM_EncEmExpLines)

        Dim ErrorResult As String = String.Empty

        mLog.LogInfo("ConExpedição::RecolhaEncomendaTotalmenteRecolhida Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ' The query is only composed here. Count on the next line executes it as a single
            ' count on the server, without loading the rows.
            Result = (From it In mDbContexto.velvovo_ARM_EncEmExpLines Where it.Encomenda = Encomenda AndAlso (it.QntRec = Nothing OrElse it.QntNec <> it.QntRec))
            IsRecolhido = (Result.Count = 0)
        Catch ex As Exception
            ErrorResult = "ConExpedição::RecolhaEncomendaTotalmenteRecolhida Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("ConExpedição::RecolhaEncomendaTotalmenteRecolhida Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return IsRecolhido
    End Function

    ''' <summary>
    ''' Sends a separated quantity for one article of the order to the procedure and returns the
    ''' rows it produces. The quantity is passed through unchanged, with no range check here.
    ''' </summary>
    Public Function SeparacaoQuantidadeSet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal CodArtigo As String, ByVal Quantidade As Double) As List(Of velvovo_ARM_SeparacaoQuantidade_Set_Result)
        Dim ArrResult As ObjectResult(Of velvovo_ARM_SeparacaoQuantidade_Set_Result) = Nothing
        Dim ErrorResult As String = String.Empty

        mLog.LogInfo("ConExpedição::SeparacaoQuantidadeSet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ArrResult = mDbContexto.velvovo_ARM_SeparacaoQuantidade_Set(UtilizadorId, Terminal, EncomendaId, CodArtigo, Quantidade)
        Catch ex As Exception
            ErrorResult = "ConExpedição::SeparacaoQuantidadeSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
            Throw
        End Try

        mLog.LogInfo("ConExpedição::SeparacaoQuantidadeSet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return ArrResult.ToList
    End Function

    ''' <summary>
    ''' Unlike the other methods, the start entry records every parameter. The &amp; operator turns
    ''' a Nothing Terminal or CodArtigo into an empty string, so building the log text cannot throw.
    ''' </summary>
    Public Function SeparacaoProximoArtGet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal CodArtigo As String, ByVal Ordem As Integer, ByVal Estado As Integer) As List(Of velvovo_ARM_SeparacaoProximoArtigo_Get_Result)
        Dim ArrResult As ObjectResult(Of velvovo_ARM_SeparacaoProximoArtigo_Get_Result) = Nothing
        Dim ErrorResult As String = String.Empty

        mLog.LogInfo("ConExpedição::SeparacaoProximoArtGet Inicio UtilizadorId: " & UtilizadorId.ToString _
                     & " Terminal:" & Terminal _
                     & " EncomendaId:" & EncomendaId.ToString _
                     & " Artigo:" & CodArtigo _
                     & " Ordem:" & Ordem.ToString _
                     & " Estado:" & Estado.ToString, EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ArrResult = mDbContexto.velvovo_ARM_SeparacaoProximoArtigo_Get(UtilizadorId, Terminal, EncomendaId, CodArtigo, Ordem, Estado)
        Catch ex As Exception
            ErrorResult = "ConExpedição::SeparacaoProximoArtGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
            Throw
        End Try

        mLog.LogInfo("ConExpedição::SeparacaoProximoArtGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return ArrResult.ToList
    End Function

    ''' <summary>
    ''' Same pattern for Separacao: returns the rows for one article of the order for this user and
    ''' terminal.
    ''' </summary>
    Public Function SeparacaoArtigoGet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal CodArtigo As String) As List(Of velvovo_ARM_SeparacaoArtigo_Get_Result)
        Dim ArrResult As ObjectResult(Of velvovo_ARM_SeparacaoArtigo_Get_Result) = Nothing
        Dim ErrorResult As String = String.Empty

        mLog.LogInfo("ConExpedição::SeparacaoArtigoGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ArrResult = mDbContexto.velvovo_ARM_SeparacaoArtigo_Get(UtilizadorId, Terminal, EncomendaId, CodArtigo)
        Catch ex As Exception
            ErrorResult = "ConExpedição::SeparacaoArtigoGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
            Throw
        End Try

        mLog.LogInfo("ConExpedição::SeparacaoArtigoGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return ArrResult.ToList
    End Function

    ''' <summary>
    ''' Lists the order's articles for Separacao, filtered by Ordem and Estado.
    ''' </summary>
    Public Function SeparacaoArtigosGet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer, ByVal Ordem As Integer, ByVal Estado As Integer) As List(Of velvovo_ARM_SeparacaoArtigos_Get_Result)
        Dim ArrResult As ObjectResult(Of velvovo_ARM_SeparacaoArtigos_Get_Result) = Nothing
        Dim ErrorResult As String = String.Empty

        mLog.LogInfo("ConExpedição::SeparacaoArtigosGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ArrResult = mDbContexto.velvovo_ARM_SeparacaoArtigos_Get(UtilizadorId, Terminal, EncomendaId, Ordem, Estado)
        Catch ex As Exception
            ErrorResult = "ConExpedição::SeparacaoArtigosGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
            Throw
        End Try

        mLog.LogInfo("ConExpedição::SeparacaoArtigosGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return ArrResult.ToList
    End Function

    ''' <summary>
    ''' Reports the outcome through an ArmResult instead of throwing. Both a nonzero RESULT and an
    ''' exception become an error result with a message.
    ''' </summary>
    Public Function SeparacaoTotalSet(ByVal UtilizadorId As Integer, ByVal Terminal As String, ByVal EncomendaId As Integer) As ArmResult
        ' Starts as success with an empty message; a nonzero RESULT code or an exception changes it.
        Dim ArmRes = New ArmResult(ArmResult.EnumResultType.success, "")
        ' Output parameter whose name must match the procedure's RESULT parameter. Its initial 0
        ' is the success code, so it stays 0 if the procedure never sets it.
        Dim pResultado As New ObjectParameter("RESULT", 0)
        Dim pRetorno As Integer = 0
        Dim ErrorResult As String = String.Empty

        mLog.LogInfo("ConExpedição::SeparacaoTotalSet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ' The function import's return value is overwritten on the next line, so only the
            ' RESULT output parameter decides the outcome.
            pRetorno = mDbContexto.velvovo_ARM_SeparacaoTotal_Set(UtilizadorId, Terminal, EncomendaId, pResultado)
            ' The output value can only be read after the call completes. CInt converts the boxed
            ' database value to the code that is checked next.
            pRetorno = CInt(pResultado.Value)

            ' Example: RESULT 0 keeps success with an empty message. Any other code makes the
            ' result an error whose message is ErrorDescription of that code.
            If pRetorno <> 0 Then
                ArmRes.resMessage = ErrorDescription(pRetorno)
                ArmRes.resType = ArmResult.EnumResultType.error
            End If

        Catch ex As Exception
            ErrorResult = "ConExpedição::SeparacaoTotalSet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
            ' The caller receives the same text that was logged, including the inner exception's
            ' message when there is one.
            ArmRes.resMessage = ErrorResult
            ArmRes.resType = ArmResult.EnumResultType.error
        End Try

        mLog.LogInfo("ConExpedição::SeparacaoTotalSet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return ArmRes
    End Function

    ''' <summary>
    ''' Computes the separated quantity as a percentage of the needed quantity, using only the first
    ''' row the procedure returns. Example: TOTQNTSEP 30 and TOTQNTNEC 40 give 100 * 30 / 40 = 75.
    ''' No rows, or TOTQNTNEC equal to 0, leave the result at 0. Errors are logged and also return
    ''' 0.
    ''' </summary>
    Public Function SeparacaoPercentagemQuantGet(ByVal EncomendaId As Integer) As Double
        Dim Percentagem As Double = 0
        Dim ArrResult As ObjectResult(Of velvovo_ARM_SeparacaoQuantSatisfeita_Get_Result) = Nothing
        Dim ErrorResult As String = String.Empty

        mLog.LogInfo("ConExpedição::SeparacaoPercentagemQuantGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ArrResult = mDbContexto.velvovo_ARM_SeparacaoQuantSatisfeita_Get(EncomendaId)

            For Each item In ArrResult
                ' When TOTQNTNEC is Nothing, the comparison yields Nothing, which If treats as
                ' False, so the row is skipped and the result stays 0.
                If item.TOTQNTNEC <> 0 Then
                    ' The arithmetic on nullable values yields a nullable result. If TOTQNTSEP is
                    ' Nothing, .Value throws, and the catch below logs it and returns 0.
                    Percentagem = Convert.ToDouble((100 * item.TOTQNTSEP / item.TOTQNTNEC).Value)
                End If
                ' Leaves after the first row whether or not a percentage was computed, so later
                ' rows never affect the result.
                Exit For
            Next

        Catch ex As Exception
            ErrorResult = "ConExpedição::SeparacaoPercentagemQuantGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("ConExpedição::SeparacaoPercentagemQuantGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return Percentagem
    End Function

    ''' <summary>
    ''' Computes satisfied lines as a percentage of all lines of the order, from two output
    ''' parameters. Example: NUMLIN 8 and NUMLINSAT 6 give 100 * 6 / 8 = 75. NUMLIN 0 returns 0,
    ''' which avoids a division by zero. Errors are logged and also return 0.
    ''' </summary>
    Public Function SeparacaoPercentagemLinhasGet(ByVal EncomendaId As Integer) As Double
        Dim Percentagem As Double = 0
        ' The names must match the procedure's output parameters. Both start at 0, so the
        ' percentage stays 0 if the procedure leaves them unset.
        Dim NumLin As New ObjectParameter("NUMLIN", 0)
        Dim NumLinSat As New ObjectParameter("NUMLINSAT", 0)
        Dim ErrorResult As String = String.Empty

        mLog.LogInfo("ConExpedição::SeparacaoPercentagemLinhasGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try
            ' The procedure's return value is ignored, and the results are read from NumLin and
            ' NumLinSat after the call.
            mDbContexto.velvovo_ARM_SeparacaoLinhasSatisfeitas_Get(EncomendaId, NumLin, NumLinSat)
            ' Value is typed Object, so this comparison and the division below are resolved at run
            ' time against the boxed database values.
            If NumLin.Value <> 0 Then
                Percentagem = (100 * NumLinSat.Value) / NumLin.Value
            End If
        Catch ex As Exception
            ErrorResult = "ConExpedição::SeparacaoPercentagemLinhasGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                ErrorResult = ErrorResult & vbCrLf & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(ErrorResult, EventLogEntryType.Error, 0, True)
        End Try

        mLog.LogInfo("ConExpedição::SeparacaoPercentagemLinhasGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return Percentagem
    End Function
#End Region

End Class
