' Shows a modal form where the free-text notes of one order record are read, edited and saved back
' to SQL Server. On load it takes the order id from the "?Name=value" string in MyParameters. It
' builds the text from r_seleccioncomensal notes or from r_comandas observaciones, and the save
' button writes the edited text to both tables. ConnectionString and MyParameters must be set
' before Main, because Load reads them and fills estado, contenido and nIdCommanda for the save
' path. Helpers also run stored scripts from a second database and append to a daily log file.
Imports System.Data
Imports System.Data.SqlClient
Imports System.IO
Imports System.IO.File


Public Class MainClass
    Inherits System.Windows.Forms.Form

    'Para conexión a SERVER
    Public scriptsConnectionString As String
    'Para conexión BD
    Public ConnectionString As String = ""

    'Herramientas SQL
    Public sql As SQLCloudV24.SQLServerTools = New SQLCloudV24.SQLServerTools
    Public sq As SQLCloudV24.SQLCloud = New SQLCloudV24.SQLCloud
    Public gf As SQLCloudV24.GlobalFunctions = New SQLCloudV24.GlobalFunctions


    'Parámetros Delta
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    Public ReturnValue As String = ""
    Public MyParameters As String = ""

    ''' <summary>
    ''' Load sets this to "UPDATE" when the loaded text is not blank and to "INSERT" otherwise; the
    ''' save button uses it to choose how to write the r_seleccioncomensal row.
    ''' </summary>
    Public estado As String = ""
    Public nId As Integer = 0
    ''' <summary>
    ''' Set from the R_IDPLATILLOCOMANDA parameter at load; it keys every read and write on both
    ''' tables.
    ''' </summary>
    Public nIdCommanda As Integer = 0
    Public contenido As String = ""


    ''' <summary>
    ''' Blocks in ShowDialog until the form closes, so ReturnValue is final once Main returns.
    ''' </summary>
    Public Sub Main()

        InitializeComponent()
        ShowDialog()


    End Sub

    ''' <summary>
    ''' Load attaches this to each top-level button, and it branches on the button's Name, so
    ''' renaming a button changes what it does.
    ''' </summary>
    Private Sub Boton_Click(sender As Object, e As EventArgs)

        Dim bBoton As Button = CType(sender, Button)
        Dim resultado As String = ""
        Dim sOp As String = bBoton.Name
        Select Case sOp

            Case "btnCambiar"


                ' Saving is skipped only when both the loaded text and the trimmed editor text are
                ' empty, so clearing loaded notes still writes an empty value.
                If contenido <> "" Or Editor.Text.Trim <> "" Then

                    'Limpiamos el objeto
                    sql.Reset()

                    'insertamos o actualizamos los datos.

                    If estado = "UPDATE" Then
                        sql.CreateUpdate("r_seleccioncomensal", "id_comanda ='" & nIdCommanda & "'")

                    Else
                        ' The insert puts the order id in both idComanda2 and id_comanda, so the
                        ' row matches either condition of the load query.
                        sql.CreateInsert("r_seleccioncomensal")
                        sql.AddField("idComanda2", nIdCommanda)
                        sql.AddField("id_comanda", nIdCommanda)

                    End If

                    sql.AddField("actualizado", 1)
                    ' The builder writes notas as empty; the real text is written by the separate
                    ' statement below, and only after Exec returns exactly "Ok.".
                    sql.AddField("notas", "")

                    resultado = sql.Exec()


                    ' The editor text is embedded with each single quote doubled, so "chef's" is
                    ' sent as 'chef''s'.
                    If resultado = "Ok." Then

                        'Ahora insertamos los datos.  
                        Console.WriteLine(sql.SQLExec("UPDATE r_seleccioncomensal SET notas = '" & Editor.Text.Trim.Replace("'", "''") & "' WHERE id_comanda ='" & CStr(nIdCommanda) & "'"))

                    End If

                End If

                If contenido <> "" Or Editor.Text.Trim <> "" Then

                    'Limpiamos el objeto
                    sql.Reset()

                    ' The same two-step write is repeated on r_comandas; setting actualizado to 1
                    ' makes the next load show observaciones instead of rebuilding the text from
                    ' notes.
                    sql.CreateUpdate("r_comandas", "id ='" & nIdCommanda & "'")

                    sql.AddField("observaciones", "")
                    sql.AddField("actualizado", 1)


                    resultado = sql.Exec()


                    If resultado = "Ok." Then

                        'Ahora insertamos los datos.  
                        Console.WriteLine(sql.SQLExec("UPDATE r_comandas SET observaciones = '" & Editor.Text.Trim.Replace("'", "''") & "' WHERE id ='" & CStr(nIdCommanda) & "'"))

                    End If

                End If

                'Vuelve a la forma manteniendo el valor de retorno
                ReturnValue = bBoton.Name
                ' "btnCambiar" is returned even when nothing was saved.
                Me.Close()


            ' Buttons whose names start with btnEliminar or btnSalir close the form and return
            ' their full name; any other button does nothing here.
            Case Else

                'Esta opción sirve en pantalla táctil para eliminar el registro de la mesa
                'Se devuelve el nombre del botón al evento para que se decida que hacer.
                If bBoton.Name.StartsWith("btnEliminar") Then

                    ReturnValue = bBoton.Name
                    Me.Close()

                End If

                If bBoton.Name.StartsWith("btnSalir") Then

                    ReturnValue = bBoton.Name
                    Me.Close()

                End If

        End Select


    End Sub

    Public Sub actualizaBD()

        ' The column is added only when sys.columns shows it missing, so repeated calls change
        ' nothing; the insert and the load query both use idComanda2.
        Console.WriteLine(sql.Execute("If Not EXISTS ( Select * FROM sys.columns WHERE Name = N'idComanda2' And Object_ID = Object_ID(N'r_seleccioncomensal') ) BEGIN ALTER TABLE r_seleccioncomensal ADD idComanda2 INT; End"))

    End Sub

    ''' <summary>
    ''' Must run before any save, because it sets the connection on sql and fills nIdCommanda,
    ''' contenido and estado.
    ''' </summary>
    Private Sub R_OPCIONESPLATILLO_Load(sender As Object, e As EventArgs) Handles MyBase.Load

        'Esta es la conexion para la BD que necesita este DELTA
        sql.SetConnection(ConnectionString)

        Me.Text = "Opciones del platillo"


        btnCambiar.BackColor = System.Drawing.Color.FromArgb(0, 206, 201)
        btnEliminar.BackColor = System.Drawing.Color.FromArgb(220, 118, 51)
        btnSalir.BackColor = System.Drawing.Color.FromArgb(205, 97, 85)


        'Leemos todos los controles forma
        Dim obj As Object
        ' Only direct children of the form are scanned, so buttons inside containers get no
        ' Boton_Click handler.
        For Each obj In Me.Controls
            If TypeOf obj Is Button Then
                Dim btnControl As Button = CType(obj, Button)
                'agregamos el evento a cada control.
                AddHandler btnControl.Click, AddressOf Boton_Click
            End If
        Next


        nIdCommanda = Convert.ToInt32(gf.Val2(ObtieneParametro("R_IDPLATILLOCOMANDA")))


        'Leemos las notas insertadas para notas.
        Dim dt As DataTable

        Dim resulNota As String = ""
        Dim resulObser As String = ""
        Dim n As Integer

        ' In SQL AND binds before OR, so a row matching idcomanda2 is returned whatever its
        ' seleccion, while a row matching only id_comanda needs a non-empty seleccion.
        dt = sql.SQLTable("SELECT seleccion, notas FROM r_seleccioncomensal WHERE idcomanda2 = '" & CStr(nIdCommanda) & "' OR id_comanda = '" & CStr(nIdCommanda) & "' AND (seleccion <> '') ")
        n = 0

        If dt.Rows.Count > 0 Then

            For Each dr As DataRow In dt.Rows

                ' A row with a selection adds "prefix: notes", using the text before the first
                ' colon; seleccion "Term:rare" with notas "no salt" gives "Term: no salt". A
                ' selection with no colon, or one starting with a colon, adds nothing.
                If cNull(dr("seleccion").ToString) <> "" Then

                    n = dr("seleccion").IndexOf(":"c)
                    If n > 0 Then
                        resulNota = resulNota & dr("seleccion").Substring(0, n) & ": " & dr("notas").ToString & vbCrLf
                    End If

                Else
                    resulNota = resulNota & dr("notas").ToString & vbCrLf
                End If

            Next

        End If

        ' Only the first order row is used; with no row, resulObser stays empty and contenido
        ' keeps its previous value.
        dt = sql.SQLTable("SELECT actualizado, observaciones FROM r_comandas WHERE id = " & CStr(nIdCommanda))
        If dt.Rows.Count > 0 Then
            resulObser = dt.Rows(0)("observaciones").ToString
        End If

        Console.WriteLine("Observaciones: " & resulObser)
        Console.WriteLine("Notas: " & resulNota)

        If dt.Rows.Count > 0 Then

            ' The save path sets actualizado to 1, so after a save the stored observaciones are
            ' shown; otherwise the text rebuilt from the selection notes is offered.
            If dt.Rows(0)("actualizado") = 1 Then
                contenido = resulObser
            Else
                contenido = resulNota
            End If

        End If

        Console.WriteLine("Contenido: " & contenido)

        Editor.Text = contenido

        If Editor.Text.Trim <> "" Then
            estado = "UPDATE"
        Else
            estado = "INSERT"
        End If

        Editor.TabIndex = 0


    End Sub

    Private Sub R_OPCIONESPLATILLO_Activated(sender As Object, e As EventArgs) Handles MyBase.Activated


        ' Focus passes through txtFields0 to Editor, and txtFields0 is then hidden, so the caret
        ' is in Editor each time the form is activated.
        txtFields0.Focus()
        Editor.Focus()
        txtFields0.Visible = False

    End Sub

    ''' <summary>
    ''' Boton_Click is also attached to btnEliminar at load, and that handler sets ReturnValue.
    ''' </summary>
    Private Sub btnEliminar_Click(sender As Object, e As EventArgs) Handles btnEliminar.Click

        Me.Close()


    End Sub

    ''' <summary>
    ''' Returns "" when dato is Nothing, because calling ToString on Nothing raises an exception
    ''' that the Catch turns into "".
    ''' </summary>
    Private Function cNull(dato As String) As String
        Try
            cNull = dato.ToString.Trim
        Catch
            cNull = ""
        End Try
    End Function

    ''' <summary>
    ''' Returns "" when MyParameters is empty or the name is absent; the value of the last parameter
    ''' runs to the end of the string.
    ''' </summary>
    Public Function ObtieneParametro(strParametro As String) As String

        'Devuelve el parámetro delta dado
        Dim nPos2 As Integer
        Dim nPos1 As Integer
        Dim st As String
        Dim BUsca As Boolean
        st = MyParameters
        BUsca = True
        ObtieneParametro = ""
        If MyParameters = "" Then
            Exit Function
        End If
        While BUsca
            nPos1 = st.IndexOf("?")
            nPos2 = st.IndexOf("=")
            If nPos1 >= 0 And nPos2 >= 0 Then
                ' Parameters have the form "?Name=value?Name2=value2". For
                ' "?R_IDPLATILLOCOMANDA=15?X=1", nPos1=0 and nPos2=20, so Mid(st, 2, 19) gives the
                ' name. The value "15" is cut at the next "?". Names are compared without regard
                ' to case.
                Dim p = Mid(st, nPos1 + 2, nPos2 - 1)
                If UCase(p) = UCase(strParametro) Then
                    BUsca = False
                    nPos1 = nPos2 + 2
                    st = Mid(st, nPos1)
                    nPos2 = st.IndexOf("?")
                    If nPos2 >= 0 Then
                        st = Mid(st, 1, nPos2)
                    End If
                Else
                    ' On no match, st is cut past the "=" and then moved to the next "?". Looking
                    ' for R_IDPLATILLOCOMANDA in "?X=1?R_IDPLATILLOCOMANDA=15", st becomes
                    ' "1?R_IDPLATILLOCOMANDA=15" and then "?R_IDPLATILLOCOMANDA=15", which matches
                    ' on the next pass.
                    st = Mid(st, nPos2 + 2)
                    nPos1 = st.IndexOf("?")
                    nPos2 = st.IndexOf("=")
                    If nPos1 >= 0 And nPos2 >= 0 Then
                        st = Mid(st, nPos1 + 1)
                    Else
                        BUsca = False
                        st = ""
                    End If
                End If
            Else
                BUsca = False
                st = ""
            End If
        End While
        ObtieneParametro = st
    End Function

    ''' <summary>
    ''' Val keeps the leading number ("12abc" gives 12), and Integer.Parse then needs a whole
    ''' number, so "3.7" fails; a failure shows the exception in a message box and returns 0.
    ''' </summary>
    Public Function Val3(s As Object) As Integer

        Try
            Val3 = Integer.Parse(Val(s))
        Catch ex As Exception
            MsgBox(ex.ToString)
            Val3 = 0
        End Try

    End Function

    ''' <summary>
    ''' Pads with spaces only when the string is shorter, so ("ab", 5) gives "ab   " and longer
    ''' strings come back uncut.
    ''' </summary>
    Public Function PadR(cadena As String, longitud As Integer) As String

        If Len(cadena) >= longitud Then
            Return cadena
        End If

        Return cadena.PadRight(longitud)
    End Function


    Private Sub MyMessage(mensaje As String)
        ' The message is passed to the MENSAJE script in the same "?Name=value" layout that
        ' ObtieneParametro reads.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
    End Sub

    ''' <summary>
    ''' Uid, Estacion and MyParameters here shadow the fields of the same names, so the passed
    ''' values reach the script, while AppPath and ConnectionString come from the form.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try

            Dim dtCode As DataTable
            Dim sc As SQLCloudV24.SQLCloudTools = New SQLCloudV24.SQLCloudTools
            'SQL Server:
            dtCode = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Strings.Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            ' The script is looked up by name in formatosdelta through scriptsConnectionString; no
            ' table or no row returns "" without running anything.
            If dtCode Is Nothing OrElse dtCode.Rows.Count = 0 Then
                Return ""
            Else
                'Asignamos los archivos de referencia necesarios
                If Referencias <> "" Then
                    ' Stored references get "{app}" replaced by AppPath and are joined after the
                    ' caller's references with ";".
                    Referencias &= ";" & Strings.Replace(dtCode.Rows(0)("referencias").ToString, "{app}", AppPath)
                Else
                    Referencias = "" & Strings.Replace(dtCode.Rows(0)("referencias").ToString, "{app}", AppPath)
                End If
                ' The run's output only goes to the console; the caller receives getReturnValue.
                Console.WriteLine(sc.RunAssembly(dtCode.Rows(0)("codigo").ToString, Procedimiento, CDate(dtCode.Rows(0)("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))
                Return sc.getReturnValue
            End If
        Catch ex As Exception
            ' Any exception, including a failed CDate on usufecha, comes back as text starting
            ' with "Error: " instead of being raised.
            Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function


    Public Sub logErrorFile(ByVal sData As String)

        sData &= vbCrLf
        ' The date in the file name starts a new file each day, and each entry is prefixed with
        ' the current time and " --- ".
        Dim strErrorFile As String = String.Format("{0}\Log MESAS{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' A failed write is ignored, and the text reaches the console either way.
            File.AppendAllText(strErrorFile, Now.ToString & " --- " & sData)
        Catch
            ' No hacemos nada...
        End Try
        Console.Write(sData)
    End Sub


End Class
