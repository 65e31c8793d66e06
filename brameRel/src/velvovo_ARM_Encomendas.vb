''' <summary>
''' Holds Observacoes per Id, with UserAlteracao and DataAlteracao Nothing until assigned.
''' </summary>
Public Class velvovo_ARM_Encomendas
    Public Property Id As Integer
    Public Property Observacoes As String
    Public Property UserAlteracao As Nullable(Of Integer)
    Public Property DataAlteracao As Nullable(Of Date)
End Class
