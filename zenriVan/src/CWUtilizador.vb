' Defines a COM-visible single-record class and a list class, both deriving from CWExpResult; the
' list keeps its records in an untyped Collection.
Option Strict On
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWUtilizador
    Inherits CWExpResult

    Public Property Id As Integer
    Public Property CodUtil As String
    Public Property Nivel As Integer
    Public Property Activo As Integer
    Public Property Nome As String
    Public Property Password As String

End Class

Public Class CWLstUtilizadores
    Inherits CWExpResult

    Public Property Lst As New Collection

End Class
