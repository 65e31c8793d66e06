''' <summary>
''' Holds a single settings record as auto-properties, with no logic or validation. Each Enc* member
''' is a nullable integer, so any of them may be unset and must be checked for Nothing before it is
''' compared. The document settings come as parallel TpDoc, Serie and Sector string triples for the
''' ReservaStk, Inventario, Sobra and Quebra groups. ReservaStkQuando and MaxLinInventario are
''' nullable shorts, and TipoCodBarras is a nullable integer, so they can be unset as well.
''' </summary>
Public Class velvovo_ARM_Parametros
    Public Property Id As Integer
    Public Property EncBoaParaExp As Nullable(Of Integer)
    Public Property EncEmExpedicao As Nullable(Of Integer)
    Public Property EncEmRecolha As Nullable(Of Integer)
    Public Property EncEmSeparacao As Nullable(Of Integer)
    Public Property EncExpPronta As Nullable(Of Integer)
    Public Property EncFacturada As Nullable(Of Integer)
    Public Property EncSuspensa As Nullable(Of Integer)
    Public Property ArmazemCentral As String
    Public Property ArmazemExpedicao As String
    Public Property TipoCodBarras As Nullable(Of Integer)
    Public Property ReservaStkTpDoc As String
    Public Property ReservaStkSerie As String
    Public Property ReservaStkSector As String
    Public Property ReservaStkQuando As Nullable(Of Short)
    Public Property InventarioTpDoc As String
    Public Property InventarioSerie As String
    Public Property InventarioSector As String
    Public Property SobraTpDoc As String
    Public Property SobraSerie As String
    Public Property SobraSector As String
    Public Property QuebraTpDoc As String
    Public Property QuebraSerie As String
    Public Property QuebraSector As String
    Public Property MaxLinInventario As Nullable(Of Short)
    Public Property EncNaoAprovada As Nullable(Of Integer)
    Public Property EncEmConferencia As Nullable(Of Integer)

End Class
