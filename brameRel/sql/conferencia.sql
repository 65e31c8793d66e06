-- Conference and history reports (ComWrappExpedicao). The terminals check an order's articles into
-- velvovo_ARM_EncConferenciaLinhas and close its conference with a row of velvovo_ARM_EncConferenciaHeader
-- (a row = the conference is closed). A processed order is an invoiced one (Estado EncFacturada) whose
-- destination document (velvovo_ARM_Encomendas.Dest*) was written when it was finalized.
-- Parameters hide columns of the same name, so columns are always qualified.

-- The article lines of the orders that have a destination document, with what that document invoiced
-- of the line's article.
CREATE VIEW velvovo_ARM_EncLinhasFacturadasV AS
SELECT l.DOCUMENTO AS Encomenda, l.ID AS Linha, l.ARTIGO, l.DESCRICAO, l.QUANTIDADE, l.VALOR, f.ID AS Destino, f.DATA AS DestData,
  COALESCE((SELECT SUM(x.QUANTIDADE) FROM erp_documentos_lin x WHERE x.DOCUMENTO = f.ID AND x.ARTIGO = l.ARTIGO), 0) AS QtdFacturada,
  COALESCE((SELECT SUM(x.VALOR) FROM erp_documentos_lin x WHERE x.DOCUMENTO = f.ID AND x.ARTIGO = l.ARTIGO), 0) AS ValorFacturado
FROM velvovo_ARM_Encomendas e
JOIN erp_documentos_lin l ON l.DOCUMENTO = e.Id AND l.TIPOLINHA = 1
LEFT JOIN erp_documentos f ON f.TIPODOC = e.DestTpDoc AND f.SERIE = e.DestSerie AND f.ANO = e.DestAno AND f.NUMERO = e.DestNumDoc
WHERE e.DestNumDoc IS NOT NULL;

DELIMITER //

-- The order's conference lines with the article's name and the names of the users who wrote and changed them.
CREATE PROCEDURE velvovo_ARM_ConfLinhas_Get(IN ENCOMENDA INT)
BEGIN
  SELECT c.Id AS ID, c.Encomenda, c.Artigo, a.NOME, c.Quantidade, c.Palete, c.Terminal,
    c.UserCriacao, un.Nome AS USRNEWNOME, DATE_FORMAT(c.DataCriacao, '%Y-%m-%d %H:%i:%s') AS DataCriacao,
    c.UserAlteracao, ua.Nome AS USRUPDNOME, DATE_FORMAT(c.DataAlteracao, '%Y-%m-%d %H:%i:%s') AS DataAlteracao
  FROM velvovo_ARM_EncConferenciaLinhas c
  LEFT JOIN erp_artigos a ON a.CODIGO = c.Artigo
  LEFT JOIN velvovo_ARM_Utilizadores un ON un.Id = c.UserCriacao
  LEFT JOIN velvovo_ARM_Utilizadores ua ON ua.Id = c.UserAlteracao
  WHERE c.Encomenda = ENCOMENDA ORDER BY c.Id;
END //

-- Closes the order's conference (again, if it was closed) with the terminal, user and observation; Erro is 1
-- when, for some article, the quantity conferred differs from the quantity separated. Returns 0, or 11006
-- when the order does not exist.
CREATE PROCEDURE velvovo_ARM_ConfTerminar_Set(IN ENCOMENDA INT, IN TERMINAL VARCHAR(50), IN UTILIZADOR INT, IN OBSFECHO VARCHAR(1000))
BEGIN
  DECLARE erro INT;
  IF NOT EXISTS (SELECT 1 FROM velvovo_ARM_EncomendasV v WHERE v.ID = ENCOMENDA) THEN
    SELECT 11006 AS Resultado;
  ELSE
    SET erro = EXISTS (SELECT 1 FROM (
        SELECT c.Artigo, c.Quantidade AS Conferida, 0 AS Separada FROM velvovo_ARM_EncConferenciaLinhas c WHERE c.Encomenda = ENCOMENDA
        UNION ALL
        SELECT l.Artigo, 0, l.QntSep FROM velvovo_ARM_EncEmExpLines l WHERE l.Encomenda = ENCOMENDA) t
      GROUP BY t.Artigo HAVING SUM(COALESCE(t.Conferida, 0)) <> SUM(COALESCE(t.Separada, 0)));
    INSERT INTO velvovo_ARM_EncConferenciaHeader (Encomenda, Terminal, Utilizador, DataFecho, ObsFecho, Erro)
    VALUES (ENCOMENDA, TERMINAL, UTILIZADOR, NOW(), OBSFECHO, erro)
    ON DUPLICATE KEY UPDATE Terminal = TERMINAL, Utilizador = UTILIZADOR, DataFecho = NOW(), ObsFecho = OBSFECHO, Erro = erro;
    SELECT 0 AS Resultado;
  END IF;
END //

-- Reopens the order's closed conference; its lines stay. Returns 0; an order whose conference is not
-- closed is refused with an error.
CREATE PROCEDURE velvovo_ARM_ConfReabrir_Set(IN ENCOMENDA INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM velvovo_ARM_EncConferenciaHeader h WHERE h.Encomenda = ENCOMENDA) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'A conferência da encomenda não está fechada.';
  END IF;
  DELETE FROM velvovo_ARM_EncConferenciaHeader WHERE velvovo_ARM_EncConferenciaHeader.Encomenda = ENCOMENDA;
  SELECT 0 AS Resultado;
END //

-- History. DATADESDE is the earliest order date; USERID does not filter.

-- The processed orders with their destination document, the quantity it did not deliver, the invoicing date
-- and the expedition times in minutes: from the start of expedition to invoicing (TEMPOEXPEDICAO) and to the
-- order being ready (TEMPOEXPEDICAOREAL).
CREATE PROCEDURE velvovo_ARM_HistEncomendas_Get(IN DATADESDE DATETIME, IN USERID INT)
BEGIN
  SELECT v.*, e.DestTpDoc AS DESTDOCTIPO, e.DestSerie AS DESTDOCSERIE, e.DestAno AS DESTDOCANO, e.DestNumDoc AS DESTDOCNUMERO,
    (SELECT COALESCE(SUM(GREATEST(r.QUANTIDADE - r.QtdFacturada, 0)), 0) FROM velvovo_ARM_EncLinhasFacturadasV r WHERE r.Encomenda = v.ID) AS QNTNAOSATISF,
    DATE_FORMAT(e.DataFaturacao, '%Y-%m-%d %H:%i:%s') AS DATAFATURACAO,
    TIMESTAMPDIFF(MINUTE, e.DataIniExpedicao, e.DataFaturacao) AS TEMPOEXPEDICAO,
    DATE_FORMAT(e.DataIniExpedicao, '%Y-%m-%d %H:%i:%s') AS DATAINIEXPEDICAO,
    DATE_FORMAT(e.DataFimExpedicao, '%Y-%m-%d %H:%i:%s') AS DATAFIMEXPEDICAO,
    TIMESTAMPDIFF(MINUTE, e.DataIniExpedicao, e.DataFimExpedicao) AS TEMPOEXPEDICAOREAL
  FROM velvovo_ARM_EncomendasV v JOIN velvovo_ARM_Encomendas e ON e.Id = v.ID
  WHERE v.DATA >= DATE(DATADESDE) AND v.ENCESTADO = v.EncFacturada
  ORDER BY v.DATA, v.ENCNUMERO;
END //

-- The closed conferences with who closed them, when, and whether they found differences (CONFERROR).
CREATE PROCEDURE velvovo_ARM_HistConferencias_Get(IN DATADESDE DATETIME)
BEGIN
  SELECT v.*, h.Erro AS CONFERROR, h.Terminal AS CONFTERMINAL, COALESCE(h.Utilizador, 0) AS CONFUSERID, u.Nome AS CONFUSERNAME,
    DATE_FORMAT(h.DataFecho, '%Y-%m-%d %H:%i:%s') AS CONFDATAFECHO, h.ObsFecho AS CONFOBS
  FROM velvovo_ARM_EncConferenciaHeader h
  JOIN velvovo_ARM_EncomendasV v ON v.ID = h.Encomenda
  LEFT JOIN velvovo_ARM_Utilizadores u ON u.Id = h.Utilizador
  WHERE v.DATA >= DATE(DATADESDE)
  ORDER BY v.DATA, v.ENCNUMERO;
END //

-- Stock-outs: the lines of processed orders whose ordered quantity is more than what the destination
-- document invoiced of that article, by order date, seller, customer and article ranges (a NULL bound is
-- open). FAT* is the destination document: what it invoiced of the article, and its totals (TOT*).
CREATE PROCEDURE velvovo_ARM_HistRupturas_Get(IN DATAINI DATETIME, IN DATAFIN DATETIME, IN VENDINI VARCHAR(20), IN VENDFIN VARCHAR(20),
                                              IN CLIINI VARCHAR(20), IN CLIFIN VARCHAR(20), IN ARTINI VARCHAR(30), IN ARTFIN VARCHAR(30))
BEGIN
  SELECT d.TERCEIRO AS CLIECODIGO, c.NOME AS CLIENOME, d.VENDEDOR AS VENDCODIGO, vd.NOME AS VENDNOME,
    d.TIPODOC AS ENCTPDOC, d.SERIE AS ENCSERIE, d.NUMERO AS ENCNUMDOC, DATE_FORMAT(d.DATA, '%Y-%m-%d') AS ENCDATA,
    r.ARTIGO AS ENCLARTCOD, r.DESCRICAO AS ENCLARTDES, a.FAMILIA AS ARTGRUPO, r.QUANTIDADE AS ENCLQTDORI, r.VALOR AS ENCLVALORO,
    f.TIPODOC AS FATTPDOC, f.SERIE AS FATSERIE, f.NUMERO AS FATNUMDOC, DATE_FORMAT(f.DATA, '%Y-%m-%d') AS FATDATA,
    r.QtdFacturada AS FATQUANTID, r.ValorFacturado AS FATVALOR,
    (SELECT SUM(x.QUANTIDADE) FROM erp_documentos_lin x WHERE x.DOCUMENTO = f.ID) AS TOTQUANT,
    (SELECT SUM(x.VALOR) FROM erp_documentos_lin x WHERE x.DOCUMENTO = f.ID) AS TOTVALOR
  FROM velvovo_ARM_EncLinhasFacturadasV r
  JOIN erp_documentos d ON d.ID = r.Encomenda
  LEFT JOIN erp_documentos f ON f.ID = r.Destino
  LEFT JOIN erp_clientes c ON c.CODIGO = d.TERCEIRO
  LEFT JOIN erp_vendedores vd ON vd.CODIGO = d.VENDEDOR
  LEFT JOIN erp_artigos a ON a.CODIGO = r.ARTIGO
  WHERE r.QUANTIDADE > r.QtdFacturada
    AND (DATAINI IS NULL OR d.DATA >= DATE(DATAINI)) AND (DATAFIN IS NULL OR d.DATA <= DATE(DATAFIN))
    AND (VENDINI IS NULL OR d.VENDEDOR >= VENDINI) AND (VENDFIN IS NULL OR d.VENDEDOR <= VENDFIN)
    AND (CLIINI IS NULL OR d.TERCEIRO >= CLIINI) AND (CLIFIN IS NULL OR d.TERCEIRO <= CLIFIN)
    AND (ARTINI IS NULL OR r.ARTIGO >= ARTINI) AND (ARTFIN IS NULL OR r.ARTIGO <= ARTFIN)
  ORDER BY d.DATA, d.NUMERO, r.Linha;
END //

DELIMITER ;
