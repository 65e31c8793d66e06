''' <summary>
''' Holds a Prioridade text per Id with an optional Cor integer.
''' </summary>
Public Class velvovo_ARM_PrioridadeEncomendas
    Public Property Id As Integer
    Public Property Prioridade As String
    Public Property Cor As Nullable(Of Integer)
End Class
