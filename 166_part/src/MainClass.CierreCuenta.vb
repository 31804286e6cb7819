' Closes a restaurant table's account and prints its bill. cierraCuenta reads the joined-table
' link from r_mesas and counts the distinct diners in the r_comandas orders, including the joined
' table's. It asks the user through EjecutaNetScript prompts, then creates one sale, or one sale
' per diner, through CreaVenta. It then marks the tables SUCIA and, when the bill is printed,
' deactivates them. imprimeCuenta fills a ReportesCLOUD report for the sale in nVenta and sends it
' to the station's ticket printer. Both methods rely on form state: Mesa, Estacion, Uid, txtUnido
' and txtMesero.
Imports SQLCloudV24.ReportesCLOUD
Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    Sub cierraCuenta()
        Dim tabla, tmesas As DataTable
        Dim cuantos As Integer = 0
        Dim respuesta As String
        ' tmesas must return a row for Mesa, because every later read of Rows(0) assumes it
        ' exists.
        tmesas = sql.SQLTable("SELECT unionmesa FROM r_mesas WHERE mesa = '" & Mesa & "'")
        tabla = sql.SQLTable("SELECT * FROM r_comandas WHERE mesa = '" & Mesa & "'")
        If cNull(tmesas.Rows(0).Item("unionmesa")) <> "" Then
            ' When unionmesa is set, the query is rebuilt to take orders from both tables. Single
            ' quotes in the linked name are doubled so they stay inside the SQL literal.
            tabla = sql.SQLTable("SELECT * FROM r_comandas WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace(CStr(tmesas.Rows(0).Item("unionmesa")), "'", "''") & "')")
        End If

        ' With no orders there is nothing to bill, so only the pending-accounts check runs.
        If tabla.Rows.Count = 0 Then
            VerificaSiHayCuentasPendientes()
        Else
            tabla = Nothing

            respuesta = EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=Desea cerrar la cuenta?")
            ' Only an exact "No" stops here; any other answer continues.
            If respuesta = "No" Then Exit Sub

            tabla = sql.SQLTable("SELECT COUNT(DISTINCT comensal) AS 'cuantos' FROM r_comandas WHERE mesa = '" & Mesa & "'")
            If cNull(tmesas.Rows(0).Item("unionmesa")) <> "" Then
                tabla = sql.SQLTable("SELECT COUNT(DISTINCT comensal) AS 'cuantos' FROM r_comandas WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace(CStr(tmesas.Rows(0).Item("unionmesa")), "'", "''") & "')")
            End If
            ' COUNT(DISTINCT) ignores null diners, so cuantos can be 0. In that case neither
            ' branch below creates a sale, and only the union prompt runs.
            cuantos = gf.Val2(tabla.Rows(0).Item("cuantos")) : tabla = Nothing
            If cuantos > 1 Then
                respuesta = EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=La cuenta sera cobrada por comensal?")
                If respuesta = "Si" Then
                    tabla = sql.SQLTable("SELECT DISTINCT comensal FROM r_comandas WHERE mesa = '" & Mesa & "'")
                    If cNull(tmesas.Rows(0).Item("unionmesa")) <> "" Then
                        tabla = sql.SQLTable("SELECT DISTINCT comensal FROM r_comandas WHERE mesa = '" & Mesa & "' OR mesa = '" & Replace(CStr(tmesas.Rows(0).Item("unionmesa")), "'", "''") & "'")
                    End If
                    For Each row As DataRow In tabla.Rows
                        ' This creates one sale per diner. With diners 1, 2 and 3, CreaVenta gets
                        ' " AND comensal = 1", 3 and 1, then the same pattern for diners 2 and 3.
                        CreaVenta(" AND comensal = " & gf.Val2(row.Item("comensal")), cuantos, gf.Val2(row.Item("comensal")))
                    Next
                    VerificaSiHayCuentasPendientes()
                    cambiaEstadoMesasUnidas("SUCIA", txtUnido.Text)
                    cambiaEstado("SUCIA")
                    Me.Close()
                Else
                    ' Declining per-diner billing makes a single sale with an empty filter, the
                    ' same as the one-diner case.
                    CreaVenta("", 1, 1)
                    cambiaEstado("SUCIA")
                    cambiaEstadoMesasUnidas("SUCIA", txtUnido.Text)
                    If EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=Cuenta cerrada" & vbNewLine & "Desea cobrar en este momento la venta") = "Si" Then
                        imprimeCuenta()
                        If cNull(tmesas.Rows(0).Item("unionmesa")) <> "" Then
                            sql.SQLExec("UPDATE r_mesas SET activa = 0, mesero = '', propina_porcentaje = 0, propina_importe = 0 WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace(CStr(tmesas.Rows(0).Item("unionmesa")), "'", "''") & "')")
                        Else
                            sql.SQLExec("UPDATE r_mesas SET activa = 0, mesero = '', propina_porcentaje = 0, propina_importe = 0 WHERE mesa = '" & Mesa & "'")
                        End If
                    End If
                    Me.Close()
                End If
            ElseIf cuantos = 1 Then
                CreaVenta("", 1, 1)
                cambiaEstado("SUCIA")
                cambiaEstadoMesasUnidas("SUCIA", txtUnido.Text)
                respuesta = EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=Cuenta cerrada" & vbNewLine & "Desea cobrar en este momento la venta?")
                If respuesta = "Si" Then
                    imprimeCuenta()
                    If cNull(tmesas.Rows(0).Item("unionmesa")) <> "" Then
                        sql.SQLExec("UPDATE r_mesas SET activa = 0, mesero = '', propina_porcentaje = 0, propina_importe = 0 WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace(CStr(tmesas.Rows(0).Item("unionmesa")), "'", "''") & "')")
                    Else
                        sql.SQLExec("UPDATE r_mesas SET activa = 0, mesero = '', propina_porcentaje = 0, propina_importe = 0 WHERE mesa = '" & Mesa & "'")
                    End If
                Else
                    ' Both answers print the bill and free the table or tables, clearing the
                    ' waiter and tip fields.
                    imprimeCuenta()
                    If cNull(tmesas.Rows(0).Item("unionmesa")) <> "" Then
                        sql.SQLExec("UPDATE r_mesas SET activa = 0, mesero = '', propina_porcentaje = 0, propina_importe = 0 WHERE (mesa = '" & Mesa & "' OR mesa = '" & Replace(CStr(tmesas.Rows(0).Item("unionmesa")), "'", "''") & "')")
                    Else
                        sql.SQLExec("UPDATE r_mesas SET activa = 0, mesero = '', propina_porcentaje = 0, propina_importe = 0 WHERE mesa = '" & Mesa & "'")
                    End If

                End If
                Me.Close()
            End If

            ' Me.Close does not leave this Sub, so the separation prompt is still reached after
            ' each branch above.
            If cNull(tmesas.Rows(0).Item("unionmesa")) <> "" Then
                If EjecutaNetScript("PREGUNTA", "", Uid, Estacion, True, "?Mensaje=Mesas unidas" & vbNewLine & "¿Le gustaría separar las mesas en este momento?") = "Si" Then
                    sql.SQLExec("UPDATE r_mesas SET unionmesa = '' WHERE mesa = '" & Mesa & "'")
                    cambiaEstadoMesasUnidas("SUCIA", txtUnido.Text)
                    sql.Reset()
                    ' The joined table's link is cleared too, using the value derived from
                    ' txtUnido, before that field is emptied.
                    sql.SQLExec("UPDATE r_mesas SET unionmesa = '' WHERE mesa ='" & gf.Val2(txtUnido.Text) & "'")
                    txtUnido.Text = ""
                    MyMessage("Mesas separadas")

                End If
            End If
        End If
    End Sub

    Public Sub imprimeCuenta()
        Dim tabla As DataTable
        Dim Venta
        ' rc is declared as Object, so the report calls below are late-bound.
        Dim rc As Object = New SQLCloudV24.ReportesCLOUD
        tabla = sql.SQLTable("SELECT * FROM econfig ", ConnectionString)
        rc.LoadReportByString((ventasPendientes()))
        rc.limpiaDatos()
        rc.AddVariable("Empresa", cNull(tabla.Rows(0).Item("Empresa")))
        rc.AddVariable("estacion", Mesa)
        rc.AddVariable("Nombre_Cliente", txtMesero.Text)
        rc.AddVariable("FechaVenta", Now.ToString("dd/MM/yyyy"))
        ' Total adds importe, Impuesto and propina; for example, 100 + 16 + 10 gives 126. The
        ' returned status is checked only after SincronizaDatos runs.
        Venta = rc.ReportQuery("Ventas", "SELECT  venta,  f_emision AS 'Fecha' , cliente, usuhora, Usuario, (importe + Impuesto + propina) as 'Total' FROM ventas WHERE venta = '" & nVenta & "' ", ConnectionString)
        rc.SincronizaDatos()
        ' Printing happens only when the query returned "Ok.". The estaciones row for Estacion
        ' supplies the pticket printer name, which is trimmed before use.
        If Venta = "Ok." Then
            Dim tablaTmp As DataTable
            tablaTmp = sql.SQLTable("SELECT * FROM estaciones WHERE estacion = '" & Replace(Estacion, "'", "''") & "'")
            Console.WriteLine("Imprimiendo cuenta...")
            rc.PrintReport(tablaTmp.Rows(0).Item("pticket").ToString.Trim, False)
        End If


    End Sub
End Class
