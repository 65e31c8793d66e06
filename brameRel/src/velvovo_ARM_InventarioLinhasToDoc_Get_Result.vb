''' <summary>
''' Holds one query result row as a plain property bag with no behaviour of its own. It carries Id
''' and Header_Id, Artigo and Armazem strings, and nullable cost, count, date and stock values.
''' Readers must check HasValue before using these nullable values. Gerado is a plain Integer, so it
''' reads zero when never set. The IdNxt document fields are a String plus two nullable integers.
''' </summary>
Public Class velvovo_ARM_InventarioLinhasToDoc_Get_Result
    Public Property Id As Integer
    Public Property Header_Id As Integer
    Public Property Artigo As String
    Public Property PrCusto As Nullable(Of Decimal)
    Public Property Armazem As String
    Public Property ArmContagem As Nullable(Of Decimal)
    Public Property ArmDataCont As Nullable(Of Date)
    Public Property EntMaisSaidas As Nullable(Of Double)
    Public Property NumeroSerie As String
    Public Property NossoLote As String
    Public Property VossoLote As String
    Public Property ValExistenciaTotal As Nullable(Of Decimal)
    Public Property ExistenciaTotal As Nullable(Of Decimal)
    Public Property ExistenciaArmazem As Nullable(Of Decimal)
    Public Property PrCustoMedio As Nullable(Of Decimal)
    Public Property Gerado As Integer
    Public Property DataGeracao As Nullable(Of Date)
    Public Property IdNxtTpDoc As String
    Public Property IdNxtSerie As Nullable(Of Integer)
    Public Property IdNxtNumDoc As Nullable(Of Integer)
End Class
