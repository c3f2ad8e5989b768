-- Sample data for the SQL Server stand-in: three tables and one view, and one table owned by ventas.
CREATE TABLE clientes (id INTEGER, nombre TEXT, ciudad TEXT, telefono TEXT);
INSERT INTO clientes VALUES (1, 'Ana Pérez', 'Lima', '555-0101'), (2, 'Juan Soto', 'Quito', NULL), (3, 'Luis Vega', 'Santiago', '555-0103');
CREATE TABLE productos (id INTEGER, nombre TEXT, precio REAL);
INSERT INTO productos VALUES (1, 'Manzana', 1.25), (2, 'Pan', 0.8), (3, 'Leche', 1.1);
CREATE TABLE pedidos (id INTEGER, cliente_id INTEGER, producto_id INTEGER, cantidad INTEGER, nota TEXT);
INSERT INTO pedidos VALUES (1, 1, 1, 6, 'Entregar en Lima'), (2, 2, 2, 2, NULL), (3, 3, 3, 1, 'Pagado');
CREATE VIEW vista_pedidos AS
  SELECT p.id, c.nombre AS cliente, r.nombre AS producto, p.cantidad
  FROM pedidos p JOIN clientes c ON c.id = p.cliente_id JOIN productos r ON r.id = p.producto_id;
ATTACH ':memory:' AS ventas;
CREATE TABLE ventas.facturas (id INTEGER, cliente TEXT, total REAL);
INSERT INTO ventas.facturas VALUES (1, 'Ana Pérez', 7.5), (2, 'Luis Vega', 1.1);
