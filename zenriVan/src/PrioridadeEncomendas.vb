''' <summary>
''' Holds an order priority as an id and a text label behind public accessors over private
''' auto-properties, for COM clients; PrioridadeEncomendasList wraps a Collection of them.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class PrioridadeEncomendas
    Private Property m_Id As Integer
    Private Property m_Prioridade As String

    ''' <summary>
    ''' Without arguments ID stays 0 and PRIORIDADE Nothing until set.
    ''' </summary>
    Public Sub New()

    End Sub

    Public Sub New(_Id As Integer, _Prioridade As String)
        m_Id = _Id
        m_Prioridade = _Prioridade
    End Sub

    Public Property ID As Integer
        Get
            Return m_Id
        End Get
        Set(value As Integer)
            m_Id = value
        End Set
    End Property

    Public Property PRIORIDADE As String
        Get
            Return m_Prioridade
        End Get
        Set(value As String)
            m_Prioridade = value
        End Set
    End Property

End Class

Public Class PrioridadeEncomendasList
    ''' <summary>
    ''' Starts empty; assigning List swaps in a different Collection.
    ''' </summary>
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
