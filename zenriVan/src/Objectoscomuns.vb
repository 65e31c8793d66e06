' Declares the AppVersao choice and a COM-visible Result base holding a status code (success 0,
' error 1, warning 2) and message.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices
Imports meldeLin

Public Enum AppVersao
    AppEG
    AppBC
End Enum
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class Result
    Public Enum xEnumResultType
        success = 0
        [error] = 1
        warning = 2
    End Enum
    Public Property resType As xEnumResultType
    Public Property resMessage As String


End Class
