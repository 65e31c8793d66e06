''' <summary>
''' Holds an Id, an Artigo text and a nullable decimal QntRec.
''' </summary>
Public Class velvovo_ARM_ArtigosEmRecolha
    Public Property Id As Integer
    Public Property Artigo As String
    Public Property QntRec As Nullable(Of Decimal)
End Class
