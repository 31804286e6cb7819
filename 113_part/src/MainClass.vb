' Creates or edits one row of the barras table for the owner in sUsuarioBarra. On Load, the
' "?Name=Value" text in MyParameters is parsed by ObtieneParametro, which sets the mode (ALTA or
' MODIFICACION). LlenaDatosDeBarra can switch that mode whenever a typed key is found or not
' found. Accept validates the fields, then builds an INSERT or UPDATE through SQLBuilder and runs
' it with gf.ExecSQL. Validation messages and the search list come from scripts stored in
' formatosdelta, run by EjecutaNetScript.
Imports SQLCloudV24

Public Class MainClass

    Public gf As New GlobalFunctions
    Public ConnectionString As String
    Public scriptsConnectionString As String
    ''' <summary>
    ''' Must be filled before the form loads, because Load reads every startup value from it.
    ''' </summary>
    Public MyParameters As String = ""
    Public AppPath As String = ""
    Public sUsuario As String = ""
    Public sEstacion As String = ""
    Public sOperacion As String = ""
    Public sUsuarioBarra As String = ""
    Public sBarra As String = ""

    Public strSQL As String = ""
    Public sValue As String = ""
    ''' <summary>
    ''' Late-bound, so it must be assigned before Accept is clicked; its Reset, CreateInsert,
    ''' AddField and CreateQuery calls are resolved only at run time.
    ''' </summary>
    Public SQLBuilder As Object

    ''' <summary>
    ''' Read by the caller after the dialog closes: "REFRESH" only after a save, otherwise the
    ''' "CANCELAR" set on Load.
    ''' </summary>
    Public ReturnValue As String = ""
    Public dtBarras As DataTable

    Sub Main()

        InitializeComponent()
        Me.ShowDialog()

    End Sub

    Private Sub frmBarra_Load(sender As Object, e As EventArgs) Handles Me.Load
        ' Set first so that any close other than a successful Accept reports a cancel.
        ReturnValue = "CANCELAR"

        sUsuario = ObtieneParametro("Usuario")
        sEstacion = ObtieneParametro("Estacion")
        sOperacion = ObtieneParametro("Operacion")
        sUsuarioBarra = ObtieneParametro("UsuBarra")
        sBarra = ObtieneParametro("Barra")


        ' In ALTA there is nothing to search for. In MODIFICACION with a given key, the key field
        ' is locked and the stored values are loaded.
        If (sOperacion = "ALTA") Then
            btnBuscar.Enabled = False
        ElseIf (sOperacion = "MODIFICACION") Then
            If (sBarra <> "") Then
                btnBuscar.Enabled = False
                txtBarra.Text = sBarra
                txtBarra.ReadOnly = True
                txtBarra.Enabled = False
                LlenaDatosDeBarra(sBarra)
                txtDescripcion.Focus()
            End If

        End If

    End Sub

    Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
        Dim Cuantos As Integer


        If Not Valida() Then Exit Sub

        With SQLBuilder
            .Reset()
            If (sOperacion = "ALTA") Then
                ' Computed before the insert so the new bar goes last for this owner. For example,
                ' if the highest orden is 4, both orden and ordenTemporal become 5.
                Cuantos = CualBarraSigue()
                .CreateInsert("barras")
                .AddField("barra", Trim(txtBarra.Text))
                .AddField("usuario", sUsuarioBarra)
                .AddField("orden", Cuantos)
                .AddField("ordenTemporal", Cuantos)
                .AddField("expand", 1)
            Else
                ' Quotes are doubled for the literal, so a key such as O'X is written as O''X. The
                ' key field is the only way to pick the row, and it is also the primary key of the
                ' update.
                .CreateUpdate("barras", "barra = '" & Replace(Trim(txtBarra.Text), "'", "''") & "' AND usuario = '" & Replace(sUsuarioBarra, "'", "''") & "'")
            End If


            ' los datos sin importar si son altas o modificaciones son los mismos
            .AddField("descripcion", Trim(txtDescripcion.Text))

            ' Check boxes are stored as the integers 1 and 0, and LlenaDatosDeBarra reads them
            ' back by comparing with "1".
            If chkActiva.Checked Then
                .AddField("activa", 1)
            Else
                .AddField("activa", 0)
            End If

            If chkExpandida.Checked Then
                .AddField("abierta", 1)
            Else
                .AddField("abierta", 0)
            End If

            .AddField("usuUsuario", sUsuario)
            ' The date and time are stored as separate text fields, in yyyyMMdd and HH:mm:ss
            ' format.
            .AddField("usuFecha", Now.ToString("yyyyMMdd"))
            .AddField("usuHora", Now.ToString("HH:mm:ss"))
            .CreateQuery()
            gf.ExecSQL(.SQL, ConnectionString)
        End With

        ReturnValue = "REFRESH"
        Me.Close()
    End Sub

    ''' <summary>
    ''' Has no declared return type, so it returns an Object holding an Integer, which the caller
    ''' converts back.
    ''' </summary>
    Private Function CualBarraSigue()
        Dim tabla As DataTable
        Dim Cuantos As Integer = 0

        tabla = gf.SQLTable("SELECT ISNULL(MAX(orden), 0) AS 'maximo' FROM barras WHERE usuario = '" & Replace(sUsuarioBarra, "'", "''") & "'", ConnectionString)
        ' ISNULL already yields 0 when the owner has no rows, so the fallback of 1 applies only
        ' when the query returns nothing.
        If (tabla Is Nothing) OrElse (tabla.Rows.Count = 0) Then
            Cuantos = 1
        Else
            Cuantos = Convert.ToInt32(tabla.Rows(0)("maximo").ToString()) + 1
        End If

        tabla = Nothing
        Return Cuantos
    End Function


    ''' <summary>
    ''' Checks the key and then the description, stopping at the first empty one: it shows a message
    ''' and moves focus there.
    ''' </summary>
    Public Function Valida() As Boolean

        If (txtBarra.Text.Trim() = "") Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe capturar la clave de la barra a crear?Imagen=1?Titulo=Configuración de barras")
            txtBarra.Focus()
            Return False
        ElseIf (txtDescripcion.Text.Trim() = "") Then
            EjecutaNetScript("MENSAJE", "", sUsuario, sEstacion, True, "?Mensaje=Debe capturar la descripción de la barra a crear?Imagen=1?Titulo=Configuración de barras")
            txtDescripcion.Focus()
            Return False
        End If

        Return True
    End Function


    Private Sub btnSalir_Click(sender As Object, e As EventArgs) Handles btnSalir.Click
        Me.Close()
    End Sub


    ''' <summary>
    ''' Enter moves to the description in every mode. The Down key, which btnBuscar also simulates,
    ''' opens the search only outside ALTA.
    ''' </summary>
    Private Sub txtBarra_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtBarra.KeyDown

        If e.KeyCode = Keys.Enter Then
            txtDescripcion.Focus()
        End If

        If (sOperacion = "ALTA") Then
            Exit Sub
        End If

        Select Case e.KeyData
            Case Keys.Down
                ' Spaces become % wildcards, so typing "ab cd" matches any key or description
                ' containing "ab" followed later by "cd". Only this owner's bars are listed,
                ' ordered by orden.
                strSQL = "SELECT Barra, Descripcion FROM barras WHERE usuario = '" & Replace(sUsuarioBarra, "'", "''") & "' AND (barra LIKE '%" & Replace(Replace(txtBarra.Text.Trim(), " ", "%"), "'", "''") & "%' OR descripcion LIKE '%" & Replace(Replace(txtBarra.Text.Trim(), " ", "%"), "'", "''") & "%') ORDER BY orden"
                sValue = EjecutaNetScript("BUSQUEDA", "", sUsuario, sEstacion, True, "?ConsultaSQL=" & strSQL & "?Titulo=Búsqueda de barras?Ancho=500")

                ' Failures inside EjecutaNetScript come back as text starting with "Error:", so
                ' the field is cleared instead of taking that text as a key.
                If (sValue.IndexOf("Error:") >= 0) Then
                    txtBarra.Text = ""
                    Exit Sub
                End If

                If (sValue.Trim() <> "") Then
                    txtBarra.Text = sValue
                    LlenaDatosDeBarra(Trim(txtBarra.Text))
                    txtDescripcion.Focus()
                End If

        End Select
    End Sub

    Private Sub txtDescripcion_KeyDown(ByVal sender As Object, ByVal e As System.Windows.Forms.KeyEventArgs) Handles txtDescripcion.KeyDown
        If e.KeyCode = Keys.Enter Then
            chkActiva.Focus()
        End If
    End Sub

    Private Sub btnBuscar_Click(sender As Object, e As EventArgs) Handles btnBuscar.Click
        ' Builds KeyEventArgs from Keys.Down, so its KeyData matches the Case in txtBarra_KeyDown.
        Me.txtBarra_KeyDown(sender, New KeyEventArgs(Keys.Down))

    End Sub

    ''' <summary>
    ''' Re-queries on leave, so the mode follows whether the typed key already exists for this
    ''' owner.
    ''' </summary>
    Private Sub txtBarra_Leave(sender As Object, e As EventArgs) Handles txtBarra.Leave
        If (txtBarra.Text.Trim() <> "") Then
            LlenaDatosDeBarra(txtBarra.Text.Trim())
        End If
    End Sub

    Private Sub txtBarra_Enter(sender As Object, e As EventArgs) Handles txtBarra.Enter
        txtBarra.SelectAll()
    End Sub

    Private Sub txtDescripcion_Enter(sender As Object, e As EventArgs) Handles txtDescripcion.Enter
        txtDescripcion.SelectAll()
    End Sub

    ''' <summary>
    ''' Sets sOperacion, which decides between INSERT and UPDATE when Accept is clicked. When the
    ''' key is not found, only the description is cleared; the check boxes keep their current state.
    ''' </summary>
    Private Sub LlenaDatosDeBarra(strBarra As String)
        Dim tabla As DataTable


        tabla = gf.SQLTable("SELECT descripcion, activa, abierta FROM barras WHERE usuario = '" & Replace(sUsuarioBarra, "'", "''") & "' AND barra = '" & Replace(strBarra, "'", "''") & "'", ConnectionString)
        If (tabla Is Nothing) OrElse (tabla.Rows.Count = 0) Then
            sOperacion = "ALTA"
            txtDescripcion.Text = ""
        Else
            sOperacion = "MODIFICACION"
            sBarra = strBarra
            txtDescripcion.Text = tabla.Rows(0)("descripcion").ToString()
            ' Any stored value other than "1" after trimming, including an empty one, unchecks the
            ' box.
            If (tabla.Rows(0)("activa").ToString().Trim() <> "1") Then
                chkActiva.Checked = False

            Else
                chkActiva.Checked = True
            End If

            If (tabla.Rows(0)("abierta").ToString().Trim() <> "1") Then
                chkExpandida.Checked = False
            Else
                chkExpandida.Checked = True
            End If

        End If

        tabla = Nothing
    End Sub


    ''' <summary>
    ''' Case-insensitive lookup in "?Name=Value?Name=Value" text; it returns "" when MyParameters is
    ''' empty or the name is absent. Each pass reads the name between the leading ? and the first =.
    ''' On a match it returns the text up to the next ?. Otherwise it cuts to the next ? and
    ''' repeats. For example, with "?Usuario=ana?Estacion=7", Estacion is reached on the second pass
    ''' and returns "7".
    ''' </summary>
    Public Function ObtieneParametro(ByVal strParametro As String) As String

        Dim strBusca As String
        Dim strCadena As String
        Dim intPosComparador As Integer
        Dim intPosSimbolo As Integer
        Dim strParam As String
        Dim bSigueBuscando As Boolean

        strBusca = Me.MyParameters
        bSigueBuscando = True

        If (Me.MyParameters = "") Then
            Return ""
        End If

        Do While bSigueBuscando
            intPosSimbolo = strBusca.IndexOf("?")
            intPosComparador = strBusca.IndexOf("=")

            If (intPosSimbolo >= 0) And (intPosComparador >= 0) Then
                strParam = Mid(strBusca, intPosSimbolo + 2, intPosComparador - 1)

                If (UCase(strParam) = UCase(strParametro)) Then
                    bSigueBuscando = False
                    intPosSimbolo = intPosComparador + 2
                    strBusca = Mid(strBusca, intPosSimbolo)
                    intPosComparador = strBusca.IndexOf("?")

                    If (intPosComparador >= 0) Then
                        strBusca = Mid(strBusca, 1, intPosComparador)
                    End If
                Else
                    strBusca = Mid(strBusca, intPosComparador + 2)
                    intPosSimbolo = strBusca.IndexOf("?")
                    intPosComparador = strBusca.IndexOf("=")

                    If (intPosSimbolo >= 0) And (intPosComparador >= 0) Then
                        strBusca = Mid(strBusca, intPosSimbolo + 1)
                    Else
                        bSigueBuscando = False
                        strBusca = ""
                    End If
                End If
            Else
                bSigueBuscando = False
                strBusca = ""
            End If
        Loop

        Return strBusca

    End Function

    ''' <summary>
    ''' Loads the script named by Procedimiento from formatosdelta through scriptsConnectionString
    ''' and returns "" if there is none. It runs the script with SQLCloudTools and returns the
    ''' script's value. Any exception is turned into a text starting with "Error:" instead of being
    ''' rethrown.
    ''' </summary>
    Public Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String, ByVal Uid As String, ByVal Estacion As String, ByVal CompileOnMemory As Boolean, ByVal MyParameters As String, Optional ByVal NetObject As Object = Nothing) As String

        Dim dtScript As DataTable

        Try
            Dim cloudTools As New SQLCloudV24.SQLCloudTools
            dtScript = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" & Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)
            If (dtScript Is Nothing) OrElse (dtScript.Rows.Count = 0) Then
                Return ""
            End If

            'Tomar en cuenta las REFERENCIAS del Script
            If (Referencias <> "") Then
                ' Caller references and the script's stored references are joined with ";", and
                ' {app} is replaced by AppPath.
                Referencias = Referencias & ";" & Replace(dtScript.Rows(0)("referencias").ToString(), "{app}", Me.AppPath)
            Else
                Referencias = Referencias & Replace(dtScript.Rows(0)("referencias").ToString(), "{app}", Me.AppPath)
            End If
            ' The console receives only what RunAssembly returns; the caller's result is read
            ' separately from getReturnValue.
            Console.WriteLine(cloudTools.RunAssembly(dtScript.Rows(0)("codigo").ToString(), Procedimiento, CDate(dtScript.Rows(0)("usufecha").ToString()), Referencias, Uid, Estacion, Me.AppPath, Me.ConnectionString, CompileOnMemory, MyParameters, Nothing, "", Me.scriptsConnectionString))
            Return cloudTools.getReturnValue()

        Catch ex As Exception
            Return ("Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud")
        End Try

    End Function

End Class
