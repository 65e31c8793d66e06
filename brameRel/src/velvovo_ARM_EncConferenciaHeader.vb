''' <summary>
''' Carries a single Encomenda number, with no other data beside it.
''' </summary>
Public Class velvovo_ARM_EncConferenciaHeader
    Public Property Encomenda As Integer
End Class
