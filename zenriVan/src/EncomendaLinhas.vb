''' <summary>
''' One line of an order in expedition, as CWLinhasEncomenda.ItemActual gives it. Null stock and
''' quantities become 0.
''' </summary>
<System.Runtime.InteropServices.ClassInterface(System.Runtime.InteropServices.ClassInterfaceType.AutoDual)>
Public Class EncomendaLinha
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property ArtNome As String
    Public Property ArtLocalizacao As String
    Public Property ArtExistArmExp As Double
    Public Property ArtQntNec As Double
    Public Property ArtQntRec As Double
    Public Property ArtQntSep As Double
    Public Property ArtQntTrf As Double
    Public Property LinTrf As Integer
    Public Property DBTS As Byte()

    ''' <summary>
    ''' Numeric properties stay 0, and the strings and DBTS stay Nothing.
    ''' </summary>
    Public Sub New()

    End Sub

    ''' <summary>
    ''' The Decimal arguments are converted on assignment to the Double properties; ArtQntNec is the
    ''' only quantity that cannot be null, so it has no default.
    ''' </summary>
    Public Sub New(_Id As Integer, _Encomenda As Integer, _Artigo As String, _ArtNome As String, _ArtLocalizacao As String,
                   _ArtExistArmExp As Decimal?, _ArtQntNec As Decimal, _ArtQntRec As Decimal?, _ArtQntSep As Decimal?,
                   _ArtQntTrf As Decimal?, _LinTrf As Integer?, _DBTS() As Byte)
        Me.Id = _Id
        Me.Encomenda = _Encomenda
        Me.Artigo = _Artigo
        Me.ArtNome = _ArtNome
        Me.ArtLocalizacao = _ArtLocalizacao
        ' IIf returns Object and evaluates both branches; a nullable with no value boxes to
        ' Nothing, so IsNothing picks 0.
        Me.ArtExistArmExp = IIf(IsNothing(_ArtExistArmExp), 0, _ArtExistArmExp)
        Me.ArtQntNec = _ArtQntNec
        Me.ArtQntRec = IIf(IsNothing(_ArtQntRec), 0, _ArtQntRec)
        Me.ArtQntSep = IIf(IsNothing(_ArtQntSep), 0, _ArtQntSep)
        Me.ArtQntTrf = IIf(IsNothing(_ArtQntTrf), 0, _ArtQntTrf)
        ' A missing transfer line also becomes 0.
        Me.LinTrf = IIf(IsNothing(_LinTrf), 0, _LinTrf)
        ' The same array reference is kept, not a copy.
        Me.DBTS = _DBTS
    End Sub

End Class

Public Class EncomendaLinhasList
    ''' <summary>
    ''' A Visual Basic Collection: items are untyped and indexed from 1.
    ''' </summary>
    Public Property List As New Collection
End Class

Public Class EncomendasProntasList
    ''' <summary>
    ''' Each instance starts with its own empty Collection.
    ''' </summary>
    Public Property List As New Collection
End Class
