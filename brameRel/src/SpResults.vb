''' <summary>
''' Property names and types have to match the procedure's result columns, because Entity Framework
''' maps each column to the property of the same name.
''' </summary>
Public Class velvovo_ARM_SeparacaoQuantidade_Set_Result
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property CodBarras As String
    Public Property Descricao As String
    Public Property CodLocalizacao As String
    Public Property Existencia As Nullable(Of Decimal)
    ''' <summary>
    ''' QntNec is the only quantity that cannot be null. The other quantities and the stock level
    ''' may come back empty.
    ''' </summary>
    Public Property QntNec As Decimal
    Public Property QntRec As Nullable(Of Decimal)
    Public Property QntSep As Nullable(Of Decimal)
    Public Property QntTrf As Nullable(Of Decimal)
    Public Property LinTrf As Nullable(Of Integer)
    Public Property FactorEmbalagem As Nullable(Of Decimal)

End Class

''' <summary>
''' Both totals are Nullable, so code comparing needed against picked quantities must handle a
''' missing value rather than assume zero.
''' </summary>
Public Class velvovo_ARM_SeparacaoQuantSatisfeita_Get_Result
    Public Property TOTQNTNEC As Nullable(Of Decimal)
    Public Property TOTQNTSEP As Nullable(Of Decimal)
End Class
Public Class velvovo_ARM_Series_Get_Result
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
