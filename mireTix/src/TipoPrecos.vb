''' <summary>
''' Price type of an ERP commercial document header (Cab.TipoPreco).
''' </summary>
Public Enum TipoPrecos
    Desconto = 1
End Enum
