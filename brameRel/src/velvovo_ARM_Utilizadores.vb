''' <summary>
''' Three data-only classes each hold one user's fields; the two result classes repeat the first
''' class's four properties and add Nome and Password, and none of them inherits from another.
''' </summary>
Public Class velvovo_ARM_Utilizadores

    Public Property Id As Integer
    Public Property CodUtil As String
    ''' <summary>
    ''' Short holds only values from -32768 to 32767.
    ''' </summary>
    Public Property Nivel As Short
    Public Property Activo As Short
End Class


Public Class velvovo_ARM_Utilizadores_GetAll_Result
    Public Property Id As Integer
    Public Property CodUtil As String
    Public Property Nivel As Short
    Public Property Activo As Short
    Public Property Nome As String
    Public Property Password As String
End Class

Public Class velvovo_ARM_Utilizadores_Get_Result
    Public Property Id As Integer
    Public Property CodUtil As String
    Public Property Nivel As Short
    Public Property Activo As Short
    Public Property Nome As String
    Public Property Password As String
End Class
