''' <summary>
''' Holds one row of barcode data as plain auto-properties, with no logic: a barcode with its
''' decimal quantity, unit string and short type, and an article's three unit strings and two
''' decimal factors.
''' </summary>
Public Class velvovo_ARM_Inventario_ValidaCodBarras_Result

    Public Property CodBarras As String
    Public Property CodArtigo As String
    Public Property ArtNome As String
    Public Property CodBarQtd As Decimal
    Public Property CodBarUni As String
    Public Property CodBarTipo As Short
    Public Property ArtUnBase As String
    Public Property ArtUnEmbalagem As String
    Public Property ArtUnTransporte As String
    Public Property ArtFactorEmbalagem As Decimal
    Public Property ArtFactorTransporte As Decimal

End Class
