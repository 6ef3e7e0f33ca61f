-- Stand-in for the databases of other systems that the program reads on the same MySQL server:
-- `lanrato` (the document capture system) and `murano` (the ERP). Only the tables and columns
-- that the program's queries name. Safe to run again.
CREATE DATABASE IF NOT EXISTS lanrato CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
CREATE DATABASE IF NOT EXISTS murano CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;

CREATE TABLE IF NOT EXISTS lanrato.GENERAL_INDEX (
  ID_GENERAL_INDEX INT NOT NULL PRIMARY KEY,
  ID_DOC VARCHAR(100),
  IMPORTDATA$FILENAME VARCHAR(500),
  ACCOUNTING$DOCUMENTREFNUMBER VARCHAR(100),
  ACCOUNTING$ACCOUNTINGSTATUS VARCHAR(100),
  ACCOUNTING$DOCUMENTDESCRIPTION VARCHAR(255),
  ACCOUNTING$COMPANYNAME VARCHAR(255),
  WORKFLOW$WFDOCUMENTSTATE VARCHAR(100),
  INVOICEHEADER$INVOICENUMBER VARCHAR(100),
  INVOICEHEADER$INVOICEDATE DATE,
  INVOICETOTALS$IMPORTENETO DECIMAL(14,2),
  INVOICETOTALS$INVOICETOTAL DECIMAL(14,2),
  HEADER$EDOCTYPE VARCHAR(100),
  PARTIES$TITULARVATID VARCHAR(20),
  PARTIES$TITULARNAME VARCHAR(255),
  PARTIES$TERCEROVATID VARCHAR(20)
);

CREATE TABLE IF NOT EXISTS lanrato.CUSTOM (
  ID_GENERAL_INDEX INT NOT NULL PRIMARY KEY,
  CUSTOM$VARCHAR02P VARCHAR(255),
  CUSTOM$VARCHAR04P VARCHAR(255),
  CUSTOM$DATE01P DATE,
  CUSTOM$MASTERID VARCHAR(100)
);

CREATE TABLE IF NOT EXISTS lanrato.BralaTro_Bancos_Sage (
  CodigoCuenta VARCHAR(50) NOT NULL PRIMARY KEY,
  Banco VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS lanrato.Compradores (
  Cp_comprador VARCHAR(50) NOT NULL PRIMARY KEY,
  Email VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS murano.murano_Proveedores (
  CodigoEmpresa INT NOT NULL,
  CodigoProveedor VARCHAR(20) NOT NULL,
  CifDni VARCHAR(20),
  RazonSocial VARCHAR(255),
  Domicilio VARCHAR(255),
  CodigoPostal VARCHAR(10),
  Municipio VARCHAR(100),
  Provincia VARCHAR(100),
  PRIMARY KEY (CodigoEmpresa, CodigoProveedor)
);

CREATE TABLE IF NOT EXISTS murano.murano_CarteraEfectos (
  NumeroEfecto INT NOT NULL PRIMARY KEY,
  CodigoEmpresa INT,
  Ejercicio INT,
  Prevision CHAR(1),
  CodigoClienteProveedor VARCHAR(20),
  DocumentoConta VARCHAR(100),
  SuFacturaNo VARCHAR(100),
  ImportePendiente DECIMAL(14,2),
  ImporteEfecto DECIMAL(14,2),
  NumEfectoAgrupacion_ INT,
  NumeroOrdenEfecto INT,
  ControlTalones INT,
  NumeroTalon INT,
  FechaVencimiento DATE,
  FechaEmisionTalon DATE,
  FechaAgrupacion DATE,
  FechaRemesa DATE,
  BancoRemesa VARCHAR(50)
);

CREATE TABLE IF NOT EXISTS murano.murano_CabeceraPedidoProveedor (
  CodigoEmpresa INT NOT NULL,
  EjercicioPedido INT NOT NULL,
  NumeroPedido INT NOT NULL,
  CifDni VARCHAR(20),
  Estado INT,
  ObservacionesPedido VARCHAR(500),
  CP_Comprador VARCHAR(50),
  PRIMARY KEY (CodigoEmpresa, EjercicioPedido, NumeroPedido)
);

CREATE TABLE IF NOT EXISTS murano.murano_LineasPedidoProveedor (
  EjercicioPedido INT NOT NULL,
  SeriePedido VARCHAR(10) NOT NULL DEFAULT '',
  NumeroPedido INT NOT NULL,
  Orden INT NOT NULL,
  CodigoProyecto VARCHAR(50),
  FechaRegistro DATE,
  BaseImponible DECIMAL(14,2),
  PRIMARY KEY (EjercicioPedido, SeriePedido, NumeroPedido, Orden)
);

CREATE TABLE IF NOT EXISTS murano.murano_CabeceraAlbaranProveedor (
  IdAlbaranPro VARCHAR(50) NOT NULL PRIMARY KEY,
  CodigoEmpresa INT,
  EjercicioAlbaran INT,
  SerieAlbaran VARCHAR(10),
  NumeroAlbaran INT,
  SeriePedido VARCHAR(10),
  NumeroPedido INT,
  CifDni VARCHAR(20),
  SuAlbaranNo VARCHAR(100),
  StatusFacturado INT,
  StatusContabilizado INT,
  CP_FacturaProformaPendiente VARCHAR(100),
  ObservacionesFactura VARCHAR(500)
);

CREATE TABLE IF NOT EXISTS murano.murano_LineasAlbaranProveedor (
  SerieAlbaran VARCHAR(10) NOT NULL DEFAULT '',
  NumeroAlbaran INT NOT NULL,
  orden INT NOT NULL,
  SeriePedido VARCHAR(10),
  NumeroPedido INT,
  CodigoProyecto VARCHAR(50),
  BaseImponible DECIMAL(14,2),
  PRIMARY KEY (SerieAlbaran, NumeroAlbaran, orden)
);
