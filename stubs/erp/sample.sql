-- Sample company for tries and tests: the ERP stand-in's data, and the rows that the terminals and the
-- installation would have written in GestArm's tables (parameters, states, users, counts, conferences).

INSERT INTO erp_empresa VALUES ('DEMO', 'Ferragens Demo, Lda', 'EUR', 'NAC');
INSERT INTO erp_utilizadores VALUES ('DEMO', 'api', 'api2026'), ('DEMO', 'apialt', 'alt2026');

INSERT INTO erp_armazens VALUES ('A1', 'Armazém central', 0), ('A2', 'Armazém de expedição', 0), ('A9', 'Armazém antigo', 1);
INSERT INTO erp_sectores VALUES ('S1', 'Comercial'), ('S2', 'Inventário');
INSERT INTO erp_unidades VALUES ('UN', 'C62', 'Unidade'), ('CX', 'XBX', 'Caixa'), ('PAL', 'XPX', 'Palete');
INSERT INTO erp_tiposdoc VALUES
  ('ENC', 'Encomenda de cliente', 2, 2, 1, 0, 0),
  ('FAT', 'Factura', 2, 2, 3, 0, -1),
  ('GR', 'Guia de remessa', 2, 2, 4, 0, -1),
  ('FS', 'Factura simplificada', 2, 2, 3, 1, -1),
  ('INV', 'Inventário inicial', 3, 3, 4, 0, 1),
  ('SOB', 'Sobras de inventário', 3, 3, 4, 0, 1),
  ('QUE', 'Quebras de inventário', 3, 3, 4, 0, -1),
  ('RES', 'Reserva de stock', 3, 3, 2, 0, 0),
  ('FCO', 'Factura de fornecedor', 1, 1, 3, 0, 1);
INSERT INTO erp_series (TIPODOC, SERIE, DESCR) VALUES
  ('ENC', '1', 'Encomendas 2026'), ('FAT', '1', 'Facturas 2026'), ('FAT', '2', 'Facturas exportação'), ('GR', '1', 'Guias 2026'),
  ('FS', '1', 'Facturas simplificadas'), ('INV', '1', 'Inventários'), ('SOB', '1', 'Sobras'), ('QUE', '1', 'Quebras'),
  ('RES', '1', 'Reservas'), ('FCO', '1', 'Compras');

INSERT INTO erp_vendedores VALUES ('V01', 'Ana Moreira'), ('V02', 'Rui Lopes');
INSERT INTO erp_clientes (CODIGO, NOME, LOCALIDADE, VENDEDOR) VALUES
  ('C001', 'Construções Norte, SA', 'Porto', 'V01'), ('C002', 'Obras do Sul, Lda', 'Faro', 'V02'), ('C003', 'Bricolage Centro', 'Coimbra', 'V01');

INSERT INTO erp_artigos VALUES
  ('ART01', 'Parafuso M6x20', 'FIXACAO', 'UN', 'CX', 'PAL', 100, 5000, 0.10, 0.04),
  ('ART02', 'Porca M6', 'FIXACAO', 'UN', 'CX', 'PAL', 100, 5000, 0.05, 0.02),
  ('ART03', 'Anilha M6', 'FIXACAO', 'UN', 'CX', 'PAL', 200, 10000, 0.02, 0.01),
  ('ART04', 'Martelo 500g', 'FERRAMENTA', 'UN', 'CX', 'PAL', 6, 120, 12.50, 7.00),
  ('ART05', 'Chave de fendas 6mm', 'FERRAMENTA', 'UN', 'CX', 'PAL', 12, 240, 4.90, 2.30);
INSERT INTO erp_stocks VALUES
  ('ART01', 'A1', 'C-01-01', 100), ('ART02', 'A1', 'C-01-02', 50), ('ART03', 'A1', 'C-01-03', 200), ('ART04', 'A1', 'C-02-01', 20), ('ART05', 'A1', 'C-02-02', 30),
  ('ART01', 'A2', 'E-01-01', 40), ('ART02', 'A2', 'E-01-02', 30), ('ART03', 'A2', 'E-02-01', 60), ('ART04', 'A2', 'E-03-01', 6), ('ART05', 'A2', 'E-03-02', 10);
INSERT INTO erp_codbarras VALUES
  ('5600000000011', 'ART01', 1, 'UN', 1), ('5600000000028', 'ART02', 1, 'UN', 1), ('5600000000035', 'ART03', 1, 'UN', 1),
  ('5600000000042', 'ART04', 1, 'UN', 1), ('5600000000059', 'ART05', 1, 'UN', 1), ('5600000001001', 'ART01', 100, 'CX', 2);

-- Sales orders: 1-3 open, 4 already satisfied, 5 short of stock, 6 shipped and invoiced (invoice 7), 8 not approved.
INSERT INTO erp_documentos (ID, TIPODOC, SERIE, NUMERO, ANO, DATA, TERCEIRO, VENDEDOR, SECTOR, MOEDA, REGIMEIVA, OBSERV, APROVADA, FINALIZADO) VALUES
  (1, 'ENC', '1', 1, 2026, '2026-12-01', 'C001', 'V01', 'S1', 'EUR', 'NAC', 'Entregar de manhã', 1, 1),
  (2, 'ENC', '1', 2, 2026, '2026-12-02', 'C002', 'V02', 'S1', 'EUR', 'NAC', NULL, 1, 1),
  (3, 'ENC', '1', 3, 2026, '2026-12-03', 'C003', 'V01', 'S1', 'EUR', 'NAC', 'Cliente levanta', 1, 1),
  (4, 'ENC', '1', 4, 2026, '2026-11-20', 'C001', 'V01', 'S1', 'EUR', 'NAC', NULL, 1, 1),
  (5, 'ENC', '1', 5, 2026, '2026-12-05', 'C002', 'V02', 'S1', 'EUR', 'NAC', NULL, 1, 1),
  (6, 'ENC', '1', 6, 2026, '2026-11-25', 'C003', 'V02', 'S1', 'EUR', 'NAC', NULL, 1, 1),
  (7, 'FAT', '1', 1, 2026, '2026-11-28', 'C003', 'V02', 'S1', 'EUR', 'NAC', NULL, 1, 1),
  (8, 'ENC', '1', 7, 2026, '2026-12-06', 'C001', 'V01', 'S1', 'EUR', 'NAC', NULL, 0, 1);
INSERT INTO erp_documentos_lin (DOCUMENTO, NUMLINHA, ARTIGO, DESCRICAO, ARMAZEM, UNIDADE, QUANTIDADE, QTDORIGEM, QTDSATISF, PRECO, VALOR) VALUES
  (1, 1, 'ART01', 'Parafuso M6x20', 'A2', 'UN', 10, 10, 0, 0.10, 1.00),
  (1, 2, 'ART02', 'Porca M6', 'A2', 'UN', 10, 10, 0, 0.05, 0.50),
  (1, 3, 'ART03', 'Anilha M6', 'A2', 'UN', 5, 5, 0, 0.02, 0.10),
  (2, 1, 'ART04', 'Martelo 500g', 'A2', 'UN', 2, 2, 0, 12.50, 25.00),
  (2, 2, 'ART05', 'Chave de fendas 6mm', 'A2', 'UN', 3, 3, 0, 4.90, 14.70),
  (3, 1, 'ART01', 'Parafuso M6x20', 'A2', 'UN', 4, 4, 0, 0.10, 0.40),
  (3, 2, 'ART05', 'Chave de fendas 6mm', 'A2', 'UN', 1, 1, 0, 4.90, 4.90),
  (4, 1, 'ART02', 'Porca M6', 'A2', 'UN', 5, 5, 5, 0.05, 0.25),
  (5, 1, 'ART04', 'Martelo 500g', 'A2', 'UN', 500, 500, 0, 12.50, 6250.00),
  (6, 1, 'ART01', 'Parafuso M6x20', 'A2', 'UN', 10, 10, 0, 0.10, 1.00),
  (6, 2, 'ART03', 'Anilha M6', 'A2', 'UN', 2, 2, 0, 0.02, 0.04),
  (7, 1, 'ART01', 'Parafuso M6x20', 'A2', 'UN', 8, 8, 0, 0.10, 0.80),
  (7, 2, 'ART03', 'Anilha M6', 'A2', 'UN', 2, 2, 0, 0.02, 0.04),
  (8, 1, 'ART03', 'Anilha M6', 'A2', 'UN', 1, 1, 0, 0.02, 0.02);

-- GestArm's side.
INSERT INTO velvovo_ARM_EstadoEncomendas (Id, Estado, Sequencia, Automatico, Cor) VALUES
  (1, 'Boa para expedição', 1, 1, 16777215), (2, 'Em expedição', 2, 1, 65535), (3, 'Em recolha', 3, 1, 16776960),
  (4, 'Em separação', 4, 1, 16711935), (5, 'Pronta', 5, 1, 65280), (6, 'Facturada', 6, 1, 8421504),
  (7, 'Suspensa', 7, 0, 255), (8, 'Não aprovada', 8, 0, 128), (9, 'Em conferência', 9, 1, 32768);
INSERT INTO velvovo_ARM_PrioridadeEncomendas (Id, Prioridade, Cor) VALUES (1, 'Normal', 16777215), (2, 'Urgente', 255);
INSERT INTO velvovo_ARM_Parametros (EncBoaParaExp, EncEmExpedicao, EncEmRecolha, EncEmSeparacao, EncExpPronta, EncFacturada, EncSuspensa,
  EncNaoAprovada, EncEmConferencia, ArmazemCentral, ArmazemExpedicao, TipoCodBarras, ReservaStkTpDoc, ReservaStkSerie, ReservaStkSector,
  ReservaStkQuando, InventarioTpDoc, InventarioSerie, InventarioSector, SobraTpDoc, SobraSerie, SobraSector, QuebraTpDoc, QuebraSerie,
  QuebraSector, MaxLinInventario)
  VALUES (1, 2, 3, 4, 5, 6, 7, 8, 9, 'A1', 'A2', 1, 'RES', '1', 'S1', 0, 'INV', '1', 'S2', 'SOB', '1', 'S2', 'QUE', '1', 'S2', 100);
-- Passwords as velvovoCore.HelperCore.Encripta stores them: admin, oper, antigo.
INSERT INTO velvovo_ARM_Utilizadores (Id, CodUtil, Nome, Password, Nivel, Activo) VALUES
  (1, 'admin', 'Administrador', 'YWRtaW4=', 9, 1), (2, 'oper', 'Operador', 'b3Blcg==', 1, 1), (3, 'antigo', 'Antigo operador', 'YW50aWdv', 1, 0);
INSERT INTO velvovo_ARM_Encomendas (Id, Estado, Prioridade, Terminal, ModoRecolha, UserExpedicao, DataIniExpedicao, DataFimExpedicao,
  DestTpDoc, DestSerie, DestAno, DestNumDoc, DestSerieOriginal, DataFaturacao)
  VALUES (6, 6, 1, 'T01', 0, 1, '2026-11-26 09:00', '2026-11-26 11:30', 'FAT', '1', 2026, 1, 1, '2026-11-28 10:00');
INSERT INTO velvovo_ARM_EncConferenciaHeader VALUES (6, 'T01', 1, '2026-11-27 18:00', 'Conferência sem erros', 0);
INSERT INTO velvovo_ARM_EncConferenciaLinhas (Encomenda, Artigo, Quantidade, Palete, Terminal, UserCriacao, DataCriacao, UserAlteracao, DataAlteracao) VALUES
  (6, 'ART01', 8, 'P1', 'T01', 1, '2026-11-27 17:40', 2, '2026-11-27 17:55'),
  (6, 'ART03', 2, 'P1', 'T01', 2, '2026-11-27 17:42', NULL, NULL);
INSERT INTO velvovo_ARM_InvContagem (Terminal, DataContagem, CodigoBarras, CodArmazem, CodArtigo, UnidadeContagem, UnidadeBase, Contagem, ContagemFinal) VALUES
  ('T01', '2026-12-10 09:00', '5600000000011', 'A1', 'ART01', 'UN', 'UN', 95, 95),
  ('T01', '2026-12-10 09:05', '5600000000028', 'A1', 'ART02', 'UN', 'UN', 48, 48),
  ('T02', '2026-12-11 10:00', '5600000000011', 'A1', 'ART01', 'UN', 'UN', 3, 3),
  ('T02', '2026-12-10 11:00', '5600000000042', 'A2', 'ART04', 'UN', 'UN', 7, 7);
-- Order 3 was released, picked and separated on terminal T02 and is ready.
INSERT INTO velvovo_ARM_Encomendas (Id, Estado, Prioridade, Terminal, ModoRecolha, UserExpedicao, DataIniExpedicao, DataFimExpedicao)
  VALUES (3, 5, 2, 'T02', 0, 2, '2026-12-15 08:30', '2026-12-15 09:10');
INSERT INTO velvovo_ARM_EncEmExpLines (Encomenda, EncLinha, Artigo, Descricao, LinExtra, QntNec, QntRec, QntSep, QntTrf) VALUES
  (3, 6, 'ART01', 'Parafuso M6x20', 0, 4, 4, 4, 0), (3, 7, 'ART05', 'Chave de fendas 6mm', 0, 1, 1, 1, 0);
