''' <summary>
''' Holds one state record with its id, text, sequence and automatic flag, while CWLstEncEstados
''' gathers such records in a Collection; both inherit CWExpResult.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class CWEncEstado
    Inherits CWExpResult


#Region "Propriedades"

    Public Property Id As Integer
    Public Property Estado As String
    Public Property Sequencia As Integer
    Public Property Automatico As Integer

#End Region

#Region "Construtor Vazio"

    Public Sub New()
    End Sub

#End Region

End Class

#Region "Classe Lista"
Public Class CWLstEncEstados
    Inherits CWExpResult
    ''' <summary>
    ''' Items come back as Object from this 1-based Collection.
    ''' </summary>
    Public Property Lst As New Collection
End Class
#End Region
