' Models a packing-list line linking an order and its line to an article, with units, boxes,
' pallets, ordering and a byte-array row stamp, exposed to COM; PackingListLinhaList wraps a
' Collection of lines.
Imports System.Runtime.InteropServices
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class PackingListLinha
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property EncLinha As Integer
    Public Property Artigo As String
    Public Property Nome As String
    Public Property CodBarras As String
    Public Property Factor As Double
    Public Property Unidades As Double
    Public Property Caixas As Integer
    Public Property Paletes As String
    Public Property Ordem As Integer
    Public Property DBTS As Byte()


    ''' <summary>
    ''' Leaves every property at its type default: numbers 0, strings and DBTS Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(_Id As Integer, _Encomenda As Integer, _EncLinha As Integer, _Artigo As String, _Nome As String,
                   _CodBarras As String, _Factor As Decimal, _Unidades As Decimal?, _Caixas As Integer?, _Paletes As String, _Ordem As Integer?, _DBTS() As Byte
                   )
        Me.Id = _Id
        Me.Encomenda = _Encomenda
        Me.EncLinha = _EncLinha
        Me.Artigo = _Artigo
        Me.Nome = _Nome
        Me.CodBarras = _CodBarras
        ' Decimal inputs become Double, so very precise factors or units may lose digits.
        Me.Factor = _Factor
        Me.Unidades = IIf(IsNothing(_Unidades), 0, _Unidades)
        Me.Caixas = IIf(IsNothing(_Caixas), 0, _Caixas)
        ' Missing units, boxes and order become 0 and missing pallets an empty string, so these
        ' fields are never Nothing after this constructor.
        Me.Paletes = IIf(IsNothing(_Paletes), "", _Paletes)
        Me.Ordem = IIf(IsNothing(_Ordem), 0, _Ordem)
        Me.DBTS = _DBTS

    End Sub


End Class
Public Class PackingListLinhaList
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
