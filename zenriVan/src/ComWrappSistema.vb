Imports meldeLin
Imports brameRel.peldaNiaDb
Imports zenriVan.zenriVan.Connector


''' <summary>
''' ComClass gives the class the Guid ClassId below. Registered clients find the class by this value,
''' so changing it breaks them.
''' </summary>
<ComClass(ComWrappSistema.ClassId, ComWrappSistema.InterfaceId, ComWrappSistema.EventsId)>
Public Class ComWrappSistema
#Region "definições"
    'os GUIDs claro
    Public Const ClassId As String = "2489ca83-4697-4c48-b181-245cf703d759"
    ''' <summary>
    ''' InterfaceId and EventsId are fixed for existing COM clients. A new value needs
    ''' re-registration and rebuilt callers.
    ''' </summary>
    Public Const InterfaceId As String = "043d32bb-3b04-40ff-9ac7-b67fd2a024a6"
    Public Const EventsId As String = "db5e65e8-fae0-4a59-b42e-b6b6f1a25cce"

#End Region

    ''' <summary>
    ''' Each COM object has one business-layer instance. Every public method forwards to it without
    ''' checks, so results, Nothing values and exceptions from BlSistema reach the caller unchanged.
    ''' </summary>
    Private mBlSistema As BlSistema = Nothing

    ''' <summary>
    ''' COM creation needs this public parameterless constructor. Removing it or adding parameters
    ''' makes the class impossible to create from COM.
    ''' </summary>
    Public Sub New()
        mBlSistema = New BlSistema
    End Sub

#Region "Terminais"
    Public Function PostoIdentificacao() As String
        Dim result As String = String.Empty
        result = mBlSistema.PostoIdentificacao()
        Return result
    End Function

    Public Function PostosGet() As CWLstTerminais
        Dim result As CWLstTerminais = mBlSistema.PostosGet()
        Return result
    End Function
#End Region

#Region "Parametros aplicação"
    Public Function AppParametrosGet() As CWArmazensParametros
        Dim result As CWArmazensParametros = mBlSistema.AppParametrosGet()
        Return result
    End Function

    ''' <summary>
    ''' par goes to BlSistema as received. Nothing is not rejected here.
    ''' </summary>
    Public Function AppParametrosUpdate(par As CWArmazensParametros) As CWExpResult
        Dim result As CWExpResult = mBlSistema.AppParametrosUpdate(par)
        Return result
    End Function
#End Region

#Region "prioridade de encomenda"

    Public Function EncomendasPrioridadesGetAll() As CWLstEncPrioridades
        Dim result As CWLstEncPrioridades = mBlSistema.EncomendasPrioridadesGetAll
        Return result
    End Function

    Public Function EncomendasPrioridadesGetById(Id As Integer) As CWEncPrioridade
        Dim result As CWEncPrioridade = mBlSistema.EncomendasPrioridadesGetById(Id)
        Return result
    End Function

    Public Function EncomendasPrioridadeAdd(sPrioridade As String, iCor As Integer) As CWExpResult
        Dim result As CWExpResult = mBlSistema.EncomendasPrioridadeAdd(sPrioridade, iCor)
        Return result
    End Function

    Public Function EncomendasPrioridadeUpdate(Id As Integer, sPrioridade As String, iCor As Integer) As CWExpResult
        Dim result As CWExpResult = mBlSistema.EncomendasPrioridadeUpdate(Id, sPrioridade, iCor)
        Return result
    End Function

    Public Function EncomendasPrioridadeDelete(Id As Integer) As CWExpResult
        Dim result As CWExpResult = mBlSistema.EncomendasPrioridadeDelete(Id)
        Return result
    End Function
#End Region

#Region "estado de encomenda"

    Public Function EncomendasEstadosGetAll() As CWLstEncEstados
        Dim result As CWLstEncEstados = mBlSistema.EncomendasEstadosGetAll
        Return result
    End Function

    Public Function EncomendasEstadosGetById(Id As Integer) As CWEncEstado
        Dim result As CWEncEstado = mBlSistema.EncomendasEstadosGetById(Id)
        Return result
    End Function

    Public Function EncomendasEstadoAdd(sEstado As String, iSeq As Integer, iAut As Integer) As CWExpResult
        Dim result As CWExpResult = mBlSistema.EncomendasEstadoAdd(sEstado, iSeq, iAut)
        Return result
    End Function

    Public Function EncomendasEstadoUpdate(Id As Integer, sEstado As String, iSeq As Integer, iAut As Integer) As CWExpResult
        Dim result As CWExpResult = mBlSistema.EncomendasEstadoUpdate(Id, sEstado, iSeq, iAut)
        Return result
    End Function

    Public Function EncomendasEstadoDelete(Id As Integer) As CWExpResult
        Dim result As CWExpResult = mBlSistema.EncomendasEstadoDelete(Id)
        Return result
    End Function

#End Region

#Region "NXT - tabelas genericas"
    Public Function NxtTipoDocumVendaGet() As CWLstNxtTipoDocumento
        Dim result As CWLstNxtTipoDocumento = mBlSistema.NxtTipoDocumVendaGet()
        Return result
    End Function

    Public Function NxtTipoDocumAjustamentosGet() As CWLstNxtTipoDocumento
        Dim result As CWLstNxtTipoDocumento = mBlSistema.NxtTipoDocumAjustamentosGet()
        Return result
    End Function

    ''' <summary>
    ''' TipoDocumento is forwarded as given. An empty string or Nothing is not checked here.
    ''' </summary>
    Public Function NxtSeriesGet(TipoDocumento As String) As CWLstNxtSerie
        Dim result As CWLstNxtSerie = mBlSistema.NxtSeriesGet(TipoDocumento)
        Return result
    End Function

    Public Function NxtSectoresGet() As CWLstNxtSector
        Dim result As CWLstNxtSector = mBlSistema.NxtSectoresGet()
        Return result
    End Function

    Public Function NxtUnidadesGet() As CWLstNxtUnidade
        Return mBlSistema.NxtUnidadesGet
    End Function

    Public Function NxtArtigoGet(Codigo As String) As CWNxtArtigo
        Dim result As CWNxtArtigo = mBlSistema.NxtArtigoGet(Codigo)
        Return result
    End Function

    Public Function NxtArmazensGet() As CWLstNxtArmazem
        Dim result As CWLstNxtArmazem = mBlSistema.NxtArmazensGet()
        Return result
    End Function


    Public Function NxtDocHeaderObservacoesGet(Encomenda As Integer) As String
        Dim result As String = mBlSistema.NxtDocHeaderObservacoesGet(Encomenda)
        Return result
    End Function


#End Region

#Region "Users"

    ''' <summary>
    ''' This wrapper adds no check of its own on usercod or password. Whatever BlSistema returns for
    ''' them is passed back.
    ''' </summary>
    Public Function UserValidateLogin(usercod As String, password As String) As CWUtilizador
        Dim result As CWUtilizador = mBlSistema.UserValidateLogin(usercod, password)
        Return result
    End Function

    Public Function UserGetAll(quais As EnumQuaisUsers) As CWLstUtilizadores
        Dim result As CWLstUtilizadores = mBlSistema.UserGetAll(quais)
        Return result
    End Function

    Public Function UserGetById(Id As Integer) As CWUtilizador
        Dim result As CWUtilizador = mBlSistema.UserGetById(Id)
        Return result
    End Function

    Public Function UserAdd(codutil As String, nome As String, password As String, nivel As Integer) As CWExpResult
        Dim result As CWExpResult = mBlSistema.UserAdd(codutil, nome, password, nivel)
        Return result
    End Function

    Public Function UserUpdate(id As Integer, codutil As String, nome As String, password As String, nivel As Integer, activo As Integer) As CWExpResult
        Dim result As CWExpResult = mBlSistema.UserUpdate(id, codutil, nome, password, nivel, activo)
        Return result
    End Function

    Public Function UserDelete(Id As Integer) As CWExpResult
        Dim result As CWExpResult = mBlSistema.UserDelete(Id)
        Return result
    End Function

#End Region

    Public Function LicenciamentoModulosGet() As String
        Return mBlSistema.LicenciamentoModulosGet
    End Function

    ''' <summary>
    ''' AppVersao reaches the client as a number, 0 for AppEG and 1 for AppBC.
    ''' </summary>
    Public Function LicenciamentoVersaoGet() As AppVersao
        Return mBlSistema.LicenciamentoVersaoGet
    End Function
    Public Function BdConnectionGet() As String
        Return mBlSistema.BdConnectionGet
    End Function

    Public Function BdServer() As String
        Return mBlSistema.BdServer
    End Function

    Public Function BDDataBase() As String
        Return mBlSistema.BDDataBase
    End Function

    Public Function BdUserId() As String
        Return mBlSistema.BdUserId
    End Function
    Public Function BdUserPassword() As String
        Return mBlSistema.BdUserPassword
    End Function


End Class
