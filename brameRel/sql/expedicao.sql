-- Order expedition (ComWrappExpedicao, CWLinhasEncomenda). An order is an ERP sales order document
-- (erp_documentos of a type with ENTIDADE 2, TPOPER 2, AREAG 1); its warehouse side is the row of
-- velvovo_ARM_Encomendas with the same Id, whose Estado is one of the states named in velvovo_ARM_Parametros:
-- released to expedition (EncEmExpedicao) -> picking (EncEmRecolha) -> separation (EncEmSeparacao) -> ready
-- (EncExpPronta) -> invoiced (EncFacturada). The lines in expedition are velvovo_ARM_EncEmExpLines.
-- Parameters hide columns of the same name, so columns are always qualified.

-- Every ERP order with the header columns the result classes read, and what the lists filter on.
CREATE VIEW velvovo_ARM_EncomendasV AS
SELECT d.ID, d.TERCEIRO AS CLIENTE, c.NOME AS CLIENTENOME, c.LOCALIDADE AS CLILOCALIDADE, d.NUMERO AS ENCNUMERO,
  DATE_FORMAT(d.DATA, '%Y-%m-%d') AS ENCDATA, DATE_FORMAT(e.DataPrevista, '%Y-%m-%d') AS ENCDATAPREVISTA, v.NOME AS VENDNOME,
  (SELECT SUM(l.VALOR) FROM erp_documentos_lin l WHERE l.DOCUMENTO = d.ID) AS ENCVALOR,
  e.Prioridade AS ENCPRIORIDADE, pr.Prioridade AS ENCPRIORIDADENOME, e.Estado AS ENCESTADO, es.Estado AS ENCESTADONOME,
  e.Observacoes AS ENCOBSERVACOES, DATEDIFF(CURDATE(), COALESCE(e.DataPrevista, d.DATA)) AS ENCDIASATRASO,
  e.Terminal AS ENCTERMINAL, CAST(e.ModoRecolha AS CHAR) AS ENCMODORECOLHA, u.Nome AS EXPEDIDORES,
  IF(COALESCE(d.OBSERV, '') = '', 0, 1) AS ENCTEMOBSERV, d.APROVADA AS ENCAPROVADA,
  d.DATA, d.VENDEDOR, d.CONVERTIDO,
  (SELECT SUM(l.QUANTIDADE - l.QTDSATISF) FROM erp_documentos_lin l WHERE l.DOCUMENTO = d.ID) AS PENDENTE,
  -- lines whose pending quantity the expedition warehouse cannot cover
  (SELECT COUNT(*) FROM erp_documentos_lin l LEFT JOIN erp_stocks s ON s.ARTIGO = l.ARTIGO AND s.ARMAZEM = par.ArmazemExpedicao
   WHERE l.DOCUMENTO = d.ID AND l.QUANTIDADE - l.QTDSATISF > COALESCE(s.EXISTENCIA, 0)) AS RUPTURAS,
  e.Estado IN (par.EncEmExpedicao, par.EncEmRecolha, par.EncEmSeparacao, par.EncExpPronta, par.EncEmConferencia, par.EncFacturada) AS EMCURSO,
  par.EncEmExpedicao, par.EncEmRecolha, par.EncEmSeparacao, par.EncExpPronta, par.EncFacturada
FROM erp_documentos d
JOIN erp_tiposdoc t ON t.CODIGO = d.TIPODOC AND t.ENTIDADE = 2 AND t.TPOPER = 2 AND t.AREAG = 1
LEFT JOIN (SELECT * FROM velvovo_ARM_Parametros ORDER BY Id LIMIT 1) par ON TRUE
LEFT JOIN erp_clientes c ON c.CODIGO = d.TERCEIRO
LEFT JOIN erp_vendedores v ON v.CODIGO = d.VENDEDOR
LEFT JOIN velvovo_ARM_Encomendas e ON e.Id = d.ID
LEFT JOIN velvovo_ARM_PrioridadeEncomendas pr ON pr.Id = e.Prioridade
LEFT JOIN velvovo_ARM_EstadoEncomendas es ON es.Id = e.Estado
LEFT JOIN velvovo_ARM_Utilizadores u ON u.Id = e.UserExpedicao;

-- The lines in expedition with the article's barcode, location and stock in the expedition warehouse.
-- Quantities not yet picked or separated read 0.
CREATE VIEW velvovo_ARM_EncLinhasV AS
SELECT l.Id, l.Encomenda, l.Artigo,
  (SELECT b.CODBARRAS FROM erp_codbarras b WHERE b.ARTIGO = l.Artigo ORDER BY b.TIPO, b.CODBARRAS LIMIT 1) AS CodBarras,
  l.Descricao, s.LOCALIZACAO AS CodLocalizacao, s.EXISTENCIA AS Existencia, l.QntNec,
  COALESCE(l.QntRec, 0) AS QntRec, COALESCE(l.QntSep, 0) AS QntSep, COALESCE(l.QntTrf, 0) AS QntTrf, l.TransfLin AS LinTrf,
  a.FACTOREMB AS FactorEmbalagem, COALESCE(l.LinExtra, 0) AS LinExtra
FROM velvovo_ARM_EncEmExpLines l
LEFT JOIN erp_artigos a ON a.CODIGO = l.Artigo
LEFT JOIN erp_stocks s ON s.ARTIGO = l.Artigo AND s.ARMAZEM = (SELECT p.ArmazemExpedicao FROM velvovo_ARM_Parametros p ORDER BY p.Id LIMIT 1);

DELIMITER //

-- Order lists. DATADESDE is the earliest order date.

-- Orders with quantities still to deliver that are not being worked on.
CREATE PROCEDURE velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get(IN DATADESDE DATETIME, IN USERID INT)
BEGIN
  SELECT v.* FROM velvovo_ARM_EncomendasV v
  WHERE v.DATA >= DATE(DATADESDE) AND v.PENDENTE > 0 AND v.CONVERTIDO = 0 AND NOT COALESCE(v.EMCURSO, 0)
  ORDER BY v.DATA, v.ENCNUMERO;
END //

-- Of those, the approved ones whose every line the expedition warehouse's stock covers.
CREATE PROCEDURE velvovo_ARM_PrepEncomendasBoasParaExpedicao_Get(IN DATADESDE DATETIME)
BEGIN
  SELECT v.* FROM velvovo_ARM_EncomendasV v
  WHERE v.DATA >= DATE(DATADESDE) AND v.PENDENTE > 0 AND v.CONVERTIDO = 0 AND NOT COALESCE(v.EMCURSO, 0)
    AND v.ENCAPROVADA = 1 AND v.RUPTURAS = 0
  ORDER BY v.DATA, v.ENCNUMERO;
END //

-- Orders released to expedition whose lines the stock covers, ready to be sent to picking.
CREATE PROCEDURE velvovo_ARM_PrepEncomendasBoasParaRecolha_Get(IN DATADESDE DATETIME)
BEGIN
  SELECT v.* FROM velvovo_ARM_EncomendasV v
  WHERE v.DATA >= DATE(DATADESDE) AND v.ENCESTADO = v.EncEmExpedicao AND v.RUPTURAS = 0 ORDER BY v.DATA, v.ENCNUMERO;
END //

-- Orders being worked on: released, in picking or in separation.
CREATE PROCEDURE velvovo_ARM_PrepEncomendasEmExpedicao_Get(IN DATADESDE DATETIME)
BEGIN
  SELECT v.* FROM velvovo_ARM_EncomendasV v
  WHERE v.DATA >= DATE(DATADESDE) AND v.ENCESTADO IN (v.EncEmExpedicao, v.EncEmRecolha, v.EncEmSeparacao) ORDER BY v.DATA, v.ENCNUMERO;
END //

CREATE PROCEDURE velvovo_ARM_PrepEncomendasEmRecolha_Get()
BEGIN
  SELECT v.* FROM velvovo_ARM_EncomendasV v WHERE v.ENCESTADO = v.EncEmRecolha ORDER BY v.DATA, v.ENCNUMERO;
END //

CREATE PROCEDURE velvovo_ARM_PrepEncomendasEmSeparacao_Get(IN DATADESDE DATETIME)
BEGIN
  SELECT v.* FROM velvovo_ARM_EncomendasV v WHERE v.DATA >= DATE(DATADESDE) AND v.ENCESTADO = v.EncEmSeparacao ORDER BY v.DATA, v.ENCNUMERO;
END //

CREATE PROCEDURE velvovo_ARM_PrepEncomendasProntas_Get(IN DATADESDE DATETIME)
BEGIN
  SELECT v.* FROM velvovo_ARM_EncomendasV v WHERE v.DATA >= DATE(DATADESDE) AND v.ENCESTADO = v.EncExpPronta ORDER BY v.DATA, v.ENCNUMERO;
END //

CREATE PROCEDURE velvovo_ARM_PrepEncomendaPropriedades_Get(IN ENCOMENDA INT)
BEGIN
  SELECT v.* FROM velvovo_ARM_EncomendasV v WHERE v.ID = ENCOMENDA;
END //

-- Priority, state, planned date and observations of an order. Reports no rows, as SQL Server's
-- SET NOCOUNT ON did: the caller reads the count as an error code.
CREATE PROCEDURE velvovo_ARM_PrepEncomendaPropriedades_Set(IN ID INT, IN PRIORIDADE INT, IN ESTADO INT, IN DATAPREVISTA DATETIME, IN USERID INT, IN OBS VARCHAR(1000))
COMMENT 'NOCOUNT'
BEGIN
  IF EXISTS (SELECT 1 FROM velvovo_ARM_EncomendasV v WHERE v.ID = ID) THEN
    INSERT INTO velvovo_ARM_Encomendas (Id, Prioridade, Estado, DataPrevista, Observacoes, UserAlteracao, DataAlteracao)
    VALUES (ID, PRIORIDADE, ESTADO, DATAPREVISTA, OBS, USERID, NOW())
    ON DUPLICATE KEY UPDATE Prioridade = PRIORIDADE, Estado = ESTADO, DataPrevista = DATAPREVISTA, Observacoes = OBS,
      UserAlteracao = USERID, DataAlteracao = NOW();
  END IF;
END //

-- How much of the quantity still to deliver the expedition warehouse's stock covers, 0 to 100.
CREATE PROCEDURE velvovo_ARM_PercentagemSatisfacaoQuant(IN EncomendaId INT)
BEGIN
  SELECT CASE WHEN SUM(l.QUANTIDADE - l.QTDSATISF) > 0
              THEN 100 * SUM(LEAST(l.QUANTIDADE - l.QTDSATISF, GREATEST(COALESCE(s.EXISTENCIA, 0), 0))) / SUM(l.QUANTIDADE - l.QTDSATISF)
              ELSE 100 END AS Percentagem
  FROM erp_documentos_lin l
  LEFT JOIN erp_stocks s ON s.ARTIGO = l.ARTIGO AND s.ARMAZEM = (SELECT p.ArmazemExpedicao FROM velvovo_ARM_Parametros p ORDER BY p.Id LIMIT 1)
  WHERE l.DOCUMENTO = EncomendaId;
END //

-- RESULT: 0; 11001 no such order in the ERP; 11000 already being worked on; 11102 no parameters;
-- 11002 nothing left to deliver. The order's lines still to deliver become its lines in expedition.
CREATE PROCEDURE velvovo_ARM_PrepEncomendasParaExpedicao_Set(IN ENCOMENDA INT, IN USERID INT, IN TERMINAL VARCHAR(50), OUT RESULT INT)
BEGIN
  DECLARE estado INT;
  IF NOT EXISTS (SELECT 1 FROM velvovo_ARM_EncomendasV v WHERE v.ID = ENCOMENDA) THEN
    SET RESULT = 11001;
  ELSEIF (SELECT COALESCE(v.EMCURSO, 0) FROM velvovo_ARM_EncomendasV v WHERE v.ID = ENCOMENDA) THEN
    SET RESULT = 11000;
  ELSEIF NOT EXISTS (SELECT 1 FROM velvovo_ARM_Parametros) THEN
    SET RESULT = 11102;
  ELSEIF NOT EXISTS (SELECT 1 FROM erp_documentos_lin l WHERE l.DOCUMENTO = ENCOMENDA AND l.TIPOLINHA = 1 AND l.QUANTIDADE > l.QTDSATISF) THEN
    SET RESULT = 11002;
  ELSE
    SET estado = (SELECT p.EncEmExpedicao FROM velvovo_ARM_Parametros p ORDER BY p.Id LIMIT 1);
    INSERT INTO velvovo_ARM_EncEmExpLines (Encomenda, EncLinha, Artigo, Descricao, LinExtra, QntNec)
    SELECT l.DOCUMENTO, l.ID, l.ARTIGO, l.DESCRICAO, 0, l.QUANTIDADE - l.QTDSATISF FROM erp_documentos_lin l
    WHERE l.DOCUMENTO = ENCOMENDA AND l.TIPOLINHA = 1 AND l.QUANTIDADE > l.QTDSATISF ORDER BY l.NUMLINHA;
    INSERT INTO velvovo_ARM_Encomendas (Id, Estado, Terminal, UserExpedicao, DataIniExpedicao)
    VALUES (ENCOMENDA, estado, TERMINAL, USERID, NOW())
    ON DUPLICATE KEY UPDATE Estado = estado, Terminal = TERMINAL, UserExpedicao = USERID, DataIniExpedicao = NOW(), DataFimExpedicao = NULL;
    SET RESULT = 0;
  END IF;
END //

-- Sends an order in expedition to picking in MODO (0 by document, 1 by article). Reports no rows, as
-- SQL Server's SET NOCOUNT ON did; an order not in expedition is refused with an error.
CREATE PROCEDURE velvovo_ARM_PrepEncomendasParaRecolha_Set(IN ENCOMENDA INT, IN TERMINAL VARCHAR(50), IN USER INT, IN MODO INT)
COMMENT 'NOCOUNT'
BEGIN
  IF NOT EXISTS (SELECT 1 FROM velvovo_ARM_EncomendasV v WHERE v.ID = ENCOMENDA AND v.ENCESTADO IN (v.EncEmExpedicao, v.EncEmRecolha)) THEN
    SIGNAL SQLSTATE '45000' SET MESSAGE_TEXT = 'Encomenda não existe em expedição.';
  END IF;
  UPDATE velvovo_ARM_Encomendas e
  SET e.Estado = (SELECT p.EncEmRecolha FROM velvovo_ARM_Parametros p ORDER BY p.Id LIMIT 1), e.ModoRecolha = MODO, e.Terminal = TERMINAL
  WHERE e.Id = ENCOMENDA;
END //

CREATE PROCEDURE velvovo_ARM_PrepEncomendasParaSeparacao_Set(IN ENCOMENDA INT, IN TERMINAL VARCHAR(50), IN USER INT)
BEGIN
  UPDATE velvovo_ARM_Encomendas e SET e.Estado = (SELECT p.EncEmSeparacao FROM velvovo_ARM_Parametros p ORDER BY p.Id LIMIT 1)
  WHERE e.Id = ENCOMENDA AND EXISTS (SELECT 1 FROM velvovo_ARM_EncomendasV v WHERE v.ID = ENCOMENDA AND v.ENCESTADO IN (v.EncEmExpedicao, v.EncEmRecolha));
END //

-- Marks a worked order ready (the caller has checked that every picked quantity was separated).
CREATE PROCEDURE velvovo_ARM_PrepEncomendasParaPronta_Set(IN ENCOMENDA INT, IN TERMINAL VARCHAR(50), IN USER INT)
BEGIN
  UPDATE velvovo_ARM_Encomendas e SET e.Estado = (SELECT p.EncExpPronta FROM velvovo_ARM_Parametros p ORDER BY p.Id LIMIT 1), e.DataFimExpedicao = NOW()
  WHERE e.Id = ENCOMENDA AND EXISTS (SELECT 1 FROM velvovo_ARM_EncomendasV v WHERE v.ID = ENCOMENDA AND v.ENCESTADO IN (v.EncEmExpedicao, v.EncEmRecolha, v.EncEmSeparacao));
END //

-- Takes an order out of expedition: its lines, picking rows and packing list go. RESULT: 0, or 11003
-- when the order is not in expedition.
CREATE PROCEDURE velvovo_ARM_PrepEncomendasEmExpedicao_Del(IN ENCOMENDA INT, IN USERID INT, OUT RESULT INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM velvovo_ARM_EncomendasV v WHERE v.ID = ENCOMENDA AND v.ENCESTADO IN (v.EncEmExpedicao, v.EncEmRecolha, v.EncEmSeparacao, v.EncExpPronta)) THEN
    SET RESULT = 11003;
  ELSE
    DELETE FROM velvovo_ARM_EncEmExpLines WHERE velvovo_ARM_EncEmExpLines.Encomenda = ENCOMENDA;
    DELETE FROM velvovo_ARM_ArtigosEmRecolha WHERE velvovo_ARM_ArtigosEmRecolha.Encomenda = ENCOMENDA;
    DELETE FROM velvovo_ARM_PackingList WHERE velvovo_ARM_PackingList.Encomenda = ENCOMENDA;
    UPDATE velvovo_ARM_Encomendas e SET e.Estado = NULL, e.Terminal = NULL, e.ModoRecolha = NULL, e.UserExpedicao = NULL,
      e.DataIniExpedicao = NULL, e.DataFimExpedicao = NULL, e.UserAlteracao = USERID, e.DataAlteracao = NOW()
    WHERE e.Id = ENCOMENDA;
    SET RESULT = 0;
  END IF;
END //

-- The articles of the orders being worked on, per article and line type (N order line, E extra line),
-- with the quantities checked at conference.
CREATE PROCEDURE velvovo_ARM_PrepEncomendasArtEmExpedicao_Get()
BEGIN
  SELECT l.Artigo AS ARTCOD, IF(l.LinExtra = 1, 'E', 'N') AS LNTIPO, MAX(a.NOME) AS ARTNOM, SUM(l.QntNec) AS QNTNEC,
    SUM(l.QntRec) AS QNTREC, SUM(l.QntSep) AS QNTSEP,
    SUM((SELECT COALESCE(SUM(c.Quantidade), 0) FROM velvovo_ARM_EncConferenciaLinhas c WHERE c.Encomenda = l.Encomenda AND c.Artigo = l.Artigo)) AS QNTCNF
  FROM velvovo_ARM_EncLinhasV l
  JOIN velvovo_ARM_EncomendasV v ON v.ID = l.Encomenda AND v.ENCESTADO IN (v.EncEmExpedicao, v.EncEmRecolha, v.EncEmSeparacao)
  LEFT JOIN erp_artigos a ON a.CODIGO = l.Artigo
  GROUP BY l.Artigo, l.LinExtra ORDER BY l.Artigo;
END //

-- Picking and separation lists of an order. ORDENACAO (CWEnumOrdemRecArtigo): 0 article ascending,
-- 1 descending, 2 location ascending, 3 descending. MODOBASE (CWEnumEstadoRecArtigo): 0 all lines,
-- 1 those not fully done, 2 those done; picking compares picked with needed, separation separated with picked.
CREATE PROCEDURE velvovo_ARM_RecolhaArtigos_Get(IN USERID INT, IN TERMINAL VARCHAR(50), IN ENCOMENDA INT, IN ORDENACAO INT, IN MODOBASE INT)
BEGIN
  SELECT l.* FROM velvovo_ARM_EncLinhasV l
  WHERE l.Encomenda = ENCOMENDA AND l.LinExtra = 0
    AND (MODOBASE = 0 OR (MODOBASE = 1 AND l.QntRec < l.QntNec) OR (MODOBASE = 2 AND l.QntRec >= l.QntNec))
  ORDER BY CASE WHEN ORDENACAO = 0 THEN l.Artigo END, CASE WHEN ORDENACAO = 1 THEN l.Artigo END DESC,
    CASE WHEN ORDENACAO = 2 THEN l.CodLocalizacao END, CASE WHEN ORDENACAO = 3 THEN l.CodLocalizacao END DESC, l.Id;
END //

-- The same list, asked for without a terminal.
CREATE PROCEDURE velvovo_ARM_RecolhaArtigosEX_Get(IN USERID INT, IN TERMINAL VARCHAR(50), IN ENCOMENDA INT, IN ORDENACAO INT, IN MODOBASE INT)
BEGIN
  CALL velvovo_ARM_RecolhaArtigos_Get(USERID, TERMINAL, ENCOMENDA, ORDENACAO, MODOBASE);
END //

CREATE PROCEDURE velvovo_ARM_SeparacaoArtigos_Get(IN USERID INT, IN TERMINAL VARCHAR(50), IN ENCOMENDA INT, IN ORDENACAO INT, IN MODOBASE INT)
BEGIN
  SELECT l.* FROM velvovo_ARM_EncLinhasV l
  WHERE l.Encomenda = ENCOMENDA
    AND (MODOBASE = 0 OR (MODOBASE = 1 AND l.QntSep < l.QntRec) OR (MODOBASE = 2 AND l.QntSep >= l.QntRec))
  ORDER BY CASE WHEN ORDENACAO = 0 THEN l.Artigo END, CASE WHEN ORDENACAO = 1 THEN l.Artigo END DESC,
    CASE WHEN ORDENACAO = 2 THEN l.CodLocalizacao END, CASE WHEN ORDENACAO = 3 THEN l.CodLocalizacao END DESC, l.Id;
END //

CREATE PROCEDURE velvovo_ARM_RecolhaArtigo_Get(IN USERID INT, IN TERMINAL VARCHAR(50), IN ENCOMENDA INT, IN ARTIGO VARCHAR(30))
BEGIN
  SELECT l.* FROM velvovo_ARM_EncLinhasV l WHERE l.Encomenda = ENCOMENDA AND l.Artigo = ARTIGO AND l.LinExtra = 0;
END //

CREATE PROCEDURE velvovo_ARM_SeparacaoArtigo_Get(IN USERID INT, IN TERMINAL VARCHAR(50), IN ENCOMENDA INT, IN ARTIGO VARCHAR(30))
BEGIN
  SELECT l.* FROM velvovo_ARM_EncLinhasV l WHERE l.Encomenda = ENCOMENDA AND l.Artigo = ARTIGO;
END //

-- The next line to pick after ARTIGOBASE, in article order (descending for ORDENACAO 1 and 3).
CREATE PROCEDURE velvovo_ARM_RecolhaProximoArtigo_Get(IN USERID INT, IN TERMINAL VARCHAR(50), IN ENCOMENDA INT, IN ARTIGOBASE VARCHAR(30), IN ORDENACAO INT, IN MODOBASE INT)
BEGIN
  SELECT l.* FROM velvovo_ARM_EncLinhasV l
  WHERE l.Encomenda = ENCOMENDA AND l.LinExtra = 0 AND (MODOBASE <> 1 OR l.QntRec < l.QntNec) AND (MODOBASE <> 2 OR l.QntRec >= l.QntNec)
    AND IF(ORDENACAO IN (1, 3), l.Artigo < COALESCE(ARTIGOBASE, '~'), l.Artigo > COALESCE(ARTIGOBASE, ''))
  ORDER BY CASE WHEN ORDENACAO IN (1, 3) THEN l.Artigo END DESC, l.Artigo LIMIT 1;
END //

CREATE PROCEDURE velvovo_ARM_SeparacaoProximoArtigo_Get(IN USERID INT, IN TERMINAL VARCHAR(50), IN ENCOMENDA INT, IN ARTIGOBASE VARCHAR(30), IN ORDENACAO INT, IN MODOBASE INT)
BEGIN
  SELECT l.* FROM velvovo_ARM_EncLinhasV l
  WHERE l.Encomenda = ENCOMENDA AND (MODOBASE <> 1 OR l.QntSep < l.QntRec) AND (MODOBASE <> 2 OR l.QntSep >= l.QntRec)
    AND IF(ORDENACAO IN (1, 3), l.Artigo < COALESCE(ARTIGOBASE, '~'), l.Artigo > COALESCE(ARTIGOBASE, ''))
  ORDER BY CASE WHEN ORDENACAO IN (1, 3) THEN l.Artigo END DESC, l.Artigo LIMIT 1;
END //

-- Records the picked quantity of an article of an order being worked on, and returns its line.
CREATE PROCEDURE velvovo_ARM_RecolhaQuantidade_Set(IN USERID INT, IN TERMINAL VARCHAR(50), IN ENCOMENDA INT, IN ARTIGO VARCHAR(30), IN QUANTIDADE DECIMAL(19,6))
BEGIN
  DECLARE n INT;
  UPDATE velvovo_ARM_EncEmExpLines l SET l.QntRec = QUANTIDADE
  WHERE l.Encomenda = ENCOMENDA AND l.Artigo = ARTIGO AND COALESCE(l.LinExtra, 0) = 0
    AND EXISTS (SELECT 1 FROM velvovo_ARM_EncomendasV v WHERE v.ID = ENCOMENDA AND v.ENCESTADO IN (v.EncEmExpedicao, v.EncEmRecolha, v.EncEmSeparacao));
  SET n = ROW_COUNT();
  SELECT l.* FROM velvovo_ARM_EncLinhasV l WHERE l.Encomenda = ENCOMENDA AND l.Artigo = ARTIGO AND l.LinExtra = 0 AND n > 0;
END //

-- Records the separated quantity of an article, no more than was picked, and returns its line. The order
-- goes to separation.
CREATE PROCEDURE velvovo_ARM_SeparacaoQuantidade_Set(IN USERID INT, IN TERMINAL VARCHAR(50), IN ENCOMENDA INT, IN ARTIGO VARCHAR(30), IN QUANTIDADE DECIMAL(19,6))
BEGIN
  DECLARE n INT;
  UPDATE velvovo_ARM_EncEmExpLines l SET l.QntSep = QUANTIDADE
  WHERE l.Encomenda = ENCOMENDA AND l.Artigo = ARTIGO AND QUANTIDADE <= COALESCE(l.QntRec, 0)
    AND EXISTS (SELECT 1 FROM velvovo_ARM_EncomendasV v WHERE v.ID = ENCOMENDA AND v.ENCESTADO IN (v.EncEmExpedicao, v.EncEmRecolha, v.EncEmSeparacao));
  SET n = ROW_COUNT();
  IF n > 0 THEN
    UPDATE velvovo_ARM_Encomendas e SET e.Estado = (SELECT p.EncEmSeparacao FROM velvovo_ARM_Parametros p ORDER BY p.Id LIMIT 1) WHERE e.Id = ENCOMENDA;
  END IF;
  SELECT l.* FROM velvovo_ARM_EncLinhasV l WHERE l.Encomenda = ENCOMENDA AND l.Artigo = ARTIGO AND n > 0;
END //

-- Separates every line as picked. RESULT: 0; 11003 the order has no lines in expedition; 11101 a line
-- was not picked in exactly the needed quantity.
CREATE PROCEDURE velvovo_ARM_SeparacaoTotal_Set(IN USERID INT, IN TERMINAL VARCHAR(50), IN ENCOMENDA INT, OUT RESULT INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM velvovo_ARM_EncEmExpLines l WHERE l.Encomenda = ENCOMENDA) THEN
    SET RESULT = 11003;
  ELSEIF EXISTS (SELECT 1 FROM velvovo_ARM_EncEmExpLines l WHERE l.Encomenda = ENCOMENDA AND (l.QntRec IS NULL OR l.QntRec <> l.QntNec)) THEN
    SET RESULT = 11101;
  ELSE
    UPDATE velvovo_ARM_EncEmExpLines l SET l.QntSep = l.QntRec WHERE l.Encomenda = ENCOMENDA;
    UPDATE velvovo_ARM_Encomendas e SET e.Estado = (SELECT p.EncEmSeparacao FROM velvovo_ARM_Parametros p ORDER BY p.Id LIMIT 1) WHERE e.Id = ENCOMENDA;
    SET RESULT = 0;
  END IF;
END //

CREATE PROCEDURE velvovo_ARM_SeparacaoQuantSatisfeita_Get(IN ENCOMENDA INT)
BEGIN
  SELECT SUM(l.QntNec) AS TOTQNTNEC, SUM(COALESCE(l.QntSep, 0)) AS TOTQNTSEP FROM velvovo_ARM_EncEmExpLines l WHERE l.Encomenda = ENCOMENDA;
END //

-- NUMLIN: the order's lines in expedition; NUMLINSAT: those separated in full.
CREATE PROCEDURE velvovo_ARM_SeparacaoLinhasSatisfeitas_Get(IN ENCOMENDA INT, OUT NUMLIN INT, OUT NUMLINSAT INT)
BEGIN
  SET NUMLIN = (SELECT COUNT(*) FROM velvovo_ARM_EncEmExpLines l WHERE l.Encomenda = ENCOMENDA);
  SET NUMLINSAT = (SELECT COUNT(*) FROM velvovo_ARM_EncEmExpLines l WHERE l.Encomenda = ENCOMENDA AND COALESCE(l.QntSep, 0) >= l.QntNec);
END //

-- An extra line (LINID -1) or a change to one, as Expedicao.SeparacaoLinhaExtraSave writes them.
CREATE PROCEDURE velvovo_ARM_PrepEncomendasParaSeparacaoLinhaExtraSave_Set(IN ENCID INT, IN LINID INT, IN ARTIGO VARCHAR(30), IN ARTDESCR VARCHAR(200), IN QUANT DECIMAL(19,6))
BEGIN
  IF LINID = -1 THEN
    INSERT INTO velvovo_ARM_EncEmExpLines (Encomenda, Artigo, Descricao, LinExtra, QntNec, QntRec, QntSep, QntTrf, TransfLin)
    VALUES (ENCID, ARTIGO, ARTDESCR, 1, QUANT, QUANT, QUANT, 0, -1);
  ELSE
    UPDATE velvovo_ARM_EncEmExpLines l SET l.Artigo = ARTIGO, l.Descricao = ARTDESCR, l.LinExtra = 1, l.QntNec = QUANT, l.QntRec = QUANT, l.QntSep = QUANT
    WHERE l.Id = LINID;
  END IF;
END //

-- The order's lines in expedition, for CWLinhasEncomenda.
CREATE PROCEDURE velvovo_ARM_ArtigosEncomenda_Get(IN ENCOMENDA INT)
BEGIN
  SELECT l.Id AS ID, l.Encomenda AS ENCOMENDA, l.Artigo AS ARTIGO, a.NOME AS ARTNOME, l.CodLocalizacao AS ARTLOCALIZACAO,
    l.Existencia AS ARTEXISTARMEXP, l.QntNec AS ARTQNTNEC, l.QntRec AS ARTQNTREC, l.QntSep AS ARTQNTSEP, l.QntTrf AS ARTQNTTRF, l.LinTrf AS LINTRF
  FROM velvovo_ARM_EncLinhasV l LEFT JOIN erp_artigos a ON a.CODIGO = l.Artigo WHERE l.Encomenda = ENCOMENDA ORDER BY l.Id;
END //

CREATE PROCEDURE velvovo_ARM_ArtigosEncomenda_Upd(IN ID INT, IN QNTREC DECIMAL(19,6), IN QNTSEP DECIMAL(19,6), IN QNTTRF DECIMAL(19,6), IN TRFLIN INT)
BEGIN
  UPDATE velvovo_ARM_EncEmExpLines l SET l.QntRec = QNTREC, l.QntSep = QNTSEP, l.QntTrf = QNTTRF, l.TransfLin = TRFLIN WHERE l.Id = ID;
END //

-- Picking by article: the lines of an order being worked on are copied to the articles in picking.
CREATE PROCEDURE velvovo_ARM_EncomendaToRecolha_Ins(IN ENCOMENDA INT, IN TERMINAL VARCHAR(50), IN USER INT)
BEGIN
  INSERT INTO velvovo_ARM_ArtigosEmRecolha (Encomenda, Artigo, QntNec, QntRec, Terminal, UserId)
  SELECT l.Encomenda, l.Artigo, l.QntNec, l.QntRec, TERMINAL, USER FROM velvovo_ARM_EncEmExpLines l
  WHERE l.Encomenda = ENCOMENDA AND COALESCE(l.LinExtra, 0) = 0;
END //

CREATE PROCEDURE velvovo_ARM_ArtigosEmRecolha_Get()
BEGIN
  SELECT r.Id AS ID, r.Encomenda AS ENCOMENDA, r.Artigo AS ARTIGO, a.NOME AS ARTNOME, s.LOCALIZACAO AS ARTLOCALIZACAO,
    s.EXISTENCIA AS ARTEXISTARMEXP, r.QntNec AS ARTQNTNEC, r.QntRec AS ARTQNTREC, NULL AS ARTQNTSEP, NULL AS ARTQNTTRF, NULL AS LINTRF
  FROM velvovo_ARM_ArtigosEmRecolha r LEFT JOIN erp_artigos a ON a.CODIGO = r.Artigo
  LEFT JOIN erp_stocks s ON s.ARTIGO = r.Artigo AND s.ARMAZEM = (SELECT p.ArmazemExpedicao FROM velvovo_ARM_Parametros p ORDER BY p.Id LIMIT 1)
  ORDER BY r.Artigo, r.Id;
END //

-- Finalizing (Expedicao.EncomendaFinalizar): the destination document is recorded on the order, the
-- order's own ERP document can be closed as converted, and the order is invoiced.
CREATE PROCEDURE velvovo_ARM_PrepEncomendaPropriedadesExt_Set(IN ID INT, IN TPDOC VARCHAR(20), IN SERIE VARCHAR(20), IN ANO INT, IN NUMERO INT, IN SERIEORIGINAL INT)
BEGIN
  UPDATE velvovo_ARM_Encomendas e SET e.DestTpDoc = TPDOC, e.DestSerie = SERIE, e.DestAno = ANO, e.DestNumDoc = NUMERO, e.DestSerieOriginal = SERIEORIGINAL
  WHERE e.Id = ID;
END //

-- The ERP order whose destination document is this one is converted: nothing is left to deliver.
CREATE PROCEDURE velvovo_ARM_PrepEncomendaConvertida_Set(IN TPDOC VARCHAR(20), IN SERIE VARCHAR(20), IN ANO INT, IN NUMDOC INT)
BEGIN
  UPDATE erp_documentos d JOIN velvovo_ARM_Encomendas e ON e.Id = d.ID
  SET d.CONVERTIDO = 1 WHERE e.DestTpDoc = TPDOC AND e.DestSerie = SERIE AND e.DestAno = ANO AND e.DestNumDoc = NUMDOC;
  UPDATE erp_documentos_lin l JOIN velvovo_ARM_Encomendas e ON e.Id = l.DOCUMENTO
  SET l.QTDSATISF = l.QUANTIDADE WHERE e.DestTpDoc = TPDOC AND e.DestSerie = SERIE AND e.DestAno = ANO AND e.DestNumDoc = NUMDOC;
END //

CREATE PROCEDURE velvovo_ARM_PrepEncomendasParaFinalizar_Set(IN ENCOMENDA INT, IN TERMINAL VARCHAR(50), IN USER INT)
BEGIN
  UPDATE velvovo_ARM_Encomendas e SET e.Estado = (SELECT p.EncFacturada FROM velvovo_ARM_Parametros p ORDER BY p.Id LIMIT 1),
    e.DataFaturacao = NOW(), e.UserAlteracao = USER, e.DataAlteracao = NOW()
  WHERE e.Id = ENCOMENDA;
END //

-- Sets a customer's credit limit and overdue controls, giving back the previous values.
CREATE PROCEDURE velvovo_ARM_Cliente_ControlaPlafond_Set(IN CODIGO VARCHAR(20), IN NOVOCTRLPLF INT, IN NOVOCTRLVEN INT, OUT ANTCTRLPLF INT, OUT ANTCTRLVEN INT)
BEGIN
  SET ANTCTRLPLF = (SELECT c.CTRLPLAFOND FROM erp_clientes c WHERE c.CODIGO = CODIGO);
  SET ANTCTRLVEN = (SELECT c.CTRLVENCIDOS FROM erp_clientes c WHERE c.CODIGO = CODIGO);
  UPDATE erp_clientes c SET c.CTRLPLAFOND = NOVOCTRLPLF, c.CTRLVENCIDOS = NOVOCTRLVEN WHERE c.CODIGO = CODIGO;
END //

-- The older names of the calls above.
CREATE PROCEDURE velvovo_ARM_EncomEmPreparacao_Get(IN DATADESDE DATETIME, IN USERID INT)
BEGIN
  CALL velvovo_ARM_PrepEncomendasNaoSatisfeitas_Get(DATADESDE, USERID);
END //

CREATE PROCEDURE velvovo_ARM_EncomEmPreparacao_Upd(IN ID INT, IN PRIORIDADE INT, IN ESTADO INT, IN DATAPREVISTA DATETIME, IN USERID INT, IN OBS VARCHAR(1000))
BEGIN
  CALL velvovo_ARM_PrepEncomendaPropriedades_Set(ID, PRIORIDADE, ESTADO, DATAPREVISTA, USERID, OBS);
END //

CREATE PROCEDURE velvovo_ARM_EncomParaExpedicao_Get(IN DATADESDE DATETIME)
BEGIN
  CALL velvovo_ARM_PrepEncomendasBoasParaExpedicao_Get(DATADESDE);
END //

CREATE PROCEDURE velvovo_ARM_EncomEmExpedicao_Ins(IN ENCOMENDA INT, IN USERID INT, IN TERMINAL VARCHAR(50), OUT RESULT INT)
BEGIN
  CALL velvovo_ARM_PrepEncomendasParaExpedicao_Set(ENCOMENDA, USERID, TERMINAL, RESULT);
END //

CREATE PROCEDURE velvovo_ARM_EncomEmExpedicao_Del(IN ENCOMENDA INT, IN USERID INT, OUT RESULT INT)
BEGIN
  CALL velvovo_ARM_PrepEncomendasEmExpedicao_Del(ENCOMENDA, USERID, RESULT);
END //

CREATE PROCEDURE velvovo_ARM_EncomEmExpedicao_Get(IN DATADESDE DATETIME)
BEGIN
  CALL velvovo_ARM_PrepEncomendasEmExpedicao_Get(DATADESDE);
END //

CREATE PROCEDURE velvovo_ARM_EncomEmRecolha_Get()
BEGIN
  CALL velvovo_ARM_PrepEncomendasEmRecolha_Get();
END //

CREATE PROCEDURE velvovo_ARM_EncomParaRecolha_Get(IN DATADESDE DATETIME)
BEGIN
  CALL velvovo_ARM_PrepEncomendasBoasParaRecolha_Get(DATADESDE);
END //

CREATE PROCEDURE velvovo_ARM_EncomProntas_Get(IN DATADESDE DATETIME)
BEGIN
  CALL velvovo_ARM_PrepEncomendasProntas_Get(DATADESDE);
END //

CREATE PROCEDURE velvovo_ARM_EncomHeader_Get(IN ENCOMENDA INT)
BEGIN
  CALL velvovo_ARM_PrepEncomendaPropriedades_Get(ENCOMENDA);
END //

DELIMITER ;
