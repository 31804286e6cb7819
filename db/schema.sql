-- The database that the jobs need, in its plainest form (T-SQL; the SQL Server stand-in loads it
-- into each new database). Tables and columns are those the code uses; parts add theirs below.

CREATE TABLE formatosdelta (
    formato nvarchar(100) NOT NULL PRIMARY KEY,
    codigo nvarchar(max) NULL,
    referencias nvarchar(max) NULL,
    csharp nvarchar(10) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    descrip nvarchar(255) NULL
)
GO

-- 001_My: sales, sale lines and stock movements get Guids.
CREATE TABLE ventas (
    venta int IDENTITY(1,1) NOT NULL,
    f_emision datetime NULL,
    importe decimal(18,2) NULL,
    impuesto decimal(18,2) NULL,
    costo decimal(18,2) NULL,
    estado nvarchar(10) NULL,
    tipo_doc nvarchar(10) NULL,
    cierre int NULL,
    cliente nvarchar(20) NULL,
    usuario nvarchar(20) NULL,
    guid nvarchar(50) NULL,
    vend nvarchar(20) NULL,
    f_venc datetime NULL,
    usuhora nvarchar(20) NULL,
    seriedocumento nvarchar(20) NULL,
    no_referen nvarchar(20) NULL,
    estacion nvarchar(20) NULL,
    sucursal nvarchar(20) NULL,
    concepto1 nvarchar(50) NULL,
    statusazure nvarchar(max) NULL
)
GO

CREATE TABLE partvta (
    id_salida int IDENTITY(1,1) NOT NULL,
    venta int NULL,
    puid nvarchar(50) NULL,
    articulo nvarchar(30) NULL,
    observ nvarchar(max) NULL,
    precio decimal(18,4) NULL,
    cantidad decimal(18,4) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    descuento decimal(18,4) NULL,
    clave nvarchar(30) NULL,
    prdescrip nvarchar(100) NULL,
    prcantidad decimal(18,4) NULL,
    impuesto decimal(18,4) NULL
)
GO

CREATE TABLE movsinv (
    consec int NULL,
    guid nvarchar(50) NULL
)
GO

-- 017_part: the sync service's intervals ("5 M", "2 H", "1 D"); Actualizacion = 0 means not yet read.
CREATE TABLE fc_Tiempos (
    Actualizacion int NULL,
    prods nvarchar(20) NULL,
    existencias nvarchar(20) NULL,
    notas nvarchar(20) NULL,
    ventas nvarchar(20) NULL
)
GO

-- 018_My: counters, branch terminals and their pending tasks, payment forms.
CREATE TABLE consec (
    consec int NULL,
    dato nvarchar(50) NULL
)
GO

CREATE TABLE terminaltareas (
    mensaje nvarchar(50) NULL,
    tipo nvarchar(20) NULL,
    emisor nvarchar(50) NULL,
    guid nvarchar(50) NULL
)
GO

CREATE TABLE terminales (
    terminal nvarchar(50) NULL,
    description nvarchar(100) NULL,
    data_source nvarchar(100) NULL,
    initial_catalog nvarchar(100) NULL,
    user_id nvarchar(50) NULL,
    password nvarchar(50) NULL,
    status nvarchar(max) NULL,
    ultimocontacto nvarchar(20) NULL
)
GO

CREATE TABLE concxc (
    clave_con nvarchar(20) NULL,
    clave_com nvarchar(50) NULL,
    descrip nvarchar(100) NULL,
    tipo_cxc nvarchar(10) NULL,
    fijo int NULL,
    ingreso int NULL,
    solicitarcuenta int NULL,
    formato nvarchar(50) NULL,
    comision decimal(18,4) NULL,
    imagen nvarchar(max) NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    vista int NULL,
    Orden int NULL,
    nControl nvarchar(20) NULL
)
GO

-- 019_part: the ticket's seller, customer and header/footer texts.
CREATE TABLE usuarios (
    usuario nvarchar(20) NULL,
    nombre nvarchar(100) NULL
)
GO

CREATE TABLE clients (
    cliente nvarchar(20) NULL,
    nombre nvarchar(100) NULL,
    correo nvarchar(100) NULL
)
GO

CREATE TABLE tickettext (
    TextHeader nvarchar(max) NULL,
    Textend nvarchar(max) NULL
)
GO

-- 020_part: receivables ageing, the cloud account and the company name.
CREATE TABLE cfd_datos (
    usuarioAzure nvarchar(100) NULL,
    passwordazure nvarchar(100) NULL,
    areadenegocio nvarchar(50) NULL,
    rfcAzure nvarchar(20) NULL,
    iddispositivo nvarchar(50) NULL,
    latitud nvarchar(30) NULL,
    longitud nvarchar(30) NULL
)
GO

CREATE TABLE cobranza (
    cobranza int IDENTITY(1,1) NOT NULL,
    cliente nvarchar(20) NULL,
    tipo_doc nvarchar(10) NULL,
    no_referen nvarchar(20) NULL,
    fecha_venc datetime NULL,
    saldo decimal(18,2) NULL,
    tip_cam decimal(18,4) NULL,
    moneda nvarchar(10) NULL,
    fecha datetime NULL,
    seriedocumento nvarchar(10) NULL,
    importe decimal(18,2) NULL,
    venta int NULL,
    cobrador nvarchar(20) NULL,
    estado nvarchar(10) NULL,
    observ nvarchar(max) NULL,
    contab int NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    leyenda nvarchar(max) NULL,
    guid nvarchar(38) NULL,
    statusazure nvarchar(3) NULL,
    verificadoazure int NULL
)
GO

CREATE TABLE econfig (
    empresa nvarchar(100) NULL
)
GO

-- 011_part: restaurant sections (RES_SECCIONES).
CREATE TABLE secciones (
    seccion nvarchar(50) NULL,
    fumar bit NULL
)
GO

-- 012_part: forms that can be sent to terminals like scripts.
CREATE TABLE formasdelta (
    forma nvarchar(100) NULL,
    descrip nvarchar(255) NULL,
    codigo nvarchar(max) NULL,
    frm nvarchar(max) NULL
)
GO

-- 013_part: a supplier's weekly visit schedule (ROLSEMANAL) and its visits.
CREATE TABLE rolDelProveedor (
    proveedor nvarchar(20) NULL,
    tipoDeVisita nvarchar(20) NULL,
    datosDeVisita nvarchar(255) NULL,
    horaAproxDeVisita nvarchar(20) NULL,
    nota nvarchar(max) NULL,
    opcionSeleccionada int NULL,
    usuario nvarchar(20) NULL,
    usufecha nvarchar(8) NULL,
    usuhora nvarchar(20) NULL
)
GO

CREATE TABLE visitaDeProveedores (
    id int IDENTITY(1,1) NOT NULL,
    proveedor nvarchar(20) NULL,
    fecha datetime NULL,
    horaVisita nvarchar(20) NULL,
    realizoLaVisita int NULL DEFAULT 0,
    usuario nvarchar(20) NULL,
    usufecha nvarchar(8) NULL,
    usuhora nvarchar(20) NULL
)
GO

-- 014_part: menu sub-classifications (RES_SUBCLASIFICACION).
CREATE TABLE r_subclasificacion (
    subclasificacion nvarchar(50) NULL,
    clasificacion nvarchar(50) NULL,
    descripcion nvarchar(100) NULL
)
GO

-- 002_part: products imported from a zipped log (bitácora).
CREATE TABLE prods (
    articulo nvarchar(30) NULL,
    descrip nvarchar(100) NULL,
    linea nvarchar(20) NULL,
    marca nvarchar(20) NULL,
    ubicacion nvarchar(20) NULL,
    fabricante nvarchar(20) NULL,
    unidad nvarchar(20) NULL,
    impuesto nvarchar(20) NULL,
    costo decimal(18,4) NULL DEFAULT 0,
    costo_u decimal(18,4) NULL,
    paraventa int NULL,
    invent int NULL,
    precio1 decimal(18,4) NULL,
    precio2 decimal(18,4) NULL,
    precio3 decimal(18,4) NULL,
    SSTime nvarchar(50) NULL
)
GO

-- 006_part: the delivery-messaging account (FenriBexDelivery).
CREATE TABLE DCConfiguracion (
    Account nvarchar(20) NOT NULL PRIMARY KEY,
    AccountKey nvarchar(36) NOT NULL,
    AppKey nvarchar(36) NOT NULL,
    Comercio nvarchar(40) NOT NULL,
    Telefono nvarchar(64) NOT NULL
)
GO

-- 007_part: a user's task-bar groups and their options (DERECHOSDEBARRA).
CREATE TABLE barras (
    usuario nvarchar(20) NULL,
    barra nvarchar(50) NULL,
    descripcion nvarchar(100) NULL,
    orden int NULL,
    ordenTemporal int NULL,
    expand int NULL,
    activa int NULL,
    abierta int NULL,
    usuUsuario nvarchar(20) NULL,
    usuFecha nvarchar(8) NULL,
    usuHora nvarchar(20) NULL
)
GO

CREATE TABLE opcionesBarra (
    id int IDENTITY(1,1) NOT NULL,
    usuario nvarchar(20) NULL,
    barra nvarchar(50) NULL,
    barraTemporal nvarchar(50) NULL,
    descripcion nvarchar(100) NULL,
    orden int NULL,
    ordenTemporal int NULL,
    activa int NULL,
    imagen nvarchar(100) NULL,
    usuUsuario nvarchar(20) NULL,
    usuFecha nvarchar(8) NULL,
    usuHora nvarchar(20) NULL
)
GO

-- 008_part: the movements of each receivable, sent to the cloud with it.
CREATE TABLE cobdet (
    cobranza int NULL,
    puid nvarchar(38) NULL,
    cliente nvarchar(20) NULL,
    fecha datetime NULL,
    seriedocumento nvarchar(10) NULL,
    tipo_doc nvarchar(10) NULL,
    no_referen nvarchar(20) NULL,
    cargo_ab nvarchar(10) NULL,
    importe decimal(18,2) NULL,
    moneda nvarchar(10) NULL,
    tip_cam decimal(18,4) NULL,
    venta int NULL,
    cobrador nvarchar(20) NULL,
    observ nvarchar(max) NULL,
    contab int NULL,
    abono decimal(18,2) NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    concepto nvarchar(50) NULL,
    statusazure nvarchar(3) NULL,
    verificadoazure int NULL
)
GO

-- 009_part: purchases and their lines, sent to the cloud.
CREATE TABLE compras (
    compra int NULL,
    ocupado int NULL,
    tipo_doc nvarchar(10) NULL,
    factura nvarchar(20) NULL,
    f_emision datetime NULL,
    hora nvarchar(20) NULL,
    f_venc datetime NULL,
    proveedor nvarchar(20) NULL,
    importe decimal(18,2) NULL,
    descuento decimal(18,2) NULL,
    impuesto decimal(18,2) NULL,
    costo decimal(18,2) NULL,
    almacen int NULL,
    estado nvarchar(10) NULL,
    observ nvarchar(max) NULL,
    tipo_cam decimal(18,4) NULL,
    moneda nvarchar(10) NULL,
    desc1 decimal(18,4) NULL,
    desc2 decimal(18,4) NULL,
    desc3 decimal(18,4) NULL,
    desc4 decimal(18,4) NULL,
    desc5 decimal(18,4) NULL,
    datos nvarchar(max) NULL,
    desglose int NULL,
    cuenxpag int NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    exportado int NULL,
    no_referen int NULL,
    vencimiento datetime NULL,
    decompra int NULL,
    donativo decimal(18,2) NULL,
    porcentajederetencion decimal(18,4) NULL,
    retencion decimal(18,2) NULL,
    pedimentos nvarchar(max) NULL,
    compraconfirmada int NULL,
    uuid nvarchar(50) NULL,
    guid nvarchar(38) NULL,
    statusazure nvarchar(3) NULL,
    verificadoazure int NULL
)
GO

CREATE TABLE partcomp (
    compra int NULL,
    puid nvarchar(38) NULL,
    tipo_doc nvarchar(10) NULL,
    no_referen int NULL,
    articulo nvarchar(30) NULL,
    cantidad decimal(18,4) NULL,
    precio decimal(18,4) NULL,
    descuento decimal(18,4) NULL,
    impuesto decimal(18,4) NULL,
    observ nvarchar(max) NULL,
    partida int NULL,
    id_entrada int NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    prCantidad decimal(18,4) NULL,
    prDescrip nvarchar(100) NULL,
    claveAdd nvarchar(30) NULL,
    descuentoadicional decimal(18,4) NULL,
    donativo decimal(18,4) NULL,
    costoadic decimal(18,4) NULL,
    descuento1 decimal(18,4) NULL,
    descuento2 decimal(18,4) NULL,
    descuento3 decimal(18,4) NULL,
    descuento4 decimal(18,4) NULL,
    descuento5 decimal(18,4) NULL,
    descuento6 decimal(18,4) NULL,
    descuento7 decimal(18,4) NULL,
    descuento8 decimal(18,4) NULL,
    descuento9 decimal(18,4) NULL,
    descuento10 decimal(18,4) NULL,
    piezas decimal(18,4) NULL
)
GO

-- 010_part: the addresses e-mail was last sent to (ENVIARCORREO).
CREATE TABLE correosRecientes (
    orden int NOT NULL,
    correo varchar(max) NULL
)
GO
-- 141_part: price capture grid (prods by line, family, stock, tax)
ALTER TABLE prods ADD familia nvarchar(30) NULL
GO
ALTER TABLE prods ADD existencia decimal(18,4) NULL DEFAULT 0
GO
CREATE TABLE lineas (
    linea nvarchar(20) NOT NULL PRIMARY KEY,
    descrip nvarchar(100) NULL,
    numero int NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL
)
GO
CREATE TABLE impuestos (
    impuesto nvarchar(20) NOT NULL PRIMARY KEY,
    valor float NULL
)
GO

-- 061_My: cash flow by payment concept.
CREATE TABLE flujo (
    fecha datetime NULL,
    concepto2 nvarchar(10) NULL,
    importe decimal(18,2) NULL
)
GO

-- 061_My: payments and receivable flag of a sale.
ALTER TABLE ventas ADD pago1 decimal(18,2) NULL, pago2 decimal(18,2) NULL, pago3 decimal(18,2) NULL, pago4 decimal(18,2) NULL, cobranza int NULL
GO

-- 161_part: the help text of each command; the touch "Z" commands get per-user permissions.
CREATE TABLE configuracionmenuayuda (
    comando nvarchar(20) NULL,
    descripcion nvarchar(max) NULL
)
GO

-- 121_part: supplier payables (cuentas por pagar) and the suppliers (WR_CXP_VENCIMIENTOS).
CREATE TABLE proveed (
    proveedor nvarchar(20) NULL,
    nombre nvarchar(100) NULL
)
GO

CREATE TABLE cuenxpag (
    cuenxpag int IDENTITY(1,1) NOT NULL,
    proveedor nvarchar(20) NULL,
    tipo_doc nvarchar(10) NULL,
    no_referen nvarchar(20) NULL,
    fecha_venc datetime NULL,
    saldo decimal(18,2) NULL,
    tip_cam decimal(18,4) NULL,
    moneda nvarchar(10) NULL
)
GO

-- 021_part: restaurant tables, the sales of a table waiting to be charged, per-diner discounts,
-- and each station's ticket printer (RES_SELECTVENTARESTAURANT).
CREATE TABLE r_mesas (
    mesa nvarchar(20) NULL,
    unionmesa nvarchar(20) NULL,
    estado nvarchar(20) NULL,
    activa int NULL,
    mesero nvarchar(50) NULL
)
GO

CREATE TABLE r_ventasPorCobrar (
    mesa nvarchar(20) NULL,
    venta int NULL,
    comensal int NULL,
    importe decimal(18,2) NULL
)
GO

CREATE TABLE r_cuentasPorComensal (
    mesa nvarchar(20) NULL,
    comensal int NULL,
    descuento decimal(18,2) NULL
)
GO

CREATE TABLE estaciones (
    estacion nvarchar(20) NULL,
    pticket nvarchar(100) NULL
)
GO

ALTER TABLE ventas ADD propina decimal(18,2) NULL
GO

-- 042_part: the table map: each section's range of tables, the users' area, the reservations and
-- the orders (comandas) of each table.
ALTER TABLE secciones ADD mesainicial int NULL, mesafinal int NULL
GO
ALTER TABLE usuarios ADD area nvarchar(20) NULL, supervisor nvarchar(20) NULL
GO
CREATE TABLE reservaciones (
    mesa nvarchar(20) NULL,
    fecha datetime NULL
)
GO
CREATE TABLE r_comandas (
    id int IDENTITY(1,1) NOT NULL,
    mesa nvarchar(20) NULL,
    confirmado int NULL
)
GO

-- 122_My: the cash flow of the terminals, gathered into the central flujo (flujo is the row's own
-- number on its terminal; exportado holds the batch until the row is copied, then 1).
ALTER TABLE flujo ADD abono decimal(18,2) NULL, concepto nvarchar(50) NULL, ing_eg nvarchar(10) NULL, hora nvarchar(20) NULL, moneda nvarchar(10) NULL, estacion nvarchar(20) NULL, usuario nvarchar(20) NULL, usufecha datetime NULL, usuhora nvarchar(20) NULL, modulo nvarchar(20) NULL, venta int NULL, corte int NULL, cierretienda int NULL, tipo_cam decimal(18,4) NULL, cargo decimal(18,2) NULL, banco nvarchar(50) NULL, cheque nvarchar(50) NULL, verificado int NULL, id_cobdet int NULL, observaciones nvarchar(max) NULL, numerocorte int NULL, fechacorte datetime NULL, enlanube int NULL, entrega nvarchar(50) NULL, recibe nvarchar(50) NULL, tipoflujo nvarchar(20) NULL, guid nvarchar(50) NULL, exportado int NULL, flujo int NULL, flujo_terminal int NULL, terminal nvarchar(50) NULL
GO

-- 062_part: the reports assigned to each user.
CREATE TABLE usurep (
    usuario nvarchar(20) NULL,
    formato nvarchar(100) NULL,
    descrip nvarchar(255) NULL
)
GO

-- 062_part: the kind and menu group of a script.
ALTER TABLE formatosdelta ADD grupo nvarchar(50) NULL, tipo nvarchar(50) NULL
GO

-- 043_part: the kitchen printers and the Windows printer each one prints on (RES_RIMPRESORA).
CREATE TABLE r_impresoras (
    impresora nvarchar(50) NULL,
    impresora_windows nvarchar(100) NULL
)
GO

-- 022_part: a base tax's description and who saved it, and the component rates it adds up.
ALTER TABLE impuestos ADD descrip nvarchar(100) NULL, usuario nvarchar(20) NULL, usufecha datetime NULL, usuhora nvarchar(20) NULL
GO
CREATE TABLE detalleImpuestos (
    id int IDENTITY(1,1) NOT NULL,
    impuestoBase nvarchar(20) NULL,
    impuesto nvarchar(50) NULL,
    operacion nvarchar(1) NULL,
    tasa decimal(18,2) NULL,
    ambito nvarchar(20) NULL
)
GO

-- 082_part: the columns of a sale that the sales concentrator copies from each terminal
ALTER TABLE ventas ADD ocupado int NULL, descuento decimal(18,4) NULL, precio decimal(18,4) NULL, almacen int NULL, observ nvarchar(max) NULL, tipo_cam decimal(18,4) NULL, moneda nvarchar(10) NULL, desc1 decimal(18,4) NULL, desc2 decimal(18,4) NULL, desc3 decimal(18,4) NULL, desc4 decimal(18,4) NULL, desc5 decimal(18,4) NULL, datos nvarchar(max) NULL, enfac int NULL, iespecial decimal(18,4) NULL, ventaref int NULL, desglose int NULL, usufecha datetime NULL, auto int NULL, relacion nvarchar(50) NULL, pedcli nvarchar(50) NULL, pemb nvarchar(50) NULL, datemb nvarchar(max) NULL, AplicarDes int NULL, TipoVenta nvarchar(20) NULL, Exportado int NULL, ventasuc int NULL, concepto2 nvarchar(50) NULL, concepto3 nvarchar(50) NULL, comision decimal(18,4) NULL, donativo decimal(18,4) NULL, ventaorigen int NULL, diario int NULL, caja nvarchar(20) NULL, origendev int NULL, corte nvarchar(10) NULL, impreso nvarchar(10) NULL, banco nvarchar(50) NULL, numerocheque nvarchar(50) NULL, interes decimal(18,4) NULL, redondeo decimal(18,4) NULL, ticket int NULL, sucremota nvarchar(50) NULL, venta_terminal int NULL, terminal nvarchar(50) NULL
GO

-- 082_part: the payments of a sale
CREATE TABLE ventaspagos (
    venta int NULL,
    pago decimal(18,4) NULL,
    concepto nvarchar(50) NULL,
    pagomxn decimal(18,4) NULL,
    tc decimal(18,4) NULL,
    moneda nvarchar(10) NULL,
    banco nvarchar(50) NULL,
    referencia nvarchar(50) NULL,
    folio nvarchar(50) NULL,
    guid nvarchar(50) NULL,
    vale nvarchar(50) NULL
)
GO

-- 082_part: the columns of a sale line that the concentrator copies
ALTER TABLE partvta ADD tipo_doc nvarchar(10) NULL, no_referen nvarchar(20) NULL, serieDocumento nvarchar(20) NULL, costo decimal(18,4) NULL, costo_u decimal(18,4) NULL, partida int NULL, usuario nvarchar(20) NULL, almacen int NULL, lista int NULL, estado nvarchar(10) NULL, preciobase decimal(18,4) NULL, autorizado nvarchar(20) NULL, caja nvarchar(20) NULL, devolucion decimal(18,4) NULL, devconf int NULL, id_entrada int NULL, invent int NULL, idrh nvarchar(50) NULL, nombre nvarchar(100) NULL, idpromo int NULL, relpromo int NULL, relpromo2 int NULL, tipodescuento nvarchar(20) NULL, clavedescuento nvarchar(20) NULL, tipodesc nvarchar(20) NULL, codDesc nvarchar(20) NULL, importe decimal(18,4) NULL, donativo decimal(18,4) NULL
GO

-- 082_part: the options chosen for a sale line
CREATE TABLE partvtaopciones (
    id_salida int NULL,
    articulo nvarchar(30) NULL,
    idopcion int NULL,
    original nvarchar(30) NULL
)
GO

-- 082_part: the customer columns copied from a terminal
ALTER TABLE clients ADD calle nvarchar(100) NULL, colonia nvarchar(100) NULL, pobla nvarchar(100) NULL, estado nvarchar(50) NULL, pais nvarchar(50) NULL, telefono nvarchar(50) NULL, dias int NULL, credito decimal(18,2) NULL, desc1 decimal(18,4) NULL, desc2 decimal(18,4) NULL, desc3 decimal(18,4) NULL, desc4 decimal(18,4) NULL, desc5 decimal(18,4) NULL, rfc nvarchar(20) NULL, tipo nvarchar(20) NULL, contacto nvarchar(100) NULL, cobrador nvarchar(20) NULL, vend nvarchar(20) NULL, precio int NULL, cp nvarchar(10) NULL, prospect nvarchar(10) NULL, revision nvarchar(50) NULL, observ nvarchar(max) NULL, zona nvarchar(20) NULL, url nvarchar(100) NULL, usuario nvarchar(20) NULL, usuhora nvarchar(20) NULL, usufecha datetime NULL, proveedor nvarchar(20) NULL, curb nvarchar(50) NULL, corte nvarchar(10) NULL, cobro nvarchar(50) NULL, concepto nvarchar(50) NULL, ingreso nvarchar(50) NULL, bloqueado nvarchar(10) NULL, claveweb nvarchar(50) NULL, emailcobranza nvarchar(100) NULL, embarcar nvarchar(10) NULL, foto nvarchar(max) NULL, puntos nvarchar(20) NULL, recomendado nvarchar(50) NULL
GO

-- 082_part: a stock movement as the Inventario class posts it
ALTER TABLE movsinv ADD articulo nvarchar(30) NULL, movimiento int NULL, ent_sal nvarchar(1) NULL, tipo_movim nvarchar(10) NULL, no_referen int NULL, almacen int NULL, f_movim datetime NULL, hora nvarchar(20) NULL, cantidad decimal(18,4) NULL, cerrado int NULL, usuario nvarchar(20) NULL, usufecha datetime NULL, precio_vta decimal(18,4) NULL, usuhora nvarchar(20) NULL, por_costea decimal(18,4) NULL, operacion nvarchar(10) NULL, id_entrada int NULL, id_salida int NULL, claveadd nvarchar(30) NULL, donativo decimal(18,4) NULL, prcantidad decimal(18,4) NULL, reordena int NULL, afectacosto int NULL, existencia decimal(18,4) NULL, costo decimal(18,4) NULL, costopromedio decimal(18,4) NULL, exist_alm decimal(18,4) NULL
GO

-- 082_part: kits assembled at sale time
ALTER TABLE prods ADD kit int NULL, ensambladoenlinea int NULL
GO

-- 082_part: stock per warehouse
CREATE TABLE existenciaalmacen (
    almacen int NULL,
    articulo nvarchar(30) NULL,
    existencia decimal(18,4) NULL
)
GO

-- 082_part: movement types that recalculate the average cost
CREATE TABLE tipominv (
    tipo_movim nvarchar(10) NULL,
    afectacosto int NULL
)
GO

-- 082_part: articles whose stock changed, for the sync service
CREATE TABLE articulosServicio (
    articulo nvarchar(30) NULL
)
GO

-- 082_part: the components of a kit
CREATE TABLE comppart (
    articulo nvarchar(30) NULL,
    componente nvarchar(30) NULL,
    almacen int NULL,
    cantidad decimal(18,4) NULL
)
GO

-- 082_part: the batch size of a kit recipe
CREATE TABLE componen (
    articulo nvarchar(30) NULL,
    minimo decimal(18,4) NULL
)
GO

-- 082_part: package keys of an article
CREATE TABLE clavesadd (
    articulo nvarchar(30) NULL,
    clave nvarchar(30) NULL,
    cantidad decimal(18,4) NULL,
    existencia decimal(18,4) NULL
)
GO

-- 064_My: customer types.
CREATE TABLE tipos (
    tipo nvarchar(20) NULL,
    descrip nvarchar(100) NULL
)
GO

-- 064_My: the queue of changes to send to the cloud.
CREATE TABLE mensajesparalanube (
    mensaje nvarchar(50) NULL,
    tipo nvarchar(50) NULL,
    emisor nvarchar(50) NULL,
    guid nvarchar(50) NULL
)
GO

-- 064_My: the address columns of a customer that the import writes.
ALTER TABLE clients ADD localidad nvarchar(100) NULL, numeroExterior nvarchar(20) NULL, numeroInterior nvarchar(20) NULL
GO

-- 083_solberix: purchase order headers, keyed by guid (solberix.orden)
CREATE TABLE orden (
    orden int NULL,
    ordprov nvarchar(20) NULL,
    proveedor nvarchar(20) NULL,
    almacen int NULL,
    costo decimal(18,4) NULL,
    datos nvarchar(max) NULL,
    desc1 decimal(18,4) NULL,
    desc2 decimal(18,4) NULL,
    desc3 decimal(18,4) NULL,
    desc4 decimal(18,4) NULL,
    desc5 decimal(18,4) NULL,
    descuento decimal(18,4) NULL,
    desglose int NULL,
    entrega datetime NULL,
    estado nvarchar(10) NULL,
    exportado int NULL,
    f_emision datetime NULL,
    guid nvarchar(50) NULL,
    importe decimal(18,4) NULL,
    impuesto decimal(18,4) NULL,
    moneda nvarchar(10) NULL,
    observ nvarchar(max) NULL,
    pedido int NULL,
    precio nvarchar(20) NULL,
    sucursal nvarchar(20) NULL,
    tipo nvarchar(20) NULL,
    tipo_cam decimal(18,4) NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL
)
GO

-- 083_solberix: purchase order lines, keyed by guid (solberix.ordpar)
CREATE TABLE ordpar (
    orden int NULL,
    partida int NULL,
    articulo nvarchar(30) NULL,
    backorder int NULL,
    cantidad decimal(18,4) NULL,
    claveadd nvarchar(30) NULL,
    descuento decimal(18,4) NULL,
    descuentoadicional decimal(18,4) NULL,
    fechaentrega datetime NULL,
    gasto decimal(18,4) NULL,
    guid nvarchar(50) NULL,
    guidorden nvarchar(50) NULL,
    id_entrada int NULL,
    iespecial decimal(18,4) NULL,
    impuesto decimal(18,4) NULL,
    observ nvarchar(max) NULL,
    por_surt decimal(18,4) NULL,
    prcantidad decimal(18,4) NULL,
    precio decimal(18,4) NULL,
    surtido decimal(18,4) NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL
)
GO

-- 098_part: the line guid of a stock movement
ALTER TABLE movsinv ADD puid nvarchar(50) NULL
GO

-- 081_part: per-diner bills: amount and whether printed (SELECCTARESTAURANT)
ALTER TABLE r_cuentasPorComensal ADD importe decimal(18,2) NULL, impresa int NULL
GO

-- 081_part: what each diner of a table ordered
ALTER TABLE r_comandas ADD comensal int NULL, articulo nvarchar(30) NULL, precio decimal(18,2) NULL
GO

-- 081_part: the restaurant menu
CREATE TABLE r_menu (
    articulo nvarchar(30) NULL,
    descripcion1 nvarchar(100) NULL
)
GO

-- 081_part: the invoice printer of each station
ALTER TABLE estaciones ADD ImpFact nvarchar(100) NULL
GO

-- 023_part: the account's branches, imported from the cloud (timestampAzure: the newest imported).
CREATE TABLE sucursal (
    sucursal nvarchar(20) NULL,
    descrip nvarchar(100) NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    direccion nvarchar(200) NULL,
    ip nvarchar(100) NULL,
    basedatos nvarchar(100) NULL,
    passworddb nvarchar(100) NULL,
    usuariodb nvarchar(100) NULL,
    driver nvarchar(100) NULL,
    puerto nvarchar(20) NULL,
    precios nvarchar(20) NULL,
    ventas nvarchar(20) NULL,
    proveedor nvarchar(20) NULL,
    email nvarchar(100) NULL,
    cliente nvarchar(20) NULL,
    pais nvarchar(50) NULL,
    calle nvarchar(100) NULL,
    numeroexterior nvarchar(20) NULL,
    numerointerior nvarchar(20) NULL,
    colonia nvarchar(100) NULL,
    localidad nvarchar(100) NULL,
    municipio nvarchar(100) NULL,
    cp nvarchar(10) NULL,
    serie nvarchar(20) NULL,
    almacen nvarchar(20) NULL,
    estado nvarchar(50) NULL,
    version int NULL,
    dispositivo nvarchar(50) NULL,
    latitud float NULL,
    longitud float NULL,
    marca nvarchar(50) NULL,
    region nvarchar(50) NULL,
    formato nvarchar(50) NULL,
    timestampAzure nvarchar(50) NULL,
    cerrado int NULL
)
GO

-- 065_part: sales orders downloaded from the cloud and their lines (the job adds pedidos.account, guid).
CREATE TABLE pedidos (
    pedido int IDENTITY(1,1) NOT NULL,
    no_ped int NULL,
    f_emision datetime NULL,
    cliente nvarchar(30) NULL,
    vend nvarchar(20) NULL,
    importe decimal(18,4) NULL,
    descuento decimal(18,4) NULL,
    impuesto decimal(18,4) NULL,
    precio int NULL,
    costo decimal(18,4) NULL,
    almacen int NULL,
    estado nvarchar(10) NULL,
    observ nvarchar(max) NULL,
    tipo_cam decimal(18,4) NULL,
    moneda nvarchar(10) NULL,
    desc1 decimal(18,4) NULL,
    desc2 decimal(18,4) NULL,
    desc3 decimal(18,4) NULL,
    desc4 decimal(18,4) NULL,
    desc5 decimal(18,4) NULL,
    desglose int NULL,
    cobranza int NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    relacion int NULL,
    pedcli nvarchar(50) NULL,
    aplicardes int NULL,
    autorizado int NULL,
    entrega datetime NULL,
    tipo nvarchar(10) NULL,
    sucremota nvarchar(20) NULL,
    cotizaremota int NULL,
    auto int NULL,
    donativo decimal(18,4) NULL,
    ocupado int NULL
)
GO

CREATE TABLE pedpar (
    pedido int NULL,
    articulo nvarchar(30) NULL,
    cantidad decimal(18,4) NULL,
    surtido decimal(18,4) NULL,
    por_surt decimal(18,4) NULL,
    precio decimal(18,4) NULL,
    descuento decimal(18,4) NULL,
    impuesto decimal(18,4) NULL,
    observ nvarchar(max) NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    almacen int NULL,
    lista int NULL,
    clave nvarchar(30) NULL,
    prcantidad decimal(18,4) NULL,
    prdescrip nvarchar(100) NULL,
    backorder int NULL,
    donativo decimal(18,4) NULL,
    guid nvarchar(38) NULL,
    puid nvarchar(50) NULL
)
GO

-- 065_part: the SAT keys of a product and the city of a customer, as new ones are made.
ALTER TABLE prods ADD claveprodserv nvarchar(20) NULL, claveunidad nvarchar(20) NULL
GO
ALTER TABLE clients ADD ciudad nvarchar(100) NULL
GO

-- 084_My: the password of a user (kept shifted, as the attendance check reads it)
ALTER TABLE usuarios ADD clave nvarchar(50) NULL
GO

-- 084_My: the fingerprint templates of the users
CREATE TABLE usuarioshuella (
    usuario nvarchar(20) NULL,
    huella varbinary(max) NULL
)
GO

-- 084_My: employees, created on their first attendance
CREATE TABLE empleados (
    empleado nvarchar(20) NULL,
    nombre nvarchar(100) NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    horaentrada nvarchar(20) NULL,
    horasalida nvarchar(20) NULL,
    imagen nvarchar(max) NULL
)
GO

-- 084_My: attendance records
CREATE TABLE asistencia (
    id int NULL,
    fechahora nvarchar(30) NULL,
    retardo nvarchar(20) NULL,
    empleado nvarchar(20) NULL,
    fecha datetime NULL
)
GO

-- 066_part: the company data printed on a purchase order.
ALTER TABLE econfig ADD direccion1 nvarchar(200) NULL, telefonos nvarchar(100) NULL, cp nvarchar(10) NULL, web nvarchar(100) NULL, email nvarchar(100) NULL
GO

-- 067_part: a station's configuration, as the service copies it to the terminals
ALTER TABLE estaciones ADD Moneda nvarchar(100) NULL, Almacen nvarchar(100) NULL, Venta nvarchar(100) NULL, Lector nvarchar(100) NULL, TantosFac nvarchar(100) NULL, ImpRem nvarchar(100) NULL, TantosRem nvarchar(100) NULL, TantosDev nvarchar(100) NULL, ImpDev nvarchar(100) NULL, CobroFac nvarchar(100) NULL, CobroRem nvarchar(100) NULL, CommPort nvarchar(100) NULL, DigitoComm nvarchar(100) NULL, VentaRapida nvarchar(100) NULL, Velocidad nvarchar(100) NULL, AGENTE nvarchar(100) NULL, RPRODS nvarchar(100) NULL, RCLIENTES nvarchar(100) NULL, MUSICA nvarchar(100) NULL, Cajon nvarchar(100) NULL, CambiarDoc nvarchar(100) NULL, COMPRARAPIDA nvarchar(100) NULL, PAGACOMPRA nvarchar(100) NULL, PartFac nvarchar(100) NULL, MONITOR nvarchar(100) NULL, SerieLote nvarchar(100) NULL, Pagos nvarchar(100) NULL, Precant nvarchar(100) NULL, ConcentraVentas nvarchar(100) NULL, servidor nvarchar(100) NULL, Bitacora nvarchar(100) NULL, Gastos nvarchar(100) NULL, Viaje nvarchar(100) NULL, cobroencaja nvarchar(100) NULL, vencomp nvarchar(100) NULL, Incrementos nvarchar(100) NULL, CallerId nvarchar(100) NULL, unidadespunto nvarchar(100) NULL, recestaciones nvarchar(100) NULL, existenciapunto nvarchar(100) NULL, enventa nvarchar(100) NULL, porsurt nvarchar(100) NULL, autorizapedido nvarchar(100) NULL, intereses nvarchar(100) NULL, decimales nvarchar(100) NULL, ndecimales nvarchar(100) NULL, scajon nvarchar(100) NULL, pcajon nvarchar(100) NULL, bascula nvarchar(100) NULL, procbascula nvarchar(100) NULL, pbascula nvarchar(100) NULL, torreta nvarchar(100) NULL, proctorreta nvarchar(100) NULL, ptorreta nvarchar(100) NULL, inventario nvarchar(100) NULL, precios nvarchar(100) NULL, lectorserial nvarchar(100) NULL, proclector nvarchar(100) NULL, plector nvarchar(100) NULL, Desconectado nvarchar(100) NULL, Imagen nvarchar(max) NULL, informacion nvarchar(100) NULL, ProcDesc nvarchar(100) NULL, PuntoDeVenta nvarchar(100) NULL, cliente nvarchar(100) NULL, PorUsuario nvarchar(100) NULL, sucursales nvarchar(100) NULL, ticket nvarchar(100) NULL, ticketcorte nvarchar(100) NULL, configticket nvarchar(100) NULL, ietiquetas nvarchar(100) NULL, ietiquetasmarca nvarchar(100) NULL, ietiquetaspuerto nvarchar(100) NULL, basculalector nvarchar(100) NULL, vbascula nvarchar(100) NULL, bitbascula nvarchar(100) NULL, paridadbascula nvarchar(100) NULL, vtorreta nvarchar(100) NULL, bittorreta nvarchar(100) NULL, paridadtorreta nvarchar(100) NULL, agregaprod nvarchar(100) NULL, vendedor nvarchar(100) NULL, busquedagrafica nvarchar(100) NULL, impsalidas nvarchar(100) NULL, tantossalidas nvarchar(100) NULL, PrecioDeCliente nvarchar(100) NULL, presentacion nvarchar(100) NULL, cobranza nvarchar(100) NULL, Duplicado nvarchar(100) NULL, unaventapendiente nvarchar(100) NULL, comodin nvarchar(100) NULL, pagosparciales nvarchar(100) NULL, cobrohora nvarchar(100) NULL, horas nvarchar(100) NULL, comodinobligatorio nvarchar(100) NULL, columnadescuento nvarchar(100) NULL, columnapresentacion nvarchar(100) NULL, leyendacomodin nvarchar(100) NULL, basculaestabilizacion nvarchar(100) NULL, Trazar nvarchar(100) NULL, verificador nvarchar(100) NULL, solicitarseries nvarchar(100) NULL, solicitarlotes nvarchar(100) NULL, touchscreen nvarchar(100) NULL, conimpuesto nvarchar(100) NULL, ventasportelefono nvarchar(100) NULL, bloquear nvarchar(100) NULL, miservidor nvarchar(100) NULL, scriptinicio nvarchar(100) NULL, preferentementeefectivo nvarchar(100) NULL, serieFactura nvarchar(100) NULL, serieNC nvarchar(100) NULL, serieTicketFactura nvarchar(100) NULL, serieRemision nvarchar(100) NULL, serieTicket nvarchar(100) NULL, terminalCobro nvarchar(100) NULL, idStoreTerminal nvarchar(100) NULL, numeroTerminal nvarchar(100) NULL, tipoTerminal nvarchar(100) NULL, tiempoAire nvarchar(100) NULL, serieTiempoAire nvarchar(100) NULL, usuarioTiempoAire nvarchar(100) NULL, passwordTiempoAire nvarchar(100) NULL, cajeroTiempoAire nvarchar(100) NULL, mensajeTerminal nvarchar(100) NULL, mensajeTiempoAire nvarchar(100) NULL, lectorHuella nvarchar(100) NULL, modeloLectorHuella nvarchar(100) NULL, FactEInPOS nvarchar(100) NULL, tockens nvarchar(100) NULL, sincronizado1 nvarchar(100) NULL, pines nvarchar(100) NULL, TecladoCobro nvarchar(100) NULL, cajadecobro nvarchar(100) NULL, FreeCommerce nvarchar(100) NULL
GO

-- 068_part: the sale-line columns the ticket lists (numeric ones are written into its SQL as they stand)
ALTER TABLE partvta ADD kit int DEFAULT 0 NULL, iespecial decimal(18,4) DEFAULT 0 NULL, puntadas int DEFAULT 0 NULL, colores int DEFAULT 0 NULL, verificado int DEFAULT 0 NULL, A01 decimal(18,4) DEFAULT 0 NULL, venta3 int DEFAULT 0 NULL
GO

-- 068_part: the sale concept, the promotion winner and the branches of a sale
ALTER TABLE ventas ADD ganador int NULL, ganadorarticulo nvarchar(30) NULL, ganadorcodigo nvarchar(30) NULL, filiales nvarchar(50) NULL
GO

-- 068_part: the per-litre IEPS of a product
ALTER TABLE prods ADD iepslitro2 decimal(18,4) NULL
GO

-- 068_part: the sale an order became
ALTER TABLE pedidos ADD venta int NULL
GO

-- 068_part: the card payments of a sale, printed on its ticket.
CREATE TABLE BBVA_Transacciones (
    venta int NULL,
    NumeroTarjeta nvarchar(30) NULL,
    ProductoTarjeta nvarchar(5) NULL,
    Afiliacion nvarchar(30) NULL,
    NumeroTerminal nvarchar(30) NULL,
    ModoLectura nvarchar(5) NULL,
    SecuenciaTransaccion nvarchar(30) NULL,
    ReferenciaFinanciera nvarchar(50) NULL,
    Autorizacion nvarchar(30) NULL,
    AplicacionTarjeta nvarchar(50) NULL,
    CriptogramaTarjeta nvarchar(100) NULL,
    IdAplicacionTarjeta nvarchar(50) NULL,
    EmisorTarjeta nvarchar(50) NULL,
    Importe decimal(18,2) NULL,
    FechaHora datetime NULL,
    PesosRedimidos decimal(18,2) NULL,
    Firma nvarchar(20) NULL,
    TarjetaHabiente nvarchar(100) NULL,
    SaldoAnteriorPuntos decimal(18,2) NULL,
    PuntosRedimidos decimal(18,2) NULL,
    SaldoPuntosDisponibles decimal(18,2) NULL
)
GO

-- 069_part: the user columns that a login from the cloud writes
ALTER TABLE usuarios ADD camfecha int NULL, periodos int NULL, numpoliza int NULL
GO

-- 045_part: orders waiting for the kitchen printers (confComandera 1 = to print, 2 = printed), the
-- kitchen printer of each dish, and the diners' choices and notes on an order.
ALTER TABLE r_comandas ADD confComandera int NULL
GO
ALTER TABLE r_menu ADD impresora nvarchar(50) NULL
GO
CREATE TABLE r_seleccioncomensal (
    id int IDENTITY(1,1) NOT NULL,
    id_comanda int NULL,
    idcomanda2 int NULL,
    seleccion nvarchar(100) NULL,
    notas nvarchar(200) NULL
)
GO

-- 142_part: the dish editor (RES_ALTADEPLATILLO): menu classifications, the dish and its components
CREATE TABLE r_clasificacion (
    clasificacion nvarchar(50) NULL,
    descripcion nvarchar(100) NULL,
    incluirencarta bit NULL
)
GO
ALTER TABLE r_menu ADD id int IDENTITY(1,1), clasificacion nvarchar(50) NULL, subclasificacion nvarchar(50) NULL, descripcion2 nvarchar(100) NULL, descripcion3 nvarchar(100) NULL, imagen nvarchar(255) NULL, precio decimal(18,2) NULL, incluirencarta bit NULL
GO
CREATE TABLE r_componentes (
    id_menu int NULL,
    articulo nvarchar(100) NULL,
    opcion1 nvarchar(100) NULL,
    opcion2 nvarchar(100) NULL,
    opcion3 nvarchar(100) NULL
)
GO
ALTER TABLE prods ADD imagen nvarchar(255) NULL, usuario nvarchar(20) NULL, usufecha datetime NULL, usuhora nvarchar(20) NULL
GO

-- 102_My: the promotions that the central office sends to the terminals, their rules by day and their items
CREATE TABLE promociones (
    id int IDENTITY(1,1) NOT NULL,
    guid nvarchar(50) NULL,
    codigo nvarchar(50) NULL,
    promocion nvarchar(100) NULL,
    porcentaje decimal(18,4) NULL,
    descripcion nvarchar(255) NULL,
    tipo nvarchar(50) NULL
)
GO

CREATE TABLE promopordia (
    id int IDENTITY(1,1) NOT NULL,
    idpromo int NULL,
    promocion nvarchar(100) NULL,
    fechainicial datetime NULL,
    fechafinal datetime NULL,
    dias int NULL, lunes int NULL, martes int NULL, miercoles int NULL, jueves int NULL, viernes int NULL, sabado int NULL, domingo int NULL,
    horario int NULL,
    horainicial nvarchar(10) NULL,
    horafinal nvarchar(10) NULL,
    pordescuento int NULL,
    porcentaje decimal(18,4) NULL,
    porcantidad int NULL,
    cantidad1 decimal(18,4) NULL,
    cantidad2 decimal(18,4) NULL,
    porcantxprecio int NULL,
    cantidad3 decimal(18,4) NULL,
    importe decimal(18,4) NULL,
    productogratis decimal(18,4) NULL,
    importegratis decimal(18,4) NULL,
    cantidad4 decimal(18,4) NULL,
    porprecio int NULL,
    precio2 decimal(18,4) NULL,
    articulo nvarchar(30) NULL,
    linea nvarchar(30) NULL,
    activa int NULL,
    DescuentoVP decimal(18,4) NULL,
    ValorDescuentoVP decimal(18,4) NULL,
    ImporteVP decimal(18,4) NULL,
    VPiezas decimal(18,4) NULL,
    ImporteVP1 decimal(18,4) NULL,
    Importe2x3 decimal(18,4) NULL
)
GO

CREATE TABLE promocionesdet (
    idpromo int NULL,
    articulo nvarchar(30) NULL
)
GO

-- 071_part: the cloud permissions of a user
ALTER TABLE usuarios ADD cydaro nvarchar(250) NULL
GO

-- 071_part: whether users sign in against the cloud account
ALTER TABLE cfd_datos ADD loginporazure int NULL
GO

-- 047_part: the weekday on which a customer gets its account statement by e-mail (its name, as the
-- program's culture writes it). The job makes EdoCuentaDatos and EdoCuentaEnviado itself.
ALTER TABLE clients ADD DiaEnviar nvarchar(20) NULL
GO

-- 124_part: price-list changes waiting for their date, and the prices per zone (sucprod).
CREATE TABLE listasporaplicar (
    id int IDENTITY(1,1) NOT NULL,
    sku nvarchar(30) NULL,
    descripcion nvarchar(100) NULL,
    unidad nvarchar(20) NULL,
    linea nvarchar(20) NULL,
    marca nvarchar(20) NULL,
    impuesto nvarchar(20) NULL,
    precioDeVenta decimal(18,4) NULL,
    precioEspecial decimal(18,4) NULL,
    costo decimal(18,4) NULL,
    claveinterna nvarchar(30) NULL,
    fechaAplicacion nvarchar(8) NULL,
    aplicado int NULL
)
GO

CREATE TABLE sucprod (
    articulo nvarchar(30) NULL,
    sucursal nvarchar(20) NULL,
    activo int NULL,
    fechaOperacion nvarchar(8) NULL,
    precio1 decimal(18,4) NULL, precio2 decimal(18,4) NULL, precio3 decimal(18,4) NULL, precio4 decimal(18,4) NULL, precio5 decimal(18,4) NULL,
    precio6 decimal(18,4) NULL, precio7 decimal(18,4) NULL, precio8 decimal(18,4) NULL, precio9 decimal(18,4) NULL, precio10 decimal(18,4) NULL,
    util1 decimal(18,4) NULL, util2 decimal(18,4) NULL, util3 decimal(18,4) NULL, util4 decimal(18,4) NULL, util5 decimal(18,4) NULL,
    util6 decimal(18,4) NULL, util7 decimal(18,4) NULL, util8 decimal(18,4) NULL, util9 decimal(18,4) NULL, util10 decimal(18,4) NULL,
    Cantidad1 decimal(18,4) NULL, Cantidad2 decimal(18,4) NULL, Cantidad3 decimal(18,4) NULL, Cantidad4 decimal(18,4) NULL, Cantidad5 decimal(18,4) NULL,
    Cantidad6 decimal(18,4) NULL, Cantidad7 decimal(18,4) NULL, Cantidad8 decimal(18,4) NULL, Cantidad9 decimal(18,4) NULL, Cantidad10 decimal(18,4) NULL
)
GO

ALTER TABLE prods ADD modificaprecio int NULL, subfamilia nvarchar(30) NULL, observ nvarchar(max) NULL
GO

ALTER TABLE clavesadd ADD dato1 nvarchar(50) NULL, dato2 nvarchar(50) NULL, usuario nvarchar(20) NULL, usufecha datetime NULL, usuhora nvarchar(20) NULL, unidad nvarchar(20) NULL, precio decimal(18,4) NULL, imagen nvarchar(255) NULL
GO

-- 163_part: users of the web reports, the reports each may see and their pictures.
CREATE TABLE RV_usuarios (
    usuario nvarchar(20) NULL,
    nombre nvarchar(100) NULL,
    password nvarchar(100) NULL,
    activa int NULL,
    usuario1 nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    version int NULL,
    nube int NULL
)
GO

CREATE TABLE RV_reportes (
    usuario nvarchar(20) NULL,
    reporte nvarchar(100) NULL,
    activareporte int NULL,
    usuario1 nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL
)
GO

CREATE TABLE RV_image (
    usuario nvarchar(20) NULL,
    rutaImagen nvarchar(255) NULL,
    imagen nvarchar(max) NULL,
    usuUsuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL
)
GO

-- 164_My: what the cloud's messages mark on a sale (invoiced: uuid, series and folio; in the cloud).
ALTER TABLE ventas ADD uuid nvarchar(50) NULL, facturado int NULL, seriefactura nvarchar(20) NULL, foliofactura nvarchar(20) NULL, enlanube nvarchar(10) NULL
GO

-- 049_part: price-list changes imported from a CSV: blocked flag and the prices of three zones.
ALTER TABLE listasporaplicar ADD bloqueado nvarchar(1) NULL, zona1 decimal(18,4) NULL, zona2 decimal(18,4) NULL, zona3 decimal(18,4) NULL
GO

-- 050_part: the touch screen's settings of a station (read whole), and whether a user may give
-- discounts on a sale line (MODIFICAPARTIDA).
CREATE TABLE configtouch (
    estacion nvarchar(20) NULL
)
GO
CREATE TABLE usuventas (
    usuario nvarchar(20) NULL,
    descuento int NULL
)
GO

-- 024_solberix: an order's header is found by its guid (with account, as 065_part adds them together);
-- a line's number comes back from its insert.
ALTER TABLE pedidos ADD datos nvarchar(max) NULL, account nvarchar(50) NULL, guid nvarchar(38) NULL
GO
ALTER TABLE pedpar ADD id_salida int IDENTITY(1,1) NOT NULL
GO

-- 051_part: the web-report users, their reports and pictures are sent to the cloud by their UIDD,
-- nube = 1 once sent.
ALTER TABLE RV_usuarios ADD UIDD nvarchar(50) NULL
GO
ALTER TABLE RV_reportes ADD UIDD nvarchar(50) NULL, nube int NULL
GO
ALTER TABLE RV_image ADD UIDD nvarchar(50) NULL, nube int NULL
GO

-- 166_part (RES_MESAS): the table's diners, tip and printer.
ALTER TABLE r_mesas ADD comensales int NULL, propina_porcentaje decimal(18,4) NULL, propina_importe decimal(18,4) NULL, impresora nvarchar(100) NULL
GO

-- 166_part (RES_MESAS): an order being cancelled, and one taken at the till.
ALTER TABLE r_comandas ADD eliminado int NULL, encaja int NULL
GO

-- 166_part (RES_MESAS): the other columns a table's pending sale is written with.
ALTER TABLE ventas ADD cierretienda int NULL, importar int NULL, ventaremota int NULL, comodin nvarchar(50) NULL, nodesglosedetalle int NULL, Transporte nvarchar(50) NULL, Repartidor nvarchar(50) NULL, horasalida nvarchar(20) NULL, horaregreso nvarchar(20) NULL, comisiontel decimal(18,4) NULL, verificado int NULL, pagado int NULL, comisionvendedor decimal(18,4) NULL, comodin1 nvarchar(50) NULL, comodin2 nvarchar(50) NULL, comodin3 nvarchar(50) NULL, comodin4 nvarchar(50) NULL, fechacierre datetime NULL, businessintelligence int NULL, pedido int NULL, cambioDeEstado nvarchar(50) NULL
GO

-- 166_part (RES_MESAS): weight and lot of a sale line.
ALTER TABLE partvta ADD peso decimal(18,4) NULL, lote nvarchar(50) NULL
GO

-- 052_part: customers' zones, salespeople and collectors (WR_VENTAS_CLIENTES).
CREATE TABLE zonas (
    zona nvarchar(20) NULL,
    descrip nvarchar(100) NULL
)
GO
CREATE TABLE vends (
    vend nvarchar(20) NULL,
    nombre nvarchar(100) NULL
)
GO
CREATE TABLE cobrad (
    cobrador nvarchar(20) NULL,
    nombre nvarchar(100) NULL
)
GO

-- 025_part: quick checkout: the dollar rate, vouchers, the online-store notes, and what a sale,
-- a product and a customer's credit keep of it.
CREATE TABLE monedas (
    moneda nvarchar(10) NULL,
    tc decimal(18,4) NULL,
    usufecha datetime NULL
)
GO
CREATE TABLE vales (
    vale int NULL,
    importe decimal(18,2) NULL,
    pagado int NULL
)
GO
CREATE TABLE NotasWC (
    orden int NULL,
    nota nvarchar(max) NULL,
    paracliente int NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    estacion nvarchar(20) NULL
)
GO
ALTER TABLE ventas ADD orden int NULL, online int NULL, concepto4 nvarchar(50) NULL, tocken nvarchar(100) NULL, estatuswc nvarchar(20) NULL, sincwc int NULL
GO
ALTER TABLE prods ADD por_surt decimal(18,4) NULL
GO
ALTER TABLE clients ADD saldo decimal(18,2) NULL
GO

-- 054_part: the last cloud upgrade applied, and who brought each script or form in and when.
CREATE TABLE azuretables (
    upgrades nvarchar(max) NULL
)
GO
ALTER TABLE formatosdelta ADD catalogo nvarchar(50) NULL, usuario nvarchar(20) NULL
GO
ALTER TABLE formasdelta ADD usuario nvarchar(20) NULL, usufecha datetime NULL, usuhora nvarchar(20) NULL
GO

-- 145_part: the serial numbers and lots of what a sale (remisión) takes out
CREATE TABLE series (
    serie nvarchar(50) NULL,
    articulo nvarchar(30) NULL,
    entrada int NULL,
    numerooperacion int NULL
)
GO
CREATE TABLE lotes (
    lote nvarchar(50) NULL,
    articulo nvarchar(30) NULL,
    entrada int NULL,
    documento nvarchar(20) NULL,
    cantidad decimal(18,4) NULL
)
GO

-- 146_solberix: the collection record's folio, series and uuid, and the key of its detail lines
ALTER TABLE cobranza ADD folio nvarchar(20) NULL, serie nvarchar(20) NULL, uuid nvarchar(50) NULL
GO
ALTER TABLE cobdet ADD id int IDENTITY(1,1), folio nvarchar(20) NULL, serie nvarchar(20) NULL, uuid nvarchar(50) NULL
GO

-- 166_part (RES_MESAS): a new order is not yet sent to the kitchen (confComandera 0, the value the table
-- screen looks for); the orders are written without it.
ALTER TABLE r_comandas ADD CONSTRAINT DF_r_comandas_confComandera DEFAULT 0 FOR confComandera
GO

-- 086_part: the customer columns copied between the terminals and the central database
ALTER TABLE clients ADD numero nvarchar(100) NULL, comision decimal(18,4) NULL, nuevo int NULL, uso nvarchar(100) NULL, guid nvarchar(100) NULL, tiendaAsignada nvarchar(100) NULL, genero nvarchar(100) NULL, vigenciaInicial datetime NULL, fechaVencimiento datetime NULL, limitedia decimal(18,4) NULL, limitemensual decimal(18,4) NULL, horario nvarchar(100) NULL, diasservicio nvarchar(100) NULL, estatus nvarchar(100) NULL, folio int NULL, Unidaddenegocio nvarchar(100) NULL
GO

-- 086_part: who last changed a customer type
ALTER TABLE tipos ADD usuario nvarchar(20) NULL, usufecha datetime NULL, usuhora nvarchar(20) NULL
GO

-- 086_part: who last changed a zone
ALTER TABLE zonas ADD usuario nvarchar(20) NULL, usufecha datetime NULL, usuhora nvarchar(20) NULL
GO

-- 086_part: salespeople: commission, state
ALTER TABLE vends ADD comision decimal(18,4) NULL, usuario nvarchar(20) NULL, usufecha datetime NULL, usuhora nvarchar(20) NULL, Activo int NULL, foraneo int NULL
GO

-- 086_part: collectors: commission
ALTER TABLE cobrad ADD comision decimal(18,4) NULL, usuario nvarchar(20) NULL, usufecha datetime NULL, usuhora nvarchar(20) NULL
GO

-- 086_part: the contacts of a customer
CREATE TABLE contactos (
    cliente nvarchar(20) NULL,
    nombre nvarchar(100) NULL,
    puesto nvarchar(50) NULL,
    email nvarchar(100) NULL,
    telefono nvarchar(50) NULL,
    celular nvarchar(50) NULL
)
GO

-- 086_part: the shipping addresses of a customer
CREATE TABLE diremb (
    cliente nvarchar(20) NULL,
    Direccion nvarchar(max) NULL,
    claveembarque nvarchar(20) NULL
)
GO

-- 064_My: a new customer gets its guid from the database (the import reads it back to queue the customer for the cloud)
ALTER TABLE clients ADD CONSTRAINT DF_clients_guid DEFAULT NEWID() FOR guid
GO

-- 059_part: a diner's choice for each component of a dish (R_PREFERENCIAS), and the order line marked
-- changed (actualizado = 0) when its choices are saved.
ALTER TABLE r_seleccioncomensal ADD id_menu int NULL, componente nvarchar(100) NULL, opcion1 nvarchar(100) NULL, opcion2 nvarchar(100) NULL, opcion3 nvarchar(100) NULL, actualizado int NULL
GO
ALTER TABLE r_comandas ADD actualizado int NULL
GO

-- 126_My: the accounting entries (pólizas) that the Polizas report lists.
CREATE TABLE conspoliza (
    tipo nvarchar(10) NULL,
    numpol int NULL,
    Orden int NULL,
    codagrup nvarchar(20) NULL,
    NumCta nvarchar(30) NULL,
    Descripcion nvarchar(100) NULL,
    debe decimal(18,2) NULL,
    haber decimal(18,2) NULL
)
GO

-- 151_solberix: the product columns its data class writes; brands, makers and locations
ALTER TABLE prods ADD bajocosto int NULL, bloqueado int NULL, c2 decimal(18,4) NULL, c3 decimal(18,4) NULL, c4 decimal(18,4) NULL, c5 decimal(18,4) NULL, c6 decimal(18,4) NULL, c7 decimal(18,4) NULL, c8 decimal(18,4) NULL, c9 decimal(18,4) NULL, c10 decimal(18,4) NULL, fraccionario int NULL, granel int NULL, lote int NULL, precio4 decimal(18,4) NULL, precio5 decimal(18,4) NULL, precio6 decimal(18,4) NULL, precio7 decimal(18,4) NULL, precio8 decimal(18,4) NULL, precio9 decimal(18,4) NULL, precio10 decimal(18,4) NULL, peso decimal(18,4) NULL, serie int NULL, u1 decimal(18,4) NULL, u2 decimal(18,4) NULL, u3 decimal(18,4) NULL, u4 decimal(18,4) NULL, u5 decimal(18,4) NULL, u6 decimal(18,4) NULL, u7 decimal(18,4) NULL, u8 decimal(18,4) NULL, u9 decimal(18,4) NULL, u10 decimal(18,4) NULL, iepslitro decimal(18,4) NULL, impuestocloud nvarchar(20) NULL, sinvolumen int NULL
GO
CREATE TABLE marcas (
    marca nvarchar(20) NOT NULL PRIMARY KEY,
    descrip nvarchar(100) NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL
)
GO
CREATE TABLE fabricantes (
    fabricante nvarchar(20) NOT NULL PRIMARY KEY,
    nombre nvarchar(100) NULL
)
GO
CREATE TABLE ubicacion (
    ubicacion nvarchar(20) NOT NULL PRIMARY KEY,
    descrip nvarchar(100) NULL,
    usuario nvarchar(20) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL
)
GO

-- 060_My: the currencies as the central office sends them to the terminals.
ALTER TABLE monedas ADD nombre nvarchar(50) NULL, descrip nvarchar(100) NULL, base int NULL, usuario nvarchar(20) NULL, usuhora nvarchar(20) NULL, imagen nvarchar(255) NULL
GO

-- 127_part: the account's domains, sent with each sale (SALVAVENTASAZURE).
ALTER TABLE cfd_datos ADD dominios nvarchar(255) NULL
GO

-- 154_part: the notes of a dish on an order (RES_ROPCIONESPLATILLO)
ALTER TABLE r_comandas ADD observaciones nvarchar(max) NULL
GO

-- 028_part: what a product published to the cloud carries, a product's extra keys and the branch prices.
ALTER TABLE prods ADD autor nvarchar(100) NULL, color nvarchar(50) NULL, editorial nvarchar(100) NULL, guid nvarchar(50) NULL, maximo decimal(18,4) NULL, minimo decimal(18,4) NULL, modelo nvarchar(50) NULL, subfam1 nvarchar(30) NULL, subfam2 nvarchar(30) NULL, talla nvarchar(20) NULL, tema nvarchar(50) NULL, url nvarchar(250) NULL
GO
ALTER TABLE clavesadd ADD libre int NULL, exportado int NULL
GO

-- 089_part: outgoing stock documents (guid, statusazure, verificadoazure: ENVIASALIDAS adds them itself)
CREATE TABLE salidas (
    salida int NULL,
    ocupado int NULL,
    tipo_doc nvarchar(100) NULL,
    f_emision datetime NULL,
    importe decimal(18,4) NULL,
    costo decimal(18,4) NULL,
    almacen int NULL,
    estado nvarchar(100) NULL,
    observ nvarchar(max) NULL,
    datos nvarchar(max) NULL,
    usuario nvarchar(100) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(100) NULL,
    traspaso int NULL,
    almt int NULL,
    estraspaso int NULL,
    sucursal nvarchar(100) NULL,
    esparasucursal int NULL,
    entsuc int NULL,
    folio int NULL,
    estacion nvarchar(100) NULL,
    traspasoaestacion int NULL,
    estaciontraspaso nvarchar(100) NULL,
    cliente nvarchar(100) NULL,
    fecharetorno datetime NULL,
    ensamble int NULL,
    empleado nvarchar(100) NULL,
    paraempleado int NULL,
    direccionembarque nvarchar(100) NULL,
    pedimentos nvarchar(100) NULL,
    numeroorden nvarchar(100) NULL,
    traspasonube int NULL
)
GO

-- 089_part: outgoing stock lines (puid: added by the job itself)
CREATE TABLE salpart (
    salida int NULL,
    tipo_doc nvarchar(100) NULL,
    no_referen int NULL,
    articulo nvarchar(100) NULL,
    cantidad decimal(18,4) NULL,
    precio decimal(18,4) NULL,
    observ nvarchar(100) NULL,
    partida int NULL,
    id_salida int NULL,
    usuario nvarchar(100) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(100) NULL,
    prCantidad decimal(18,4) NULL,
    prDescrip nvarchar(100) NULL,
    claveAdd nvarchar(100) NULL,
    costo decimal(18,4) NULL,
    ensamble int NULL
)
GO

-- 103_part: the columns of a script that the central office copies to the terminals
ALTER TABLE formatosdelta ADD observ nvarchar(255) NULL, proyecto nvarchar(50) NULL, mrt nvarchar(max) NULL, sincronizado1 int NULL
GO

-- 030_part: what a stock movement sent to the cloud kardex carries, the branch of the company and the
-- movement types' names.
ALTER TABLE movsinv ADD valor decimal(18,4) NULL, partida int NULL, inicial decimal(18,4) NULL
GO
ALTER TABLE econfig ADD sucursal nvarchar(20) NULL
GO
ALTER TABLE tipominv ADD descrip nvarchar(100) NULL
GO

-- 160_FreeCommerce: the stored queries of the online-shop sync, what it marks as sent (sincwc), tags, variations, attributes
CREATE TABLE query (
    query nvarchar(50) NULL,
    sqlcol nvarchar(max) NULL
)
GO
ALTER TABLE prods ADD sincwc int NULL
GO
ALTER TABLE movsinv ADD sincwc int NULL
GO
ALTER TABLE ventas ADD observ1 nvarchar(max) NULL
GO
CREATE TABLE wcProdEtiquetas (
    guid nvarchar(50) NULL,
    articulo nvarchar(30) NULL,
    etiqueta nvarchar(100) NULL,
    sincwc int NULL
)
GO
CREATE TABLE prodsvariacion (
    guid nvarchar(50) NULL,
    articulo nvarchar(30) NULL,
    sincwc int NULL
)
GO
CREATE TABLE fc_prods_atributos (
    atributo nvarchar(100) NULL,
    azure int NULL
)
GO

-- 143_My: the data dictionary that the utility copies to SQLite
CREATE TABLE iadb (
    table_name nvarchar(100) NULL,
    field_name nvarchar(100) NULL,
    field_type nvarchar(50) NULL,
    user_readable nvarchar(100) NULL,
    is_identity int NULL,
    is_autoincrement int NULL,
    defaultvalue nvarchar(100) NULL,
    optional int NULL,
    usedefault int NULL,
    description nvarchar(max) NULL,
    validationcode nvarchar(max) NULL
)
GO

-- 131_part: the catalogue sent to the terminals (SERVICIOPRODS): the rest of the product columns,
-- kit comments, parts and options, and the order of the terminals' tasks.
ALTER TABLE prods ADD TopVenta int NULL, esblister int NULL, blistercant decimal(18,4) NULL, comvendedora decimal(18,4) NULL, Misc01 nvarchar(100) NULL, Misc02 nvarchar(100) NULL, Misc03 nvarchar(100) NULL, claveSAT nvarchar(20) NULL, claveUnidadSAT nvarchar(20) NULL, CLAVEPROVEEDOR nvarchar(30) NULL
GO
ALTER TABLE componen ADD Coment nvarchar(max) NULL
GO
ALTER TABLE comppart ADD observ nvarchar(max) NULL, idpartida int NULL, tiempo decimal(18,4) NULL
GO
CREATE TABLE compopt (
    id int NULL,
    articulo nvarchar(30) NULL,
    idOpcion int NULL
)
GO
ALTER TABLE terminaltareas ADD id int IDENTITY(1,1)
GO

-- 132_part: each queued change to send to the cloud is deleted by its number once sent.
ALTER TABLE mensajesparalanube ADD id int IDENTITY(1,1)
GO

-- 168_part: when the database is backed up (once a day or on the checked weekdays, at horaDelRespaldo)
-- and where to.
CREATE TABLE respaldos (
    estacion nvarchar(20) NULL,
    nombre nvarchar(100) NULL,
    ubicacionLocal1 nvarchar(255) NULL,
    ubicacionLocal2 nvarchar(255) NULL,
    ubicacionEnElServidor nvarchar(255) NULL,
    unaVez int NULL,
    cada int NULL,
    unaCada int NULL,
    unaCadaTiempo int NULL,
    losDias int NULL,
    lunes int NULL,
    martes int NULL,
    miercoles int NULL,
    jueves int NULL,
    viernes int NULL,
    sabado int NULL,
    domingo int NULL,
    enFechas int NULL,
    horaDelRespaldo nvarchar(20) NULL
)
GO

-- 035_part: the project of a form, copied from the central forms catalogue.
ALTER TABLE formasdelta ADD proyecto nvarchar(100) NULL
GO

-- 169_part: the characters that stand for { } [ ] " : in the JSON the program exchanges (one row).
CREATE TABLE jsonCaracteres (
    llaveA nvarchar(1) NOT NULL,
    llaveC nvarchar(1) NOT NULL,
    corcheteA nvarchar(1) NOT NULL,
    corcheteC nvarchar(1) NOT NULL,
    ComillaDoble nvarchar(1) NOT NULL,
    dosPuntos nvarchar(1) NOT NULL,
    usuario nvarchar(50) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(10) NULL
)
GO

-- 094_My: cash income concepts
CREATE TABLE coningre (
    concepto nvarchar(20) NULL,
    descrip nvarchar(100) NULL
)
GO

-- 094_My: cash outflow concepts
CREATE TABLE conegre (
    concepto nvarchar(20) NULL,
    descrip nvarchar(100) NULL
)
GO

-- 170_part: the user columns copied to the terminals.
ALTER TABLE usuarios ADD Foto nvarchar(max) NULL, activos int NULL, sacar int NULL, opera int NULL, facturar int NULL, cobrar int NULL, facturas int NULL, devoluc int NULL, pagos int NULL, cotiza int NULL, cobranza int NULL, modificaprecio int NULL, existencia int NULL, existsalidas int NULL, gerenciales int NULL, vendedor nvarchar(20) NULL, surtirpedidos int NULL, cobrador nvarchar(20) NULL, idTeller nvarchar(50) NULL, azureaccount nvarchar(100) NULL
GO

-- 170_part: what an option of a bar runs.
ALTER TABLE opcionesBarra ADD opcion nvarchar(50) NULL, tipoDeObjeto nvarchar(50) NULL, objetoAEjecutar nvarchar(100) NULL, modal int NULL
GO

-- 170_part: the group of a user's report.
ALTER TABLE usurep ADD grupo nvarchar(50) NULL
GO

-- 170_part: what a user may do at the till.
ALTER TABLE usuventas ADD precio int NULL, almacen int NULL, vendedor nvarchar(20) NULL, existencia int NULL, altaclientes int NULL, altavendedor int NULL, altaAlmacen int NULL, AltaMoneda int NULL, AltaArticulo int NULL, CancelarVenta int NULL, CorteX int NULL, CorteZ int NULL, Devolucion int NULL, DevPunto int NULL, CambioPrecios int NULL
GO

-- 170_part: the finger of a stored fingerprint.
ALTER TABLE usuarioshuella ADD dedo int NULL
GO

-- 170_part: the rights of each user (a tree of options: LLAVE, PARENT/PADRE), copied to the terminals.
CREATE TABLE derechos (
    USUARIO nvarchar(20) NULL,
    ID int NULL,
    LLAVE nvarchar(50) NULL,
    TEXTO nvarchar(100) NULL,
    PARENT nvarchar(50) NULL,
    PERMISO int NULL,
    TIPO nvarchar(20) NULL,
    PADRE nvarchar(50) NULL
)
GO

-- 170_part: a user's picture, copied to the terminals.
CREATE TABLE usuariosfoto (
    USUARIO nvarchar(20) NULL,
    foto nvarchar(max) NULL
)
GO

-- 038_part: old branch codes and the branch each now belongs to.
CREATE TABLE ClaveSucursales (
    sucursal nvarchar(20) NULL,
    SucursalNueva nvarchar(20) NULL
)
GO

-- 095_part: the backups made
CREATE TABLE fechasDeRespaldo (
    nombre nvarchar(100) NULL,
    estacion nvarchar(20) NULL,
    fecha datetime NULL,
    manual int NULL
)
GO

-- 096_My: the rotation class of a product
ALTER TABLE prods ADD clasificacion nvarchar(50) NULL
GO

-- 039_part: the help menu's groups and buttons (the table 161_part reads), as its maintenance screen keeps them.
ALTER TABLE configuracionmenuayuda ADD id int IDENTITY(1,1) NOT NULL
GO
ALTER TABLE configuracionmenuayuda ADD tipo nvarchar(30) NULL, proceso nvarchar(30) NULL, orden int NULL, grupo nvarchar(30) NULL, esgrupo smallint NULL, modal smallint NULL, imagen nvarchar(max) NULL, usuario nvarchar(30) NULL, usufecha datetime NULL, usuhora nvarchar(10) NULL
GO

-- 100_part: terminals to sync
ALTER TABLE terminales ADD sincConexion int NULL
GO

-- 134_part (PERMISOSPORGRUPO): the user groups (roles).
CREATE TABLE grupos (
    grupo nvarchar(50) NULL
)
GO

-- 135_part (respaldoaut): a backup date is found by its number.
ALTER TABLE fechasDeRespaldo ADD id int IDENTITY(1,1)
GO

-- 091_part: the touch screen menus: buttons of each business unit, left menu and right pages
CREATE TABLE touchscreen (
    unidaddenegocio nvarchar(20) NULL,
    boton nvarchar(50) NULL,
    izquierdaderecha nvarchar(20) NULL,
    orden int NULL,
    descripcion nvarchar(100) NULL,
    accion nvarchar(30) NULL,
    imagen nvarchar(100) NULL,
    botonpadre nvarchar(50) NULL,
    parametro nvarchar(50) NULL,
    opciones nvarchar(50) NULL
)
GO

-- 091_part: the option groups of a touch button
CREATE TABLE touchopciones (
    id int IDENTITY(1,1) NOT NULL,
    unidaddenegocio nvarchar(20) NULL,
    boton nvarchar(50) NULL,
    cantidad decimal(18,4) NULL
)
GO

-- 091_part: the options of a group
CREATE TABLE touchopcionesdetalle (
    id int IDENTITY(1,1) NOT NULL,
    id_opcion int NULL,
    boton nvarchar(50) NULL,
    Observaciones nvarchar(100) NULL,
    Cantidad decimal(18,4) NULL,
    precio decimal(18,4) NULL,
    forzoso int NULL,
    cantidadbase decimal(18,4) NULL,
    parametro nvarchar(50) NULL
)
GO

-- 091_part: what the touch screen sale keeps
ALTER TABLE ventas ADD archivoFE nvarchar(255) NULL, comprobanteXML nvarchar(max) NULL, concepto nvarchar(50) NULL, foliocaducidad nvarchar(50) NULL, importeLetra nvarchar(255) NULL, noAprobacion nvarchar(50) NULL, pago decimal(18,4) NULL, paraconcentrador int NULL, pedimentos nvarchar(max) NULL, pregunta1 nvarchar(100) NULL, pregunta2 nvarchar(100) NULL, pregunta3 nvarchar(100) NULL, pregunta4 nvarchar(100) NULL, pregunta5 nvarchar(100) NULL
GO

-- 091_part: what the touch screen keeps of a sale line
ALTER TABLE partvta ADD guid nvarchar(50) NULL, iepslitro decimal(18,4) NULL
GO

-- 115_solberix: the cloud keys and the device of a sale, and the service charge of a sale line
ALTER TABLE ventas ADD cuenta nvarchar(50) NULL, iddispositivo nvarchar(50) NULL, iddispositivoname nvarchar(100) NULL, partitionkey nvarchar(100) NULL, rowkey nvarchar(100) NULL
GO
ALTER TABLE partvta ADD importeservicio decimal(18,4) NULL
GO

-- 116_part: the cash cuts (X/Z) of each terminal, gathered centrally
CREATE TABLE corteszx (
    guid nvarchar(50) NULL,
    identificador nvarchar(50) NULL,
    corte nvarchar(10) NULL,
    cadenasalida nvarchar(max) NULL,
    totalventas decimal(18,4) NULL,
    estacion nvarchar(50) NULL,
    usufecha datetime NULL,
    usuhora nvarchar(20) NULL,
    totalingresos decimal(18,4) NULL,
    totalegresos decimal(18,4) NULL,
    totalcaja decimal(18,4) NULL,
    impuesto decimal(18,4) NULL,
    redondeo decimal(18,4) NULL,
    ventascredito decimal(18,4) NULL,
    valesemitidos decimal(18,4) NULL,
    valescambio decimal(18,4) NULL,
    ingresoscobranza decimal(18,4) NULL,
    totalventasUnidades decimal(18,4) NULL,
    clientesatendidos int NULL,
    cajero nvarchar(50) NULL,
    ventasgrabadas decimal(18,4) NULL,
    ventasImpuesto10 decimal(18,4) NULL,
    impuesto10 decimal(18,4) NULL,
    ventasImpuesto15 decimal(18,4) NULL,
    impuesto15 decimal(18,4) NULL,
    numero int NULL,
    importeCajero decimal(18,4) NULL,
    numerocorte int NULL,
    numerocorte_terminal nvarchar(20) NULL,
    terminal nvarchar(50) NULL,
    exportado int NULL
)
GO

-- 138_My: whether a form was synchronised, sent to the terminals with it.
ALTER TABLE formasdelta ADD sincronizado1 int NULL
GO

-- 117_part: the estimated and the actual purchase of a supplier's visit
ALTER TABLE visitaDeProveedores ADD montoEstimado decimal(18,2) NULL, montoCompra decimal(18,2) NULL
GO
-- 117_part: the amounts are money, as it saves them from its grid as text ("1,500.00"), and 0 for the visits that
-- 013 (ROLSEMANAL) writes without them.
UPDATE visitaDeProveedores SET montoEstimado = 0 WHERE montoEstimado IS NULL;
UPDATE visitaDeProveedores SET montoCompra = 0 WHERE montoCompra IS NULL;
ALTER TABLE visitaDeProveedores ALTER COLUMN montoEstimado money NOT NULL;
ALTER TABLE visitaDeProveedores ALTER COLUMN montoCompra money NOT NULL;
ALTER TABLE visitaDeProveedores ADD CONSTRAINT DF_visitaDeProveedores_montoEstimado DEFAULT 0 FOR montoEstimado, CONSTRAINT DF_visitaDeProveedores_montoCompra DEFAULT 0 FOR montoCompra
GO

-- 139_part (TICKETTOUCH): the delivery data of an online order, and the sale a lot went out with.
CREATE TABLE datos_entrega (
    orden int NULL,
    cliente nvarchar(20) NULL,
    Nombre nvarchar(100) NULL,
    compania nvarchar(100) NULL,
    direccion nvarchar(255) NULL,
    ciudad nvarchar(100) NULL,
    estado nvarchar(50) NULL,
    CP nvarchar(10) NULL
)
GO
ALTER TABLE lotes ADD numerooperacion int NULL
GO

-- 120_part: a table's booking: its number, the grace minutes and who booked
ALTER TABLE reservaciones ADD id int IDENTITY(1,1), tolerancia int NULL, reservado nvarchar(100) NULL
GO
ALTER TABLE reservaciones ADD Hora nvarchar(30) NULL
GO

-- 074_part: stock receipts and their lines, copied by key
CREATE TABLE entradas (
    entrada int NULL
)
GO

CREATE TABLE entpart (
    id_entrada int NULL
)
GO

-- 147_part: a kit's assembly enters the kit under a receipt of its own, header and line
ALTER TABLE entradas ADD ocupado int NULL, tipo_doc nvarchar(100) NULL, factura int NULL, f_emision datetime NULL, f_venc datetime NULL, proveedor nvarchar(100) NULL, importe decimal(18,4) NULL, costo decimal(18,4) NULL, almacen int NULL, estado nvarchar(100) NULL, observ nvarchar(max) NULL, tipo_cam decimal(18,4) NULL, moneda nvarchar(100) NULL, datos nvarchar(max) NULL, usuario nvarchar(100) NULL, usufecha datetime NULL, usuhora nvarchar(100) NULL, sucursal nvarchar(100) NULL, ensamble int NULL
GO
ALTER TABLE entpart ADD entrada int NULL, tipo_doc nvarchar(100) NULL, no_referen int NULL, articulo nvarchar(100) NULL, cantidad decimal(18,4) NULL, precio decimal(18,4) NULL, observ nvarchar(100) NULL, partida int NULL, usuario nvarchar(100) NULL, usufecha datetime NULL, usuhora nvarchar(100) NULL, prCantidad decimal(18,4) NULL, prDescrip nvarchar(100) NULL, claveAdd nvarchar(100) NULL, ensamble int NULL
GO

-- 064_My: a customer's folio is text (064 adds it as NVARCHAR(50), 136 keeps a String), not 086's int
ALTER TABLE clients ALTER COLUMN folio nvarchar(50) NULL
GO

-- 091_part / 025_part: a payment's cash-flow row belongs to the open cut (CORTE X, CORTE Z and CORTECIEGO read corte = 0)
ALTER TABLE flujo ADD CONSTRAINT DF_flujo_corte DEFAULT 0 FOR corte
GO
