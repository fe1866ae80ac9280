-- Example rows to try both programs: a company, a client, a warehouse, the document types, one
-- invoice and one credit note with their lines, both registered as pending. The company's logo is
-- db/logos/Logo_900123456.png. The serial is an example, not a licence.
USE dms_smd_pos;
INSERT INTO xs_empresa VALUES ('900123456', 7, 31, 1, 2, 'Comercial Ejemplo', 'Antioquia', 'Medellin', 'Calle 10 # 20-30',
  '6045551234', 'facturas@ejemplo.com', 'www.ejemplo.com', 'CO', 'Comercial Ejemplo SAS', '', '', '', '', '48', '05001', '05',
  '050001', '01', 'O-13|O-15', 'SERIAL-DE-EJEMPLO', 'clientes@ejemplo.com');
INSERT INTO xs_terceros VALUES (1, '800555444', 'Cliente Ejemplo Ltda', 3, 31, 1, 2, 'Cliente Ejemplo', 'Antioquia', 'Medellin',
  'Carrera 5 # 6-7', '6045550000', 'correo-no-valido', '', 'CO', '', '', '', '', '48', '05001', '05', '050001', '01');
INSERT INTO xs_bodegas VALUES (1, 'Principal');
INSERT INTO xs_tipo_transaccion VALUES ('FV', 'Factura de venta'), ('NC', 'Nota credito');
INSERT INTO xs_documentos VALUES
  (1, 'FV', 1001, 0, '800555444', 1, 1, '2024-09-15 10:00:00', 119000.00, 1, '', '18760000001', 'FE', '2024-10-15', '', '',
   'Factura de ejemplo', 'COP', NULL, 10, NULL, 100000.00, 100000.00, 0, 19000.00, 0, 0, 0, 0, 119000.00, 1, 1, 30,
   'Banco|Cuenta 123', 'Vendedor|Ana', 'Caja|1'),
  (2, 'NC', 2001, 2, '800555444', 1, 1, '2024-09-20 11:30:00', 59500.00, 1, 'FE1001', '18760000001', 'NC', '2024-09-15', '',
   'cufe-de-la-factura-1001', 'Devolucion parcial', 'COP', '2', 20, '2024-09-15', 50000.00, 50000.00, 0, 9500.00, 0, 0, 0, 0,
   59500.00, 1, 1, 30, 'Banco|Cuenta 123', 'Vendedor|Ana', 'Caja|1');
INSERT INTO xs_documentos_lin VALUES
  (1, 1, 'P001', 'Producto uno', 'Producto de ejemplo', 2, 50000.00, 100000.00, 0, 0, 0, 0, 19000.00, 19.00, 0, 0, '94', 0, 0, 0, 0),
  (2, 1, 'P001', 'Producto uno', 'Devolucion de una unidad', 1, 50000.00, 50000.00, 0, 0, 0, 0, 9500.00, 19.00, 0, 0, '94', 0, 0, 0, 0);
INSERT INTO DB_DMS_FACTURACIONELECTRONICA.documentos_electronicos (id_documentos, base_datos, id_estado) VALUES
  (1, 'dms_smd_pos', 0), (2, 'dms_smd_pos', 0);
