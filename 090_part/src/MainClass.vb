' Edits one row of the concxc table, keyed by clave_con, in a modal Windows Forms dialog. The host
' fills the public fields and then calls Main. Main builds the controls, points the shared
' SQLServerTools at ConnectionString, makes sure concxc has an imagen column and shows the form.
' Load reads the Clave parameter and, if that row exists, fills the controls from it. Accepting
' the form validates the input, inserts or updates the row, queues a task for every terminal and
' closes. The imagen field carries the Base64 picture from loading or file picking through to the
' save, and messages and lookups run as scripts fetched from formatosdelta through
' EjecutaNetScript.
Imports SQLCloudV24

Public Class MainClass
    Inherits System.Windows.Forms.Form
    'Inicio usando la forma así: StartForm(Me.Text, "FORMAS EN NET", "FORMACONCEPTOSCOBRO", "")'
    Public ConnectionString As String = "" 'Defino esta variable Public ya que la utilizo en la mayoria del código"        
    Public Uid As String = "" 'Defino esta variable Public ya que la utilizo en la mayoria del código"        
    Public Estacion As String = "" 'Defino esta variable Public ya que la utilizo en la mayoria del código"
    Public AppPath As String = "" 'Defino esta variable Public ya que la utilizo en la mayoria del código"
    Public MyParameters As String = "" 'Defino esta variable Public ya que la utilizo en la mayoria del código"
    Public cModo As String = "ALTA"
    ''' <summary>
    ''' TraeDatos, cExisteFormato and Guarda all share this builder, and its connection is set only
    ''' in Main, so those calls depend on Main running first.
    ''' </summary>
    Public sql As New SQLServerTools
    Public gf As New GlobalFunctions
    ''' <summary>
    ''' Connection to the database holding the formatosdelta scripts that EjecutaNetScript compiles
    ''' and runs; it is used apart from ConnectionString.
    ''' </summary>
    Public scriptsConnectionString As String
    Public imagen As String = "" 'Donde guardaré mis imagene codficadas en base 64   
    Public ReturnValue As String = "" 'Donde guardaré el valor a retornar por el método

    ''' <summary>
    ''' The host must assign ConnectionString, scriptsConnectionString, AppPath, Uid, Estacion and
    ''' MyParameters before calling this. The connection must be set before ShowDialog raises Load,
    ''' because Load queries concxc. ShowDialog blocks until the form closes.
    ''' </summary>
    Public Sub Main() 'No modificar esta línea, ya que sobre ella insertamos algunas líneas de código 'INICIO-USER 'END-USER

        InitializeComponent() 'No eliminar esta linea

        logFile("Inicia Forma frmConceptosCobro")

        sql.SetConnection(ConnectionString)
        ActualizaDB()
        Me.ShowDialog()

    End Sub

    Private Sub frmConceptosCobro_Load(sender As Object, e As EventArgs) Handles Me.Load
        TraeDatos()
    End Sub


    Private Sub ActualizaDB()
        Try
            ' Adds imagen as NVARCHAR(MAX) only when information_schema shows it is missing, so
            ' running this on every open changes nothing after the first time. A failure is only
            ' logged, and the form still opens.
            logFile("Crea columna: " & sql.SQLExec("IF NOT EXISTS(SELECT * FROM information_schema.columns WHERE table_name = 'concxc' AND column_name = 'imagen')" &
                                "ALTER TABLE concxc ADD imagen NVARCHAR(MAX)"))
        Catch ex As Exception
            logFile("Error al actualizar la base de datos: " & ex.ToString())
        End Try
    End Sub

    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        ' Static locals keep their values between Resize events. A zero means no event has been
        ' seen yet, so the first event records the size and fixes the minimum at 80% of it.
        Static minHeight, minWidth As Single
        Static AntHeight As Single
        Static AntWidth As Single

        If AntWidth = 0 Then
            AntWidth = Me.Width
            minWidth = (Me.Width * 0.8)
        End If

        If AntHeight = 0 Then
            ' The first baseline is 20 less than the real height, so the first event scales
            ' controls vertically. From a height of 500 the baseline is 480, and
            ' AjustaControlesForm grows the controls by 20*100/480, about 4.17%.
            AntHeight = Me.Height - 20
            minHeight = (Me.Height * 0.8)
        End If

        If Me.Height < minHeight Then Me.Height = minHeight
        If Me.Width < minWidth Then Me.Width = minWidth

        If Me.WindowState <> FormWindowState.Maximized Then
            If Me.Height < minHeight Then Me.Height = CInt(minHeight - 100)
            If Me.Width < minWidth Then Me.Width = CInt(minWidth - 100)
        End If

        AjustaControlesForm(Me, AntHeight, AntWidth)
        ' Storing the current size makes each later event scale only by the change since the
        ' previous event.
        AntHeight = Me.Height
        AntWidth = Me.Width
    End Sub

    ''' <summary>
    ''' Scales each direct child of the form by the percentage change in height (top, height) and in
    ''' width (left, width, font). For example, a width change from 1000 to 1100 gives varAnchura
    ''' 10, so Left 200 becomes 220, Width 100 becomes 110, and a 10-point font becomes 10.8, which
    ''' is 80% of the width change. Results are rounded when assigned to the Integer position
    ''' properties.
    ''' </summary>
    Public Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        Dim Control As Control
        Dim VarFont As Single
        Dim varAltura, varAnchura As Double

        If (Formulario.Height <> AntHeight) Or (Formulario.Width <> AntWidth) Then
            varAltura = (Formulario.Height - AntHeight) * 100 / AntHeight
            varAnchura = (Formulario.Width - AntWidth) * 100 / AntWidth

            For Each Control In Formulario.Controls
                Control.Top = Control.Top + ((varAltura * Control.Top) / 100)
                Control.Left = Control.Left + ((varAnchura * Control.Left) / 100)
                Control.Width = Control.Width + ((varAnchura * Control.Width) / 100)
                Control.Height = Control.Height + ((varAltura * Control.Height) / 100)

                VarFont = CType(Control.Font.Size + (varAnchura * 0.8 * Control.Font.Size / 100), Single)

                Control.Font = New Font(Control.Font.FontFamily, VarFont, Control.Font.Style)

            Next
        End If
    End Sub
    Private Sub TraeDatos()
        Try
            txtClave.Text = ObtieneParametro("Clave")
            ' Default for a new record; it is overwritten from ingreso when the row exists.
            chkCajon.Checked = True


            ' With no Clave parameter, the form stays in new-record mode with an editable key.
            If txtClave.Text = "" Then
                Return
            End If

            ' Locking the key keeps Guarda updating the same row it loaded instead of inserting a
            ' different one.
            txtClave.ReadOnly = True

            Dim dt = sql.SQLTable("SELECT * FROM concxc WHERE clave_con = '" & txtClave.Text.Replace("'", "''") & "'")

            For Each dr As DataRow In dt.Rows
                Console.WriteLine(dr("clave_con"))

                txtDescripcion.Text = cNull(dr("descrip"))

                ' Only "A", in any case, selects abono; anything else, including an empty value,
                ' selects cargo.
                If UCase(cNull(dr("tipo_cxc"))) = "A" Then
                    rdbAbono.Checked = True
                    rdbCargo.Checked = False
                Else
                    rdbAbono.Checked = False
                    rdbCargo.Checked = True
                End If

                ' ValIntBol treats only the value 1 as checked.
                chkInterno.Checked = ValIntBol(dr("fijo"))
                chkCajon.Checked = ValIntBol(dr("ingreso"))
                chkNumCuenta.Checked = ValIntBol(gf.Val2(dr("solicitarcuenta")))
                txtFormato.Text = cNull(dr("formato"))
                txtComision.Text = gf.Val2(dr("comision"))

                imagen = cNull(dr("imagen"))

                chkVista.Checked = ValIntBol(dr("vista"))
                txtOrden.Text = cNull(dr("Orden"))
                txtControl.Text = cNull(dr("nControl"))
            Next
            dt.Dispose()

            ' The picture is decoded once, after the loop, and only when the row had one.
            If imagen <> "" Then
                MuestraImagen(imagen)
            End If


        Catch ex As Exception
            logFile("Error al traer los datos: " & ex.ToString())
        End Try
    End Sub

    Private Sub txtFormato_KeyDown(sender As Object, e As KeyEventArgs) Handles txtFormato.KeyDown
        ' Enter checks that the typed code exists as a formato in formatosdelta, queried through
        ' the main connection, before moving focus to the image button.
        If e.KeyCode = Keys.Enter Then
            If Not cExisteFormato("formatosdelta", "formato", txtFormato.Text.Trim()) Then
                MyMessage("El formato no existe")
                Return
            End If
            btnBuscar.Focus()
        End If
        Select Case e.KeyData
            Case Keys.Down
                ' The % signs are stripped and quotes are doubled so the text can sit inside both
                ' LIKE patterns, which search the code and the description.
                Dim ConsultaSQL As String = "SELECT formato AS 'formato', descrip AS 'Descripción', usufecha FROM formatosDelta WHERE " &
                 "formato LIKE '%" + txtFormato.Text.Trim().Replace("%", "").Replace("'", "''") + "%' OR descrip LIKE '%" + txtFormato.Text.Trim().Replace("%", "").Replace("'", "''") + "%' ORDER BY formato"
                ' The query travels inside the ?Name=Value parameter string to the BUSQUEDA
                ' script, whose return value is taken as the chosen formato.
                Dim strReturn = EjecutaNetScript("BUSQUEDA", "", Uid, Estacion, True, "?ConsultaSQL=" & ConsultaSQL & "?Titulo=FenriBex POS?Ancho=500", Nothing)
                ' EjecutaNetScript reports failures as text starting with "Error:", so the field
                ' is cleared instead of holding that text.
                If strReturn.IndexOf("Error:") >= 0 Then
                    txtFormato.Text = ""
                    Exit Sub
                Else
                    If strReturn.Trim <> "" Then
                        txtFormato.Text = strReturn
                        btnBuscar.Focus()
                    End If
                End If
        End Select
    End Sub

    ''' <summary>
    ''' The table and column names are joined into the SQL as given, and only the value is
    ''' quote-escaped, so callers must pass fixed names. Returns True when at least one row matches;
    ''' a query error is logged and treated as not found.
    ''' </summary>
    Private Function cExisteFormato(tabla As String, columna As String, dato As String) As Boolean
        Try

            Dim dt = sql.SQLTable("SELECT * FROM " & tabla & " WHERE " & columna & " = '" & dato.Replace("'", "''") & "'")

            If dt.Rows.Count = 0 Then
                Return False
            End If

            dt.Dispose()

            Return True

        Catch ex As Exception
            logFile("Error al validar si existe el formato: " & ex.ToString())
            Return False
        End Try
    End Function

    ''' <summary>
    ''' Image.FromStream needs its stream kept open, so the image is copied into a new Bitmap before
    ''' Using disposes the MemoryStream. Bad Base64 or image data is logged, and the picture box
    ''' keeps its previous image.
    ''' </summary>
    Private Sub MuestraImagen(cImagen As String)
        Try
            Dim imageBytes As Byte() = Convert.FromBase64String(cImagen)

            Using ms As New IO.MemoryStream(imageBytes)
                Dim imagenLeida As Image = Image.FromStream(ms)

                ' Aquí puedes realizar acciones adicionales con el bitmap si lo deseas
                ' Por ejemplo, guardar el bitmap en un archivo o mostrarlo en un control de imagen.

                ptbImagen.BackgroundImage = New Bitmap(imagenLeida)
            End Using
        Catch ex As Exception
            logFile("Error al mostrar la imagen: " & ex.ToString())
        End Try
    End Sub

    ''' <summary>
    ''' Only exactly 1 maps to True; values such as 0, 2 or -1 give False.
    ''' </summary>
    Private Function ValIntBol(dato As Integer) As Boolean
        Try
            If dato = 1 Then
                Return True
            End If
            Return False
        Catch
            Return False
        End Try
    End Function

    Private Function ValBolInt(dato As Boolean) As Integer
        If dato Then
            Return 1
        End If
        Return 0
    End Function

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        Try

            Dim path As String = ""
            ofdArchivo.Reset()
            ofdArchivo.Filter = "Archivos de imagen|*.png;*.jpg;*.jpeg"
            ofdArchivo.InitialDirectory = AppPath

            ofdArchivo.RestoreDirectory = True 'Restaura el último directorio abierto
            Dim resultado As DialogResult = ofdArchivo.ShowDialog()

            If resultado = DialogResult.OK Then
                Dim rutaArchivo As String = ofdArchivo.FileName

                Dim imageBytes As Byte() = IO.File.ReadAllBytes(rutaArchivo)
                ' The picture is kept only in memory as Base64 and reaches the database only when
                ' Aceptar saves the row.
                imagen = Convert.ToBase64String(imageBytes)
                MuestraImagen(imagen)
            ElseIf resultado = DialogResult.Cancel Then
                Return
            End If
        Catch ex As Exception
            logFile("Error al abrir el archivo: " & ex.ToString())
        End Try
    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        If Validar() Then
            Guarda()
        End If
    End Sub

    ''' <summary>
    ''' sql.Reset discards fields from any earlier attempt, and the existence check then picks
    ''' INSERT or UPDATE. Both statements share the AddField calls below. clave_con is added only
    ''' for an insert, because an update locates the row by that key.
    ''' </summary>
    Private Sub Guarda()
        Try
            Dim strReturnValue As String

            sql.Reset()
            Dim dt = sql.SQLTable("SELECT * FROM concxc WHERE clave_con = '" & txtClave.Text.Replace("'", "''") & "'")
            If dt.Rows.Count = 0 Then
                sql.CreateInsert("concxc")
                sql.AddField("clave_con", txtClave.Text.Trim())
            Else
                sql.CreateUpdate("concxc", "clave_con = '" & txtClave.Text.Replace("'", "''") & "'")
            End If
            dt.Dispose()

            sql.AddField("descrip", txtDescripcion.Text.Trim())

            If rdbAbono.Checked Then
                sql.AddField("tipo_cxc", "A")
            Else
                sql.AddField("tipo_cxc", "C")
            End If

            sql.AddField("fijo", ValBolInt(chkInterno.Checked))
            sql.AddField("ingreso", ValBolInt(chkCajon.Checked))
            sql.AddField("solicitarcuenta", ValBolInt(chkNumCuenta.Checked))

            sql.AddField("formato", txtFormato.Text.Trim())
            sql.AddField("comision", txtComision.Text.Trim())
            sql.AddField("imagen", imagen)
            sql.AddField("usuario", Uid)
            ' Dar formato a la fecha y hora para que puedan formar parte de un query
            sql.AddField("usufecha", Now.ToString("yyyyMMdd"))
            sql.AddField("usuhora", Now.ToString("HH:mm:ss"))
            sql.AddField("vista", ValBolInt(chkVista.Checked))
            sql.AddField("Orden", txtOrden.Text)
            sql.AddField("nControl", txtControl.Text)

            ' Success is the exact text "Ok.". Anything else is shown to the user, and the form
            ' stays open with the input intact so the save can be retried.
            strReturnValue = sql.Exec()
            logFile("Guarda [" & txtClave.Text & "]: " & strReturnValue)
            ' Si regresa 'OK.' lo lleva a pantalla, si no manda un error
            If strReturnValue <> "Ok." Then
                MyMessage("Error, no se pudo completar el registro: " & strReturnValue)
                Exit Sub
            End If

            ' With no column list, the four selected values fill the terminaltareas columns by
            ' position. One row is inserted per row of terminales, each carrying the concept key
            ' in the Guid position.
            sql.SQLExec("INSERT INTO terminaltareas " &
                "SELECT " &
                "'FPago' As 'mensaje', " &
                "'FPago' As 'tipo', " &
                "terminal As 'Emisor', " &
                "'" & cNull(txtClave.Text).Replace("'", "''") & "' As 'Guid' " &
                "FROM terminales")

            ' Reached only after both statements succeed; any exception skips it and leaves the
            ' dialog open.
            Close()

        Catch ex As Exception
            logFile("Error al guardar: " & ex.ToString())
        End Try
    End Sub

    Private Sub txtOpcion_KeyDown(sender As Object, e As KeyEventArgs) Handles txtOpcion.KeyDown
        ' Accepts F1, F6 to F9, A to V and X to Z, and stores the numeric key code rather than the
        ' character in txtControl. Pressing B stores "66" and F1 stores "112"; any other key
        ' clears the field.
        If e.KeyCode = Keys.F1 Or (e.KeyCode >= Keys.F6 And e.KeyCode <= Keys.F9) Or (e.KeyCode >= Keys.A And e.KeyCode <= Keys.V) Or (e.KeyCode >= Keys.X And e.KeyCode <= Keys.Z) Then
            txtControl.Text = e.KeyValue
        Else
            txtControl.Text = ""
        End If
        txtOpcion.Focus()
    End Sub

    ''' <summary>
    ''' Marking every key press as handled keeps typed characters out of txtOpcion, so only the
    ''' KeyDown handler acts on it.
    ''' </summary>
    Private Sub txtOpcion_KeyPress(sender As Object, e As KeyPressEventArgs) Handles txtOpcion.KeyPress
        e.Handled = True
    End Sub

    ''' <summary>
    ''' Checks run in order and stop at the first failure, so each attempt shows at most one
    ''' message.
    ''' </summary>
    Private Function Validar() As Boolean
        If cNull(txtClave.Text) = "" Then
            MyMessage("Error, la clave no puede ir vacía")
            Return False
        End If

        If cNull(txtDescripcion.Text) = "" Then
            MyMessage("Error, la descripción no puede ir vacía")
            Return False
        End If

        If gf.Val2(txtComision.Text) < 0 Then
            MyMessage("Error, la comisión no puede ser menor a cero")
            Return False
        End If

        If Not rdbAbono.Checked And Not rdbCargo.Checked Then
            MyMessage("Error, no se ha seleccionado si es Cargo/Abono no puede ser menor a cero")
            Return False
        End If

        Return True
    End Function


    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Close()
    End Sub

    ''' <summary>
    ''' When dato is Nothing, ToString throws and the method returns ""; other values come back
    ''' trimmed, so text made only of spaces counts as empty.
    ''' </summary>
    Private Function cNull(dato As Object) As String
        Try
            Return dato.ToString.Trim
        Catch
            Return ""
        End Try
    End Function

    ''' <summary>
    ''' Reads a value from MyParameters written as ?Name=Value?Name=Value, matching the name
    ''' regardless of case and returning "" when it is absent. For "?Clave=ABC?X=1" and "Clave", the
    ''' "?" is at 0 and the "=" at 6, so Mid(…, 2, 5) gives "Clave". The text after "=" is
    ''' "ABC?X=1", which is cut at the next "?" to give "ABC".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim dblPos1, dblPos2 As Integer
        Dim dblControl As Boolean
        Dim strRetorno As String = MyParameters

        dblControl = True

        If MyParameters = "" Then
            Return ""
        End If

        Do While dblControl

            dblPos1 = strRetorno.IndexOf("?")
            dblPos2 = strRetorno.IndexOf("=")

            If dblPos1 >= 0 And dblPos2 >= 0 Then

                ' Using dblPos2 - 1 as the name length assumes the string starts with "?"; the
                ' mismatch branch trims each later pass back to a "?".
                Dim NombreParametro As String = Mid(strRetorno, dblPos1 + 2, dblPos2 - 1)

                If UCase(NombreParametro) = UCase(strParametro) Then
                    dblControl = False
                    dblPos1 = dblPos2 + 2
                    strRetorno = Mid(strRetorno, dblPos1)
                    dblPos2 = strRetorno.IndexOf("?")
                    If dblPos2 >= 0 Then
                        strRetorno = Mid(strRetorno, 1, dblPos2)
                    End If
                Else
                    ' On a mismatch, the string is cut past "=" and then back to the next "?".
                    ' When looking for "X", "?Clave=ABC?X=1" becomes "ABC?X=1" and then "?X=1",
                    ' and the next pass returns "1".
                    strRetorno = Mid(strRetorno, dblPos2 + 2)
                    dblPos1 = strRetorno.IndexOf("?")
                    dblPos2 = strRetorno.IndexOf("=")

                    If dblPos1 >= 0 And dblPos2 >= 0 Then
                        strRetorno = Mid(strRetorno, dblPos1 + 1)
                    Else
                        dblControl = False
                        strRetorno = ""
                    End If

                End If
            Else
                dblControl = False
                strRetorno = ""
            End If

        Loop
        Return strRetorno
    End Function
    'Funcion que ejecuta los mensajes de SolbeRix'
    Public Sub MyMessage(ByVal mensaje As String)
        ' The message and title are packed into the same ?Name=Value string that the MENSAJE
        ' script reads.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Titulo=FenriBex POS?Imagen=1", Nothing)
    End Sub

    ''' <summary>
    ''' Looks up the script named by Procedimiento in formatosdelta on scriptsConnectionString, runs
    ''' it with SQLCloudTools.RunAssembly and returns the script's return value. A missing script
    ''' gives "", and an exception gives text starting with "Error: ". The parameters shadow the
    ''' form fields of the same names, and the local sql shadows the form's builder.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String,
                                     ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim sql As New SQLCloudTools, dt As DataTable

            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Procedimiento.Replace("'", "''") & "'", scriptsConnectionString)

            ' Or evaluates both operands, so a Nothing table raises an exception that the Catch
            ' turns into an "Error: " result.
            If dt Is Nothing Or dt.Rows.Count = 0 Then
                Return ""
            End If

            If Referencias <> "" Then
                ' The row's reference list, with {app} replaced by AppPath, is appended to any
                ' references the caller passed, separated by ";".
                Referencias &= ";" & Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias &= Replace(dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If

            ' RunAssembly's own result only goes to the console. usufecha is parsed with CDate, so
            ' it must be a date text the current culture accepts.
            Console.WriteLine(sql.RunAssembly(dt.Rows(0).Item("codigo").ToString,
                                              Procedimiento, CDate(dt.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
            Return sql.getReturnValue

        Catch ex As Exception
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try

    End Function

    Public Sub logFile(ByVal sData As String)
        'GUARDAR EN TXT TODO'
        sData &= vbNewLine

        Dim path2 As Object
        ' Deletes only the log dated exactly ten days ago. This deletion sits outside the Try, so
        ' an I/O error there reaches the caller.
        Dim path As String = String.Format("{0}\Temp\LogNET_CONCXC{1:yyyyMMdd}.txt", AppPath, Now.AddDays(-10))

        If System.IO.File.Exists(path) Then System.IO.File.Delete(path)
        path2 = String.Format("{0}\Temp\LogNET_CONCXC{1:yyyyMMdd}.txt", AppPath, Now)

        ' Errors writing to today's file are swallowed, and the line is still echoed to the
        ' console.
        Try
            System.IO.File.AppendAllText(path2, Now.ToString() + " --- " + sData)
        Catch
        End Try
        Console.Write(Now.ToString() + " --- " + sData)
    End Sub

    'End Project Code here'                        
End Class
