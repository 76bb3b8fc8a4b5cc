-- The POS database schema used by the SQL Server stand-in: only the tables and columns the code uses.
CREATE TABLE cfd_datos (rfcAzure nvarchar(20), iddispositivo nvarchar(50), usuarioAzure nvarchar(100), passwordazure nvarchar(100),
 areadenegocio nvarchar(50), latitud nvarchar(30), longitud nvarchar(30), loginporazure int, almacen int, dominios nvarchar(200));
CREATE TABLE econfig (sucursal nvarchar(50), empresa nvarchar(200));
CREATE TABLE configtouch (ip nvarchar(50), connectionstring nvarchar(400));
CREATE TABLE estaciones (estacion nvarchar(50), pticket nvarchar(200));
CREATE TABLE consec (dato nvarchar(50), consec int);
CREATE TABLE usuarios (usuario nvarchar(50), nombre nvarchar(100), clave nvarchar(100), area nvarchar(50), camfecha int, periodos int,
 numpoliza int, supervisor int);
CREATE TABLE usuarioshuella (usuario nvarchar(50), dedo int, huella varbinary(max));
CREATE TABLE usuariosglobales (areadenegocio nvarchar(50), usuario nvarchar(50), huella int, nombreareadenegocio nvarchar(200),
 nombre nvarchar(100));
CREATE TABLE usuventas (usuario nvarchar(50), precio int, descuento int);
CREATE TABLE impuestos (impuesto nvarchar(10), valor decimal(18,4), descrip nvarchar(100));
CREATE TABLE tipominv (tipo_movim nvarchar(10), descrip nvarchar(100), afectacosto int);
CREATE TABLE concxc (clave_con nvarchar(20), descrip nvarchar(100));
CREATE TABLE prods (articulo nvarchar(50), descrip nvarchar(200), guid nvarchar(50), unidad nvarchar(20), impuesto nvarchar(10),
 iepslitro decimal(18,4), costo decimal(18,4), costo_u decimal(18,4), existencia decimal(18,6), precio1 decimal(18,4),
 precio2 decimal(18,4), precio3 decimal(18,4), precio4 decimal(18,4), precio5 decimal(18,4), precio6 decimal(18,4),
 precio7 decimal(18,4), precio8 decimal(18,4), precio9 decimal(18,4), precio10 decimal(18,4), c2 decimal(18,4), c3 decimal(18,4),
 c4 decimal(18,4), c5 decimal(18,4), c6 decimal(18,4), c7 decimal(18,4), c8 decimal(18,4), c9 decimal(18,4), c10 decimal(18,4),
 linea nvarchar(50), marca nvarchar(50), fabricante nvarchar(50), ubicacion nvarchar(50), familia nvarchar(50), subfamilia nvarchar(50),
 subfam1 nvarchar(50), subfam2 nvarchar(50), invent int, kit int, ensambladoenlinea int, compuesto int, bloqueado int, paraventa int,
 serie int, lote int, usuario nvarchar(50), usufecha datetime, usuhora nvarchar(20));
CREATE TABLE clavesadd (clave nvarchar(50), articulo nvarchar(50), cantidad decimal(18,6), prcantidad decimal(18,6));
CREATE TABLE existenciaalmacen (almacen int, articulo nvarchar(50), existencia decimal(18,6));
CREATE TABLE componen (articulo nvarchar(50), minimo decimal(18,6), cantidad decimal(18,6));
CREATE TABLE comppart (articulo nvarchar(50), componente nvarchar(50), cantidad decimal(18,6), almacen int, observ nvarchar(200),
 idpartida int, tiempo decimal(18,4));
CREATE TABLE compopt (id int, idOpcion int, articulo nvarchar(50));
CREATE TABLE clients (cliente nvarchar(50), nombre nvarchar(200), calle nvarchar(200), colonia nvarchar(100), pobla nvarchar(100),
 estado nvarchar(50), pais nvarchar(50), telefono nvarchar(50), dias int, credito decimal(18,4), desc1 decimal(18,4),
 desc2 decimal(18,4), desc3 decimal(18,4), desc4 decimal(18,4), desc5 decimal(18,4), rfc nvarchar(20), tipo nvarchar(20),
 contacto nvarchar(100), cobrador nvarchar(50), vend nvarchar(50), precio int, cp nvarchar(10), prospect int, revision nvarchar(50),
 observ nvarchar(400), zona nvarchar(50), correo nvarchar(200), url nvarchar(200), usuario nvarchar(50), usufecha datetime,
 usuhora nvarchar(20), proveedor nvarchar(50), curb nvarchar(50), corte nvarchar(50), cobro nvarchar(50), concepto nvarchar(50),
 ingreso datetime, bloqueado int, claveweb nvarchar(50), emailcobranza nvarchar(200), embarcar int, foto nvarchar(200),
 puntos decimal(18,4), recomendado nvarchar(50));
CREATE TABLE ventas (venta int IDENTITY(1,1) PRIMARY KEY, guid nvarchar(50) DEFAULT newid(), ocupado int, tipo_doc nvarchar(10),
 serieDocumento nvarchar(50), no_referen int, f_emision datetime, f_venc datetime, f_movim datetime, cliente nvarchar(50),
 vend nvarchar(50), importe decimal(18,4), descuento decimal(18,4), impuesto decimal(18,4), precio int, costo decimal(18,4),
 almacen int, estado nvarchar(10), observ nvarchar(400), tipo_cam decimal(18,4), moneda nvarchar(10), desc1 decimal(18,4),
 desc2 decimal(18,4), desc3 decimal(18,4), desc4 decimal(18,4), desc5 decimal(18,4), datos nvarchar(200), enfac int, ventaref int,
 cierre int, cierretienda int, desglose int, cobranza int, usuario nvarchar(50), usufecha datetime, usuhora nvarchar(20), auto int,
 relacion int, pedcli int, pemb int, datemb int, aplicardes int, tipoVenta nvarchar(20), exportado int, sucursal nvarchar(50),
 ventasuc int, pago1 decimal(18,4), pago2 decimal(18,4), pago3 decimal(18,4), pago4 decimal(18,4), concepto1 nvarchar(20),
 concepto2 nvarchar(20), concepto3 nvarchar(20), concepto4 nvarchar(20), comision decimal(18,4), ventaorigen int, diario int,
 caja nvarchar(50), OrigenDev int, corte nvarchar(20), impreso int, banco nvarchar(50), numerocheque nvarchar(50),
 estacion nvarchar(50), interes decimal(18,4), redondeo decimal(18,4), ticket int, importar int, sucremota nvarchar(50),
 ventaremota int, comodin nvarchar(100), iespecial decimal(18,4), nodesglosedetalle int, transporte nvarchar(100),
 repartidor nvarchar(100), horasalida nvarchar(20), horaregreso nvarchar(20), comisiontel decimal(18,4), verificado int,
 donativo decimal(18,4), pagado decimal(18,4), comodin1 decimal(18,4), comodin2 decimal(18,4), comodin3 decimal(18,4),
 comodin4 decimal(18,4), pregunta1 nvarchar(200), pregunta2 nvarchar(200), pregunta3 nvarchar(200), pregunta4 nvarchar(200),
 pregunta5 nvarchar(200), paraconcentrador int, archivoFE nvarchar(200), tocken nvarchar(100), noAprobacion nvarchar(50),
 importeLetra nvarchar(400), foliocaducidad nvarchar(50), pedimentos nvarchar(200), UUID nvarchar(50), comprobanteXML nvarchar(max),
 usuarionombre nvarchar(100), areadenegocio nvarchar(50), latitud decimal(18,8), longitud decimal(18,8), statusazure nvarchar(10));
CREATE TABLE partvta (id_salida int IDENTITY(1,1) PRIMARY KEY, venta int, puid nvarchar(50) DEFAULT newid(), guid nvarchar(50),
 tipo_doc nvarchar(10), serieDocumento nvarchar(50), no_referen int, articulo nvarchar(50), cantidad decimal(18,6),
 precio decimal(18,4), preciobase decimal(18,4), costo decimal(18,4), costo_u decimal(18,4), descuento decimal(18,4),
 impuesto decimal(18,4), importe decimal(18,4), observ nvarchar(400), partida int, estado nvarchar(10), usuario nvarchar(50),
 usufecha datetime, usuhora nvarchar(20), almacen int, lista int, clave nvarchar(50), prcantidad decimal(18,6),
 prdescrip nvarchar(100), caja nvarchar(50), devolucion int, devconf int, id_entrada int, invent int, kit int, iespecial decimal(18,4),
 puntadas int, colores int, verificado int, donativo decimal(18,4), a01 decimal(18,6), peso decimal(18,4), lote nvarchar(50),
 iepslitro decimal(18,4), autorizado datetime, idPromo int DEFAULT 0, relpromo int DEFAULT 0, grupo nvarchar(50) DEFAULT '',
 relpromo2 int DEFAULT 0, tipoDescuento nvarchar(20),
 claveDescuento nvarchar(50), azurePartitionKey nvarchar(100), azureRowKey nvarchar(200));
CREATE TABLE partvtaopciones (id_salida int, original nvarchar(50), articulo nvarchar(50));
CREATE TABLE flujo (flujo int IDENTITY(1,1) PRIMARY KEY, guid nvarchar(50), abono decimal(18,4), cargo decimal(18,4),
 importe decimal(18,4), modulo nvarchar(10), concepto nvarchar(20), concepto2 nvarchar(50), ing_eg nvarchar(5), fecha datetime,
 hora nvarchar(20), moneda nvarchar(10), tipo_cam decimal(18,4), estacion nvarchar(50), usuario nvarchar(50), usufecha datetime,
 usuhora nvarchar(20), venta int, corte int, cierretienda int, banco nvarchar(50), cheque nvarchar(50), verificado int,
 id_cobdet int, observaciones nvarchar(200), NumeroCorte int, fechaCorte datetime, areadenegocio nvarchar(50),
 flujoremoto int);
CREATE TABLE movsinv (consec int IDENTITY(1,1) PRIMARY KEY, guid nvarchar(36), puid nvarchar(36), operacion nvarchar(10),
 movimiento int,
 ent_sal nvarchar(5), tipo_movim nvarchar(10), no_referen int, articulo nvarchar(50), descripcion nvarchar(200) DEFAULT '', f_movim datetime,
 hora nvarchar(20), cantidad decimal(18,6), costo decimal(18,4), costopromedio decimal(18,4), existencia decimal(18,6),
 valor decimal(18,4), almacen int, exist_alm decimal(18,6), precio_vta decimal(18,4), precio_vta_original decimal(18,4),
 por_costea decimal(18,6), partida int DEFAULT 0, cerrado int, usuario nvarchar(50), usuarionombre nvarchar(100), usufecha datetime,
 usuhora nvarchar(20), claveadd nvarchar(50), prcantidad decimal(18,6), id_salida int, id_entrada int, reordena int,
 inicial decimal(18,6), exportado int DEFAULT 0, verificado int, inventariofisico decimal(18,6), donativo decimal(18,4),
 afectacosto int, sucursal nvarchar(50) DEFAULT '', dispositivo nvarchar(50), areadenegocio nvarchar(50), consecremoto int, rfc nvarchar(20),
 tipodescripcion nvarchar(100), PartitionKey nvarchar(50), RowKey nvarchar(200), statusazure nvarchar(3), statusazure2 nvarchar(3));
-- 007's reporting database (setting powerBiConnectionString, a catalog named powerbi) is not a POS database: its movsinv
-- holds the devices' moves with their own consec, a plain column there.
IF EXISTS (SELECT 1 FROM pragma_database_list WHERE file LIKE '%powerbi%') ALTER TABLE movsinv RENAME COLUMN consec TO id;
IF EXISTS (SELECT 1 FROM pragma_database_list WHERE file LIKE '%powerbi%') ALTER TABLE movsinv ADD consec int;
CREATE TABLE salidas (salida int IDENTITY(1,1) PRIMARY KEY, GUIDSalida nvarchar(50), ocupado int, tipo_doc nvarchar(10),
 f_emision datetime, importe decimal(18,4), costo decimal(18,4), almacen int, estado nvarchar(10), observ nvarchar(400),
 datos nvarchar(200), ensamble int, usuario nvarchar(50), usuarionombre nvarchar(100), usufecha datetime, usuhora nvarchar(20),
 traspaso int, almt int, estraspaso int, sucursal nvarchar(50), esparasucursal int, entsuc int, folio int, estacion nvarchar(50),
 traspasoestacion int, estaciontraspaso nvarchar(50), cliente nvarchar(50), fecharetorno datetime, direccionembarque nvarchar(200),
 origen nvarchar(50), destino nvarchar(50), sincronizado int, traspasoNube int, areadenegocio nvarchar(50), salidaremota int);
CREATE TABLE salpart (salida int, id_salida int, tipo_doc nvarchar(10), no_referen int, articulo nvarchar(50), cantidad decimal(18,6),
 precio decimal(18,4), costo decimal(18,4), observ nvarchar(400), partida int, usuario nvarchar(50), usufecha datetime,
 usuhora nvarchar(20), prcantidad decimal(18,6), prdescrip nvarchar(100), claveadd nvarchar(50), ensamble int);
CREATE TABLE entradas (entrada int IDENTITY(1,1) PRIMARY KEY, ocupado int, tipo_doc nvarchar(10), factura int, f_emision datetime,
 f_venc datetime, proveedor nvarchar(50), importe decimal(18,4), costo decimal(18,4), almacen int, estado nvarchar(10),
 observ nvarchar(400), tipo_cam decimal(18,4), moneda nvarchar(10), datos nvarchar(200), usuario nvarchar(50),
 usuarionombre nvarchar(100), usufecha datetime, usuhora nvarchar(20), sucursal nvarchar(50), ensamble int, pedimentos nvarchar(200),
 origen nvarchar(50), destino nvarchar(50), areadenegocio nvarchar(50), entradaremota int);
CREATE TABLE entpart (entrada int, id_entrada int, tipo_doc nvarchar(10), no_referen int, articulo nvarchar(50), cantidad decimal(18,6),
 precio decimal(18,4), observ nvarchar(400), partida int, usuario nvarchar(50), usufecha datetime, usuhora nvarchar(20),
 prcantidad decimal(18,6), prdescrip nvarchar(100), claveadd nvarchar(50), ensamble int);
CREATE TABLE detallepolizas (id int IDENTITY(1,1) PRIMARY KEY, fechadenegocio datetime, cuenta nvarchar(50), descripcion nvarchar(200),
 cargo decimal(18,4), abono decimal(18,4), usuario nvarchar(50), usufecha datetime, usuhora nvarchar(20), areadenegocio nvarchar(50),
 idremoto int);
CREATE TABLE erroresPartidas (guid nvarchar(50), areadenegocio nvarchar(50), partidastotal decimal(18,4), ventatotal decimal(18,4),
 Observaciones nvarchar(200));
CREATE TABLE mensajesError (mensaje nvarchar(max));
CREATE TABLE mensajesparalanube (id int IDENTITY(1,1) PRIMARY KEY, tipo nvarchar(20), guid nvarchar(50));
CREATE TABLE articulosServicio (articulo nvarchar(50));
CREATE TABLE touchscreen (unidaddenegocio nvarchar(50), boton nvarchar(50), izquierdaderecha nvarchar(20), orden int,
 descripcion nvarchar(100), accion nvarchar(50), imagen nvarchar(100), botonpadre nvarchar(50), parametro nvarchar(100),
 opciones nvarchar(100));
CREATE TABLE touchopciones (id int IDENTITY(1,1) PRIMARY KEY, unidaddenegocio nvarchar(50), boton nvarchar(50),
 nombreGrupo nvarchar(100), cantidad int, descripcion nvarchar(200));
CREATE TABLE touchopcionesdetalle (id int IDENTITY(1,1) PRIMARY KEY, id_opcion int, boton nvarchar(50), articulo nvarchar(50),
 cantidad decimal(18,6), precio decimal(18,4), observaciones nvarchar(200), forzoso bit);
CREATE TABLE sucursal (sucursal nvarchar(50), descrip nvarchar(200), ip nvarchar(50), puerto nvarchar(10), basedatos nvarchar(200),
 usuariodb nvarchar(50), passworddb nvarchar(100), driver nvarchar(50), direccion nvarchar(200), precios nvarchar(50), ventas int,
 proveedor nvarchar(50), email nvarchar(200), cliente nvarchar(50), pais nvarchar(50), calle nvarchar(200),
 numeroexterior nvarchar(20), numerointerior nvarchar(20), colonia nvarchar(100), localidad nvarchar(100), municipio nvarchar(100),
 cp nvarchar(10), serie nvarchar(20), almacen int, estado int, usaremisor int, latitud decimal(18,8), longitud decimal(18,8),
 usuario nvarchar(50), usufecha datetime, usuhora nvarchar(20), dispositivo nvarchar(50), version int, version2 int);
CREATE TABLE ips (ip nvarchar(50), unidaddenegocio nvarchar(50), dispositivo nvarchar(50));
CREATE TABLE formatosdelta (formato nvarchar(100), codigo nvarchar(max), descrip nvarchar(200), grupo nvarchar(50),
 catalogo nvarchar(200), referencias nvarchar(max), tipo nvarchar(50), usuario nvarchar(50), usufecha datetime, usuhora nvarchar(20));
CREATE TABLE formasdelta (forma nvarchar(100), codigo nvarchar(max), descrip nvarchar(200), frm nvarchar(max), usuario nvarchar(50),
 usufecha datetime, usuhora nvarchar(20));
CREATE TABLE azuretables (id int IDENTITY(1,1) PRIMARY KEY);
CREATE TABLE prodsDelSitio (articulo nvarchar(50), descripcion nvarchar(200), precio decimal(18,4), impuesto decimal(18,4));
