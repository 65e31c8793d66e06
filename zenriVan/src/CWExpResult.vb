Imports System.Runtime.InteropServices
''' <summary>
''' Classe utilizada para retornar resultados dos WS apis
''' </summary>
''' <remarks></remarks>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWExpResult
    ''' <summary>
    ''' Defaults describe a clean success: success kind, empty message and error number 0.
    ''' </summary>
    Public Sub New()
        resType = EnumResultType.success
        resMessage = ""
        resErrNum = 0
    End Sub

    Public Enum EnumResultType
        success = 0
        [error] = 1
        warning = 2


    End Enum

    Public Property resType As EnumResultType
    Public Property resMessage As String
    Public Property resErrNum As Integer

    Public Sub New(Type As EnumResultType, Message As String, Err As Integer)
        Me.resType = Type
        Me.resMessage = Message
        Me.resErrNum = Err
    End Sub
End Class
