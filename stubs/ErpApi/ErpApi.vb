' Stand-in for the ERP's COM API (a host program that cannot be had here). CreateObject finds these
' classes by their ProgId, under both editions the product asks for (SAGE1GCOAPI30 and SAGE1GCOAPI40),
' with the members the product calls. Documents are kept in the ERP stand-in's tables
' (stubs/erp/schema.sql), found through the connection string "ErpStandIn" of the host's config.
' Not the ERP's code.
Imports System.Xml.Linq
Imports MySqlConnector

Friend Module ErpDb
    ''' <summary>The company a successful Iniciar opened; ParametrosAplicacao reads it.</summary>
    Friend Empresa As String

    Friend Function Ligar() As MySqlConnection
        Dim cn As New MySqlConnection(Configuration.ConfigurationManager.ConnectionStrings("ErpStandIn").ConnectionString)
        cn.Open()
        Return cn
    End Function

    Friend Function Comando(cn As MySqlConnection, sql As String, ParamArray valores() As Object) As MySqlCommand
        Dim cmd As New MySqlCommand(sql, cn)
        For i As Integer = 0 To valores.Length - 1
            cmd.Parameters.AddWithValue("@p" & i, If(valores(i), DBNull.Value))
        Next
        Return cmd
    End Function

    Friend Function Valor(sql As String, ParamArray valores() As Object) As Object
        Using cn = Ligar()
            Dim v = Comando(cn, sql, valores).ExecuteScalar()
            Return If(IsDBNull(v), Nothing, v)
        End Using
    End Function
End Module

Public Class Base100C
    Public Property PercLOG As String
    Public Property PercIni As String
    Public Property Empresa As String
    Public Property Login As String
    Public Property Password As String
    Public Property Api_Debug As Boolean

    ''' <summary>
    ''' 0 when the company exists and the login and password are one of its API users (the password
    ''' compared exactly, case and spaces). Otherwise 1, and the reason is written to the diagnostic
    ''' file SageNGCOApi.xml in PercLOG.
    ''' </summary>
    Public Function Iniciar() As Integer
        If Valor("SELECT COUNT(*) FROM erp_empresa e JOIN erp_utilizadores u ON u.EMPRESA = e.CODIGO WHERE e.CODIGO = @p0 AND u.LOGIN = @p1 AND u.PASSWORD = BINARY @p2", Empresa, Login, Password) > 0 Then
            ErpDb.Empresa = Empresa
            Return 0
        End If
        Dim diag As New XElement("DIAGNOSTICO", New XElement("ERRO", New XElement("NUM", 1001),
                                 New XElement("MSG", "Utilizador ou password inválidos para a empresa " & Empresa & ".")))
        diag.Save(PercLOG & "SageNGCOApi.xml")
        Return 1
    End Function

    Public Function Terminar() As Integer
        ErpDb.Empresa = Nothing
        Return 0
    End Function
End Class

Public Class ParametrosAplicacao
    Public ReadOnly Property MoedaNacional As String
        Get
            Return Valor("SELECT MOEDA FROM erp_empresa WHERE CODIGO = @p0", ErpDb.Empresa)
        End Get
    End Property
    Public ReadOnly Property RegIvaNacional As String
        Get
            Return Valor("SELECT REGIMEIVA FROM erp_empresa WHERE CODIGO = @p0", ErpDb.Empresa)
        End Get
    End Property
End Class

Public Class CabecalhoDocumento
    Public Property TipoDocumento As String
    Public Property Serie As String
    Public Property Sector As String
    Public Property Terceiro As String
    ''' <summary>dd-MM-yyyy</summary>
    Public Property Data As String
    Public Property TipoPreco As Integer
    Public Property Moeda As String
    Public Property IvaIncluido As Integer
    Public Property RegimeIva As String
    Public Property Processo As String
    Public Property Ano As Short
    Public Property NossoNoDocumento As Long
End Class

Public Class DocumentosGcLin
    Public Property TipoDeLinha As Integer
    Public Property Artigo As String
    Public Property Descricao As String
    Public Property Armazem As String
    Public Property Unidade As String
    Public Property Quantidade As Double
    Public Property QuantidadeOrigem As Double
    Public Property PrecoUnitario As Double
    Public Property PrecoUnitarioIntroduzido As Double
    Public Property NumeroDaLinha As Integer
End Class

''' <summary>
''' A commercial document. Numbers are given per type, series and year on Inserir; each line moves the
''' stock of its article and warehouse by the type's SINALSTK (reversed on Remover). Every method
''' returns 0 on success, else 1 with the reason in UltimaMensagem.
''' </summary>
Public Class DocumentoComercial
    Public Property Cab As New CabecalhoDocumento
    Public Property Origem As Integer
    Public ReadOnly Property Linhas As New List(Of DocumentosGcLin)
    Public Property UltimaMensagem As String = ""
    Public ReadOnly Property AllLogFileMessages As String
        Get
            Return String.Join(vbNewLine, mMensagens)
        End Get
    End Property

    Private mMensagens As New List(Of String)
    Private mId As Integer = 0

    Private Function Erro(msg As String) As Integer
        UltimaMensagem = msg
        mMensagens.Add(msg)
        Return 1
    End Function

    Public Function Validar() As Integer
        Dim data As Date
        Dim entidade = Valor("SELECT ENTIDADE FROM erp_tiposdoc WHERE CODIGO = @p0", Cab.TipoDocumento)
        If entidade Is Nothing Then Return Erro("Tipo de documento " & Cab.TipoDocumento & " não existe.")
        If Valor("SELECT COUNT(*) FROM erp_series WHERE TIPODOC = @p0 AND SERIE = @p1", Cab.TipoDocumento, Cab.Serie) = 0 Then
            Return Erro("Série " & Cab.Serie & " não existe para o tipo de documento " & Cab.TipoDocumento & ".")
        End If
        If Not Date.TryParseExact(Cab.Data, "dd-MM-yyyy", Globalization.CultureInfo.InvariantCulture, Globalization.DateTimeStyles.None, data) Then
            Return Erro("Data inválida: " & Cab.Data)
        End If
        If entidade = 2 AndAlso Valor("SELECT COUNT(*) FROM erp_clientes WHERE CODIGO = @p0", Cab.Terceiro) = 0 Then
            Return Erro("Cliente " & Cab.Terceiro & " não existe.")
        End If
        For Each lin In Linhas
            If Valor("SELECT COUNT(*) FROM erp_artigos WHERE CODIGO = @p0", lin.Artigo) = 0 Then Return Erro("Artigo " & lin.Artigo & " não existe.")
            If Valor("SELECT COUNT(*) FROM erp_armazens WHERE CODIGO = @p0", lin.Armazem) = 0 Then Return Erro("Armazém " & lin.Armazem & " não existe.")
            If lin.Quantidade <= 0 Then Return Erro("Quantidade inválida no artigo " & lin.Artigo & ".")
        Next
        Return 0
    End Function

    ''' <summary>Fills the line's description, unit and price from the article.</summary>
    Public Sub SugereValoresLin(lin As DocumentosGcLin, ParamArray opcoes() As Boolean)
        Using cn = Ligar(), rd = Comando(cn, "SELECT NOME, UNBASE, PRECO FROM erp_artigos WHERE CODIGO = @p0", lin.Artigo).ExecuteReader()
            If rd.Read() Then
                lin.Descricao = rd.GetString(0)
                lin.Unidade = rd.GetString(1)
                lin.PrecoUnitario = rd.GetDouble(2)
                lin.PrecoUnitarioIntroduzido = lin.PrecoUnitario
            End If
        End Using
    End Sub

    Public Function AdicionaLinha(lin As DocumentosGcLin) As Integer
        lin.NumeroDaLinha = Linhas.Count + 1
        Linhas.Add(lin)
        Return lin.NumeroDaLinha
    End Function

    Public Function Inserir() As Integer
        If Validar() <> 0 Then Return 1
        Dim data = Date.ParseExact(Cab.Data, "dd-MM-yyyy", Globalization.CultureInfo.InvariantCulture)
        Using cn = Ligar(), tr = cn.BeginTransaction()
            Cab.Ano = data.Year
            Dim cmd = Comando(cn, "SELECT COALESCE(MAX(NUMERO), 0) + 1 FROM erp_documentos WHERE TIPODOC = @p0 AND SERIE = @p1 AND ANO = @p2 FOR UPDATE", Cab.TipoDocumento, Cab.Serie, Cab.Ano)
            cmd.Transaction = tr
            Cab.NossoNoDocumento = Convert.ToInt64(cmd.ExecuteScalar())
            cmd = Comando(cn, "INSERT INTO erp_documentos (TIPODOC, SERIE, NUMERO, ANO, DATA, TERCEIRO, SECTOR, MOEDA, REGIMEIVA, IVAINCLUIDO, TIPOPRECO, PROCESSO, ORIGEM) " &
                          "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p10, @p11, @p12)",
                          Cab.TipoDocumento, Cab.Serie, Cab.NossoNoDocumento, Cab.Ano, data, Cab.Terceiro, Cab.Sector, Cab.Moeda, Cab.RegimeIva, Cab.IvaIncluido, Cab.TipoPreco, Cab.Processo, Origem)
            cmd.Transaction = tr
            cmd.ExecuteNonQuery()
            mId = cmd.LastInsertedId
            For Each lin In Linhas
                cmd = Comando(cn, "INSERT INTO erp_documentos_lin (DOCUMENTO, NUMLINHA, TIPOLINHA, ARTIGO, DESCRICAO, ARMAZEM, UNIDADE, QUANTIDADE, QTDORIGEM, PRECO, VALOR) " &
                              "VALUES (@p0, @p1, @p2, @p3, @p4, @p5, @p6, @p7, @p8, @p9, @p7 * @p9)",
                              mId, lin.NumeroDaLinha, lin.TipoDeLinha, lin.Artigo, lin.Descricao, lin.Armazem, lin.Unidade, lin.Quantidade, lin.QuantidadeOrigem, lin.PrecoUnitario)
                cmd.Transaction = tr
                cmd.ExecuteNonQuery()
            Next
            MoverStock(cn, tr, 1)
            tr.Commit()
        End Using
        Return 0
    End Function

    ''' <summary>Writes the header and lines of a document read with Ler over the stored ones.</summary>
    Public Function Alterar() As Integer
        If mId = 0 Then Return Erro("Documento não foi lido.")
        If Validar() <> 0 Then Return 1
        Using cn = Ligar(), tr = cn.BeginTransaction()
            MoverStock(cn, tr, -1)
            Dim cmd = Comando(cn, "UPDATE erp_documentos SET TERCEIRO = @p1, SECTOR = @p2, PROCESSO = @p3 WHERE ID = @p0", mId, Cab.Terceiro, Cab.Sector, Cab.Processo)
            cmd.Transaction = tr
            cmd.ExecuteNonQuery()
            For Each lin In Linhas
                cmd = Comando(cn, "UPDATE erp_documentos_lin SET ARTIGO = @p2, ARMAZEM = @p3, QUANTIDADE = @p4, PRECO = @p5, VALOR = @p4 * @p5 WHERE DOCUMENTO = @p0 AND NUMLINHA = @p1",
                              mId, lin.NumeroDaLinha, lin.Artigo, lin.Armazem, lin.Quantidade, lin.PrecoUnitario)
                cmd.Transaction = tr
                cmd.ExecuteNonQuery()
            Next
            MoverStock(cn, tr, 1)
            tr.Commit()
        End Using
        Return 0
    End Function

    Public Function Ler(tipo As String, numero As Long, serie As String, ano As Integer) As Integer
        Using cn = Ligar()
            Using rd = Comando(cn, "SELECT ID, TERCEIRO, SECTOR, DATE_FORMAT(DATA, '%d-%m-%Y'), MOEDA, REGIMEIVA, IVAINCLUIDO, TIPOPRECO, PROCESSO FROM erp_documentos " &
                               "WHERE TIPODOC = @p0 AND NUMERO = @p1 AND SERIE = @p2 AND ANO = @p3", tipo, numero, serie, ano).ExecuteReader()
                If Not rd.Read() Then Return Erro("Documento " & tipo & " " & serie & "/" & numero & " de " & ano & " não existe.")
                mId = rd.GetInt32(0)
                Cab = New CabecalhoDocumento With {.TipoDocumento = tipo, .Serie = serie, .NossoNoDocumento = numero, .Ano = ano,
                    .Terceiro = rd(1).ToString, .Sector = rd(2).ToString, .Data = rd.GetString(3), .Moeda = rd(4).ToString, .RegimeIva = rd(5).ToString,
                    .IvaIncluido = rd.GetInt32(6), .TipoPreco = rd.GetInt32(7), .Processo = rd(8).ToString}
            End Using
            Linhas.Clear()
            Using rd = Comando(cn, "SELECT NUMLINHA, TIPOLINHA, ARTIGO, DESCRICAO, ARMAZEM, UNIDADE, QUANTIDADE, QTDORIGEM, PRECO FROM erp_documentos_lin WHERE DOCUMENTO = @p0 ORDER BY NUMLINHA", mId).ExecuteReader()
                While rd.Read()
                    Linhas.Add(New DocumentosGcLin With {.NumeroDaLinha = rd.GetInt32(0), .TipoDeLinha = rd.GetInt32(1), .Artigo = rd.GetString(2), .Descricao = rd(3).ToString,
                        .Armazem = rd.GetString(4), .Unidade = rd(5).ToString, .Quantidade = rd.GetDouble(6), .QuantidadeOrigem = rd.GetDouble(7), .PrecoUnitario = rd.GetDouble(8),
                        .PrecoUnitarioIntroduzido = rd.GetDouble(8)})
                End While
            End Using
        End Using
        Return 0
    End Function

    ''' <summary>Removes a document read with Ler; a finalized document is refused.</summary>
    Public Function Remover() As Integer
        If mId = 0 Then Return Erro("Documento não foi lido.")
        If Valor("SELECT FINALIZADO FROM erp_documentos WHERE ID = @p0", mId) <> 0 Then Return Erro("Documento finalizado não pode ser removido.")
        Using cn = Ligar(), tr = cn.BeginTransaction()
            MoverStock(cn, tr, -1)
            Dim cmd = Comando(cn, "DELETE FROM erp_documentos_lin WHERE DOCUMENTO = @p0; DELETE FROM erp_documentos WHERE ID = @p0", mId)
            cmd.Transaction = tr
            cmd.ExecuteNonQuery()
            tr.Commit()
        End Using
        mId = 0
        Return 0
    End Function

    ''' <summary>Reads the document and marks it finalized.</summary>
    Public Function Finalizar(ano As Integer, tipo As String, serie As String, numero As Long) As Integer
        If Ler(tipo, numero, serie, ano) <> 0 Then Return 1
        Using cn = Ligar()
            Comando(cn, "UPDATE erp_documentos SET FINALIZADO = 1 WHERE ID = @p0", mId).ExecuteNonQuery()
        End Using
        mMensagens.Add("Documento " & tipo & " " & serie & "/" & numero & " finalizado.")
        Return 0
    End Function

    Private Sub MoverStock(cn As MySqlConnection, tr As MySqlTransaction, sentido As Integer)
        Dim cmd = Comando(cn, "INSERT INTO erp_stocks (ARTIGO, ARMAZEM, EXISTENCIA) " &
                          "SELECT l.ARTIGO, l.ARMAZEM, SUM(t.SINALSTK * l.QUANTIDADE) * @p1 FROM erp_documentos_lin l JOIN erp_documentos d ON d.ID = l.DOCUMENTO " &
                          "JOIN erp_tiposdoc t ON t.CODIGO = d.TIPODOC WHERE l.DOCUMENTO = @p0 AND t.SINALSTK <> 0 GROUP BY l.ARTIGO, l.ARMAZEM " &
                          "ON DUPLICATE KEY UPDATE EXISTENCIA = erp_stocks.EXISTENCIA + VALUES(EXISTENCIA)", mId, sentido)
        cmd.Transaction = tr
        cmd.ExecuteNonQuery()
    End Sub
End Class

<Runtime.InteropServices.ProgId("SAGE1GCOAPI30.Base100C")> Public Class Base100C30 : Inherits Base100C : End Class
<Runtime.InteropServices.ProgId("SAGE1GCOAPI40.Base100C")> Public Class Base100C40 : Inherits Base100C : End Class
<Runtime.InteropServices.ProgId("SAGE1GCOAPI30.ParametrosAplicacao")> Public Class ParametrosAplicacao30 : Inherits ParametrosAplicacao : End Class
<Runtime.InteropServices.ProgId("SAGE1GCOAPI40.ParametrosAplicacao")> Public Class ParametrosAplicacao40 : Inherits ParametrosAplicacao : End Class
<Runtime.InteropServices.ProgId("SAGE1GCOAPI30.DocumentoComercial")> Public Class DocumentoComercial30 : Inherits DocumentoComercial : End Class
<Runtime.InteropServices.ProgId("SAGE1GCOAPI40.DocumentoComercial")> Public Class DocumentoComercial40 : Inherits DocumentoComercial : End Class
<Runtime.InteropServices.ProgId("SAGE1GCOAPI30.DocumentosGcLin")> Public Class DocumentosGcLin30 : Inherits DocumentosGcLin : End Class
<Runtime.InteropServices.ProgId("SAGE1GCOAPI40.DocumentosGcLin")> Public Class DocumentosGcLin40 : Inherits DocumentosGcLin : End Class
