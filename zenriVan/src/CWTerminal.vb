' Carries two strings, Terminal and Designacao, on a COM-visible CWExpResult subclass.
Option Strict On
Imports System.Runtime.InteropServices
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWTerminal
    Inherits CWExpResult

    Public Property Terminal As String
    Public Property Designacao As String

End Class
