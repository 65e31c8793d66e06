''' <summary>
''' Holds one line per Id of an Encomenda: Artigo, Descricao and a required QntNec, while QntRec,
''' QntSep, QntTrf, LinExtra and TransfLin may be Nothing.
''' </summary>
Public Class velvovo_ARM_EncEmExpLines
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property Descricao As String
    Public Property LinExtra As Nullable(Of Integer)
    Public Property QntNec As Decimal
    Public Property QntRec As Nullable(Of Decimal)
    Public Property QntSep As Nullable(Of Decimal)
    Public Property QntTrf As Nullable(Of Decimal)
    Public Property TransfLin As Nullable(Of Integer)
End Class
