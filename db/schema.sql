-- Esquema de la base del modulo ECOM (MariaDB): las tablas que usan las entidades y el SQL
-- del modulo, y las filas de referencia sin las que no corre ningun trabajo.

CREATE TABLE sucursal (
  id INT AUTO_INCREMENT PRIMARY KEY,
  entidad_id INT NOT NULL,
  nombre VARCHAR(100) NOT NULL DEFAULT ''
);

CREATE TABLE entidad (
  id INT AUTO_INCREMENT PRIMARY KEY,
  apellido VARCHAR(100) NOT NULL DEFAULT '',
  nombre VARCHAR(100) NOT NULL DEFAULT '',
  tipo_documento VARCHAR(10) NOT NULL DEFAULT '',
  nro_documento BIGINT NOT NULL DEFAULT 0,
  cuil VARCHAR(13) NULL,
  sexo VARCHAR(10) NULL,
  KEY (nro_documento)
);

CREATE TABLE entidad_caracteristica (
  id INT AUTO_INCREMENT PRIMARY KEY,
  entidad_id INT NOT NULL,
  caracteristica VARCHAR(60) NOT NULL,
  valor VARCHAR(200) NOT NULL DEFAULT '',
  UNIQUE KEY (entidad_id, caracteristica)
);

CREATE TABLE cliente (
  id INT AUTO_INCREMENT PRIMARY KEY,
  entidad_id INT NOT NULL
);

CREATE TABLE cliente_asociado (
  id INT AUTO_INCREMENT PRIMARY KEY,
  entidad_id INT NOT NULL,
  jurisdiccion VARCHAR(100) NOT NULL DEFAULT ''
);

CREATE TABLE proveedor (
  id INT AUTO_INCREMENT PRIMARY KEY,
  entidad_id INT NOT NULL DEFAULT 0,
  legajo INT NOT NULL DEFAULT 0
);

CREATE TABLE parametro (
  nombre VARCHAR(60) PRIMARY KEY,
  valor VARCHAR(500) NOT NULL DEFAULT '',
  descripcion VARCHAR(500) NOT NULL DEFAULT '',
  sucursal_id INT NOT NULL DEFAULT 0,
  acceso INT NOT NULL DEFAULT 0,
  grupo VARCHAR(60) NOT NULL DEFAULT ''
);

CREATE TABLE log (
  id INT AUTO_INCREMENT PRIMARY KEY,
  fecha DATETIME NOT NULL,
  usuario_id INT NOT NULL DEFAULT 0,
  tipo VARCHAR(60) NOT NULL DEFAULT '',
  tabla VARCHAR(60) NOT NULL DEFAULT '',
  descripcion VARCHAR(1000) NOT NULL DEFAULT ''
);

CREATE TABLE factura (
  id INT AUTO_INCREMENT PRIMARY KEY,
  nro_factura VARCHAR(30) NOT NULL DEFAULT '',
  tipo_factura VARCHAR(30) NOT NULL DEFAULT '',
  anulado TINYINT NOT NULL DEFAULT 0,
  entidad_id INT NOT NULL DEFAULT 0,
  sucursal_id INT NOT NULL DEFAULT 0,
  proveedor_id INT NOT NULL DEFAULT 0,
  proceso_id INT NOT NULL DEFAULT 0
);

CREATE TABLE pago (
  id INT AUTO_INCREMENT PRIMARY KEY,
  factura_id INT NOT NULL,
  importe DECIMAL(14,2) NOT NULL DEFAULT 0
);

CREATE TABLE pago_cta_cte (
  id INT AUTO_INCREMENT PRIMARY KEY,
  pago_id INT NOT NULL,
  cuotas INT NOT NULL,
  vencimiento DATE NOT NULL
);

CREATE TABLE ecom_alta (
  id INT AUTO_INCREMENT PRIMARY KEY,
  factura_id INT NOT NULL DEFAULT 0,
  proceso_id INT NOT NULL DEFAULT 0,
  entidad_id INT NOT NULL DEFAULT 0,
  dni INT NOT NULL,
  tipo_doc INT NOT NULL,
  jurisdiccion VARCHAR(10) NOT NULL DEFAULT '',
  nya VARCHAR(100) NOT NULL DEFAULT '',
  concepto VARCHAR(10) NOT NULL DEFAULT '',
  proveedor VARCHAR(10) NOT NULL DEFAULT '',
  comprobante VARCHAR(20) NOT NULL DEFAULT '',
  descripcion VARCHAR(100) NOT NULL DEFAULT '',
  nro_cuotas INT NOT NULL DEFAULT 0,
  vencimiento DATE NOT NULL,
  entero INT NOT NULL DEFAULT 0,
  deci CHAR(2) NOT NULL DEFAULT '00',
  estado VARCHAR(20) NOT NULL DEFAULT 'PENDIENTE',
  respuesta TEXT NULL,
  usuario_id INT NOT NULL DEFAULT 0,
  fecha_alta TIMESTAMP NOT NULL DEFAULT CURRENT_TIMESTAMP,
  fecha_resultado DATETIME NULL,
  KEY (factura_id),
  KEY (dni, comprobante, proveedor)
);

CREATE TABLE ecom_sume_linea (
  id INT AUTO_INCREMENT PRIMARY KEY,
  archivo VARCHAR(100) NOT NULL,
  generado DATETIME NOT NULL,
  ecom_alta_id INT NOT NULL,
  nro_servicio BIGINT NOT NULL,
  entidad_ecom VARCHAR(10) NOT NULL DEFAULT '',
  tipo_servicio INT NOT NULL DEFAULT 0,
  cuil VARCHAR(11) NOT NULL DEFAULT '',
  cuil_calculado TINYINT NOT NULL DEFAULT 0,
  jurisdiccion VARCHAR(4) NOT NULL DEFAULT '',
  importe DECIMAL(14,2) NOT NULL DEFAULT 0,
  cuotas INT NOT NULL DEFAULT 0,
  descripcion VARCHAR(50) NOT NULL DEFAULT '',
  usuario_id INT NOT NULL DEFAULT 0,
  resultado VARCHAR(20) NOT NULL DEFAULT '',
  respuesta VARCHAR(900) NOT NULL DEFAULT '',
  fecha_respuesta DATETIME NULL,
  UNIQUE KEY (nro_servicio),
  KEY (archivo),
  KEY (ecom_alta_id)
);

CREATE TABLE proceso (
  id INT AUTO_INCREMENT PRIMARY KEY,
  tipo VARCHAR(60) NOT NULL,
  descripcion VARCHAR(200) NOT NULL DEFAULT '',
  fecha DATETIME NOT NULL,
  fecha_operacion DATE NOT NULL,
  observacion VARCHAR(500) NOT NULL DEFAULT '',
  usuario_id INT NOT NULL DEFAULT 0,
  sucursal_id INT NOT NULL DEFAULT 0
);

CREATE TABLE cuenta (
  id INT PRIMARY KEY,
  nombre VARCHAR(100) NOT NULL DEFAULT '',
  madre_id INT NOT NULL DEFAULT 0
);

CREATE TABLE forma_pago (
  id INT AUTO_INCREMENT PRIMARY KEY,
  tipo VARCHAR(60) NOT NULL,
  cuenta_id INT NOT NULL
);

CREATE TABLE moneda (
  id INT AUTO_INCREMENT PRIMARY KEY,
  nombre VARCHAR(60) NOT NULL
);

CREATE TABLE libro_diario (
  id INT AUTO_INCREMENT PRIMARY KEY,
  proceso_id INT NOT NULL,
  cuenta_id INT NOT NULL,
  debe DECIMAL(14,2) NOT NULL DEFAULT 0,
  haber DECIMAL(14,2) NOT NULL DEFAULT 0,
  entidad_id INT NOT NULL DEFAULT 0,
  vencimiento DATE NOT NULL,
  comprobante VARCHAR(30) NOT NULL DEFAULT '',
  cuota INT NOT NULL DEFAULT 0,
  cuotas INT NOT NULL DEFAULT 0,
  moneda_id INT NOT NULL DEFAULT 0,
  sucursal_id INT NOT NULL DEFAULT 0,
  conciliado TINYINT NOT NULL DEFAULT 0,
  KEY (entidad_id, cuenta_id)
);

CREATE TABLE archivo_procesado (
  id INT AUTO_INCREMENT PRIMARY KEY,
  proceso_id INT NOT NULL,
  origen VARCHAR(30) NOT NULL,
  tipo VARCHAR(30) NOT NULL,
  archivo VARCHAR(255) NOT NULL,
  fecha DATETIME NOT NULL
);

CREATE TABLE archivo_procesado_linea (
  id INT AUTO_INCREMENT PRIMARY KEY,
  archivo_procesado_id INT NOT NULL,
  cliente_id INT NOT NULL DEFAULT 0,
  correcto TINYINT NOT NULL DEFAULT 0,
  importe DECIMAL(14,2) NOT NULL DEFAULT 0,
  mensaje VARCHAR(500) NOT NULL DEFAULT '',
  datos VARCHAR(500) NOT NULL DEFAULT ''
);

-- La mutual (empresa recaudadora), su sucursal y el usuario de la sesion (App.config).
INSERT INTO entidad (id, apellido, nombre) VALUES (1, 'MUTUAL', ''), (2, '', 'ADMINISTRADOR');
INSERT INTO sucursal (id, entidad_id, nombre) VALUES (1, 1, 'CASA CENTRAL');
INSERT INTO moneda (id, nombre) VALUES (1, 'PESOS');
-- Cuentas corrientes (madre 11410000) y la cuenta del descuento de haberes de ECOM.
INSERT INTO cuenta (id, nombre, madre_id) VALUES
  (11410000, 'CREDITOS POR CUENTAS CORRIENTES', 0),
  (11410001, 'CTA CTE ASOCIADOS', 11410000),
  (11410002, 'CTA CTE CUOTA SOCIAL', 11410000),
  (11410003, 'CTA CTE SERVICIOS', 11410000),
  (11410004, 'CTA CTE PRESTAMOS', 11410000),
  (11410005, 'CTA CTE ORDENES DE BENEFICIO', 11410000),
  (11430201, 'DESCUENTO DE HABERES ECOM', 0);
INSERT INTO forma_pago (id, tipo, cuenta_id) VALUES (1, 'CTA CTE', 11410001);
