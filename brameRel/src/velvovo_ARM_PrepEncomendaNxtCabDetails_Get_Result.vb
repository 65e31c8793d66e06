''' <summary>
''' Carries two strings, OBSERV and TERCEIRO, from one result row, with no logic.
''' </summary>
Public Class velvovo_ARM_PrepEncomendaNxtCabDetails_Get_Result

    Public Property OBSERV As String
    Public Property TERCEIRO As String


End Class
