' Builds an SQLite upgrade package file under the application folder and fills its act table with
' records that each carry a name, a description, code text and a type of proceso, forma or
' SQLServer. Main deletes any previous package, points the shared SQLite helper at the new file,
' creates the table, then appends SQL Server change scripts followed by process and form scripts
' looked up by name in a scripts database. Every record is assembled through the same builder
' sequence on the shared sqlite field, and whatever Execute returns is written to the console.
' AppPath, scriptsConnectionString and ConnectionString are read but not assigned in this class,
' so a caller must set them before Main runs.
Imports SQLCloudV24

Public Class MainClass

    ''' <summary>
    ''' Folder that contains the SourceScript subfolder. Main appends a path that starts with a
    ''' backslash, so this value is expected without a trailing separator.
    ''' </summary>
    Public AppPath As String = ""
    ''' <summary>
    ''' Main overwrites this from AppPath, so any value set beforehand is replaced.
    ''' </summary>
    Public SQLiteConnectionString = "" 'String for the local SQLite Database
    ''' <summary>
    ''' Used only at the end of insertSQLInstructions, to list the tables in the live database that
    ''' have a usuario column.
    ''' </summary>
    Public ConnectionString As String = "" 'String for the Remote SQLServer Database
    ''' <summary>
    ''' Database holding the formatosdelta and formasdelta tables, which insertProcess and
    ''' insertForm read their script code from.
    ''' </summary>
    Public scriptsConnectionString As String = ""

    ''' <summary>
    ''' Single shared insert builder. Each record is built across several calls on this one object,
    ''' so records must be created one after another and never interleaved.
    ''' </summary>
    Public sqlite As New SQLiteTools 'Instance of the class SQLiteTools
    ''' <summary>
    ''' SQL Server reader. Each query in this class passes its connection string explicitly.
    ''' </summary>
    Public sql As New SQLServerTools 'Instance of the class SQLServerTools

    ''' <summary>
    ''' Order matters here. The act table must exist before any insert, and the SQL Server change
    ''' records go in before the process and form records, so they receive the lower IDs.
    ''' </summary>
    Sub Main()

        'Eliminamos el archivo anterior
        If IO.File.Exists(AppPath & "\SourceScript\upgradeto2012.upg") Then
            ' Deleting the old file makes every run start with an empty package. creaTabla uses
            ' CREATE TABLE IF NOT EXISTS, so on a leftover file the new rows would be appended
            ' after the old ones under the same names.
            IO.File.Delete(AppPath & "\SourceScript\upgradeto2012.upg")
        End If

        'Inicializamos el archivo SQLite donde almacenaremos los procesos y formas, así como la instrucciones SQL para actualizar
        SQLiteConnectionString = "Data Source=" & AppPath & "\SourceScript\upgradeto2012.upg;Version=3;BinaryGUID=False;"
        ' Version=3 selects the SQLite 3 format, and BinaryGUID=False keeps GUID values as text
        ' instead of binary blobs.
        sqlite.SetConnection(SQLiteConnectionString)

        'CreaTabla
        creaTabla()

        ' Runs before the process list so the SQL Server changes take the first IDs in act. No ID
        ' field is supplied, so SQLite assigns each row the next rowid.
        insertSQLInstructions()

        'Insertamos la lista de programas que queremos arrancar
        insertProcess("ACTUALIZADISPOSITIVOS", 0)
        ' Each name in this list is looked up in formatosdelta. A name with no match is skipped
        ' without error, so the list can hold names the scripts database lacks and the run still
        ' continues.
        insertProcess("ADSAMPLE", 0)
        insertProcess("ALTERNATELOGIN001", 0)
        insertProcess("AUXILIARES", 0)
        insertProcess("AYUDAPUNTODEVENTA", 0)
        insertProcess("AZUREADPARAMETROS", 0)
        insertProcess("BALANCEGENERAL", 0)
        insertProcess("BALANZA", 0)
        insertProcess("BASEGRAVABLEPF", 0)
        insertProcess("BITACORAS", 0)
        insertProcess("BOTONESTOUCH", 0)
        insertProcess("BUSCAPRODUCTOS", 0)
        insertProcess("BUSCAPROVEEDOR", 0)
        insertProcess("BUSQUEDA", 0)
        insertProcess("CATALOGODECUENTAS", 0)
        ' Names may contain spaces, as here. They go into the WHERE clause and into the record's
        ' name unchanged.
        insertProcess("COMPRAS NTS", 0)
        insertProcess("CONFIGBARRA", 0)
        insertProcess("CONFIGOPCION", 0)
        insertProcess("COPIARDERECHOS", 0)
        insertProcess("CREPAQUETE", 0)
        insertProcess("DERECHOSDEBARRA", 0)
        insertProcess("DESCARGAFACTURAS", 0)
        insertProcess("DESCARGASKUS", 0)
        insertProcess("DESCARGAVENTAS", 0)
        insertProcess("DEVCOMP NTS", 0)
        insertProcess("DIOT", 0)
        insertProcess("EDITAFORMATOFAC", 0)
        insertProcess("EJEMPLODEREPORTE", 0)
        insertProcess("EJEMPLOGRID", 0)
        insertProcess("ENROLLHUELLA", 0)
        insertProcess("ENTRADAS NTS", 0)
        insertProcess("ENVIARCORREO", 0)
        insertProcess("ESTADODERESULTADOS", 0)
        insertProcess("GENTEXTO", 0)
        insertProcess("GRIDSQLCLOUD", 0)
        insertProcess("GUIACONTABLE", 0)
        insertProcess("HUELLA", 0)
        insertProcess("IMPORTADBF", 0)
        insertProcess("LISTADEVENTASPORFACTURAR", 0)
        insertProcess("LOGACTIVEDIRECTORY", 0)
        insertProcess("LOGIN2016", 0)
        insertProcess("MENSAJE", 0)
        insertProcess("MENSAJEENPANTALLA", 0)
        insertProcess("NETFORMSAMPLE", 0)
        insertProcess("NETSCRIPT", 0)
        insertProcess("ORDEN NTS", 0)
        insertProcess("PEDIDOS NTS", 0)
        insertProcess("PERMISOSPORGRUPO", 0)
        insertProcess("POLIZAS", 0)
        insertProcess("POSCLOUD", 0)
        insertProcess("PREGUNTA", 0)
        insertProcess("PRODUCCION", 0)
        insertProcess("RECUPERAMENSAJES", 0)
        insertProcess("ROLCALENDARIO", 0)
        insertProcess("ROLDELPROVEEDOR", 0)
        insertProcess("ROLSEMANAL", 0)
        insertProcess("ROLSEMANALPROVEEDOR", 0)
        insertProcess("ROLVISITAPROVEEDORES", 0)
        insertProcess("SALIDAS NTS", 0)
        insertProcess("SALVAVENTASAZURE", 0)
        insertProcess("SENTOPORT", 0)
        insertProcess("SERVICIO", 0)
        insertProcess("TEST", 0)
        insertProcess("TESTCORREO", 0)
        insertProcess("TICKET NTS", 0)
        insertProcess("TOUCHSCREEN", 0)
        insertProcess("DESCARGAUPGRADES", 0)
        insertProcess("INICIO2016", 0)
        insertProcess("RUNBARRA2016", 0)

        ' Forms are read from formasdelta and also carry an frm value. If AUTOFACTURA is found,
        ' this is the last record inserted and gets the highest ID.
        insertForm("AUTOFACTURA", 0)


    End Sub

    ''' <summary>
    ''' Copies one script from formatosdelta into act as a proceso record. The lookup matches
    ''' formato exactly. When several rows match, only the first returned row is used, and when none
    ''' match the method returns before touching the builder. autoStart is stored as given, and Main
    ''' passes 0 for every process.
    ''' </summary>
    Public Sub insertProcess(Proceso As String, autoStart As Integer)
        ' Single quotes are doubled so the name stays inside the SQL string literal. For example,
        ' A'B becomes 'A''B' in the query.
        Dim table = sql.SQLTable("SELECT * FROM formatosdelta WHERE formato = '" & Replace(Proceso, "'", "''") & "'", scriptsConnectionString)
        ' An empty result leaves the package unchanged for this name and prints nothing.
        If table.Rows.Count = 0 Then
            Return
        End If
        ' Starts a fresh record on the shared builder. The target table act matches the one
        ' creaTabla defines.
        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", Proceso)
        ' The source columns descrip, codigo and referencias map to description, code and referen
        ' in act.
        sqlite.AddField("description", table.Rows(0)("descrip"))
        sqlite.AddField("code", table.Rows(0)("codigo"))
        sqlite.AddField("referen", table.Rows(0)("referencias"))
        sqlite.AddField("type", "proceso")
        ' result is written empty when the record is created.
        sqlite.AddField("result", "")
        ' autostart is declared TEXT in act, so SQLite's type affinity stores the integer 0 as the
        ' text '0'.
        sqlite.AddField("autostart", autoStart)
        ' After the fields are added, CreateQuery is called and the statement read from sqlite.SQL
        ' is passed to Execute against the package file.
        sqlite.CreateQuery()
        ' Prints whatever Execute returns, giving one console line per record attempted.
        Console.WriteLine(sqlite.Execute(sqlite.SQL))
    End Sub

    ''' <summary>
    ''' Follows the same flow as insertProcess, with four differences: it looks up formasdelta by
    ''' forma, stores the type forma, copies the frm column and leaves referen empty. A name with no
    ''' match is skipped the same way.
    ''' </summary>
    Public Sub insertForm(Forma As String, autoStart As Integer)
        ' Quotes are doubled here as in insertProcess, so a form name containing an apostrophe
        ' still matches.
        Dim table = sql.SQLTable("SELECT * FROM formasdelta WHERE forma = '" & Replace(Forma, "'", "''") & "'", scriptsConnectionString)
        If table.Rows.Count = 0 Then
            Return
        End If
        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", Forma)
        sqlite.AddField("description", table.Rows(0)("descrip"))
        sqlite.AddField("code", table.Rows(0)("codigo"))
        ' Among the shown inserts, frm is set only for form records. Process and SQLServer records
        ' never add it.
        sqlite.AddField("frm", table.Rows(0)("frm"))
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "forma")
        sqlite.AddField("result", "")
        sqlite.AddField("autostart", autoStart)
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))
    End Sub

    ''' <summary>
    ''' Defines act. ID is an INTEGER PRIMARY KEY, so it aliases the rowid and grows with each
    ''' insert that omits it. No other column has a constraint, so repeated names are kept as
    ''' separate rows.
    ''' </summary>
    Public Sub creaTabla()
        'Creamos la tabla en la Base de Datos
        Console.WriteLine(sqlite.Execute("CREATE TABLE IF NOT EXISTS act (ID INTEGER PRIMARY KEY ASC, 'name' TETX, 'description' TEXT, 'code' TEXT, 'frm' TEXT, 'referen' TEXT, type TEXT, result TEXT, autostart TEXT)"))
    End Sub

    ''' <summary>
    ''' Appends SQL Server change scripts as records of type SQLServer, then generates one more
    ''' record per remote table that has a usuario column. Records keep the order written, and some
    ''' depend on earlier ones. For example, the compras index is dropped in one record and
    ''' recreated in a later one. None of these records set autostart or frm.
    ''' </summary>
    Public Sub insertSQLInstructions()
        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "mensajesdelanube")
        sqlite.AddField("description", "Es la tabla donde se van a almacenar todos los mensajes que provienen de la nube")
        ' Whole T-SQL statements are stored as text. Nothing in this method runs them against SQL
        ' Server.
        sqlite.AddField("code", "CREATE TABLE [dbo].[mensajesdelanube]([id] [int] IDENTITY(1,1) NOT NULL, [tipo] [nvarchar](50) NULL,[mensaje] [nvarchar](max) NULL,[guid] [nvarchar](50) NULL,[fecha] [smalldatetime] NULL,[Timestamp] [nvarchar](50) NULL,[procesado] [int] NULL,CONSTRAINT [PK_mensajesdelanube] PRIMARY KEY CLUSTERED ([id] ASC)WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "IX_mensajesdelanube")
        sqlite.AddField("description", "Crea un indice para bucar por tipo de mensaje y la fecha de recepción del mensaje")
        ' The index refers to mensajesdelanube, so it can only succeed after the record above has
        ' been applied.
        sqlite.AddField("code", "CREATE NONCLUSTERED INDEX IX_mensajesdelanube ON dbo.mensajesdelanube(tipo, Timestamp) WITH( STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "IX_mensajesdelanube_1")
        sqlite.AddField("description", "Ordena por el campo procesado")
        sqlite.AddField("code", "CREATE NONCLUSTERED INDEX IX_mensajesdelanube_1 ON dbo.mensajesdelanube(procesado) WITH( STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "azuretables")
        sqlite.AddField("description", "Crea la tabla que lleva registro de los ultimos descargados de la nube en función de la fecha")
        sqlite.AddField("code", "CREATE TABLE [dbo].[azuretables]([facturas] [nvarchar](max) NULL,[compras] [nvarchar](max) NULL,[cancelaciones] [nvarchar](max) NULL,[ventas] [nvarchar](max) NULL ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        ' Same name, description and code as the record above. act has no unique key, so this is
        ' stored again as a separate row with the next ID.
        sqlite.AddField("name", "azuretables")
        sqlite.AddField("description", "Crea la tabla que lleva registro de los ultimos descargados de la nube en función de la fecha")
        sqlite.AddField("code", "CREATE TABLE [dbo].[azuretables]([facturas] [nvarchar](max) NULL,[compras] [nvarchar](max) NULL,[cancelaciones] [nvarchar](max) NULL,[ventas] [nvarchar](max) NULL ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "azuretables")
        sqlite.AddField("description", "Crea la tabla que lleva registro de los ultimos descargados de la nube en función de la fecha")
        ' This third azuretables record adds cobranzas and skus to the columns of the two before
        ' it.
        sqlite.AddField("code", "CREATE TABLE [dbo].[azuretables]([facturas] [nvarchar](max) NULL,[compras] [nvarchar](max) NULL,[cancelaciones] [nvarchar](max) NULL,[ventas] [nvarchar](max) NULL, [cobranzas] [nvarchar](max) NULL, [skus] [nvarchar](max) NULL ) ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "ventasazure")
        sqlite.AddField("description", "Crea la tabla que lleva registro de los ultimos descargados de la nube en función de la fecha")
        ' COLLATE Modern_Spanish_CI_AS makes comparisons on these text columns case-insensitive
        ' and accent-sensitive.
        sqlite.AddField("code", "CREATE TABLE [dbo].[ventasazure]( [Id] [bigint] IDENTITY(1,1) NOT NULL, [rfc] [nvarchar](50) COLLATE Modern_Spanish_CI_AS NULL, [guid] [nvarchar](50) COLLATE Modern_Spanish_CI_AS NULL, [venta] [bigint] NOT NULL, [cliente] [nvarchar](10) COLLATE Modern_Spanish_CI_AS NULL, [vendedor] [nvarchar](50) COLLATE Modern_Spanish_CI_AS NULL, [f_emision] DATETIME NULL, [moneda] [nvarchar](50) COLLATE Modern_Spanish_CI_AS NULL, [seriedocumento] [nvarchar](50) COLLATE Modern_Spanish_CI_AS NULL, [folio] [nvarchar](50) COLLATE Modern_Spanish_CI_AS NULL, [estacion] [nvarchar](50) COLLATE Modern_Spanish_CI_AS NULL, [usuario] [nvarchar](max) COLLATE Modern_Spanish_CI_AS NULL, [statusazure] [nvarchar](MAX) COLLATE Modern_Spanish_CI_AS NULL CONSTRAINT [PK_ventasazure] PRIMARY KEY CLUSTERED ([Id] ASC )WITH (PAD_INDEX  = OFF, IGNORE_DUP_KEY = OFF) ON [PRIMARY] ) ON [PRIMARY] ")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "cfd_datos")
        sqlite.AddField("description", "Nuevos datos para almacenar la cuenta de CydaRo")
        ' Several ALTER statements share one code value. The continuation pieces are joined with
        ' nothing added between them, so each piece depends on its own trailing semicolon to stay
        ' a separate statement.
        sqlite.AddField("code", "ALTER TABLE cfd_datos ADD rfcazure nvarchar(50) NULL;" _
                            & "ALTER TABLE cfd_datos ADD usuarioazure nvarchar(50) NULL;" _
                            & "ALTER TABLE cfd_datos ADD passwordazure nvarchar(50) NULL;" _
                            & "ALTER TABLE cfd_datos ADD iddispositivo nvarchar(50) NULL; " _
                            & "ALTER TABLE cfd_datos ADD almacen nvarchar(10) NULL; " _
                            & "ALTER TABLE cfd_datos ADD cp nvarchar(10) NULL; " _
                            & "ALTER TABLE cfd_datos ALTER COLUMN colonia nvarchar(100) NULL; " _
                            & "ALTER TABLE cfd_datos ADD latitud nvarchar(20) NULL; " _
                            & "ALTER TABLE cfd_datos ADD longitud nvarchar(20) NULL; " _
                            & "ALTER TABLE cfd_datos ADD dominios nvarchar(250) NULL")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "ventas")
        sqlite.AddField("description", "Columnas para almacenar el identificador unico de la venta y los pedimentos")
        ' In SQL Server, adding a nullable column with a default fills that default only into new
        ' rows. Existing rows get NULL unless WITH VALUES is given, so ventas rows that already
        ' exist keep a NULL GUID, while new ones get the 36-character text of newid().
        sqlite.AddField("code", "ALTER TABLE ventas ADD GUID nchar(36) NULL DEFAULT(newid()); ALTER TABLE ventas ADD pedimentos nvarchar(MAX);" _
                        & "ALTER TABLE ventas ADD statusazure nvarchar(3) NULL;" _
                        & "CREATE NONCLUSTERED INDEX IX_ventas_statusazure ON ventas (statusazure); " _
                        & "ALTER TABLE ventas ADD ocupado INT NULL; " _
                        & "ALTER TABLE ventas ALTER COLUMN sucremota nvarchar(36) NULL;" _
                        & "CREATE NONCLUSTERED INDEX IX_ventas_guid ON ventas (GUID)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "flujo")
        sqlite.AddField("description", "Columnas para almacenar el identificador unico del flujo de la venta y si ese dato ya fue enviado a la nube")
        sqlite.AddField("code", "ALTER TABLE flujo ADD GUID nchar(36) NULL DEFAULT(newid());" _
                        & "ALTER TABLE flujo ADD enlanube INT NULL DEFAULT(0);" _
                        & "CREATE NONCLUSTERED INDEX IX_flujo_enlanube ON ventas (enlanube)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "compras")
        sqlite.AddField("description", "Identificador global unico para la tabla de compras")
        ' The proveedor index on compras is dropped here, before a later compras record changes
        ' the column it covers. SQL Server rejects ALTER COLUMN on a column an index depends on.
        sqlite.AddField("code", "ALTER TABLE compras ADD UUID nchar(36) NULL; DROP INDEX proveedor ON dbo.compras;ALTER TABLE compras ADD pedimentos nvarchar(MAX)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "proveedores")
        sqlite.AddField("description", "Cambiando el tamaño del campo proveed de la tabla proveedores")
        ' PK_proveed1 is dropped before the column change and re-added as a UNIQUE constraint
        ' afterwards. A column a constraint depends on cannot be altered while that constraint
        ' exists.
        sqlite.AddField("code", "ALTER TABLE proveed DROP CONSTRAINT PK_proveed1; ALTER TABLE poveed ALTER COLUMN proveed nvarchar(15); ALTER TABLE proveed ADD CONSTRAINT PK_proveed1 UNIQUE (proveed)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "proveedores")
        sqlite.AddField("description", "Cambiando el tamaño del campo proveed de la tabla proveedores")
        ' Repeats the last two statements of the record above, and the next record repeats only
        ' the last one. Each is stored as its own row.
        sqlite.AddField("code", "ALTER TABLE poveed ALTER COLUMN proveed nvarchar(15); ALTER TABLE proveed ADD CONSTRAINT PK_proveed1 UNIQUE (proveed)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "proveedores")
        sqlite.AddField("description", "Cambiando el tamaño del campo proveed de la tabla proveedores")
        sqlite.AddField("code", "ALTER TABLE proveed ADD CONSTRAINT PK_proveed1 UNIQUE (proveed)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "compras")
        sqlite.AddField("description", "Cambiando el tamaño del campo proveed de la tabla proveedores")
        ' Sets proveedor to nvarchar(15) in compras, cuenxpag, cuenxpdet and pagos, the same size
        ' given to proveed above. It also widens the proveed text columns to 255 and finally
        ' recreates the compras proveedor index dropped in the earlier compras record.
        sqlite.AddField("code", "ALTER TABLE compras ALTER COLUMN proveedor nvarchar(15);ALTER TABLE cuenxpag ALTER COLUMN proveedor nvarchar(15);ALTER TABLE cuenxpdet ALTER COLUMN proveedor nvarchar(15);ALTER TABLE pagos ALTER COLUMN proveedor nvarchar(15);ALTER TABLE proveed ALTER COLUMN nombre nvarchar(255) NULL;ALTER TABLE proveed ALTER COLUMN calle nvarchar(255) NULL;ALTER TABLE proveed ALTER COLUMN colonia nvarchar(255) NULL;ALTER TABLE proveed ALTER COLUMN pobla nvarchar(255) NULL;ALTER TABLE proveed ALTER COLUMN ciudad nvarchar(255) NULL; CREATE INDEX proveedor ON dbo.compras (PROVEEDOR)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "partvta")
        sqlite.AddField("description", "Agregando campo de identificador unico a partvta")
        ' GUID is added without a default, while PUID defaults to newid(). New partvta rows
        ' therefore receive a PUID automatically, but a GUID only when the insert supplies one.
        sqlite.AddField("code", "ALTER TABLE partvta ADD GUID nchar(36) NULL; ALTER TABLE partvta ADD PUID nchar(36) NULL DEFAULT(newid());" _
                        & "CREATE NONCLUSTERED INDEX IX_partvta_guid ON partvta (GUID);" _
                        & "CREATE NONCLUSTERED INDEX IX_partvta_puid ON partvta (PUID)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "prods")
        sqlite.AddField("description", "Agregando de campo de identificador unico a prods")
        ' New prods rows default to version 0, while existing rows keep NULL for both added
        ' columns, by the same rule as the ventas GUID.
        sqlite.AddField("code", "ALTER TABLE prods ADD GUID nchar(36) NULL DEFAULT(newid());" _
                        & "ALTER TABLE prods ADD version INT NULL DEFAULT(0);" _
                        & "CREATE NONCLUSTERED INDEX prods_version ON prods (version)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "movsinv")
        sqlite.AddField("description", "Agregando de campo de identificador unico a la tabla de movimientos de inventario")
        ' PUID has no default here, so movsinv rows get a value only when the insert supplies one.
        sqlite.AddField("code", "ALTER TABLE movsinv ADD PUID nchar(36) NULL;CREATE NONCLUSTERED INDEX IX_movsinv_puid ON movsinv (PUID)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "almacen")
        sqlite.AddField("description", "Agregando de campo de identificador unico a la tabla de movimientos de inventario")
        sqlite.AddField("code", "ALTER TABLE almacen ADD GUID nchar(36) NULL;CREATE NONCLUSTERED INDEX IX_almacen_guid ON almacen (GUID)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "continuationstring")
        sqlite.AddField("description", "Las llaves para extraer mas de 1000 registros de las tablas de azure")
        ' cguid is the clustered primary key, so the table holds at most one row per cguid value.
        sqlite.AddField("code", "CREATE TABLE [dbo].[continuationstring]( [cguid] [nchar](36), [facturas] [nvarchar](MAX), [compras] [nvarchar](MAX), CONSTRAINT [PK_ventasdescargadas] PRIMARY KEY CLUSTERED ( [cguid] ASC )WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY] ) ON [PRIMARY] ")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "mensajesparalanube")
        sqlite.AddField("description", "Las llaves para extraer mas de 1000 registros de las tablas de azure")
        sqlite.AddField("code", "CREATE TABLE [dbo].[mensajesparalanube](" _
                        & "[ID] [int] IDENTITY(1,1) NOT NULL," _
                        & "[mensaje] [nvarchar](max) NULL," _
                        & "[tipo] [nvarchar](20) NULL," _
                        & "[emisor] [nvarchar](36) NULL," _
                        & "[guid] [nvarchar](36) NULL," _
                        & "CONSTRAINT [PK_mensajesparalanube] PRIMARY KEY CLUSTERED (" _
                        & "[ID] ASC" _
                        & ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]" _
                        & ") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "mensajesparalanube")
        sqlite.AddField("description", "Las llaves para extraer mas de 1000 registros de las tablas de azure")
        ' Second record identical to the one above, stored as a separate row.
        sqlite.AddField("code", "CREATE TABLE [dbo].[mensajesparalanube](" _
                        & "[ID] [int] IDENTITY(1,1) NOT NULL," _
                        & "[mensaje] [nvarchar](max) NULL," _
                        & "[tipo] [nvarchar](20) NULL," _
                        & "[emisor] [nvarchar](36) NULL," _
                        & "[guid] [nvarchar](36) NULL," _
                        & "CONSTRAINT [PK_mensajesparalanube] PRIMARY KEY CLUSTERED (" _
                        & "[ID] ASC" _
                        & ")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]" _
                        & ") ON [PRIMARY] TEXTIMAGE_ON [PRIMARY]")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "pedpar")
        sqlite.AddField("description", "Campos de identificación para la tabla de partidas de pedidos")
        sqlite.AddField("code", "ALTER TABLE pedpar ADD GUID nvarchar(36) NULL;ALTER TABLE pedpar ADD PUID nvarchar(36) NULL")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "r_ventasPorCobrar")
        sqlite.AddField("description", "Tabla de ventas pendientes de cobro")
        ' No primary key is declared. importe falls back to 0 through its named default constraint
        ' when an insert omits it.
        sqlite.AddField("code", "CREATE TABLE [dbo].[r_ventasPorCobrar](" _
                        & "[mesa] [nchar](10) COLLATE Modern_Spanish_CI_AS NOT NULL," _
                        & "[venta] [int] NOT NULL," _
                        & "[comensal] [int] NOT NULL," _
                        & "[importe] [float] NOT NULL CONSTRAINT [DF_ventasPorCobrarRestaurant_importe]  DEFAULT ((0))" _
                        & ") ON [PRIMARY]")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "r_ventasPorCobrar")
        sqlite.AddField("description", "Tabla de ventas pendientes de cobro")
        sqlite.AddField("code", "CREATE TABLE [dbo].[r_ventasPorCobrar](" _
                        & "[mesa] [nchar](10) COLLATE Modern_Spanish_CI_AS NOT NULL," _
                        & "[venta] [int] NOT NULL," _
                        & "[comensal] [int] NOT NULL," _
                        & "[importe] [float] NOT NULL CONSTRAINT [DF_ventasPorCobrarRestaurant_importe]  DEFAULT ((0))" _
                        & ") ON [PRIMARY]")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "r_cuentasPorComensal")
        sqlite.AddField("description", "Tabla de cuentas separadas (por comensal)")
        ' descuento, importe and impresa each default to 0 through named constraints. Only mesa
        ' and comensal must be supplied on insert.
        sqlite.AddField("code", "CREATE TABLE [dbo].[r_cuentasPorComensal](" _
                        & "[mesa] [nchar](10) COLLATE Modern_Spanish_CI_AS NOT NULL," _
                        & "[comensal] [int] NOT NULL," _
                        & "[descuento] [float] NOT NULL CONSTRAINT [DF_r_cuentasPorComensal_descuento]  DEFAULT ((0))," _
                        & "[importe] [float] NOT NULL CONSTRAINT [DF_r_cuentasPorComensal_importe]  DEFAULT ((0))," _
                        & "[impresa] [smallint] NOT NULL CONSTRAINT [DF_r_cuentasPorComensal_impresa]  DEFAULT ((0))" _
                        & ") ON [PRIMARY]")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "r_mesas")
        sqlite.AddField("description", "Saber que mesa es la activa")
        ' Because activa is NOT NULL with a default, SQL Server writes 0 into every existing
        ' r_mesas row when the column is added.
        sqlite.AddField("code", "ALTER TABLE r_mesas ADD activa smallint NOT NULL DEFAULT ((0))")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "estaciones")
        sqlite.AddField("description", "Campos necesarios para la factura electronica (MySuite) y las series de los documentos")
        ' The five series columns have no defaults, so existing estaciones rows get NULL for each
        ' of them.
        sqlite.AddField("code", "ALTER TABLE estaciones ADD serieFactura nvarchar(20);" _
                        & "ALTER TABLE estaciones ADD serieNC nvarchar(20);" _
                        & "ALTER TABLE estaciones ADD serieTicketFactura nvarchar(20);" _
                        & "ALTER TABLE estaciones ADD serieRemision nvarchar(20);" _
                        & "ALTER TABLE estaciones ADD serieTicket nvarchar(20)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "salidas")
        sqlite.AddField("description", "Pedimentos en la tabla de salidas")
        sqlite.AddField("code", "ALTER TABLE salidas ADD pedimentos nvarchar(MAX)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "salidas")
        sqlite.AddField("description", "Pedimentos en la tabla de salidas")
        sqlite.AddField("code", "ALTER TABLE salidas ADD pedimentos nvarchar(MAX)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))

        sqlite.Reset()
        sqlite.CreateInsert("act")
        sqlite.AddField("name", "entradas")
        sqlite.AddField("description", "Pedimentos en la tabla de salidas")
        sqlite.AddField("code", "ALTER TABLE entradas ADD pedimentos nvarchar(MAX)")
        sqlite.AddField("referen", "")
        sqlite.AddField("type", "SQLServer")
        sqlite.AddField("result", "")
        sqlite.CreateQuery()
        Console.WriteLine(sqlite.Execute(sqlite.SQL))


        'Cambiar el tamaño del campo usuario en todas las tablas indicadas
        sql.SetConnection(ConnectionString)
        ' Reads the live database catalog for every table with a column named usuario, sorted by
        ' schema and then table name, so the generated records come out in that order. The same
        ' ConnectionString is also handed to SetConnection just above.
        Dim tablas = sql.SQLTable("SELECT t.name AS table_name, SCHEMA_NAME(schema_id) As schema_name, c.name As column_name" _
                                         & " FROM" _
                                         & " sys.tables As t" _
                                         & " INNER JOIN sys.columns c On t.OBJECT_ID = c.OBJECT_ID" _
                                         & " WHERE" _
                                         & " c.name = 'usuario'" _
                                         & " ORDER BY" _
                                         & " schema_name, table_name;", ConnectionString)
        ' One record is added per matching table. A database with no such table adds nothing here.
        For Each row As DataRow In tablas.Rows
            sqlite.Reset()
            sqlite.CreateInsert("act")
            ' The record name is built by appending the table name. For example, a table called
            ' ventas yields the record usuariosventas, whose code is ALTER TABLE ventas ALTER
            ' COLUMN usuario nvarchar(50).
            sqlite.AddField("name", "usuarios" & row("table_name"))
            sqlite.AddField("description", "Cambio en el tamaño del campo usuario")
            ' The list reflects the database at the moment the package is built. A table that
            ' gains a usuario column afterwards is not included.
            sqlite.AddField("code", "ALTER TABLE " & row("table_name") & " ALTER COLUMN usuario nvarchar(50)")
            sqlite.AddField("referen", "")
            sqlite.AddField("type", "SQLServer")
            sqlite.AddField("result", "")
            sqlite.CreateQuery()
            ' Prints the result for each generated record, just as for the fixed records above.
            Console.WriteLine(sqlite.Execute(sqlite.SQL))
        Next
    End Sub

End Class
