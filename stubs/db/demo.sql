-- Demo data for the stand-in environment: a handful of rows each. INSERT IGNORE keeps what an
-- earlier run left. The database users of the settings in src/app.config come first.
CREATE USER IF NOT EXISTS 'usuario_app'@'%' IDENTIFIED BY 'usuario_app_demo';
CREATE USER IF NOT EXISTS 'usuario_app_pre'@'%' IDENTIFIED BY 'usuario_app_demo';
GRANT ALL PRIVILEGES ON intranet.* TO 'usuario_app'@'%', 'usuario_app_pre'@'%';
GRANT ALL PRIVILEGES ON lanrato.* TO 'usuario_app'@'%', 'usuario_app_pre'@'%';
GRANT ALL PRIVILEGES ON murano.* TO 'usuario_app'@'%', 'usuario_app_pre'@'%';
FLUSH PRIVILEGES;

USE intranet;

-- usuario.admin holds every slug (some directly, the rest through a role); usuario.sinacceso
-- lacks acceso_bralaTro.
INSERT IGNORE INTO empleados (cod_empleado, email) VALUES
  (1001, 'usuario.admin@empresa.example'),
  (1002, 'usuario.sinacceso@empresa.example');
INSERT IGNORE INTO permissions (id, slug) VALUES
  (1, 'acceso_bralaTro'), (2, 'cambiar_pass'), (3, 'acceso_devolucion_facturas'),
  (4, 'acceso_pagares'), (5, 'acceso_estado_facturas'), (6, 'acceso_casar_facturas');
INSERT IGNORE INTO permission_user (user_id, permission_id) VALUES (1001, 1), (1001, 2), (1002, 5);
INSERT IGNORE INTO permission_role (role_id, permission_id) VALUES (10, 3), (10, 4), (10, 5), (10, 6);
INSERT IGNORE INTO role_user (user_id, role_id) VALUES (1001, 10);

-- The invoice mailbox and its folders (made by stubs/start.sh).
INSERT IGNORE INTO lanrato_configuracion (id_cuenta_mail_solvirel, cuenta_mail_solvirel, ruta_destino_ficheros, ruta_previsualizar, ruta_ficheros_historicos) VALUES
  (1, 'facturas@empresa.example', '/srv/bralatro/facturas/yyyy/', '/srv/bralatro/previsualizar/', '/srv/bralatro/historicos/');
INSERT IGNORE INTO lanrato_password (id_password, password, id_cuenta_mail_solvirel, e_crear, f_crear) VALUES
  (1, 'FacturasDemo2026', 1, 1001, '2026-01-01 09:00:00');

INSERT IGNORE INTO lanrato_proveedores (id_proveedor, cif, nombre, e_mail, is_habitual, e_crear, f_crear) VALUES
  (1, 'B11111111', 'SUMINISTROS NORTE SL', 'facturacion@norte.example', 1, 1001, '2026-01-01 09:00:00'),
  (2, 'B22222222', 'TRANSPORTES SUR SA', 'admin@sur.example', 0, 1001, '2026-01-01 09:00:00'),
  (3, 'B33333333', 'PAPELERIA ESTE SL', 'pedidos@este.example', 0, 1001, '2026-01-01 09:00:00');

INSERT IGNORE INTO asuntos_odoo (cod_asunto, nombre_asunto) VALUES
  ('PRY001', 'Mantenimiento oficinas'), ('PRY002', 'Obra nave central');

-- The link with lanrato.GENERAL_INDEX only takes downloaded files above id 11900.
ALTER TABLE lanrato_uids_email_hash_files AUTO_INCREMENT = 12000;

-- Documents of lanrato for the attachments of the demo mailbox (<MD5>_<name> as downloaded).
INSERT IGNORE INTO lanrato.GENERAL_INDEX (ID_GENERAL_INDEX, ID_DOC, IMPORTDATA$FILENAME, ACCOUNTING$DOCUMENTREFNUMBER, ACCOUNTING$ACCOUNTINGSTATUS, ACCOUNTING$DOCUMENTDESCRIPTION, ACCOUNTING$COMPANYNAME, WORKFLOW$WFDOCUMENTSTATE, INVOICEHEADER$INVOICENUMBER, INVOICEHEADER$INVOICEDATE, INVOICETOTALS$IMPORTENETO, INVOICETOTALS$INVOICETOTAL, HEADER$EDOCTYPE, PARTIES$TITULARVATID, PARTIES$TITULARNAME, PARTIES$TERCEROVATID) VALUES
  (501, 'DOC0501', '88918BD5EDBEA61EBCD6583E7872E0EE_F-2026-001.pdf', '260001', 'Processing', '', 'EMPRESA', NULL, 'F-2026-001', '2026-11-02', 1000.00, 1210.00, 'FacturaRecibida', 'B11111111', 'SUMINISTROS NORTE SL', 'A21268180'),
  (502, 'DOC0502', '440D46EA07FFEE5656CE2C53FD528F84_factura_sur_77.pdf', '260002', 'Processing', '', 'EMPRESA', NULL, '77', '2026-11-03', 1000.00, 1210.00, 'FacturaRecibida', 'B22222222', 'TRANSPORTES SUR SA', 'A21268180');
INSERT IGNORE INTO lanrato.CUSTOM (ID_GENERAL_INDEX, CUSTOM$VARCHAR02P, CUSTOM$VARCHAR04P, CUSTOM$DATE01P, CUSTOM$MASTERID) VALUES
  (501, NULL, NULL, NULL, 'M501'),
  (502, NULL, NULL, NULL, 'M502');

-- Reasons for replies: returned invoices (Email) and notices to buyers (Email_compradores).
INSERT IGNORE INTO lanrato_motivos_respuesta_email (id_motivo, cod_motivo, asunto_motivo, texto_motivo, tipo_correo) VALUES
  (1, 'Falta pedido', 'Devolución factura @factura - @empresa', 'Les devolvemos la factura @factura. Motivo: @motivo. Indiquen el número de pedido.', 'devol_factura'),
  (2, 'Importe incorrecto', 'Devolución factura @factura', 'La factura @factura no coincide con el importe del pedido. Motivo: @motivo.', 'devol_factura'),
  (3, 'Pendiente de aprobar', 'Factura @factura de @empresa (@documento)', 'Tiene pendiente de aprobar la factura @factura. Motivo: @motivo.', 'comprador');

-- Buyers and the suppliers of the ERP.
INSERT IGNORE INTO lanrato.Compradores (Cp_comprador, Email) VALUES
  ('C01', 'comprador.uno@empresa.example'), ('C02', 'comprador.dos@empresa.example');
INSERT IGNORE INTO lanrato.BralaTro_Bancos_Sage (CodigoCuenta, Banco) VALUES
  ('572000001', 'BANCO UNO'), ('572000002', 'BANCO DOS');
INSERT IGNORE INTO murano.murano_Proveedores (CodigoEmpresa, CodigoProveedor, CifDni, RazonSocial, Domicilio, CodigoPostal, Municipio, Provincia) VALUES
  (1001, 'P001', 'B11111111', 'SUMINISTROS NORTE SL', 'C/ Mayor 1', '48001', 'Bilbao', 'Bizkaia'),
  (1001, 'P002', 'B22222222', 'TRANSPORTES SUR SA', 'Av. Sur 7', '41001', 'Sevilla', 'Sevilla'),
  (1001, 'P003', 'B33333333', 'PAPELERIA ESTE SL', 'C/ Este 3', '46001', 'Valencia', 'Valencia');

-- Payment items: pagarés (talones 5001 and 5002), a transfer of 2026-12-10 and a confirming of
-- 2026-12-11.
INSERT IGNORE INTO murano.murano_CarteraEfectos (NumeroEfecto, CodigoEmpresa, Ejercicio, Prevision, CodigoClienteProveedor, DocumentoConta, SuFacturaNo, ImportePendiente, ImporteEfecto, NumEfectoAgrupacion_, NumeroOrdenEfecto, ControlTalones, NumeroTalon, FechaVencimiento, FechaEmisionTalon, FechaAgrupacion, FechaRemesa, BancoRemesa) VALUES
  (1, 1001, 2026, 'P', 'P001', '260001', 'F-2026-001', 1210.00, 1210.00, 7001, 1, 0, 5001, '2027-01-15', '2026-12-01', NULL, NULL, NULL),
  (2, 1001, 2026, 'P', 'P002', '260002', '77', 1210.00, 1210.00, 7002, 1, 0, 5002, '2027-02-15', '2026-12-01', NULL, NULL, NULL),
  (3, 1001, 2026, 'P', 'P001', '260003', 'F-2026-002', 500.00, 500.00, 7003, 1, 0, NULL, '2026-12-10', NULL, NULL, '2026-12-10', '572000001'),
  (4, 1001, 2026, 'P', 'P003', '260004', 'PE-88', 300.00, 300.00, 7004, 1, 0, NULL, '2027-03-11', NULL, '2026-12-11', NULL, '572000002');

-- Orders and delivery notes of the ERP for the demo suppliers.
INSERT IGNORE INTO murano.murano_CabeceraPedidoProveedor (CodigoEmpresa, EjercicioPedido, NumeroPedido, CifDni, Estado, ObservacionesPedido, CP_Comprador) VALUES
  (1001, 2026, 5001, 'B11111111', 0, 'Material de oficina', 'C01'),
  (1001, 2026, 5002, 'B22222222', 0, 'Portes noviembre', 'C02');
INSERT IGNORE INTO murano.murano_LineasPedidoProveedor (EjercicioPedido, SeriePedido, NumeroPedido, Orden, CodigoProyecto, FechaRegistro, BaseImponible) VALUES
  (2026, '', 5001, 1, 'PRY001', '2026-10-20', 600.00),
  (2026, '', 5001, 2, 'PRY001', '2026-10-20', 400.00),
  (2026, '', 5002, 1, 'PRY002', '2026-10-25', 1000.00);
INSERT IGNORE INTO murano.murano_CabeceraAlbaranProveedor (IdAlbaranPro, CodigoEmpresa, EjercicioAlbaran, SerieAlbaran, NumeroAlbaran, SeriePedido, NumeroPedido, CifDni, SuAlbaranNo, StatusFacturado, StatusContabilizado, CP_FacturaProformaPendiente, ObservacionesFactura) VALUES
  ('ALB-6001', 1001, 2026, '', 6001, '', 5001, 'B11111111', 'AN-6001', 0, 0, NULL, NULL),
  ('ALB-6002', 1001, 2026, '', 6002, '', 5002, 'B22222222', 'AS-6002', 0, 0, NULL, NULL);
INSERT IGNORE INTO murano.murano_LineasAlbaranProveedor (SerieAlbaran, NumeroAlbaran, orden, SeriePedido, NumeroPedido, CodigoProyecto, BaseImponible) VALUES
  ('', 6001, 1, '', 5001, 'PRY001', 600.00),
  ('', 6001, 2, '', 5001, 'PRY001', 400.00),
  ('', 6002, 1, '', 5002, 'PRY002', 1000.00);
INSERT IGNORE INTO lanrato_motivos_respuesta_email (id_motivo, cod_motivo, asunto_motivo, texto_motivo, tipo_correo) VALUES
  (4, 'Sin albarán', 'Factura @factura de @empresa sin albarán', 'La factura @factura no tiene albarán de entrada. Motivo: @motivo.', 'comprador');
