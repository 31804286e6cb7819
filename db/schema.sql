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
    venta int NULL,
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
    id_salida int NULL,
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
    tipo nvarchar(20) NULL,
    mensaje nvarchar(50) NULL,
    guid nvarchar(50) NULL,
    emisor nvarchar(50) NULL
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
    ultimocontacto datetime NULL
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
    fecha nvarchar(8) NULL,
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
