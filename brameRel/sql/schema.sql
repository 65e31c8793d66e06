-- GestArm's own tables (MariaDB). The views and procedures are in sistema.sql, expedicao.sql, conferencia.sql,
-- packinglist.sql and inventario.sql beside this one.

CREATE TABLE velvovo_ARM_Parametros (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  EncBoaParaExp INT NULL, EncEmExpedicao INT NULL, EncEmRecolha INT NULL, EncEmSeparacao INT NULL,
  EncExpPronta INT NULL, EncFacturada INT NULL, EncSuspensa INT NULL, EncNaoAprovada INT NULL, EncEmConferencia INT NULL,
  ArmazemCentral VARCHAR(20) NULL, ArmazemExpedicao VARCHAR(20) NULL, TipoCodBarras INT NULL,
  ReservaStkTpDoc VARCHAR(20) NULL, ReservaStkSerie VARCHAR(20) NULL, ReservaStkSector VARCHAR(20) NULL, ReservaStkQuando SMALLINT NULL,
  InventarioTpDoc VARCHAR(20) NULL, InventarioSerie VARCHAR(20) NULL, InventarioSector VARCHAR(20) NULL,
  SobraTpDoc VARCHAR(20) NULL, SobraSerie VARCHAR(20) NULL, SobraSector VARCHAR(20) NULL,
  QuebraTpDoc VARCHAR(20) NULL, QuebraSerie VARCHAR(20) NULL, QuebraSector VARCHAR(20) NULL,
  MaxLinInventario SMALLINT NULL
);

CREATE TABLE velvovo_ARM_Terminais (
  Terminal VARCHAR(50) NOT NULL PRIMARY KEY,
  Designacao VARCHAR(100) NULL
);

CREATE TABLE velvovo_ARM_Utilizadores (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  CodUtil VARCHAR(20) NOT NULL UNIQUE,
  Nome VARCHAR(100) NULL,
  Password VARCHAR(200) NULL,
  Nivel SMALLINT NOT NULL DEFAULT 0,
  Activo SMALLINT NOT NULL DEFAULT 1
);

CREATE TABLE velvovo_ARM_EstadoEncomendas (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Estado VARCHAR(50) NOT NULL,
  Sequencia INT NULL, Automatico INT NULL, Cor INT NULL
);

CREATE TABLE velvovo_ARM_PrioridadeEncomendas (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Prioridade VARCHAR(50) NOT NULL,
  Cor INT NULL
);

-- The warehouse side of an ERP sales order (Id = the ERP document's id).
CREATE TABLE velvovo_ARM_Encomendas (
  Id INT NOT NULL PRIMARY KEY,
  Estado INT NULL, Prioridade INT NULL, DataPrevista DATETIME NULL,
  Terminal VARCHAR(50) NULL, ModoRecolha INT NULL, Observacoes VARCHAR(1000) NULL,
  UserExpedicao INT NULL, DataIniExpedicao DATETIME NULL, DataFimExpedicao DATETIME NULL,
  UserAlteracao INT NULL, DataAlteracao DATETIME NULL,
  DestTpDoc VARCHAR(20) NULL, DestSerie VARCHAR(20) NULL, DestAno INT NULL, DestNumDoc INT NULL, DestSerieOriginal INT NULL,
  DataFaturacao DATETIME NULL,
  FOREIGN KEY (Estado) REFERENCES velvovo_ARM_EstadoEncomendas (Id),
  FOREIGN KEY (Prioridade) REFERENCES velvovo_ARM_PrioridadeEncomendas (Id)
);

CREATE TABLE velvovo_ARM_EncEmExpLines (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Encomenda INT NOT NULL,
  EncLinha INT NULL,
  Artigo VARCHAR(30) NOT NULL, Descricao VARCHAR(200) NULL,
  LinExtra INT NULL,
  QntNec DECIMAL(19,6) NOT NULL DEFAULT 0, QntRec DECIMAL(19,6) NULL, QntSep DECIMAL(19,6) NULL, QntTrf DECIMAL(19,6) NULL,
  TransfLin INT NULL,
  KEY (Encomenda)
);

CREATE TABLE velvovo_ARM_EncEmExpTransf (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Encomenda INT NOT NULL,
  TpDoc VARCHAR(20) NOT NULL, Serie SMALLINT NOT NULL, NumDoc INT NOT NULL, Ano SMALLINT NOT NULL
);

CREATE TABLE velvovo_ARM_ArtigosEmRecolha (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Encomenda INT NOT NULL, Artigo VARCHAR(30) NOT NULL,
  QntNec DECIMAL(19,6) NOT NULL DEFAULT 0, QntRec DECIMAL(19,6) NULL,
  Terminal VARCHAR(50) NULL, UserId INT NULL
);

-- Counts are written by the terminals.
CREATE TABLE velvovo_ARM_InvContagem (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Terminal VARCHAR(50) NULL, DataContagem DATETIME NOT NULL,
  CodigoBarras VARCHAR(50) NULL, CodArmazem VARCHAR(20) NOT NULL, CodArtigo VARCHAR(30) NOT NULL,
  UnidadeContagem VARCHAR(10) NULL, UnidadeBase VARCHAR(10) NULL,
  Contagem DECIMAL(19,6) NULL, ContagemFinal DECIMAL(19,6) NULL,
  Integrado INT NOT NULL DEFAULT 0, PreparacaoId INT NULL
);

CREATE TABLE velvovo_ARM_Inventario_Hdr (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  DataCriacao DATETIME NOT NULL, DataFecho DATETIME NULL,
  Descricao VARCHAR(200) NULL, Tipo INT NULL
);

CREATE TABLE velvovo_ARM_Inventario_Lns (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Header_Id INT NOT NULL,
  Artigo VARCHAR(30) NOT NULL, PrCusto DECIMAL(19,6) NULL,
  Armazem VARCHAR(20) NOT NULL, ArmContagem DECIMAL(19,6) NULL, ArmDataCont DATETIME NULL,
  Gerado INT NOT NULL DEFAULT 0, DataGeracao DATETIME NULL,
  IdNxtTpDoc VARCHAR(20) NULL, IdNxtSerie VARCHAR(20) NULL, IdNxtNumDoc INT NULL,
  IdNxtQueTpDoc VARCHAR(20) NULL, IdNxtQueNumDoc INT NULL, IdNxtQueSerie VARCHAR(20) NULL,
  IdNxtSobTpDoc VARCHAR(20) NULL, IdNxtSobNumDoc INT NULL, IdNxtSobSerie VARCHAR(20) NULL,
  FOREIGN KEY (Header_Id) REFERENCES velvovo_ARM_Inventario_Hdr (Id)
);

-- A closed conference: at most one row per order. Conferences are written by the terminals.
CREATE TABLE velvovo_ARM_EncConferenciaHeader (
  Encomenda INT NOT NULL PRIMARY KEY,
  Terminal VARCHAR(50) NULL, Utilizador INT NULL, DataFecho DATETIME NULL,
  ObsFecho VARCHAR(1000) NULL, Erro INT NOT NULL DEFAULT 0
);

CREATE TABLE velvovo_ARM_EncConferenciaLinhas (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Encomenda INT NOT NULL, Artigo VARCHAR(30) NOT NULL,
  Quantidade DECIMAL(19,6) NULL, Palete VARCHAR(30) NULL, Terminal VARCHAR(50) NULL,
  UserCriacao INT NULL, DataCriacao DATETIME NULL, UserAlteracao INT NULL, DataAlteracao DATETIME NULL
);

CREATE TABLE velvovo_ARM_PackingList (
  Id INT AUTO_INCREMENT PRIMARY KEY,
  Encomenda INT NOT NULL, EncLinha INT NOT NULL,
  Artigo VARCHAR(30) NULL, Nome VARCHAR(200) NULL, CodBarras VARCHAR(50) NULL,
  Factor DECIMAL(19,6) NULL, Unidades DECIMAL(19,6) NULL, Caixas INT NULL, Paletes VARCHAR(50) NULL,
  Ordem INT NOT NULL DEFAULT 0
);
