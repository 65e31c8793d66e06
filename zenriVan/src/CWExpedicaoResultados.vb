Imports System.Runtime.InteropServices

''' <summary>
''' <para>Json: Define o wrapper "CWHistRuptura"</para>
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWHistRuptura
    Inherits CWExpResult
    ''' <summary>
    ''' <para>Json: Retorna o Tipo de documento da encomenda</para>
    ''' <para>MivaTor Propreties:ENCTPDOC</para>  
    ''' </summary>
    Public Property ENCTPDOC As String
    ''' <summary>
    ''' <para>Json: Retorna a Serie do documento da encomenda</para>
    ''' <para>MivaTor Propreties:ENCSERIE</para>  
    ''' </summary>
    Public Property ENCSERIE As String
    ''' <summary>
    ''' <para>Json: Retorna o Numero da encomenda</para>
    ''' <para>MivaTor Propreties:ENCNUMDOC</para>  
    ''' </summary>
    Public Property ENCNUMDOC As Integer
    ''' <summary>
    ''' <para>Json: Retorna a data da encomenda</para>
    ''' <para>MivaTor Propreties:ENCDATA</para>  
    ''' </summary>
    Public Property ENCDATA As String

    ''' <summary>
    ''' <para>Json: Retorna o Tipo de documento da Fatura</para>
    ''' <para>MivaTor Propreties:FATTPDOC</para>  
    ''' </summary>
    Public Property FATTPDOC As String
    ''' <summary>
    ''' <para>Json: Retorna a Serie do documento da Fatura</para>
    ''' <para>MivaTor Propreties:FATSERIE</para>  
    ''' </summary>
    Public Property FATSERIE As String
    ''' <summary>
    ''' <para>Json: Retorna o Numero da Fatura</para>
    ''' <para>MivaTor Propreties:FATNUMDOC</para>  
    ''' </summary>
    Public Property FATNUMDOC As Integer
    ''' <summary>
    ''' <para>Json: Retorna a data da Fatura</para>
    ''' <para>MivaTor Propreties:FATDATA</para>  
    ''' </summary>
    Public Property FATDATA As String
    ''' <summary>
    ''' <para>Json: Retorna o codigo do Cliente</para>
    ''' <para>MivaTor Propreties:CLIECODIGO</para>  
    ''' </summary>
    Public Property CLIECODIGO As String
    ''' <summary>
    ''' <para>Json: Retorna o nome do Cliente</para>
    ''' <para>MivaTor Propreties:CLIENOME</para>  
    ''' </summary>
    Public Property CLIENOME As String
    ''' <summary>
    ''' <para>Json: Retorna o codigo do Responsável</para>
    ''' <para>MivaTor Propreties:VENDCODIGO</para>  
    ''' </summary>
    Public Property VENDCODIGO As String
    ''' <summary>
    ''' <para>Json: Retorna o nome do Responsável</para>
    ''' <para>MivaTor Propreties:VENDNOME</para>  
    ''' </summary>
    Public Property VENDNOME As String
    ''' <summary>
    ''' <para>Json: Retorna o Codigo do Artigo</para>
    ''' <para>MivaTor Propreties:ENCLARTCOD</para>  
    ''' </summary>
    Public Property ENCLARTCOD As String
    ''' <summary>
    ''' <para>Json: Retorna a Designaçao do Artigo</para>
    ''' <para>MivaTor Propreties:ENCLARTDES</para>  
    ''' </summary>
    Public Property ENCLARTDES As String
    ''' <summary>
    ''' <para>Json: Retorna o Grupo do Artigo</para>
    ''' <para>MivaTor Propreties:ARTGRUPO</para>  
    ''' </summary>
    Public Property ARTGRUPO As String
    ''' <summary>
    ''' <para>Json: Retorna a Quantidade de Origem</para>
    ''' <para>MivaTor Propreties:ENCLQTDORI</para>  
    ''' </summary>
    Public Property ENCLQTDORI As Double
    ''' <summary>
    ''' <para>Json: Retorna o valor de Origem</para>
    ''' <para>MivaTor Propreties:ENCLVALORO</para>  
    ''' </summary>
    Public Property ENCLVALORO As Double
    ''' <summary>
    ''' <para>Json: Retorna a Quantidade da fatura</para>
    ''' <para>MivaTor Propreties:FATQUANTID</para>  
    ''' </summary>
    Public Property FATQUANTID As Double
    ''' <summary>
    ''' <para>Json: Retorna o valor da fatura</para>
    ''' <para>MivaTor Propreties:FATVALOR</para>  
    ''' </summary>
    Public Property FATVALOR As Double
    ''' <summary>
    ''' <para>Json: Retorna o Total Quantidade</para>
    ''' <para>MivaTor Propreties:TOTQUANT</para>  
    ''' </summary>
    Public Property TOTQUANT As Double
    ''' <summary>
    ''' <para>Json: Retorna o total de valor</para>
    ''' <para>MivaTor Propreties:TOTVALOR</para>  
    ''' </summary>
    Public Property TOTVALOR As Double
End Class

''' <summary>
''' <para>Json: Define o wrapper "CWLstHistRupturas"</para>
''' </summary>
Public Class CWLstHistRupturas
    Inherits CWExpResult
    ''' <summary>
    ''' <para>Json: retorn a Lista de Histórico de Rupturas</para>
    ''' <para>MivaTor Propreties:List</para>  
    ''' </summary>
    ''' <returns>Lista de Linhas de encomendas do Histórico de Rupturas</returns>
    Public Property Lst As New Collection
End Class
''' <summary>
''' <para>Json: Define o wrapper "CWEncomendaLinhaConferencia"</para>
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWEncomendaLinhaConferencia
    Inherits CWExpResult

    ''' <summary>
    ''' <para>Json: preenchido apenas no Documento ID</para>
    ''' <para>MivaTor Propreties:</para>  
    ''' </summary>
    ''' <returns>Documento ID</returns>
    Public Property [ID] As Integer
    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: Encomenda </para>  
    ''' </summary>
    ''' <returns>Id Encomenda</returns>
    Public Property Encomenda As Integer

    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: Artigo </para>  
    ''' </summary>
    ''' <returns>Codigo do artigo</returns>
    Public Property Artigo As String

    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: Nome</para>  
    ''' </summary>
    ''' <returns>Designação do artigo</returns>
    Public Property NOME As String

    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: Quantidade</para>  
    ''' </summary>
    Public Property Quantidade As Double
    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: Palete</para>  
    ''' </summary>
    Public Property Palete As String
    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: Terminal</para>  
    ''' </summary>
    Public Property Terminal As String
    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: UserCriacao</para>  
    ''' </summary>
    Public Property UserCriacao As Integer
    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: USRNEWNOME</para>  
    ''' </summary>
    Public Property USRNEWNOME As String
    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: DataCriacao</para>  
    ''' </summary>
    Public Property DataCriacao As String
    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: UserAlteracao</para>  
    ''' </summary>
    Public Property UserAlteracao As Integer
    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: USRUPDNOME</para>  
    ''' </summary>
    Public Property USRUPDNOME As String
    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: DataAlteracao</para>  
    ''' </summary>
    Public Property DataAlteracao As String
End Class

''' <summary>
''' <para>Json: Define o wrapper "CWLstEncomendaLinhaConferencia"</para>
''' </summary>
Public Class CWLstEncomendaLinhaConferencia
    Inherits CWExpResult

    ''' <summary>
    ''' <para>Json: preenchido apenas no LstEncomendas</para>
    ''' <para>MivaTor Propreties: List</para>  
    ''' </summary>
    Public Property Lst As New Collection
End Class

''' <summary>
''' <para>Json: Define o wrapper "CWExpArtInfo"</para>
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWExpArtInfo
    Inherits CWExpResult
    ''' <summary>
    ''' <para>Json: Referente ao Id do artigo , use preferencialmente o campo Artigo</para>
    ''' <para>MivaTor Propreties: Id </para>  
    ''' </summary>
    Public Property Id As Integer
    ''' <summary>
    ''' <para>Json:  usado nas funções wms</para>
    ''' <para>MivaTor Propreties: Encomenda </para>  
    ''' </summary>
    Public Property Encomenda As Integer
    ''' <summary>
    ''' <para>Json:  retorna o código do artigo</para>
    ''' <para>MivaTor Propreties: Artigo </para>  
    ''' </summary>
    Public Property Artigo As String
    ''' <summary>
    ''' <para>Json: retorna o código de barras</para>
    ''' <para>MivaTor Propreties: CodBarra </para>  
    ''' </summary>
    Public Property CodBarras As String
    ''' <summary>
    ''' <para>Json: Retorna a Descrição do Artigo</para>
    ''' <para>MivaTor Propreties: Descricao </para>  
    ''' </summary>
    Public Property Descricao As String
    ''' <summary>
    ''' <para>Json: Retorna o código da localização </para>
    ''' <para>MivaTor Propreties: FirstLocal</para>  
    ''' </summary>
    Public Property CodLocalizacao As String
    ''' <summary>
    ''' <para>Json: Retorna o valor da Existencia</para>
    ''' <para>MivaTor Propreties: Existencia </para>  
    ''' </summary>
    Public Property Existencia As Double

    ''' <summary>
    ''' <para>Json: *PODE VIR VAZIO </para>
    ''' <para>MivaTor Propreties: QntNec </para>  
    ''' </summary>
    Public Property QntNec As Double

    ''' <summary>
    ''' <para>Json: *PODE VIR VAZIO </para>
    ''' <para>MivaTor Propreties: QntRec </para>  
    ''' </summary>
    Public Property QntRec As Double

    ''' <summary>
    ''' <para>Json: *PODE VIR VAZIO </para>
    ''' <para>MivaTor Propreties: TUTSep </para>  
    ''' </summary>
    Public Property QntSep As Double

    ''' <summary>
    ''' <para>Json: *PODE VIR VAZIO </para>
    ''' <para>MivaTor Propreties:  </para>  
    ''' </summary>
    Public Property QntTrf As Double
    ''' <summary>
    ''' <para>Json: *PODE VIR VAZIO </para>
    ''' <para>MivaTor Propreties:  </para>  
    ''' </summary>
    Public Property LinTrf As Double

    ''' <summary>
    ''' <para>Json: *PODE VIR VAZIO </para>
    ''' <para>MivaTor Propreties:  </para>  
    ''' </summary>
    Public Property FactorEmbalagem As Double

End Class

''' <summary>
''' AutoDual exposes a dual class interface whose layout follows member order, so adding, removing
''' or reordering public members changes the interface that early-bound COM clients were compiled
''' against.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWPackingListLinha

    ''' <summary>
    ''' The three integer keys are copied as given, and zero is kept without substitution.
    ''' </summary>
    Public Property Id As Integer

    Public Property Encomenda As Integer

    Public Property EncLinha As Integer

    ''' <summary>
    ''' Artigo is not defaulted, so a Nothing code stays Nothing, unlike Nome, CodBarras and
    ''' Paletes.
    ''' </summary>
    Public Property Artigo As String

    Public Property Nome As String
    Public Property CodBarras As String
    ''' <summary>
    ''' Factor and Unidades arrive as Decimal? and are stored as Double, so very long decimals are
    ''' rounded to about 15 significant digits.
    ''' </summary>
    Public Property Factor As Double
    Public Property Unidades As Double
    Public Property Caixas As Integer
    Public Property Paletes As String
    Public Property Ordem As Integer

    ''' <summary>
    ''' DBTS holds the same array instance passed to the constructor, so later changes to the
    ''' caller's array also show here.
    ''' </summary>
    Public Property DBTS As Byte()

    ''' <summary>
    ''' COM clients can only create the object through this public parameterless constructor. Here
    ''' every string stays Nothing, not "", and every number stays 0.
    ''' </summary>
    Public Sub New()
    End Sub

    ''' <summary>
    ''' The nullable parameters let a caller pass missing values. Each one becomes "" or 0, so COM
    ''' clients do not receive null for those fields.
    ''' </summary>
    Public Sub New(_Id As Integer, _Encomenda As Integer, _EncLinha As Integer, _Artigo As String, _Nome As String, _CodBarras As String, _Factor As Decimal?, _Unidades As Decimal?, _Caixas As Integer?, _Paletes As String, _Ordem As Integer?, _DBTS As Byte())

        Id = _Id
        Encomenda = _Encomenda
        EncLinha = _EncLinha
        Artigo = _Artigo
        ' IIf always evaluates both branches and returns Object. That is harmless here because
        ' neither branch has side effects, but a branch that could fail would fail even when not
        ' chosen.
        Nome = IIf(IsNothing(_Nome), "", _Nome)
        CodBarras = IIf(IsNothing(_CodBarras), "", _CodBarras)
        ' A Nothing Decimal? boxes to Nothing, so IsNothing is true and 0 is stored. A value such
        ' as 12.5D is converted from Object to Double, giving 12.5.
        Factor = IIf(IsNothing(_Factor), 0, _Factor)
        Unidades = IIf(IsNothing(_Unidades), 0, _Unidades)
        ' For Caixas, a null Integer? becomes 0, so a caller cannot tell a missing count from a
        ' real zero.
        Caixas = IIf(IsNothing(_Caixas), 0, _Caixas)
        Paletes = IIf(IsNothing(_Paletes), "", _Paletes)
        ' Ordem also becomes 0 when missing, so a missing Ordem takes the same value as a real
        ' zero.
        Ordem = IIf(IsNothing(_Ordem), 0, _Ordem)
        ' DBTS is the only reference field with no default, so it stays Nothing when none is
        ' passed.
        DBTS = _DBTS
    End Sub
End Class
''' <summary>
''' Unlike the other list wrappers, this class does not inherit CWExpResult and has no AutoDual
''' interface, so it carries no result fields.
''' </summary>
Public Class CWLstPackingList
    ''' <summary>
    ''' Microsoft.VisualBasic.Collection uses 1-based indexes, so the first line is List(1), and an
    ''' empty list has Count 0.
    ''' </summary>
    Private _list As New Collection
    Public Property List As Collection
        Get
            Return _list
        End Get
        Set(value As Collection)
            ' Assigning List replaces the held collection. Callers that kept the previous one
            ' still see the old items.
            _list = value
        End Set
    End Property
End Class
