Imports System.Runtime.InteropServices
Imports meldeLin.Data.PersistentObjectPG

''' <summary>
''' AutoDual publishes every public member to early-bound COM clients, including those inherited
''' from CWExpResult, in declaration order. Any reordering, removal or insertion of properties
''' changes the interface layout that compiled clients were built against.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWEncomendaHeader
    Inherits CWExpResult

    Public Property Id As Integer
    Public Property Cliente As String
    Public Property ClienteNome As String
    Public Property CliLocalidade As String
    Public Property Numero As Integer
    ''' <summary>
    ''' Dates are held as plain text, so nothing here parses them or checks their range. The format
    ''' is whatever the code that fills the object writes.
    ''' </summary>
    Public Property Data As String
    Public Property DataPrevista As String
    Public Property VendNome As String
    Public Property Valor As Double
    Public Property Prioridade As Integer
    Public Property PrioridadeNome As String
    Public Property Estado As Integer
    Public Property EstadoNome As String
    Public Property Observacoes As String
    Public Property DiasAtraso As Integer
    Public Property Terminal As String
    Public Property ModoRecolha As String
    Public Property Expedidores As String
    ''' <summary>
    ''' The explicit 0 is the same as the Integer default, so a new instance reads 0 until it is
    ''' set.
    ''' </summary>
    Public Property EncTemObservacoes As Integer = 0

End Class

''' <summary>
''' This class repeats the fields of CWEncomendaHeader instead of inheriting them, then adds
''' follow-up document, unsatisfied quantity, invoicing and dispatch time fields. A field added to
''' one class does not appear in the other. The AutoDual layout rule applies here as well.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWEncomendaHeaderHist
    Inherits CWExpResult

    ''' <Property Descriptions="ID *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property Id As Integer

    ''' <Property Descriptions="Id Do Cliente *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property Cliente As String

    ''' <Property Descriptions="Nome Cliente *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property ClienteNome As String

    ''' <Property Descriptions="Localidade Cliente *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property CliLocalidade As String

    ''' <Property Descriptions="Enc Numero">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property Numero As Integer

    ''' <Property Descriptions="Enc Data [yyyy-m-dd]">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property Data As String

    ''' <Property Descriptions="Enc Data Prevista [yyyy-m-dd]">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property DataPrevista As String

    ''' <Property Descriptions="Nome do Recebedor *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property VendNome As String

    ''' <Property Descriptions="Enc Valor Previsto *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property Valor As Double

    ''' <Property Descriptions="Enc Prioridade *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property Prioridade As Integer

    ''' <Property Descriptions="Enc Prioridade *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property PrioridadeNome As String

    ''' <Property Descriptions="Enc Estado *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property Estado As Integer

    ''' <Property Descriptions="Estado Encomenda *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property EstadoNome As String

    ''' <Property Descriptions="Observações *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property Observacoes As String


    ''' <Property Descriptions="Dias de atraso *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property DiasAtraso As Integer


    ''' <Property Descriptions="TerminalEncomenda *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property Terminal As String

    ''' <Property Descriptions="ModoRecolha *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property ModoRecolha As String

    ''' <Property Descriptions="Referencias documento subsequente *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property DestDocTipo As String

    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property DestDocSerie As String

    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property DestDocAno As Integer

    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property DestDocNumero As Integer


    ''' <Property Descriptions="Quantidade nao satisfeita *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property QntNaoSatisfeita As Double


    ''' <Property Descriptions="Data da faturacao no formato [yyyy-m-d hh:mm:ss] *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property DataFaturacao As String

    ''' <Property Descriptions="TempoExpedicao *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property TempoExpedicao As Integer

    ''' <Property Descriptions="Expedidores *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property Expedidores As String

    ''' <Property Descriptions="Encomenda tem obervacoes *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property EncTemObservacoes As Integer = 0

    ''' <Property Descriptions="Data Inicio da Expedicao *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property DataIniExpedicao As String

    ''' <Property Descriptions="Data Final da Expedicao *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property DataFimExpedicao As String

    ''' <Property Descriptions="TempoExpedicao Real em minutos *RO">XXXXWvbMemberHelpXXX</Property>
    ''' 
    ''' <Property>XXXXWvbMemberHelpXXX</Property>
    Public Property TempoExpedicaoReal As Integer

End Class

''' <summary>
''' This class has no ClassInterface attribute of its own, so it does not take the dual interface
''' declared on the header classes.
''' </summary>
Public Class CWLstEncomendas
    Inherits CWExpResult

    ''' <summary>
    ''' Microsoft.VisualBasic.Collection indexes from 1 and stores its items as Object, so readers
    ''' must cast each item back. Each instance starts with its own empty collection. The setter is
    ''' public, so callers can replace the collection, even with Nothing.
    ''' </summary>
    Public Property Lst As New Collection

End Class

''' <summary>
''' The same AutoDual rule applies: the declaration order of these properties is part of the layout
''' seen by compiled COM clients.
''' </summary>
<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWEncomendaHeaderConfHist
    Inherits CWExpResult

    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCESTADO As Integer
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Integer
    Public Property CONFERROR As Integer
    Public Property CONFTERMINAL As String
    Public Property CONFUSERID As Integer
    Public Property CONFUSERNAME As String
    Public Property CONFDATAFECHO As String
    Public Property CONFOBS As String

End Class

Public Class CWLstHistHdrConferencias
    Inherits CWExpResult

    ''' <summary>
    ''' This is a 1-based Collection of Object items, created empty per instance and replaceable
    ''' through the public setter.
    ''' </summary>
    Public Property Lst As New Collection

End Class
