' Assembles a kit from its parts and fills form fields from lookup tables. EnsambleProducto reads
' the kit's product, componen and comppart rows and writes a salidas header. For each part, it
' first assembles any part that is itself a kit, then takes the part out of stock through
' AfectaInventario and a salpart row, adding up the kit cost. It then writes an entradas header
' and an entpart row and puts the kit into stock at that cost. TraeSiguiente supplies every
' document and row number from the consec table, and logErrorFile appends to a daily log.
Imports System.Data.SqlClient
Imports System.IO

Partial Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Función para ensamblar un producto descontando las partes en inventario y sumando el
    ''' producto ensamblado o kit, regresa el costo del nuevo producto
    ''' </summary>
    '''<param name="nCantidad">cantidad de kit a ensamblar</param>
    '''<param name="Fecha">fecha de proceso</param>
    '''<param name="Usuario">usuario que autoriza</param>
    Public Function EnsambleProducto(ByVal strArticulo As String, ByVal nCantidad As Decimal, ByVal Fecha As Date, ByVal Usuario As String, Optional ByVal id_salida As Integer = 0, Optional ByVal TipoMovim As String = "", Optional ByVal iAlmacen As Integer = 1) As Decimal
        ' Any exception is logged and thrown on, so callers can tell it from a zero-cost kit.
        ' Rows inserted by earlier steps remain.
        Try
            ' strComponente starts as the kit code but is overwritten for each part before it is
            ' used.
            Dim strComponente As String = strArticulo
            Dim strMemo As String = ""
            Dim rowProd As Object
            Dim iConsecKit As Integer = 0
            Dim iConsecartPart As Integer = 0
            Dim rowComponentes As Object
            Dim rowPartes As Object
            Dim nCostoKit As Decimal = 0
            Dim consecEnt As Long
            Dim consecSal As Long
            ' rowProd is only read at the end, for the entpart description; with no product row,
            ' Rows(0) throws there, after all part rows were written.
            rowProd = gf.SQLTable("SELECT articulo, descrip, costo FROM prods WHERE articulo = '" & Replace(strArticulo, "'", "''") & "'", ConnectionString)

            ' Only the first componen row is read, for its minimo; with no row, the first part
            ' throws at Rows(0).
            rowComponentes = gf.SQLTable("SELECT * FROM componen WHERE articulo = '" & Replace(strArticulo, "'", "''") & "'", ConnectionString)
            ' Each comppart row is one part; with none the loop never runs, the kit cost stays 0
            ' and the kit enters stock at price 0.
            rowPartes = gf.SQLTable("SELECT * FROM comppart  WHERE articulo = '" & Replace(strArticulo, "'", "''") & "'", ConnectionString)

            ' consecSal numbers the salidas header and is repeated as salida and no_referen on
            ' every salpart row of this assembly.
            consecSal = TraeSiguiente("Salida")

            ' The header is written before the parts, with importe and costo 0, and the part costs
            ' summed later are not written back to it; a separate station counter supplies folio.
            ExecSQL("INSERT INTO salidas (salida, ocupado, tipo_doc, f_emision, importe, costo, almacen, estado, observ, ensamble, usuario, usufecha, usuhora, traspaso, almt, estraspaso, sucursal, esparasucursal, entsuc, folio, estacion, traspasoaestacion, estaciontraspaso, cliente, fecharetorno, direccionembarque) VALUES (" & consecSal & ", " & 0 & ", 'DE', '" & Fecha.ToString("yyyyMMdd") & "', " & 0 & ", " & 0 & ", " & iAlmacen & ", 'CO', 'Creado automaticamente', " & 1 & ", '" & "USUDS" & "', '" & Now.ToString("yyyyMMdd") & "', '" & Now.ToString("HH:mm:ss") & "', " & 0 & ", " & 0 & ", " & 0 & ", '" & "" & "', " & 0 & ", " & 0 & ", " & TraeSiguiente("ESTACION01" & "salida") & ", '" & "ESTACION01" & "', " & 0 & ", '" & "" & "', '" & "" & "', '" & Fecha.ToString("yyyyMMdd") & "', '" & "" & "')", ConnectionString, True)

            Dim i As Integer

            Dim rowComp As Object
            Dim rowPart As Object
            For i = 0 To rowPartes.Rows.Count - 1
                'checa si tiene kit, si tiene llama a la función para ensamblar otro producto
                rowComp = gf.SQLTable("SELECT articulo, descrip, kit, costo, existencia FROM prods WHERE articulo = '" & Replace(cNull(rowPartes.Rows(i)("Componente")), "'", "''") & "'", ConnectionString)
                ' rowComp is used again after this block for cost and description, so a part with
                ' no product row still leaves stock, at cost 0.
                If rowComp.Rows.Count > 0 And Not rowComp Is Nothing Then
                    ' Kit is read through Val, so an empty or non-numeric value counts as 0 and
                    ' the part is not assembled.
                    If System.Convert.ToInt32(Val(cNull(rowComp.Rows(0)("Kit")))) <> 0 Then
                        ' The sub-kit is assembled first, so its own entry puts stock in before
                        ' this kit takes it out. Its quantity is part cantidad / componen minimo
                        ' * nCantidad; for 2 / 1 * 3, 6 sub-kits are built. The returned cost is
                        ' not used here.
                        EnsambleProducto(cNull(rowComp.Rows(0)("articulo").ToString), System.Convert.ToDecimal(Val(cNull(rowPartes.Rows(i)("cantidad").ToString))) / System.Convert.ToDecimal(Val(cNull(rowComponentes.Rows(0)("minimo").ToString))) * nCantidad, Fecha, Usuario, 0, "", iAlmacen)
                    End If
                End If

                'Genra salidas de las partes
                'salida de las partes 
                iConsecKit = TraeSiguiente("ENSAMBLE")
                ' The part code may be replaced below by an option chosen on a sale.
                strComponente = rowPartes.Rows(i)("Componente").ToString

                'Afecta el inventario
                'strComponente = componente que cuenta como salida a los registros de inventario

                If id_salida > 0 And TipoMovim = "VE" Then
                    Dim rowKitOpciones As Object
                    ' For a sale (VE) with a sale id, a partvtaopciones row for this original part
                    ' swaps in the chosen article; only the first match is used, and cost and
                    ' description still come from the original part's product row.
                    rowKitOpciones = gf.SQLTable("SELECT * FROM partvtaopciones WHERE id_salida = " & id_salida & " AND original = '" & Replace(cNull(rowPartes.Rows(i)("Componente").ToString), "'", "''") & "'", ConnectionString)
                    If rowKitOpciones.Rows.Count > 0 And Not rowKitOpciones Is Nothing Then strComponente = cNull(rowKitOpciones.Rows(0)("articulo").ToString)
                End If

                ' The quantity taken from stock divides by componen minimo, not cantidad; for 2 /
                ' 1 * 3, 6 units leave. A zero or empty minimo throws, and the whole call throws.
                Dim nCostoParte As Decimal = 0
                ' Cost is the original part's prods costo; an empty value gives 0.
                If rowComp.Rows.Count > 0 Then nCostoParte = System.Convert.ToDecimal(Val(cNull(rowComp.Rows(0)("costo").ToString)))
                Dim nCantParte As Decimal = System.Convert.ToDecimal(Val(cNull(rowPartes.Rows(i)("cantidad").ToString))) / System.Convert.ToDecimal(Val(cNull(rowComponentes.Rows(0)("minimo").ToString))) * nCantidad
                ' iConsecKit, drawn fresh from the ENSAMBLE counter for each part, is passed as
                ' the document reference for this exit.
                AfectaInventario("S", False, nCostoParte, 0, strComponente, nCantParte, iConsecKit, "DE", "DE", iConsecKit, Fecha, 0, 0, "", 1, iAlmacen, Usuario, "")

                ' With no product row, strMemo keeps the previous part's description, or stays
                ' empty on the first part.
                If rowComp.Rows.Count > 0 And Not rowComp Is Nothing Then strMemo = cNull(rowComp.Rows(0)("Descrip").ToString)

                ' Numbers are drawn until one is not already an id_salida in salpart, so a counter
                ' that lags behind existing rows is moved forward.
                Do
                    iConsecartPart = TraeSiguiente("salpart")
                    rowPart = gf.SQLTable("SELECT id_salida FROM salpart WHERE id_salida = " & iConsecartPart, ConnectionString)
                    If rowPart.Rows.Count = 0 Then Exit Do
                Loop

                ExecSQL("INSERT INTO salpart (salida, tipo_doc, no_referen, articulo, cantidad, precio, observ, partida, id_salida, usuario, usufecha, usuhora, prcantidad, prdescrip, claveadd, costo, ensamble) VALUES (" & consecSal & ", 'CO', " & consecSal & ", '" & Replace(strComponente, "'", "''") & "', " & nCantParte & ", " & 0 & ", '" & Replace(strMemo, "'", "''") & "', " & 0 & ", " & iConsecartPart & ", '" & "FenriBex" & "', '" & Now.ToString("yyyyMMdd") & "', '" & Now.ToString("HH:mm:ss") & "', " & 1 & ", '" & "" & "', '" & "" & "', " & nCostoParte & ", 1)", ConnectionString, True)

                ' Kit cost adds each part's cost times quantity taken; a part costing 10 with 6
                ' units taken adds 60.
                nCostoKit += nCostoParte * nCantParte
            Next

            ' The entry header carries the total kit cost summed over all parts.
            consecEnt = TraeSiguiente("MovEnt")
            ExecSQL("INSERT INTO entradas (entrada, ocupado, tipo_doc, factura, f_emision, f_venc, proveedor, importe, costo, almacen, estado, observ, tipo_cam, moneda, datos, usuario, usufecha, usuhora, sucursal, ensamble) VALUES (" & consecEnt & ", " & 0 & ", 'EN', " & 0 & ", '" & Fecha.ToString("yyyyMMdd") & "', '" & Fecha.ToString("yyyyMMdd") & "', '" & "" & "', " & 0 & ", " & nCostoKit & ", " & iAlmacen & ", 'CO', 'Generado automáticamente', " & 1 & ", 'MN', '" & "" & "', '" & "FenriBex" & "', '" & Now.ToString("yyyyMMdd") & "', '" & Now.ToString("HH:mm:ss") & "', '" & "" & "', 1)", ConnectionString, True)

            ' The unit price is total kit cost over quantity; with 60 and 3 it is 20. A zero
            ' quantity throws and the call throws.
            ExecSQL("INSERT INTO entpart (entrada, tipo_doc, no_referen, articulo, cantidad, precio, observ, partida, id_entrada, usuario, usufecha, usuhora, prcantidad, prdescrip, claveadd, ensamble) VALUES (" & consecEnt & ", 'EN', " & consecEnt & ", '" & Replace(strArticulo, "'", "''") & "', " & nCantidad & ", " & nCostoKit / nCantidad & ", '" & Replace(cNull(rowProd.Rows(0)("descrip").ToString), "'", "''") & "', " & 0 & ", " & TraeSiguiente("entpart") & ", '" & "FenriBex" & "', '" & Now.ToString("yyyyMMdd") & "', '" & Now.ToString("HH:mm:ss") & "', " & 1 & ", '" & "" & "', '" & "" & "', 1)", ConnectionString, True)
            ' The kit enters stock at the same unit cost as the entpart price, referenced by the
            ' iConsecKit of the last part, or 0 when there are no parts.
            AfectaInventario("E", False, nCostoKit / nCantidad, 0, strArticulo, nCantidad, iConsecKit, "EN", "EN", 0, Fecha, 0, 0, "", 1, iAlmacen, Usuario, "")

            ' The total cost is returned, not the unit cost; 60 for 3 kits returns 60.
            Return nCostoKit
        Catch ex As Exception
            logErrorFile("Error en función EnsambleProducto: " & ex.ToString)
            Throw
        End Try
    End Function

    ''' <summary>
    ''' Shows the description of a movement type in txtDescrConcepto, or a not-found message when no
    ''' tipominv row matches.
    ''' </summary>
    Public Sub LlenaTiposDeMovimientos(ByVal strMovimiento As String)
        Dim rowTiposMov As DataTable
        rowTiposMov = gf.SQLTable("SELECT descrip FROM tipominv WHERE tipo_movim = '" & Replace(strMovimiento, "'", "''") & "'", ConnectionString)
        If rowTiposMov Is Nothing OrElse rowTiposMov.Rows.Count = 0 Then
            txtDescrConcepto.Text = "TIPO DE MOVIMIENTO NO LOCALIZADO"
        Else
            txtDescrConcepto.Text = rowTiposMov.Rows(0)("descrip").ToString
        End If
        rowTiposMov = Nothing
    End Sub

    ''' <summary>
    ''' Looks up a branch and shows its description and destination warehouse; a branch equal to the
    ''' origin is shown as not found.
    ''' </summary>
    Public Sub LlenaDatosDeSucursal(ByVal strDispositivo As String)
        Dim rowSucursal As DataTable
        rowSucursal = sql.SQLTable("SELECT sucursal, descrip, almacen FROM sucursal WHERE sucursal = '" & Replace(strDispositivo, "'", "''") & "'", ConnectionString)

        If rowSucursal Is Nothing Or rowSucursal.Rows.Count = 0 Then
            txtDescrSucursal.Text = "SUCURSAL NO LOCALIZADA"
            lblAlmacen.Text = "Almacén no localizado"
        Else
            ' This compares the txtSucursal text, not the parameter, with sSucursalOrigen; a found
            ' branch that matches is reported the same as a missing one.
            If txtSucursal.Text.Trim = sSucursalOrigen Then
                txtDescrSucursal.Text = "SUCURSAL NO LOCALIZADA"
                lblAlmacen.Text = "Almacén no localizado"
            Else
                txtDescrSucursal.Text = rowSucursal.Rows(0)("descrip").ToString
                lblAlmacen.Text = "Almacen destino No. " & rowSucursal.Rows(0)("almacen").ToString
            End If
        End If
        rowSucursal = Nothing
    End Sub

    ''' <summary>
    ''' Runs the same branch lookup as LlenaDatosDeSucursal but compares txtAlmacenO with the origin
    ''' and writes only the warehouse number to the label.
    ''' </summary>
    Public Sub LlenaDatosDeAlmacen(ByVal strDispositivo As String)
        Dim rowSucursal As DataTable
        rowSucursal = sql.SQLTable("SELECT sucursal, descrip, almacen FROM sucursal WHERE sucursal = '" & Replace(strDispositivo, "'", "''") & "'", ConnectionString)

        If rowSucursal Is Nothing Or rowSucursal.Rows.Count = 0 Then
            txtDescrSucursal.Text = "SUCURSAL NO LOCALIZADA"
            lblAlmacen.Text = "Almacén no localizado"
        Else
            ' Here the not-found message is written into the description, keeping the code
            ' the user typed.
            If txtAlmacenO.Text.Trim = sSucursalOrigen Then
                txtDescrSucursal.Text = "SUCURSAL NO LOCALIZADA"
                lblAlmacen.Text = "Almacén no localizado"
            Else
                txtDescrSucursal.Text = rowSucursal.Rows(0)("descrip").ToString
                ' The label is set to the warehouse number found.
                lblAlmacen.Text = rowSucursal.Rows(0)("almacen").ToString
            End If
        End If
        rowSucursal = Nothing
    End Sub

    Public Sub LlenaDatosDelArticulo(ByVal strArticulo As String)
        Dim rowArticulo As DataTable
        ' The inner join with impuestos means an article whose tax code has no impuestos row is
        ' reported as not found.
        rowArticulo = gf.SQLTable("SELECT prods.descrip, prods.precio1, impuestos.valor AS 'impuesto' FROM prods, impuestos WHERE impuestos.impuesto = prods.impuesto AND prods.articulo = '" & Replace(strArticulo, "'", "''") & "'", ConnectionString)
        txtPresentacion.Text = ""
        txtPRDescrip.Text = ""
        ' The presentation fields and prCant2 are reset on every lookup, found or not.
        prCant2 = 1
        txtCant2.Text = ""

        If rowArticulo Is Nothing Or rowArticulo.Rows.Count = 0 Then
            txtDescripcion.Text = "ARTICULO NO LOCALIZADO"
            txtCantidad.Text = "0"
            txtPrecio.Text = "0.00"
            txtImpPartida.Text = "0.00"
        Else
            txtDescripcion.Text = rowArticulo.Rows(0)("descrip").ToString

            txtCantidad.Text = ""
            ' Val2 turns an empty or unparsable price into 0 before formatting with
            ' strFormatoDecimal.
            txtPrecio.Text = Format(Val2(rowArticulo.Rows(0)("precio1").ToString), strFormatoDecimal)
            ' txtImpPartida shows the tax rate value from impuestos, not a tax amount.
            txtImpPartida.Text = Format(Val2(rowArticulo.Rows(0)("impuesto").ToString), strFormatoDecimal)
        End If

        rowArticulo = Nothing
    End Sub

    ''' <summary>
    ''' Parses a decimal with the current culture and returns 0 on any failure, including Nothing;
    ''' "12.5" gives 12.5 where the period is the decimal mark, "abc" gives 0.
    ''' </summary>
    Public Function Val2(ByVal s As String) As Decimal
        Try
            Return Decimal.Parse(s)
        Catch ex As Exception
            Return 0
        End Try
    End Function


    ''' <summary>
    ''' Returns the stored number plus one and saves it back. The first use of a key stores and
    ''' returns 1, and any error is raised to the caller.
    ''' </summary>
    Public Function TraeSiguiente(ByVal sDato As String) As Integer
        Dim iReturn As Integer = 0
        Dim CMD As SqlCommand
        Dim CN As SqlConnection = Nothing
        Dim dr As SqlDataReader = Nothing
        Try
            CN = New SqlConnection(ConnectionString)
            CMD = New SqlCommand
            CN.Open()

            CMD = CN.CreateCommand()
            ' A Nothing key is stored and looked up as an empty string.
            CMD.Parameters.AddWithValue("@dato", If(sDato, ""))
            CMD.CommandText = "SELECT consec FROM consec WHERE dato = @dato"

            dr = CMD.ExecuteReader()

            ' With stored consec 41, 42 is saved and returned; GetInt32 requires the column to be
            ' an integer.
            If dr.Read() Then
                iReturn = dr.GetInt32(0) + 1

                ' The reader must be closed before the same command runs again on this connection.
                dr.Close()
                CMD.CommandText = "UPDATE consec SET consec = " & iReturn & " WHERE dato = @dato"
                CMD.ExecuteNonQuery()

            Else
                dr.Close()
                ' A key not yet in consec is created at 1, so its first number is 1.
                CMD.CommandText = "INSERT INTO consec (consec, dato) VALUES (1, @dato)"
                CMD.ExecuteNonQuery()

                iReturn = 1
            End If

            CN.Close()

            Return iReturn
        Catch ex As Exception
            Throw
        Finally
            ' Closes the reader and connection when an error occurs as well; closing the
            ' connection again after a normal return has no effect.
            If dr IsNot Nothing AndAlso Not dr.IsClosed Then dr.Close()
            If CN IsNot Nothing Then CN.Close()
        End Try
    End Function

    ''' <summary>
    ''' Escribe mensajes en el Log de Errores de la clase
    ''' </summary>
    ''' <param name="sData">Información a escribir</param>
    Public Sub logErrorFile(ByVal sData As String)
        sData &= vbCrLf
        ' One file per day under AppPath, its name ending in the date as yyyyMMdd.
        Dim path As String = String.Format("{0}\Log Traspasos{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' Write errors are swallowed so logging never throws; the message still goes to the
            ' console.
            File.AppendAllText(path, Now.ToString & " --- " & sData)
        Catch
        End Try
        Console.WriteLine(sData)
    End Sub

End Class
