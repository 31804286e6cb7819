' Windows form for creating or editing one row of the secciones table: a section code, a first and
' last table number, and a smoking flag. On load it opens the shared SQLServerTools connection,
' then reads the SECCION entry from the ?name=value string in MyParameters; a matching row
' switches the form to edit mode. Accept runs the field checks, the range checks against the other
' sections and the nine-section limit, then builds an insert or update through the sql builder and
' closes only if that returns "Ok.". Messages are shown through a database-stored script run by
' EjecutaNetScript, and failed saves are appended to a daily log file.
Imports SQLCloudV24

Public Class MainClass
  Public ConnectionString As String = ""
  Public sql As New SQLServerTools
  Public sq As New SQLCloud
  Public gf As New GlobalFunctions
  Public scriptsConnectionString As String
  Public AppPath As String = ""
  Public Uid As String = ""
  Public Estacion As String = ""
  Public MyParameters As String = ""
  Public estatus As String = ""

  ''' <summary>
  ''' Load reads public fields such as ConnectionString, MyParameters, AppPath and
  ''' scriptsConnectionString, so a caller must set them before calling Main; ShowDialog blocks
  ''' until the form closes.
  ''' </summary>
  Sub Main()
    InitializeComponent()
    Me.ShowDialog()
  End Sub

  Private Sub Form2_Load(sender As Object, e As EventArgs) Handles MyBase.Load
    ' The connection must be set before GetSesion, because its query runs on this same sql object.
    sql.SetConnection(ConnectionString)
    Desing()
    GetSesion()
  End Sub

  Sub GetSesion()
    Me.Text = "Nueva sección"

    Dim dr As DataTable, Seccion As String

    ' An absent or empty SECCION, or a code with no row, leaves the form in new-section mode with
    ' blank fields.
    Seccion = ObtieneParametro("SECCION")

    If Seccion <> "" Then
      Console.WriteLine(Seccion)
      dr = sql.SQLTable("SELECT * FROM secciones WHERE seccion = '" & Replace(Seccion, "'", "''") & "'")

      If dr.Rows.Count <> 0 Then
        Me.Text = "Editando sección: " & Seccion
        txtSeccion.Text = dr.Rows(0)("seccion")
        txtMesaInicial.Text = dr.Rows(0)("mesainicial")
        txtMesaFinal.Text = dr.Rows(0)("mesafinal")

        ' In edit mode the code cannot change, because save updates the row by that code.
        txtSeccion.Enabled = False
        chxFumar.CheckState = CheckState.Unchecked

        If CBool(dr.Rows(0)("fumar")) Then chxFumar.CheckState = CheckState.Checked
      End If
    End If
  End Sub

  Private Sub btnAceptar_Click(sender As Object, e As EventArgs) Handles btnAceptar.Click
    If GuardaSeccion() Then Me.Close()
  End Sub

  Function GuardaSeccion() As Boolean
    Dim dr As DataTable
    Dim Status As String

    ' Each failed check has already shown its own message, so this only stops the save.
    If VerificarLlenado() <> "Ok." Then Return False

    ' An edited section is updated in place; verificarRango skips its own code, so it is not
    ' compared with its own old range, and only a new code is checked against the count of nine.
    estatus = "Ok."

    ' Equal start and end are refused too, so 4 to 4 is rejected and a section spans at least two
    ' tables.
    If gf.Val2(txtMesaInicial.Text) >= gf.Val2(txtMesaFinal.Text) Then
      MyMessage("Las mesas no pueden las mismas")
      Return False
    End If

    ' The lookup by code decides the branch: no row means insert, an existing row means update.
    dr = sql.SQLTable("SELECT * FROM secciones WHERE seccion = '" & Replace(txtSeccion.Text, "'", "''") & "' ORDER BY seccion")

    Status = ""

    ' Reset clears the builder before CreateInsert or CreateUpdate, and the AddField calls after
    ' the If apply to both branches.
    sql.Reset()

    If dr.Rows.Count = 0 Then
      sql.CreateInsert("secciones")

      sql.AddField("seccion", cNull(txtSeccion.Text))

      Dim dr1 As DataTable, Count As Integer

      dr1 = sql.SQLTable("SELECT COUNT(*) As Count FROM secciones", ConnectionString)

      ' The count is only checked for a new code, so editing a section while nine exist still
      ' passes; a tenth new code is refused.
      If gf.Val2(dr1.Rows(0)("Count")) >= 9 Then
        MyMessage("Solo es posible dar de alta nueve secciones")
        Return False
      End If
    Else
      sql.CreateUpdate("secciones", "seccion ='" & Replace(cNull(txtSeccion.Text), "'", "''") & "'")
    End If

    sql.AddField("mesainicial", gf.Val2(txtMesaInicial.Text))
    sql.AddField("mesafinal", gf.Val2(txtMesaFinal.Text))
    sql.AddField("fumar", chxFumar.Checked)

    ' Exec runs only when the range check passes; otherwise Status stays empty, so the failure is
    ' logged as a query error and False is returned after verificarRango has shown its message.
    If verificarRango() = "Ok." And estatus = "Ok." Then Status = sql.Exec()

    If Status <> "Ok." Then
      logErrorFile("Error al crear el query: " & Status)
      Return False
    Else
      Return True
    End If
  End Function

  ''' <summary>
  ''' Returns "Ok." or an empty string; each check shows a message, and the first three also focus
  ''' the box at fault. The span test uses end minus start, so 1 to 36 (35) passes and 1 to 37 (36)
  ''' is refused.
  ''' </summary>
  Function VerificarLlenado() As String
    If txtSeccion.Text = "" Then
      MyMessage("Es necesario indicar la clave de la sección")
      txtSeccion.Focus()
      Return ""
    End If

    If gf.Val2(txtMesaInicial.Text) <= 0 Then
      MyMessage("Indique el número de mesa inicial para esta sección")
      txtMesaInicial.Focus()
      Return ""
    End If

    If gf.Val2(txtMesaFinal.Text) <= 0 Then
      MyMessage("Indique el número de mesa final para esta sección")
      txtMesaFinal.Focus()
      Return ""
    End If

    If gf.Val2(txtMesaFinal.Text) - gf.Val2(txtMesaInicial.Text) > 35 Then
      MyMessage("No es posible tener secciones de mas de 35 mesas")
      Return ""
    End If

    Return "Ok."
  End Function

  ''' <summary>
  ''' Compares the typed range with every section whose code differs, so an edited section is never
  ''' checked against itself. Three tests cover overlap: the start falls inside an existing range,
  ''' the end falls inside it, or the new range encloses that range's start. Example: with an
  ''' existing 10-20, a new 5-25 passes the first two tests, but the third catches 5 &lt;= 10 and 25
  ''' &gt;= 10.
  ''' </summary>
  Function verificarRango() As String
    Dim dr As DataTable
    Dim mesaInicialNew As Integer, mesaFinalNew As Integer, mesaInicialOld As Integer, mesaFinalOld As Integer

    dr = sql.SQLTable("SELECT * FROM secciones WHERE seccion <> '" & Replace(txtSeccion.Text, "'", "''") & "' ORDER BY seccion")

    If dr.Rows.Count = 0 Then
      estatus = "Ok."
      dr = Nothing

      Return "Ok."
    End If

    mesaInicialNew = Convert.ToInt32(gf.Val2(txtMesaInicial.Text))
    mesaFinalNew = Convert.ToInt32(gf.Val2(txtMesaFinal.Text))

    For Each row As DataRow In dr.Rows
      mesaInicialOld = Convert.ToInt32(gf.Val2(row("mesainicial")))
      mesaFinalOld = Convert.ToInt32(gf.Val2(row("mesafinal")))

      If (mesaInicialNew >= mesaInicialOld And mesaInicialNew <= mesaFinalOld) Then
        MyMessage("La mesa inicial ingresada ya existe en otra sección")
        Return ""
      End If

      If (mesaFinalNew >= mesaInicialOld And mesaFinalNew <= mesaFinalOld) Then
        MyMessage("La mesa final ingresada ya existe en otra sección")
        Return ""
      End If

      If (mesaInicialNew <= mesaInicialOld And mesaFinalNew >= mesaInicialOld) Then
        MyMessage("La sección ingresada incluye una mesa de una sección existente")
        Return ""
      End If
    Next

    estatus = "Ok."

    Return "Ok."
  End Function

  Private Sub btnCancelar_Click(sender As Object, e As EventArgs) Handles btnCancelar.Click
    Me.Close()
  End Sub

  Sub Desing()
    txtSeccion.TabIndex = 0
    txtMesaInicial.TabIndex = 1
    txtMesaFinal.TabIndex = 2
    chxFumar.TabIndex = 3
    btnAceptar.TabIndex = 4
    btnCancelar.TabIndex = 5
    btnAceptar.BackColor = Drawing.Color.FromArgb(CType(CType(22, Byte), Integer), CType(CType(160, Byte), Integer), CType(CType(134, Byte), Integer))
    btnCancelar.BackColor = Drawing.Color.FromArgb(CType(CType(205, Byte), Integer), CType(CType(97, Byte), Integer), CType(CType(85, Byte), Integer))
    btnAceptar.ForeColor = Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
    btnCancelar.ForeColor = Drawing.Color.FromArgb(CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer), CType(CType(251, Byte), Integer))
  End Sub

  ''' <summary>
  ''' Trims the text; a Nothing argument throws on Trim, and the Catch turns it into an empty
  ''' string.
  ''' </summary>
  Private Function cNull(ByVal dato As String) As String
    Try
      cNull = dato.Trim
    Catch
      cNull = ""
    End Try
  End Function

  ''' <summary>
  ''' Builds a parameter string in the same ?name=value form that ObtieneParametro reads and hands
  ''' it to the MENSAJE script.
  ''' </summary>
  Private Sub MyMessage(ByVal mensaje As String)
    EjecutaNetScript("MENSAJE", "", Me.Uid, Me.Estacion, True, "?Mensaje=" & mensaje & "?Imagen=1?Titulo=FenriBex POS")
  End Sub

  ''' <summary>
  ''' Looks up the script row by name in formatosdelta through scriptsConnectionString and returns
  ''' an empty string if there is none. The row's references, with {app} replaced by AppPath, are
  ''' appended after any caller references with a semicolon. The local sql is a new SQLCloudTools
  ''' instance, separate from the form's sql field, and its return value is the result; any
  ''' exception becomes an error text instead of propagating.
  ''' </summary>
  Function EjecutaNetScript(ByVal Procedimiento As String, ByVal Referencias As String,
                                  ByVal Uid As String, ByVal Estacion As String,
                                  ByVal CompileOnMemory As Boolean, ByVal MyParameters As String,
                                  Optional ByVal NetObject As Object = Nothing) As String
    Try
      Dim dr As DataTable, sql As New SQLCloudTools
      dr = gf.SQLTable("SELECT codigo, usufecha, referencias FROM formatosdelta WHERE formato = '" &
                        Replace(Procedimiento, "'", "''") & "'", scriptsConnectionString)

      If dr Is Nothing OrElse dr.Rows.Count = 0 Then
        Return ""
      End If

      If Referencias <> "" Then
        Referencias = Referencias & ";" & Replace(dr.Rows(0)("referencias").ToString, "{app}", AppPath)
      Else
        Referencias = "" & Replace(dr.Rows(0)("referencias").ToString, "{app}", AppPath)
      End If
      Console.WriteLine(sql.RunAssembly(dr.Rows(0)("codigo").ToString, Procedimiento,
                                        dr.Rows(0)("usufecha").ToString, Referencias, Uid, Estacion, AppPath, ConnectionString,
                                        CompileOnMemory, MyParameters, Nothing, "", scriptsConnectionString))

      Return sql.getReturnValue()
    Catch ex As Exception
      Return "Error: " & ex.Message & vbCrLf & vbCrLf & "Verifique que cuenta con la versión correcta de SQLCloud"
    End Try
  End Function

  ''' <summary>
  ''' Scans strings like "?X=1?SECCION=B" and matches names without regard to case. For that input
  ''' the first name, X, does not match, so the text is cut to "1?SECCION=B" and then to
  ''' "?SECCION=B". The next pass reads the name SECCION, takes the text after "=", stops at the
  ''' next "?" if there is one, and returns "B". A missing name returns an empty string.
  ''' </summary>
  Function ObtieneParametro(ByVal strParametro As String) As String
    Dim encontrado As Boolean
    Dim x1, x2 As Integer
    Dim strTmp, strNombre As String

    strTmp = MyParameters
    encontrado = True

    If MyParameters = "" Then
      Return ""
    End If

    While encontrado
      x2 = strTmp.IndexOf("?")
      x1 = strTmp.IndexOf("=")

      If x2 >= 0 And x1 >= 0 Then
        ' The length x1 - 1 yields the name only while the "?" sits at index 0, which each
        ' non-matching pass restores by cutting the text back to a "?".
        strNombre = Mid(strTmp, x2 + 2, x1 - 1)

        If UCase(strNombre) = UCase(strParametro) Then
          encontrado = False
          x2 = x1 + 2
          strTmp = Mid(strTmp, x2)
          x1 = strTmp.IndexOf("?")

          If x1 >= 0 Then strTmp = Mid(strTmp, 1, x1)
        Else
          strTmp = Mid(strTmp, x1 + 2)
          x2 = strTmp.IndexOf("?")
          x1 = strTmp.IndexOf("=")

          If x2 >= 0 And x1 >= 0 Then
            strTmp = Mid(strTmp, x2 + 1)
          Else
            encontrado = False
            strTmp = ""
          End If
        End If
      Else
        encontrado = False
        strTmp = ""
      End If
    End While

    Return strTmp
  End Function

  Sub logErrorFile(ByVal sData As String)
    Dim LogFile As String

    sData = sData & vbCrLf
    ' One file per day under AppPath, with the date in yyyyMMdd form in its name.
    LogFile = String.Format("{0}\Log MANTSECCIONES{1:yyyyMMdd}.txt", AppPath, Now)

    ' Write failures are ignored, and the text is still echoed to the console.
    Try
      System.IO.File.AppendAllText(LogFile, Now.ToString & " --- " & sData)
    Catch
    End Try

    Console.Write(sData)
  End Sub
End Class
