' Builds a sales ticket for one sale from SQL Server data and hands it to a report object that
' opens its designer, shows it on screen or prints it. Main reads its settings from the ?key=value
' text in MyParameters through ObtieneParametro and checks the sale number. It then calls
' GeneraTicket once for the plain copy, and again for a customer copy and a reprint copy when the
' sale's rows qualify. GeneraTicket loads the sale and its lines, rebuilds the lines as a literal
' UNION query, totals discounts and composes text blocks for prizes, coupons and card payment. It
' then feeds datasets and variables to the report in a fixed order. Settings read in Main live in
' class fields shared by every GeneraTicket call, and ConnectionString, scriptsConnectionString,
' MyParameters and AppPath must be assigned before Main runs.
Imports System.Data.SqlClient
Imports System.Windows.Forms
Imports SQLCloudV24

Public Class MainClass
    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Bound to the shared tool by sql.SetConnection in Main and also passed explicitly to several
    ''' queries and to every ReportQuery call in GeneraTicket.
    ''' </summary>
    Public ConnectionString As String
    ''' <summary>
    ''' Used by EjecutaNetScript both for the formatosdelta lookup and as the last argument to
    ''' RunAssembly, separate from ConnectionString.
    ''' </summary>
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Raw launch text in the form ?Key=value?Key2=value2; when it is empty, ObtieneParametro
    ''' returns "" for every key.
    ''' </summary>
    Public MyParameters As String = ""
    ''' <summary>
    ''' Prefix for the report templates under \mrt and for the daily log under \Temp, and the
    ''' replacement for {app} in script references.
    ''' </summary>
    Public AppPath As String = ""

    Public sEmpresa As String
    Public sPorPantalla As String
    Public sImpresora As String
    Public sVenta As String
    Public sDesglosarImpuesto As String
    Public sTotalConLetra As String
    ''' <summary>
    ''' Starts empty; GeneraTicket turns an empty value into "SI", which opens the report designer.
    ''' Only an explicit DiseniandoMe=NO gives the real user lookup plus screen or printer output;
    ''' any other value gives screen or printer output with a fixed SYS user.
    ''' </summary>
    Public sDiseniandoMe As String = ""
    Public ReturnValue As String = ""
    ''' <summary>
    ''' Raw Encabezado parameter; only the exact value REI adds a header to the first ticket copy.
    ''' </summary>
    Public cEncab As String = ""

    Public sql As New SQLCloudV24.SQLServerTools

    Public Sub Main()
        Try
            ReturnValue = "Iniciando el proceso"

            ' Lets the queries in Main that pass no connection of their own run against
            ' ConnectionString.
            sql.SetConnection(ConnectionString)

            ' -- Here goes the main code
            sEmpresa = ObtieneParametro("Empresa")
            sPorPantalla = ObtieneParametro("PorPantalla")
            sImpresora = ObtieneParametro("Impresora")
            sVenta = ObtieneParametro("Venta")
            ' Upper-cased so later checks ignore case; an empty value becomes NO just below.
            sDesglosarImpuesto = UCase(ObtieneParametro("DesglosarImpuesto"))
            sTotalConLetra = ObtieneParametro("TotalConLetra")
            ' Upper-cased so "si", "Si" and "SI" all match the checks in GeneraTicket.
            sDiseniandoMe = UCase(ObtieneParametro("DiseniandoMe"))
            cEncab = cNull(ObtieneParametro("Encabezado"))

            If sDesglosarImpuesto = "" Then sDesglosarImpuesto = "NO"

            Dim nVenta As Long
            ' sVenta is concatenated straight into each query below, so a value that is not a
            ' whole number, such as "15A" or "", ends the run here with a console message and no
            ' ticket.
            If Not Long.TryParse(sVenta, nVenta) Then
                Console.WriteLine("Error: Venta no válida: " & sVenta)
                Exit Sub
            End If

            ' -- Se valida de manera directa sobre la tabla de partvta -- FUNCGLOB698
            Dim Dt As DataTable
            '--FUNCGLOB699
            Dim cEncabezado As String = ""
            ' Only the first copy gets this header; with any other Encabezado value the first
            ' copy's encabezado variable is empty.
            If cEncab = "REI" Then cEncabezado = "  * * * * * *   COMERCIO    * * * * * * "
            ' Each GeneraTicket call loads, fills and outputs a whole report. An exception in one
            ' call propagates to the Catch below, so the later copies are then skipped.
            GeneraTicket(cEncabezado)

            ' A customer copy follows when the sale row has one of the five concepto2 codes
            ' listed, matched literally.
            Dt = sql.SQLTable("SELECT * FROM ventas WHERE venta = " & sVenta & " AND ( concepto2 = 'A02' OR concepto2 = 'A03' OR concepto2 = 'A04' OR concepto2 = 'RPI' OR concepto2 = 'UBE' )")

            If Dt.Rows.Count > 0 Then
                GeneraTicket("   * * * * * *   CLIENTE    * * * * * *  ")
            End If
            Dt = Nothing

            ' A third copy headed as a reprint follows whenever any line of the sale has a
            ' non-zero discount, so one run yields one to three copies.
            Dt = sql.SQLTable("SELECT partvta.id_salida FROM partvta WHERE descuento <> 0 AND venta = " & sVenta)

            If Dt.Rows.Count > 0 Then
                GeneraTicket("   * * * * * *   REIMPRESION    * * * * * *  ")
            End If
            Dt = Nothing

        Catch ex As Exception
            ' Every failure in Main or in the GeneraTicket calls ends here and is only written to
            ' the console.
            Console.WriteLine("Error: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed text of any value. Nothing makes ToString throw, which is caught and
    ''' turned into "", and DBNull.Value yields "" through its ToString, so database nulls come out
    ''' as blanks.
    ''' </summary>
    Public Function cNull(dato As Object) As String
        Try
            cNull = dato.ToString.Trim
        Catch ex As Exception
            cNull = ""
        End Try
    End Function

    ''' <summary>
    ''' Doubles every single quote so the text can sit inside a '...' SQL literal; for example
    ''' O'Hara becomes O''Hara.
    ''' </summary>
    Private Function SqlTexto(ByVal dato As Object) As String
        Dim texto As String = "" & dato
        Return texto.Replace("'", "''")
    End Function

    '-- FUNCGLOB699
    Private Sub GeneraTicket(ByVal encabezado As String)

        ' Declared as Object, so every report call below is resolved at run time through late
        ' binding.
        Dim MyTicket As Object = New SQLCloudV24.ReportesCLOUD

        ' -- valida si el ticket se puede facturar por auto-factura o solo se imprime físico
        Dim sMyQuery As String = ""

        Dim sQueryPartidas As String
        Dim sQueryUsuario As String = ""
        Dim sQueryEncabInfo As String = ""

        Dim Rh As String = ""

        ' These text blocks become report variables; each stays empty unless its condition below
        ' is met, while sCodigosBIF is always filled.
        Dim sGanadorMuffin As String = ""
        Dim sCodigoDescuento As String = ""
        Dim sServiBbva As String = ""
        Dim sCodigosBIF As String = ""


        ' Holds the result of each ReportQuery; only the text "Ok." lets the next step run.
        Dim oVariable As Object
        Dim DtEncargados As DataTable
        Dim DtMuffin As DataTable
        Dim DtCoupon As DataTable

        'VERSION 3.4
        sQueryPartidas = ""

        '**********************************************************************
        '** INICIO DEL TICKET                                                **
        '**********************************************************************
        ' -- * * * *  *  PARA TICKETS DIRECTO A LA IMPRESORA * * * * * * * * * *

        Dim decPrecioConImp As Decimal
        Dim decImpTotalPorLinea As Decimal
        Dim decDescuentoPorLinea As Decimal
        Dim decImporteSinImp As Decimal
        Dim decDescSinImp As Decimal
        Dim decDescuentoTotal As Decimal
        Dim decImporteTotal As Decimal
        Dim decImporteTotalSinDescontar As Decimal

        ' Working values and running totals for the discount figures, reset on every call so the
        ' second and third copies recompute from zero.
        decPrecioConImp = 0
        decDescuentoPorLinea = 0
        decImpTotalPorLinea = 0
        decImporteSinImp = 0
        decDescSinImp = 0
        decDescuentoTotal = 0
        decImporteTotal = 0
        decImporteTotalSinDescontar = 0

        Dim Dt1 As DataTable

        ' Sets the shared field, so the default also holds for the later copies in the same run.
        If sDiseniandoMe = "" Then
            sDiseniandoMe = "SI"
        End If

        Dim Dt As DataTable

        Dim DtCFD_datos As DataTable

        ' cfd_datos decides the template. No row, or an empty rfcazure in the first row, gives the
        ' plain Ticket.mrt; a filled rfcazure gives the self-invoicing template and, further down,
        ' filled cuenta and link variables.
        DtCFD_datos = sql.SQLTable("SELECT * FROM cfd_datos", ConnectionString)

        If DtCFD_datos.Rows.Count = 0 Then
            MyTicket.LoadReport(AppPath & "\mrt\Ticket.mrt")
        Else
            Dim MyString As String = "" & DtCFD_datos.Rows(0)("rfcazure").ToString()

            If String.IsNullOrEmpty(MyString) Then
                MyTicket.LoadReport(AppPath & "\mrt\Ticket.mrt")
            Else
                MyTicket.LoadReport(AppPath & "\mrt\TicketAutoFactura.mrt")
            End If

        End If

        Dim DtSalidas As DataTable

        Dt = sql.SQLTable("SELECT * FROM ventas WHERE venta = " & sVenta, ConnectionString)

        ' With no such sale only a message box appears; the rest of this copy is skipped and no
        ' report is produced.
        If Dt.Rows.Count = 0 Then
            MessageBox.Show("No existe la venta seleccionada" & sVenta)
        Else

            ' The left join keeps lines whose article has no prods row, and ISNULL makes their
            ' iepslitro2 zero for the discount math.
            DtSalidas = sql.SQLTable("SELECT partvta.*, " & _
                                        "ISNULL(prods.iepslitro2, 0) As 'iepslitro2'" & _
                                     " FROM partvta " & _
                                     " LEFT JOIN prods ON partvta.articulo = prods.articulo " & _
                                     " WHERE partvta.venta = " & sVenta, ConnectionString)

            ' -- UNA VEZ OBTENIDOS LOS QUERIES, VA AL BUCLE DE PARTIDAS
            For Each MyRow As DataRow In DtSalidas.Rows

                ' Integra las partidas de salida
                If sQueryPartidas <> "" Then
                    ' UNION joins the per-line SELECTs into one query and also merges rows that
                    ' are equal in every column.
                    sQueryPartidas += " UNION " & vbNewLine
                End If

                sQueryPartidas += "SELECT " & vbNewLine

                ' Each line becomes a one-row SELECT of literal values: numbers are inserted as
                ' their text and text columns are quoted through SqlTexto, so the report reads
                ' lines from this query rather than from partvta. The list ends with a comma
                ' because descrip2 is appended after the option lookup.
                sQueryPartidas &= MyRow("VENTA") & " As VENTA, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("tipo_DOC")) & "' As TIPO_DOC, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("serieDocumento")) & "' As serieDocumento, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("articulo")) & "' As ARTICULO, " & " " & vbNewLine & _
                                  MyRow("CANTIDAD") & " As CANTIDAD, " & " " & vbNewLine & _
                                  MyRow("PRECIO") & " As PRECIO, " & " " & vbNewLine & _
                                  MyRow("COSTO") & " As COSTO, " & " " & vbNewLine & _
                                  MyRow("DESCUENTO") & " As DESCUENTO, " & " " & vbNewLine & _
                                  MyRow("IMPUESTO") & " As IMPUESTO, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("OBSERV")) & "'" & " As OBSERV, " & " " & vbNewLine & _
                                  MyRow("PARTIDA") & " As PARTIDA, " & " " & vbNewLine & _
                                  MyRow("ID_SALIDA") & " As ID_SALIDA, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("USUARIO")) & "' As Usuario, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("USUFECHA")) & "' As UsuFecha, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("usuhora")) & "' As UsuHora, " & " " & vbNewLine & _
                                  MyRow("ALMACEN") & " As ALMACEN, " & " " & vbNewLine & _
                                  MyRow("LISTA") & " As LISTA, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("Clave")) & "' As Clave, " & " " & vbNewLine & _
                                  MyRow("PRCANTIDAD") & " As PRCANTIDAD, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("PRDEsCRIP")) & "' As PRDESCRIP, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("ESTADO")) & "' As estado, " & " " & vbNewLine & _
                                  MyRow("precioBase") & " As PrecioBase, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("Autorizado")) & "' As Autorizado, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("caja")) & "' As Caja, " & " " & vbNewLine & _
                                  MyRow("devolucion") & " As Devolucion, " & " " & vbNewLine & _
                                  MyRow("DevConf") & " As DevConf, " & " " & vbNewLine & _
                                  MyRow("Id_entrada") & " As ID_entrada, " & " " & vbNewLine & _
                                  MyRow("Invent") & " As Invent, " & " " & vbNewLine & _
                                  MyRow("kit") & " As kit, " & " " & vbNewLine & _
                                  MyRow("costo_u") & " As costo_u, " & " " & vbNewLine & _
                                  MyRow("iespecial") & " As iespecial, " & " " & vbNewLine & _
                                  MyRow("puntadas") & " As puntadas, " & " " & vbNewLine & _
                                  MyRow("colores") & " As colores, " & " " & vbNewLine & _
                                  MyRow("verificado") & " As verificado, " & " " & vbNewLine & _
                                  MyRow("donativo") & " As donativo, " & " " & vbNewLine & _
                                  MyRow("A01") & " As A01, " & " " & vbNewLine & _
                                  MyRow("venta3") & " As venta3, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("idrh")) & "' As idrh, " & " " & vbNewLine & _
                                  "'" & SqlTexto(MyRow("nombre")) & "' As nombre, " & " " & vbNewLine & _
                                  "'" & SqlTexto(cNull(MyRow("tipoDescuento"))) & "' As tipodescuento, " & " " & vbNewLine

                ' -- Integra las opciones
                Dt1 = sql.SQLTable("SELECT partvtaopciones.articulo, prods.descrip" & _
                                   " FROM partvtaopciones" & _
                                   " INNER JOIN prods ON partvtaopciones.articulo = prods.articulo" & _
                                   " WHERE id_salida = " & MyRow("id_salida"))

                ' The line's options, fetched by its id_salida, are joined into one string such as
                ' "Opción: A. Opción: B. "; with no options the column is an empty string.
                Dim sDesc2 As String = ""
                For Each MyOpt As DataRow In Dt1.Rows
                    sDesc2 &= "Opción: " & cNull(MyOpt("descrip")) & ". "
                Next

                ' descrip2 is the last column, so it carries no comma and closes this line's
                ' SELECT.
                sQueryPartidas &= "'" & SqlTexto(sDesc2) & "'" & " As descrip2 " & " "

                ' descapture data
                If cNull(MyRow("idrh")) <> "" Then
                    ' Rh is rebuilt by every line with a non-empty idrh, so the last such line
                    ' decides the signature block. The value "Ok." fills in the stored id and
                    ' name; any other value prints blank lines to sign on.
                    If cNull(MyRow("idrh")) = "Ok." Then
                        Rh = "Id R.H.: " & cNull(MyRow("idrh")) & vbNewLine & vbNewLine
                        Rh = Rh & "Nombre y Firma: " & cNull(MyRow("nombre")) & vbNewLine & vbNewLine
                        Rh = Rh & " ____________________________ " & vbNewLine
                    Else
                        Rh = "Id R.H.: ____________________________" & vbNewLine & vbNewLine
                        Rh = Rh & "Nombre y Firma: ____________________________" & vbNewLine & vbNewLine
                        Rh = Rh & " ____________________________ " & vbNewLine & vbNewLine
                    End If
                End If

                '--------------------------------------------------------*
                ' -- descuento                                          *
                '-- ------------------------------------------------    *
                '-- Precio Original ( sin descuento ni impuesto)       *

                decPrecioConImp = _
                    gf.Val2(MyRow("Precio")) * (1 - (MyRow("Descuento") / 100)) * (1 + MyRow("impuesto") / 100)
                'Monto Impuesto

                decImpTotalPorLinea = MyRow("PrecioBase") * (1 + MyRow("impuesto") / 100)

                ' The gap between the taxed base price and the discounted taxed price, times
                ' quantity. Continuing the example with Cantidad 2: (116 − 104.4) × 2 = 23.2. It
                ' is summed into decImporteSinImp, which later decides ObtieneFiliales.
                decImporteTotalSinDescontar = ((decImpTotalPorLinea - decPrecioConImp) * MyRow("Cantidad"))

                ' When Precio is positive, the per-unit amount is Precio minus iepslitro2, and the
                ' line discount is that amount × cantidad × Descuento/100. With Precio 100,
                ' iepslitro2 0, cantidad 2 and Descuento 10 that is 100 × 2 × 0.1 = 20. Lines with
                ' zero or negative Precio add nothing.
                If gf.Val2(MyRow("Precio")) > 0 Then
                    'Unitario sin descuento ni impuesto
                    decDescuentoPorLinea = ((gf.Val2(MyRow("Precio")) - gf.Val2(MyRow("iepslitro2"))))

                    'Descuento Monetario Total Sin Impuesto
                    decDescSinImp = (((gf.Val2(MyRow("Precio")) - gf.Val2(MyRow("iepslitro2"))) * gf.Val2(MyRow("cantidad"))) * (MyRow("Descuento") / 100))
                Else
                    'Unitario sin descuento ni impuesto
                    decDescuentoPorLinea = 0

                    'Descuento Monetario Total Sin Impuesto
                    decDescSinImp = 0
                End If

                decImporteSinImp = decImporteSinImp + decImporteTotalSinDescontar

                'DESCUENTO MONETARIO TOTAL
                decDescuentoTotal = decDescuentoTotal + ((decDescuentoPorLinea) * gf.Val2(MyRow("cantidad")))

                ' decDescuentoTotal grows by the undiscounted amount, 100 × 2 = 200 in the
                ' example, and decImporteTotal grows by the discount, 20.
                decImporteTotal = decImporteTotal + decDescSinImp

            Next

            ' ¿Fue agraciado con premio?
            If gf.Val2(cNull(Dt.Rows(0)("ganador"))) <> 0 Then

                ' The prize block uses the first sale row. ganador must convert to non-zero and
                ' ganadorarticulo must exist in prods; otherwise sGanadorMuffin stays empty and
                ' the report gets an empty variable.
                DtMuffin = sql.SQLTable("SELECT articulo, descrip FROM prods WHERE articulo = '" & SqlTexto(cNull(Dt.Rows(0)("ganadorarticulo"))) & "'")
                If DtMuffin.Rows.Count > 0 Then
                    ' The printed code comes from ganadorcodigo and the product line from the
                    ' prods lookup; everything else is fixed text.
                    sGanadorMuffin = "**************************************" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & "¡¡¡¡¡¡¡¡¡¡¡¡¡FELICIDADES!!!!!!!!!!!!!!" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & "GANASTE UN MES DE DONAS O MUFFINS GRATIS" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & "¡¡CONTESTA CORRECTAMENTE LA PREGUNTA!!" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & "¡¡¡¡¡¡¡QUE TE HARÁN EN CAJA!!!!!!!!!!!" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & "¡¡¡¡¡¡¡¡¡¡¡¡CODIGO GANADOR!!!!!!!!!!!!" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & "¡¡¡¡¡¡¡¡¡¡¡¡¡ " & cNull(Dt.Rows(0)("ganadorcodigo")) & " !!!!!!!!!!!!!!" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & cNull(DtMuffin.Rows(0)("articulo")) & " " & cNull(DtMuffin.Rows(0)("descrip")) & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & "Recibe gratis durante un mes " & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & "¡¡¡¡¡ 1 dona o 1 muffin al dia!!!!!" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & " NO APLICA CON OTRAS PROMOCIONES" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & "VIGENCIA: 1 AL 30 DE SEPTIEMBRE 2019" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & "Consulta bases y condiciones" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & "en Facebook / @TorraTixOficial" & vbNewLine
                    '--FUNCGLOB719
                    sGanadorMuffin = sGanadorMuffin & "PFC.C.A./001949-2019" & vbNewLine
                    sGanadorMuffin = sGanadorMuffin & " ____________________________ " & vbNewLine
                End If
            End If

            ' DISTINCT with IS NOT NULL lists the coupon codes on the sale's lines; only the first
            ' returned code is printed, even if several differ.
            DtCoupon = sql.SQLTable("SELECT Distinct(coddesc) As 'coddesc' FROM partvta WHERE venta = " & sVenta & " AND coddesc IS NOT NULL")
            If DtCoupon.Rows.Count > 0 Then
                sCodigoDescuento = vbNewLine
                sCodigoDescuento = sCodigoDescuento & "¡¡¡¡¡¡¡¡¡¡¡¡¡FELICIDADES!!!!!!!!!!!!!!" & vbNewLine
                sCodigoDescuento = sCodigoDescuento & "GANASTE UN DESCUENTO EN TU PROXIMA COMPRA" & vbNewLine
                sCodigoDescuento = sCodigoDescuento & "CODIGO GANADOR: " & cNull(DtCoupon.Rows(0)("coddesc")) & vbNewLine
            End If


            ' Aquí comienza la impresión del ticket
            Dim dtTarjeta As DataTable
            ' The card block reads only the first transaction row for the sale; with no row,
            ' sServiBbva stays empty.
            dtTarjeta = sql.SQLTable("SELECT * FROM BBVA_Transacciones WHERE venta = " & sVenta)

            ' FIRMAS ELECTRÓNICAS - A01
            If dtTarjeta.Rows.Count > 0 Then

                sServiBbva = vbNewLine & "BBVA" & vbNewLine
                sServiBbva = sServiBbva & "TARJETA: " & cNull(dtTarjeta.Rows(0)("NumeroTarjeta")) & vbNewLine
                sServiBbva = sServiBbva & "VENTA" & vbNewLine

                ' ProductoTarjeta "c" prints the credit label; any other value, empty included,
                ' prints the debit label.
                If cNull(dtTarjeta.Rows(0)("ProductoTarjeta")) = "c" Then
                    sServiBbva = sServiBbva & "CRÉDITO" & vbNewLine
                Else
                    sServiBbva = sServiBbva & "DÉBITO" & vbNewLine
                End If

                sServiBbva = sServiBbva & "PAGARE NEGOCIABLE UNICAMENTE EN" & vbNewLine
                sServiBbva = sServiBbva & "INSTITUCIONES DE CREDITO" & vbNewLine
                sServiBbva = sServiBbva & "AFILIACION: " & cNull(dtTarjeta.Rows(0)("Afiliacion")) & " Terminal: " & cNull(dtTarjeta.Rows(0)("NumeroTerminal")) & vbNewLine

                ' ModoLectura picks the prefix placed before SecuenciaTransaccion; codes outside
                ' the five listed add no sequence line.
                If cNull(dtTarjeta.Rows(0)("ModoLectura")) = "80" Or cNull(dtTarjeta.Rows(0)("ModoLectura")) = "90" Then sServiBbva = sServiBbva & "D@1: " & cNull(dtTarjeta.Rows(0)("SecuenciaTransaccion")) & vbNewLine
                If cNull(dtTarjeta.Rows(0)("ModoLectura")) = "05" Then sServiBbva = sServiBbva & "I@1: " & cNull(dtTarjeta.Rows(0)("SecuenciaTransaccion")) & vbNewLine
                If cNull(dtTarjeta.Rows(0)("ModoLectura")) = "07" Or cNull(dtTarjeta.Rows(0)("ModoLectura")) = "91" Then sServiBbva = sServiBbva & "C@1:: " & cNull(dtTarjeta.Rows(0)("SecuenciaTransaccion")) & vbNewLine

                sServiBbva = sServiBbva & "REFERENCIA: " & cNull(dtTarjeta.Rows(0)("ReferenciaFinanciera")) & vbNewLine
                sServiBbva = sServiBbva & "AUT. NO: " & cNull(dtTarjeta.Rows(0)("Autorizacion")) & vbNewLine
                sServiBbva = sServiBbva & "EMISOR: " & cNull(dtTarjeta.Rows(0)("AplicacionTarjeta")) & vbNewLine

                ' The cryptogram and application id lines appear only when those columns hold
                ' text.
                If cNull(dtTarjeta.Rows(0)("CriptogramaTarjeta")) <> "" Then
                    sServiBbva = sServiBbva & "ARCQ: " & cNull(dtTarjeta.Rows(0)("CriptogramaTarjeta")) & vbNewLine
                End If

                If cNull(dtTarjeta.Rows(0)("IdAplicacionTarjeta")) <> "" Then
                    sServiBbva = sServiBbva & "AID: " & cNull(dtTarjeta.Rows(0)("IdAplicacionTarjeta")) & vbNewLine
                End If

                sServiBbva = sServiBbva & "PRODUCTO: " & cNull(dtTarjeta.Rows(0)("AplicacionTarjeta")) & vbNewLine
                ' Importe gets a thousands separator and two decimals; for example 1234.5 prints
                ' as "$ 1,234.50".
                sServiBbva = sServiBbva & "IMPORTE: " & Format(gf.Val2(dtTarjeta.Rows(0)("Importe")), "$ ##,##0.00") & vbNewLine
                sServiBbva = sServiBbva & "FECHA: " & Format(dtTarjeta.Rows(0)("FechaHora"), "dd-MM-yyyy HH:mm:ss") & vbNewLine

                ' CON PUNTOS PARCIAL
                If gf.Val2(cNull(dtTarjeta.Rows(0)("PesosRedimidos"))) > 0 Then
                    ' PesosRedimidos is divided by 100 before printing: 2550 prints as 25.5, and
                    ' with Importe 100 the total line shows 74.5. Neither amount goes through
                    ' Format, so no fixed number of decimals is applied.
                    sServiBbva = sServiBbva & "PAGADO CON PUNTOS BBVA: $" & gf.Val2(cNull(dtTarjeta.Rows(0)("PesosRedimidos"))) / 100 & vbNewLine
                    sServiBbva = sServiBbva & "TOTAL A PAGAR: $" & gf.Val2(dtTarjeta.Rows(0)("Importe")) - (gf.Val2(cNull(dtTarjeta.Rows(0)("PesosRedimidos"))) / 100) & vbNewLine
                End If

                ' Upper-cased so the three recognised values match in any case; any other value
                ' adds no signature lines.
                Dim sTipoFirmaAutorizada As String = UCase(cNull(dtTarjeta.Rows(0)("Firma")))

                If sTipoFirmaAutorizada = "ELECTRONICA" Then
                    sServiBbva = sServiBbva & "TARJETAHABIENTE: " & cNull(dtTarjeta.Rows(0)("TarjetaHabiente")) & vbNewLine
                    sServiBbva = sServiBbva & "AUTORIZADO MEDIANTE FIRMA ELECTRONICA" & vbNewLine
                ElseIf sTipoFirmaAutorizada = "AUTOGRAFA" Then
                    sServiBbva = sServiBbva & "FIRMA ______________________________" & vbNewLine
                    sServiBbva = sServiBbva & "" & cNull(dtTarjeta.Rows(0)("TarjetaHabiente")) & vbNewLine
                ElseIf sTipoFirmaAutorizada = "SINFIRMA" Then
                    sServiBbva = sServiBbva & "TARJETAHABIENTE: " & cNull(dtTarjeta.Rows(0)("TarjetaHabiente")) & vbNewLine
                    sServiBbva = sServiBbva & "AUTORIZADO SIN FIRMA" & vbNewLine
                End If

                ' Se agrega el código para impresión en ticket
                ' de los puntos BBVA
                ' Si es tarjeta de crédito y los puntos no son BBVA

                If cNull(dtTarjeta.Rows(0)("ProductoTarjeta")) = "c" And cNull(dtTarjeta.Rows(0)("EmisorTarjeta")) = "" Then
                    ' The points summary appears only for a credit product with an empty
                    ' EmisorTarjeta. Point counts are formatted as whole numbers, and each is
                    ' divided by 100 for its peso amount, so 12500 points show as $ 125.00.
                    sServiBbva = sServiBbva & "PUNTOS BBVA" & vbNewLine
                    sServiBbva = sServiBbva & "SALDO ANTERIOR: (PTS): " & Format(dtTarjeta.Rows(0)("SaldoAnteriorPuntos"), "###,###,##0") & vbNewLine
                    sServiBbva = sServiBbva & "IMPORTE EN PESOS " & Format(gf.Val2(dtTarjeta.Rows(0)("SaldoAnteriorPuntos")) / 100, "$ ##,##0.00") & vbNewLine
                    sServiBbva = sServiBbva & "REDIMIDOS: (PTS): " & Format(dtTarjeta.Rows(0)("PuntosRedimidos"), "###,###,##0") & vbNewLine
                    sServiBbva = sServiBbva & "IMPORTE EN PESOS " & Format(gf.Val2(dtTarjeta.Rows(0)("PuntosRedimidos")) / 100, "$ ##,##0.00") & vbNewLine
                    sServiBbva = sServiBbva & "SALDO ACTUAL: (PTS): " & Format(dtTarjeta.Rows(0)("SaldoPuntosDisponibles"), "###,###,##0") & vbNewLine
                    sServiBbva = sServiBbva & "IMPORTE EN PESOS $" & Format(gf.Val2(dtTarjeta.Rows(0)("SaldoPuntosDisponibles")) / 100, "$ ##,##0.00") & vbNewLine
                End If

                sServiBbva = sServiBbva & " ____________________________ " & vbNewLine

            End If

            '--FUNCGLOB727
            ' ******* REFERENCIA a Re Impresión *******
            sCodigosBIF = "*****************************************" & vbNewLine
            ' Fixed footer text, filled on every copy regardless of the sale and passed as the
            ' Condicion variable.
            sCodigosBIF = sCodigosBIF & "Visita www.torratix.example para:" & vbNewLine
            sCodigosBIF = sCodigosBIF & "* Visualizar el apartado del" & vbNewLine
            sCodigosBIF = sCodigosBIF & "     Aviso de Privacidad     " & vbNewLine
            sCodigosBIF = sCodigosBIF & "*****************************************" & vbNewLine
            sCodigosBIF = sCodigosBIF & "Comentarios y Sugerencias" & vbNewLine
            sCodigosBIF = sCodigosBIF & "CDMX y area Metropolitana 00 00 00 00" & vbNewLine
            sCodigosBIF = sCodigosBIF & "Sin Costo 01 800 000 00 00" & vbNewLine
            sCodigosBIF = sCodigosBIF & "*****************************************" & vbNewLine
            sCodigosBIF = sCodigosBIF & "FACTURACION ELECTRONICA" & vbNewLine
            sCodigosBIF = sCodigosBIF & "https://www.masfacturaweb.com.mx:73" & vbNewLine
            sCodigosBIF = sCodigosBIF & "/TorraTix/" & vbNewLine
            sCodigosBIF = sCodigosBIF & "El Ticket estara disponible 24 horas" & vbNewLine
            sCodigosBIF = sCodigosBIF & "para realizar su factura" & vbNewLine
            '--FUNCGLOB727

            DtEncargados = sql.SQLTable("SELECT * FROM tickettext", ConnectionString)

            ' Acción para producción
            If sDiseniandoMe = "NO" Then
                ' Only the production setting NO reads the sale's real user. Design mode and any
                ' other value use a fixed SYS row, so the report still gets a usuario dataset.
                sQueryUsuario = "SELECT usuario, nombre FROM usuarios WHERE usuario = '" & SqlTexto(Dt.Rows(0)("usuario").ToString.Trim()) & "'"
            Else
                sQueryUsuario = "SELECT 'SYS' AS 'usuario', 'SYS' AS 'nombre'"
            End If

            ' The datasets are cleared first, then filled one by one with ReportQuery, and
            ' SincronizaDatos is called last; keep this order when adding datasets.
            MyTicket.limpiaDatos()

            ' Each ReportQuery runs only while the previous one returned "Ok.". The first failing
            ' query's text therefore stays in oVariable and appears in the error message at the
            ' end.
            oVariable = MyTicket.ReportQuery("venta", "SELECT * FROM ventas WHERE venta = " & sVenta, ConnectionString)

            If oVariable = "Ok." Then oVariable = MyTicket.ReportQuery("pedidos", "SELECT pedcli, cliente FROM pedidos WHERE venta =  " & sVenta, ConnectionString)

            ' The literal UNION built in the loop becomes the partidas dataset.
            If oVariable = "Ok." Then oVariable = MyTicket.ReportQuery("partidas", sQueryPartidas, ConnectionString)

            If oVariable = "Ok." Then oVariable = MyTicket.ReportQuery("clientes", "SELECT * FROM clients WHERE cliente = '" & SqlTexto(Dt.Rows(0)("cliente").ToString.Trim()) & "'", ConnectionString)

            If oVariable = "Ok." Then oVariable = MyTicket.ReportQuery("usuario", sQueryUsuario, ConnectionString)

            ' Header and footer values come from tickettext when present, otherwise from the
            ' company parameter and a default thanks line. Because this SELECT of literals runs
            ' FROM tickettext, it returns one identical row per tickettext row; with an empty
            ' table, the FROM-less SELECT returns exactly one row.
            If DtEncargados.Rows.Count > 0 Then
                If cNull(DtEncargados.Rows(0)("TextHeader")) <> "" Then
                    sQueryEncabInfo = "SELECT '" & SqlTexto(cNull(DtEncargados.Rows(0)("TextHeader"))) & "' As TextHeader, "
                Else
                    sQueryEncabInfo = "SELECT '" & SqlTexto(sEmpresa) & "' AS 'TextHeader', "
                End If

                If cNull(DtEncargados.Rows(0)("Textend")) <> "" Then
                    sQueryEncabInfo &= " '" & SqlTexto(cNull(DtEncargados.Rows(0)("Textend"))) & "' As Textend "
                Else
                    sQueryEncabInfo &= "'*** GRACIAS POR SU COMPRA ***' AS 'Textend' "
                End If

                sQueryEncabInfo &= "FROM tickettext"
            Else
                sQueryEncabInfo = "SELECT '" & SqlTexto(sEmpresa) & "' AS 'TextHeader', '*** GRACIAS POR SU COMPRA ***' AS 'Textend'"
            End If

            ' Runs only if every earlier query succeeded.
            If oVariable = "Ok." Then oVariable = MyTicket.ReportQuery("encabezadoypie", sQueryEncabInfo, ConnectionString)

            ' Called even after a failed query; only the output step below depends on oVariable.
            MyTicket.SincronizaDatos()
            ' ** Data stored until here


            ' -- MUestra el reporte con sus respectivas opciones -----------------------------

            If oVariable = "Ok." Then

                ' -- Variables necesarias
                MyTicket.AddVariable("Empresa", sEmpresa)
                ' Receives the header chosen in Main, which is empty for the plain copy unless
                ' Encabezado is REI.
                MyTicket.AddVariable("encabezado", encabezado)

                MyTicket.AddVariable("DesglosarImpuesto", sDesglosarImpuesto)
                MyTicket.AddVariable("totalConLetra", sTotalConLetra)
                ' The signature block built from idrh in the line loop, empty when no line had an
                ' idrh.
                MyTicket.AddVariable("idrh", Rh)

                ' ObtieneFiliales is "1" only for a sale with empty filiales, cliente SYS and
                ' decImporteSinImp above 1; every other case sends "0".
                If cNull(Dt.Rows(0)("filiales")) = "" And cNull(Dt.Rows(0)("cliente")) = "SYS" Then
                    If decImporteSinImp > 1 Then
                        MyTicket.AddVariable("ObtieneFiliales", "1")
                    Else
                        MyTicket.AddVariable("ObtieneFiliales", "0")
                    End If
                Else
                    MyTicket.AddVariable("ObtieneFiliales", "0")
                End If
                '----------------------FUNCGLOB-699*

                MyTicket.AddVariable("nDescuentoTotal2", Format(decImporteTotal, "$ ##,##0.00"))
                ' nDescuentoTotal2 receives decImporteTotal, the summed line discounts, and
                ' nImporteOrigen receives decDescuentoTotal, the summed undiscounted amounts; with
                ' the example line these are "$ 20.00" and "$ 200.00".
                MyTicket.AddVariable("nImporteOrigen", Format(decDescuentoTotal, "$ ##,##0.00"))

                MyTicket.AddVariable("GanadorMuffin", sGanadorMuffin)
                MyTicket.AddVariable("CodigoDescuento", sCodigoDescuento)
                MyTicket.AddVariable("bbva", sServiBbva)
                MyTicket.AddVariable("Condicion", sCodigosBIF)

                ' cuenta carries rfcazure as text, or "" when cfd_datos has no row.
                If DtCFD_datos.Rows.Count = 0 Then
                    MyTicket.AddVariable("cuenta", "")
                Else
                    MyTicket.AddVariable("cuenta", "" & DtCFD_datos.Rows(0)("rfcazure"))
                End If

                If DtCFD_datos.Rows.Count = 0 Then
                    MyTicket.AddVariable("linkautofactura", "")
                Else
                    ' The link variable uses the same test as the template choice, so only the
                    ' self-invoicing template gets a non-empty link.
                    If String.IsNullOrEmpty(DtCFD_datos.Rows(0)("rfcazure").ToString()) Then
                        MyTicket.AddVariable("linkautofactura", "")
                    Else
                        MyTicket.AddVariable("linkautofactura", "https://www.masfacturaweb.com.mx:73/TorraTix/")
                    End If
                End If

                ' SI opens the designer. Otherwise a non-zero numeric PorPantalla shows the report
                ' on screen, then a named printer receives it through PrintReport, and with
                ' neither it is shown on screen. Example: PorPantalla "0" with Impresora "" shows
                ' on screen.
                If sDiseniandoMe = "SI" Then
                    MyTicket.DesignReport()
                Else

                    If Val(sPorPantalla) <> 0 Then
                        MyTicket.ShowReport()
                    Else
                        If sImpresora <> "" Then
                            MyTicket.PrintReport(sImpresora, False)
                        Else
                            MyTicket.ShowReport()
                        End If
                    End If
                End If
            Else
                ' A failed dataset load is reported through the MENSAJE script, with its options
                ' passed in the same ?Key=value form that ObtieneParametro parses.
                EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=Error, no se puede mostrar el reporte" & vbNewLine & vbNewLine & "" & oVariable & "?Imagen=4?Titulo=FenriBex POS")
            End If
        End If

    End Sub

    ''' <summary>
    ''' Appends a timestamped line to one log file per day under AppPath\Temp, named with the
    ''' yyyyMMdd date, then echoes the text to the console; a failed file write is ignored.
    ''' </summary>
    Public Sub LogErrorFile(sData As String)
        sData = sData & vbNewLine

        Dim logFile As String = String.Format("{0}\Temp\log ticketNTS{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            IO.File.AppendAllText(logFile, Now.ToString & " --- " & sData)
        Catch
        End Try

        Console.Write(sData)
    End Sub


    ''--------------------------------------------------------------------------------------------
    'The next routine extracts a parameter from a string containing active de parameters received in a launch
    'The parameters should be sintac:  "?Parameter=value?Parameter2=value2?parameter3=value3"
    'usage:   sVariable = ObtieneParametro ("Parameter")
    Public Function ObtieneParametro(ByVal strParametro As String) As String

        'the next sentence is different than the present in the DLL
        'that to avoid the use of the ? symbol as a field for a patameter value
        Const cCarac As String = "?" 'this should NOT be the characters given by chr(), becasuse this functions is called by 4Sale.exe
        ' Walks the text one ?key=value pair at a time. The key is cut from just after the '?' up
        ' to the first '=' and compared without case; on a match, the value runs from after that
        ' '=' to the next '?' or the end. Example with "?Empresa=ACME?Venta=15" and "Venta":
        ' Empresa fails, the text is cut to "?Venta=15", the key matches and "15" is returned. A
        ' missing key returns "".
        Dim str, sDato As String
        Dim i, ii As Integer
        Dim seguir As Boolean
        str = MyParameters

        seguir = True
        If MyParameters = "" Then
            ObtieneParametro = ""
        Else
            Do While seguir = True
                ' The key length ii − 1 holds only while the '?' sits at index 0, so the text is
                ' expected to begin with '?', and each skip below trims it back to a leading '?'.
                i = str.IndexOf(cCarac)  ' Busca el signo ?
                ii = str.IndexOf("=") ' Busca el signo = almenos el primero
                If i >= 0 And ii >= 0 Then
                    ' Mid is 1-based, so i + 2 is the character right after a '?' found at
                    ' zero-based index i.
                    sDato = Mid(str, i + 2, ii - 1)
                    If UCase(sDato) = UCase(strParametro) Then  'Es parametro buscado
                        seguir = False
                        ' ii + 2 turns the zero-based '=' index into the 1-based start of the
                        ' value.
                        i = ii + 2
                        str = Mid(str, i)
                        ii = str.IndexOf(cCarac)
                        If ii >= 0 Then
                            ' Keeps the value up to, but not including, the next '?'; a value may
                            ' therefore contain '=' but not '?'.
                            str = Mid(str, 1, ii)
                        End If
                    Else
                        ' No match: everything up to the '=' is dropped and the search moves to
                        ' the next '?'; if no further '?' and '=' remain, the search ends with "".
                        str = Mid(str, ii + 2)
                        i = str.IndexOf(cCarac)
                        ii = str.IndexOf("=")
                        If i >= 0 And ii >= 0 Then
                            str = Mid(str, i + 1)
                        Else
                            seguir = False
                            str = ""
                        End If
                    End If
                Else
                    ' No '?' or no '=' left means the key is absent, which gives "".
                    seguir = False
                    str = ""
                End If
            Loop
            ObtieneParametro = str
        End If

    End Function

    ''--------------------------------------------------------------------------------------------
    '
    '    I always prefer to put the call keywords to username and machine, because in the logon and logoff programs this is
    'useful, in the same way, due to one pc can be used by multiples users and a user can we logged in in differents places.
    '
    '
    '    IN MyParameters YOU CAN SEND EXTRA INFO, will dsepends of what you do here (the script program)
    '    for EXAMPLE, you need to call another program in your script, so, you can PACK many queries
    '    to sent them to the program called.
    '    But you client program must be prepered to receive the packing queries!!!!
    '    
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String,
                                     Optional ByVal NetObject As Object = Nothing) As String
        ' Looks up a stored script by name in formatosdelta on the scripts connection, runs it
        ' through RunAssembly and returns the tool's return value. An unknown name returns "", and
        ' any exception, including an unparsable usufecha, returns an error text instead of
        ' throwing.
        Dim dt As DataTable

        Try
            Dim tools As New SQLCloudV24.SQLCloudTools
            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & SqlTexto(Procedimiento) & "'", scriptsConnectionString)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return ""

            ' Stored references get {app} replaced by AppPath and are appended after the caller's
            ' with a ';' separator; for example "a.dll" plus "{app}\b.dll" gives "a.dll;" followed
            ' by AppPath and "\b.dll".
            If Referencias <> "" Then
                Referencias += ";" & Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If

            ' The MyParameters argument, not the class field of the same name, is passed on. The
            ' RunAssembly result text only goes to the console, while the caller receives
            ' getReturnValue.
            Console.WriteLine(tools.RunAssembly(dt.Rows(0)("codigo").ToString, Procedimiento, CDate(dt.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return tools.getReturnValue
        Catch ex As Exception
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

End Class
