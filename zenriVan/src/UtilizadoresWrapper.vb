' Defines a COM-visible user record that inherits Result's status fields, plus a holder that wraps
' a VB Collection of entries.
Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices

'---------------------------------------------Classe Utilizador
<Runtime.InteropServices.ClassInterface(Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class Utilizador
    Inherits Result
    'Propriedades
    Public Property Id As Integer
    Public Property CodUtil As String
    Public Property Nivel As Short
    Public Property Activo As Short
    Public Property Nome As String
    Public Property Password As String

    'Construtores
    Public Sub New()

    End Sub

    ''' <summary>
    ''' Copies each argument into its property and marks the record as a success with an empty
    ''' message. The empty constructor also leaves resType at 0, which is success, but leaves
    ''' resMessage as Nothing.
    ''' </summary>
    Public Sub New(_Id As Integer, _CodUtil As String, _Nivel As Short, _Activo As Short,
                   _Nome As String, _Password As String)

        Me.Id = _Id
        Me.CodUtil = _CodUtil
        Me.Nivel = _Nivel
        Me.Activo = _Activo
        Me.Nome = _Nome
        Me.Password = _Password
        Me.resMessage = ""
        Me.resType = xEnumResultType.success
    End Sub

End Class

''' <summary>
''' The constructor starts List as an empty Collection; the setter replaces the whole Collection
''' rather than adding to it.
''' </summary>
Public Class Utilizadores
    Private _list As Collection

    Public Sub New()
        _list = New Collection
    End Sub

    Public Property List As Collection
        Get
            Return _list
        End Get
        Set(value As Collection)
            _list = value
        End Set
    End Property
End Class
