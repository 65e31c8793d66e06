' Keeps stock-count records and preparations in the warehouse database and turns a preparation's
' lines into commercial documents through the external document API held in mNxtApi. Every data
' method works on the one entity context built in the constructor, so entities loaded or changed
' in one call stay tracked, and any SaveChanges commits all pending changes in that context. The
' write and document methods catch exceptions and report them in an ArmResult (resType plus
' resMessage), while the plain read methods let exceptions reach the caller.
' PreparacaoLinhasGeraDocumento runs a fixed sequence: read the header and parameters, start the
' API, build up to three documents with the private builders, record their keys, delete the
' documents already made if any later step fails, then end the API session.
Imports System.Data.Entity.Validation
Imports System.Data.Objects

Public Class Inventario
    Implements IDisposable

    ''' <summary>
    ''' Name handed to WinLogger when the constructor builds the logger; every LogInfo call in this
    ''' class goes to that log.
    ''' </summary>
    Private Const cLogFileName As String = "ellaLorãoArmazensTrace"

    Enum EnumMomentoDeReservaStock
        EmExpedicao = 1
        EmRecolha = 2
    End Enum

#Region " Variáveis "

    Private disposed As Boolean = False
    ''' <summary>
    ''' Created once per instance and shared by every method until Dispose. Entities it returns stay
    ''' attached, so changes a caller makes to them are saved by the next SaveChanges any method
    ''' issues.
    ''' </summary>
    Dim gl_dbContexto As brameRel.GestArmEntities = Nothing
    Private mSettings As Settings = Nothing
    Private mLog As WinLogger = Nothing
    ''' <summary>
    ''' IniciarApi opens a session on this object and Terminar ends it; only the document-generation
    ''' path uses it between those two calls. Dispose releases the object itself.
    ''' </summary>
    Private mNxtApi As NextGcoApi = Nothing

#End Region

#Region " Constructor "

    ''' <summary>
    ''' Settings is built first because the context needs its connection string. The API object is
    ''' only created here; no session is opened until IniciarApi runs.
    ''' </summary>
    Public Sub New()
        MyBase.New()
        mSettings = New Settings
        gl_dbContexto = New brameRel.GestArmEntities(mSettings.ConnectionString)
        mLog = New WinLogger(cLogFileName)
        mNxtApi = New NextGcoApi()
    End Sub

#End Region

#Region " Private Procedures "

    ''' <summary>
    ''' Releases the context and the API object the first time it runs, with either value of
    ''' disposing. Later calls find the flag set and release nothing.
    ''' </summary>
    Protected Overridable Sub Dispose(ByVal disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
            Else

            End If
            gl_dbContexto.Dispose()
            mNxtApi.Dispose()
        End If
        Me.disposed = True
    End Sub

#End Region

#Region " Public Procedures "


    ''' <summary>
    ''' Runs the release logic with disposing True, then tells the garbage collector to skip
    ''' finalization for this object.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)

        GC.SuppressFinalize(Me)
    End Sub

    ''' <summary>
    ''' Returns the count records from the velvovo_ARM_InventarioContagem_Get procedure. The
    ''' Integradas flag is sent as -1 when True and 0 when False.
    ''' </summary>
    Public Function ContagensGet(Integradas As Boolean) As List(Of brameRel.velvovo_ARM_InventarioContagem_Get_Result)

        Dim olista As ObjectResult(Of brameRel.velvovo_ARM_InventarioContagem_Get_Result)

        ' Pequena correção devido à nova versão de BASE.
        ' Verifica se está com essa versão e se sim correrige.
        ' Mantemos esta correção devido a algumas bases terem sido alteradas, 
        ' nas outras com o sql executado uma vez a par com a versão mais actual elimina o impacto.
        ' primeira instalação - Dez/2019
        ' For licence version BC, in any letter case, the correcting procedure runs before every
        ' read. Its return value is not used.
        If UCase(mSettings.LicenciamentoVersao) = "BC" Then
            ' corrige bug
            gl_dbContexto.velvovo_ARM_InventarioContagemBC_Get()
        End If

        olista = gl_dbContexto.velvovo_ARM_InventarioContagem_Get(IIf(Integradas, -1, 0))

        ' An ObjectResult can be enumerated only once, so it is read into a list before returning.
        ContagensGet = olista.ToList()

    End Function

    ''' <summary>
    ''' Passes the scanned code to the velvovo_ARM_Inventario_ValidaCodBarras procedure and returns
    ''' every row it yields. An empty list means the procedure returned nothing for that code.
    ''' </summary>
    Public Function ContagemValidaCodigoBarras(codbarras As String) As List(Of brameRel.velvovo_ARM_Inventario_ValidaCodBarras_Result)

        Dim olista = gl_dbContexto.velvovo_ARM_Inventario_ValidaCodBarras(codbarras)
        ContagemValidaCodigoBarras = olista.ToList()

    End Function

    ''' <summary>
    ''' Integrates one count into a preparation through a procedure that reports its outcome in two
    ''' output parameters. Erro is reset to 0 on entry and set to 11090 or 11091 only when the
    ''' procedure returns that code. DataExistente is written only for 11091; otherwise it keeps the
    ''' caller's value. Any other code, including 0, leaves the result at success. An exception
    ''' gives an error result with Erro still 0.
    ''' </summary>
    Public Function ContagemIntegrar(idPreparacao As Integer, IdContagem As Integer, Comando As Integer, ByRef Erro As Integer, ByRef DataExistente As Date) As ArmResult
        Dim r As New ArmResult(ArmResult.EnumResultType.success, "")
        ' Output parameters must exist before the call. The initial values 0 and Now only fix
        ' their types as Integer and Date.
        Dim pErro As New Objects.ObjectParameter("Erro", 0)
        Dim pDataExiste As New Objects.ObjectParameter("DataExiste", Now)
        Try
            Erro = 0
            ' The procedure takes the count id before the preparation id, the reverse of this
            ' method's parameter order.
            Me.gl_dbContexto.velvovo_ARM_InventarioContagem_Integrar(IdContagem, idPreparacao, Comando, pErro, pDataExiste)

            ' The output values can be read only after the call returns. Value is an Object, so
            ' each Case compares it by conversion.
            Select Case pErro.Value
                Case 11090
                    r.resType = ArmResult.EnumResultType.error
                    r.resMessage = "Problemas na Integração. Contagem indicada não existe."
                    Erro = 11090
                Case 11091
                    r.resType = ArmResult.EnumResultType.error
                    r.resMessage = "Problemas na Integração." & vbNewLine & "Já foram integradas contagens do artigo com  outra data."
                    ' Only this branch reads the DataExiste output, the date the message refers
                    ' to.
                    DataExistente = pDataExiste.Value
                    Erro = 11091
                Case 0
            End Select

        Catch ex As Exception
            r.resType = ArmResult.EnumResultType.error
            r.resMessage = "Problemas em ContagemIntegrar." & vbNewLine & ex.Message
        End Try
        ContagemIntegrar = r
    End Function

    ''' <summary>
    ''' Writes the final count, unit and warehouse for one count id through a procedure whose return
    ''' value is the affected-row count. Exactly one row means success. Zero means the id was not
    ''' found. More than one is returned as an error, with no undo attempted in this method.
    ''' </summary>
    Public Function ContagemUpdate(Id As Integer, UnidadeContagem As String, contagemfinal As Double, armazem As String) As ArmResult

        Dim numrows As Integer
        Dim r As New ArmResult(ArmResult.EnumResultType.success, "")

        Try
            numrows = gl_dbContexto.velvovo_ARM_InventarioContagem_Upd(Id, UnidadeContagem, contagemfinal, armazem)

            Select Case numrows
                Case 0
                    r.resType = ArmResult.EnumResultType.error
                    r.resMessage = "Problemas em ContagensUpdate na actualização da contagem. Não foi possivel localizar a contagem"
                Case 1
                    'nada
                Case Else
                    'Mais do que uma contagem alterada - Erro Bloqueante
                    r.resType = ArmResult.EnumResultType.error
                    r.resMessage = "Problemas em ContagensUpdate na actualização da contagem. Foi alterada mais do que uma contagem"
            End Select

        Catch ex As Exception
            r.resType = ArmResult.EnumResultType.error
            r.resMessage = "Problemas em ContagensUpdate." & vbNewLine & ex.Message
        End Try
        ContagemUpdate = r

    End Function

    ''' <summary>
    ''' Deletes the count rows whose ids are listed comma-separated in sListaIds, committing them in
    ''' a single SaveChanges so they succeed or fail together. Blank entries are skipped and ids
    ''' with no row are ignored without error. For example, "4,,9" checks ids 4 and 9; if only 9
    ''' exists, just that row is removed and the result is success. A non-numeric entry throws in
    ''' Convert.ToInt64 and goes straight to the catch.
    ''' </summary>
    Public Function ContagemDelete(sListaIds As String) As ArmResult
        Dim r As New ArmResult(ArmResult.EnumResultType.success, "")

        Try
            ' Split of an empty string gives one empty entry. That entry is skipped, so nothing is
            ' saved and the result is success.
            Dim lista As String() = Split(sListaIds, ",")
            Dim i As Integer
            Dim linha As IQueryable(Of brameRel.velvovo_ARM_InvContagem)
            Dim linhaClt As brameRel.velvovo_ARM_InvContagem
            Dim existeRegisto As Boolean = False

            Dim idx As Long = 0
            For i = 0 To lista.Length - 1
                If lista(i).Trim.Length > 0 Then
                    ' Convert.ToInt64 accepts spaces around the digits, so " 9" is read as 9.
                    idx = Convert.ToInt64(lista(i))
                    linha = From it In gl_dbContexto.velvovo_ARM_InvContagem
                            Where it.Id = idx
                            Select it
                    ' Count and FirstOrDefault each send their own query to the database.
                    If linha.Count > 0 Then
                        linhaClt = linha.FirstOrDefault()
                        ' Remove only marks the entity Deleted in the context. Nothing reaches the
                        ' database until the SaveChanges after the loop, which runs only when at
                        ' least one id was found.
                        gl_dbContexto.velvovo_ARM_InvContagem.Remove(linhaClt)
                        existeRegisto = True
                    End If
                End If
            Next
            'grava
            If existeRegisto Then gl_dbContexto.SaveChanges()

        Catch ex As Exception
            ' Removals queued before the failing entry are taken back, so no later save deletes them.
            For Each queued In gl_dbContexto.ChangeTracker.Entries(Of brameRel.velvovo_ARM_InvContagem)().Where(Function(e) e.State = System.Data.Entity.EntityState.Deleted).ToList()
                queued.State = System.Data.Entity.EntityState.Unchanged
            Next
            r.resType = ArmResult.EnumResultType.error
            r.resMessage = "Problemas em ContagemDelete." & vbNewLine & ex.Message

            ' Only the first inner exception is read. SaveChanges errors usually carry the
            ' database message at that level.
            If Not (IsNothing(ex.InnerException)) Then
                r.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If

        End Try
        ContagemDelete = r
    End Function


    ''' <summary>
    ''' Returns every preparation header with no filter or ordering. The entities stay tracked by
    ''' the shared context.
    ''' </summary>
    Public Function PreparacoesHeadersGet() As List(Of brameRel.velvovo_ARM_Inventario_Hdr)
        Dim olista = From it In gl_dbContexto.velvovo_ARM_Inventario_Hdr
                     Select it
        PreparacoesHeadersGet = olista.ToList
    End Function

    ''' <summary>
    ''' Inserts a header through a procedure that returns the new id in the IdHdr output parameter.
    ''' On failure Id keeps the caller's value and the error text carries the first inner exception.
    ''' </summary>
    Public Function Criar(descr As String, datacriacao As Date, Tipo As Integer, ByRef Id As Integer) As ArmResult
        Dim r As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim idlocal As New Objects.ObjectParameter("IdHdr", 0)
        Try

            gl_dbContexto.velvovo_ARM_Inventario_Ins(datacriacao, descr, Tipo, idlocal)

            ' The output Value is an Object and is read only after the procedure call has
            ' returned.
            Id = idlocal.Value

        Catch ex As Exception
            r.resType = ArmResult.EnumResultType.error
            r.resMessage = "Problemas em Criar." & vbNewLine & ex.Message
            If Not (IsNothing(ex.InnerException)) Then
                r.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
        End Try
        Criar = r

    End Function

    ''' <summary>
    ''' Overwrites the creation date, closing date and description of one header, then saves.
    ''' Passing Nothing as DataFecho clears the closing date. A missing header returns "Preparação
    ''' não existe." without touching the database. Because the context is shared, this SaveChanges
    ''' also commits any other changes pending in it.
    ''' </summary>
    Public Function HeaderUpd(idpreparacao As Integer, DataCriacao As Date, DataFecho As Nullable(Of Date), Descricao As String) As ArmResult

        Dim Header As brameRel.velvovo_ARM_Inventario_Hdr = Nothing
        Dim resfinal As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim queryheader As IQueryable(Of brameRel.velvovo_ARM_Inventario_Hdr)
        Dim vResMsg As String = String.Empty
        Try
            ' verifica que o Header ainda existe 
            queryheader = From it In gl_dbContexto.velvovo_ARM_Inventario_Hdr
                          Where it.Id = idpreparacao
                          Select it
            ' The Count test and FirstOrDefault are two round trips. The returned entity is the
            ' tracked one, so editing it is enough for SaveChanges to issue the update.
            If (queryheader.Count > 0) Then

                ' actualiza
                Header = queryheader.FirstOrDefault()
                With Header
                    .DataCriacao = DataCriacao
                    .DataFecho = DataFecho
                    .Descricao = Descricao
                End With
                gl_dbContexto.SaveChanges()

            Else
                resfinal.resType = ArmResult.EnumResultType.error
                resfinal.resMessage = "Preparação não existe."
            End If

        Catch dbEx As DbEntityValidationException
            vResMsg = ""
            ' Builds one block per failing entity: a heading with the entity type and its state,
            ' then each property error as "Property - message|". Blocks are separated by blank
            ' lines.
            For Each validationErrors In dbEx.EntityValidationErrors
                vResMsg &= String.Format("Entity of type {0} in state {1} has the following validation errors:",
                         validationErrors.Entry.Entity.GetType.Name,
                         validationErrors.Entry.State) & vbNewLine
                For Each validationError In validationErrors.ValidationErrors
                    vResMsg &= validationError.PropertyName & " - " & validationError.ErrorMessage & "|"
                Next
                vResMsg &= vbNewLine & vbNewLine
            Next
            ' The refused values are taken back, so later saves on this object are not refused again.
            gl_dbContexto.Entry(Header).CurrentValues.SetValues(gl_dbContexto.Entry(Header).OriginalValues)
            gl_dbContexto.Entry(Header).State = System.Data.Entity.EntityState.Unchanged
            resfinal.resType = ArmResult.EnumResultType.error
            resfinal.resMessage = "Problemas ao alterar preparação. " & vbNewLine & vResMsg
            ' Only validation failures are logged. The general catch below returns its message
            ' without logging.
            mLog.LogInfo(resfinal.resMessage, True)
        Catch ex As Exception
            resfinal.resType = ArmResult.EnumResultType.error
            resfinal.resMessage = "Problemas ao alterar preparação. " & vbNewLine & ex.Message
        End Try
        HeaderUpd = resfinal
    End Function

    ''' <summary>
    ''' Devolve o header indicado.
    ''' </summary>
    ''' <param name="idpreparacao">Identificador do header.</param>
    ''' <returns>Devolve o header indicado.
    ''' </returns>Nothing se não encontrar o header indicado
    ''' <remarks></remarks>
    Public Function HeaderGet(idpreparacao As Integer) As brameRel.velvovo_ARM_Inventario_Hdr
        ' Both queries filter on the same id. The entity returned is attached to the shared
        ' context, so a caller's edits to it are written by the next SaveChanges of any method.
        Dim queryheader = From it In gl_dbContexto.velvovo_ARM_Inventario_Hdr
                          Where it.Id = idpreparacao
                          Select it
        If (queryheader.Count > 0) Then
            HeaderGet = queryheader.FirstOrDefault
        Else
            HeaderGet = Nothing
        End If
    End Function

    ''' <summary>
    '''  Obtem as linhas das preparações. Com quantidades contadas e quantidades em stk na altura.
    ''' </summary>
    ''' <param name="idPreparacao">Identificador da preparação.</param>
    ''' <returns>List(Of brameRel.velvovo_ARM_InventarioLinhas_Get_Result)</returns>
    Public Function PreparacaoLinesGet(idPreparacao As Integer) As List(Of brameRel.velvovo_ARM_InventarioLinhas_Get_Result)
        Dim olista As ObjectResult(Of brameRel.velvovo_ARM_InventarioLinhas_Get_Result)

        olista = gl_dbContexto.velvovo_ARM_InventarioLinhas_Get(idPreparacao)
        ' The procedure result is read once into a list, so the caller can enumerate it again.
        PreparacaoLinesGet = olista.ToList()

    End Function

    ''' <summary>
    '''  Actualiza o preco de custo nas linhas da preparação.
    ''' </summary>
    ''' <param name="idPreparacao">Identificador da preparação.</param>
    ''' <param name="artigo">Artigo para o qual é actualizado o preço de custo.</param>
    ''' <param name="prCusto">Preço de Custo.</param>
    ''' <returns></returns>
    Public Function PreparacaoLinesUpdatePrCustoByArtigo(idPreparacao As Integer, artigo As String, prCusto As Double) As ArmResult

        ' Loads every line of the preparation for that article, sets PrCusto on each and saves
        ' once. When no line matches, SaveChanges still runs and the result is success, so an
        ' article absent from the preparation is not reported. PreparacaoImportarPrcCusto calls
        ' this once per CSV row.
        Dim registo As brameRel.velvovo_ARM_Inventario_Lns = Nothing
        Dim resfinal As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim queryRegisto As IQueryable(Of brameRel.velvovo_ARM_Inventario_Lns)
        Dim linhas As List(Of brameRel.velvovo_ARM_Inventario_Lns)
        Dim vResMsg As String = String.Empty
        Try
            ' Lista de registos afectados..
            queryRegisto = From it In gl_dbContexto.velvovo_ARM_Inventario_Lns
                           Where it.Header_Id = idPreparacao And it.Artigo = artigo
                           Select it

            ' The lines are listed before the loop, so changing them does not disturb the open
            ' query.
            linhas = queryRegisto.ToList()
            For Each registo In linhas
                registo.PrCusto = prCusto
            Next
            ' Commits these price changes together with any other changes pending in the shared
            ' context.
            gl_dbContexto.SaveChanges()

        Catch dbEx As DbEntityValidationException
            vResMsg = ""
            For Each validationErrors In dbEx.EntityValidationErrors
                vResMsg &= String.Format("Entity of type {0} in state {1} has the following validation errors:",
                         validationErrors.Entry.Entity.GetType.Name,
                         validationErrors.Entry.State) & vbNewLine
                For Each validationError In validationErrors.ValidationErrors
                    vResMsg &= validationError.PropertyName & " - " & validationError.ErrorMessage & "|"
                Next
                vResMsg &= vbNewLine & vbNewLine
            Next
            resfinal.resType = ArmResult.EnumResultType.error
            resfinal.resMessage = "Problemas ao alterar preparação. " & vbNewLine & vResMsg
            mLog.LogInfo(resfinal.resMessage, True)
        Catch ex As Exception
            resfinal.resType = ArmResult.EnumResultType.error
            resfinal.resMessage = "Problemas em PreparacaoLinesUpadtePrCustoByArtigo. " & vbNewLine & ex.Message
            If Not (IsNothing(ex.InnerException)) Then
                resfinal.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
        End Try
        PreparacaoLinesUpdatePrCustoByArtigo = resfinal
    End Function

    ''' <summary>
    ''' Turns the preparation lines selected by listIds (passed as-is to the procedures) into
    ''' commercial documents chosen by the header's Tipo, then records the created document keys on
    ''' those lines. Each builder runs only if every earlier step succeeded. On any failure, the
    ''' documents already finalized are deleted through the API, and the text of any failed delete
    ''' is appended to the result. Terminar is called on the normal path and in the catch.
    ''' </summary>
    Public Function PreparacaoLinhasGeraDocumento(idPreparacao As Integer, listIds As String, Datadoc As Date) As ArmResult
        Dim rlocal As New ArmResult(ArmResult.EnumResultType.success, "")

        Try
            Dim Header As brameRel.velvovo_ARM_Inventario_Hdr = Nothing
            Dim olista As ObjectResult(Of brameRel.velvovo_ARM_InventarioLinhasToDoc_Get_Result)
            Dim query As IQueryable(Of brameRel.velvovo_ARM_Parametros)
            Dim param As brameRel.velvovo_ARM_Parametros = Nothing
            Dim lista As List(Of brameRel.velvovo_ARM_InventarioLinhasToDoc_Get_Result)

            ' The keys start with a blank Tipo. A builder fills Tipo, Numero, Serie and Ano only
            ' after finalizing a document, so a blank Tipo later means there is nothing to record
            ' or delete.
            Dim DocZerarStockQuebras As New NextDocumentKey("", 0, 0, 0)
            Dim DocZerarStockSobras As New NextDocumentKey("", 0, 0, 0)
            Dim DocAcerto As New NextDocumentKey("", 0, 0, 0)

            mLog.LogInfo("ConnInventario::PreparacaoLinhasGeraDocumento Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

            ' A missing header skips the API entirely and returns "Preparação inválida.".
            Header = Me.HeaderGet(idPreparacao)
            If Not (IsNothing(Header)) Then

                query = From it In gl_dbContexto.velvovo_ARM_Parametros
                        Select it
                ' First() throws when velvovo_ARM_Parametros has no row. The catch turns that into
                ' an error result before the API is started.
                param = query.First()

                ' The lines for the ids in listIds are fetched once and shared by every builder
                ' below.
                olista = gl_dbContexto.velvovo_ARM_InventarioLinhasToDoc_Get(idPreparacao, listIds)
                lista = olista.ToList()

                ' rlocal now holds the API start result. On error every builder is skipped and the
                ' session has already been ended inside IniciarApi.
                rlocal = IniciarApi()

                ' Zeroing documents are dated one day before Datadoc, and the counted-stock
                ' document is dated Datadoc. A Datadoc on the first of a month gives zeroing
                ' documents on the last day of the previous month.
                Dim dataDocAnterior As Date = Datadoc.AddDays(-1)

                ' Sobras takes the lines with negative ExistenciaArmazem and Quebras those with
                ' positive ExistenciaArmazem, both on the earlier date. The last document carries
                ' the counted quantities on Datadoc.
                Select Case Header.Tipo
                    ' Three documents. The last one is built by InventarioAcertarStocksComSobras
                    ' from the counted quantity plus EntMaisSaidas.
                    Case EnumPreparacaoInventarioTipo.AcertoInventario 'Com Quebras
                        If rlocal.resType = ArmResult.EnumResultType.success Then
                            rlocal = InventarioZerarStocksComSobras(dataDocAnterior, param, lista, DocZerarStockSobras)
                        End If

                        If rlocal.resType = ArmResult.EnumResultType.success Then
                            rlocal = InventarioZerarStocksComQuebras(dataDocAnterior, param, lista, DocZerarStockQuebras)
                        End If

                        If rlocal.resType = ArmResult.EnumResultType.success Then
                            rlocal = InventarioAcertarStocksComSobras(Datadoc, param, lista, DocAcerto)
                        End If

                    ' One document only, built from the counted quantities, with no zeroing
                    ' documents before it.
                    Case EnumPreparacaoInventarioTipo.InventarioInicial 'Sem quebras
                        If rlocal.resType = ArmResult.EnumResultType.success Then
                            rlocal = InventarioInicial(Datadoc, param, lista, DocAcerto)
                        End If

                    ' Same two zeroing documents as AcertoInventario, followed by the document
                    ' InventarioInicial builds from the counted quantities.
                    Case EnumPreparacaoInventarioTipo.InventarioInicialZeraSocks 'Variação entre stk contado e existente
                        If rlocal.resType = ArmResult.EnumResultType.success Then
                            rlocal = InventarioZerarStocksComSobras(dataDocAnterior, param, lista, DocZerarStockSobras)
                        End If

                        If rlocal.resType = ArmResult.EnumResultType.success Then
                            rlocal = InventarioZerarStocksComQuebras(dataDocAnterior, param, lista, DocZerarStockQuebras)
                        End If

                        If rlocal.resType = ArmResult.EnumResultType.success Then
                            rlocal = InventarioInicial(Datadoc, param, lista, DocAcerto)
                        End If

                    ' Any other Tipo builds nothing. If the API started, the result stays success
                    ' and Gerados_Set is still called with the three blank keys.
                    Case Else


                End Select

                If rlocal.resType = ArmResult.EnumResultType.success Then
                    Try
                        ' All three keys are recorded in one procedure call. The DocAcerto key
                        ' holds whichever document the last builder made:
                        ' InventarioAcertarStocksComSobras or InventarioInicial.
                        gl_dbContexto.velvovo_ARM_InventarioLinhasGerados_Set(idPreparacao, listIds, DocAcerto.Tipo, DocAcerto.Numero, DocAcerto.Serie, DocZerarStockQuebras.Tipo, DocZerarStockQuebras.Numero, DocZerarStockQuebras.Serie, DocZerarStockSobras.Tipo, DocZerarStockSobras.Numero, DocZerarStockSobras.Serie)
                    Catch ex As Exception
                        rlocal = New ArmResult(ArmResult.EnumResultType.error, "Problemas em PreparacaoLinhasGeraDocumento." & vbNewLine & ex.Message)
                    End Try
                End If
                ' Deletion runs for any failure, including a Gerados_Set failure after all
                ' documents were finalized. Each key with a non-blank Tipo is deleted in its own
                ' call.
                If rlocal.resType <> ArmResult.EnumResultType.success Then
                    Dim lastError As String = String.Empty
                    If DocZerarStockQuebras.Tipo <> "" Then
                        ' lastError is reused across the three deletes. Each failed delete appends
                        ' the text it returned to the result message.
                        If Not (mNxtApi.NextDocComercialDelete(DocZerarStockQuebras.Tipo, DocZerarStockQuebras.Numero, DocZerarStockQuebras.Serie, DocZerarStockQuebras.Ano, lastError)) Then
                            rlocal.resMessage &= vbNewLine & lastError
                        End If
                    End If
                    If DocZerarStockSobras.Tipo <> "" Then
                        If Not (mNxtApi.NextDocComercialDelete(DocZerarStockSobras.Tipo, DocZerarStockSobras.Numero, DocZerarStockSobras.Serie, DocZerarStockSobras.Ano, lastError)) Then
                            rlocal.resMessage &= vbNewLine & lastError
                        End If
                    End If
                    If DocAcerto.Tipo <> "" Then
                        If Not (mNxtApi.NextDocComercialDelete(DocAcerto.Tipo, DocAcerto.Numero, DocAcerto.Serie, DocAcerto.Ano, lastError)) Then
                            rlocal.resMessage &= vbNewLine & lastError
                        End If
                    End If

                End If
                ' Ends the API session on the normal path, whether the documents were kept or
                ' deleted.
                mNxtApi.Terminar()

            Else
                rlocal.resType = ArmResult.EnumResultType.error
                rlocal.resMessage = "Problemas em PreparacaoLinhasGeraDocumento." & vbNewLine & "Preparação inválida."
                mLog.LogInfo("ConnInventario::PreparacaoLinhasGeraDocumento Erro " & rlocal.resMessage, EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
            End If

        Catch ex As Exception
            rlocal.resType = ArmResult.EnumResultType.error
            rlocal.resMessage = "Problemas em PreparacaoLinhasGeraDocumento." & vbNewLine & ex.Message
            If Not (IsNothing(ex.InnerException)) Then
                rlocal.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            ' When an exception escapes the steps above, the session is ended here instead.
            mNxtApi.Terminar()
            mLog.LogInfo("ConnInventario::PreparacaoLinhasGeraDocumento Erro " & rlocal.resMessage, EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        End Try
        mLog.LogInfo("ConnInventario::PreparacaoLinhasGeraDocumento Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        PreparacaoLinhasGeraDocumento = rlocal
    End Function

    ''' <summary>
    ''' Acerto do preço de custo;
    ''' ler um ficheiro CSV e atribuir o preco de custo ao valor indicado no ficheiro.
    ''' (por regra tem que existir na respectiva preparação)
    ''' </summary>
    ''' <param name="idPreparacao">Identificador da preparação.</param>
    ''' <param name="sCSVfileName">Nome do ficheiro a CSV a processar.</param>
    ''' <returns></returns>
    Public Function PreparacaoImportarPrcCusto(idPreparacao As Integer, sCSVfileName As String) As ArmResult
        ' Reads a two-column CSV (article, cost price) and applies each row through
        ' PreparacaoLinesUpdatePrCustoByArtigo, so every row is saved on its own. The first
        ' DataTable row is skipped, and rows with a blank article or blank price are skipped
        ' silently. The loop stops at the first unparsable price or failed update; rows applied
        ' before that stay saved. A file with no data rows returns success.
        Dim rFinal As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim dtImportado As DataTable = Nothing
        Dim vArtigo As String = String.Empty
        Dim vPrCusto As Double = 0
        Dim vContador As Integer = 0
        Try
            Dim dbCSVReader As New CsvDataReader
            dtImportado = dbCSVReader.ReadCSV(sCSVfileName)
            ' Columns beyond the second are ignored. Fewer than two columns is reported and logged
            ' without reading any row.
            If dtImportado.Columns.Count < 2 Then
                rFinal.resType = ArmResult.EnumResultType.error
                rFinal.resMessage = "Ficheiro a importar com número de colunas (" & dtImportado.Columns.Count.ToString & ") inferior ao previsto (2)."
                mLog.LogInfo("ConnInventario::PreparacaoImportarPrcCusto Erro " & rFinal.resMessage, EventLogEntryType.Information, 0, True)
            Else
                For Each linha As DataRow In dtImportado.Rows
                    vContador += 1
                    If vContador > 1 Then 'Ignora o cabeçalho
                        ' And evaluates both sides. That is harmless here because at least two
                        ' columns were checked above.
                        If linha(0).ToString().Trim <> "" And linha(1).ToString().Trim <> "" Then
                            vArtigo = linha(0).ToString().Trim
                            ' TryParse uses the current culture's number format, so the file's
                            ' decimal separator must match it.
                            If Double.TryParse(linha(1).ToString().Trim, vPrCusto) Then
                                ' rFinal is replaced by each call, so after a full run it holds
                                ' the last row's result.
                                rFinal = Me.PreparacaoLinesUpdatePrCustoByArtigo(idPreparacao, vArtigo, vPrCusto)
                                If rFinal.resType = ArmResult.EnumResultType.error Then
                                    Exit For
                                End If
                            Else
                                rFinal.resType = ArmResult.EnumResultType.error
                                rFinal.resMessage = "Problemas em ConnInventario::PreparacaoImportarPrcCusto." & vbNewLine & "Preço inválido para o artigo " & vArtigo & " na linha " & vContador.ToString()
                                mLog.LogInfo(rFinal.resMessage, EventLogEntryType.Information, 0, True)
                                Exit For
                            End If
                        End If
                    End If
                Next

            End If

        Catch ex As Exception
            rFinal.resType = ArmResult.EnumResultType.error
            rFinal.resMessage = "Problemas em PreparacaoImportarPrcCusto." & vbNewLine & ex.Message
            If Not (IsNothing(ex.InnerException)) Then
                rFinal.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo("ConnInventario::PreparacaoImportarPrcCusto Erro " & rFinal.resMessage, EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        End Try
        PreparacaoImportarPrcCusto = rFinal
    End Function

#End Region


#Region " Private "

    ''' <summary>
    ''' Builds one document from the Quebra* parameters, with one line for every preparation line
    ''' whose ExistenciaArmazem is above zero. The line quantity is that stock and the price is
    ''' PrCusto, or 0 when it is Nothing. For example, stock 7 gives a line of 7, while -2 or
    ''' Nothing gives no line. Unlike the other three builders, this one does not clear DocCriado on
    ''' entry.
    ''' </summary>
    Private Function InventarioZerarStocksComQuebras(Datadoc As Date, param As brameRel.velvovo_ARM_Parametros, LnsPrep As List(Of brameRel.velvovo_ARM_InventarioLinhasToDoc_Get_Result), DocCriado As NextDocumentKey) As ArmResult

        Dim rlocal As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim Doc As Object = Nothing
        Dim linha As Object = Nothing
        Dim MsgError As String = ""

        mLog.LogInfo("ConnInventario::InventarioZerarStocksComQuebras Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        Try

            ' Doc and linha are Object, so every member used on them is bound at run time. A
            ' member the API object lacks fails only when reached, and the catch reports it.
            Doc = mNxtApi.NextDocComercialAlocar
            If Not (IsNothing(Doc)) Then
                With Doc.Cab
                    .TipoDocumento = param.QuebraTpDoc
                    .Sector = param.QuebraSector
                    .Serie = param.QuebraSerie
                    .Terceiro = param.QuebraSector
                    ' The date goes to the API as text in day-month-year form.
                    .Data = Format(Datadoc, "dd-MM-yyyy")
                    .Moeda = mNxtApi.ParAplMoedaNacional
                    .IvaIncluido = 0
                    .RegimeIva = mNxtApi.ParAplRegIvaNacional
                    .TipoPreco = 6
                End With
                ' validar runs after the header fields are set and before any line is added.
                Doc.validar()
            Else
                rlocal.resType = ArmResult.EnumResultType.error
                rlocal.resMessage = "Problemas em InventarioZerarStocksComQuebras Cabeçalho." & vbNewLine & "Não foi possivel alocar Documento Comercial"
            End If

            Dim lastindex As Integer = 0

            Dim lin As brameRel.velvovo_ARM_InventarioLinhasToDoc_Get_Result = Nothing
            Dim qtdlin As Double = 0
            If rlocal.resType = ArmResult.EnumResultType.success Then
                For Each lin In LnsPrep
                    qtdlin = IIf(IsNothing(lin.ExistenciaArmazem), 0, lin.ExistenciaArmazem)
                    If qtdlin > 0 Then
                        linha = mNxtApi.NextDocComercialLinhaAlocar
                        If Not (IsNothing(linha)) Then
                            linha.TipoDeLinha = 1 'Linha de artigo
                            linha.Artigo = lin.Artigo
                            linha.Armazem = lin.Armazem
                            ' SugereValoresLin fills the line's defaults first. Price and
                            ' quantities are assigned after it, so they replace whatever it
                            ' suggested.
                            Doc.SugereValoresLin(linha, True, True, True, False, True, False, True)
                            linha.PrecoUnitario = IIf(IsNothing(lin.PrCusto), 0, lin.PrCusto)
                            linha.PrecoUnitarioIntroduzido = IIf(IsNothing(lin.PrCusto), 0, lin.PrCusto)
                            linha.Quantidade = qtdlin
                            linha.QuantidadeOrigem = qtdlin
                            lastindex = Doc.AdicionaLinha(linha)
                            ' Each line object is released right after it is added, and the next
                            ' iteration allocates a fresh one.
                            mNxtApi.NextDocumentoLibertaObjecto(linha)
                        Else
                            rlocal.resType = ArmResult.EnumResultType.error
                            rlocal.resMessage = "Problemas em InventarioZerarStocksComQuebras Linhas." & vbNewLine & "Não foi possivel alocar linha de Documento Comercial"
                            Exit For
                        End If
                    End If
                Next
            Else
                'nada
            End If

            If rlocal.resType = ArmResult.EnumResultType.success Then
                ' A document with no lines is never finalized, so DocCriado is not filled and
                ' nothing is recorded or deleted for it.
                If Doc.Linhas.Count > 0 Then
                    ' On success the year, number, series and type of the new document go into
                    ' DocCriado. The caller uses them for Gerados_Set or for deletion.
                    If mNxtApi.NextDocComercialFinalizar(Doc, 1, True, False, MsgError) Then
                        ' devolvido com sucesso
                        DocCriado.Ano = Doc.Cab.Ano
                        DocCriado.Numero = Doc.Cab.NossoNoDocumento
                        DocCriado.Serie = Convert.ToInt32(Doc.Cab.Serie)
                        DocCriado.Tipo = Doc.Cab.TipoDocumento
                    Else
                        rlocal.resType = ArmResult.EnumResultType.error
                        rlocal.resMessage = MsgError
                    End If
                End If
            Else
                'nada
            End If

        Catch ex As Exception
            rlocal.resType = ArmResult.EnumResultType.error
            rlocal.resMessage = "Problemas em InventarioZerarStocksComQuebras." & vbNewLine & ex.Message
            If Not (IsNothing(ex.InnerException)) Then
                rlocal.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo("ConnInventario::InventarioZerarStocksComQuebras Erro " & rlocal.resMessage, EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Finally
            ' Runs on every path, so NextDocumentoLibertaObjecto also receives Doc when the
            ' allocation returned Nothing.
            mNxtApi.NextDocumentoLibertaObjecto(Doc)
        End Try

        mLog.LogInfo("ConnInventario::InventarioZerarStocksComQuebras Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        InventarioZerarStocksComQuebras = rlocal

    End Function

    ''' <summary>
    ''' Same flow as the breakage builder, but it uses the Sobra* parameters and only the lines
    ''' whose ExistenciaArmazem is below zero. Those are entered as positive quantities: -4 becomes
    ''' a line of 4, while 0, positive values or Nothing give no line. DocCriado is cleared first,
    ''' so a run with no qualifying line leaves Tipo blank.
    ''' </summary>
    Private Function InventarioZerarStocksComSobras(Datadoc As Date, param As brameRel.velvovo_ARM_Parametros, LnsPrep As List(Of brameRel.velvovo_ARM_InventarioLinhasToDoc_Get_Result), DocCriado As NextDocumentKey) As ArmResult

        Dim rlocal As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim Doc As Object = Nothing
        Dim linha As Object = Nothing
        Dim MsgError As String = ""

        mLog.LogInfo("ConnInventario::InventarioZerarStocksComSobras Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        DocCriado.Ano = 0
        DocCriado.Numero = 0
        DocCriado.Serie = 0
        DocCriado.Tipo = ""

        Try

            Doc = mNxtApi.NextDocComercialAlocar
            If Not (IsNothing(Doc)) Then
                With Doc.Cab
                    .TipoDocumento = param.SobraTpDoc
                    .Sector = param.SobraSector
                    .Serie = param.SobraSerie
                    .Terceiro = param.SobraSector
                    .Data = Format(Datadoc, "dd-MM-yyyy")
                    .Moeda = mNxtApi.ParAplMoedaNacional
                    .IvaIncluido = 0
                    .RegimeIva = mNxtApi.ParAplRegIvaNacional
                    .TipoPreco = 6
                End With
                Doc.validar()
            Else
                rlocal.resType = ArmResult.EnumResultType.error
                rlocal.resMessage = "Problemas em InventarioZerarStocksComSobras Cabeçalho." & vbNewLine & "Não foi possivel alocar Documento Comercial"
            End If

            Dim lastindex As Integer = 0
            Dim lin As brameRel.velvovo_ARM_InventarioLinhasToDoc_Get_Result = Nothing
            Dim qtdlin As Double = 0
            If rlocal.resType = ArmResult.EnumResultType.success Then
                For Each lin In LnsPrep
                    qtdlin = IIf(IsNothing(lin.ExistenciaArmazem), 0, lin.ExistenciaArmazem)
                    If qtdlin < 0 Then
                        linha = mNxtApi.NextDocComercialLinhaAlocar
                        If Not (IsNothing(linha)) Then
                            linha.TipoDeLinha = 1 'Linha de artigo
                            linha.Artigo = lin.Artigo
                            linha.Armazem = lin.Armazem
                            Doc.SugereValoresLin(linha, True, True, True, False, True, False, True)
                            linha.PrecoUnitario = IIf(IsNothing(lin.PrCusto), 0, lin.PrCusto)
                            linha.PrecoUnitarioIntroduzido = IIf(IsNothing(lin.PrCusto), 0, lin.PrCusto)
                            ' Math.Abs turns the negative stock into the positive quantity the
                            ' document line carries.
                            qtdlin = Math.Abs(qtdlin)
                            linha.Quantidade = qtdlin
                            linha.QuantidadeOrigem = qtdlin
                            lastindex = Doc.AdicionaLinha(linha)
                            mNxtApi.NextDocumentoLibertaObjecto(linha)
                        Else
                            rlocal.resType = ArmResult.EnumResultType.error
                            rlocal.resMessage = "Problemas em InventarioZerarStocksComSobras Linhas." & vbNewLine & "Não foi possivel alocar linha de Documento Comercial"
                            Exit For
                        End If
                    End If
                Next
            Else
                'nada
            End If

            If rlocal.resType = ArmResult.EnumResultType.success Then
                If Doc.Linhas.Count > 0 Then
                    If mNxtApi.NextDocComercialFinalizar(Doc, 1, True, False, MsgError) Then
                        ' devolvido com sucesso
                        DocCriado.Ano = Doc.Cab.Ano
                        DocCriado.Numero = Doc.Cab.NossoNoDocumento
                        DocCriado.Serie = Convert.ToInt32(Doc.Cab.Serie)
                        DocCriado.Tipo = Doc.Cab.TipoDocumento
                    Else
                        rlocal.resType = ArmResult.EnumResultType.error
                        rlocal.resMessage = MsgError
                    End If
                End If
            Else
                'nada
            End If

        Catch ex As Exception
            rlocal.resType = ArmResult.EnumResultType.error
            rlocal.resMessage = "Problemas em InventarioZerarStocksComSobras." & vbNewLine & ex.Message
            If Not (IsNothing(ex.InnerException)) Then
                rlocal.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo("ConnInventario::InventarioZerarStocksComSobras Erro " & rlocal.resMessage, EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Finally
            mNxtApi.NextDocumentoLibertaObjecto(Doc)
        End Try

        mLog.LogInfo("ConnInventario::InventarioZerarStocksComSobras Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        InventarioZerarStocksComSobras = rlocal

    End Function

    ''' <summary>
    ''' Builds the adjustment document from the Sobra* parameters with TipoPreco 4. Each line's
    ''' quantity is the absolute value of ArmContagem plus EntMaisSaidas, with Nothing read as 0.
    ''' Counted 10 with EntMaisSaidas -3 gives 7; counted 2 with -5 gives 3, because the sign is
    ''' dropped. Lines whose sum is 0 are left out. DocCriado is cleared first.
    ''' </summary>
    Private Function InventarioAcertarStocksComSobras(Datadoc As Date, param As brameRel.velvovo_ARM_Parametros, LnsPrep As List(Of brameRel.velvovo_ARM_InventarioLinhasToDoc_Get_Result), DocCriado As NextDocumentKey) As ArmResult

        Dim rlocal As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim Doc As Object = Nothing
        Dim linha As Object = Nothing
        Dim MsgError As String = ""

        mLog.LogInfo("ConnInventario::InventarioAcertarStocksComSobras Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        DocCriado.Ano = 0
        DocCriado.Numero = 0
        DocCriado.Serie = 0
        DocCriado.Tipo = ""

        Try

            Doc = mNxtApi.NextDocComercialAlocar
            If Not (IsNothing(Doc)) Then
                With Doc.Cab
                    .TipoDocumento = param.SobraTpDoc
                    .Sector = param.SobraSector
                    .Serie = param.SobraSerie
                    .Terceiro = param.SobraSector
                    .Data = Format(Datadoc, "dd-MM-yyyy")
                    .Moeda = mNxtApi.ParAplMoedaNacional
                    .IvaIncluido = 0
                    .RegimeIva = mNxtApi.ParAplRegIvaNacional
                    .TipoPreco = 4
                End With
                Doc.validar()
            Else
                rlocal.resType = ArmResult.EnumResultType.error
                rlocal.resMessage = "Problemas em InventarioAcertarStocksComSobras Cabeçalho." & vbNewLine & "Não foi possivel alocar Documento Comercial"
            End If

            Dim lastindex As Integer = 0
            Dim lin As brameRel.velvovo_ARM_InventarioLinhasToDoc_Get_Result = Nothing
            Dim qtdlin As Double = 0
            Dim EntMaisSaidas As Double = 0
            If rlocal.resType = ArmResult.EnumResultType.success Then
                For Each lin In LnsPrep
                    'Quantidade a acerta nno stk
                    EntMaisSaidas = 0
                    ' EntMaisSaidas is reset for every line, so a Nothing value adds 0 rather than
                    ' the previous line's figure.
                    If IsNothing(lin.EntMaisSaidas) Then
                        'nada
                    Else
                        EntMaisSaidas = lin.EntMaisSaidas
                    End If
                    qtdlin = IIf(IsNothing(lin.ArmContagem), 0, lin.ArmContagem) + EntMaisSaidas
                    qtdlin = Math.Abs(qtdlin)

                    If qtdlin = 0 Then
                        'nada
                    Else
                        linha = mNxtApi.NextDocComercialLinhaAlocar
                        If Not (IsNothing(linha)) Then
                            If lin.ExistenciaArmazem = 0 Then
                                linha.Artigo = linha.Artigo
                            End If
                            linha.TipoDeLinha = 1 'Linha de artigo
                            linha.Artigo = lin.Artigo
                            linha.Armazem = lin.Armazem
                            Doc.SugereValoresLin(linha, True, True, True, False, True, False, True)
                            linha.PrecoUnitario = IIf(IsNothing(lin.PrCusto), 0, lin.PrCusto)
                            linha.PrecoUnitarioIntroduzido = IIf(IsNothing(lin.PrCusto), 0, lin.PrCusto)
                            linha.Quantidade = qtdlin
                            linha.QuantidadeOrigem = qtdlin
                            lastindex = Doc.AdicionaLinha(linha)
                            mNxtApi.NextDocumentoLibertaObjecto(linha)
                        Else
                            rlocal.resType = ArmResult.EnumResultType.error
                            rlocal.resMessage = "Problemas em InventarioAcertarStocksComSobras Linhas." & vbNewLine & "Não foi possivel alocar linha de Documento Comercial"
                            Exit For
                        End If
                    End If
                Next
            Else
                'nada
            End If

            If rlocal.resType = ArmResult.EnumResultType.success Then
                If Doc.Linhas.Count > 0 Then
                    If mNxtApi.NextDocComercialFinalizar(Doc, 1, True, False, MsgError) Then
                        ' devolvido com sucesso
                        DocCriado.Ano = Doc.Cab.Ano
                        DocCriado.Numero = Doc.Cab.NossoNoDocumento
                        DocCriado.Serie = Convert.ToInt32(Doc.Cab.Serie)
                        DocCriado.Tipo = Doc.Cab.TipoDocumento
                    Else
                        rlocal.resType = ArmResult.EnumResultType.error
                        rlocal.resMessage = MsgError
                    End If
                End If
            Else
                'nada
            End If

        Catch ex As Exception
            rlocal.resType = ArmResult.EnumResultType.error
            rlocal.resMessage = "Problemas em InventarioAcertarStocksComSobras." & vbNewLine & ex.Message
            If Not (IsNothing(ex.InnerException)) Then
                rlocal.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo("ConnInventario::InventarioAcertarStocksComSobras Erro " & rlocal.resMessage, EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Finally
            mNxtApi.NextDocumentoLibertaObjecto(Doc)
        End Try

        mLog.LogInfo("ConnInventario::InventarioAcertarStocksComSobras Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        InventarioAcertarStocksComSobras = rlocal

    End Function

    ''' <summary>
    ''' Builds one document from the Inventario* parameters with TipoPreco 0, one line per
    ''' preparation line with a non-zero ArmContagem. The quantity is the absolute count: -6 gives
    ''' 6, while 0 or Nothing gives no line. ExistenciaArmazem is not read here. DocCriado is
    ''' cleared first.
    ''' </summary>
    Private Function InventarioInicial(Datadoc As Date, param As brameRel.velvovo_ARM_Parametros, LnsPrep As List(Of brameRel.velvovo_ARM_InventarioLinhasToDoc_Get_Result), DocCriado As NextDocumentKey) As ArmResult

        Dim rlocal As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim Doc As Object = Nothing
        Dim linha As Object = Nothing
        Dim MsgError As String = ""

        mLog.LogInfo("ConnInventario::InventarioInicial Inicio", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        DocCriado.Ano = 0
        DocCriado.Numero = 0
        DocCriado.Serie = 0
        DocCriado.Tipo = ""

        Try

            Doc = mNxtApi.NextDocComercialAlocar
            If Not (IsNothing(Doc)) Then
                With Doc.Cab
                    .TipoDocumento = param.InventarioTpDoc
                    .Sector = param.InventarioSector
                    .Serie = param.InventarioSerie
                    .Terceiro = param.InventarioSector
                    .Data = Format(Datadoc, "dd-MM-yyyy")
                    .Moeda = mNxtApi.ParAplMoedaNacional
                    .IvaIncluido = 0
                    .RegimeIva = mNxtApi.ParAplRegIvaNacional
                    .TipoPreco = 0
                End With
                Doc.validar()
            Else
                rlocal.resType = ArmResult.EnumResultType.error
                rlocal.resMessage = "Problemas em InventarioInicial Cabeçalho." & vbNewLine & "Não foi possivel alocar Documento Comercial"
            End If

            Dim lastindex As Integer = 0
            Dim lin As brameRel.velvovo_ARM_InventarioLinhasToDoc_Get_Result = Nothing
            Dim qtdlin As Double = 0
            If rlocal.resType = ArmResult.EnumResultType.success Then
                For Each lin In LnsPrep
                    qtdlin = IIf(IsNothing(lin.ArmContagem), 0, lin.ArmContagem)
                    qtdlin = Math.Abs(qtdlin)
                    If qtdlin = 0 Then
                        'nada
                    Else
                        linha = mNxtApi.NextDocComercialLinhaAlocar
                        If Not (IsNothing(linha)) Then
                            linha.TipoDeLinha = 1 'Linha de artigo
                            linha.Artigo = lin.Artigo
                            linha.Armazem = lin.Armazem
                            Doc.SugereValoresLin(linha, True, True, True, False, True, False, True)
                            linha.PrecoUnitario = IIf(IsNothing(lin.PrCusto), 0, lin.PrCusto)
                            linha.PrecoUnitarioIntroduzido = IIf(IsNothing(lin.PrCusto), 0, lin.PrCusto)
                            linha.Quantidade = qtdlin
                            linha.QuantidadeOrigem = qtdlin
                            lastindex = Doc.AdicionaLinha(linha)
                            mNxtApi.NextDocumentoLibertaObjecto(linha)
                        Else
                            rlocal.resType = ArmResult.EnumResultType.error
                            rlocal.resMessage = "Problemas em InventarioInicial Linhas." & vbNewLine & "Não foi possivel alocar linha de Documento Comercial"
                            Exit For
                        End If
                    End If
                Next
            Else
                'nada
            End If

            If rlocal.resType = ArmResult.EnumResultType.success Then
                If Doc.Linhas.Count > 0 Then
                    If mNxtApi.NextDocComercialFinalizar(Doc, 1, True, False, MsgError) Then
                        ' devolvido com sucesso
                        DocCriado.Ano = Doc.Cab.Ano
                        DocCriado.Numero = Doc.Cab.NossoNoDocumento
                        DocCriado.Serie = Convert.ToInt32(Doc.Cab.Serie)
                        DocCriado.Tipo = Doc.Cab.TipoDocumento
                    Else
                        rlocal.resType = ArmResult.EnumResultType.error
                        rlocal.resMessage = MsgError
                    End If
                End If
            Else
                'nada
            End If

        Catch ex As Exception
            rlocal.resType = ArmResult.EnumResultType.error
            rlocal.resMessage = "Problemas em InventarioInicial." & vbNewLine & ex.Message
            If Not (IsNothing(ex.InnerException)) Then
                rlocal.resMessage &= vbNewLine & "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo("ConnInventario::InventarioInicial Erro " & rlocal.resMessage, EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))
        Finally
            mNxtApi.NextDocumentoLibertaObjecto(Doc)
        End Try

        mLog.LogInfo("ConnInventario::InventarioInicial Fim", EventLogEntryType.Information, 0, (mSettings.TipoLog = Settings.EnumTipoLog.EmDebug))

        InventarioInicial = rlocal

    End Function

    ''' <summary>
    ''' Inicialização da API.
    ''' </summary>
    ''' <returns>ArmResult com resultado de inicialização.</returns>
    ''' <remarks></remarks>
    Private Function IniciarApi() As ArmResult
        ' Starts the API session with the paths, company and credentials from settings. A non-zero
        ' return means failure: the diagnostic message is fetched, the session is ended, and the
        ' error carries that message, so the caller skips every builder. An exception is logged
        ' and returned without calling Terminar.
        Dim rlocal As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim res As Long = 0
        Dim diagRes As Long = 0
        Dim diagMsg As String = ""

        Try
            res = mNxtApi.IniciarApi(mSettings.NxtPercursoNextWin, mSettings.NxtPercursoLog, mSettings.NxtEmpresa, mSettings.NxtUser, mSettings.NxtPassWord)

            If res <> 0 Then
                ' diagRes receives the diagnostic code but only diagMsg goes into the result
                ' message.
                mNxtApi.LoadNextErrorFromDiagnostico(diagRes, diagMsg)
                mNxtApi.Terminar()
                rlocal.resType = ArmResult.EnumResultType.error
                rlocal.resMessage = "Não foi possivel inicializar Next API. " & diagMsg
            End If

        Catch ex As Exception
            rlocal.resType = ArmResult.EnumResultType.error
            rlocal.resMessage = "Erro em IniciarApi. " & ex.Message
            mLog.LogInfo(rlocal.resMessage, True)
        End Try
        IniciarApi = rlocal
    End Function

#End Region


End Class
