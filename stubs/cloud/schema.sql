-- Schema of a cloud account database (SQLite), run by the cloud stand-in into each new account:
-- the tables the parts read or write in the cloud without creating them, with the columns they use.
-- Tables a part creates itself (movsinvconcentrado, flujoconcentrado, existenciadispositivo) and
-- columns it adds (skus.prods/clavesadd/componen, traspasos.completo) are left to that part.

-- The account itself (SQLCloud.getAccount).
CREATE TABLE cuenta (rfc TEXT);

-- Devices (pos service, SQLCloud.dispositivo; 018, 020, 036 read dispositivo and nombre).
CREATE TABLE dispositivos (dispositivo TEXT PRIMARY KEY, nombre TEXT, concentrador TEXT, tipo TEXT, almacen TEXT,
    ultimaconexion TEXT, ventas INTEGER DEFAULT 0, facturas INTEGER DEFAULT 0, pedidos INTEGER DEFAULT 0,
    productos INTEGER DEFAULT 0, masterproductos INTEGER DEFAULT 0);

-- Messages between devices (pos service).
CREATE TABLE mensajes (guid TEXT PRIMARY KEY, emisor TEXT, receptor TEXT, mensaje TEXT, fecha TEXT, entendido INTEGER DEFAULT 0);

-- Upgrade packages (SQLCloud.getUpgrades/getUpgrade, 029): a SQLite file per rowkey.
CREATE TABLE upgrades (rowkey TEXT PRIMARY KEY, archivo TEXT, paquete BLOB);

-- Queries queued for a device and their answer (008); SQLCloud.bridge (034) finds its own by clave.
CREATE TABLE sqlresult (id INTEGER PRIMARY KEY, emisor TEXT, receptor TEXT, sqlquery TEXT, sqlresult TEXT, contestado INTEGER DEFAULT 0, fecha TEXT, clave TEXT);

-- Saved report layouts (018, 036).
CREATE TABLE reportes (reporte TEXT, descripcion TEXT, codigo TEXT);

-- Sales and their lines (006 writes; 018, 036 read).
CREATE TABLE ventasacumuladas (azureguid TEXT, rfc TEXT, guid TEXT, dispositivo TEXT, nombreDispositivo TEXT,
    venta NUMERIC, cliente TEXT, email TEXT, vendedor TEXT, fechaEmision TEXT, horaEmision TEXT, vencimiento TEXT, tipoDeCambio NUMERIC,
    serieDocumento TEXT, folio TEXT, estacion TEXT, usuario TEXT, usufecha TEXT, usuhora TEXT, total NUMERIC, importe NUMERIC,
    impuesto NUMERIC, formaDePago TEXT, formaPago1 TEXT, pago1 NUMERIC, formaPago2 TEXT, pago2 NUMERIC, formaPago3 TEXT, pago3 NUMERIC,
    sucursal TEXT, latitud TEXT, longitud TEXT, estado TEXT, tipo_doc TEXT, areadenegocio TEXT, corte NUMERIC, moneda TEXT,
    usuarionombre TEXT, cancelado NUMERIC);
CREATE TABLE partidasacumuladas (rfc TEXT, guid TEXT, id NUMERIC, idpartida TEXT, sku TEXT, descripcion TEXT, precio NUMERIC,
    cantidad NUMERIC, fecha TEXT, hora TEXT, unidad TEXT, descuento NUMERIC, costoUltimo NUMERIC, costoPromedio NUMERIC, sku2 TEXT,
    descripcion2 TEXT, cantidad2 NUMERIC, cuentaPredial TEXT, impuesto NUMERIC, preciobase NUMERIC, nombreImpuesto TEXT,
    iepslitro NUMERIC, tipodescuento TEXT, clavedescuento TEXT, iva NUMERIC, enazure NUMERIC, ieps NUMERIC, impuesto_ds NUMERIC,
    bonificacion NUMERIC, vdescuento NUMERIC, porcentajeImpuesto NUMERIC);

-- Day totals per device (031).
CREATE TABLE ventas (f_emision TEXT, dispositivo TEXT, total NUMERIC);

-- Products (026).
CREATE TABLE skus (rfc TEXT, guid TEXT, sku TEXT, descripcion TEXT, precio1 NUMERIC, precio2 NUMERIC,
    precio3 NUMERIC, precio4 NUMERIC, precio5 NUMERIC, precio6 NUMERIC, precio7 NUMERIC, precio8 NUMERIC, precio9 NUMERIC,
    precio10 NUMERIC, c2 NUMERIC, c3 NUMERIC, c4 NUMERIC, c5 NUMERIC, c6 NUMERIC, c7 NUMERIC, c8 NUMERIC, c9 NUMERIC, c10 NUMERIC,
    unidad TEXT, costopromedio NUMERIC, costoultimo NUMERIC, linea TEXT, marca TEXT, fabricante TEXT, bloqueado NUMERIC,
    paraventa NUMERIC, serie NUMERIC, lote NUMERIC, inventario NUMERIC, compuesto NUMERIC, familia TEXT, subfamilia TEXT,
    subfam1 TEXT, subfam2 TEXT, version NUMERIC);

-- Transfers between branches and their lines (020 writes and reads; 018, 036 read).
CREATE TABLE traspasos (id INTEGER PRIMARY KEY, sucursalOrigen TEXT, salida NUMERIC, descargado NUMERIC, tipo_doc TEXT,
    f_emision NUMERIC, importe NUMERIC, costo NUMERIC, almacen NUMERIC, observ TEXT, datos TEXT, usuario TEXT, usufecha NUMERIC,
    usuhora TEXT, sucursal TEXT, entSucursal NUMERIC, folio NUMERIC, estacion TEXT, GUIDsalida TEXT,
    sucursalOrigenNombre TEXT, sucursalDestinoNombre TEXT);
CREATE TABLE partidastraspasos (idTraspaso NUMERIC, articulo TEXT, cantidad NUMERIC, precio NUMERIC, observ TEXT,
    id_salida NUMERIC, prCantidad NUMERIC, prDescrip TEXT, claveAdd TEXT, costo NUMERIC);

-- Mails the account sends through the pos service (mensajeCorreo): its outbox.
CREATE TABLE correos (id INTEGER PRIMARY KEY, emisor TEXT, correo TEXT, receptor TEXT, asunto TEXT, cuerpo TEXT, fecha TEXT);
