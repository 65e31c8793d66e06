''' <summary>
''' Plain header record: DataCriacao is always set, while DataFecho and Tipo may be Nothing.
''' </summary>
Public Class velvovo_ARM_Inventario_Hdr
    Public Property Id As Integer
    Public Property DataCriacao As Date
    Public Property DataFecho As Nullable(Of Date)
    Public Property Descricao As String
    Public Property Tipo As Nullable(Of Integer)
End Class
