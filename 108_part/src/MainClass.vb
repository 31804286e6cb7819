' A modal Windows Forms picker that lets the user choose a dish in three steps: a classification,
' then a subclassification, then a dish, each shown as a grid of fixed buttons filled from
' database tables. Load hides every grid button, wires their clicks by name prefix, reads options
' from the MyParameters string and fills the classification grid. Each click fills the next grid
' down and clears the lower ones. Arrow buttons shift a per-grid offset (var, varSub, varPlat) and
' refill that grid. After the dialog closes the caller reads ReturnValue: the dish caption, "" on
' cancel, or "DEL" after a confirmed delete.
Imports System.Data.SqlClient
Imports SQLCloudV24
Imports System.IO

Public Class MainClass
    Inherits System.Windows.Forms.Form

    ''' <summary>
    ''' Used only by EjecutaNetScript, both to look up script rows in formatosdelta and as an
    ''' argument to RunAssembly.
    ''' </summary>
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Must be set before the form loads, since Load hands it to sql.SetConnection and the click
    ''' handlers pass it to every table query.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLCloudV24.SQLServerTools
    Public sq As New SQLCloudV24.SQLCloud
    Public gf As New SQLCloudV24.GlobalFunctions
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    ''' <summary>
    ''' Expected in the form "?NAME=value?NAME2=value2" and parsed by ObtieneParametro, for example
    ''' for R_COMPONENT.
    ''' </summary>
    Public MyParameters As String = ""
    ''' <summary>
    ''' Read by the caller after ShowDialog returns; finalizaOperacion, btnCancelar_Click and
    ''' btnEliminar_Click are its only setters.
    ''' </summary>
    Public ReturnValue As String = ""
    Public Image As Image
    Public Color As Color
    ''' <summary>
    ''' nColor1 and nColor2 are the two alternating backgrounds given to visible grid buttons by the
    ''' three fill methods.
    ''' </summary>
    Public nColor1 As Color
    Public nColor2 As Color
    Public nColor3 As Color
    Public nColor4 As Color
    Public nColor5 As Color
    Public nColor6 As Color
    Public dtClasificacion As DataTable
    Public dtSubClasificacion As DataTable
    Public dtPlatillos As DataTable
    ''' <summary>
    ''' Filled when a dish button is clicked by splitting its caption on ":", so element 0 holds the
    ''' padded id with a trailing space, e.g. "000042 ".
    ''' </summary>
    Public idPlatillo() As String
    ''' <summary>
    ''' A single toggle shared by all three fill methods, so the color alternation carries over
    ''' between grids and between refills instead of restarting at nColor1.
    ''' </summary>
    Public nCambio As Integer = 0
    ''' <summary>
    ''' Offset of the classification grid: button n shows row n - var, so the starting value 1 puts
    ''' row 0 on button 1.
    ''' </summary>
    Public var As Integer = 0
    Public varSub As Integer = 0
    Public varPlat As Integer = 0
    ''' <summary>
    ''' Zero-pads dish ids to six digits for button captions, e.g. id 42 becomes "000042".
    ''' </summary>
    Public fmt As String = "000000.##"

    ''' <summary>
    ''' ShowDialog blocks until Close is called, so ReturnValue is final when Main returns.
    ''' </summary>
    Public Sub Main()
        InitializeComponent()
        ShowDialog()
    End Sub


    Private Sub Form8_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        Me.Text = "Componentes"
        sql.SetConnection(ConnectionString)
        Dim tipo As String

        Try
            Dim ctrl As Button
            Dim ctrSubPlat As Integer
            dtClasificacion = Nothing
            ' Looks up the fixed sets btnClasificacion1-8, btnSubClasif1-6 and btnPlatillo1-10 by
            ' name. A missing name gives Nothing, and the resulting exception skips the rest of
            ' Load into the catch.
            For ctrCla = 1 To 8
                Me.Controls("btnClasificacion" & ctrCla).Visible = False
            Next

            For ctrSubClasif As Integer = 1 To 6
                Me.Controls("btnSubClasif" & ctrSubClasif).Visible = False
            Next

            For ctrSubPlat = 1 To 10
                Me.Controls("btnPlatillo" & ctrSubPlat).Visible = False
            Next


            ' Only direct children of the form are scanned, so a grid button placed inside a
            ' container would not get a click handler.
            For Each item In Controls
                If TypeOf item Is Button Then
                    ctrl = DirectCast(item, Button)

                    If ctrl.Name.StartsWith("btnClasificacion") Then
                        AddHandler ctrl.Click, AddressOf Boton_Click
                    End If

                    If ctrl.Name.StartsWith("btnSubClasif") Then
                        AddHandler ctrl.Click, AddressOf Boton2_Click
                    End If

                    If ctrl.Name.StartsWith("btnPlatillo") Then
                        AddHandler ctrl.Click, AddressOf Boton3_Click
                    End If

                End If
            Next

            ' Image.FromFile throws if an icon is missing under AppPath, which aborts the rest of
            ' Load, including the initial grid fill.
            btnArriba.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnup2.png")
            btnArriba.Text = ""
            btnAbajo.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btndown2.png")
            btnAbajo.Text = ""

            btnProductoArriba.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnup2.png")
            btnProductoArriba.Text = ""

            btnProductoAbajo.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btndown2.png")
            btnProductoAbajo.Text = ""


            btnLeft.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnleft.png")
            btnLeft.Text = ""
            btnRigth.Image = Image.FromFile(AppPath & "/images/iconsRestaurant/btnright.png")
            btnRigth.Text = ""

            btnEliminar.BackColor = Color.FromArgb(205, 97, 85)
            btnEliminar.ForeColor = Color.FromArgb(251, 251, 251)

            btnAceptar.BackColor = Color.FromArgb(0, 177, 105)
            btnAceptar.ForeColor = Color.FromArgb(251, 251, 251)

            btnCancelar.BackColor = Color.FromArgb(204, 142, 53)
            btnCancelar.ForeColor = Color.FromArgb(251, 251, 251)

            btnAceptar.BackColor = Color.FromArgb(0, 177, 105)
            btnAceptar.ForeColor = Color.FromArgb(251, 251, 251)

            nColor1 = Color.FromArgb(229, 152, 102)
            nColor2 = Color.FromArgb(166, 143, 124)
            nColor3 = Color.FromArgb(255, 255, 200)
            nColor4 = Color.FromArgb(200, 255, 255)
            nColor5 = Color.FromArgb(255, 200, 150)
            nColor6 = Color.FromArgb(150, 200, 255)

            Dim mostrarGeneral As String = ObtieneParametro("R_MOSTRARTODO")

            ' Any value other than "Componente" or "Opción" is read as "key:text". The key gets a
            ' "P" prefix to match r_menu.articulo; for example "15: Tacos" looks up 'P15' and
            ' prefills the three text boxes and the title.
            tipo = ObtieneParametro("R_COMPONENT")
            dtClasificacion = sql.SQLTable("SELECT * FROM r_clasificacion WHERE incluirencarta = 0 ORDER BY clasificacion")

            If tipo <> "Componente" And tipo <> "Opción" Then
                Dim partes() As String = Split(tipo, ":")
                Dim dtMenu = sql.SQLTable("SELECT * FROM r_menu WHERE articulo = 'P" & Replace(partes(0).Trim, "'", "''") & "' ")
                If dtMenu.Rows.Count > 0 Then
                    txtClasificacion.Text = dtMenu.Rows(0)("clasificacion")
                    txtSubClasificacion.Text = dtMenu.Rows(0)("subclasificacion")
                    txtPlatillo.Text = dtMenu.Rows(0)("descripcion1")
                    Me.Text = dtMenu.Rows(0)("descripcion1")
                End If
            End If

            dtSubClasificacion = Nothing

            ' The text boxes are filled only through the buttons, so their contents always come
            ' from grid captions or the R_COMPONENT lookup.
            txtClasificacion.Enabled = False
            txtSubClasificacion.Enabled = False
            txtPlatillo.Enabled = False

            For bfont = 1 To 8
                Me.Controls("btnClasificacion" & bfont).Font = New Font("Microsoft Sans Serif", 9, FontStyle.Bold, GraphicsUnit.Point, CType(0, Byte))
            Next

            ' An empty step resets the classification offset to 1 before filling.
            Call llenaBotones("")
        Catch ex As Exception
            logErrorFile("Error Form: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' All three handlers forward the clicked button's caption, and the second argument tells
    ''' llenartxtClasi which level was clicked.
    ''' </summary>
    Private Sub Boton_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ctrl As Button
        ctrl = DirectCast(sender, Button)
        Call llenartxtClasi(ctrl.Text, "Clasi")
    End Sub

    Private Sub Boton2_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ctrl As Button
        ctrl = DirectCast(sender, Button)
        Call llenartxtClasi(ctrl.Text, "Sub")
    End Sub

    Private Sub Boton3_Click(ByVal sender As Object, ByVal e As EventArgs)
        Dim ctrl As Button
        ctrl = DirectCast(sender, Button)
        Call llenartxtClasi(ctrl.Text, "Plat")
    End Sub

    ''' <summary>
    ''' Type selects the level. "Clasi" clears both lower levels and loads subclassifications, "Sub"
    ''' clears the dish level and loads dishes for the classification already in txtClasificacion,
    ''' and "Plat" only records the choice.
    ''' </summary>
    Public Sub llenartxtClasi(ByVal controlCaption As String, Type As String)

        If Type = "Clasi" Then
            Dim platdt = sql.SQLTable("SELECT * FROM r_clasificacion WHERE clasificacion = '" & Replace(controlCaption, "'", "''") & "'", ConnectionString)
            txtClasificacion.Text = controlCaption
            txtSubClasificacion.Text = ""

            For ctrSubPlat = 1 To 6
                Me.Controls("btnSubClasif" & ctrSubPlat).Visible = False
            Next

            For ctrPlat = 1 To 10
                Me.Controls("btnPlatillo" & ctrPlat).Visible = False
            Next

            txtPlatillo.Text = ""
            dtSubClasificacion = sql.SQLTable("SELECT * FROM r_subclasificacion WHERE clasificacion = '" & Replace(controlCaption, "'", "''") & "' ORDER BY clasificacion", ConnectionString)
            Call llenaBotonesSubClasif("")
        ElseIf Type = "Sub" Then
            txtSubClasificacion.Text = controlCaption
            For ctrPlat = 1 To 10
                Me.Controls("btnPlatillo" & ctrPlat).Visible = False
            Next
            txtPlatillo.Text = ""
            ' Filters on both text boxes, so it relies on a classification having been picked
            ' first, whether by a click or by the R_COMPONENT prefill.
            dtPlatillos = sql.SQLTable("SELECT * FROM r_menu WHERE clasificacion = '" & Replace(txtClasificacion.Text, "'", "''") & "' AND subclasificacion = '" & Replace(txtSubClasificacion.Text, "'", "''") & "' ORDER BY clasificacion", ConnectionString)
            Call llenaBotonesPlatillos("")
        ElseIf Type = "Plat" Then
            txtPlatillo.Text = controlCaption
            idPlatillo = Split(controlCaption, ":")
        End If
    End Sub

    Private Sub btnAceptar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnAceptar.Click
        Call finalizaOperacion()
    End Sub

    ''' <summary>
    ''' Closing without a dish is refused, so Aceptar never returns an empty ReturnValue; an empty
    ''' value comes only from Cancelar.
    ''' </summary>
    Private Sub finalizaOperacion()
        If txtPlatillo.Text = "" Then
            Call MyMessage("Es necesario que indique el platillo")
        Else
            Me.ReturnValue = txtPlatillo.Text
            Me.Close()
        End If

    End Sub

    Private Sub btnCancelar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnCancelar.Click
        ReturnValue = ""
        Me.Close()
    End Sub

    Private Sub btnEliminar_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles btnEliminar.Click

        Dim answer = MessageBox.Show("¿Desea eliminar la la seleccion anterior?", "Pregunta", MessageBoxButtons.YesNo, MessageBoxIcon.Question)
        If answer = Windows.Forms.DialogResult.Yes Then
            ' "DEL" is a sentinel the caller can tell apart from any dish caption, since a dish
            ' caption always contains " : ".
            ReturnValue = "DEL"
            Me.Close()
        End If

    End Sub

    'Clasificación
    Private Sub btnArriba_Click(sender As Object, e As EventArgs) Handles btnArriba.Click
        Call llenaBotones("up")
    End Sub

    Private Sub btnAbajo_Click(sender As Object, e As EventArgs) Handles btnAbajo.Click
        Call llenaBotones("down")
    End Sub

    'Platillos
    Private Sub btnLeft_Click(sender As Object, e As EventArgs) Handles btnLeft.Click
        ' If the classification came from the R_COMPONENT prefill, no subclassification table has
        ' been loaded, so llenaBotonesSubClasif fails on Nothing and only logs the error.
        If txtClasificacion.Text = "" Then
            Call MyMessage("Es necesario que indique la clasificación del menú")
        Else
            Call llenaBotonesSubClasif("left")
        End If
    End Sub

    Private Sub btnRigth_Click(sender As Object, e As EventArgs) Handles btnRigth.Click
        If txtClasificacion.Text = "" Then
            MyMessage("Es necesario que indique la clasificación del menú")
        Else
            Call llenaBotonesSubClasif("rigth")
        End If
    End Sub

    Private Sub btnProductoArriba_Click(sender As Object, e As EventArgs) Handles btnProductoArriba.Click
        If txtClasificacion.Text = "" Then
            Call MyMessage("Es necesario que indique la clasificación del menú")
        Else
            ' Before any subclassification click dtPlatillos is Nothing, and llenaBotonesPlatillos
            ' swallows the resulting exception without logging.
            Call llenaBotonesPlatillos("up")
        End If
    End Sub

    Private Sub btnProductoAbajo_Click(sender As Object, e As EventArgs) Handles btnProductoAbajo.Click
        If txtClasificacion.Text = "" Then
            MyMessage("Es necesario que indique la clasificación del menú")
        Else
            Call llenaBotonesPlatillos("down")
        End If

    End Sub

    ''' <summary>
    ''' Steps "" resets the offset, "up" raises it and "down" lowers it, with no clamping. With 3
    ''' rows and var = 1, buttons 1-3 show rows 0-2 and 4-8 are hidden; after "up" (var = 2) button
    ''' 1 is hidden and buttons 2-4 show rows 0-2.
    ''' </summary>
    Private Sub llenaBotones(ByVal steps As String)

        Try
            Dim varCont As Integer
            Dim varPos As Integer

            ' An empty table leaves every button hidden, as Load set them, and the offset is left
            ' unchanged.
            If dtClasificacion.Rows.Count = 0 Then
                Exit Sub
            End If


            If steps = "" Then
                var = 1
            End If

            If steps = "up" Then
                var = var + 1
            End If

            If steps = "down" Then
                var = var - 1
            End If

            For varCont = 1 To 8
                varPos = varCont - var
                ' The position must be a valid row index; any button whose position falls outside
                ' the table is hidden, so repeated paging can hide the whole grid.
                If (varPos) < dtClasificacion.Rows.Count And varPos >= 0 Then

                    If nCambio = 0 Then
                        Me.Controls("btnClasificacion" & varCont).BackColor = nColor1
                        nCambio = 1
                    Else
                        Me.Controls("btnClasificacion" & varCont).BackColor = nColor2
                        nCambio = 0
                    End If


                    Me.Controls("btnClasificacion" & varCont).Text = dtClasificacion.Rows((varCont - var))("clasificacion")
                    Me.Controls("btnClasificacion" & varCont).Visible = True
                Else
                    Me.Controls("btnClasificacion" & varCont).Visible = False
                End If

            Next
        Catch ex As Exception
            logErrorFile("Error: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Works like llenaBotones over ten buttons with offset varPlat. An exception anywhere,
    ''' including a Nothing table or an id that cannot convert to Integer, is caught and ignored.
    ''' </summary>
    Public Sub llenaBotonesPlatillos(ByVal steps As String)
        Try
            Dim varCont As Integer
            Dim varPos As Integer
            Dim varClave As Integer = 0
            If dtPlatillos.Rows.Count = 0 Then
                Exit Sub
            End If

            If steps = "" Then
                varPlat = 1
            End If

            If steps = "up" Then
                varPlat = varPlat + 1
            End If

            If steps = "down" Then
                varPlat = varPlat - 1
            End If

            varPos = 0
            varClave = 0
            For varCont = 1 To 10
                varPos = varCont - varPlat
                If (varPos) < dtPlatillos.Rows.Count And varPos >= 0 Then

                    If nCambio = 0 Then
                        Me.Controls("btnPlatillo" & varCont).BackColor = nColor1
                        nCambio = 1
                    Else
                        Me.Controls("btnPlatillo" & varCont).BackColor = nColor2
                        nCambio = 0
                    End If

                    varClave = dtPlatillos.Rows((varCont - varPlat))("id")
                    ' The caption is "id : description", e.g. "000042 : Tacos". llenartxtClasi
                    ' splits this text on ":" into idPlatillo, and finalizaOperacion returns it
                    ' whole.
                    Me.Controls("btnPlatillo" & varCont).Text = "" & varClave.ToString(fmt) & " : " & dtPlatillos.Rows((varCont - varPlat))("descripcion1")
                    Me.Controls("btnPlatillo" & varCont).Visible = True
                Else
                    Me.Controls("btnPlatillo" & varCont).Visible = False
                End If

            Next
        Catch ex As Exception

        End Try

    End Sub


    ''' <summary>
    ''' Same paging scheme over six buttons with offset varSub: "left" raises the offset, shifting
    ''' items one slot right, and "rigth" lowers it.
    ''' </summary>
    Public Sub llenaBotonesSubClasif(ByVal steps As String)

        Try
            Dim varCont As Integer
            Dim varPos As Integer

            If dtSubClasificacion.Rows.Count = 0 Then
                Exit Sub
            End If


            If steps = "" Then
                varSub = 1
            End If

            If steps = "left" Then
                varSub = varSub + 1
            End If

            If steps = "rigth" Then
                varSub = varSub - 1
            End If


            For varCont = 1 To 6
                varPos = varCont - varSub
                If (varPos) < dtSubClasificacion.Rows.Count And varPos >= 0 Then

                    If nCambio = 0 Then
                        Me.Controls("btnSubClasif" & varCont).BackColor = nColor1
                        nCambio = 1
                    Else
                        Me.Controls("btnSubClasif" & varCont).BackColor = nColor2
                        nCambio = 0
                    End If

                    Me.Controls("btnSubClasif" & varCont).Text = dtSubClasificacion.Rows((varCont - varSub))("subclasificacion")
                    Me.Controls("btnSubClasif" & varCont).Visible = True
                Else
                    Me.Controls("btnSubClasif" & varCont).Visible = False
                End If

            Next
        Catch ex As Exception
            logErrorFile("Error: " & ex.ToString)
        End Try

    End Sub

    ''' <summary>
    ''' Returns "" when dato is Nothing, because the Trim call throws and the catch handles it.
    ''' </summary>
    Private Function cNull(ByVal dato As String) As String
        Try
            cNull = dato.Trim
        Catch
            cNull = ""
        End Try
    End Function

    ''' <summary>
    ''' The text is placed unescaped into a "?Name=value" string for the MENSAJE script, so a
    ''' message containing "?" or "=" would change how that string splits.
    ''' </summary>
    Private Sub MyMessage(ByVal mensaje As String)
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub

    ''' <summary>
    ''' Walks the string one "?name=value" pair at a time, comparing names without regard to case,
    ''' and returns "" if the name is absent. For "?A=1?B=2" and "B": name "A" fails, the string is
    ''' cut to "?B=2", "B" matches, and the text after "=" up to the next "?" gives "2".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String
        Dim Encontrado As Boolean
        Dim pi, i As Integer
        Dim Parametro As String
        Dim TempParam As String
        TempParam = MyParameters
        Encontrado = True
        ObtieneParametro = ""
        ' An empty parameter string returns "" at once.
        If MyParameters = "" Then Exit Function
        Do While Encontrado
            pi = TempParam.IndexOf("?")
            i = TempParam.IndexOf("=")
            If pi >= 0 And i >= 0 Then
                ' Mid with length i - 1 yields the full name only while the working string starts
                ' with "?", which each failed match restores by cutting at the next "?".
                Parametro = Mid(TempParam, pi + 2, i - 1)
                If UCase(Parametro) = UCase(strParametro) Then
                    Encontrado = False
                    pi = i + 2
                    TempParam = Mid(TempParam, pi)
                    i = TempParam.IndexOf("?")
                    If i >= 0 Then TempParam = Mid(TempParam, 1, i)
                Else
                    TempParam = Mid(TempParam, i + 2)
                    pi = TempParam.IndexOf("?")
                    i = TempParam.IndexOf("=")
                    If pi >= 0 And i >= 0 Then
                        TempParam = Mid(TempParam, pi + 1)
                    Else
                        Encontrado = False
                        TempParam = ""
                    End If
                End If
            Else
                Encontrado = False
                TempParam = ""
            End If
        Loop
        Return TempParam
    End Function
    ''' <summary>
    ''' The Uid, Estacion and MyParameters parameters shadow the form fields of the same names, so
    ''' RunAssembly receives the caller's values; AppPath and both connection strings are taken from
    ''' the form.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try

            Dim dtScritps As DataTable
            Dim sqlcrsp As New SQLCloudV24.SQLCloudTools

            dtScritps = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", Me.scriptsConnectionString)
            ' An unknown procedure name returns "" rather than an error text.
            If dtScritps Is Nothing OrElse dtScritps.Rows.Count = 0 Then
                Return ""
            End If

            ' Caller references and the stored ones are joined by ";", with {app} replaced by
            ' AppPath, e.g. "a.dll" plus "{app}/b.dll" gives "a.dll;<AppPath>/b.dll".
            If Referencias <> "" Then
                Referencias &= ";" & Replace(dtScritps.Rows(0)("referencias").ToString, "{app}", AppPath)
            Else
                Referencias &= "" & Replace(dtScritps.Rows(0)("referencias").ToString, "{app}", AppPath)
            End If

            ' RunAssembly's own result only goes to the console. The value handed back comes from
            ' getReturnValue on the same SQLCloudTools instance.
            Console.WriteLine(sqlcrsp.RunAssembly(dtScritps.Rows(0)("codigo").ToString, Procedimiento, CDate(dtScritps.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, Me.AppPath, Me.ConnectionString, CompileOnMemory, MyParameters, Nothing, "", Me.scriptsConnectionString))
            Return sqlcrsp.getReturnValue
        Catch ex As Exception
            ' Failures come back as text instead of an exception, so callers cannot tell an error
            ' from a script result by type alone.
            Return "Error: " & ex.Message & vbNewLine & vbNewLine & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    ''' <summary>
    ''' Appends a timestamped line to a per-day file named with a yyyyMMdd stamp under AppPath.
    ''' Write failures are ignored, and the text is still written to the console.
    ''' </summary>
    Public Sub logErrorFile(ByVal sData As String)
        sData &= vbNewLine
        Dim path = String.Format("{0}\Log MENUCOMPONEN{1:yyyyMMdd}.txt", Me.AppPath, Now)
        Try : File.AppendAllText(path, Now.ToString & " --- " & sData)
        Catch : End Try
        Console.Write(sData)
    End Sub

End Class
