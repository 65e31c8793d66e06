''' <summary>
''' Holds an Estado text per Id, with nullable Sequencia, Automatico and Cor integers.
''' </summary>
Public Class velvovo_ARM_EstadoEncomendas
    Public Property Id As Integer
    Public Property Estado As String
    Public Property Sequencia As Nullable(Of Integer)
    Public Property Automatico As Nullable(Of Integer)
    Public Property Cor As Nullable(Of Integer)
End Class
