''' <summary>
''' Query result with article, family and warehouse names and the Que and Sob document references,
''' but no stock totals, average cost or lot fields.
''' </summary>
Public Class velvovo_ARM_InventarioLinhas_Get_Result
    Public Property Id As Integer
    Public Property Header_Id As Integer
    Public Property Artigo As String
    Public Property ArtNome As String
    Public Property ArtFamilia As String
    Public Property PrCusto As Nullable(Of Decimal)
    Public Property Armazem As String
    Public Property ArmNome As String
    Public Property ArmContagem As Nullable(Of Decimal)
    Public Property ArmDataCont As Nullable(Of Date)
    Public Property ExistenciaArmazem As Nullable(Of Decimal)
    Public Property Gerado As Integer
    Public Property DataGeracao As Nullable(Of Date)
    Public Property IdNxtTpDoc As String
    ''' <summary>
    ''' Series are Nullable(Of Integer) here but String in velvovo_ARM_Inventario_Lns.
    ''' </summary>
    Public Property IdNxtSerie As Nullable(Of Integer)
    Public Property IdNxtNumDoc As Nullable(Of Integer)
    Public Property IdNxtQueTpDoc As String
    Public Property IdNxtQueNumDoc As Nullable(Of Integer)
    Public Property IdNxtQueSerie As Nullable(Of Integer)
    Public Property IdNxtSobTpDoc As String
    Public Property IdNxtSobNumDoc As Nullable(Of Integer)
    Public Property IdNxtSobSerie As Nullable(Of Integer)
End Class
