''' <summary>
''' Builds one preparation line from values that may arrive null: an article, a warehouse with its
''' stock and count figures, a generation flag, and three groups of document type, series and
''' number. Each nullable value is swapped for a fixed default, and the constructor then marks the
''' inherited result as success. CWLstPreparacaoLinha collects these lines in a Collection. The only
''' constructor takes every value, so each line is built in one call.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class CWPreparacaoLinha
    Inherits CWExpResult
#Region "Propriedades"

    Public Property Id As Integer
    Public Property Header_Id As Integer
    Public Property Artigo As String
    Public Property ArtNome As String
    Public Property ArtFamilia As String
    Public Property PrCusto As Double
    Public Property Armazem As String
    Public Property ArmNome As String
    Public Property ArmExistencia As Double
    Public Property ArmContagem As Double
    Public Property ArmDataCont As Date
    Public Property Gerado As Integer
    Public Property DataGeracao As Date
    Public Property IdNxtTpDoc As String
    Public Property IdNxtSerie As String
    Public Property IdNxtNumDoc As Integer
    Public Property IdNxtQueTpDoc As String
    Public Property IdNxtQueSerie As String
    Public Property IdNxtQueNumDoc As Integer
    Public Property IdNxtSobTpDoc As String
    Public Property IdNxtSobSerie As String
    Public Property IdNxtSobNumDoc As Integer


#End Region

#Region "Construtor Vazio"
#End Region

#Region "Construtor Por Propriedades"

    ''' <summary>
    ''' Every argument is required, and the nullable ones accept Nothing, while Id, Header_Id and
    ''' Gerado must carry a value. Article and warehouse text is kept as passed, so it may stay
    ''' Nothing.
    ''' </summary>
    Public Sub New(_Id As Integer,
                   _Header_Id As Integer,
                   _Artigo As String,
                   _ArtNome As String,
                   _ArtFamilia As String,
                   _PrCusto As Nullable(Of Decimal),
                   _Armazem As String,
                   _ArmNome As String,
                   _ArmExistencia As Nullable(Of Double),
                   _ArmContagem As Nullable(Of Decimal),
                   _ArmDataCont As Nullable(Of Date),
                   _Gerado As Integer,
                   _DataGeracao As Nullable(Of Date),
                   _IdNxtTpDoc As String,
                   _IdNxtSerie As String,
                   _IdNxtNumDoc As Nullable(Of Integer),
                   _IdNxtQueTpDoc As String,
                   _IdNxtQueSerie As String,
                   _IdNxtQueNumDoc As Nullable(Of Integer),
                   _IdNxtSobTpDoc As String,
                   _IdNxtSobSerie As String,
                   _IdNxtSobNumDoc As Nullable(Of Integer))


        Id = _Id
        Header_Id = _Header_Id
        Artigo = _Artigo
        ArtNome = _ArtNome
        ArtFamilia = _ArtFamilia
        ' IIf returns Object, so either 0 or the boxed value is converted on assignment: a null
        ' cost gives 0.0, and a cost of 12.5D gives 12.5 as a Double.
        PrCusto = IIf(IsNothing(_PrCusto), 0, _PrCusto)
        Armazem = _Armazem
        ArmNome = _ArmNome
        ArmExistencia = IIf(IsNothing(_ArmExistencia), 0, _ArmExistencia)
        ' The count arrives as a Decimal but is stored as a Double, like the cost above.
        ArmContagem = IIf(IsNothing(_ArmContagem), 0, _ArmContagem)
        ' A null count date (and generation date) takes the placeholder date 31-12-1899.
        ArmDataCont = IIf(IsNothing(_ArmDataCont), #12/31/1899#, _ArmDataCont)
        ' Gerado is copied straight through with no default, since it cannot be null.
        Gerado = _Gerado
        DataGeracao = IIf(IsNothing(_DataGeracao), #12/31/1899#, _DataGeracao)
        ' A null document type or series becomes an empty string. The numbers in this group fall back to 0.
        IdNxtTpDoc = IIf(IsNothing(_IdNxtTpDoc), "", _IdNxtTpDoc)
        IdNxtSerie = IIf(IsNothing(_IdNxtSerie), "", _IdNxtSerie)
        IdNxtNumDoc = IIf(IsNothing(_IdNxtNumDoc), 0, _IdNxtNumDoc)
        IdNxtQueTpDoc = IIf(IsNothing(_IdNxtQueTpDoc), "", _IdNxtQueTpDoc)
        IdNxtQueSerie = IIf(IsNothing(_IdNxtQueSerie), "", _IdNxtQueSerie)
        IdNxtQueNumDoc = IIf(IsNothing(_IdNxtQueNumDoc), 0, _IdNxtQueNumDoc)
        IdNxtSobTpDoc = IIf(IsNothing(_IdNxtSobTpDoc), "", _IdNxtSobTpDoc)
        IdNxtSobSerie = IIf(IsNothing(_IdNxtSobSerie), "", _IdNxtSobSerie)
        IdNxtSobNumDoc = IIf(IsNothing(_IdNxtSobNumDoc), 0, _IdNxtSobNumDoc)

        ' Success is set here, so any line built through this constructor reports success with an
        ' empty message.
        resMessage = ""
        resType = CWExpResult.EnumResultType.success

    End Sub


#End Region

End Class
#Region "Classe Lista"
Public Class CWLstPreparacaoLinha
    Inherits CWExpResult
    ''' <summary>
    ''' Holds CWPreparacaoLinha items as Object in a 1-based Collection, so items come back untyped
    ''' when read.
    ''' </summary>
    Public Property Lst As New Collection
End Class
#End Region
