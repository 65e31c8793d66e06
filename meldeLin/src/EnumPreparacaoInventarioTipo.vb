''' <summary>
''' Lists three inventory preparation kinds with fixed integer values 0, 1 and 2.
''' </summary>
Public Enum EnumPreparacaoInventarioTipo
    InventarioInicial = 0
    AcertoInventario = 1
    InventarioInicialZeraSocks = 2
End Enum
