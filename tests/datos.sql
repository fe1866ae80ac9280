-- Test helpers, loaded after db/esquema.sql and db/ejemplo.sql: the tests make their own documents
-- by copying an example one (1 the invoice, 2 the credit note) through these procedures.
USE dms_smd_pos;
DELIMITER //
-- Copies document modelo, with its lines, as document nuevo (numero = nuevo), registered in state
-- estado; returns the id of its documentos_electronicos row.
CREATE PROCEDURE prueba_documento(nuevo INT, modelo INT, estado INT)
BEGIN
  DELETE FROM xs_documentos WHERE id = nuevo;
  DELETE FROM xs_documentos_lin WHERE id_documento = nuevo;
  DELETE FROM DB_DMS_FACTURACIONELECTRONICA.documentos_electronicos WHERE id_documentos = nuevo;
  CREATE TEMPORARY TABLE c AS SELECT * FROM xs_documentos WHERE id = modelo;
  UPDATE c SET id = nuevo, numero = nuevo;
  INSERT INTO xs_documentos SELECT * FROM c;
  DROP TEMPORARY TABLE c;
  CREATE TEMPORARY TABLE l AS SELECT * FROM xs_documentos_lin WHERE id_documento = modelo;
  UPDATE l SET id_documento = nuevo;
  INSERT INTO xs_documentos_lin SELECT * FROM l;
  DROP TEMPORARY TABLE l;
  INSERT INTO DB_DMS_FACTURACIONELECTRONICA.documentos_electronicos (id_documentos, base_datos, id_estado)
  VALUES (nuevo, 'dms_smd_pos', estado);
  SELECT LAST_INSERT_ID() AS id;
END //
-- Sets one column of document id to valor (NULL allowed).
CREATE PROCEDURE prueba_cambiar(id INT, campo VARCHAR(64), valor VARCHAR(200))
BEGIN
  SET @sql = CONCAT('UPDATE xs_documentos SET `', REPLACE(campo, '`', ''), '` = ? WHERE id = ?');
  SET @valor = valor, @id = id;
  PREPARE s FROM @sql;
  EXECUTE s USING @valor, @id;
  DEALLOCATE PREPARE s;
END //
-- The state of document id's row and its log, newest first.
CREATE PROCEDURE prueba_estado(id INT)
BEGIN
  SELECT e.id, e.id_estado, e.id_proceso, e.numero_autorizacion, dt.notas
    FROM DB_DMS_FACTURACIONELECTRONICA.documentos_electronicos e
    LEFT JOIN DB_DMS_FACTURACIONELECTRONICA.documentos_electronicos_det dt ON dt.id_documentos_electronicos = e.id
   WHERE e.id_documentos = id
   ORDER BY dt.id DESC;
END //
DELIMITER ;
DELIMITER //
-- Adds a log row to document id's documentos_electronicos row.
CREATE PROCEDURE prueba_nota(id INT, notas TEXT)
BEGIN
  INSERT INTO DB_DMS_FACTURACIONELECTRONICA.documentos_electronicos_det (id_documentos_electronicos, fecha, notas)
  SELECT e.id, NOW(), notas FROM DB_DMS_FACTURACIONELECTRONICA.documentos_electronicos e WHERE e.id_documentos = id;
END //
DELIMITER ;
