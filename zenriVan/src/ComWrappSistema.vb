' Exposes system functions to COM clients: terminals, application parameters, order priorities and
' states, NXT generic tables, users, licensing and database connection details. Every public
' method forwards its arguments unchanged to one BlSistema object and returns its result as-is,
' with no checks or changes of its own. That object, created in the constructor, is the only
' state, so each wrapper instance works with its own BlSistema.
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
    ''' ComClass uses InterfaceId for the generated class interface and EventsId for the events
    ''' interface, so compiled clients bound to these values also break if they change.
    ''' </summary>
    Public Const InterfaceId As String = "043d32bb-3b04-40ff-9ac7-b67fd2a024a6"
    Public Const EventsId As String = "db5e65e8-fae0-4a59-b42e-b6b6f1a25cce"

#End Region

    ''' <summary>
    ''' Every member dereferences this field, so it must be set before any call; only the
    ''' constructor assigns it.
    ''' </summary>
    Private mBlSistema As BlSistema = Nothing

    ''' <summary>
    ''' COM activation creates the object through this public parameterless constructor, which is
    ''' why BlSistema is built here rather than passed in.
    ''' </summary>
    Public Sub New()
        mBlSistema = New BlSistema
    End Sub

#Region "Terminais"
    Public Function PostoIdentificacao() As String
        Return mBlSistema.PostoIdentificacao()
    End Function

    Public Function PostosGet() As CWLstTerminais
        Return mBlSistema.PostosGet()
    End Function
#End Region

#Region "Parametros aplicação"
    Public Function AppParametrosGet() As CWArmazensParametros
        Return mBlSistema.AppParametrosGet()
    End Function

    ''' <summary>
    ''' The returned CWExpResult comes straight from BlSistema; the wrapper neither inspects it nor
    ''' turns it into an exception.
    ''' </summary>
    Public Function AppParametrosUpdate(par As CWArmazensParametros) As CWExpResult
        Return mBlSistema.AppParametrosUpdate(par)
    End Function
#End Region

#Region "prioridade de encomenda"

    Public Function EncomendasPrioridadesGetAll() As CWLstEncPrioridades
        ' The empty parentheses are omitted here and in a few later calls; VB still makes the same
        ' method call.
        Return mBlSistema.EncomendasPrioridadesGetAll
    End Function

    Public Function EncomendasPrioridadesGetById(Id As Integer) As CWEncPrioridade
        Return mBlSistema.EncomendasPrioridadesGetById(Id)
    End Function

    ''' <summary>
    ''' Any checks on the priority text or the iCor value happen in BlSistema, not here.
    ''' </summary>
    Public Function EncomendasPrioridadeAdd(sPrioridade As String, iCor As Integer) As CWExpResult
        Return mBlSistema.EncomendasPrioridadeAdd(sPrioridade, iCor)
    End Function

    Public Function EncomendasPrioridadeUpdate(Id As Integer, sPrioridade As String, iCor As Integer) As CWExpResult
        Return mBlSistema.EncomendasPrioridadeUpdate(Id, sPrioridade, iCor)
    End Function

    Public Function EncomendasPrioridadeDelete(Id As Integer) As CWExpResult
        Return mBlSistema.EncomendasPrioridadeDelete(Id)
    End Function
#End Region

#Region "estado de encomenda"

    Public Function EncomendasEstadosGetAll() As CWLstEncEstados
        Return mBlSistema.EncomendasEstadosGetAll
    End Function

    Public Function EncomendasEstadosGetById(Id As Integer) As CWEncEstado
        Return mBlSistema.EncomendasEstadosGetById(Id)
    End Function

    ''' <summary>
    ''' The three arguments go through in the same order, so BlSistema receives iSeq second and iAut
    ''' third exactly as the client gave them.
    ''' </summary>
    Public Function EncomendasEstadoAdd(sEstado As String, iSeq As Integer, iAut As Integer) As CWExpResult
        Return mBlSistema.EncomendasEstadoAdd(sEstado, iSeq, iAut)
    End Function

    Public Function EncomendasEstadoUpdate(Id As Integer, sEstado As String, iSeq As Integer, iAut As Integer) As CWExpResult
        Return mBlSistema.EncomendasEstadoUpdate(Id, sEstado, iSeq, iAut)
    End Function

    Public Function EncomendasEstadoDelete(Id As Integer) As CWExpResult
        Return mBlSistema.EncomendasEstadoDelete(Id)
    End Function

#End Region

#Region "NXT - tabelas genericas"
    Public Function NxtTipoDocumVendaGet() As CWLstNxtTipoDocumento
        Return mBlSistema.NxtTipoDocumVendaGet()
    End Function

    Public Function NxtTipoDocumAjustamentosGet() As CWLstNxtTipoDocumento
        Return mBlSistema.NxtTipoDocumAjustamentosGet()
    End Function

    ''' <summary>
    ''' TipoDocumento is passed through untouched, so any filtering of series by document type, and
    ''' its handling of empty or unknown values, belong to BlSistema.
    ''' </summary>
    Public Function NxtSeriesGet(TipoDocumento As String) As CWLstNxtSerie
        Return mBlSistema.NxtSeriesGet(TipoDocumento)
    End Function

    Public Function NxtSectoresGet() As CWLstNxtSector
        Return mBlSistema.NxtSectoresGet()
    End Function

    Public Function NxtUnidadesGet() As CWLstNxtUnidade
        Return mBlSistema.NxtUnidadesGet
    End Function

    Public Function NxtArtigoGet(Codigo As String) As CWNxtArtigo
        Return mBlSistema.NxtArtigoGet(Codigo)
    End Function

    Public Function NxtArmazensGet() As CWLstNxtArmazem
        Return mBlSistema.NxtArmazensGet()
    End Function


    ''' <summary>
    ''' Encomenda is an Integer number, not an order object; the text that comes back is whatever
    ''' BlSistema reads for it.
    ''' </summary>
    Public Function NxtDocHeaderObservacoesGet(Encomenda As Integer) As String
        Return mBlSistema.NxtDocHeaderObservacoesGet(Encomenda)
    End Function


#End Region

#Region "Users"

    ''' <summary>
    ''' The whole login decision is made in BlSistema; the caller gets back the CWUtilizador it
    ''' produces.
    ''' </summary>
    Public Function UserValidateLogin(usercod As String, password As String) As CWUtilizador
        Return mBlSistema.UserValidateLogin(usercod, password)
    End Function

    ''' <summary>
    ''' The EnumQuaisUsers value selects which users BlSistema returns; the wrapper passes it on
    ''' unchanged.
    ''' </summary>
    Public Function UserGetAll(quais As EnumQuaisUsers) As CWLstUtilizadores
        Return mBlSistema.UserGetAll(quais)
    End Function

    Public Function UserGetById(Id As Integer) As CWUtilizador
        Return mBlSistema.UserGetById(Id)
    End Function

    Public Function UserAdd(codutil As String, nome As String, password As String, nivel As Integer) As CWExpResult
        Return mBlSistema.UserAdd(codutil, nome, password, nivel)
    End Function

    ''' <summary>
    ''' The activo flag is taken as an Integer here and handed on without conversion.
    ''' </summary>
    Public Function UserUpdate(id As Integer, codutil As String, nome As String, password As String, nivel As Integer, activo As Integer) As CWExpResult
        Return mBlSistema.UserUpdate(id, codutil, nome, password, nivel, activo)
    End Function

    Public Function UserDelete(Id As Integer) As CWExpResult
        Return mBlSistema.UserDelete(Id)
    End Function

#End Region

    Public Function LicenciamentoModulosGet() As String
        Return mBlSistema.LicenciamentoModulosGet
    End Function

    ''' <summary>
    ''' Returns the AppVersao enum from Objectoscomuns.vb, whose members are AppEG and AppBC.
    ''' </summary>
    Public Function LicenciamentoVersaoGet() As AppVersao
        Return mBlSistema.LicenciamentoVersaoGet
    End Function
    ''' <summary>
    ''' These connection-detail calls are plain forwards with no caching, so each call goes back to
    ''' BlSistema.
    ''' </summary>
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
