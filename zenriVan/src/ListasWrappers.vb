''' <summary>
''' Enumerations select options for wrapper calls; UserGetAll forwards EnumQuaisUsers to BlSistema
''' to choose which users it lists.
''' </summary>
Public Enum EnumQuaisUsers
    Inactivos
    Activos
    Todos
End Enum

Public Enum ComandoIntegracao
    FirstTime = 0
    IntegraComDataPreparacao = 1
    IntegraComDataContagem = 2
End Enum

Public Enum CWEnumEstadoRecArtigo
    Todos = 0
    NaoTotRecolhidos = 1
    TotRecolhidos = 2
End Enum

''' <summary>
''' Values are implicit from 0, so Documento is 0 and Artigo is 1, and reordering members changes
''' them.
''' </summary>
Public Enum CWEnumModoRecolha
    Documento
    Artigo
End Enum

Public Enum CWEnumOrdemRecArtigo
    CodArtigoAsc
    CodArtigoDesc
    CodLocalAsc
    CodLocalDesc
End Enum
