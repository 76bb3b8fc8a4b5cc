-- Data of the bill-payment service stand-in (PagosServicios.cs): the services it collects for (one
-- SKU each), the bank accounts that take the deposits, the deposits reported (confirmado = 1 once the
-- money is seen) and the payments made. The points of sale are those of the recharge service.
CREATE TABLE productos (producto TEXT, sku TEXT PRIMARY KEY, monto REAL);
CREATE TABLE cuentas (banco TEXT, cuenta TEXT, titular TEXT);
CREATE TABLE depositos (id INTEGER PRIMARY KEY, idpos TEXT, monto REAL, banco TEXT, cuenta TEXT, referencia TEXT,
    mensaje TEXT, fecha TEXT, reportado TEXT, confirmado INTEGER DEFAULT 0);
CREATE TABLE operaciones (folio INTEGER PRIMARY KEY, idpos TEXT, producto TEXT, sku TEXT, monto REAL,
    numero TEXT, usuario TEXT, fecha TEXT, hora TEXT, venta INTEGER);

INSERT INTO productos (producto, sku) VALUES ('LUZ', 'SRV-LUZ'), ('AGUA', 'SRV-AGUA'), ('TELEFONO', 'SRV-TEL');
INSERT INTO cuentas VALUES ('BANCO UNO', '5555000011', 'Pagos del Centro SA de CV'), ('BANCO TRES', '7777000022', 'Pagos del Centro SA de CV');
