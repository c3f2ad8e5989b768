CREATE TABLE clientes (id INTEGER, nombre TEXT, ciudad TEXT, notas TEXT);
INSERT INTO clientes VALUES (1, 'Ana', 'Lima', NULL), (2, 'Juan', 'Quito', NULL);
CREATE TABLE proveedores (id INTEGER, contacto TEXT);
INSERT INTO proveedores VALUES (1, 'Mariana');
CREATE TABLE productos (id INTEGER, precio REAL);
INSERT INTO productos VALUES (1, 9.5);
CREATE VIEW vista_clientes AS SELECT nombre FROM clientes;
