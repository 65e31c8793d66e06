-- Users and ERP lookup lists (ComWrappSistema). Parameters hide columns of the same name, so columns are
-- always qualified.
DELIMITER //

-- ID: the user's Id when the code and the stored (encoded) password match an active user, else 0.
CREATE PROCEDURE velvovo_ARM_Utilizadores_ValidateLogin(IN CODUTIL VARCHAR(20), IN PASSWORD VARCHAR(200), OUT ID INT)
BEGIN
  SET ID = COALESCE((SELECT u.Id FROM velvovo_ARM_Utilizadores u
                     WHERE u.CodUtil = CODUTIL AND BINARY u.Password = PASSWORD AND u.Activo = 1), 0);
END //

-- ACTIVOS: 0 the inactive users, 1 the active ones, 2 all (EnumQuaisUsers).
CREATE PROCEDURE velvovo_ARM_Utilizadores_GetAll(IN ACTIVOS INT)
BEGIN
  SELECT u.Id, u.CodUtil, u.Nivel, u.Activo, u.Nome, u.Password FROM velvovo_ARM_Utilizadores u
  WHERE ACTIVOS = 2 OR u.Activo = ACTIVOS ORDER BY u.CodUtil;
END //

CREATE PROCEDURE velvovo_ARM_Utilizadores_Get(IN ID INT)
BEGIN
  SELECT u.Id, u.CodUtil, u.Nivel, u.Activo, u.Nome, u.Password FROM velvovo_ARM_Utilizadores u WHERE u.Id = ID;
END //

-- ERRO: 0, or 11080 when the code exists.
CREATE PROCEDURE velvovo_ARM_Utilizadores_Ins(IN CODUTIL VARCHAR(20), IN NOME VARCHAR(100), IN PASSWORD VARCHAR(200), IN NIVEL SMALLINT, OUT ERRO INT)
BEGIN
  IF EXISTS (SELECT 1 FROM velvovo_ARM_Utilizadores u WHERE u.CodUtil = CODUTIL) THEN
    SET ERRO = 11080;
  ELSE
    INSERT INTO velvovo_ARM_Utilizadores (CodUtil, Nome, Password, Nivel, Activo) VALUES (CODUTIL, NOME, PASSWORD, NIVEL, 1);
    SET ERRO = 0;
  END IF;
END //

-- ERRO: 0, 11081 when the Id does not exist, 11082 when another user has the code.
CREATE PROCEDURE velvovo_ARM_Utilizadores_Upd(IN ID INT, IN CODUTIL VARCHAR(20), IN NOME VARCHAR(100), IN PASSWORD VARCHAR(200),
                                              IN NIVEL SMALLINT, IN ACTIVO SMALLINT, OUT ERRO INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM velvovo_ARM_Utilizadores u WHERE u.Id = ID) THEN
    SET ERRO = 11081;
  ELSEIF EXISTS (SELECT 1 FROM velvovo_ARM_Utilizadores u WHERE u.CodUtil = CODUTIL AND u.Id <> ID) THEN
    SET ERRO = 11082;
  ELSE
    UPDATE velvovo_ARM_Utilizadores u SET u.CodUtil = CODUTIL, u.Nome = NOME, u.Password = PASSWORD, u.Nivel = NIVEL, u.Activo = ACTIVO
    WHERE u.Id = ID;
    SET ERRO = 0;
  END IF;
END //

-- ERRO: 0, 11081 when the Id does not exist, 11083 when orders refer to the user.
CREATE PROCEDURE velvovo_ARM_Utilizadores_Del(IN ID INT, OUT ERRO INT)
BEGIN
  IF NOT EXISTS (SELECT 1 FROM velvovo_ARM_Utilizadores u WHERE u.Id = ID) THEN
    SET ERRO = 11081;
  ELSEIF EXISTS (SELECT 1 FROM velvovo_ARM_Encomendas e WHERE e.UserExpedicao = ID OR e.UserAlteracao = ID) THEN
    SET ERRO = 11083;
  ELSE
    DELETE FROM velvovo_ARM_Utilizadores WHERE velvovo_ARM_Utilizadores.Id = ID;
    SET ERRO = 0;
  END IF;
END //

CREATE PROCEDURE velvovo_ARM_TiposDocumento_Get()
BEGIN
  SELECT t.CODIGO, t.DESCR, t.ENTIDADE, t.TPOPER, t.AREAG, t.TPFSTC FROM erp_tiposdoc t ORDER BY t.CODIGO;
END //

CREATE PROCEDURE velvovo_ARM_Series_Get(IN TPDOC VARCHAR(20))
BEGIN
  SELECT s.* FROM erp_series s WHERE s.TIPODOC = TPDOC ORDER BY s.SERIE;
END //

CREATE PROCEDURE velvovo_ARM_Sectores_Get()
BEGIN
  SELECT s.CODIGO, s.DESCR FROM erp_sectores s ORDER BY s.CODIGO;
END //

CREATE PROCEDURE velvovo_ARM_Unidades_Get()
BEGIN
  SELECT u.COD, u.CODISO, u.DESCR FROM erp_unidades u ORDER BY u.COD;
END //

CREATE PROCEDURE velvovo_ARM_Armazens_Get()
BEGIN
  SELECT a.CODIGO, a.NOME, a.INACTIVO FROM erp_armazens a ORDER BY a.CODIGO;
END //

CREATE PROCEDURE velvovo_ARM_Artigo_Get(IN CODIGO VARCHAR(30))
BEGIN
  SELECT a.CODIGO, a.NOME FROM erp_artigos a WHERE a.CODIGO = CODIGO;
END //

-- Existencia: the article's stock in all warehouses.
CREATE PROCEDURE velvovo_ARM_ArtExistencia_Get(IN Artigo VARCHAR(30), OUT Existencia DECIMAL(19,6))
BEGIN
  SET Existencia = COALESCE((SELECT SUM(s.EXISTENCIA) FROM erp_stocks s WHERE s.ARTIGO = Artigo), 0);
END //

-- The ERP header of an order: its observations and customer.
CREATE PROCEDURE velvovo_ARM_PrepEncomendaNxtCabDetails_Get(IN ENCOMENDA INT)
BEGIN
  SELECT d.OBSERV, d.TERCEIRO FROM erp_documentos d WHERE d.ID = ENCOMENDA;
END //

DELIMITER ;
