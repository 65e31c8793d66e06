' Annuls the commercial document recorded in the ERP for an order and then deletes that order's
' working record, returning an ArmResult that says whether this worked. The database context and
' settings are shared with the rest of the class. An ERP session is opened only when a working
' record exists, and the Finally block always closes it.
Imports velvovoCore
Imports brameRel
Imports mireTix

Partial Public Class Expedicao

    Public Enum EnumMomentoDeReservaStock As Integer
        EmExpedicao = 1
        EmRecolha = 2
    End Enum

    Private Function StockDaEncomendaAnularReserva(ByVal Encomenda As Int64) As ArmResult
        Dim resultado As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim MyNEXTconnection As NxtBase = Nothing

        mLog.LogInfo("ArmConnector:StockDaEncomendaAnularReserva Inicio", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Try
            ' The query is deferred, so Count and First below each run it against the context.
            Dim result = From it In mDbContexto.velvovo_ARM_EncEmExpTransf
                            Where (it.Encomenda = Encomenda)
            ' With no working record for the order, nothing is annulled, no ERP session is started
            ' and the result stays success with an empty message.
            If result.Count = 0 Then Exit Try
            ' The session object takes the alternate credentials, while IniciarApi below takes the
            ' main user and password.
            MyNEXTconnection = New NxtBase(mLog, mSettings.NxtUserAlt, mSettings.NxtPassWordAlt, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

            Dim iErro As Integer = MyNEXTconnection.IniciarApi(mSettings.NxtPercursoNextWin, _
                                                            mSettings.NxtPercursoLog, _
                                                            mSettings.NxtEmpresa, _
                                                            mSettings.NxtUser, _
                                                            mSettings.NxtPassWord)
            ' Any nonzero code becomes True here, so every nonzero return counts as a failure.
            If iErro Then
                resultado.resType = ArmResult.EnumResultType.error
                resultado.resMessage = "Erro ao iniciar API NEXT"
                mLog.LogInfo("ArmConnector:StockDaEncomendaAnularReserva " & resultado.resMessage, True)
                Exit Try
            End If

            With mDbContexto
                Dim encomendaEmTrabalho As velvovo_ARM_EncEmExpTransf

                ' If several rows match the order, only the first is annulled and removed.
                encomendaEmTrabalho = result.First

                ' The working row is deleted and saved only when the annulment returns True, so a
                ' failed annulment leaves the row in place.
                If MyNEXTconnection.DocumentoComercialAnular(encomendaEmTrabalho.TpDoc, encomendaEmTrabalho.NumDoc, encomendaEmTrabalho.Serie, encomendaEmTrabalho.Ano, resultado.resMessage) Then
                    mDbContexto.velvovo_ARM_EncEmExpTransf.Remove(encomendaEmTrabalho)
                    mDbContexto.SaveChanges()
                Else
                    resultado.resType = ArmResult.EnumResultType.error
                    Exit Try
                End If

            End With
        Catch ex As Exception
            ' Any exception overwrites the message with the exception text and marks the result as
            ' an error.
            resultado.resType = ArmResult.EnumResultType.error
            resultado.resMessage = "Erro " & ex.Message
            mLog.LogInfo("ArmConnector:StockDaEncomendaFazerReserva " & resultado.resMessage, EventLogEntryType.Error, 0, True)
        Finally
            ' The session exists only once a record was found, hence the null check before ending
            ' and disposing it.
            If Not IsNothing(MyNEXTconnection) Then
                MyNEXTconnection.Terminar()
                MyNEXTconnection.Dispose()
            End If
        End Try
        mLog.LogInfo("ArmConnector:StockDaEncomendaAnularReserva Fim", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)

        Return resultado
    End Function

End Class
