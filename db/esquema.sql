-- The two databases that the programs use, in MariaDB's dialect (the SQL Server stand-in in
-- stubs/SqlServerTds hands every statement to MariaDB). Loading this file again starts them empty.
DROP DATABASE IF EXISTS dms_smd_pos;
DROP DATABASE IF EXISTS DB_DMS_FACTURACIONELECTRONICA;
CREATE DATABASE dms_smd_pos CHARACTER SET utf8mb4;
CREATE DATABASE DB_DMS_FACTURACIONELECTRONICA CHARACTER SET utf8mb4;
CREATE USER IF NOT EXISTS 'facturacion'@'%' IDENTIFIED BY 'facturacion';
GRANT ALL ON dms_smd_pos.* TO 'facturacion'@'%';
GRANT ALL ON DB_DMS_FACTURACIONELECTRONICA.* TO 'facturacion'@'%';

USE DB_DMS_FACTURACIONELECTRONICA;

-- One row a document sent or to send; id is the CodigoRegistro that the provider answers with.
CREATE TABLE documentos_electronicos (
  id INT AUTO_INCREMENT PRIMARY KEY,
  id_documentos INT NOT NULL,
  base_datos VARCHAR(100) NOT NULL,
  id_estado INT NOT NULL DEFAULT 0,
  id_proceso INT NULL,
  numero_autorizacion VARCHAR(200) NULL
);

-- The log of each document.
CREATE TABLE documentos_electronicos_det (
  id INT AUTO_INCREMENT PRIMARY KEY,
  id_documentos_electronicos INT NOT NULL,
  fecha DATETIME NOT NULL,
  notas TEXT NULL
);

DELIMITER //
-- Records one answer: the state, and the process and cufe where given, then a log row.
CREATE PROCEDURE sp_fe_factura_confirmacion(id INT, id_estado INT, id_proceso INT, fecha DATETIME, notas TEXT, cufe VARCHAR(200))
BEGIN
  UPDATE documentos_electronicos e
     SET e.id_estado = id_estado,
         e.id_proceso = IFNULL(id_proceso, e.id_proceso),
         e.numero_autorizacion = IFNULL(cufe, e.numero_autorizacion)
   WHERE e.id = id;
  INSERT INTO documentos_electronicos_det (id_documentos_electronicos, fecha, notas) VALUES (id, fecha, notas);
END //
DELIMITER ;

USE dms_smd_pos;

-- The issuer: one row.
CREATE TABLE xs_empresa (
  Facturador_Identificacion VARCHAR(20) NOT NULL,
  Facturador_IdentificacionDv INT NOT NULL,
  Facturador_TipoIdentificacion INT NOT NULL,
  Facturador_TipoPersona INT NOT NULL,
  Facturador_Regimen INT NOT NULL,
  Facturador_NombreComercial VARCHAR(200),
  Facturador_Departamento VARCHAR(100),
  Facturador_Ciudad VARCHAR(100),
  Facturador_Direccion VARCHAR(200),
  Facturador_Telefono VARCHAR(50),
  Facturador_Email VARCHAR(200),
  Facturador_PaginaWeb VARCHAR(200),
  Facturador_CodigoPais VARCHAR(10),
  Facturador_RazonSocial VARCHAR(200),
  Facturador_PrimerApellido VARCHAR(100),
  Facturador_SegundoApellido VARCHAR(100),
  Facturador_PrimerNombre VARCHAR(100),
  Facturador_SegundoNombre VARCHAR(100),
  Facturador_RegimenFiscal VARCHAR(20),
  Facturador_CodigoCiudad VARCHAR(20),
  Facturador_CodigoDepartamento VARCHAR(20),
  Facturador_CodigoPostal VARCHAR(20),
  Facturador_CodigoTributo VARCHAR(20),
  Facturador_Responsabilidades VARCHAR(200),
  NumeroSerialHGI VARCHAR(100),
  Email_default_cliente VARCHAR(200)
);

CREATE TABLE xs_terceros (
  id INT PRIMARY KEY,
  nit VARCHAR(20) NOT NULL,
  nombres VARCHAR(200) NOT NULL,
  Cliente_IdentificacionDv INT NOT NULL,
  Cliente_TipoIdentificacion INT NOT NULL,
  Cliente_TipoPersona INT NOT NULL,
  Cliente_Regimen INT NOT NULL,
  Cliente_NombreComercial VARCHAR(200),
  Cliente_Departamento VARCHAR(100),
  Cliente_Ciudad VARCHAR(100),
  Cliente_Direccion VARCHAR(200),
  Cliente_Telefono VARCHAR(50),
  Cliente_Email VARCHAR(200),
  Cliente_PaginaWeb VARCHAR(200),
  Cliente_CodigoPais VARCHAR(10),
  Cliente_PrimerApellido VARCHAR(100),
  Cliente_SegundoApellido VARCHAR(100),
  Cliente_PrimerNombre VARCHAR(100),
  Cliente_SegundoNombre VARCHAR(100),
  Cliente_RegimenFiscal VARCHAR(20),
  Cliente_CodigoCiudad VARCHAR(20),
  Cliente_CodigoDepartamento VARCHAR(20),
  Cliente_CodigoPostal VARCHAR(20),
  Cliente_CodigoTributo VARCHAR(20)
);

CREATE TABLE xs_bodegas (
  bodega INT PRIMARY KEY,
  descripcion VARCHAR(100) NOT NULL
);

CREATE TABLE xs_tipo_transaccion (
  tipo VARCHAR(10) PRIMARY KEY,
  descripcion VARCHAR(100) NOT NULL
);

-- sw: 0 or 1 an invoice, 2 a credit note. Campo2 to Campo4 read "Descripcion|Valor".
CREATE TABLE xs_documentos (
  id INT PRIMARY KEY,
  tipo VARCHAR(10) NOT NULL,
  numero BIGINT NOT NULL,
  sw INT NOT NULL,
  nit VARCHAR(20) NOT NULL,
  id_cot_cliente INT NOT NULL,
  bodega INT NOT NULL,
  fecha DATETIME NOT NULL,
  valor_total DECIMAL(18,2) NOT NULL,
  anulado INT NOT NULL DEFAULT 1,
  documentoRef VARCHAR(50),
  NumeroResolucion VARCHAR(50),
  Prefijo VARCHAR(10),
  FechaVence DATETIME,
  Cufe VARCHAR(200),
  CufeFactura VARCHAR(200),
  Nota VARCHAR(500),
  Moneda VARCHAR(10),
  Concepto VARCHAR(10),
  TipoOperacion INT,
  FechaFinFactura DATETIME,
  Valor DECIMAL(18,2),
  ValorSubtotal DECIMAL(18,2),
  ValorDescuento DECIMAL(18,2),
  ValorIva DECIMAL(18,2),
  ValorReteIva DECIMAL(18,2),
  ValorImpuestoConsumo DECIMAL(18,2),
  ValorReteFuente DECIMAL(18,2),
  ValorReteIca DECIMAL(18,2),
  Neto DECIMAL(18,2),
  Formato_Codigo INT,
  FormaPago INT,
  TerminoPago INT,
  Campo2 VARCHAR(200),
  Campo3 VARCHAR(200),
  Campo4 VARCHAR(200)
);

CREATE TABLE xs_documentos_lin (
  id_documento INT NOT NULL,
  Codigo INT NOT NULL,
  ProductoCodigo VARCHAR(50),
  ProductoNombre VARCHAR(200),
  ProductoDescripcion VARCHAR(500),
  Cantidad DECIMAL(18,4),
  ValorUnitario DECIMAL(18,2),
  ValorSubtotal DECIMAL(18,2),
  ValorImpuestoConsumo DECIMAL(18,2),
  ImpoConsumoPorcentaje DECIMAL(9,2),
  ValorImpuestoConsumo2 DECIMAL(18,2),
  ImpoConsumo2Porcentaje DECIMAL(9,2),
  IvaValor DECIMAL(18,2),
  IvaPorcentaje DECIMAL(9,2),
  DescuentoValor DECIMAL(18,2),
  DescuentoPorcentaje DECIMAL(9,2),
  UnidadCodigo VARCHAR(10),
  ReteFuenteValor DECIMAL(18,2),
  ReteFuentePorcentaje DECIMAL(9,2),
  ReteIcaValor DECIMAL(18,2),
  ReteIcaPorcentaje DECIMAL(9,2),
  PRIMARY KEY (id_documento, Codigo)
);

-- Every state that documentos_electronicos.id_estado takes: the window's (0, -1), the generator's
-- error (6) and the answers of the provider's stand-in (1, 2).
CREATE TABLE fac_estado (
  id INT PRIMARY KEY,
  descripcion VARCHAR(50) NOT NULL
);
INSERT INTO fac_estado VALUES (-1, 'Reenvio masivo'), (0, 'Pendiente'), (1, 'Aceptado'), (2, 'Rechazado'), (6, 'Error');
CREATE VIEW v_fac_estado AS SELECT id, descripcion FROM fac_estado;

DELIMITER //
-- TranSQL 1: the header rows of the documents registered for this database: ids '0' the pending
-- ones, '-1' those marked by the bulk resend, else a comma-separated list of document ids.
-- TranSQL 2: the lines of document ids.
CREATE PROCEDURE sp_fe_facturaElectronica(TranSQL INT, ids VARCHAR(4000))
BEGIN
  IF TranSQL = 1 THEN
    SELECT d.id, d.sw, e.id AS CodigoRegistro, d.numero AS Documento, d.fecha AS Fecha, d.valor_total AS Total,
           d.documentoRef, d.NumeroResolucion, d.Prefijo, d.FechaVence, d.Cufe, d.CufeFactura, d.Nota, d.Moneda,
           d.Concepto, d.TipoOperacion, d.FechaFinFactura, d.Valor, d.ValorSubtotal, d.ValorDescuento, d.ValorIva,
           d.ValorReteIva, d.ValorImpuestoConsumo, d.ValorReteFuente, d.ValorReteIca, d.Neto, d.Formato_Codigo,
           d.FormaPago, d.TerminoPago, d.Campo2, d.Campo3, d.Campo4, em.*,
           t.nit AS Cliente_Identificacion, t.nombres AS Cliente_RazonSocial, t.Cliente_IdentificacionDv,
           t.Cliente_TipoIdentificacion, t.Cliente_TipoPersona, t.Cliente_Regimen, t.Cliente_NombreComercial,
           t.Cliente_Departamento, t.Cliente_Ciudad, t.Cliente_Direccion, t.Cliente_Telefono, t.Cliente_Email,
           t.Cliente_PaginaWeb, t.Cliente_CodigoPais, t.Cliente_PrimerApellido, t.Cliente_SegundoApellido,
           t.Cliente_PrimerNombre, t.Cliente_SegundoNombre, t.Cliente_RegimenFiscal, t.Cliente_CodigoCiudad,
           t.Cliente_CodigoDepartamento, t.Cliente_CodigoPostal, t.Cliente_CodigoTributo
      FROM xs_documentos d
      JOIN xs_terceros t ON t.nit = d.nit AND t.id = d.id_cot_cliente
      JOIN xs_empresa em
      JOIN DB_DMS_FACTURACIONELECTRONICA.documentos_electronicos e ON e.id_documentos = d.id AND e.base_datos = DATABASE()
     WHERE (ids = '0' AND e.id_estado = 0) OR (ids = '-1' AND e.id_estado = -1)
        OR (ids NOT IN ('0', '-1') AND FIND_IN_SET(d.id, ids))
     ORDER BY d.id;
  ELSE
    SELECT * FROM xs_documentos_lin l WHERE l.id_documento = ids ORDER BY l.Codigo;
  END IF;
END //
DELIMITER ;
