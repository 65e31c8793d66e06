''' <summary>
''' Property names and types have to match the procedure's result columns, because Entity Framework
''' maps each column to the property of the same name.
''' </summary>
Public Class velvovo_ARM_SeparacaoQuantidade_Set_Result
    ''' <summary>
    ''' Id and Encomenda are plain Integer, so an unset value reads as 0, never Nothing. Code cannot
    ''' tell "no value" from a real 0 in these two, unlike the Nullable columns below.
    ''' </summary>
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property CodBarras As String
    Public Property Descricao As String
    Public Property CodLocalizacao As String
    ''' <summary>
    ''' Arithmetic on a Nullable(Of Decimal) is lifted, so a missing value spreads through it.
    ''' Existencia 5 minus QntNec 3 gives 2, but Existencia Nothing minus 3 gives Nothing. Call
    ''' GetValueOrDefault() first to count a missing value as 0 instead.
    ''' </summary>
    Public Property Existencia As Nullable(Of Decimal)
    ''' <summary>
    ''' QntNec is the only quantity that cannot be null. The other quantities and the stock level
    ''' may come back empty.
    ''' </summary>
    Public Property QntNec As Decimal
    ''' <summary>
    ''' A comparison with a Nothing operand gives Nothing, and an If treats that as False. With
    ''' QntSep Nothing and QntNec 4, "If QntSep &gt;= QntNec" takes the Else branch, the same path
    ''' as a real shortfall such as 3.
    ''' </summary>
    Public Property QntRec As Nullable(Of Decimal)
    Public Property QntSep As Nullable(Of Decimal)
    Public Property QntTrf As Nullable(Of Decimal)
    Public Property LinTrf As Nullable(Of Integer)
    ''' <summary>
    ''' Dividing Decimal values: 24 / 6 gives 4, and 24 / Nothing gives Nothing. A stored 0 makes
    ''' Decimal division throw DivideByZeroException rather than returning Nothing, so a zero check
    ''' is needed besides the HasValue check.
    ''' </summary>
    Public Property FactorEmbalagem As Nullable(Of Decimal)

End Class

''' <summary>
''' Both totals are Nullable, so code comparing needed against picked quantities must handle a
''' missing value rather than assume zero.
''' </summary>
Public Class velvovo_ARM_SeparacaoQuantSatisfeita_Get_Result
    ''' <summary>
    ''' Equality is lifted like the other operators. TOTQNTNEC 10 = TOTQNTSEP Nothing yields
    ''' Nothing, and even Nothing = Nothing yields Nothing rather than True. An If therefore never
    ''' sees two missing totals as equal unless both go through GetValueOrDefault().
    ''' </summary>
    Public Property TOTQNTNEC As Nullable(Of Decimal)
    Public Property TOTQNTSEP As Nullable(Of Decimal)
End Class

''' <summary>
''' Order headers: the procedures format the dates as text (yyyy-MM-dd), because the COM classes carry them as String.
''' </summary>
Public Class velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get_Result
    ''' <summary>
    ''' ID and ENCNUMERO are separate non-nullable Integer columns. A lookup must use the one its
    ''' caller holds, since the two are not interchangeable keys here.
    ''' </summary>
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    ''' <summary>
    ''' Because ENCDATA and ENCDATAPREVISTA are String, sorting or comparing them orders by
    ''' characters. That matches date order only while every value keeps one fixed-width layout.
    ''' Converting to Date needs DateTime.ParseExact with an explicit format and culture.
    ''' </summary>
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    ''' <summary>
    ''' Summing with LINQ Sum over Nullable(Of Decimal) skips missing values: 10, Nothing and 5 give
    ''' 15. A loop adding with + ends at Nothing once it meets the second item.
    ''' </summary>
    Public Property ENCVALOR As Nullable(Of Decimal)
    ''' <summary>
    ''' OrderBy over a Nullable key places Nothing before every real value. Rows without
    ''' ENCPRIORIDADE therefore sort first in ascending order and last in descending order. The text
    ''' in ENCPRIORIDADENOME is a separate String and can be Nothing on its own.
    ''' </summary>
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    ''' <summary>
    ''' ENCESTADO is numeric while ENCESTADONOME is its text form; the two are read independently.
    ''' Calling .Value on ENCESTADO when it is Nothing throws InvalidOperationException.
    ''' </summary>
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    ''' <summary>
    ''' ENCDIASATRASO shares the lifted rules: ENCDIASATRASO &gt; 0 is Nothing, and so False in an
    ''' If, when the value is missing. A row without this figure falls out of such a test silently.
    ''' </summary>
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    ''' <summary>
    ''' ENCTEMOBSERV is an Integer, not a Boolean, so tests must compare it with a number. CBool
    ''' turns 0 into False and any other value into True. The observation text in ENCOBSERVACOES is
    ''' a separate String that may be Nothing whatever this number holds.
    ''' </summary>
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

''' <summary>
''' The same nineteen properties as the class above, but Visual Basic types are nominal. A list of
''' one cannot be cast to a list of the other. Shared display or filtering code must copy property
''' by property or map both into one common type.
''' </summary>
Public Class velvovo_ARM_PrepEncomendasParaPckList_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

''' <summary>
''' A column change in one order-header result has to be made in that class alone. Editing this
''' class leaves every other class with the same property names untouched, and they may then drift
''' apart.
''' </summary>
Public Class velvovo_ARM_PrepEncomendasBoasParaExpedicao_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

Public Class velvovo_ARM_PrepEncomendasBoasParaRecolha_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

''' <summary>
''' Identical in shape to the other header results; ID and ENCNUMERO stay non-nullable here too, so
''' an unset row reads 0 for both.
''' </summary>
Public Class velvovo_ARM_PrepEncomendasEmRecolha_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

Public Class velvovo_ARM_PrepEncomendasEmExpedicao_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

Public Class velvovo_ARM_PrepEncomendasEmSeparacao_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

''' <summary>
''' As with the other header shapes, every String property, including CLIENTE and ENCTERMINAL, can
''' be Nothing. Calling a String method on one without a check throws NullReferenceException.
''' </summary>
Public Class velvovo_ARM_PrepEncomendasProntas_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

Public Class velvovo_ARM_EncomEmPreparacao_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

Public Class velvovo_ARM_EncomParaExpedicao_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

Public Class velvovo_ARM_EncomEmExpedicao_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

Public Class velvovo_ARM_EncomEmRecolha_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

Public Class velvovo_ARM_EncomParaRecolha_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

''' <summary>
''' Shares the nineteen-property header shape. Code written against this class will not accept an
''' instance of another header class without mapping, even when every value matches.
''' </summary>
Public Class velvovo_ARM_EncomHeader_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
End Class

Public Class velvovo_ARM_PrepEncomendaPropriedades_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
    ''' <summary>
    ''' ENCAPROVADA is the one property this class adds to the nineteen-property header shape. Code
    ''' that reads it will not compile against the other header classes. Like ENCTEMOBSERV, it is an
    ''' Integer rather than a Boolean.
    ''' </summary>
    Public Property ENCAPROVADA As Nullable(Of Integer)
End Class

''' <summary>
''' Order history: the order header plus the destination document and the expedition times.
''' </summary>
Public Class velvovo_ARM_HistEncomendas_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property CLILOCALIDADE As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCDATAPREVISTA As String
    Public Property VENDNOME As String
    Public Property ENCVALOR As Nullable(Of Decimal)
    Public Property ENCPRIORIDADE As Nullable(Of Integer)
    Public Property ENCPRIORIDADENOME As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCDIASATRASO As Nullable(Of Integer)
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
    ''' <summary>
    ''' The four DESTDOC properties are separate values. The two numbers are Nullable and the two
    ''' strings can be Nothing, each on its own. Code that joins them into one reference must check
    ''' every part rather than only DESTDOCNUMERO.
    ''' </summary>
    Public Property DESTDOCANO As Nullable(Of Integer)
    Public Property DESTDOCSERIE As String
    Public Property DESTDOCNUMERO As Nullable(Of Integer)
    Public Property DESTDOCTIPO As String
    ''' <summary>
    ''' QNTNAOSATISF is Nullable like the quantities on order lines. A total over many rows via LINQ
    ''' Sum skips missing entries, while + in a loop turns the whole total into Nothing.
    ''' </summary>
    Public Property QNTNAOSATISF As Nullable(Of Decimal)
    Public Property DATAFATURACAO As String
    ''' <summary>
    ''' The type gives TEMPOEXPEDICAO and TEMPOEXPEDICAOREAL no unit, and neither is computed here
    ''' from the DATAINI and DATAFIM strings. A difference such as 30 - 45 gives -15, and either
    ''' operand Nothing gives Nothing.
    ''' </summary>
    Public Property TEMPOEXPEDICAO As Nullable(Of Integer)
    Public Property DATAINIEXPEDICAO As String
    Public Property DATAFIMEXPEDICAO As String
    Public Property TEMPOEXPEDICAOREAL As Nullable(Of Integer)
End Class

''' <summary>
''' Article lines of an order in picking or separation, the same columns as velvovo_ARM_SeparacaoQuantidade_Set_Result.
''' </summary>
Public Class velvovo_ARM_RecolhaArtigos_Get_Result
    ''' <summary>
    ''' Visual Basic identifiers ignore case, so Id here and ID in the header classes are the same
    ''' name to the compiler. Reflection calls such as Type.GetProperty are case-sensitive by
    ''' default, though, and tell the two spellings apart.
    ''' </summary>
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property CodBarras As String
    Public Property Descricao As String
    Public Property CodLocalizacao As String
    Public Property Existencia As Nullable(Of Decimal)
    Public Property QntNec As Decimal
    Public Property QntRec As Nullable(Of Decimal)
    Public Property QntSep As Nullable(Of Decimal)
    Public Property QntTrf As Nullable(Of Decimal)
    Public Property LinTrf As Nullable(Of Integer)
    Public Property FactorEmbalagem As Nullable(Of Decimal)
End Class

''' <summary>
''' Same thirteen properties as the class above, each with the same type. QntNec is the only
''' non-nullable quantity, and both Id and Encomenda default to 0 when not set.
''' </summary>
Public Class velvovo_ARM_RecolhaArtigosEX_Get_Result
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property CodBarras As String
    Public Property Descricao As String
    Public Property CodLocalizacao As String
    Public Property Existencia As Nullable(Of Decimal)
    Public Property QntNec As Decimal
    Public Property QntRec As Nullable(Of Decimal)
    Public Property QntSep As Nullable(Of Decimal)
    Public Property QntTrf As Nullable(Of Decimal)
    Public Property LinTrf As Nullable(Of Integer)
    Public Property FactorEmbalagem As Nullable(Of Decimal)
End Class

''' <summary>
''' The same thirteen-column line shape is used here as for the read results. Code that refreshes a
''' line after an update can read the same property names, but it still needs to map between the two
''' distinct types.
''' </summary>
Public Class velvovo_ARM_RecolhaQuantidade_Set_Result
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property CodBarras As String
    Public Property Descricao As String
    Public Property CodLocalizacao As String
    Public Property Existencia As Nullable(Of Decimal)
    Public Property QntNec As Decimal
    Public Property QntRec As Nullable(Of Decimal)
    Public Property QntSep As Nullable(Of Decimal)
    Public Property QntTrf As Nullable(Of Decimal)
    Public Property LinTrf As Nullable(Of Integer)
    Public Property FactorEmbalagem As Nullable(Of Decimal)
End Class

Public Class velvovo_ARM_RecolhaArtigo_Get_Result
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property CodBarras As String
    Public Property Descricao As String
    Public Property CodLocalizacao As String
    Public Property Existencia As Nullable(Of Decimal)
    Public Property QntNec As Decimal
    Public Property QntRec As Nullable(Of Decimal)
    Public Property QntSep As Nullable(Of Decimal)
    Public Property QntTrf As Nullable(Of Decimal)
    Public Property LinTrf As Nullable(Of Integer)
    Public Property FactorEmbalagem As Nullable(Of Decimal)
End Class

''' <summary>
''' A query expecting a single line gets a sequence of this type. FirstOrDefault returns Nothing
''' when the sequence is empty, so the caller must check for Nothing before reading properties.
''' </summary>
Public Class velvovo_ARM_RecolhaProximoArtigo_Get_Result
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property CodBarras As String
    Public Property Descricao As String
    Public Property CodLocalizacao As String
    Public Property Existencia As Nullable(Of Decimal)
    Public Property QntNec As Decimal
    Public Property QntRec As Nullable(Of Decimal)
    Public Property QntSep As Nullable(Of Decimal)
    Public Property QntTrf As Nullable(Of Decimal)
    Public Property LinTrf As Nullable(Of Integer)
    Public Property FactorEmbalagem As Nullable(Of Decimal)
End Class

Public Class velvovo_ARM_SeparacaoArtigos_Get_Result
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property CodBarras As String
    Public Property Descricao As String
    Public Property CodLocalizacao As String
    Public Property Existencia As Nullable(Of Decimal)
    Public Property QntNec As Decimal
    Public Property QntRec As Nullable(Of Decimal)
    Public Property QntSep As Nullable(Of Decimal)
    Public Property QntTrf As Nullable(Of Decimal)
    Public Property LinTrf As Nullable(Of Integer)
    Public Property FactorEmbalagem As Nullable(Of Decimal)
End Class

''' <summary>
''' As in the other line classes, CodBarras, CodLocalizacao and Descricao are Strings that may be
''' Nothing. A barcode match using = treats Nothing and an empty String as equal in Visual Basic.
''' </summary>
Public Class velvovo_ARM_SeparacaoArtigo_Get_Result
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property CodBarras As String
    Public Property Descricao As String
    Public Property CodLocalizacao As String
    Public Property Existencia As Nullable(Of Decimal)
    Public Property QntNec As Decimal
    Public Property QntRec As Nullable(Of Decimal)
    Public Property QntSep As Nullable(Of Decimal)
    Public Property QntTrf As Nullable(Of Decimal)
    Public Property LinTrf As Nullable(Of Integer)
    Public Property FactorEmbalagem As Nullable(Of Decimal)
End Class

''' <summary>
''' Shares the thirteen-property line shape. FirstOrDefault on an empty result gives Nothing here
''' too, which callers must check before use.
''' </summary>
Public Class velvovo_ARM_SeparacaoProximoArtigo_Get_Result
    Public Property Id As Integer
    Public Property Encomenda As Integer
    Public Property Artigo As String
    Public Property CodBarras As String
    Public Property Descricao As String
    Public Property CodLocalizacao As String
    Public Property Existencia As Nullable(Of Decimal)
    Public Property QntNec As Decimal
    Public Property QntRec As Nullable(Of Decimal)
    Public Property QntSep As Nullable(Of Decimal)
    Public Property QntTrf As Nullable(Of Decimal)
    Public Property LinTrf As Nullable(Of Integer)
    Public Property FactorEmbalagem As Nullable(Of Decimal)
End Class

''' <summary>
''' Order lines in expedition. DBTS is a SQL Server row version; MariaDB has none, so it stays Nothing.
''' </summary>
Public Class velvovo_ARM_ArtigosEncomenda_Get_Result
    ''' <summary>
    ''' These line columns use different names from the thirteen-property line classes, for example
    ''' ARTQNTNEC against QntNec. Code cannot treat the two families as one type even where the
    ''' values match.
    ''' </summary>
    Public Property ID As Integer
    Public Property ENCOMENDA As Integer
    Public Property ARTIGO As String
    Public Property ARTNOME As String
    Public Property ARTLOCALIZACAO As String
    Public Property ARTEXISTARMEXP As Nullable(Of Decimal)
    Public Property ARTQNTNEC As Decimal
    Public Property ARTQNTREC As Nullable(Of Decimal)
    Public Property ARTQNTSEP As Nullable(Of Decimal)
    Public Property ARTQNTTRF As Nullable(Of Decimal)
    Public Property LINTRF As Nullable(Of Integer)
    ''' <summary>
    ''' Byte() is a reference type, so = cannot compare two arrays, and Is only checks for the same
    ''' instance. Comparing contents needs something like SequenceEqual, which throws
    ''' ArgumentNullException when either array is Nothing.
    ''' </summary>
    Public Property DBTS As Byte()
End Class

''' <summary>
''' Same twelve properties and types as the class above. ARTQNTNEC is non-nullable, and the
''' received, picked and transferred quantities beside it are Nullable.
''' </summary>
Public Class velvovo_ARM_ArtigosEmRecolha_Get_Result
    Public Property ID As Integer
    Public Property ENCOMENDA As Integer
    Public Property ARTIGO As String
    Public Property ARTNOME As String
    Public Property ARTLOCALIZACAO As String
    Public Property ARTEXISTARMEXP As Nullable(Of Decimal)
    Public Property ARTQNTNEC As Decimal
    Public Property ARTQNTREC As Nullable(Of Decimal)
    Public Property ARTQNTSEP As Nullable(Of Decimal)
    Public Property ARTQNTTRF As Nullable(Of Decimal)
    Public Property LINTRF As Nullable(Of Integer)
    Public Property DBTS As Byte()
End Class

Public Class velvovo_ARM_PrepEncomendasArtEmExpedicao_Get_Result
    ''' <summary>
    ''' Unlike the other article-line results, this class has no ID or order key, and even QNTNEC is
    ''' Nullable. Rows can only be matched to their order through the query that produced them, and
    ''' ARTCOD alone may repeat across LNTIPO values.
    ''' </summary>
    Public Property ARTCOD As String
    Public Property LNTIPO As String
    Public Property ARTNOM As String
    Public Property QNTNEC As Nullable(Of Decimal)
    Public Property QNTREC As Nullable(Of Decimal)
    Public Property QNTSEP As Nullable(Of Decimal)
    ''' <summary>
    ''' With QNTSEP 8 and QNTCNF 6, QNTSEP - QNTCNF gives 2. If either is Nothing the result is
    ''' Nothing, so a display of differences needs GetValueOrDefault() or a HasValue check.
    ''' </summary>
    Public Property QNTCNF As Nullable(Of Decimal)
End Class

''' <summary>
''' Only part of the order-header columns are kept here: CLILOCALIDADE, ENCDATAPREVISTA, VENDNOME,
''' ENCVALOR, ENCPRIORIDADE, ENCPRIORIDADENOME and ENCDIASATRASO are absent. Header-handling code
''' cannot be reused without changes.
''' </summary>
Public Class velvovo_ARM_HistConferencias_Get_Result
    Public Property ID As Integer
    Public Property CLIENTE As String
    Public Property CLIENTENOME As String
    Public Property ENCNUMERO As Integer
    Public Property ENCDATA As String
    Public Property ENCESTADO As Nullable(Of Integer)
    Public Property ENCESTADONOME As String
    Public Property ENCOBSERVACOES As String
    Public Property ENCTERMINAL As String
    Public Property ENCMODORECOLHA As String
    Public Property EXPEDIDORES As String
    Public Property ENCTEMOBSERV As Nullable(Of Integer)
    ''' <summary>
    ''' CONFERROR and CONFUSERID are non-nullable Integer, so an unset value reads 0. CONFDATAFECHO
    ''' is a String and needs parsing before any date arithmetic.
    ''' </summary>
    Public Property CONFERROR As Integer
    Public Property CONFTERMINAL As String
    Public Property CONFUSERID As Integer
    Public Property CONFUSERNAME As String
    Public Property CONFDATAFECHO As String
    Public Property CONFOBS As String
End Class

Public Class velvovo_ARM_HistRupturas_Get_Result
    ''' <summary>
    ''' The class has no numeric ID; rows are identified only through string codes such as
    ''' CLIECODIGO and ENCLARTCOD together with ENCNUMDOC. Duplicates across rows are not prevented
    ''' by the type.
    ''' </summary>
    Public Property CLIECODIGO As String
    Public Property CLIENOME As String
    Public Property VENDCODIGO As String
    Public Property VENDNOME As String
    Public Property ENCTPDOC As String
    Public Property ENCSERIE As String
    Public Property ENCNUMDOC As Integer
    Public Property ENCDATA As String
    Public Property ENCLARTCOD As String
    Public Property ENCLARTDES As String
    Public Property ARTGRUPO As String
    ''' <summary>
    ''' ENCLQTDORI and ENCLVALORO are non-nullable, while every FAT column may be missing.
    ''' ENCLQTDORI 12 minus FATQUANTID Nothing gives Nothing, but 12 minus
    ''' FATQUANTID.GetValueOrDefault() gives 12.
    ''' </summary>
    Public Property ENCLQTDORI As Decimal
    Public Property ENCLVALORO As Decimal
    Public Property FATTPDOC As String
    Public Property FATSERIE As String
    Public Property FATNUMDOC As Nullable(Of Integer)
    Public Property FATDATA As String
    Public Property FATQUANTID As Nullable(Of Decimal)
    Public Property FATVALOR As Nullable(Of Decimal)
    ''' <summary>
    ''' TOTQUANT and TOTVALOR arrive as Nullable totals and are not recomputed from the line values
    ''' here. Code adding them up across rows should use LINQ Sum, which skips missing ones.
    ''' </summary>
    Public Property TOTQUANT As Nullable(Of Decimal)
    Public Property TOTVALOR As Nullable(Of Decimal)
End Class

Public Class velvovo_ARM_ConfLinhas_Get_Result
    Public Property ID As Integer
    ''' <summary>
    ''' Encomenda is Integer? here but plain Integer in the article-line classes. Comparing the two
    ''' lifts the test, so a row whose Encomenda is Nothing never matches any order.
    ''' </summary>
    Public Property Encomenda As Nullable(Of Integer)
    Public Property Artigo As String
    Public Property NOME As String
    Public Property Quantidade As Nullable(Of Decimal)
    Public Property Palete As String
    Public Property Terminal As String
    ''' <summary>
    ''' Creation and update users come as number-and-name pairs, and any of the four can be missing.
    ''' DataCriacao and DataAlteracao are Strings, so their ordering is textual.
    ''' </summary>
    Public Property UserCriacao As Nullable(Of Integer)
    Public Property USRNEWNOME As String
    Public Property DataCriacao As String
    Public Property UserAlteracao As Nullable(Of Integer)
    Public Property USRUPDNOME As String
    Public Property DataAlteracao As String
End Class

Public Class velvovo_ARM_InventarioContagem_Get_Result
    Public Property Id As Integer
    Public Property Terminal As String
    ''' <summary>
    ''' DataContagem is a String, whereas InventarioHeader below uses real Date values. Comparing a
    ''' count with its header needs a parse step on this side.
    ''' </summary>
    Public Property DataContagem As String
    Public Property CodigoBarras As String
    Public Property CodArmazem As String
    Public Property CodArtigo As String
    Public Property NOME As String
    Public Property UnidadeContagem As String
    Public Property UnidadeBase As String
    ''' <summary>
    ''' Both counts are Nullable. Contagem 7 against ContagemFinal 9 gives a difference of 2, and
    ''' either missing gives Nothing. The same If-is-False rule as for the order quantities applies
    ''' to comparisons between them.
    ''' </summary>
    Public Property Contagem As Nullable(Of Decimal)
    Public Property ContagemFinal As Nullable(Of Decimal)
    ''' <summary>
    ''' Integrado is numeric, not Boolean, and can also be missing. A test such as Integrado = 1 is
    ''' Nothing, and so False, for a row with no value.
    ''' </summary>
    Public Property Integrado As Nullable(Of Integer)
    Public Property PreparacaoId As Nullable(Of Integer)
End Class

Public Class velvovo_ARM_InventarioHeader_Get_Result
    Public Property Id As Integer
    ''' <summary>
    ''' DataCriacao is a non-nullable Date and defaults to Date.MinValue when not set. DataFecho is
    ''' Nullable, so its HasValue must be checked before reading .Value.
    ''' </summary>
    Public Property DataCriacao As Date
    Public Property DataFecho As Nullable(Of Date)
    Public Property Descricao As String
    Public Property Tipo As Nullable(Of Integer)
End Class

Public Class velvovo_ARM_Armazens_Get_Result
    ''' <summary>
    ''' INACTIVO is a Short rather than a Boolean. CBool maps 0 to False and any other value to
    ''' True, so a check must not assume only 0 and 1 occur.
    ''' </summary>
    Public Property CODIGO As String
    Public Property NOME As String
    Public Property INACTIVO As Short
End Class

Public Class velvovo_ARM_TiposDocumento_Get_Result
    Public Property CODIGO As String
    Public Property DESCR As String
    ''' <summary>
    ''' These four codes are Short, ranging from -32768 to 32767. Widening to Integer is implicit,
    ''' but narrowing back with CShort throws OverflowException when the value falls outside that
    ''' range.
    ''' </summary>
    Public Property ENTIDADE As Short
    Public Property TPOPER As Short
    Public Property AREAG As Short
    Public Property TPFSTC As Short
End Class

Public Class velvovo_ARM_Sectores_Get_Result
    Public Property CODIGO As String
    Public Property DESCR As String
End Class

Public Class velvovo_ARM_Unidades_Get_Result
    ''' <summary>
    ''' The code property is named COD here, while the other lookup classes use CODIGO. Generic code
    ''' that reads codes by property name must handle both spellings.
    ''' </summary>
    Public Property COD As String
    Public Property CODISO As String
    Public Property DESCR As String
End Class

Public Class velvovo_ARM_Artigo_Get_Result
    ''' <summary>
    ''' Only a code and a name are returned, both Strings that may be Nothing. Lookups by CODIGO
    ''' with = treat Nothing and an empty String as equal in Visual Basic.
    ''' </summary>
    Public Property CODIGO As String
    Public Property NOME As String
End Class
