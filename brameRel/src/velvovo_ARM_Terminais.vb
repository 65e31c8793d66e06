' A plain record of three read-write properties with no behaviour or validation.
Partial Public Class velvovo_ARM_Terminais
    Public Property Terminal As String
    Public Property Designacao As String
    Public Property DBTS As Byte()
End Class
