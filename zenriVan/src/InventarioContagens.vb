''' <summary>
''' Represents one counted line of an inventory for COM clients, tying a terminal's count of an
''' article in a warehouse to its counting and base units. It inherits Result and marks itself
''' successful with an empty message when built; InventarioContagens wraps a Collection of these.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class InventarioContagem
    Inherits Result
    Property Id As Integer
    Property Terminal As String
    Property DataContagem As String
    Property CodigoBarras As String
    Property CodArmazem As String
    Property CodArtigo As String
    Property ArtigoNome As String
    Property UnidadeContagem As String
    Property UnidadeBase As String
    Property Contagem As Double
    Property ContagemFinal As Double
    Property Integrado As Integer
    Public Sub New(_Id As Integer, _Terminal As String, _DataContagem As String, _CodigoBarras As String,
                   _CodArmazem As String, _CodArtigo As String, _ArtigoNome As String, _UnidadeContagem As String,
                   _UnidadeBase As String, _Contagem As Decimal?, _ContagemFinal As Decimal?, _Integrado As Integer?)

        Me.Id = _Id
        Me.Terminal = _Terminal
        Me.DataContagem = _DataContagem
        Me.CodigoBarras = _CodigoBarras
        Me.CodArmazem = _CodArmazem
        Me.CodArtigo = _CodArtigo
        Me.ArtigoNome = _ArtigoNome
        Me.UnidadeContagem = _UnidadeContagem
        Me.UnidadeBase = _UnidadeBase
        ' Counts arrive as Decimal? and are stored as Double; a count with no value ends up as 0
        ' because the IIf result is late-converted to Double.
        Me.Contagem = IIf(IsDBNull(_Contagem), 0, _Contagem)
        Me.ContagemFinal = IIf(IsDBNull(_ContagemFinal), 0, _ContagemFinal)
        Me.Integrado = IIf(IsDBNull(_Integrado), 0, _Integrado)
        resMessage = ""
        resType = xEnumResultType.success
    End Sub
End Class
Public Class InventarioContagens
    ''' <summary>
    ''' Empty at creation; callers add items or replace the whole Collection through List.
    ''' </summary>
    Private _list As New Collection
    Public Property List As Collection
        Get
            Return _list
        End Get
        Set(value As Collection)
            _list = value
        End Set
    End Property
End Class
