' Pairs small COM-visible item classes, each holding a code and a description, with list classes
' that derive from CWExpResult and keep their items in a Microsoft.VisualBasic.Collection.
' CWNxtArtigo is the one item class with no list class; it inherits CWExpResult itself.
Option Strict On
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWNxtArmazem
    Public Property CODIGO As String
    Public Property NOME As String
End Class

Public Class CWLstNxtArmazem
    Inherits CWExpResult
    ''' <summary>
    ''' Collection stores items as Object with 1-based indexes, so under Option Strict every element
    ''' read back must be cast explicitly to its item class.
    ''' </summary>
    Public Property Lst As New Collection
End Class

<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWNxtTipoDocumento
    Public Property CODIGO As String
    Public Property DESCR As String
End Class

Public Class CWLstNxtTipoDocumento
    Inherits CWExpResult
    Public Property Lst As New Collection
End Class

<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWNxtSector
    Public Property CODIGO As String
    Public Property DESCR As String
End Class

Public Class CWLstNxtSector
    Inherits CWExpResult
    Public Property Lst As New Collection
End Class

<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWNxtSerie
    ''' <summary>
    ''' SERIE is stored alongside its TIPODOC, so the same SERIE value can appear under different
    ''' TIPODOC values in one list.
    ''' </summary>
    Public Property TIPODOC As String
    Public Property SERIE As String
    Public Property DESCR As String
End Class

Public Class CWLstNxtSerie
    Inherits CWExpResult
    Public Property Lst As New Collection
End Class

<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWNxtArtigo
    Inherits CWExpResult
    Public Property CODIGO As String
    Public Property DESCR As String
End Class

<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWNxtUnidade
    ''' <summary>
    ''' Unlike the other item classes, the code field here is COD, and CODISO adds a second code.
    ''' </summary>
    Public Property COD As String
    Public Property DESCR As String
    Public Property CODISO As String
End Class

Public Class CWLstNxtUnidade
    Inherits CWExpResult
    Public Property Lst As New Collection
End Class
