''' <summary>
''' Holds one order state row for COM clients, keeping raw values in private auto-properties behind
''' public accessors, and swaps missing optional constructor values for fixed defaults;
''' EstadoEncomendasList just wraps a Collection of such objects.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class EstadoEncomendas
    Private Property m_Id As Integer
    Private Property m_Estado As String
    Private Property m_Sequencia As Integer
    Private Property m_Automatico As Integer
    Private Property m_Cor As Integer

    Public Sub New()

    End Sub

    Public Sub New(_Id As Integer, _Estado As String, _Sequencia As Integer?, _Automatico As Integer?, _Cor As Integer?)
        m_Id = _Id
        m_Estado = _Estado
        ' A missing sequence or colour becomes -1 and a missing automatic flag becomes 0, so these
        ' fields always hold a number after this constructor.
        m_Sequencia = IIf(IsNothing(_Sequencia), -1, _Sequencia)
        m_Automatico = IIf(IsNothing(_Automatico), 0, _Automatico)
        m_Cor = IIf(IsNothing(_Cor), -1, _Cor)
    End Sub

    Public Property ID As Integer
        Get
            Return m_Id
        End Get
        Set(value As Integer)
            m_Id = value
        End Set
    End Property

    Public Property ESTADO As String
        Get
            Return m_Estado
        End Get
        Set(value As String)
            m_Estado = value
        End Set
    End Property

    Public Property SEQUENCIA As Integer
        Get
            Return m_Sequencia
        End Get
        Set(value As Integer)
            m_Sequencia = value
        End Set
    End Property

    Public Property Automatico As Boolean
        Get
            ' The flag is stored as an integer: any nonzero value reads as True, and writing
            ' stores exactly 1 or 0.
            Return IIf(m_Automatico = 0, False, True)
        End Get
        Set(value As Boolean)
            m_Automatico = IIf(value = True, 1, 0)
        End Set
    End Property

    Public Property Cor As Integer
        Get
            Return m_Cor
        End Get
        Set(value As Integer)
            m_Cor = value
        End Set
    End Property

End Class

Public Class EstadoEncomendasList
    ''' <summary>
    ''' Starts as an empty Collection so List works without setup; the setter replaces the whole
    ''' object rather than its contents.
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
