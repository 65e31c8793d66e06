' Presents the packing list of one order to COM callers through the same lazily loaded, 1-based
' cursor pattern as the order-line class, and also lets them regenerate the list and add, delete
' or update its lines. Encomenda must be set before the first navigation call, because Start loads
' the list through Open only while m_Lista is Nothing. Rebuild swaps the cached list for the one
' the business logic's rebuild returns and puts the cursor back on the first line. LineAdd,
' LineDel and LineUpd go straight to the business logic and leave the cached list alone, so the
' cursor keeps showing the list as last loaded or rebuilt.
Option Strict On
Option Explicit On

Imports System

''' <summary>
''' A encomenda
''' </summary>
<ComClass(CWPackingList.ClassId, CWPackingList.InterfaceId, CWPackingList.EventsId)>
Public Class CWPackingList

#Region "COM GUIDs"
    ''' <summary>
    ''' ComClass uses these fixed GUIDs to register the class, its interface and its events. COM
    ''' clients bind to these values.
    ''' </summary>
    Public Const ClassId As String = "1602d336-dab8-42ea-8d88-294a5d4f03ab"
    Public Const InterfaceId As String = "29851ef6-e8ff-4248-be01-d2233c4c33a7"
    Public Const EventsId As String = "acc79050-baed-4089-a4a3-e549b57d8f71"
#End Region

    Private m_Bl As CwExpedicaoBusinessLogic
    Private m_Encomenda As Integer
    ''' <summary>
    ''' Holds the Collection built by the business logic. It is indexed from 1, so valid cursor
    ''' positions run from 1 to Count.
    ''' </summary>
    Private m_Lista As PackingListLinhaList
    ''' <summary>
    ''' Registo actual
    ''' </summary>
    Private m_RecActual As Long
    ''' <summary>
    ''' Both flags start True, so a cursor that has not loaded yet looks empty.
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
    ''' Callers should check Eof and Bof first, because positions 0, Count+1 and the -1 left by an
    ''' empty load do not address a line.
    ''' </summary>
    Public Function ItemActual() As PackingListLinha
        Start()
        Return CType(m_Lista.List(m_RecActual), PackingListLinha)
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
            ' Count is the last valid index in the 1-based collection, so with 4 lines the cursor
            ' goes to 4.
            m_RecActual = m_Lista.List.Count
        End If
    End Function

    ''' <summary>
    ''' Moving past the last line sets Eof but leaves Bof as it was. The position stops just past it.
    ''' </summary>
    Public Function MoveNext() As Boolean
        Start()

        MoveNext = True
        If m_Lista.List.Count = 0 Then
            m_RecEof = True
            m_RecBof = True
            MoveNext = False
        Else
            ' With 4 lines and the cursor on 4 this gives 5, so the branch below keeps it at 5,
            ' sets Eof and returns False. Repeated calls stay there.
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
    ''' Stepping back from 1 stops at 0 and sets Bof without touching Eof. From the Eof position
    ''' Count+1 it returns to Count and clears both flags.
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

    Public Function MoveTo(ByVal AbsolutPosition As Integer) As Boolean
    End Function

    Public Function ErroNumero() As Integer
    End Function

    Public Function ErroDescricao() As String
        ErroDescricao = ""
    End Function

    ''' <summary>
    ''' Runs only from Start, so the list is fetched once per object unless Rebuild replaces it.
    ''' </summary>
    Private Sub Open()
        m_Lista = m_Bl.PackingListLinhas(m_Encomenda)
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

    ''' <summary>
    ''' Unlike Open, this runs even when a list is already cached, discarding it and the cursor
    ''' position. An empty result leaves the cursor at -1 with both flags set.
    ''' </summary>
    Public Sub Rebuild()
        m_Lista = m_Bl.PackingListRebuild(m_Encomenda)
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

    Public Function LineAdd(ByVal Encomenda As Integer, ByVal EncLinha As Integer, ByVal artigo As String, ByVal nome As String,
      ByVal codbarras As String, ByVal factor As Double, ByVal unidades As Double, ByVal caixas As Integer,
       ByVal paletes As String, ByVal ordem As Integer) As Integer
        ' Encomenda here is the parameter, not the property, so the line goes to whichever order
        ' the caller names. CType narrows the Long result and raises OverflowException outside the
        ' Integer range.
        LineAdd = CType(m_Bl.PackingListLineAdd(Encomenda, EncLinha, artigo, nome, codbarras, factor, unidades, caixas, paletes, ordem), Integer)
    End Function

    Public Function LineDel(lineId As Integer) As Integer
        ' The cached list still holds the deleted line until Rebuild or a new object reloads it.
        LineDel = CType(m_Bl.PackingListLineDel(lineId), Integer)
    End Function

    Public Function LineUpd(lineId As Integer, ByVal Encomenda As Integer, ByVal EncLinha As Integer, ByVal artigo As String, ByVal nome As String,
      ByVal codbarras As String, ByVal factor As Double, ByVal unidades As Double, ByVal caixas As Integer,
       ByVal paletes As String, ByVal ordem As Integer) As Integer
        ' lineId selects the row, and the remaining arguments mirror LineAdd. The Long result is
        ' narrowed the same way.
        LineUpd = CType(m_Bl.PackingListLineUpd(lineId, Encomenda, EncLinha, artigo, nome, codbarras, factor, unidades, caixas, paletes, ordem), Integer)
    End Function

End Class
