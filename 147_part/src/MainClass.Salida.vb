' Saves a document row in the salidas table and its lines in salpart from the form grid, reloads
' them, posts the stored lines through AfectaInventario, and guards grid edits. GuardaSalida
' inserts or updates the header and leaves the document number in iSalida. GuardaPartidas,
' AfectaInventarioDePartidas and RecuperaSalida all key on that iSalida, so the header must be
' saved first. Grid column 5 carries each line's stored id_salida, which decides insert versus
' update and is what row deletion uses to remove the stored line. Edit handlers restore the prior
' value or cancel the edit, and messages are shown through EjecutaNetScript, whose ?name=value
' parameter format ObtieneParametro parses.
Imports Microsoft.WindowsAzure.Storage
Imports Microsoft.WindowsAzure.Storage.Table
Imports System.Data.SqlClient

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    Private d As Single

    ''' <summary>
    ''' Writes the header for the document in iSalida and returns True on success. When sOperacion
    ''' is "ALTA" it first draws a new number from TraeSiguiente("Salida") into iSalida and inserts;
    ''' any other value updates the row WHERE salida = iSalida, so iSalida must already hold a
    ''' stored number. Failures are logged and return False instead of throwing.
    ''' </summary>
    Public Function GuardaSalida() As Boolean
        Dim SQLCommand1 As SqlCommand = Nothing
        Dim SqlConnection1 As SqlConnection = Nothing

        Try
            SqlConnection1 = New SqlConnection
            ' Runs before ConnectionString is read and before iAlmacen is bound below.
            AsignarAlmacen()
            SqlConnection1.ConnectionString = ConnectionString
            SqlConnection1.Open()
            SQLCommand1 = SqlConnection1.CreateCommand()

            If sOperacion = "ALTA" Then
                ' A zero from the counter is treated as failure: nothing is inserted and the
                ' method returns False with iSalida left at 0.
                iSalida = TraeSiguiente("Salida")
                If iSalida = 0 Then
                    SqlConnection1.Close()
                    Return False
                End If

                SQLCommand1.CommandText = "INSERT INTO salidas (salida, sucursal, esparasucursal, folio, estacion, ocupado, tipo_doc, f_emision, importe, costo, almacen, estado, observ, datos, usuario, usufecha, usuhora, estraspaso, traspaso, cliente, fecharetorno, traspasoaestacion, almt, paraempleado, empleado, direccionembarque, traspasonube) " + _
                                                "VALUES (@salida, @sucursal, @esparasucursal, @folio, @estacion, @ocupado, @tipo_doc, @f_emision, @importe, @costo, @almacen, @estado, @observ, @datos, @usuario, @usufecha, @usuhora, @estraspaso, @traspaso, @cliente, @fecharetorno, @traspasoaestacion, @almt, @paraempleado, @empleado, @direccionembarque, @traspasonube)"

                'Agrega valores a los parámetros.
                SQLCommand1.Parameters.AddWithValue("salida", iSalida)
                SQLCommand1.Parameters.AddWithValue("sucursal", txtSucursal.Text.Trim())
                SQLCommand1.Parameters.AddWithValue("esparasucursal", 1)
                ' The folio comes from a per-station counter whose key is the station value plus
                ' "salida", e.g. a station value of E1 gives key E1salida. Only the insert draws
                ' it; the update leaves folio as stored.
                SQLCommand1.Parameters.AddWithValue("folio", TraeSiguiente(sEstacion & "salida"))
                SQLCommand1.Parameters.AddWithValue("estacion", sEstacion)
                SQLCommand1.Parameters.AddWithValue("ocupado", 1)
                SQLCommand1.Parameters.AddWithValue("tipo_doc", txtConcepto.Text.Trim())
                ' Dates are stored as yyyyMMdd text and times as HH:mm:ss text, both here and in
                ' the update below.
                SQLCommand1.Parameters.AddWithValue("f_emision", dtpFecha.Value.ToString("yyyyMMdd"))
                SQLCommand1.Parameters.AddWithValue("importe", Val2(txtTotal.Text))
                SQLCommand1.Parameters.AddWithValue("costo", 0)
                SQLCommand1.Parameters.AddWithValue("almacen", iAlmacen)
                ' The pending checkbox picks the status code: checked gives PE, unchecked gives
                ' CO.
                If chkPendiente.Checked = True Then
                    SQLCommand1.Parameters.AddWithValue("estado", "PE")
                Else
                    SQLCommand1.Parameters.AddWithValue("estado", "CO")
                End If
                SQLCommand1.Parameters.AddWithValue("observ", txtObservaciones.Text)
                SQLCommand1.Parameters.AddWithValue("datos", txtDescrConcepto.Text)
                SQLCommand1.Parameters.AddWithValue("usuario", sUsuario)
                SQLCommand1.Parameters.AddWithValue("usufecha", Now.ToString("yyyyMMdd"))
                SQLCommand1.Parameters.AddWithValue("usuhora", Now.ToString("HH:mm:ss"))
                SQLCommand1.Parameters.AddWithValue("estraspaso", 1) 'LO QUEMA EL SISTEAM
                ' A traspaso number is drawn only on insert; the UPDATE below has no traspaso
                ' column, so an edited document keeps its original one.
                SQLCommand1.Parameters.AddWithValue("traspaso", TraeSiguiente("Traspaso"))
                SQLCommand1.Parameters.AddWithValue("cliente", "") 'NO SE OCUPA POR AHORA
                SQLCommand1.Parameters.AddWithValue("fecharetorno", Now.ToString("yyyyMMdd"))
                SQLCommand1.Parameters.AddWithValue("traspasoaestacion", 0)
                SQLCommand1.Parameters.AddWithValue("almt", 0)
                SQLCommand1.Parameters.AddWithValue("paraempleado", 0)
                SQLCommand1.Parameters.AddWithValue("empleado", "")
                SQLCommand1.Parameters.AddWithValue("direccionembarque", "")
                SQLCommand1.Parameters.AddWithValue("traspasonube", 1)

                'Ejecuta la consulta.
                SQLCommand1.ExecuteNonQuery()
                SQLCommand1.Parameters.Clear()
                SQLCommand1.Dispose()
                SqlConnection1.Close()

                ' On success iSalida keeps the newly drawn number, which the line, inventory and
                ' reload methods below use as their key.
                Return True
            End If

            ' Update path: the same values as the insert minus folio and traspaso, matched on the
            ' current iSalida; if no row has that number nothing is written and the method still
            ' returns True.
            SQLCommand1.CommandText = "UPDATE salidas SET sucursal = @sucursal, esparasucursal = @esparasucursal, estacion = @estacion, ocupado = @ocupado, " +
                                            "tipo_doc = @tipo_doc, f_emision = @f_emision, importe = @importe, costo = @costo, almacen = @almacen, estado = @estado, " +
                                            "observ = @observ, datos = @datos, usuario = @usuario, usufecha = @usufecha, usuhora = @usuhora, " +
                                            "estraspaso = @estraspaso, cliente = @cliente, fecharetorno = @fecharetorno, traspasoaestacion = @traspasoaestacion, " +
                                            "almt = @almt, paraempleado = @paraempleado, empleado = @empleado, direccionembarque = @direccionembarque, traspasonube = @traspasonube " +
                                      "WHERE salida = @salida"

            'Agrega valores a los parámetros.
            SQLCommand1.Parameters.AddWithValue("salida", iSalida)
            SQLCommand1.Parameters.AddWithValue("sucursal", txtSucursal.Text.Trim())
            SQLCommand1.Parameters.AddWithValue("esparasucursal", 1)
            SQLCommand1.Parameters.AddWithValue("estacion", sEstacion)
            SQLCommand1.Parameters.AddWithValue("ocupado", 1)
            SQLCommand1.Parameters.AddWithValue("tipo_doc", txtConcepto.Text.Trim())
            SQLCommand1.Parameters.AddWithValue("f_emision", dtpFecha.Value.ToString("yyyyMMdd"))
            SQLCommand1.Parameters.AddWithValue("importe", Val2(txtTotal.Text))
            SQLCommand1.Parameters.AddWithValue("costo", 0)
            SQLCommand1.Parameters.AddWithValue("almacen", iAlmacen)
            If chkPendiente.Checked = True Then
                SQLCommand1.Parameters.AddWithValue("estado", "PE")
            Else
                SQLCommand1.Parameters.AddWithValue("estado", "CO")
            End If
            SQLCommand1.Parameters.AddWithValue("observ", txtObservaciones.Text)
            SQLCommand1.Parameters.AddWithValue("datos", txtDescrConcepto.Text)
            SQLCommand1.Parameters.AddWithValue("usuario", sUsuario)
            SQLCommand1.Parameters.AddWithValue("usufecha", Now.ToString("yyyyMMdd"))
            SQLCommand1.Parameters.AddWithValue("usuhora", Now.ToString("HH:mm:ss"))
            SQLCommand1.Parameters.AddWithValue("estraspaso", 1) 'LO QUEMA EL SISTEAM
            SQLCommand1.Parameters.AddWithValue("cliente", "") 'NO SE OCUPA POR AHORA
            SQLCommand1.Parameters.AddWithValue("fecharetorno", Now.ToString("yyyyMMdd"))
            SQLCommand1.Parameters.AddWithValue("traspasoaestacion", 0)
            SQLCommand1.Parameters.AddWithValue("almt", 0)
            SQLCommand1.Parameters.AddWithValue("paraempleado", 0)
            SQLCommand1.Parameters.AddWithValue("empleado", "")
            SQLCommand1.Parameters.AddWithValue("direccionembarque", "")
            SQLCommand1.Parameters.AddWithValue("traspasonube", 1)

            'Ejecuta la consulta.
            SQLCommand1.ExecuteNonQuery()
            SQLCommand1.Parameters.Clear()
            SQLCommand1.Dispose()
            SqlConnection1.Close()

            Return True

        Catch ex As Exception
            ' Errors are logged, the connection is closed if it was created, and False is returned
            ' so the caller can stop before saving lines.
            logErrorFile("Error en función GuardaSalida: " & ex.Message)
            If SqlConnection1 IsNot Nothing Then SqlConnection1.Close()
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Saves each grid row as a line of document iSalida. Column 5 holds the stored id_salida: if
    ''' salpart has no row with that id (an empty cell becomes 0 through Val), the row is inserted
    ''' under a fresh id; otherwise that row is updated. No transaction wraps the loop, so after an
    ''' exception rows already written stay written and the method returns False.
    ''' </summary>
    Public Function GuardaPartidas() As Boolean
        Dim ds1 As DataTable, ds2 As DataTable
        Dim SQLCommand1 As SqlCommand = Nothing
        Dim SqlConnection1 As SqlConnection = Nothing
        Dim id_salida As Integer = 0

        Try
            SqlConnection1 = New SqlConnection
            AsignarAlmacen()
            SqlConnection1.ConnectionString = ConnectionString
            SqlConnection1.Open()
            SQLCommand1 = SqlConnection1.CreateCommand()

            ' Grid columns read here: 0 cantidad, 1 articulo, 2 observ, 3 base price, 4 percentage
            ' added to it, 5 id_salida, 6 claveadd, 7 prcantidad, 8 prdescrip.
            For i As Integer = 0 To dgvDatos.Rows.Count - 1
                ds1 = gf.SQLTable("SELECT id_salida FROM salpart WHERE id_salida = " & Val(dgvDatos.Item(5, i).Value), ConnectionString)

                If ds1.Rows.Count = 0 Then 'HACE UN INSERT SI LA PARTIDA NO EXISTE
                    SQLCommand1.CommandText = "INSERT INTO salpart (salida, tipo_doc, articulo, cantidad, precio, observ, id_salida, partida, " +
                                                "usuario, usufecha, usuhora, claveadd, prcantidad, prdescrip) " +
                                              "VALUES (@salida, @tipo_doc, @articulo, @cantidad, @precio, @observ, @id_salida, @partida, " +
                                                "@usuario, @usufecha, @usuhora, @claveadd, @prcantidad, @prdescrip)"

                    SQLCommand1.Parameters.AddWithValue("salida", iSalida)
                    SQLCommand1.Parameters.AddWithValue("tipo_doc", txtConcepto.Text.Trim())
                    SQLCommand1.Parameters.AddWithValue("articulo", dgvDatos.Item(1, i).Value)
                    SQLCommand1.Parameters.AddWithValue("cantidad", Val2(dgvDatos.Item(0, i).Value))
                    ' The stored price includes the column 4 percentage: base 100 with 16 in
                    ' column 4 gives 100 * (1 + 16/100) = 116. RecuperaSalida divides it back out
                    ' when reloading.
                    SQLCommand1.Parameters.AddWithValue("precio", Val2(dgvDatos.Item(3, i).Value) * (1 + (Val2(dgvDatos.Item(4, i).Value) / 100)))
                    SQLCommand1.Parameters.AddWithValue("observ", dgvDatos.Item(2, i).Value)

                    'Consulta para verificar la existencia del id_salida y en caso de que ya exista que genere un nuevo id_salida
                    Do

                        ' Keeps drawing from the salpart counter until the number is not already
                        ' used in salpart, so a counter that lags behind the table cannot produce
                        ' a duplicate id; finding a free number is the loop's only exit.
                        id_salida = TraeSiguiente("salpart")
                        ds2 = gf.SQLTable("SELECT id_salida FROM salpart WHERE id_salida = " & id_salida, ConnectionString)

                        If ds2.Rows.Count = 0 Then
                            Exit Do
                        Else
                            ds2 = Nothing
                        End If

                    Loop

                    SQLCommand1.Parameters.AddWithValue("id_salida", id_salida)
                    SQLCommand1.Parameters.AddWithValue("partida", 0)
                    SQLCommand1.Parameters.AddWithValue("usuario", sUsuario)
                    SQLCommand1.Parameters.AddWithValue("usufecha", Now.ToString("yyyyMMdd"))
                    SQLCommand1.Parameters.AddWithValue("usuhora", Now.ToString("HH:mm:ss"))
                    SQLCommand1.Parameters.AddWithValue("claveadd", dgvDatos.Item(6, i).Value)
                    SQLCommand1.Parameters.AddWithValue("prcantidad", Val2(dgvDatos.Item(7, i).Value))
                    SQLCommand1.Parameters.AddWithValue("prdescrip", dgvDatos.Item(8, i).Value)

                    'Ejecuta la consulta.
                    SQLCommand1.ExecuteNonQuery()
                    ' Parameters are cleared after each execute because the same command object is
                    ' reused for the next grid row, and re-adding the same names would otherwise
                    ' pile up.
                    SQLCommand1.Parameters.Clear()
                    SQLCommand1.Dispose()

                    ' Writing the new id back into column 5 makes a later save of this form update
                    ' the line instead of inserting it again, and lets row deletion find it in
                    ' salpart.
                    dgvDatos.Item(5, i).Value = id_salida
                Else    'UPDATE DE LA PARTIDA EN CASO DE QUE EXISTA

                    ' Update path: matched on the id already shown in column 5, the same one whose
                    ' lookup found an existing row.
                    SQLCommand1.CommandText = "UPDATE salpart SET salida = @salida, tipo_doc = @tipo_doc, articulo = @articulo, cantidad = @cantidad, " +
                                                "precio = @precio, observ = @observ, partida = @partida, " +
                                                "usuario = @usuario, usufecha = @usufecha, usuhora = @usuhora, claveadd = @claveadd, " +
                                                "prcantidad = @prcantidad, prdescrip = @prdescrip " +
                                              "WHERE id_salida = @id_salida"

                    SQLCommand1.Parameters.AddWithValue("salida", iSalida)
                    SQLCommand1.Parameters.AddWithValue("tipo_doc", txtConcepto.Text.Trim())
                    SQLCommand1.Parameters.AddWithValue("articulo", dgvDatos.Item(1, i).Value)
                    SQLCommand1.Parameters.AddWithValue("cantidad", Val2(dgvDatos.Item(0, i).Value))
                    SQLCommand1.Parameters.AddWithValue("precio", Val2(dgvDatos.Item(3, i).Value) * (1 + (Val2(dgvDatos.Item(4, i).Value) / 100)))
                    SQLCommand1.Parameters.AddWithValue("observ", dgvDatos.Item(2, i).Value)
                    SQLCommand1.Parameters.AddWithValue("partida", 0)
                    SQLCommand1.Parameters.AddWithValue("usuario", sUsuario)
                    SQLCommand1.Parameters.AddWithValue("usufecha", Now.ToString("yyyyMMdd"))
                    SQLCommand1.Parameters.AddWithValue("usuhora", Now.ToString("HH:mm:ss"))
                    SQLCommand1.Parameters.AddWithValue("claveadd", dgvDatos.Item(6, i).Value)
                    SQLCommand1.Parameters.AddWithValue("prcantidad", Val2(dgvDatos.Item(7, i).Value))
                    SQLCommand1.Parameters.AddWithValue("prdescrip", dgvDatos.Item(8, i).Value)
                    SQLCommand1.Parameters.AddWithValue("id_salida", Convert.ToInt32(dgvDatos.Item(5, i).Value))

                    'Ejecuta la consulta.
                    SQLCommand1.ExecuteNonQuery()
                    SQLCommand1.Parameters.Clear()
                    SQLCommand1.Dispose()
                End If

                ds1 = Nothing
            Next

            SqlConnection1.Close()


            Return True

        Catch ex As Exception
            logErrorFile("Error en función GuardaPartidas: " & ex.Message)
            If SqlConnection1 IsNot Nothing Then SqlConnection1.Close()
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Reads the stored header and every stored salpart line of iSalida from the database, not the
    ''' grid, and calls AfectaInventario once per line with the literals "S" and "SA", the header's
    ''' tipo_doc, folio, almacen and usuario, and the line's price, article, quantity, id, claveadd
    ''' and prcantidad. It stops at the first line that returns False; lines handled before that are
    ''' not rolled back. With no lines it returns True; with no header row, ds2.Rows(0) throws and
    ''' the catch returns False.
    ''' </summary>
    Public Function AfectaInventarioDePartidas() As Boolean
        Dim ds, ds2 As DataTable

        Try
            AsignarAlmacen()

            ds2 = gf.SQLTable("SELECT * FROM salidas WHERE salida = " & iSalida, ConnectionString)

            ds = gf.SQLTable("SELECT * FROM salpart WHERE salida = " & iSalida, ConnectionString)

            For i As Integer = 0 To ds.Rows.Count - 1

                If AfectaInventario("S", False, Val2(ds.Rows(i)("precio").ToString), 0, ds.Rows(i)("articulo").ToString, Val2(ds.Rows(i)("cantidad").ToString), Val2(ds2.Rows(0)("salida").ToString), "SA", ds2.Rows(0)("Tipo_doc").ToString, ds2.Rows(0)("folio").ToString, Now,
                          Val2(ds.Rows(i)("id_salida").ToString), 0, ds.Rows(i)("claveadd").ToString, Val2(ds.Rows(i)("prcantidad").ToString), Val2(ds2.Rows(0)("almacen").ToString), ds2.Rows(0)("usuario").ToString, "") = False Then

                    Return False

                End If

            Next

            ds = Nothing

            ds2 = Nothing

            Return True

        Catch ex As Exception
            logErrorFile("Error en función AfectaInventarioDePartidas: " & ex.Message)
            Return False
        End Try

    End Function

    ''' <summary>
    ''' Loads document iSalida back into the form: header fields into the text boxes and date
    ''' picker, then each line through AgregaPartida. If no header row exists the form is left
    ''' untouched.
    ''' </summary>
    Public Sub RecuperaSalida()
        AsignarAlmacen()

        Dim ds, ds2 As DataTable

        ds = gf.SQLTable("SELECT * FROM salidas WHERE salida = " & iSalida, ConnectionString)

        If ds.Rows.Count > 0 Then

            txtConcepto.Text = ds.Rows(0)("tipo_doc").ToString
            txtDescrConcepto.Text = ds.Rows(0)("datos").ToString
            txtSucursal.Text = ds.Rows(0)("sucursal").ToString
            LlenaDatosDeSucursal(Trim(txtSucursal.Text))
            dtpFecha.Value = Convert.ToDateTime(ds.Rows(0)("f_emision").ToString)
            txtObservaciones.Text = ds.Rows(0)("observ").ToString

            ' The join through prods and impuestos supplies each line's tax rate; because the
            ' joins are in the WHERE clause, a line whose article has no prods row or whose
            ' impuesto code has no match is not returned and so not shown.
            ds2 = gf.SQLTable("SELECT salpart.*, impuestos.valor As 'impuesto' FROM salpart, prods, impuestos WHERE salpart.articulo = prods.articulo AND prods.impuesto = impuestos.impuesto AND salpart.salida = " & iSalida, ConnectionString)

            For x As Integer = 0 To ds2.Rows.Count - 1
                ' The price is turned back into the base price, e.g. a stored 116 with rate 16
                ' gives 116 / 1.16 = 100, and the rate is passed alongside it. The last argument
                ' is cantidad divided by prcantidad, e.g. 12 and 2 give 6.
                AgregaPartida(ds2.Rows(x)("cantidad").ToString, ds2.Rows(x)("articulo").ToString, ds2.Rows(x)("observ").ToString, (Val2(ds2.Rows(x)("precio").ToString) / (1 + (Val2(ds2.Rows(x)("impuesto").ToString) / 100))).ToString, ds2.Rows(x)("impuesto").ToString, ds2.Rows(x)("id_salida").ToString, ds2.Rows(x)("claveadd").ToString, ds2.Rows(x)("prcantidad").ToString, ds2.Rows(x)("prdescrip").ToString, gf.Val2(ds2.Rows(x)("cantidad")) / gf.Val2(ds2.Rows(x)("prcantidad")))
            Next

            ds2 = Nothing
        End If

        ds = Nothing

    End Sub

    ''' <summary>
    ''' Saves the cell's value before editing so CellEndEdit can put it back when the new value is
    ''' rejected.
    ''' </summary>
    Private Sub dgvDatos_CellBeginEdit(sender As Object, e As DataGridViewCellCancelEventArgs) Handles dgvDatos.CellBeginEdit
        originalValue = dgvDatos.Item(e.ColumnIndex, e.RowIndex).Value
    End Sub

    ''' <summary>
    ''' Rejects an edit when the cell ends up Nothing, or, outside columns 1 and 2, when Val gives 0
    ''' or less (so non-numeric text is rejected too), restoring originalValue. Accepted edits in
    ''' columns 1 and 2 return without recalculating; the rest recompute totals.
    ''' </summary>
    Private Sub dgvDatos_CellEndEdit(sender As Object, e As DataGridViewCellEventArgs) Handles dgvDatos.CellEndEdit
        'Validación para evitar que una celda se quede vacia 
        If dgvDatos.Item(e.ColumnIndex, e.RowIndex).Value Is Nothing OrElse (e.ColumnIndex <> 1 AndAlso e.ColumnIndex <> 2 AndAlso Val(dgvDatos.Item(e.ColumnIndex, e.RowIndex).Value) <= 0) Then ' La celda precisamente se quedó vacía.
            MessageBox.Show("La celda no puede estar vacía, tener un valor de 0 o negativo.", "Error de validación", MessageBoxButtons.OK, MessageBoxIcon.Error)
            dgvDatos.Item(e.ColumnIndex, e.RowIndex).Value = originalValue
        Else

            'Valida la captura de descripciones adicionales, cantidades,
            'precios y observaciones y actualiza los totales de la partida.
            If e.ColumnIndex = 1 Or e.ColumnIndex = 2 Then Exit Sub
            ' Columns 3 and 4 are rewritten in strFormatoDecimal so price and percentage show a
            ' uniform decimal format.
            If e.ColumnIndex = 3 Or e.ColumnIndex = 4 Then dgvDatos.CurrentCell.Value = Format(Val2(dgvDatos.Item(e.ColumnIndex, e.RowIndex).Value), strFormatoDecimal)
            ' When column 7 is set above 1, column 0 becomes column 7 times the factor in column
            ' 9, e.g. 3 in column 7 with factor 6 gives a quantity of 18. A value of exactly 1
            ' leaves column 0 as it was.
            If Val2(dgvDatos.Item(e.ColumnIndex, e.RowIndex).Value) > 1 And e.ColumnIndex = 7 Then
                dgvDatos.Item(0, e.RowIndex).Value = Val2(dgvDatos.Item(e.ColumnIndex, e.RowIndex).Value) * gf.Val2(dgvDatos.Item(9, e.RowIndex).Value)
            End If

            Console.WriteLine(e.ColumnIndex)

            ' Totals are recomputed after every accepted numeric edit.
            ObtieneTotales()


        End If

    End Sub

    ''' <summary>
    ''' Runs before an edit is committed. An empty origin almacen cancels the edit in any column.
    ''' The stock check applies only when the estaciones row for Estacion has a nonzero
    ''' existenciapunto: the article in column 1 must have an existenciaalmacen row for that
    ''' almacen, and a column 0 value above its existencia is refused. Setting e.Cancel keeps the
    ''' user in the cell; exceptions are only logged, so the edit goes through.
    ''' </summary>
    Private Sub DataGridView2_CellValidating(sender As Object, e As DataGridViewCellValidatingEventArgs) Handles dgvDatos.CellValidating
        Try
            Dim ds = gf.SQLTable("SELECT * FROM estaciones WHERE  Estacion = '" & Replace(Estacion, "'", "''") & "' AND existenciapunto <> 0 ", ConnectionString)

            If txtAlmacenO.Text.Trim() = "" Then
                ' Messages are shown by running the MENSAJE script with ?name=value parameters
                ' carrying the text, an image number and a title.
                EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El almacen de origen no puede estar vacio?Imagen=1?Titulo=Traspasos entre sucursales")
                e.Cancel = True
                Return
            End If

            Dim ds1 = gf.SQLTable("SELECT existencia FROM existenciaalmacen WHERE articulo = '" & Replace(Convert.ToString(dgvDatos.Item(1, e.RowIndex).Value), "'", "''") & "' AND almacen = " & gf.Val2(txtAlmacenO.Text), ConnectionString)

            If ds.Rows.Count() <> 0 Then
                If ds1.Rows.Count = 0 Then
                    EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=El articulo no está dado de alta en ese almacen?Imagen=1?Titulo=Traspasos entre sucursales")
                    e.Cancel = True
                    Return
                Else

                    ' e.FormattedValue is the value being entered, not the committed cell value,
                    ' so the comparison checks what the user typed.
                    Dim cantidad As Decimal = gf.Val2(e.FormattedValue)
                    If e.ColumnIndex = 0 AndAlso cantidad > gf.Val2(ds1.Rows(0).Item("existencia")) Then
                        EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=La cantidad es mayor a la existencia?Imagen=1?Titulo=Traspasos entre sucursales")
                        e.Cancel = True
                        Return
                    End If

                End If
            End If

        Catch ex As Exception
            logErrorFile("Error al validar la existencia: " & ex.ToString)
        End Try
    End Sub

    ''' <summary>
    ''' Recomputes totals after any row removal, whether by the user or by code.
    ''' </summary>
    Private Sub dgvDatos_RowsRemoved(sender As Object, e As DataGridViewRowsRemovedEventArgs) Handles dgvDatos.RowsRemoved
        ObtieneTotales()
    End Sub

    ''' <summary>
    ''' Deletes the stored line at once, before any save, when column 5 holds an id; rows never
    ''' saved have empty or "0" there and are only removed from the grid. The database delete stays
    ''' even if the form is never saved.
    ''' </summary>
    Private Sub dgvDatos_UserDeletingRow(sender As Object, e As DataGridViewRowCancelEventArgs) Handles dgvDatos.UserDeletingRow
        'Se lanza al presionar supr un renglón del datagridview
        If e.Row.Cells(5).Value <> "0" And e.Row.Cells(5).Value <> "" Then
            ExecSQL("DELETE FROM salpart WHERE id_salida = " & Val(e.Row.Cells(5).Value), ConnectionString, True)
        End If
    End Sub

    ''' <summary>
    ''' Returns the value of the named parameter from the class-level MyParameters string in
    ''' ?name=value form, matching names case-insensitively, or "" when MyParameters is empty or the
    ''' name is absent. With ?Mensaje=Hola?Imagen=1 and name Imagen, the first name read is Mensaje,
    ''' which does not match, so the text is cut to ?Imagen=1; the next pass reads Imagen, matches,
    ''' and returns 1.
    ''' </summary>
    Function ObtieneParametro(ByVal strParametro As String) As String
        Dim MyParams As String, Inicio As Boolean
        Dim Pos1 As Integer, Pos2 As Integer, Aux As String
        MyParams = MyParameters

        Inicio = True

        'Para que no chocara con la programación del Sistema Facturación por meniu ?Parametro=Valor
        'Nada más que las llamadas serán ?@Tabla.Parametro=Valor

        If MyParameters = "" Then
            Return ""
        End If

        While Inicio
            Pos1 = MyParams.IndexOf("?")
            Pos2 = MyParams.IndexOf("=")

            If Pos1 >= 0 And Pos2 >= 0 Then
                ' IndexOf is zero-based and Mid one-based; with the ? at position 0, Mid(MyParams,
                ' 2, Pos2 - 1) takes the characters between ? and =, e.g. Mensaje from
                ' ?Mensaje=Hola.
                Aux = Mid(MyParams, Pos1 + 2, Pos2 - 1)

                If UCase(Aux) = UCase(strParametro) Then
                    Inicio = False
                    ' Pos2 + 2 is the one-based position just after =, so the text now starts at
                    ' the value; it is then cut at the next ?, if any, e.g. Hola?Imagen=1 becomes
                    ' Hola.
                    Pos1 = Pos2 + 2
                    MyParams = Mid(MyParams, Pos1)

                    Pos2 = MyParams.IndexOf("?")

                    If Pos2 >= 0 Then
                        MyParams = Mid(MyParams, 1, Pos2)
                    End If
                Else
                    ' No match: skip past this =, then drop the value up to the next ?, leaving
                    ' the following ?name=value pair at the front; when no further pair exists the
                    ' loop ends and "" is returned.
                    MyParams = Mid(MyParams, Pos2 + 2)
                    Pos1 = MyParams.IndexOf("?")
                    Pos2 = MyParams.IndexOf("=")

                    If Pos1 >= 0 And Pos2 >= 0 Then
                        MyParams = Mid(MyParams, Pos1 + 1)
                    Else
                        Inicio = False
                        MyParams = ""
                    End If
                End If
            Else
                Inicio = False
                MyParams = ""
            End If
        End While

        Return MyParams

    End Function


    ''' <summary>
    ''' Loads the script stored under Procedimiento in formatosdelta on the scripts database, runs
    ''' it through SQLCloudTools.RunAssembly with the given user, station and parameter string, and
    ''' returns the script's return value. It returns "" when no script row is found and an "Error:
    ''' ..." text on any exception, so callers get a string in every case.
    ''' </summary>
    Function EjecutaNetScript(Procedimiento As String, Referencias As String, Uid As String, Estacion As String, CompileOnMemory As Boolean, MyParameters As String, Optional NetObject As Object = Nothing) As String
        Try
            Dim sqlTools As New SQLCloudV24.SQLCloudTools
            Dim ds As DataTable

            ds = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

            If ds Is Nothing Or ds.Rows.Count = 0 Then
                Return ""
            End If

            ' Caller references and stored references are joined with ;, and {app} in the stored
            ' list is replaced by AppPath.
            If Referencias <> "" Then
                Referencias = Referencias & ";" & Replace(ds.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" & Replace(ds.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If

            ' RunAssembly's own result is only written to the console; the value handed back is
            ' read from getReturnValue afterwards.
            Console.WriteLine(sqlTools.RunAssembly(ds.Rows(0)("codigo").ToString, Procedimiento, CDate(ds.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))

            '***** Devuelve el retorno de la llamada *******************************************************************
            Return sqlTools.getReturnValue

        Catch ex As Exception
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function


End Class
