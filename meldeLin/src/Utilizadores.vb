Imports System.Data.Objects
Imports brameRel

Public Class Utilizadores
    Implements IDisposable

    'Flag: Has Dispose already been called?
    Dim disposed As Boolean = False

    Private mDbContexto As brameRel.GestArmEntities = Nothing
    Private mSettings As Settings = Nothing
    Private mLog As WinLogger = Nothing

    ''' <summary>
    ''' instancia a klasse Utilizadores standalone. Neste construtor todos os objectos necessários
    ''' ao funcionamento da classe são instaciados
    ''' </summary>
    ''' <remarks></remarks>
    Public Sub New()
        ' create the log 
        mSettings = New Settings
        mLog = New WinLogger("velvovoNextTrace")
        mLog.PercursoLog = mSettings.NxtPercursoLog
        mDbContexto = New brameRel.GestArmEntities(mSettings.ConnectionString)
    End Sub
    ''' <summary>
    ''' Instancia a klasse na modalidade de para funcionar no servidor ArmConnectorServer
    ''' A passagem por referência dos objectos criados melhora a performance da instanciação da klasse
    ''' </summary>
    ''' <param name="Log"></param>
    ''' <param name="sett"></param>
    ''' <remarks></remarks>
    Public Sub New(ByRef Log As WinLogger, ByRef sett As Settings)
        mSettings = sett
        mLog = Log
        mDbContexto = New brameRel.GestArmEntities(mSettings.ConnectionString)
    End Sub

    ''' <summary>
    ''' Verifica se as credencias de autenticação pertencem a um utilizador válido.
    ''' </summary>
    ''' <param name="usercod">Código do utilizador</param>
    ''' <param name="password">Password em claro</param>
    ''' <returns>Id do utilizador válido (diferente de zero). Se utilizador inválido retorna 0</returns>
    ''' <remarks></remarks>
    Public Function ValidateLogin(ByVal usercod As String, ByVal password As String) As Long
        Dim id As Long = 0
        Dim pId As New ObjectParameter("ID", id)
        Dim pass As String = velvovoCore.HelperCore.Encripta(password)
        mDbContexto.velvovo_ARM_Utilizadores_ValidateLogin(usercod, pass, pId)
        ValidateLogin = pId.Value
    End Function

    ''' <summary>
    ''' Devolver uma lista com todos os utilizadores
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetAll(quais As Integer) As List(Of velvovo_ARM_Utilizadores_GetAll_Result)
        Dim lista As ObjectResult(Of velvovo_ARM_Utilizadores_GetAll_Result) = Nothing
        mLog.LogInfo("ArmConnector:GetAll Inicio", mSettings.TipoLog = Settings.EnumTipoLog.EmDebug)
        Dim MSG As String
        Try
            If mDbContexto.Database.Connection.State <> ConnectionState.Open Then mDbContexto.Database.Connection.Open()
        Catch ex As Exception
            MSG = "ArmConnector:GetAll Erro " & ex.Message
            If Not (IsNothing(ex.InnerException)) Then
                MSG = MSG & vbNewLine &
                    "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(MSG, Diagnostics.EventLogEntryType.Error, 0, True)
        End Try
        Try
            lista = mDbContexto.velvovo_ARM_Utilizadores_GetAll(quais)
        Catch ex As Exception
            MSG = "ArmConnector:GetAll Erro Fase 2" & ex.Message
            If Not (IsNothing(ex.InnerException)) Then
                MSG = MSG & vbNewLine &
                    "Inner : " & ex.InnerException.Message
            End If
            mLog.LogInfo(MSG, Diagnostics.EventLogEntryType.Error, 0, True)
            Throw
        End Try
        GetAll = lista.ToList
    End Function

    ''' <summary>
    ''' Devolve um utilizador pelo seu Id
    ''' </summary>
    ''' <param name="Id">Id do utilizador</param>
    ''' <returns>Objecto com o utilizador selecionado. Retorna Nothing se não existir ou erro</returns>
    ''' <remarks></remarks>
    Public Function GetById(ByVal Id As Integer) As brameRel.velvovo_ARM_Utilizadores_Get_Result
        Dim Ut As brameRel.velvovo_ARM_Utilizadores_Get_Result = Nothing

        Dim lista As ObjectResult(Of brameRel.velvovo_ARM_Utilizadores_Get_Result) = mDbContexto.velvovo_ARM_Utilizadores_Get(Id)
        Dim Lst_Ut As List(Of brameRel.velvovo_ARM_Utilizadores_Get_Result) = lista.ToList()
        If Lst_Ut.Count > 0 Then
            Ut = Lst_Ut.First
            Ut.Password = velvovoCore.HelperCore.Desencripta(Ut.Password)
        End If
        GetById = Ut
    End Function

    ''' <summary>
    ''' Insere um novo utilizador 
    ''' </summary>
    ''' <param name="codutil">Código do utilizador</param>
    ''' <param name="nome">Nome do utilizador</param>
    ''' <param name="password">Password (sem critogafia)</param>
    ''' <param name="nivel">Nivel acesso</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function Add(ByVal codutil As String, ByVal nome As String, ByVal password As String, ByVal nivel As Integer) As ArmResult
        Dim arm_res As New ArmResult(ArmResult.EnumResultType.success, "")

        Dim lerrCode As New ObjectParameter("ERRO", 0)
        Dim pass As String = velvovoCore.HelperCore.Encripta(password)
        mDbContexto.velvovo_ARM_Utilizadores_Ins(codutil, nome, pass, nivel, lerrCode)
        If lerrCode.Value <> 0 Then
            arm_res.resType = ArmResult.EnumResultType.error
            arm_res.resMessage = "Erro ao inserir utilizador." & vbNewLine & ErrorDescription(lerrCode.Value)
        End If
        Add = arm_res
    End Function

    ''' <summary>
    ''' Altera um utilizador existente
    ''' </summary>
    ''' <remarks></remarks>
    Public Function Update(id As Integer, ByVal codutil As String, ByVal nome As String, ByVal password As String, ByVal nivel As Integer, ByVal activo As Integer) As ArmResult
        Dim arm_res As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim lerrCode As New ObjectParameter("ERRO", 0)
        Dim pass As String = velvovoCore.HelperCore.Encripta(password)
        mDbContexto.velvovo_ARM_Utilizadores_Upd(id, codutil, nome, pass, nivel, activo, lerrCode)
        If lerrCode.Value <> 0 Then
            arm_res.resType = ArmResult.EnumResultType.error
            arm_res.resMessage = "Erro ao alterar utilizador." & vbNewLine & ErrorDescription(lerrCode.Value)
        End If
        Update = arm_res
    End Function

    ''' <summary>
    ''' Remove um utilizador
    ''' </summary>
    ''' <param name="Id">Id do utilizador</param>
    ''' <returns>Resultado da execução do método</returns>
    ''' <remarks></remarks>
    Public Function Delete(ByVal Id As Integer) As ArmResult
        Dim arm_res As New ArmResult(ArmResult.EnumResultType.success, "")
        Dim lerrCode As New ObjectParameter("ERRO", 0)
        mDbContexto.velvovo_ARM_Utilizadores_Del(Id, lerrCode)
        If lerrCode.Value <> 0 Then
            arm_res.resType = ArmResult.EnumResultType.error
            arm_res.resMessage = "Erro ao remover utilizador." & vbNewLine & ErrorDescription(lerrCode.Value)
        End If
        Delete = arm_res
    End Function


    ''' <summary>
    ''' Gera uma mensagem de erro em função do código recebido
    ''' </summary>
    ''' <param name="lError">Código de erro a traduzir</param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function ErrorDescription(ByVal lError As Long) As String
        Dim tmp As String = ""
        Select Case lError
            Case 11080
                tmp = "Código de utilizador já existe."
            Case 11081
                tmp = "Id inválido ou inexistente."
            Case 11082
                tmp = "Código de utilizador, já se encontra em uso por outro utilizador."
            Case 11083
                tmp = "Utilizador não pode ser removido. Está referenciado em Encomendas."
            Case Else
                tmp = "Erro desconhecido."
        End Select
        ErrorDescription = tmp
    End Function

    Sub Dispose() Implements IDisposable.Dispose

        Dispose(True)

        GC.SuppressFinalize(Me)

    End Sub

    ''' <summary>
    ''' Fecha o dbContext com a base de dados
    ''' </summary>
    ''' <remarks></remarks>
    Protected Overridable Sub Dispose(disposing As Boolean)

        If Not Me.disposed Then

            If disposing Then

            End If

            mDbContexto.Dispose()

        End If

        Me.disposed = True

    End Sub


End Class
