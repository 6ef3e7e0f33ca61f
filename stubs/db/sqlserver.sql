-- Stand-in for the SQL Server databases of the accounting systems (reached through the TDS
-- stand-in of stubs/Tds, which runs each batch here): Logic (the accounting package),
-- CuentaCliente_19593 and Lanrato_19593 (the document capture system), with the tables and
-- columns that the program's statements and the demo templates name, the two views of pending
-- invoices (as tables) and demo rows. Also the lanrato.vw_* tables they are copied into, column
-- for column in the same order. Dates the program writes as 'dd/MM/yyyy' text are text here.
-- Safe to run again.
CREATE DATABASE IF NOT EXISTS Logic CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE DATABASE IF NOT EXISTS CuentaCliente_19593 CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE DATABASE IF NOT EXISTS Lanrato_19593 CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;

CREATE USER IF NOT EXISTS 'importador'@'%' IDENTIFIED BY 'importador_demo';
GRANT ALL PRIVILEGES ON Logic.* TO 'importador'@'%';
GRANT ALL PRIVILEGES ON CuentaCliente_19593.* TO 'importador'@'%';
GRANT ALL PRIVILEGES ON Lanrato_19593.* TO 'importador'@'%';
FLUSH PRIVILEGES;

CREATE TABLE IF NOT EXISTS Logic.CabeceraAlbaranProveedor (
  IdAlbaranPro VARCHAR(50) NOT NULL PRIMARY KEY,
  NumeroAlbaran INT,
  NumeroPedido INT,
  StatusFacturado INT,
  SuFacturaNo VARCHAR(100),
  DocumentoConta VARCHAR(100)
);

CREATE TABLE IF NOT EXISTS CuentaCliente_19593.GENERAL_INDEX (
  ID_GENERAL_INDEX INT NOT NULL PRIMARY KEY,
  ID_DOC VARCHAR(100),
  ACCOUNTING$DOCUMENTREFNUMBER VARCHAR(100),
  ACCOUNTING$ACCOUNTINGSTATUS VARCHAR(100),
  ACCOUNTING$DOCUMENTDESCRIPTION VARCHAR(255),
  WORKFLOW$WFDOCUMENTSTATE VARCHAR(100),
  INVOICEHEADER$INVOICENUMBER VARCHAR(100),
  INVOICEHEADER$INVOICEDATE VARCHAR(20),
  INVOICEHEADER$INVOICECONCEPTO VARCHAR(500),
  INVOICEHEADER$ANALYTIC03 VARCHAR(100),
  CUSTOM$VARCHAR04P VARCHAR(2000),
  CUSTOM$VARCHAR06P VARCHAR(2000),
  CUSTOM$DATE01P VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS Lanrato_19593.CMT_ASIENTO (
  GUID_EFF2 VARCHAR(100) NOT NULL PRIMARY KEY,
  FECHA VARCHAR(20),
  FECHA_OP VARCHAR(20),
  FECHA_EX VARCHAR(20),
  CONCEPTO VARCHAR(500),
  NUMFACTURA VARCHAR(100)
);

CREATE TABLE IF NOT EXISTS CuentaCliente_19593.vw_FacturasPendientesAprobarPorDpto_Facturacion (
  nombre_workflow VARCHAR(100), WORKFLOWSTAGE$WFGUID VARCHAR(50), REF VARCHAR(50), PROVEEDOR VARCHAR(255),
  CifDni VARCHAR(20), NUM_FACTURA VARCHAR(100), FECHA DATE, BaseImponible DECIMAL(14,2), ImporteLiquido DECIMAL(14,2),
  NETO_UB DECIMAL(14,2), TOTAL_UB DECIMAL(14,2), IdAlbaranPro VARCHAR(50), PEDIDO INT, ALBARAN VARCHAR(50),
  NumeroAlbaran INT, EJERCICIO INT, PROYECTO VARCHAR(50), ObservacionesFactura VARCHAR(500),
  CP_Numero_Factura_Lanrato VARCHAR(100), ID_DOC VARCHAR(100), ID_GENERAL_INDEX INT, WORKFLOWSTAGE$WFSIGNER VARCHAR(255)
);
CREATE TABLE IF NOT EXISTS lanrato.vw_FacturasPendientesAprobarPorDpto_Facturacion LIKE CuentaCliente_19593.vw_FacturasPendientesAprobarPorDpto_Facturacion;

CREATE TABLE IF NOT EXISTS CuentaCliente_19593.vw_FacturasPendientesAprobarCompradores (
  WFSigner VARCHAR(255), WFDocumentState VARCHAR(50), REF VARCHAR(50), PROVEEDOR VARCHAR(255),
  NUM_FACTURA VARCHAR(100), FECHA DATE, ImporteLiquido DECIMAL(14,2)
);
CREATE TABLE IF NOT EXISTS lanrato.vw_FacturasPendientesAprobarCompradores LIKE CuentaCliente_19593.vw_FacturasPendientesAprobarCompradores;

-- Demo rows, once.
INSERT IGNORE INTO Logic.CabeceraAlbaranProveedor (IdAlbaranPro, NumeroAlbaran, NumeroPedido, StatusFacturado, SuFacturaNo, DocumentoConta) VALUES
  ('ALB-6001', 6001, 5001, 0, NULL, NULL), ('ALB-6002', 6002, 5002, 0, NULL, NULL), ('ALB-6003', 6003, 5001, 0, NULL, NULL);
INSERT IGNORE INTO CuentaCliente_19593.GENERAL_INDEX (ID_GENERAL_INDEX, ID_DOC, ACCOUNTING$DOCUMENTREFNUMBER, ACCOUNTING$ACCOUNTINGSTATUS, ACCOUNTING$DOCUMENTDESCRIPTION, INVOICEHEADER$INVOICENUMBER, INVOICEHEADER$INVOICEDATE) VALUES
  (501, 'DOC0501', '260001', 'Processing', '', 'F-2026-001', '02/11/2026'),
  (502, 'DOC0502', '260002', 'Processing', '', '77', '03/11/2026');
INSERT IGNORE INTO Lanrato_19593.CMT_ASIENTO (GUID_EFF2, FECHA, FECHA_OP, FECHA_EX, CONCEPTO, NUMFACTURA) VALUES
  ('DOC0501', '02/11/2026', '02/11/2026', '02/11/2026', 'Material de oficina', 'F-2026-001'),
  ('DOC0502', '03/11/2026', '03/11/2026', '03/11/2026', 'Portes noviembre', '77');
INSERT INTO CuentaCliente_19593.vw_FacturasPendientesAprobarPorDpto_Facturacion
  SELECT * FROM (SELECT 'Compras' AS a, 'G-COMPRAS' AS b, 'R-1001' AS c, 'SUMINISTROS NORTE SL' AS d, 'B11111111' AS e, 'F-2026-001' AS f, DATE '2026-11-02' AS g, 600.00 AS h, 726.00 AS i, 600.00 AS j, 726.00 AS k, 'ALB-6001' AS l, 5001 AS m, 'AN-6001' AS n, 6001 AS o, 2026 AS p, 'PRY001' AS q, NULL AS r, 'F-2026-001' AS s, 'DOC0501' AS t, 501 AS u, 'comprador.uno@empresa.example' AS v
    UNION ALL SELECT 'Compras', 'G-COMPRAS', 'R-1001', 'SUMINISTROS NORTE SL', 'B11111111', 'F-2026-001', DATE '2026-11-02', 400.00, 484.00, 400.00, 484.00, 'ALB-6003', 5001, 'AN-6003', 6003, 2026, 'PRY001', NULL, 'F-2026-001', 'DOC0501', 501, 'comprador.uno@empresa.example'
    UNION ALL SELECT 'Obras', 'G-OBRAS', 'R-1002', 'TRANSPORTES SUR SA', 'B22222222', '77', DATE '2026-11-03', 1000.00, 1210.00, 1000.00, 1210.00, 'ALB-6002', 5002, 'AS-6002', 6002, 2026, 'PRY002', 'Portes', '77', 'DOC0502', 502, 'comprador.dos@empresa.example'
    UNION ALL SELECT 'Aprobacion Automatica', 'G-AUTO', 'R-1003', 'PAPELERIA ESTE SL', 'B33333333', 'PE-88', DATE '2026-11-20', 300.00, 363.00, 300.00, 363.00, NULL, NULL, NULL, NULL, 2026, NULL, NULL, 'PE-88', NULL, NULL, NULL) AS demo
  WHERE NOT EXISTS (SELECT 1 FROM CuentaCliente_19593.vw_FacturasPendientesAprobarPorDpto_Facturacion);
INSERT INTO CuentaCliente_19593.vw_FacturasPendientesAprobarCompradores
  SELECT * FROM (SELECT 'comprador.uno@empresa.example' AS a, 'Pendiente' AS b, 'R-1001' AS c, 'SUMINISTROS NORTE SL' AS d, 'F-2026-001' AS e, DATE '2026-11-02' AS f, 1210.00 AS g
    UNION ALL SELECT 'comprador.dos@empresa.example', 'Pendiente', 'R-1002', 'TRANSPORTES SUR SA', '77', DATE '2026-11-03', 1210.00
    UNION ALL SELECT 'comprador.dos@empresa.example', 'Aprobada', 'R-1004', 'TRANSPORTES SUR SA', '78', DATE '2026-11-04', 242.00) AS demo
  WHERE NOT EXISTS (SELECT 1 FROM CuentaCliente_19593.vw_FacturasPendientesAprobarCompradores);

-- Templates of the accounting updates (T-SQL, run on SQL Server) and of the QDOC edits (rows
-- without consulta_sql). filtro_ejecutar: 0 and 1 for matching (1 only with delivery notes and
-- in WorkFlow), 110 and 111 for returned invoices; id_matching 11 and 12 for the buyer's notice.
INSERT IGNORE INTO intranet.lanrato_matching_bills_configuracion (id_matching, filtro_ejecutar, consulta_sql, ruta_ficheros_historicos, valor_inicio_fichero_qdoc, valor_fin_fichero_qdoc, campo_origen_programa) VALUES
  (1, 0, 'UPDATE [CuentaCliente_19593].[dbo].[GENERAL_INDEX] SET [ACCOUNTING$DOCUMENTDESCRIPTION] = ''PEDIDO @casar_pedido'', [INVOICEHEADER$ANALYTIC03] = ''@casar_proyecto'' WHERE [ID_GENERAL_INDEX] = ''@id_general_index'';', NULL, NULL, NULL, NULL),
  (2, 1, 'UPDATE [Logic].[dbo].[CabeceraAlbaranProveedor] SET [StatusFacturado] = -1, [SuFacturaNo] = ''@num_factura'', [DocumentoConta] = ''@documento'' WHERE [IdAlbaranPro] = ''@IdAlbaranPro'';', NULL, NULL, NULL, NULL),
  (3, 0, NULL, '/srv/bralatro/historicos/', '<Analytic03>', '</Analytic03>', '@casar_proyecto'),
  (11, 200, 'UPDATE [CuentaCliente_19593].[dbo].[GENERAL_INDEX] SET [CUSTOM$VARCHAR06P] = ''@texto'' WHERE [ID_GENERAL_INDEX] = ''@id_general_index'';', NULL, NULL, NULL, NULL),
  (12, 200, NULL, '/srv/bralatro/historicos/', '<Varchar06P>', '</Varchar06P>', '@casar_proyecto'),
  (20, 110, 'UPDATE [CuentaCliente_19593].[dbo].[GENERAL_INDEX] SET [ACCOUNTING$ACCOUNTINGSTATUS] = ''@incontabilizable'', [CUSTOM$VARCHAR04P] = ''@causa'', [CUSTOM$DATE01P] = ''@fecha'', [WORKFLOW$WFDOCUMENTSTATE] = ''@devuelta'' WHERE [ID_GENERAL_INDEX] = ''@id_general_index'';', NULL, NULL, NULL, NULL),
  (21, 111, NULL, '/srv/bralatro/historicos/', '<AccountingStatus>', '</AccountingStatus>', '@incontabilizable'),
  (22, 111, NULL, '/srv/bralatro/historicos/', '<Varchar04P>', '</Varchar04P>', '@causa');
