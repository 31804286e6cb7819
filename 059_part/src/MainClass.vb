''' <summary>
''' Lets the user pick, for up to five component rows of one r_comandas record, one of up to three
''' options plus a free-text note, and saves those picks to r_seleccioncomensal. The load handler
''' reads the record and menu ids from the "?Name=Value" string in MyParameters. It shows one row of
''' controls per matching r_componentes row and puts earlier picks back. Every top-level button
''' click goes through one handler that copies the clicked option into its row, asks for a note, or
''' starts the save. Controls are reached by composed names such as "btnOpcion" &amp; row &amp;
''' slot, so rows 1 to 5 and slots 1 to 3 must exist under those names.
''' </summary>
Public Class MainClass
Inherits Form

    ''' <summary>
    ''' Data connection that the load handler gives to sql and EjecutaNetScript passes to scripts;
    ''' it must be set before the form loads.
    ''' </summary>
    Public ConnectionString As String = ""
    Public sql As New SQLCloudV24.SQLServerTools
    Public sq As New SQLCloudV24.SQLCloud
    Public gf As New SQLCloudV24.GlobalFunctions
    ''' <summary>
    ''' Folder that replaces "{app}" in script references and holds the daily log file.
    ''' </summary>
    Public AppPath As String = ""
    Public Uid As String = ""
    Public Estacion As String = ""
    ''' <summary>
    ''' Parameter string in the "?Name=Value?Name=Value" form that ObtieneParametro parses; the load
    ''' handler needs R_IDPLATILLOCOMANDA and R_PREFERENCIAS in it.
    ''' </summary>
    Public MyParameters As String = ""
    ''' <summary>
    ''' Set on load from R_PREFERENCIAS; used as id_menu in the r_componentes and
    ''' r_seleccioncomensal queries.
    ''' </summary>
    Public nPlatillo As Integer = 0
    ''' <summary>
    ''' Set on load from R_IDPLATILLOCOMANDA; it is the r_comandas id and the id_comanda of saved
    ''' picks.
    ''' </summary>
    Public idPlatillo As Integer = 0
    Public id_Menu As Integer = 0

    ''' <summary>
    ''' Connection to the formatosdelta table that EjecutaNetScript reads scripts from, kept apart
    ''' from ConnectionString.
    ''' </summary>
    Public scriptsConnectionString As String

    ''' <summary>
    ''' Shows the form modally, so this call returns only after salvaDatos or the user closes it.
    ''' </summary>
    Sub Main()

        InitializeComponent()
        Me.ShowDialog()

    End Sub

    ''' <summary>
    ''' The load handler attaches this to every top-level button; the button name alone decides the
    ''' row and the action.
    ''' </summary>
    Private Sub Boton_Click(ByVal sender As Object, ByVal e As System.EventArgs)
        Dim btn As Button
        btn = sender
        Select Case btn.Name
            Case "btnComponente1", "btnOpcion11", "btnOpcion12", "btnOpcion13"
                ' The caption and colour both move into the row's text box; the load handler
                ' disables these boxes, so the user can't type into them.
                Me.txtOpcion1.Text = btn.Text
                Me.txtOpcion1.BackColor = btn.BackColor
            Case "btnComponente2", "btnOpcion21", "btnOpcion22", "btnOpcion23"
                Me.txtOpcion2.Text = btn.Text
                Me.txtOpcion2.BackColor = btn.BackColor
            Case "btnComponente3", "btnOpcion31", "btnOpcion32", "btnOpcion33"
                Me.txtOpcion3.Text = btn.Text
                Me.txtOpcion3.BackColor = btn.BackColor
            Case "btnComponente4", "btnOpcion41", "btnOpcion42", "btnOpcion43"
                Me.txtOpcion4.Text = btn.Text
                Me.txtOpcion4.BackColor = btn.BackColor
            Case "btnComponente5", "btnOpcion51", "btnOpcion52", "btnOpcion53"
                Me.txtOpcion5.Text = btn.Text
                Me.txtOpcion5.BackColor = btn.BackColor
            Case "btnNotas1", "btnNotas2", "btnNotas3", "btnNotas4", "btnNotas5"
                Dim n As String
                ' The note is kept as the button caption, which salvaDatos saves to the notas
                ' column.
                n = InputBox("Notas: ", "SolbeRix")
                If n <> "" Then btn.Text = n
                ' InputBox returns "" on cancel, so cancelling keeps the current text. Entering only
                ' spaces puts the "Notas" caption back. That caption is then saved as the note.
                If Me.cNull(btn.Text) = "" Then btn.Text = "Notas"
            Case "btnAceptar"
                Me.salvaDatos()
        End Select

    End Sub

    ''' <summary>
    ''' Lays out the rows for menu nPlatillo and restores saved picks; each early return leaves
    ''' every control hidden except btnAceptar.
    ''' </summary>
    Private Sub R_PREFERENCIAS_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load

        sql.SetConnection(ConnectionString)
        Dim Indice As Boolean = True

        Me.txtOpcion1.Enabled = False
        Me.txtOpcion2.Enabled = False
        Me.txtOpcion3.Enabled = False
        Me.txtOpcion4.Enabled = False
        Me.txtOpcion5.Enabled = False
        Me.btnAceptar.BackColor = Color.FromArgb(0, 184, 148)

        ' Only direct children of the form get the handler; a button placed inside a container
        ' would not.
        For Each ctl In Me.Controls
            If TypeOf ctl Is Button Then
                With DirectCast(ctl, Button)
                    AddHandler .Click, AddressOf Boton_Click
                End With
            End If
        Next

        ' Hides every control and stripes them alternately; Indice ends True after an even control
        ' count and False after an odd one, which sets the colour of row 1 below.
        For n As Integer = 1 To Me.Controls.Count
            Me.Controls(n - 1).Visible = False
            If Indice Then
                Me.Controls(n - 1).BackColor = Color.FromArgb(100, 200, 100)
                Indice = False
            Else
                Me.Controls(n - 1).BackColor = Color.FromArgb(200, 255, 200)
                Indice = True
            End If
        Next

        Dim k As Integer = 0
        Dim i As Object
        ' Gives each row's component button, three option buttons and text box one shared colour,
        ' alternating by row and overwriting the striping above.
        For n As Integer = 1 To 5
            If Indice Then
                Me.Controls("btnComponente" & n).BackColor = Color.FromArgb(100, 200, 100)
                For k = 1 To 3
                    Me.Controls("btnOpcion" & n & k).BackColor = Color.FromArgb(100, 200, 100)
                Next
                Me.Controls("txtOpcion" & n).BackColor = Color.FromArgb(100, 200, 100)
                Indice = False
            Else
                Me.Controls("btnComponente" & n).BackColor = Color.FromArgb(200, 255, 200)
                For k = 1 To 3
                    Me.Controls("btnOpcion" & n & k).BackColor = Color.FromArgb(200, 255, 200)
                Next
                Me.Controls("txtOpcion" & n).BackColor = Color.FromArgb(200, 255, 200)
                Indice = True
            End If
        Next

        Me.btnAceptar.Visible = True
        Me.btnNotas1.BackColor = Color.FromArgb(255, 234, 167)
        Me.btnNotas2.BackColor = Color.FromArgb(255, 234, 167)
        Me.btnNotas3.BackColor = Color.FromArgb(255, 234, 167)
        Me.btnNotas4.BackColor = Color.FromArgb(255, 234, 167)
        Me.btnNotas5.BackColor = Color.FromArgb(255, 234, 167)

        idPlatillo = gf.Val2(ObtieneParametro("R_IDPLATILLOCOMANDA"))
        nPlatillo = gf.Val2(ObtieneParametro("R_PREFERENCIAS"))
        Dim dtPreferencias As DataTable
        ' Only components whose articulo starts with the character 0 are shown; their order in the
        ' result decides which screen row each takes.
        dtPreferencias = sql.SQLTable("SELECT * FROM r_componentes " _
                                          & "WHERE id_menu = " & nPlatillo & " AND articulo LIKE '0%'")
        'Pon en posición preferencias del producto
        If dtPreferencias.Rows.Count = 0 Then
            logErrorFile("dtPreferencias Vacio")
            Return
        End If

        Dim dtPlatillos As DataTable
        ' Only the existence of the r_comandas row is checked; none of its columns are read.
        dtPlatillos = sql.SQLTable("SELECT * FROM r_comandas " _
                                   & "WHERE id = '" & idPlatillo & "'")
        If dtPlatillos.Rows.Count = 0 Then
            logErrorFile("dtPlatillos Vacio")
            Return
        End If

        Dim dtRow As DataRow
        Dim dtSeleccionComensal As DataTable
        ' Earlier picks with a non-empty seleccion fill rows 1, 2, … by position in the query
        ' result, setting the notes caption and the text box.
        dtSeleccionComensal = sql.SQLTable("SELECT * FROM r_seleccioncomensal WHERE id_comanda = '" & idPlatillo _
                                           & "' AND id_menu = " & nPlatillo _
                                           & " AND (seleccion <> '') ")

        i = 0
        For Each dtRow In dtSeleccionComensal.Rows
            i += 1
            Me.Controls("btnNotas" & i).Text = dtRow("notas")
            Me.Controls("txtOpcion" & i).Text = dtRow("seleccion")

        Next

        Dim Contador As Integer = 0
        Dim x As Integer = 0

        Dim Row As DataRow

        ' Each component reveals the next screen row with its label, text box and notes button.
        For Each Row In dtPreferencias.Rows
            Contador += 1
            Me.Controls("btnComponente" & Contador).Visible = True
            Me.Controls("btnComponente" & Contador).Text = Row("articulo")
            Me.Controls("Label" & Contador).Visible = True
            Me.Controls("txtOpcion" & Contador).Visible = True
            Me.Controls("btnNotas" & Contador).Visible = True

            ' Values whose first six characters are "Opción" are empty slots and get no button, so
            ' real options pack to the left: "Opción 1", "Arroz", "Frijol" fill slots 1 and 2 and
            ' leave slot 3 hidden. Only opcion1 is trimmed.
            If Mid(Row("opcion1"), 1, 6) <> "Opción" Then
                x += 1
                Me.Controls("btnOpcion" & Contador & x).Visible = True
                Me.Controls("btnOpcion" & Contador & x).Text = Trim(Row("opcion1"))
            End If

            If Mid(Row("opcion2"), 1, 6) <> "Opción" Then
                x += 1
                Me.Controls("btnOpcion" & Contador & x).Visible = True
                Me.Controls("btnOpcion" & Contador & x).Text = Row("opcion2")
            End If

            If Mid(Row("opcion3"), 1, 6) <> "Opción" Then
                x += 1
                Me.Controls("btnOpcion" & Contador & x).Visible = True
                Me.Controls("btnOpcion" & Contador & x).Text = Row("opcion3")
            End If

            ' Resets the slot counter so the next component starts at slot 1.
            x = 0

        Next

    End Sub


    Sub salvaDatos()

        ' Only visible rows are required, checked from 1 to 5; the first empty one shows a message
        ' and stops before anything is written. Spaces alone count as filled, because clEmpty
        ' tests only for "".
        If Me.txtOpcion1.Visible Then
            If Me.clEmpty(Me.txtOpcion1.Text) Then
                MyMessage("Es necesario que indique la opción 1")
                Exit Sub
            End If
        End If
        If Me.txtOpcion2.Visible Then
            If Me.clEmpty(Me.txtOpcion2.Text) Then
                MyMessage("Es necesario que indique la opción 2")
                Exit Sub
            End If
        End If
        If Me.txtOpcion3.Visible Then
            If Me.clEmpty(Me.txtOpcion3.Text) Then
                MyMessage("Es necesario que indique la opción 3")
                Exit Sub
            End If
        End If
        If Me.txtOpcion4.Visible Then
            If Me.clEmpty(Me.txtOpcion4.Text) Then
                MyMessage("Es necesario que indique la opción 4")
                Exit Sub
            End If
        End If
        If Me.txtOpcion5.Visible Then
            If Me.clEmpty(Me.txtOpcion5.Text) Then
                MyMessage("Es necesario que indique la opción 5")
                Exit Sub
            End If
        End If

        Dim n As Integer

        Dim res As String

        ' Deleting first turns the save into a full replacement of this record's picks for the
        ' menu.
        Console.WriteLine("Eliminado: " & sql.SQLExec("DELETE FROM r_seleccioncomensal WHERE id_comanda = " & idPlatillo _
                                                      & " AND id_menu = " & nPlatillo))

        ' Inserts all five rows every time, hidden ones included, with whatever their controls
        ' hold; rows with an empty seleccion are later left out by the load query and the pass
        ' below.
        For n = 1 To 5
            sql.Reset()
            sql.CreateInsert("r_seleccioncomensal")
            sql.AddField("id_comanda", idPlatillo)
            sql.AddField("id_menu", nPlatillo)
            sql.AddField("componente", Me.Controls("btnComponente" & n).Text)
            sql.AddField("opcion1", Me.Controls("btnOpcion" & n & 1).Text)
            sql.AddField("opcion2", Me.Controls("btnOpcion" & n & 2).Text)
            sql.AddField("opcion3", Me.Controls("btnOpcion" & n & 3).Text)
            sql.AddField("seleccion", Me.Controls("txtOpcion" & n).Text)
            sql.AddField("notas", Me.Controls("btnNotas" & n).Text)
            sql.AddField("actualizado", 1)
            res = sql.Exec()
            ' Each insert that returns exactly "Ok." sets actualizado = 0 on the r_comandas row,
            ' while the inserted pick carries actualizado = 1.
            If res = "Ok." Then _
            Console.WriteLine(sql.SQLExec("UPDATE r_comandas SET actualizado = 0 " _
                                          & "WHERE id ='" & idPlatillo & "'"))
        Next

        Dim dtDts As DataTable

        'DataTable para continuar la secuencia de preferencias
        Dim dt2 As DataTable
        Dim row As DataRow

        ' Re-reads the saved picks that have a selection, to pass some of them on to
        ' preparaFormaDeOpciones by their id.
        dt2 = sql.SQLTable("SELECT * FROM r_seleccioncomensal " _
                           & "WHERE id_comanda = " & Me.idPlatillo _
                           & " AND id_menu = " & Me.nPlatillo _
                           & " AND (seleccion <> '')")

        'Verifica las selecciones de cada componente elegido
        For Each row In dt2.Rows
            ' The first six characters of seleccion with "P" in front are looked up in r_menu, so
            ' seleccion "123456 Sopa" is searched as articulo 'P123456'.
            dtDts = sql.SQLTable("SELECT * FROM r_menu WHERE articulo = 'P" & Mid(row("seleccion"), 1, 6) & "'")
            If dtDts.Rows.Count <> 0 Then
                preparaFormaDeOpciones(row("id"))
            End If
        Next

        ' Closing here ends the ShowDialog call in Main.
        Me.Close()

    End Sub

    ''' <summary>
    ''' The parameter shadows the nPlatillo field, so this query uses the id passed in, not the
    ''' form's menu id.
    ''' </summary>
    Sub preparaFormaDeOpciones(ByVal nPlatillo As Integer)

        Dim dtPreferencias As DataTable
        dtPreferencias = sql.SQLTable("SELECT * FROM r_componentes " _
                                          & "WHERE id_menu = " & nPlatillo & " AND articulo LIKE '0%'")
        'Si la tabla r_componentes está vacía
        If dtPreferencias.Rows.Count = 0 Then
            ' With no matching components the method ends at once.
            Exit Sub
        End If

        Dim k As Integer = 0

        ' COMPROBAMOS Si algún elemento está en blanco
        For i = 0 To dtPreferencias.Rows.Count - 1
            If Mid(dtPreferencias.Rows(i)("articulo"), 1, 6) <> "Componente" Then
                k += 1
            End If

            If Mid(dtPreferencias.Rows(i)("opcion1"), 1, 6) <> "Opción" Then
                k += 1
            End If

            If Mid(dtPreferencias.Rows(i)("opcion2"), 1, 6) <> "Opción" Then
                k += 1
            End If

            If Mid(dtPreferencias.Rows(i)("opcion3"), 1, 6) <> "Opción" Then
                k += 1
            End If
        Next

        If k = 0 Then Exit Sub

    End Sub

    ''' <summary>
    ''' Returns True for "" and, because Visual Basic string comparison treats Nothing as "", for
    ''' Nothing too; "  " returns False.
    ''' </summary>
    Private Function clEmpty(ByVal value As String) As Boolean
        If value = "" Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Nothing makes Trim throw, and the Catch turns that into "".
    ''' </summary>
    Private Function cNull(ByVal dato As String) As String

        Try
            Return dato.Trim
        Catch
            Return ""
        End Try

    End Function

    ''' <summary>
    ''' Returns the value of a named entry in MyParameters, matching the name without regard to
    ''' case; an absent name or an empty MyParameters gives "".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String

        Dim g As Integer
        Dim n As Integer
        Dim V As Boolean

        Dim Valor As String
        Dim Parametros As String

        Parametros = MyParameters

        V = True

        If MyParameters = "" Then Return ""

        While (V)
            g = Parametros.IndexOf("?")
            n = Parametros.IndexOf("=")
            If g >= 0 And n >= 0 Then
                ' The name runs from after "?" to before "=", which is exact only while the string
                ' starts with "?": for "?A=1?B=2", g is 0 and n is 2, so Mid(…, 2, 1) gives "A".
                ' MyParameters must start with "?", and the trimming below keeps that true on
                ' later passes.
                Valor = Mid(Parametros, g + 2, n - 1)
                If UCase(Valor) = UCase(strParametro) Then
                    V = False
                    ' On a match it keeps the text after "=" up to the next "?": for "?A=1?B=2"
                    ' and A, Mid from 4 gives "1?B=2", cut to "1".
                    g = n + 2
                    Parametros = Mid(Parametros, g)
                    n = Parametros.IndexOf("?")
                    If n >= 0 Then Parametros = Mid(Parametros, 1, n)
                Else
                    ' On a miss it skips past this "=" and then up to the next "?", so "?A=1?B=2"
                    ' becomes "?B=2" for the next pass; with no pair left the result is "".
                    Parametros = Mid(Parametros, n + 2)
                    g = Parametros.IndexOf("?")
                    n = Parametros.IndexOf("=")
                    If g >= 0 And n >= 0 Then
                        Parametros = Mid(Parametros, g + 1)
                    Else
                        V = False
                        Parametros = ""
                    End If
                End If
            Else
                V = False
                Parametros = ""
            End If
        End While

        Return Parametros
    End Function

    ''' <summary>
    ''' Val keeps the leading number and Int32.Parse reads that number's text, so "12abc" gives 12,
    ''' while "12.5" fails the parse, shows the exception in a message box and returns 0.
    ''' </summary>
    Public Function Val3(ByVal s As Object) As Integer
        Dim netErrorErr As Exception
        Try
            Val3 = Int32.Parse(Val(s))
        Catch netErrorErr
            MsgBox(netErrorErr.ToString)
            Val3 = 0
        End Try
    End Function

    ''' <summary>
    ''' Pads with spaces up to longitud and leaves longer text unchanged: ("ab", 5) gives "ab   ",
    ''' ("abcdef", 3) gives "abcdef".
    ''' </summary>
    Public Function PadR(ByVal cadena As String, ByVal longitud As Integer) As String

        Dim complemento As Integer

        PadR = cadena
        complemento = Len(cadena)
        If complemento >= longitud Then Exit Function
        PadR = PadR.PadRight(longitud)


    End Function

    Private Sub MyMessage(ByVal mensaje As String)
        ' The text is passed to the stored "MENSAJE" script in the same "?Name=Value" form;
        ' without a formatosdelta row of that name, nothing is shown.
        EjecutaNetScript("MENSAJE", "", Uid, Estacion, True, "?Mensaje=" + mensaje + "?Imagen=1?Titulo=FenriBex POS")
    End Sub


    ''' <summary>
    ''' Runs a script stored in formatosdelta through RunAssembly with this session's values. It
    ''' returns the script's return value, "" if no row matches, or an "Error: " text instead of
    ''' throwing.
    ''' </summary>
    Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String
        Try
            Dim Dt As DataTable
            Dim tool = New SQLCloudV24.SQLCloudTools
            ' Single quotes in the name are doubled so they stay inside the SQL literal.
            Dt = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" + Replace(Procedimiento, "'", "''") + "'", Me.scriptsConnectionString)
            If Dt Is Nothing OrElse Dt.Rows.Count = 0 Then Return ""

            ' References from the caller come first, joined by ";" to the stored list, in which
            ' each "{app}" becomes AppPath.
            If Referencias <> "" Then
                Referencias = Referencias + ";" + Replace(Dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            Else
                Referencias = "" + Replace(Dt.Rows(0).Item("referencias").ToString, "{app}", AppPath)
            End If


            ' usufecha passes through CDate, so a value that won't convert ends in the Catch.
            Console.WriteLine(tool.RunAssembly(Dt.Rows(0).Item("codigo").ToString, Procedimiento, CDate(Dt.Rows(0).Item("usufecha").ToString), Referencias, Uid, Estacion, AppPath, ConnectionString, CompileOnMemory, MyParameters, Nothing, "", Me.scriptsConnectionString))

            Return tool.getReturnValue()

        Catch ex As Exception
            Return "Error: " & ex.Message & vbCrLf + vbCrLf + "Verifique que cuenta con la versión correcta de SQLCloud"
        End Try
    End Function

    Public Sub logErrorFile(ByVal sData As String)
        sData &= vbCrLf
        ' One log file per day in AppPath, named with the date as yyyyMMdd; each entry is stamped
        ' with the current time.
        Dim sFilename As String = String.Format("{0}\Log R_PREFERENCIAS{1:yyyyMMdd}.txt", AppPath, Now)
        Try
            ' Write errors are ignored, so logging never stops the form, and the text still goes
            ' to the console.
            System.IO.File.AppendAllText(sFilename, Now.ToString() & " --- " & sData)
        Catch
        End Try
        Console.Write(sData)
    End Sub

End Class
