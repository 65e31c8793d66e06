''' <summary>
''' Carries only an Id, so instances hold no other data.
''' </summary>
Public Class velvovo_ARM_InvContagem
    Public Property Id As Integer
End Class
