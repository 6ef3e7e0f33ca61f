-- Schema of the program's own database `intranet` (MariaDB/MySQL). Safe to run again.
CREATE DATABASE IF NOT EXISTS intranet CHARACTER SET utf8mb4 COLLATE utf8mb4_general_ci;
USE intranet;

CREATE TABLE IF NOT EXISTS empleados (
  cod_empleado INT NOT NULL PRIMARY KEY,
  email VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS permissions (
  id INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  slug VARCHAR(100) NOT NULL
);

CREATE TABLE IF NOT EXISTS permission_user (
  user_id INT NOT NULL,
  permission_id INT NOT NULL,
  PRIMARY KEY (user_id, permission_id)
);

CREATE TABLE IF NOT EXISTS permission_role (
  role_id INT NOT NULL,
  permission_id INT NOT NULL,
  PRIMARY KEY (role_id, permission_id)
);

CREATE TABLE IF NOT EXISTS role_user (
  user_id INT NOT NULL,
  role_id INT NOT NULL,
  PRIMARY KEY (user_id, role_id)
);

CREATE TABLE IF NOT EXISTS gstpr_acceso (
  id_acceso INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  usuario INT,
  fecha_acceso DATETIME,
  fecha_salida DATETIME
);

CREATE TABLE IF NOT EXISTS lanrato_configuracion (
  id_cuenta_mail_solvirel INT NOT NULL PRIMARY KEY,
  cuenta_mail_solvirel VARCHAR(255),
  ruta_destino_ficheros VARCHAR(255),
  ruta_previsualizar VARCHAR(255),
  ruta_ficheros_historicos VARCHAR(255),
  f_eliminar DATETIME
);

CREATE TABLE IF NOT EXISTS lanrato_password (
  id_password INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  password VARCHAR(255),
  id_cuenta_mail_solvirel INT,
  e_crear INT,
  f_crear DATETIME,
  f_eliminar DATETIME,
  e_eliminar INT
);

CREATE TABLE IF NOT EXISTS lanrato_uids_email_descargados (
  id_list_uid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  cod_list_uid VARCHAR(255),
  from_ VARCHAR(500),
  from_limpio VARCHAR(255),
  f_mail DATETIME,
  is_completo INT,
  e_crear INT,
  f_crear DATETIME,
  f_eliminar DATETIME,
  e_eliminar INT
);

CREATE TABLE IF NOT EXISTS lanrato_uids_email_no_descargados (
  id_list_uid INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  cod_list_uid VARCHAR(255),
  from_ VARCHAR(500),
  from_limpio VARCHAR(255),
  f_mail DATETIME,
  is_completo INT,
  e_crear INT,
  f_crear DATETIME
);

CREATE TABLE IF NOT EXISTS lanrato_uids_email_hash_files (
  id_hash_file INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  hash_file VARCHAR(64),
  id_list_uid INT,
  nombre_file VARCHAR(500),
  e_crear INT,
  f_crear DATETIME,
  ACCOUNTING$DOCUMENTREFNUMBER VARCHAR(100),
  ID_DOC VARCHAR(100)
);

CREATE TABLE IF NOT EXISTS lanrato_motivos_respuesta_email (
  id_motivo INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  cod_motivo VARCHAR(255),
  asunto_motivo VARCHAR(500),
  texto_motivo TEXT,
  tipo_correo VARCHAR(50),
  f_eliminar DATETIME
);

CREATE TABLE IF NOT EXISTS lanrato_respuesta_email (
  id_respuesta_email INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  id_list_uid INT,
  id_motivo INT,
  asunto VARCHAR(500),
  texto TEXT,
  documento VARCHAR(100),
  para VARCHAR(1000),
  concopia TEXT,
  adjuntos TEXT,
  enviado INT,
  e_crear INT,
  f_crear DATETIME,
  f_eliminar DATETIME
);

CREATE TABLE IF NOT EXISTS lanrato_matching_bills_configuracion (
  id_matching INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  filtro_ejecutar INT,
  consulta_sql TEXT,
  ruta_ficheros_historicos VARCHAR(500),
  valor_inicio_fichero_qdoc VARCHAR(500),
  valor_fin_fichero_qdoc VARCHAR(500),
  campo_origen_programa VARCHAR(255),
  f_eliminar DATETIME
);

CREATE TABLE IF NOT EXISTS lanrato_matching_bills_updates_ejecutados (
  id_update INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  resultado TEXT,
  sql_ TEXT,
  e_crear INT,
  f_crear DATETIME
);

CREATE TABLE IF NOT EXISTS lanrato_proveedores (
  id_proveedor INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  cif VARCHAR(20),
  nombre VARCHAR(255),
  e_mail VARCHAR(500),
  is_habitual INT,
  e_crear INT,
  f_crear DATETIME,
  f_eliminar DATETIME,
  e_eliminar INT
);

CREATE TABLE IF NOT EXISTS lanrato_temporal_ixteria (
  id_doc VARCHAR(100),
  id_general_index VARCHAR(100),
  casar_proyecto VARCHAR(100),
  f_eliminar DATETIME
);

CREATE TABLE IF NOT EXISTS asuntos_odoo (
  cod_asunto VARCHAR(50) NOT NULL PRIMARY KEY,
  nombre_asunto VARCHAR(255)
);

CREATE TABLE IF NOT EXISTS cptcn_log (
  id_log INT NOT NULL AUTO_INCREMENT PRIMARY KEY,
  descripcion TEXT,
  ex TEXT,
  e_crear INT,
  f_crear DATETIME
);
