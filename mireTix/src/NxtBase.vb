' Late-bound wrapper around a COM business-management API. It picks a COM library prefix from the
' selected product version, creates API objects by ProgID, and opens a session, trying the primary
' credentials first and then the alternate ones. It also exposes application parameters, cancels
' or saves commercial documents, and ends the session through Terminar or Dispose.
' VersaoGestaoEmpresarial must be set before IniciarApi, because CreateNextApiObject reads mVersao
' each time it creates an object. Error details come from an XML diagnostic file in the log folder
' passed to IniciarApi.
Imports System.IO
Imports System.Runtime.InteropServices

Imports System.Xml
Imports System.Xml.Linq
Imports System.Linq
Imports velvovoCore

''' <summary>
''' Every API member is called on Object, so calls are resolved at run time and a misspelt member
''' only fails when that line executes.
''' </summary>
Public Class NxtBase
    Implements IDisposable

    ''' <summary>
    ''' COM library prefixes; CreateNextApiObject joins one of them with a class name to form the
    ''' ProgID.
    ''' </summary>
    Private Const cSageAPINameV1 As String = "SageApiNextPlus"
    Private Const cSageAPINameV2 As String = "SAGENGCOAPI"
    Private Const cSageAPINameV2016 As String = "SAGEBGCOAPI10"
    Private Const cSageAPINameV100C As String = "SAGE1GCOAPI10"
    Private Const cSageAPINameV100C2022 As String = "SAGE1GCOAPI30"
    Private Const cSageAPINameV100C2022_40 As String = "SAGE1GCOAPI40"
    ''' <summary>
    ''' Joined to the log folder by plain concatenation, so the folder given to IniciarApi needs a
    ''' trailing separator for the path to point inside it.
    ''' </summary>
    Private Const cSageAPILogNam As String = "SageNGCOApi.xml"

    ''' <summary>
    ''' mNxtApi holds the session object and mNxtParAplicacao the parameters object; both are set
    ''' only by IniciarApi and released by Terminar.
    ''' </summary>
    Private mNxtApi As Object = Nothing
    Private mNxtParAplicacao As Object = Nothing
    Private mInitialized As Boolean = False
    Private mDisposed As Boolean = False

    Public Function ParamAplMoedaNacional() As String
        ' Until IniciarApi creates the parameters object, and again after Terminar, fixed defaults
        ' are returned instead of ERP settings.
        If IsNothing(mNxtParAplicacao) Then
            Return "EUR"
        Else
            Return mNxtParAplicacao.MoedaNacional
        End If
    End Function
    Public Function ParamAplRegIvaNacional() As String
        ' Same fallback rule as ParamAplMoedaNacional.
        If IsNothing(mNxtParAplicacao) Then
            Return "NAC"
        Else
            Return mNxtParAplicacao.RegIvaNacional
        End If
    End Function

    Private mLog As WinLogger = Nothing
    ''' <summary>
    ''' Stored by IniciarApi so LoadNextErrorFromDiagnostico can find the diagnostic file.
    ''' </summary>
    Private mPercNxtLog As String = ""


    ''' <summary>
    ''' Alternate credentials for the second start attempt; the parameterless constructor leaves
    ''' them empty, so that attempt then uses an empty login and password.
    ''' </summary>
    Private mPassWordAlt As String = ""
    Private mUserIdAlt As String = ""
    Private mDebugActivo As Boolean = False
    ''' <summary>
    ''' Each value selects one library prefix in CreateNextApiObject.
    ''' </summary>
    Public Enum VersoesGestaoEmpresarial As Integer
        GE_Next = 0
        GE_BUSINESS = 1
        GE_CEM = 2
        GE_CEM2022 = 3
        GE_CEM2022_40 = 4
    End Enum
    Private mVersao As VersoesGestaoEmpresarial

    ''' <summary>
    ''' Creates its own logger, has no alternate credentials and keeps debug logging off.
    ''' </summary>
    Public Sub New()
        mLog = New WinLogger
        VersaoGestaoEmpresarial = VersoesGestaoEmpresarial.GE_CEM2022_40

    End Sub

    Public Sub New(log As WinLogger, UserIdAlt As String, PassWordAlt As String, DebugActivo As Boolean)
        mLog = log
        mUserIdAlt = UserIdAlt
        mPassWordAlt = PassWordAlt
        mDebugActivo = DebugActivo
        VersaoGestaoEmpresarial = VersoesGestaoEmpresarial.GE_CEM2022_40

    End Sub

    ' Protected implementation of Dispose pattern.
    Protected Overridable Sub Dispose(disposing As Boolean)
        ' Makes repeated Dispose calls no-ops.
        If mDisposed Then Return

        If disposing Then
        End If

        ' Runs for both values of disposing; Terminar itself does nothing unless a session is
        ' open.
        Terminar()
        mDisposed = True
    End Sub

    Public Sub Dispose() Implements IDisposable.Dispose
        Dispose(True)
        GC.SuppressFinalize(Me)
    End Sub

    Public Property VersaoGestaoEmpresarial As VersoesGestaoEmpresarial
        Get
            Return mVersao
        End Get
        Set(value As VersoesGestaoEmpresarial)
            mVersao = value
        End Set
    End Property

    ''' <summary>
    ''' Returns 0 on success or when already initialized (nothing is redone then). Returns 1 when
    ''' both start attempts fail or an exception occurs, 2 when the parameters object cannot be
    ''' created, and 3 when the base object cannot be created.
    ''' </summary>
    Public Function IniciarApi(sPercWin As String, sFlLog As String, sEmp As String, sLogin As String, sPassword As String) As Long

        Dim sErrTxt As String = ""
        Dim lErrNum As Long = 0
        Dim iret As Long = 0
        Dim sNxtLastErrorTxt As String = ""
        Dim sUserId As String = ""


        mLog.LogInfo("Next Api Iniciar Inicio: PercWin <" & sPercWin & "> PercLog <" & sFlLog & "> Empresa <" & sEmp & "> User <" & sLogin & ">", mDebugActivo)
        sUserId = sLogin
        iret = 0
        If Not mInitialized Then
            mNxtApi = CreateNextApiObject("SageNGCOApi.BaseNext")

            If Not IsNothing(mNxtApi) Then
                Try
                    mPercNxtLog = sFlLog
                    ' All properties must be set before Iniciar; the log folder is also kept for
                    ' reading the diagnostic file.
                    mNxtApi.PercLOG = sFlLog
                    mNxtApi.PercIni = sPercWin
                    mNxtApi.Empresa = sEmp
                    mNxtApi.Login = sUserId
                    mNxtApi.Password = sPassword
                    mNxtApi.Api_Debug = False
                    Dim iRetIniciar As Long = mNxtApi.Iniciar()
                    If iRetIniciar <> 0 Then
                        ' The failure text is read from the diagnostic XML, not from the return
                        ' code.
                        LoadNextErrorFromDiagnostico(lErrNum, sNxtLastErrorTxt)
                        mLog.LogInfo("Next Api Iniciar Erro ao iniciar 1ª tentativa : " & sNxtLastErrorTxt & " para o utilizador " & sUserId, EventLogEntryType.Warning, WinLogger.LogEvent.General, True)
                        'Se tiver password alternativa tenta a mesma
                        mNxtApi.Password = mPassWordAlt
                        ' The retry reuses the same object; sUserId is switched so the final log
                        ' line names the alternate user.
                        mNxtApi.Login = mUserIdAlt
                        sUserId = mUserIdAlt
                        iRetIniciar = mNxtApi.Iniciar()
                        If iRetIniciar <> 0 Then
                            LoadNextErrorFromDiagnostico(lErrNum, sNxtLastErrorTxt)
                            mLog.LogInfo("Next Api Iniciar Erro ao iniciar 2ª tentativa : " & sNxtLastErrorTxt & " para o utilizador " & sUserId, EventLogEntryType.Warning, WinLogger.LogEvent.General, True)
                        Else
                            mLog.LogInfo("Next Api Iniciar OK 2ª tentativa : para o utilizador " & sUserId, EventLogEntryType.Warning, WinLogger.LogEvent.General, True)
                        End If
                    Else
                        mLog.LogInfo("Next Api Iniciar OK 1ª tentativa : para o utilizador " & sUserId, EventLogEntryType.Warning, WinLogger.LogEvent.General, True)
                    End If

                    If iRetIniciar <> 0 Then
                        ' Reference dropped without Terminar or ReleaseObject, since no session
                        ' was started.
                        mNxtApi = Nothing
                        mInitialized = False
                        iret = 1
                        sErrTxt = "Não foi possivel iniciar a API"
                    Else

                        'Criar parametros da aplicação
                        mNxtParAplicacao = CreateNextApiObject("SageNGCOApi.ParametrosAplicacao")
                        ' mInitialized stays False here, so the session that started is ended and
                        ' released here rather than by Terminar or Dispose.
                        If IsNothing(mNxtParAplicacao) Then
                            mNxtApi.Terminar()
                            ReleaseObject(mNxtApi)
                            mNxtApi = Nothing
                            iret = 2
                            sErrTxt = "Não foi possivel iniciar a Parametros da Aplicãção da API"
                        Else
                            mInitialized = True
                        End If
                    End If
                Catch ex As Exception
                    mLog.LogInfo("Next Api erro " & ex.Message, EventLogEntryType.Error, WinLogger.LogEvent.General, True)
                    sErrTxt = "Erro na inicialização da API : " & ex.Message & ""
                    iret = 1
                End Try

            Else
                iret = 3
                sErrTxt = "Não foi possivel alocar Basenext"
            End If

        End If

        ' The Long is tested as a Boolean, so any nonzero code is logged as an error.
        If iret Then
            mLog.LogInfo("Next Api Iniciar Erro : " & sErrTxt, EventLogEntryType.Error, WinLogger.LogEvent.General, True)
        Else
            mLog.LogInfo("Next Api Iniciar OK : " & sErrTxt, True)
        End If
        mLog.LogInfo("Next Api Iniciar Fim : PercWin <" & sPercWin & "> PercLog <" & sFlLog & "> Empresa <" & sEmp & "> User <" & sUserId & ">", mDebugActivo)
        Return iret
    End Function

    ''' <summary>
    ''' On an exception mInitialized stays True, so a later call tries to end the session again.
    ''' </summary>
    Public Sub Terminar()
        If mInitialized Then
            If Not IsNothing(mNxtApi) Then
                Try
                    mNxtApi.Terminar()

                    ReleaseObject(mNxtApi)
                    ReleaseObject(mNxtParAplicacao)
                    ' Clearing this makes the parameter getters return their defaults again.
                    mNxtParAplicacao = Nothing

                    mInitialized = False
                    mLog.LogInfo("Next Api libertada Com exito ", mDebugActivo)
                Catch ex As Exception
                    mLog.LogInfo("Next Api Terminar Erro " & ex.Message, EventLogEntryType.Error, WinLogger.LogEvent.General, True)
                End Try
            End If
        End If
    End Sub
    ''' <summary>
    ''' Returns Nothing when creation fails; the caller owns the object and should pass it to
    ''' ReleaseObject.
    ''' </summary>
    Public Function DocumentoComercialAlloc() As Object
        Return CreateNextApiObject("SageNGCOApi.DocumentoComercial")

    End Function

    Public Function DocumentoComercialLinhaAlloc() As Object
        Return CreateNextApiObject("SageNGCOApi.DocumentosGcLin")

    End Function
    ''' <summary>
    ''' Returns True only when both Ler and Remover return 0; if Ler fails, Remover is skipped. msg
    ''' is set only on failure.
    ''' </summary>
    Public Function DocumentoComercialAnular(tipo As String, numero As Long, serie As Integer, ano As Integer, ByRef msg As String) As Boolean
        Dim bRet As Boolean = False
        Dim fich As Object

        fich = DocumentoComercialAlloc()

        If Not IsNothing(fich) Then

            Dim iRet As Long = fich.Ler(tipo, numero, serie, ano)
            If iRet = 0 Then
                iRet = fich.Remover
            End If

            If iRet <> 0 Then
                msg = fich.UltimaMensagem
            Else
                bRet = True
            End If
        Else
            msg = "Não foi possivel alocar Documento Comercial."
        End If
        ' Also reached when fich is Nothing; ReleaseObject catches the resulting exception.
        ReleaseObject(fich)
        Return bRet
    End Function
    ''' <summary>
    ''' A failed Validar skips the save. bCriar chooses Inserir for a new document or Alterar for an
    ''' existing one. sMsg is cleared on success. oDoc is not released here.
    ''' </summary>
    Public Function DocumentoComercialFinalizar(oDoc As Object, iOrigem As Integer, bCriar As Boolean, ByRef sMsg As String) As Boolean
        Dim bRet As Boolean = False

        Try
            oDoc.Origem = iOrigem
            Dim iRet As Long = oDoc.Validar
            If iRet = 0 Then
                If bCriar Then
                    iRet = oDoc.Inserir
                Else
                    iRet = oDoc.Alterar
                End If
            End If
            If iRet Then
                sMsg = "Erro ao finalizar documento comercial " & oDoc.UltimaMensagem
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
    ''' ReleaseComObject lowers the runtime wrapper's reference count; errors from Nothing or
    ''' non-COM objects are swallowed. obj is ByVal, so setting it to Nothing never clears the
    ''' caller's variable. GC.Collect runs on every call.
    ''' </summary>
    Public Sub ReleaseObject(obj As Object)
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
    ''' Keeps the text after the first dot and replaces the library part with the version's prefix;
    ''' input without a dot returns Nothing and logs nothing. Example: "SageNGCOApi.BaseNext" under
    ''' GE_CEM2022_40 becomes cSageAPINameV100C2022_40 &amp; ".Base100C".
    ''' </summary>
    Public Function CreateNextApiObject(sObjectName As String) As Object
        Dim oNext As Object = Nothing
        Dim sName As String
        Dim iDot As Integer
        Dim sApiName As String = String.Empty
        iDot = InStr(sObjectName, ".")
        If iDot > 0 Then
            Try
                sName = Mid(sObjectName, iDot + 1)

                Select Case mVersao
                    Case VersoesGestaoEmpresarial.GE_BUSINESS
                        sApiName = cSageAPINameV2016
                        ' UCase makes the BaseNext match case-insensitive; other class names pass
                        ' through unchanged.
                        sName = IIf(UCase(sName) = "BASENEXT", "BaseBusiness", sName)

                    Case VersoesGestaoEmpresarial.GE_CEM
                        sApiName = cSageAPINameV100C
                        sName = IIf(UCase(sName) = "BASENEXT", "Base100C", sName)

                    Case VersoesGestaoEmpresarial.GE_CEM2022
                        sApiName = cSageAPINameV100C2022
                        sName = IIf(UCase(sName) = "BASENEXT", "Base100C", sName)

                    Case VersoesGestaoEmpresarial.GE_CEM2022_40
                        sApiName = cSageAPINameV100C2022_40
                        sName = IIf(UCase(sName) = "BASENEXT", "Base100C", sName)

                    ' GE_Next keeps the class name exactly as given.
                    Case VersoesGestaoEmpresarial.GE_Next
                        sApiName = cSageAPINameV2

                    Case Else  ' assume BUSINESS
                        sApiName = cSageAPINameV2016
                        sName = IIf(UCase(sName) = "BASENEXT", "BaseBusiness", sName)

                End Select
                ' CreateObject looks the ProgID up in the registry; a missing registration or
                ' other failure is caught below, logged with its HResult, and yields Nothing.
                oNext = CreateObject(sApiName & "." & sName)
            Catch ex As Exception
                mLog.LogInfo("Erro ao instânciar na NEXT API o objecto " & sObjectName & "Mensagem " & ex.Message & " Erro Nº --->" & ex.HResult.ToString() & "<--", EventLogEntryType.Error, WinLogger.LogEvent.Errorinternal, True)
                oNext = Nothing
            End Try
        End If
        Return oNext
    End Function
    ''' <summary>
    ''' Resets both outputs to 0 and "" first, so a missing file or a file with no ERRO element
    ''' leaves them that way. Only the first ERRO element is used.
    ''' </summary>
    Private Sub LoadNextErrorFromDiagnostico(ByRef lErrNum As Long, ByRef sErrTxt As String)
        Dim sFilePath As String = ""
        Dim oFile As New XDocument
        Dim oElements As IEnumerable(Of XElement) = Nothing

        Try

            sFilePath = mPercNxtLog & cSageAPILogNam
            sErrTxt = ""
            lErrNum = 0
            If File.Exists(sFilePath) Then
                oFile = XDocument.Load(sFilePath)
                oElements = From el As XElement In oFile.Descendants("ERRO") Select el
                If oElements.Count > 0 Then
                    Dim oElement = oElements.First
                    ' The XML Value property gives Nothing when NUM is absent, and Convert.ToInt64
                    ' turns that into 0. A non-numeric value throws, which is logged below and
                    ' leaves sErrTxt empty.
                    lErrNum = Convert.ToInt64(oElement.Descendants("NUM").Value)
                    sErrTxt = oElement.Descendants("MSG").Value
                Else
                    'Erro Gravado no ficheiro?
                End If
            End If
        Catch ex As Exception
            mLog.LogInfo("Erro ao ler diagnostico da API " & sFilePath & "Mensagem " & ex.Message & " Erro Nº --->" & ex.HResult.ToString() & "<--", EventLogEntryType.Error, WinLogger.LogEvent.Errorinternal, True)
        End Try

    End Sub
End Class
