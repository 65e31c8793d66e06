''' <summary>
''' Holds one priority record with its id, text and colour number, while CWLstEncPrioridades gathers
''' such records in a Collection; both inherit CWExpResult.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class CWEncPrioridade
    Inherits CWExpResult


#Region "Propriedades"

    Public Property Id As Integer
    Public Property Prioridade As String
    Public Property Cor As Integer

#End Region

#Region "Construtor Vazio"

    Public Sub New()
    End Sub

#End Region

End Class

#Region "Classe Lista"
Public Class CWLstEncPrioridades
    Inherits CWExpResult
    ''' <summary>
    ''' Items come back as Object from this 1-based Collection.
    ''' </summary>
    Public Property Lst As New Collection
End Class
#End Region
