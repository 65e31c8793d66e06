-- Packing lists (ComWrappExpedicao, CWPackingList). An order's packing list is its rows of
-- velvovo_ARM_PackingList; they are built from its lines in expedition the first time they are read, and
-- can then be changed line by line. The non-query calls report the rows they touched.
-- Parameters hide columns of the same name, so columns are always qualified.

DELIMITER //

-- The orders ready (EncExpPronta) whose date is DATADESDE or later: the list of ready orders.
CREATE PROCEDURE velvovo_ARM_PrepEncomendasParaPckList_Get(IN DATADESDE DATETIME)
BEGIN
  CALL velvovo_ARM_PrepEncomendasProntas_Get(DATADESDE);
END //

-- The order's packing lines. An order that has none first gets one for each line in expedition with a
-- separated quantity: EncLinha is that line's Id, Unidades the separated quantity, Factor the article's
-- packing factor and Caixas the boxes it fills.
CREATE PROCEDURE velvovo_ARM_PackingList_Get(IN ENCOMENDA INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM velvovo_ARM_PackingList p WHERE p.Encomenda = ENCOMENDA) THEN
    INSERT INTO velvovo_ARM_PackingList (Encomenda, EncLinha, Artigo, Nome, CodBarras, Factor, Unidades, Caixas, Paletes, Ordem)
    SELECT l.Encomenda, l.Id, l.Artigo, COALESCE(a.NOME, l.Descricao), l.CodBarras, COALESCE(l.FactorEmbalagem, 1), l.QntSep,
      CEILING(l.QntSep / COALESCE(l.FactorEmbalagem, 1)), NULL, ROW_NUMBER() OVER (ORDER BY l.Id)
    FROM velvovo_ARM_EncLinhasV l LEFT JOIN erp_artigos a ON a.CODIGO = l.Artigo
    WHERE l.Encomenda = ENCOMENDA AND l.QntSep > 0;
  END IF;
  SELECT p.Id, p.Encomenda, p.EncLinha, p.Artigo, p.Nome, p.CodBarras, p.Factor, p.Unidades, p.Caixas, p.Paletes, p.Ordem
  FROM velvovo_ARM_PackingList p WHERE p.Encomenda = ENCOMENDA ORDER BY p.Ordem, p.Id;
END //

-- Drops the order's packing lines (the next read builds them again).
CREATE PROCEDURE velvovo_ARM_PackingList_Del(IN ENCOMENDA INT)
BEGIN
  DELETE FROM velvovo_ARM_PackingList WHERE velvovo_ARM_PackingList.Encomenda = ENCOMENDA;
END //

CREATE PROCEDURE velvovo_ARM_PackingList_LineAdd(IN ENCOMENDA INT, IN ENCLINHA INT, IN ARTIGO VARCHAR(30), IN NOME VARCHAR(200), IN CODBARRAS VARCHAR(50),
                                                 IN FACTOR DECIMAL(19,6), IN UNIDADES DECIMAL(19,6), IN CAIXAS INT, IN PALETES VARCHAR(50), IN ORDEM INT)
BEGIN
  INSERT INTO velvovo_ARM_PackingList (Encomenda, EncLinha, Artigo, Nome, CodBarras, Factor, Unidades, Caixas, Paletes, Ordem)
  VALUES (ENCOMENDA, ENCLINHA, ARTIGO, NOME, CODBARRAS, FACTOR, UNIDADES, CAIXAS, PALETES, ORDEM);
END //

CREATE PROCEDURE velvovo_ARM_PackingList_LineDel(IN ID INT)
BEGIN
  DELETE FROM velvovo_ARM_PackingList WHERE velvovo_ARM_PackingList.Id = ID;
END //

CREATE PROCEDURE velvovo_ARM_PackingList_LineUpd(IN ID INT, IN ENCOMENDA INT, IN ENCLINHA INT, IN ARTIGO VARCHAR(30), IN NOME VARCHAR(200), IN CODBARRAS VARCHAR(50),
                                                 IN FACTOR DECIMAL(19,6), IN UNIDADES DECIMAL(19,6), IN CAIXAS INT, IN PALETES VARCHAR(50), IN ORDEM INT)
BEGIN
  UPDATE velvovo_ARM_PackingList p SET p.Encomenda = ENCOMENDA, p.EncLinha = ENCLINHA, p.Artigo = ARTIGO, p.Nome = NOME, p.CodBarras = CODBARRAS,
    p.Factor = FACTOR, p.Unidades = UNIDADES, p.Caixas = CAIXAS, p.Paletes = PALETES, p.Ordem = ORDEM
  WHERE p.Id = ID;
END //

-- The order's packing lines with the customer's name, for printing.
CREATE PROCEDURE velvovo_ARM_PackingList_Print(IN ENCOMENDA INT)
BEGIN
  SELECT p.Encomenda, p.EncLinha, p.Artigo, p.Nome, p.CodBarras, p.Factor, p.Unidades, p.Caixas, p.Paletes, p.Ordem, c.NOME AS CLINOME
  FROM velvovo_ARM_PackingList p
  LEFT JOIN erp_documentos d ON d.ID = p.Encomenda
  LEFT JOIN erp_clientes c ON c.CODIGO = d.TERCEIRO
  WHERE p.Encomenda = ENCOMENDA ORDER BY p.Ordem, p.Id;
END //

DELIMITER ;
