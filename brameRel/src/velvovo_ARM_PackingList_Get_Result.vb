''' <summary>
''' Plain data holder for one packing-list row, with no behaviour. Factor, Unidades and Caixas are
''' nullable, so readers must check HasValue before using Value. DBTS holds a raw byte array.
''' </summary>
Public Class velvovo_ARM_PackingList_Get_Result

    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property EncLinha As Integer
    Public Property Artigo As String
    Public Property Nome As String
    Public Property CodBarras As String
    Public Property Factor As Nullable(Of Decimal)
    Public Property Unidades As Nullable(Of Decimal)
    Public Property Caixas As Nullable(Of Integer)
    Public Property Paletes As String
    Public Property Ordem As Integer
    Public Property DBTS As Byte()

End Class
