Option Explicit On


Imports System.Runtime.InteropServices

''' <summary>
''' classe que representa um artigo para expedição, contendo campos da segunda instrução
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWArtEmExpedicao

    ''' <summary>
    ''' AutoDual builds the COM interface from member order, so adding, removing or reordering
    ''' properties changes its layout for early-bound clients.
    ''' </summary>
    Public Property ARTCOD As String
    Public Property LNTIPO As String
    Public Property ARTNOM As String
    Public Property QNTNEC As Double
    Public Property QNTREC As Double
    Public Property QNTSEP As Double
    Public Property QNTCNF As Double

    ''' <summary>
    ''' This parameterless constructor lets COM clients create the object directly.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' construtor que facilita a leitura e cópia dos dados retornados do Dal
    ''' </summary>
    Public Sub New(ByVal _ARTCOD As String, _LNTIPO As String, _ARTNOM As String, _QNTNEC As Decimal?, _QNTREC As Decimal?, _QNTSEP As Decimal?, _QNTCNF As Decimal?)
        Me.ARTCOD = _ARTCOD
        Me.LNTIPO = _LNTIPO
        Me.ARTNOM = _ARTNOM
        ' IIf returns Object, so the Decimal is converted to Double when assigned. A missing
        ' quantity becomes 0 and cannot be told apart from a real zero.
        Me.QNTNEC = IIf(IsNothing(_QNTNEC), 0, _QNTNEC)
        Me.QNTREC = IIf(IsNothing(_QNTREC), 0, _QNTREC)
        Me.QNTSEP = IIf(IsNothing(_QNTSEP), 0, _QNTSEP)
        Me.QNTCNF = IIf(IsNothing(_QNTCNF), 0, _QNTCNF)
    End Sub
End Class

Public Class CWLstArtEmExpedicao
    Inherits CWExpResult

    ''' <summary>
    ''' This is a Microsoft.VisualBasic.Collection. Its items are 1-based and untyped, so
    ''' clients must cast each item they read.
    ''' </summary>
    Public Property List As New Collection
End Class

''' <summary>
''' Classe que representa uma contagem de um codigo de barras.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWContagem
    Inherits CWExpResult

    ''' <summary>
    ''' ID da contagem
    ''' </summary>
    Property Id As Integer

    ''' <summary>
    ''' Id do terminal que efetuou a contagem
    ''' </summary>
    Property Terminal As String

    ''' <summary>
    ''' Data e hora da contagem.
    ''' </summary>
    Property DataContagem As String

    ''' <summary>
    ''' Código de barras do artigo
    ''' </summary>
    Property CodigoBarras As String

    ''' <summary>
    ''' Código do armazem
    ''' </summary>
    Property CodArmazem As String

    ''' <summary>
    ''' Codigo do artigo
    ''' </summary>
    Property CodArtigo As String

    ''' <summary>
    ''' Nome do artigo
    ''' </summary>
    Property ArtigoNome As String

    ''' <summary>
    ''' Unidade utilizada na contagem
    ''' </summary>
    Property UnidadeContagem As String

    ''' <summary>
    ''' Unidade BAse do Artigo
    ''' </summary>
    Property UnidadeBase As String

    ''' <summary>
    ''' Contagem efetuada, multiplicado pelo fator da conta
    ''' </summary>
    Property Contagem As Double

    ''' <summary>
    ''' Contagem convertida para a unidade base
    ''' </summary>
    Property ContagemFinal As Double

    ''' <summary>
    ''' indica se já foi integrado ou não
    ''' </summary>
    Property Integrado As Integer

    ''' <summary>
    ''' Preparação a que a linha pertence
    ''' </summary>
    Property PreparacaoId As Integer

    ''' <summary>
    ''' Because this is the only constructor, COM clients cannot create this class and only
    ''' receive instances from .NET code.
    ''' </summary>
    Public Sub New(ByVal _Id As Integer, ByVal _Terminal As String, _DataContagem As String, _CodigoBarras As String, _CodArmazem As String, _CodArtigo As String, _ArtigoNome As String, _UnidadeContagem As String, _UnidadeBase As String, _Contagem As Decimal?, _ContagemFinal As Decimal?, _Integrado As Integer?, _PreparacaoId As Integer?)
        Me.Id = _Id
        Me.Terminal = _Terminal
        Me.DataContagem = _DataContagem
        Me.CodigoBarras = _CodigoBarras
        Me.CodArmazem = _CodArmazem
        Me.CodArtigo = _CodArtigo
        Me.ArtigoNome = _ArtigoNome
        Me.UnidadeContagem = _UnidadeContagem
        Me.UnidadeBase = _UnidadeBase
        Me.Contagem = IIf(IsDBNull(_Contagem), 0, _Contagem)
        Me.ContagemFinal = IIf(IsDBNull(_ContagemFinal), 0, _ContagemFinal)
        Me.Integrado = IIf(IsDBNull(_Integrado), 0, _Integrado)
        Me.PreparacaoId = IIf(IsDBNull(_PreparacaoId), 0, _PreparacaoId)

        ' Every count built here is marked as a successful result with an empty message.
        resMessage = ""
        resType = CWExpResult.EnumResultType.success

    End Sub

End Class

''' <summary>
''' Classe que representa uma coleção de contagens.
''' </summary>
Public Class CWLstContagens
    Inherits CWExpResult

    Property Lst As New Collection()
End Class

''' <summary>
''' Classe que representa o header de uma Preparação de Mercadoria para Contagem.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWPreparacaoHeader
    Inherits CWExpResult

    ''' <summary>
    ''' Values follow declaration order: InventarioInicial=0, AcertoInventario=1,
    ''' InventarioInicialComZeros=2. Reordering or inserting members changes the integers that
    ''' COM clients see.
    ''' </summary>
    Enum EnumPreparacaoTipo As Integer
        InventarioInicial
        AcertoInventario
        InventarioInicialComZeros
    End Enum

    Property Id As Integer
    Property DataCriacao As DateTime
    Property DataFecho As DateTime
    Property Fechada As Boolean
    Property Descricao As String
    Property Tipo As EnumPreparacaoTipo

End Class

''' <summary>
''' Classe que representa um conjunto de Preparações para Contagem.
''' </summary>
Public Class CWLstPreparacaoHeader
    Inherits CWExpResult

    Property Lst As New Collection()

End Class

''' <summary>
''' Classe que representa um codigo de barra de um artigo para contagem.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWContagemValidaCodBar
    Inherits CWExpResult


    Public Property CodBarras As String
    Public Property CodArtigo As String
    Public Property ArtNome As String
    Public Property CodBarQtd As Double ' (8, 3)
    Public Property CodBarUni As String
    Public Property CodBarTipo As Int32 '  smallint
    Public Property ArtUnBase As String
    Public Property ArtUnEmbalagem As String
    Public Property ArtUnTransporte As String
    Public Property ArtFactorEmbalagem As Double ' (15, 6)
    Public Property ArtFactorTransporte As Double '  (15, 6)


    ''' <summary>
    ''' Parameters are non-nullable, so callers must replace database nulls before calling.
    ''' Decimal values are widened to Double and may lose exact decimal precision.
    ''' </summary>
    Public Sub New(ByVal _CodBarras As String, _CodArtigo As String, _ArtNome As String, _CodBarQtd As Decimal,
                   _CodBarUni As String, _CodBarTipo As Int16, _ArtUnBase As String, _ArtUnEmbalagem As String, _ArtUnTransporte As String, _ArtFactorEmbalagem As Decimal, _ArtFactorTransporte As Decimal)
        Me.CodBarras = _CodBarras
        Me.CodArtigo = _CodArtigo
        Me.ArtNome = _ArtNome
        Me.CodBarQtd = _CodBarQtd
        Me.CodBarUni = _CodBarUni
        ' The Int16 parameter widens to Int32 with no loss.
        Me.CodBarTipo = _CodBarTipo
        Me.ArtUnBase = _ArtUnBase
        Me.ArtUnEmbalagem = _ArtUnEmbalagem
        Me.ArtUnTransporte = _ArtUnTransporte
        Me.ArtFactorEmbalagem = _ArtFactorEmbalagem
        Me.ArtFactorTransporte = _ArtFactorTransporte

        ' Every object built here is marked as a successful result with an empty message.
        resMessage = ""
        resType = CWExpResult.EnumResultType.success

    End Sub

End Class
