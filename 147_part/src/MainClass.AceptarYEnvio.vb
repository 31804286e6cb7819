' Handles the accept and exit actions of an inter-branch inventory transfer form. Grid rows supply
' the totals and the per-article stock check. Accepting validates the capture, saves the header
' and then the lines. A transfer marked pending is only released. Otherwise it is sent as an XML
' document to Traspasos.insertOrUpdateTraspaso and marked 'CO' when that returns "Ok.". Main2
' optionally prints afterwards. Exiting either re-enters the accept path as pending or deletes the
' saved salidas and salpart rows.
Imports SQLCloudV24
Imports System.Data.SqlClient
Imports SQLCloudV24.GlobalFunctions
Imports System.Text

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    Public Sub ObtieneTotales()

        ' The four accumulators are reset first because they are form-level fields and would
        ' otherwise keep sums from a previous call.
        dUnidades = 0
        dImporte = 0
        dImpuesto = 0
        dTotal = 0

        ' Column 0 is read as quantity, column 3 as unit price and column 4 as tax percent. For
        ' example, quantity 2, price 50 and tax 16 add 2 units, 100 importe, 16 impuesto and 116
        ' total.
        For i As Integer = 0 To dgvDatos.Rows.Count - 1
            dUnidades = dUnidades + Val2(dgvDatos.Item(0, i).Value)
            dImporte = dImporte + Val2(dgvDatos.Item(0, i).Value) * Val2(dgvDatos.Item(3, i).Value)
            dImpuesto = dImpuesto + Val2(dgvDatos.Item(0, i).Value) * Val2(dgvDatos.Item(3, i).Value) * (Val2(dgvDatos.Item(4, i).Value) / 100)
            dTotal = dTotal + (Val2(dgvDatos.Item(0, i).Value) * Val2(dgvDatos.Item(3, i).Value)) * (1 + (Val2(dgvDatos.Item(4, i).Value) / 100))
        Next

        ' Units are shown unformatted, while the money totals use strFormatoDecimal.
        txtUnidades.Text = dUnidades
        txtImporte.Text = Format(dImporte, strFormatoDecimal)
        txtImpuesto.Text = Format(dImpuesto, strFormatoDecimal)
        txtTotal.Text = Format(dTotal, strFormatoDecimal)

    End Sub


    Private Function ObtenerExistenciaDesdeBD(ByVal producto As String) As Integer
        Try
            ' Only the first matching existenciaalmacen row is used, and the lookup does not
            ' filter by warehouse.
            Dim existenciaTable As DataTable = Me.sql.SQLTable("SELECT existencia FROM existenciaalmacen WHERE articulo = '" & Replace(producto, "'", "''") & "'", Me.ConnectionString)
            If existenciaTable IsNot Nothing AndAlso existenciaTable.Rows.Count > 0 Then
                Return Convert.ToInt32(existenciaTable.Rows(0)("existencia"))
            Else
                ' No matching row means zero stock, so any positive quantity for that article will
                ' fail ValidarExistenciaProducto.
                Return 0
            End If
        Catch ex As Exception
            ' A database error or a DBNull value that Convert.ToInt32 cannot cast ends up here.
            ' The message is shown and stock is reported as 0, which blocks the save instead of
            ' letting it through.
            MessageBox.Show("Error al obtener la existencia desde la base de datos: " & ex.Message & vbNewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Return 0
        End Try
    End Function
    Public Function ValidarExistenciaProducto(ByVal producto As String, ByVal existencia As Integer) As Boolean
        Dim totalCantidad As Decimal = 0
        ' All grid rows with the same article are summed, so duplicates are checked together. Rows
        ' of 3 and 4 against stock 6 give 7 and fail, while a total equal to stock passes.
        For Each fila As DataGridViewRow In dgvDatos.Rows
            If fila.Cells("Artículo").Value IsNot Nothing AndAlso fila.Cells("Artículo").Value.ToString() = producto Then
                totalCantidad += Val2(fila.Cells("Cantidad").Value)
            End If
        Next

        If totalCantidad > existencia Then

            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=La cantidad es mayor a la existencia?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            Return False
        End If

        Return True
    End Function
    Public Sub Main2()

        ' Only the first row of each table is used. The station's ImpFact printer is optional and
        ' becomes an empty parameter when the station is not found.
        Dim dtFormatos As DataTable = sql.SQLTable("SELECT * FROM defform")
        Dim dtImpresora As DataTable = sql.SQLTable("SELECT ImpFact FROM estaciones WHERE Estacion = '" & Replace(Estacion, "'", "''") & "'")
        Dim dtEmpresa As DataTable = sql.SQLTable("SELECT * FROM Econfig")

        ' Printing happens only when company data and format definitions exist and the "Salidas"
        ' format's code contains ReportesCLOUD. Otherwise Main2 does nothing and shows no message.
        If dtEmpresa.Rows.Count > 0 And dtFormatos.Rows.Count > 0 Then
            If EsNetScript(dtFormatos.Rows(0)("Salidas").ToString() & " NTS") Then
                Dim Parametros As String, bMuestraPantalla As Boolean
                bMuestraPantalla = True

                ' Parameters are '?'-separated name=value pairs. IdDocumento carries the current
                ' iSalida, so it must be called after the salida has been saved.
                Parametros = "?Empresa=" & dtEmpresa.Rows(0)("empresa") & "?Usuario=" & uid & "?Nombre=" & "Traspasos " & "?Estacion=" & Estacion & "?PorPantalla=" & 0 & "?Impresora=" & If(dtImpresora.Rows.Count > 0, dtImpresora.Rows(0)("ImpFact"), "") & "?IdDocumento=" & iSalida

                Call EjecutaNetScript("Salidas NTS", "", ConnectionString, Estacion, bMuestraPantalla, Parametros, Nothing)
            End If
        End If

    End Sub
    ''' <summary>
    ''' Any match counts, including one at the first character, because the test is IndexOf &gt;= 0.
    ''' A missing format returns False.
    ''' </summary>
    Public Function EsNetScript(ByVal nombreDelFormato As String) As Boolean
        Dim texto As String
        Dim resultado As Integer
        Dim dt2 As DataTable

        ' The format code is looked up through scriptsConnectionString rather than the form's
        ' ConnectionString, and only the first row's codigo is searched.
        dt2 = sql.SQLTable("SELECT codigo FROM formatosdelta WHERE formato = '" & Replace(nombreDelFormato, "'", "''") & "'", scriptsConnectionString)

        If dt2.Rows.Count > 0 Then
            texto = dt2.Rows(0)("codigo").ToString
            resultado = texto.IndexOf("ReportesCLOUD")

            If resultado >= 0 Then
                Return True
            Else
                Return False
            End If
        Else
            Return False
        End If

    End Function


    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Try
            ' The stock check is skipped for pending transfers, which is what lets btnSalir_Click
            ' save an incomplete capture as pending.
            If Not chkPendiente.Checked Then
                For Each fila As DataGridViewRow In dgvDatos.Rows
                    If fila.Cells("Artículo").Value IsNot Nothing Then
                        Dim producto As String = fila.Cells("Artículo").Value.ToString()
                        ' The lookup and sum run once per row, so an article repeated in several
                        ' rows is re-checked with the same combined total. The first failing row's
                        ' quantity cell is selected.
                        Dim existencia As Integer = ObtenerExistenciaDesdeBD(producto)

                        If Not ValidarExistenciaProducto(producto, existencia) Then
                            fila.Cells("Cantidad").Selected = True
                            Exit Sub
                        End If
                    End If
                Next
            End If
        Catch ex As Exception
            MessageBox.Show("Ocurrió un error: " & ex.Message & vbNewLine & ex.StackTrace, "Error", MessageBoxButtons.OK, MessageBoxIcon.Error)
            Exit Sub
        End Try

        ' An exception during the stock check is shown and stops the save before this point.
        If Not ValidaCaptura() Then Exit Sub

        ' The header must be saved before the lines. If GuardaSalida or GuardaPartidas fails, the
        ' form stays open so the user can press Accept again.
        AsignarAlmacen()

        If GuardaSalida() Then
            If GuardaPartidas() Then

                If chkPendiente.Checked Then
                    ' A pending transfer is released with ocupado = 0 and is never sent, so its
                    ' estado is left unchanged.
                    ExecSQL("UPDATE salidas SET ocupado = 0 WHERE salida = " & iSalida, ConnectionString, True)

                    If chkImprimir.Checked Then
                        Main2()
                    End If

                    Me.Close()
                Else
                    ' ocupado is cleared before sending, so a failed send leaves the saved
                    ' transfer released but without estado 'CO'.
                    ExecSQL("UPDATE salidas SET ocupado = 0 WHERE salida = " & iSalida, ConnectionString, True)

                    ' Llamada a la función enviaAAzure con el resultado adecuado al botón enviar a Azure

                    Dim enviarAAzureResultado As String = enviaAAzure(Me.iSalida)

                    ' Any text other than exactly "Ok." is treated as an error and shown. The form
                    ' stays open and no print happens, so Accept can be retried.
                    If enviarAAzureResultado <> "Ok." Then
                        MsgBox(enviarAAzureResultado, MsgBoxStyle.Exclamation)
                        Exit Sub
                    Else

                        ' The 'CO' state is written only after enviaAAzure reports success.
                        ExecSQL("UPDATE salidas SET ocupado = 0, estado = 'CO' WHERE salida = " & iSalida, ConnectionString, True)

                        MsgBox("Transferencia de inventario enviada esperando a su confirmacion por el receptor", MsgBoxStyle.Exclamation)

                    End If

                    If chkImprimir.Checked Then
                        Main2()
                    End If

                    Me.Close()
                End If

            Else
                EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Error, no se pudieron guardar todas las partidas, debe dar clic en el botón Aceptar nuevamente?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            End If
        Else
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Error, no se pudo guardar el traspaso, debe dar clic en el botón Aceptar nuevamente?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
        End If
    End Sub

    ''' <summary>
    ''' The result is either one of the error texts below or whatever insertOrUpdateTraspaso
    ''' returns, and btnAceptar_Click treats only "Ok." as success.
    ''' </summary>
    Public Function enviaAAzure(ByVal nSalida As Integer) As String
        Dim gfunc As New GlobalFunctions
        AsignarAlmacen()

        Dim s As Object = sql.SQLTable("SELECT * FROM salidas WHERE salida = " & nSalida, ConnectionString)
        If s.Rows.Count = 0 Then
            Return "No se ha encontrado la salida indicada"
        End If
        ' A salida counts as a branch transfer only when esparasucursal evaluates to non-zero.
        If gfunc.Val2(s.Rows(0)("esparasucursal")) = 0 Then
            Return "Esta salida no es un traspaso a sucursales"
        End If

        Dim sp As Object = sql.SQLTable("SELECT * FROM salpart WHERE salida = " & nSalida, ConnectionString)
        If sp.Rows.Count = 0 Then
            Return "No se han capturado partidas para el traspaso entre sucursales"
        End If

        Dim dtUsuario As Object = sql.SQLTable("SELECT * FROM usuarios WHERE usuario = '" & Replace("" & s.Rows(0)("usuario"), "'", "''") & "'", ConnectionString)

        Dim importeTotal As Decimal = 0
        Dim dRow As DataRow
        Dim nPartidas As Integer = 0

        ' The amount is the sum of quantity times price with no tax. For example, lines of 2 × 50
        ' and 1 × 30 give importe 130 and numeroDePartidas 2.
        For Each dRow In sp.Rows
            importeTotal = importeTotal + dRow("cantidad") * dRow("precio")
            nPartidas = nPartidas + 1
        Next

        Dim sGuid As String = "" & s.Rows(0)("guid")
        ' A stored guid shorter than 20 characters after trimming is replaced with a new one and
        ' saved to salidas. A resend of the same salida therefore carries the same guid.
        If sGuid.Trim.Length < 20 Then
            sGuid = System.Guid.NewGuid.ToString
            sql.SQLExec("UPDATE salidas SET guid = '" & sGuid & "' WHERE salida = " & s.Rows(0)("salida"))
        Else
            sGuid = s.Rows(0)("guid")
        End If

        ' Crear XML
        Dim xml As New StringBuilder
        ' The header is written as attributes of one traspasoxml element, one attribute per line.
        ' Text fields go through xmlCodes, while numbers, dates and codes are inserted as they
        ' are.
        xml.AppendLine("<traspasoxml")
        xml.AppendLine("cuenta='" & sc.getAccount() & "'")
        xml.AppendLine("guid='" & sGuid & "'")
        Dim fecha As Date = CDate(s.Rows(0)("f_emision"))
        xml.AppendLine("fecha='" & fecha.ToString("yyyy-MM-dd") & "'")
        xml.AppendLine("hora='" & s.Rows(0)("usuhora") & "'")
        xml.AppendLine("importe='" & gfunc.FormatoDecimal(importeTotal) & "'")
        xml.AppendLine("almacen='" & s.Rows(0)("almacen") & "'")
        xml.AppendLine("observaciones='" & xmlCodes(s.Rows(0)("observ")) & "'")
        xml.AppendLine("tipoMovimiento='" & s.Rows(0)("tipo_doc") & "'")
        xml.AppendLine("descripcionDelMovimiento='" & xmlCodes(s.Rows(0)("datos")) & "'")
        xml.AppendLine("sucursalOrigen='" & sSucursalOrigen & "'")
        xml.AppendLine("sucursalDestino='" & s.Rows(0)("sucursal") & "'")
        xml.AppendLine("numeroDePartidas='" & nPartidas & "'")
        xml.AppendLine("inventarioAfectado='NO'")
        ' The confirmation attributes are sent empty and inventarioAfectado is 'NO'. The receiving
        ' branch is left to fill these in when it confirms.
        xml.AppendLine("fechaConfirmacion=''")
        xml.AppendLine("horaConfirmacion=''")
        xml.AppendLine("usuario='" & xmlCodes(s.Rows(0)("usuario")) & "'")
        If dtUsuario.Rows.Count > 0 Then
            xml.AppendLine("usuarioNombre='" & xmlCodes(dtUsuario.Rows(0)("nombre")) & "'")
        Else
            xml.AppendLine("usuarioNombre=''")
        End If
        xml.AppendLine("usuarioConfirmacion=''")
        xml.AppendLine("usuarioNombreConfirmacion=''")
        xml.AppendLine("folioConfirmacion=''")
        xml.AppendLine("conceptoConfirmacion=''")
        xml.AppendLine(">")
        ' Crear partidas
        xml.AppendLine("<partidas>")
        ' Each salpart row becomes one partida element, and cantidadConfirmada is left empty.
        For Each dRow In sp.Rows
            xml.AppendLine("<partida")
            xml.AppendLine("puid='" & xmlCodes(dRow("puid")) & "'")
            xml.AppendLine("sku='" & xmlCodes(dRow("articulo")) & "'")
            xml.AppendLine("sku2='" & xmlCodes(dRow("claveadd")) & "'")
            xml.AppendLine("cantidad='" & dRow("cantidad") & "'")
            xml.AppendLine("cantidad2='" & dRow("prcantidad") & "'")
            xml.AppendLine("precio='" & dRow("precio") & "'")
            xml.AppendLine("descripcion='" & xmlCodes(dRow("observ")) & "'")
            xml.AppendLine("descripcion2='" & xmlCodes(dRow("prdescrip")) & "'")
            xml.AppendLine("cantidadConfirmada=''")
            xml.AppendLine(">")
            xml.AppendLine("</partida>")
        Next
        xml.AppendLine("</partidas>")
        xml.AppendLine("</traspasoxml>")

        ' Insertar traspaso
        Dim oTraspasos As New Traspasos
        Return oTraspasos.insertOrUpdateTraspaso(sc, xml.ToString())

    End Function


    Public Function ValidaCaptura() As Boolean
        ' Checks run in order and stop at the first failure. Each failure shows its message,
        ' focuses the related field and returns False.
        AsignarAlmacen()
        If txtConcepto.Text = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe seleccionar el concepto del traspaso?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtConcepto.Focus()
            Return False
        ElseIf txtDescrConcepto.Text = "" Or txtDescrConcepto.Text = "TIPO DE MOVIMIENTO NO LOCALIZADO" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe seleccionar el concepto del traspaso?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtConcepto.Focus()
            Return False
        ElseIf txtSucursal.Text = "" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe seleccionar la sucursal a la que se enviará el traspaso?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtSucursal.Focus()
            Return False
        ElseIf txtDescrSucursal.Text = "" Or txtDescrSucursal.Text = "SUCURSAL NO LOCALIZADA" Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe seleccionar la sucursal a la que se enviará el traspaso?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtSucursal.Focus()
            Return False
        ElseIf dgvDatos.Rows.Count = 0 Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=No se puede crear el traspaso sin tener artículos?Imagen=1?Titulo=Traspasos entre sucursales", Nothing)
            txtArticulo.Focus()
            Return False
        End If
        Return True

    End Function

    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        AsignarAlmacen()
        'Salir
        If dgvDatos.Rows.Count > 0 Then
            ' Answering "Si" to either question sets the pending check and runs the full accept
            ' path. If ValidaCaptura or a save fails there, the form stays open.
            If EjecutaNetScript("PREGUNTA", "", sUsuario, sEstacion, True, "?Mensaje=Desea dejar el traspaso pendiente", Nothing) = "Si" Then
                chkPendiente.Checked = True
                btnAceptar_Click(sender, e)
            Else
                If EjecutaNetScript("PREGUNTA", "", sUsuario, sEstacion, True, "?Mensaje=El no dejar el traspaso como pendiente eliminará el traspaso, desea dejar el traspaso pendiente", Nothing) = "Si" Then
                    chkPendiente.Checked = True
                    btnAceptar_Click(sender, e)
                Else
                    ' Only after both refusals are the lines deleted, followed by the header, and
                    ' the form closed.
                    ExecSQL("DELETE FROM salpart WHERE salida = " & iSalida, ConnectionString, True)

                    ExecSQL("DELETE FROM salidas WHERE salida = " & iSalida, ConnectionString, True)

                    Me.Close()
                End If

            End If
        Else
            ' With an empty grid the form closes without touching the database.
            Me.Close()
        End If
    End Sub

End Class
