' Copies queued customer records from a local SQL Server database to a cloud store. Main reads the
' cfd_datos row for cloud credentials, device id and business area, starts the SQLCloud session,
' then calls salvaClientesEnLaNube. That method walks the 'cliente' entries in mensajesparalanube,
' loads each matching clients row plus descriptions from tipos, vends and zonas, fills a clientes
' object and calls insertOrUpdate. A queue entry is deleted only when the reply is "Ok.", so other
' entries remain for a later run. Both methods share the sql and sq fields, so Main has to run
' first.
Imports SQLCloudV24

Public Class MainClass

    ''' <summary>
    ''' Main passes this to SetConnection and nothing here assigns it, so the caller sets it before
    ''' calling Main.
    ''' </summary>
    Public ConnectionString As String = ""

    Public sql As New SQLServerTools
    Public clientecloud As clientes
    Public sq As New SQLCloud


    Public Sub Main()
        Try
            sql.SetConnection(ConnectionString)

            Dim t As Object = sql.SQLTable(
                "SELECT * FROM cfd_datos"
                    )


            ' An empty cfd_datos means the cloud settings were never stored; if several rows
            ' exist, only row 0 is read.
            If t.Rows.Count = 0 Then
                Console.WriteLine(
                    "No se ha iniciado los datos de la nube"
                    )
                Exit Sub
            End If

            sq.StartSQLCloud(
                t.Rows(0)("usuarioAzure"),
                t.Rows(0)("passwordazure"))
            ' StartSQLCloud reports failure through MensajeError rather than by throwing, so any
            ' text here ends the run before uploading.
            If Not String.IsNullOrEmpty(sq.MensajeError) Then
                Console.WriteLine(sq.MensajeError)
                Exit Sub
            End If
            ' Built with an empty guid; the loop replaces it with one object per customer.
            clientecloud = New clientes(sq, "")
            salvaClientesEnLaNube(
                t.Rows(0)("iddispositivo"),
                t.Rows(0)("areadenegocio")
            )
        Catch ex As Exception
            ' Any exception ends the whole run after printing; queue entries not yet reached are
            ' left in the table.
            Console.WriteLine(ex.ToString())
        End Try

    End Sub

    Public Sub salvaClientesEnLaNube(ByVal iddispositivo As String, ByVal areadenegocio As String)
        Dim t = sql.SQLTable("SELECT * FROM mensajesparalanube WHERE tipo = 'cliente'")
        Dim gf As New GlobalFunctions
        For Each dr As DataRow In t.Rows
            ' Concatenating with "" turns the field into a string for Replace, which doubles
            ' single quotes so the guid stays inside the SQL literal.
            Dim tcli = sql.SQLTable("SELECT * FROM clients WHERE guid = '" & Replace("" & dr("guid"), "'", "''") & "'")
            ' A queue entry whose guid matches no clients row is skipped and not deleted, so it is
            ' read again on every run.
            If tcli.Rows.Count > 0 Then
                clientecloud = New clientes(sq, tcli.Rows(0)("guid"))
                ' CInt and CDec throw on a null or non-numeric column; that exception reaches
                ' Main's Catch and stops the remaining entries.
                clientecloud.bloqueado = CInt(tcli.Rows(0)("bloqueado"))
                clientecloud.CALLE = tcli.Rows(0)("CALLE")
                clientecloud.CIUDAD = tcli.Rows(0)("CIUDAD")
                clientecloud.claveweb = tcli.Rows(0)("claveweb")
                clientecloud.CLIENTE = tcli.Rows(0)("CLIENTE")
                clientecloud.COBRADOR = tcli.Rows(0)("COBRADOR")
                clientecloud.COBRO = tcli.Rows(0)("COBRO")
                clientecloud.COLONIA = tcli.Rows(0)("COLONIA")
                clientecloud.comision = CDec(tcli.Rows(0)("comision"))
                clientecloud.CONCEPTO = tcli.Rows(0)("CONCEPTO")
                clientecloud.CONTACTO = tcli.Rows(0)("CONTACTO")
                clientecloud.CORREO = tcli.Rows(0)("CORREO")
                clientecloud.CORTE = CInt(tcli.Rows(0)("CORTE"))
                clientecloud.CP = tcli.Rows(0)("CP")
                clientecloud.CREDITO = tcli.Rows(0)("CREDITO")
                clientecloud.CURB = tcli.Rows(0)("CURB")
                clientecloud.DESC1 = tcli.Rows(0)("DESC1")
                clientecloud.DIAS = tcli.Rows(0)("DIAS")
                clientecloud.emailcobranza = tcli.Rows(0)("emailcobranza")
                clientecloud.embarcar = tcli.Rows(0)("embarcar")
                clientecloud.ESTADO = tcli.Rows(0)("ESTADO")
                clientecloud.foto = tcli.Rows(0)("foto")
                clientecloud.guid = tcli.Rows(0)("guid")
                ' Device id and business area come from cfd_datos, so every uploaded customer
                ' carries the same values.
                clientecloud.iddispositivo = iddispositivo
                clientecloud.INGRESO = tcli.Rows(0)("INGRESO")
                clientecloud.localidad = tcli.Rows(0)("localidad")
                clientecloud.NOMBRE = tcli.Rows(0)("NOMBRE")
                clientecloud.nuevo = tcli.Rows(0)("nuevo")
                clientecloud.NUMERO = tcli.Rows(0)("NUMERO")
                clientecloud.numeroexterior = tcli.Rows(0)("numeroexterior")
                clientecloud.numerointerior = tcli.Rows(0)("numerointerior")
                clientecloud.OBSERV = tcli.Rows(0)("OBSERV")
                clientecloud.PAIS = tcli.Rows(0)("PAIS")
                clientecloud.POBLA = tcli.Rows(0)("POBLA")
                clientecloud.PRECIO = tcli.Rows(0)("PRECIO")
                clientecloud.PROVEEDOR = tcli.Rows(0)("PROVEEDOR")
                clientecloud.puntos = CInt(tcli.Rows(0)("puntos"))
                clientecloud.recomendado = tcli.Rows(0)("recomendado")
                clientecloud.RFC = tcli.Rows(0)("RFC")
                clientecloud.SALDO = tcli.Rows(0)("SALDO")
                clientecloud.TELEFONO = tcli.Rows(0)("TELEFONO")
                clientecloud.TIPO = tcli.Rows(0)("TIPO")

                ' Missing lookup rows give an empty description instead of failing, here and for
                ' vends and zonas below.
                Dim ttipos = sql.SQLTable("SELECT * FROM tipos WHERE tipo = '" & Replace("" & tcli.Rows(0)("TIPO"), "'", "''") & "'")

                If ttipos.Rows.Count > 0 Then
                    clientecloud.tipoDescripcion = "" & ttipos.Rows(0)("descrip")
                Else
                    clientecloud.tipoDescripcion = ""
                End If

                clientecloud.unidadDeNegocios = areadenegocio
                clientecloud.URL = tcli.Rows(0)("URL")
                clientecloud.uso = tcli.Rows(0)("uso")
                clientecloud.USUARIO = tcli.Rows(0)("USUARIO")
                clientecloud.USUFECHA = tcli.Rows(0)("USUFECHA")
                clientecloud.USUHORA = tcli.Rows(0)("USUHORA")
                clientecloud.VEND = tcli.Rows(0)("VEND")

                Dim tvend = sql.SQLTable("SELECT * FROM vends WHERE vend = '" & Replace("" & tcli.Rows(0)("vend"), "'", "''") & "'")
                If tvend.Rows.Count > 0 Then
                    clientecloud.vendNombre = "" & tvend.Rows(0)("nombre")
                Else
                    clientecloud.vendNombre = ""
                End If

                clientecloud.ZONA = tcli.Rows(0)("ZONA")
                Dim tzonas = sql.SQLTable("SELECT * FROM zonas WHERE zona = '" & Replace("" & tcli.Rows(0)("zona"), "'", "''") & "'")
                If tzonas.Rows.Count > 0 Then
                    clientecloud.zonaDescripcion = "" & tzonas.Rows(0)("descrip")
                Else
                    clientecloud.zonaDescripcion = ""
                End If

                Dim nombrearchivo As String = ""

                clientecloud.insertOrUpdate()
                Console.WriteLine("-->" & clientecloud.Mensaje)
                ' Only the exact text "Ok." counts as success; any other message is printed a
                ' second time and the entry stays queued.
                If clientecloud.Mensaje = "Ok." Then
                    ' Deletion is by queue id, not guid, so several entries for one customer are
                    ' each uploaded separately.
                    sql.SQLExec("DELETE FROM mensajesparalanube WHERE id = " & dr("id"))
                Else
                    Console.WriteLine(clientecloud.Mensaje)
                End If


            End If
        Next
    End Sub
End Class
