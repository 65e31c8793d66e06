-- Inventory (ComWrappInventario). The terminals write their counts in velvovo_ARM_InvContagem; a count is
-- integrated (Integrado -1, else 0) into a preparation (velvovo_ARM_Inventario_Hdr), whose lines
-- (velvovo_ARM_Inventario_Lns, one per article and warehouse) hold the counted quantity, its date and the cost
-- price; the chosen lines are then turned into ERP stock documents (written by the ERP API, not here) and
-- marked generated with those documents' keys. Parameters hide columns of the same name, so columns are
-- always qualified.
DELIMITER //

-- The counts, with the article's name: Integrado -1 those integrated, 0 those not yet integrated.
CREATE PROCEDURE velvovo_ARM_InventarioContagem_Get(IN Integrado INT)
BEGIN
  SELECT c.Id, c.Terminal, DATE_FORMAT(c.DataContagem, '%Y-%m-%d %H:%i') AS DataContagem, c.CodigoBarras, c.CodArmazem,
    c.CodArtigo, a.NOME, c.UnidadeContagem, c.UnidadeBase, c.Contagem, c.ContagemFinal, c.Integrado, c.PreparacaoId
  FROM velvovo_ARM_InvContagem c LEFT JOIN erp_artigos a ON a.CODIGO = c.CodArtigo
  WHERE c.Integrado = Integrado ORDER BY c.DataContagem, c.Id;
END //

-- Correction for the base version BC, whose terminals leave the final count empty: a count not yet
-- integrated without a final count takes the count itself.
CREATE PROCEDURE velvovo_ARM_InventarioContagemBC_Get()
BEGIN
  UPDATE velvovo_ARM_InvContagem c SET c.ContagemFinal = c.Contagem WHERE c.ContagemFinal IS NULL AND c.Integrado = 0;
END //

-- The ERP barcode's article with the barcode's quantity, unit and kind and the article's units and factors;
-- no row for an unknown barcode. Quantity, kind and factors are never NULL.
CREATE PROCEDURE velvovo_ARM_Inventario_ValidaCodBarras(IN CodBarras VARCHAR(50))
BEGIN
  SELECT b.CODBARRAS AS CodBarras, b.ARTIGO AS CodArtigo, a.NOME AS ArtNome, COALESCE(b.QTD, 1) AS CodBarQtd,
    b.UNIDADE AS CodBarUni, COALESCE(b.TIPO, 1) AS CodBarTipo, a.UNBASE AS ArtUnBase, a.UNEMBALAGEM AS ArtUnEmbalagem,
    a.UNTRANSPORTE AS ArtUnTransporte, COALESCE(a.FACTOREMB, 1) AS ArtFactorEmbalagem, COALESCE(a.FACTORTRANSP, 1) AS ArtFactorTransporte
  FROM erp_codbarras b JOIN erp_artigos a ON a.CODIGO = b.ARTIGO
  WHERE b.CODBARRAS = CodBarras;
END //

-- Unit, final count and warehouse of one count; touches only that row, so it reports 1, or 0 when the Id
-- does not exist.
CREATE PROCEDURE velvovo_ARM_InventarioContagem_Upd(IN Id INT, IN UnidContagem VARCHAR(10), IN ContagemFinal DECIMAL(19,6), IN Armazem VARCHAR(20))
BEGIN
  UPDATE velvovo_ARM_InvContagem c SET c.UnidadeContagem = UnidContagem, c.ContagemFinal = ContagemFinal, c.CodArmazem = Armazem
  WHERE c.Id = Id;
END //

-- Adds a count not yet integrated (its final count) to the preparation's line of its article and warehouse,
-- created when missing with the article's cost price, dates the line and marks the count integrated.
-- Comando (ComandoIntegracao): 0 first time, 1 the count takes the date the article already has in the
-- preparation, 2 the article's lines take the count's date.
-- Erro: 0; 11090 the count does not exist (or is already integrated); 11091, with Comando 0, the article
-- already has counts integrated in the preparation with another date, and DataExiste is that date.
CREATE PROCEDURE velvovo_ARM_InventarioContagem_Integrar(IN IdInvCont INT, IN Preparacao INT, IN Comando INT, OUT Erro INT, OUT DataExiste DATETIME)
BEGIN
  DECLARE vArtigo VARCHAR(30);
  DECLARE vArmazem VARCHAR(20);
  DECLARE vData DATETIME;
  DECLARE vQtd DECIMAL(19,6);
  SET DataExiste = NULL;
  SELECT c.CodArtigo, c.CodArmazem, c.DataContagem, COALESCE(c.ContagemFinal, c.Contagem, 0) INTO vArtigo, vArmazem, vData, vQtd
  FROM velvovo_ARM_InvContagem c WHERE c.Id = IdInvCont AND c.Integrado = 0;
  IF vArtigo IS NULL THEN
    SET Erro = 11090;
  ELSE
    SET DataExiste = (SELECT MAX(l.ArmDataCont) FROM velvovo_ARM_Inventario_Lns l
                      WHERE l.Header_Id = Preparacao AND l.Artigo = vArtigo AND DATE(l.ArmDataCont) <> DATE(vData));
    IF DataExiste IS NOT NULL AND Comando = 0 THEN
      SET Erro = 11091;
    ELSE
      IF Comando = 1 THEN
        SET vData = COALESCE(DataExiste, vData);
      ELSEIF DataExiste IS NOT NULL THEN
        UPDATE velvovo_ARM_Inventario_Lns l SET l.ArmDataCont = vData WHERE l.Header_Id = Preparacao AND l.Artigo = vArtigo;
      END IF;
      IF EXISTS (SELECT 1 FROM velvovo_ARM_Inventario_Lns l WHERE l.Header_Id = Preparacao AND l.Artigo = vArtigo AND l.Armazem = vArmazem) THEN
        UPDATE velvovo_ARM_Inventario_Lns l SET l.ArmContagem = COALESCE(l.ArmContagem, 0) + vQtd, l.ArmDataCont = vData
        WHERE l.Header_Id = Preparacao AND l.Artigo = vArtigo AND l.Armazem = vArmazem;
      ELSE
        INSERT INTO velvovo_ARM_Inventario_Lns (Header_Id, Artigo, PrCusto, Armazem, ArmContagem, ArmDataCont)
        VALUES (Preparacao, vArtigo, (SELECT a.PRCUSTO FROM erp_artigos a WHERE a.CODIGO = vArtigo), vArmazem, vQtd, vData);
      END IF;
      UPDATE velvovo_ARM_InvContagem c SET c.Integrado = -1, c.PreparacaoId = Preparacao WHERE c.Id = IdInvCont;
      SET Erro = 0;
    END IF;
  END IF;
END //

-- IdHdr: the new preparation's Id.
CREATE PROCEDURE velvovo_ARM_Inventario_Ins(IN DataCriacao DATETIME, IN Descricao VARCHAR(200), IN Tipo INT, OUT IdHdr INT)
BEGIN
  INSERT INTO velvovo_ARM_Inventario_Hdr (DataCriacao, Descricao, Tipo) VALUES (DataCriacao, Descricao, Tipo);
  SET IdHdr = LAST_INSERT_ID();
END //

CREATE PROCEDURE velvovo_ARM_InventarioHeader_Get(IN IdHdr INT)
BEGIN
  SELECT h.Id, h.DataCriacao, h.DataFecho, h.Descricao, h.Tipo FROM velvovo_ARM_Inventario_Hdr h WHERE h.Id = IdHdr;
END //

-- The preparation's lines with the article's name and family, the warehouse's name and its current stock.
CREATE PROCEDURE velvovo_ARM_InventarioLinhas_Get(IN IdHdr INT)
BEGIN
  SELECT l.Id, l.Header_Id, l.Artigo, a.NOME AS ArtNome, a.FAMILIA AS ArtFamilia, l.PrCusto, l.Armazem, m.NOME AS ArmNome,
    l.ArmContagem, l.ArmDataCont, s.EXISTENCIA AS ExistenciaArmazem, l.Gerado, l.DataGeracao,
    l.IdNxtTpDoc, CAST(l.IdNxtSerie AS SIGNED) AS IdNxtSerie, l.IdNxtNumDoc,
    l.IdNxtQueTpDoc, l.IdNxtQueNumDoc, CAST(l.IdNxtQueSerie AS SIGNED) AS IdNxtQueSerie,
    l.IdNxtSobTpDoc, l.IdNxtSobNumDoc, CAST(l.IdNxtSobSerie AS SIGNED) AS IdNxtSobSerie
  FROM velvovo_ARM_Inventario_Lns l
  LEFT JOIN erp_artigos a ON a.CODIGO = l.Artigo
  LEFT JOIN erp_armazens m ON m.CODIGO = l.Armazem
  LEFT JOIN erp_stocks s ON s.ARTIGO = l.Artigo AND s.ARMAZEM = l.Armazem
  WHERE l.Header_Id = IdHdr ORDER BY l.Artigo, l.Armazem;
END //

-- The lines of LstIds (comma-separated Ids) not yet generated, with the stock in their warehouse and in
-- all, the article's cost price and EntMaisSaidas: the stock movements (by the document type's SINALSTK) of
-- the ERP documents dated after the count's day in that article and warehouse.
CREATE PROCEDURE velvovo_ARM_InventarioLinhasToDoc_Get(IN IdHdr INT, IN LstIds VARCHAR(4000))
BEGIN
  SELECT l.Id, l.Header_Id, l.Artigo, l.PrCusto, l.Armazem, l.ArmContagem, l.ArmDataCont,
    CAST(COALESCE((SELECT SUM(t.SINALSTK * dl.QUANTIDADE) FROM erp_documentos_lin dl
                   JOIN erp_documentos d ON d.ID = dl.DOCUMENTO JOIN erp_tiposdoc t ON t.CODIGO = d.TIPODOC
                   WHERE dl.ARTIGO = l.Artigo AND dl.ARMAZEM = l.Armazem AND d.DATA > DATE(l.ArmDataCont)), 0) AS DOUBLE) AS EntMaisSaidas,
    NULL AS NumeroSerie, NULL AS NossoLote, NULL AS VossoLote,
    (SELECT SUM(st.EXISTENCIA) FROM erp_stocks st WHERE st.ARTIGO = l.Artigo) * a.PRCUSTO AS ValExistenciaTotal,
    (SELECT SUM(st.EXISTENCIA) FROM erp_stocks st WHERE st.ARTIGO = l.Artigo) AS ExistenciaTotal,
    COALESCE(s.EXISTENCIA, 0) AS ExistenciaArmazem, a.PRCUSTO AS PrCustoMedio,
    l.Gerado, l.DataGeracao, l.IdNxtTpDoc, CAST(l.IdNxtSerie AS SIGNED) AS IdNxtSerie, l.IdNxtNumDoc
  FROM velvovo_ARM_Inventario_Lns l
  LEFT JOIN erp_artigos a ON a.CODIGO = l.Artigo
  LEFT JOIN erp_stocks s ON s.ARTIGO = l.Artigo AND s.ARMAZEM = l.Armazem
  WHERE l.Header_Id = IdHdr AND l.Gerado = 0 AND FIND_IN_SET(l.Id, REPLACE(LstIds, ' ', '')) > 0
  ORDER BY l.Artigo, l.Armazem;
END //

-- Marks the lines of LstIds not yet generated as generated now, with the keys of the count (Inv), breakage
-- (Que) and surplus (Sob) documents; a document not created (empty type) leaves its key empty.
CREATE PROCEDURE velvovo_ARM_InventarioLinhasGerados_Set(IN IdHdr INT, IN LstIds VARCHAR(4000),
  IN InvTp VARCHAR(20), IN InvNum INT, IN InvSer VARCHAR(20), IN QueTp VARCHAR(20), IN QueNum INT, IN QueSer VARCHAR(20),
  IN SobTp VARCHAR(20), IN SobNum INT, IN SobSer VARCHAR(20))
BEGIN
  UPDATE velvovo_ARM_Inventario_Lns l SET l.Gerado = 1, l.DataGeracao = NOW(),
    l.IdNxtTpDoc = NULLIF(InvTp, ''), l.IdNxtNumDoc = IF(InvTp = '', NULL, InvNum), l.IdNxtSerie = IF(InvTp = '', NULL, InvSer),
    l.IdNxtQueTpDoc = NULLIF(QueTp, ''), l.IdNxtQueNumDoc = IF(QueTp = '', NULL, QueNum), l.IdNxtQueSerie = IF(QueTp = '', NULL, QueSer),
    l.IdNxtSobTpDoc = NULLIF(SobTp, ''), l.IdNxtSobNumDoc = IF(SobTp = '', NULL, SobNum), l.IdNxtSobSerie = IF(SobTp = '', NULL, SobSer)
  WHERE l.Header_Id = IdHdr AND l.Gerado = 0 AND FIND_IN_SET(l.Id, REPLACE(LstIds, ' ', '')) > 0;
END //

DELIMITER ;
