' Wraps a late-bound COM business-management API. It starts and ends a login session, creates and
' releases its objects, and reads, deletes, validates, inserts and finalizes commercial documents
' through them. Every COM object is created by CreateNextApiObject, which maps a "Library.Class"
' name to the library for the configured version and retries. IniciarApi must succeed before the
' parameter properties or the document helpers are used. Terminar, which Dispose also calls, ends
' the session. A record lock on a file in the settings log folder acts as a cross-process
' semaphore: Semaforo_SetRed opens and locks the file, Semaforo_SetGreen unlocks and closes it,
' and the two share the handle mFileHndl.
Imports System.Runtime.InteropServices
Imports System.Xml
Imports System.Xml.Linq
Public Class NextGcoApi
    Implements IDisposable
    ''' <summary>
    ''' ProgID library prefixes; CreateNextApiObject picks one of these by mVersao and puts it in
    ''' place of whatever prefix the caller passed.
    ''' </summary>
    Private Const cSageAPINameV1 = "SageApiNextPlus"
    Private Const cSageAPINameV2 = "SAGENGCOAPI"
    Private Const cSageAPINameV2016 = "SAGEBGCOAPI10"
    Private Const cSageAPINameV100C = "SAGE1GCOAPI10"
    Private Const cSageAPINameV100C2022 = "SAGE1GCOAPI30"
    ''' <summary>
    ''' Lock file name; each constructor appends it to the settings log path to build mFileName.
    ''' </summary>
    Private Const cFileName = "velvovoNxtTransito.VELVOVO"
    Private mFileName As String = ""
    ''' <summary>
    ''' File number from FreeFile, set by Semaforo_SetRed and reused by Semaforo_SetGreen and
    ''' Semaforo_Close, so those two only act on a file that SetRed opened.
    ''' </summary>
    Private mFileHndl As Integer
    ''' <summary>
    ''' Session object, created and started by IniciarApi and released by Terminar.
    ''' </summary>
    Private mNxtApi As Object = Nothing
    ''' <summary>
    ''' Application-parameters object, created only after the session starts; the ParApl properties
    ''' read it late-bound, so they throw while it is Nothing.
    ''' </summary>
    Private mNxtParAplicacao As Object = Nothing
    ''' <summary>
    ''' Keeps IniciarApi from starting a second session and keeps Terminar from ending one that
    ''' never started.
    ''' </summary>
    Private mInitialized As Boolean = False
    Private disposed As Boolean = False

    Private mSettings As Settings = Nothing
    Private mLog As WinLogger = Nothing
    ''' <summary>
    ''' Folder given to IniciarApi for the API log; LoadNextErrorFromDiagnostico appends the XML
    ''' file name straight onto it, so it needs a trailing separator.
    ''' </summary>
    Private mPercNxtLog As String = ""
    Private mVersao As VersoesGestaoEmpresarial
    ''' <summary>
    ''' Builds its own settings and logger and points the logger at the settings log path; like the
    ''' other constructors, it defaults to the GE_CEM2022 libraries.
    ''' </summary>
    Public Sub New()
        mSettings = New Settings
        mLog = New WinLogger("velvovoNextTrace")
        mLog.PercursoLog = mSettings.NxtPercursoLog
        mFileName = mSettings.NxtPercursoLog
        ' The lock file name is added to the settings log path with exactly one backslash between
        ' them. For example, "C:\Logs" and "C:\Logs\" both give
        ' "C:\Logs\velvovoNxtTransito.VELVOVO".
        If Right(mFileName, 1) = "\" Then
            mFileName = mFileName + cFileName
        Else
            mFileName = mFileName + "\" + cFileName
        End If
        VersaoGestaoEmpresarial = VersoesGestaoEmpresarial.GE_CEM2022
    End Sub

    ''' <summary>
    ''' Uses the caller's logger as given, without changing its log path.
    ''' </summary>
    Public Sub New(log As WinLogger)
        mSettings = New Settings
        mLog = log
        mFileName = mSettings.NxtPercursoLog
        If Right(mFileName, 1) = "\" Then
            mFileName = mFileName + cFileName
        Else
            mFileName = mFileName + "\" + cFileName
        End If
        VersaoGestaoEmpresarial = VersoesGestaoEmpresarial.GE_CEM2022
    End Sub

    ''' <summary>
    ''' Keeps the caller's logger and settings objects; the ByRef parameters are never reassigned.
    ''' </summary>
    Public Sub New(ByRef Log As WinLogger, ByRef sett As Settings)
        mSettings = sett
        mLog = Log
        mFileName = mSettings.NxtPercursoLog
        If Right(mFileName, 1) = "\" Then
            mFileName = mFileName + cFileName
        Else
            mFileName = mFileName + "\" + cFileName
        End If
        VersaoGestaoEmpresarial = VersoesGestaoEmpresarial.GE_CEM2022
    End Sub

    ''' <summary>
    ''' With disposing True the COM session is ended through Terminar; with False it only logs and
    ''' leaves the session alone. disposed is set either way, so later calls do nothing.
    ''' </summary>
    Protected Overridable Overloads Sub Dispose(disposing As Boolean)
        If Not Me.disposed Then
            If disposing Then
                Me.Terminar()
            Else
                mLog.LogInfo("NextGcoApi::Dispose com disposing=false, isto é não termina, mas com mInitialized=" & Me.mInitialized.ToString, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
            End If
        End If
        Me.disposed = True
    End Sub

    ''' <summary>
    ''' Ends the session and suppresses finalization, since the cleanup has already run.
    ''' </summary>
    Public Overloads Sub Dispose() Implements IDisposable.Dispose
        Me.Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

#Region " Enumeradores "
    ''' <summary>
    ''' Selects which COM library and base class CreateNextApiObject uses.
    ''' </summary>
    Public Enum VersoesGestaoEmpresarial
        GE_Next
        GE_BUSINESS
        GE_CEM
        GE_CEM2022
    End Enum
    Public Enum NextOrigemDocumento
        NaoIndicado
        NaoAplicavel
        Finalizado
        Preparacao
    End Enum
#End Region
#Region " Propriedades "
    ''' <summary>
    ''' Set this before IniciarApi; CreateNextApiObject reads mVersao at each creation, so a change
    ''' affects only objects created afterwards.
    ''' </summary>
    Public Property VersaoGestaoEmpresarial As VersoesGestaoEmpresarial
        Get
            Return mVersao
        End Get
        Set(value As VersoesGestaoEmpresarial)
            mVersao = value
        End Set
    End Property
    ''' <summary>
    ''' Read late-bound from the parameters object, so it needs a successful IniciarApi.
    ''' </summary>
    Public ReadOnly Property ParAplMoedaNacional() As String
        Get
            Return mNxtParAplicacao.MoedaNacional
        End Get
    End Property
    Public ReadOnly Property ParAplRegIvaNacional() As String
        Get
            Return mNxtParAplicacao.RegIvaNacional

        End Get
    End Property

#End Region

    '******************************************************************************************************************************************
    '* METODOS DE API
    '******************************************************************************************************************************************
    Public Function IniciarApi(ByVal sPercWin As String, ByVal sFlLog As String, ByVal sEmp As String, ByVal sLogin As String, ByVal sPassword As String) As Long
        ' Returns 0 on success or when a session is already open, 1 when both login attempts fail
        ' or an exception occurs, 2 when the parameters object cannot be created, and 3 when the
        ' base object cannot be allocated.
        Dim sMsgErro As String = ""
        Dim lRetorno As Long = 0
        Dim lErroNumero As Long
        Dim sErroTexto As String = ""
        Dim sCurUser As String = ""
        ' The password is masked so credentials never reach the log.
        mLog.LogInfo("## NGCOAPI ## INICIAR INI: PercWin <" & sPercWin & "> PercLog <" & sFlLog & "> Empresa <" & sEmp &
                      "> User <" & sLogin & "> Password <****>", EventLogEntryType.Warning, 9998, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        sCurUser = sLogin

        IniciarApi = 0
        If mInitialized = False Then
            mNxtApi = CreateNextApiObject("SageNGCOApi.BaseNext")
            If IsNothing(mNxtApi) = False Then
                Try
                    'Inicia a API
                    mPercNxtLog = sFlLog
                    mNxtApi.PercLOG = sFlLog
                    mNxtApi.PercIni = sPercWin
                    mNxtApi.Empresa = sEmp
                    mNxtApi.Login = sCurUser
                    mNxtApi.Password = sPassword
                    ' Iniciar returns 0 on success; any other value triggers one retry.
                    lRetorno = mNxtApi.Iniciar
                    If lRetorno <> 0 Then
                        'Try again
                        LoadNextErrorFromDiagnostico(lErroNumero, sErroTexto)
                        mLog.LogInfo("Next Api Iniciar Erro ao iniciar 1ª tentativa : " & sErroTexto & " para o utilizador " & sCurUser, EventLogEntryType.Warning, 0, True)
                        ' After a 3-second pause the retry logs in with the alternate user and
                        ' password from the settings instead of the caller's credentials.
                        Threading.Thread.Sleep(3000)
                        If IsNothing(mNxtApi) = False Then
                            mNxtApi.PercLOG = sFlLog
                            mNxtApi.PercIni = sPercWin
                            mNxtApi.Empresa = sEmp
                            mNxtApi.Password = mSettings.NxtPassWordAlt
                            mNxtApi.Login = mSettings.NxtUserAlt
                            ' sCurUser follows the credentials actually tried, so the closing log
                            ' line names the user of the last attempt.
                            sCurUser = mSettings.NxtUserAlt
                            lRetorno = mNxtApi.Iniciar
                            If lRetorno <> 0 Then
                                LoadNextErrorFromDiagnostico(lErroNumero, sErroTexto)
                                mLog.LogInfo("Next Api Iniciar Erro ao iniciar 2ª tentativa : " & sErroTexto & " para o utilizador " & sCurUser, EventLogEntryType.Warning, 0, True)
                            Else
                                mLog.LogInfo("Next Api Iniciar OK 2ª tentativa : para o utilizador " & sCurUser, EventLogEntryType.Warning, 0, True)
                            End If
                        End If

                    Else
                        mLog.LogInfo("Next Api Iniciar OK 1ª tentativa : para o utilizador " & sCurUser, EventLogEntryType.Warning, 0, True)
                    End If


                    ' On failure the base object is released and cleared, so the next IniciarApi
                    ' call starts from a fresh object.
                    If lRetorno <> 0 Then
                        If IsNothing(mNxtApi) = False Then
                            releaseObject(mNxtApi)
                        End If
                        mNxtApi = Nothing
                        mInitialized = False
                        IniciarApi = 1
                        sMsgErro = "Não foi possivel iniciar a API"
                    Else
                        '*********************************************************************************
                        ' * ALOCAR e INICIALIZAR OBJECTO PARA PARAMETROS DA APLICAÇÃO
                        '*********************************************************************************
                        mNxtParAplicacao = CreateNextApiObject("SageNGCOApi.ParametrosAplicacao") '*******  SAGE API - Inicializa componente ******************************************************************
                        ' Without the parameters object the session is ended and released, and
                        ' mInitialized stays False.
                        If IsNothing(mNxtParAplicacao) Then
                            mNxtApi.Terminar()
                            releaseObject(mNxtApi)
                            mNxtApi = Nothing
                            IniciarApi = 2
                            sMsgErro = "Não foi possivel iniciar a Parametros da Aplicãção da API"

                        Else
                            mInitialized = True
                        End If
                    End If

                Catch ex As Exception
                    mLog.LogInfo("Next Api erro " & ex.Message, EventLogEntryType.Error, 0, True)
                    sMsgErro = "Erro na inicialização da API : " & ex.Message
                    ' An exception also returns 1; the message is logged below with the other
                    ' errors.
                    IniciarApi = 1
                End Try

            Else
                IniciarApi = 3
                sMsgErro = "Não foi possivel alocar Basenext"
            End If
        End If
        ' One summary line per call: at error level for any nonzero code, otherwise only in debug
        ' logging.
        If IniciarApi <> 0 Then
            mLog.LogInfo("Next Api Iniciar Erro : " & sMsgErro, EventLogEntryType.Error, 0, True)
        Else
            mLog.LogInfo("Next Api Iniciar OK : " & sMsgErro, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        End If
        mLog.LogInfo("## NGCOAPI ## INICIAR FIM : PercWin <" & sPercWin & "> PercLog <" & sFlLog & "> Empresa <" & sEmp &
                  "> User <" & sCurUser & ">", EventLogEntryType.Warning, 9998, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
    End Function
    ''' <summary>
    ''' Calls the session's Terminar, ignoring its return code, then releases both COM objects. Only
    ''' mInitialized marks the session as ended, so a repeat call does nothing. If an exception
    ''' occurs, mInitialized stays True.
    ''' </summary>
    Public Sub Terminar()
        Dim lManRet As Long
        mLog.LogInfo("## NGCOAPI ## TERMINAR    INI", EventLogEntryType.Warning, 9999, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        If mInitialized = True Then
            If IsNothing(mNxtApi) = False Then
                Try

                    lManRet = mNxtApi.Terminar
                    releaseObject(mNxtApi)
                    releaseObject(mNxtParAplicacao)
                    mInitialized = False
                    mLog.LogInfo("Next Api libertada Com exito ", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
                Catch ex As Exception
                    mLog.LogInfo("Next Api Terminar Erro " & ex.Message, EventLogEntryType.Error, 0, True)
                End Try
            Else
                mLog.LogInfo("Atenção! Terminar API com  mNxtApi=nothing", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
            End If
        Else
            mLog.LogInfo("Atenção! Terminar API com  mInitialized=false", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        End If
        mLog.LogInfo("## NGCOAPI ## TERMINAR    FIM", EventLogEntryType.Warning, 9999, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
    End Sub
    ''' <summary>
    ''' Outputs are reset first, so a missing file or one without an ERRO element gives 0 and "".
    ''' Otherwise the first ERRO element supplies the number from its NUM descendant and the text
    ''' from its MSG descendant;
    ''' &lt;ERRO&gt;&lt;NUM&gt;12&lt;/NUM&gt;&lt;MSG&gt;x&lt;/MSG&gt;&lt;/ERRO&gt; gives 12 and "x".
    ''' A NUM that is not numeric throws and is logged, and the number stays 0.
    ''' </summary>
    Public Sub LoadNextErrorFromDiagnostico(ByRef lErrNum As Long, ByRef sErrTxt As String)
        Dim sFileName As String = ""
        Dim xDoc As New XDocument()
        Dim xErros As IEnumerable(Of XElement) = Nothing
        Try
            ' The file name is appended to the log folder with no separator added.
            sFileName = mPercNxtLog & "SageNGCOApi.xml"
            'Loads the errors from the API diagnostic file.
            sErrTxt = ""
            lErrNum = 0

            If System.IO.File.Exists(sFileName) Then
                xDoc = XDocument.Load(sFileName)

                xErros = From sErro In xDoc.Descendants("ERRO")
                        Select sErro

                If xErros.Count > 0 Then

                    Dim sErro As XElement = xErros.First
                    lErrNum = Convert.ToInt64(sErro.Descendants("NUM").Value)
                    sErrTxt = sErro.Descendants("MSG").Value

                Else
                End If

            End If
        Catch ex As Exception
            mLog.LogInfo("Erro ao ler diagnostico da API " & sFileName & "Mensagem " & ex.Message & " Erro Nº --->" & ex.HResult.ToString & "<--" _
                   , EventLogEntryType.Error, 1, True)
        Finally
        End Try
    End Sub
#Region "Helper : criar e libertar"
    ''' <summary>
    ''' Takes "Prefix.Class", keeps only the text after the first dot and prefixes the library for
    ''' mVersao. The class "BaseNext", in any case, becomes that version's base class; other classes
    ''' keep their names. For example, "X.BaseNext" under GE_CEM2022 becomes the GE_CEM2022 library
    ''' name followed by ".Base100C", and under GE_Next it stays "BaseNext". Up to three attempts
    ''' are made, one second apart. Returns Nothing after three failures or when the name has no
    ''' dot.
    ''' </summary>
    Public Function CreateNextApiObject(ByVal sObjectName As String) As Object
        Dim obj As Object = Nothing
        Dim sObjName As String
        Dim lPos As Integer
        Dim sNextApiName As String = String.Empty

        ' InStr is 1-based, so Mid from lPos + 1 starts just after the dot; "A.B" gives 2 and then
        ' "B".
        lPos = InStr(sObjectName, ".")
        If lPos > 0 Then
            Try
                sObjName = Mid(sObjectName, lPos + 1)
                Select Case mVersao
                    Case VersoesGestaoEmpresarial.GE_BUSINESS
                        sNextApiName = cSageAPINameV2016
                        sObjName = IIf(UCase(sObjName) = "BASENEXT", "BaseBusiness", sObjName)
                    Case VersoesGestaoEmpresarial.GE_CEM
                        sNextApiName = cSageAPINameV100C
                        sObjName = IIf(UCase(sObjName) = "BASENEXT", "Base100C", sObjName)
                    Case VersoesGestaoEmpresarial.GE_CEM2022
                        sNextApiName = cSageAPINameV100C2022
                        sObjName = IIf(UCase(sObjName) = "BASENEXT", "Base100C", sObjName)
                    Case VersoesGestaoEmpresarial.GE_Next
                        sNextApiName = cSageAPINameV2
                    ' Any other value falls back to the GE_BUSINESS library and base class.
                    Case Else
                        sNextApiName = cSageAPINameV2016
                        sObjName = IIf(UCase(sObjName) = "BASENEXT", "BaseBusiness", sObjName)
                End Select

                ' AlocarComObject returns Nothing instead of throwing, which lets the retries
                ' below run.
                obj = AlocarComObject(sNextApiName & "." & sObjName)
                If IsNothing(obj) = True Then
                    'Try again
                    Threading.Thread.Sleep(1000)
                    obj = AlocarComObject(sNextApiName & "." & sObjName)
                    mLog.LogInfo("NextGcoApi::CreateNextApiObject Alocação Fase 2", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
                End If
                If IsNothing(obj) = True Then
                    'Try again
                    Threading.Thread.Sleep(1000)
                    obj = AlocarComObject(sNextApiName & "." & sObjName)
                    mLog.LogInfo("NextGcoApi::CreateNextApiObject Alocação Fase 3", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
                End If
                If IsNothing(obj) = True Then
                    mLog.LogInfo("NextGcoApi::CreateNextApiObject Não fez alocação", EventLogEntryType.Information, 0, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
                End If


            Catch ex As Exception
                mLog.LogInfo("NextGcoApi::CreateNextApiObject Erro ao criar " & sObjectName & "Mensagem " & ex.Message & " Erro Nº --->" & ex.HResult.ToString & "<--" _
                       , EventLogEntryType.Error, 0, True)
            End Try
        Else
            mLog.LogInfo("NextGcoApi::CreateNextApiObject Erro Objecto Inválido: " & sObjectName, EventLogEntryType.Error, 0, True)
        End If
        Return obj
    End Function

#End Region

    '******************************************************************************************************************************************
    '* METODOS DE API -  DOCUMENTOS COMERCIAL
    '******************************************************************************************************************************************

    Public Function NextDocComercialAlocar() As Object
        ' Returns a new, unread document object, or Nothing; the caller owns it and releases it
        ' with NextDocumentoLibertaObjecto.
        Dim oInst1 As Object = Nothing
        Try
            oInst1 = CreateNextApiObject("SageNGCOApi.DocumentoComercial")
        Catch ex As Exception
            mLog.LogInfo("NextDocComercialAlocar Erro " & ex.Message, EventLogEntryType.Error, 0, True)
            NextDocumentoLibertaObjecto(oInst1)
        End Try
        Return oInst1
    End Function
    ''' <summary>
    ''' Same as NextDocComercialAlocar but for a document line object.
    ''' </summary>
    Public Function NextDocComercialLinhaAlocar() As Object
        Dim oInst1 As Object = Nothing
        Try
            oInst1 = CreateNextApiObject("SageNGCOApi.DocumentosGcLin")
        Catch ex As Exception
            mLog.LogInfo("NextDocComercialLinhaAlocar Erro " & ex.Message, EventLogEntryType.Error, 0, True)
            NextDocumentoLibertaObjecto(oInst1)
        End Try
        Return oInst1
    End Function
    ''' <summary>
    ''' Releases the COM wrapper and, being ByRef, clears the caller's variable, then forces a
    ''' collection. A failed release, such as for Nothing, is swallowed and the variable is still
    ''' cleared.
    ''' </summary>
    Public Sub NextDocumentoLibertaObjecto(ByRef obj As Object)
        Try
            Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Even when Ler fails, the object is returned with sMsg set, so callers must check sMsg and
    ''' still release it. Only an exception releases it here and returns Nothing.
    ''' </summary>
    Public Function NextDocComercialLer(sTpDoc As String, lNumDoc As Long, iSerie As Integer, iAno As Integer, ByRef sMsg As String) As Object
        Dim oInst1 As Object = Nothing
        Dim lRet As Long = 0
        mLog.LogInfo("NextConn:NextDocComercialLer Inicio Tipo " & sTpDoc & " Serie " & iSerie.ToString & " Numero " & lNumDoc.ToString & " Ano " & iAno.ToString, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Try
            sMsg = ""
            oInst1 = CreateNextApiObject("SageNGCOApi.DocumentoComercial")
            If IsNothing(oInst1) Then
                sMsg = "Erro ao alocar documento comercial"
                mLog.LogInfo("NextConn:NextDocComercialLer " & sMsg, True)
            Else
                ' Ler takes type, number, series and year, in that order.
                lRet = oInst1.Ler(sTpDoc, lNumDoc, iSerie, iAno)
                If lRet <> 0 Then
                    sMsg = "Erro ao ler documento: " & oInst1.UltimaMensagem
                    mLog.LogInfo("NextConn:NextDocComercialLer " & sMsg, True)
                End If
            End If

        Catch ex As Exception
            mLog.LogInfo("NextConn:NextDocComercialLer Erro " & ex.Message & " Inner " & If(ex.InnerException Is Nothing, "", ex.InnerException.Message), EventLogEntryType.Error, 0, True)
            NextDocumentoLibertaObjecto(oInst1)
        End Try
        mLog.LogInfo("NextConn:NextDocComercialLer Fim", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Return oInst1
    End Function
    ''' <summary>
    ''' Reads the document and then removes it. Returns True only when Remover returns 0; the object
    ''' is released in Finally on every path.
    ''' </summary>
    Public Function NextDocComercialDelete(sTpDoc As String, lNumDoc As Long, iSerie As Integer, iAno As Integer, ByRef sMsg As String) As Boolean
        Dim oInst1 As Object = Nothing
        Dim lRet As Long = 0
        Dim bRemoveOK As Boolean = False
        mLog.LogInfo("NextConn:NextDocComercialDelete Inicio Tipo " & sTpDoc & " Serie " & iSerie.ToString & " Numero " & lNumDoc.ToString & " Ano " & iAno.ToString, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Try
            sMsg = ""
            oInst1 = CreateNextApiObject("SageNGCOApi.DocumentoComercial")
            If IsNothing(oInst1) Then
                sMsg = "Erro ao alocar documento comercial"
                mLog.LogInfo("NextConn:NextDocComercialDelete " & sMsg, True)
            Else
                lRet = oInst1.Ler(sTpDoc, lNumDoc, iSerie, iAno)
                If lRet <> 0 Then
                    sMsg = "Erro ao ler documento: " & oInst1.UltimaMensagem
                    mLog.LogInfo("NextConn:NextDocComercialDelete " & sMsg, True)
                Else
                    lRet = oInst1.Remover
                    If lRet = 0 Then
                        sMsg = ""
                        bRemoveOK = True
                    Else
                        sMsg = "Erro ao remover documento: " & oInst1.UltimaMensagem
                    End If

                End If

            End If

        Catch ex As Exception
            mLog.LogInfo("NextConn:NextDocComercialDelete Erro " & ex.Message, EventLogEntryType.Error, 0, True)
        Finally

            NextDocumentoLibertaObjecto(oInst1)
        End Try
        mLog.LogInfo("NextConn:NextDocComercialDelete Fim", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Return bRemoveOK
    End Function
    ''' <summary>
    ''' Sets Origem and validates. With bCriar it inserts and, if bFinalizar is set, finalizes;
    ''' without bCriar it calls Alterar. Returns True only when the last step run returned 0. A
    ''' failed validation skips every later step and falls through to the error message.
    ''' </summary>
    Public Function NextDocComercialFinalizar(ByRef oDoc As Object, iOrigem As Integer, bCriar As Boolean, bFinalizar As Boolean, ByRef sMsg As String) As Boolean
        Dim bRet As Boolean = False
        Dim lRet As Long

        Try
            oDoc.Origem = iOrigem
            lRet = oDoc.Validar()
            If lRet = 0 Then

                'se sucesso cria documento
                If bCriar = True Then
                    lRet = oDoc.Inserir()
                    'se sucesso coloca de pre-impressao
                    If lRet = 0 Then
                        If bFinalizar = True Then

                            'transfere o documento
                            Dim sDocFinal As String = ""
                            Dim lNumDocFinal As Long = Nothing
                            Dim iSerieFinal As Short = Nothing
                            Dim iAnoFinal As Int16 = 0

                            ' The key is copied from the header first, because oDoc is released
                            ' before Finalizar runs.
                            sDocFinal = oDoc.cab.TipoDocumento
                            lNumDocFinal = CType(oDoc.cab.NossoNoDocumento, Long)
                            iSerieFinal = CType(oDoc.cab.Serie, Int16)
                            iAnoFinal = CType(oDoc.cab.Ano, Short)

                            ' Finalizar runs on a freshly allocated object; oDoc is ByRef, so the
                            ' caller ends up holding this new object and its old one is released.
                            NextDocumentoLibertaObjecto(oDoc)
                            oDoc = NextDocComercialAlocar()
                            ' The argument order here is year, type, series and number, unlike
                            ' Ler.
                            lRet = oDoc.Finalizar(iAnoFinal, sDocFinal, iSerieFinal, lNumDocFinal)
                            If lRet = 0 Then
                                sMsg = oDoc.AllLogFileMessages
                                mLog.LogInfo("NextConn:NextDocComercialFinalizar " & sMsg, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
                                ' On success the API's messages are only logged, then cleared.
                                sMsg = ""
                            Else
                                sMsg = oDoc.UltimaMensagem
                                mLog.LogInfo("NextConn:NextDocComercialFinalizar " & sMsg, mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
                            End If


                        End If
                    End If
                Else
                    'se sucesso atualiza registo
                    lRet = oDoc.Alterar()
                End If
            End If

            ' The error text comes from the object's log messages, replacing any UltimaMensagem
            ' set above.
            If lRet <> 0 Then
                sMsg = "Erro ao finalizar documento comercial " & oDoc.AllLogFileMessages
            Else
                sMsg = ""
                bRet = True
            End If

        Catch ex As Exception
            sMsg = "Erro ao finalizar documento. Erro " & ex.Message
        End Try
        Return bRet
    End Function


    ''' <summary>
    ''' Ensures the lock file exists and opens it shared for read and write. It then tries to lock
    ''' record 1 up to 10 times, sleeping one second after each failure, so it waits about 10
    ''' seconds at most. Returns True only when the lock is held. On failure the file stays open
    ''' under mFileHndl until Semaforo_SetGreen or Semaforo_Close closes it.
    ''' </summary>
    Public Function Semaforo_SetRed() As Boolean
        Dim bRet As Boolean = False

        If Semaforo_Create() Then


            Try
                mFileHndl = FreeFile()
                FileOpen(mFileHndl, mFileName, OpenMode.Binary, OpenAccess.ReadWrite, OpenShare.Shared)
                For y As Integer = 1 To 10
                    Try
                        ' The file is opened shared, so only this record lock keeps other
                        ' processes out; a lock held elsewhere makes Lock throw and leads to the
                        ' retry.
                        Lock(mFileHndl, 1)
                        bRet = True
                        Exit For
                    Catch ex As Exception
                        Threading.Thread.Sleep(1000)
                    End Try

                Next y
            Catch ex As Exception
            End Try
        End If

        Return bRet
    End Function
    ''' <summary>
    ''' Unlocks record 1 and closes the file; errors, such as no lock being held, are ignored and
    ''' the result is always True.
    ''' </summary>
    Public Function Semaforo_SetGreen() As Boolean
        Dim bRet As Boolean = True
        Try

            Unlock(mFileHndl, 1)
            FileClose(mFileHndl)
        Catch ex As Exception

        End Try
        Return bRet
    End Function
    ''' <summary>
    ''' Creates an empty lock file if none exists and closes it at once so FileOpen can reopen it.
    ''' Returns False if creation throws, for example when the folder does not exist.
    ''' </summary>
    Private Function Semaforo_Create() As Boolean
        Dim bRet As Boolean = True
        Dim fs As System.IO.FileStream = Nothing
        Try

            If Not System.IO.File.Exists(mFileName) Then
                fs = IO.File.Create(mFileName)
                fs.Close()
            End If
        Catch ex As Exception
            bRet = False
        End Try


        Return bRet
    End Function

    ''' <summary>
    ''' Closes the semaphore file without an explicit Unlock; errors are ignored and the result is
    ''' always True.
    ''' </summary>
    Public Function Semaforo_Close() As Boolean
        Dim bRet As Boolean = True

        Try

            FileClose(mFileHndl)
        Catch ex As Exception

        End Try
        Return bRet
    End Function

    '******************************************************************************************************************************************
    '* METODOS PRIVADOS
    '******************************************************************************************************************************************

    Private Sub releaseObject(ByVal obj As Object)
        ' obj is passed ByVal, so clearing it here leaves the caller's variable set; IniciarApi
        ' clears mNxtApi itself for that reason.
        Try
            System.Runtime.InteropServices.Marshal.ReleaseComObject(obj)
            obj = Nothing
        Catch ex As Exception
            obj = Nothing
        Finally
            GC.Collect()
        End Try
    End Sub

    ''' <summary>
    ''' Any creation failure is logged and turned into Nothing, so CreateNextApiObject can retry
    ''' without handling exceptions.
    ''' </summary>
    Private Function AlocarComObject(ByVal sObjName As String) As Object
        Dim obj As Object = Nothing
        Try

            obj = CreateObject(sObjName, "")
        Catch ex As Exception
            mLog.LogInfo("NextGcoApi::AlocarComObject Erro ao criar: " & sObjName & "Mensagem " & ex.Message & " Erro Nº --->" & ex.HResult.ToString & "<--" _
                   , EventLogEntryType.Error, 0, True)
            obj = Nothing
        End Try
        Return obj
    End Function

End Class
