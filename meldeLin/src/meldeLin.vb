' Loads the program's settings once, at construction, and exposes them as read-only properties.
' The constructor first reads key/value pairs from the application's appSettings. If that section
' is absent or empty, it parses a config XML in the current directory instead. It then reads a
' next.win file, whose folder came from that first step, to derive an image folder. PercursoLog,
' TipoLog and ConnectionString are recomputed from the stored strings on each call, while the
' small classes at the end are plain data holders.
Imports System.Linq
Imports System.Data.SqlClient
Imports System.Xml
Public Class Settings
#Region "Constantes do ficheiro NETWIN"
    ''' <summary>
    ''' The folder from ApiPercursoNext gets next.win appended to find the file, the lowercase
    ''' percimgweb key is matched inside it, and _ARTG\ is appended after the company value to form
    ''' the image folder.
    ''' </summary>
    Private Const cNextWinName = "next.win"
    Private Const cNextWinComandoPercImg = "percimgweb"
    Private Const cNextSufixoPercImg = "_ARTG\"
#End Region
#Region "Variaveis Privadas"
    ''' <summary>
    ''' Each field holds the raw string as read, starting empty. An appSettings key that is absent
    ''' sets its field to Nothing.
    ''' </summary>
    Private mVelvovoPercursoNextWin As String = ""

    Private mVelvovoEmpresaNext As String = ""

    Private mVelvovoUserApiNext As String = ""
    Private mVelvovoPasswordApiNext As String = ""

    Private mVelvovoUserApiNextAlt As String = ""
    Private mVelvovoPasswordApiNextAlt As String = ""

    Private mVelvovoPercursoLogNext As String = ""
    Private mVelvovoPercursoImagens As String = ""

    Private mVelvovoUserSql As String = ""
    Private mVelvovoPasswordSql As String = ""
    Private mVelvovoBaseDadosSql As String = ""
    Private mVelvovoServerSql As String = ""

    Private mVelvovoTipoLog As String = ""
    Private mVelvovoPercursoLog As String = ""

    Private mVelvovoPostoLocal As String = ""

    Private mVelvovoModulos As String = ""
    Private mVelvovoVersao As String = ""

#End Region
#Region "Construtores"
    ''' <summary>
    ''' The order matters because LerNextWin uses the next.win folder and company values that the
    ''' config read fills in first.
    ''' </summary>
    Public Sub New()

        Me.LerConfigOnConfig()

        Me.LerNextWin()

    End Sub
#End Region
#Region "Propriedades"
    ReadOnly Property PercursoLog As String
        Get
            ' Adds a trailing backslash only when missing, so "C:\Logs" becomes "C:\Logs\" and
            ' "C:\Logs\" is unchanged, letting callers append a file name directly.
            Return IIf(Right(mVelvovoPercursoLog, 1) = "\", mVelvovoPercursoLog, mVelvovoPercursoLog & "\")
        End Get
    End Property
    ReadOnly Property TipoLog As EnumTipoLog
        Get
            ' The comparison is case-insensitive, so "Sempre" or "SEMPRE" also selects debug
            ' logging, and any other value, empty included, gives EmErro.
            If LCase(Me.mVelvovoTipoLog) = "sempre" Then
                Return EnumTipoLog.EmDebug
            Else
                Return EnumTipoLog.EmErro
            End If
        End Get
    End Property

    ReadOnly Property ConnectionString As String
        Get

            ' A fresh Entity Framework connection string is built on every read, so it reflects
            ' the current SQL fields.
            Dim oSQLBuilder As New SqlConnectionStringBuilder()


            ' MARS lets several result sets stay open on one connection at the same time.
            oSQLBuilder.MultipleActiveResultSets = True
            oSQLBuilder.DataSource = Me.mVelvovoServerSql
            oSQLBuilder.InitialCatalog = Me.mVelvovoBaseDadosSql
            oSQLBuilder.UserID = Me.mVelvovoUserSql
            oSQLBuilder.Password = Me.mVelvovoPasswordSql
            ' With PersistSecurityInfo set, the password stays readable from the connection after
            ' it is opened.
            oSQLBuilder.PersistSecurityInfo = True

            Dim oEntBuilder As New System.Data.Entity.Core.EntityClient.EntityConnectionStringBuilder()

            oEntBuilder.ProviderConnectionString = oSQLBuilder.ToString
            oEntBuilder.Metadata = "res://*/GestArmModel.csdl|res://*/GestArmModel.ssdl|res://*/GestArmModel.msl"
            oEntBuilder.Provider = "System.Data.SqlClient"

            Return oEntBuilder.ToString


        End Get
    End Property

    ReadOnly Property PostoId As String
        Get
            Return mVelvovoPostoLocal
        End Get
    End Property


    ReadOnly Property NxtPercursoNextWin As String
        Get
            Return Me.mVelvovoPercursoNextWin
        End Get
    End Property

    ReadOnly Property NxtPercursoLog As String
        Get
            Return Me.mVelvovoPercursoLogNext
        End Get
    End Property

    ReadOnly Property NxtPercursoImagens As String
        Get
            Return Me.mVelvovoPercursoImagens
        End Get
    End Property

    ReadOnly Property NxtEmpresa As String
        Get
            Return Me.mVelvovoEmpresaNext
        End Get
    End Property

    ReadOnly Property NxtUser As String
        Get
            Return Me.mVelvovoUserApiNext
        End Get
    End Property
    ReadOnly Property NxtPassWord As String
        Get
            Return Me.mVelvovoPasswordApiNext
        End Get
    End Property

    ReadOnly Property NxtUserAlt As String
        Get
            Return Me.mVelvovoUserApiNextAlt
        End Get
    End Property
    ReadOnly Property NxtPassWordAlt As String
        Get
            Return Me.mVelvovoPasswordApiNextAlt
        End Get
    End Property



    ReadOnly Property LicenciamentoModulos As String
        Get
            Return Me.mVelvovoModulos
        End Get
    End Property

    ReadOnly Property LicenciamentoVersao As String
        Get
            Return Me.mVelvovoVersao
        End Get
    End Property


    ReadOnly Property BdServer As String
        Get
            Return Me.mVelvovoServerSql
        End Get
    End Property
    ReadOnly Property BdDataBase As String
        Get
            Return Me.mVelvovoBaseDadosSql
        End Get
    End Property

    ReadOnly Property BdUserId As String
        Get
            Return Me.mVelvovoUserSql
        End Get
    End Property
    ReadOnly Property BdUserPassword As String
        Get
            Return Me.mVelvovoPasswordSql
        End Get
    End Property

#End Region

#Region "MÉTODOS PRIVADOS"
    Private Sub LerConfigOnConfig()
        Dim appSettings As Specialized.NameValueCollection = System.Configuration.ConfigurationManager.AppSettings
        ' The external file is read only when appSettings is missing or has no entries. A
        ' non-empty section with some keys absent leaves those fields as Nothing. Any exception
        ' inside the Try is discarded, keeping the fields set before it.
        If Not IsNothing(appSettings) Then
            If appSettings.Count > 0 Then
                Try
                    Me.mVelvovoUserApiNext = System.Configuration.ConfigurationManager.AppSettings("ApiUser")
                    Me.mVelvovoPasswordApiNext = System.Configuration.ConfigurationManager.AppSettings("ApiPassword")

                    Me.mVelvovoUserApiNextAlt = System.Configuration.ConfigurationManager.AppSettings("ApiUserAlt")
                    Me.mVelvovoPasswordApiNextAlt = System.Configuration.ConfigurationManager.AppSettings("ApiPasswordAlt")

                    Me.mVelvovoEmpresaNext = System.Configuration.ConfigurationManager.AppSettings("ApiEmpresa")
                    Me.mVelvovoPercursoLogNext = System.Configuration.ConfigurationManager.AppSettings("ApiPercursoLog")
                    Me.mVelvovoPercursoNextWin = System.Configuration.ConfigurationManager.AppSettings("ApiPercursoNext")

                    Me.mVelvovoUserSql = System.Configuration.ConfigurationManager.AppSettings("SqlUser")
                    Me.mVelvovoPasswordSql = System.Configuration.ConfigurationManager.AppSettings("SqlPassword")
                    Me.mVelvovoBaseDadosSql = System.Configuration.ConfigurationManager.AppSettings("SqlBaseDados")
                    Me.mVelvovoServerSql = System.Configuration.ConfigurationManager.AppSettings("SqlServer")

                    Me.mVelvovoTipoLog = System.Configuration.ConfigurationManager.AppSettings("velvovoTipoLog")
                    Me.mVelvovoPercursoLog = System.Configuration.ConfigurationManager.AppSettings("velvovoPercursoLog")

                    Me.mVelvovoPostoLocal = System.Configuration.ConfigurationManager.AppSettings("velvovoPostoLocal")

                    Me.mVelvovoModulos = System.Configuration.ConfigurationManager.AppSettings("velvovoModulos")
                    Me.mVelvovoVersao = System.Configuration.ConfigurationManager.AppSettings("velvovoVersao")
                Catch ex As Exception

                End Try
            Else
                Me.LerConfigExternal()
            End If
        Else
            Me.LerConfigExternal()
        End If
    End Sub

    Private Sub LerConfigExternal()
        Dim xmlDoc As New Xml.XmlDocument()
        Dim nodeList As XmlNodeList
        Dim sPercurso As String
        Dim attrColl As XmlAttributeCollection

        ' CurDir is the process's working directory, which can differ from the executable's
        ' folder. A missing or malformed file makes Load throw out of the constructor, since
        ' nothing here catches it.
        sPercurso = CurDir()

        xmlDoc.Load(sPercurso & "\GestArm_Eg.EXE.Config")
        nodeList = xmlDoc.SelectNodes("/configuration/appSettings/add")
        For Each node As XmlNode In nodeList
            attrColl = node.Attributes
            ' Each add element is assumed to hold the key as its first attribute and the value as
            ' its second. Unknown keys are ignored, and a repeated key overwrites the earlier
            ' value.
            Select Case attrColl(0).Value
                Case "ApiUser"
                    Me.mVelvovoUserApiNext = attrColl(1).Value

                Case "ApiPassword"
                    Me.mVelvovoPasswordApiNext = attrColl(1).Value

                Case "ApiUserAlt"
                    Me.mVelvovoUserApiNextAlt = attrColl(1).Value

                Case "ApiPasswordAlt"
                    Me.mVelvovoPasswordApiNextAlt = attrColl(1).Value

                Case "ApiEmpresa"
                    Me.mVelvovoEmpresaNext = attrColl(1).Value

                Case "ApiPercursoLog"
                    Me.mVelvovoPercursoLogNext = attrColl(1).Value

                Case "ApiPercursoNext"
                    Me.mVelvovoPercursoNextWin = attrColl(1).Value

                Case "SqlUser"
                    Me.mVelvovoUserSql = attrColl(1).Value

                Case "SqlPassword"
                    Me.mVelvovoPasswordSql = attrColl(1).Value

                Case "SqlBaseDados"
                    Me.mVelvovoBaseDadosSql = attrColl(1).Value

                Case "SqlServer"
                    Me.mVelvovoServerSql = attrColl(1).Value

                Case "velvovoTipoLog"
                    Me.mVelvovoTipoLog = attrColl(1).Value

                Case "velvovoPercursoLog"
                    Me.mVelvovoPercursoLog = attrColl(1).Value

                Case "velvovoPostoLocal"
                    Me.mVelvovoPostoLocal = attrColl(1).Value

                Case "velvovoModulos"
                    Me.mVelvovoModulos = attrColl(1).Value

                Case "velvovoVersao"
                    Me.mVelvovoVersao = attrColl(1).Value
            End Select

        Next

    End Sub

    Private Sub LerNextWin()
        Dim sPercurso As String = ""

        sPercurso = Me.mVelvovoPercursoNextWin

        ' The same trailing-backslash rule is used here, so "D:\Cfg" yields "D:\Cfg\next.win".
        sPercurso = IIf(Right(sPercurso, 1) = "\", sPercurso, sPercurso & "\") + cNextWinName

        Try
            Dim sWinCnt, sLinha, sPercursoFinal As String
            Dim aLinha() As String
            Dim aTokens() As String

            ' The whole file is read at once. If it cannot be opened, the exception is swallowed
            ' below and the image folder stays as it was, normally empty.
            Using eReader As IO.StreamReader = New IO.StreamReader(sPercurso)
                sWinCnt = eReader.ReadToEnd
            End Using

            sPercursoFinal = ""

            If Len(Trim(sWinCnt)) > 0 Then

                ' Only CRLF separates lines, so a file using bare LF is treated as one line.
                aLinha = Split(sWinCnt, vbCrLf)

                For Each sLinha In aLinha
                    Dim iPos As Integer
                    Dim sCmd, sValue As String

                    ' Text from the first apostrophe onward is treated as a comment, which also
                    ' cuts an apostrophe inside a value.
                    iPos = InStr(sLinha, "'")
                    If iPos > 0 Then sLinha = Left(sLinha, iPos - 1)

                    If Len(Trim(sLinha)) > 0 Then

                        aTokens = Split(sLinha, "=")
                        sCmd = Trim(aTokens(0))
                        ' For "percimgweb = D:\Imgs" this gives sCmd "percimgweb" and sValue
                        ' "D:\Imgs". A line without "=" gives an empty value, and text after a
                        ' second "=" is dropped.
                        sValue = If(UBound(aTokens) < 1, "", Trim(aTokens(1)))
                        sValue = Trim(sValue)

                        ' Matching is case-insensitive because the constant is lowercase. When the
                        ' key appears more than once, the last occurrence wins.
                        If LCase(sCmd) = cNextWinComandoPercImg Then
                            sPercursoFinal = sValue
                        End If

                    End If

                Next

            End If

            If sPercursoFinal <> "" Then
                ' For example, value "D:\Imgs" with company "EMP" gives "D:\Imgs\EMP_ARTG\". An
                ' empty or absent key leaves the result empty, with no company or suffix added.
                sPercursoFinal = IIf(Right(sPercursoFinal, 1) = "\", sPercursoFinal, sPercursoFinal & "\") + Me.mVelvovoEmpresaNext + cNextSufixoPercImg
            End If
            Me.mVelvovoPercursoImagens = sPercursoFinal

        Catch ex As Exception

        End Try
    End Sub

#End Region
#Region "Enumerados"
    ''' <summary>
    ''' EmErro is 0, so it is the default value of the enum. The business layer names the debug level
    ''' Trace, LogLigacao or Debug.
    ''' </summary>
    Public Enum EnumTipoLog
        EmErro = 0
        EmDebug = 1
        ''' <summary>
        ''' These aliases share value 1, so comparing a TipoLog of EmDebug against any of them is
        ''' true.
        ''' </summary>
        Trace = EmDebug
        LogLigacao = EmDebug
        Debug = EmDebug
    End Enum
#End Region
End Class

''' <summary>
''' Carries an outcome kind plus an optional text. Callers test resType rather than relying on the
''' message.
''' </summary>
Public Class ArmResult
    Property resType As EnumResultType
    Property resMessage As String

    ''' <summary>
    ''' When Message is omitted, resMessage is the empty string rather than Nothing.
    ''' </summary>
    Sub New(Type As EnumResultType, Optional Message As String = "")
        resType = Type
        resMessage = Message
    End Sub
    Enum EnumResultType
        success
        [error]
        warning
    End Enum
End Class

''' <summary>
''' Groups four values set together through the constructor, with no validation or defaults, and
''' they are reassignable afterwards through the public setters.
''' </summary>
Public Class NextDocumentKey

    Property Tipo As String
    Property Numero As Long
    Property Serie As Short
    Property Ano As Short
    Sub New(_Tipo As String, _Numero As Long, _Serie As Short, _Ano As Short)

        Tipo = _Tipo
        Numero = _Numero
        Serie = _Serie
        Ano = _Ano
    End Sub
End Class

''' <summary>
''' A plain property bag with no constructor or logic, so string properties start as Nothing and the
''' Short ones as 0 until a caller assigns them.
''' </summary>
Public Class NextSettings

    Public Property DefaultFormatData() As String
    Public Property DefaultMoeda() As String
    Public Property DefaultRegimeIVA() As String
    Public Property DefaultTipoPreco() As Short
    Public Property DefaultIvaIncluido() As Short

    Public Property ApiUserId() As String
    Public Property ApiPassWord() As String
    Public Property ApiEmpresa() As String
    Public Property ApiNextWin() As String
    Public Property ApiLogFile() As String

End Class
