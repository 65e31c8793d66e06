' Reads, creates, updates and deletes the extra lines of an order in expedition through the shared
' entity context mDbContexto, and cancels an order through a stored procedure. Each method writes
' start and end entries to mLog and always logs failures with the exception and inner exception
' messages. SeparacaoLinhaExtraGet rethrows its errors, while the other three turn them into an
' error ArmResult. EncomendaCancelar wraps the procedure call and StockDaEncomendaAnularReserva in
' one database transaction.
Imports brameRel

Partial Public Class Expedicao

#Region "Linhas extra e cancelamento"

    Public Function SeparacaoLinhaExtraGet(ByVal linId As Integer) As velvovo_ARM_EncEmExpLines
        Dim query1 As IQueryable(Of velvovo_ARM_EncEmExpLines) = Nothing
        Dim enc As velvovo_ARM_EncEmExpLines = Nothing
        Dim stError As String = String.Empty
        ' The last argument is the comparison with EmDebug, so the start and end entries are only
        ' written in debug mode, while error entries pass True.
        mLog.LogInfo("ConExpedição::SeparacaoLinhaExtraGet Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Try

            ' The query is deferred, so Count and then First each send their own query to the
            ' database.
            query1 = (From it In mDbContexto.velvovo_ARM_EncEmExpLines
                         Where it.Id = linId
                         Select it)

            ' The method returns Nothing when no line matches. A failed query is logged and passed
            ' on.
            If query1.Count > 0 Then
                enc = query1.First
            End If


        Catch ex As Exception
            stError = "ConExpedição::SeparacaoLinhaExtraGet Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                stError = stError & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(stError, EventLogEntryType.Error, 0, True)
            ' Throw rethrows the original exception with its stack, so the caller handles it and
            ' the end entry is not logged.
            Throw
        Finally

        End Try
        mLog.LogInfo("ConExpedição::SeparacaoLinhaExtraGet Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Return enc

    End Function
    ''' <summary>
    ''' LinId -1 inserts a new extra line for EncId. Any other value updates the line with that Id,
    ''' and if no line has it, nothing is saved and the result stays success.
    ''' </summary>
    Public Function SeparacaoLinhaExtraSave(ByVal EncId As Integer, ByVal LinId As Long, ByVal Artigo As String, ByVal Descricao As String, ByVal qnt As Double) As ArmResult
        Dim query1 As IQueryable(Of velvovo_ARM_EncEmExpLines) = Nothing
        Dim enc As velvovo_ARM_EncEmExpLines = Nothing
        Dim res As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim stError As String = String.Empty
        mLog.LogInfo("ConExpedição::SeparacaoLinhaExtraSave Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Try

            If LinId = -1 Then

                Dim nLin As New velvovo_ARM_EncEmExpLines
                With nLin
                    .Artigo = Artigo
                    .Descricao = Descricao
                    .Encomenda = EncId
                    ' All three quantities get qnt, so qnt 5 gives QntNec, QntRec and QntSep of 5.
                    ' QntTrf 0 and TransfLin -1 are only set on insert.
                    .LinExtra = 1
                    .QntNec = qnt
                    .QntRec = qnt
                    .QntSep = qnt
                    .QntTrf = 0
                    .TransfLin = -1
                End With
                mDbContexto.velvovo_ARM_EncEmExpLines.Add(nLin)
                mDbContexto.SaveChanges()
            Else
                query1 = (From it In mDbContexto.velvovo_ARM_EncEmExpLines
                         Where it.Id = LinId
                         Select it)

                If query1.Count > 0 Then
                    enc = query1.First
                    ' The update leaves Encomenda, QntTrf and TransfLin as they were, so EncId is
                    ' not used on this path.
                    With enc
                        .Artigo = Artigo
                        .Descricao = Descricao
                        .LinExtra = 1
                        .QntNec = qnt
                        .QntRec = qnt
                        .QntSep = qnt
                    End With
                    mDbContexto.SaveChanges()
                End If
            End If
        Catch ex As Exception
            stError = "ConExpedição::SeparacaoLinhaExtraSave Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                stError = stError & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            ' The exception is not rethrown, so the caller learns of the failure only from resType
            ' and resMessage.
            res.resType = ArmResult.EnumResultType.error
            res.resMessage = stError
            mLog.LogInfo(stError, EventLogEntryType.Error, 0, True)
        Finally

        End Try
        mLog.LogInfo("ConExpedição::SeparacaoLinhaExtraSave Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Return res
    End Function
    Public Function SeparacaoLinhaExtraDelete(ByVal linId As Integer) As ArmResult
        Dim query1 As IQueryable(Of velvovo_ARM_EncEmExpLines) = Nothing
        Dim enc As velvovo_ARM_EncEmExpLines = Nothing
        Dim res As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim stError As String = String.Empty
        mLog.LogInfo("ConExpedição::SeparacaoLinhaExtraDelete Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Try

            ' The line is found by Id alone, so its LinExtra value is not checked before removal.
            query1 = (From it In mDbContexto.velvovo_ARM_EncEmExpLines
                         Where it.Id = linId
                         Select it)

            If query1.Count > 0 Then
                enc = query1.First
                mDbContexto.velvovo_ARM_EncEmExpLines.Remove(enc)
                mDbContexto.SaveChanges()
            Else
                ' Unlike the save method, a missing Id is reported as an error with a fixed
                ' message.
                res.resType = ArmResult.EnumResultType.error
                res.resMessage = "Linha Extra não existe."
            End If
        Catch ex As Exception
            stError = "ConExpedição::SeparacaoLinhaExtraDelete Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                stError = stError & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            res.resType = ArmResult.EnumResultType.error
            res.resMessage = stError
            mLog.LogInfo(stError, EventLogEntryType.Error, 0, True)
        Finally

        End Try
        mLog.LogInfo("ConExpedição::SeparacaoLinhaExtraDelete Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Return res
    End Function
    Public Function EncomendaCancelar(ByVal UtilizadorId As Integer, ByVal EncomendaId As Integer) As ArmResult
        Dim res As New ArmResult(ArmResult.EnumResultType.success, "")
        ' The procedure writes its status code into this output parameter named RESULT, which
        ' starts at 0.
        Dim pResultado As New System.Data.Entity.Core.Objects.ObjectParameter("RESULT", 0)
        Dim resSP As Integer = 0
        Dim stError As String = String.Empty
        mLog.LogInfo("ConExpedição::EncomendaCancelar Inicio", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Try
            ' The order leaves expedition and its ERP stock reservation, if it has one, is annulled
            ' in one transaction: a refused cancel annuls nothing, and an annulment the ERP refuses
            ' keeps the order in expedition.
            Using transaccao = mDbContexto.Database.BeginTransaction()
                resSP = mDbContexto.velvovo_ARM_PrepEncomendasEmExpedicao_Del(EncomendaId, UtilizadorId, pResultado)
                ' The procedure's return value is overwritten, so only the output parameter
                ' decides success. A nonzero code is turned into text by ErrorDescription.
                resSP = CInt(pResultado.Value)

                If resSP <> 0 Then
                    res.resMessage = ErrorDescription(resSP)
                    res.resType = ArmResult.EnumResultType.error
                Else
                    ' res is replaced by the annulment result, so on this path both the type and
                    ' the message come from StockDaEncomendaAnularReserva.
                    res = StockDaEncomendaAnularReserva(EncomendaId)
                    If res.resType = ArmResult.EnumResultType.success Then transaccao.Commit()
                End If
            End Using
        Catch ex As Exception
            stError = "ConExpedição::EncomendaCancelar Erro: " & ex.Message
            If Not IsNothing(ex.InnerException) Then
                stError = stError & vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            ' An exception inside the Using block leaves the block before Commit, so the
            ' transaction is disposed uncommitted before this handler runs.
            res.resType = ArmResult.EnumResultType.error
            res.resMessage = stError
            mLog.LogInfo(stError, EventLogEntryType.Error, 0, True)
        End Try
        mLog.LogInfo("ConExpedição::EncomendaCancelar Fim", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Return res
    End Function

#End Region

End Class
