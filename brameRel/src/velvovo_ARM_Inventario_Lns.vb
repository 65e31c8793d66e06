''' <summary>
''' Holds a plain line record with no behaviour, carrying Header_Id, Artigo, Armazem, count and cost
''' values, and three IdNxt document triples. Unlike both result row types, every series field here
''' is a String, while the document numbers stay Nullable(Of Integer). Gerado is a plain Integer
''' that reads zero when never set.
''' </summary>
Public Class velvovo_ARM_Inventario_Lns
    Public Property Id As Integer
    Public Property Header_Id As Integer
    Public Property Artigo As String
    Public Property PrCusto As Nullable(Of Decimal)
    Public Property Armazem As String
    Public Property ArmContagem As Nullable(Of Decimal)
    Public Property ArmDataCont As Nullable(Of Date)
    Public Property Gerado As Integer
    Public Property DataGeracao As Nullable(Of Date)
    Public Property IdNxtTpDoc As String
    Public Property IdNxtSerie As String
    Public Property IdNxtNumDoc As Nullable(Of Integer)
    Public Property IdNxtQueTpDoc As String
    Public Property IdNxtQueNumDoc As Nullable(Of Integer)
    Public Property IdNxtQueSerie As String
    Public Property IdNxtSobTpDoc As String
    Public Property IdNxtSobNumDoc As Nullable(Of Integer)
    Public Property IdNxtSobSerie As String
End Class
