' Edits one restaurant menu dish in a modal form. Form6_Load reads the '?key=value' parameter text
' in MyParameters through ObtieneParametro, then loads the r_menu row and its five r_componentes
' rows into text boxes and a grid of buttons; salvaPlatillo writes them back. Component and option
' buttons, the classification lookup, printer choice and every message are served by scripts that
' EjecutaNetScript fetches from the formatosdelta table and runs. Saving keeps three tables
' aligned: the r_menu row, a prods article coded 'P' plus the padded id, and the component rows,
' which are deleted and rewritten as a block.
Imports SQLCloudV24

Public Class MainClass

    ''' <summary>
    ''' Connection used only to look up scripts in formatosdelta; ConnectionString is the data
    ''' connection for the menu tables and is also handed to every script run.
    ''' </summary>
    Public scriptsConnectionString As String
    Public ConnectionString As String = ""
    ''' <summary>
    ''' sql runs the menu-table queries and builds writes through Reset, CreateInsert or
    ''' CreateUpdate, AddField and Exec; gf serves only the script lookup and sq only reads one
    ''' session value.
    ''' </summary>
    Public sql As New SQLServerTools
    Public sq As New SQLCloud
    Public gf As New GlobalFunctions
    Public AppPath As String = "" 'Este valor se asigna al llamar al ensamblado
    Public Uid As String = "" 'Este valor se asigna al llamar al ensamblado
    Public Estacion As String = "" 'Este valor se asigna al llamar al ensamblado
    Public MyParameters As String = "" 'Este valor se asigna al llamar al ensamblado

    Public dtPlatillo As DataTable
    Public dtComponentes As DataTable
    Public nIdPlatillo As Integer
    Dim cArchivo

    Public Image As Image
    Public Color As Color
    Public nColor1 As Color, nColor2 As Color

    ''' <summary>
    ''' Format for the numeric part of article codes: id 42 gives '000042', so the prods article
    ''' becomes 'P000042'.
    ''' </summary>
    Public fmt As String = "000000.##"

    ''' <summary>
    ''' Builds the controls and shows the form modally, so the call returns only after the form
    ''' closes; ConnectionString, MyParameters and the other assigned fields must be set before
    ''' calling it because the Load handler reads them.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub

    ''' <summary>
    ''' Each Resize scales controls by the change from the size seen on the previous event, so sizes
    ''' compound step by step instead of being recomputed from the original layout.
    ''' </summary>
    Private Sub Form_Resize(sender As Object, e As EventArgs) Handles Me.Resize
        Static Wa As Single 'Ancho Anterior
        Static Ha As Single 'Alto Anterior
        Static Wn As Single 'Ancho Nuevo o Mínimo
        Static Hn As Single 'Alto Nuevo o Mínimo
        ' Zero marks the first call; a 1000-pixel-wide form gets Wn = 800, and any later width
        ' below 800 is pushed back up before scaling.
        If Wa = 0 Then Wa = Me.Width : Wn = Me.Width * 0.8
        If Ha = 0 Then Ha = Me.Height - 20 : Hn = Me.Height * 0.8
        If Me.Height < Hn Then Me.Height = Hn
        If Me.Width < Wn Then Me.Width = Wn
        If Me.WindowState <> FormWindowState.Maximized Then
            If Me.Height < Hn Then Me.Height = Hn - 100
            If Me.Width < Wn Then Me.Width = Wn - 100
        End If
        'Redimensionar la Pantalla
        AjustaControlesForm(Me, Ha, Wa)
        ' Storing the new size makes the next event measure its change from this one; without it
        ' every resize would be measured against the first recorded size.
        Ha = Me.Height
        Wa = Me.Width
    End Sub
    ''' <summary>
    ''' Turns the size change into percentages and applies them to position, size and font of each
    ''' direct child control; controls inside containers move with their container but are not
    ''' scaled themselves. Example: width 1000 to 1100 gives PorcW = 10, so a control at Left 50
    ''' with Width 200 becomes Left 55, Width 220.
    ''' </summary>
    Public Sub AjustaControlesForm(ByVal Formulario As Form, ByVal AntHeight As Single, ByVal AntWidth As Single)
        If Not (Formulario.Height = AntHeight) Or Not (Formulario.Width = AntWidth) Then
            ' Factores de Cambio
            Dim PorcH As Double = ((Formulario.Height - AntHeight) * 100) / AntHeight
            Dim PorcW As Double = ((Formulario.Width - AntWidth) * 100) / AntWidth
            'Recorrer los Controles del Formulario
            For Each c As Control In Formulario.Controls
                ' Results are written back to Integer properties, so every step rounds to whole
                ' pixels.
                c.Top += PorcH * c.Top / 100
                c.Left += PorcW * c.Left / 100
                c.Width += PorcW * c.Width / 100
                c.Height += PorcH * c.Height / 100
                ' Fonts follow 80% of the width change: size 10 with PorcW = 10 becomes 10.8;
                ' height changes never affect fonts.
                Dim nFontSize As Single = c.Font.Size + (PorcW * 0.8 * c.Font.Size) / 100
                c.Font = New Font(c.Font.FontFamily, nFontSize, c.Font.Style) ' Esto cambia la fuente de todos los controles
                ' Grid columns are not child controls, so their widths get the same width
                ' percentage separately.
                If TypeOf c Is DataGridView Then
                    AdjustDataGridViewCellFontAndWidth(c, PorcW)
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Widens or narrows each column by the given percentage: 120 pixels at 10% becomes 132; fonts
    ''' are handled by the caller.
    ''' </summary>
    Public Sub AdjustDataGridViewCellFontAndWidth(ByVal dataGridView As DataGridView, ByVal WidthPercentage As Double)
        For Each maCelda As DataGridViewColumn In dataGridView.Columns
            Dim nWidth As Integer = maCelda.Width + (WidthPercentage * maCelda.Width) / 100
            maCelda.Width = nWidth
        Next

    End Sub

    ''' <summary>
    ''' Trims and parses with Decimal.Parse under the current culture; anything unparsable, such as
    ''' '12:Tacos', empty text or Nothing, yields 0 instead of an exception, so callers treat 0 as a
    ''' missing id.
    ''' </summary>
    Public Function Val2(dato As Object) As Decimal 'Funcion que convierte de texto a número

        Try
            Val2 = Decimal.Parse(dato.ToString.Trim)
        Catch ex As Exception
            Val2 = 0
        End Try
    End Function

    ''' <summary>
    ''' Shared Click handler wired to every top-level button in Form6_Load; it acts only on names
    ''' starting with btnComponente or btnC1 to btnC5, so other buttons pass through untouched. Each
    ''' branch asks the RES_MENUCOMPONEN script for a dish and writes its 'id:text' answer into the
    ''' caption, which salvaPlatillo later stores verbatim.
    ''' </summary>
    Private Sub Boton_Click(sender As System.Object, e As System.EventArgs)

        Dim oButton As Button = CType(sender, Button)
        If oButton.Name.StartsWith("btnComponente") Then
            ' The R_COMPONENT parameter passes the current caption to the script; the option
            ' branches do not send it.
            Dim nId As String = EjecutaNetScript("RES_MENUCOMPONEN", "", Uid, Estacion, True, "?R_MOSTRARTODO=SI" + "?R_COMPONENT=" + oButton.Text)
            Dim cPlatillo As String = ""
            cPlatillo = nId
            Dim Ds() As String = Split(cPlatillo, ":")
            Dim cProducto As Object = ObtieneParametro("R_PRODUCTO")

            ' 'DEL' from the script resets the slot to its placeholder caption, which is also the
            ' text salvaPlatillo will save for it.
            If nId = "DEL" Then
                oButton.Text = "Componente"
                Exit Sub
            End If

            ' The part before ':' is compared with the dish being edited: choosing '12:...' while
            ' R_PRODUCTO is 12 is rejected, so a dish cannot list itself.
            If Val2(Ds(0)) = Val2(cProducto) Then
                MyMessage("No se puede seleccionar el mismo platillo que se esta definiendo")
                Exit Sub
            End If

            If cPlatillo = "" Then Exit Sub

            oButton.Text = cPlatillo

        End If

        ' Prefix 'btnC1' matches option buttons btnC101 to btnC103 of row 1; 'btnComponente' names
        ' continue with 'o', so they never enter these option branches.
        If oButton.Name.StartsWith("btnC1") Then
            Dim nId As String = EjecutaNetScript("RES_MENUCOMPONEN", "", Uid, Estacion, True, "?R_MOSTRARTODO=SI")
            Dim cPlatillo As String = ""
            cPlatillo = nId
            Dim Ds() As String = Split(cPlatillo, ":")
            Dim cProducto As Object = ObtieneParametro("R_PRODUCTO")
            If nId = "DEL" Then
                oButton.Text = "Opción"
                Exit Sub
            End If

            If Val2(Ds(0)) = Val2(cProducto) Then
                MyMessage("No se puede seleccionar el mismo platillo que se esta definiendo")
                Exit Sub
            End If

            If cPlatillo = "" Then Exit Sub

            oButton.Text = cPlatillo

        End If
        If oButton.Name.StartsWith("btnC2") Then
            Dim nId As String = EjecutaNetScript("RES_MENUCOMPONEN", "", Uid, Estacion, True, "?R_MOSTRARTODO=SI")
            Dim cPlatillo As String = ""
            cPlatillo = nId
            Dim Ds() As String = Split(cPlatillo, ":")
            Dim cProducto As Object = ObtieneParametro("R_PRODUCTO")
            If nId = "DEL" Then
                oButton.Text = "Opción"
                Exit Sub
            End If

            If Val2(Ds(0)) = Val2(cProducto) Then
                MyMessage("No se puede seleccionar el mismo platillo que se esta definiendo")
                Exit Sub
            End If

            If cPlatillo = "" Then Exit Sub

            oButton.Text = cPlatillo

        End If
        If oButton.Name.StartsWith("btnC3") Then
            Dim nId As String = EjecutaNetScript("RES_MENUCOMPONEN", "", Uid, Estacion, True, "?R_MOSTRARTODO=SI")
            Dim cPlatillo As String = ""
            cPlatillo = nId
            Dim Ds() As String = Split(cPlatillo, ":")
            Dim cProducto As Object = ObtieneParametro("R_PRODUCTO")
            If nId = "DEL" Then
                oButton.Text = "Opción"
                Exit Sub
            End If

            If Val2(Ds(0)) = Val2(cProducto) Then
                MyMessage("No se puede seleccionar el mismo platillo que se esta definiendo")
                Exit Sub
            End If

            If cPlatillo = "" Then Exit Sub

            oButton.Text = cPlatillo

        End If
        If oButton.Name.StartsWith("btnC4") Then
            Dim nId As String = EjecutaNetScript("RES_MENUCOMPONEN", "", Uid, Estacion, True, "?R_MOSTRARTODO=SI")
            Dim cPlatillo As String = ""
            cPlatillo = nId
            Dim Ds() As String = Split(cPlatillo, ":")
            Dim cProducto As Object = ObtieneParametro("R_PRODUCTO")
            If nId = "DEL" Then
                oButton.Text = "Opción"
                Exit Sub
            End If

            If Val2(Ds(0)) = Val2(cProducto) Then
                MyMessage("No se puede seleccionar el mismo platillo que se esta definiendo")
                Exit Sub
            End If

            If cPlatillo = "" Then Exit Sub

            oButton.Text = cPlatillo

        End If
        If oButton.Name.StartsWith("btnC5") Then
            Dim nId As String = EjecutaNetScript("RES_MENUCOMPONEN", "", Uid, Estacion, True, "?R_MOSTRARTODO=SI")


            Dim cPlatillo As String = ""
            ' Unlike the other branches, row 5 options take their value from the cloud session key
            ' R_PLATILLOSELECCIONADO rather than from the script's return value.
            cPlatillo = sq.GetCloudSessionValue("R_PLATILLOSELECCIONADO")
            Dim Ds() As String = Split(cPlatillo, ":")
            Dim cProducto As Object = ObtieneParametro("R_PRODUCTO")
            If cPlatillo = "DEL" Then
                oButton.Text = "Opción"
                Exit Sub
            End If

            If Val2(Ds(0)) = Val2(cProducto) Then
                MyMessage("No se puede seleccionar el mismo platillo que se esta definiendo")
                Exit Sub
            End If

            If cPlatillo = "" Then Exit Sub

            oButton.Text = cPlatillo

        End If


    End Sub

    ''' <summary>
    ''' Validates the form, then writes r_menu, prods and r_componentes in that order; validation
    ''' failures and a failed r_menu write leave the form open, while success or any caught
    ''' exception closes it.
    ''' </summary>
    Private Sub salvaPlatillo()
        ' Apostrophes are doubled so names containing one still match as a literal.
        Dim dtPrepara As DataTable = sql.SQLTable("SELECT * FROM r_clasificacion WHERE clasificacion = '" + Replace(txtClasificacion.Text, "'", "''") + "'")

        If dtPrepara.Rows.Count = 0 Then
            MyMessage("No existe la clasificación indicada")
            Exit Sub
        End If
        Dim dtClasif As DataTable = sql.SQLTable("SELECT * FROM r_subclasificacion WHERE clasificacion = '" + Replace(txtClasificacion.Text, "'", "''") + "' AND subclasificacion = '" + Replace(txtSubclasificacion.Text, "'", "''") + "'")

        If dtClasif.Rows.Count = 0 Then
            MyMessage("No existe la subclasificación indicada")
            Exit Sub
        End If


        If txtDescripcion1.Text = "" Then
            MyMessage("Es necesario que indique la descripción del producto")
            Exit Sub
        End If

        ' Only negative numbers stop here; text Val2 cannot parse counts as 0.
        If Val2(txtPrecio.Text) < 0 Then
            MyMessage("Es necesario un precio mayor o igual a cero")
            Exit Sub
        End If

        If txtImpresora.Text = "" Then
            MyMessage("Es necesario que indique donde se imprimé la orden")
            Exit Sub
        End If

        ' A missing R_PRODUCTO parameter gives 0, which selects the insert path for a new dish.
        Dim nId As Integer = CInt(Val2(ObtieneParametro("R_PRODUCTO")))

        Dim cErr As String
        Try
            sql.Reset()
            If nId = 0 Then
                sql.CreateInsert("r_menu")
            Else
                sql.CreateUpdate("r_menu", "id ='" & nId & "'")
            End If
            sql.AddField("clasificacion", txtClasificacion.Text.Trim)
            sql.AddField("subclasificacion", txtSubclasificacion.Text.Trim)
            sql.AddField("Descripcion1", txtDescripcion1.Text)
            sql.AddField("Descripcion2", txtDescripcion2.Text)
            sql.AddField("Descripcion3", txtDescripcion3.Text)
            sql.AddField("imagen", cNull(txtImageFile.Text))
            sql.AddField("precio", txtPrecio.Text)
            sql.AddField("incluirencarta", chkIncluirEnCarta.Checked)
            sql.AddField("impresora", txtImpresora.Text)
            ' Exec reports success with the exact text 'Ok.'; anything else is logged and the save
            ' stops before prods or components are touched.
            cErr = sql.Exec()

            If cErr <> "Ok." Then
                logErrorFile("Error al guardar platillo: " + cErr)
                Exit Sub
            End If

            If nId = 0 Then
                ' The new row's id is taken as the highest id in r_menu right after the insert.
                Dim dtId As DataTable = sql.SQLTable("SELECT MAX(id) As ID FROM r_menu")
                nId = dtId.Rows(0)("ID")
            End If

            ' Every dish article belongs to line RESTAURANT, so that line is created once when
            ' absent.
            Dim dtLinea As DataTable = sql.SQLTable("SELECT * FROM lineas WHERE linea = 'RESTAURANT'")
            If dtLinea.Rows.Count = 0 Then
                sql.Reset()
                sql.CreateInsert("lineas")
                sql.AddField("linea", "RESTAURANT")
                sql.AddField("descrip", "RESTAURANT")
                sql.AddField("numero", 0)
                sql.AddField("usuario", Uid)
                sql.AddField("usufecha", Now().ToString("yyyyMMdd"))
                sql.AddField("usuhora", Now().ToString("HH:mm:ss"))
                sql.Exec()
            End If

            ' Joining to impuestos both tells whether the article exists and fetches its tax rate
            ' for the net price.
            Dim dtProd As DataTable = sql.SQLTable("SELECT prods.articulo, impuestos.valor FROM prods, impuestos WHERE prods.impuesto = impuestos.impuesto AND prods.articulo = 'P" + nId.ToString(fmt) + "'")
            Dim dtImpuesto As DataTable
            If dtProd.Rows.Count = 0 Then
                dtImpuesto = sql.SQLTable("SELECT valor FROM impuestos WHERE impuesto = 'IVA'")
                sql.Reset()
                sql.CreateInsert("prods")
                sql.AddField("articulo", "P" + nId.ToString(fmt))
                sql.AddField("descrip", txtDescripcion1.Text)
                sql.AddField("linea", "RESTAURANT")
                sql.AddField("marca", "SYS")
                sql.AddField("paraventa", 1)
                sql.AddField("invent", 1)
                sql.AddField("impuesto", "IVA")
                sql.AddField("fabricante", "SYS")
                ' precio1 stores the price without tax: 116 with an IVA value of 16 gives 116 /
                ' 1.16 = 100. New articles are always given tax code IVA.
                sql.AddField("precio1", Val2(txtPrecio.Text) / (1 + Val2(dtImpuesto.Rows(0)("valor") / 100)))
                sql.AddField("imagen", txtImageFile.Text)
                sql.AddField("usuario", Uid)
                sql.AddField("usufecha", Now().ToString("yyyyMMdd"))
                sql.AddField("usuhora", Now().ToString("HH:mm:ss"))
                sql.Exec()
            Else
                sql.Reset()
                sql.CreateUpdate("prods", "articulo = 'P" + nId.ToString(fmt) + "'")
                ' Existing articles keep their own tax code and rate; only price, image and audit
                ' fields change.
                sql.AddField("precio1", Val2(txtPrecio.Text) / (1 + Val2(dtProd.Rows(0)("valor") / 100)))
                sql.AddField("imagen", txtImageFile.Text)
                sql.AddField("usuario", Uid)
                sql.AddField("usufecha", Now().ToString("yyyyMMdd"))
                sql.AddField("usuhora", Now().ToString("HH:mm:ss"))
                sql.Exec()
            End If
            sql.Reset()
            ' Links the dish to its article so both tables carry the same id-derived key.
            sql.CreateUpdate("r_menu", "id = " & nId)
            sql.AddField("articulo", "P" + nId.ToString(fmt))
            sql.Exec()

            ' Components are replaced wholesale: old rows are deleted and exactly five are
            ' reinserted, one per button row, which is the count Form6_Load reads back by
            ' position.
            Dim rr As String = sql.SQLExec("DELETE FROM r_componentes WHERE id_menu =" & nId)

            Console.WriteLine("r_comp " + rr)
            ' salva componentes
            For n As Integer = 1 To 5
                sql.Reset()
                sql.CreateInsert("r_componentes")
                sql.AddField("id_menu", nId)
                ' Captions are stored as shown, including placeholders such as 'Componente' for
                ' empty slots.
                sql.AddField("articulo", Me.Controls("btnComponente" + n.ToString).Text)
                sql.AddField("opcion1", Me.Controls("btnC" + n.ToString + "01").Text)
                sql.AddField("opcion2", Me.Controls("btnC" + n.ToString + "02").Text)
                sql.AddField("opcion3", Me.Controls("btnC" + n.ToString + "03").Text)
                sql.Exec()

            Next


        Catch ex As Exception
            Console.WriteLine("Eror: " + ex.ToString)
        End Try

        ' Reached after success or after a caught exception, but not after the early Exit Sub
        ' paths above.
        Me.Close()

    End Sub

    ''' <summary>
    ''' Order matters: the connection is set before any query, handlers are attached before user
    ''' input, and Desing must run before the colouring loop because it sets nColor1 and nColor2.
    ''' </summary>
    Private Sub Form6_Load(sender As Object, e As EventArgs) Handles MyBase.Load
        Dim n As Integer

        Try
            sql.SetConnection(ConnectionString)
            ' Accept, Cancel and the lookup buttons receive Boton_Click as well, but their names
            ' fall through every branch.
            For Each ctrl As Object In Me.Controls
                If TypeOf ctrl Is Button Then
                    Dim b As Button = CType(ctrl, Button)
                    AddHandler b.Click, AddressOf Boton_Click
                End If
            Next

            Dim cClasificacio As String = ObtieneParametro("R_CLASIFICACION")
            Dim cSubclasificacion As String = ObtieneParametro("R_SUBCLASIFICACION")
            ' Passed classification values are used only when a subclassification is also given.
            If cSubclasificacion <> "" Then
                txtClasificacion.Text = cClasificacio
                txtSubclasificacion.Text = cSubclasificacion
            End If

            Dim nId As String = ObtieneParametro("R_PRODUCTO")

            If nId <> "" Then
                dtPlatillo = sql.SQLTable("SELECT * FROM r_menu WHERE id = " & Val2(nId), ConnectionString)
                ' Rows.Count serves as a Boolean: any nonzero count fills the form from the first
                ' row.
                If dtPlatillo.Rows.Count Then
                    txtDescripcion1.Text = dtPlatillo.Rows(0)("descripcion1")
                    txtDescripcion2.Text = dtPlatillo.Rows(0)("descripcion2")
                    txtDescripcion3.Text = dtPlatillo.Rows(0)("descripcion3")
                    txtImageFile.Text = dtPlatillo.Rows(0)("imagen")
                    txtClasificacion.Text = dtPlatillo.Rows(0)("clasificacion")
                    txtSubclasificacion.Text = dtPlatillo.Rows(0)("subclasificacion")
                    txtPrecio.Text = Format(CDec(dtPlatillo.Rows(0)("precio")), "##,##0.00")
                    chkIncluirEnCarta.CheckState = CheckState.Unchecked
                    If dtPlatillo.Rows(0)("incluirencarta") Then
                        chkIncluirEnCarta.CheckState = CheckState.Checked
                    End If
                    ' The text box first shows a not-found message and gets the path back only
                    ' when the file exists and is loaded.
                    If cNull(dtPlatillo.Rows(0)("imagen")) <> "" Then
                        txtImageFile.Text = "No se encontro la imagen"
                        If System.IO.File.Exists(dtPlatillo.Rows(0)("imagen")) Then
                            PictureBox1.Load(cNull(dtPlatillo.Rows(0)("imagen")))
                            txtImageFile.Text = dtPlatillo.Rows(0)("imagen")
                        End If
                    End If
                    PictureBox1.Text = dtPlatillo.Rows(0)("imagen")

                    Me.Text = dtPlatillo.Rows(0)("descripcion1")
                    txtImpresora.Text = dtPlatillo.Rows(0)("impresora")
                End If
            End If
            Desing()

            Dim lAltColor As Boolean = False
            ' Rows alternate colours, starting with nColor2 on row 1, nColor1 on row 2, and so on.
            For n = 1 To 5
                Me.Controls("btnComponente" + n.ToString).ForeColor = Color.FromArgb(251, 251, 251)
                If lAltColor Then
                    Me.Controls("btnComponente" + n.ToString).BackColor = nColor1
                    For j As Integer = 1 To 3
                        ' Option buttons are named btnC, row number, '0', option number, so row 2
                        ' option 3 is btnC203.
                        Me.Controls("btnC" + n.ToString + "0" + j.ToString).BackColor = nColor1
                        Me.Controls("btnC" + n.ToString + "0" + j.ToString).ForeColor = Color.FromArgb(251, 251, 251)
                    Next
                    lAltColor = False
                Else
                    Me.Controls("btnComponente" + n.ToString).BackColor = nColor2
                    For j As Integer = 1 To 3
                        Me.Controls("btnC" + n.ToString + "0" + j.ToString).ForeColor = Color.FromArgb(251, 251, 251)
                        Me.Controls("btnC" + n.ToString + "0" + j.ToString).BackColor = nColor2
                    Next
                    lAltColor = True
                End If
            Next


            ' An empty R_PRODUCTO becomes 0 here, so a new dish looks up id_menu 0.
            dtComponentes = sql.SQLTable("SELECT * FROM r_componentes WHERE id_menu =" & Val2(nId), ConnectionString)
            If dtComponentes.Rows.Count Then
                For n = 1 To 5
                    ' Rows are read by position, so this expects the five rows salvaPlatillo
                    ' writes; a shorter table raises and ends loading in the Catch below.
                    Me.Controls("btnComponente" + n.ToString).Text = dtComponentes.Rows(n - 1)("articulo")
                    Me.Controls("btnC" + n.ToString + "01").Text = dtComponentes.Rows(n - 1)("opcion1")
                    Me.Controls("btnC" + n.ToString + "02").Text = dtComponentes.Rows(n - 1)("opcion2")
                    Me.Controls("btnC" + n.ToString + "03").Text = dtComponentes.Rows(n - 1)("opcion3")
                Next
            Else
                ' With no stored components every slot gets its placeholder caption, the same text
                ' Boton_Click restores on 'DEL'.
                For n = 1 To 5
                    Me.Controls("btnComponente" + n.ToString).Text = "Componente"
                    Me.Controls("btnC" + n.ToString + "01").Text = "Opción"
                    Me.Controls("btnC" + n.ToString + "02").Text = "Opción"
                    Me.Controls("btnC" + n.ToString + "03").Text = "Opción"
                Next
            End If


        Catch ex As Exception
            Console.WriteLine("Error: " + ex.ToString)
        End Try

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        salvaPlatillo()
    End Sub

    Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
        Me.Close()
    End Sub

    ''' <summary>
    ''' Choosing a file shows it at once and stores its full path, which salvaPlatillo saves to both
    ''' r_menu and prods; cancelling keeps the previous image and path.
    ''' </summary>
    Private Sub txtImageFile_Click(sender As Object, e As EventArgs) Handles txtImageFile.Click
        OpenFileDialog1.Title = "Visor PNG"
        OpenFileDialog1.Filter = "Image Files|*.jpg;*.jpeg;*.png;*.gif;*.tif;..."
        OpenFileDialog1.FileName = Nothing
        OpenFileDialog1.InitialDirectory = My.Computer.FileSystem.SpecialDirectories.MyPictures
        If OpenFileDialog1.ShowDialog = Windows.Forms.DialogResult.OK Then
            PictureBox1.Load(OpenFileDialog1.FileName)
            txtImageFile.Text = OpenFileDialog1.FileName
        End If
    End Sub


    Private Sub btnClasificacion_Click(sender As Object, e As EventArgs) Handles btnClasificacion.Click


        Try
            ' The script returns 'classification\subclassification'; an answer without a backslash
            ' makes ds(1) fail after the classification box is already set, and the failure is
            ' only logged.
            Dim reteval As String = EjecutaNetScript("RES_BUSQUEDACLASIF", "", Uid, Estacion, True, "")


            Dim ds() As String = Split(reteval, "\")
            txtClasificacion.Text = ds(0)
            txtSubclasificacion.Text = ds(1)

        Catch
            logErrorFile("Error al recuperar la clasificacion")
        End Try

    End Sub

    Private Sub btnSeleccionarImpresora_Click(sender As Object, e As EventArgs) Handles btnSeleccionarImpresora.Click

        ' Whatever text the script returns, including an empty string, replaces the printer field.
        txtImpresora.Text = EjecutaNetScript("RES_IMPRESORAS", "", Uid, Estacion, True, "")
    End Sub

    ''' <summary>
    ''' Nothing becomes "" because the failed Trim is caught; any other text is trimmed.
    ''' </summary>
    Private Function cNull(dato As String) As String
        Try
            cNull = dato.Trim
        Catch
            cNull = ""
        End Try
    End Function

    ''' <summary>
    ''' Finds a key in MyParameters, text shaped like '?KEY=value?KEY2=value2', comparing keys
    ''' case-insensitively, and returns '' when the text is empty or the key absent. Trace for
    ''' '?R_PRODUCTO=12?R_CLASIFICACION=A' asking R_CLASIFICACION: the first key does not match,
    ''' cDatos is cut to '?R_CLASIFICACION=A', and the second pass matches and returns 'A'.
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim nPos, nPos2 As Integer
        Dim lContinuar As Boolean
        Dim cDato As String
        Dim cDatos As String = MyParameters

        lContinuar = True

        If MyParameters = "" Then
            Return ""
        End If

        Do While lContinuar
            nPos2 = cDatos.IndexOf("?")

            nPos = cDatos.IndexOf("=")

            If nPos2 >= 0 And nPos >= 0 Then

                ' Mid is 1-based: with '?' at index 0 and '=' at index nPos, start 2 and length
                ' nPos - 1 give exactly the key, so this relies on cDatos beginning with '?'.
                cDato = Mid(cDatos, nPos2 + 2, nPos - 1)

                If UCase(cDato) = UCase(strParametro) Then
                    lContinuar = False
                    ' Skipping past '=' leaves the value and the rest; cutting at the next '?'
                    ' keeps only the value, e.g. '12' from '12?R_CLASIFICACION=A'.
                    nPos2 = nPos + 2

                    cDatos = Mid(cDatos, nPos2)

                    nPos = cDatos.IndexOf("?")
                    If nPos >= 0 Then
                        cDatos = Mid(cDatos, 1, nPos)
                    End If
                Else
                    'Busca la siguiente diagonal para encontrar el valor
                    'siguiente, en caso de que no haya retorna vacio.
                    cDatos = Mid(cDatos, nPos + 2)
                    nPos2 = cDatos.IndexOf("?")
                    nPos = cDatos.IndexOf("=")

                    If nPos2 >= 0 And nPos >= 0 Then
                        ' Cutting at the next '?' makes cDatos begin with '?' again, which the key
                        ' extraction above depends on; when no further pair exists the search ends
                        ' with ''.
                        cDatos = Mid(cDatos, nPos2 + 1)
                    Else
                        lContinuar = False
                        cDatos = ""
                    End If
                End If
            Else
                lContinuar = False
                cDatos = ""
            End If
        Loop
        Return cDatos
    End Function

    ''' <summary>
    ''' Sets the alternating row colours that Form6_Load applies and the fixed colours of the four
    ''' action buttons; it is called once, during Load.
    ''' </summary>
    Public Sub Desing()
        nColor1 = Color.FromArgb(229, 152, 102)
        nColor2 = Color.FromArgb(166, 143, 124)

        btnClasificacion.BackColor = Color.FromArgb(44, 58, 71)
        btnSeleccionarImpresora.BackColor = Color.FromArgb(44, 58, 71)
        btnAceptar.BackColor = Color.FromArgb(22, 160, 134)
        btnCancelar.BackColor = Color.FromArgb(205, 97, 85)

        btnClasificacion.ForeColor = Color.FromArgb(251, 251, 251)
        btnSeleccionarImpresora.ForeColor = Color.FromArgb(251, 251, 251)
        btnAceptar.ForeColor = Color.FromArgb(251, 251, 251)
        btnCancelar.ForeColor = Color.FromArgb(251, 251, 251)

    End Sub

    Private Sub MyMessage(mensaje As String)
        ' Messages are shown by the MENSAJE script, so the text travels inside the same
        ' '?key=value' parameter format that ObtieneParametro reads.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" + mensaje + "?Imagen=1?Titulo=FenriBex POS")
    End Sub


    ''' <summary>
    ''' Fetches a script's code, stamp and references from formatosdelta by name, runs it with
    ''' SQLCloudTools.RunAssembly and returns the value from getReturnValue; an unknown name gives
    ''' '' and any exception gives text starting 'Error: '. Its Uid, Estacion and MyParameters
    ''' parameters hide the fields of the same names, so the caller's values, not the form's, reach
    ''' the script.
    ''' </summary>
    Public Function EjecutaNetScript(Procedimiento As String, Referencias As String, Uid As String, Estacion As String, CompileOnMemory As Boolean, MyParameters As String, Optional NetObject As Object = Nothing) As String
        Try
            Dim nt As New SQLCloudV24.SQLCloudTools
            Dim dt As DataTable
            Dim RetVal As String

            dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" + Procedimiento + "'", scriptsConnectionString)


            If dt Is Nothing Or dt.Rows.Count = 0 Then
                Return ""
            End If


            If Referencias <> "" Then
                ' '{app}' in the stored references becomes AppPath; caller references come first,
                ' joined with ';'.
                Referencias = Referencias + ";" + Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" + Replace(dt.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If


            RetVal = nt.RunAssembly(dt.Rows(0)("codigo").ToString, Procedimiento, dt.Rows(0)("usufecha").ToString, Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString)

            Console.WriteLine(RetVal)

            ' RunAssembly's own result is only echoed to the console; callers receive the script's
            ' return value instead.
            EjecutaNetScript = nt.getReturnValue()


        Catch ex As Exception
            EjecutaNetScript = "Error: " + ex.Message + vbNewLine + vbNewLine + "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    ''' <summary>
    ''' Appends a timestamped line to one file per day in AppPath, named 'Log ALATDEPLATILLO' plus
    ''' the date as yyyyMMdd; write failures are ignored, and the text is echoed to the console in
    ''' every case.
    ''' </summary>
    Public Sub logErrorFile(sData As String)
        sData = sData & vbNewLine
        Dim sFile As Object = String.Format("{0}\Log ALATDEPLATILLO{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            System.IO.File.AppendAllText(sFile, Now.ToString & " --- " & sData)
        Catch

        End Try
        Console.Write(sData)
    End Sub


End Class
