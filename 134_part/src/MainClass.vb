' Resets and rebuilds one user's access profile in a SQL Server database from a role name, using a
' single shared SQLServerTools builder. Main first makes sure the derechostemplate node table
' exists and is seeded, inserts the fixed list of role names into grupos, and then calls
' eliminaDerechos to clear the user's rows in derechos, usurep, usuventas, opcionesBarra and
' barras. It then picks a branch from the role in MyParameters and rebuilds those rows.
' llenaReportes copies report formats read through scriptsConnectionString, asginaDerechosVenta
' writes one sales-rights row, permisosDeUsuario updates the user's usuarios row, asignaBarras
' lays out bars and options through creaBarra and creaOpcionesBarra, and
' ActivaODesactivaNodoBusinessManager sets per-node permissions. The caller must set the public
' connection strings, Uid and MyParameters before calling Main, and the clearing step has to run
' before the rebuild so that a rerun replaces the profile instead of adding a second copy of its
' rows.
Imports System.Text

Public Class MainClass
    ''' <summary>
    ''' Connection for every write and for the reads of derechos and INFORMATION_SCHEMA; Main hands
    ''' it to SetConnection before any statement runs.
    ''' </summary>
    Public ConnectionString As String = ""
    ''' <summary>
    ''' Read only by llenaReportes to fetch the formatosdelta report catalog, so that catalog can
    ''' live in a different database from the one being written.
    ''' </summary>
    Public scriptsConnectionString As String = ""
    ''' <summary>
    ''' User key written into the usuario column of every per-user row and used in every WHERE
    ''' clause here; Main does not check it, so an empty value is used as given.
    ''' </summary>
    Public Uid As String = ""
    ''' <summary>
    ''' Role name chosen by the caller; Main returns at once when it is Nothing or empty, and
    ''' otherwise matches it after trimming and uppercasing.
    ''' </summary>
    Public MyParameters As String = ""
    ''' <summary>
    ''' One builder shared by all methods: each statement is started with Reset, then CreateInsert
    ''' or CreateUpdate, filled with AddField and run with Exec, so statements are built strictly
    ''' one after another on this instance.
    ''' </summary>
    Public sql As New SQLCloudV24.SQLServerTools

    ''' <summary>
    ''' Any exception thrown inside the Try ends the run at that point: steps already executed stay
    ''' in the database and the rest of the profile is not written.
    ''' ActivaODesactivaNodoBusinessManager is the only callee with its own handler, so only its
    ''' failures let Main carry on to the next step.
    ''' </summary>
    Public Sub Main()
        Try
            ' With no role there is nothing to assign, so nothing is touched, not even the
            ' connection or the template table.
            If String.IsNullOrEmpty(MyParameters) Then
                Return
            End If

            ' Comes first because SQLExec and Exec take no connection argument and run against the
            ' connection set here; creaTabla already depends on it.
            sql.SetConnection(ConnectionString)
            ' creaTabla returns early when derechostemplate already exists, so calling it on each
            ' run seeds the table only on the first one.
            creaTabla()

            ' Registers the nine role names that the Select below recognises, one insert per name;
            ' no existence check is made, so each run issues these inserts again.
            sql.Reset()
            sql.CreateInsert("grupos")
            sql.AddField("grupo", "ADMIN")
            sql.Exec()

            ' Each insert starts with Reset so the previous insert's grupo field is not carried
            ' into the next statement.
            sql.Reset()
            sql.CreateInsert("grupos")
            sql.AddField("grupo", "PROGRAMADOR")
            sql.Exec()

            sql.Reset()
            sql.CreateInsert("grupos")
            sql.AddField("grupo", "CAJERO")
            sql.Exec()

            sql.Reset()
            sql.CreateInsert("grupos")
            sql.AddField("grupo", "SUPERVISOR DE CAJAS")
            sql.Exec()

            sql.Reset()
            sql.CreateInsert("grupos")
            sql.AddField("grupo", "GERENTE")
            sql.Exec()

            sql.Reset()
            sql.CreateInsert("grupos")
            sql.AddField("grupo", "ALMACEN")
            sql.Exec()

            sql.Reset()
            sql.CreateInsert("grupos")
            sql.AddField("grupo", "COMPRAS")
            sql.Exec()

            sql.Reset()
            sql.CreateInsert("grupos")
            sql.AddField("grupo", "COBRANZA")
            sql.Exec()

            sql.Reset()
            sql.CreateInsert("grupos")
            sql.AddField("grupo", "CUENTAS POR PAGAR")
            sql.Exec()

            'primero borro permisos del grupo
            eliminaDerechos()

            ' Matching is on the trimmed, uppercased role, so " gerente " selects GERENTE. A role
            ' that matches no case leaves the user with the rows eliminaDerechos just cleared and
            ' nothing rebuilt.
            Select Case MyParameters.Trim.ToUpper
                ' ADMIN and PROGRAMADOR get the same profile: every report group, all optional
                ' sales rights, supervisor set, every bar, and the Business root node enabled.
                ' Both pass "ADMIN" to asignaBarras, so the grupo-specific option lists treat them
                ' alike.
                Case "ADMIN", "PROGRAMADOR"
                    ' Each string must equal a grupo value in formatosdelta for reports to be
                    ' copied; a name with no catalog rows simply copies nothing.
                    llenaReportes("ArtÍculos")
                    llenaReportes("Clientes")
                    llenaReportes("Cobranza")
                    llenaReportes("Compras")
                    llenaReportes("Cuentas por pagar")
                    llenaReportes("Especial")
                    llenaReportes("Flujo de caja")
                    llenaReportes("Gastos")
                    llenaReportes("Gráficos estadístico")
                    llenaReportes("Inventario")
                    llenaReportes("Mas usados")
                    llenaReportes("Mobile Business")
                    llenaReportes("Ordenes de compra")
                    llenaReportes("Pedidos")
                    llenaReportes("Proveedores")
                    llenaReportes("Sucursales")
                    llenaReportes("Utilidad")
                    llenaReportes("Ventas")
                    ' All-true and all-false are the only two patterns passed anywhere in Main, so
                    ' a role has either every optional sales right or none of them.
                    asginaDerechosVenta(True, True, True, True, True, True, True, True)
                    ' Only this branch passes True, so ADMIN and PROGRAMADOR are the only roles
                    ' whose usuarios row gets supervisor 1.
                    permisosDeUsuario(True)
                    ' All nine switches are True, so this role gets ventas, compras, inventario,
                    ' pago de servicios, tiempo aire, factura electrónica, configuración and
                    ' programación bars.
                    asignaBarras("ADMIN", True, True, True, True, True, True, True, True, True)
                    ' Only this branch writes Business as 1; CAJERO and SUPERVISOR DE CAJAS write
                    ' it as 0, and the other roles write no Business row at all.
                    ActivaODesactivaNodoBusinessManager("Business", 1)

                ' CAJERO: no reports, no optional sales rights, not supervisor, and only the
                ' ventas bar, which for this grupo holds the price checker plus the four
                ' point-of-sale options.
                Case "CAJERO"
                    asginaDerechosVenta(False, False, False, False, False, False, False, False)
                    permisosDeUsuario(False)
                    asignaBarras("CAJERO", True, False, False, False, False, False, False, False, False)
                    ActivaODesactivaNodoBusinessManager("Business", 0)
                ' Uses the same asignaBarras switches and Business setting as CAJERO but grants
                ' every optional sales right; because its grupo falls into Case Else in
                ' asignaBarras, its ventas bar receives the full option list instead of the
                ' cashier list.
                Case "SUPERVISOR DE CAJAS"
                    asginaDerechosVenta(True, True, True, True, True, True, True, True)
                    permisosDeUsuario(False)
                    asignaBarras("SUPERVISOR DE CAJAS", True, False, False, False, False, False, False, False, False)
                    ActivaODesactivaNodoBusinessManager("Business", 0)
                ' GERENTE gets the same report groups and sales rights as ADMIN but is not a
                ' supervisor.
                Case "GERENTE"
                    llenaReportes("ArtÍculos")
                    llenaReportes("Clientes")
                    llenaReportes("Cobranza")
                    llenaReportes("Compras")
                    llenaReportes("Cuentas por pagar")
                    llenaReportes("Especial")
                    llenaReportes("Flujo de caja")
                    llenaReportes("Gastos")
                    llenaReportes("Gráficos estadístico")
                    llenaReportes("Inventario")
                    llenaReportes("Mas usados")
                    llenaReportes("Mobile Business")
                    llenaReportes("Ordenes de compra")
                    llenaReportes("Pedidos")
                    llenaReportes("Proveedores")
                    llenaReportes("Sucursales")
                    llenaReportes("Utilidad")
                    llenaReportes("Ventas")

                    asginaDerechosVenta(True, True, True, True, True, True, True, True)
                    permisosDeUsuario(False)
                    ' Configuración, Programación and Factura Electrónica are off, so the first
                    ' six bars are built and the last three are not.
                    asignaBarras("GERENTE", True, True, True, True, True, True, False, False, False)
                    ' Turns the Configuración node off and, unlike ADMIN, writes no Business row.
                    ActivaODesactivaNodoBusinessManager("Configuración", 0)
                ' The remaining four roles each write an explicit 0 or 1 for the same eight nodes,
                ' so their profiles differ only in which of them gets 1; here it is inventory
                ' movements and physical counts.
                Case "ALMACEN"
                    llenaReportes("ArtÍculos")
                    llenaReportes("Inventario")
                    asginaDerechosVenta(False, False, False, False, False, False, False, False)
                    permisosDeUsuario(False)
                    ' Only the Inventario switch is on, so this role gets that one bar with its
                    ' fixed option list.
                    asignaBarras("ALMACEN", False, False, True, False, False, False, False, False, False)
                    ActivaODesactivaNodoBusinessManager("Configuración", 0)
                    ActivaODesactivaNodoBusinessManager("Clientes", 0)
                    ActivaODesactivaNodoBusinessManager("Proveedores", 0)
                    ActivaODesactivaNodoBusinessManager("Ventas", 0)
                    ActivaODesactivaNodoBusinessManager("Compras", 0)
                    ActivaODesactivaNodoBusinessManager("Entradas/Salidas al Inventario", 1)
                    ActivaODesactivaNodoBusinessManager("Inventarios físicos", 1)
                    ActivaODesactivaNodoBusinessManager("Ingresos / Egresos $", 0)

                ' COMPRAS gets purchase and accounts-payable reports and a compras bar built from
                ' the Case Else option list.
                Case "COMPRAS"
                    llenaReportes("Compras")
                    llenaReportes("Cuentas por pagar")
                    asginaDerechosVenta(False, False, False, False, False, False, False, False)
                    permisosDeUsuario(False)
                    asignaBarras("COMPRAS", False, True, False, False, False, False, False, False, False)
                    ActivaODesactivaNodoBusinessManager("Configuración", 0)
                    ActivaODesactivaNodoBusinessManager("Clientes", 0)
                    ActivaODesactivaNodoBusinessManager("Proveedores", 0)
                    ActivaODesactivaNodoBusinessManager("Ventas", 0)
                    ' Compras and Entradas/Salidas al Inventario are the two nodes this role
                    ' enables.
                    ActivaODesactivaNodoBusinessManager("Compras", 1)
                    ActivaODesactivaNodoBusinessManager("Entradas/Salidas al Inventario", 1)
                    ActivaODesactivaNodoBusinessManager("Inventarios físicos", 0)
                    ActivaODesactivaNodoBusinessManager("Ingresos / Egresos $", 0)

                ' COBRANZA gets a ventas bar, but asignaBarras gives this grupo only the clientes
                ' and cobranza options besides the price checker.
                Case "COBRANZA"
                    llenaReportes("Clientes")
                    llenaReportes("Cobranza")
                    asginaDerechosVenta(False, False, False, False, False, False, False, False)
                    permisosDeUsuario(False)
                    asignaBarras("COBRANZA", True, False, False, False, False, False, False, False, False)
                    ActivaODesactivaNodoBusinessManager("Configuración", 0)
                    ' Clientes is the only node this role enables.
                    ActivaODesactivaNodoBusinessManager("Clientes", 1)
                    ActivaODesactivaNodoBusinessManager("Proveedores", 0)
                    ActivaODesactivaNodoBusinessManager("Ventas", 0)
                    ActivaODesactivaNodoBusinessManager("Compras", 0)
                    ActivaODesactivaNodoBusinessManager("Entradas/Salidas al Inventario", 0)
                    ActivaODesactivaNodoBusinessManager("Inventarios físicos", 0)
                    ActivaODesactivaNodoBusinessManager("Ingresos / Egresos $", 0)

                ' CUENTAS POR PAGAR gets one report group and a compras bar with the reduced
                ' supplier and payables list.
                Case "CUENTAS POR PAGAR"
                    llenaReportes("Cuentas por pagar")
                    asginaDerechosVenta(False, False, False, False, False, False, False, False)
                    permisosDeUsuario(False)
                    asignaBarras("CUENTAS POR PAGAR", False, True, False, False, False, False, False, False, False)
                    ActivaODesactivaNodoBusinessManager("Configuración", 0)
                    ActivaODesactivaNodoBusinessManager("Clientes", 0)
                    ' Proveedores is the only node this role enables.
                    ActivaODesactivaNodoBusinessManager("Proveedores", 1)
                    ActivaODesactivaNodoBusinessManager("Ventas", 0)
                    ActivaODesactivaNodoBusinessManager("Compras", 0)
                    ActivaODesactivaNodoBusinessManager("Entradas/Salidas al Inventario", 0)
                    ActivaODesactivaNodoBusinessManager("Inventarios físicos", 0)
                    ActivaODesactivaNodoBusinessManager("Ingresos / Egresos $", 0)
            End Select
        Catch ex As Exception
            ' The exception is only written to the console and Main returns normally, so the
            ' caller gets no signal that later steps were skipped.
            Console.WriteLine(ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Doubles each single quote so a value can sit inside a quoted SQL literal: O'Neil becomes
    ''' O''Neil, which SQL Server reads back as O'Neil. It is applied to every value concatenated
    ''' into a WHERE clause in this class; values given to AddField are passed to the builder
    ''' without it.
    ''' </summary>
    Private Function EscapaComillas(ByVal valor As String) As String
        Return Replace(valor, "'", "''")
    End Function

    ''' <summary>
    ''' Writes one derechos row keyed by usuario and llave: it reads any existing row first, then
    ''' inserts the row with id 1 when none exists or updates only permiso when one does. When
    ''' called from Main, eliminaDerechos has already removed this user's derechos rows and no
    ''' branch repeats a node, so the insert path is the one taken there.
    ''' </summary>
    Public Sub ActivaODesactivaNodoBusinessManager(ByVal nodo As String, ByVal activado As Integer)
        Try
            ' The lookup runs through SQLTable with ConnectionString, outside the builder, and
            ' Reset follows it so the insert or update starts from an empty statement.
            Dim dts = sql.SQLTable("SELECT * FROM derechos WHERE usuario = '" & EscapaComillas(Uid) & "' AND llave = '" & EscapaComillas(nodo) & "'", ConnectionString)
            sql.Reset()
            If dts.Rows.Count = 0 Then
                sql.CreateInsert("derechos")
                sql.AddField("usuario", Uid)
                ' id is the constant 1 for every node row this method inserts, whatever the node.
                sql.AddField("id", 1)
                sql.AddField("llave", nodo)
                sql.AddField("permiso", activado)
                sql.Exec()
            Else
                ' The update's WHERE clause repeats the lookup's condition, so it targets the rows
                ' the lookup found and changes only their permiso column.
                sql.CreateUpdate("derechos", "usuario = '" & EscapaComillas(Uid) & "' AND llave = '" & EscapaComillas(nodo) & "'")
                sql.AddField("permiso", activado)
                sql.Exec()
            End If
        Catch ex As Exception
            ' Failures are logged and swallowed here, so Main goes on with the next node.
            Console.WriteLine(ex.ToString())
        End Try

    End Sub

    ''' <summary>
    ''' Updates the existing usuarios row instead of inserting one: only supervisor depends on the
    ''' argument, and the twelve other flags are always set to 1. If no usuarios row exists for Uid,
    ''' the UPDATE matches nothing and nothing is written; eliminaDerechos does not clear this
    ''' table, so the row's other columns are kept on every run.
    ''' </summary>
    Public Sub permisosDeUsuario(ByVal EsSupervisor As Boolean)
        sql.Reset()
        sql.CreateUpdate("usuarios", "usuario = '" & EscapaComillas(Uid) & "'")
        If EsSupervisor Then
            sql.AddField("supervisor", 1)
        Else
            sql.AddField("supervisor", 0)
        End If
        ' These twelve flags are written as 1 for every role, including CAJERO.
        sql.AddField("camfecha", 1)
        sql.AddField("periodos", 1)
        sql.AddField("numpoliza", 1)
        sql.AddField("facturar", 1)
        sql.AddField("facturas", 1)
        sql.AddField("cobrar", 1)
        sql.AddField("devoluc", 1)
        sql.AddField("cotiza", 1)
        sql.AddField("cobranza", 1)
        sql.AddField("existsalidas", 1)
        sql.AddField("gerenciales", 1)
        sql.AddField("surtirpedidos", 1)
        ' Exec's result is only printed; the method does not inspect it.
        Console.WriteLine("Insertar opcion barra: " & sql.Exec())

    End Sub

    ''' <summary>
    ''' Copies into usurep every catalog entry of one report group, one insert per row. The catalog
    ''' is read from scriptsConnectionString while the inserts go to the builder's connection, so
    ''' source and target can be different databases. Rows are inserted in descrip order.
    ''' </summary>
    Public Sub llenaReportes(ByVal grupo As String)
        ' Only tipo values Reporte, Graficos and Reporte MRT are copied; grupo is compared as a
        ' whole string under the database's collation.
        Dim dts = sql.SQLTable("SELECT formato, descrip FROM formatosdelta WHERE (tipo = 'Reporte' Or tipo = 'Graficos' Or tipo = 'Reporte MRT') AND grupo = '" & EscapaComillas(grupo) & "' ORDER BY descrip", scriptsConnectionString)
        For Each dr As DataRow In dts.Rows
            ' Reset per row so each row starts a fresh insert on the shared builder.
            sql.Reset()
            sql.CreateInsert("usurep")
            sql.AddField("usuario", Uid)
            ' formato and descrip are passed on as the DataRow values, without conversion.
            sql.AddField("formato", dr("formato"))
            sql.AddField("descrip", dr("descrip"))
            Console.WriteLine("Reportes: " & sql.Exec())
        Next
    End Sub

    ''' <summary>
    ''' Writes one usuventas row for the user from eight switches, each stored as 1 or 0.
    ''' CambioDePrecio drives both precio and CambioPrecios, and PuedeDevolver drives both
    ''' devolucion and DevPunto. AltaClientes, AltaVendedor, AltaAlmacen, AltaMoneda, AltaArticulo
    ''' and CancelarVenta do not depend on any argument, so they are 1 even when every switch is
    ''' False.
    ''' </summary>
    Public Sub asginaDerechosVenta(ByVal CambioDePrecio As Boolean, ByVal CambiarAlmacenVenta As Boolean, ByVal CambiarVendedor As Boolean, ByVal Descuentos As Boolean, ByVal VenderSinExistencia As Boolean, ByVal CorteX As Boolean, ByVal CorteZ As Boolean, ByVal PuedeDevolver As Boolean)
        sql.Reset()
        ' A plain insert: it relies on eliminaDerechos having removed the user's previous
        ' usuventas row first.
        sql.CreateInsert("usuventas")
        sql.AddField("usuario", Uid)
        If CambioDePrecio Then
            sql.AddField("precio", 1)
        Else
            sql.AddField("precio", 0)
        End If

        If CambiarAlmacenVenta Then
            sql.AddField("almacen", 1)
        Else
            sql.AddField("almacen", 0)
        End If

        If CambiarVendedor Then
            sql.AddField("vendedor", 1)
        Else
            sql.AddField("vendedor", 0)
        End If

        If Descuentos Then
            sql.AddField("descuento", 1)
        Else
            sql.AddField("descuento", 0)
        End If

        If VenderSinExistencia Then
            sql.AddField("existencia", 1)
        Else
            sql.AddField("existencia", 0)
        End If

        sql.AddField("AltaClientes", 1)
        sql.AddField("AltaVendedor", 1)
        sql.AddField("AltaAlmacen", 1)
        sql.AddField("AltaMoneda", 1)
        sql.AddField("AltaArticulo", 1)
        sql.AddField("CancelarVenta", 1)

        If CorteX Then
            sql.AddField("CorteX", 1)
        Else
            sql.AddField("CorteX", 0)
        End If

        If CorteZ Then
            sql.AddField("CorteZ", 1)
        Else
            sql.AddField("CorteZ", 0)
        End If

        ' One switch sets both return columns together, so they always hold the same value.
        If PuedeDevolver Then
            sql.AddField("devolucion", 1)
            sql.AddField("DevPunto", 1)
        Else
            sql.AddField("devolucion", 0)
            sql.AddField("DevPunto", 0)
        End If

        ' Second column fed by CambioDePrecio, so it always equals precio.
        If CambioDePrecio Then
            sql.AddField("CambioPrecios", 1)
        Else
            sql.AddField("CambioPrecios", 0)
        End If

        Console.WriteLine("Derechos de venta: " & sql.Exec())

    End Sub

    ''' <summary>
    ''' Builds the user's bars: each True switch inserts one barras row through creaBarra and then
    ''' that bar's options through creaOpcionesBarra. grupo changes only the option lists of the
    ''' ventas and compras bars; every other bar gets a fixed list. Bars are ordered by the orden
    ''' argument (ventas 1, compras 2, inventario 3, PagoServicios 5, TiempoAire 6,
    ''' facturaelectronica 7, Configuracion 8, Programacion 9), and only ventas is created with
    ''' expand and abierta set to 1.
    ''' </summary>
    Public Sub asignaBarras(ByVal grupo As String, ByVal Ventas As Boolean, ByVal Compras As Boolean, ByVal Inventario As Boolean, ByVal Contabilidad As Boolean, ByVal PagoDeServicios As Boolean, ByVal TiempoAire As Boolean, ByVal Configuracion As Boolean, ByVal Programacion As Boolean, ByVal FacturaElectronica As Boolean)
        If Ventas Then
            ' The bar row is inserted before its options, and each option names its bar by the
            ' same barra text, here "ventas".
            creaBarra("ventas", "ventas", 1, 1, 1, 1)
            ' The price checker is added for every grupo that gets a ventas bar, with orden 10.
            creaOpcionesBarra("verificador", "Verificador de precios", "ventas", 1, "verificador.jpg", 10, "Programa", "EJECUTAOPCIONESBARRA", 0)
            ' Example: CAJERO gets verificador plus the four point-of-sale entries; COBRANZA gets
            ' verificador, clientes and cobranza; any other grupo, such as ADMIN, GERENTE or
            ' SUPERVISOR DE CAJAS, gets verificador plus the full list under Case Else.
            Select Case grupo
                Case "CAJERO"
                    creaOpcionesBarra("puntodeventa", "Punto de venta", "ventas", 1, "pos.png", 1, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("puntodeventaclasico", "Punto de venta clásico", "ventas", 1, "puntoclassic.png", 2, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("Caja", "Caja cobro (cafeteria - comida rápida - cerrar cuenta)", "ventas", 1, "punto.png", 3, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("touchscreen", "Punto de venta (Touch Screen)", "ventas", 1, "touch.png", 4, "Programa", "EJECUTAOPCIONESBARRA", 0)

                Case "COBRANZA"
                    creaOpcionesBarra("clientes", "Clientes", "ventas", 1, "clientes.jpg", 7, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("cobranza", "Cobranza", "ventas", 1, "cobranza.png", 9, "Programa", "EJECUTAOPCIONESBARRA", 0)

                Case Else
                    creaOpcionesBarra("puntodeventa", "Punto de venta", "ventas", 1, "pos.png", 1, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("puntodeventaclasico", "Punto de venta clásico", "ventas", 1, "puntoclassic.png", 2, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("Caja", "Caja cobro (cafeteria - comida rápida - cerrar cuenta)", "ventas", 1, "punto.png", 3, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("touchscreen", "Punto de venta (Touch Screen)", "ventas", 1, "touch.png", 4, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("pedidos", "Pedidos de clientes", "ventas", 1, "pedidos.png", 4, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("facturas", "Facturas", "ventas", 1, "facturas.png", 5, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("remisiones", "Remisiones", "ventas", 1, "remisiones.jpg", 6, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("clientes", "Clientes", "ventas", 1, "clientes.jpg", 7, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("importarClientes", "Importar clientes desde Excel(tm)", "ventas", 1, "importar.png", 8, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("cobranza", "Cobranza", "ventas", 1, "cobranza.png", 9, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("Devoluciones", "Devoluciones", "ventas", 1, "devoluciones.png", 10, "Programa", "EJECUTAOPCIONESBARRA", 0)

            End Select
        End If

        If Compras Then
            ' Options below link to this bar only through the "compras" text, so that key and the
            ' one in creaOpcionesBarra calls change together.
            creaBarra("compras", "compras", 1, 2, 0, 0)
            Select Case grupo
                ' CUENTAS POR PAGAR gets the supplier and payables entries only, without purchase
                ' orders, purchases and purchase returns.
                Case "CUENTAS POR PAGAR"
                    creaOpcionesBarra("Proveedores", "Proveedores", "compras", 1, "proveedores.jpg", 4, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("ImportarProveedores", "Importar proveedores", "compras", 1, "importar.png", 5, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("Cuenxpag", "Cuentas por pagar", "compras", 1, "cobranza.png", 6, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("RolProveed", "Rol de proveedores", "compras", 1, "semanal.jpg", 6, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("InfRol", "Visita de proveedores", "compras", 1, "informe.jpg", 7, "Programa", "EJECUTAOPCIONESBARRA", 0)


                ' Every other grupo, including COMPRAS and ADMIN, gets the whole purchasing list.
                Case Else
                    creaOpcionesBarra("Ordenes", "Órdenes de compra", "compras", 1, "ordenescompra.png", 1, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("Compras", "Compras", "compras", 1, "compras.jpg", 2, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("DevolucionCompras", "Devolución de compras", "compras", 1, "devoluciones.png", 3, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("Proveedores", "Proveedores", "compras", 1, "proveedores.jpg", 4, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("ImportarProveedores", "Importar proveedores", "compras", 1, "importar.png", 5, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("Cuenxpag", "Cuentas por pagar", "compras", 1, "cobranza.png", 6, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("RolProveed", "Rol de proveedores", "compras", 1, "semanal.jpg", 6, "Programa", "EJECUTAOPCIONESBARRA", 0)
                    creaOpcionesBarra("InfRol", "Visita de proveedores", "compras", 1, "informe.jpg", 7, "Programa", "EJECUTAOPCIONESBARRA", 0)
            End Select
        End If

        ' The inventario option list is the same for every grupo.
        If Inventario Then
            creaBarra("inventario", "Inventario", 1, 3, 0, 0)
            creaOpcionesBarra("Articulos", "Catálogo de artículos", "inventario", 1, "productos.jpg", 1, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("altaRapida", "Alta rápida de artículos", "inventario", 1, "altarapida.jpg", 2, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("tallasYColores", "Tallas y colores", "inventario", 1, "tallasycolores.jpg", 3, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("importarArticulos", "Importar Artículos desde Excel(tm)", "inventario", 1, "importar.png", 4, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("entradas", "Entradas al inventario", "inventario", 1, "entradas.jpg", 5, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("salidas", "Salidas al inventario", "inventario", 1, "salidas.jpg", 6, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("inventarioFisico", "Inventario físico", "inventario", 1, "invfisico.png", 7, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("series", "Números de serie", "inventario", 1, "series.jpg", 8, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("lotes", "Números de Lote", "inventario", 1, "lotes.jpg", 9, "Programa", "EJECUTAOPCIONESBARRA", 0)
            ' Traspasos is one of the "Programa .NET" entries, which name their own
            ' objetoAEjecutar; the "Programa" entries all share EJECUTAOPCIONESBARRA, so within a
            ' bar only the opcion key tells them apart.
            creaOpcionesBarra("Traspasos", "Traspasos entre sucursales", "inventario", 1, "sucursal.png", 11, "Programa .NET", "TRASPASOS", 0)
            creaOpcionesBarra("calidaddeinventario", "Calidad de inventario", "inventario", 1, "calidadinventario.jpg", 12, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("etiquetas", "Etiquetas de codigo de barras", "inventario", 1, "barcode.png", 13, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("calidaddeinventario2", "Calidad de inventario Nuevos", "inventario", 1, "inventario3.png", 13, "Programa", "EJECUTAOPCIONESBARRA", 0)

        End If

        ' Pago de servicios and Tiempo aire are built only for roles that switch them on, which in
        ' Main are ADMIN, PROGRAMADOR and GERENTE.
        If PagoDeServicios Then
            creaBarra("PagoServicios", "Pago de servicios", 1, 5, 0, 0)
            creaOpcionesBarra("reportarAbonoServ", "Reportar abonos", "PagoServicios", 1, "reportarpagos.png", 1, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("consultaAbonosServ", "Consulta abonos", "PagoServicios", 1, "consultapagos.png", 2, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("consultaOperacionesServ", "Consultar operaciones realizadas", "PagoServicios", 1, "consultarecargas.jpg", 3, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("consultaSaldoServ", "Consultar saldo", "PagoServicios", 1, "consultasaldo.jpg", 4, "Programa", "EJECUTAOPCIONESBARRA", 0)
        End If

        If TiempoAire Then
            creaBarra("TiempoAire", "Tiempo aire", 1, 6, 0, 0)
            creaOpcionesBarra("infoCuentas", "Información de cuentas para pago", "TiempoAire", 1, "cuentas.png", 1, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("registroPV", "Registro y alta del punto de venta", "TiempoAire", 1, "registrar.png", 2, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("activarEstacion", "Activación de una nueva estación de trabajo", "TiempoAire", 1, "altapv.png", 3, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("reportarAbono", "Reportar pago o abono", "TiempoAire", 1, "reportarpagos.png", 4, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("consultaAbonos", "Consulta de pagos o abonos", "TiempoAire", 1, "consultapagos.png", 5, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("consultaSaldo", "Consulta de saldo", "TiempoAire", 1, "consultasaldo.jpg", 6, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("consultaRecargas", "Consulta de recargas", "TiempoAire", 1, "consultarecargas.jpg", 7, "Programa", "EJECUTAOPCIONESBARRA", 0)
            ' Stored with an empty imagen value.
            creaOpcionesBarra("acercaTAE", "Acerca de ...", "TiempoAire", 1, "", 8, "Programa", "EJECUTAOPCIONESBARRA", 0)
            '    facturas electrónicas
        End If

        ' Both electronic-invoice entries are of type "Forma" and name the form to open in
        ' objetoAEjecutar instead of the shared program entry.
        If FacturaElectronica Then
            creaBarra("facturaelectronica", "Facturación Electrónica", 1, 7, 0, 0)
            creaOpcionesBarra("cfdidatos", "Datos para factura Electrónica", "facturaelectronica", 1, "mycfdi.png", 1, "Forma", "DATOSCFD", 0)
            creaOpcionesBarra("listafacturas", "Lista de facturas", "facturaelectronica", 1, "facturas.png", 1, "Forma", "FACTURAELECTRONICA", 0)
        End If

        ' Configuración and Programación bars are built only for ADMIN and PROGRAMADOR in Main.
        If Configuracion Then
            creaBarra("Configuracion", "Configuración", 1, 8, 0, 0)
            creaOpcionesBarra("nube", "Registrarse en la nube", "Configuracion", 1, "logonube.png", 1, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("consecutivos", "Consecutivos de impresión", "Configuracion", 1, "consecutivos.png", 2, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("formatos", "Establecer formatos de impresión", "Configuracion", 1, "formatos.png", 3, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("conexiones", "Manejo de conexiones a la base de datos", "Configuracion", 1, "conexiones.png", 4, "Programa", "EJECUTAOPCIONESBARRA", 0)
            ' EditarTicket and ConfigTouch are "Programa .NET" entries with their own
            ' objetoAEjecutar names.
            creaOpcionesBarra("EditarTicket", "Editor del formato de ticket", "Configuracion", 1, "ticket.JPG", 5, "Programa .NET", "TICKET NTS", 0)
            creaOpcionesBarra("ConfigTouch", "Conexiones para la pantalla de touchscreen", "Configuracion", 1, "configtouch.png", 6, "Programa .NET", "CONFIGTOUCH", 0)
            creaOpcionesBarra("datosgenerales", "Datos generales de la empresa", "Configuracion", 1, "conexiones.png", 4, "Programa", "EJECUTAOPCIONESBARRA", 0)

        End If

        If Programacion Then
            creaBarra("Programacion", "Programación", 1, 9, 0, 0)
            creaOpcionesBarra("programacion", "Programación y desarrollo", "Programacion", 1, "programacion.jpg", 1, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("busquedas", "Editor de búsquedas", "Programacion", 1, "busquedas.png", 2, "Programa", "EJECUTAOPCIONESBARRA", 0)
            creaOpcionesBarra("editorsql", "Editor SQL", "Programacion", 1, "editorsql.png", 1, "Programa", "EJECUTAOPCIONESBARRA", 0)
        End If
    End Sub


    Private Class grupo
        Public Id As String = ""
        Public Name As String = ""
    End Class

    ''' <summary>
    ''' Inserts one barras row for the user. orden is also written to ordenTemporal, and Uid to both
    ''' usuario and usuUsuario. usufecha and usuhora are stamped from the local clock as text in
    ''' yyyy-MM-dd and HH:mm:ss form. Every caller in this class passes activa 1.
    ''' </summary>
    Public Sub creaBarra(ByVal barra As String, ByVal descripcion As String, ByVal activa As Integer, ByVal orden As Integer, ByVal expand As Integer, ByVal abierta As Integer)

        sql.Reset()
        sql.CreateInsert("barras")
        sql.AddField("barra", barra)
        sql.AddField("descripcion", descripcion)
        sql.AddField("usuario", Uid)
        sql.AddField("activa", activa)
        sql.AddField("orden", orden)
        sql.AddField("ordenTemporal", orden)
        sql.AddField("expand", expand)
        sql.AddField("abierta", abierta)
        sql.AddField("usuUsuario", Uid)
        sql.AddField("usufecha", Now.ToString("yyyy-MM-dd"))
        sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
        Console.WriteLine("Insertar barra: " & sql.Exec())

    End Sub

    ''' <summary>
    ''' Inserts one opcionesbarra row that ties an option to a bar by the barra text, the same value
    ''' creaBarra stored for that bar. barra and orden are copied into barraTemporal and
    ''' ordenTemporal, Uid goes to usuario and usuUsuario, and the audit stamp uses the local clock
    ''' with the date written as eight digits without separators. Every caller in this class passes
    ''' modal 0.
    ''' </summary>
    Public Sub creaOpcionesBarra(ByVal opcion As String, ByVal descripcion As String, ByVal barra As String, ByVal activa As String, _
                                 ByVal imagen As String, ByVal orden As Integer, ByVal tipoDeObjeto As String, ByVal objetoAEjecutar As String, ByVal modal As Integer)
        sql.Reset()
        sql.CreateInsert("opcionesbarra")
        sql.AddField("opcion", opcion)
        sql.AddField("descripcion", descripcion)
        sql.AddField("barra", barra)
        sql.AddField("barraTemporal", barra)
        sql.AddField("usuario", Uid)
        sql.AddField("activa", activa)
        sql.AddField("imagen", imagen)
        sql.AddField("orden", orden)
        sql.AddField("ordenTemporal", orden)
        sql.AddField("tipoDeObjeto", tipoDeObjeto)
        sql.AddField("objetoAEjecutar", objetoAEjecutar)
        sql.AddField("modal", modal)
        sql.AddField("usuUsuario", Uid)
        sql.AddField("usufecha", Now.ToString("yyyyMMdd"))
        sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
        Console.WriteLine("Insertar opcion barra: " & sql.Exec())
    End Sub

    ''' <summary>
    ''' Clears every per-user row that Main rebuilds: derechos, usurep, usuventas, opcionesBarra and
    ''' barras, each filtered by the escaped Uid. usuarios and grupos are not cleared;
    ''' permisosDeUsuario updates the usuarios row in place.
    ''' </summary>
    Public Sub eliminaDerechos()
        sql.SQLExec("DELETE FROM derechos WHERE usuario = '" & EscapaComillas(Uid) & "'")
        sql.SQLExec("DELETE FROM usurep WHERE usuario = '" & EscapaComillas(Uid) & "'")
        sql.SQLExec("DELETE FROM usuventas WHERE usuario = '" & EscapaComillas(Uid) & "'")
        ' Option rows are deleted before bar rows, the reverse of the order in which asignaBarras
        ' creates them.
        sql.SQLExec("DELETE FROM opcionesBarra WHERE usuario = '" & EscapaComillas(Uid) & "'")
        sql.SQLExec("DELETE FROM barras WHERE usuario = '" & EscapaComillas(Uid) & "'")
    End Sub

    ''' <summary>
    ''' Creates and seeds derechostemplate, a tree of permission nodes, but only when
    ''' INFORMATION_SCHEMA shows no table of that name; if the table exists, nothing is checked or
    ''' added, even when it holds fewer rows than the seed below. Each row's PARENT names another
    ''' row's LLAVE, with Business as the single root (PARENT NULL, PADRE 1). Every other row has
    ''' PADRE 0, and all rows start with PERMISO 1 and TIPO NODO.
    ''' </summary>
    Public Sub creaTabla()
        Dim sb As New StringBuilder
        ' The name is matched without a schema, so a derechostemplate table in any schema counts
        ' as existing.
        Dim dts = sql.SQLTable("SELECT * FROM INFORMATION_SCHEMA.TABLES WHERE TABLE_NAME = 'derechostemplate'", ConnectionString)
        If dts.Rows.Count > 0 Then Return
        ' LLAVE is the clustered primary key, nvarchar(50), so a repeated key in the inserts below
        ' would be rejected with an error, which would end Main's run.
        sb.AppendLine("CREATE TABLE [dbo].[derechostemplate](")
        sb.AppendLine("[LLAVE] [nvarchar](50) Not NULL,")
        sb.AppendLine("[TEXTO] [nvarchar](100) NULL, ")
        sb.AppendLine("[PARENT] [nvarchar](100) NULL, ")
        sb.AppendLine("[PERMISO] [smallint] NULL, ")
        sb.AppendLine("[TIPO] [nvarchar](10) NULL,")
        sb.AppendLine("[PADRE] [smallint] NULL, ")
        sb.AppendLine("CONSTRAINT [PK_derechostemplate] PRIMARY KEY CLUSTERED ")
        sb.AppendLine("(")
        sb.AppendLine("[LLAVE] ASC")
        sb.AppendLine(")WITH (PAD_INDEX = OFF, STATISTICS_NORECOMPUTE = OFF, IGNORE_DUP_KEY = OFF, ALLOW_ROW_LOCKS = ON, ALLOW_PAGE_LOCKS = ON) ON [PRIMARY]")
        sb.AppendLine(") ON [PRIMARY]")
        ' The table is created before any insert; if a later insert fails, the table keeps the
        ' rows added so far, and later runs skip seeding because the table now exists.
        sql.SQLExec(sb.ToString())
        ' N-prefixed literals keep the accented text as Unicode in the nvarchar columns.
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'AFAMN', N'MONEDA NACIONAL', N'Ingresos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'AFAMXN', N'PESOS MEXICANOS', N'Ingresos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'AFAUSD', N'DOLARES AMERICANOS', N'Ingresos', 1, N'NODO', 0)")

        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Almacenes', N'Almacenes', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Articulos', N'Artículos', N'Catalogos', 1, N'NODO', 0)")
        ' Business is the root node. Example path: CXCMN hangs under CatalogoCobranza, which hangs
        ' under Clientes, then Catalogos, then Business.
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Business', N'Business', NULL, 1, N'NODO', 1) ")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CatalogoArticulos', N'Catálogo de Artículos', N'Articulos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CatalogoClientes', N'Catálogo de clientes', N'Clientes', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CatalogoCobranza', N'Cobranza', N'Clientes', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CatalogoCuenxpag', N'Cuentas por pagar', N'Proveedores', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CatalogoDevComp', N'Devoluciones', N'Compras', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CatalogoDevoluciones', N'Notas de credito', N'Ventas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CatalogoOrdenes', N'Ordenes de compra', N'Compras', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Catalogopedidos', N'Pedidos', N'Ventas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CatalogoProveedores', N'Catálogo de proveedores', N'Proveedores', 1, N'NODO', 0)")
        ' The branches directly under Business are Catalogos, Configuracion, IngresosEgresos,
        ' Operacion and ReportesUsuario; every other node reaches Business through one of them.
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Catalogos', N'Catálogos', N'Business', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Clientes', N'Clientes', N'Catalogos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Cobradores', N'Cobradores', N'Clientes', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Colores', N'Colores', N'Articulos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Compras', N'Compras', N'Operacion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'ComprasCanceladas', N'Compras Anuladas', N'Compras', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'ComprasConfirmadas', N'Compras Confirmadas', N'Compras', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'ComprasPendientes', N'Compras Pendientes', N'Compras', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Concxc', N'Conceptos de cuentas por cobrar', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Concxp', N'Conceptos de cuentas por pagar', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'ConEgresos', N'Conceptos de Egresos', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Configuracion', N'Configuración', N'Business', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'ConIngresos', N'Conceptos de Ingresos', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CXCMN', N'Cobranza MONEDA NACIONAL', N'CatalogoCobranza', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CXCMXN', N'Cobranza PESOS MEXICANOS', N'CatalogoCobranza', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CXCUSD', N'Cobranza DOLARES AMERICANOS', N'CatalogoCobranza', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CXPMN', N'Por pagar en MONEDA NACIONAL', N'CatalogoCuenxpag', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CXPMXN', N'Por pagar en PESOS MEXICANOS', N'CatalogoCuenxpag', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'CXPUSD', N'Por pagar en DOLARES AMERICANOS', N'CatalogoCuenxpag', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'DevComp', N'Devoluciones confirmadas', N'CatalogoDevComp', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'DevCompPendientes', N'Devoluciones pendientes', N'CatalogoDevComp', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Devoluciones', N'Notas de credito confirmadas', N'CatalogoDevoluciones', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'DevolucionesPendientes', N'Notas de credito pendientes', N'CatalogoDevoluciones', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'DevolucionesTickets', N'Devoluciones de tickets', N'Ventas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Egresos', N'Egresos', N'IngresosEgresos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Empleados', N'Empleados', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Entradas', N'Entradas', N'EntradasSalidas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'EntradasPendientes', N'Entradas Pendientes', N'EntradasSalidas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'EntradasSalidas', N'Entradas/Salidas al Inventario', N'Operacion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Estaciones', N'Estaciones de trabajo', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Fabricantes', N'Fabricantes', N'Articulos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Facturas', N'Facturas', N'Ventas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'FlujoCaja', N'Flujo de caja', N'IngresosEgresos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'FLUJOMN', N'Flujo en MONEDA NACIONAL', N'FlujoCaja', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'FLUJOMXN', N'Flujo en PESOS MEXICANOS', N'FlujoCaja', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'FLUJOUSD', N'Flujo en DOLARES AMERICANOS', N'FlujoCaja', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'formatos', N'Formatos del sistema', N'Personalizacion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Graficos', N'Gráficos', N'Personalizacion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'GrupoRemisiones', N'Remisiones', N'Ventas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'GrupoTickets', N'Tickets', N'Ventas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'IF1', N'Inventarios físicos del almacen 1', N'InventarioFisico', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Impuestos', N'Impuestos', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Ingresos', N'Ingresos', N'IngresosEgresos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'IngresosEgresos', N'Ingresos / Egresos $', N'Business', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'InventarioFisico', N'Inventarios físicos', N'Operacion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Lineas', N'Líneas', N'Articulos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'LSYS', N'Línea general', N'CatalogoArticulos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Marcas', N'Marcas', N'Articulos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'menus', N'Definición de menus', N'Personalizacion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Modelos', N'Modelos', N'Articulos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Monedas', N'Monedas del sistema', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Operacion', N'Operación', N'Business', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'OrdenesCerradas', N'Ordenes de compra cerrada', N'CatalogoOrdenes', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'OrdenesDeCompra', N'Ordenes de compra', N'CatalogoOrdenes', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'OrdensSurtidas', N'Ordenes de compra parcialmente surtidas', N'CatalogoOrdenes', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'PAGMN', N'MONEDA NACIONAL', N'Egresos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'PAGMXN', N'PESOS MEXICANOS', N'Egresos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'PAGUSD', N'DOLARES AMERICANOS', N'Egresos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Pedidos', N'Pedidos', N'Catalogopedidos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'PedidosCerrados', N'Pedidos cerrados', N'Catalogopedidos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'PedidosSurtidos', N'Pedidos parcialmente surtidos', N'Catalogopedidos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Personalizacion', N'Personalización', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Procedimientos', N'Procedimientos o rutinas de usuario', N'Personalizacion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'ProcedimientosNet', N'Scripts .NET', N'Personalizacion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Proveedores', N'Proveedores', N'Catalogos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'RemEnFactura', N'Ventas en factura de cierre', N'Ventas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes', N'Reportes', N'Personalizacion', 1, N'NODO', 0)")
        ' Report nodes use the key form Reportes_ followed by a report group name and hang under
        ' ReportesUsuario; their TEXTO is the group name alone.
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Artículos', N'Artículos', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Clientes', N'Clientes', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Cobranza', N'Cobranza', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Compras', N'Compras', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Cuentas por pagar', N'Cuentas por pagar', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Especial', N'Especial', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Etiqueta', N'Etiqueta', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Flujo de caja', N'Flujo de caja', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Gastos', N'Gastos', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Gráficos estadístico', N'Gráficos estadístico', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Inventario', N'Inventario', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Mas usados', N'Mas usados', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Mobile Business', N'Mobile Business', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Ordenes de compra', N'Ordenes de compra', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Pedidos', N'Pedidos', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Proveedores', N'Proveedores', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Sucursales', N'Sucursales', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Utilidad', N'Utilidad', N'ReportesUsuario', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Reportes_Ventas', N'Ventas', N'ReportesUsuario', 1, N'NODO', 0)")
        ' ReportesUsuario is the branch that all the Reportes_ nodes above hang under, and its
        ' TEXTO is just Reportes.
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'ReportesUsuario', N'Reportes', N'Business', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Salidas', N'Salidas', N'EntradasSalidas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'SalidasPendientes', N'Salidas Pendientes', N'EntradasSalidas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Sucursales', N'Puntos remotos', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Tallas', N'Tallas', N'Articulos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'TipoMovim', N'Tipos de movimientos de inventario', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Tipos', N'Clasificación de clientes', N'Clientes', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Tiposp', N'Tipos de proveedores', N'Proveedores', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'TPSYS', N'Proveedor generico', N'CatalogoProveedores', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'TSYS', N'Tipo de cliente general', N'CatalogoClientes', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Ubicacion', N'Ubicación', N'Articulos', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Usuarios', N'Usuarios', N'Configuracion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Vendedores', N'Vendedores', N'Clientes', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Ventas', N'Ventas', N'Operacion', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'VentasPendientes', N'Ventas Pendientes', N'Ventas', 1, N'NODO', 0)")
        sql.SQLExec("INSERT [dbo].[derechostemplate] ([LLAVE], [TEXTO], [PARENT], [PERMISO], [TIPO], [PADRE]) VALUES (N'Zonas', N'Zonas de clientes', N'Clientes', 1, N'NODO', 0)")
    End Sub
End Class
