' Builds and outputs the ticket for one sale. Named values are read from a "?Name=Value" parameter
' string, and one of two report layouts is loaded depending on whether cfd_datos holds an rfcazure
' value. The sale, line item, credit, lot, serial, customer, user and header/footer queries are
' then registered as report data sources. Main also builds HTML fragments for the payments and the
' online-order delivery data, and passes them to the report as variables along with the summed
' peso amount. The report is then designed, shown or printed, and can also be exported to PDF; if
' the last query fails, a message script from the scripts database runs instead.
Imports SQLCloudV24
Imports System.Windows.Forms
Imports System.IO
Imports System.Globalization
Public Class MainClass
''' <summary>
''' ConnectionString serves all sale and report queries, and scriptsConnectionString is used only to
''' look up script code in EjecutaNetScript. AppPath is the base folder for the .mrt layouts, the
''' exported PDF and the {app} placeholder in script references.
''' </summary>
Public scriptsConnectionString As String, gf As New GlobalFunctions, ConnectionString As String, MyParameters As String = "", AppPath As String = ""
Public sEmpresa, sPorPantalla, sImpresora, sVenta, sDesglosarImpuesto, sTotalConLetra As String, sDiseniandoMe As String = "", ReturnValue As String = "", sCobranza As String

    Sub Main()
        Try
            ' r is declared As Object, so every report call on it is late-bound and resolved at
            ' run time.
            Dim r As Object = New SQLCloudV24.ReportesCLOUD
            Dim dt, pVenta As DataTable
            Dim resultado As Object
            Dim Params, sqlText, sqlHeaders As String
            sqlText = ""
            sqlHeaders = ""
            Params = ""
            Dim st As New SQLServerTools
            Dim importe As Decimal : importe = 0 : Dim sPagos As String = ""
            ReturnValue = "Iniciando el proceso"
            st.SetConnection(ConnectionString)

            sEmpresa = ObtieneParametro("Empresa")
            sPorPantalla = ObtieneParametro("PorPantalla")
            sImpresora = ObtieneParametro("Impresora")
            sVenta = ObtieneParametro("Venta")
            sDesglosarImpuesto = UCase(ObtieneParametro("DesglosarImpuesto"))
            sTotalConLetra = ObtieneParametro("TotalConLetra")
            sDiseniandoMe = UCase(ObtieneParametro("DiseniandoMe"))
            sCobranza = ObtieneParametro("CobranzaCred")
            Dim sFC As String : sFC = "" : Dim sWhatsApp As String = UCase(ObtieneParametro("PorWhatsApp")) : Dim pTextos As DataTable
            If sDesglosarImpuesto = "" Then sDesglosarImpuesto = "NO"
            ' Both statements after Then belong to the single-line If, so an absent DiseniandoMe
            ' switches on design mode and forces sale 0. An explicit "SI" keeps the given sale
            ' number.
            If sDiseniandoMe = "" Then sDiseniandoMe = "SI" : sVenta = 0
            Dim nVenta As Long
            ' Venta is concatenated straight into every SQL text below, so it must parse as a
            ' whole number first. For example, "15" passes, while "15a" or "" throws and ends in
            ' the Catch.
            If Not Long.TryParse(sVenta, NumberStyles.Integer, CultureInfo.InvariantCulture, nVenta) Then
                Throw New ArgumentException("El parámetro Venta no es un número de venta válido: " & sVenta)
            End If
            ' Only the first row of cfd_datos counts. A non-empty rfcazure selects the
            ' self-invoicing layout; no rows or an empty value selects the plain ticket.
            pVenta = st.SQLTable("SELECT * FROM cfd_datos", ConnectionString)
            If pVenta.Rows.Count = 0 Then
                r.LoadReport(AppPath & "\mrt\Ticket.mrt")
            Else
                If String.IsNullOrEmpty("" & pVenta.Rows(0).Item("rfcazure").ToString) Then
                    r.LoadReport(AppPath & "\mrt\Ticket.mrt")
                Else
                    r.LoadReport(AppPath & "\mrt\TicketAutoFactura.mrt")
                End If
            End If
            Dim rVentas As DataTable
            rVentas = st.SQLTable("SELECT * FROM ventas WHERE venta = " & sVenta, ConnectionString)
            pTextos = st.SQLTable("SELECT * FROM tickettext", ConnectionString)
            ' Outside design mode, the sale's user code is quoted with apostrophes doubled. In
            ' design mode, a constant SYS row is selected so that the usuario source still gets
            ' one row.
            If sDiseniandoMe <> "SI" Then
                sqlHeaders = "SELECT usuario, nombre FROM usuarios WHERE usuario = '" & rVentas.Rows(0).Item("usuario").ToString.Trim.Replace("'", "''") & "'"
            Else
                sqlHeaders = "SELECT 'SYS' AS 'usuario', 'SYS' AS 'nombre'"
            End If

            ' Grouping merges identical payment lines into one row, with Pago and PagoMXN summed.
            dt = st.SQLTable("SELECT concepto, Moneda, SUM(pago) AS 'Pago',  tc, banco, referencia, vale, folio, SUM(PagoMXN) AS 'PagoMXN' FROM ventasPagos WHERE venta = " & sVenta &
                             " GROUP BY concepto, Moneda, tc, banco, referencia, vale, folio ", ConnectionString)

            ' USD rows show the amount and exchange rate, and other rows show the concept with the
            ' amount padded to 11 characters. Non-blank bank, reference and folio are appended
            ' after each. importe sums PagoMXN over all rows: a 100 cash row plus 10 USD with
            ' PagoMXN 170 gives 270.
            For Each Row As DataRow In dt.Rows
                If UCase(cNull(Row("moneda"))) = "USD" Then
                    sPagos = sPagos & "<p>Total USD recibidos: <strong>" & Val2(Row("Pago")).ToString("$###,##0.00") & "</strong></p>"
                    sPagos = sPagos & "<p>T.C.: <strong>" & Val2(Row("tc")).ToString("$###,#0.00") & "</strong></p>"
                Else
                    sPagos = sPagos & "<p>" & cNull(Row("Concepto")) & ": <strong>" & Formato(Val2(Row("Pago")).ToString("$###,##0.00"), 11, " ") & "</strong></p>"
                End If
                If Trim(cNull(Row("banco"))) <> "" Then sPagos = sPagos & cNull(Row("banco")) & ","
                If Trim(cNull(Row("referencia"))) <> "" Then sPagos = sPagos & cNull(Row("referencia")) & ","
                If Trim(cNull(Row("folio"))) <> "" Then sPagos = sPagos & cNull(Row("folio")) & "<br>"

                If gf.Val2(Row("vale")) <> 0 Then sPagos = sPagos & "<p>Vale: <strong>" & Val2(Row("Vale")) & "</strong></p>"
                importe += Val2(Row("PagoMXN"))
                ' Lets the window message queue be processed while the loop runs.
                Application.DoEvents()
            Next
            dt.Dispose()
            ' The delivery block is built only when the sale exists and has a nonzero order
            ' number. Its data comes from the first matching datos_entrega row joined to the
            ' customer name.
            If rVentas.Rows.Count > 0 AndAlso gf.Val2(rVentas.Rows(0).Item("orden")) <> 0 Then
                sFC = "<br><p style=""text-align: center;""><strong>Datos del FreeCommerce</strong></p>"
                sFC = sFC & "<p style=""text-align: justify;"">Pedido: <strong>" & gf.Val2(rVentas.Rows(0).Item("orden")) & "</strong></p>"
                sFC = sFC & "<p>F. Pago Pedido: <strong>" & cNull(rVentas.Rows(0).Item("observ1")) & "</strong></p>"
                Dim ped As DataTable = st.SQLTable("SELECT datos_entrega.*, clients.nombre as NombreCliente FROM datos_entrega INNER JOIN clients ON datos_entrega.cliente = clients.cliente WHERE orden =  " & gf.Val2(rVentas.Rows(0).Item("orden")))
                If ped.Rows.Count > 0 Then
                    sFC = sFC & "<p>Cliente: <strong>" & cNull(ped.Rows(0).Item("Cliente")) & "</strong>"
                    sFC = sFC & " Nombre: <strong>" & cNull(ped.Rows(0).Item("NombreCliente")) & "</strong></p>"
                    sFC = sFC & "<p>Entregar a: <strong>" & cNull(ped.Rows(0).Item("Nombre")) & "</strong></p>"
                    If cNull(ped.Rows(0).Item("compania")) <> "" Then sFC = sFC & "<p>Empresa: <strong>" & cNull(ped.Rows(0).Item("compania")) & "</strong></p>"
                    sFC = sFC & "<p>Direccion: <strong>"
                    If cNull(ped.Rows(0).Item("direccion")) <> "" Then
                        sFC = sFC & cNull(ped.Rows(0).Item("direccion")) & "</strong>"
                    End If
                    If cNull(ped.Rows(0).Item("ciudad")) <> "" Then
                        sFC = sFC & ", Ciudad: <strong>" & cNull(ped.Rows(0).Item("ciudad")) & "</strong>"
                    End If
                    If cNull(ped.Rows(0).Item("estado")) <> "" Then
                        sFC = sFC & ", Estado: <strong>" & cNull(ped.Rows(0).Item("estado")) & "</strong>"
                    End If
                    If cNull(ped.Rows(0).Item("CP")) <> "" Then
                        sFC = sFC & ", CP: <strong>" & cNull(ped.Rows(0).Item("CP")) & "</strong>"
                    End If
                    sFC = sFC & " </p>"
                End If
                ped.Dispose()
            End If
            ' Earlier report data is cleared before the named sources are registered. resultado is
            ' overwritten by each call, so only the encabezadoypie result is tested after
            ' SincronizaDatos.
            r.limpiaDatos()
            resultado = r.ReportQuery("venta", "SELECT * FROM ventas WHERE venta = " & sVenta, ConnectionString)
            resultado = r.ReportQuery("partidas", "SELECT * FROM partvta WHERE venta = " & sVenta, ConnectionString)
            resultado = r.ReportQuery("Credito", "SELECT importe FROM cobranza WHERE venta = " & sVenta, ConnectionString)
            resultado = r.ReportQuery("DatosLotes", "SELECT lote FROM lotes where numerooperacion = " & sVenta, ConnectionString)
            resultado = r.ReportQuery("Datosseries", "SELECT serie FROM series where numerooperacion = " & sVenta, ConnectionString)
            Console.WriteLine(sDiseniandoMe)
            If sDiseniandoMe <> "SI" Then
                resultado = r.ReportQuery("clientes", "SELECT * FROM clients WHERE cliente = '" & rVentas.Rows(0).Item("cliente").ToString.Trim.Replace("'", "''") & "'", ConnectionString)
            End If
            resultado = r.ReportQuery("usuario", sqlHeaders, ConnectionString)

            ' For the header and footer, tickettext columns are used when non-blank in its first
            ' row. Otherwise, the company name and a fixed thank-you text are selected as
            ' literals, with apostrophes doubled. With no tickettext rows, both are literals.
            If pTextos.Rows.Count > 0 Then
                If pTextos.Rows(0).Item("TextHeader").ToString.Trim <> "" Then
                    sqlText = "SELECT TextHeader, "
                Else
                    sqlText = "SELECT '" & Replace(sEmpresa, "'", "''") & "' AS 'TextHeader', "
                End If
                If pTextos.Rows(0).Item("Textend").ToString.Trim <> "" Then
                    sqlText &= "Textend "
                Else
                    sqlText &= "'*** GRACIAS POR SU COMPRA ***' AS 'Textend' "
                End If
                sqlText &= "FROM tickettext"
            Else
                sqlText = "SELECT '" & Replace(sEmpresa, "'", "''") & "' AS 'TextHeader', '*** GRACIAS POR SU COMPRA ***' AS 'Textend'"
            End If

            resultado = r.ReportQuery("encabezadoypie", sqlText, ConnectionString)
            r.SincronizaDatos()
            If resultado = "Ok." Then
                r.AddVariable("Empresa", sEmpresa)
                r.AddVariable("DesglosarImpuesto", sDesglosarImpuesto)
                r.AddVariable("nPedido", sFC)
                r.AddVariable("totalConLetra", sTotalConLetra)
                r.AddVariable("nPagos", sPagos)
                r.AddVariable("nImporte", importe)
                ' cuenta and linkautofactura use the same rfcazure test as the layout choice, and
                ' the link ends with an empty cuid value.
                If pVenta.Rows.Count = 0 Then
                    r.AddVariable("cuenta", "")
                Else
                    r.AddVariable("cuenta", "" & pVenta.Rows(0).Item("rfcazure"))
                End If

                If pVenta.Rows.Count = 0 Then
                    r.AddVariable("linkautofactura", "")
                Else
                    If String.IsNullOrEmpty(pVenta.Rows(0).Item("rfcazure").ToString) Then
                        r.AddVariable("linkautofactura", "")
                    Else
                        r.AddVariable("linkautofactura", "https://facturacion.example/autofactura33.aspx?rfc=" & pVenta.Rows(0).Item("rfcazure") & "&cuid=")
                    End If
                End If

                ' Design mode opens the designer. Otherwise, a PorPantalla whose Val is nonzero,
                ' such as "1", shows the report on screen. An empty or "0" value prints to the
                ' named printer, falling back to the screen when no printer is given.
                If sDiseniandoMe = "SI" Then
                    r.DesignReport()
                Else
                    If Val(sPorPantalla) Then
                        r.ShowReport()
                    Else
                        If sImpresora <> "" Then
                            r.PrintReport(sImpresora, False)
                        Else
                            r.ShowReport()
                        End If
                    End If
                End If
                ' The PDF export runs after the on-screen or printed output. Any existing
                ' Venta_<n>.pdf is deleted first so the export writes a new file.
                If sWhatsApp = "SI" Then
                    Dim existe2 As Object
                    existe2 = AppPath & "\Venta_" & sVenta & ".pdf"
                    If File.Exists(existe2) Then
                        File.Delete(existe2)
                    End If
                    r.ExportToPDF(AppPath & "\Venta_" & sVenta & ".pdf")
                End If
            Else
                ' The message text, image and title are packed in the same "?Name=Value" form that
                ' ObtieneParametro reads.
                EjecutaNetScript("MENSAJE", "", "", "", True, "?Mensaje=Error, no se puede mostrar el reporte" & vbCrLf & vbCrLf & resultado & "?Imagen=4?Titulo=FenriBex POS", Nothing)
            End If
        Catch ex As Exception
            ' Errors are only written to the console, and nothing is returned to the caller.
            Console.WriteLine("Error al generar el Codigo: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Returns the trimmed text, or "" when ToString throws, as it does on Nothing.
    ''' </summary>
    Private Function cNull(ByVal dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Pads on the left to width pos with the first character of c. For example, "$5.00" with width
    ''' 11 gains six leading spaces, and longer text is returned unchanged.
    ''' </summary>
    Function Formato(ByVal s As String, ByVal pos As Integer, ByVal c As String) As String
        Return s.PadLeft(pos, c)
    End Function

    ''' <summary>
    ''' Converts with the current culture after trimming. Any conversion error is logged and yields
    ''' 0, so bad amounts count as zero in the totals.
    ''' </summary>
    Function Val2(ByVal dato As String) As Decimal
        Try
            Return Convert.ToDecimal(dato.Trim)
        Catch ex As Exception
            Console.WriteLine(ex.ToString())
            Return 0
        End Try
    End Function

    ''' <summary>
    ''' Walks a string like "?Empresa=X?Venta=5" and compares names case-insensitively. It returns
    ''' the text between "=" and the next "?", or up to the end, and returns "" when the parameter
    ''' string is empty or the name is not found.
    ''' </summary>
    Function ObtieneParametro(ByVal strParametro As String) As String
        Dim SinProcesar As Boolean
        Dim Posicion1 As Integer
        Dim Posicion2 As Integer
        Dim Resultado As String
        Dim Id As String
        Resultado = MyParameters
        SinProcesar = True
        If MyParameters = "" Then
            Return ""
        Else
            While SinProcesar
                Posicion2 = Resultado.IndexOf("?")
                Posicion1 = Resultado.IndexOf("=")
                If Posicion2 >= 0 And Posicion1 >= 0 Then
                    ' Mid is 1-based, and this assumes the current text starts with "?". For
                    ' "?Venta=5", "=" is at index 6, so Mid(…, 2, 5) yields "Venta".
                    Id = Mid(Resultado, Posicion2 + 2, Posicion1 - 1)
                    If UCase(Id) = UCase(strParametro) Then 'Es el parámetro que le estamos mandando
                        SinProcesar = False
                        Posicion2 = Posicion1 + 2
                        ' Mid from Posicion1 + 2 starts just after "=": "?Venta=5" gives "5", and
                        ' a later "?" cuts off the following pairs.
                        Resultado = Mid(Resultado, Posicion2)
                        Posicion1 = Resultado.IndexOf("?")
                        If Posicion1 >= 0 Then
                            Resultado = Mid(Resultado, 1, Posicion1)
                        End If
                    Else
                        ' On a mismatch, the text after this "=" is dropped up to the next "?".
                        ' "?Empresa=X?Venta=5" becomes "?Venta=5", and when no further pair exists
                        ' the result is "".
                        Resultado = Mid(Resultado, Posicion1 + 2)
                        Posicion2 = Resultado.IndexOf("?")
                        Posicion1 = Resultado.IndexOf("=")
                        If Posicion2 >= 0 And Posicion1 >= 0 Then
                            Resultado = Mid(Resultado, Posicion2 + 1)
                        Else
                            SinProcesar = False
                            Resultado = ""
                        End If
                    End If
                Else
                    SinProcesar = False
                    Resultado = ""
                End If
            End While
            Return Resultado
        End If
    End Function

    ''' <summary>
    ''' Looks up the script code, user-date text and references for Procedimiento in formatosdelta,
    ''' using the scripts connection. It returns "" when no row is found. Otherwise it runs the code
    ''' through RunAssembly with the data ConnectionString and returns the script's return value.
    ''' Any exception becomes an error message string rather than propagating.
    ''' </summary>
    Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim scriptrun As New SQLCloudV24.SQLCloudTools, dt As DataTable
            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If dt Is Nothing OrElse dt.Rows.Count = 0 Then Return ""
            ' Caller references and the stored ones are joined with ";", and {app} in the stored
            ' list is replaced with AppPath.
            If Referencias <> "" Then
                Referencias &= ";" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If
            Console.WriteLine(scriptrun.RunAssembly(dt.Rows(0).Item("codigo").ToString, Procedimiento, dt.Rows(0).Item("usufecha").ToString, Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, , , scriptsConnectionString))
            Return scriptrun.getReturnValue
        Catch ex As Exception
            Return "Error: " + ex.Message() + vbCrLf + vbCrLf + "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

End Class
