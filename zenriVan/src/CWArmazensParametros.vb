' Holds one record of settings as plain auto-properties on a CWExpResult subclass, with no logic
' of its own. AutoDual exposes every public property to COM clients through a generated dual
' interface, so adding or reordering properties changes that interface's layout.
Option Strict On
Imports System.Runtime.InteropServices

<ClassInterface(ClassInterfaceType.AutoDual)>
Public Class CWArmazensParametros
    Inherits CWExpResult

    Public Property Id As Integer
    Public Property EncBoaParaExp As Integer
    Public Property EncEmExpedicao As Integer
    Public Property EncEmRecolha As Integer
    Public Property EncEmSeparacao As Integer
    Public Property EncExpPronta As Integer
    Public Property ArmazemCentral As String
    Public Property ArmazemExpedicao As String
    Public Property TipoCodBarras As Integer
    ''' <summary>
    ''' The string settings come in TpDoc, Serie and Sector triples for ReservaStk, Inventario,
    ''' Quebra and Sobra. Each triple is three separate properties, and nothing here checks that
    ''' they agree.
    ''' </summary>
    Public Property ReservaStkTpDoc As String
    Public Property ReservaStkSerie As String
    Public Property ReservaStkSector As String
    Public Property ReservaStkQuando As Integer
    Public Property InventarioTpDoc As String
    Public Property InventarioSerie As String
    Public Property InventarioSector As String
    Public Property EncFacturada As Integer
    Public Property EncSuspensa As Integer
    Public Property QuebraTpDoc As String
    Public Property QuebraSerie As String
    Public Property QuebraSector As String
    Public Property SobraTpDoc As String
    Public Property SobraSerie As String
    Public Property SobraSector As String
    Public Property MaxLinInventario As Integer
    Public Property EncEmConferencia As Integer
End Class
