''' <summary>
''' Describes an inventory session header that inherits Result and reports success with an empty
''' message once built; InventarioHeaders wraps a Collection of them.
''' </summary>
Public Class InventarioHeader

    Inherits Result
    Property Id As Integer
    Property DataCriacao As Date
    Property DataFecho As Date
    Property Fechada As Boolean
    Property Descricao As String

    Public Sub New(_Id As Integer, _DataCriacao As Date, _DataFecho As Date?, _Fechada As Boolean, _Descricao As String)
        Me.Id = _Id
        Me.DataCriacao = _DataCriacao
        If _Fechada Then
            ' A closed header needs a closing date: converting an empty Date? to Date here throws
            ' instead of storing a value.
            Me.DataFecho = _DataFecho
        Else
            ' Open counts get this fixed placeholder date.
            Me.DataFecho = #12/31/1899#
        End If
        Me.Fechada = _Fechada
        Me.Descricao = _Descricao
        resMessage = ""
        resType = xEnumResultType.success
    End Sub

End Class

Public Class InventarioHeaders
    Private _list As New Collection
    Public Property List As Collection
        Get
            Return _list
        End Get
        Set(value As Collection)
            _list = value
        End Set
    End Property
End Class
