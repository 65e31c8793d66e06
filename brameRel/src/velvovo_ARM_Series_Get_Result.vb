' Holds one record's values as plain auto-implemented read-write properties, with no logic,
' validation or defaults beyond the language's own: strings start as Nothing, the Short fields as
' 0, and the DBTS byte array as Nothing. Callers set and read the values directly, so nothing here
' checks that a Short stays within any range or that related strings are filled together. Because
' the class is Partial, other declarations can add members to it.
Partial Public Class velvovo_ARM_Series_Get_Result
    Public Property TIPODOC As String
    Public Property SERIE As String
    Public Property DESCR As String
    Public Property MDDEST As Short
    Public Property TPDCDEST As String
    Public Property SERIEDES As String
    Public Property MDCRIAR As Short
    Public Property CODDIAR As String
    Public Property CTRLNUM As Short
    Public Property LINPRC As Short
    Public Property REGIME As String
    Public Property IMPRIME As Short
    Public Property RESERVADO_POS As Short
    Public Property DBTS As Byte()
    Public Property ORIGEM As Short
    Public Property ESTADO As String
    Public Property MANUAL_PROCESSING As Short
    Public Property MANUAL_EXTERNAL_SERIE As String
    Public Property TPDOCCONVDEV As String
    Public Property SERIECONVDEV As String
    Public Property FACTURA_ELECTRONICA As Short
    Public Property EXPORTA_SAFT As Short
    Public Property CAE As String
    Public Property EMITIDO_TERCEIRO As Short
    Public Property DOCUMENTO_GLOBAL As Short
    Public Property FORNECEDOR As String
    Public Property FORNECEDOR_GENERICO As Short
    Public Property RIC As Short
    Public Property RIC_TERCEIRO As Short
    Public Property ORIGEM_RECEBIMENTOS As Short
    Public Property TIPO_DOCUMENTO_RECTIFICATIVO As String
    Public Property SERIE_DOCUMENTO_RECTIFICATIVO As String
    Public Property FORMA_ENVIO As Short
    Public Property ARQUIVAR As Short
End Class
