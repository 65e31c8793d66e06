' Exposes the lines of one order to COM callers as a recordset-style cursor over a list it loads
' lazily from CwExpedicaoBusinessLogic, and forwards quantity updates for single lines. Callers
' set Encomenda first. The first call to ItemActual or any Move method runs Start, which loads the
' list once through Open and places the cursor on record 1. The Move methods then shift
' m_RecActual across the 1-based collection and keep Eof and Bof in step, and ItemActual reads
' whatever sits at that position.
Option Strict On
Option Explicit On

Imports System

''' <summary>
''' A encomenda
''' </summary>
<ComClass(CWLinhasEncomenda.ClassId, CWLinhasEncomenda.InterfaceId, CWLinhasEncomenda.EventsId)>
Public Class CWLinhasEncomenda

#Region "COM GUIDs"
    ''' <summary>
    ''' ComClass uses these fixed GUIDs to register the class, its interface and its events, so
    ''' changing them breaks COM clients already bound to them.
    ''' </summary>
    Public Const ClassId As String = "349670ac-b942-4320-ac95-14e485712783"
    Public Const InterfaceId As String = "2175ff54-ff58-4738-a8a6-420deffb1357"
    Public Const EventsId As String = "34514cc8-5785-443c-b0ec-31c2bbe22bd0"
#End Region

    Private m_Bl As CwExpedicaoBusinessLogic
    Private m_Encomenda As Integer
    ''' <summary>
    ''' Stays Nothing until the first navigation call loads it, and is never cleared, so setting
    ''' Encomenda after that has no effect on what the cursor shows.
    ''' </summary>
    Private m_Lista As EncomendaLinhasList
    ''' <summary>
    ''' Registo actual
    ''' </summary>
    Private m_RecActual As Long
    ''' <summary>
    ''' Both flags start True so that a cursor that has not loaded yet reports itself as empty.
    ''' </summary>
    Private m_RecEof As Boolean
    Private m_RecBof As Boolean

    Public Sub New()
        m_Bl = New CwExpedicaoBusinessLogic
        m_Encomenda = -1
        m_Lista = Nothing
        m_RecActual = -1
        m_RecEof = True
        m_RecBof = True
    End Sub

    Public Property Encomenda() As Integer
        Get
            Return m_Encomenda
        End Get
        Set(ByVal value As Integer)
            m_Encomenda = value
        End Set
    End Property

    ''' <summary>
    ''' Callers should check Eof and Bof first, because position 0, Count+1 and the -1 left by an
    ''' empty load are not valid indexes into the 1-based collection.
    ''' </summary>
    Public Function ItemActual() As EncomendaLinha
        Start()
        Return CType(m_Lista.List(m_RecActual), EncomendaLinha)
    End Function

    Public Function Eof() As Boolean
        Return m_RecEof
    End Function

    Public Function Bof() As Boolean
        Return m_RecBof
    End Function

    Public Function MoveFirst() As Boolean
        Start()
        MoveFirst = True
        If m_Lista.List.Count = 0 Then
            m_RecEof = True
            m_RecBof = True
            MoveFirst = False
        Else
            m_RecEof = False
            m_RecBof = False
            ' Position 1 is the first element because the collection is 1-based.
            m_RecActual = 1
        End If
    End Function

    Public Function MoveLast() As Boolean
        Start()
        MoveLast = True
        If m_Lista.List.Count = 0 Then
            m_RecEof = True
            m_RecBof = True
            MoveLast = False
        Else
            m_RecEof = False
            m_RecBof = False
            ' Count is also the last valid index here, so with 5 lines the cursor lands on 5.
            m_RecActual = m_Lista.List.Count
        End If
    End Function

    ''' <summary>
    ''' Moving past the last record sets Eof but leaves Bof as it was. The position stops just past it.
    ''' </summary>
    Public Function MoveNext() As Boolean
        Start()

        MoveNext = True
        If m_Lista.List.Count = 0 Then
            m_RecEof = True
            m_RecBof = True
            MoveNext = False
        Else
            ' With 3 lines and the cursor on 3 this gives 4, which is past Count, so the branch
            ' below pins it at 4 and sets Eof. Further calls stay at 4 and keep returning False.
            m_RecActual += 1
            If m_RecActual > m_Lista.List.Count Then
                m_RecActual = m_Lista.List.Count + 1
                m_RecEof = True
                MoveNext = False
            Else
                m_RecEof = False
                m_RecBof = False
            End If
        End If
    End Function

    ''' <summary>
    ''' Stepping back from 1 stops at 0 and sets Bof but leaves Eof as it was. Stepping back from
    ''' Count+1 lands on Count and clears both flags.
    ''' </summary>
    Public Function MovePrevious() As Boolean
        Start()

        MovePrevious = True
        If m_Lista.List.Count = 0 Then
            m_RecEof = True
            m_RecBof = True
            MovePrevious = False
        Else
            m_RecActual -= 1
            If m_RecActual < 1 Then
                m_RecActual = 0
                m_RecBof = True
                MovePrevious = False
            Else
                m_RecEof = False
                m_RecBof = False
            End If
        End If
    End Function

    Public Function MoveTo(ByVal AbsolutPosition As Long) As Boolean
    End Function

    Public Function ErroNumero() As Integer
    End Function

    Public Function ErroDescricao() As String
        ErroDescricao = ""
    End Function

    ''' <summary>
    ''' When no lines come back, the cursor is left at -1 with both flags set.
    ''' </summary>
    Private Sub Open()
        m_Lista = m_Bl.EncomendasLinhas(m_Encomenda)
        m_RecActual = -1
        If m_Lista.List.Count = 0 Then
            m_RecEof = True
            m_RecBof = True
        Else
            m_RecEof = False
            m_RecBof = False
            m_RecActual = 1
        End If
    End Sub

    Private Sub Start()
        If m_Lista Is Nothing Then Open()
    End Sub

    Public Function UpdateQntRecolhida(ByVal linId As Integer, ByVal qntrec As Double) As Integer
        ' linId widens to Long on the way in, and CInt narrows the Long result, raising
        ' OverflowException if it falls outside the Integer range.
        UpdateQntRecolhida = CInt(m_Bl.ArtigoDaEncomendaUpdateQntRecolhida(linId, qntrec))
    End Function

    Public Function UpdateQntSeparada(ByVal linId As Integer, ByVal qntsep As Double) As Integer
        ' The same conversions apply here, for the separated quantity.
        UpdateQntSeparada = CInt(m_Bl.ArtigoDaEncomendaUpdateQntSeparada(linId, qntsep))
    End Function

End Class
