Public Class velvovo_ARM_PackingList_Print_Result
    ' NOTA: deve estar de acordo com StoredProcedure velvovo_ARM_PackingList_Print e a tabela [velvovo_ARM_PackingList]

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
    ''' <summary>
    ''' CLINOME is not in the Get result and must stay in step with the print procedure's output.
    ''' </summary>
    Public Property CLINOME As String

End Class
