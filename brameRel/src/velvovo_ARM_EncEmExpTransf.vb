''' <summary>
''' Links an Encomenda to the document that annulment cancels before deleting this row.
''' </summary>
Public Class velvovo_ARM_EncEmExpTransf
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property TpDoc As String
    Public Property NumDoc As Integer
    Public Property Serie As Short
    Public Property Ano As Short
End Class
