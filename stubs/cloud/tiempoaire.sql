-- Data of the recharge service stand-in (TiempoAire.cs): the points of sale it registers, the
-- carriers and amounts it sells, the bank accounts that take the deposits, the deposits reported
-- (confirmado = 1 once the money is seen: the service's staff set it) and the top-ups made.
-- A point of sale's balance is its confirmed deposits less its top-ups.
CREATE TABLE consecutivos (dato TEXT PRIMARY KEY, consec INTEGER);
CREATE TABLE pdv (idpos TEXT PRIMARY KEY, pin INTEGER, nombre TEXT, direccion TEXT, ciudad TEXT, estado TEXT,
    telefono TEXT, correo TEXT, cadena TEXT, giro TEXT, negocio TEXT, publicidad INTEGER, celular TEXT,
    notificacion INTEGER, montonotificacion REAL, alta TEXT);
CREATE TABLE productos (producto TEXT, sku TEXT PRIMARY KEY, monto REAL);
CREATE TABLE cuentas (banco TEXT, cuenta TEXT, titular TEXT);
CREATE TABLE depositos (id INTEGER PRIMARY KEY, idpos TEXT, monto REAL, banco TEXT, cuenta TEXT, referencia TEXT,
    mensaje TEXT, fecha TEXT, reportado TEXT, confirmado INTEGER DEFAULT 0);
CREATE TABLE operaciones (folio INTEGER PRIMARY KEY, idpos TEXT, producto TEXT, sku TEXT, monto REAL,
    numero TEXT, usuario TEXT, fecha TEXT, hora TEXT, venta INTEGER);

INSERT INTO productos VALUES ('CELULAR NORTE', 'CN020', 20), ('CELULAR NORTE', 'CN050', 50), ('CELULAR NORTE', 'CN100', 100),
    ('CELULAR SUR', 'CS030', 30), ('CELULAR SUR', 'CS100', 100), ('CELULAR SUR', 'CS200', 200);
INSERT INTO cuentas VALUES ('BANCO UNO', '0123456789', 'Recargas del Centro SA de CV'),
    ('BANCO UNO', '0123450000', 'Recargas del Centro SA de CV'), ('BANCO DOS', '9876543210', 'Recargas del Centro SA de CV');
